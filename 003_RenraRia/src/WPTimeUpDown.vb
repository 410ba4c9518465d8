' Provides a spin control for editing a time of day held in a DateTime, shown in a child TextBox
' in layouts from HH:mm up to HH:mm:ss.fff. Each caret position maps to a field (hour, minute,
' second or fraction) at fixed character offsets. The spin buttons, the + and - keys, mouse clicks
' and the arrow keys all move or change the field under the caret. User changes from the spin
' buttons, the + and - keys and pasting go through ValueChanging, which raises DataChanging every
' time. On the first such change after Value was assigned, it also marks the control dirty,
' recolours or bolds it and raises DataChanged. Assigning DateTime.MinValue (ZeroDate) to Value is
' treated as an empty control with no text.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms

Partial Public Class WPTimeUpDown
    Inherits UpDownBase

    ''' <summary>
    ''' Ein Leerwert, der frei als Repräsentant verwendet werden kann.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ZeroDate As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Text eines gültigen Datum.
    ''' </summary>
    ''' <remarks></remarks>
    Protected TimeFormat As String = ""

    ''' <summary>
    ''' Stunden, Minuten, Sekunden oder Millisekunden
    ''' </summary>
    ''' <remarks></remarks>
    Protected Enum TimePart
        Hour
        Minute
        Second
        MilliSecond
    End Enum

    ''' <summary>
    ''' Anzahl der Ziffern für Millisekunden
    ''' </summary>
    ''' <remarks></remarks>
    Protected MilliSecondsDigits As Integer = 0


    ''' <summary>
    ''' Das eigentliche Datum
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Date As DateTime = ZeroDate

    ''' <summary>
    ''' Welcher Bereich der TextBox ist aktiv?
    ''' </summary>
    ''' <remarks></remarks>
    Protected _ActiveType As TimePart = TimePart.Hour

    ''' <summary>
    ''' Unterdrückt routinemäßig nach DownButton und UpButton ausgelöste
    ''' TextBox.OnClick-Ereignisse, damit ActiveType nicht gelöscht wird.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _bButtonChange As Boolean = False

    ''' <summary>
    ''' Zum Abfangen von Cursoränderungen in der TextBox
    ''' </summary>
    ''' <remarks></remarks>
    Private _TextBox_SelStart As Integer = 0

    ''' <summary>
    ''' Zum Abfangen interner Änderungen der Text-Eigenschaft, um Dirty-Flag nicht
    ''' zu beeinflussen
    ''' </summary>
    ''' <remarks></remarks>
    Private _Intern As Boolean = False

    ''' <summary>
    ''' Datenänderung notwendig
    ''' </summary>
    ''' <remarks></remarks>
    Private _Dirty As Boolean = False

    ''' <summary>
    ''' Zeigt die Auswahlmenge an.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum View
        HHMM
        HHMMSS
        HHMMSSs
        HHMMSSss
        HHMMSSsss
    End Enum
    ''' <summary>
    ''' The default matches the constructor, which assigns View.HHMMSS through the property so that
    ''' TimeFormat and MilliSecondsDigits are filled as well.
    ''' </summary>
    Private _ViewType As View = View.HHMMSS

    ''' <summary>
    ''' Minimales Datum 
    ''' </summary>
    ''' <remarks></remarks>
    Private _MinDate As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Maximales Datum
    ''' </summary>
    ''' <remarks></remarks>
    Private _MaxDate As DateTime = DateTime.MaxValue


    ''' <summary>
    ''' Gibt an, ob der Curser an das vorige Feld springt, wenn der Beginn des
    ''' Textes erreicht ist.
    ''' </summary>
    ''' <remarks></remarks>
    Private _CursorBoundsLeftOverFlow As Boolean = False
    ''' <summary>
    ''' Gibt an, ob der Curser an das nächste Feld springt, wenn der Beginn des
    ''' Textes erreicht ist.
    ''' </summary>
    ''' <remarks></remarks>
    Private _CursorBoundsRightOverFlow As Boolean = False

    ''' <summary>
    ''' Festlegung der Textfarbe bei Datenänderung
    ''' </summary>
    ''' <remarks></remarks>
    Private Property _ChangedColor As Color = Color.Red

    ''' <summary>
    ''' Merkt die Vordergrundfarbe der TextBox
    ''' </summary>
    ''' <remarks></remarks>
    Private Property _BaseColor As Color = Me.ForeColor

    ''' <summary>
    ''' Festlegung der Textfarbe bei Datenänderung
    ''' </summary>
    ''' <remarks></remarks>
    Private Property _ChangeColorOnDataChanged As Boolean = True

    ''' <summary>
    ''' Festlegung der Auszeichnung des Textes bei Datenänderung.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ChangeTextToBoldOnDataChanged As Boolean = False
    ''' <summary>
    ''' Standard-Schriftart (wird aufbewahrt)
    ''' </summary>
    ''' <remarks></remarks>
    Private _FontDefault As Font = Nothing
    ''' <summary>
    ''' Fettgeschriebene Schriftart (wird aufbewahrt)
    ''' </summary>
    ''' <remarks></remarks>
    Private _FontBold As Font = Nothing

    ''' <summary>
    ''' Picks out the edit TextBox and the button child that UpDownBase creates. Every later step
    ''' relies on _TextBox being set, so this loop must run before the format is set or the handler
    ''' is attached.
    ''' </summary>
    Sub New()

        For Each obj As System.Windows.Forms.Control In Me.Controls
            Select Case True
                Case TypeOf obj Is System.Windows.Forms.TextBox
                    _TextBox = CType(obj, System.Windows.Forms.TextBox)
                Case Else
                    ' Any child that is not a TextBox is taken as the buttons; if there were
                    ' several, the last one would be kept.
                    _Buttons = obj
            End Select
        Next

        ' Setting the format through the property fills TimeFormat and MilliSecondsDigits; the
        ' field initialiser leaves TimeFormat empty.
        Me.ViewType = View.HHMMSS

        AddHandler _TextBox.TextChanged, AddressOf OnTextBoxTextChanged
    End Sub

#Region "Overrides"

    ''' <summary>
    ''' When a value is present, entering the control selects the two hour digits, so typing or
    ''' spinning starts at the hour field. An empty control leaves the caret where it is.
    ''' </summary>
    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        If _Date <> ZeroDate Then
            _TextBox.SelectionStart = 0
            _TextBox.SelectionLength = 2
        End If

        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' The mouse location is relative to this control, so it is converted through screen
        ' coordinates into TextBox coordinates before the hit test.
        Dim ptOnTextBox As Point = _TextBox.PointToClient(Me.PointToScreen(e.Location))
        If _TextBox.DisplayRectangle.Contains(ptOnTextBox) Then
            Dim index As Integer = _TextBox.GetCharIndexFromPosition(ptOnTextBox)
            ' A hit inside the text moves the caret there and selects the whole field that
            ' contains it, instead of passing the click to the base class.
            If index > -1 Then
                _TextBox.SelectionStart = index
                SetActiveType(GetActiveTypeBasedOnCurrentPosition())
            Else
                MyBase.OnMouseDown(e)
            End If
        Else
            MyBase.OnMouseDown(e)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        ' Repeats the OnMouseDown hit test, so the field selection is applied again when the
        ' button is released.
        Dim ptOnTextBox As Point = _TextBox.PointToClient(Me.PointToScreen(e.Location))
        If _TextBox.DisplayRectangle.Contains(ptOnTextBox) Then
            Dim index As Integer = _TextBox.GetCharIndexFromPosition(ptOnTextBox)
            If index > -1 Then
                _TextBox.SelectionStart = index
                SetActiveType(GetActiveTypeBasedOnCurrentPosition())
            Else
                MyBase.OnMouseUp(e)
            End If
        Else
            MyBase.OnMouseUp(e)
        End If
    End Sub

    ''' <summary>
    ''' Steps the field under the caret down by one unit: one hour, one minute, one second, or one
    ''' unit of the last fraction digit shown.
    ''' </summary>
    Public Overrides Sub DownButton()

        _ActiveType = GetActiveTypeBasedOnCurrentPosition()
        _bButtonChange = True
        ' The day before the step is kept to detect a crossing of midnight. For example, 00:30
        ' minus one hour gives 23:30 on the previous day and raises DayChanged with -1.
        Dim CurrentDay As Integer = _Date.Day
        Try
            Select Case _ActiveType
                Case TimePart.Hour
                    _Date = _Date.AddHours(-1)
                Case TimePart.Minute
                    _Date = _Date.AddMinutes(-1)
                Case TimePart.Second
                    _Date = _Date.AddSeconds(-1)
                Case TimePart.MilliSecond
                    ' The fraction step is 10 ^ (3 - MilliSecondsDigits) ms. With two digits that
                    ' is 10 ^ 1 = 10 ms, so 12:00:00.50 becomes 12:00:00.49.
                    _Date = _Date.AddMilliseconds(-(10 ^ (3 - MilliSecondsDigits)))
            End Select

        Catch Excp As ArgumentOutOfRangeException
        End Try


        ' A step below MinDate is clamped to MinDate. If the DateTime arithmetic itself would
        ' leave the DateTime range, the exception above is swallowed and _Date keeps its old
        ' value.
        If _Date < _MinDate Then _Date = _MinDate

        If CurrentDay <> _Date.Day Then
            RaiseEvent DayChanged(Me, -1)
        End If


        Try
            _TextBox.SuspendLayout()
            ' The text is rebuilt from the whole value and the same field is selected again, so
            ' the caret stays on the field being spun.
            _TextBox.Text = _Date.ToString(TimeFormat)
            SetActiveType(_ActiveType)
        Finally
            _TextBox.ResumeLayout()
        End Try

        ' Each step counts as a user change, so DataChanging is raised for every click.
        ValueChanging()
    End Sub

    ''' <summary>
    ''' Mirrors DownButton: it steps up, clamps to MaxDate and raises DayChanged with +1 when the
    ''' step passes midnight, for example 23:59 plus one minute.
    ''' </summary>
    Public Overrides Sub UpButton()

        _bButtonChange = True
        _ActiveType = GetActiveTypeBasedOnCurrentPosition()
        Dim CurrentDay As Integer = _Date.Day

        Try
            Select Case _ActiveType
                Case TimePart.Hour
                    _Date = _Date.AddHours(1)
                Case TimePart.Minute
                    _Date = _Date.AddMinutes(1)
                Case TimePart.Second
                    _Date = _Date.AddSeconds(1)
                Case TimePart.MilliSecond
                    ' One unit of the last shown digit is 100, 10 or 1 ms for one, two or three
                    ' fraction digits.
                    _Date = _Date.AddMilliseconds(10 ^ (3 - MilliSecondsDigits))
            End Select
        Catch Excp As ArgumentOutOfRangeException
        End Try

        If _Date > _MaxDate Then _Date = _MaxDate

        If CurrentDay <> _Date.Day Then
            RaiseEvent DayChanged(Me, 1)
        End If

        Try
            _TextBox.SuspendLayout()
            _TextBox.Text = _Date.ToString(TimeFormat)
            SetActiveType(_ActiveType)
        Finally
            _TextBox.ResumeLayout()
        End Try

        ValueChanging()
    End Sub

    ''' <summary>
    ''' Rebuilds the shown text from _Date with the current format. With _Date at ZeroDate this
    ''' gives the formatted MinValue, for example 00:00:00 for HH:mm:ss, rather than an empty text.
    ''' </summary>
    Protected Overrides Sub UpdateEditText()
        Text = _Date.ToString(TimeFormat)
    End Sub

    ''' <summary>
    ''' Text reads and writes the inner TextBox directly instead of the base UpDownBase text.
    ''' </summary>
    <Category("Data"), DefaultValue(GetType(String), "")> _
    Public Overrides Property Text() As String
        Get
            Return Me._TextBox.Text
        End Get

        Set(ByVal value As String)
            Me._TextBox.Text = value
        End Set
    End Property

#End Region

#Region "Hilfsverfahren"

    ''' <summary>
    ''' Selects a field by its fixed offset in the HH:mm:ss.fff layout: 0, 3 and 6 for the two-digit
    ''' fields and 9 for the fraction. The fraction's length is MilliSecondsDigits, so that case
    ''' exits early and skips the two-character length.
    ''' </summary>
    Private Sub SetActiveType(ByVal Type As TimePart)
        Select Case Type
            Case TimePart.Hour
                _TextBox.SelectionStart = 0
            Case TimePart.Minute
                _TextBox.SelectionStart = 3
            Case TimePart.Second
                _TextBox.SelectionStart = 6
            Case TimePart.MilliSecond
                _TextBox.SelectionStart = 9
                _TextBox.SelectionLength = MilliSecondsDigits
                Exit Sub
        End Select
        _TextBox.SelectionLength = 2
    End Sub

    ''' <summary>
    ''' Maps a caret offset to its field. Offsets 2, 5 and 8 are the separators and count toward the
    ''' field on their left, so a caret just after 12 in 12:34 still means hours. Any offset from 9
    ''' on is the fraction.
    ''' </summary>
    Private Function GetActiveTypeBasedOnCurrentPosition() As TimePart
        Select Case _TextBox.SelectionStart
            Case 0, 1, 2
                Return TimePart.Hour
            Case 3, 4, 5
                Return TimePart.Minute
            Case 6, 7, 8
                Return TimePart.Second
            Case Else
                Return TimePart.MilliSecond
        End Select
    End Function

#End Region

#Region "Eigenschaften ohne Menü"

    ''' <summary>
    ''' Ereignis wird ausgelöst, wenn sich am Textinhalt etwas ändert, der Wert
    ''' also dirty wird.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event DataChanging(ByVal sender As Control)

    ''' <summary>
    ''' change is -1 or +1, giving the direction in which the spin moved the value across a day
    ''' boundary.
    ''' </summary>
    Public Event DayChanged(ByVal sender As Control, ByVal change As Integer)

    ''' <summary>
    ''' ToRight tells whether the caret tried to leave past the right end or the left end. It is
    ''' raised only when the matching CursorBounds property is on.
    ''' </summary>
    Public Event CursorOverFlow(ByVal sender As Control, ByVal ToRight As Boolean)

    ''' <summary>
    ''' Ereignis wird ausgelöst, wenn eine gültige Änderung der UpDown-Zeit
    ''' vorgenommen wurde.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event DataChanged(ByVal sender As Control)

    ''' <summary>
    ''' Ereignis wird ausgelöst, wenn der Anwender eine Editierung abbricht.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AbortEdit(ByVal sender As Control)


#Region "TextBox: Fokus"

    ''' <summary>
    ''' Remembers the caret so that re-entering the TextBox restores the same field.
    ''' </summary>
    Private Sub OnTextBoxLeave(ByVal sender As Object, ByVal e As EventArgs) Handles _TextBox.Leave
        _TextBox_SelStart = _TextBox.SelectionStart
    End Sub

    Private Sub OnTextBoxEnter(ByVal sender As Object, ByVal e As EventArgs) Handles _TextBox.Enter
        ' An empty value shows no text on entry. Otherwise the caret saved on Leave is restored
        ' and its field is selected.
        If _Date = ZeroDate Then
            _TextBox.Text = ""
        Else
            _TextBox.SelectionStart = _TextBox_SelStart
            SetActiveType(GetActiveTypeBasedOnCurrentPosition())
        End If
    End Sub

#End Region

#Region "TextBox: Taste"

    ''' <summary>
    ''' Clears digits while keeping the text layout. With no selection, the field at the caret is
    ''' selected and overwritten, and then the next field is selected. Selecting everything empties
    ''' the text. For any other selection, digits 1-9 and spaces become 0 while the separators are
    ''' kept.
    ''' </summary>
    Public Sub Delete()

        ' An empty control has nothing to delete.
        If _TextBox.TextLength = 0 Then Exit Sub

        If _TextBox.SelectionLength = 0 Then
            Dim CurrentType As TimePart = GetActiveTypeBasedOnCurrentPosition()
            SetActiveType(CurrentType)
            Select Case CurrentType
                Case TimePart.MilliSecond
                    _TextBox.SelectedText = StrDup(MilliSecondsDigits, "0"c)
                Case Else
                    _TextBox.SelectedText = "2601"
            End Select
            ' Moves on to the next field; MilliSecond is the last part, so it stays selected.
            If CurrentType < TimePart.MilliSecond Then CurrentType = CType(CurrentType + 1, TimePart)
            SetActiveType(CurrentType)
        ElseIf _TextBox.SelectionLength = _TextBox.TextLength Then
            _TextBox.Text = ""
        Else

            ' Only characters that change to 0 are altered, so the string length and the separator
            ' positions stay the same.
            Dim chararray As Char() = _TextBox.SelectedText.ToCharArray()

            For i As Integer = 0 To chararray.GetUpperBound(0)
                Select Case chararray(i)
                    Case "1"c To "9"c, " "c
                        chararray(i) = "0"c
                End Select
            Next
            Dim x As Integer = _TextBox.SelectionStart
            _TextBox.SelectedText = New String(chararray)
            ' The caret moves past the replaced span. If it lands on a separator offset (2, 5 or
            ' 8, where pos + 1 is a multiple of 3), it skips to the next field. For example,
            ' minutes selected at 3 with length 2 put the caret at 5, and (5 + 1) Mod 3 = 0 moves
            ' it to 6.
            _TextBox.SelectionStart = x + chararray.Length
            If (_TextBox.SelectionStart + 1) Mod 3 = 0 Then
                _TextBox.SelectionStart += 1
            End If


        End If
    End Sub

    ' Übernimmt eine Uhrzeit aus der Zwischenablage in das Zeitformat des Controls.
    Public Sub Paste()
        ' Accepts any text that Date.TryParse can read with the current culture and keeps only its
        ' time of day, together with the date part of the current value. For example, with a
        ' current value of 10:00 and 14:30:15 on the clipboard, the result is 14:30:15 on the same
        ' day. Nothing happens when the clipboard holds no text or the text does not parse.
        Dim d As Date
        If Clipboard.ContainsText() AndAlso Date.TryParse(Clipboard.GetText(), d) Then
            _Date = _Date.Date.Add(d.TimeOfDay)
            _TextBox.Text = _Date.ToString(TimeFormat)
            ValueChanging()
        End If
    End Sub

    ''' <summary>
    ''' Copies what is selected. No selection clears the clipboard, and a full selection copies the
    ''' whole text. A partial selection is first widened to the field at the caret, and only that
    ''' field is copied.
    ''' </summary>
    Public Sub Copy()

        If _TextBox.SelectionLength = 0 Then
            Clipboard.Clear()
        ElseIf _TextBox.SelectionLength = _TextBox.TextLength Then
            Clipboard.SetText(_TextBox.Text)
        Else
            SetActiveType(GetActiveTypeBasedOnCurrentPosition())
            Clipboard.SetText(_TextBox.SelectedText)
        End If
    End Sub

    ''' <summary>
    ''' Handles editing and navigation keys on the TextBox. Most handled keys set SuppressKeyPress,
    ''' so the TextBox does not process their character as well.
    ''' </summary>
    Private Sub OnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _TextBox.KeyDown

        Dim Start As Integer
        Select Case e.KeyData
            Case Keys.Control Or Keys.C, Keys.Control Or Keys.Insert
                ' Kopieren .Copy
                e.SuppressKeyPress = True
                Copy()
            ' Cut is a copy followed by Delete, so the cut part becomes zeros unless everything
            ' was selected.
            Case Keys.Control Or Keys.X, Keys.Shift Or Keys.Delete
                ' Ausschneiden
                e.SuppressKeyPress = True
                Copy()
                Delete()
            Case Keys.Control Or Keys.V, Keys.Shift Or Keys.Insert
                ' Einsetzen
                e.SuppressKeyPress = True
                Paste()
            Case Keys.Delete, Keys.Back
                ' Löschen
                e.SuppressKeyPress = True
                Delete()
            ' Escape empties both the value and the text and raises AbortEdit. Ctrl+Delete below
            ' does the same without the event.
            Case Keys.Escape
                e.SuppressKeyPress = True
                _Date = ZeroDate
                Text = ""
                RaiseEvent AbortEdit(Me)
            Case Keys.Control Or Keys.Delete
                e.SuppressKeyPress = True
                _Date = ZeroDate
                Text = ""
            ' Right and Space move the selection one field to the right. Past the last field
            ' present, they raise CursorOverFlow to the right when CursorBoundsRightOverFlow is
            ' on.
            Case Keys.Right, Keys.Space
                e.SuppressKeyPress = True
                Start = _TextBox.SelectionStart
                Select Case Start
                    'Aktuellen Punkt verschieben : Start, Ende, Wahl löschen!
                    Case 0, 1, 2
                        ' An empty text has no fields, so Right can only overflow.
                        If String.IsNullOrEmpty(_TextBox.Text) = True Then
                            If CursorBoundsRightOverFlow Then RaiseEvent CursorOverFlow(Me, True)
                        Else
                            _TextBox.SelectionStart = 3
                            _TextBox.SelectionLength = 2
                        End If
                    Case 3, 4, 5
                        _TextBox.SelectionStart = 6
                        _TextBox.SelectionLength = 2
                    Case 6, 7, 8
                        ' Without a fraction the seconds are the last field, so the selection
                        ' stays where it is and overflow may be raised.
                        If MilliSecondsDigits <> 0 Then
                            _TextBox.SelectionStart = 9
                            _TextBox.SelectionLength = MilliSecondsDigits
                        ElseIf CursorBoundsRightOverFlow Then
                            RaiseEvent CursorOverFlow(Me, True)
                        End If
                    ' On the fraction, overflow is raised if enabled and the fraction is selected
                    ' again.
                    Case Else
                        If CursorBoundsRightOverFlow Then RaiseEvent CursorOverFlow(Me, True)
                        _TextBox.SelectionStart = 9
                        _TextBox.SelectionLength = MilliSecondsDigits
                End Select
            ' Left moves one field to the left. From the hour field it raises CursorOverFlow to
            ' the left when CursorBoundsLeftOverFlow is on, and it still selects the hours again.
            Case Keys.Left 'Cursor links
                e.SuppressKeyPress = True
                Start = _TextBox.SelectionStart
                Select Case Start
                    'Aktuellen Punkt verschieben : Start, Ende, Wahl löschen!
                    Case 0, 1, 2
                        If CursorBoundsLeftOverFlow Then RaiseEvent CursorOverFlow(Me, False)
                        _TextBox.SelectionStart = 0
                        _TextBox.SelectionLength = 2
                    Case 3, 4, 5
                        _TextBox.SelectionStart = 0
                        _TextBox.SelectionLength = 2
                    Case 6, 7, 8
                        _TextBox.SelectionStart = 3
                        _TextBox.SelectionLength = 2
                    ' From the fraction, Left goes back to the seconds.
                    Case Else
                        _TextBox.SelectionStart = 6
                        _TextBox.SelectionLength = 2
                End Select
            Case Keys.Home
                ' Zum Anfang gehen
                e.SuppressKeyPress = True
                SetActiveType(TimePart.Hour)
            ' End selects the seconds field, not the fraction.
            Case Keys.End
                ' Zum Ende gehen
                e.SuppressKeyPress = True
                SetActiveType(TimePart.Second)
            ' Ctrl+A is not suppressed, unlike the other handled keys.
            Case Keys.Control Or Keys.A
                ' Alles auswählen
                _TextBox.SelectAll()
        End Select

    End Sub

    ''' <summary>
    ''' Filters typed characters. Digits pass through to the TextBox, + and - spin the current
    ''' field, : and . jump to the next field, and every other character is swallowed.
    ''' </summary>
    Private Sub OnKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _TextBox.KeyPress
        Select Case e.KeyChar
            Case "0"c To "9"c
                Dim Start As Integer = _TextBox.SelectionStart
                Dim Gesamtlaenge As Integer = TimeFormat.Length()
                ' For every View, TimeFormat has the same length as the shown text (HH:mm:ss and
                ' 12:34:56 both have 8 characters). This drops digits typed at the end of the
                ' text.
                If Start >= Gesamtlaenge Then
                    e.Handled = True
                Else
                    ' A caret sitting on a separator is moved past it, so the typed digit is
                    ' inserted at the start of the next field rather than beside the separator.
                    Select Case _TextBox.SelectionStart
                        Case 2
                            _TextBox.SelectionStart = 3

                        Case 5
                            _TextBox.SelectionStart = 6

                        Case 8
                            _TextBox.SelectionStart = 9

                    End Select
                End If
            Case "+"c
                e.Handled = True
                UpButton()
            Case "-"c
                e.Handled = True
                DownButton()
                ' Zur nächsten Spalte gelangen
            Case ":"c, "."c
                e.Handled = True
                ' From the fraction there is no next field, so : and . are only swallowed.
                Select Case GetActiveTypeBasedOnCurrentPosition()
                    Case TimePart.Hour
                        SetActiveType(TimePart.Minute)
                    Case TimePart.Minute
                        SetActiveType(TimePart.Second)
                    Case TimePart.Second
                        SetActiveType(TimePart.MilliSecond)
                End Select
            Case "/"c, ","c ' Gültige Zeichen absegnen, aber nichts tun
                e.Handled = True
            Case Else ' Alles andere unterdrücken
                e.Handled = True
        End Select
    End Sub

#End Region

#Region "Untergeordnete Steuerelemente. Mausereignisse weiterreichen."


    ''' <summary>
    ''' Forwards mouse enter events from the child controls, so this control raises MouseEnter while
    ''' the pointer is over any part of it.
    ''' </summary>
    Private Sub OnMouseEntered(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Buttons.MouseEnter, _TextBox.MouseEnter
        Me.OnMouseEnter(e)
    End Sub

    ''' <summary>
    ''' Forwards mouse leave events from the child controls in the same way.
    ''' </summary>
    Private Sub OnMouseLeft(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Buttons.MouseLeave, _TextBox.MouseLeave
        Me.OnMouseLeave(e)
    End Sub


#End Region

#End Region

#Region "Dirty, Farbe etc."

    ''' <summary>
    ''' Ändert die Farbe etwa.
    ''' </summary>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Property Dirty() As Boolean
        Set(value As Boolean)

            ' Assigning the same state again does nothing, so colours and fonts are swapped only
            ' on a real change.
            If _Dirty = value Then Exit Property 'Änderung nur dann vornehmen, wenn sich
            '                                       die Eigenschaft ändert

            _Dirty = value
            ' The colour switches between ChangedColor and BaseColor only while
            ' ChangeColorOnDataChanged is on.
            If _ChangeColorOnDataChanged Then
                Select Case _Dirty
                    Case True
                        If MyBase.ForeColor <> _ChangedColor Then MyBase.ForeColor = _ChangedColor
                    Case False
                        If MyBase.ForeColor <> _BaseColor Then MyBase.ForeColor = _BaseColor
                End Select
            End If

            ' The stored fonts exist only while ChangeTextToBoldOnDataChanged is on, because its
            ' setter creates _FontBold and _FontDefault.
            If _ChangeTextToBoldOnDataChanged Then
                Select Case _Dirty
                    Case True
                        If Font IsNot _FontBold Then MyBase.Font = _FontBold
                    Case False
                        If Font IsNot _FontDefault Then MyBase.Font = _FontDefault
                End Select
            End If

        End Set
        Get
            Return _Dirty
        End Get
    End Property

    ''' <summary>
    ''' Datumsänderung und Auslösung der Ereignisse.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ValueChanging()
        ' Raised on every change, whether or not the control is already dirty.
        RaiseEvent DataChanging(Me)
        ' DataChanged and the styling run only on the change from clean to dirty, so DataChanged
        ' fires once until Value is assigned again. The flag is set directly here, not through
        ' Dirty.
        If _Dirty Then Exit Sub
        _Dirty = True
        If _ChangeColorOnDataChanged Then
            If MyBase.ForeColor <> _ChangedColor Then MyBase.ForeColor = _ChangedColor
        End If
        Select Case _ChangeTextToBoldOnDataChanged
            Case True
                If MyBase.Font IsNot _FontBold Then MyBase.Font = _FontBold
        End Select
        RaiseEvent DataChanged(Me)
    End Sub

#End Region

#Region "Zeitformat"

    ''' <summary>
    ''' Beeinflusst das Zeitformat. Es sind HHMM, HHMMSS, HHMMSSs, HHMMSSss und HHMMSSsss
    ''' möglich. Dabei entsprechen HH, MM und SS der Stunden, Minuten und Sekunden.
    ''' Die kleinen und großen s stehen für Zehntel, Hundertstel und Tausendstel.
    ''' </summary>
    Public Property ViewType() As View
        Set(ByVal value As View)
            ' Only TimeFormat and the digit count change here. The shown text keeps its old layout
            ' until it is next rebuilt from _Date by a spin, a paste, a Value assignment or
            ' UpdateEditText.
            _ViewType = value
            Select Case _ViewType
                Case View.HHMM
                    TimeFormat = "HH:mm"
                    MilliSecondsDigits = 0
                Case View.HHMMSS
                    TimeFormat = "HH:mm:ss"
                    MilliSecondsDigits = 0
                Case View.HHMMSSs
                    TimeFormat = "HH:mm:ss.f"
                    MilliSecondsDigits = 1
                Case View.HHMMSSss
                    TimeFormat = "HH:mm:ss.ff"
                    MilliSecondsDigits = 2
                Case View.HHMMSSsss
                    TimeFormat = "HH:mm:ss.fff"
                    MilliSecondsDigits = 3

            End Select

        End Set
        Get
            Return _ViewType
        End Get
    End Property


#End Region

#Region "Datumsbelange"

    ''' <summary>
    ''' Das eigentliche Datum
    ''' </summary>
    <System.ComponentModel.Description("Der aktuelle Uhrzeitwert für dieses Steuerelement.")>
    <DefaultValue(GetType(DateTime), "")>
    <System.ComponentModel.Category("Behavior")>
    Public Property Value() As DateTime
        Set(ByVal value As Date)
            ' DateTime.MinValue is checked first, so an empty value is accepted even when MinDate
            ' is later. Other values outside MinDate to MaxDate throw an ApplicationException and
            ' leave _Date unchanged.
            Select Case value
                Case DateTime.MinValue
                    _Date = value
                    MyBase.Text = ""
                Case Is < _MinDate
                    Throw New ApplicationException("Datum überschreitet die Grenze von " + _MinDate.ToString())
                Case Is > _MaxDate
                    Throw New ApplicationException("Datum überschreitet die Grenze von " + _MaxDate.ToString())
                Case Else
                    _Date = value
                    MyBase.Text = _Date.ToString(TimeFormat)
            End Select
            ' Assigning a value always counts as clean, whatever the previous dirty state was.
            Me.Dirty = False
        End Set
        Get
            Return _Date
        End Get
    End Property

    Public Function TextLength() As Integer
        Return _TextBox.TextLength
    End Function

    ''' <summary>
    ''' Emptiness is judged by the text, not by _Date.
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Return (_TextBox.TextLength = 0)
    End Function

    ''' <summary>
    ''' Kleinstes Startdatum des Datumswählers. Standard ist 01.01.0001
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Das minimal auswählbare Datum.")>
    <DefaultValue(GetType(DateTime), "01.01.0001")>
    <System.ComponentModel.Category("Behavior")>
    Public Property MinDate() As DateTime
        Set(value As DateTime)
            ' New bounds are not checked against the current value; they take effect on later
            ' Value assignments and spin steps.
            _MinDate = value
        End Set
        Get
            Return _MinDate
        End Get
    End Property

    ''' <summary>
    ''' Maximales Startdatum des Datumswählers. Standard ist 31.12.9999 23:59:59.999
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.Description("Das maximal auswählbare Datum.")>
    <DefaultValue(GetType(DateTime), "31.12.9999")>
    Public Property MaxDate() As DateTime
        Set(value As DateTime)
            ' Like MinDate, this only limits later Value assignments and UpButton steps.
            _MaxDate = value
        End Set
        Get
            Return _MaxDate
        End Get
    End Property

    ''' <summary>
    ''' Horizontales Bewegen an der Grenze in ein andere DateTimeUpDown.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "False")>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.Description("Legt fest, ob mit der Links-Taste an der Grenze das vorherige Control angesprungen wird.")>
    Public Property CursorBoundsLeftOverFlow() As Boolean
        Set(value As Boolean)
            ' Read by the Left key handler when the caret is on the hour field.
            _CursorBoundsLeftOverFlow = value
        End Set
        Get
            Return _CursorBoundsLeftOverFlow
        End Get
    End Property

    ''' <summary>
    ''' Horizontales Bewegen an der Grenze in ein andere DateTimeUpDown.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("Behavior")>
    <DefaultValue(GetType(Boolean), "False")>
    <System.ComponentModel.Description("Legt fest, ob mit der Rechts-Taste an der Grenze das nächste Control angesprungen wird.")>
    Public Property CursorBoundsRightOverFlow() As Boolean
        Set(value As Boolean)
            ' Read by the Right and Space handler at the last field or when the text is empty.
            _CursorBoundsRightOverFlow = value
        End Set
        Get
            Return _CursorBoundsRightOverFlow
        End Get
    End Property

#End Region

#Region "Textänderungsfarbe"

    ''' <summary>
    ''' Festlegung der Textfarbe bei Datenänderung
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Farbe, die eine Änderung des Datenwertes anzeigt.")>
    <DefaultValue(GetType(Color), "Red")>
    <System.ComponentModel.Category("Appearance")>
    Public Property ChangedColor() As Color
        Get
            Return _ChangedColor
        End Get
        Set(value As Color)
            ' A new changed colour shows at once only while the control is dirty.
            _ChangedColor = value
            If _Dirty Then ForeColor = _ChangedColor
        End Set
    End Property

    ''' <summary>
    ''' Festlegung der Textfarbe ohne Datenänderung
    ''' </summary>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Color), "WindowText")>
    <System.ComponentModel.Category("Appearance")>
    <System.ComponentModel.Description("Textfarbe. Entspricht der Vordergrundfarbe einer klassischen TextBox")>
    Public Property BaseColor() As Color
        Get
            Return _BaseColor
        End Get
        Set(value As Color)
            ' A new base colour shows at once only while the control is clean.
            _BaseColor = value
            If _Dirty = False Then ForeColor = _BaseColor
        End Set
    End Property

    ''' <summary>
    ''' Legt fest, ob die Farbe bei Datenänderung aufgeweckt wird.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Legt fest, ob die Farbe bei Datenänderung auf ChangedColor festgelegt wird.")>
    <DefaultValue(GetType(Boolean), "True")>
    <System.ComponentModel.Category("Appearance")>
    Public Property ChangeColorOnDataChanged() As Boolean
        Get
            Return _ChangeColorOnDataChanged
        End Get
        Set(value As Boolean)
            _ChangeColorOnDataChanged = value
            ' Turning colouring on applies the colour for the current dirty state; turning it off
            ' always shows BaseColor.
            If value Then
                Select Case _Dirty
                    Case True
                        ForeColor = _ChangedColor
                    Case False
                        ForeColor = _BaseColor
                End Select
            Else
                ForeColor = _BaseColor
            End If
        End Set
    End Property

    ''' <summary>
    ''' Legt fest, ob die Schrift bei Datenänderung fett geschrieben wird.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("Appearance")>
    <System.ComponentModel.Description("Legt fest, ob die Textauszeichnung geändert wird.")>
    <DefaultValue(GetType(Boolean), "False")>
    Public Property ChangeTextToBoldOnDataChanged() As Boolean
        Get
            Return _ChangeTextToBoldOnDataChanged
        End Get
        Set(value As Boolean)
            ' Only a real change runs this setter, so the default font is captured once each time
            ' the option is switched on.
            If _ChangeTextToBoldOnDataChanged = value Then Exit Property 'Ausführung des Codes nur, wenn nötig
            _ChangeTextToBoldOnDataChanged = value

            Select Case value
                Case True

                    ' The current font is kept as the default, and a bold copy is made from it at
                    ' this moment.
                    _FontDefault = Me.Font
                    _FontBold = New Font(Me.Font, FontStyle.Bold)
                    If _Dirty Then Me.Font = _FontBold

                Case Else

                    ' Switching the option off restores the saved default font and drops both
                    ' stored fonts.
                    If _FontDefault IsNot Nothing Then Me.Font = _FontDefault
                    _FontBold = Nothing
                    _FontDefault = Nothing

            End Select
        End Set
    End Property

#End Region

End Class
