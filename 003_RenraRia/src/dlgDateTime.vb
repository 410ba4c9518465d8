Imports System.Globalization

''' <summary>
''' Dialog zum Eingeben eines Exif-Datums (Aufnahme-, Digitalisierungs- oder Änderungszeit).
''' Das Ergebnis liefert GetExifDateTime im Exif-Format "yyyy:MM:dd HH:mm:ss".
''' </summary>
Public Class dlgDateTime
    Inherits Form

    ''' <summary>
    ''' Exif keeps dates with colons between year, month and day. Parsing and formatting with this
    ''' pattern under InvariantCulture keep the separators the same whatever the UI culture is.
    ''' </summary>
    Private Const ExifDateTimeFormat As String = "yyyy:MM:dd HH:mm:ss"

    ''' <summary>
    ''' The picker shows day.month.year with seconds. This is separate from the Exif layout, which
    ''' only GetExifDateTime produces.
    ''' </summary>
    Private WithEvents _Picker As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "dd.MM.yyyy HH:mm:ss", .Dock = DockStyle.Top}
    Private WithEvents _OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private WithEvents _Cancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal Value As Date)
        Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        Buttons.Controls.Add(_Cancel)
        Buttons.Controls.Add(_OK)
        Controls.Add(_Picker)
        Controls.Add(Buttons)
        AcceptButton = _OK
        CancelButton = _Cancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(260, 70)
        ' DateTimePicker throws when Value lies outside MinDate..MaxDate, for example
        ' Date.MinValue from an unset field. Such values are replaced by the current time before
        ' assignment.
        If Value < _Picker.MinDate OrElse Value > _Picker.MaxDate Then Value = Now
        _Picker.Value = Value
    End Sub

    ''' <param name="ExifValue">Datum im Exif-Format; ist es leer oder ungültig, gilt die aktuelle Zeit.</param>
    Public Sub New(ByVal ExifValue As String)
        ' The string is parsed before chaining, so an empty or unparseable value reaches the main
        ' constructor as Now.
        Me.New(ParseExif(ExifValue))
    End Sub

    Public Sub New(ByVal Value As RenraRia.Types.UTCDateTime)
        ' A missing UTCDateTime falls back to the current local time. Otherwise only its DateTime
        ' property is shown in the picker.
        Me.New(If(Value Is Nothing, Now, Value.DateTime))
    End Sub

    Private Shared Function ParseExif(ByVal ExifValue As String) As Date
        Dim Result As Date
        ' Trailing NUL characters are stripped before whitespace, since Exif ASCII fields are
        ' NUL-terminated. Any text that does not match the exact pattern yields Now instead of
        ' throwing.
        If ExifValue IsNot Nothing AndAlso Date.TryParseExact(ExifValue.TrimEnd(ChrW(0)).Trim, ExifDateTimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, Result) Then Return Result
        Return Now
    End Function

    ''' <summary>
    ''' Value and GetDateTime both return the same picker value.
    ''' </summary>
    Public ReadOnly Property Value As Date
        Get
            Return _Picker.Value
        End Get
    End Property

    Public Function GetDateTime() As Date
        Return _Picker.Value
    End Function

    ' Der Dialog fragt keinen UTC-Versatz ab: die Zeit gilt ohne Versatz.
    Public ReadOnly Property HasGuiltyUTCOffset As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The result carries only the picker's DateTime and sets no offset, in line with
    ''' HasGuiltyUTCOffset returning False.
    ''' </summary>
    Public Function GetUTCTime() As RenraRia.Types.UTCDateTime
        Return New RenraRia.Types.UTCDateTime() With {.DateTime = _Picker.Value}
    End Function

    Public Function GetExifDateTime() As String
        Return _Picker.Value.ToString(ExifDateTimeFormat, CultureInfo.InvariantCulture)
    End Function

End Class
