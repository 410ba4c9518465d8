Namespace RenraRia.Dialog.Routinen.DragDropBasics

    ''' <summary>
    ''' Holds the most recently constructed instance. Dispose of any instance sets it to Nothing,
    ''' even when a newer instance was stored after it.
    ''' </summary>
    Public Module Basic

        Public WPDragWindowEventArgs As WPDragWindowEventArgs = Nothing

    End Module

    ''' <summary>
    ''' Owns the drag form, the info panel and the region list, and disposes all three in Dispose,
    ''' including a form or regions supplied by the caller.
    ''' </summary>
    Public Class WPDragWindowEventArgs : Inherits EventArgs : Implements IDisposable

#Region "Variables and Properties"

        Private _Form As Form = Nothing
        Private _Panel As Panel = Nothing
        Private _Control As Control = Nothing
        Private _Regions As List(Of Region) = Nothing

#End Region '/  Variables and Properties

#Region "New Custom Type Drag Form"

        ''' <summary>
        ''' Erstellen und Anzeigen eines <see cref="Form"/> Fenster für die Anzeige des Ziehens.
        ''' <para>Die Klasse <see cref="Form"/> ist mit Standardwerten initialisiert.</para>
        ''' 
        ''' </summary>
        ''' <param name="Source">Das <see cref="Control"/> von dem die <see cref="WPDragWindowEventArgs"/> Klasse aufgerufen wird.</param>
        ''' <param name="Form">Das <see cref="Form"/> Element das als Ziehfenster fungieren soll.</param>
        ''' <param name="InfoPanel">Ein <see cref="Panel"/> Element das als <c>InfoPanel</c>-Fenster angezeigt / verwendet wird.</param>
        ''' <param name="Regions">Eine <see cref="List(Of Region)"/> von <see cref="Region"/>-Variablen die auf das Ziehfenster angewendet werden sollen.<br/>
        ''' Es ist das erste <see cref="Region"/>-Variable in der Liste, die auf das Ziehfenster angewendet wird.</param>
        Public Sub New(Source As Control, Form As Form, InfoPanel As Panel, Regions As List(Of Region))

            ' Steuerelement als Ziehfenster für das Ziehen von Daten festlegen.
            _Control = Source
            ' The source control keeps a reference to this object through this handler until
            ' Dispose removes it.
            AddHandler _Control.QueryContinueDrag, AddressOf QueryContinue

            ' Fenster übernehmen und Eigenschaft <c>StartPosition</c> auf <see cref="FormStartPosition.Manual"/> setzen.
            _Form = Form
            ' Manual start position lets the Location set below take effect on Show instead of a
            ' default placement.
            _Form.StartPosition = FormStartPosition.Manual

            ' Optionales <see cref="InfoPanel"/>-Fenster bereitstellen.
            _Panel = InfoPanel

            ' <see cref="Region"/>-Fenster für das Ziehfenster bereitstellen.
            _Regions = Regions

            ' Form-Fenster an die aktuelle Position des Maus-Zeigers setzen.
            Dim positionMouse As Point = Control.MousePosition
            ' This offsets the window by half the cursor width, e.g. a 32-pixel cursor puts it 16
            ' pixels right of the pointer. Unlike the other constructor, no region from Regions is
            ' applied here; the form keeps its own Region until InfoPanelVisible changes.
            _Form.Location = New Point(positionMouse.X + (_Control.Cursor.Size.Width >> 1), positionMouse.Y)

            ' Form-Fenster anzeigen
            With _Control.FindForm()
                Try
                    .SuspendLayout()
                    ' Show, not ShowDialog, so the call returns and the drag loop keeps running.
                    _Form.Show()
                Finally
                    ' This runs in Finally so focus goes back to the owner form even if Show
                    ' throws.
                    .Activate()   ' Das ist zwingend notwendig um das <c>QueryContinueDrag</c> Ereignis auszulösen.
                    .ResumeLayout()
                End Try
            End With

            ' <see cref="WPDragWindowEventArgs"/> Bereitstellen für den Zugriff unserer abgeleiteten
            ' Klasse <see cref="WPDragDropCustomTypeEventArgs"/>.
            Basic.WPDragWindowEventArgs = Me
        End Sub

        ''' <summary>
        ''' Erstellen und Anzeigen eines <see cref="Form"/> Fenster für die Anzeige des Ziehens.
        ''' <para>Die Klasse <see cref="Form"/> ist mit Standardwerten initialisiert.</para>
        ''' 
        ''' </summary>
        ''' <param name="Source">Das <see cref="Control"/> von dem die <see cref="WPDragWindowEventArgs"/> Klasse aufgerufen wird.</param>
        ''' <param name="ShowInfoPanel">Der Boolsche Wert, um zu entscheiden ob ein Statuspanel angezeigt werden soll.</param>
        ''' <param name="DragImage">Ein <see cref="Image"/> das als Hintergrund für das Ziehfenster verwendet wird.</param>
        ''' <param name="Regions">Eine <see cref="List(Of Region)"/> von <see cref="Region"/>-Variablen die auf das Ziehfenster angewendet werden sollen.<br/>
        ''' Es ist das erste <see cref="Region"/>-Variable in der Liste, die auf das Ziehfenster angewendet wird.</param>
        Public Sub New(ByVal Source As Control, ByVal ShowInfoPanel As Boolean, ByVal DragImage As Image, ByVal Regions As List(Of Region))

            ' Steuerelement als Ziehfenster für das Ziehen von Daten festlegen.
            _Control = Source
            ' Same registration as in the first constructor; Dispose removes it.
            AddHandler _Control.QueryContinueDrag, AddressOf QueryContinue

            ' Ein <c>Form</c>-Fenster wird benötigt, das als Hintergrund
            ' für das Ziehen des Formularouln dienen soll.
            Me._Form = New Form With {.BackgroundImage = DragImage}

            ' Dieser Vorgang dient dem Initialisieren der Variablen:
            With _Form
                ' Ein <c>Panel</c> wird zum Anzeigen in den <c>Form</c> eingebunden
                ' und initialisiert.
                If ShowInfoPanel Then
                    ' The panel is a 16 x 16 square in the top-left corner. Dispose removes it
                    ' from Controls before disposing it.
                    Me._Panel = New Panel() With {
                        .Location = Point.Empty,
                        .Size = New Size(16, 16)}
                    .Controls.Add(Me._Panel)
                End If

                ' Das Standard-Sprung-Verhalten, Hintergrund-Bild Effekt der Steuerung
                ' und Standard-Sprung-Verhalten auf <c>False</c> setzen,
                ' sodass das <c>Form</c> keinen sichtbaren Rahmen hat,
                ' und funktioniert, schnell ohne Pendeln.
                .BackgroundImageLayout = ImageLayout.None
                ' Without a border the client area starts at the window corner, so the regions and
                ' the image line up at 0,0.
                .FormBorderStyle = FormBorderStyle.None

                ' Die Größe des Ziehfensters in Relation zu der
                ' Größe des <c>Image.Size</c> festlegen
                .Size = .BackgroundImage.Size
                ' The window is capped at 100 x 100 pixels, e.g. a 240 x 60 image gives a 100 x 60
                ' window. With ImageLayout.None the image is cropped, not scaled. A Nothing image
                ' throws on the Size read above.
                If .Width > 100 Then .Width = 100
                If .Height > 100 Then .Height = 100

                ' Die Eigenschaft <c>Region</c> festlegen, um das
                ' Window-Rechteck des Fensters zu bestimmen.
                ' Diese wird automatisch dem Bild <c>Size</c> angepasst.
                _Regions = Regions

                ' Region des Control-Cursor-Bild:
                If _Regions IsNot Nothing Then
                    ' Only the first region is applied at start. A clone is used so the form and
                    ' the list each hold their own Region, and Dispose can dispose the list's
                    ' regions. A non-Nothing list must hold at least one region, otherwise
                    ' indexing throws.
                    .Region = _Regions(0).Clone
                Else
                    ' The fallback rectangle uses the same 100-pixel cap as the form size, so it
                    ' matches the window exactly.
                    Dim RCu As New Rectangle
                    RCu.Size = DragImage.Size
                    If RCu.Width > 100 Then RCu.Width = 100
                    If RCu.Height > 100 Then RCu.Height = 100
                    .Region = New Region(RCu)
                End If

                ' Form-Eigenschaften festlegen:
                .Opacity = 0.85
                ' TopMost keeps the window above the source form, which is activated right after
                ' Show.
                .TopMost = True
                .ShowInTaskbar = False
                _Form.StartPosition = FormStartPosition.Manual
            End With

            ' Form-Fenster an die aktuelle Position des Maus-Zeigers setzen.
            Dim positionMouse As Point = Control.MousePosition
            _Form.Location = New Point(positionMouse.X + (_Control.Cursor.Size.Width >> 1), positionMouse.Y)

            ' Das Feedback Formular starten, um den kompletten Formularinhalt anzuzeigen
            ' Das Formular dem Benutzer präsentieren
            With _Control.FindForm()
                Try
                    .SuspendLayout()
                    _Form.Show()
                Finally
                    .Activate()   ' Das ist zwingend notwendig um das <c>QueryContinueDrag</c> Ereignis auszulösen.
                    .ResumeLayout()
                End Try
            End With

            ' <see cref="WPDragWindowEventArgs"/> Bereitstellen für den Zugriff unserer abgeleiteten
            ' Klasse <see cref="WPDragDropCustomTypeEventArgs"/>.
            Basic.WPDragWindowEventArgs = Me
        End Sub

#End Region '/ New Custom Type Drag Form

#Region "Der Inhalt des <c>Form</c>es wird Relativ zum Zeigern der Maus bewegt."

        ''' <summary>
        ''' Positioniert das Ziehfenster an der aktuellen Mausposition.
        ''' </summary>
        Public Sub QueryContinueDrag()

            ' Die Positionskoordinaten berechnen, um das Feedback-Formular
            ' **relativ** zum Zeiger der Maus zu bewegen.
            If _Form IsNot Nothing AndAlso Not _Form.IsDisposed Then
                Dim positionMouse As Point = Control.MousePosition
                If _InfoPanelVisible Then
                    _Form.Location = New Point(positionMouse.X + (_Control.Cursor.Size.Width >> 1), positionMouse.Y)
                Else
                    ' With the panel hidden the window moves 16 pixels further left. E.g. mouse X
                    ' 500 with a 32-pixel cursor gives X 516 with the panel and 500 without.
                    _Form.Location = New Point(positionMouse.X + (_Control.Cursor.Size.Width >> 1) - 16, positionMouse.Y)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Dieses Ereignis wird bei jeder neuen Mausposition während des Ziehvorgangs ausgeführt.
        ''' </summary>
        ''' <param name="sender">Das <see cref="Control"/> von dem die <see cref="WPDragWindowEventArgs"/> Klasse aufgerufen wird.</param>
        ''' <param name="e">Die Argumente der aufgetretenen Drag-Drop-Aktion</param>
        Private Sub QueryContinue(ByVal sender As Object, e As QueryContinueDragEventArgs)

            ' Die Positionskoordinaten berechnen, um das Feedback-Formular
            ' **relativ** zum Zeiger der Maus zu bewegen.
            If _Form IsNot Nothing AndAlso Not _Form.IsDisposed Then
                ' This only moves the window. e.Action is left unchanged, so the drag continues or
                ' ends by the default Windows Forms rules.
                Dim positionMouse As Point = Control.MousePosition
                If _InfoPanelVisible Then
                    _Form.Location = New Point(positionMouse.X + (_Control.Cursor.Size.Width >> 1), positionMouse.Y)
                Else
                    _Form.Location = New Point(positionMouse.X + (_Control.Cursor.Size.Width >> 1) - 16, positionMouse.Y)
                End If
            End If
        End Sub

#End Region '/ Der Inhalt des Fensters wird Relativ zum Zeigern der Maus bewegt

#Region "Creates new Form Drag Window. Only Read"

        ''' <summary>
        ''' Ruft den Begrenzungsrahmen ab, der vom <see cref="Form"/> ausgefüllt wird.<br/>
        ''' Die Eigenschaft start <see cref="FormStartPosition.Manual"/> der Klasse <see cref="Form"/>
        ''' <para>Nur zum Lesen.</para>
        ''' </summary>
        Public ReadOnly Property DragForm As Form
            Get
                Return _Form
            End Get
        End Property

        ''' <summary>
        ''' Ruft das <see cref="Panel"/> ab, das angezeigt werden kann.
        ''' <para>Nur zum Lesen.</para>
        ''' </summary>
        Public ReadOnly Property InfoPanel As Panel
            Get
                Return _Panel
            End Get
        End Property

        ''' <summary>
        ''' Ruft die <see cref="Control"/> ab, die die <see cref="WPDragWindowEventArgs"/> Klasse aufgerufen hat.
        ''' <para>Nur zum Lesen.</para>
        ''' </summary>
        Public ReadOnly Property Owner As Control
            Get
                Return _Control
            End Get
        End Property

#End Region '/ Creates New <c>Form</c> Drag Window. Only Read

#Region "New Custom Type Properties and Events"

        ''' <summary>
        ''' Details:
        ''' <para><c>InfoPanel.Visible = True</c></para>
        ''' <para>Setzt die letze zu zeichnende Region für das <c>Form</c> und zur Positionierung des <c>Panel</c> für die Informationsanzeige.</para>
        ''' <para><c>InfoPanel.Visible = False</c></para>
        ''' <para>Setzt die erste zu zeichnende Region für das <c>Form</c>.</para>
        ''' </summary>
        ''' <value>True um die mehrfarbige Region zu zeichnen, um das <c>InfoPanel</c> und<br/>
        ''' False um die einfache Region zu zeichnen.</value>
        Public Property InfoPanelVisible As Boolean
            Set(value As Boolean)
                ' Assigning the current value does nothing, including no reposition.
                If value = _InfoPanelVisible Then Exit Property
                ' After Dispose the value is frozen and the form is no longer touched.
                If _IsDisposed Then Exit Property
                ' The flag is stored before the region check, so the 16-pixel position offset
                ' still follows it when there are no regions.
                _InfoPanelVisible = value
                ' Without regions the window is not repositioned here; the next QueryContinueDrag
                ' event moves it.
                If _Regions Is Nothing Then Exit Property

                ' Mindest Anzahl der Regeln Überprüfen. Es muss mindestens eine Region existieren
                ' und die maximale Anzahl der Regeln nicht überschreiten.
                If Not value AndAlso _Regions.Count >= 1 Then

                    ' Region 0 is the plain outline; region 1 is the outline including the info
                    ' panel.
                    _Form.Region = _Regions(0).Clone
                ElseIf value AndAlso _Regions.Count >= 2 Then

                    ' With only one region, showing the panel leaves the current region in place.
                    _Form.Region = _Regions(1).Clone
                End If

                ' Wird benötigt um die Positionsanzeige des Ziehvorgangs zu korrigieren.
                QueryContinueDrag()
            End Set
            Get
                Return _InfoPanelVisible
            End Get
        End Property
        Private _InfoPanelVisible As Boolean = False

#End Region

#Region "Dispose of Form Drag Form"

        ''' <summary>
        ''' Gibt an, ob das <see cref="WPDragWindowEventArgs"/> -Objekt entsorgt wurde.
        ''' <para>Nur zum Lesen.</para>
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _IsDisposed
            End Get
        End Property
        Private _IsDisposed As Boolean

        ''' <summary>
        ''' Führt anwendungsspezifische Aufgaben aus, die mit dem Freigeben, Freigeben oder Zurücksetzen von nicht verwalteten Ressourcen zusammenhängen.
        ''' </summary>
        ''' <param name="disposing">Die Option ob ein verwaltete Ressourcen freigegeben werden sollen.</param>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me._IsDisposed Then
                ' With disposing = False only the disposed flag is set below.
                If disposing Then
                    ' <see cref="Control.QueryContinueDrag"></see> Ereignis entfernen.
                    RemoveHandler _Control.QueryContinueDrag, AddressOf QueryContinue
                    _Control = Nothing
                    ' Public <see cref="WPDragWindowEventArgs"/> Objekt entsorgen.
                    Basic.WPDragWindowEventArgs = Nothing

                    ' Ziehfenster <c>Form</c> zur Entsorgung übergeben:
                    If _Form IsNot Nothing Then
                        If Not _Form.IsDisposed Then
                            ' Hiding first removes the window from the screen before its handle is
                            ' destroyed.
                            If _Form.Visible Then _Form.Hide()

                            ' <c>InfoPanel</c> entsorgen und von der Collektion <c>Form.Controls</c> entfernen:
                            If _Panel IsNot Nothing Then
                                If Not _Panel.IsDisposed Then
                                    _Form.Controls.Remove(_Panel)
                                    ' The image is detached but not disposed; the image object
                                    ' stays with whoever supplied it.
                                    _Panel.BackgroundImage = Nothing
                                    _Panel.Dispose()
                                End If
                            End If

                            ' Alle Ressourcen der Form freigeben:
                            _Form.BackgroundImage = Nothing
                            ' This also disposes a form passed to the first constructor, so the
                            ' caller must not reuse that form after Dispose.
                            _Form.Dispose()
                        End If
                    End If

                    ' Alle Variablen der Klasse <see cref="WPDragWindowEventArgs"/> freigeben.
                    _Panel = Nothing
                    _Form = Nothing

                    ' Alle Regionen beseitigen.
                    If _Regions IsNot Nothing Then
                        For u As Integer = 0 To _Regions.Count - 1
                            ' This disposes every region in the list, including caller-supplied
                            ' ones. The form only held a clone, which went with the form.
                            _Regions(u).Dispose()
                        Next
                        _Regions.Clear()
                        _Regions = Nothing
                    End If

                End If
            End If
            ' This is set on every path, so a second Dispose call does nothing.
            _IsDisposed = True
        End Sub

        ''' <summary>
        ''' Entsorgt und gibt das <see cref="WPDragWindowEventArgs"/>-Objekt frei.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Löschen Sie diesen Code nicht. Fügen Sie oben Code zum Bereinigen in der Methode "Dispose(ByVal bereinigen As Boolean)" ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region '/ Dispose of <c>Form</c> Drag Form

    End Class

End Namespace
