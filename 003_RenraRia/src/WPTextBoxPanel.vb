' Wraps a borderless TextBox inside a custom-painted control, so the text field can draw its own
' frame, fill and clipped outline. The constructor creates the inner box, and OnResize lays it out
' inside a two-pixel margin. OnResize then calls SetupSkin, which rebuilds the Region and the
' three GraphicsPath fields that OnPaint fills and strokes. Keyboard, mouse, focus and text
' changes of the inner box are routed back into this control's own events, with mouse points
' converted to this control's coordinates. Most editing properties simply pass through to the
' inner box. The Text setter and the _Intern flag keep both texts equal without feeding a change
' back into itself.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports RenraRia.Skin.Skin

<DefaultEvent("TextChanged")> <DebuggerStepThrough()> Public Class WPTextBoxPanel : Inherits Control

#Region " Member Variables "

    ''' <summary>
    ''' The inner editor that holds all text, selection and editing state; WithEvents lets the
    ''' Handles clauses below forward its events.
    ''' </summary>
    Private WithEvents _TextBox As TextBox

    ''' <summary>
    ''' True only while the Text setter is writing into the inner box, so _TextBox_TextChanged does
    ''' not copy that same value back through Text.
    ''' </summary>
    Private _Intern As Boolean = False

    ''' <summary>
    ''' Paths rebuilt by SetupSkin on every resize or Border change: the outline stroked as the
    ''' frame, the inner outline used for the ToolStrip highlight, and the fill area inside the
    ''' frame.
    ''' </summary>
    Private _DrawPathBorder As GraphicsPath

    Private _DrawPathFocus As GraphicsPath

    Private _DrawPathArea As GraphicsPath

    ''' <summary>
    ''' Set when this control or its inner box takes focus and cleared when the inner box leaves or
    ''' loses it; OnPaint uses it to choose the focused frame.
    ''' </summary>
    Private _OwnFocus As Boolean = False

    Private _Border As Boolean = True

    ''' <summary>
    ''' The frame pens are Shared, so every instance draws with the same objects and OnPaint never
    ''' disposes them; only pens derived from BackColor are created per paint.
    ''' </summary>
    Private Shared _FramePen As New Pen(Color.FromArgb(112, 112, 112))

    Private Shared _FramePenDisabled As New Pen(Color.FromArgb(173, 178, 181))

    Private Shared _FramePenHover As New Pen(Color.FromArgb(183, 217, 237))

    Private Shared _FramePenHoverLine As New Pen(Color.FromArgb(60, 127, 177))

    Private Shared _FramePenToolstripHover As New Pen(Color.FromArgb(51, 153, 255))

#End Region

#Region " Construction "

    Public Sub New()

        _TextBox = New TextBox
        _TextBox.BorderStyle = BorderStyle.None
        _TextBox.Visible = False
        Width = 100
        ' The inner box starts borderless and hidden. The panel is four pixels taller than it,
        ' which leaves a two-pixel band above and below for the painted frame.
        Height = _TextBox.Height + 4
        BackColor = _TextBox.BackColor
        ForeColor = _TextBox.ForeColor
        Me.Controls.Add(_TextBox)
        ' Runs the layout once the child is added, so the inner box is sized and the paths exist
        ' before the first paint.
        Me.OnResize(New EventArgs)
        _TextBox.Show()

    End Sub

#End Region

#Region " TextBox Events "

    Public Event AcceptsTabChanged As EventHandler

    Public Event HideSelectionChanged As EventHandler

    Public Event ModifiedChanged As EventHandler

    Public Event MultilineChanged As EventHandler

    Public Event ReadOnlyChanged As EventHandler

    Public Event TextAlignChanged As EventHandler

#End Region

#Region " Control Events "

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        Refresh()
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        Refresh()
    End Sub

    Private Sub _TextBox_AcceptsTabChanged(sender As Object, e As EventArgs) Handles _TextBox.AcceptsTabChanged
        RaiseEvent AcceptsTabChanged(sender, e)
    End Sub

    Private Sub _TextBox_HideSelectionChanged(sender As Object, e As EventArgs) Handles _TextBox.HideSelectionChanged
        RaiseEvent HideSelectionChanged(sender, e)
    End Sub

    Private Sub _TextBox_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles _TextBox.PreviewKeyDown
        ' Key events typed into the inner box are replayed through this control's own On methods,
        ' so handlers attached to the panel see them.
        OnPreviewKeyDown(e)
    End Sub

    Private Sub _TextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles _TextBox.KeyDown
        OnKeyDown(e)
    End Sub

    Private Sub _TextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _TextBox.KeyPress
        OnKeyPress(e)
    End Sub

    Private Sub _TextBox_KeyUp(sender As Object, e As KeyEventArgs) Handles _TextBox.KeyUp
        OnKeyUp(e)
    End Sub

    Private Sub _TextBox_ModifiedChanged(sender As Object, e As EventArgs) Handles _TextBox.ModifiedChanged
        RaiseEvent ModifiedChanged(sender, e)
    End Sub

    Private Sub _TextBox_MouseClick(sender As Object, e As MouseEventArgs) Handles _TextBox.MouseClick
        ' Converts the point from the inner box's client space to this control's client space via
        ' screen coordinates. For example, with the inner box at Left 2, Top 3, a click at (5,4)
        ' inside it becomes (7,7) here.
        Dim p As Point = PointToClient(_TextBox.PointToScreen(e.Location))
        OnMouseClick(New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    Private Sub _TextBox_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles _TextBox.MouseDoubleClick
        Dim p As Point = PointToClient(_TextBox.PointToScreen(e.Location))
        OnMouseDoubleClick(New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    Private Sub _TextBox_MouseEnter(sender As Object, e As EventArgs) Handles _TextBox.MouseEnter
        ' The inner box covers most of the panel, so its enter and leave must also trigger a
        ' repaint for the hover frame to follow the mouse.
        Refresh()
    End Sub

    Private Sub _TextBox_MouseLeave(sender As Object, e As EventArgs) Handles _TextBox.MouseLeave
        Refresh()
    End Sub

    Private Sub _TextBox_MouseDown(sender As Object, e As MouseEventArgs) Handles _TextBox.MouseDown
        Dim p As Point = PointToClient(_TextBox.PointToScreen(e.Location))
        OnMouseDown(New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    Private Sub _TextBox_MouseHover(sender As Object, e As EventArgs) Handles _TextBox.MouseHover
        OnMouseHover(e)
    End Sub

    Private Sub _TextBox_MouseMove(sender As Object, e As MouseEventArgs) Handles _TextBox.MouseMove
        Dim p As Point = PointToClient(_TextBox.PointToScreen(e.Location))
        OnMouseMove(New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    Private Sub _TextBox_MouseUp(sender As Object, e As MouseEventArgs) Handles _TextBox.MouseUp
        Dim p As Point = PointToClient(_TextBox.PointToScreen(e.Location))
        OnMouseUp(New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    Private Sub _TextBox_MouseWheel(sender As Object, e As MouseEventArgs) Handles _TextBox.MouseWheel
        Dim p As Point = PointToClient(_TextBox.PointToScreen(e.Location))
        OnMouseWheel(New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    Private Sub _TextBox_MultilineChanged(sender As Object, e As EventArgs) Handles _TextBox.MultilineChanged
        RaiseEvent MultilineChanged(sender, e)
    End Sub

    Private Sub _TextBox_ReadOnlyChanged(sender As Object, e As EventArgs) Handles _TextBox.ReadOnlyChanged
        RaiseEvent ReadOnlyChanged(sender, e)
    End Sub

    Private Sub _TextBox_TextAlignChanged(sender As Object, e As EventArgs) Handles _TextBox.TextAlignChanged
        RaiseEvent TextAlignChanged(sender, e)
    End Sub

    Private Sub _TextBox_TextChanged(sender As Object, e As EventArgs) Handles _TextBox.TextChanged
        ' A change typed by the user reaches here with _Intern False and goes through the Text
        ' setter, which stores it in MyBase.Text and so raises this control's TextChanged, the
        ' default event.
        If Not _Intern Then
            Text = _TextBox.Text
        End If
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        ' Focus given to the panel is passed on to the inner box at once; _OwnFocus keeps the
        ' focused frame drawn while the inner box holds the caret.
        _OwnFocus = True
        MyBase.OnGotFocus(e)
        _TextBox.Focus()
        Refresh()
    End Sub

    Private Sub _TextBox_GotFocus(sender As Object, e As EventArgs) Handles _TextBox.GotFocus
        ' Each time the inner box gains focus, the caret moves to the end of the text instead of
        ' keeping the previous selection.
        _TextBox.SelectionStart = _TextBox.TextLength
        Refresh()
    End Sub

    ''' <summary>
    ''' The inner box losing focus is reported as this control's LostFocus. Leave already reaches
    ''' this control from the framework.
    ''' </summary>
    Private Sub _TextBox_Leave(sender As Object, e As EventArgs) Handles _TextBox.Leave
        _OwnFocus = False
        Refresh()
    End Sub

    Private Sub _TextBox_LostFocus(sender As Object, e As EventArgs) Handles _TextBox.LostFocus
        _OwnFocus = False
        ' Clearing _OwnFocus before raising LostFocus means handlers and the repaint already see
        ' the control as unfocused.
        OnLostFocus(e)
        Refresh()
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        _TextBox.Focus()
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        _TextBox.Focus()
    End Sub

    Protected Overrides Sub OnEnter(e As System.EventArgs)
        _OwnFocus = True
        MyBase.OnEnter(e)
        _TextBox.Focus()
        Refresh()
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)

        If _TextBox IsNot Nothing Then

            ' A single-line box cannot shrink below its font height, so a panel that is too short
            ' is grown to two pixels above the box height. Setting Height raises Resize again,
            ' which then does the layout, so this pass stops here.
            If Not _TextBox.Multiline AndAlso Height < _TextBox.Height - 2 Then
                Height = _TextBox.Height + 2
                Exit Sub
            End If

            ' The inner box keeps a two-pixel gap inside the padding on each side. For example, a
            ' width of 100 with no padding gives an inner width of 96 at Left 2.
            _TextBox.Width = ClientRectangle.Width - Padding.Horizontal - 4
            _TextBox.Font = Font
            _TextBox.Left = Padding.Left + 2
            ' An exception from setting the inner height is swallowed, so layout continues and the
            ' box is centred at whatever height it kept.
            Try
                _TextBox.Height = ClientRectangle.Height - Padding.Vertical - 4
            Catch Ex As Exception
            End Try

            ' Centres the inner box vertically. For example, a client height of 30 with a 20-pixel
            ' single-line box gives Top (30 - 20) >> 1 = 5.
            _TextBox.Top = (ClientRectangle.Height - _TextBox.Height) >> 1
            SetupSkin()
        End If
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        _TextBox.Font = Font
        ' A single-line box's height follows its font, so a font change re-runs the layout and the
        ' skin paths.
        Me.OnResize(e)
    End Sub

    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        ' The colour is copied to the inner box before the base call, so it already matches when
        ' BackColorChanged handlers and the repaint run.
        _TextBox.BackColor = BackColor
        MyBase.OnBackColorChanged(e)
    End Sub

    Protected Overrides Sub OnForeColorChanged(e As System.EventArgs)
        _TextBox.ForeColor = ForeColor
        MyBase.OnForeColorChanged(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        ' When disabled, the fill uses the inner box's BackColor rather than this control's
        ' BackColor.
        If Enabled Then
            Using Brush As New SolidBrush(BackColor)
                e.Graphics.FillPath(Brush, _DrawPathArea)
            End Using
        Else
            Using Brush As New SolidBrush(_TextBox.BackColor)
                e.Graphics.FillPath(Brush, _DrawPathArea)
            End Using
        End If

        Dim Rect As Rectangle = Bounds
        Rect.Location = Point.Empty

        ' Select Case True takes the first matching case, so disabled wins over hover, and hover
        ' wins over focus. Hover is tested at paint time against the mouse position in client
        ' coordinates, which is why the mouse enter and leave handlers call Refresh.
        Select Case True
            Case Not Enabled
                e.Graphics.DrawPath(_FramePenDisabled, _DrawPathBorder)

            Case Rect.Contains(PointToClient(MousePosition))
                ' Inside a ToolStrip or its overflow, the highlight is the dark frame plus a
                ' second outline on the inner focus path. Elsewhere it is a light frame plus a
                ' darker line along the top edge.
                If TryCast(Parent, ToolStrip) IsNot Nothing OrElse TryCast(Parent, ToolStripOverflow) IsNot Nothing Then
                    e.Graphics.DrawPath(_FramePen, _DrawPathBorder)
                    e.Graphics.DrawPath(_FramePenToolstripHover, _DrawPathFocus)
                Else
                    e.Graphics.DrawPath(_FramePenHover, _DrawPathBorder)
                    e.Graphics.DrawLine(_FramePenHoverLine, 1, 0, Bounds.Width - 2, 0)
                End If

            Case _OwnFocus
                If TryCast(Parent, ToolStrip) IsNot Nothing OrElse TryCast(Parent, ToolStripOverflow) IsNot Nothing Then
                    e.Graphics.DrawPath(_FramePen, _DrawPathBorder)
                    e.Graphics.DrawPath(_FramePenToolstripHover, _DrawPathFocus)
                Else
                    e.Graphics.DrawPath(_FramePenHover, _DrawPathBorder)
                    e.Graphics.DrawLine(_FramePenHoverLine, 1, 0, Bounds.Width - 2, 0)
                End If

            Case Else
                If TryCast(Parent, ToolStrip) IsNot Nothing OrElse TryCast(Parent, ToolStripOverflow) IsNot Nothing Then
                    ' The frame is first painted in BackColor and then overlaid with black at
                    ' alpha 64, giving a translucent dark edge blended over the control's own
                    ' background.
                    Using Pen As New Pen(Color.FromArgb(64, Color.Black)), PenB As New Pen(BackColor)
                        e.Graphics.DrawPath(PenB, _DrawPathBorder)
                        e.Graphics.DrawPath(Pen, _DrawPathBorder)
                    End Using
                Else
                    e.Graphics.DrawPath(_FramePen, _DrawPathBorder)
                End If
        End Select

    End Sub

    Private Sub SetupSkin()
        ' The current paths are captured first and disposed only after their replacements are
        ' assigned, so the fields never refer to a disposed path.
        Dim OldPaths As GraphicsPath() = {_DrawPathBorder, _DrawPathFocus, _DrawPathArea}
        If _Border Then
            Select Case SkinStyle
                Case SkinStyleMember.Windows8
                    Dim Rect As Rectangle = ClientRectangle
                    Rect.Location = Point.Empty
                    ' The Region is clipped to the full-size outline, while the stroked paths are
                    ' one pixel smaller so a one-pixel pen on Right and Bottom stays inside. For
                    ' example, at 100x24 the region is 0,0,100,24, the border is 0,0,99,23 and the
                    ' area is 1,1,98,22.
                    Region = New Region(GetBasePath(Rect))

                    Rect.Width -= 1
                    Rect.Height -= 1
                    _DrawPathBorder = GetBasePath(Rect)

                    ' In this style the focus outline is the same rectangle as the border.
                    _DrawPathFocus = GetBasePath(Rect)

                    Rect.Offset(1, 1)
                    Rect.Width -= 1
                    Rect.Height -= 1
                    _DrawPathArea = GetBasePath(Rect)
                Case Else
                    Dim Rect As Rectangle = ClientRectangle
                    Rect.Location = Point.Empty
                    Region = New Region(GetRibbonBasePath(Rect))

                    Rect.Width -= 1
                    Rect.Height -= 1
                    _DrawPathBorder = GetRibbonBasePath(Rect)
                    Rect.Offset(1, 1)
                    Rect.Width -= 1
                    Rect.Height -= 1
                    ' In the ribbon style, at 100x24 the area outline is 1,1,98,22 and the focus
                    ' outline, one pixel smaller again, is 1,1,97,21.
                    _DrawPathArea = GetRibbonBasePath(Rect)
                    Rect.Width -= 1
                    Rect.Height -= 1
                    _DrawPathFocus = GetRibbonBasePath(Rect)
            End Select
        Else
            ' Without a border, the clip is removed, the border and focus paths are empty so
            ' DrawPath draws nothing, and the fill covers the whole client rectangle.
            Region = Nothing
            _DrawPathFocus = New GraphicsPath
            _DrawPathBorder = New GraphicsPath
            _DrawPathArea = New GraphicsPath
            _DrawPathArea.AddRectangle(ClientRectangle)
        End If
        For Each OldPath As GraphicsPath In OldPaths
            If OldPath IsNot Nothing Then OldPath.Dispose()
        Next
    End Sub

    Private Function GetBasePath(rect As Rectangle) As GraphicsPath
        Dim P As New GraphicsPath
        P.AddRectangle(rect)
        Return P
    End Function

    Private Function GetRibbonBasePath(rect As Rectangle) As GraphicsPath
        ' Builds a twelve-point outline whose four corners are cut back by one pixel. For rect
        ' 0,0,99,23 the points run
        ' (1,0),(98,0),(98,1),(99,1),(99,22),(98,22),(98,23),(1,23),(1,22),(0,22),(0,1),(1,1).
        Dim P As Point() = New Point(11) {}
        P(0).X = rect.X + 1
        P(0).Y = rect.Y

        P(1).X = rect.Right - 1
        P(1).Y = P(0).Y

        P(2).X = P(1).X
        P(2).Y = P(1).Y + 1

        P(3).X = P(2).X + 1
        P(3).Y = P(2).Y

        P(4).X = P(3).X
        P(4).Y = rect.Bottom - 1

        P(5).X = P(1).X
        P(5).Y = P(4).Y

        P(6).X = P(5).X
        P(6).Y = P(5).Y + 1

        P(7).X = P(0).X
        P(7).Y = P(6).Y

        P(8).X = P(7).X
        P(8).Y = P(4).Y

        P(9).X = P(0).X - 1
        P(9).Y = P(8).Y

        P(10).X = P(9).X
        P(10).Y = P(3).Y

        P(11).X = P(8).X
        P(11).Y = P(2).Y

        ' Every point type is 1, PathPointType.Line, so the outline is made of straight segments
        ' only.
        Dim T As Byte() = New Byte(P.GetUpperBound(0)) {}
        For i As Integer = 0 To T.GetUpperBound(0)
            T(i) = CByte(1)
        Next i
        Return New GraphicsPath(P, T)
    End Function

#End Region

#Region " Properties "

    <Category("Behavior")>
    <DefaultValue(GetType(Boolean), "False")>
    Public Overridable Property UseSystemPasswordChar As Boolean
        Get
            Return _TextBox.UseSystemPasswordChar
        End Get
        Set(value As Boolean)
            _TextBox.UseSystemPasswordChar = value
        End Set
    End Property

    ''' <summary>
    ''' BackColor and ForeColor are overridden only to give the designer these default values; the
    ''' change handlers above copy them into the inner box.
    ''' </summary>
    <Category("Appearance")>
    <DefaultValue(GetType(Color), "Window")>
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    <Category("Appearance")>
    <DefaultValue(GetType(Color), "WindowText")>
    Public Overrides Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As Color)
            MyBase.ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' The value the getter returns is MyBase.Text, which the setter keeps equal to the inner box's
    ''' text.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            ' Finally guarantees that the base text is stored and _Intern is reset, even if
            ' assigning to the inner box throws.
            Try
                _Intern = True
                _TextBox.Text = value
            Finally
                MyBase.Text = value
                _Intern = False
            End Try
        End Set
    End Property

    <DefaultValue(GetType(Integer), "0")>
    <Browsable(False)>
    Public Overridable Property SelectionLength() As Integer
        Get
            Return _TextBox.SelectionLength
        End Get
        Set(value As Integer)
            _TextBox.SelectionLength = value
        End Set
    End Property

    <DefaultValue(GetType(Integer), "0")>
    <Browsable(False)>
    Public Overridable Property SelectionStart() As Integer
        Get
            Return _TextBox.SelectionStart
        End Get
        Set(value As Integer)
            _TextBox.SelectionStart = value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(GetType(String), Nothing)>
    Public Overridable Property SelectedText() As String
        Get
            Return _TextBox.SelectedText
        End Get
        Set(value As String)
            _TextBox.SelectedText = value
        End Set
    End Property

    Public ReadOnly Property TextLength() As Integer
        Get
            Return _TextBox.TextLength
        End Get
    End Property

    <DefaultValue(GetType(Boolean), "True")>
    <Category("Appearance")>
    Public Overridable Property Border() As Boolean
        Get
            Return _Border
        End Get
        Set(value As Boolean)
            _Border = value
            ' Rebuilds the region and paths at once, so the frame and clipping follow the new
            ' setting.
            SetupSkin()
        End Set
    End Property

    ''' <summary>
    ''' Selection and editing members keep no state of their own; they read and write the inner box
    ''' directly.
    ''' </summary>
    Public Sub [Select](start As Integer, length As Integer)
        _TextBox.Select(start, length)
    End Sub

    Public Sub SelectAll()
        _TextBox.SelectAll()
    End Sub

    <Category("Behavior")>
    <DefaultValue(GetType(Boolean), "False")>
    <Description("Zeigt an, ob Rückgabezeichen als Eingabe für mehrzeilige Bearbeitungssteuerelemente akzeptiert werden.")>
    Public Property AcceptsReturn() As Boolean
        Get
            Return _TextBox.AcceptsReturn
        End Get
        Set(ByVal value As Boolean)
            _TextBox.AcceptsReturn = value
        End Set
    End Property

    <Description("Zeigt an, ob Tabulatorzeichen als Eingabe für mehrzeilige Bearbeitungssteuerelemente akzeptiert werden.")>
    <Category("Behavior")>
    <DefaultValue(GetType(Boolean), "False")>
    Public Property AcceptsTab() As Boolean
        Get
            Return _TextBox.AcceptsTab
        End Get
        Set(ByVal value As Boolean)
            _TextBox.AcceptsTab = value
        End Set
    End Property

    Public Sub AppendText(ByVal value As String)
        _TextBox.AppendText(value)
    End Sub

    <DefaultValue(GetType(AutoCompleteStringCollection), Nothing)>
    Public Property AutoCompleteCustomSource() As AutoCompleteStringCollection
        Get
            Return _TextBox.AutoCompleteCustomSource
        End Get
        Set(ByVal value As AutoCompleteStringCollection)
            _TextBox.AutoCompleteCustomSource = value
        End Set
    End Property

    <DefaultValue(GetType(AutoCompleteMode), "None")>
    Public Property AutoCompletMode() As AutoCompleteMode
        Get
            Return _TextBox.AutoCompleteMode
        End Get
        Set(ByVal value As AutoCompleteMode)
            _TextBox.AutoCompleteMode = value
        End Set
    End Property

    <DefaultValue(GetType(AutoCompleteSource), "None")>
    Public Property AutoCompleteSource() As AutoCompleteSource
        Get
            Return _TextBox.AutoCompleteSource
        End Get
        Set(ByVal value As AutoCompleteSource)
            _TextBox.AutoCompleteSource = value
        End Set
    End Property

    Public ReadOnly Property CanUndo() As Boolean
        Get
            Return _TextBox.CanUndo
        End Get
    End Property

    <DefaultValue(GetType(CharacterCasing), "Normal")>
    <Description("Gibt an, ob alle Zeichen beibehalten oder in Groß- bzw. Kleinbuchstaben konvertiert werden.")>
    <Category("Behavior")>
    Public Property CharacterCasing() As CharacterCasing
        Get
            Return _TextBox.CharacterCasing
        End Get
        Set(ByVal value As CharacterCasing)
            _TextBox.CharacterCasing = value
        End Set
    End Property

    ''' <summary>
    ''' The read-only state lives only on the inner box. Its change is reported through
    ''' ReadOnlyChanged, raised with the inner box as sender, like the other forwarded property
    ''' events.
    ''' </summary>
    <Category("Behavior")>
    <DefaultValue(GetType(Boolean), "False")>
    Public Shadows Property [ReadOnly]() As Boolean
        Get
            Return _TextBox.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            _TextBox.ReadOnly = value
        End Set
    End Property

#End Region

End Class
