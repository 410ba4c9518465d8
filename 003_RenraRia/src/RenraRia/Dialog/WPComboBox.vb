' Implements a combo box that paints itself completely. The closed control is drawn in OnPaint:
' OnPaintMainBackground fills the cached paths and works out _State, then OnDrawMainItem draws the
' selected entry, and OnPaint draws the arrow and border on top. List rows are owner-drawn in
' OnMeasureItem and OnDrawItem. SetSize is the layout hub: it rebuilds the region, the border,
' focus, area and text-area paths, the content and button rectangles, and the gradient brushes
' from DropDownStyle, ButtonStyle and the skin. In the editable style a child ClientEditBox holds
' the text, and the flags _Intern, _EditBoxChanged and _SelectedIndexChanging stop Text, the edit
' box and SelectedIndex from feeding back into each other.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports RenraRia.Dialog.Routinen.Graphics
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.Skin.Skin

Namespace RenraRia.Dialog

    ''' <summary>
    ''' Comboboxelement
    ''' </summary>
    <ToolboxBitmap("WPComboBox.png")>
    <DebuggerStepThrough()>
    Public Class WPComboBox
        Inherits ComboBox

        ''' <summary>
        ''' Chooses how OnPaint strokes _DrawPathBorder. DrawNoBorder strokes nothing.
        ''' DrawHoverBorder strokes only while _State has HotLight. DrawToolStripBorder also
        ''' switches the hot fill to a glass brush and stops the disabled fill from borrowing a
        ''' parent color. Any value other than DrawBorder makes the DrawBorder setter turn the
        ''' control non-opaque.
        ''' </summary>
        Public Enum BorderDraw

            ''' <summary>
            ''' Zeichnet keine Rahmen
            ''' </summary>
            DrawNoBorder

            ''' <summary>
            ''' Zeichnet nur einen hover-Rahmen, wenn der Fokus vorhanden ist.
            ''' </summary>
            DrawHoverBorder

            ''' <summary>
            ''' Zeichnet einen grauen Rahmen, wenn der Fokus vorhanden ist.
            ''' </summary>
            DrawToolStripBorder

            ''' <summary>
            ''' Zeichnet einen normalen Rahmen
            ''' </summary>
            DrawBorder
        End Enum

        ''' <summary>
        ''' Event data for DrawMainItem. A handler can paint the content area of the closed control
        ''' itself and set Handled, and OnDrawMainItem then skips its own text and image drawing for
        ''' that paint.
        ''' </summary>
        Public Class DrawMainItemEventArgs : Inherits System.Windows.Forms.DrawItemEventArgs

            Public Sub New(graphics As System.Drawing.Graphics, font As System.Drawing.Font, rect As System.Drawing.Rectangle, index As Integer, state As System.Windows.Forms.DrawItemState)
                MyBase.New(graphics, font, rect, index, state)
            End Sub

            Private _Handled As Boolean

            ''' <summary>
            ''' Diese Eigenschaft wird auf True gesetzt, sobald sich das Element selbst gezeichnet hat.
            ''' Dadurch zeichnet sich das Standardelement nicht noch einmal und man erhält keine Überschreibungen.
            ''' </summary>
            Public Property Handled As Boolean
                Get
                    Return _Handled
                End Get
                Set(value As Boolean)
                    _Handled = value
                End Set
            End Property

            ''' <summary>
            ''' Has an empty body. A handler that calls DrawBackground therefore leaves the gradient
            ''' that OnPaintMainBackground already painted untouched.
            ''' </summary>
            Public Overrides Sub DrawBackground()

            End Sub
        End Class

        Public Delegate Sub DrawMainItemEventHandler(sender As Object, e As DrawMainItemEventArgs)

        ''' <summary>
        ''' Raised by OnDrawMainItem before any default drawing. This happens for the OnPaint pass
        ''' and for the edit portion that OnDrawItem receives with the ComboBoxEdit state.
        ''' </summary>
        Public Event DrawMainItem As DrawMainItemEventHandler

        ''' <summary>
        ''' Forwarded from the edit box after _EditBox_ModifiedChanged has cleared the selection
        ''' that no longer matches the typed text.
        ''' </summary>
        Public Event ModifiedChanged As EventHandler

        ''' <summary>
        ''' Shadows Control.TextChanged. Code that attaches through a WPComboBox reference gets this
        ''' event. It is raised by the Text setter, by OnSelectedIndexChanged and by every text
        ''' change in the edit box.
        ''' </summary>
        Public Shadows Event TextChanged As EventHandler

        ''' <summary>
        ''' Shared by all instances and filled once by GetArrowRectangle. It must be declared before
        ''' _RectangleArrow because shared field initializers run in declaration order and
        ''' GetArrowRectangle writes into this path.
        ''' </summary>
        Protected Shared _DrawPathArrow As New GraphicsPath
        ''' <summary>
        ''' Bounds of the shared arrow path. OnPaint uses them to centre the arrow in _ButtonRect.
        ''' They are 7x7 for the Windows8 skin and 7x4 for the others.
        ''' </summary>
        Protected Shared _RectangleArrow As Rectangle = GetArrowRectangle()
        ''' <summary>
        ''' One format for all text drawn by every instance: left-aligned, vertically centred,
        ''' single line, no mnemonic underline, and cut with an ellipsis when it is too wide.
        ''' Changing it affects every WPComboBox.
        ''' </summary>
        Protected Shared _TextParameters As New StringFormat With { _
            .Alignment = StringAlignment.Near, _
            .FormatFlags = StringFormatFlags.NoWrap, _
            .HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None, _
            .LineAlignment = StringAlignment.Center, _
            .Trimming = StringTrimming.EllipsisCharacter}
        ''' <summary>
        ''' Width in pixels of the arrow strip at the right edge. SetSize cuts _ButtonRect from the
        ''' right side of the client area by this amount, and the editable layouts shrink the text
        ''' field by it.
        ''' </summary>
        Protected Shared _ButtonWidth As Integer = 17

        ''' <summary>
        ''' Bold copy of Font, rebuilt by the Font setter. OnDrawItem, OnMeasureItem and
        ''' MeasureMaxItemWidth use it for ExtendedListItem entries with Bold set. The constructor
        ''' assigns Font, so it exists from construction on.
        ''' </summary>
        Private _BoldFont As Font
        ''' <summary>
        ''' Per-instance clone of the skin frame pen, replaced on every effective SetSize. For the
        ''' Modern button style it becomes a 2-pixel pen built from a clone of the skin pen's brush.
        ''' </summary>
        Protected _FramePen As Pen
        Protected _ListSelectedForeColor As Color = SystemColors.HighlightText
        Protected _ListSelectedBackColor As Color = SystemColors.Highlight
        Protected _ListForeColor As Color = SystemColors.WindowText
        Protected _ListBackColor As Color = SystemColors.Window
        ''' <summary>
        ''' Brush for default-state text in OnDrawMainItem. The constructor, OnForeColorChanged and
        ''' the BackColor setter recreate it from ForeColor.
        ''' </summary>
        Protected _BrushForeColor As New SolidBrush(ForeColor)
        ''' <summary>
        ''' Shadow brush for the offset copy of text and arrow. The Text3D setter assigns it from
        ''' shared skin brushes, and it is Nothing when Text3D is None. Dispose only drops the
        ''' reference because this class never creates it.
        ''' </summary>
        Protected _BrushShadow As Brush = BrushWhiteTransparent
        ''' <summary>
        ''' _BrushHot, _BrushPressed and _BrushStandard are gradient brushes sized to ClientSize.
        ''' SetSize creates them only when the client size is non-zero, and the BackColor setter
        ''' also rebuilds _BrushStandard. OnPaintMainBackground fills _DrawPathArea with one of them
        ''' depending on hover, press and drop state.
        ''' </summary>
        Protected _BrushHot As Brush
        Protected _BrushPressed As Brush
        Protected _BrushStandard As Brush
        ''' <summary>
        ''' Fills the arrow in the default state. It follows ForeColor just like _BrushForeColor.
        ''' </summary>
        Protected _BrushArrow As Brush
        ''' <summary>
        ''' These four list brushes mirror the ListSelectedForeColor, ListSelectedBackColor,
        ''' ListForeColor and ListBackColor values. Their setters dispose the old brush and create a
        ''' new one, and OnDrawItem paints plain list rows with them.
        ''' </summary>
        Protected _BrushListSelectedForeColor As Brush = New SolidBrush(SystemColors.HighlightText)
        Protected _BrushListSelectedBackColor As Brush = New SolidBrush(SystemColors.Highlight)
        Protected _BrushListForeColor As Brush = New SolidBrush(SystemColors.WindowText)
        Protected _BrushListBackColor As Brush = New SolidBrush(SystemColors.Window)
        ''' <summary>
        ''' Paths rebuilt by the SetSize helpers. The border path is stroked, the focus path is
        ''' stroked as the inner outline for the Vista skin, the area path takes the button or
        ''' whole-control fill, and the text-area path is the edit field background. A path that is
        ''' Nothing makes painting skip that part.
        ''' </summary>
        Protected _DrawPathBorder, _DrawPathFocus, _DrawPathArea, _DrawPathTextArea As GraphicsPath
        Protected _IsCalculateBorder As Boolean = False
        ''' <summary>
        ''' _ContentRect is the area passed to OnDrawMainItem: the client area minus the button
        ''' strip and the padding. OnPaint forces a layout while it is empty. _FocusRect lies one
        ''' pixel inside it, and _ButtonRect is the arrow strip at the right edge.
        ''' </summary>
        Protected _ContentRect, _FocusRect, _ButtonRect As Rectangle
        ''' <summary>
        ''' The constructor forces the base ComboBox to DropDownList. This field alone decides
        ''' whether the control behaves as editable, by way of the _EditBox child.
        ''' </summary>
        Private _DropDownStyle As ComboBoxStyle = ComboBoxStyle.DropDownList
        Private _ButtonStyle As ColorButtonStyle = ColorButtonStyle.Standard
        ''' <summary>
        ''' Starts as False so that the constructor's CanFocus = True passes the setter's equality
        ''' guard and really applies the Selectable style.
        ''' </summary>
        Private _CanFocus As Boolean = False
        ''' <summary>
        ''' True between OnEnter and OnLostFocus. It selects the focus-coloured border pens and adds
        ''' the Focus flag to the painted state.
        ''' </summary>
        Private _OwnFocus As Boolean = False
        ''' <summary>
        ''' Exists only while DropDownStyle is DropDown. The DropDownStyle setter creates and
        ''' disposes it, and the handlers further down relay its events.
        ''' </summary>
        Private WithEvents _EditBox As ClientEditBox = Nothing
        Private _HideTextSeperator As Char = "|"c
        Private _HideText As Boolean = False
        ''' <summary>
        ''' Index of the first text part kept by the HideText feature, exposed as HideTextIndex.
        ''' </summary>
        Private _FirstViewIndex As Integer = 0
        ''' <summary>
        ''' Recomputed by OnPaintMainBackground at the start of each paint and read by the rest of
        ''' OnPaint. When it stays None, no content, arrow or border is drawn.
        ''' </summary>
        Protected _State As System.Windows.Forms.DrawItemState
        ''' <summary>
        ''' Stays False until the first OnVisibleChanged. Before that, SetSize returns at once
        ''' unless it is called with force, so no paths or brushes are built for a control that was
        ''' never shown.
        ''' </summary>
        Protected _Shown As Boolean = False

        ''' <summary>
        ''' UserPaint together with AllPaintingInWmPaint and double buffering hands all painting of
        ''' the closed control to OnPaint without flicker. Turning FixedHeight off lets the height
        ''' follow the Size, Height and Font setters.
        ''' </summary>
        Public Sub New()
            SetStyle(ControlStyles.FixedHeight, False)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            SetStyle(ControlStyles.UserPaint, True)
            SetStyle(ControlStyles.Selectable, True)
            UpdateStyles()
            MyBase.DropDownStyle = ComboBoxStyle.DropDownList
            ' Goes through the overridden Font setter, which also creates _BoldFont. Its call to
            ' SetSize does nothing yet because _Shown is still False.
            Font = CType(DefaultFont.Clone, Font)
            _FramePen = CType(FramePen.Clone, Pen)
            _BrushForeColor = New SolidBrush(MyBase.ForeColor)
            _BrushArrow = New SolidBrush(MyBase.ForeColor)
            CanFocus = True
            ' SetSize insets _ContentRect by this padding. The editable layouts also subtract it
            ' when they place the edit box.
            Padding = New Padding(2)
        End Sub

#Region "Dispose"

        ''' <summary>
        ''' Guards Dispose so the managed cleanup runs at most once. MyBase.Dispose still runs on
        ''' every call.
        ''' </summary>
        Private disposedValue As Boolean
        ''' <summary>
        ''' Releases the GDI objects this instance created. Each one is disposed inside its own Try
        ''' and then set to Nothing, so one failing disposal does not stop the rest. The shared
        ''' arrow path and string format are left alone because every instance uses them.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If _EditBox IsNot Nothing Then
                        Try
                            ' The edit box is taken out of Controls before it is disposed, so the
                            ' base disposal does not meet it again as a child.
                            Me.Controls.Remove(_EditBox)
                            _EditBox.Dispose()
                        Catch
                        Finally
                            _EditBox.Dispose()
                        End Try
                    End If
                    If _BoldFont IsNot Nothing Then _BoldFont.Dispose()
                    _BoldFont = Nothing
                    Try
                        _BrushForeColor.Dispose()
                    Catch
                    Finally
                        _BrushForeColor = Nothing
                    End Try
                    ' Only cleared, never disposed, because it always refers to a shared skin
                    ' brush that this class did not create.
                    _BrushShadow = Nothing
                    If _BrushHot IsNot Nothing Then
                        Try
                            _BrushHot.Dispose()
                        Catch
                        Finally
                            _BrushHot = Nothing
                        End Try
                    End If
                    If _BrushPressed IsNot Nothing Then
                        Try
                            _BrushPressed.Dispose()
                        Catch
                        Finally
                            _BrushPressed = Nothing
                        End Try
                    End If
                    Try
                        _BrushStandard.Dispose()
                    Catch
                    Finally
                        _BrushStandard = Nothing
                    End Try
                    Try
                        _BrushArrow.Dispose()
                    Catch
                    Finally
                        _BrushArrow = Nothing
                    End Try
                    If _DrawPathBorder IsNot Nothing Then
                        Try
                            _DrawPathBorder.Dispose()
                        Catch
                        Finally
                            _DrawPathBorder = Nothing
                        End Try
                    End If
                    If _DrawPathFocus IsNot Nothing Then
                        Try
                            _DrawPathFocus.Dispose()
                        Catch
                        Finally
                            _DrawPathFocus = Nothing
                        End Try
                    End If
                    If _DrawPathArea IsNot Nothing Then
                        Try
                            _DrawPathArea.Dispose()
                        Catch
                        Finally
                            _DrawPathArea = Nothing
                        End Try
                    End If
                    If _DrawPathTextArea IsNot Nothing Then
                        Try
                            _DrawPathTextArea.Dispose()
                        Catch
                        Finally
                            _DrawPathTextArea = Nothing
                        End Try
                    End If
                    Try
                        _BrushListSelectedForeColor.Dispose()
                    Catch
                    Finally
                        _BrushListSelectedForeColor = Nothing
                    End Try
                    Try
                        _BrushListSelectedBackColor.Dispose()
                    Catch
                    Finally
                        _BrushListSelectedBackColor = Nothing
                    End Try

                    Try
                        _BrushListForeColor.Dispose()
                    Catch
                    Finally
                        _BrushListForeColor = Nothing
                    End Try

                    Try
                        _BrushListBackColor.Dispose()
                    Catch
                    Finally
                        _BrushListBackColor = Nothing
                    End Try
                End If
            End If
            Me.disposedValue = True
            MyBase.Dispose(disposing)
        End Sub

#End Region

        ''' <summary>
        ''' Repaints so the border and background pick up the focused look.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            Refresh()
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            ' Cleared before the base handler and the repaint, so the border loses its focus pens
            ' in the same paint.
            _OwnFocus = False
            MyBase.OnLostFocus(e)
            Refresh()
        End Sub

        ''' <summary>
        ''' One-shot timer started by OnMouseDown. It opens the list 50 ms after a press instead of
        ''' during the press itself.
        ''' </summary>
        Protected WithEvents _TimerOnMouseDown As Timer
        ''' <summary>
        ''' Records whether the list was already open when the mouse button went down. The timer
        ''' tick reads it to decide whether to open.
        ''' </summary>
        Protected _StateOpenOnMouseDown As Boolean = False

        ''' <summary>
        ''' The timer is stopped, disposed and cleared first, so each press causes at most one tick.
        ''' The list opens only if it was closed at press time and is still closed, so pressing on
        ''' an open list does not reopen it.
        ''' </summary>
        Private Sub _TimerOnMouseDown_Tick(sender As Object, e As EventArgs) Handles _TimerOnMouseDown.Tick
            _TimerOnMouseDown.Stop()
            _TimerOnMouseDown.Dispose()
            _TimerOnMouseDown = Nothing
            If Not _StateOpenOnMouseDown AndAlso Not DroppedDown Then
                DroppedDown = True
            End If
        End Sub

        ''' <summary>
        ''' If IgnoreControlKeyAndMouseKey is False and Ctrl is held, only the base handler runs: no
        ''' focus change and no delayed opening. Otherwise the control takes focus, notes
        ''' DroppedDown and restarts the timer. Any timer still pending is disposed first, so rapid
        ''' clicks leave only one.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal mouse As MouseEventArgs)
            If Not IgnoreControlKeyAndMouseKey Then
                If (ModifierKeys And Keys.Control) <> 0 Then
                    MyBase.OnMouseDown(mouse)
                    Return
                End If
            End If
            Me.Focus()
            MyBase.OnMouseDown(mouse)
            _StateOpenOnMouseDown = DroppedDown
            If _TimerOnMouseDown IsNot Nothing Then _TimerOnMouseDown.Dispose()
            _TimerOnMouseDown = New Timer With {.Interval = 50}
            _TimerOnMouseDown.Start()
        End Sub

        ''' <summary>
        ''' Repaints so the pressed look from the press is redrawn from the current state.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Refresh()
        End Sub

        ''' <summary>
        ''' _PreviewDropDown makes the next paint show the pressed look before DroppedDown reports
        ''' True, and OnPaintMainBackground clears it. _PreviewDropUp is set when the list closes
        ''' while the right button is held, and it only triggers one repaint on the next mouse move
        ''' with no button down.
        ''' </summary>
        Private _PreviewDropDown, _PreviewDropUp As Boolean

        ''' <summary>
        ''' Also reached from the edit box, because _EditBox_MouseMove forwards its moves here. The
        ''' pending repaint after a right-button close therefore happens over the text field too.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(mouse As MouseEventArgs)
            If _PreviewDropUp Then
                Select Case mouse.Button
                    Case Windows.Forms.MouseButtons.None

                        _PreviewDropUp = False
                        Refresh()

                End Select
            End If

            MyBase.OnMouseMove(mouse)
        End Sub

        ''' <summary>
        ''' SetSize runs before the repaint, so the paths, region and brushes match the new size
        ''' when OnPaint uses them.
        ''' </summary>
        Protected Overrides Sub OnResize(e As EventArgs)
            SetSize()
            Refresh()
            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' Sets the base ItemHeight, not the shadowed ItemHeight property, to the height minus 6. A
        ''' Size with height 27 gives a base ItemHeight of 21. The list row height in _ItemHeight is
        ''' left unchanged.
        ''' </summary>
        Public Shadows Property Size As System.Drawing.Size
            Get
                Return MyBase.Size
            End Get
            Set(value As System.Drawing.Size)
                MyBase.Size = value
                MyBase.ItemHeight = value.Height - 6
                Refresh()
            End Set
        End Property

        ''' <summary>
        ''' The setter never assigns MyBase.Height. It only sets the base ItemHeight to value minus
        ''' 6, so Height = 24 becomes a base ItemHeight of 18, and the resulting height is whatever
        ''' the base control makes of that.
        ''' </summary>
        Public Shadows Property Height As Integer
            Get
                Return MyBase.Height
            End Get
            Set(value As Integer)
                MyBase.ItemHeight = value - 6
            End Set
        End Property

        ''' <summary>
        ''' The size is captured before the base font changes. The base ItemHeight is then
        ''' recomputed from the old height with the same minus-6 rule as the Size setter, so the new
        ''' font does not decide it. _BoldFont is rebuilt from the new font, and ResumeLayout runs
        ''' even if a step fails.
        ''' </summary>
        Public Overrides Property Font As System.Drawing.Font
            Get
                Return MyBase.Font
            End Get
            Set(value As System.Drawing.Font)
                Try
                    SuspendLayout()
                    Dim s1 As System.Drawing.Size = Size
                    MyBase.Font = value
                    If _BoldFont IsNot Nothing Then _BoldFont.Dispose()
                    _BoldFont = New Font(value, FontStyle.Bold)
                    SetSize()
                    MyBase.ItemHeight = s1.Height - 6
                Finally
                    ResumeLayout()
                End Try
            End Set
        End Property

        ''' <summary>
        ''' When DropDownAutoSize is on, widens the list to the widest item and limits its height.
        ''' Example: Width 100, 12 items, MaxDropDownItems 8, widest item 120, padding 4
        ''' horizontally. The width becomes 120+4+6+17=147 and, with ItemHeight 14, the height
        ''' becomes 14*8+2=114. With 3 items the height is 3*14+2=44, and with none it is 2.
        ''' </summary>
        Private Sub _CalculateDropDownWidth()
            If DropDownAutoSize Then
                Dim ww As Integer = Width
                Dim ih As Integer = ItemHeight
                Dim dh As Integer = ih * MaxDropDownItems + 2
                Dim nw As Integer = MeasureMaxItemWidth() + Padding.Horizontal + 6
                ' The extra 17 pixels are added only when there are more items than
                ' MaxDropDownItems rows.
                If Items.Count > MaxDropDownItems Then
                    nw += 17
                End If
                ' The list is never made narrower than the control. The computed width applies
                ' only when it exceeds Width.
                If nw > Width Then
                    ww = nw
                End If
                If Items.Count < MaxDropDownItems Then
                    dh = Items.Count * ItemHeight + 2
                End If
                DropDownHeight = dh
                DropDownWidth = ww
            End If
        End Sub

        ''' <summary>
        ''' In the editable style, selects the first item whose text starts with the typed text
        ''' before the list opens. FindString gives -1 when nothing matches, which clears the
        ''' selection. The base handler sits in Finally, so the DropDown event is raised even if the
        ''' repaint throws.
        ''' </summary>
        Protected Overrides Sub OnDropDown(e As System.EventArgs)
            If _DropDownStyle = ComboBoxStyle.DropDown Then
                SelectedIndex = FindString(_EditBox.Text)
            End If
            Try
                ' Lets the repaint just below show the pressed look at once, before the base
                ' control reports DroppedDown.
                _PreviewDropDown = True
                Refresh()
            Finally
                MyBase.OnDropDown(e)
            End Try
        End Sub

        ''' <summary>
        ''' Repaints so the pressed look disappears. Closing with the right button held also arms
        ''' _PreviewDropUp for one more repaint on the next buttonless mouse move.
        ''' </summary>
        Protected Overrides Sub OnDropDownClosed(e As System.EventArgs)
            MyBase.OnDropDownClosed(e)
            Select Case MouseButtons
                Case Windows.Forms.MouseButtons.Right
                    _PreviewDropUp = True
            End Select
            Refresh()
        End Sub

        ''' <summary>
        ''' Enabled switches between the disabled and the active colour sets in both background and
        ''' text, so the control must be redrawn.
        ''' </summary>
        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            MyBase.OnEnabledChanged(e)
            Refresh()
        End Sub

        ''' <summary>
        ''' On the first visibility change the control switches to OwnerDrawVariable, which makes
        ''' the base control call OnMeasureItem and OnDrawItem for each item. This is also the first
        ''' point at which an unforced SetSize builds the layout.
        ''' </summary>
        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            If Not _Shown Then
                _Shown = True
                MyBase.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
                SetSize()
            End If
            MyBase.OnVisibleChanged(e)
            Refresh()
        End Sub

        <DebuggerStepThrough()>
        Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
            If _ContentRect.IsEmpty Then
                SetSize(True)
            End If

            OnPaintMainBackground(e)

            ' When the client area is empty or no area path exists, OnPaintMainBackground leaves
            ' _State at None, and nothing else is drawn, not even the Paint event.
            If _State = DrawItemState.None Then
                Return
            End If

            Dim s1 As Rectangle = Bounds
            s1.Location = Point.Empty
            Dim b As Brush = Nothing
            Dim ba As Brush = Nothing
            Dim f As Pen = Nothing
            Dim c As Color

            ' The content is drawn before the arrow and border so that those strokes lie on top of
            ' it. SelectedIndex may be -1, and OnDrawMainItem then draws nothing by default.
            OnDrawMainItem(New DrawItemEventArgs(e.Graphics, Font, _ContentRect, SelectedIndex, _State))
            Dim df As Boolean = _CanFocus And DrawFocus And _DropDownStyle.Equals(ComboBoxStyle.DropDownList)
            If _ContentRect.Height < 12 Then
                df = False
            End If

            ' The first matching case wins. b fills the arrow, ba is its optional shadow, and f is
            ' the pen for the default border stroke. In the disabled case the arrow is grey, and a
            ' shadow is drawn only when BackColor is translucent.
            Select Case True
                Case (_State And DrawItemState.Disabled) <> 0
                    b = SystemBrushes.GrayText
                    f = FramePenDisabled
                    c = SystemColors.Control
                    Select Case BackColor.A
                        Case Is < 255
                            ba = BrushWhiteTransparent
                        Case Else
                    End Select
                ' Matches as soon as either HotLight or Selected is set, which covers the hover,
                ' right-press and dropped-down states from OnPaintMainBackground: a black arrow
                ' with a white shadow and the hover frame pen.
                Case (_State And (DrawItemState.HotLight Or DrawItemState.Selected)) <> 0
                    b = Brushes.Black
                    ba = BrushWhiteTransparent
                    f = FramePenHover
                    c = _PressedColor
                Case (_State And DrawItemState.HotLight) <> 0
                    b = Brushes.Black
                    ba = BrushWhiteTransparent
                    f = FramePenHover
                    c = _HotColor
                Case (_State And DrawItemState.Selected) <> 0
                    b = Brushes.Black
                    ba = BrushWhiteTransparent
                    f = FramePenHover
                    c = _PressedColor
                Case (_State And DrawItemState.Default) <> 0
                    b = _BrushArrow
                    ba = _BrushShadow
                    f = _FramePen
                    c = BackColor
                Case Else
                    b = _BrushArrow
                    ba = _BrushShadow
                    f = _FramePen
                    c = BackColor
            End Select

            ' Centres the arrow in the button strip. For a Windows8 arrow (7x7) and _ButtonRect at
            ' X 103, width 17, height 24: X = 103 + (17-7)>>1 = 108 and Y = (24-7)>>1 = 8.
            Dim p As Point = _ButtonRect.Location

            p.X += (_ButtonRect.Width - _RectangleArrow.Width) >> 1
            p.Y += (_ButtonRect.Height - _RectangleArrow.Height) >> 1

            ' The transform puts the arrow path's origin at the centred point. The shadow is
            ' filled one pixel toward the Text3D direction and the shift is undone before the
            ' arrow itself is filled. Drawing errors are swallowed, and ResetTransform runs
            ' afterwards in any case.
            e.Graphics.TranslateTransform(p.X, p.Y)
            Try
                If Not ba Is Nothing Then
                    Select Case _Text3D
                        Case Text3DDirection.None
                        Case Text3DDirection.LowerRight
                            e.Graphics.TranslateTransform(1, 1)
                            e.Graphics.FillPath(ba, _DrawPathArrow)
                            e.Graphics.TranslateTransform(-1, -1)
                        Case Text3DDirection.UpperLeft
                            e.Graphics.TranslateTransform(-1, -1)
                            e.Graphics.FillPath(ba, _DrawPathArrow)
                            e.Graphics.TranslateTransform(1, 1)
                    End Select
                End If
                e.Graphics.FillPath(b, _DrawPathArrow)
            Catch

            End Try
            e.Graphics.ResetTransform()

            ' The Flat and UserControl drop-down-list layouts set the border path to Nothing, so
            ' those styles get no stroked outline here.
            If _DrawPathBorder IsNot Nothing Then
                Select Case True
                    ' Hover and tool-strip modes use the tool-strip hover pen while the pointer is
                    ' over the control. In the editable style a vertical separator is also drawn
                    ' at the button's left edge, from y 1 to two pixels above the bottom.
                    Case (_DrawBorder = BorderDraw.DrawHoverBorder OrElse _DrawBorder = BorderDraw.DrawToolStripBorder) AndAlso (_State And DrawItemState.HotLight) <> 0
                        e.Graphics.DrawPath(FramePenToolstripHover, _DrawPathBorder)
                        Select Case _DropDownStyle
                            Case ComboBoxStyle.DropDown
                                e.Graphics.DrawLine(FramePenToolstripHover, _ButtonRect.X, ClientRectangle.Y + 1, _ButtonRect.X, ClientRectangle.Bottom - 2)
                            Case Else
                        End Select
                    ' Tool-strip mode without hover: when the control is not focused, it first
                    ' strokes with BackColor and then with black at alpha 64, giving a faint dark
                    ' line over the background colour. When focused it uses the hover pen.
                    Case DrawBorder = BorderDraw.DrawToolStripBorder
                        If Not _OwnFocus Then
                            Using p1 As New Pen(Color.FromArgb(64, Color.Black))
                                Using p2 As New Pen(BackColor)

                                    e.Graphics.DrawPath(p2, _DrawPathBorder)
                                    e.Graphics.DrawPath(p1, _DrawPathBorder)

                                    Select Case _DropDownStyle
                                        Case ComboBoxStyle.DropDown
                                            e.Graphics.DrawLine(p2, _ButtonRect.X, ClientRectangle.Y + 1, _ButtonRect.X, ClientRectangle.Bottom - 2)
                                            e.Graphics.DrawLine(p1, _ButtonRect.X, ClientRectangle.Y + 1, _ButtonRect.X, ClientRectangle.Bottom - 2)
                                        Case Else
                                    End Select
                                End Using
                            End Using
                        Else
                            e.Graphics.DrawPath(FramePenToolstripHover, _DrawPathBorder)

                            Select Case _DropDownStyle
                                Case ComboBoxStyle.DropDown
                                    e.Graphics.DrawLine(FramePenToolstripHover, _ButtonRect.X, ClientRectangle.Y + 1, _ButtonRect.X, ClientRectangle.Bottom - 2)
                                Case Else
                            End Select
                        End If
                    ' DrawBorder mode picks pens by style and state. The editable style uses hover
                    ' pens while hot, focused or pressed, and the Windows8 skin uses the darker
                    ' pen when focused. Other skins also draw a dark top line. The drop-down list
                    ' uses the dark hover pen while hot or focused. Otherwise the state pen f from
                    ' above is used.
                    Case DrawBorder = BorderDraw.DrawBorder
                        Select Case _DropDownStyle
                            Case ComboBoxStyle.DropDown
                                Select Case True
                                    Case (_State And DrawItemState.HotLight) <> 0, _OwnFocus, (_State And DrawItemState.Selected) <> 0
                                        Select Case SkinStyle
                                            Case SkinStyleMember.Windows8
                                                Dim hoverPen As Pen = FramePenHover
                                                If _OwnFocus Then
                                                    hoverPen = FramePenHoverDark
                                                End If
                                                e.Graphics.DrawPath(hoverPen, _DrawPathBorder)
                                                e.Graphics.DrawLine(hoverPen, _ButtonRect.X, ClientRectangle.Y + 1, _ButtonRect.X, ClientRectangle.Bottom - 2)
                                            Case Else
                                                e.Graphics.DrawPath(FramePenHover, _DrawPathBorder)
                                                e.Graphics.DrawLine(FramePenHover, _ButtonRect.X, ClientRectangle.Y + 1, _ButtonRect.X, ClientRectangle.Bottom - 2)
                                                e.Graphics.DrawLine(FramePenHoverDark, 1, 0, _ButtonRect.Right - 2, 0)
                                        End Select
                                    Case Else
                                        e.Graphics.DrawLine(_FramePen, _ButtonRect.X, ClientRectangle.Y + 1, _ButtonRect.X, ClientRectangle.Bottom - 2)
                                        e.Graphics.DrawPath(f, _DrawPathBorder)
                                End Select
                            Case ComboBoxStyle.DropDownList
                                Select Case True
                                    Case (_State And DrawItemState.HotLight) <> 0, _OwnFocus
                                        e.Graphics.DrawPath(FramePenHoverDark, _DrawPathBorder)
                                    Case Else
                                        e.Graphics.DrawPath(f, _DrawPathBorder)
                                End Select
                            Case Else
                                e.Graphics.DrawPath(f, _DrawPathBorder)
                        End Select
                End Select
            End If

            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' Tab is always reported as an input key, so the control's key events receive it instead
        ''' of the form treating it as navigation. Space counts as input only in the editable style,
        ''' where it can be typed.
        ''' </summary>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData
                Case Keys.Space
                    If DropDownStyle = ComboBoxStyle.DropDown Then
                        Return True
                    End If
                Case Keys.Tab
                    Return True
            End Select

            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>
        ''' Alt+Down and Alt+Up open or close the list from the keyboard. Repainting after them
        ''' updates the pressed look, which otherwise changes only on mouse events.
        ''' </summary>
        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)

            Select Case e.KeyData
                Case Keys.Alt Or Keys.Down
                    Refresh()
                Case Keys.Alt Or Keys.Up
                    Refresh()
                Case Keys.Alt Or Keys.Right
                    'Überspringen
            End Select
        End Sub

        <DebuggerStepThrough()>
        Protected Overridable Sub OnPaintMainBackground(ByVal e As PaintEventArgs)
            _State = DrawItemState.None
            Dim c As Color

            If ClientRectangle.IsEmpty Then
                Return
            End If

            With e.Graphics
                ' The edit-field background uses the edit box's own BackColor, so it matches the
                ' typed text. Without an edit box it uses the window colour. It is grey only when
                ' the control is disabled and not in tool-strip mode.
                If Not _DrawPathTextArea Is Nothing Then
                    Select Case Enabled OrElse DrawBorder = BorderDraw.DrawToolStripBorder
                        Case True
                            If _EditBox IsNot Nothing Then
                                Using b As New SolidBrush(_EditBox.BackColor)
                                    .FillPath(b, _DrawPathTextArea)
                                End Using
                            Else
                                .FillPath(SystemBrushes.Window, _DrawPathTextArea)
                            End If
                        Case Else
                            .FillPath(SystemBrushes.Control, _DrawPathTextArea)
                    End Select
                End If
                If _DrawPathArea IsNot Nothing Then
                    Select Case Enabled
                        Case True
                            _State = DrawItemState.Default

                            ' A pending _PreviewDropDown is used up here. The pressed look
                            ' therefore shows for exactly one paint even before DroppedDown
                            ' becomes True, and after that it shows only while the list is really
                            ' open.
                            Select Case _PreviewDropDown OrElse DroppedDown
                                Case True
                                    _PreviewDropDown = False

                                    _State = DrawItemState.Selected Or DrawItemState.HotLight

                                    c = _PressedColor

                                    .FillPath(_BrushPressed, _DrawPathArea)
                                Case Else
                                    Select Case True
                                        ' Hover is decided at paint time from the current cursor
                                        ' position converted to client coordinates, not from
                                        ' tracked mouse events. That is why the mouse handlers on
                                        ' this control and on the edit box simply call Refresh.
                                        Case ClientRectangle.Contains(PointToClient(MousePosition))
                                            _PreviewDropDown = False

                                            Select Case MouseButtons
                                                Case Windows.Forms.MouseButtons.Right
                                                    _State = DrawItemState.Selected Or DrawItemState.HotLight

                                                    c = _PressedColor

                                                    .FillPath(_BrushPressed, _DrawPathArea)
                                                Case Else
                                                    _State = DrawItemState.HotLight

                                                    c = _HotColor

                                                    Select Case _DrawBorder
                                                        Case BorderDraw.DrawToolStripBorder
                                                            ' In tool-strip mode the hot fill is a glass brush
                                                            ' built from ClientSize and HotColor for this paint
                                                            ' only and disposed right after. Other modes reuse
                                                            ' the cached _BrushHot.
                                                            Using glassBrush As Brush = GetGlassBarLightBrush(ClientSize, _HotColor, RotateFlipType.RotateNoneFlipNone)
                                                                .FillPath(glassBrush, _DrawPathArea)
                                                            End Using
                                                        Case Else
                                                            .FillPath(_BrushHot, _DrawPathArea)
                                                    End Select
                                            End Select
                                        Case Else
                                            _State = DrawItemState.Default

                                            c = MyBase.BackColor

                                            ' With DrawBackground off, the default state leaves
                                            ' the area unfilled, so whatever lies behind shows
                                            ' through.
                                            If _DrawBackground Then
                                                .FillPath(_BrushStandard, _DrawPathArea)
                                            End If
                                    End Select
                            End Select
                        ' Disabled fill when DrawBackground is on and the mode is not tool-strip.
                        ' A translucent BackColor gets a faint wash of BackColor at alpha 32. An
                        ' opaque one takes the nearest ancestor whose BackColor is not
                        ' Transparent, and uses SystemColors.Control if every ancestor is
                        ' transparent. Example: a transparent panel on a form with WhiteSmoke
                        ' gives a WhiteSmoke fill.
                        Case False
                            _State = DrawItemState.Disabled

                            c = SystemColors.Control

                            Dim ve As Control = [Parent]

                            If _DrawBackground AndAlso _DrawBorder <> BorderDraw.DrawToolStripBorder Then
                                Select Case BackColor.A
                                    Case Is < 255
                                        Using b As New SolidBrush(Color.FromArgb(32, BackColor))
                                            .FillPath(b, _DrawPathArea)
                                        End Using
                                    Case Else
                                        While ve IsNot Nothing
                                            If ve.BackColor <> Color.Transparent Then
                                                c = ve.BackColor
                                                Exit While
                                            End If

                                            ve = ve.Parent
                                        End While

                                        Using b As New SolidBrush(c)
                                            .FillPath(b, _DrawPathArea)
                                        End Using
                                End Select
                            Else
                                If _DrawBackground Then
                                    .FillPath(_BrushStandard, _DrawPathArea)
                                End If
                            End If

                            Select Case _DrawBorder
                                Case BorderDraw.DrawToolStripBorder
                                    c = BackColor
                            End Select
                    End Select
                End If

                ' The Focus flag is added on top of whichever state was chosen above. It is never
                ' added for a control with CanFocus False.
                If _CanFocus AndAlso _OwnFocus Then
                    _State = _State Or DrawItemState.Focus
                End If

                ' Only the Vista skin strokes the inner focus outline. It does so in a translucent
                ' white on every paint, not only while focused.
                Select Case SkinStyle
                    Case SkinStyleMember.Vista
                        If _DrawPathFocus IsNot Nothing Then
                            .DrawPath(PenWhiteTransparent, _DrawPathFocus)
                        End If
                    Case Else
                End Select
            End With
        End Sub

        <DebuggerStepThrough()>
        Protected Overridable Sub OnDrawMainItem(e As DrawItemEventArgs)
            Dim _DrawMainItemEventArgs As New DrawMainItemEventArgs(e.Graphics, e.Font, e.Bounds, e.Index, e.State)

            RaiseEvent DrawMainItem(Me, _DrawMainItemEventArgs)
            If _DrawMainItemEventArgs.Handled Then
                Return
            End If

            If e.State = Nothing Then
                Return
            End If

            If e.Index = -1 Then
                Return
            End If

            If e.Index >= Items.Count Then
                Return
            End If

            Dim bold As Boolean = False
            Dim drawFont As Font = MyBase.Font

            Try
                Dim i As Image = Nothing
                Dim t As Object = Items(e.Index)

                If TypeOf t Is ExtendedListItem Then
                    With DirectCast(t, ExtendedListItem)
                        i = .Image
                        If .Bold Then
                            bold = True
                            ' The bold font is created here only for this call. The bold flag
                            ' makes the Finally block dispose that new font and never the
                            ' control's own Font.
                            drawFont = New Font(drawFont, FontStyle.Bold)
                        End If
                    End With
                End If

                Dim s As String

                If Not Enabled OrElse _EditBox Is Nothing Then
                    Select Case _DropDownStyle
                        Case ComboBoxStyle.DropDown
                            ' In the editable style the typed text in _Text is drawn, not the item
                            ' text, so a disabled control still shows what was entered.
                            s = _Text
                        Case Else
                            ' Form feeds become "!" and vertical tabs are removed. OnMeasureItem,
                            ' OnDrawItem and MeasureMaxItemWidth apply the same replacements, so
                            ' measured and drawn text stay alike.
                            s = GetItemText(t).Replace(vbFormFeed, "!").Replace(vbVerticalTab, "")
                            ' HideText keeps every second part after splitting on the separator,
                            ' starting at HideTextIndex, and joins them without separators.
                            ' "Red|10|Blue|20" with index 0 gives "RedBlue", and with index 1
                            ' gives "1020". An index at or past the part count gives an empty
                            ' string.
                            If _HideText AndAlso Not String.IsNullOrEmpty(s) AndAlso s.Contains(_HideTextSeperator) Then
                                Dim parts As String() = s.Split({_HideTextSeperator})
                                Dim sb As New System.Text.StringBuilder
                                For index As Integer = _FirstViewIndex To parts.Length - 1 Step 2
                                    sb.Append(parts(index))
                                Next
                                s = sb.ToString
                            End If

                    End Select

                    Dim rect As Rectangle = e.Bounds
                    ' Reserves the image column on the left by moving the text right by
                    ' ImagePlaceWidth. The width is kept at zero or more when the column is wider
                    ' than the bounds.
                    Select Case _ImagePlaceWidth > 0
                        Case True
                            rect.X += _ImagePlaceWidth
                            rect.Width -= _ImagePlaceWidth

                            Select Case rect.Width < 0
                                Case True
                                    rect.Width = 0
                            End Select
                    End Select

                    Dim rt As Rectangle = rect

                    ' rt is the shadow position. It is offset by one pixel down-right when
                    ' disabled, hot or Text3D is LowerRight, and up-left only for UpperLeft. Hot
                    ' and disabled therefore always cast their shadow down-right.
                    Select Case True
                        Case Not Enabled, (e.State And DrawItemState.HotLight) <> 0, _Text3D = Text3DDirection.LowerRight
                            rt.Offset(1, 1)
                        Case _Text3D = Text3DDirection.UpperLeft
                            rt.Offset(-1, -1)
                    End Select

                    ' Each branch draws the shadow first and the text over it. Disabled text is
                    ' grey, with a white shadow only when BackColor is translucent. Hot and
                    ' selected states use black text with a white shadow unless Text3D is None.
                    ' The default state uses ForeColor with the Text3D shadow. A state with none
                    ' of these flags draws no text.
                    Select Case True
                        Case (e.State And DrawItemState.Disabled) <> 0
                            If BackColor.A < 255 Then
                                e.Graphics.DrawString(s, drawFont, BrushWhiteTransparent, rt, _TextParameters)
                            End If
                            e.Graphics.DrawString(s, drawFont, SystemBrushes.GrayText, rect, _TextParameters)
                        Case (e.State And (DrawItemState.HotLight Or DrawItemState.Selected)) = (DrawItemState.HotLight Or DrawItemState.Selected)
                            Select Case Text3D
                                Case Text3DDirection.None
                                Case Else
                                    e.Graphics.DrawString(s, drawFont, BrushWhiteTransparent, rt, _TextParameters)
                            End Select
                            e.Graphics.DrawString(s, drawFont, Brushes.Black, rect, _TextParameters)
                        Case (e.State And DrawItemState.HotLight) <> 0
                            Select Case Text3D
                                Case Text3DDirection.None
                                Case Else
                                    e.Graphics.DrawString(s, drawFont, BrushWhiteTransparent, rt, _TextParameters)
                            End Select
                            e.Graphics.DrawString(s, drawFont, Brushes.Black, rect, _TextParameters)
                        Case (e.State And DrawItemState.Selected) <> 0
                            Select Case Text3D
                                Case Text3DDirection.None
                                Case Else
                                    e.Graphics.DrawString(s, drawFont, BrushWhiteTransparent, rt, _TextParameters)
                            End Select
                            e.Graphics.DrawString(s, drawFont, Brushes.Black, rect, _TextParameters)
                        Case (e.State And DrawItemState.Default) <> 0
                            Select Case Text3D
                                Case Text3DDirection.None
                                Case Else
                                    e.Graphics.DrawString(s, drawFont, _BrushShadow, rt, _TextParameters)
                            End Select
                            e.Graphics.DrawString(s, drawFont, _BrushForeColor, rect, _TextParameters)
                    End Select
                End If

                ' The image sits at the left of the bounds in an ImageSize box centred vertically.
                ' An image that fits is drawn at its natural size, centred in the box. A larger
                ' one is scaled to fit while keeping its aspect ratio. When disabled, both cases
                ' draw through the grey image attributes.
                If Not _ImageSize.IsEmpty AndAlso i IsNot Nothing Then

                    Dim imageRect As New Rectangle(e.Bounds.Location, _ImageSize)
                    imageRect.Y += (e.Bounds.Height - _ImageSize.Height) >> 1

                    Select Case True
                        Case i.Width <= imageRect.Width AndAlso i.Height <= imageRect.Height

                            Dim p As Point = New Point(((imageRect.Width - i.Width) >> 1) + imageRect.X, ((imageRect.Height - i.Height) >> 1) + imageRect.Y)

                            Select Case Enabled
                                Case True
                                    e.Graphics.DrawImage(i, New Rectangle(p, i.Size), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel)
                                Case Else
                                    e.Graphics.DrawImage(i, New Rectangle(p, i.Size), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, Routinen.Drawing.Button.GrayAttributes)
                            End Select

                        Case Else
                            Try
                                e.Graphics.CompositingQuality = CompositingQuality.HighQuality

                                Dim targetRectangle As New Rectangle
                                ' Fits by the tighter side. For a 16x16 box and a 32x24 image: 1
                                ' <= 1.33, so the width is 16, the height 16*24\32 = 12 and the Y
                                ' inset (16-12)>>1 = 2. For a 20x40 image: 1 > 0.5, so the height
                                ' is 16, the width 16*20\40 = 8 and the X inset 4.
                                If (imageRect.Width / imageRect.Height) <= (i.Width / i.Height) Then
                                    targetRectangle.Width = imageRect.Width
                                    targetRectangle.Height = (imageRect.Width * i.Height) \ i.Width
                                    targetRectangle.X = imageRect.X
                                    targetRectangle.Y = ((imageRect.Height - targetRectangle.Height) >> 1) + imageRect.Y
                                Else
                                    targetRectangle.Height = imageRect.Height
                                    targetRectangle.Width = (imageRect.Height * i.Width) \ i.Height
                                    targetRectangle.Y = imageRect.Y
                                    targetRectangle.X = ((imageRect.Width - targetRectangle.Width) >> 1) + imageRect.X
                                End If
                                Select Case Enabled
                                    Case True
                                        e.Graphics.DrawImage(i, targetRectangle, i.GetBounds(Nothing), GraphicsUnit.Pixel)
                                    Case Else
                                        e.Graphics.DrawImage(i, targetRectangle, 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, Routinen.Drawing.Button.GrayAttributes)
                                End Select
                            Catch

                            End Try
                    End Select
                End If
            Finally
                If bold Then
                    drawFont.Dispose()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The row height is always _ItemHeight, which is at least 13 and 14 by default, regardless
        ''' of what the base measured. The width is the text as it will be drawn, including the
        ''' HideText filtering, measured in the bold font for bold ExtendedListItem entries so bold
        ''' rows are not cut off.
        ''' </summary>
        Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
            MyBase.OnMeasureItem(e)

            e.ItemHeight = _ItemHeight

            Dim t As Object = Items(e.Index)
            Dim s As String = GetItemText(t).Replace(vbFormFeed, "!").Replace(vbVerticalTab, "")
            If _HideText AndAlso Not String.IsNullOrEmpty(s) AndAlso s.Contains(_HideTextSeperator) Then
                Dim parts As String() = s.Split({_HideTextSeperator})
                Dim sb As New System.Text.StringBuilder
                For index As Integer = _FirstViewIndex To parts.Length - 1 Step 2
                    sb.Append(parts(index))
                Next
                s = sb.ToString
            End If
            Dim li As ExtendedListItem = TryCast(t, ExtendedListItem)

            If li Is Nothing Then
                e.ItemWidth = CInt(e.Graphics.MeasureString(s, Font).Width)
            Else
                Select Case li.Bold
                    Case True
                        e.ItemWidth = CInt(e.Graphics.MeasureString(s, _BoldFont).Width)
                    Case Else
                        e.ItemWidth = CInt(e.Graphics.MeasureString(s, Font).Width)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' List row height used by OnMeasureItem and _CalculateDropDownWidth. The shadowed
        ''' ItemHeight property sets it. It is separate from the base ItemHeight that the Size,
        ''' Height, Font and ImageSize setters write.
        ''' </summary>
        Private _ItemHeight As Integer = 14
        ''' <summary>
        ''' Corner radius for the Modern button style. The setter keeps it at 3 or more, so the
        ''' radius-1 and radius-2 values that SetModernDropDownSize derives stay positive.
        ''' </summary>
        Protected _Radius As Integer = 8

        <DebuggerStepThrough()>
        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            Try

                If e.Index = -1 Then
                    Return
                End If

                If e.Index < Items.Count Then
                Else
                    Exit Try
                End If

                Dim s As String = GetItemText(Items(e.Index)).Replace(vbFormFeed, "!").Replace(vbVerticalTab, "")

                If _HideText AndAlso Not String.IsNullOrEmpty(s) AndAlso s.Contains(_HideTextSeperator) Then
                    Dim parts As String() = s.Split({_HideTextSeperator})
                    Dim sb As New System.Text.StringBuilder
                    For index As Integer = _FirstViewIndex To parts.Length - 1 Step 2
                        sb.Append(parts(index))
                    Next
                    s = sb.ToString
                End If

                If e.Index < Items.Count Then
                Else
                    Exit Try
                End If

                Dim f As Font = MyBase.Font

                ' Sets GDI+ text gamma contrast (range 0 to 12) for list rows only.
                e.Graphics.TextContrast = 2

                ' Bold rows use the cached _BoldFont, which belongs to the control and must not be
                ' disposed here, unlike the temporary bold font in OnDrawMainItem.
                If TypeOf Items(e.Index) Is ExtendedListItem Then
                    If DirectCast(Items(e.Index), ExtendedListItem).Bold Then
                        f = _BoldFont
                    End If
                End If
                Dim rect As Rectangle = e.Bounds
                Select Case _ImagePlaceWidth > 0
                    Case True
                        rect.X += _ImagePlaceWidth
                        rect.Width -= _ImagePlaceWidth

                        Select Case rect.Width < 0
                            Case True
                                rect.Width = 0
                        End Select
                End Select
                Select Case True
                    ' For the edit portion a state is built here instead of using the incoming
                    ' one. It is hot, plus selected while the list is open, plus Focus once
                    ' entered, plus NoFocusRect when DrawFocus is off. It is passed to the same
                    ' routine OnPaint uses for the content.
                    Case (e.State And DrawItemState.ComboBoxEdit) <> 0
                        Dim state As DrawItemState

                        If DroppedDown Then
                            state = DrawItemState.HotLight Or DrawItemState.Selected
                        Else
                            state = DrawItemState.HotLight
                        End If
                        If _OwnFocus Then
                            state = state Or DrawItemState.Focus
                        End If

                        If DrawFocus Then
                        Else
                            state = state Or DrawItemState.NoFocusRect
                        End If
                        OnDrawMainItem(New DrawItemEventArgs(e.Graphics, Font, e.Bounds, e.Index, state))
                    ' Disabled, grayed or inactive rows get the base system background and grey
                    ' text.
                    Case (e.State And DrawItemState.Disabled) <> 0, (e.State And DrawItemState.Grayed) <> 0, (e.State And DrawItemState.Inactive) <> 0
                        e.DrawBackground()
                        e.Graphics.DrawString(s, f, SystemBrushes.GrayText, rect, _TextParameters)
                    ' The fill is one pixel taller than the row bounds to close the gap to the
                    ' next row. A ColorListItem replaces the list colours only when both its
                    ' selected colours are set. If only one is set, the shared list brushes are
                    ' used.
                    Case (e.State And DrawItemState.Selected) <> 0
                        Dim bo As Rectangle = e.Bounds
                        bo.Height += 1

                        Dim cli As ColorListItem = TryCast(Items(e.Index), ColorListItem)
                        If cli IsNot Nothing AndAlso Not cli.SelectedForeColor.IsEmpty AndAlso Not cli.SelectedBackColor.IsEmpty Then
                            Using sfc As New SolidBrush(cli.SelectedBackColor), sbc As New SolidBrush(cli.SelectedForeColor)
                                e.Graphics.FillRectangle(sfc, bo)
                                e.Graphics.DrawString(s, f, sbc, rect, _TextParameters)
                            End Using
                        Else
                            e.Graphics.FillRectangle(_BrushListSelectedBackColor, bo)
                            e.Graphics.DrawString(s, f, _BrushListSelectedForeColor, rect, _TextParameters)
                        End If
                        ' DrawSelectedSeparateLines (its auto-property backing field) adds
                        ' translucent white along the top and left edges and translucent black
                        ' along the right and bottom edges of the selected row.
                        If _DrawSelectedSeparateLines Then
                            Dim b As Rectangle = e.Bounds

                            e.Graphics.DrawLine(PenWhiteTransparent, b.Location, New Point(b.X, b.Bottom - 1))
                            e.Graphics.DrawLine(PenWhiteTransparent, b.Location, New Point(b.Right - 1, b.Y))
                            e.Graphics.DrawLine(PenBlackTransparent, New Point(b.Right - 1, b.Y), New Point(b.Right - 1, b.Bottom - 1))
                            e.Graphics.DrawLine(PenBlackTransparent, New Point(b.X, b.Bottom - 1), New Point(b.Right - 1, b.Bottom - 1))
                        End If
                    ' Unselected rows follow the same pattern with the ColorListItem's normal
                    ' colours, again only when both of them are set.
                    Case Else
                        Dim bo As Rectangle = e.Bounds

                        bo.Height += 1

                        Dim cli As ColorListItem = TryCast(Items(e.Index), ColorListItem)
                        If cli IsNot Nothing AndAlso Not cli.ForeColor.IsEmpty AndAlso Not cli.BackColor.IsEmpty Then
                            Using sfc As New SolidBrush(cli.BackColor), sbc As New SolidBrush(cli.ForeColor)
                                e.Graphics.FillRectangle(sfc, bo)
                                e.Graphics.DrawString(s, f, sbc, rect, _TextParameters)
                            End Using
                        Else
                            e.Graphics.FillRectangle(_BrushListBackColor, bo)
                            e.Graphics.DrawString(s, f, _BrushListForeColor, rect, _TextParameters)
                        End If
                End Select
                ' Tests the state the row was drawn with, so a caller that sets NoFocusRect
                ' suppresses the dotted focus rectangle.
                If (e.State And DrawItemState.NoFocusRect) = 0 Then
                    e.DrawFocusRectangle()
                End If

                ' The list image is stretched into ImageSize at one pixel inside the row's
                ' top-left corner. This differs from OnDrawMainItem, which keeps the aspect ratio
                ' and greys the image when disabled.
                Dim c As ExtendedListItem = TryCast(Items(e.Index), ExtendedListItem)
                If c IsNot Nothing Then
                    If Not _ImageSize.IsEmpty AndAlso c.Image IsNot Nothing Then
                        Dim rectImg As New Rectangle(e.Bounds.Location, ImageSize)
                        rectImg.Offset(1, 1)
                        e.Graphics.DrawImage(c.Image, rectImg)
                    End If
                End If
                f = Nothing
            Finally
                MyBase.OnDrawItem(e)
            End Try
        End Sub

        ''' <summary>
        ''' _SelectedIndexChanging stops the Text setter from reselecting while handlers of this
        ''' change run. Without an edit box the new item text is stored in _Text. With one, the item
        ''' text is copied and selected unless the change came from typing, when _EditBoxChanged is
        ''' set and the typed text must stay. The base event comes before this class's TextChanged.
        ''' </summary>
        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            Try
                _SelectedIndexChanging = True
                If _EditBox Is Nothing Then
                    Try
                        _Intern = True
                        ' With no item selected (Mono's GetItemText throws for Nothing) the text is empty, as in .NET.
                        _Text = If(SelectedItem Is Nothing, "", GetItemText(SelectedItem))
                    Finally
                        _Intern = False
                    End Try
                Else
                    If _EditBoxChanged Then
                    Else
                        Refresh()
                        _EditBox.Text = If(SelectedItem Is Nothing, "", GetItemText(SelectedItem))
                        _EditBox.SelectAll()
                    End If
                End If
                Refresh()
                MyBase.OnSelectedIndexChanged(e)
                RaiseEvent TextChanged(Me, New EventArgs)
            Finally
                _SelectedIndexChanging = False
            End Try
        End Sub

        ''' <summary>
        ''' Recomputes the list size on every entry, so items added since the last focus are taken
        ''' into account. It also marks the control as focused for painting.
        ''' </summary>
        Protected Overrides Sub OnEnter(e As EventArgs)
            _CalculateDropDownWidth()

            MyBase.OnEnter(e)
            _OwnFocus = True
            Me.Focus()
            Refresh()
        End Sub

        ''' <summary>
        ''' Replaces the text and arrow brushes before the base raises ForeColorChanged, so handlers
        ''' that repaint already see the new colour.
        ''' </summary>
        Protected Overrides Sub OnForeColorChanged(e As EventArgs)
            If _BrushForeColor IsNot Nothing Then _BrushForeColor.Dispose()
            _BrushForeColor = New SolidBrush(ForeColor)
            If _BrushArrow IsNot Nothing Then _BrushArrow.Dispose()
            _BrushArrow = New SolidBrush(ForeColor)
            MyBase.OnForeColorChanged(e)
        End Sub

        ''' <summary>
        ''' The control styles are set before the base setter because the base BackColor setter
        ''' refuses a colour with alpha below 255 unless SupportsTransparentBackColor is on. With a
        ''' translucent colour the control is non-opaque so the parent shows through. _BrushStandard
        ''' is rebuilt only once the control has a client area. Until then SetSize builds it.
        ''' </summary>
        <DefaultValue(GetType(Color), "Transparent")>
        <Category("Appearance")>
        <Description("Die Hintergrundfarbe der Komponente.")>
        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(value As Color)
                Select Case value.A
                    Case Is < 255
                        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
                        SetStyle(ControlStyles.Opaque, False)
                    Case Else
                        SetStyle(ControlStyles.SupportsTransparentBackColor, False)
                        SetStyle(ControlStyles.Opaque, True)
                End Select
                MyBase.BackColor = value
                If ClientRectangle.IsEmpty Then
                    Return
                End If
                If _BrushStandard IsNot Nothing Then
                    Try
                        _BrushStandard.Dispose()
                    Catch
                    End Try
                End If
                Select Case SkinStyle
                    Case SkinStyleMember.Windows8
                        ' SystemColors.Control selects the skin's standard bar gradient. Any other
                        ' colour becomes a user-defined gradient based on that colour.
                        Select Case value
                            Case SystemColors.Control
                                _BrushStandard = GetWin8BarBrush(ClientSize, BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                            Case Else
                                _BrushStandard = GetWin8BarBrush(ClientSize, BarType.UserDefined, value, RotateFlipType.RotateNoneFlipNone)
                        End Select
                    Case Else
                        Select Case value
                            Case SystemColors.Control
                                _BrushStandard = GetVistaBarBrush(ClientSize, BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                            Case Else
                                _BrushStandard = GetVistaBarBrush(ClientSize, BarType.UserDefined, value, RotateFlipType.RotateNoneFlipNone)
                        End Select
                End Select
                If _BrushForeColor IsNot Nothing Then _BrushForeColor.Dispose()
                _BrushForeColor = New SolidBrush(ForeColor)
                If _BrushArrow IsNot Nothing Then _BrushArrow.Dispose()
                _BrushArrow = New SolidBrush(ForeColor)
            End Set
        End Property

        ''' <summary>
        ''' Builds the shared arrow path for the current skin and returns its bounds. It runs once,
        ''' as the initializer of _RectangleArrow, so a later change of SkinStyle does not reshape
        ''' the arrow. Windows8 gets a closed chevron outline spanning 0..7 on both axes. Other
        ''' skins get a downward triangle spanning 7 wide and 4 high.
        ''' </summary>
        Private Shared Function GetArrowRectangle() As Rectangle
            Select Case SkinStyle
                Case SkinStyleMember.Windows8
                    _DrawPathArrow.Reset()
                    _DrawPathArrow.AddLine(Point.Empty, New Point(0, 3))
                    _DrawPathArrow.AddLine(New Point(0, 3), New Point(4, 7))
                    _DrawPathArrow.AddLine(New Point(3, 7), New Point(7, 3))
                    _DrawPathArrow.AddLine(New Point(7, 3), New Point(7, 0))
                    _DrawPathArrow.AddLine(New Point(7, 0), New Point(3, 4))
                    _DrawPathArrow.AddLine(New Point(3, 4), New Point(0, 0))
                    _DrawPathArrow.CloseFigure()
                    Return Rectangle.Truncate(_DrawPathArrow.GetBounds)
                Case Else
                    _DrawPathArrow.Reset()
                    _DrawPathArrow.AddLine(Point.Empty, New Point(4, 4))
                    _DrawPathArrow.AddLine(New Point(3, 4), New Point(7, 0))
                    _DrawPathArrow.CloseFigure()
                    Return Rectangle.Truncate(_DrawPathArrow.GetBounds)
            End Select
        End Function

        ''' <summary>
        ''' A change of button style rebuilds the region, paths and brushes through SetSize and then
        ''' repaints.
        ''' </summary>
        <DefaultValue(GetType(ColorButtonStyle), "Standard")>
        <Category("Appearance")>
        <Description("Schaltflächenstil")>
        Public Property ButtonStyle As ColorButtonStyle
            Get
                Return _ButtonStyle
            End Get
            Set(value As ColorButtonStyle)
                _ButtonStyle = value
                SetSize()
                Refresh()
            End Set
        End Property

        ''' <summary>
        ''' Central layout routine. Outside a forced call it does nothing until the control has been
        ''' shown. The editable branch needs _EditBox to exist, which the DropDownStyle setter makes
        ''' sure of before it calls this. Example: client 120x24, padding 2 gives content
        ''' (2,2,101,20), focus (3,3,99,18) and button (103,0,17,24).
        ''' </summary>
        Private Sub SetSize(Optional force As Boolean = False)
            If Not force AndAlso Not _Shown Then Return
            Try
                ' The old pen is disposed up front because every branch that builds a layout
                ' creates a new one below.
                _FramePen.Dispose()
            Catch

            End Try
            Select Case _DropDownStyle
                Case ComboBoxStyle.DropDownList
                    Select Case _ButtonStyle
                        Case ColorButtonStyle.Standard
                            SetStandardDropDownSize()
                            _FramePen = CType(FramePen.Clone, Pen)
                        Case ColorButtonStyle.Flat
                            SetFlatDropDownSize()
                            _FramePen = CType(FramePen.Clone, Pen)
                        Case ColorButtonStyle.UserControl
                            SetControlDropDownSize()
                            _FramePen = CType(FramePen.Clone, Pen)
                        Case ColorButtonStyle.Modern
                            SetModernDropDownSize()
                            _FramePen = New Pen(CType(FramePen.Brush.Clone, Brush), 2)
                    End Select
                Case ComboBoxStyle.DropDown
                    Select Case _ButtonStyle
                        Case ColorButtonStyle.Standard
                            SetStandardEditableSize()
                            _FramePen = CType(FramePen.Clone, Pen)
                        Case ColorButtonStyle.Flat, ColorButtonStyle.Modern
                            _FramePen = CType(FramePen.Clone, Pen)
                        Case ColorButtonStyle.UserControl
                            SetControlEditableSize()
                            _FramePen = CType(FramePen.Clone, Pen)
                    End Select
            End Select
            _ContentRect = ClientRectangle
            ' Takes away _ButtonWidth minus 2, which is 15 pixels with the default width of 17, so
            ' the content area reaches two pixels into the button strip.
            _ContentRect.Width -= _ButtonWidth - 2

            ' Padding.All is -1 when the four sides differ. Uniform padding shrinks all sides by
            ' one inflate, and mixed padding is subtracted side by side.
            Select Case Padding.All
                Case Is >= 0
                    _ContentRect = Rectangle.Inflate(_ContentRect, -Padding.All, -Padding.All)
                Case Else
                    _ContentRect.X += Padding.Left
                    _ContentRect.Y += Padding.Top
                    _ContentRect.Width -= Padding.Left + Padding.Right
                    _ContentRect.Height -= Padding.Top + Padding.Bottom
            End Select

            _FocusRect = _ContentRect
            _FocusRect.Inflate(-1, -1)

            _ButtonRect = ClientRectangle
            _ButtonRect.X = _ButtonRect.Width - _ButtonWidth
            _ButtonRect.Width = _ButtonWidth

            If _BrushStandard IsNot Nothing Then
                Try
                    _BrushStandard.Dispose()
                Catch
                End Try
            End If
            If _BrushHot IsNot Nothing Then
                Try
                    _BrushHot.Dispose()
                Catch
                End Try
            End If
            If _BrushPressed IsNot Nothing Then
                Try
                    _BrushPressed.Dispose()
                Catch
                End Try
            End If
            ' A zero-sized client area stops here, before new brushes are created, because the
            ' gradient brushes are sized to ClientSize.
            Select Case True
                Case ClientSize.Width = 0 OrElse ClientSize.Height = 0
                    Return
            End Select
            Select Case SkinStyle
                Case SkinStyleMember.Windows8
                    Select Case Me.BackColor
                        Case SystemColors.Control
                            _BrushStandard = GetWin8BarBrush(ClientSize, BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                        Case Else
                            _BrushStandard = GetWin8BarBrush(ClientSize, BarType.UserDefined, BackColor, RotateFlipType.RotateNoneFlipNone)

                    End Select
                    _BrushHot = GetWin8BarBrush(ClientSize, BarType.Hover, Nothing, RotateFlipType.RotateNoneFlipNone)

                    _BrushPressed = GetWin8BarBrush(ClientSize, BarType.Pressed, Nothing, RotateFlipType.RotateNoneFlipNone)
                Case Else
                    Select Case Me.BackColor
                        Case SystemColors.Control
                            _BrushStandard = GetVistaBarBrush(ClientSize, BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                        Case Else
                            _BrushStandard = GetVistaBarBrush(ClientSize, BarType.UserDefined, BackColor, RotateFlipType.RotateNoneFlipNone)

                    End Select
                    _BrushHot = GetVistaBarBrush(ClientSize, BarType.Hover, Nothing, RotateFlipType.RotateNoneFlipNone)

                    _BrushPressed = GetVistaBarBrush(ClientSize, BarType.Pressed, Nothing, RotateFlipType.RotateNoneFlipNone)
            End Select

            _IsCalculateBorder = True
        End Sub

        ''' <summary>
        ''' Standard drop-down list layout. For Vista the region is the cut-corner outline of the
        ''' full bounds, the border one pixel smaller so the stroke stays inside, the focus path one
        ''' more pixel inside, and the area that inner rectangle grown back by one. With bounds
        ''' 120x24: border 119x23, focus (1,1,117,21), area (1,1,118,22). Windows8 uses plain
        ''' rectangles with the same sizes.
        ''' </summary>
        Private Sub SetStandardDropDownSize()
            Dim s1 As Rectangle = Bounds

            s1.Location = Point.Empty
            Select Case SkinStyle
                Case SkinStyleMember.Vista
                    Region = New Region(GetBoundRegionRounded(s1))

                    s1.Width -= 1
                    s1.Height -= 1

                    _DrawPathBorder = GetBoundRegionRounded(s1)

                    s1.Inflate(-1, -1)

                    _DrawPathFocus = GetBoundRegionRounded(s1)

                    s1.Width += 1
                    s1.Height += 1

                    _DrawPathArea = GetBoundRegionRounded(s1)
                    _DrawPathTextArea = Nothing
                Case SkinStyleMember.Windows8
                    Region = New Region(s1)

                    s1.Width -= 1
                    s1.Height -= 1

                    _DrawPathBorder = New GraphicsPath
                    _DrawPathBorder.AddRectangle(s1)

                    _DrawPathFocus = CType(_DrawPathBorder.Clone, GraphicsPath)

                    s1.Inflate(-1, -1)
                    s1.Width += 1
                    s1.Height += 1

                    _DrawPathArea = New GraphicsPath
                    _DrawPathArea.AddRectangle(s1)
                    _DrawPathTextArea = Nothing
                Case Else
            End Select
        End Sub

        ''' <summary>
        ''' Editable layout. The text field is the border rectangle moved by (1,1) and narrowed by
        ''' _ButtonWidth minus 1. The edit box sits inside it, past padding and the image column.
        ''' Bounds 120x24 with padding 2 give the field (1,1,103,23) and the edit box at (4,4) with
        ''' size 96x16. The button focus and area paths are then built in the strip to the right of
        ''' the field.
        ''' </summary>
        Private Sub SetStandardEditableSize()
            Dim s1 As Rectangle = Bounds

            s1.Location = Point.Empty

            Select Case SkinStyle
                Case SkinStyleMember.Vista
                    Region = New Region(GetBoundRegionRounded(s1))

                    s1.Width -= 1
                    s1.Height -= 1

                    _DrawPathBorder = GetBoundRegionRounded(s1)

                    Dim t1 As Rectangle = s1

                    t1.Offset(1, 1)
                    t1.Width -= _ButtonWidth - 1

                    _DrawPathTextArea = GetTextBoundRegionRounded(t1)

                    Try
                        _EditBox.SuspendLayout()
                        _EditBox.SetBounds(t1.X + 1 + Padding.Left + _ImagePlaceWidth, t1.Y + 1 + Padding.Top, t1.Width - 3 - Padding.Horizontal - _ImagePlaceWidth, t1.Height - 3 - Padding.Vertical)

                        ' If the edit box reaches below the field, it is moved up so it is
                        ' vertically centred in the field's height.
                        If _EditBox.Top + _EditBox.Height > t1.Height Then
                            _EditBox.Top = t1.X + ((t1.Height - _EditBox.Height) >> 1)
                        End If
                    Finally
                        _EditBox.ResumeLayout()
                    End Try

                    t1.X += t1.Width
                    t1.Width = _ButtonWidth - 3
                    t1.Height -= 2

                    _DrawPathFocus = GetTextAreaRegionRounded(t1)

                    t1.Y += 1
                    t1.Width += 1

                    _DrawPathArea = GetTextAreaRegionRounded(t1)
                Case SkinStyleMember.Windows8
                    Region = New Region(s1)

                    s1.Width -= 1
                    s1.Height -= 1

                    _DrawPathBorder = New GraphicsPath
                    _DrawPathBorder.AddRectangle(s1)

                    Dim t1 As Rectangle = s1

                    t1.Offset(1, 1)
                    t1.Width -= _ButtonWidth - 1

                    _DrawPathTextArea = New GraphicsPath
                    _DrawPathTextArea.AddRectangle(t1)

                    Try
                        _EditBox.SuspendLayout()
                        _EditBox.SetBounds(t1.X + 1 + Padding.Left + _ImagePlaceWidth, t1.Y + 1 + Padding.Top, t1.Width - 3 - Padding.Horizontal - _ImagePlaceWidth, t1.Height - 3 - Padding.Vertical)

                        If _EditBox.Top + _EditBox.Height > t1.Height Then
                            _EditBox.Top = t1.X + ((t1.Height - _EditBox.Height) >> 1)
                        End If
                    Finally
                        _EditBox.ResumeLayout()
                    End Try

                    t1.X += t1.Width
                    t1.Width = _ButtonWidth - 1
                    _DrawPathFocus = New GraphicsPath
                    _DrawPathFocus.AddRectangle(t1)

                    t1.Width -= 1
                    t1.Height -= 1
                    _DrawPathArea = New GraphicsPath
                    _DrawPathArea.AddRectangle(t1)
                Case Else
            End Select
        End Sub

        ''' <summary>
        ''' Nine points trace the outline of the text field with its two left corners cut by one
        ''' pixel, while the right side stays square toward the button. For (1,1,103,23) the points
        ''' are (2,1), (103,1), (103,23), (2,23), (2,22), (1,22), (1,2), (2,2), back to (2,1).
        ''' </summary>
        Private Function GetTextBoundRegionRounded(rect As Rectangle) As GraphicsPath
            Dim points(8) As Point

            points(0).X = rect.X + 1
            points(0).Y = rect.Y
            points(1).X = rect.Right - 1
            points(1).Y = points(0).Y
            points(2).X = points(1).X
            points(2).Y = rect.Bottom - 1
            points(3).X = points(0).X
            points(3).Y = points(2).Y
            points(4).X = points(3).X
            points(4).Y = points(2).Y - 1
            points(5).X = points(0).X - 1
            points(5).Y = points(4).Y
            points(6).X = points(0).X - 1
            points(6).Y = points(0).Y + 1
            points(7).X = points(0).X
            points(7).Y = points(6).Y
            points(8).X = points(0).X
            points(8).Y = points(0).Y

            Dim types(points.GetUpperBound(0)) As Byte

            For index As Integer = 0 To types.GetUpperBound(0)
                types(index) = CByte(PathPointType.Line)
            Next

            Return New GraphicsPath(points, types)
        End Function

        ''' <summary>
        ''' The mirror of GetTextBoundRegionRounded. The two right corners are cut by one pixel and
        ''' the left side stays square, and the outline runs out to rect.Right and rect.Bottom
        ''' rather than one pixel inside.
        ''' </summary>
        Private Function GetTextAreaRegionRounded(rect As Rectangle) As GraphicsPath
            Dim points(8) As Point

            points(0).X = rect.X
            points(0).Y = rect.Y
            points(1).X = rect.Right - 1
            points(1).Y = points(0).Y
            points(2).X = points(1).X
            points(2).Y = points(1).Y + 1
            points(3).X = points(2).X + 1
            points(3).Y = points(2).Y
            points(4).X = points(3).X
            points(4).Y = rect.Bottom - 1
            points(5).X = points(1).X
            points(5).Y = points(4).Y
            points(6).X = points(5).X
            points(6).Y = points(5).Y + 1
            points(7).X = points(0).X
            points(7).Y = points(6).Y
            points(8).X = points(0).X
            points(8).Y = points(0).Y

            Dim types(points.GetUpperBound(0)) As Byte

            For index As Integer = 0 To types.GetUpperBound(0)
                types(index) = CByte(PathPointType.Line)
            Next

            Return New GraphicsPath(points, types)
        End Function

        ''' <summary>
        ''' Twelve points give an outline with all four corners cut by one pixel. Used as both the
        ''' control Region and the border for the Vista skin, so the corner pixels are clipped away
        ''' and the stroke follows the same shape.
        ''' </summary>
        Private Function GetBoundRegionRounded(rect As Rectangle) As GraphicsPath
            Dim points(11) As Point

            points(0).X = rect.X + 1
            points(0).Y = rect.Y
            points(1).X = rect.Right - 1
            points(1).Y = points(0).Y
            points(2).X = points(1).X
            points(2).Y = points(1).Y + 1
            points(3).X = points(2).X + 1
            points(3).Y = points(2).Y
            points(4).X = points(3).X
            points(4).Y = rect.Bottom - 1
            points(5).X = points(1).X
            points(5).Y = points(4).Y
            points(6).X = points(5).X
            points(6).Y = points(5).Y + 1
            points(7).X = points(0).X
            points(7).Y = points(6).Y
            points(8).X = points(7).X
            points(8).Y = points(4).Y
            points(9).X = points(0).X - 1
            points(9).Y = points(8).Y
            points(10).X = points(9).X
            points(10).Y = points(3).Y
            points(11).X = points(8).X
            points(11).Y = points(2).Y

            Dim types(points.GetUpperBound(0)) As Byte

            For index As Integer = 0 To types.GetUpperBound(0)
                types(index) = CByte(PathPointType.Line)
            Next

            Return New GraphicsPath(points, types)
        End Function

        ''' <summary>
        ''' Modern layout with rounded corners. The region is the client area grown by one pixel
        ''' with radius+2, the border uses the radius, the focus outline is one pixel inside with
        ''' radius-1, and the area is moved by (1,1) with radius-2. With the default radius 8 that
        ''' gives 10, 8, 7 and 6.
        ''' </summary>
        Private Sub SetModernDropDownSize()
            Region = New Region(GetBoundRegionModern(Rectangle.Inflate(ClientRectangle, 1, 1), _Radius + 2))

            _DrawPathBorder = GetBoundRegionModern(ClientRectangle, _Radius)
            _DrawPathFocus = GetBoundRegionModern(Rectangle.Inflate(ClientRectangle, -1, -1), _Radius - 1)

            Dim p1 As Rectangle = ClientRectangle

            p1.X += 1
            p1.Y += 1
            _DrawPathArea = GetBoundRegionModern(p1, _Radius - 2)
        End Sub

        ''' <summary>
        ''' Four quarter arcs of diameter 2*radius, clockwise from top-left, closed into one figure.
        ''' The right and bottom arcs end one pixel inside. For (0,0,120,24) with radius 8 the arc
        ''' boxes sit at (0,0), (103,0), (103,7) and (0,7), each 16x16.
        ''' </summary>
        Private Function GetBoundRegionModern(rect As Rectangle, Optional radius As Integer = 4) As GraphicsPath
            Dim _DrawPath As New GraphicsPath
            Dim r As New Rectangle(rect.X, rect.Y, radius * 2, radius * 2)

            _DrawPath.AddArc(r, 180, 90)
            r.X = rect.X + rect.Width - 1 - radius * 2
            _DrawPath.AddArc(r, 270, 90)
            r.Y = rect.Y + rect.Height - 1 - radius * 2
            _DrawPath.AddArc(r, 0, 90)
            r.X = rect.X
            _DrawPath.AddArc(r, 90, 90)
            _DrawPath.CloseFigure()

            Return _DrawPath
        End Function

        ''' <summary>
        ''' UserControl drop-down list layout: a region one pixel wider than the bounds, no border
        ''' path, and focus and area paths built with the flat helper.
        ''' </summary>
        Private Sub SetControlDropDownSize()
            Dim s1 As Rectangle = Bounds

            s1.Location = Point.Empty
            s1.Width += 1
            Region = New Region(s1)
            _DrawPathBorder = Nothing
            _DrawPathFocus = GetBoundRegionFlatDropDown(Rectangle.Inflate(s1, -1, -1))
            _DrawPathArea = GetBoundRegionFlatDropDown(s1)
        End Sub

        ''' <summary>
        ''' UserControl editable layout. The text field is everything left of the button strip, and
        ''' the border is a single vertical line one pixel left of the button. Bounds 120x24 with
        ''' padding 2 give the edit box at (3,3) with size 97x19, the button at x 104 width 17, and
        ''' the separator at x 103 from y 1 to 23.
        ''' </summary>
        Private Sub SetControlEditableSize()
            Dim s1 As Rectangle = Bounds

            s1.Location = Point.Empty
            s1.Width += 1
            Region = New Region(s1)
            Dim rect As Rectangle = s1

            rect.Width -= _ButtonWidth
            rect.Height += 1
            _DrawPathTextArea = GetBoundRegionFlatDropDown(rect)
            _EditBox.SuspendLayout()
            _EditBox.SetBounds(rect.X + 1 + Padding.Left + _ImagePlaceWidth, rect.Y + 1 + Padding.Top, rect.Width - 3 - Padding.Horizontal - _ImagePlaceWidth, rect.Height - 2 - Padding.Vertical)

            If _EditBox.Top + _EditBox.Height > rect.Height Then
                _EditBox.Top = rect.X + ((rect.Height - _EditBox.Height) >> 1)
            End If
            _EditBox.ResumeLayout()
            rect.X += rect.Width
            rect.Width = _ButtonWidth
            rect.Height -= 1
            _DrawPathFocus = GetBoundRegionFlatDropDown(rect)
            rect.Y += 1
            rect.Height -= 1
            _DrawPathArea = GetBoundRegionFlatDropDown(rect)
            _DrawPathBorder = New GraphicsPath()
            _DrawPathBorder.AddLine(New Point(rect.X - 1, rect.Y), New Point(rect.X - 1, rect.Y + rect.Height - 1))
        End Sub

        ''' <summary>
        ''' Flat drop-down list layout: focus and area are the same rectangle, two pixels inside the
        ''' client area and then grown back at the top-left by the helper. A 120x24 client gives
        ''' (1,1,117,21). No border path is built.
        ''' </summary>
        Private Sub SetFlatDropDownSize()
            Dim s1 As Rectangle = Bounds

            s1.Location = Point.Empty

            Region = New Region(s1)
            _DrawPathBorder = Nothing
            _DrawPathFocus = GetBoundRegionFlatDropDown(Rectangle.Inflate(ClientRectangle, -2, -2))
            _DrawPathArea = GetBoundRegionFlatDropDown(Rectangle.Inflate(ClientRectangle, -2, -2))
        End Sub

        ''' <summary>
        ''' Grows the rectangle by one pixel at the left and top only, leaving the right and bottom
        ''' edges where they were. (2,2,116,20) becomes (1,1,117,21).
        ''' </summary>
        Private Function GetBoundRegionFlatDropDown(rect As Rectangle) As GraphicsPath
            Dim gp As New GraphicsPath

            rect.Width += 1
            rect.Height += 1
            rect.X -= 1
            rect.Y -= 1
            gp.AddRectangle(rect)

            Return gp
        End Function

        ''' <summary>
        ''' Returns the width of the widest item, with the text prepared exactly as it is drawn
        ''' (character replacements, HideText filtering and bold font) plus ImagePlaceWidth. The
        ''' result is 0 for an empty list. CreateGraphics needs a window handle and creates one if
        ''' none exists yet.
        ''' </summary>
        Public Function MeasureMaxItemWidth() As Integer
            Using g As System.Drawing.Graphics = CreateGraphics()
                Dim w As Integer = 0
                For Each item As Object In Items
                    Dim s As String = GetItemText(item).Replace(vbFormFeed, "!").Replace(vbVerticalTab, "")
                    If _HideText AndAlso Not String.IsNullOrEmpty(s) AndAlso s.Contains(_HideTextSeperator) Then
                        Dim parts As String() = s.Split({_HideTextSeperator})
                        Dim sb As New System.Text.StringBuilder
                        For index As Integer = _FirstViewIndex To parts.Length - 1 Step 2
                            sb.Append(parts(index))
                        Next
                        s = sb.ToString
                    End If
                    Dim nw As Integer
                    Dim li As ExtendedListItem = TryCast(item, ExtendedListItem)
                    If li Is Nothing Then
                        nw = CInt(g.MeasureString(s, Font).Width) + ImagePlaceWidth
                    Else
                        Select Case li.Bold
                            Case True
                                nw = CInt(g.MeasureString(s, _BoldFont).Width) + ImagePlaceWidth
                            Case Else
                                nw = CInt(g.MeasureString(s, Font).Width) + ImagePlaceWidth
                        End Select
                    End If
                    If nw > w Then
                        w = nw
                    End If
                Next
                Return w
            End Using
        End Function

        ''' <summary>
        ''' If the base finds no form, asks each ancestor in turn for its form and returns the first
        ''' non-Nothing answer, or Nothing.
        ''' </summary>
        Public Shadows Function FindForm() As Form
            Dim p As Form = MyBase.FindForm

            If p Is Nothing Then
                Dim o As Control = [Parent]

                While o IsNot Nothing
                    p = o.FindForm
                    If p IsNot Nothing Then
                        Exit While
                    End If
                    o = o.Parent
                End While
            End If

            Return p
        End Function

        ''' <summary>
        ''' Appends the other control's items after the existing ones without clearing this list.
        ''' The overload below does the same for a ListBox collection.
        ''' </summary>
        Public Sub ImportItems(items As ComboBox.ObjectCollection)
            With Me.Items
                For Each item In items
                    .Add(item)
                Next
            End With
        End Sub

        Public Sub ImportItems(items As ListBox.ObjectCollection)
            With Me.Items
                For Each item In items
                    .Add(item)
                Next
            End With
        End Sub

        ''' <summary>
        ''' In the editable style the length of the typed text. Otherwise the length of Text, which
        ''' holds the selected item's text.
        ''' </summary>
        Public Overridable Function TextLength() As Integer
            If _EditBox Is Nothing Then
                Return Me.Text.Length
            Else
                Return _EditBox.TextLength
            End If
        End Function

        ''' <summary>
        ''' This and the selection members below forward to the edit box. Without one they do
        ''' nothing, return 0 or return an empty string, because a drop-down list has no text
        ''' selection.
        ''' </summary>
        Public Overridable Sub SetSelection(ByVal Start As Integer, ByVal Length As Integer)
            If _EditBox IsNot Nothing Then
                _EditBox.SetSelection(Start, Length)
            End If
        End Sub

        Public Overridable Shadows Sub SelectAll()
            If _EditBox IsNot Nothing Then
                _EditBox.SelectAll()
            End If
        End Sub

        Public Overridable Shadows Property SelectionStart As Integer
            Get
                If _EditBox Is Nothing Then
                    Return 0
                Else
                    Return _EditBox.SelectionStart
                End If
            End Get
            Set(value As Integer)
                If _EditBox Is Nothing Then
                    Return
                End If

                _EditBox.SelectionStart = value
            End Set
        End Property

        Public Overridable Shadows Property SelectionLength As Integer
            Get
                If _EditBox Is Nothing Then
                    Return 0
                Else
                    Return _EditBox.SelectionLength
                End If
            End Get
            Set(value As Integer)
                If _EditBox Is Nothing Then
                    Return
                End If
                _EditBox.SelectionLength = value
            End Set
        End Property

        Public Overridable Shadows Property SelectedText As String
            Get
                If _EditBox Is Nothing Then
                    Return String.Empty
                Else
                    Return _EditBox.SelectedText
                End If
            End Get
            Set(value As String)
                If _EditBox Is Nothing Then
                    Return
                End If
                _EditBox.SelectedText = value
            End Set
        End Property

        ''' <summary>
        ''' Kept True, a Ctrl+click behaves like any click. Set to False, OnMouseDown passes
        ''' Ctrl+clicks straight to the base without focusing or opening the list.
        ''' </summary>
        <DefaultValue(GetType(Boolean), "True")>
        <Category("Appearance")>
        <Description("Wird benötigt um bei ToolstripCombobox die Breite ändern zu können.")>
        Public Property IgnoreControlKeyAndMouseKey As Boolean = True

        ''' <summary>
        ''' Comboboxeinträge.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        <DefaultValue(GetType(String()), Nothing)>
        <Category("Data")>
        <Description("Comboboxeinträge.")>
        Public Overridable Property StringItems As String()
            Get
                ' The loop converts every item to String, so the getter works only when all items
                ' are strings or convert to them. The setter replaces the whole list.
                With Items
                    Dim list As New List(Of String)
                    For Each item As String In Items
                        list.Add(item)
                    Next
                    Return list.ToArray
                End With
            End Get
            Set(value As String())
                Items.Clear()
                Items.AddRange(value)
            End Set
        End Property

        ''' <summary>
        ''' Zeigt an, ob das Objekt den Fokus erhalten kann
        ''' </summary>
        <Category("Behavior")>
        <Description("Zeigt an, ob das Objekt den Fokus erhalten kann.")>
        <DefaultValue(GetType(Boolean), "True")>
        Public Shadows Property CanFocus As Boolean
            Get
                Return _CanFocus
            End Get
            Set(value As Boolean)
                ' The Selectable style changes together with the flag, and UpdateStyles applies it
                ' to the window at once.
                If value = _CanFocus Then Exit Property
                _CanFocus = value
                SetStyle(ControlStyles.Selectable, value)
                UpdateStyles()
            End Set
        End Property

        ''' <summary>
        ''' Zeigt an, ob das Objekt den Fokus erhalten kann
        ''' </summary>
        <Category("Behavior")>
        <DefaultValue(GetType(Boolean), "True")>
        <Description("Zeigt an, ob das Objekt den Fokus erhalten kann")>
        Public Property DrawFocus As Boolean = True

        ''' <summary>
        ''' Schaltflächenstil
        ''' </summary>
        <DefaultValue(GetType(ComboBoxStyle), "DropDownList")>
        <Category("Appearance")>
        <Description("Schaltflächenstil")>
        Public Shadows Property DropDownStyle As ComboBoxStyle
            Get
                Return _DropDownStyle
            End Get
            Set(value As ComboBoxStyle)
                ' DropDownList removes and disposes the edit box. DropDown creates it, seeded with
                ' the base text and given either the combo colours or the window colours, then
                ' lays it out through SetSize and copies Text into it. ComboBoxStyle.Simple
                ' matches no case and leaves the style unchanged.
                Select Case value
                    Case ComboBoxStyle.DropDownList
                        _DropDownStyle = value
                        If _EditBox IsNot Nothing Then
                            Me.Controls.Remove(_EditBox)
                            Try
                                _EditBox.Dispose()
                            Catch
                            Finally
                                _EditBox = Nothing
                            End Try
                        End If
                        SetSize()
                    Case ComboBoxStyle.DropDown
                        _DropDownStyle = value
                        If _EditBox Is Nothing Then
                            _EditBox = New ClientEditBox(Me) With {.Text = MyBase.Text}
                            Select Case _TextFieldColorAdaptation
                                Case True
                                    _EditBox.ForeColor = ForeColor
                                    _EditBox.BackColor = BackColor
                                Case Else
                                    _EditBox.ForeColor = SystemColors.WindowText
                                    _EditBox.BackColor = SystemColors.Window
                            End Select
                            Controls.Add(_EditBox)
                        End If
                        SetSize()
                        _EditBox.Text = Text
                        Refresh()
                End Select
                Refresh()
            End Set
        End Property

        Public Shadows Property DrawMode As System.Windows.Forms.DrawMode
            Get
                Return MyBase.DrawMode
            End Get
            Set(value As System.Windows.Forms.DrawMode)
                ' Any assigned value is ignored and OwnerDrawVariable is set instead, so
                ' OnMeasureItem and OnDrawItem stay in use whatever a designer writes.
                MyBase.DrawMode = Windows.Forms.DrawMode.OwnerDrawVariable
            End Set
        End Property

        <DefaultValue(GetType(Boolean), "False")>
        <Category("Appearance")>
        <Description("Zeichnet Abrenzungen für markierten Einträge")>
        Public Property DrawSelectedSeparateLines As Boolean = False

        Private _DropDownAutoSize As Boolean = True

        <Category("Appearance")>
        <DefaultValue(GetType(Boolean), "True")>
        <Description("Legt fest, ob die Liste breiter gezeichnet wird, wenn die Inhalte zu groß sind.")>
        Public Property DropDownAutoSize As Boolean
            Get
                Return _DropDownAutoSize
            End Get
            Set(value As Boolean)
                ' The list size is recomputed right away. It is recomputed again on every OnEnter.
                _DropDownAutoSize = value
                _CalculateDropDownWidth()
            End Set
        End Property

        <DefaultValue(GetType(Boolean), "False")>
        <Description("Legt ein Feature fest, das bestimmten Text nicht anzeigt abhängig von einem Separator")>
        <Category("Appearance")>
        Public Property HideText As Boolean
            Get
                Return _HideText
            End Get
            Set(value As Boolean)
                ' No repaint or remeasure is triggered. The filter applies from the next
                ' measurement or paint.
                _HideText = value
            End Set
        End Property


        <DefaultValue(GetType(Char), "|")>
        <Category("Appearance")>
        <Description("Legt ein den Separator fest, ab wo der Text verborgen wird")>
        Public Property HideTextSeparator As Char
            Get
                Return _HideTextSeperator
            End Get
            Set(value As Char)
                _HideTextSeperator = value
            End Set
        End Property

        <DefaultValue(GetType(Integer), "0")>
        <Category("Appearance")>
        <Description("Legt das wievielte Vorkommen des Separator fest, ab wann der Text verborgen wird. Können auch mehrere Vorkommen sein")>
        Public Property HideTextIndex As Integer
            Get
                Return _FirstViewIndex
            End Get
            Set(value As Integer)
                _FirstViewIndex = value
            End Set
        End Property

        Private _TextFieldColorAdaptation As Boolean = False

        ''' <summary>
        ''' Passt Textfeldfarben an Comboboxfarben an.
        ''' </summary>
        <DefaultValue(GetType(Boolean), "False")>
        <Description("Passt Textfeldfarben an Comboboxfarben an.")>
        <Category("Appearance")>
        Public Property TextFieldColorAdaptation As Boolean
            Get
                Return _TextFieldColorAdaptation
            End Get
            Set(value As Boolean)
                ' Only affects an existing edit box. When one is created later, the DropDownStyle
                ' setter applies the same choice. True copies ForeColor and BackColor, and False
                ' uses the control default colours.
                Const c_default As Boolean = True
                _TextFieldColorAdaptation = value
                If _EditBox IsNot Nothing Then
                    Select Case value
                        Case c_default
                            _EditBox.ForeColor = ForeColor
                            _EditBox.BackColor = BackColor
                        Case Else
                            _EditBox.ForeColor = DefaultForeColor
                            _EditBox.BackColor = DefaultBackColor
                    End Select
                    Refresh()
                End If
            End Set
        End Property

        Private _Text As String = ""

        ''' <summary>
        ''' The getter returns the mirrored text in _Text. Unless a selection change or typing is
        ''' under way, the setter selects a case-insensitive exact match, or -1. Example: nothing
        ''' selected, items "Apple" and "Banana", Text = "apple". Index 0 is selected,
        ''' OnSelectedIndexChanged stores "Apple", and then "apple" overwrites _Text without an edit
        ''' box.
        ''' </summary>
        Public Overrides Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                Select Case _SelectedIndexChanging OrElse _EditBoxChanged
                    Case True
                    Case Else
                        If SelectedIndex = -1 OrElse [String].Compare(GetItemText(SelectedItem), value, True) <> 0 Then
                            Dim ix As Integer = FindStringExact(value)

                            If ix = -1 Then
                                FindString(value)
                            End If
                            SelectedIndex = ix
                        End If
                End Select
                ' With an edit box the text goes into the box, and its TextChanged handler updates
                ' _Text. While the user is typing the box is left alone. In that case TextChanged
                ' fires from both places.
                If _EditBox Is Nothing Then
                    _Text = value
                ElseIf Not _EditBoxChanged Then
                    _EditBox.Text = value
                End If
                RaiseEvent TextChanged(Me, New EventArgs)
            End Set
        End Property

        ''' <summary>
        ''' When the user edits while an item is selected, the selection is dropped because the
        ''' typed text no longer stands for that item. _EditBoxChanged keeps OnSelectedIndexChanged
        ''' and the Text setter from overwriting the typed text, and the caret position is saved and
        ''' restored around the index change.
        ''' </summary>
        Private Sub _EditBox_ModifiedChanged(sender As Object, e As EventArgs) Handles _EditBox.ModifiedChanged
            If SelectedIndex >= 0 Then
                Dim p As Integer

                Try
                    p = _EditBox.SelectionStart

                    _EditBoxChanged = True
                    SelectedIndex = -1
                    _EditBox.SelectionStart = p
                    Focus()
                Finally
                    _EditBoxChanged = False
                End Try
            End If
            RaiseEvent ModifiedChanged(Me, e)
        End Sub

        ''' <summary>
        ''' True only inside _EditBox_ModifiedChanged, while the selection is cleared because of
        ''' typing.
        ''' </summary>
        Private _EditBoxChanged As Boolean = False

        ''' <summary>
        ''' While True, OnTextChanged does not push Text into the edit box, which stops text changes
        ''' from echoing back and forth.
        ''' </summary>
        Private _Intern As Boolean = False

        Private Sub _EditBox_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _EditBox.MouseMove
            OnMouseMove(e)
        End Sub

        ''' <summary>
        ''' These mouse handlers only repaint. Hover and press are computed at paint time, so
        ''' pointer changes over the child must trigger a paint of the parent.
        ''' </summary>
        Private Sub _EditBox_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _EditBox.MouseDown
            Refresh()
        End Sub

        Private Sub _EditBox_MouseEnter(sender As Object, e As EventArgs) Handles _EditBox.MouseEnter
            Refresh()
        End Sub

        Private Sub _EditBox_MouseLeave(sender As Object, e As EventArgs) Handles _EditBox.MouseLeave
            Refresh()
        End Sub

        Private Sub _EditBox_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _EditBox.MouseUp
            Refresh()
        End Sub

        Private Sub _EditBox_TabLeave(sender As Object, e As EventArgs) Handles _EditBox.TabLeave
        End Sub

        ''' <summary>
        ''' Mirrors every edit box change into _Text and raises this control's TextChanged. _Intern
        ''' keeps the resulting base text handling from writing the same text back into the box.
        ''' </summary>
        Private Sub _EditBox_TextChanged(sender As Object, e As EventArgs) Handles _EditBox.TextChanged
            Try
                _Intern = True
                _Text = _EditBox.Text
                RaiseEvent TextChanged(Me, New EventArgs)
            Finally
                _Intern = False
            End Try
        End Sub

        ''' <summary>
        ''' A text change that did not start inside this class is copied into the edit box. The base
        ''' handler runs in Finally, so the base TextChanged is raised in every case.
        ''' </summary>
        Protected Overrides Sub OnTextChanged(e As EventArgs)
            Try
                If _Intern Then
                    Return
                End If
                If _EditBox IsNot Nothing Then
                    _EditBox.Text = Text
                End If
            Finally
                MyBase.OnTextChanged(e)
            End Try
        End Sub

        Private _DrawBackground As Boolean = True

        <Category("Appearance")>
        <DefaultValue(GetType(Boolean), "True")>
        Public Property DrawBackground As Boolean
            Get
                Return _DrawBackground
            End Get
            Set(value As Boolean)
                ' The control is opaque only when it draws its background and uses the normal
                ' border. Every other combination allows a transparent background.
                If _DrawBackground = value Then
                    Return
                End If
                Select Case value And _DrawBorder = BorderDraw.DrawBorder
                    Case True
                        SetStyle(ControlStyles.SupportsTransparentBackColor, False)
                        SetStyle(ControlStyles.Opaque, True)
                    Case Else
                        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
                        SetStyle(ControlStyles.Opaque, False)
                End Select
                _DrawBackground = value
                Refresh()
            End Set
        End Property

        Private _DrawBorder As BorderDraw = BorderDraw.DrawBorder

        <Category("Appearance")>
        <DefaultValue(GetType(BorderDraw), "DrawBorder")>
        Public Property DrawBorder As BorderDraw
            Get
                Return _DrawBorder
            End Get
            Set(value As BorderDraw)
                Const c_default As Boolean = True
                ' Besides the opacity styles, UpdateStyles applies them to the window before the
                ' repaint.
                If value = _DrawBorder Then
                    Return
                End If
                _DrawBorder = value
                Select Case value
                    Case BorderDraw.DrawBorder
                        Select Case _DrawBackground
                            Case c_default
                                SetStyle(ControlStyles.SupportsTransparentBackColor, False)
                                SetStyle(ControlStyles.Opaque, True)
                            Case Else
                                SetStyle(ControlStyles.SupportsTransparentBackColor, True)
                                SetStyle(ControlStyles.Opaque, False)
                        End Select
                    Case Else
                        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
                        SetStyle(ControlStyles.Opaque, False)

                End Select
                UpdateStyles()
                Refresh()
            End Set

        End Property

        Private _Text3D As Text3DDirection = Text3DDirection.LowerRight

        <DefaultValue(GetType(ColorButton.Text3DDirection), "LowerRight")>
        <Category("Appearance")>
        <Description("Schriftanzeigetyp")>
        Public Property Text3D As Text3DDirection
            Get
                Return _Text3D
            End Get
            Set(value As Text3DDirection)
                ' Picks the shadow brush that OnPaint and OnDrawMainItem use. None sets it to
                ' Nothing, which the arrow code checks and the text code avoids by testing Text3D
                ' first.
                _Text3D = value
                Select Case value
                    Case Text3DDirection.None
                        _BrushShadow = Nothing
                    Case Text3DDirection.LowerRight
                        _BrushShadow = BrushWhiteTransparent
                    Case Text3DDirection.UpperLeft
                        _BrushShadow = BrushBlackTransparent
                End Select
                Refresh()
            End Set
        End Property

        <Category("Appearance")>
        <Description("Radius für moderne Darstellung.")>
        <DefaultValue(GetType(Integer), "8")>
        Public Property Radius As Integer
            Get
                Return _Radius
            End Get
            Set(value As Integer)
                ' Values below 3 are raised to 3. There is no relayout here, so the new radius
                ' shows at the next SetSize, for example on a resize or a style change.
                _Radius = value
                Select Case _Radius
                    Case Is < 3
                        _Radius = 3
                End Select
            End Set
        End Property

        <DefaultValue(GetType(Integer), "0")>
        <Category("Appearance")>
        <Description("Reserviert Platz für Bild")>
        Public Overridable Property ImagePlaceWidth As Integer = 0

        ''' <summary>
        ''' The image box used by OnDrawMainItem and OnDrawItem. The setter also derives
        ''' ImagePlaceWidth and the base item height from it.
        ''' </summary>
        Protected _ImageSize As Size = System.Drawing.Size.Empty

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <DefaultValue(GetType(Integer), "0; 0")>
        <Category("Appearance")>
        <Description("Reserviert Platz für Bild")>
        Public Overridable Property ImageSize As Size
            Get
                Return _ImageSize
            End Get
            Set(value As Size)
                ' A non-empty size reserves its width plus 3 pixels and sets the base ItemHeight
                ' to the height plus 2, at least 13: 16x16 gives a place width of 19 and height
                ' 18. An empty size only clears the reserved width.
                _ImageSize = value
                Select Case value.IsEmpty
                    Case False
                        _ImagePlaceWidth = value.Width + 3
                        Dim nh As Integer = value.Height + 2
                        Select Case nh
                            Case Is < 13
                                nh = 13
                        End Select
                        MyBase.ItemHeight = nh
                    Case True
                        _ImagePlaceWidth = 0
                End Select
            End Set
        End Property

        Private _BorderSides As ToolStripStatusLabelBorderSides = ToolStripStatusLabelBorderSides.None

        <DefaultValue(GetType(ToolStripStatusLabelBorderSides), "None")>
        <Description("Rahmenseiten bei Betriebsmodi UserControl")>
        <Category("Appearance")>
        Public Property BorderSides As ToolStripStatusLabelBorderSides
            Get
                Return _BorderSides
            End Get
            Set(value As ToolStripStatusLabelBorderSides)
                _BorderSides = value
                Refresh()
            End Set
        End Property

        ''' <summary>
        ''' Stores only the list row height, raised to at least 13, so 10 becomes 13. It does not
        ''' touch the base ItemHeight, which sets the height of the closed control.
        ''' </summary>
        Public Overridable Shadows Property ItemHeight As Integer
            Get
                Return _ItemHeight
            End Get
            Set(value As Integer)
                Select Case value
                    Case Is < 13
                        value = 13
                End Select
                _ItemHeight = value
            End Set
        End Property

        ''' <summary>
        ''' Its backing field _HotColor feeds the glass brush of tool-strip mode. The hover and
        ''' pressed gradients that SetSize builds are created without it.
        ''' </summary>
        <Category("Appearance")>
        <DefaultValue(GetType(Color), "190; 230; 253")>
        <Description("Anzeigefarbe, wenn der Mauszeiger über dem Control ist.")>
        Public Property HotColor As Color = Color.FromArgb(190, 230, 253)

        <Category("Appearance")>
        <DefaultValue(GetType(Color), "152; 209; 239")>
        <Description("Farbe, die anzeigt, dass die Schaltfläche gerade gedrückt wird.")>
        Public Property PressedColor As Color = Color.FromArgb(152, 209, 239)

        ''' <summary>
        ''' This setter and the three below replace the matching brush at once but do not repaint.
        ''' Rows show the new colour the next time they are drawn.
        ''' </summary>
        <Description("Vordergrundfarbe von markierten Einträgen")>
        <DefaultValue(GetType(Color), "HighlightText")>
        <Category("Appearance")>
        Public Property ListSelectedForeColor As Color
            Get
                Return _ListSelectedForeColor
            End Get
            Set(value As Color)
                _ListSelectedForeColor = value
                Try
                    _BrushListSelectedForeColor.Dispose()
                Catch

                End Try
                _BrushListSelectedForeColor = New SolidBrush(value)
            End Set
        End Property

        <DefaultValue(GetType(Color), "Highlight")>
        <Category("Appearance")>
        <Description("Hintergrundfarbe von markierten Einträgen")>
        Public Property ListSelectedBackColor As Color
            Get
                Return _ListSelectedBackColor
            End Get
            Set(value As Color)
                _ListSelectedBackColor = value
                Try
                    _BrushListSelectedBackColor.Dispose()
                Catch

                End Try
                _BrushListSelectedBackColor = New SolidBrush(value)
            End Set
        End Property

        <Description("Vordergrundfarbe von Listeneinträgen")>
        <DefaultValue(GetType(Color), "WindowText")>
        <Category("Appearance")>
        Public Property ListForeColor As Color
            Get
                Return _ListForeColor
            End Get
            Set(value As Color)
                _ListForeColor = value
                Try
                    _BrushListForeColor.Dispose()
                Catch

                End Try
                _BrushListForeColor = New SolidBrush(value)
            End Set
        End Property

        <DefaultValue(GetType(Color), "Window")>
        <Category("Appearance")>
        <Description("Hintergrundfarbe von Listeneinträgen")>
        Public Property ListBackColor As Color
            Get
                Return _ListBackColor
            End Get
            Set(value As Color)
                _ListBackColor = value
                Try
                    _BrushListBackColor.Dispose()
                Catch

                End Try
                _BrushListBackColor = New SolidBrush(value)
            End Set
        End Property

        ''' <summary>
        ''' True while OnSelectedIndexChanged runs. The Text setter then skips its own reselection,
        ''' so the change in progress is not reversed.
        ''' </summary>
        Private _SelectedIndexChanging As Boolean = False

    End Class

End Namespace
