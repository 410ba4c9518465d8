' Draws a push-button inside a DataGridView cell that can span several columns and rows, showing a
' string, an image, or a ColorButtonValue that carries both text and image. Paint gets the spanned
' rectangle from the shared grid routines, stores it in _Bounds, fills the background and hands
' the content to ButtonProperties along with the current _State and _Focused flags. The mouse
' handlers and the Enter/Leave hooks change _State and _Focused and invalidate the stored _Bounds,
' so those repaints only cover a real area once Paint has run at least once. Key handling and
' moves to neighbouring cells go to the shared grid routines, and GetPreferredSize sizes the cell
' from its formatted text alone.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms.VisualStyles

Imports RenraRia.Dialog.Routinen.Drawing.Button
Imports RenraRia.Dialog.Routinen.Drawing.String
Imports RenraRia.Dialog.Routinen.DataGridView
Imports RenraRia.Dialog.Routinen.Controls.Hack
Imports App.Grid

Namespace RenraRia.Grid
    ''' <summary>
    ''' Button cell that also implements CellSpan, so the shared span, border and navigation
    ''' routines can work with it through that interface.
    ''' </summary>
    Public Class ColorButtonCell
        Inherits DataGridViewCell
        Implements CellSpan

#Region "General"
        ''' <summary>
        ''' Spanned rectangle of the cell in grid coordinates, set on every Paint and read by every
        ''' Invalidate call below; it stays Rectangle.Empty until the first paint.
        ''' </summary>
        Protected _Bounds As Rectangle
        ''' <summary>
        ''' Visual state of the button (Normal, Hot or Pressed), written by the mouse handlers and
        ''' read by Paint when it draws the button.
        ''' </summary>
        Protected _State As PushButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal

#Region "CellStyle"
        ''' <summary>
        ''' Backs both ValueType and FormattedValueType, so the formatted value always has the same
        ''' type as the stored value and ParseFormattedValue can return it unchanged.
        ''' </summary>
        Private _ValueType As Type = GetType(String)
        Private _Format As ColorButton.ColorButtonStyle = _
            ColorButton.ColorButtonStyle.Standard
        Private _ImageAlignment As System.Drawing.ContentAlignment = _
            System.Drawing.ContentAlignment.MiddleCenter
        Private _TextAlignment As System.Drawing.ContentAlignment = _
            System.Drawing.ContentAlignment.MiddleCenter
        Private _TextImageRelation As TextImageRelation = _
            TextImageRelation.Overlay
        Private _Text3D As ColorButton.Text3DDirection = _
            ColorButton.Text3DDirection.None
        ''' <summary>
        ''' Color.Empty means "no own color": Paint then fills with the cell style's BackColor.
        ''' </summary>
        Private _CellBackColor As System.Drawing.Color = Color.Empty
        ''' <summary>
        ''' When True, a selected cell is filled with the style's SelectionBackColor instead of its
        ''' normal background.
        ''' </summary>
        Private _DrawCellSelection As Boolean = True
        Private _StretchImage As Boolean = False
        Private _Wrap As Boolean
        Private _Padding As Padding = New Padding(0)

        Public Property Format As ColorButton.ColorButtonStyle
            Get
                Return _Format
            End Get
            Set(ByVal value As ColorButton.ColorButtonStyle)
                _Format = value
            End Set
        End Property
        Public Property ImageAlignment() As System.Drawing.ContentAlignment
            Get
                Return _ImageAlignment
            End Get
            Set(ByVal value As System.Drawing.ContentAlignment)
                _ImageAlignment = value
            End Set
        End Property
        Public Property TextAlignment As System.Drawing.ContentAlignment
            Get
                Return _TextAlignment
            End Get
            Set(ByVal value As System.Drawing.ContentAlignment)
                _TextAlignment = value
            End Set
        End Property
        Public Property TextImageRelation As TextImageRelation
            Get
                Return _TextImageRelation
            End Get
            Set(ByVal value As TextImageRelation)
                _TextImageRelation = value
            End Set
        End Property
        Public Property Text3D As ColorButton.Text3DDirection
            Get
                Return _Text3D
            End Get
            Set(ByVal value As ColorButton.Text3DDirection)
                _Text3D = value
            End Set
        End Property
        Public Property CellBackColor As Color
            Get
                Return _CellBackColor
            End Get
            Set(ByVal value As Color)
                _CellBackColor = value
            End Set
        End Property
        Public Property DrawCellSelection As Boolean
            Get
                Return _DrawCellSelection
            End Get
            Set(ByVal value As Boolean)
                _DrawCellSelection = value
            End Set
        End Property
        Public Property StretchImage As Boolean
            Get
                Return _StretchImage
            End Get
            Set(ByVal value As Boolean)
                _StretchImage = value
            End Set
        End Property
        Public Property Wrap As Boolean
            Get
                Return _Wrap
            End Get
            Set(ByVal value As Boolean)
                _Wrap = value
            End Set
        End Property
        Public Property Padding As Padding
            Get
                Return _Padding
            End Get
            Set(ByVal value As Padding)
                _Padding = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Leaves every style setting at its field default, which includes the Standard format.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Sets only the button format; every other style setting keeps its field default.
        ''' </summary>
        Public Sub New(ByVal Format As ColorButton.ColorButtonStyle)
            _Format = Format
        End Sub
#End Region

#Region "Edit"
        ''' <summary>
        ''' Copies this cell's button settings onto the grid's current editing control, then loads
        ''' the text and/or image from the cell Value. The cast fails if the grid's EditingControl
        ''' is not a ColorButtonEditingControl.
        ''' </summary>
        Public Overrides Sub InitializeEditingControl( _
            ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, _
            ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)
            MyBase.InitializeEditingControl( _
                rowIndex, initialFormattedValue, dataGridViewCellStyle)

            Dim Panel As ColorButtonEditingControl = DirectCast(DataGridView.EditingControl, ColorButtonEditingControl)

            With Panel
                .Format = _Format
                .TextImageRelation = _TextImageRelation

                .ImageAlign = _ImageAlignment
                .TextAlign = _TextAlignment

                .Wrap = _Wrap
                .Padding = _Padding

                .StretchImage = _StretchImage

                .Text3D = _Text3D

                ' The Value is picked apart by runtime type; for Nothing or any other type, no
                ' case matches and the control's Text and Image stay as they were.
                Select Case True

                    Case TypeOf Value Is String
                        .Text = CStr(Me.Value)

                    Case TypeOf Value Is Image
                        .Image = DirectCast(Me.Value, System.Drawing.Image)

                    ' A ColorButtonValue supplies both parts, so both Text and Image are set from
                    ' it.
                    Case TypeOf Value Is ColorButtonValue
                        Dim Wert As ColorButtonValue = _
                            DirectCast(Value, ColorButtonValue)

                        .Text = Wert.Text
                        .Image = Wert.Image
                        Wert = Nothing

                End Select
            End With
        End Sub

        Public Function PositionEditingPanel() As Rectangle Implements CellSpan.PositionEditingPanel
            Return PositionEditingPanel
        End Function

        ''' <summary>
        ''' Follows the ValueType setter, so the formatted value is always a String, Image or
        ''' ColorButtonValue.
        ''' </summary>
        Public Overrides ReadOnly Property FormattedValueType() As System.Type
            Get
                Return _ValueType
            End Get
        End Property

        ''' <summary>
        ''' No conversion is done: the formatted value already has the value type, so it is returned
        ''' as it is.
        ''' </summary>
        Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, _
            ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
            ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, _
            ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object

            Return formattedValue
        End Function

        ''' <summary>
        ''' Returning Nothing means the cell itself names no editing control type for the grid to
        ''' create.
        ''' </summary>
        Public Overrides ReadOnly Property EditType() As System.Type
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Only three types are accepted. The check uses type identity, so a subclass is rejected:
        ''' setting GetType(Bitmap) ends in the ArgumentException even though a Bitmap is an Image.
        ''' </summary>
        Public Overrides Property ValueType() As Type
            Get
                Return _ValueType
            End Get
            Set(ByVal value As Type)
                Select Case True

                    Case value Is GetType(String)
                        _ValueType = value

                    Case value Is GetType(Image)
                        _ValueType = value

                    Case value Is GetType(ColorButtonValue)
                        _ValueType = value

                    Case Else
                        Throw New ArgumentException( _
                             value.FullName & " type is not supported")
                End Select
            End Set
        End Property

        ''' <summary>
        ''' A new row starts with Nothing, which Paint draws as a button with no text and no image.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultNewRowValue() As Object
            Get
                Return Nothing
            End Get
        End Property
#End Region

#Region "Paint"
        ''' <summary>
        ''' Paints over the whole spanned area rather than just cellBounds. Background and button
        ''' are drawn under a clip that is restored in Finally, and the border is drawn afterwards
        ''' with the grid's original clip and cell bounds.
        ''' </summary>
        Protected Overrides Sub Paint _
            (ByVal g As System.Drawing.Graphics, _
             ByVal clipBounds As System.Drawing.Rectangle, _
             ByVal cellBounds As System.Drawing.Rectangle, _
             ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, _
             ByVal value As Object, ByVal formattedValue As Object, _
             ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
             ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, _
             ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

            ' Both flags are passed to GetDataGridViewAdvancedBorderStyle, then on to
            ' CalcContentBounds and PaintBorder, so all three border steps see the same values.
            Dim AllesAnzeigen As Boolean
            Dim BorderWidths2 As Boolean
            ' The result is stored in the field so the mouse and focus handlers can later
            ' invalidate exactly this area.
            _Bounds = RenraRia.Dialog.Routinen.DataGridView.CalculateSpanBounds(Me, rowIndex)

            ' A single-column cell gets one extra pixel of width; spanning cells keep the width
            ' the span routine returns.
            If ColumnSpan = 1 Then
                _Bounds.Width += 1
            End If

            ' Clip is the part of the span that lies inside the grid's client area. This keeps a
            ' span reaching past the visible columns or rows from drawing outside it.
            Dim clipBounds2 As Rectangle = CalculateClientBounds(DataGridView)
            clipBounds2 = Rectangle.Intersect(_Bounds, clipBounds2)

            ' Saved so the clip set below can be undone in Finally, even if painting throws.
            Dim grState As GraphicsState = g.Save

            advancedBorderStyle = _
                GetDataGridViewAdvancedBorderStyle(Me, advancedBorderStyle, rowIndex, _
                    ColumnIndex, AllesAnzeigen, BorderWidths2)

            Try
                g.SetClip(clipBounds2)

                Dim contentBounds As Rectangle = _
                    CalcContentBounds(DirectCast(Me, DataGridViewCell), _Bounds, advancedBorderStyle, AllesAnzeigen, BorderWidths2, True)

                ' Background fill follows three rules in order: selection color if the cell shows
                ' selection and is selected, else CellBackColor when it is set, else the style's
                ' BackColor. A selected cell whose paintParts lack SelectionBackground gets no
                ' fill at all.
                If (paintParts And DataGridViewPaintParts.Background) <> 0 Then
                    If DrawCellSelection AndAlso Selected Then
                        If (paintParts And DataGridViewPaintParts.SelectionBackground) <> 0 Then
                            Using _
                                backBrush As SolidBrush = _
                                New SolidBrush(cellStyle.SelectionBackColor)

                                g.FillRectangle(backBrush, contentBounds)
                            End Using
                        End If
                    Else
                        If CellBackColor = Color.Empty Then
                            Using _
                                backBrush As SolidBrush = _
                                New SolidBrush(cellStyle.BackColor)

                                g.FillRectangle(backBrush, contentBounds)
                            End Using
                        Else
                            Using _
                                backBrush As SolidBrush = _
                                New SolidBrush(CellBackColor)

                                g.FillRectangle(backBrush, contentBounds)
                            End Using
                        End If
                    End If
                End If

                ' The second argument is True only while the mouse holds the button down, i.e.
                ' while _State is Pressed.
                Using _
                cb As New ButtonProperties( _
                    _Format, _State = PushButtonState.Pressed, False)

                    With cb
                        .ForeColor = cellStyle.ForeColor

                        ' When ContentBackground is not requested, BackColor is set to
                        ' Color.Empty.
                        If (paintParts And DataGridViewPaintParts.ContentBackground) <> 0 Then
                            .BackColor = cellStyle.BackColor
                        Else
                            .BackColor = Color.Empty
                        End If

                        .TextAlignment = _TextAlignment
                        .TextImageRelation = _TextImageRelation
                        .ImageAlignment = _ImageAlignment
                        .Wrap = _Wrap

                        .Padding = _Padding
                        .StretchImage = _StretchImage
                        .Text3D = _Text3D

                        ' The button rectangle is trimmed from the content bounds according to
                        ' ControlStyle and the active skin. Example for Control style with the
                        ' Normal skin and a single column: content (10, 5, 50, 20) becomes (9, 4,
                        ' 52, 22).
                        Dim rc As Rectangle = contentBounds
                        Select Case ControlStyle
                            Case RenraRia.Dialog.Routinen.DataGridView.ControlStyle.Grid
                                Select Case RenraRia.Skin.Skin.SkinStyle
                                    Case RenraRia.Skin.Skin.SkinStyleMember.Normal
                                        ' Grid style with the Normal skin only drops one pixel on
                                        ' the right.
                                        rc.Width -= 1

                                    Case Else
                                        ' Any other skin shrinks the button by one pixel on each
                                        ' side; a spanning cell loses one more pixel of width.
                                        rc.Inflate(-1, -1)

                                        If ColumnSpan > 1 Then
                                            rc.Width -= 1
                                        End If
                                End Select

                            Case RenraRia.Dialog.Routinen.DataGridView.ControlStyle.Control
                                Select Case RenraRia.Skin.Skin.SkinStyle
                                    Case RenraRia.Skin.Skin.SkinStyleMember.Normal
                                        ' Control style with the Normal skin grows the button one
                                        ' pixel past the content on the left and top and two in
                                        ' height. On the right it grows one pixel for a spanning
                                        ' cell or two for a single-column cell.
                                        rc.X -= 1
                                        rc.Width += 1
                                        If ColumnSpan = 1 Then
                                            rc.Width += 1
                                        End If


                                        rc.Y -= 1
                                        rc.Height += 2

                                    Case Else
                                        If ColumnSpan > 1 Then
                                            rc.Width -= 1
                                        End If
                                End Select
                        End Select


                        ' What is drawn depends on the runtime type of formattedValue. Any other
                        ' type, Nothing included, draws an empty button, so the background and
                        ' frame still show.
                        Select Case True
                            Case TypeOf formattedValue Is String
                                .Paint(DataGridView, cellStyle, _
                                         DirectCast(formattedValue, String), Nothing, _
                                         rc, g, _Focused, _State)

                            Case TypeOf formattedValue Is Image
                                .Paint(DataGridView, cellStyle, _
                                     "", DirectCast(formattedValue, Image), _
                                     rc, g, _Focused, _State)

                            Case TypeOf formattedValue Is ColorButtonValue
                                Dim Value2 As ColorButtonValue = _
                                    DirectCast(formattedValue, ColorButtonValue)

                                cb.Paint(DataGridView, cellStyle, _
                                         Value2.Text, Value2.Image, _
                                         rc, g, _Focused, _State)

                                Value2 = Nothing

                            Case Else
                                .Paint(DataGridView, cellStyle, "", Nothing, _
                                        rc, g, _Focused, _State)
                        End Select
                    End With
                End Using

            Finally
                ' Runs before the border is drawn, so PaintBorder works with the grid's clip and
                ' not with the span clip set above.
                g.Restore(grState)
            End Try

            ' The border uses the original clipBounds and cellBounds and the border style adjusted
            ' above, not the span rectangle.
            If (paintParts And DataGridViewPaintParts.Border) <> 0 Then
                RenraRia.Dialog.Routinen.DataGridView.PaintBorder(Me, g, clipBounds, cellBounds, cellStyle, _
                    advancedBorderStyle, AllesAnzeigen, BorderWidths2)
            End If
        End Sub

        ''' <summary>
        ''' Each of these hooks repaints the stored span and then lets the base class decide whether
        ''' the row has to be unshared. rowIndex -1 means a shared row, where the stored bounds may
        ''' not belong to this row, so no repaint is asked for.
        ''' </summary>
        Protected Overrides Function MouseLeaveUnsharesRow(ByVal rowIndex As Integer) As Boolean
            If rowIndex > -1 Then
                DataGridView.Invalidate(_Bounds)
            End If

            Return MyBase.MouseLeaveUnsharesRow(rowIndex)
        End Function
        Protected Overrides Function MouseEnterUnsharesRow(ByVal rowIndex As Integer) As Boolean
            If rowIndex > -1 Then
                DataGridView.Invalidate(_Bounds)
            End If

            Return MyBase.MouseEnterUnsharesRow(rowIndex)
        End Function

        Protected Overrides Function MouseDownUnsharesRow _
            (ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) As Boolean

            If RowIndex > -1 Then
                DataGridView.Invalidate(_Bounds)
            End If

            Return MyBase.MouseDownUnsharesRow(e)
        End Function
        ''' <summary>
        ''' On mouse up the whole row is repainted, not just the stored span.
        ''' </summary>
        Protected Overrides Function MouseUpUnsharesRow _
            (ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) As Boolean


            If RowIndex > -1 Then
                DataGridView.InvalidateRow(RowIndex)
            End If

            Return MyBase.MouseUpUnsharesRow(e)
        End Function
#End Region

#Region "Active"
        ''' <summary>
        ''' _Focused, the backing field of this auto-property, is what Paint passes to the button;
        ''' it is set only by the Enter and Leave hooks below.
        ''' </summary>
        <ComponentModel.Browsable(False), _
            ComponentModel.ReadOnly(True)> _
        Public Property Focused As Boolean

        ''' <summary>
        ''' Marks the button as focused and repaints the span when the grid's current cell moves
        ''' onto this cell.
        ''' </summary>
        Protected Overrides Function EnterUnsharesRow(ByVal rowIndex As Integer, _
            ByVal throughMouseClick As Boolean) As Boolean

            _Focused = True

            If rowIndex > -1 Then
                DataGridView.Invalidate(_Bounds)
            End If

            Return MyBase.EnterUnsharesRow(rowIndex, throughMouseClick)
        End Function
        ''' <summary>
        ''' Clears the focus mark and repaints the span when the grid's current cell moves off this
        ''' cell.
        ''' </summary>
        Protected Overrides Function LeaveUnsharesRow(ByVal rowIndex As Integer, _
            ByVal throughMouseClick As Boolean) As Boolean

            _Focused = False

            If rowIndex > -1 Then
                DataGridView.Invalidate(_Bounds)
            End If

            Return MyBase.LeaveUnsharesRow(rowIndex, throughMouseClick)
        End Function
#End Region

#Region "Span"
#Region "CellSpan"
        ''' <summary>
        ''' Number of columns and rows the cell covers, counted from this cell; 1 means no span. The
        ''' property setters keep both values at 1 or more.
        ''' </summary>
        Protected _ColumnSpan As Integer = 1
        Protected _RowSpan As Integer = 1

        ''' <summary>
        ''' Values of 0 or less are rejected with ArgumentOutOfRangeException and leave the old span
        ''' unchanged.
        ''' </summary>
        Public Overridable Property ColumnSpan As Integer Implements CellSpan.ColumnSpan
            Get
                Return _ColumnSpan
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is > 0
                        _ColumnSpan = value
                    Case Else
                        Throw New ArgumentOutOfRangeException("ColumnSpan must have value greater than zero.")
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Same rule as ColumnSpan: only values of 1 or more are stored.
        ''' </summary>
        Public Overridable Property RowSpan As Integer Implements CellSpan.RowSpan
            Get
                Return _RowSpan
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is > 0
                        _RowSpan = value
                    Case Else
                        Throw New ArgumentOutOfRangeException("RowSpan must have value greater than zero.")
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Recomputes the spanned rectangle on each call. Unlike SpanCellBounds, it neither reads
        ''' nor writes _Bounds.
        ''' </summary>
        Public Function CalculateSpanBounds(Optional ByVal RowIndex As Integer = -1) As Rectangle Implements CellSpan.CalculateSpanBounds
            Return RenraRia.Dialog.Routinen.DataGridView.CalculateSpanBounds(Me, RowIndex)
        End Function
        Public ReadOnly Property Cell() As DataGridViewCell Implements CellSpan.Cell
            Get
                Return Me
            End Get
        End Property
#End Region

#Region "Mouse"
        ''' <summary>
        ''' Set by OnMouseDown and OnMouseUp just before they call OnMouseMove themselves.
        ''' OnMouseMove then skips the base move handler for that one call and clears the flag.
        ''' </summary>
        Private _Mouseweiterleitung As Boolean = False
        ''' <summary>
        ''' Leaving the cell always returns the button to Normal and repaints it.
        ''' </summary>
        Protected Overloads Overrides Sub OnMouseLeave(ByVal rowIndex As Integer)
            _State = PushButtonState.Normal
            DataGridView.Invalidate(_Bounds)

            MyBase.OnMouseLeave(rowIndex)
        End Sub
        ''' <summary>
        ''' Entering the cell shows the hover look, even before any mouse move arrives.
        ''' </summary>
        Protected Overloads Overrides Sub OnMouseEnter(ByVal rowIndex As Integer)
            _State = PushButtonState.Hot
            DataGridView.Invalidate(_Bounds)

            MyBase.OnMouseEnter(rowIndex)
        End Sub

        ''' <summary>
        ''' Press and release are handled by running the same hit test as a move, which sets the
        ''' Pressed or Hot state. The flag keeps that inner call from also raising the base
        ''' mouse-move handling.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
            _Mouseweiterleitung = True
            OnMouseMove(e)
            MyBase.OnMouseDown(e)
        End Sub
        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
            _Mouseweiterleitung = True
            OnMouseMove(e)
            MyBase.OnMouseUp(e)
        End Sub
        ''' <summary>
        ''' e.Location is relative to the cell's top-left corner, so the stored span is moved to (0,
        ''' 0) before the hit test. For a spanning cell this tests against the whole span. Example:
        ''' span 200×20, mouse at (150, 10) with the left button down gives Pressed.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
            Dim BoundsEx As Rectangle = _Bounds
            BoundsEx.Location = Point.Empty
            Dim _State2 As PushButtonState = PushButtonState.Normal

            If BoundsEx.Contains(e.Location) Then
                If (e.Button And Windows.Forms.MouseButtons.Left) <> 0 Then
                    _State2 = PushButtonState.Pressed
                Else
                    _State2 = PushButtonState.Hot
                End If
            Else
                _State2 = PushButtonState.Normal
            End If


            ' Repaints only when the state really changes, so ordinary mouse moves inside the cell
            ' cause no extra repaints.
            If _State <> _State2 Then
                _State = _State2

                DataGridView.Invalidate(_Bounds)
            End If

            ' A call that came from OnMouseDown or OnMouseUp stops here, since those handlers call
            ' their own base method next.
            If _Mouseweiterleitung = True Then
                _Mouseweiterleitung = False
            Else
                MyBase.OnMouseMove(e)
            End If
        End Sub
#End Region

        ''' <summary>
        ''' The shared key handler runs first with this cell as CellSpan, then the base class
        ''' handles the key as usual.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs, ByVal rowIndex As Integer)
            CellKeyDownHandler(DirectCast(Me, CellSpan), e, rowIndex, ColumnIndex)

            MyBase.OnKeyDown(e, rowIndex)
        End Sub

        ''' <summary>
        ''' Each Select method below hands this cell and the given index to the matching shared
        ''' routine, with True as the last argument. -1 is the default index.
        ''' </summary>
        Public Sub SelectAboveCell(Optional ByVal currentRowIndex As Integer = -1) Implements CellSpan.SelectAboveCell
            RenraRia.Dialog.Routinen.DataGridView.SelectAboveCell(Me, currentRowIndex, True)
        End Sub
        Public Sub SelectBelowCell(Optional ByVal currentRowIndex As Integer = -1) Implements CellSpan.SelectBelowCell
            RenraRia.Dialog.Routinen.DataGridView.SelectBelowCell(Me, currentRowIndex, True)
        End Sub
        Public Sub SelectLeftCell(Optional ByVal currentColumnIndex As Integer = -1) Implements CellSpan.SelectLeftCell
            RenraRia.Dialog.Routinen.DataGridView.SelectLeftCell(Me, currentColumnIndex, True)
        End Sub
        Public Sub SelectNextCell(Optional ByVal currentRowIndex As Integer = -1) Implements CellSpan.SelectNextCell
            RenraRia.Dialog.Routinen.DataGridView.SelectNextCell(Me, currentRowIndex, True)
        End Sub
        Public Sub SelectPrevCell(Optional ByVal currentRowIndex As Integer = -1) Implements CellSpan.SelectPrevCell
            RenraRia.Dialog.Routinen.DataGridView.SelectPrevCell(Me, currentRowIndex, True)
        End Sub
        Public Sub SelectRightCell(Optional ByVal currentColumnIndex As Integer = -1) Implements CellSpan.SelectRightCell
            RenraRia.Dialog.Routinen.DataGridView.SelectRightCell(Me, currentColumnIndex, True)
        End Sub
#End Region

        Private _ControlStyle As RenraRia.Dialog.Routinen.DataGridView.ControlStyle
        Public Property ControlStyle As RenraRia.Dialog.Routinen.DataGridView.ControlStyle Implements CellSpan.ControlStyle
            Get
                Return _ControlStyle
            End Get
            Set(ByVal value As RenraRia.Dialog.Routinen.DataGridView.ControlStyle)
                _ControlStyle = value
            End Set
        End Property


        ''' <summary>
        ''' Returns the stored span. It is computed here only when nothing is stored yet and a valid
        ''' row index is given, so before the first paint a call without an index returns
        ''' Rectangle.Empty.
        ''' </summary>
        Public ReadOnly Property SpanCellBounds(Optional ByVal RowIndex As Integer = -1) As Rectangle
            Get
                If _Bounds = Rectangle.Empty Then
                    If RowIndex > -1 Then
                        _Bounds = RenraRia.Dialog.Routinen.DataGridView.CalculateSpanBounds(Me, RowIndex)
                    End If
                End If

                Return _Bounds
            End Get
        End Property

#Region "Convert"
        ''' <summary>
        ''' Which dimension GetPreferredSize has to compute, taken from which parts of the
        ''' constraint size are zero.
        ''' </summary>
        Private Enum AutoSizeMode As Integer
            Both = 0
            Height = 1
            Width = 2
        End Enum

        ''' <summary>
        ''' Border widths packed into a Rectangle (left in X, top in Y, right in Width, bottom in
        ''' Height), worked out from the grid's AdvancedCellBorderStyle as if the cell had no
        ''' neighbours on any side. Without a grid it is all zeros.
        ''' </summary>
        Protected ReadOnly Property StdBorderWidths() As System.Drawing.Rectangle
            Get
                If Me.DataGridView IsNot Nothing Then
                    Dim dgvabs As New DataGridViewAdvancedBorderStyle
                    Dim dgvabsEx As DataGridViewAdvancedBorderStyle = dgvabs


                    Dim div As DataGridViewAdvancedBorderStyle = Me.AdjustCellBorderStyle(Me.DataGridView.AdvancedCellBorderStyle, dgvabsEx, False, False, False, False)
                    Return Me.BorderWidths(div)
                End If
                Return System.Drawing.Rectangle.Empty
            End Get
        End Property
        ''' <summary>
        ''' Reads the constraint size: (0, 0) means compute both, (0, h) means compute the width for
        ''' a fixed height, and (w, 0) means compute the height for a fixed width. A negative part,
        ''' or both parts non-zero, throws ArgumentException.
        ''' </summary>
        Private Shared Function GetAutoSizeMode _
            (ByVal Size As Size) As AutoSizeMode
            If Size.Width < 0 OrElse Size.Height < 0 Then
                Throw New ArgumentException("Only positive ints allowed for Size sizes. " & Size.ToString)
            End If

            If Size.Width = 0 Then
                If Size.Height = 0 Then
                    Return AutoSizeMode.Both
                Else
                    Return AutoSizeMode.Width
                End If
            Else
                If Size.Height = 0 Then
                    Return AutoSizeMode.Height
                Else
                    Throw New ArgumentException("Not supportet values for Size. " & Size.ToString)
                End If
            End If
        End Function
        ''' <summary>
        ''' Turns the cell style's alignment and wrap mode into TextFormatFlags for measuring. In
        ''' right-to-left mode the left and right alignments swap their horizontal flag, and the
        ''' RightToLeft flag is added at the end.
        ''' </summary>
        Private Shared Function GetTextFormatFlags _
            (ByVal RightToLeft As Boolean, _
             ByVal AlignmentEx As DataGridViewContentAlignment, _
             ByVal WrapModeEx As Windows.Forms.DataGridViewTriState) As TextFormatFlags

            Dim Flags As TextFormatFlags

            ' Example: TopRight with RightToLeft False gives Default Or Right; with RightToLeft
            ' True it stays Default, and RightToLeft is added later.
            Select Case AlignmentEx
                Case DataGridViewContentAlignment.TopLeft
                    Flags = TextFormatFlags.Default
                    If RightToLeft Then Flags = Flags Or TextFormatFlags.Right

                Case DataGridViewContentAlignment.TopCenter
                    Flags = TextFormatFlags.HorizontalCenter

                Case DataGridViewContentAlignment.TopRight
                    Flags = TextFormatFlags.Default
                    If RightToLeft Then
                    Else
                        Flags = Flags Or TextFormatFlags.Right
                    End If

                Case DataGridViewContentAlignment.MiddleLeft
                    Flags = TextFormatFlags.VerticalCenter
                    If RightToLeft Then Flags = Flags Or TextFormatFlags.Right

                Case DataGridViewContentAlignment.MiddleCenter
                    Flags = _
                        TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter

                Case DataGridViewContentAlignment.MiddleRight
                    Flags = TextFormatFlags.VerticalCenter
                    If RightToLeft Then
                    Else
                        Flags = Flags Or TextFormatFlags.Right
                    End If


                Case DataGridViewContentAlignment.BottomLeft
                    Flags = _
                        TextFormatFlags.Bottom
                    If RightToLeft Then Flags = Flags Or TextFormatFlags.Right

                Case DataGridViewContentAlignment.BottomCenter
                    Flags = TextFormatFlags.Bottom Or TextFormatFlags.HorizontalCenter

                Case DataGridViewContentAlignment.BottomRight
                    Flags = TextFormatFlags.Bottom
                    If RightToLeft Then
                    Else
                        Flags = Flags Or TextFormatFlags.Right
                    End If

                ' NotSet or any other alignment is treated as MiddleCenter.
                Case Else
                    Flags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter

            End Select

            ' Only an explicit False gives single-line text; True and NotSet both allow word
            ' breaks.
            Select Case WrapModeEx
                Case DataGridViewTriState.False
                    Flags = Flags Or TextFormatFlags.SingleLine
                Case Else
                    Flags = Flags Or TextFormatFlags.WordBreak
            End Select

            ' NoPrefix makes "&" show as a literal character instead of marking a mnemonic.
            Flags = Flags Or TextFormatFlags.NoPrefix
            Flags = Flags Or TextFormatFlags.PreserveGraphicsClipping

            If RightToLeft Then
                Flags = Flags Or TextFormatFlags.RightToLeft
            End If

            Return Flags
        End Function
#End Region

        ''' <summary>
        ''' Measures only the formatted text and adds borders, padding and fixed margins to each
        ''' dimension it computes. A dimension that is fixed by the constraint is returned as 0.
        ''' Without a grid, (-1, -1) is returned.
        ''' </summary>
        Protected Overrides Function GetPreferredSize _
            (ByVal graphics As System.Drawing.Graphics, _
             ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
             ByVal rowIndex As Integer, ByVal constraintSize As System.Drawing.Size) As System.Drawing.Size


            Dim DataGridView As DataGridView = Me.DataGridView

            If DataGridView Is Nothing Then
                Return New Size(-1, -1)
            ElseIf cellStyle Is Nothing Then
                Throw New ArgumentNullException("cellStyle")
            Else
                Dim Flags As TextFormatFlags

                Dim width As Integer
                Dim height As Integer

                Dim size2 As Size

                ' Border and padding overhead. Example: border widths (0, 0, 1, 1) and padding 2
                ' on each side give width 0 + 1 + 4 = 5 and height 5.
                Dim rect As Rectangle = StdBorderWidths
                width = rect.Left + rect.Width + cellStyle.Padding.Horizontal
                height = rect.Top + rect.Height + cellStyle.Padding.Vertical

                Dim SizeMode As AutoSizeMode = GetAutoSizeMode(constraintSize)

                ' A non-string formatted value, Image or ColorButtonValue included, is measured as
                ' empty text.
                Dim value As String = TryCast(Me.FormattedValue, String)

                If String.IsNullOrEmpty(value) Then
                    value = ""
                End If

                ' The grid's RightToLeftInternal value is read by name through
                ' ExecutePrivateProperty and passed on as the right-to-left flag.
                Dim epp As New ExecutePrivateProperty(Me.DataGridView)

                Flags = GetTextFormatFlags( _
                     CBool(epp("RightToLeftInternal")), _
                     cellStyle.Alignment, _
                     cellStyle.WrapMode)

                ' Wrapped measuring, with a limit taken from the constraint, is used only when
                ' WrapMode is True and the text has more than one character. Every other case
                ' measures the text as it is.
                Select Case cellStyle.WrapMode
                    Case DataGridViewTriState.[True]
                        Select Case value.Length
                            Case Is > 1
                                Select Case SizeMode
                                    Case AutoSizeMode.Height
                                        ' The text may use the constraint width minus the border
                                        ' and padding overhead, but never less than 1 pixel.
                                        size2 = New Size(0, MeasureTextHeight(graphics, _
                                            value, cellStyle.Font, _
                                            Math.Max(1, constraintSize.Width - width), Flags))

                                    Case AutoSizeMode.Width
                                        ' Two more pixels are taken off the available height
                                        ' before the width is measured.
                                        size2 = New Size( _
                                            MeasureTextWidth(graphics, _
                                            value, cellStyle.Font, _
                                            Math.Max(1, constraintSize.Height - height - 1 - 1), _
                                            Flags), 0)
                                    Case Else

                                        ' With no constraint, the wrapped text is measured with a
                                        ' width-to-height ratio limit of 5.
                                        size2 = DataGridViewCell.MeasureTextPreferredSize(graphics, value, cellStyle.Font, 5.0F, Flags)
                                End Select
                            Case Else
                                Select Case SizeMode
                                    Case AutoSizeMode.Height
                                        Dim size22 As Size = MeasureTextSize(graphics, value, cellStyle.Font, _
                                                Flags)

                                        size2 = New Size(0, size22.Height)

                                    Case AutoSizeMode.Width
                                        Dim size22 As Size = MeasureTextSize(graphics, value, cellStyle.Font, _
                                                Flags)

                                        size2 = New Size(size22.Width, 0)

                                    Case Else
                                        size2 = DataGridViewCell.MeasureTextSize(graphics, value, cellStyle.Font, Flags)
                                End Select
                        End Select

                    Case Else
                        Select Case SizeMode
                            Case AutoSizeMode.Height
                                Dim size22 As Size = MeasureTextSize(graphics, value, cellStyle.Font, _
                                                Flags)

                                size2 = New Size(0, size22.Height)

                            Case AutoSizeMode.Width
                                Dim size22 As Size = MeasureTextSize(graphics, value, cellStyle.Font, _
                                                Flags)

                                size2 = New Size(size22.Width, 0)

                            Case Else
                                size2 = DataGridViewCell.MeasureTextSize(graphics, value, cellStyle.Font, Flags)
                        End Select

                End Select

                ' The width gets the overhead unless it is the fixed dimension. With
                ' ShowCellErrors it is also at least overhead + 20.
                If SizeMode <> AutoSizeMode.Height Then
                    size2.Width = size2.Width + width
                    If Me.DataGridView.ShowCellErrors Then
                        size2.Width = Math.Max(size2.Width, width + 8 + 12)
                    End If
                End If

                ' The height gets one extra pixel plus one line offset (1 when wrapping, 2
                ' otherwise) plus the overhead. Example: text height 13, no wrap, overhead 6 gives
                ' 13 + 3 + 6 = 22; with ShowCellErrors, max(22, 6 + 19) = 25.
                If SizeMode <> AutoSizeMode.Width Then
                    Dim LineOffset As Integer = If(cellStyle.WrapMode = DataGridViewTriState.True, 1, 2)
                    size2.Height = size2.Height + (LineOffset + 1 + height)
                    If Me.DataGridView.ShowCellErrors Then
                        size2.Height = Math.Max(size2.Height, height + 8 + 11)
                    End If
                End If

                Return size2

            End If
        End Function

        ''' <summary>
        ''' Copying this cell to the clipboard always gives an empty string, whatever its value.
        ''' </summary>
        Protected Overrides Function GetClipboardContent _
            (ByVal rowIndex As Integer, ByVal includeHeader As Boolean, _
             ByVal onlyVisible As Boolean, ByVal includeLookupDisplayText As Boolean, _
             ByVal isLast As Boolean, ByVal format As String) As Object

            Return ""
        End Function
    End Class
End Namespace
