Namespace RenraRia.Dialog.Routinen.DragDropBasics

    ''' <summary>
    ''' Klasse stellt die erforderlichen Argumente zur Verfügung.
    ''' </summary>
    Public Class WPTestConditionDragDropEventArgs : Inherits EventArgs

#Region "Create the base DragEventArgs class"

        ''' <summary>
        ''' Die Schnittstelle <see cref="DragEventArgs"/> der Basisklasse muss erstellt werden.<br/>
        ''' Die Initialisierung der Basisklasse <see cref="EventArgs"/> erfolgt im Konstruktor.<br/>
        ''' </summary>
        Private _DragEventArgs As DragEventArgs

        ''' <summary>
        ''' <see cref="WPTestConditionDragDropEventArgs"/> erzeugen 
        ''' und mit der Klasse <see cref="DragEventArgs"/> initialisieren.
        ''' <para>Return : <see cref="WPTestConditionDragDropEventArgs"/> Klasse</para>
        ''' </summary>
        ''' <param name="Data"><see cref="IDataObject"/>, das die abgelegten Daten enthält.</param>
        ''' <param name="X">Die Bildschirmkoordinate <see cref="Control.MousePosition"/> x des Mauszeigers.</param>
        ''' <param name="Y">Die Bildschirmkoordinate <see cref="Control.MousePosition"/> y des Mauszeigers.</param>
        ''' <param name="KeyState">
        ''' Die Status der ziehenden Tastenkombination.<br/>
        ''' Enthält Informationen darüber, ob einschränkende Tasten wie <c>Keys.Control</c> gedrückt wurden.
        ''' </param>
        ''' <param name="AllowedEffect">
        ''' Zeigt den durch den Aufrufer <c>ItemDrag</c> festgelegten Effekt an.<br/>
        ''' Mögliche Werte sind : alle Elemente, die durch den Aufzählungen erlaubt sind
        ''' <c>DragDropEffects.All</c> , <c>DragDropEffects.Copy</c> , <c>DragDropEffects.Link</c> , <c>DragDropEffects.Move</c> oder <c>DragDropEffects.None</c>
        ''' </param>
        ''' <param name="Effect">Gibt den Effekt an, der beim abschließenden Ablegen der <c>DragDrop</c>-Operation verwendet werden soll.</param>
        Public Sub New(Data As IDataObject, X As Integer, Y As Integer, KeyState As Integer, AllowedEffect As DragDropEffects, Effect As DragDropEffects)
            ' Every member reads and writes this wrapped instance. The EventArgs base carries no
            ' drag state of its own.
            _DragEventArgs = New DragEventArgs(Data, KeyState, X, Y, AllowedEffect, Effect)
        End Sub

        ''' <summary>
        ''' <see cref="WPTestConditionDragDropEventArgs"/> erzeugen 
        ''' und mit der Klasse <see cref="DragEventArgs"/> initialisieren.
        ''' <para>Return : <see cref="WPTestConditionDragDropEventArgs"/> Klasse</para>
        ''' </summary>
        ''' <param name="e"></param>
        Public Sub New(e As DragEventArgs)
            ' This stores the caller's DragEventArgs itself, not a copy. Setting Effect or Cancel
            ' here therefore changes the Effect that the Windows Forms drag handler sees.
            _DragEventArgs = e
        End Sub

        Public Shared Narrowing Operator CType(Args As WPTestConditionDragDropEventArgs) As DragEventArgs
            ' This returns the wrapped instance, so Effect changes made through the wrapper stay
            ' visible. Passing Nothing throws a NullReferenceException.
            Return Args._DragEventArgs
        End Operator

        Public Shared Widening Operator CType(e As DragEventArgs) As WPTestConditionDragDropEventArgs
            ' Each conversion builds a new wrapper with Cancel = False. Two wrappers of the same
            ' DragEventArgs share one Effect but keep separate Cancel flags.
            Return New WPTestConditionDragDropEventArgs(e)
        End Operator

#End Region '/ Create the base DragEventArgs class

#Region "Add New Properties"

        ''' <returns>Wenn <c>True</c>, wird die aktuelle Aktion abgebrochen. Wenn <c>False</c>, setzt die <see cref="WPTestConditionDragDropEventArgs"/>-Klasse den Vorgang fort.</returns>
        Public Property Cancel As Boolean
            Get
                Return _Cancel
            End Get
            Set(value As Boolean)
                _Cancel = value
                ' Cancel = True forces the effect to None so the drop is refused. Setting Cancel
                ' back to False does not restore the earlier effect, and a later Effect assignment
                ' can override the cancel.
                If _Cancel Then
                    Me._DragEventArgs.Effect = DragDropEffects.None
                End If
            End Set
        End Property
        Private _Cancel As Boolean = False

        ''' <returns>Gibt den Effekt zurück, der beim abschließenden Ablegen der Drag-and-Drop-Operation verwendet wird.</returns>
        Public Shadows Property Effect As DragDropEffects
            Get
                Return _DragEventArgs.Effect
            End Get
            Set(value As DragDropEffects)
                ' This writes through to the wrapped args, which is the value the drag operation
                ' reads when the event returns.
                _DragEventArgs.Effect = value
            End Set
        End Property

#End Region '/ Add New Properties

#Region "Add Shadow Properties"

        ''' <returns>Gibt die durch den Drag-Quellsteuerelement erlaubter Effekte zurück.</returns>
        Public Shadows ReadOnly Property AllowedEffect As DragDropEffects
            Get
                Return _DragEventArgs.AllowedEffect
            End Get
        End Property

        ''' <returns>Ruft das <see cref="DataObject"/> ab, das die abgelegten Daten enthält.</returns>
        Public Shadows ReadOnly Property Data As DataObject
            Get
                Return _DragEventArgs.Data
            End Get
        End Property

        ''' <returns>Gibt den Status der Taste (en) zurück, die der Drag-Drop-Operation zugeordnet sind.</returns>
        Public Shadows ReadOnly Property KeyState As Integer
            Get
                ' This holds bit flags for the pressed mouse buttons and modifier keys. Test
                ' single bits with And rather than comparing the whole value.
                Return _DragEventArgs.KeyState
            End Get
        End Property

        ''' <returns>Ruft die x-Bildschirmkoordinate des Mauszeigers ab.</returns>
        Public Shadows ReadOnly Property X As Integer
            Get
                ' These are screen coordinates. Convert them with PointToClient before comparing
                ' them with a control's bounds.
                Return _DragEventArgs.X
            End Get
        End Property

        ''' <returns>Ruft die y-Bildschirmkoordinate des Mauszeigers ab.</returns>
        Public Shadows ReadOnly Property Y As Integer
            Get
                Return _DragEventArgs.Y
            End Get
        End Property

#End Region '/ Add Shadow Properties

    End Class

End Namespace
