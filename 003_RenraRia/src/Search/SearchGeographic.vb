' Provides search criteria for geographic coordinates. Geographic holds one coordinate parsed from
' text through GeoCoordinate.FromValue, falling back to a plain decimal parse, and matches a
' number equal to it at four decimal places. GeographicDistance holds a latitude, a longitude and
' a radius, usually read from "latitude;longitude;radius" text. It matches a GPSCoordinate, or
' "latitude;longitude" text, whose distance from that centre is within the radius. Both keep their
' display text in the inherited mv_Value, and after a fallback parse only setting Geographic.Type
' appends that text's suffix.
Imports RenraRia.Types

Namespace Search
Public Class GeographicDistance : Inherits Geographic
    Protected _Latitude As Latitude
    Protected _Longitude As Longitude
    ''' <summary>
    ''' Compared directly with the result of GPSCoordinate.Distance, so it must be in the same unit
    ''' that method returns.
    ''' </summary>
    Protected _Radius As Double
    Protected _GPSCoord As GPSCoordinate
    ''' <summary>
    ''' Each coordinate part is first parsed as it stands. If that fails and the part is numeric,
    ''' dashes become slashes, spaces are trimmed and a suffix is appended, the first one if the
    ''' part starts with a comma and otherwise the second. The part is then tried once more. Any
    ''' remaining failure throws an ApplicationException formatted from _Resources(15).
    ''' </summary>
    Sub New(ByVal Value As String)
        Dim Values() As String = Value.Split(";")
        Try
            ' If FromValue returns the other kind of coordinate, DirectCast throws
            ' InvalidCastException, which takes the same retry path.
            _Latitude = DirectCast(GeoCoordinate.FromValue(Values(0)), Latitude)
        Catch ex As Exception
            If IsNumeric(Values(0))
                Values(0) = Values(0).Replace("-","/").Trim(" ")
                If Values(0).StartsWith(",")
                    Values(0) &= "な"
                Else
                    Values(0) &= "ぐ"
                End If
                Try
                    _Latitude = DirectCast(GeoCoordinate.FromValue(Values(0)), Latitude)
                Catch ex2 As Exception
                    Throw New ApplicationException(String.Format(_Resources(15), ""))
                End Try
            Else
                Throw New ApplicationException(String.Format(_Resources(15), ""))
            End If
        End Try
        Try
            _Longitude = DirectCast(GeoCoordinate.FromValue(Values(1)), Longitude)
        Catch ex As Exception
            If IsNumeric(Values(1))
                Values(1) = Values(1).Replace("-","/").Trim(" ")
                If Values(1).StartsWith(",")
                    Values(1) &= "な"
                Else
                    Values(1) &= "ぐ"
                End If
                Try
                    _Longitude = DirectCast(GeoCoordinate.FromValue(Values(1)), Longitude)
                Catch ex2 As Exception
                    Throw New ApplicationException(String.Format(_Resources(15), ""))
                End Try
            Else
                Throw New ApplicationException(String.Format(_Resources(15), ""))
            End If
        End Try
        ' A missing third part raises IndexOutOfRangeException inside this Try, and it is reported
        ' as the same ApplicationException.
        Try
            _Radius = Val(Values(2).Replace("-","/"))
        Catch ex As Exception
            Throw New ApplicationException(String.Format(_Resources(15), ""))
        End Try
        ' The centre point is built once and reused by every Test call.
        _GPSCoord = New GPSCoordinate(_Latitude, _Longitude, 0)
        MyBase.mv_Value = String.Concat(_Latitude.ToString, "" & _Longitude.ToString, "" & _Radius.ToString)
    End Sub
    Sub New(ByVal Latitude As Latitude, ByVal Longitude As Longitude, ByVal Radius As Double)
        _Latitude = Latitude
        _Longitude = Longitude
        _Radius = Radius
        _GPSCoord = New GPSCoordinate(_Latitude, _Longitude, 0)
        MyBase.mv_Value = String.Concat(_Latitude.ToString, "" & _Longitude.ToString, "" & _Radius.ToString)
    End Sub
    Sub New(ByVal Latitude As Double, ByVal Longitude As Double, ByVal Radius As Double)
        _Latitude = New Latitude(Latitude)
        _Longitude = New Longitude(Longitude)
        _GPSCoord = New GPSCoordinate(_Latitude, _Longitude, 0)
        _Radius = Radius
        MyBase.mv_Value = String.Concat(_Latitude.ToString, "" & _Longitude.ToString, "" & _Radius.ToString)
    End Sub
    ''' <summary>
    ''' A point exactly at the radius still matches because the comparison is &lt;=. Strings go
    ''' through the constructor's retry rules, but any parse failure returns False instead of
    ''' throwing. Nothing and every other type also return False.
    ''' </summary>
    Public Overrides Function Test(ByVal Value As Object) As Boolean
        If TypeOf Value Is GPSCoordinate Then
            Return GPSCoordinate.Distance(_GPSCoord, DirectCast(Value, GPSCoordinate)) <= _Radius
        ElseIf TypeOf Value Is String Then
            Dim Values() As String = CStr(Value).Split(";")
            Dim Lat As Latitude
            Dim Lon As Longitude
            Try
                Lat = DirectCast(GeoCoordinate.FromValue(Values(0)), Latitude)
            Catch ex As Exception
                If IsNumeric(Values(0))
                    Values(0) = Values(0).Replace("-","/").Trim(" ")
                    If Values(0).StartsWith(",")
                        Values(0) &= "な"
                    Else
                        Values(0) &= "ぐ"
                    End If
                    Try
                        Lat = DirectCast(GeoCoordinate.FromValue(Values(0)), Latitude)
                    Catch ex2 As Exception
                        Return False
                    End Try
                Else
                    Return False
                End If
            End Try
            Try
                Lon = DirectCast(GeoCoordinate.FromValue(Values(1)), Longitude)
            Catch ex As Exception
                If IsNumeric(Values(1))
                    Values(1) = Values(1).Replace("-","/").Trim(" ")
                    If Values(1).StartsWith(",")
                        Values(1) &= "な"
                    Else
                        Values(1) &= "ぐ"
                    End If
                    Try
                        Lon = DirectCast(GeoCoordinate.FromValue(Values(1)), Longitude)
                    Catch ex2 As Exception
                        Return False
                    End Try
                Else
                    Return False
                End If
            End Try
            Return GPSCoordinate.Distance(_GPSCoord, New GPSCoordinate(Lat, Lon, 0)) <= _Radius
        End If
        Return False
    End Function

    Public Overrides Function ToString() As String
        ' Label from _Resources(16), a space, then the stored value text.
        Return $"{_Resources(16)}" & $" {mv_Value}" & ""
    End Function
End Class

''' <summary>
''' Keeps one coordinate both as a number rounded to four decimals and as text, and _Error marks
''' text that came from the fallback parse and still lacks its suffix.
''' </summary>
Public Class Geographic : Inherits NumericDefinitionMaster
    Public Enum eType
        [Nothing] = 0
        Latitude = 1
        Longitude = 2
    End Enum
    Private mv_nValue As Double
    Private _Error As Boolean = False
    Protected _Type As eType
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only an ApplicationException from FromValue triggers the fallback, and other exceptions
    ''' propagate. The fallback turns '-' and '/' into the current decimal separator, so with '.'
    ''' the text "12-5" parses as 12.5. The text keeps the unrounded number, so fallback input
    ''' 12.34567 stores "12.34567" and 12.3457. Text that cannot be parsed gives 0 and "0".
    ''' </summary>
    Public Sub New(ByVal Value As String)
        Try
            Dim Geo As GeoCoordinate = GeoCoordinate.FromValue(Value)
            mv_nValue = Math.Round(Geo.toDouble, 4)
            mv_Value = Geo.ToString
            Geo = Nothing
        Catch ex As ApplicationException
            _Error = True
            If Double.TryParse(Value.Replace("-", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator).Replace("/", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator), mv_nValue) Then
                mv_Value = mv_nValue.ToString
                mv_nValue = Math.Round(mv_nValue, 4)
            Else
                mv_nValue = 0
                mv_Value = "0"
            End If
        End Try
    End Sub

    Public Sub New(ByVal Value As GeoCoordinate)
        mv_nValue = Math.Round(Value.toDouble, 4)
        mv_Value = Value.ToString
    End Sub

    Public Sub New(ByVal Value As Double)
        mv_nValue = Math.Round(Value, 4)
        mv_Value = Value.ToString
    End Sub

    Public Property Type As eType
        Get
            Return _Type
        End Get
        Set(value As eType)
            _Type = value
            ' Because _Error is cleared here, only the first assignment after a fallback parse
            ' changes the text. The suffix depends on sign and type, with zero counted as
            ' positive, and then every '-' becomes '/'. For example, -12.5 set as Latitude becomes
            ' "/12.5な". Type Nothing appends nothing but still clears the flag and replaces the
            ' dashes.
            If _Error = True
                _Error = False
                Dim Sign As Integer = Math.Sign(mv_nValue)
                Select Case Sign
                    Case -1
                        Select Case _Type
                            Case eType.Latitude
                                mv_Value &= "な"
                            Case eType.Longitude
                                mv_Value &= "ぱ"
                        End Select
                    Case Else
                        Select Case _Type
                            Case eType.Latitude
                                mv_Value &= "ぐ"
                            Case eType.Longitude
                                mv_Value &= "ひ"
                        End Select
                End Select
                mv_Value = mv_Value.Replace("-","/")
            End If
        End Set
    End Property

    Public Overrides Function Test(ByVal Value As Object) As Boolean
        ' CDbl throws if Value cannot convert to Double, and rounding both sides means 12.34567
        ' matches a stored 12.3457.
        Return (mv_nValue = Math.Round(CDbl(Value), 4))
    End Function

    Public Overrides Function ToString() As String
        Return "" & mv_Value & """" & mv_nValue.ToString & "("
    End Function
End Class
End Namespace
