Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.Drawing
Imports RenraRia.Skin

Namespace RenraRia.Grid

  ''' <summary>
  ''' DataGridViewCell Datentyp für das ColorButton-Steuerelement.
  ''' </summary>
  Public Class ColorButtonCell : Inherits DataGridViewCell : Implements DataGridView.CellSpan

#Region "‘ Private Felder/Variablen/Konstanten eines Objekts"
    Private _ValueType As Type = GetType(String)
#End Region

#Region "‘ Definieren der präsentierten Elemente der Zelle"
    ''' <summary>
    ''' Das dargestellte Format des Buttons u. a. mit Rand und Hintergrund.
    ''' </summary>
    Public Property Format As ColorButton.ColorButtonStyle = ColorButton.ColorButtonStyle.Standard
    ''' <summary>
    ''' Ausrichtung des Bildes innerhalb seines Zellenbereichs.
    ''' </summary>
    Public Property ImageAlignment As System.Drawing.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
    ''' <summary>
    ''' Ausrichtung des Textes zum Zellenbereich.
    ''' </summary>
    Public Property TextAlignment As System.Drawing.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
    ''' <summary>
    ''' Anordnung von Text und Bild zueinander.
    ''' </summary>
    Public Property TextImageRelation As TextImageRelation = TextImageRelation.Overlay
    ''' <summary>
    ''' Art und Richtung der 3D-Umrandung.
    ''' </summary>
    Public Property Text3D As ColorButton.Text3DDirection = ColorButton.Text3DDirection.None
    ''' <summary>
    ''' Anzeige und Färbung der Hintergrundfläche in der Zelle. Voraussetzung
    ''' ist die korrekte Einstellung der Farben, dabei Selection und BackColor.
    ''' </summary>
    Public Property CellBackColor As Color = Color.Empty
    ''' <summary>
    ''' Wenn der Wert True beträgt, wird beim Auswählen einer Zelle der Hintergrund
    ''' gezeichnet. Ist der Wert False, nur die Beschriftung. Dieses Attribut gilt
    ''' nicht, wenn die Zelle im bearbeitenbenen Zustand ist.
    ''' </summary>
    Public Property DrawCellSelection As Boolean = True
    ''' <summary>
    ''' True, ist es die automatische Anpassung des Bilder zum Button oder zur Zelle.
    ''' </summary>
    ''' <remarks>Mit dieser Eigenschaft lasst sich das Bild auch verzerrt anzeigen.</remarks>
    Public Property StretchImage As Boolean = False
    ''' <summary>
    ''' Bei Aktivierung setzt die automatische Zeilenumbrüche bei unsichtbaren Texten.
    ''' </summary>
    Public Property Wrap As Boolean
    ''' <summary>
    ''' Angabe des Textabstands in die Zelle ringsherum. Der Wert wird in Piktel angegeben.
    ''' </summary>
    Public Property Padding As New Padding(0)
#End Region

#Region "‘ Neuimplementierung der geerbten Objekt-/Klassen-Methoden"
    Public Sub New()
      Call MyBase.New()
    End Sub

    Public Sub New(ByVal Format As ColorButton.ColorButtonStyle)
      Call MyBase.New()
      Me.Format = Format
    End Sub

    ' Das angegebene Editing-Control bearbeiten und passent für die Zelle vorbereiten.
    Public Overrides Sub InitializeEditingControl(ByVal RowIndex As Integer, ByVal InitialFormattedValue As Object, ByVal CellStyle As DataGridViewCellStyle)
      MyBase.InitializeEditingControl(RowIndex, InitialFormattedValue, CellStyle)
      Dim ctl As ColorButtonEditingControl = DirectCast(DataGridView.EditingControl, ColorButtonEditingControl)
      With ctl
        .Format = _Format
        .TextImageRelation = _TextImageRelation
        .ImageAlign = _ImageAlignment
        .TextAlign = _TextAlignment
        .Wrap = _Wrap
        .Padding = _Padding
        .StretchImage = _StretchImage
        .Text3D = _Text3D
        Select Case True
          Case TypeOf Value Is String
            .Text = CStr(Value)

          Case TypeOf Value Is Image
            .Image = CType(Value, Image)

          Case TypeOf Value Is ColorButtonValue
            With DirectCast(Value, ColorButtonValue)
              ctl.Text = .Text
              ctl.Image = .Image
            End With
        End Select
      End With
    End Sub

    Public Function PositionEditingPanel() As Rectangle Implements DataGridView.CellSpan.PositionEditingPanel
    End Function

    ' Liefert den Typ des formatierten Zellenwertes zurück.
    Public Overrides ReadOnly Property FormattedValueType As Type
      Get
        Return _ValueType
      End Get
    End Property

    ' Analysiert den formatierten Wert mit dem bestehenden Format und ggf. Converstypen.
    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle,
                                                  ByVal formattedValueTypeConverter As TypeConverter,
                                                  ByVal valueTypeConverter As TypeConverter) As Object
      Return formattedValue
    End Function

    ' Der Typ des Editor-Control.
    Public Overrides ReadOnly Property EditType As Type
      Get
        Return GetType(ColorButtonEditingControl)
      End Get
    End Property

    ' Schreibt/liest den Datentyp der Zelle.
    Public Overrides Property ValueType As Type
      Get
        Return _ValueType
      End Get
      Set(ByVal value As Type)
        Select Case True
          Case (value Is GetType(String))
            _ValueType = value
          Case (value Is GetType(Image))
            _ValueType = value
          Case (value Is GetType(ColorButtonValue))
            _ValueType = value
          Case Else
            Throw New ArgumentException(value.FullName & " ist kein gültigt Datentyp.")
        End Select
      End Set
    End Property

    ' Neue Zeilen erhalten keinen Vorgabewert.
    Public Overrides ReadOnly Property DefaultNewRowValue As Object
      Get
        Return Nothing
      End Get
    End Property

    ' Zeichnet die Zelle auf die entsprechende Ausgabefläche.
    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
      Dim singleHorizontalBorderAdded As Boolean, singleVerticalBorderAdded As Boolean

      ' Wird irgendwoher der Aufruf nicht über den Aufruf <dgv.InvalideBounds> o. ä. erreicht, ist ggf.
      ' die Hintergrundfall und der Rahmen nicht neu sichtbar, sonder lediglich der Inhalt der Zelle,
      ' weil der Button aufgrund seines 3D-Effekts nicht überall einen Hintergrund hat. Je nach Ein-
      ' stellung "SelectionMode" usw. wird so nicht die gesammte Zelle aktualisiert (mit Hintergund und
      ' Rahmen etc.), sondern nur der Inhalt der Zelle (Button). Alternativ kann auch eine Prüfung
      ' einbezogen werden, ob die Button-Rect die gesammte Zelle überlagert.
      ' _Bounds ist die berechnete gesammte Zellengebrenze aller Spalten.

      ' Das Aktualisieren der Zelle muss auch alle Rahmen-Elemente enthalten.
      _Bounds = Dialog.Routinen.DataGridView.CalculateSpanBounds(Me, rowIndex)
      If ColumnSpan = 1 Then _Bounds.Width += 1

      ' Die Zeichen auf die sichtbare Ausgabefläche begrenzen.
      Dim clipRect As Rectangle = Dialog.Routinen.DataGridView.CalculateClientBounds(Me.DataGridView)
      clipRect = Rectangle.Intersect(_Bounds, clipRect)
      Dim gs As GraphicsState = g.Save
      Dim borderStyle As DataGridViewAdvancedBorderStyle = Dialog.Routinen.DataGridView.GetDataGridViewAdvancedBorderStyle(Me, advancedBorderStyle, rowIndex, ColumnIndex, singleVerticalBorderAdded, singleHorizontalBorderAdded)
      Try

        g.SetClip(clipRect)

        ' Ermitteln der Gesammtbegrenzung aller Rahmen-Elemente der Zelle. Die cellBounds
        ' beinhaltet lediglich die Zellengebrenzung für den Inhalt, welche sich ohne Rahmen-
        ' Elementen von cellBounds unterscheidet. Die errechneten Rahmen-Elemente an den Spalten-
        ' enden können dadurch berücksichtigt werden. Die Funktion liefert den Inhalt der Zelle
        ' ohne diese Rahmen-Elemente. Dieser Bereich wird für die Prüfung der Maus-Interaktionen
        ' zur Zelle verwendet.
        Dim paintBounds As Rectangle = Dialog.Routinen.DataGridView.CalcContentBounds(Me, _Bounds, borderStyle, singleVerticalBorderAdded, singleHorizontalBorderAdded, True)
        If (paintParts And DataGridViewPaintParts.Background) <> 0 Then
          If DrawCellSelection AndAlso Selected Then
            If (paintParts And DataGridViewPaintParts.SelectionBackground) <> 0 Then
              Using br As New SolidBrush(cellStyle.SelectionBackColor)

                g.FillRectangle(br, paintBounds)

              End Using
            End If
          Else
            If CellBackColor = Color.Empty Then
              Using br As New SolidBrush(cellStyle.BackColor)

                g.FillRectangle(br, paintBounds)

              End Using
            Else
              Using br As New SolidBrush(CellBackColor)

                g.FillRectangle(br, paintBounds)

              End Using
            End If
          End If
        End If

        Using BP As New Button.ButtonProperties(_Format, _State = PushButtonState.Pressed, False)

          With BP
            ' Markierung IN/DESMARKIERT
            .ForeColor = cellStyle.ForeColor
            If (paintParts And DataGridViewPaintParts.ContentBackground) <> 0 Then
              .BackColor = cellStyle.BackColor
            Else
              .BackColor = Color.Empty ' Im Zustand 'In Bearbeitung' Hintergrundfarbe
            End If

            ' Ausrichtung Text u. Bild
            .TextAlignment = _TextAlignment
            .TextImageRelation = _TextImageRelation
            .ImageAlignment = _ImageAlignment
            .Wrap = _Wrap
            .Padding = _Padding
            .StretchImage = _StretchImage
            .Text3D = _Text3D

            ' Anpassen der Zellengröße. Die Zelle ist hier kleiner als sie erzeugt wird. Ist dieser 
            ' Umstand anzupassen, ist dieser entsprechen zu vergrößern.
            ' Selbstzeichnung der Zelle wird verändert, da diese kleiner dargestellt werden soll,
            ' als sie erzeugt wurde. Dieses muss hier angepasst werden (vergrößern).
            Dim r As Rectangle = paintBounds
            Select Case _ControlStyle
              Case Dialog.Routinen.DataGridView.ControlStyle.Grid
                Select Case Skin.Skin.SkinStyle
                  Case Skin.Skin.SkinStyleMember.Vista : r.Width -= 1
                  Case Else
                    r.Inflate(-1, -1)
                    If ColumnSpan > 1 Then r.Width -= 1
                End Select
              Case Dialog.Routinen.DataGridView.ControlStyle.Control
                Select Case Skin.Skin.SkinStyle
                  Case Skin.Skin.SkinStyleMember.Vista
                    r.X -= 1
                    r.Width += 1
                    If ColumnSpan = 1 Then r.Width += 1
                    r.Y -= 1
                    r.Height += 2
                  Case Else
                    If ColumnSpan > 1 Then r.Width -= 1
                End Select
            End Select

            ' Buttonanzeige.
            Select Case True
              Case TypeOf formattedValue Is String : .Paint(DataGridView, cellStyle, CStr(formattedValue), Nothing, r, g, _Focused, _State)
              Case TypeOf formattedValue Is Image : .Paint(DataGridView, cellStyle, String.Empty, DirectCast(formattedValue, Image), r, g, _Focused, _State)
              Case TypeOf formattedValue Is ColorButtonValue
                With DirectCast(formattedValue, ColorButtonValue)
                  BP.Paint(DataGridView, cellStyle, .Text, .Image, r, g, _Focused, _State)
                End With
              Case Else : .Paint(DataGridView, cellStyle, String.Empty, Nothing, r, g, _Focused, _State)
            End Select
          End With

        End Using ' .Paint()

      Finally : g.Restore(gs) ' Die Zeichen auf die sichtbare Ausgabefläche begrenzung zurüch setzen.
      End Try

      ' Das Zeichnen der Umrandung der Zelle relevant zur Rahmenart und der Spalten- und Zeilen-
      ' position. Unterstützt werden: Single, InsetDouble, Raised, Sunken, RaisedDouble. Der Wert
      ' 'None' ist ohne Wirkung!
      If (paintParts And DataGridViewPaintParts.Border) <> 0 Then
        Dialog.Routinen.DataGridView.PaintBorder(Me, g, clipBounds, cellBounds, cellStyle, borderStyle, singleVerticalBorderAdded, singleHorizontalBorderAdded)
      End If
    End Sub

#Region "‘ Neuimplementierung der geerbten Ereignis-Methoden"
    Protected Overrides Function MouseLeaveUnsharesRow(ByVal rowIndex As Integer) As Boolean
      If rowIndex > -1 Then DataGridView.Invalidate(_Bounds)
      Return MyBase.MouseLeaveUnsharesRow(rowIndex)
    End Function

    Protected Overrides Function MouseEnterUnsharesRow(ByVal rowIndex As Integer) As Boolean
      If rowIndex > -1 Then DataGridView.Invalidate(_Bounds)
      Return MyBase.MouseEnterUnsharesRow(rowIndex)
    End Function

    Protected Overrides Function MouseDownUnsharesRow(ByVal e As DataGridViewCellMouseEventArgs) As Boolean
      If RowIndex > -1 Then DataGridView.Invalidate(_Bounds)
      Return MyBase.MouseDownUnsharesRow(e)
    End Function

    Protected Overrides Function MouseUpUnsharesRow(ByVal e As DataGridViewCellMouseEventArgs) As Boolean
      If RowIndex > -1 Then DataGridView.InvalidateRow(RowIndex)
      Return MyBase.MouseUpUnsharesRow(e)
    End Function

    ' Setzt/liefert dass der Button im Focus ist. Dieser Wert wird automatisch gesetzt und rückgesetz,
    ' um im Grid die Selektion anzuzeigen, wenn im Control nicht der Focus gesetzt ist.
    <Browsable(False)>
    <[ReadOnly](True)>
    Public Property Focused As Boolean

    ' Wird aufgerufen, wenn die Zelle fokusiert wird.
    Protected Overrides Function EnterUnsharesRow(rowIndex As Integer, throughMouseClick As Boolean) As Boolean
      _Focused = True
      If rowIndex > -1 Then DataGridView.Invalidate(_Bounds)
      Return MyBase.EnterUnsharesRow(rowIndex, throughMouseClick)
    End Function

    ' Wird aufgerufen, wenn die Zelle nicht mehr fokusiert ist.
    Protected Overrides Function LeaveUnsharesRow(rowIndex As Integer, throughMouseClick As Boolean) As Boolean
      _Focused = False
      If rowIndex > -1 Then DataGridView.Invalidate(_Bounds)
      Return MyBase.LeaveUnsharesRow(rowIndex, throughMouseClick)
    End Function
#End Region
#End Region

#Region "‘ SpanCell Interface"
    Protected _ColumnSpan As Integer = 1, _RowSpan As Integer = 1
    Public Overridable Property ColumnSpan As Integer Implements DataGridView.CellSpan.ColumnSpan
      Get
        Return _ColumnSpan
      End Get
      Set(ByVal value As Integer)
        If value <= 0 Then Throw New ArgumentOutOfRangeException("ColumnSpan cannot be less than 1.")
        _ColumnSpan = value
      End Set
    End Property

    Public Overridable Property RowSpan As Integer Implements DataGridView.CellSpan.RowSpan
      Get
        Return _RowSpan
      End Get
      Set(ByVal value As Integer)
        If value <= 0 Then Throw New ArgumentOutOfRangeException("RowSpan cannot be less than 1.")
        _RowSpan = value
      End Set
    End Property

    Public Function CalculateSpanBounds(Optional rowIndex As Integer = -1) As Rectangle Implements DataGridView.CellSpan.CalculateSpanBounds
      Return Dialog.Routinen.DataGridView.CalculateSpanBounds(Me, rowIndex)
    End Function
#End Region

    ' Zur Verfügung Stellen des Zellenwert.
    Public ReadOnly Property Cell As DataGridViewCell Implements DataGridView.CellSpan.Cell
      Get
        Return Me
      End Get
    End Property

#Region "‘ Objekt spezifische Öffentliche Eigenschaften"
#Region "‘ Cell Status"
    Protected _Bounds As Rectangle, _State As PushButtonState = PushButtonState.Normal
    Protected Overrides Sub OnMouseLeave(ByVal rowIndex As Integer)
      _State = PushButtonState.Normal
      DataGridView.Invalidate(_Bounds)
      MyBase.OnMouseLeave(rowIndex)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal rowIndex As Integer)
      _State = PushButtonState.Hot
      DataGridView.Invalidate(_Bounds)
      MyBase.OnMouseEnter(rowIndex)
    End Sub

    Private _Mouseweiterleitung As Boolean = False
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
      _Mouseweiterleitung = True : OnMouseMove(e)
      MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
      _Mouseweiterleitung = True : OnMouseMove(e)
      MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
      Dim r As Rectangle = _Bounds, s As PushButtonState = PushButtonState.Normal
      r.Location = Point.Empty
      If r.Contains(e.Location) Then
        If (e.Button And System.Windows.Forms.MouseButtons.Left) <> 0 Then
          s = PushButtonState.Pressed
        Else
          s = PushButtonState.Hot
        End If
      Else
        s = PushButtonState.Normal
      End If
      If _State <> s Then
        _State = s
        DataGridView.Invalidate(_Bounds)
      End If
      If _Mouseweiterleitung Then
        _Mouseweiterleitung = False
      Else
        MyBase.OnMouseMove(e)
      End If
    End Sub
#End Region

#Region "‘ Tastatur-Navigation"
    ' Tastatureingaben für die Navigation über zusammengefasste Zellen weiterleiten.
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs, ByVal rowIndex As Integer)
      Dialog.Routinen.DataGridView.CellKeyDownHandler(Me, e, rowIndex, ColumnIndex)
      MyBase.OnKeyDown(e, rowIndex)
    End Sub

    Public Sub SelectAboveCell(Optional ByVal rowIndex As Integer = -1) Implements DataGridView.CellSpan.SelectAboveCell
      Dialog.Routinen.DataGridView.SelectAboveCell(Me, rowIndex, True)
    End Sub

    Public Sub SelectBelowCell(Optional ByVal rowIndex As Integer = -1) Implements DataGridView.CellSpan.SelectBelowCell
      Dialog.Routinen.DataGridView.SelectBelowCell(Me, rowIndex, True)
    End Sub

    Public Sub SelectLeftCell(Optional ByVal rowIndex As Integer = -1) Implements DataGridView.CellSpan.SelectLeftCell
      Dialog.Routinen.DataGridView.SelectLeftCell(Me, rowIndex, True)
    End Sub

    Public Sub SelectNextCell(Optional ByVal rowIndex As Integer = -1) Implements DataGridView.CellSpan.SelectNextCell
      Dialog.Routinen.DataGridView.SelectNextCell(Me, rowIndex, True)
    End Sub

    Public Sub SelectPrevCell(Optional ByVal rowIndex As Integer = -1) Implements DataGridView.CellSpan.SelectPrevCell
      Dialog.Routinen.DataGridView.SelectPrevCell(Me, rowIndex, True)
    End Sub

    Public Sub SelectRightCell(Optional ByVal rowIndex As Integer = -1) Implements DataGridView.CellSpan.SelectRightCell
      Dialog.Routinen.DataGridView.SelectRightCell(Me, rowIndex, True)
    End Sub
#End Region

    ' Setzt die Steuerelement Design-Art, welche auch in dem Control verwendet wird.
    ' Dadurch kann in dieser Zeichen-Fastory eventuell das Zeichnen noch einfacher
    ' geteilt werden.
    Private _ControlStyle As DataGridView.ControlStyle
    Public Property ControlStyle As DataGridView.ControlStyle Implements DataGridView.CellSpan.ControlStyle
      Get
        Return _ControlStyle
      End Get
      Set(value As DataGridView.ControlStyle)
        _ControlStyle = value
      End Set
    End Property

#End Region

    Public ReadOnly Property SpanCellBounds(Optional ByVal rowIndex As Integer = -1) As Rectangle
      Get
        If _Bounds = Rectangle.Empty AndAlso rowIndex > -1 Then
          _Bounds = Dialog.Routinen.DataGridView.CalculateSpanBounds(Me, rowIndex)
        End If
        Return _Bounds
      End Get
    End Property

    Protected ReadOnly Property StdBorderWidths() As Rectangle
      Get
        If DataGridView Is Nothing Then Return Rectangle.Empty

        Dim adjust As New DataGridViewAdvancedBorderStyle
        Dim ab As DataGridViewAdvancedBorderStyle = _
          Me.AdjustCellBorderStyle(DataGridView.AdvancedCellBorderStyle, adjust, False, False, False, False)
        Return BorderWidths(ab)
      End Get
    End Property

    ' Legt den Zellen-Autosize fest.
    Private Enum AutoAdjust As Integer
      Both = 0
      Height
      Width
    End Enum

    ' Ermittelt aus der vorgegebenen Größe die frei anzupassende Dimension.
    Private Shared Function TranslateAutoSizeMode(ByVal constraintSize As Size) As AutoAdjust
      If constraintSize.Width < 0 OrElse constraintSize.Height < 0 Then
        Throw New ArgumentException("Unbekannter AutoSizeColumnMode." & constraintSize.ToString())
      End If
      If constraintSize.Width = 0 Then
        If constraintSize.Height = 0 Then Return AutoAdjust.Both
        Return AutoAdjust.Width
      End If
      If constraintSize.Height = 0 Then Return AutoAdjust.Height
      Throw New ArgumentException("Unbekannter AutoSizeColumnMode." & constraintSize.ToString())
    End Function

    ' Ermittelt die Textformatierung aus Ausrichtung, Umbruch und Leserichtung.
    Private Shared Function GetTextFormatting(ByVal rightToLeft As Boolean, ByVal alignment As DataGridViewContentAlignment, ByVal wrapping As DataGridViewTriState) As TextFormatFlags
      Dim tff As TextFormatFlags
      Select Case alignment
        Case DataGridViewContentAlignment.TopLeft
          tff = TextFormatFlags.Top
          If rightToLeft Then tff = tff Or TextFormatFlags.Right Else tff = tff Or TextFormatFlags.Left
        Case DataGridViewContentAlignment.TopCenter : tff = TextFormatFlags.Top Or TextFormatFlags.HorizontalCenter
        Case DataGridViewContentAlignment.TopRight
          tff = TextFormatFlags.Top
          If rightToLeft Then tff = tff Or TextFormatFlags.Left Else tff = tff Or TextFormatFlags.Right
        Case DataGridViewContentAlignment.MiddleLeft
          tff = TextFormatFlags.VerticalCenter
          If rightToLeft Then tff = tff Or TextFormatFlags.Right Else tff = tff Or TextFormatFlags.Left
        Case DataGridViewContentAlignment.MiddleCenter : tff = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter
        Case DataGridViewContentAlignment.MiddleRight
          tff = TextFormatFlags.VerticalCenter
          If rightToLeft Then tff = tff Or TextFormatFlags.Left Else tff = tff Or TextFormatFlags.Right
        Case DataGridViewContentAlignment.BottomLeft
          tff = TextFormatFlags.Bottom
          If rightToLeft Then tff = tff Or TextFormatFlags.Right Else tff = tff Or TextFormatFlags.Left
        Case DataGridViewContentAlignment.BottomCenter : tff = TextFormatFlags.Bottom Or TextFormatFlags.HorizontalCenter
        Case DataGridViewContentAlignment.BottomRight
          tff = TextFormatFlags.Bottom
          If rightToLeft Then tff = tff Or TextFormatFlags.Left Else tff = tff Or TextFormatFlags.Right
        Case Else : tff = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter
      End Select
      Select Case wrapping
        Case DataGridViewTriState.False : tff = tff Or TextFormatFlags.SingleLine
        Case Else : tff = tff Or TextFormatFlags.WordBreak
      End Select
      tff = tff Or TextFormatFlags.NoPrefix Or TextFormatFlags.PreserveGraphicsClipping
      If rightToLeft Then tff = tff Or TextFormatFlags.RightToLeft
      Return tff
    End Function

    ' Die Funktion der Basisklasse wird übernommen und für die benötigte Methode angepasst.
    Protected Overrides Function GetPreferredSize(ByVal graphics As System.Drawing.Graphics, ByVal cellStyle As DataGridViewCellStyle, ByVal rowIndex As Integer, ByVal constraintSize As Size) As Size
      With DataGridView
        If Not (DataGridView IsNot Nothing) Then Return New Size(-1, -1)
        Dim dgvCellStyle As DataGridViewCellStyle = cellStyle
        If dgvCellStyle Is Nothing Then Throw New ArgumentNullException("cellStyle")

        Dim xThick As Integer = 0
        Dim yThick As Integer = 0

        ' Adjust the specified constraint size for DataGridView padding and borders.
        ' The DataGridView will pass a constraint size whose width or height is zero when it needs the cell's preferred 
        ' height based on a specific width or its preferred width based on a specific height respectively.
        Dim adjustmentWidth As Integer = 0
        Dim adjustmentHeight As Integer = 0

        Dim borderWidths As Rectangle = StdBorderWidths
        xThick = borderWidths.Left + borderWidths.Width
        yThick = borderWidths.Top + borderWidths.Height

        adjustmentWidth = xThick + cellStyle.Padding.Horizontal
        adjustmentHeight = yThick + cellStyle.Padding.Vertical

        Dim adjustment As AutoAdjust = TranslateAutoSizeMode(constraintSize)
        Dim valstr As String = TryCast(Me.FormattedValue, String)
        If String.IsNullOrEmpty(valstr) Then valstr = String.Empty

        ' Determine the text formatting.
        Dim hp As New Controls.Hack.ExecutePrivateProperty(DataGridView)
        Dim textFormat As TextFormatFlags = GetTextFormatting(CBool(hp("RightToLeftInternal")), _
                                                              cellStyle.Alignment, cellStyle.WrapMode)

        ' work out the core preferredSize
        Dim preferredSize As Size
        If cellStyle.WrapMode = DataGridViewTriState.[True] AndAlso valstr.Length > 1 Then
          Select Case adjustment
            Case AutoAdjust.Height
              preferredSize = New Size(0, MeasureTextHeight(graphics, valstr, cellStyle.Font, Math.Max(1, constraintSize.Width - adjustmentWidth), textFormat))
            Case AutoAdjust.Width
              preferredSize = New Size(MeasureTextWidth(graphics, valstr, cellStyle.Font, Math.Max(1, constraintSize.Height - adjustmentHeight - 1 - 1), textFormat), 0)
            Case Else
              preferredSize = MeasureTextPreferredSize(graphics, valstr, cellStyle.Font, 5.0F, textFormat)
          End Select
        Else
          Select Case adjustment
            Case AutoAdjust.Height
              preferredSize = New Size(0, MeasureTextSize(graphics, valstr, cellStyle.Font, textFormat).Height)
            Case AutoAdjust.Width
              preferredSize = New Size(MeasureTextSize(graphics, valstr, cellStyle.Font, textFormat).Width, 0)
            Case Else
              preferredSize = MeasureTextSize(graphics, valstr, cellStyle.Font, textFormat)
          End Select
        End If

        ' include padding and adjustments
        Select Case adjustment
          Case AutoAdjust.Both, AutoAdjust.Width
            preferredSize.Width += adjustmentWidth
            If Me.DataGridView.ShowCellErrors Then preferredSize.Width = Math.Max(preferredSize.Width, adjustmentWidth + 8 + 12)
        End Select
        Select Case adjustment
          Case AutoAdjust.Both, AutoAdjust.Height
            Dim marginTop As Integer = If(cellStyle.WrapMode = DataGridViewTriState.[True], 1, 2)
            preferredSize.Height += marginTop + 1 + adjustmentHeight
            If DataGridView.ShowCellErrors Then preferredSize.Height = Math.Max(preferredSize.Height, adjustmentHeight + 8 + 11)
        End Select

        Return preferredSize
      End With
    End Function

    ' Liefert für die Zwischenablage keinen Inhalt.
    Protected Overrides Function GetClipboardContent(rowIndex As Integer, firstCell As Boolean, lastCell As Boolean, inFirstRow As Boolean, inLastRow As Boolean, format As String) As Object
      Return String.Empty
    End Function

  End Class

End Namespace
