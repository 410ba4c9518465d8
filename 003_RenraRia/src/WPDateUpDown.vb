' A date entry box built on UpDownBase that shows day, month and year as text in the inner TextBox
' and keeps the parsed value in _Date, with ZeroDate meaning no date. Keys, clipboard commands and
' mouse clicks move the caret between fixed segment offsets (day at 0, month at 3, year at 6), and
' the up/down buttons step whichever segment holds the caret. TextBox_TextChanged only reformats
' typed text. ParseText turns the text into _Date later, when _KeyPress is set and a button,
' click, leave or Value read comes next. _Intern is raised around the control's own text writes so
' TextChanged skips them. Edits that reach TextChanged or a button step end in SetDataChanged,
' which marks the control dirty and recolors or bolds it, while the Value setter clears Dirty
' again.
Partial Public Class WPDateUpDown
    Inherits UpDownBase

    ''' <summary>
    ''' Date.MinValue doubles as the "no date" marker: empty text parses to it, and setting Value to
    ''' it clears the text.
    ''' </summary>
    Public Shared ZeroDate As Date = Date.MinValue

    Protected DateFormat As String = ""
    ''' <summary>
    ''' Pivot for two-digit years in ParseText, set once in the constructor.
    ''' </summary>
    Protected YearBound As Integer
    Protected _Date As Date = ZeroDate
    Protected WithEvents _TextBox As TextBox
    ''' <summary>
    ''' Segment the last button step worked on, taken from the caret position before the step.
    ''' </summary>
    Protected _ActiveType As DateSegment = DateSegment.Day
    Protected _bButtonChange As Boolean = False
    Protected WithEvents _Buttons As Control
    Public Event YearChanged(ByVal sender As Control, ByVal yearx As Integer)
    Public Event CursorOverFlow(ByVal sender As Control, ByVal xBound As Boolean)
    Public Event DataChanged(sender As Control)
    Public Event DataChanging(sender As Control)
    Public Event AbortEdit(ByVal sender As Control)
    ''' <summary>
    ''' Set after every handled key and after a paste, meaning the text may differ from _Date; each
    ''' consumer clears it first and then calls ParseText, so the parse runs once.
    ''' </summary>
    Private _KeyPress As Boolean = False
    ''' <summary>
    ''' True while the control writes _TextBox.Text itself; TextBox_TextChanged returns at once
    ''' then, so there is no reformatting, recursion or dirty marking.
    ''' </summary>
    Private _Intern As Boolean = False
    ''' <summary>
    ''' Caret saved when the inner TextBox loses focus and restored by TextBox_Enter.
    ''' </summary>
    Private _TextBox_SelStart As Integer = 0
    Private _Dirty As Boolean = False
    Private _ViewType As View = View.DDMMYYYY
    Private Property _ChangedColor As Color
    Private Property _BaseColor As Color
    Private Property _ChangeColorOnDataChanged As Boolean
    Private _ChangeTextToBoldOnDataChanged As Boolean
    ''' <summary>
    ''' _FontDefault and _FontBold are only filled while ChangeTextToBoldOnDataChanged is on.
    ''' </summary>
    Private _FontDefault As Font
    Private _FontBold As Font

    Public Sub New()
        ' Nothing for a Date is Date.MinValue, so there is no lower bound by default.
        MinDate = Nothing
        MaxDate = Date.MaxValue
        CursorBoundsLeftOverFlow = False
        CursorBoundsRightOverFlow = False
        _ChangedColor = Color.Red
        _BaseColor = ForeColor
        _ChangeColorOnDataChanged = True
        _ChangeTextToBoldOnDataChanged = False
        _FontDefault = Nothing
        _FontBold = Nothing

        Dim ctrl As Control

        ' UpDownBase creates its own child controls. The TextBox becomes _TextBox and any other
        ' child becomes _Buttons. WithEvents then hooks the Handles clauses below to them.
        For Each ctrl In Controls
            Select Case True
                Case TypeOf ctrl Is TextBox
                    _TextBox = ctrl
                Case Else
                    _Buttons = ctrl
            End Select
        Next

        ' Assigning ViewType fills DateFormat, which every later ToString(DateFormat) and the
        ' KeyPress length check need.
        ViewType = View.DDMMYYYY
        ' For a current year ending in 24 this gives 24 - 50 = -26, a negative bound that
        ' ParseText handles in its own branch.
        YearBound = Now.Year Mod 100 - 50

    End Sub

    Protected Overrides Sub OnEnter(e As System.EventArgs)
        ' Only a filled box gets its day segment preselected on entry; an empty box keeps the
        ' caret as it is.
        Select Case _Date
            Case ZeroDate
            Case Else
                _TextBox.SelectionStart = 0
                _TextBox.SelectionLength = 2
        End Select
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnLeave(e As System.EventArgs)
        ' Pending typed text is parsed before leaving, so _Date is current when the text is
        ' rewritten below.
        If (_KeyPress = True) Then
            _KeyPress = False
            Call ParseText()
        End If

        Try
            ' The canonical rewrite runs under _Intern so it neither reformats nor marks the
            ' control dirty, and the previously active segment is selected again.
            _Intern = True
            Dim _TextBoxtype As DateSegment = GetActiveSegment()

            Select Case _Date
                Case ZeroDate
                    _TextBox.Text = ""
                Case Else
                    _TextBox.Text = _Date.ToString(DateFormat)
            End Select
            Call SelectSegment(_TextBoxtype)

        Finally
            _Intern = False
        End Try

        MyBase.OnLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal argsMouseEvent As System.Windows.Forms.MouseEventArgs)
        If (_KeyPress = True) Then
            _KeyPress = False
            Call ParseText()
        End If
        ' The mouse position is in this control's coordinates, so it goes through screen
        ' coordinates into TextBox coordinates before the hit test.
        Dim point As Point = _TextBox.PointToClient(Me.PointToScreen(argsMouseEvent.Location))
        If _TextBox.DisplayRectangle.Contains(point) Then
            Dim clickedCharIndex As Integer = _TextBox.GetCharIndexFromPosition(point)
            ' A hit on a character widens the selection to the whole segment holding that
            ' character; clicks elsewhere go to UpDownBase as usual.
            If clickedCharIndex > -1 Then
                _TextBox.SelectionStart = clickedCharIndex
                Call SelectSegment(GetActiveSegment)
            Else
                MyBase.OnMouseDown(argsMouseEvent)
            End If
        Else
            MyBase.OnMouseDown(argsMouseEvent)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OnMouseDown so the selection is snapped to a segment again when the button is
    ''' released.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal argsMouseEvent As System.Windows.Forms.MouseEventArgs)
        If (_KeyPress = True) Then
            _KeyPress = False
            Call ParseText()
        End If
        Dim point As Point = _TextBox.PointToClient(Me.PointToScreen(argsMouseEvent.Location))
        If _TextBox.DisplayRectangle.Contains(point) Then
            Dim clickedCharIndex As Integer = _TextBox.GetCharIndexFromPosition(point)
            If clickedCharIndex > -1 Then
                _TextBox.SelectionStart = clickedCharIndex
                Call SelectSegment(GetActiveSegment)
            Else
                MyBase.OnMouseUp(argsMouseEvent)
            End If
        Else
            MyBase.OnMouseUp(argsMouseEvent)
        End If
    End Sub

    ''' <summary>
    ''' Shifts the date by whole days without the MinDate/MaxDate clamping that the button steps
    ''' apply. The text write runs under _Intern, so Dirty and the data events stay untouched.
    ''' </summary>
    Public Sub AddDays(ByVal Days As Integer)
        If (_KeyPress = True) Then
            _KeyPress = False
            Call ParseText()
        End If
        Try
            _Intern = True
            Try
                ' A shift past the Date range throws, and _Date keeps its old value.
                _Date = _Date.AddDays(Days)
            Catch eol As System.ArgumentOutOfRangeException
            End Try
            Dim _TextBoxtype As DateSegment = GetActiveSegment()
            _TextBox.SuspendLayout()
            _TextBox.Text = _Date.ToString(DateFormat)
            SelectSegment(_TextBoxtype)
        Finally
            _Intern = False
            _TextBox.ResumeLayout()
        End Try
    End Sub

    Public Overrides Sub DownButton()
        If (_KeyPress = True) Then
            _KeyPress = False
            Call ParseText()
        End If

        ' The caret decides the segment: positions 0-2 step the day, 3-5 the month, and anything
        ' beyond steps the year.
        _ActiveType = GetActiveSegment()

        _bButtonChange = True
        Dim Yx As Integer = _Date.Year
        Try
            Select Case _ActiveType
                ' AddMonths and AddYears pull the day back to the last valid one, e.g. stepping
                ' back a month from the 31st of March gives the last day of February.
                Case DateSegment.Day : _Date = _Date.AddDays(-1)
                Case DateSegment.Month : _Date = _Date.AddMonths(-1)
                Case DateSegment.Year : _Date = _Date.AddYears(-1)
            End Select
        Catch eol As System.ArgumentOutOfRangeException
        End Try
        ' The stepped value is clamped to MinDate; an overflow caught above leaves _Date unchanged
        ' before this check.
        If _Date < _MinDate Then _Date = _MinDate
        ' YearChanged always passes -1, in both step directions, not the new year.
        If Yx <> _Date.Year Then
            RaiseEvent YearChanged(Me, -1)
        End If

        Try
            _TextBox.SuspendLayout()
            _Intern = True
            _TextBox.Text = _Date.ToString(DateFormat)
            SelectSegment(_ActiveType)
        Finally
            _Intern = False
            _TextBox.ResumeLayout()
        End Try

        ' Runs even when clamping left the date unchanged, so DataChanging fires on every step.
        SetDataChanged()
    End Sub

    ''' <summary>
    ''' Same flow as DownButton with +1 steps and clamping to MaxDate instead of MinDate.
    ''' </summary>
    Public Overrides Sub UpButton()
        If (_KeyPress = True) Then
            _KeyPress = False
            Call ParseText()
        End If

        _bButtonChange = True
        _ActiveType = GetActiveSegment()
        Dim Yx As Integer = _Date.Year
        Try
            Select Case _ActiveType
                Case DateSegment.Day : _Date = _Date.AddDays(1)
                Case DateSegment.Month : _Date = _Date.AddMonths(1)
                Case DateSegment.Year : _Date = _Date.AddYears(1)
            End Select
        Catch eol As System.ArgumentOutOfRangeException
        End Try
        If _Date > _MaxDate Then _Date = _MaxDate
        If Yx <> _Date.Year Then
            RaiseEvent YearChanged(Me, -1)
        End If
        Try
            _TextBox.SuspendLayout()
            _Intern = True
            _TextBox.Text = _Date.ToString(DateFormat)
            SelectSegment(_ActiveType)
        Finally
            _Intern = False
            _TextBox.ResumeLayout()
        End Try

        SetDataChanged()
    End Sub

    ''' <summary>
    ''' Override of UpDownBase's refresh hook. The write goes through Text without _Intern, so
    ''' TextBox_TextChanged reformats it and marks the control dirty.
    ''' </summary>
    Protected Overloads Overrides Sub UpdateEditText()
        Text = _Date.ToString(DateFormat)
    End Sub

    <System.ComponentModel.DefaultValue(GetType(String), "")> _
    <System.ComponentModel.Category("Data")> _
    Public Overrides Property Text() As String
        Get
            ' Text is the inner TextBox text directly. A set is not guarded by _Intern and so
            ' passes through TextBox_TextChanged.
            Return _TextBox.Text
        End Get
        Set(ByVal value As String)
            _TextBox.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The offsets assume two-digit day and month fields, each followed by one separator, so the
    ''' year always starts at 6.
    ''' </summary>
    Private Sub SelectSegment(ByVal Type As DateSegment)
        Select Case Type
            Case DateSegment.Day : _TextBox.SelectionStart = 0
            Case DateSegment.Month : _TextBox.SelectionStart = 3
            Case DateSegment.Year : _TextBox.SelectionStart = 6
        End Select
        Select Case Type
            Case DateSegment.Year
                _TextBox.SelectionLength = 4
            Case Else
                _TextBox.SelectionLength = 2
        End Select
    End Sub

    ''' <summary>
    ''' Selects from the caret up to the next '.', or to the end of the text if no '.' follows. With
    ''' the caret at 3 and the next '.' at 5, the length is 2.
    ''' </summary>
    Private Sub SelectToSeparator()
        Dim textValue As String = _TextBox.Text
        Dim index As Integer = textValue.IndexOf("."c, _TextBox.SelectionStart)
        Select Case index
            Case -1
                index = textValue.Length
            Case Else
        End Select
        _TextBox.SelectionLength = index - _TextBox.SelectionStart
    End Sub

    Private Function GetActiveSegment() As DateSegment
        Select Case _TextBox.SelectionStart
            ' Position 2 is the caret just after the day digits, so it still counts as the day; 5
            ' does the same for the month.
            Case 0, 1, 2 : Return DateSegment.Day
            Case 3, 4, 5 : Return DateSegment.Month
            Case Else : Return DateSegment.Year
        End Select
    End Function

    Private Sub TextBox_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles _TextBox.Enter
        ' Drops the pending-parse flag without parsing, so text typed before focus moved to the
        ' buttons and back is not parsed by this path.
        _KeyPress = False

        Select Case _Date
            Case ZeroDate
                _TextBox.Text = ""
            Case Else
                ' With a date present, the caret saved in TextBox_Leave is restored and widened to
                ' its segment.
                _TextBox.SelectionStart = _TextBox_SelStart
                SelectSegment(GetActiveSegment)
        End Select
    End Sub

    Public Sub Delete()
        Dim _TextBoxtype As DateSegment
        Dim value As Boolean
        value = True
        ' Select Case True runs the first case whose condition is True, so the cases below are
        ' tried in order.
        Select Case value
            Case CBool(_TextBox.TextLength = 0)
                Exit Sub
            ' With no selection, the segment at the caret is replaced: the year gets the current
            ' year (four digits in DDMMYYYY, its last two otherwise), and day and month get a
            ' fixed qi.gdo string. The caret then moves on to the next segment.
            Case CBool(_TextBox.SelectionLength = 0)
                _TextBoxtype = GetActiveSegment()
                SelectSegment(_TextBoxtype)
                Select Case _TextBoxtype
                    Case DateSegment.Year
                        If ViewType = View.DDMMYYYY Then
                            _TextBox.SelectedText = Now.Year.ToString()

                        Else
                            _TextBox.SelectedText = Now.Year.ToString.Substring(2, 2)

                        End If
                    Case Else
                        _TextBox.SelectedText = qi.gdo("2ı")
                End Select
                ' DateSegment values 0 to 2 are in display order, so adding 1 moves day to month
                ' and month to year; the year stays selected.
                If (_TextBoxtype < 2) Then
                    _TextBoxtype = (_TextBoxtype + 1)
                End If
                SelectSegment(_TextBoxtype)
                Exit Sub

            ' A full selection empties the box, and TextBox_TextChanged then sets _Date to
            ' ZeroDate.
            Case CBool(_TextBox.SelectionLength = _TextBox.TextLength)
                _TextBox.Text = ""
                Exit Sub
        End Select
        ' A partial selection keeps its length and separators: digits 1-9 and spaces become '0'
        ' and the '.' stays, so the segment offsets still hold.
        Dim split As Char() = _TextBox.SelectedText.ToCharArray
        For index As Integer = 0 To split.GetUpperBound(0)
            Select Case split(index)
                Case "1"c To "9"c, " "c
                    split(index) = "0"c
            End Select
        Next
        Dim selectionStart As Integer = _TextBox.SelectionStart
        _TextBox.SelectedText = New String(split)

        _TextBox.SelectionStart = selectionStart + split.Length
        ' A caret at 2, 5 or 8 gives (pos + 1) Mod 3 = 0 and moves one place further, e.g. 2
        ' becomes 3, past the separator.
        Dim Start As Integer = ((_TextBox.SelectionStart + 1) Mod 3)
        Select Case Start
            Case Is <> 0
            Case Else
                _TextBox.SelectionStart = (_TextBox.SelectionStart + 1)

        End Select
    End Sub

    ' Übernimmt ein Datum aus der Zwischenablage; TextBox_TextChanged meldet die Änderung.
    Public Sub Paste()
        Dim d As Date
        If Clipboard.ContainsText() AndAlso Date.TryParse(Clipboard.GetText(), d) Then
            _TextBox.Text = d.ToString(DateFormat)
            ' Sets the flag so the pasted date is parsed at the next trigger; text that does not
            ' parse as a date leaves both text and _Date unchanged.
            _KeyPress = True
        End If
    End Sub

    Public Sub Copy()
        Dim value As Boolean
        value = True
        Select Case value
            ' With no selection the clipboard is emptied. A partial selection is first widened to
            ' the whole segment at the caret, which also changes the visible selection.
            Case CBool(_TextBox.SelectionLength = 0)
                Clipboard.Clear()
            Case CBool(_TextBox.SelectionLength = _TextBox.TextLength)
                Clipboard.SetText(_TextBox.Text)

            Case Else
                SelectSegment(GetActiveSegment)
                Clipboard.SetText(_TextBox.SelectedText)
        End Select
    End Sub

#Region "value changed"
    Private Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _TextBox.KeyDown
        ' KeyData includes the modifier keys, so each case matches only that exact combination.
        Select Case e.KeyData
            Case Keys.Control Or Keys.C, Keys.Control Or Keys.Insert
                e.SuppressKeyPress = True
                Copy()
            ' Cut is Copy followed by Delete, so Delete's segment rules apply to what is removed.
            Case Keys.Control Or Keys.X, Keys.Shift Or Keys.Delete
                e.SuppressKeyPress = True
                Copy()
                Delete()
            Case Keys.Control Or Keys.V, Keys.Shift Or Keys.Insert
                e.SuppressKeyPress = True
                Paste()
            ' Backspace behaves exactly like Delete and does not move the caret backwards.
            Case Keys.Delete, Keys.Back
                e.SuppressKeyPress = True
                Delete()
            Case Keys.Escape
                e.SuppressKeyPress = True
                ' The text is cleared after _Date; TextBox_TextChanged then sees empty text and
                ' calls SetDataChanged before AbortEdit is raised.
                _Date = ZeroDate
                Text = ""
                RaiseEvent AbortEdit(Me)
            Case Keys.Control Or Keys.Delete
                e.SuppressKeyPress = True
                _Date = ZeroDate
                Me.Text = ""
            ' Right or Space moves to the next segment. In an empty box, or from the year, it can
            ' only raise CursorOverFlow(True), and only when CursorBoundsRightOverFlow is set; the
            ' control does not move focus itself.
            Case Keys.Right, Keys.Space
                e.SuppressKeyPress = True
                Select Case _TextBox.SelectionStart
                    Case 0, 1, 2
                        If String.IsNullOrEmpty(_TextBox.Text) Then
                            If CursorBoundsRightOverFlow Then
                                RaiseEvent CursorOverFlow(Me, True)
                            End If
                        Else
                            _TextBox.SelectionStart = 3
                            _TextBox.SelectionLength = 2
                        End If
                    Case 3, 4, 5
                        _TextBox.SelectionStart = 6
                        _TextBox.SelectionLength = 4
                    Case Else
                        If CursorBoundsRightOverFlow Then
                            RaiseEvent CursorOverFlow(Me, True)
                        End If
                        _TextBox.SelectionStart = 6
                        _TextBox.SelectionLength = 4
                End Select
            Case Keys.Left
                e.SuppressKeyPress = True
                ' Left from the day raises CursorOverFlow(False) when enabled, and keeps the day
                ' selected.
                Select Case _TextBox.SelectionStart
                    Case 0, 1, 2
                        If CursorBoundsLeftOverFlow Then
                            RaiseEvent CursorOverFlow(Me, False)
                        End If
                        _TextBox.SelectionStart = 0
                        _TextBox.SelectionLength = 2
                    Case 3, 4, 5
                        _TextBox.SelectionStart = 0
                        _TextBox.SelectionLength = 2
                    Case Else
                        _TextBox.SelectionStart = 3
                        _TextBox.SelectionLength = 2
                End Select
            Case Keys.Home
                e.SuppressKeyPress = True
                SelectSegment(DateSegment.Day)
            Case Keys.End
                e.SuppressKeyPress = True
                SelectSegment(DateSegment.Year)
            ' Select-all is not suppressed, so the TextBox still gets the key.
            Case Keys.Control Or Keys.A
                _TextBox.SelectAll()
            Case Else
        End Select

        ' Every key, navigation included, sets the flag, so the next consumer reparses even if the
        ' text did not change.
        _KeyPress = True
    End Sub

    ''' <summary>
    ''' Only digits reach the TextBox; every other character is swallowed, and + - . : act as
    ''' commands instead of input.
    ''' </summary>
    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _TextBox.KeyPress
        Dim SelectionStart As Integer
        Dim maxLength As Integer
        Select Case e.KeyChar
            Case "0"c To "9"c
                SelectionStart = _TextBox.SelectionStart
                ' Digits are refused once the caret reaches the length of the current format
                ' string.
                maxLength = DateFormat.Length
                If (SelectionStart >= maxLength) Then
                    e.Handled = True
                    Exit Sub
                End If
                ' A caret sitting on a separator position (2 or 5) is moved past it before the
                ' digit goes in.
                Select Case _TextBox.SelectionStart
                    Case 2
                        _TextBox.SelectionStart = 3
                    Case 5
                        _TextBox.SelectionStart = 6
                End Select
            Case "+"c
                e.Handled = True
                UpButton()
                Exit Sub
            Case "-"c
                e.Handled = True
                DownButton()
                Exit Sub
            ' '.' or ':' jumps to the next segment; from the year it only swallows the key.
            Case ":"c, "."c
                e.Handled = True
                Select Case (GetActiveSegment)
                    Case DateSegment.Day
                        SelectSegment(DateSegment.Month)
                    Case DateSegment.Month
                        SelectSegment(DateSegment.Year)
                End Select
            Case ","c, "/"c
                e.Handled = True
            Case Else
                e.Handled = True
        End Select

        _KeyPress = True
    End Sub

    ''' <summary>
    ''' Clamps each field separately and builds _Date from them, or leaves _Date unchanged with a
    ''' message when the result falls outside MinDate/MaxDate.
    ''' </summary>
    Private Sub ParseText()
        Dim index As Integer
        Dim num2 As Integer
        Dim strArray As String()
        Dim numArray As Integer()
        Dim textValue As String = _TextBox.Text
        If String.IsNullOrEmpty(textValue) Then
            _Date = ZeroDate
        Else
            ' Missing fields are padded with Nothing, and TryParse then turns them into 0.
            strArray = textValue.Split(New Char() {"."c})
            numArray = New Integer(2) {}

            If strArray.Length < 3 Then
                ReDim Preserve strArray(2)
            End If
            ' The loop runs year, month, day in that order because the day limit needs the final
            ' year and month.
            For index = 2 To 0 Step -1
                If Not Integer.TryParse(strArray(index), numArray(index)) Then
                    numArray(index) = 0
                End If

                Select Case index
                    Case 2
                        Dim num4 As Integer = numArray(index)
                        If num4 <= 0 Then
                            ' Year 0 or a missing year becomes the first year of the current
                            ' millennium, e.g. 2000 in any year from 2000 to 2999.
                            numArray(index) = (Now.Year \ 1000) * 1000
                        ElseIf num4 >= 100 Then
                            ' &H270F is 9999, the largest year a Date can hold.
                            If num4 >= &H270F Then
                                numArray(index) = &H270F
                            End If
                        Else
                            Dim year As Integer = Now.Year \ 100
                            ' Two-digit years use the pivot: with YearBound 0 or above, values at
                            ' or over it go to the current century and smaller ones to the
                            ' previous century.
                            If YearBound >= 0 Then
                                If numArray(index) >= YearBound Then
                                    numArray(index) = (year * 100) + numArray(index)
                                Else
                                    numArray(index) = ((year - 1) * 100) + numArray(index)
                                End If
                            Else
                                ' With the negative YearBound the constructor gives, 100 -
                                ' YearBound exceeds 99, so every two-digit year lands in the
                                ' current century, e.g. 99 with YearBound -26 passes 99 < 126.
                                If numArray(index) < (100 - YearBound) Then
                                    numArray(index) = (year * 100) + numArray(index)
                                Else
                                    numArray(index) = ((year - 1) * 100) + numArray(index)
                                End If
                            End If
                        End If
                    Case 1
                        Dim num2a As Integer = numArray(index)
                        ' The month is clamped to 1..12, so 0 becomes 1 and 15 becomes 12.
                        If num2a <= 0 Then
                            numArray(index) = 1
                        ElseIf num2a > 12 Then
                            numArray(index) = 12
                        End If
                End Select
                If index = 0 Then
                    Dim nextyearButtonClicked As Date
                    Try
                        ' The number of days in the month is the day before the first of the next
                        ' month, e.g. 28 for February in a non-leap year.
                        nextyearButtonClicked = New DateTime(numArray(2), numArray(1), 1)
                        num2 = (nextyearButtonClicked.AddMonths(1).AddDays(-1.0).Day)
                    Catch exception1 As ArgumentOutOfRangeException
                        ' &H1F is 31; it is used when the next month is past the Date range, as
                        ' for December 9999.
                        num2 = &H1F
                    End Try
                    Dim num4 As Integer = numArray(index)
                    If num4 <= 0 Then
                        numArray(index) = 1
                    ElseIf num4 > num2 Then
                        numArray(index) = num2
                    End If
                End If
            Next

            ' Hour, minute, second and millisecond are carried over from the old _Date.
            Dim minMaxDateCheck As New DateTime(numArray(2), numArray(1), numArray(0), _Date.Hour, _Date.Minute, _Date.Second, _Date.Millisecond)
            If ((minMaxDateCheck >= MinDate) AndAlso (minMaxDateCheck <= MaxDate)) Then
                _Date = minMaxDateCheck
            Else
                ' On a range error _Date keeps its old value while the text still shows the
                ' rejected input.
                RenraRia.MessageBox.Message.Show(Me, WPDateTimePicker.ResourceString(WPDateTimePicker.ResourceIndex.DateRangeError), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            End If
        End If
    End Sub

    Private Sub TextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles _TextBox.Leave
        _TextBox_SelStart = _TextBox.SelectionStart
    End Sub

    ''' <summary>
    ''' Hover events of the inner TextBox and buttons are forwarded so that entering or leaving any
    ''' part of the box raises this control's own mouse events.
    ''' </summary>
    Private Sub Control_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles _TextBox.MouseEnter, _Buttons.MouseEnter
        OnMouseEnter(e)
    End Sub

    Private Sub Control_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles _TextBox.MouseLeave, _Buttons.MouseLeave
        OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' Reformats typed text into fixed-width fields and places the caret, but does not touch _Date
    ''' except for empty text; ParseText does that later.
    ''' </summary>
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _TextBox.TextChanged
        If _Intern Then Return

        If String.IsNullOrEmpty(_TextBox.Text) Then
            _Date = ZeroDate
            SetDataChanged()
            Return

        End If
        Dim textValue As String = _TextBox.Text
        ' ':', ' ', ',' and '.' are all accepted as field separators and are joined back with one
        ' fixed separator below.
        Dim temp As String() = textValue.Split(":"c, " "c, ","c, "."c)
        Dim values As Integer() = New Integer(2) {}
        If temp.Length < 3 Then
            ReDim Preserve temp(2)
        End If
        Dim start As Integer = _TextBox.SelectionStart
        Dim textBoxTyp As DateSegment = GetActiveSegment()
        For index As Integer = 2 To 0 Step -1
            If Not Integer.TryParse(temp(index), values(index)) Then
                values(index) = 0
            End If
            Select Case index
                Case 0
                    Dim ydate As Integer = values(index)
                    ' Day 1 to 3 can still take a second digit, so the caret decides which side
                    ' the extra qi.gdo text goes on. Day 4 to 9 cannot start a valid two-digit
                    ' day, so the caret jumps ahead to the month (start 3).
                    If ydate <= 0 Then
                        values(index) = 0
                        temp(index) = qi.gdo("2ı")
                    ElseIf ydate < 4 Then
                        If start = 1 Then
                            temp(index) = values(index) & qi.gdo("1")
                        Else
                            temp(index) = qi.gdo("1") & CStr(values(index)).ToString
                        End If
                    ElseIf ydate < 10 Then
                        temp(index) = qi.gdo("1") & values(index)
                        If start <= 2 Then start = 3
                    ElseIf ydate > 31 Then
                        values(index) = 31
                        temp(index) = qi.gdo("1İ")
                    Else
                        temp(index) = values(index)
                    End If

                    ' A caret left on the day separator is moved to the start of the month.
                    If start = 2 Then start = 3

                Case 1
                    Dim month As Integer = values(index)
                    If month <= 0 Then
                        values(index) = 0
                        temp(index) = qi.gdo("2ı")
                    ElseIf month < 2 Then
                        If start <> 4 Then
                            temp(index) = qi.gdo("1") & values(index)
                        Else
                            temp(index) = values(index) & qi.gdo("1")
                        End If
                    ElseIf month < 10 Then
                        temp(index) = qi.gdo("1") & values(index)
                        If start = 4 Then
                            start = 6
                        End If
                    ElseIf month > 12 Then
                        values(index) = 12
                        temp(index) = qi.gdo("3ĳ")
                    Else
                        temp(index) = values(index)
                    End If

                    If start = 5 Then start = 6


                Case 2
                    Dim year As Integer = values(index)
                    ' An empty or zero year becomes the first year of the current millennium, as
                    ' in ParseText; a year over MaxDate's year is clamped to it and right-aligned
                    ' to four characters.
                    If year <= 0 Then
                        values(index) = 0
                        temp(index) = CStr((Now.Year \ 1000) * 1000)

                    ElseIf year > _MaxDate.Year Then
                        values(index) = _MaxDate.Year
                        temp(index) = Strings.Right(qi.gdo("3Ĳȱ") & CStr(values(index)), 4)

                    Else
                        ' Other years keep their typed digits on the left and are cut to four
                        ' characters.
                        temp(index) = (CStr(values(index)) & qi.gdo("3Ĳȱ")).Substring(0, 4)
                    End If
            End Select
        Next
        Try
            ' The rewrite runs under _Intern so it does not re-enter this handler. The caret is
            ' then set and the selection extended to the next separator.
            _Intern = True
            _TextBox.Text = String.Join(qi.gdo("/"), temp)
            _TextBox.SelectionStart = start
            SelectToSeparator()
        Finally
            _Intern = False
        End Try

        SetDataChanged()
    End Sub
#End Region

#Region "Dirty Handling"
    <System.ComponentModel.Browsable(False)> _
    Public Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change repaints. Setting Dirty raises no events, which is how Value
            ' resets the look silently.
            If (_Dirty = value) Then Return
            _Dirty = value
            If _ChangeColorOnDataChanged Then
                Select Case _Dirty
                    Case False
                        Select Case (Me.ForeColor = _BaseColor)
                            Case False
                                Me.ForeColor = _BaseColor
                            Case Else
                        End Select
                    Case True
                        Select Case (Me.ForeColor = _ChangedColor)
                            Case False
                                Me.ForeColor = _ChangedColor
                            Case Else
                        End Select
                End Select
            End If
            If _ChangeTextToBoldOnDataChanged Then
                Select Case _Dirty
                    Case False
                        ' Return here ends the setter once the font already matches; the color has
                        ' been applied before that.
                        Select Case (Me.Font IsNot _FontDefault)
                            Case False
                                Return
                            Case Else
                                Me.Font = _FontDefault
                        End Select
                    Case True
                        Select Case (Me.Font IsNot _FontBold)
                            Case False
                                Return
                            Case Else
                                Me.Font = _FontBold
                        End Select
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' DataChanging fires on every call. Color, font and DataChanged only follow the first change
    ''' after a clean state, so DataChanged fires once until Dirty is reset.
    ''' </summary>
    Private Sub SetDataChanged()
        RaiseEvent DataChanging(Me)
        Select Case _Dirty
            Case True : Return
            Case False
                _Dirty = True
        End Select
        If _ChangeColorOnDataChanged Then
            Select Case (Me.ForeColor = _ChangedColor)
                Case False
                    Me.ForeColor = _ChangedColor
                Case Else
            End Select
        End If
        If _ChangeTextToBoldOnDataChanged Then
            Select Case (Me.Font IsNot _FontBold)
                Case True
                    Me.Font = _FontBold
                Case Else
            End Select
        End If
        RaiseEvent DataChanged(Me)
    End Sub
#End Region

#Region "ViewType"
    ''' <summary>
    ''' Numbered in display order; Delete relies on this to step to the next segment with + 1.
    ''' </summary>
    Protected Enum DateSegment
        Day = 0
        Month = 1
        Year = 2
    End Enum

    Public Enum View
        DDMMYY
        DDMMYYYY
    End Enum

    Public Property ViewType() As View
        Get
            Return Me._ViewType
        End Get
        Set(ByVal value As View)
            ' Only DateFormat changes here; the shown text keeps its old layout until the next
            ' formatted write.
            _ViewType = value
            Select Case _ViewType
                Case View.DDMMYY
                    DateFormat = qi.gdo("lţȨ͈щԭٻݸ")
                Case View.DDMMYYYY
                    DateFormat = qi.gdo("nŭȦ͊ыԫٽݺࡻॸ")
            End Select
        End Set
    End Property
#End Region

#Region "default properties"

    <System.ComponentModel.Category("Behavior")> _
    <System.ComponentModel.Description("Der aktuelle Uhrzeitwert für dieses Steuerelement.")> _
    <System.ComponentModel.DefaultValue(GetType(Date), "")> _
    Public Property Value() As Date
        Get
            ' Reading Value parses pending input first, so a read can show the range message and
            ' still return the old date.
            If _KeyPress Then
                _KeyPress = False
                Call ParseText()
            End If
            Return _Date
        End Get
        Set(ByVal value As Date)
            ' Date.MinValue clears the display; any other value must lie within MinDate..MaxDate
            ' or an ApplicationException is thrown.
            If value = Date.MinValue Then
                _Date = value
                MyBase.Text = ""
            Else
                If value < _MinDate Then
                    Throw New ApplicationException(qi.ResStr(200) & _MinDate.ToString)
                ElseIf value > _MaxDate Then
                    Throw New ApplicationException(qi.ResStr(100) & _MaxDate.ToString)
                End If
                Dim _TextBoxtype As DateSegment = GetActiveSegment()
                _Date = value
                ' The text is written under _Intern, so setting Value raises neither DataChanging
                ' nor DataChanged.
                _Intern = True
                _TextBox.Text = _Date.ToString(DateFormat)
                _Intern = False
                SelectSegment(_TextBoxtype)
            End If
            ' Every set, empty or not, ends clean and restores the base color and font.
            Dirty = False
        End Set

    End Property

    Public Function TextLength() As Integer
        Return _TextBox.TextLength
    End Function
    Public Function IsEmpty() As Boolean
        ' Tests the text, not _Date, so typed but unparsed input counts as not empty.
        Return (_TextBox.TextLength = 0)
    End Function

    <System.ComponentModel.Category("Behavior")> _
    <System.ComponentModel.Description("Das minimal auswählbare Datum.")> _
    <System.ComponentModel.DefaultValue(GetType(Date), "01.01.0001")> _
    Public Property MinDate As Date

    <System.ComponentModel.Category("Behavior")> _
    <System.ComponentModel.Description("Das maximal auswählbare Datum.")> _
    <System.ComponentModel.DefaultValue(GetType(Date), "31.12.9999")> _
    Public Property MaxDate As Date

    <System.ComponentModel.Category("Behavior")> _
    <System.ComponentModel.Description("Legt fest, ob mit der Links-Taste an der Grenze das vorherige Control angesprungen wird.")> _
    <System.ComponentModel.DefaultValue(GetType(Boolean), "False")> _
    Public Property CursorBoundsLeftOverFlow As Boolean

    <System.ComponentModel.Category("Behavior")> _
    <System.ComponentModel.Description("Legt fest, ob mit der Rechts-Taste an der Grenze das nächste Control angesprungen wird.")> _
    <System.ComponentModel.DefaultValue(GetType(Boolean), "False")> _
    Public Property CursorBoundsRightOverFlow As Boolean

    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Description("Farbe, die eine Änderung des Datenwertes anzeigt.")> _
    <System.ComponentModel.DefaultValue(GetType(Color), "Red")> _
    Public Property ChangedColor As Color
        Get
            Return Me._ChangedColor
        End Get
        Set(value As Color)
            ' Applied at once while dirty, even when ChangeColorOnDataChanged is off.
            _ChangedColor = value
            Select Case _Dirty
                Case True : ForeColor = _ChangedColor
            End Select
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Description("Textfarbe. Entspricht der Vordergrundfarbe einer klassischen TextBox")> _
    <System.ComponentModel.DefaultValue(GetType(Color), "WindowText")> _
    Public Property BaseColor As Color
        Get
            Return Me._BaseColor
        End Get
        Set(value As Color)
            ' Applied at once only while clean; a dirty box keeps ChangedColor until Dirty is
            ' cleared.
            _BaseColor = value
            Select Case _Dirty
                Case True
                Case False : ForeColor = _BaseColor
            End Select
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.DefaultValue(GetType(Boolean), "True")> _
    <System.ComponentModel.Description("Legt fest, ob die Farbe bei Datenänderung auf ChangedColor festgelegt wird.")> _
    Public Property ChangeColorOnDataChanged As Boolean
        Get
            Return Me._ChangeColorOnDataChanged
        End Get
        Set(value As Boolean)
            ' Switching off shows the base color at once, even while dirty.
            _ChangeColorOnDataChanged = value
            Select Case (value = True)
                Case True
                    Select Case _Dirty
                        Case True
                            ForeColor = _ChangedColor
                        Case False
                            ForeColor = _BaseColor
                    End Select
                Case False
                    ForeColor = _BaseColor
            End Select
        End Set
    End Property

    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.Description("Legt fest, ob die Textauszeichnung geändert wird.")> _
    <System.ComponentModel.DefaultValue(GetType(Boolean), "False")> _
    Public Property ChangeTextToBoldOnDataChanged As Boolean
        Get
            Return _ChangeTextToBoldOnDataChanged
        End Get
        Set(ByVal value As Boolean)
            If (_ChangeTextToBoldOnDataChanged = value) Then Return

            _ChangeTextToBoldOnDataChanged = value
            Select Case value
                Case True
                    ' The current Font is captured now, so a later Font change is not used until
                    ' this is switched off and on again.
                    _FontDefault = Font
                    _FontBold = New Font(Font, FontStyle.Bold)
                    Select Case _Dirty
                        Case True
                            Font = _FontBold
                        Case Else
                    End Select
                Case False
                    ' The captured default font comes back only if one was stored; both cached
                    ' fonts are then dropped.
                    Select Case _FontDefault Is Nothing
                        Case True
                        Case Else
                            Me.Font = _FontDefault
                    End Select
                    _FontBold = Nothing
                    _FontDefault = Nothing
            End Select
        End Set
    End Property
#End Region

End Class
