Namespace Search
''' <summary>
''' A search class with the purpose to search for given Date and Time values
''' esp. on Exif fields and file changing fields.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class ExifDateTimeDefinitionMaster
    Inherits SearchMaster
    Implements SearchDefinition

    Protected mv_Value As String
    ''' <summary>
    ''' Cached hash of mv_Value. It must be set whenever mv_Value is, because the base Test and the
    ''' ExifDate, ExifTime and ExifYear Tests compare against it.
    ''' </summary>
    Protected _HashCode As Integer

#Region "  --- functions ---"

    ''' <summary>
    ''' Tests given object <paramref name="Value"/> and returns <c>true</c> if this object has the same value as contained in this search class.
    ''' </summary>
    ''' <remarks>If the Value <paramref name="Value"/> is a <see cref="String"/>, then generally only a Substring has to be identical 
    ''' with the internal Value-<see cref="String"/>. ) With a given <paramref name="Value"/> of the type <see cref="DateTime"/> 
    ''' special handling for substrings will be done (derived classes).</remarks>
    ''' <param name="Value">The Value to test with. Accepted types: String, DateTime.</param>
    ''' <returns>Boolean result.</returns>
    Overridable Function Test(Value As Object) As Boolean Implements SearchDefinition.Test
        If TypeOf Value Is String Then
            ' The whole string has to hash equal to the stored value, so no substring matching
            ' happens at this level. Equal strings always match.
            Return _HashCode = DirectCast(Value, String).GetHashCode
        ElseIf TypeOf Value Is DateTime Then
            Try
                ' If FormatExifDateTime returns Nothing, GetHashCode throws and the Catch turns that into False.
                Return _HashCode = FormatExifDateTime(Value).GetHashCode
            Catch
                Return False
            End Try
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return Me.GetType.Name & qi.gdo("&īa Ō%") & mv_Value
    End Function

#End Region

#Region "  --- private/protected functions ---"

    ''' <summary>
    ''' Parses given String <paramref name="Text"/> and returns a <see cref="DateTime"/> value.
    ''' </summary>
    ''' <remarks>Returns <see cref="DateTime.MinValue"/> on error.</remarks>
    ''' <param name="Text">Exif dateTime String to parse.</param>
    ''' <returns>DateTime result of parsed string</returns>
    Protected Function ParseExifDateTime(Text As String) As DateTime
        Try
            ' Fixed positions: year at 0-3, month 5-6, day 8-9, hour 11-12, minute 14-15, second
            ' 17-18. The characters at 4, 7, 10, 13 and 16 are skipped and never checked. A string
            ' that is too short, not numeric, or holds an impossible date (month 13, day 31 in a
            ' 30-day month) throws and ends in the Catch.
            Return New DateTime(CInt(Text.Substring(0, 4)), CInt(Text.Substring(5, 2)), CInt(Text.Substring(8, 2)),
                                CInt(Text.Substring(11, 2)), CInt(Text.Substring(14, 2)), CInt(Text.Substring(17, 2)))
        Catch ex As Exception
            ' DateTime.MinValue stands for "not parseable", so a caller cannot tell it apart from
            ' a real MinValue.
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Converts given <see cref="DateTime"/> <paramref name="Value"/> into the format of this class
    ''' and returns the <see cref="String"/>.
    ''' </summary>
    ''' <remarks>Returns null on error.</remarks>
    ''' <param name="Value">DateTime value to convert.</param>
    ''' <returns>String result of converted DateTime.</returns>
    Protected Function FormatExifDateTime(Value As DateTime) As String
        Try
            ' The year is concatenated without a format, so a year below 1000 gives fewer than
            ' four digits. Every later part then sits left of the positions ParseExifDateTime and the component
            ' Test methods read.
            Return Value.Year & qi.gdo(";") &
               Value.Month.ToString(qi.gdo("Fĳ")) & qi.gdo(";") &
               Value.Day.ToString(qi.gdo("Fĳ")) & qi.gdo("!") &
               Value.Hour.ToString(qi.gdo("Fĳ")) & qi.gdo(";") &
               Value.Minute.ToString(qi.gdo("Fĳ")) & qi.gdo(";") &
               Value.Second.ToString(qi.gdo("Fĳ"))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region "  --- properties ---"

    Public Overridable ReadOnly Property Value As String Implements SearchDefinition.Value
        Get
            Return mv_Value
        End Get
    End Property

#End Region

End Class

''' <summary>
''' A search class with the purpose to search for given dateTime values (Exif, file change Time).
''' </summary>
''' <remarks></remarks>
Public Class ExifDateTime
    Inherits ExifDateTimeDefinitionMaster

    Public Sub New(Value As DateTime)
        Me.mv_Value = FormatExifDateTime(Value)
        _HashCode = mv_Value.GetHashCode
    End Sub

    ''' <summary>
    ''' The string is stored as given, so Nothing makes GetHashCode throw here.
    ''' </summary>
    Public Sub New(Text As String)
        mv_Value = Text
        _HashCode = mv_Value.GetHashCode
    End Sub

    Public Overrides Function ToString() As String
        ' If building the text throws, the resource at index 1 replaces the value.
        Try
            Return _Resources(0) & qi.gdo("8ġ") & mv_Value
        Catch ex As Exception
            Return _Resources(0) & qi.gdo("8ġ") & _Resources(1)
        End Try
    End Function

End Class

''' <summary>
''' A search class with the purpose to search for given date values (Exif, file change date).
''' </summary>
''' <remarks></remarks>
Public Class ExifDate
    Inherits ExifDateTimeDefinitionMaster

#Region "  --- constructors ---"

    Public Sub New(Text As String)
        ' Only the first 10 characters (the date part) are kept. The separator is replaced with
        ' the same character FormatExifDateTime writes between date parts, so the value lines up with the text
        ' Test builds.
        mv_Value = Replace(Left(Text, 10), qi.gdo("/"), qi.gdo(";"))
        _HashCode = mv_Value.GetHashCode
    End Sub

#End Region

#Region "  --- functions ---"

    ''' <summary>
    ''' Tests given object <paramref name="Value"/> and returns <c>true</c> if this object has the same value as contained in this search class.
    ''' </summary>
    ''' <remarks>If the Value <paramref name="Value"/> is a <see cref="String"/>, then generally only a Substring has to be identical 
    ''' with the internal Value-<see cref="String"/>. ) With a given <paramref name="Value"/> of the type <see cref="DateTime"/> 
    ''' special handling for substrings will be done (derived classes).</remarks>
    ''' <param name="Value">The object to test with. Accepted types: String, DateTime.</param>
    ''' <returns>Boolean result.</returns>
    Public Overrides Function Test(Value As Object) As Boolean
        If TypeOf Value Is String Then
            ' Only the first 10 characters take part, so a full date-time string matches on its
            ' date alone.
            Return _HashCode = Left(DirectCast(Value, String), 10).GetHashCode
        ElseIf TypeOf Value Is DateTime Then
            Try
                Dim d As DateTime = Value
                ' Rebuilds the date part with the same separator and two-digit format that FormatExifDateTime
                ' uses, so the hash is comparable to the one from the constructor.
                Return _HashCode = (d.Year.ToString _
                                 & qi.gdo(";") & d.Month.ToString(qi.gdo("Fĳ")) _
                                 & qi.gdo(";") & d.Day.ToString(qi.gdo("Fĳ"))).GetHashCode
            Catch
                Return False
            End Try
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Try
            Return _Resources(2) & qi.gdo("8ġ") & mv_Value
        Catch ex As Exception
            Return _Resources(2) & qi.gdo("8ġ") & _Resources(1)
        End Try
    End Function

#End Region

End Class

''' <summary>
''' A search class with the purpose to search for given Time values (Exif, file change Time).
''' </summary>
''' <remarks></remarks>
Public Class ExifTime
    Inherits ExifDateTimeDefinitionMaster

#Region "  --- constructors ---"

    Public Sub New(Text As String)
        ' Keeps the first 8 characters, the length of the time part.
        mv_Value = Replace(Left(Text, 8), qi.gdo("/"), qi.gdo(";"))
        _HashCode = mv_Value.GetHashCode
    End Sub

#End Region

#Region "  --- functions ---"

    Public Overrides Function Test(Value As Object) As Boolean
        If TypeOf Value Is String Then
            ' Mid is 1-based: start 12, length 8 covers zero-based 11-18, the time positions ParseExifDateTime
            ' reads.
            Return _HashCode = Mid(DirectCast(Value, String), 12, 8).GetHashCode
        ElseIf TypeOf Value Is DateTime Then
            Try
                Dim d As DateTime = Value
                Return mv_Value = d.Hour.ToString(qi.gdo("Fĳ")) _
                                & qi.gdo(";") & d.Minute.ToString(qi.gdo("Fĳ")) _
                                & qi.gdo(";") & d.Second.ToString(qi.gdo("Fĳ"))
            Catch
                Return False
            End Try
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Try
            ' mv_Value.ToString throws on Nothing, which sends the call to the fallback text.
            Return _Resources(0) & qi.gdo("8ġ") & mv_Value.ToString
        Catch ex As Exception
            Return _Resources(0) & qi.gdo("8ġ") & _Resources(1)
        End Try
    End Function

#End Region

End Class

''' <summary>
''' A search class with the purpose to search for given Year values (Exif, file change Year).
''' </summary>
''' <remarks></remarks>
Public Class ExifYear
    Inherits ExifDateTimeDefinitionMaster

    Private mv_Year As Integer

#Region "  --- constructors ---"

    Public Sub New(Year As Integer)
        mv_Year = Year
        ' Select Case takes the first matching branch, so 80 falls into "0 To 80". With a current
        ' year of 2024: 5 gives 2024-24+5 = 2005, 95 gives 2024-24-100+95 = 1995, 124 gives
        ' 1900+124 = 2024, and negative input gives 2024.
        Select Case Year
            Case Is < 0
                mv_Year = Now.Year
            Case 0 To 80
                mv_Year = Now.Year - Now.Year Mod 100 + Year
            Case 80 To 99
                mv_Year = Now.Year - Now.Year Mod 100 - 100 + Year
            Case 100 To 999
                mv_Year = 1900 + Year
            Case Else
                mv_Year = Year
        End Select
        mv_Value = mv_Year.ToString
        _HashCode = mv_Value.GetHashCode
    End Sub

#End Region

#Region "  --- functions ---"

    Public Overrides Function Test(Value As Object) As Boolean
        If TypeOf Value Is String Then
            ' The first four characters are taken as the year, so only four-digit years at the
            ' string start can match.
            Return _HashCode = Mid(DirectCast(Value, String), 1, 4).GetHashCode
        ElseIf TypeOf Value Is DateTime Then
            Try
                Dim d As DateTime = Value
                Return mv_Year = d.Year
            Catch
                Return False
            End Try
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return _Resources(3) & qi.gdo("8ġ") & mv_Year.ToString
    End Function

#End Region

#Region "  --- properties ---"

    ''' <summary>
    ''' Unlike the base Value, this returns the resource label joined to the number, not the raw
    ''' search text.
    ''' </summary>
    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(3) & qi.gdo("<") & mv_Value
        End Get
    End Property

#End Region

End Class

''' <summary>
''' A search class with the purpose to search for given Month values (Exif, file change Month).
''' </summary>
''' <remarks></remarks>
Public Class ExifMonth
    Inherits ExifDateTimeDefinitionMaster

    Private mv_Month As Integer

#Region "  --- constructors ---"

    Public Sub New(Month As Integer)
        mv_Month = Month
        ' Months outside 1-12 silently become 1. _HashCode is not set because Test here compares
        ' mv_Value directly.
        Select Case Month
            Case 1 To 12
                mv_Month = Month
            Case Else
                mv_Month = 1
        End Select
        mv_Value = mv_Month.ToString(qi.gdo("Fĳ"))
    End Sub

#End Region

#Region "  --- functions ---"

    Public Overrides Function Test(Value As Object) As Boolean
        If TypeOf Value Is String Then
            ' Mid start 6, length 2 is zero-based 5-6, the month positions ParseExifDateTime reads.
            Return (mv_Value = Mid(DirectCast(Value, String), 6, 2))
        ElseIf TypeOf Value Is DateTime Then
            Try
                Dim d As DateTime = Value
                Return mv_Month = d.Month
            Catch
                Return False
            End Try
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return _Resources(4) & qi.gdo("8ġ") & mv_Month.ToString(qi.gdo("Fĳ"))
    End Function

#End Region

#Region "  --- properties ---"

    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(4) & qi.gdo("<") & mv_Value
        End Get
    End Property

#End Region

End Class

''' <summary>
''' A search class with the purpose to search for given Day values (Exif, file change Day).
''' </summary>
''' <remarks></remarks>
Public Class ExifDay
    Inherits ExifDateTimeDefinitionMaster

    Private mv_Day As Integer

#Region "  --- constructors ---"

    Public Sub New(Day As Integer)
        mv_Day = Day
        ' Days outside 1-31 become 1. No check against the month's length is made.
        Select Case Day
            Case 1 To 31
                mv_Day = Day
            Case Else
                mv_Day = 1
        End Select
        mv_Value = mv_Day.ToString(qi.gdo("Fĳ"))
    End Sub

#End Region

#Region "  --- functions ---"

    Public Overrides Function Test(Value As Object) As Boolean
        If TypeOf Value Is String Then
            ' Zero-based 8-9, the day positions ParseExifDateTime reads.
            Return (mv_Value = Mid(DirectCast(Value, String), 9, 2))
        ElseIf TypeOf Value Is DateTime Then
            Try
                Dim d As DateTime = Value
                Return mv_Day = d.Day
            Catch
                Return False
            End Try
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return _Resources(5) & qi.gdo("8ġ") & mv_Day.ToString(qi.gdo("Fĳ"))
    End Function

#End Region

#Region "  --- properties ---"

    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(5) & qi.gdo("<") & mv_Value
        End Get
    End Property

#End Region

End Class

''' <summary>
''' A search class with the purpose to search for given Hour values (Exif, file change Hour).
''' </summary>
''' <remarks></remarks>
Public Class ExifHour
    Inherits ExifDateTimeDefinitionMaster

    Private mv_Hour As Integer

#Region "  --- constructors ---"

    Public Sub New(Hour As Integer)
        mv_Hour = Hour
        ' Hours outside 0-23 become 1, not 0.
        Select Case Hour
            Case 0 To 23
                mv_Hour = Hour
            Case Else
                mv_Hour = 1
        End Select
        mv_Value = mv_Hour.ToString(qi.gdo("Fĳ"))
    End Sub

#End Region

#Region "  --- functions ---"

    Public Overrides Function Test(Value As Object) As Boolean
        If TypeOf Value Is String Then
            ' Zero-based 11-12, the hour positions ParseExifDateTime reads.
            Return (mv_Value = Mid(DirectCast(Value, String), 12, 2))
        ElseIf TypeOf Value Is DateTime Then
            Try
                Dim d As DateTime = Value
                Return mv_Hour = d.Hour
            Catch
                Return False
            End Try
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return _Resources(6) & qi.gdo("8ġ") & mv_Hour.ToString(qi.gdo("Fĳ"))
    End Function

#End Region

#Region "  --- properties ---"

    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(6) & qi.gdo("<") & mv_Value
        End Get
    End Property

#End Region

End Class

''' <summary>
''' A search class with the purpose to search for given Minute values (Exif, file change Minute).
''' </summary>
''' <remarks></remarks>
Public Class ExifMinute
    Inherits ExifDateTimeDefinitionMaster

    Private mv_Minute As Integer

#Region "  --- constructors ---"

    Public Sub New(Minute As Integer)
        mv_Minute = Minute
        ' Minutes outside 0-59 become 1.
        Select Case Minute
            Case 0 To 59
                mv_Minute = Minute
            Case Else
                mv_Minute = 1
        End Select
        mv_Value = Format(mv_Minute.ToString, qi.gdo("2ı"))
    End Sub

#End Region

#Region "  --- functions ---"

    Public Overrides Function Test(Value As Object) As Boolean
        If TypeOf Value Is String Then
            ' Zero-based 14-15, the minute positions ParseExifDateTime reads.
            Return (mv_Value = Mid(DirectCast(Value, String), 15, 2))
        ElseIf TypeOf Value Is DateTime Then
            Try
                Dim d As DateTime = Value
                Return mv_Minute = d.Minute
            Catch
                Return False
            End Try
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return _Resources(7) & qi.gdo("8ġ") & mv_Minute.ToString
    End Function

#End Region

#Region "  --- properties ---"

    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(7) & qi.gdo("<") & mv_Value
        End Get
    End Property

#End Region

End Class

''' <summary>
''' A search class with the purpose to search for given Second values (Exif, file change Second).
''' </summary>
''' <remarks></remarks>
Public Class ExifSecond
    Inherits ExifDateTimeDefinitionMaster

    Private mv_Second As Integer

#Region "  --- constructors ---"

    Public Sub New(Second As Integer)
        mv_Second = Second
        ' Seconds outside 0-59 become 1.
        Select Case Second
            Case 0 To 59
                mv_Second = Second
            Case Else
                mv_Second = 1
        End Select
        mv_Value = mv_Second.ToString(qi.gdo("Fĳ"))
    End Sub

#End Region

#Region "  --- functions ---"

    Public Overrides Function Test(Value As Object) As Boolean
        If TypeOf Value Is String Then
            ' Zero-based 17-18, the second positions ParseExifDateTime reads.
            Return (mv_Value = Mid(DirectCast(Value, String), 18, 2))
        ElseIf TypeOf Value Is DateTime Then
            Try
                Dim d As DateTime = Value
                Return mv_Second = d.Second
            Catch
                Return False
            End Try
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return _Resources(8) & qi.gdo("8ġ") & mv_Second.ToString(qi.gdo("Fĳ"))
    End Function

#End Region

#Region "  --- properties ---"

    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(8) & qi.gdo("<") & mv_Value
        End Get
    End Property

#End Region

End Class
End Namespace
