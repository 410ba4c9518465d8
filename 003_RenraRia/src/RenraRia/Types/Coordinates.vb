Imports System.ComponentModel
Imports System.Globalization

Namespace RenraRia.Types
    ''' <summary>
    ''' Представляет географическую широту
    ''' </summary>
    ''' <remarks>
    ''' Градусы: от -90° до 90°.
    ''' Сфера: С - север; Ю - юг.
    ''' </remarks>
    Public Class Latitude
        Inherits GeoCoordinate

        ''' <summary>
        ''' Leaves the stored value as the GeoCoordinate parameterless constructor sets it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Преобразует числа в градусы, минуты и, необязательно, секунды
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        ''' <param name="Minutes">Минуты</param>
        ''' <param name="Seconds">Секунды</param>
        ''' <param name="Sphere">Символ сферы: С (север) или Ю (юг)</param>
        Public Sub New(Degrees As Integer, Minutes As Integer, Optional Seconds As Integer = 0, Optional Sphere As String = "")
            ' The sign is taken from Degrees before Math.Abs discards it; Minutes and Seconds are
            ' always treated as magnitudes, so their own signs never affect the result.
            Dim s As Integer = Math.Sign(Degrees)
            ' Example: Degrees = -12, Minutes = 30, Seconds = 36 gives 12 + 0.5 + 0.01 = 12.51,
            ' which the next step turns into -12.51.
            _Degrees = Math.Abs(Degrees Mod 90) + Math.Abs(Minutes) / 60 + Math.Abs(Seconds) / 3600

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            ' Only the first character after trimming spaces counts, and the match is
            ' case-sensitive, so a lower-case letter is ignored.
            Dim c As String = Left(Trim(Sphere), 1)
            ' A recognised sphere letter overrides the numeric sign; any other character, or an
            ' empty string, keeps the sign derived from Degrees.
            Select Case c
                Case ChrW(1070) ' Юг ("Ю")
                    With Me
                        ._Degrees = -Math.Abs(._Degrees)
                    End With

                Case ChrW(1057) ' Север ("С")
                    With Me
                        ._Degrees = Math.Abs(._Degrees)
                    End With
            End Select
        End Sub

        ''' <summary>
        ''' Добавляет параметр как десятичную долю секунды
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        ''' <param name="Minutes">Минуты</param>
        ''' <param name="Seconds">Секунды</param>
        ''' <param name="Sphere">Символ сферы: С (север) или Ю (юг)</param>
        Public Sub New(Degrees As Integer, Minutes As Integer, Seconds As Double, Optional Sphere As String = "")
            Dim s As Integer = Math.Sign(Degrees)
            ' Same folding as the integer-seconds constructor, but the seconds keep their
            ' fraction: 55, 45, 20.5 gives 55 + 0.75 + 0.0056944, about 55.7557.
            _Degrees = Math.Abs(Degrees Mod 90) + Math.Abs(Minutes) / 60 + Math.Abs(Seconds) / 3600

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(Sphere), 1)
            Select Case c
                Case ChrW(1070) ' Юг ("Ю")
                    With Me
                        ._Degrees = -Math.Abs(._Degrees)
                    End With

                Case ChrW(1057) ' Север ("С")
                    With Me
                        ._Degrees = Math.Abs(._Degrees)
                    End With
            End Select
        End Sub

        ''' <summary>
        ''' Преобразует числа в градусы и минуты
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        ''' <param name="Minutes">Минуты</param>
        ''' <param name="Sphere">Символ сферы: С (север) или Ю (юг)</param>
        Public Sub New(Degrees As Integer, Minutes As Double, Optional Sphere As String = "")
            Dim s As Integer = Math.Sign(Degrees)
            ' Minutes carry the fraction instead of seconds: 30, 15.5 gives 30 + 0.258333, about
            ' 30.2583.
            _Degrees = Math.Abs(Degrees Mod 90) + Math.Abs(Minutes) / 60

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(Sphere), 1)
            Select Case c
                Case ChrW(1070) ' Юг ("Ю")
                    With Me
                        ._Degrees = -Math.Abs(._Degrees)
                    End With

                Case ChrW(1057) ' Север ("С")
                    With Me
                        ._Degrees = Math.Abs(._Degrees)
                    End With
            End Select
        End Sub

        ''' <summary>
        ''' Добавляет дробный параметр (десятичный градус)
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        Public Sub New(Degrees As Double)
            ' VB Mod on a Double keeps the sign of the dividend, so a negative latitude stays
            ' negative and no sphere letter is applied.
            _Degrees = Degrees Mod 90
        End Sub

        ''' <summary>
        ''' Добавляет дробный параметр (десятичный градус) и символ сферы
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        ''' <param name="Sphere">Sphere</param>
        ''' <remarks>
        ''' Символ сферы может быть окружён пробелами, табуляциями, запятыми и точками с запятой.
        ''' </remarks>
        Public Sub New(Degrees As Double, Sphere As String)
            _Degrees = Degrees Mod 90
            ' Checked twice because trimming spaces, tabs, commas and semicolons can empty a
            ' string that was not empty at first.
            If Not String.IsNullOrEmpty(Sphere) Then
                Sphere = Sphere.Trim(Chr(32), Chr(9), Chr(44), Chr(59))
                If Not String.IsNullOrEmpty(Sphere) Then
                    ' ToUpper makes this constructor accept lower-case letters, unlike the integer
                    ' constructors and the Sphere setter.
                    Dim c As String = Sphere.Substring(0, 1).ToUpper()
                    Select Case c
                        Case ChrW(1070) ' Юг ("Ю")
                            _Degrees = -Math.Abs(_Degrees)

                        Case ChrW(1057) ' Север ("С")
                            With Me
                                ._Degrees = Math.Abs(._Degrees)
                            End With
                    End Select
                End If
            End If
        End Sub

        Public Overrides Property Degrees As Integer
            Get
                ' Fix truncates toward zero and drops the fractional part, so -12.51 reads as -12
                ' and 12.99 reads as 12.
                Return Fix(_Degrees)
            End Get
            Set
                Dim s As Integer
                Dim d As Integer
                Dim m As Integer
                Dim sec As Double
                ' Split fills d, m, sec and s through its ByRef arguments; only m, sec and s are
                ' used below.
                Call Split(value, d, m, sec, s)

                ' For a nonzero value the sign of the value replaces the s that Split produced;
                ' for zero, s keeps whatever Split wrote.
                If value <> 0 Then
                    s = Math.Sign(value)
                End If
                With Me
                    ' Join rebuilds the stored decimal degree from the new whole degrees, reduced
                    ' with Mod 90, together with the minutes, seconds and sign from Split.
                    ._Degrees = Join(value Mod 90, m, sec, s)
                End With
            End Set
        End Property

        Public Overrides Property Sphere As String
            Get
                ' Zero and positive values both report "С"; only a strictly negative value reports
                ' "Ю".
                Select Case Math.Sign(Me._Degrees)
                    Case -1
                        Return "Ю"
                End Select
                Return "С"
            End Get
            Set
                ' Only whitespace is trimmed and the first character is matched case-sensitively;
                ' the letter changes only the sign of the stored value, never its magnitude, and
                ' an unrecognised letter leaves it unchanged.
                If Not String.IsNullOrEmpty(value) Then
                    value = value.Trim
                    If Not String.IsNullOrEmpty(value) Then
                        Dim c As String = Left(value, 1)
                        Select Case c
                            Case ChrW(1057) ' Север ("С")
                                _Degrees = Math.Abs(_Degrees)

                            Case ChrW(1070) ' Юг ("Ю")
                                With Me
                                    ._Degrees = -Math.Abs(._Degrees)
                                End With
                        End Select
                    End If
                End If
            End Set
        End Property

        Public Overrides Sub FromDouble(Value As Double)
            ' Behaves like the Double constructor: the value is reduced with Mod 90 and keeps its
            ' own sign.
            _Degrees = Value Mod 90.0
        End Sub

        Public Overrides Function Clone() As Object
            ' Cloning goes through the Double constructor, which applies Mod 90 again; a value
            ' already between -90 and 90 comes back unchanged.
            Return New Latitude(Me._Degrees)
        End Function

        Public Overrides ReadOnly Property MaxDegrees As Integer
            Get
                Return 90
            End Get
        End Property

        Public Overrides ReadOnly Property Spheres As String()
            Get
                ' The array literal builds a new array on each read, so a caller that changes it
                ' does not affect later reads.
                Return {"С", "Ю"}
            End Get
        End Property

        ''' <summary>
        ''' Widening lets a Double be assigned directly to a Latitude; the conversion passes through
        ''' the Double constructor and its Mod 90.
        ''' </summary>
        Public Shared Widening Operator CType(Value As Double) As Latitude
            Return New Latitude(Value)
        End Operator

        Public Shared Operator =(value1 As Latitude, value2 As Latitude) As Boolean
            Return (value1.toDouble = value2.toDouble)
        End Operator

        Public Shared Operator <>(value1 As Latitude, value2 As Latitude) As Boolean
            Return (value1.toDouble <> value2.toDouble)
        End Operator

        Public Shared Operator <(value1 As Latitude, value2 As Latitude) As Boolean
            ' Ordering follows the signed value, so any southern latitude sorts below any northern
            ' one.
            Return (value1.toDouble < value2.toDouble)
        End Operator

        Public Shared Operator >(value1 As Latitude, value2 As Latitude) As Boolean
            Return (value1.toDouble > value2.toDouble)
        End Operator
    End Class
    ''' <summary>
    ''' Представляет географическую долготу
    ''' </summary>
    ''' <remarks>
    ''' Градусы: от -180° до 180°.
    ''' Сфера: З - запад; В - восток.
    ''' </remarks>
    Public Class Longitude
        Inherits GeoCoordinate

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Преобразует числа в градусы, минуты и, необязательно, секунды
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        ''' <param name="Minutes">Минуты</param>
        ''' <param name="Seconds">Секунды</param>
        ''' <param name="Sphere">Символ сферы: З (запад) или В (восток)</param>
        Public Sub New(Degrees As Integer, Minutes As Integer, Optional Seconds As Integer = 0, Optional Sphere As String = "")
            ' As in Latitude, only Degrees supplies the sign, and the whole degrees are reduced
            ' with Mod 180 here.
            Dim s As Integer = Math.Sign(Degrees)
            ' Example: Degrees = 37, Minutes = 37, Seconds = 0 gives 37 + 0.616667, about 37.6167
            ' east.
            _Degrees = Math.Abs(Degrees Mod 180) + Math.Abs(Minutes) / 60 + Math.Abs(Seconds) / 3600

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(Sphere), 1)
            Select Case c
                Case ChrW(1047) ' Запад ("З")
                    With Me
                        ._Degrees = -Math.Abs(._Degrees)
                    End With

                ' Three characters count as east here, while west has only one.
                Case ChrW(1042), ChrW(1044), ChrW(215) ' Восток ("В", "Д", "×")
                    _Degrees = Math.Abs(_Degrees)
            End Select
        End Sub

        ''' <summary>
        ''' Добавляет параметр как десятичную долю секунды
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        ''' <param name="Minutes">Минуты</param>
        ''' <param name="Seconds">Секунды</param>
        ''' <param name="Sphere">Символ сферы: З (запад) или В (восток)</param>
        Public Sub New(Degrees As Integer, Minutes As Integer, Seconds As Double, Optional Sphere As String = "")
            Dim s As Integer = Math.Sign(Degrees)
            ' Same folding with fractional seconds: -73, 58, 30.0 gives -(73 + 0.966667 +
            ' 0.008333) = -73.975.
            _Degrees = Math.Abs(Degrees Mod 180) + Math.Abs(Minutes) / 60 + Math.Abs(Seconds) / 3600

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(Sphere), 1)
            Select Case c
                Case ChrW(1047) ' Запад ("З")
                    With Me
                        ._Degrees = -Math.Abs(._Degrees)
                    End With

                Case ChrW(1042), ChrW(1044), ChrW(215) ' Восток ("В", "Д", "×")
                    _Degrees = Math.Abs(_Degrees)
            End Select
        End Sub

        ''' <summary>
        ''' Преобразует числа в градусы и минуты
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        ''' <param name="Minutes">Минуты</param>
        ''' <param name="Sphere">Символ сферы: З (запад) или В (восток)</param>
        Public Sub New(Degrees As Integer, Minutes As Double, Optional Sphere As String = "")
            Dim s As Integer = Math.Sign(Degrees)
            ' Fractional minutes: 10, 30.0 gives 10.5.
            _Degrees = Math.Abs(Degrees Mod 180) + Math.Abs(Minutes) / 60

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(Sphere), 1)
            Select Case c
                Case ChrW(1047) ' Запад ("З")
                    With Me
                        ._Degrees = -Math.Abs(._Degrees)
                    End With

                Case ChrW(1042), ChrW(1044), ChrW(215) ' Восток ("В", "Д", "×")
                    _Degrees = Math.Abs(_Degrees)
            End Select
        End Sub

        ''' <summary>
        ''' Добавляет дробный параметр (десятичный градус)
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        Public Sub New(Degrees As Double)
            ' Mod 180 keeps the sign of the dividend, so a western (negative) longitude stays
            ' negative.
            _Degrees = Degrees Mod 180
        End Sub

        ''' <summary>
        ''' Добавляет дробный параметр (десятичный градус) и символ сферы
        ''' </summary>
        ''' <param name="Degrees">Градусы</param>
        ''' <param name="Sphere">Sphere</param>
        ''' <remarks>
        ''' Символ сферы может быть окружён пробелами, табуляциями, запятыми и точками с запятой.
        ''' </remarks>
        Public Sub New(Degrees As Double, Sphere As String)
            _Degrees = Degrees Mod 180
            If Not String.IsNullOrEmpty(Sphere) Then
                ' Commas and semicolons are trimmed as well as whitespace; if nothing is left, the
                ' sign from Degrees stays.
                Sphere = Sphere.Trim(Chr(32), Chr(9), Chr(44), Chr(59))
                If Not String.IsNullOrEmpty(Sphere) Then
                    ' Upper-casing makes this path case-insensitive; the three east characters and
                    ' the west letter are checked after it.
                    Dim c As String = Sphere.Substring(0, 1).ToUpper()
                    Select Case c
                        Case ChrW(1047) ' Запад ("З")
                            _Degrees = -Math.Abs(_Degrees)

                        Case ChrW(1042), ChrW(1044), ChrW(215) ' Восток ("В", "Д", "×")
                            _Degrees = Math.Abs(_Degrees)
                    End Select
                End If
            End If
        End Sub

        Public Overrides Property [Degrees] As Integer
            Get
                ' Truncates toward zero: -73.975 reads as -73.
                Return Fix(_Degrees)
            End Get
            Set
                Dim s As Integer
                Dim d As Integer
                Dim m As Integer
                Dim sec As Double
                ' Split returns minutes, seconds and sign through ByRef arguments; d is filled but
                ' not used.
                Call Split(value, d, m, sec, s)

                ' A zero value keeps the sign that Split wrote; otherwise the value's own sign
                ' wins.
                If value <> 0 Then
                    s = Math.Sign(value)
                End If
                With Me
                    ' The new whole degrees are reduced with Mod 180 before Join recombines them
                    ' with the minutes and seconds.
                    ._Degrees = Join(value Mod 180, m, sec, s)
                End With
            End Set
        End Property

        Public Overrides Property Sphere As String
            Get
                ' Zero counts as east, the same way zero latitude counts as north.
                Select Case Math.Sign(Me._Degrees)
                    Case -1
                        Return "З"
                End Select
                Return "В"
            End Get
            Set
                ' Only whitespace is trimmed and matching is case-sensitive, unlike the
                ' Double-and-sphere constructor.
                If Not String.IsNullOrEmpty(value) Then
                    value = value.Trim()
                    If Not String.IsNullOrEmpty(value) Then
                        Dim c As String = Left(value, 1)
                        Select Case c
                            Case ChrW(1044), ChrW(1042), ChrW(215) ' Восток ("Д", "В", "×")
                                _Degrees = Math.Abs(_Degrees)

                            Case ChrW(1047) ' Запад ("З")
                                With Me
                                    ._Degrees = -Math.Abs(._Degrees)
                                End With
                        End Select
                    End If
                End If
            End Set
        End Property

        Public Overrides Sub FromDouble(Value As Double)
            ' Same reduction as the Double constructor, Mod 180 with the sign kept.
            _Degrees = Value Mod 180
        End Sub

        Public Overrides Function Clone() As Object
            ' The round trip through the Double constructor leaves values inside -180 to 180
            ' unchanged.
            Return New Longitude(Me._Degrees)
        End Function

        Public Overrides ReadOnly Property MaxDegrees As Integer
            Get
                Return 180
            End Get
        End Property

        Public Overrides ReadOnly Property Spheres As String()
            Get
                ' East comes first in this array, while Latitude lists north first.
                Return {"В", "З"}
            End Get
        End Property

        ''' <summary>
        ''' Implicit Double-to-Longitude conversion, reduced with Mod 180.
        ''' </summary>
        Public Shared Widening Operator CType(Value As Double) As Longitude
            Return New Longitude(Value)
        End Operator

        Public Shared Operator =(value1 As Longitude, value2 As Longitude) As Boolean
            Return (value1.toDouble = value2.toDouble)
        End Operator

        Public Shared Operator <>(value1 As Longitude, value2 As Longitude) As Boolean
            Return (value1.toDouble <> value2.toDouble)
        End Operator

        Public Shared Operator <(value1 As Longitude, value2 As Longitude) As Boolean
            ' Ordering follows the signed value, so western longitudes sort below eastern ones.
            Return (value1.toDouble < value2.toDouble)
        End Operator

        Public Shared Operator >(value1 As Longitude, value2 As Longitude) As Boolean
            Return (value1.toDouble > value2.toDouble)
        End Operator
    End Class
    ''' <summary>
    ''' Lets designers and other ComponentModel users convert coordinates to and from strings, and
    ''' to Double.
    ''' </summary>
    <TypeConverter(GetType(GeoCoordinate))> Public Class GeoCoordinateConverter
        Inherits TypeConverter

        Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
            ' Strings are accepted as a source alongside the coordinate types themselves.
            If (sourceType Is GetType(GeoCoordinate)) OrElse (sourceType Is GetType(Latitude)) OrElse (sourceType Is GetType(Longitude)) OrElse (sourceType Is GetType(String)) Then Return True
            Return False
        End Function

        Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object

            ' A coordinate instance is returned as it is, not copied.
            If TypeOf value Is GeoCoordinate Then
                Return value
            ElseIf TypeOf value Is Latitude Then
                Return DirectCast(value, GeoCoordinate)
            ElseIf TypeOf value Is Longitude Then
                Return DirectCast(value, GeoCoordinate)
            ElseIf TypeOf value Is String Then
                Dim p As GeoCoordinate = Nothing
                ' Parsing goes through GeoCoordinate.TryParse, which decides the accepted text
                ' formats; its output argument p is returned on success.
                If GeoCoordinate.TryParse(DirectCast(value, String), p) Then
                    Return p
                End If

                Dim text As String = ""
                ' A string that TryParse rejects ends in an ArgumentException.
                Throw New ArgumentException(text)
            End If
            ' Any other source type also raises ArgumentException.
            Throw New ArgumentException("")
        End Function

        Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean

            If (destinationType Is GetType(GeoCoordinate)) OrElse (destinationType Is GetType(String)) OrElse (destinationType Is GetType(Double)) Then
                Return True
            End If
            Return False
        End Function

        Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
            ' The value is returned untouched; it is not cast or checked here.
            If destinationType Is GetType(GeoCoordinate) Then
                Return value
            End If

            If destinationType Is GetType(String) Then
                ' One specific culture name selects the German view format; every other culture
                ' name falls back to the Standard format.
                Select Case culture.Name
                    Case "ašȮ͆ф"
                        Return DirectCast(value, GeoCoordinate).ToString(GeoCoordinate.ViewFormat.German)
                    Case Else
                        Return DirectCast(value, GeoCoordinate).ToString(GeoCoordinate.ViewFormat.Standard)
                End Select
            End If

            If destinationType Is GetType(Double) Then
                ' The value is cast to GeoCoordinate, so a Latitude or Longitude works as well.
                Return DirectCast(value, GeoCoordinate).toDouble
            End If

            ' The exception message includes the name of the target type that was refused.
            Throw New ArgumentException("" & destinationType.Name & "")
        End Function
    End Class
End Namespace
