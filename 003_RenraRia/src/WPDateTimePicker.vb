Imports System.ComponentModel
Imports RenraRia.Dialog.Routinen.TimeBasics

Namespace RenraRia

    ''' <summary>
    ''' Datum und Uhrzeit mit Zeitzone in einem Control: ein WPDateUpDown für das Datum, ein WPTimeUpDown für die
    ''' Uhrzeit, eine Auswahl der Abweichung zu UTC und ein Knopf, der einen Monatskalender aufklappt.
    ''' Welche Teile sichtbar sind, legen ShowDateSpin, ShowTimeSpin, ShowGMTComboBox und ShowMonthCalendarButton fest.
    ''' Der Wert kann über den Index in einem der Formate von DateTimeType gelesen und gesetzt werden.
    ''' </summary>
    <DefaultEvent("DataChanged")>
    Public Class WPDateTimePicker
        Inherits UserControl

#Region "Resources"
        ''' <summary>
        ''' Each member is an index into the array that GetLocalResources returns, so the enum and
        ''' both text arrays must keep the same order and length; DateRangeError is index 0 and
        ''' picks the single entry.
        ''' </summary>
        Public Enum ResourceIndex
            DateRangeError
        End Enum

        ''' <summary>
        ''' Any culture name starting with "de" gets the German text; every other name, including
        ''' Nothing or an empty string, falls back to English.
        ''' </summary>
        Public Shared Function GetLocalResources(ByVal cultureName As String) As String()
            If cultureName IsNot Nothing AndAlso cultureName.StartsWith("de") Then
                Return {"Das Datum liegt außerhalb des erlaubten Bereichs."}
            End If
            Return {"The date is outside the allowed range."}
        End Function

        ''' <summary>
        ''' Builds a new array for each call and reads the application culture each time, so a
        ''' culture change shows up on the next call.
        ''' </summary>
        Public Shared Function ResourceString(ByVal index As ResourceIndex) As String
            Return GetLocalResources(My.Application.Culture.Name)(index)
        End Function
#End Region

        Public Event DataChanged(ByVal sender As Control)
        Public Event DataChanging(ByVal sender As Control)
        Public Event AbortEdit(ByVal sender As Control)
        Public Event ValueChanged(ByVal sender As Object)

        ''' <summary>
        ''' WithEvents lets the Handles clauses below catch change, abort and key events from the
        ''' parts; the calendar and its drop-down stay Nothing until the button is first clicked.
        ''' </summary>
        Private WithEvents _DatePart As WPDateUpDown
        Private WithEvents _TimePart As WPTimeUpDown
        Private WithEvents _GMT As WPComboBox
        Private WithEvents _CalendarButton As Button
        Private WithEvents _Calendar As MonthCalendar
        Private _CalendarDropDown As ToolStripDropDown
        ''' <summary>
        ''' Becomes True on the first user change since the value was last set or reset; DataChanged
        ''' is raised only on that first change.
        ''' </summary>
        Private _Dirty As Boolean = False
        ''' <summary>
        ''' True while this control changes its own parts, so the change events they raise are not
        ''' taken as user edits.
        ''' </summary>
        Private _Intern As Boolean = False

        Public Sub New()
            ' Guards the build so that choosing the initial zone entry does not count as a user
            ' change.
            _Intern = True
            Try
                _DatePart = New WPDateUpDown With {.Dock = DockStyle.Left, .Width = 90, .BorderStyle = BorderStyle.None}
                _TimePart = New WPTimeUpDown With {.Dock = DockStyle.Left, .Width = 80, .BorderStyle = BorderStyle.None}
                _GMT = New WPComboBox With {.Dock = DockStyle.Left, .Width = 70, .DropDownStyle = ComboBoxStyle.DropDownList}
                _CalendarButton = New Button With {.Dock = DockStyle.Left, .Width = 20, .Text = "…", .FlatStyle = FlatStyle.Flat}
                ' Abweichungen zu UTC in Viertelstunden von -12:00 bis +14:00
                For quarter As Integer = -48 To 56
                    ' Quarters from -48 to 56 give -720 to +840 minutes, i.e. 105 entries from
                    ' "-12:00" to "+14:00".
                    _GMT.Items.Add(FormatOffset(TimeSpan.FromMinutes(quarter * 15)))
                Next
                ' BaseUtcOffset is the standard offset without daylight saving, so the preset zone
                ' ignores the season.
                _GMT.SelectedItem = FormatOffset(TimeZoneInfo.Local.BaseUtcOffset)
                ' With Dock Left, controls later in the collection are docked first, so the visual
                ' order from the left is date, time, zone, then the button.
                Controls.AddRange(New Control() {_CalendarButton, _GMT, _TimePart, _DatePart})
                Height = _DatePart.Height
            Finally
                _Intern = False
            End Try
        End Sub

#Region "Sichtbare Teile"
        <Category("Appearance"), DefaultValue(True)>
        Public Property ShowDateSpin As Boolean
            Get
                ' Hiding a part also changes IsEmpty, which counts a hidden part as empty.
                Return _DatePart.Visible
            End Get
            Set(value As Boolean)
                _DatePart.Visible = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(True)>
        Public Property ShowTimeSpin As Boolean
            Get
                Return _TimePart.Visible
            End Get
            Set(value As Boolean)
                _TimePart.Visible = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(True)>
        Public Property ShowGMTComboBox As Boolean
            Get
                Return _GMT.Visible
            End Get
            Set(value As Boolean)
                _GMT.Visible = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(True)>
        Public Property ShowMonthCalendarButton As Boolean
            Get
                Return _CalendarButton.Visible
            End Get
            Set(value As Boolean)
                _CalendarButton.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Die Auswahl der Zeitzone.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property GMTControl As WPComboBox
            Get
                ' Selection changes made through this combo box outside the control's own setters
                ' are counted as user edits, because _Intern is not set for them.
                Return _GMT
            End Get
        End Property
#End Region

#Region "Wert"
        ''' <summary>
        ''' Datum und Uhrzeit. Date.MinValue leert beide Teile.
        ''' </summary>
        <Category("Data")>
        Public Property Value As Date
            Get
                ' Joins the date portion of the date part with the time of day of the time part;
                ' the time part keeps its time on the Date.MinValue base set below.
                Return _DatePart.Value.Date.Add(_TimePart.Value.TimeOfDay)
            End Get
            Set(value As Date)
                _Intern = True
                Try
                    ' Date.MinValue clears the date part; any other value keeps only its date.
                    _DatePart.Value = If(value = Date.MinValue, Date.MinValue, value.Date)
                    ' A time of exactly 00:00:00 is stored as Date.MinValue, the same value used
                    ' to clear, so midnight is shown as an empty time.
                    _TimePart.Value = If(value.TimeOfDay = TimeSpan.Zero, Date.MinValue, Date.MinValue.Add(value.TimeOfDay))
                Finally
                    _Intern = False
                End Try
                ' A value set in code becomes the new unchanged baseline, which also resets the
                ' parts' Dirty flags.
                Dirty = False
            End Set
        End Property

        ''' <summary>
        ''' Abweichung zu UTC.
        ''' </summary>
        <Category("Data")>
        Public Property TimeZone As TimeSpan
            Get
                Dim offset As TimeSpan
                ' The list entries look like "+02:00"; TrimStart removes the plus sign so TryParse
                ' reads "02:00" as two hours, while "-05:30" parses as a negative span. No
                ' selection or an unreadable entry yields zero.
                If _GMT.SelectedItem IsNot Nothing AndAlso TimeSpan.TryParse(CStr(_GMT.SelectedItem).TrimStart("+"c), offset) Then Return offset
                Return TimeSpan.Zero
            End Get
            Set(value As TimeSpan)
                _Intern = True
                Try
                    ' Uses the same formatting as the list entries so the text can match one;
                    ' unlike Value, this setter leaves Dirty unchanged.
                    _GMT.SelectedItem = FormatOffset(value)
                Finally
                    _Intern = False
                End Try
            End Set
        End Property

        <Category("Behavior")>
        Public Property MinDate As Date
            Get
                Return _DatePart.MinDate
            End Get
            Set(value As Date)
                _DatePart.MinDate = value
            End Set
        End Property

        <Category("Behavior")>
        Public Property MaxDate As Date
            Get
                Return _DatePart.MaxDate
            End Get
            Set(value As Date)
                _DatePart.MaxDate = value
            End Set
        End Property

        <Category("Appearance")>
        Public Property BaseColor As Color
            Get
                Return _DatePart.BaseColor
            End Get
            Set(value As Color)
                ' Only the date and time parts take the colour, and the getter reads it back from
                ' the date part.
                _DatePart.BaseColor = value
                _TimePart.BaseColor = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt an, ob der Wert seit dem letzten Setzen geändert wurde.
        ''' </summary>
        <Browsable(False)>
        Public Property Dirty As Boolean
            Get
                Return _Dirty
            End Get
            Set(value As Boolean)
                ' Passes the flag to both spin parts so their own change tracking restarts as
                ' well.
                _Dirty = value
                _DatePart.Dirty = value
                _TimePart.Dirty = value
            End Set
        End Property

        Public Function IsDateEmpty() As Boolean
            Return _DatePart.IsEmpty()
        End Function

        Public Function IsTimeEmpty() As Boolean
            Return _TimePart.IsEmpty()
        End Function

        Public Function IsEmpty() As Boolean
            ' True when every visible part is empty; with ShowTimeSpin off and an empty date it is
            ' True whatever the time part holds.
            Return (Not _DatePart.Visible OrElse _DatePart.IsEmpty()) AndAlso (Not _TimePart.Visible OrElse _TimePart.IsEmpty())
        End Function

        <Category("Data")>
        Public Overrides Property Text As String
            Get
                Return Item(DateTimeType.Standard)
            End Get
            Set(value As String)
                Item(DateTimeType.Standard) = value
            End Set
        End Property

        ''' <summary>
        ''' Der Wert als Text im angegebenen Format (IPTC, Exif, XMP, RSS). Ein leerer Text leert das Control,
        ''' ein Text, der sich im Format nicht lesen lässt, ändert nichts.
        ''' </summary>
        Default Public Property Item(ByVal format As DateTimeType) As String
            Get
                ' An empty control gives an empty string instead of a formatted Date.MinValue.
                If IsEmpty() Then Return String.Empty
                Return FormatValue(Value, TimeZone, format)
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    Me.Value = Date.MinValue
                    Return
                End If
                Dim parsed As Date
                ' The standard format is parsed with the current culture and leaves the zone as it
                ' is; text that cannot be parsed changes nothing.
                If format = DateTimeType.Standard Then
                    If Date.TryParse(value, parsed) Then Me.Value = parsed
                    Return
                End If
                Dim time As Types.UTCDateTime = Types.UTCDateTime.FromString(value, format)
                ' FromString returning Nothing means the text did not fit the format, so the
                ' control keeps its value.
                If time Is Nothing Then Return
                ' Value is set first, which resets Dirty, and only then the zone from the parsed
                ' offset.
                Me.Value = time.DateTime
                TimeZone = time.UTC
            End Set
        End Property

        ''' <summary>
        ''' Zeigt einen im Format gespeicherten Wert so an, wie das Control ihn darstellt; ein unlesbarer Wert bleibt, wie er ist.
        ''' </summary>
        Public Shared Function DisplayFormattedValue(ByVal value As String, ByVal format As DateTimeType) As String
            If String.IsNullOrEmpty(value) Then Return String.Empty
            Dim time As Types.UTCDateTime = Nothing
            ' Any exception while parsing is swallowed, so unreadable input is returned unchanged
            ' below.
            Try
                time = Types.UTCDateTime.FromString(value, format)
            Catch
            End Try
            If time Is Nothing Then Return value
            Return time.ToString()
        End Function

        Private Shared Function FormatOffset(ByVal offset As TimeSpan) As String
            ' The sign comes from the comparison and Duration gives the absolute value; the
            ' backslash makes the colon literal, so -5.5 hours gives "-05:30" and zero gives
            ' "+00:00".
            Return If(offset < TimeSpan.Zero, "-", "+") & offset.Duration.ToString("hh\:mm")
        End Function

        Private Shared Function FormatValue(ByVal value As Date, ByVal offset As TimeSpan, ByVal format As DateTimeType) As String
            ' The invariant culture keeps separators and the English day and month names in RSS
            ' independent of the user's settings.
            Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Select Case format
                Case DateTimeType.IPTCDate
                    Return value.ToString("yyyyMMdd", inv)
                Case DateTimeType.IPTCTime
                    ' A time of 14:05:09 at offset +02:00 gives "140509+0200", with the colon
                    ' removed from the offset.
                    Return value.ToString("HHmmss", inv) & FormatOffset(offset).Replace(":", "")
                Case DateTimeType.ExifDateTime
                    Return value.ToString("yyyy:MM:dd HH:mm:ss", inv)
                Case DateTimeType.ExifDateTime0231
                    Return value.ToString("yyyy:MM:dd HH:mm:ss", inv) & FormatOffset(offset)
                Case DateTimeType.XMPDate
                    Return value.ToString("yyyy-MM-dd", inv)
                Case DateTimeType.XMPDateTime
                    Return value.ToString("yyyy-MM-ddTHH:mm:ss", inv)
                Case DateTimeType.XMPDateTimeZ, DateTimeType.XMPStandard
                    Return value.ToString("yyyy-MM-ddTHH:mm:ss", inv) & FormatOffset(offset)
                Case DateTimeType.XMPFull
                    Return value.ToString("yyyy-MM-ddTHH:mm:ss.fff", inv) & FormatOffset(offset)
                Case DateTimeType.RSS
                    ' The trailing space in the pattern separates the time from the colon-free
                    ' offset, e.g. "... 14:05:09 +0100".
                    Return value.ToString("ddd, dd MMM yyyy HH:mm:ss ", inv) & FormatOffset(offset).Replace(":", "")
                Case Else
                    ' Standard and any other format fall back to the current culture's default
                    ' text.
                    Return value.ToString()
            End Select
        End Function
#End Region

#Region "Änderungen"
        ''' <summary>
        ''' Wird bei jeder Änderung durch den Benutzer aufgerufen.
        ''' </summary>
        Protected Overridable Sub InternDirty()
            ' DataChanging fires on every user change, DataChanged only on the first one since the
            ' value was last clean.
            RaiseEvent DataChanging(Me)
            If Not _Dirty Then
                _Dirty = True
                RaiseEvent DataChanged(Me)
            End If
        End Sub

        Private Sub Part_DataChanging(ByVal sender As Control) Handles _DatePart.DataChanging, _TimePart.DataChanging
            If Not _Intern Then InternDirty()
        End Sub

        Private Sub _GMT_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _GMT.SelectedIndexChanged
            If Not _Intern Then InternDirty()
        End Sub

        Private Sub Part_AbortEdit(ByVal sender As Control) Handles _DatePart.AbortEdit, _TimePart.AbortEdit
            RaiseEvent AbortEdit(Me)
        End Sub

        ''' <summary>
        ''' Passing the key to OnKeyDown lets handlers of this control's KeyDown see keys typed in
        ''' the parts; Return raises ValueChanged unless one of them set Handled.
        ''' </summary>
        Private Sub Part_KeyDown(sender As Object, e As KeyEventArgs) Handles _DatePart.KeyDown, _TimePart.KeyDown
            OnKeyDown(e)
            If e.KeyCode = Keys.Return AndAlso Not e.Handled Then RaiseEvent ValueChanged(Me)
        End Sub

        Protected Overrides Sub OnBackColorChanged(e As EventArgs)
            ' Only the spin parts follow the back colour; the zone list and button keep their own.
            _DatePart.BackColor = BackColor
            _TimePart.BackColor = BackColor
            MyBase.OnBackColorChanged(e)
        End Sub

        Private Sub _CalendarButton_Click(sender As Object, e As EventArgs) Handles _CalendarButton.Click
            ' The calendar and drop-down are built once on the first click and reused afterwards.
            If _Calendar Is Nothing Then
                _Calendar = New MonthCalendar With {.MaxSelectionCount = 1}
                _CalendarDropDown = New ToolStripDropDown
                _CalendarDropDown.Items.Add(New ToolStripControlHost(_Calendar))
            End If
            ' An empty date part leaves the calendar on whatever it showed before.
            If Not _DatePart.IsEmpty() Then _Calendar.SetDate(_DatePart.Value)
            ' Opens the drop-down just below the control, aligned with its left edge.
            _CalendarDropDown.Show(Me, New Point(0, Height))
        End Sub

        Private Sub _Calendar_DateSelected(sender As Object, e As DateRangeEventArgs) Handles _Calendar.DateSelected
            _CalendarDropDown.Close()
            ' The date is set under _Intern so the part's own change event is ignored, and
            ' InternDirty is then called once explicitly; the time part is left untouched.
            _Intern = True
            Try
                _DatePart.Value = e.Start.Date
            Finally
                _Intern = False
            End Try
            InternDirty()
            RaiseEvent ValueChanged(Me)
        End Sub
#End Region

    End Class

End Namespace
