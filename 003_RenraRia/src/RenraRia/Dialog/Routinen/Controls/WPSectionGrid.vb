' Extends DataGridView with collapsible sections: plain rows sit at the top of the grid, followed
' by SectionRow header rows whose Section objects add their rows back through Section.Filter and
' _ReBuildRows whenever the grid is filtered or rebuilt. Cell painting is taken over to draw
' section headers with glyphs and indent, and to give ordinary rows hover, focused-row and
' combo/button chrome. That painting reads state the mouse, focus and form-activation handlers
' keep in _MouseRow, _CurrentRow, _FocusControl and _FocusApplication. An optional filter box
' overlays the column header and narrows rows by text as it changes, while keyboard handlers add
' incremental search, section navigation and expand/collapse keys. Expansion state can be saved to
' and restored from a string or an INI section through the Initable members, and section events
' are raised through Friend On* methods that sections call.
Imports RenraRia.Initialization
Imports RenraRia.Dialog.Routinen.Controls.Grid

Namespace RenraRia.Dialog.Routinen.Controls
Public Class WPSectionGrid

  Inherits System.Windows.Forms.DataGridView
  Implements Initable

  ''' <summary>
  ''' Shared images are decoded once, when the type is first used, by the GetImage functions at the
  ''' end of the class; OnCellPainting draws the two list images at 9x9 and the collapse/expand
  ''' images at 12x12.
  ''' </summary>
  Protected Shared ReadOnly _ListMinus As Image = GetImageListMinus
  Protected Shared ReadOnly _ListPlus As Image = GetImageListPlus
  Protected Shared ReadOnly _ImageCollapse As Image = GetImageCollapse
  Protected Shared ReadOnly _ImageExpand As Image = GetImageExpand
  ''' <summary>
  ''' Top-level sections, in the order their header rows follow the plain rows; created in the
  ''' constructor with this grid as owner, so every other member can use it without a Nothing check.
  ''' </summary>
  Protected _Sections As SectionCollection
  ''' <summary>
  ''' Built during shared initialization; DrawPathArrow also stores _RectangleArrow as a side
  ''' effect, so the skin style in force at first use fixes the arrow shape for the rest of the
  ''' process.
  ''' </summary>
  Protected Shared _DrawPathArrow As System.Drawing.Drawing2D.GraphicsPath = DrawPathArrow
  Protected _LastBounds As Rectangle = Rectangle.Empty
  Protected _LastCellIndex As Integer = (-1)
  Protected _LastRowIndex As Integer = (-1)

  Public Event BeforeExpand(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
  Public Event AfterExpand(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
  Public Event BeforeCollapse(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
  Public Event AfterCollapse(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
  Public Event BeforeSectionAction(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
  Public Event AfterSectionAction(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
  Public Event SectionVisibleChanging(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
  Public Event SectionVisibleChanged(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
  Public Event LoadSectionData(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
  Public Event UnloadSectionData(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)

  Public Sub New()

    ' The collection receives the grid so its sections can reach back to it.
    _Sections = New SectionCollection(Me)

  End Sub

  ''' <summary>
  ''' Containing form, refreshed in OnParentChanged; WithEvents lets the activation handlers below
  ''' switch the focused-row bar between gold and silver.
  ''' </summary>
  Protected WithEvents _Form As Windows.Forms.Form
  ''' <summary>
  ''' _FocusControl follows OnEnter/OnLeave and _FocusApplication follows form activation; the
  ''' focused row is painted gold only while both are True, otherwise silver.
  ''' </summary>
  Protected _FocusControl As Boolean = False
  Protected _FocusApplication As Boolean = True

  ''' <summary>
  ''' True while the filter panel is shown; ToggleFilterTextBox flips it, and Filter() does nothing
  ''' while it is False.
  ''' </summary>
  Protected _FilterTextBoxVisible As Boolean = False
  Protected WithEvents _FilterTextBox As System.Windows.Forms.TextBox
  ''' <summary>
  ''' Header visibility, height and sizing mode saved when the filter opens and put back when it
  ''' closes, since opening forces a fixed, visible 23-pixel header.
  ''' </summary>
  Private _ColumnHeadersVisible As Boolean
  Private _ColumnHeadersHeight As Integer
  Private _HeaderSizing As DataGridViewColumnHeadersHeightSizeMode
  Private WithEvents _Panel As Panel
  ''' <summary>
  ''' Height of the filter panel; placed at y = 1 it spans pixels 1 to 21 of the 23-pixel header set
  ''' on opening.
  ''' </summary>
  Private Const _cPanelHeight As Integer = 21
  ''' <summary>
  ''' Last text passed to Filter(String), kept so Filter() can reapply it after sections expand or
  ''' load.
  ''' </summary>
  Friend _Filtertext As String

  ''' <summary>
  ''' Set when opening the filter so that closing it writes _CancelControl back to the form's
  ''' CancelButton.
  ''' </summary>
  Private _FormChangeCancel As Boolean = False
  Private _CancelControl As IButtonControl = Nothing
  ''' <summary>
  ''' Set just before SendKeys on opening; the next TextChanged seen with empty text clears it
  ''' instead of closing the filter.
  ''' </summary>
  Private _SendKeys As Boolean = False

  ''' <summary>
  ''' Visual state of the clear button, written by its mouse handlers and read by its Paint handler.
  ''' </summary>
  Private _FilterDelButtonState As Windows.Forms.VisualStyles.PushButtonState
  Private _TextboxState As Windows.Forms.VisualStyles.TextBoxState = Windows.Forms.VisualStyles.TextBoxState.Normal

  ''' <summary>
  ''' Guards TextChanged while the code itself rewrites the text box, so that write neither filters
  ''' nor closes the panel.
  ''' </summary>
  Private _FilterIntern As Boolean = False

  Public ReadOnly Property List() As ArrayList
    Get

      ' Reads a non-public instance property of the Rows collection by reflection, under the name
      ' given here, and returns its value cast to ArrayList.
      Dim Info As Reflection.PropertyInfo = Rows.GetType().GetProperty("HŪɱ͵", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
      Return CType(Info.GetValue(Rows, New Object() {}), ArrayList)

    End Get
  End Property

  ''' <summary>
  ''' Opens the filter panel when closed and closes it when open; the two branches mirror each
  ''' other, so header settings, the form's CancelButton and the scroll bar handler saved in one are
  ''' restored in the other.
  ''' </summary>
  Public Sub ToggleFilterTextBox()

    If _FilterTextBoxVisible Then

      _FilterTextBoxVisible = False
      ' Unhooked first so later scroll bar visibility changes no longer reach a panel that is
      ' about to be disposed.
      RemoveHandler VerticalScrollBar.VisibleChanged, AddressOf FilterTextBox_VisibleChanged

      If _Panel IsNot Nothing Then

        If _FilterDelButton IsNot Nothing Then

          _Panel.Controls.Remove(_FilterDelButton)
          _FilterDelButton.Dispose()

        End If

        If _FilterTextBox IsNot Nothing Then

          _Panel.Controls.Remove(_FilterTextBox)
          _FilterTextBox.Dispose()

        End If

        Me.Controls.Remove(_Panel)
        _Panel.Dispose()

      End If

      ' Clearing the references after disposal makes OnResize, FilterTextBox_VisibleChanged and
      ' the other handlers that test _Panel for Nothing stop using the old controls.
      _FilterTextBox = Nothing
      _Panel = Nothing
      _FilterDelButton = Nothing

      Me.ColumnHeadersVisible = _ColumnHeadersVisible
      Me.ColumnHeadersHeight = _ColumnHeadersHeight
      Me.ColumnHeadersHeightSizeMode = _HeaderSizing

      ' ReBuildRows clears and re-adds every row, so the current cell is captured first and put
      ' back after; the Try swallows the failure when that cell is no longer in the grid.
      Dim Cell As DataGridViewCell = Me.CurrentCell

      ' Rebuilding re-adds the plain rows with Visible = True and lets each section re-add its
      ' rows, which undoes the visibility the filter applied.
      ReBuildRows()

      Try

        Me.CurrentCell = Cell

      Catch ex As Exception
      End Try

      If _FormChangeCancel Then

        _FormChangeCancel = False
        Me.FindForm.CancelButton = _CancelControl

      End If

    Else

      ' Header settings are saved before the header is forced to a fixed, visible 23 pixels for
      ' the filter panel to overlay.
      _ColumnHeadersHeight = Me.ColumnHeadersHeight
      _ColumnHeadersVisible = Me.ColumnHeadersVisible
      _HeaderSizing = Me.ColumnHeadersHeightSizeMode
      Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
      Me.ColumnHeadersHeight = 23
      Me.ColumnHeadersVisible = True
      _Panel = New Panel
      _FilterTextBox = New System.Windows.Forms.TextBox
      _FilterDelButton = New System.Windows.Forms.Button

      With _Panel

        .Location = New Point(1, 1)
        ' Panel width is the display width minus 2, so it sits one pixel inside each edge;
        ' OnResize and FilterTextBox_VisibleChanged recompute this when the width changes.
        .Size = New Size(Me.DisplayRectangle.Width - 2, _cPanelHeight)
        .BorderStyle = BorderStyle.None
        .Controls.Add(_FilterTextBox)
        .Controls.Add(_FilterDelButton)
        ' The panel takes the text box's back colour so the borderless text box blends into it.
        .BackColor = _FilterTextBox.BackColor

      End With

      Me.Controls.Add(_Panel)

      With _FilterTextBox

        .BorderStyle = BorderStyle.None
        ' Height of one character in the box's font, used both to centre the box vertically and to
        ' reserve room for the clear button.
        Dim sz As Integer = TextRenderer.MeasureText("!", .Font).Height
        ' VB applies subtraction before the shift, so the top is (21 - sz) >> 1; for sz = 13 that
        ' is 4, centring the box in the 21-pixel panel.
        .Location = New Point(3 - _Panel.DisplayRectangle.X, _Panel.DisplayRectangle.Height - sz >> 1)
        ' Leaves room on the right for the button and gaps: width = panel width - sz - 13, so a
        ' 298-pixel panel with sz = 13 gives a 272-pixel box.
        .Width = _Panel.Width - 3 - sz - 3 - 4 - 3
        .Show()
        _Panel.Show()
        ' Focus reaches the text box before the keystroke below is sent, so the box receives it.
        .Select()

        ' While _SendKeys is set, TextChanged ignores the first empty-text change rather than
        ' treating it as the user clearing the filter and closing the panel.
        _SendKeys = True
        SendKeys.Send("%{Enter}")

      End With

      With _FilterDelButton

        .Size = New Size(17, 17)
        ' The 17x17 button sits 3 pixels right of the text box and is centred vertically: (21 -
        ' 17) >> 1 = 2.
        .Location = New Point(_FilterTextBox.Left + _FilterTextBox.Width + 3, _Panel.DisplayRectangle.Height - .Height >> 1)
        _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal
        .Show()
        .Invalidate()

      End With

      ' The form's CancelButton is taken away while the filter is open; with one set, the form
      ' would act on Escape, which the text box's KeyDown handler uses to close the filter.
      With Me.FindForm

        If .CancelButton IsNot Nothing Then

          _FormChangeCancel = True
          _CancelControl = .CancelButton
          .CancelButton = Nothing

        End If

        _FormChangeCancel = True

      End With

      ' Removing before adding keeps repeated openings from attaching the handler twice.
      RemoveHandler VerticalScrollBar.VisibleChanged, AddressOf FilterTextBox_VisibleChanged
      AddHandler VerticalScrollBar.VisibleChanged, AddressOf FilterTextBox_VisibleChanged

      _FilterTextBoxVisible = True

    End If

  End Sub

  ''' <summary>
  ''' Showing or hiding the vertical scroll bar changes the DisplayRectangle width, so the panel is
  ''' resized to stay 2 pixels narrower than it.
  ''' </summary>
  Private Sub FilterTextBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)

    If _Panel IsNot Nothing Then

      With _Panel
        .Width = Me.DisplayRectangle.Width - 2
        .Invalidate()
      End With

    End If

  End Sub

  ''' <summary>
  ''' Keeps the filter panel in step with the grid width before the base resize logic runs.
  ''' </summary>
  Protected Overrides Sub OnResize(e As EventArgs)

    If _Panel IsNot Nothing Then

      With _Panel
        .Width = Me.DisplayRectangle.Width - 2
        .Invalidate()
      End With

    End If

    MyBase.OnResize(e)

  End Sub

  ''' <summary>
  ''' Reapplies the stored filter text; does nothing while the panel is hidden or the stored text is
  ''' empty, so callers such as ExpandAll can call it unconditionally.
  ''' </summary>
  Public Sub Filter()

    If _FilterTextBoxVisible Then

      If String.IsNullOrEmpty(_Filtertext) Then
      Else

        Filter(_Filtertext)

      End If

    End If

  End Sub

  Public Sub Filter(ByVal Text As String)

    ' Plain rows above the first header are filtered here and section rows are left to each
    ' Section.Filter, which receives the same Bounds list; the grid is then cleared and refilled
    ' from that list, so its contents, in order, become the grid's rows. Text must not be Nothing,
    ' because ToLower is called on it.
    _Filtertext = Text
    Dim Bounds As New List(Of DataGridViewRow)
    Dim Row As DataGridViewRow
    Dim t As Type = GetType(String)
    ' With no sections every row is a plain row; otherwise plain rows end just before the first
    ' section's header row, and a header at index 0 makes n = -1 so no plain row is tested.
    Dim n As Integer = Me.RowCount - 1

    ' Integer-to-Boolean conversion: any non-zero count is True.
    If _Sections.Count Then

      n = _Sections(0).HeaderRow.Index - 1

    End If

    ' Lower-casing both the filter and each cell text makes the substring match case-insensitive.
    Text = Text.ToLower

    Try

      Me.SuspendLayout()

      For i As Integer = 0 To n

        Row = Me.Rows(i)
        Bounds.Add(Row)

        With Row

          ' Net effect of this loop: a row ends visible if any cell's formatted text contains the
          ' filter, and hidden only when every cell misses; an empty filter matches every row.
          ' Each row goes into Bounds whether it matches or not.
          For j As Integer = 0 To .Cells.Count - 1

            With .Cells(j)

              If .FormattedValue.ToString.ToLower.Contains(Text) Then

                Row.Visible = True

                Exit For

              Else
                Row.Visible = False
              End If

            End With

          Next

        End With

      Next

      For Each Section As Section In _Sections

        Section.Filter(Text, Bounds)

      Next

      ' Clearing and re-adding from Bounds replaces the grid contents with the plain rows plus
      ' whatever the sections added to the list.
      Me.Rows.Clear()
      Me.Rows.AddRange(Bounds.ToArray())
      Bounds.Clear()

    Finally

      Me.ResumeLayout()

    End Try

  End Sub

  Private WithEvents _FilterDelButton As System.Windows.Forms.Button

  Private Sub _FilterDelButton_Click(sender As Object, e As EventArgs) Handles _FilterDelButton.Click

    ' Clicking the clear button closes the filter panel, which also restores every row through
    ' ReBuildRows.
    ToggleFilterTextBox()

  End Sub

  Private Sub _FilterDelButton_MouseEnter(sender As Object, e As EventArgs) Handles _FilterDelButton.MouseEnter

    ' Entering with the left button held shows the pressed look; otherwise the button turns hot.
    Select Case Control.MouseButtons

      Case Windows.Forms.MouseButtons.Left
        _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Pressed

      Case Else

        _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Hot

    End Select

  End Sub

  Private Sub _FilterDelButton_Paint(sender As Object, e As PaintEventArgs) Handles _FilterDelButton.Paint

    Dim ClipRect As Rectangle

    ' The cross is drawn inside a square 4 pixels in from each edge: for the 17x17 button that is
    ' the 9x9 area starting at (4,4), moved one pixel right and down while pressed.
    ClipRect = Rectangle.Inflate(_FilterDelButton.ClientRectangle, -4, -4)

    If _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Pressed Then

      ClipRect.X += 1
      ClipRect.Y += 1

    End If

    e.Graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality

    ' A focused, hot or pressed button gets visual-style button chrome; an unfocused button in
    ' Normal state paints only its parent's background, so it looks flat until the mouse reaches
    ' it.
    If _FilterDelButton.Focused = True Then

      Windows.Forms.ButtonRenderer.DrawButton(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButtonState)

    ElseIf _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal Then

      Windows.Forms.ButtonRenderer.DrawParentBackground(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButton)

    Else

      Windows.Forms.ButtonRenderer.DrawButton(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButtonState)

    End If

    ' Each diagonal is drawn twice, a 2-pixel red line with a 1-pixel maroon line on top.
    Using p As New Pen(Color.Red, 2)

      e.Graphics.DrawLine(p, ClipRect.X, ClipRect.Y, ClipRect.Right - 1, ClipRect.Bottom - 1)
      e.Graphics.DrawLine(Pens.Maroon, ClipRect.X, ClipRect.Y, ClipRect.Right - 1, ClipRect.Bottom - 1)

      e.Graphics.DrawLine(p, ClipRect.X, ClipRect.Bottom - 1, ClipRect.Right - 1, ClipRect.Y)
      e.Graphics.DrawLine(Pens.Maroon, ClipRect.X, ClipRect.Bottom - 1, ClipRect.Right - 1, ClipRect.Y)

    End Using

  End Sub

  Private Sub _FilterDelButton_MouseLeave(sender As Object, e As EventArgs) Handles _FilterDelButton.MouseLeave

    _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal

  End Sub

  Private Sub _FilterDelButton_MouseDown(sender As Object, e As MouseEventArgs) Handles _FilterDelButton.MouseDown

    _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Pressed

  End Sub

  Private Sub _FilterDelButton_MouseUp(sender As Object, e As MouseEventArgs) Handles _FilterDelButton.MouseUp

    ' On release the state returns to hot only while the pointer is still inside the button, else
    ' to normal.
    Dim CBounds As Boolean = _FilterDelButton.DisplayRectangle.Contains(e.Location)

    If CBounds Then

      _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Hot

    Else

      _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal

    End If

  End Sub

  Private Sub _FilterDelButton_MouseHover(sender As Object, e As EventArgs) Handles _FilterDelButton.MouseHover

    Select Case Control.MouseButtons

      Case Windows.Forms.MouseButtons.Left
        _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Pressed

      Case Else

        _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Hot

    End Select

  End Sub

  Private Sub _FilterDelButton_MouseMove(sender As Object, e As MouseEventArgs) Handles _FilterDelButton.MouseMove

    ' While moving inside, the left button gives pressed and no button gives hot; outside, the
    ' state is normal.
    Dim CBounds As Boolean = _FilterDelButton.DisplayRectangle.Contains(e.Location)

    If CBounds Then

      Select Case e.Button

        Case Windows.Forms.MouseButtons.Left
          _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Pressed

        Case Else

          _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Hot

      End Select

    Else

      _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal

    End If

  End Sub

  Private Sub _Panel_Paint(sender As Object, e As PaintEventArgs) Handles _Panel.Paint

    ' The panel itself is drawn as a themed text box in _TextboxState, giving the borderless inner
    ' text box its frame.
    Windows.Forms.TextBoxRenderer.DrawTextBox(e.Graphics, _Panel.ClientRectangle, _TextboxState)

  End Sub

  Private Sub _Panel_Resize(sender As Object, e As EventArgs) Handles _Panel.Resize

    ' Same layout as on opening, but the text box's own Height stands in for the measured text
    ' height.
    _FilterTextBox.Width = _Panel.Width - 3 - _FilterTextBox.Height - 3 - 4 - 3
    _FilterDelButton.Left = _FilterTextBox.Left + _FilterTextBox.Width + 3

    _Panel.Invalidate()
    _FilterDelButton.Invalidate()

  End Sub

  Private Sub _FilterTextBox_Enter(sender As Object, e As EventArgs) Handles _FilterTextBox.Enter

    ' Enter/GotFocus and Leave/LostFocus set the frame to selected or normal; each change repaints
    ' the panel.
    _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Selected
    _Panel.Invalidate()

  End Sub

  Private Sub _FilterTextBox_GotFocus(sender As Object, e As EventArgs) Handles _FilterTextBox.GotFocus

    _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Selected
    _Panel.Invalidate()

  End Sub

  Private Sub _FilterTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles _FilterTextBox.KeyDown, _FilterDelButton.KeyDown

    ' Shared by text box and clear button: F3 and Escape both close the filter, and
    ' SuppressKeyPress keeps the key from reaching the control.
    Select Case e.KeyData

      Case Keys.F3

        e.SuppressKeyPress = True
        ToggleFilterTextBox()

      Case Keys.Escape

        e.SuppressKeyPress = True
        ToggleFilterTextBox()

    End Select

  End Sub

  Private Sub _FilterTextBox_Leave(sender As Object, e As EventArgs) Handles _FilterTextBox.Leave

    _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Normal
    _Panel.Invalidate()

  End Sub

  Private Sub _FilterTextBox_LostFocus(sender As Object, e As EventArgs) Handles _FilterTextBox.LostFocus

    _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Normal
    _Panel.Invalidate()

  End Sub

  Private Sub _FilterTextBox_MouseEnter(sender As Object, e As EventArgs) Handles _FilterTextBox.MouseEnter, _Panel.MouseEnter

    ' Hovering over the panel or the text box shows the hot frame.
    _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Hot
    _Panel.Invalidate()

  End Sub

  Private Sub _FilterTextBox_MouseHover(sender As Object, e As EventArgs) Handles _FilterTextBox.MouseHover, _Panel.MouseHover

    _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Hot
    _Panel.Invalidate()

  End Sub

  Private Sub _Panel_MouseLeave(sender As Object, e As EventArgs) Handles _Panel.MouseLeave, _FilterTextBox.MouseLeave

    ' On leaving, the frame falls back to selected while the text box still has focus, otherwise
    ' to normal.
    If _FilterTextBox.Focused Then

      _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Selected

    Else

      _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Normal

    End If

    _Panel.Invalidate()

  End Sub

  Private Sub _FilterTextBox_TextChanged(sender As Object, e As EventArgs) Handles _FilterTextBox.TextChanged

    ' Text changes are ignored while _FilterIntern is set or the panel is closed; a lone empty
    ' change after opening only clears _SendKeys; a text of just "!" is left alone; a text of just
    ' the NUL character is cleared under _FilterIntern; any other empty text closes the panel;
    ' anything else filters live.
    If _FilterIntern Then
    ElseIf _FilterTextBoxVisible Then

      If _SendKeys AndAlso _FilterTextBox.TextLength = 0 Then

        _SendKeys = False

      Else

        If _FilterTextBox.Text = "!" Then
        ElseIf _FilterTextBox.Text = ChrW(0) Then

          _FilterIntern = True
          _FilterTextBox.Text = ""
          _FilterIntern = False

        ElseIf _FilterTextBox.TextLength = 0 Then

          ToggleFilterTextBox()

        Else

          Filter(_FilterTextBox.Text)

        End If

      End If

    End If

  End Sub

  ''' <summary>
  ''' Remembers the selection mode last assigned through the property below; it starts as the base
  ''' value at construction.
  ''' </summary>
  Protected _SetSelectionMode As DataGridViewSelectionMode = MyBase.SelectionMode

  ''' <summary>
  ''' Shadows the base property so each assignment is also recorded in _SetSelectionMode; reading
  ''' still returns the base value.
  ''' </summary>
  Public Shadows Property SelectionMode() As DataGridViewSelectionMode
    Set(ByVal Value As DataGridViewSelectionMode)

      _SetSelectionMode = Value
      MyBase.SelectionMode = Value

    End Set
    Get

      Return MyBase.SelectionMode

    End Get
  End Property

#Region "Painting Stuff..."

  ''' <summary>
  ''' Row geometry cached by OnRowPrePaint for the row being painted and read by OnCellPainting when
  ''' it draws a section header row.
  ''' </summary>
  Protected _RowBounds As Rectangle
  Protected _RowCellBounds As Rectangle
  ''' <summary>
  ''' Kept by OnRowEnter/OnRowLeave and -1 when no row is current; the paint code compares it with
  ''' each row index to draw the focused bar.
  ''' </summary>
  Protected _CurrentRow As Integer = (-1)
  Protected _SelectedSectionIndex As Integer = (-1)

  <DebuggerStepThrough>
  Protected Overrides Sub OnRowPrePaint(ByVal e As DataGridViewRowPrePaintEventArgs)

    _RowBounds = e.RowBounds
    ' Builds a full-width rectangle with the first column's top and height; when column 0 is not
    ' displayed GetCellDisplayRectangle gives an empty rectangle, and the two checks below fall
    ' back to the row bounds.
    _RowCellBounds = Me.GetCellDisplayRectangle(0, e.RowIndex, False)
    _RowCellBounds.X = _RowBounds.X
    _RowCellBounds.Width = _RowBounds.Width

    If _RowCellBounds.Height = 0 Then _RowCellBounds.Height = _RowBounds.Height
    If _RowCellBounds.Y = 0 Then _RowCellBounds.Y = _RowBounds.Y

    MyBase.OnRowPrePaint(e)

  End Sub

  <DebuggerStepThrough>
  Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)

    ' Every cell is painted here and marked handled, except the new-row placeholder. The base call
    ' sits in the outer Finally, so CellPainting subscribers are still notified for every cell,
    ' including those returned from early.
    Dim PaintParts As DataGridViewPaintParts

    Try

      ' Column header cells are drawn with the grid's header height, then the method stops.
      If e.RowIndex = (-1) Then

        Dim HeaderBounds As Rectangle = e.CellBounds
        HeaderBounds.Height = Me.ColumnHeadersHeight
        e.Paint(HeaderBounds, e.PaintParts)
        e.Handled = True
        Return

      End If

      ' Section header rows are drawn across the whole row from the cached _RowBounds and
      ' _RowCellBounds rather than per cell.
      If TypeOf Rows(e.RowIndex) Is SectionRow Then

        Dim Row As SectionRow = DirectCast(Rows(e.RowIndex), SectionRow)

        e.Paint(_RowBounds, DataGridViewPaintParts.Border)

        Using TextFormat As New StringFormat(StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap Or StringFormatFlags.NoClip) With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.None}

          Using TextBrush As New SolidBrush(Row.ForeColor)

            ' Centres the 9-pixel plus/minus glyph; subtraction binds before the shift, so a
            ' 22-pixel row gives (22 - 9) >> 1 = 6.
            Dim Offset As Integer = _RowCellBounds.Height - 9 >> 1
            Dim Highlighted As Boolean = False
            Dim Bounds As Rectangle = _RowCellBounds
            Bounds.X += 1
            Bounds.Width -= 2

            ' Background priority: the hover bar for the row under the mouse (pressed look while
            ' the left button is down), then the focused-row glass bar, then the row's own back
            ' colour with a half-transparent highlight when selected. Both highlighted cases draw
            ' black text.
            If _MouseRow = e.RowIndex Then

              Highlighted = True

              If RenraRia.Skin.Skin.SkinStyle = RenraRia.Skin.Skin.SkinStyleMember.Windows8 Then

                If (Control.MouseButtons And Windows.Forms.MouseButtons.Left) <> 0 Then
                  RenraRia.Dialog.Routinen.Graphics.DrawWin8Bar(Bounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Pressed, Nothing)
                Else
                  RenraRia.Dialog.Routinen.Graphics.DrawWin8Bar(Bounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)
                End If

              Else

                If (Control.MouseButtons And Windows.Forms.MouseButtons.Left) <> 0 Then
                  RenraRia.Dialog.Routinen.Graphics.DrawVistaBar(Bounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Pressed, Nothing)
                Else
                  RenraRia.Dialog.Routinen.Graphics.DrawVistaBar(Bounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)
                End If

              End If

              TextBrush.Color = Color.Black

            ElseIf _ShowFocusedRow AndAlso _CurrentRow = e.RowIndex Then

              Highlighted = True

              ' Gold while both the grid and its form have focus, silver otherwise.
              If _FocusControl AndAlso _FocusApplication Then
                RenraRia.Dialog.Routinen.Graphics.DrawGlassBarLight(Bounds, Color.Gold, e.Graphics)
              Else
                RenraRia.Dialog.Routinen.Graphics.DrawGlassBarLight(Bounds, Color.Silver, e.Graphics)
              End If

              TextBrush.Color = Color.Black

            Else

              RenraRia.Dialog.Routinen.Graphics.DrawBarOS(Bounds, Row.BackColor, e.Graphics)

              If DirectCast(Row, DataGridViewRow).Selected Then

                Using SelectionBrush As New SolidBrush(Color.FromArgb(128, SystemColors.Highlight))
                  e.Graphics.FillRectangle(SelectionBrush, Bounds)
                End Using

              End If

            End If

            Bounds = _RowCellBounds
            ' Each nesting level indents by one row height; at height 22 and level 1 the glyph
            ' lands at X + 22 + 6.
            Dim Indent As Integer = Row.Level * Bounds.Height

            With Row.Section

              ' Only expandable sections get a glyph: minus when expanded, plus when collapsed.
              If .IsExpandable() Then

                If .IsExpanded Then

                  e.Graphics.DrawImage(_ListMinus, Offset + Indent + Bounds.X, Offset + Bounds.Y, 9, 9)

                  ' An expanded section with sub-sections also shows two 12-pixel buttons at the
                  ' right end, expand-all at X + Width - Offset - 12 and collapse-all 13 pixels
                  ' left of it. At height 22 the new Offset is (22 - 12) >> 1 = 5, so the
                  ' expand-all button starts 17 pixels from the right edge. HotTrack and OnMouseUp
                  ' test 12-pixel boxes with the same 13-pixel spacing.
                  If .Sections.Count > 0 Then

                    Offset = _RowCellBounds.Height - 12 >> 1
                    Dim ImageY As Integer = _RowCellBounds.Y + Offset
                    Dim ImageX As Integer = _RowCellBounds.X + _RowCellBounds.Width - Offset - 12
                    e.Graphics.DrawImage(_ImageExpand, ImageX, ImageY, 12, 12)
                    e.Graphics.DrawImage(_ImageCollapse, ImageX - 13, ImageY, 12, 12)

                  End If

                Else

                  e.Graphics.DrawImage(_ListPlus, Offset + Indent + Bounds.X, Offset + Bounds.Y, 9, 9)

                End If

              End If

            End With

            ' Text starts after one glyph column plus the indent, for example at X + 22 + 22 for
            ' height 22 and level 1.
            Bounds.X += Bounds.Height + Indent
            Bounds.Width -= Bounds.Height + Indent

            ' On a highlighted row any 3D style draws a white shadow one pixel down-right;
            ' otherwise LowerRight draws a white shadow down-right and UpperLeft a black one
            ' up-left, each before the main text.
            If Highlighted AndAlso Row.Text3D <> RenraRia.Dialog.Routinen.Graphics.Text3DDirection.None Then

              Bounds.Offset(1, 1)
              e.Graphics.DrawString(Row.Section.DisplayText, Row.Font, RenraRia.Dialog.Routinen.Graphics.BrushWhiteTransparent, Bounds, TextFormat)
              Bounds.Offset(-1, -1)

            Else

              Select Case Row.Text3D

                Case RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
                  Bounds.Offset(1, 1)
                  e.Graphics.DrawString(Row.Section.DisplayText, Row.Font, RenraRia.Dialog.Routinen.Graphics.BrushWhiteTransparent, Bounds, TextFormat)
                  Bounds.Offset(-1, -1)

                Case RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
                  Bounds.Offset(-1, -1)
                  e.Graphics.DrawString(Row.Section.DisplayText, Row.Font, RenraRia.Dialog.Routinen.Graphics.BrushBlackTransparent, Bounds, TextFormat)
                  Bounds.Offset(1, 1)

                Case RenraRia.Dialog.Routinen.Graphics.Text3DDirection.None
                  Bounds.Offset(-1, -1)

              End Select

            End If

            e.Graphics.DrawString(Row.Section.DisplayText, Row.Font, TextBrush, Bounds, TextFormat)

          End Using

        End Using

        ' Handled stops the base painting for section rows; Return still runs the outer Finally.
        e.Handled = True
        Return

      End If

      ' The new-row placeholder keeps default painting, because returning before Handled is set
      ' leaves it to the grid.
      If Rows(e.RowIndex).IsNewRow Then Return

      With Rows(e.RowIndex)

        Dim Bounds As Rectangle = e.CellBounds

        ' PaintParts stays zero for data cells; for the row header it adds the content background
        ' to the parts painted over the custom background.
        If e.ColumnIndex = (-1) Then PaintParts = DataGridViewPaintParts.ContentBackground

        Try

          ' Focused row: the current cell (with ShowFocusedCell) gets a highlight bar starting one
          ' pixel lower and highlight text, while other cells get the gold or silver glass bar.
          If _ShowFocusedRow AndAlso _CurrentRow = e.RowIndex Then

            Dim ForeColor As Color = Color.Black

            If _ShowFocusedCell AndAlso Me.CurrentCell IsNot Nothing AndAlso e.ColumnIndex = Me.CurrentCell.ColumnIndex Then

              Bounds.Y += 1
              Bounds.Height -= 1
              RenraRia.Dialog.Routinen.Graphics.DrawBarOS(Bounds, SystemColors.Highlight, e.Graphics)
              ForeColor = SystemColors.HighlightText

            ElseIf _FocusControl AndAlso _FocusApplication Then

              RenraRia.Dialog.Routinen.Graphics.DrawGlassBarLight(Bounds, Color.Gold, e.Graphics)

            Else

              RenraRia.Dialog.Routinen.Graphics.DrawGlassBarLight(Bounds, Color.Silver, e.Graphics)

            End If

            If e.ColumnIndex = (-1) AndAlso .Selected Then

              Using SelectionBrush As New SolidBrush(Color.FromArgb(128, Color.Gray))
                e.Graphics.FillRectangle(SelectionBrush, e.CellBounds)
              End Using

            End If

            ' SelectionForeColor is swapped in only for this Paint call and put back right after
            ' it.
            Dim SelectionForeColor As Color = e.CellStyle.SelectionForeColor
            e.CellStyle.SelectionForeColor = ForeColor

            ' Combo and button cells get their own chrome beneath the content; a button cell looks
            ' pressed or hot only when the mouse is inside it, one pixel in from its edges.
            If e.ColumnIndex > (-1) Then

              Dim CellType As Type = .Cells(e.ColumnIndex).GetType

              If CellType Is GetType(DataGridViewComboBoxCell) Then

                DrawComboBoxCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, Columns(e.ColumnIndex).DividerWidth, False, False)

              ElseIf CellType Is GetType(DataGridViewButtonCell) Then

                If _MouseRow = e.RowIndex AndAlso Rectangle.Inflate(e.CellBounds, -1, -1).Contains(Me.PointToClient(Control.MousePosition)) Then

                  If (Control.MouseButtons And Windows.Forms.MouseButtons.Left) <> 0 Then
                    DrawButtonCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, Columns(e.ColumnIndex).DividerWidth, False, True)
                  Else
                    DrawButtonCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, Columns(e.ColumnIndex).DividerWidth, True, False)
                  End If

                Else

                  DrawButtonCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, Columns(e.ColumnIndex).DividerWidth, False, False)

                End If

              End If

            End If

            ' Only the border, content foreground and, for the row header, content background are
            ' painted over the custom background.
            e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground Or PaintParts)
            e.CellStyle.SelectionForeColor = SelectionForeColor

          ElseIf _MouseRow = e.RowIndex Then

            ' Hover row: the current cell of the current row gets the highlight bar, other cells
            ' the skin's hover bar; fore colour and selection fore colour are forced for this
            ' paint and restored after it.
            Dim ForeColor As Color = Color.Black

            If Me.CurrentCell IsNot Nothing Then

              If _ShowFocusedCell AndAlso _CurrentRow = e.RowIndex AndAlso e.ColumnIndex = Me.CurrentCell.ColumnIndex Then

                RenraRia.Dialog.Routinen.Graphics.DrawBarOS(Bounds, SystemColors.Highlight, e.Graphics)
                ForeColor = SystemColors.HighlightText

              ElseIf RenraRia.Skin.Skin.SkinStyle = RenraRia.Skin.Skin.SkinStyleMember.Windows8 Then

                RenraRia.Dialog.Routinen.Graphics.DrawWin8Bar(Bounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)

              Else

                RenraRia.Dialog.Routinen.Graphics.DrawVistaBar(Bounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)

              End If

            ElseIf RenraRia.Skin.Skin.SkinStyle = RenraRia.Skin.Skin.SkinStyleMember.Windows8 Then

              RenraRia.Dialog.Routinen.Graphics.DrawWin8Bar(Bounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)

            Else

              RenraRia.Dialog.Routinen.Graphics.DrawVistaBar(Bounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)

            End If

            If e.ColumnIndex = (-1) Then

              If .Selected Then

                Using SelectionBrush As New SolidBrush(Color.FromArgb(128, Color.Gray))
                  e.Graphics.FillRectangle(SelectionBrush, e.CellBounds)
                End Using

              End If

            Else

              Dim CellType As Type = .Cells(e.ColumnIndex).GetType

              If CellType Is GetType(DataGridViewComboBoxCell) Then

                Dim CellBounds As Rectangle = e.CellBounds
                DrawComboBoxCell(CellBounds, e.Graphics, SystemColors.ControlDarkDark, Columns(e.ColumnIndex).DividerWidth, False, False)

              ElseIf CellType Is GetType(DataGridViewButtonCell) Then

                Dim CellBounds As Rectangle = e.CellBounds

                If _MouseRow = e.RowIndex AndAlso Rectangle.Inflate(e.CellBounds, -1, -1).Contains(Me.PointToClient(Control.MousePosition)) Then

                  If (Control.MouseButtons And Windows.Forms.MouseButtons.Left) <> 0 Then
                    DrawButtonCell(CellBounds, e.Graphics, SystemColors.ControlDarkDark, Columns(e.ColumnIndex).DividerWidth, False, True)
                  Else
                    DrawButtonCell(CellBounds, e.Graphics, SystemColors.ControlDarkDark, Columns(e.ColumnIndex).DividerWidth, True, False)
                  End If

                Else

                  DrawButtonCell(CellBounds, e.Graphics, SystemColors.ControlDarkDark, Columns(e.ColumnIndex).DividerWidth, False, False)

                End If

              End If

            End If

            Dim SelectionForeColor As Color = e.CellStyle.SelectionForeColor
            Dim CellForeColor As Color = e.CellStyle.ForeColor
            e.CellStyle.SelectionForeColor = ForeColor
            e.CellStyle.ForeColor = ForeColor
            e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground Or PaintParts)
            e.CellStyle.SelectionForeColor = SelectionForeColor
            e.CellStyle.ForeColor = CellForeColor

          ElseIf e.ColumnIndex = (-1) Then

            ' Row header of a plain row: a selected header gets a half-transparent highlight bar
            ' between the background and its content.
            If .Selected Then

              e.Paint(e.CellBounds, DataGridViewPaintParts.Background)
              RenraRia.Dialog.Routinen.Graphics.DrawWin8Bar(e.CellBounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, Color.FromArgb(128, SystemColors.Highlight))
              e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentBackground Or DataGridViewPaintParts.ContentForeground)

            Else

              e.Paint(e.CellBounds, e.PaintParts)

            End If

          ElseIf TypeOf .Cells(e.ColumnIndex) Is DataGridViewComboBoxCell Then

            ' Combo cells outside hover and focus still get the drop-down chrome over their back
            ' colour; all remaining cells paint normally.
            RenraRia.Dialog.Routinen.Graphics.DrawBarOS(e.CellBounds, e.CellStyle.BackColor, e.Graphics)
            DrawComboBoxCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, Columns(e.ColumnIndex).DividerWidth, False, False)
            e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground Or DataGridViewPaintParts.ErrorIcon Or DataGridViewPaintParts.Focus Or DataGridViewPaintParts.SelectionBackground)

          Else

            e.Paint(e.CellBounds, e.PaintParts)

          End If

        Finally
        End Try

      End With

      e.Handled = True

    Finally

      MyBase.OnCellPainting(e)

    End Try

  End Sub

  <DebuggerStepThrough>
  Protected Overrides Sub OnRowPostPaint(ByVal e As DataGridViewRowPostPaintEventArgs)

    Dim Bounds As Rectangle
    Dim RaisedColor1, RaisedColor2, SunkenColor1, SunkenColor2 As Color

    MyBase.OnRowPostPaint(e)

    If e.IsFirstDisplayedRow Then

      If Me.ColumnHeadersVisible Then Bounds.Y -= 1

      Select Case Me.CellBorderStyle

        Case DataGridViewCellBorderStyle.None

          Using p As New Pen(Me.BackgroundColor)
            e.Graphics.DrawLine(p, Bounds.Location, New Point(Bounds.Right - 1, Bounds.Y))
          End Using

        Case DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.SingleHorizontal

          Using p As New Pen(Me.GridColor)
            e.Graphics.DrawLine(p, Bounds.Location, New Point(Bounds.Right - 1, Bounds.Y))
          End Using

        Case DataGridViewCellBorderStyle.Raised, DataGridViewCellBorderStyle.RaisedHorizontal

          RenraRia.Dialog.Routinen.DataGridView.GetContrastedColors(Me.DefaultCellStyle.BackColor, RaisedColor1, RaisedColor2)

          Using p As New Pen(RaisedColor2)
            e.Graphics.DrawLine(p, Bounds.Location, New Point(Bounds.Right - 1, Bounds.Y))
          End Using

        Case DataGridViewCellBorderStyle.Sunken, DataGridViewCellBorderStyle.SunkenHorizontal

          RenraRia.Dialog.Routinen.DataGridView.GetContrastedColors(Me.DefaultCellStyle.BackColor, SunkenColor1, SunkenColor2)

          Using p As New Pen(SunkenColor1)
            e.Graphics.DrawLine(p, Bounds.Location, New Point(Bounds.Right - 1, Bounds.Y))
          End Using

        Case DataGridViewCellBorderStyle.SingleVertical

        Case DataGridViewCellBorderStyle.RaisedVertical

        Case DataGridViewCellBorderStyle.SunkenVertical

      End Select

    End If

  End Sub

  Protected Overrides Sub OnRowEnter(ByVal e As DataGridViewCellEventArgs)

    ' Records the entered row for painting; a section header row is also selected as soon as it
    ' becomes current.
    _CurrentRow = e.RowIndex

    If e.RowIndex > (-1) Then

      If TypeOf Rows(e.RowIndex) Is SectionRow Then

        Rows(e.RowIndex).Selected = True

      End If

      InvalidateRow(e.RowIndex)

    End If

    MyBase.OnRowEnter(e)

  End Sub

  Protected Overrides Sub OnRowLeave(ByVal e As DataGridViewCellEventArgs)

    If e.RowIndex > (-1) Then

      ' Clears _CurrentRow and repaints the row so its focused bar disappears.
      _CurrentRow = (-1)
      InvalidateRow(e.RowIndex)

    End If

    MyBase.OnRowLeave(e)

  End Sub

  Protected Overrides Sub OnLeave(ByVal e As EventArgs)

    MyBase.OnLeave(e)
    _FocusControl = False

    ' Focus changes only repaint the current row, switching its bar between gold and silver; the
    ' range check skips -1 and stale indexes.
    If _CurrentRow > (-1) AndAlso _CurrentRow < RowCount Then InvalidateRow(_CurrentRow)

  End Sub

  Protected Overrides Sub OnEnter(ByVal e As EventArgs)

    MyBase.OnEnter(e)
    _FocusControl = True

    If _CurrentRow > (-1) AndAlso _CurrentRow < RowCount Then InvalidateRow(_CurrentRow)

  End Sub

  ''' <summary>
  ''' While False, OnMouseMove and OnMouseLeave skip the base methods, so the grid's own handling of
  ''' those messages and the MouseMove/MouseLeave events do not occur.
  ''' </summary>
  Public Property UseMouseEvents4Programming As Boolean = False

  ''' <summary>
  ''' Index of the row under the mouse, -1 when none; set by HotTrack and cleared by OnMouseLeave.
  ''' </summary>
  Protected _MouseRow As Integer = (-1)

  Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)

    HotTrack(e.Location)

    If _UseMouseEvents4Programming Then MyBase.OnMouseMove(e)

  End Sub

  ''' <summary>
  ''' One-shot 10 ms timer started by OnMouseWheel; each wheel notch restarts it, so HotTrack runs
  ''' once after scrolling settles, with whatever row is now under the cursor.
  ''' </summary>
  Private WithEvents _MouseTimer As Windows.Forms.Timer

  Private Sub _MouseTimer_Tick(sender As Object, e As EventArgs) Handles _MouseTimer.Tick

    _MouseTimer.Stop()
    _MouseTimer.Dispose()
    _MouseTimer = Nothing

    HotTrack(Me.PointToClient(Control.MousePosition))

  End Sub

  ''' <summary>
  ''' With HotTracking on and a changed hover row, the old row, the new row and the header band
  ''' (when the pointer is over it) are repainted and Update paints them at once. Then the cursor
  ''' becomes a hand over an expandable section's glyph, or anywhere on its row with
  ''' ToggleFullRowClick, and over its expand-all/collapse-all buttons; elsewhere it returns to the
  ''' default.
  ''' </summary>
  Private Sub HotTrack(ByVal Position As Point)

    Dim n As Integer = FindRowAtPoint(Position)

    If _HotTracking Then

      If n <> _MouseRow Then

        If _MouseRow > (-1) AndAlso _MouseRow < RowCount Then

          ' The nearest visible row above the old hover row is repainted as well as the row
          ' itself.
          For i As Integer = _MouseRow - 1 To 0 Step (-1)

            If Rows(i).Visible Then

              InvalidateRow(i)
              Exit For

            End If

          Next

          InvalidateRow(_MouseRow)

        End If

        _MouseRow = n

        If _MouseRow > (-1) AndAlso _MouseRow < RowCount Then InvalidateRow(_MouseRow)

        If _MouseRow = (-1) AndAlso Position.Y <= ColumnHeadersHeight Then

          Dim HeaderBounds As Rectangle = MyBase.DisplayRectangle
          HeaderBounds.Height = ColumnHeadersHeight
          Me.Invalidate(HeaderBounds)

        End If

        Me.Update()

      End If

    End If

    If n > (-1) AndAlso TypeOf Rows(n) Is SectionRow Then

      Dim Bounds As Rectangle = GetRowDisplayRectangle(n, True)
      Dim RowWidth As Integer = Bounds.Width
      Dim Row As SectionRow = TryCast(Rows(n), SectionRow)

      If Row.Section.IsExpandable() Then

        If Not ToggleFullRowClick Then

          ' Without full-row clicking the hit box is one row height square, shifted by the indent:
          ' at height 22 and level 2 it covers X + 44 to X + 66.
          Bounds.Width = Bounds.Height
          Bounds.X += Row.Level * Bounds.Width

        End If

        If Bounds.Contains(Position) Then

          If Me.Cursor IsNot Cursors.Hand Then Me.Cursor = Cursors.Hand
          Return

        End If

        If Row.Section.Sections.Count > 0 AndAlso Row.Section.IsExpanded Then

          Dim Offset As Integer = Bounds.Height - 12 >> 1
          Dim ButtonBounds As New Rectangle(Bounds.X + RowWidth - Offset - 12, Bounds.Y + Offset, 12, 12)

          If ButtonBounds.Contains(Position) Then

            If Me.Cursor IsNot Cursors.Hand Then Me.Cursor = Cursors.Hand
            Return

          End If

          ButtonBounds.X -= 13

          If ButtonBounds.Contains(Position) Then

            If Me.Cursor IsNot Cursors.Hand Then Me.Cursor = Cursors.Hand
            Return

          End If

        End If

      End If

    End If

    If Me.Cursor IsNot Me.DefaultCursor Then Me.Cursor = Me.DefaultCursor

  End Sub

  Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)

    ' Scrolling moves rows under a still pointer, so hover is refreshed by the timer after the
    ' base scroll.
    MyBase.OnMouseWheel(e)

    If _MouseTimer IsNot Nothing Then

      _MouseTimer.Stop()

    Else

      _MouseTimer = New Windows.Forms.Timer With {.Interval = 10}

    End If

    _MouseTimer.Start()

  End Sub

  Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)

    ' Drops the hover row and resets the cursor; as with OnMouseMove, the base runs only when
    ' UseMouseEvents4Programming is set.
    If _MouseRow > (-1) AndAlso _MouseRow < RowCount Then InvalidateRow(_MouseRow)

    _MouseRow = (-1)

    If Me.Cursor IsNot Me.DefaultCursor Then Me.Cursor = Me.DefaultCursor

    If _UseMouseEvents4Programming Then MyBase.OnMouseLeave(e)

  End Sub

  Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)

    Dim n As Integer = FindRowAtPoint(e.Location)

    ' Repaints the pressed row so its bar switches to the pressed look before the base handles the
    ' click.
    If n > (-1) AndAlso n < RowCount Then InvalidateRow(n)

    MyBase.OnMouseDown(e)

  End Sub

  Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)

    ' Clicks on section header rows are handled here. The returns after an expand-all or
    ' collapse-all, and after a click in the toggle area of a non-expandable section, skip
    ' MyBase.OnMouseUp, so no MouseUp event is raised for those clicks.
    Dim n As Integer = FindRowAtPoint(e.Location)

    If n > (-1) AndAlso n < RowCount Then

      If TypeOf Rows(n) Is SectionRow Then

        Dim Row As SectionRow = DirectCast(Rows(n), SectionRow)

        ' Clicks with any modifier key skip the section handling.
        If Control.ModifierKeys = Keys.None Then

          If Not DirectCast(Row, DataGridViewRow).Selected Then DirectCast(Row, DataGridViewRow).Selected = True

          Dim Position As Point = Me.PointToClient(Control.MousePosition)
          Dim Bounds As Rectangle = GetRowDisplayRectangle(n, True)
          Dim RowWidth As Integer = Bounds.Width

          If Not _ToggleFullRowClick Then

            Bounds.Width = Bounds.Height
            Bounds.X += Row.Level * Bounds.Height

          End If

          ' The two buttons are tested before the glyph or full row, so a full-row click on a
          ' button runs the button action instead of toggling.
          If Row.Section.Sections.Count > 0 AndAlso Row.Section.IsExpanded Then

            Dim Offset As Integer = Bounds.Height - 12 >> 1
            Dim ButtonBounds As New Rectangle(Bounds.X + RowWidth - Offset - 12, Bounds.Y + Offset, 12, 12)

            If ButtonBounds.Contains(Position) Then

              ' ExpandAll/CollapseAll get (False, True), the same arguments the Shift+plus/minus
              ' keys use.
              Row.Section.ExpandAll(False, True)
              Return

            End If

            ButtonBounds.X -= 13

            If ButtonBounds.Contains(Position) Then

              Row.Section.CollapseAll(False, True)
              Return

            End If

          End If

          If Bounds.Contains(Position) Then

            With Row.Section

              If Not .IsExpandable() Then Return

              Try

                ' Expand or Collapse runs under suspended layout, and the row is repainted so its
                ' glyph changes.
                Me.SuspendLayout()

                If .IsExpanded Then
                  .Collapse(True)
                Else
                  .Expand(True)
                End If

                InvalidateRow(n)

              Finally

                Me.ResumeLayout()

              End Try

            End With

          End If

        End If

      End If

      InvalidateRow(n)

    End If

    MyBase.OnMouseUp(e)

  End Sub

  Protected Overrides Sub OnScroll(ByVal e As ScrollEventArgs)

    Try

      Me.SuspendLayout()

      ' Repaints every top-level section header row currently in the grid; a header not in the
      ' grid has Index -1 and is skipped.
      For i As Integer = 0 To _Sections.Count - 1

        With _Sections(i).HeaderRow

          If .Index > (-1) Then InvalidateRow(.Index)

        End With

      Next

    Finally

      Me.ResumeLayout()

    End Try

    MyBase.OnScroll(e)

  End Sub

  Protected Function FindRowAtPoint(ByVal Position As Point) As Integer

    ' Scans from the first displayed row for the row whose display rectangle holds the point,
    ' giving -1 once more visible rows than DisplayedRowCount reports have been passed; hidden
    ' rows in between are not counted. With no rows the start index is -1, which the check skips.
    Dim Displayed As Integer = DisplayedRowCount(True)
    Dim Count As Integer = 0

    For i As Integer = FirstDisplayedScrollingRowIndex To RowCount - 1

      If i <> (-1) Then

        If GetRowDisplayRectangle(i, True).Contains(Position) Then Return i

        If Rows(i).Visible Then Count += 1

        If Count > Displayed Then Return (-1)

      End If

    Next

    Return (-1)

  End Function

  Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)

    Try

      ' With no current row the method returns at once, so none of the keys below act then; the
      ' Finally still passes the key to the base.
      If _CurrentRow = (-1) OrElse Rows.Count <= _CurrentRow Then Return

      If TypeOf Rows(_CurrentRow) Is SectionRow Then

        Dim Row As SectionRow = DirectCast(Rows(_CurrentRow), SectionRow)

        ' On a section header row, plus/minus expand or collapse that section and Shift with
        ' plus/minus expand or collapse everything below it.
        Select Case e.KeyData

          Case Keys.Oemplus, Keys.Add

            Row.Section.Expand(True)
            Return

          Case Keys.OemMinus, Keys.Subtract

            Row.Section.Collapse(True)
            Return

          Case Keys.Shift Or Keys.Add, Keys.Shift Or Keys.Oemplus

            Row.Section.ExpandAll(False, True)
            Return

          Case Keys.Shift Or Keys.Subtract, Keys.Shift Or Keys.OemMinus

            Row.Section.CollapseAll(False, True)
            Return

        End Select

      End If

      Select Case e.KeyData

        ' F3, Ctrl+F and Ctrl+F3 toggle the filter panel.
        Case Keys.F3, Keys.Control Or Keys.F, Keys.Control Or Keys.F3

          e.SuppressKeyPress = True
          ToggleFilterTextBox()
          Return

        ' Alt+Up moves to the nearest section header row above, or to row 0 when there is none;
        ' Alt+Down mirrors it towards the last row.
        Case Keys.Alt Or Keys.Up

          e.SuppressKeyPress = True

          If RowCount = 0 Then Return

          Dim Address As Point = CurrentCellAddress

          ' A missing column defaults to 0, and a missing current row jumps straight to the first
          ' row (Alt+Down: the last row).
          If Address.X = (-1) Then Address.X = 0

          If Address.Y = (-1) Then

            CurrentCell = Rows(0).Cells(Address.X)
            Return

          End If

          For i As Integer = Address.Y - 1 To 0 Step (-1)

            If TypeOf Rows(i) Is SectionRow Then

              CurrentCell = Rows(i).Cells(Address.X)
              Return

            End If

          Next

          CurrentCell = Rows(0).Cells(Address.X)
          Return

        Case Keys.Alt Or Keys.Down

          e.SuppressKeyPress = True

          If RowCount = 0 Then Return

          Dim Address As Point = CurrentCellAddress

          If Address.X = (-1) Then Address.X = 0

          If Address.Y = (-1) Then

            CurrentCell = Rows(RowCount - 1).Cells(Address.X)
            Return

          End If

          For i As Integer = Address.Y + 1 To RowCount - 1

            If TypeOf Rows(i) Is SectionRow Then

              CurrentCell = Rows(i).Cells(Address.X)
              Return

            End If

          Next

          CurrentCell = Rows(RowCount - 1).Cells(Address.X)

      End Select

    Finally

      MyBase.OnKeyDown(e)

    End Try

  End Sub

  Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)

    Try

      ' Incremental search on the first column; Static locals keep the typed prefix, the last
      ' character and a 500 ms deadline between calls for each grid instance.
      Static SearchText As String = ""
      Static LastChar As Char = ChrW(0)
      Static Timeout As Date = Now
      Static Continued As Boolean = False

      Dim CurrentTime As Date = Now
      Dim Offset As Integer = 0
      Dim Repeat As Boolean = False
      Dim Start As Integer
      Dim Search As String

      Select Case e.KeyChar.ToString.ToLower

        ' Only characters in these ranges take part; any other key clears the prefix.
        Case "`" To "{", "1" To "8", "å", "÷", "ý", "Å", "×", "Ý", "Þ"

          Try

            ' A key before the deadline extends the prefix and searches from the selected row
            ' itself; a key after it starts a new one-character prefix and searches from the next
            ' row. Each search wraps from the end back to the top.
            If Continued OrElse CurrentTime < Timeout Then

              ' Repeating the last key sets Repeat: if the doubled prefix finds nothing, the
              ' search restarts with just that key from the next row, so repeated presses cycle.
              ' With Apple at row 0 selected and Avocado at row 1, a first "a" moves to Avocado; a
              ' quick second "a" finds no "aa", restarts with "a" from row 2 and wraps to Apple.
              If e.KeyChar = LastChar Then

                SearchText &= e.KeyChar
                Offset = 0
                Repeat = True

              Else

                SearchText &= e.KeyChar
                Offset = 0

              End If

            Else
Restart:
              SearchText = e.KeyChar
              Offset = 1

            End If

            Search = SearchText.ToLower
            Continued = True

            If RowCount = 0 Then Return

            Start = 0

            ' The first selected row is the starting point; with none selected the search starts
            ' at row 0.
            If SelectedRows.Count > 0 Then Start = SelectedRows(0).Index

            For i As Integer = Start + Offset To RowCount - 1

              ' Rows with empty first-column text are skipped; others match by prefix after
              ' leading dots and spaces are trimmed, ignoring case.
              If String.IsNullOrEmpty(CStr(Rows(i).Cells(0).FormattedValue)) Then
              ElseIf Strings.Left(CStr(Rows(i).Cells(0).FormattedValue).TrimStart("."c, " "c), Search.Length).ToLower = Search Then

                ' SelectRow returns False for hidden rows, so the search moves past them.
                If SelectRow(i, False) Then Return

              End If

            Next

            For i As Integer = 0 To Start

              If String.IsNullOrEmpty(CStr(Rows(i).Cells(0).FormattedValue)) Then
              ElseIf Strings.Left(CStr(Rows(i).Cells(0).FormattedValue).TrimStart("."c, " "c), Search.Length).ToLower = Search Then

                If SelectRow(i, False) Then Return

              End If

            Next

            If Repeat Then

              Repeat = False
              GoTo Restart

            End If

          Finally

            ' The deadline is renewed after every searched key, even when a Return left the block
            ' early.
            Timeout = Now.AddMilliseconds(500)
            LastChar = e.KeyChar
            Continued = False

          End Try

        Case Else

          SearchText = ""

      End Select

    Finally

      MyBase.OnKeyPress(e)

    End Try

  End Sub

  ''' <summary>
  ''' Selects the visible row Index with all its cells, scrolls it into view and makes its first
  ''' cell current; a hidden row returns False after the selection has already been cleared.
  ''' </summary>
  Private Function SelectRow(ByVal Index As Integer, Optional ByVal KeepSelection As Boolean = False) As Boolean

    If RowCount = 0 Then Return False

    Try

      Me.SuspendLayout()

      If Not KeepSelection Then ClearSelection()

      With Rows(Index)

        If .Visible Then

          .Selected = True

          For i As Integer = 0 To .Cells.Count - 1

            .Cells(i).Selected = True

          Next

        Else

          Return False

        End If

      End With

      ' A row above the window scrolls to the top; a row past it scrolls so it appears near the
      ' bottom, and a scroll the grid refuses with InvalidOperationException is ignored.
      If Index < FirstDisplayedScrollingRowIndex Then

        FirstDisplayedScrollingRowIndex = Index

      ElseIf Index > FirstDisplayedScrollingRowIndex + DisplayedRowCount(False) Then

        Try

          FirstDisplayedScrollingRowIndex = Index - DisplayedRowCount(False)

        Catch ex As InvalidOperationException
        End Try

      End If

      CurrentCell = Rows(Index).Cells(0)

      Return True

    Finally

      Me.ResumeLayout()

    End Try

  End Function

  Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)

    MyBase.OnParentChanged(e)
    ' Re-reading the form on every parent change moves the WithEvents hooks to the new form, or
    ' drops them when FindForm returns Nothing.
    _Form = Me.FindForm()

  End Sub

  Private Sub _Form_Activated(sender As Object, e As EventArgs) Handles _Form.Enter, _Form.Activated

    ' Form activation or entry marks the application focused and repaints the current row at once,
    ' gold while the grid also has focus.
    _FocusApplication = True

    If _CurrentRow > (-1) AndAlso _CurrentRow < RowCount Then

      InvalidateRow(_CurrentRow)
      Me.Update()

    End If

  End Sub

  Private Sub _Form_Deactivate(sender As Object, e As EventArgs) Handles _Form.Deactivate, _Form.Leave

    ' Deactivation or leaving turns the current row's bar silver.
    _FocusApplication = False

    If _CurrentRow > (-1) AndAlso _CurrentRow < RowCount Then

      InvalidateRow(_CurrentRow)
      Me.Update()

    End If

  End Sub

  Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)

    If Me.Visible Then

      ' On becoming visible, the first displayed row is repainted immediately.
      Dim n As Integer = FirstDisplayedScrollingRowIndex

      If RowCount > 0 AndAlso n > (-1) Then

        InvalidateRow(n)
        Me.Update()

      End If

    End If

    MyBase.OnVisibleChanged(e)

  End Sub

  ''' <summary>
  ''' Debounce timer for resizing, like _MouseTimer: each size change restarts a 10 ms countdown and
  ''' its tick repaints the whole control once.
  ''' </summary>
  Private WithEvents _ResizeTimer As Windows.Forms.Timer

  Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)

    If _ResizeTimer IsNot Nothing Then

      _ResizeTimer.Stop()

    Else

      _ResizeTimer = New Windows.Forms.Timer
      _ResizeTimer.Interval = 10

    End If

    ' Section header rows are drawn across the full row width, so the displayed ones are repainted
    ' now; the loop counts visible rows from the first displayed row and stops after
    ' DisplayedRowCount(True) of them.
    Dim n As Integer = DisplayedRowCount(True)
    Dim First As Integer = FirstDisplayedScrollingRowIndex

    For i As Integer = Math.Max(0, First) To RowCount - 1

      If Rows(i).Visible Then

        n = n - 1

        If TypeOf Rows(i) Is SectionRow Then InvalidateRow(i)

      End If

      If n = 0 Then Exit For

    Next

    Me.Update()
    _ResizeTimer.Start()

    MyBase.OnSizeChanged(e)

  End Sub

  Private Sub _ResizeTimer_Tick(sender As Object, e As EventArgs) Handles _ResizeTimer.Tick

    ' Stops and disposes the one-shot timer and clears the field so the next resize creates a new
    ' one, then repaints everything.
    _ResizeTimer.Stop()
    _ResizeTimer.Dispose()
    _ResizeTimer = Nothing

    Me.Invalidate(Me.ClientRectangle)
    Me.Invalidate()
    Me.Update()

  End Sub

  ''' <summary>
  ''' Builds the drop-down arrow path for combo cells at the origin and stores its integer bounds in
  ''' _RectangleArrow for vertical centring. The Windows 8 skin gets an 8-pixel downward chevron
  ''' outline, the other skins a downward triangle 7 pixels wide and 4 high.
  ''' </summary>
  Protected Shared Function DrawPathArrow() As System.Drawing.Drawing2D.GraphicsPath

    Dim Path As New System.Drawing.Drawing2D.GraphicsPath

    If RenraRia.Skin.Skin.SkinStyle = RenraRia.Skin.Skin.SkinStyleMember.Windows8 Then

      With Path

        .AddLine(Point.Empty, New Point(0, 3))
        .AddLine(New Point(0, 3), New Point(4, 7))
        .AddLine(New Point(3, 7), New Point(7, 3))
        .AddLine(New Point(7, 3), New Point(7, 0))
        .AddLine(New Point(7, 0), New Point(3, 4))
        .AddLine(New Point(3, 4), New Point(0, 0))
        .CloseFigure()
        _RectangleArrow = Rectangle.Truncate(.GetBounds())

      End With

    Else

      With Path

        .AddLine(Point.Empty, New Point(4, 4))
        .AddLine(New Point(3, 4), New Point(7, 0))
        .CloseFigure()
        _RectangleArrow = Rectangle.Truncate(.GetBounds())

      End With

    End If

    Return Path

  End Function

  ''' <summary>
  ''' Draws combo cell chrome: a frame over the cell less its divider, adjusted per CellBorderStyle,
  ''' then a flat 17-pixel drop-down box at the right edge with a dark outline and the arrow path.
  ''' The Single styles shrink the height by one and push the arrow down one pixel through Offset.
  ''' </summary>
  Protected Sub DrawComboBoxCell(ByVal Bounds As Rectangle, ByVal g As System.Drawing.Graphics, ByVal BorderColor As Color, ByVal DividerWidth As Integer, Optional ByVal Hot As Boolean = False, Optional ByVal Pressed As Boolean = False)

    Dim rc As Rectangle = Bounds
    rc.Width -= DividerWidth
    Dim Offset As Integer = 0

    Select Case Me.CellBorderStyle

      Case DataGridViewCellBorderStyle.Custom
        rc.Width += 1

      Case DataGridViewCellBorderStyle.None

      Case DataGridViewCellBorderStyle.Raised
        rc.Inflate(0, -1)
        rc.Width += 1

      Case DataGridViewCellBorderStyle.RaisedHorizontal
        rc.Inflate(0, -1)
        rc.Width += 1

      Case DataGridViewCellBorderStyle.RaisedVertical
        rc.Width += 1

      Case DataGridViewCellBorderStyle.Single
        rc.Height -= 1
        Offset = 1

      Case DataGridViewCellBorderStyle.SingleHorizontal
        rc.Width += 1
        rc.Height -= 1
        Offset = 1

      Case DataGridViewCellBorderStyle.SingleVertical

      Case DataGridViewCellBorderStyle.Sunken
        rc.Inflate(0, -1)
        rc.Width += 1

      Case DataGridViewCellBorderStyle.SunkenHorizontal
        rc.Inflate(0, -1)
        rc.Width += 1

      Case DataGridViewCellBorderStyle.SunkenVertical

    End Select

    If RenraRia.Skin.Skin.SkinStyle = RenraRia.Skin.Skin.SkinStyleMember.Vista Then
      _ButtonFace.PaintFrame(Rectangle.Inflate(rc, 1, 1), g, BorderColor, False, Hot, Pressed)
    Else
      _ButtonFace.PaintFrame(rc, g, BorderColor, False, Hot, Pressed)
    End If

    Try

      _ButtonFace.ButtonStyle = ColorButton.ColorButtonStyle.Flat
      ' The box starts 18 pixels from the right: a 100-pixel rc at X = 0 puts it at X = 82, 17
      ' wide, outlined 16 wide after the one-pixel reduction, with the arrow 5 pixels in at X =
      ' 87.
      rc.X += rc.Width - 18
      rc.Width = 17
      _ButtonFace.PaintFrame(rc, g, BorderColor, Hot, Pressed, False)
      rc.Width -= 1
      rc.Height -= 1
      g.DrawRectangle(SystemPens.ControlDarkDark, rc)

      Dim dx As Integer = rc.X + 5
      ' Vertical centring: the triangle's 4-pixel height in a 20-pixel box gives (20 - 4) >> 1 =
      ' 8, plus Offset.
      Dim dy As Integer = rc.Y + (rc.Height - _RectangleArrow.Height >> 1) + Offset

      ' The transform moves the origin-based path into place and is reversed afterwards, so later
      ' drawing on the same Graphics is not shifted.
      g.TranslateTransform(dx, dy)
      g.FillPath(Brushes.Black, _DrawPathArrow)
      g.TranslateTransform(-dx, -dy)

    Finally

      ' _ButtonFace is shared by every cell drawing call, so its style goes back to Standard even
      ' if painting throws.
      _ButtonFace.ButtonStyle = ColorButton.ColorButtonStyle.Standard

    End Try

  End Sub

  ''' <summary>
  ''' Draws button cell chrome one pixel smaller than the cell, adjusted for raised and sunken
  ''' borders: hot and pressed use the visual-style renderer, the resting state uses _ButtonFace,
  ''' shrunk one more pixel on every skin but Vista.
  ''' </summary>
  Protected Sub DrawButtonCell(ByVal Bounds As Rectangle, ByVal g As System.Drawing.Graphics, ByVal BorderColor As Color, ByVal DividerWidth As Integer, Optional ByVal Hot As Boolean = False, Optional ByVal Pressed As Boolean = False)

    Dim rc As Rectangle = Bounds
    rc.Height -= 1
    rc.Width -= 1

    Select Case Me.CellBorderStyle

      Case DataGridViewCellBorderStyle.Raised, DataGridViewCellBorderStyle.Sunken, DataGridViewCellBorderStyle.RaisedHorizontal, DataGridViewCellBorderStyle.SunkenHorizontal

        rc.Y += 1
        rc.Height -= 1
        rc.Width += 1

      Case DataGridViewCellBorderStyle.None, DataGridViewCellBorderStyle.SingleVertical, DataGridViewCellBorderStyle.RaisedVertical, DataGridViewCellBorderStyle.SunkenVertical, DataGridViewCellBorderStyle.SingleHorizontal

    End Select

    If Hot Then

      Windows.Forms.ButtonRenderer.DrawButton(g, rc, Windows.Forms.VisualStyles.PushButtonState.Hot)

    ElseIf Pressed Then

      Windows.Forms.ButtonRenderer.DrawButton(g, rc, Windows.Forms.VisualStyles.PushButtonState.Pressed)

    Else

      If RenraRia.Skin.Skin.SkinStyle <> RenraRia.Skin.Skin.SkinStyleMember.Vista Then rc.Inflate(-1, -1)

      _ButtonFace.PaintFrame(rc, g, BorderColor, False, Hot, Pressed)

    End If

  End Sub

  ''' <summary>
  ''' Has no initializer, so the value DrawPathArrow stores while _DrawPathArrow is initialized,
  ''' earlier in shared initialization, is not overwritten afterwards.
  ''' </summary>
  Protected Shared _RectangleArrow As Rectangle
  ''' <summary>
  ''' One button-drawing object shared by the combo and button cell painters; DrawComboBoxCell
  ''' changes its ButtonStyle only for the duration of one call.
  ''' </summary>
  Protected _ButtonFace As New RenraRia.Dialog.Routinen.Drawing.Button.ButtonProperties(ColorButton.ColorButtonStyle.Standard, False, False)
  Protected _AttachMouseWheelRedirector As Boolean = False

  ''' <summary>
  ''' Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <ComponentModel.Description("Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss."),
  ComponentModel.DefaultValue(GetType(Boolean), "False")>
  Public Property AttachMouseWheelRedirector() As Boolean
    Set(ByVal value As Boolean)
      ' Repeated assignments of the same value make no further Attach or Detach call.
      If value = _AttachMouseWheelRedirector Then Return
      _AttachMouseWheelRedirector = value
      If value Then
        RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(Me)
      Else
        RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(Me)
      End If
    End Set
    Get
      Return _AttachMouseWheelRedirector
    End Get
  End Property

  Public Overridable ReadOnly Property Sections() As RenraRia.Dialog.Routinen.Controls.Grid.SectionCollection
    Get
      ' Top-level sections only; sub-sections are reached through each Section.Sections.
      Return _Sections
    End Get
  End Property

  ''' <summary>
  ''' Handle clicking an entire row for a node.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <ComponentModel.DefaultValue(GetType(Boolean), "False"),
   ComponentModel.Category("Behavior"),
   ComponentModel.Description("Legt fest, ob eine beliebige Stelle zum Anklicken genügt, um die Sichtbarkeit des Bereichs umzuschalten.")>
  Public Overridable Property ToggleFullRowClick() As Boolean = False

  ''' <summary>
  ''' Handle mouse moving over a node that is clickable.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <ComponentModel.DefaultValue(GetType(Boolean), "True"),
   ComponentModel.Description("Zeigt an, ob Knoten ein Feedback geben, wenn die Maus über sie bewegt wird."),
   ComponentModel.Category("Behavior")>
  Public Overridable Property HotTracking() As Boolean = True

  <ComponentModel.Category("Behavior"),
   ComponentModel.Description("Markiert sichtbar die aktive Zeile."),
   ComponentModel.DefaultValue(GetType(Boolean), "True")>
  Public Overridable Property ShowFocusedRow() As Boolean = True

  <ComponentModel.Category("Behavior"),
   ComponentModel.Description("Markiert sichtbar die aktive Zelle."),
   ComponentModel.DefaultValue(GetType(Boolean), "True")>
  Public Overridable Property ShowFocusedCell() As Boolean = True

  ''' <summary>
  ''' Flags choosing which states LoadProperties and SaveProperties handle besides the four
  ''' properties; None, or any value below 1, handles none.
  ''' </summary>
  <ComponentModel.Category("Behavior"),
  ComponentModel.DefaultValue(GetType(InitSaveState), "None"),
  ComponentModel.Description("Festlegen, was bei der Initialisierung der Bereichsstatus mitgespeichert wird")>
  Public Overridable Property SaveState() As InitSaveState = InitSaveState.None

#End Region

#Region "Sections"

  ''' <summary>
  ''' Obtain the section a given node belongs to.
  ''' </summary>
  ''' <param name="aCell"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function GetSectionOfCell(ByVal aCell As DataGridViewCell) As Section

    ' Maps the cell to its row index and uses the index-based lookup; a Nothing cell gives
    ' Nothing.
    If aCell Is Nothing Then

      Return Nothing

    Else
      Return GetSectionOfRow(aCell.RowIndex)
    End If

  End Function

  ''' <summary>
  ''' Obtain the section a given node belongs to.
  ''' </summary>
  ''' <param name="aRow"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function GetSectionOfRow(ByVal aRow As DataGridViewRow) As Section

    ' Asks each top-level section in turn for the section owning the row and returns the first
    ' answer; Nothing when the row is Nothing or no section claims it.
    Do While (aRow IsNot Nothing)

      Dim Section As Section = Nothing

      For i As Integer = 0 To _Sections.Count - 1

        Section = _Sections(i).GetSectionOfRow(aRow)

        If Section IsNot Nothing Then Return Section

      Next

      Return Section

    Loop

    Return Nothing

  End Function

  ''' <summary>
  ''' Obtain the section a given node belongs to.
  ''' </summary>
  ''' <param name="aRow"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function GetSectionOfRow(ByVal aRow As Integer) As Section

    ' The index lookup relies on top-level header rows appearing in ascending order: it returns
    ' the last section whose header index is not above aRow, and Nothing for rows before the first
    ' header or indexes out of range. With headers at 3 and 10, row 5 gives section 0, row 12 the
    ' last section and row 2 Nothing. Sub-sections are not searched.
    If (aRow < 0) Then

      Return Nothing

    End If

    If (aRow >= Rows.Count) Then

      Return Nothing

    End If

    Dim n As Integer = (-1)
    Dim rw As SectionRow
    Dim iSection As Section

    If _Sections.Count = 0 Then

      Return Nothing

    End If

    For i As Integer = 0 To _Sections.Count - 1

      rw = _Sections(i).HeaderRow
      n = rw.Index

      If aRow >= n Then
      Else

        If i = 0 Then

          Return Nothing

        Else

          Return _Sections(i - 1)

        End If

      End If

    Next

    Try

      iSection = _Sections(_Sections.Count - 1)

    Catch ex As Exception

      iSection = Nothing

    End Try

    Return iSection

  End Function

  Public Overridable Function GetRowAtPoint(ByVal Location As Point) As DataGridViewRow

    Dim n As Integer = FindRowAtPoint(Location)

    ' Nothing when the point is over no on-screen row.
    If n < 0 Then

      Return Nothing

    Else

      Return Rows(n)

    End If

  End Function

  Public Overridable Function GetRowIndexAtPoint(ByVal Location As Point) As Integer

    Return FindRowAtPoint(Location)

  End Function

  Public Overridable Function NextVisibleRow(ByVal aRow As Integer) As Integer

    Dim Row As DataGridViewRow
    Dim i As Integer

    ' Returns the next visible row after aRow, or -1 when there is none; PreviousVisibleRow
    ' mirrors it backwards.
    For i = aRow + 1 To Me.RowCount - 1

      Row = Rows(i)

      If Row.Visible Then Return i

    Next

    Return (-1)

  End Function

  Public Overridable Function PreviousVisibleRow(ByVal aRow As Integer) As Integer

    Dim Row As DataGridViewRow
    Dim i As Integer

    For i = aRow - 1 To 0 Step (-1)

      Row = Rows(i)

      If Row.Visible Then Return i

    Next

    Return (-1)

  End Function

  Public Function CalcRows() As Integer

    Dim rc As Integer = 0

    ' Counts the plain rows (the first header's index) plus each top-level section's own count;
    ' with no sections it is the grid's row count.
    If _Sections.Count Then

      rc = _Sections(0).HeaderRow.Index

    Else

      Return Rows.Count

    End If

    For i As Integer = 0 To _Sections.Count - 1

      rc += _Sections(i).CalcRows

    Next

    Return rc

  End Function

  Public Sub ReBuildRows()

    Try

      ' Plain rows before the first header are kept, the grid is cleared, those rows are re-added
      ' as visible and each top-level section re-adds its rows through _ReBuildRows. Scroll
      ' position, current cell and that row's selection are captured first and restored
      ' afterwards, each in its own Try, because the saved row or column may no longer be valid.
      Me.SuspendLayout()

      Dim FirstDisplayedScrollingRowIndex As Integer = Me.FirstDisplayedScrollingRowIndex
      Dim FirstDisplayedScrollingColumnIndex As Integer = Me.FirstDisplayedScrollingColumnIndex
      Dim CurrentCell As DataGridViewCell = Me.CurrentCell
      Dim CurrentCellSelected As Boolean = False

      If CurrentCell IsNot Nothing Then
        CurrentCellSelected = CurrentCell.OwningRow.Selected
      End If

      Dim Bounds() As DataGridViewRow = {}
      Dim n As Integer

      If Me._Sections.Count Then

        n = Me._Sections(0).HeaderRow.Index

        ' A first header at index 0 means there are no plain rows; a header not in the grid (Index
        ' -1) also keeps none.
        If n > 0 Then

          n -= 1

          ReDim Bounds(n)

          For i As Integer = 0 To n

            Bounds(i) = Rows(i)

          Next

        End If

      Else

        ' With no sections every row is kept; an empty grid gives ReDim Bounds(-1), an empty
        ' array, which the Length check below skips.
        ReDim Bounds(RowCount - 1)

        For i As Integer = 0 To RowCount - 1

          Bounds(i) = Rows(i)

        Next

      End If

      Rows.Clear()

      If Bounds.Length = 0 Then

      Else

        For i As Integer = 0 To Bounds.GetUpperBound(0) Step 1

          ' Re-adding the rows as visible undoes any hiding the filter applied to plain rows.
          Bounds(i).Visible = True

        Next

        Rows.AddRange(Bounds)
        Bounds = Nothing

      End If

      For i As Integer = 0 To _Sections.Count - 1

        _Sections(i)._ReBuildRows()

      Next

      Try

        Me.FirstDisplayedScrollingRowIndex = FirstDisplayedScrollingRowIndex
      Catch ex As Exception

      End Try

      Try

        Me.FirstDisplayedScrollingColumnIndex = FirstDisplayedScrollingColumnIndex

      Catch ex As Exception

      End Try

      Try

        Me.CurrentCell = CurrentCell

        If Me.CurrentCell IsNot Nothing AndAlso CurrentCellSelected Then

          CurrentCell.OwningRow.Selected = True

        End If

      Catch ex As Exception
      End Try

    Finally

      Me.ResumeLayout()

    End Try

  End Sub

  Public Sub ClearAllSection()

    Try

      ' This and the next two helpers apply one Section call to every top-level section under
      ' suspended layout.
      Me.SuspendLayout()

      For i As Integer = 0 To _Sections.Count - 1

        _Sections(i).Clear()

      Next

    Finally

      Me.ResumeLayout()

    End Try

  End Sub

  Public Sub HideAllSection()

    Try

      Me.SuspendLayout()

      For i As Integer = 0 To _Sections.Count - 1

        _Sections(i).Hide(True)

      Next

    Finally

      Me.ResumeLayout()

    End Try

  End Sub

  Public Sub ShowAllSection()

    Try

      Me.SuspendLayout()

      For i As Integer = 0 To _Sections.Count - 1

        _Sections(i).Show()

      Next

    Finally

      Me.ResumeLayout()

    End Try

  End Sub

#End Region

  ''' <summary>
  ''' Führt auf alle Rows der Grammatik die Expand Funktion aus
  ''' </summary>
  ''' <param name="recursive">Bestimmt ob die Unterknoten auch berücksichtigt werden sollen</param>
  ''' <remarks>Expand fügt noch die Rows zur Tabelle hinzu.</remarks>
  Public Sub ExpandAll(Optional ByVal recursive As Boolean = False)

    Try

      Me.SuspendLayout()

      For i As Integer = 0 To _Sections.Count - 1

        With _Sections(i)

          ' Expands each top-level section, and with recursive everything below it, then reapplies
          ' the active filter so newly added rows are filtered too.
          .Expand(False)

          If recursive Then .ExpandAll(True, False)

        End With

      Next

      Filter()

    Finally

      Me.ResumeLayout()

    End Try

  End Sub

  ''' <summary>
  ''' Führt auf alle Rows der Grammatik die Collapse Funktion aus
  ''' </summary>
  ''' <param name="recursive">Bestimmt ob die Unterknoten auch berücksichtigt werden sollen</param>
  ''' <remarks>Collapse entfernt noch die Rows aus der Tabelle</remarks>
  Public Sub CollapseAll(Optional ByVal recursive As Boolean = False)

    Try

      Me.SuspendLayout()
      ' b ends True only when every top-level section uses virtual mode, and also when there are
      ' none; then each Collapse gets False and one ReBuildRows runs at the end, otherwise each
      ' gets True and no rebuild follows.
      Dim b As Boolean = True

      For i As Integer = 0 To _Sections.Count - 1

        If _Sections(i).UseVirtualMode Then

        Else

          b = False
          Exit For

        End If

      Next

      For i As Integer = 0 To _Sections.Count - 1

        With _Sections(i)

          .Collapse(Not b)

          If recursive Then .CollapseAll(True, Not b)

        End With

      Next

      If b Then

        Me.ReBuildRows()

      End If

    Finally

      Me.ResumeLayout()

    End Try

  End Sub

  Public Sub UnloadAllSection(Optional ByVal Recursiv As Boolean = False)

    Try

      Me.SuspendLayout()

      For i As Integer = 0 To _Sections.Count - 1

        ' Passes Recursiv through to each top-level section's UnLoadData.
        _Sections(i).UnLoadData(Recursiv)

      Next

    Finally

      Me.ResumeLayout()

    End Try

  End Sub

  Public Sub LoadSection(ByVal Name As String)

    ' Looks the section up by exact, case-sensitive name; an unknown name gives Nothing, which the
    ' overload below ignores.
    LoadSection(_Sections.Find(Name, StringComparison.Ordinal))

  End Sub

  Public Sub LoadSection(ByVal Section As Section)

    With Section

      If Section IsNot Nothing Then

        Section.LoadData(True)

      End If

    End With

  End Sub

  Public Sub LoadExpandedSections(Optional ByVal recursive As Boolean = False)

    For i As Integer = 0 To _Sections.Count - 1

      With _Sections(i)

        ' For each expanded top-level section, a loaded one is cleared and marked unloaded when
        ' recursive is set and an unloaded one loads its data; collapsed sections, and loaded ones
        ' without recursive, are left alone. The filter is reapplied at the end.
        If .IsExpanded = True Then

          Select Case True

            Case .IsLoaded AndAlso recursive

              .Clear()
              .IsLoaded = False

            Case Not .IsLoaded

              .LoadData(False)

          End Select

        End If

      End With

    Next

    Me.Filter()

  End Sub

  Public Sub UnloadSection(ByVal Name As String)

    UnloadSection(_Sections.Find(Name, StringComparison.Ordinal))

  End Sub

  Public Sub UnloadSection(ByVal Section As Section)

    With Section

      If Section IsNot Nothing Then

        ' Unloads only this section, with UnLoadData(False); a Nothing section is ignored.
        Section.UnLoadData(False)

      End If

    End With

  End Sub

#Region "Save Expansionstates..."

#Region "Functions...： Save und Set"

  ''' <summary>
  ''' Returns a string representing state information about the grid contents.
  ''' </summary>
  ''' <returns>String</returns>
  ''' <remarks>
  ''' <para>This can be used to save the state of the grid, and then later be restored
  ''' via a call to SetExpansionState.</para>
  ''' <para>This information does not currently include the contents of text-boxes in-place.</para>
  ''' <para>This function collects current row and column indexes,
  ''' as well as expansion status for all sections and their sub-sections.</para>
  ''' <para>This function does not consider visibility status of rows or sections.</para>
  ''' </remarks>
  Public Function GetExpansionState() As String

    ' The string holds the first displayed row, ':' and the current cell as column,row, then one
    ' ';' entry per section as path:flag, parents before children. Path is the dot-joined index
    ' chain and flag is CInt of IsExpanded, -1 for True and 0 for False. Example: first row 4,
    ' current cell (1, 6), section 0 expanded with one collapsed child and section 1 collapsed
    ' gives 4:1,6;0:-1;0.0:0;1:0.
    Dim sb As New System.Text.StringBuilder()

    'First, add the first visible row index, the column and row index of the current cell.
    sb.Append(Me.FirstDisplayedScrollingRowIndex.ToString() & _
                ":" & _
                Me.CurrentCellAddress.X & _
                "," & _
                Me.CurrentCellAddress.Y)

    'then walk through all the sections,
    'adding the expansion state for each as the offset symbol followed by an encoding
    'of the expansion status, plus expansion status for all of its subsections.
    For i As Integer = 0 To _Sections.Count - 1

      sb.Append(";" & ExpansionStateForSection(i.ToString(), _Sections(i)))

    Next

    Return sb.ToString()

  End Function

  Private Function ExpansionStateForSection(ByVal offset As String, _
                                      ByVal section As Section) _
                                      As String

    Dim sb As New System.Text.StringBuilder()

    ' Each piece is appended with a leading ';' and the first character is cut off at the end, so
    ' the result carries no leading separator and the caller adds its own; sub-sections are
    ' visited depth-first.
    sb.Append(";" & offset & ":" & CInt(section.IsExpanded))

    Dim col As SectionCollection = section.Sections

    For i As Integer = 0 To col.Count - 1

      sb.Append(";" & ExpansionStateForSection(offset & "." & i.ToString(), col(i)))

    Next

    col = Nothing

    Return sb.ToString(1, sb.Length - 1)

  End Function

  ''' <summary>
  ''' Sets state information about the grid contents.
  ''' </summary>
  ''' <param name="State">Encoded expansion state.</param>
  ''' <remarks>
  ''' <para>The state information is obtained from an encoded string
  ''' via a call to GetExpansionState.</para>
  ''' <para>This information does not currently include the contents of text-boxes in-place.</para>
  ''' <para>This function applies the expansion state for all grammar sections described within the state information given, reapplying the expansion to sub-sections according to the state information given.</para>
  ''' </remarks>
  Public Sub SetExpansionState(ByVal State As String)

    ' A first part without a valid column,row pair ends the call with no change, through the outer
    ' Catch, while a malformed or out-of-range section entry is skipped on its own. Entries apply
    ' in string order, so a parent is expanded before its children, and the current cell and
    ' scroll position are restored only after all expansion, since expanding and collapsing change
    ' which rows exist.
    If String.IsNullOrEmpty(State) Then Return

    Try

      Dim sa As String() = State.Split(";")
      Dim sb As String() = sa(0).Split(":")
      Dim startRowOffset As Integer

      If Integer.TryParse(sb(0), startRowOffset) = False Then startRowOffset = -1
      Dim sc As String() = sb(1).Split(",")
      Dim cellAddr As New Point(CInt(sc(0)), CInt(sc(1)))
      Dim b As Boolean = True
      Dim section As Section

      For i As Integer = 1 To sa.GetUpperBound(0)

        Try

          sb = sa(i).Split(":")
          sc = sb(0).Split(".")

          ' Each entry walks its path from the top-level index down through Sections; an index
          ' past the end clears b and skips the entry.
          Dim n As Integer = CInt(sc(0))

          If n > (-1) Then
            If n < _Sections.Count Then

              section = _Sections(n)

              For j As Integer = 1 To sc.GetUpperBound(0)

                b = True
                n = CInt(sc(j))

                If n < (-1) Then

                  b = False
                  Exit For

                End If

                If n >= section.Sections.Count Then

                  b = False
                  Exit For

                End If

                section = section.Sections(n)

              Next

              If b Then
                ' Any non-zero flag, such as -1, expands; 0 collapses.
                If CInt(sb(1)) Then
                  section.Expand(True)
                Else
                  section.Collapse(True)
                End If
              End If

            End If
          End If

        Catch ex As Exception
        End Try

      Next

      ' The cell is restored only for non-negative coordinates; an index past the rebuilt rows
      ' throws into the outer Catch, which also skips the scroll restore.
      If cellAddr.X > (-1) Then
        If cellAddr.Y > (-1) Then

          Me.CurrentCell = Me.Rows(cellAddr.Y).Cells(cellAddr.X)

        End If
      End If

      If startRowOffset > (-1) Then
        If startRowOffset < Me.RowCount Then

          Me.FirstDisplayedScrollingRowIndex = startRowOffset

        End If
      End If

    Catch ex As Exception
    End Try

  End Sub

#End Region

#End Region

#Region "Event Methods"

  Friend Sub OnBeforeExpand(ByVal e As DataGridSectionEventArgs)

    ' Before-notifications raise the generic BeforeSectionAction first and then the specific
    ' event; after-notifications raise the specific event first and AfterSectionAction last, so
    ' generic handlers bracket specific ones. Every RaiseEvent of this class sits in these Friend
    ' methods.
    RaiseEvent BeforeSectionAction(Me, e)

    RaiseEvent BeforeExpand(Me, e)

  End Sub

  Friend Sub OnAfterExpand(ByVal e As DataGridSectionEventArgs)

    RaiseEvent AfterExpand(Me, e)

    RaiseEvent AfterSectionAction(Me, e)

  End Sub

  Friend Sub OnBeforeCollapse(ByVal e As DataGridSectionEventArgs)

    RaiseEvent BeforeSectionAction(Me, e)

    RaiseEvent BeforeCollapse(Me, e)

  End Sub

  Friend Sub OnAfterCollapse(ByVal e As DataGridSectionEventArgs)

    RaiseEvent AfterCollapse(Me, e)

    RaiseEvent AfterSectionAction(Me, e)

  End Sub

  Friend Sub OnSectionVisibleChanging(ByVal e As DataGridSectionEventArgs)

    RaiseEvent BeforeSectionAction(Me, e)

    RaiseEvent SectionVisibleChanging(Me, e)

  End Sub

  Friend Sub OnSectionVisibleChanged(ByVal e As DataGridSectionEventArgs)

    RaiseEvent SectionVisibleChanged(Me, e)

    RaiseEvent AfterSectionAction(Me, e)

  End Sub

  Friend Sub OnLoadSectionData(ByVal e As DataGridSectionEventArgs)

    ' Loading and unloading data raise only their own event, not the section-action pair.
    RaiseEvent LoadSectionData(Me, e)

  End Sub

  Friend Sub OnUnLoadSectionData(ByVal e As DataGridSectionEventArgs)

    RaiseEvent UnloadSectionData(Me, e)

  End Sub

#End Region

  Public Sub InitDefaults() Implements Initable.InitDefaults

    ' Snapshots the four current property values; ResetProperties restores them, and
    ' LoadProperties passes them as defaults to KeyExt.
    _InitToggleFullRowClick = _ToggleFullRowClick
    _InitHotTracking = _HotTracking
    _InitShowFocusedRow = _ShowFocusedRow
    _InitSaveState = _SaveState

  End Sub

  Public Shadows Property Name As String
    Get
      Return MyBase.Name
    End Get
    Set(value As String)
      MyBase.Name = value
    End Set
  End Property

  Public Sub ResetProperties() Implements Initable.ResetProperties

    _ToggleFullRowClick = _InitToggleFullRowClick
    _HotTracking = _InitHotTracking
    _ShowFocusedRow = _InitShowFocusedRow
    _SaveState = _InitSaveState

  End Sub

  Public ReadOnly Property SourceType As System.Type Implements Initable.SourceType
    Get
      Return Me.GetType
    End Get
  End Property

  ''' <summary>
  ''' These initializers run after the backing fields declared earlier in the class, so before any
  ''' InitDefaults call they hold the declared defaults: False, True, True and None.
  ''' </summary>
  Private _InitToggleFullRowClick As Boolean = _ToggleFullRowClick
  Private _InitHotTracking As Boolean = _HotTracking
  Private _InitShowFocusedRow As Boolean = _ShowFocusedRow
  Private _InitSaveState As InitSaveState = _SaveState

  Public Property DoInit As Boolean = False Implements Initable.DoInit

  ''' <summary>
  ''' Bit flags: Expansion 1, Visible 2 and FirstRow 4 combine with Or; All = 65535 sets every bit,
  ''' so it includes all three.
  ''' </summary>
  Public Enum InitSaveState

    None = 0
    Expansion = 1
    Visible = 2
    Expansion_Visible = Expansion Or Visible
    FirstRow = 4
    Expansion_FirstRow = Expansion Or FirstRow
    Visible_FirstRow = Visible Or FirstRow
    Expansion_Visible_FirstRow = Expansion Or Visible Or FirstRow
    All = 65535

  End Enum

  Public Sub LoadProperties(Sect As INI.Section) Implements Initable.LoadProperties

    If Sect Is Nothing Then Return

    ' The four properties are read first; then, for each SaveState bit present, stored state is
    ' reapplied under suspended layout.
    _ToggleFullRowClick = Sect.KeyExt(Me.Name & "", _InitToggleFullRowClick)
    _HotTracking = Sect.KeyExt(Me.Name & "", _InitHotTracking)
    _ShowFocusedRow = Sect.KeyExt(Me.Name & "", _InitShowFocusedRow)
    _SaveState = Sect.KeyExt(Me.Name & "", CInt(_InitSaveState))

    ' Zero or negative SaveState means only the properties are loaded.
    If _SaveState <= 0 Then Return

    Try

      Me.SuspendLayout()

      ' And and AndAlso share precedence and group left to right, so this tests the Expansion bit
      ' first, then the key's existence.
      If _SaveState And InitSaveState.Expansion AndAlso _
         Sect.KeyExists(Me.Name & "") Then

        Dim s As String = Sect.KeyExt(Me.Name & "")
        Dim sa As String

        If Not String.IsNullOrEmpty(s) Then
          sa = s
          Dim sb As String() = sa.Split(",")
          Dim nm As Integer = sb.GetUpperBound(0) 'Expansion states

          ' Stored lists are indexed like _Sections: entries past the section count are dropped,
          ' and each bad entry is skipped on its own by the inner Try.
          If nm > _Sections.Count - 1 Then

            nm = _Sections.Count - 1

          End If

          For n As Integer = 0 To nm
            Try
              If CInt(sb(n)) Then
                _Sections(n).Expand(True)
              Else
                _Sections(n).Collapse(True)
              End If
            Catch ex As Exception
            End Try
          Next
        End If
      End If

      If _SaveState And InitSaveState.Visible AndAlso _
         Sect.KeyExists(Me.Name & "") Then

        Dim s As String = Sect.KeyExt(Me.Name & "")
        Dim sa As String

        If Not String.IsNullOrEmpty(s) Then

          sa = s
          Dim sb As String() = sa.Split(",")
          Dim nm As Integer = sb.GetUpperBound(0)

          If nm > _Sections.Count - 1 Then

            nm = _Sections.Count - 1

          End If

          For n As Integer = 0 To nm

            Try

              _Sections(n).Visible = CInt(sb(n))

            Catch ex As Exception
            End Try

          Next

        End If

      End If

      If _SaveState And InitSaveState.FirstRow AndAlso _
        Sect.KeyExists(Me.Name & "") Then

        Try

          ' A stored first row is clamped to at least 0; if that row is hidden, the next visible
          ' row is used, else the previous one.
          Dim n As Integer = Math.Max(Sect.KeyExt(Me.Name & "", Me.FirstDisplayedScrollingRowIndex), 0)
          Dim m As Integer

          If n < RowCount Then

            If Rows(n).Visible Then

              Me.FirstDisplayedScrollingRowIndex = n

            Else

              m = NextVisibleRow(n)

              If m > (-1) Then

                Me.FirstDisplayedScrollingRowIndex = m

                ' Returning here still runs the Finally below, which resumes layout.
                Return

              End If

              m = PreviousVisibleRow(n)

              If m > (-1) Then

                Me.FirstDisplayedScrollingRowIndex = m

              End If

            End If

          End If

        Catch ex As Exception
        End Try

      End If

    Finally

      Me.ResumeLayout()

    End Try

  End Sub

  Public Sub SaveProperties(Sect As INI.Section) Implements Initable.SaveProperties

    If Sect Is Nothing Then Return

    With Sect

      ' The four properties are written first; a positive SaveState then adds the states its bits
      ' select, as comma lists of CInt values (-1 for True, 0 for False) and the first displayed
      ' row.
      .Key(Me.Name & "") = _ToggleFullRowClick
      .Key(Me.Name & "") = _HotTracking
      .Key(Me.Name & "") = _ShowFocusedRow
      .Key(Me.Name & "") = CInt(_SaveState)

      Select Case _SaveState

        Case Is <= 0

          Return

      End Select

      ' One slot per top-level section, reused by both loops, so the visibility loop overwrites
      ' the expansion values after they have been written.
      Dim sta(_Sections.Count - 1) As String

      If _SaveState And InitSaveState.Expansion Then
        For i As Integer = 0 To _Sections.Count - 1

          sta(i) = CInt(_Sections(i).IsExpanded)

        Next

        .Key(Me.Name & "") = String.Join(",", sta)

      End If

      If _SaveState And InitSaveState.Visible Then
        For i As Integer = 0 To _Sections.Count - 1

          sta(i) = CInt(_Sections(i).Visible)

        Next

        .Key(Me.Name & "" & "") = String.Join(",", sta)

      End If

      If _SaveState And InitSaveState.FirstRow Then

        .Key(Me.Name & "") = Me.FirstDisplayedScrollingRowIndex

      End If

    End With

  End Sub

#Region "Images"

  Protected Shared Function GetImageListPlus() As Image

    ' Decodes the embedded byte array with Image.FromStream; each image function is called once,
    ' through the shared readonly fields at the top, and the other three work the same way.
    Dim Bytes As Byte() = {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13, 73, 72, 68, 82,
      0, 0, 0, 9, 0, 0, 0, 9, 8, 2, 0, 0, 0, 111, 243, 145,
      71, 0, 0, 0, 9, 112, 72, 89, 115, 0, 0, 46, 35, 0, 0, 46,
      35, 1, 120, 165, 63, 118, 0, 0, 0, 107, 73, 68, 65, 84, 8, 153,
      99, 220, 181, 123, 207, 245, 107, 87, 25, 48, 128, 166, 150, 54, 195, 196,
      137, 19, 255, 96, 3, 19, 39, 78, 100, 66, 86, 171, 235, 86, 134, 204,
      101, 97, 96, 96, 248, 247, 255, 63, 156, 143, 204, 102, 129, 80, 129, 25,
      107, 24, 24, 24, 148, 20, 77, 33, 140, 245, 51, 66, 160, 114, 159, 63,
      125, 92, 212, 229, 202, 192, 192, 96, 19, 218, 118, 100, 117, 21, 68, 4,
      42, 247, 237, 219, 119, 184, 57, 200, 108, 20, 183, 236, 90, 88, 136, 204,
      101, 196, 227, 63, 0, 187, 33, 63, 248, 253, 214, 220, 102, 0, 0, 0,
      0, 73, 69, 78, 68, 174, 66, 96, 130}

    Using ms As New IO.MemoryStream(Bytes)

      Try

        Return Image.FromStream(ms)

      Finally

        ms.Close()
        Bytes = Nothing

      End Try

    End Using

  End Function

  Protected Shared Function GetImageListMinus() As Image

    ' Drawn 9x9 before the text of an expanded section; the function above supplies the glyph for
    ' a collapsed one.
    Dim Bytes As Byte() = {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13, 73, 72, 68, 82,
      0, 0, 0, 9, 0, 0, 0, 9, 8, 2, 0, 0, 0, 111, 243, 145,
      71, 0, 0, 0, 9, 112, 72, 89, 115, 0, 0, 46, 35, 0, 0, 46,
      35, 1, 120, 165, 63, 118, 0, 0, 0, 71, 73, 68, 65, 84, 8, 153,
      99, 220, 181, 123, 207, 245, 107, 87, 25, 48, 128, 166, 150, 54, 203, 245,
      107, 87, 51, 179, 178, 48, 229, 166, 79, 155, 198, 132, 41, 10, 7, 248,
      228, 88, 24, 24, 24, 62, 127, 250, 24, 87, 182, 27, 89, 116, 81, 151,
      43, 84, 14, 206, 193, 162, 239, 219, 183, 239, 36, 219, 199, 136, 199, 127,
      0, 137, 95, 26, 39, 68, 191, 213, 184, 0, 0, 0, 0, 73, 69, 78,
      68, 174, 66, 96, 130}

    Using ms As New IO.MemoryStream(Bytes)

      Try

        Return Image.FromStream(ms)

      Finally

        ms.Close()
        Bytes = Nothing

      End Try

    End Using

  End Function

  Protected Shared Function GetImageCollapse() As Image

    ' Drawn 12x12 as the collapse-all button, 13 pixels left of the expand-all button on an
    ' expanded section with sub-sections.
    Dim Bytes As Byte() = {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13, 73, 72, 68, 82,
      0, 0, 0, 12, 0, 0, 0, 12, 8, 2, 0, 0, 1, 174, 16, 251,
      38, 0, 0, 0, 9, 112, 72, 89, 115, 0, 0, 46, 35, 0, 0, 46,
      35, 1, 120, 165, 63, 118, 0, 0, 1, 120, 73, 68, 65, 84, 120, 156,
      77, 144, 205, 75, 2, 97, 16, 198, 71, 161, 192, 78, 253, 43, 93, 5,
      191, 138, 14, 29, 74, 162, 110, 25, 82, 72, 167, 110, 70, 148, 29, 130,
      32, 178, 67, 27, 5, 86, 235, 7, 234, 154, 166, 7, 93, 44, 203, 96,
      23, 66, 189, 8, 122, 200, 32, 36, 169, 132, 36, 244, 109, 213, 85, 12,
      75, 178, 182, 125, 115, 9, 135, 31, 204, 48, 60, 60, 207, 48, 16, 12,
      134, 100, 119, 50, 240, 159, 122, 8, 185, 28, 88, 150, 133, 141, 253, 4,
      144, 36, 41, 8, 93, 32, 1, 111, 244, 215, 122, 44, 169, 86, 223, 70,
      118, 213, 120, 183, 188, 25, 223, 209, 105, 177, 222, 235, 113, 251, 163, 185,
      100, 166, 164, 177, 170, 193, 6, 24, 138, 242, 113, 168, 194, 215, 185, 212,
      248, 20, 63, 56, 44, 130, 221, 16, 42, 119, 218, 205, 3, 165, 50, 0,
      224, 7, 0, 134, 97, 146, 137, 155, 108, 44, 11, 121, 16, 205, 177, 63,
      170, 127, 76, 154, 142, 218, 229, 142, 100, 36, 242, 217, 110, 89, 172, 190,
      218, 51, 135, 83, 123, 32, 132, 30, 159, 138, 247, 149, 202, 59, 200, 36,
      251, 220, 3, 55, 54, 231, 120, 109, 181, 247, 0, 196, 163, 240, 93, 181,
      106, 53, 72, 167, 11, 8, 245, 226, 112, 162, 203, 229, 18, 254, 138, 112,
      94, 226, 214, 20, 84, 110, 21, 100, 1, 210, 125, 120, 189, 238, 66, 17,
      29, 186, 147, 19, 11, 182, 80, 44, 95, 43, 213, 181, 22, 53, 152, 1,
      86, 250, 240, 7, 206, 104, 154, 62, 143, 70, 227, 87, 177, 72, 132, 102,
      46, 82, 107, 150, 25, 227, 44, 152, 230, 7, 76, 6, 9, 41, 174, 251,
      253, 181, 184, 122, 34, 14, 13, 225, 135, 212, 141, 38, 196, 127, 14, 41,
      88, 133, 132, 40, 114, 182, 154, 141, 204, 109, 97, 122, 137, 224, 249, 198,
      11, 207, 109, 105, 52, 219, 0, 253, 64, 56, 28, 177, 219, 237, 14, 135,
      131, 162, 60, 226, 39, 125, 52, 125, 76, 16, 102, 131, 97, 221, 104, 252,
      231, 23, 241, 81, 222, 59, 38, 32, 152, 52, 0, 0, 0, 0, 73, 69,
      78, 68, 174, 66, 96, 130}

    Using ms As New IO.MemoryStream(Bytes)

      Try

        Return Image.FromStream(ms)

      Finally

        ms.Close()
        Bytes = Nothing

      End Try

    End Using

  End Function

  Protected Shared Function GetImageExpand() As Image

    ' Drawn 12x12 as the expand-all button at the right end of an expanded section header with
    ' sub-sections.
    Dim Bytes As Byte() = {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13, 73, 72, 68, 82,
      0, 0, 0, 12, 0, 0, 0, 12, 8, 2, 0, 0, 1, 174, 16, 251,
      38, 0, 0, 0, 9, 112, 72, 89, 115, 0, 0, 46, 35, 0, 0, 46,
      35, 1, 120, 165, 63, 118, 0, 0, 0, 231, 73, 68, 65, 84, 120, 156,
      99, 152, 51, 119, 46, 227, 21, 70, 134, 255, 96, 192, 176, 105, 243, 38,
      16, 147, 161, 191, 191, 31, 68, 245, 50, 0, 69, 54, 187, 173, 119, 131,
      40, 249, 107, 82, 105, 2, 18, 251, 15, 3, 12, 83, 167, 76, 90, 178,
      233, 202, 170, 29, 55, 141, 42, 12, 25, 38, 51, 128, 208, 253, 251, 247,
      207, 156, 57, 115, 234, 244, 169, 87, 15, 95, 157, 189, 117, 22, 136, 16,
      234, 17, 26, 129, 198, 110, 220, 188, 249, 206, 202, 187, 12, 119, 25, 128,
      134, 131, 204, 255, 252, 227, 255, 134, 61, 55, 255, 127, 252, 207, 48, 145,
      1, 106, 22, 88, 237, 159, 255, 239, 254, 51, 244, 49, 128, 44, 6, 162,
      51, 96, 240, 226, 194, 243, 179, 55, 207, 226, 54, 30, 139, 208, 132, 9,
      19, 208, 132, 244, 39, 233, 51, 92, 97, 96, 56, 139, 132, 166, 79, 155,
      250, 224, 201, 251, 174, 25, 7, 166, 46, 58, 58, 113, 193, 241, 255, 239,
      254, 153, 230, 26, 51, 228, 50, 48, 228, 35, 161, 254, 137, 19, 151, 46,
      93, 186, 124, 249, 138, 101, 64, 180, 108, 249, 229, 5, 151, 165, 59, 100,
      24, 122, 128, 18, 72, 8, 211, 5, 68, 57, 19, 139, 162, 71, 68, 0,
      0, 131, 166, 58, 70, 114, 193, 209, 39, 0, 0, 0, 0, 73, 69, 78,
      68, 174, 66, 96, 130}

    Using ms As New IO.MemoryStream(Bytes)

      Try

        Return Image.FromStream(ms)

      Finally

        ms.Close()
        Bytes = Nothing

      End Try

    End Using

  End Function

#End Region

End Class
End Namespace
