' Holds a wall-clock date and time together with its UTC bias, and converts it to and from the
' text layouts used for IPTC, Exif, XMP and RSS. The constructors and FromString fill the two
' pieces of state, mv_DateTime and the UTC field. The bias comes either from text parsed by
' ParseOffset or from the local zone's bias for that date. Time-only values sit on ZeroDate, so
' Add can attach the date later. ToString, XMPTime, RSSTime and UTCOffset all cut the bias text
' out of UTC.ToString, and the CType operators convert to a local Date or to text.
Imports System.Xml.Serialization, System.IO

Namespace RenraRia.Types
''' <summary>
''' Represents a DateTime Value including the UTC-Bias
''' </summary>
<DebuggerDisplay("UTCDateTime: {ToString}")>
Partial Public Class UTCDateTime
    ''' <summary>
    ''' Leaves mv_DateTime at Date.MinValue and UTC at zero, so Add can still attach a date.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <param name="Value">Date and time.</param>
    ''' <param name="Offset">UTC-Bias as ±hh:mm (any delimiter or none); Nothing or empty: the local bias of the date.</param>
    Public Sub New(ByVal Value As Date, ByVal Offset As String)
        mv_DateTime = Value
        ' Unlike the DateTime setter, the bias comes from the text, and the value is stored
        ' unchanged, not converted.
        UTC = ParseOffset(Offset, Value)
    End Sub

    ''' <summary>Date and time with the local UTC-Bias.</summary>
    Public Sub New(ByVal Value As Date)
        DateTime = Value
    End Sub

    ''' <summary>Date and time as text (see <see cref="FromString"/>).</summary>
    Public Sub New(ByVal Value As String)
        ' Value must be non-empty: FromString returns Nothing for empty or Nothing text, and
        ' reading Parsed.mv_DateTime then throws NullReferenceException.
        Dim Parsed As UTCDateTime = FromString(Value, Dialog.Routinen.TimeBasics.DateTimeType.Standard)
        mv_DateTime = Parsed.mv_DateTime
        UTC = Parsed.UTC
    End Sub

    ''' <summary>IPTC time HHMMSS±hhmm.</summary>
    ''' <param name="OffsetHours">Hours of the UTC-Bias; Int32.MaxValue: no bias given, so the time is UTC.</param>
    Public Sub New(ByVal Hour As Integer, ByVal Minute As Integer, ByVal Second As Integer, ByVal OffsetHours As Integer, ByVal OffsetMinutes As Integer)
        ' The time sits on ZeroDate (year 1), so only its time of day is meaningful until Add
        ' supplies a date.
        mv_DateTime = ZeroDate.Add(New TimeSpan(Hour, Minute, Second))
        ' The minutes take the sign of the hours, so (-5, 30) becomes -05:30. A bias between zero
        ' and minus one hour cannot be expressed, since its hours are 0.
        If OffsetHours <> Int32.MaxValue Then UTC = New TimeSpan(OffsetHours, If(OffsetHours < 0, -OffsetMinutes, OffsetMinutes), 0)
    End Sub

    ''' <summary>
    ''' Keeps only the digits: the first two are hours, and the next two are minutes when at least
    ''' four digits exist; extra digits are ignored. For example "+05:30" gives "0530", that is 5 h
    ''' 30 min, and "-0800" gives 8 h, negated to -08:00. Hours must have two digits, because "5:30"
    ''' yields "530" and is read as 53 hours.
    ''' </summary>
    Private Shared Function ParseOffset(ByVal Offset As String, ByVal Value As Date) As TimeSpan
        Dim Digits As String = If(Offset Is Nothing, "", New String(Offset.Where(AddressOf Char.IsDigit).ToArray()))
        ' Nothing, empty or single-digit text falls back to the local bias for that very date, so
        ' daylight saving follows the date.
        If Digits.Length < 2 Then Return TimeZone.CurrentTimeZone.GetUtcOffset(Value)
        Dim Bias As New TimeSpan(CInt(Digits.Substring(0, 2)), If(Digits.Length >= 4, CInt(Digits.Substring(2, 2)), 0), 0)
        ' Offset cannot be Nothing here, because at least two digits were found in it.
        If Offset.TrimStart().StartsWith("-") Then Bias = Bias.Negate()
        Return Bias
    End Function
    Public Overrides Function ToString() As String
        Dim UTCOffset As String = UTC.ToString
        ' A non-negative TimeSpan formats as hh:mm:ss (8 characters) and a negative one with a
        ' leading minus (9). The first case prefixes a marker and keeps hh:mm, and the second
        ' keeps the six characters -hh:mm.
        Select Case UTCOffset.Length
            Case 8 : UTCOffset = qi.gdo("*") + Left(UTCOffset, 5)
            Case Else : UTCOffset = Left(UTCOffset, 6)
        End Select
        Dim sFormattedDateAndTime As String = FormatDateTime(mv_DateTime, vbGeneralDate)
        ' The bias is appended only when some time part is nonzero, so a value at exactly midnight
        ' prints as its general date form alone.
        Return sFormattedDateAndTime & CStr(IIf((mv_DateTime.Hour > 0) OrElse (mv_DateTime.Minute > 0) OrElse (mv_DateTime.Second > 0) OrElse (mv_DateTime.Millisecond > 0), qi.gdo("%Ĭɖ͖т") + UTCOffset + qi.gdo("("), qi.gdo("")))
    End Function
    Public Shared Function FromString(Time As String, Type As RenraRia.Dialog.Routinen.TimeBasics.DateTimeType) As UTCDateTime
        If String.IsNullOrEmpty(Time) Then Return Nothing
        Dim Offset As UTCDateTime = Nothing
        Select Case Type
            Case Dialog.Routinen.TimeBasics.DateTimeType.IPTCDate
                Try
                    ' Select Case with a constant matches when the trimmed length equals it, so
                    ' only yyyyMMdd text is parsed. Other lengths return Nothing, and so does an
                    ' invalid month or day, through the Catch.
                    Select Case 8
                        Case Time.Trim.Length
                            If IsNumeric(Time) Then
                                Dim BuildingDate As New Date(CInt(Time.Substring(0, 4)), CInt(Time.Substring(4, 2)), CInt(Time.Substring(6, 2)))
                                Offset = New UTCDateTime(BuildingDate, Nothing)
                                Return Offset
                            End If
                    End Select
                Catch
                    Offset = Nothing
                    Return Offset
                End Try
                Return Nothing
            Case Dialog.Routinen.TimeBasics.DateTimeType.IPTCTime
                Select Case 6
                    Case Time.Trim.Length
                        If IsNumeric(Time) Then
                            Try
                                Offset = New UTCDateTime(ZeroDate.Add(New TimeSpan(CInt(Time.Substring(0, 2)), CInt(Time.Substring(2, 2)), CInt(Time.Substring(4, 2)))), Nothing)
                            Catch
                                Return Nothing
                            End Try
                            Return Offset
                        End If
                End Select
                ' An 11-character form HHmmss plus a sign, two hour digits and two minute digits
                ' is rebuilt as sign, hours, separator and minutes, which ParseOffset reduces to
                ' digits again.
                Select Case 11
                    Case Time.Trim.Length
                        If IsNumeric(Time.Replace(qi.gdo("*"), qi.gdo("")).Replace(qi.gdo(","), qi.gdo(""))) Then
                            Try
                                Offset = New UTCDateTime(ZeroDate.Add(New TimeSpan(CInt(Time.Substring(0, 2)), CInt(Time.Substring(2, 2)), CInt(Time.Substring(4, 2)))), (Time.Substring(6, 3) & qi.gdo(";") & Time.Substring(9, 2)))
                            Catch
                                Return Nothing
                            End Try
                            Return Offset
                        End If
                End Select
                Return Nothing
            Case Dialog.Routinen.TimeBasics.DateTimeType.ExifDateTime
                Dim BuildingDate As Date
                Try
                    ' The fields are read at fixed positions 0, 5, 8, 11, 14 and 17, and the
                    ' separators between them are not checked.
                    BuildingDate = New Date(CInt(Time.Substring(0, 4)), CInt(Time.Substring(5, 2)), CInt(Time.Substring(8, 2)))
                    BuildingDate = BuildingDate.Add(New TimeSpan(CInt(Time.Substring(11, 2)), CInt(Time.Substring(14, 2)), CInt(Time.Substring(17, 2))))
                Catch
                End Try
                ' Never returns Nothing: a failure keeps whatever BuildingDate reached, that is
                ' Date.MinValue if the date part failed or the date without time if the time part
                ' failed, with the local bias.
                Return New UTCDateTime(BuildingDate, Nothing)
            Case Dialog.Routinen.TimeBasics.DateTimeType.XMPDate
                ' There is no Try here, so malformed text throws to the caller.
                Return New UTCDateTime(New Date(CInt(Time.Substring(0, 4)), CInt(Time.Substring(5, 2)), CInt(Time.Substring(8, 2))), Nothing)
            ' This case has no body, so XMPTime text, like any type without a case, leaves the
            ' Select and reaches the token parse below.
            Case Dialog.Routinen.TimeBasics.DateTimeType.XMPTime
            Case Dialog.Routinen.TimeBasics.DateTimeType.XMPDateTime, Dialog.Routinen.TimeBasics.DateTimeType.XMPDateTimeZ
                Dim BuildingDate As Date
                Try
                    BuildingDate = New Date(CInt(Time.Substring(0, 4)), CInt(Time.Substring(5, 2)), CInt(Time.Substring(8, 2)))
                    ' Only the first 19 characters are read, so any zone designator after the
                    ' seconds is ignored and the local bias is used.
                    BuildingDate = BuildingDate.Add(New TimeSpan(CInt(Time.Substring(11, 2)), CInt(Time.Substring(14, 2)), CInt(Time.Substring(17, 2))))
                Catch
                End Try
                Return New UTCDateTime(BuildingDate, Nothing)
            Case Dialog.Routinen.TimeBasics.DateTimeType.XMPStandard, Dialog.Routinen.TimeBasics.DateTimeType.XMPFull
                Dim OffsetString As String = qi.gdo("")
                Dim BuildingDate As Date
                Try
                    BuildingDate = New Date(CInt(Time.Substring(0, 4)), CInt(Time.Substring(5, 2)), CInt(Time.Substring(8, 2)))
                    BuildingDate = BuildingDate.Add(New TimeSpan(CInt(Time.Substring(11, 2)), CInt(Time.Substring(14, 2)), CInt(Time.Substring(17, 2))))
                    Dim Pos As Integer = 19
                    ' A dot after the seconds starts a fraction. The loop stops at the first
                    ' non-digit, converts the n digits to milliseconds and moves Pos there. For
                    ' example ".25+02:00" stops at the plus sign: 25/10^2*1000 = 250 ms, and the
                    ' bias text is "+02:00".
                    If Time(19) = "."c Then
                        Pos = Time.Length
                        For i As Integer = 20 To (Time.Length - 1)
                            Select Case Time(i)
                                Case "0"c To "9"c
                                Case Else
                                    BuildingDate = BuildingDate.AddMilliseconds(CDbl(Time.Substring(20, i - 20)) / 10 ^ (i - 20) * 1000)
                                    Pos = i
                                    Exit For
                            End Select
                        Next
                    End If
                    If Pos < Time.Length Then
                        Select Case Time(Pos)
                            Case "+"c, "-"c
                                ' Exactly six characters are taken. A shorter tail throws
                                ' ArgumentOutOfRangeException, is swallowed, and keeps the initial
                                ' OffsetString.
                                OffsetString = Time.Substring(Pos, 6)
                        End Select
                    End If
                Catch ex As ArgumentOutOfRangeException
                Catch
                End Try
                Try
                    Offset = New UTCDateTime(BuildingDate, OffsetString)
                Catch
                    Return Nothing
                End Try
                Return Offset
            Case Dialog.Routinen.TimeBasics.DateTimeType.RSS
                Try
                    Dim pos As Integer
                    pos = Time.LastIndexOf(" "c)
                    Dim BuildingDate As Date
                    ' The text splits at its last space. Text without a space gives pos -1, and
                    ' the Substring throws into the outer Catch, returning Nothing. A date that
                    ' fails TryParse becomes Date.MinValue.
                    Date.TryParse(Time.Substring(0, pos), BuildingDate)
                    Dim Offset2 As String = Time.Substring(pos + 1)
                    Try
                        ' A numeric tail such as "+0200" is rebuilt into sign and hours, separator
                        ' and minutes. A numeric tail that is too short throws
                        ' ArgumentOutOfRangeException, and the value gets the local bias instead.
                        If IsNumeric(Offset2) Then
                            Offset = New UTCDateTime(BuildingDate, Time.Substring(pos + 1, 3) & qi.gdo(";") & Time.Substring(pos + 4, 2))
                            Return Offset
                        End If
                        Select Case Offset2.Trim.ToUpper
                            Case qi.gdo("Dŏɕ")
                                Offset = New UTCDateTime(BuildingDate, qi.gdo(""))
                                Return Offset
                        End Select
                        ' A zone word other than the single one recognised above gives Nothing.
                        Return Nothing
                    Catch ex As ArgumentOutOfRangeException
                        Offset = New UTCDateTime(BuildingDate, Nothing)
                        Return Offset
                    End Try
                Catch
                    Return Nothing
                End Try
        End Select
        Dim DetectOffsetDelim As String = qi.gdo("")
        Dim ResultDate As Date
        ' The text is normalised by replacing marker pairs and then split into pieces on a fixed
        ' set of separators, dropping empty pieces.
        Dim DateStringsArray() As String = Time.Replace(qi.gdo("/ġ"), qi.gdo(",")).Replace(qi.gdo(")ġ"), qi.gdo("*")).Replace(qi.gdo("*"), qi.gdo("""Ī")).Replace(qi.gdo(","), qi.gdo("""Ĭ")).Split({qi.gdo("!"), qi.gdo(")"), qi.gdo("("), qi.gdo("Dŏɕ"), qi.gdo("VŖɂ")}, StringSplitOptions.RemoveEmptyEntries)
        For Each CurTimeStringPart As String In DateStringsArray
            ' Select Case True takes the first matching case, so a piece carrying the bias markers
            ' is never parsed as a time. A later date piece overwrites ResultDate, and a failed
            ' TryParse resets it to Date.MinValue, losing any time added before. The date must
            ' therefore come before the time.
            Select Case True
                Case CurTimeStringPart.Contains(qi.gdo("*")) AndAlso CurTimeStringPart.Contains(qi.gdo(";")), CurTimeStringPart.Contains(qi.gdo(",")) AndAlso CurTimeStringPart.Contains(qi.gdo(";"))
                    DetectOffsetDelim = CurTimeStringPart
                Case CurTimeStringPart.Contains(qi.gdo("/"))
                    Date.TryParse(CurTimeStringPart, ResultDate)
                Case CurTimeStringPart.Contains(qi.gdo(";"))
                    Dim BuildingTime As Date
                    If Date.TryParse(CurTimeStringPart, BuildingTime) Then ResultDate = ResultDate.Add(BuildingTime.TimeOfDay)
            End Select
        Next
        ' If no bias piece was found, DetectOffsetDelim keeps its initial value for ParseOffset.
        Return New UTCDateTime(ResultDate, DetectOffsetDelim)
    End Function
    ''' <summary>
    ''' Public and writable. Add relies on its year being 1 to spot values that have no date yet.
    ''' </summary>
    Public Shared ZeroDate As Date = Date.MinValue
    ''' <summary>
    ''' XMP Specific Time Representation
    ''' </summary>
    Public Function XMPTime() As String
        Dim Offset As String = UTC.ToString

        Select Case Offset.Contains(qi.gdo(","))
            Case False : Offset = qi.gdo("*") & Offset
        End Select
        ' UTC.ToString gives hh:mm:ss, with a leading minus when negative. After the conditional
        ' prefix, cutting to six characters drops the seconds of the bias.
        Offset = Offset.Substring(0, 6)
        ' The year is not padded, so a time-only value on ZeroDate starts with "1". Milliseconds
        ' are appended only when above zero, and their formatted text is cut to its first two
        ' characters.
        Return mv_DateTime.Year.ToString & CStr(qi.gdo(",")) & CStr(mv_DateTime.Month.ToString(qi.gdo("2ı"))) & CStr(qi.gdo(",")) & CStr(mv_DateTime.Day.ToString(qi.gdo("2ı"))) & CStr(qi.gdo("U")) & CStr(mv_DateTime.Hour.ToString(qi.gdo("2ı"))) & CStr(qi.gdo(";")) & CStr(mv_DateTime.Minute.ToString(qi.gdo("2ı"))) & CStr(qi.gdo(";")) & CStr(mv_DateTime.Second.ToString(qi.gdo("2ı"))) & CStr(IIf(mv_DateTime.Millisecond > 0, qi.gdo("/") + mv_DateTime.Millisecond.ToString(qi.gdo("3Ĳȱ")).Substring(0, 2), qi.gdo(""))) & CStr(Offset)
    End Function

    Public Function XMPTimeShort() As String
        ' Same layout as XMPTime, but ends with a fixed suffix instead of the stored bias.
        Return CStr(mv_DateTime.Year.ToString & CStr(qi.gdo(",")) & CStr(mv_DateTime.Month.ToString(qi.gdo("2ı"))) & CStr(qi.gdo(",")) & CStr(mv_DateTime.Day.ToString(qi.gdo("2ı"))) & CStr(qi.gdo("U")) & CStr(mv_DateTime.Hour.ToString(qi.gdo("2ı"))) & CStr(qi.gdo(";")) & CStr(mv_DateTime.Minute.ToString(qi.gdo("2ı"))) & CStr(qi.gdo(";")) & CStr(mv_DateTime.Second.ToString(qi.gdo("2ı"))) & CStr(IIf(mv_DateTime.Millisecond > 0, qi.gdo("/") + mv_DateTime.Millisecond.ToString(qi.gdo("3Ĳȱ")).Substring(0, 2), qi.gdo(""))) & CStr(qi.gdo("[")))
    End Function

    Public Function RSSTime() As String
        Dim Offset As String = UTC.ToString
        Select Case Offset.Length
            Case 8 : Offset = qi.gdo("*") + Offset.Substring(0, 5)
            Case Else : Offset = Offset.Substring(0, 6)
        End Select
        Offset = qi.gdo("!") + Offset.Replace(qi.gdo(";"), qi.gdo(""))
        ' A culture created from a fixed name formats the date, so the output does not follow the
        ' current thread culture.
        Return mv_DateTime.ToString(qi.gdo(""), System.Globalization.CultureInfo.CreateSpecificCulture(qi.gdo("`ŪȮ͗ђ"))) + Offset
    End Function

    ''' <summary>
    ''' Wall-clock time in the zone given by UTC; it is never converted when stored.
    ''' </summary>
    Private mv_DateTime As Date
    Public Property DateTime() As Date
        Get
            Return mv_DateTime
        End Get
        Set(value As Date)
            ' Any bias parsed earlier is replaced by the local bias for the new value.
            UTC = TimeZone.CurrentTimeZone.GetUtcOffset(value)
            mv_DateTime = value
        End Set
    End Property
    ''' <summary>
    ''' Gets the Zulu (Greenwich Time since we are located in Germany where BIAS is: UTC+1 is to be subtracted from DateTime
    ''' </summary>
    ''' <returns>
    ''' Date which represents Greenwhich Time/GMT
    ''' </returns>
    Public ReadOnly Property Zulu() As Date
        Get
            ' Subtracts the bias: 14:00 with +02:00 gives 12:00, and 07:00 with -05:00 gives
            ' 12:00. A positive bias on a time near Date.MinValue falls below MinValue and throws
            ' ArgumentOutOfRangeException.
            Return mv_DateTime - UTC
        End Get
    End Property
    Public UTC As TimeSpan
    Public ReadOnly Property UTCOffset(Optional WithoutDelimeter As Boolean = False) As String
        Get
            Dim tOffset As String = UTC.ToString
            If WithoutDelimeter Then
                Select Case tOffset.Length
                    ' Without the delimiter, only the hours are returned, so +05:30 yields just
                    ' the hour part.
                    Case 8 : Return qi.gdo("*") + tOffset.Substring(0, 2)
                    Case Else : Return tOffset.Substring(0, 3)
                End Select
            End If
            Select Case tOffset.Length
                Case 8 : Return qi.gdo("*") + tOffset.Substring(0, 5)
                Case Else : Return tOffset.Substring(0, 6)
            End Select
        End Get
    End Property
    Public Sub Add(Value As Date)
        Select Case mv_DateTime.Year
            ' Acts only when the year is 1, as for time-only values built on ZeroDate. It then
            ' combines Value's date with the stored time of day and keeps the bias; any other
            ' value is left unchanged.
            Case 1 : mv_DateTime = Value.Date.Add(mv_DateTime.TimeOfDay)
        End Select
    End Sub
    Public Shared Narrowing Operator CType(ByVal Value As UTCDateTime) As Date
        ' Converts to local wall-clock time: with 14:00 at +02:00 and a local bias of +01:00 on
        ' that date, the difference is 1 h, giving 13:00. A Nothing Value throws
        ' NullReferenceException.
        Dim tDiff As TimeSpan = Value.UTC - TimeZone.CurrentTimeZone.GetUtcOffset(Value.DateTime)
        Return Value.DateTime - tDiff
    End Operator
    Public Shared Narrowing Operator CType(ByVal Value As Date) As UTCDateTime
        ' The bias becomes the local one for that date, through ParseOffset's fallback.
        Return New UTCDateTime(Value, Nothing)
    End Operator
    Public Shared Narrowing Operator CType(ByVal Value As UTCDateTime) As String
        Return Value.ToString
    End Operator
End Class
End Namespace
