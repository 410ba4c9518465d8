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

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Преобразует числа в градусы, минуты и, необязательно, секунды
        ''' </summary>
        ''' <param name="h">Градусы</param>
        ''' <param name="m">Минуты</param>
        ''' <param name="q">Секунды</param>
        ''' <param name="t">Символ сферы: С (север) или Ю (юг)</param>
        Public Sub New(h As Integer, m As Integer, Optional q As Integer = 0, Optional t As String = "")
            Dim s As Integer = Math.Sign(h)
            _Degrees = Math.Abs(h Mod 90) + Math.Abs(m) / 60 + Math.Abs(q) / 3600

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(t), 1)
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
        ''' <param name="h">Градусы</param>
        ''' <param name="m">Минуты</param>
        ''' <param name="q">Секунды</param>
        ''' <param name="t">Символ сферы: С (север) или Ю (юг)</param>
        Public Sub New(h As Integer, m As Integer, q As Double, Optional t As String = "")
            Dim s As Integer = Math.Sign(h)
            _Degrees = Math.Abs(h Mod 90) + Math.Abs(m) / 60 + Math.Abs(q) / 3600

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(t), 1)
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
        ''' <param name="h">Градусы</param>
        ''' <param name="m">Минуты</param>
        ''' <param name="q">Символ сферы: С (север) или Ю (юг)</param>
        Public Sub New(h As Integer, m As Double, Optional q As String = "")
            Dim s As Integer = Math.Sign(h)
            _Degrees = Math.Abs(h Mod 90) + Math.Abs(m) / 60

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(q), 1)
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
        ''' <param name="h">Градусы</param>
        Public Sub New(h As Double)
            _Degrees = h Mod 90
        End Sub

        ''' <summary>
        ''' Добавляет дробный параметр (десятичный градус) и символ сферы
        ''' </summary>
        ''' <param name="h">Градусы</param>
        ''' <param name="m">Sphere</param>
        ''' <remarks>
        ''' Символ сферы может быть окружён пробелами, табуляциями, запятыми и точками с запятой.
        ''' </remarks>
        Public Sub New(h As Double, m As String)
            _Degrees = h Mod 90
            If Not String.IsNullOrEmpty(m) Then
                m = m.Trim(Chr(32), Chr(9), Chr(44), Chr(59))
                If Not String.IsNullOrEmpty(m) Then
                    Dim c As String = m.Substring(0, 1).ToUpper()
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
                Return Fix(_Degrees)
            End Get
            Set
                Dim s As Integer
                Dim h As Integer
                Dim m As Integer
                Dim q As Double
                Call Split(value, h, m, q, s)

                If value <> 0 Then
                    s = Math.Sign(value)
                End If
                With Me
                    ._Degrees = Join(value Mod 90, m, q, s)
                End With
            End Set
        End Property

        Public Overrides Property Sphere As String
            Get
                Select Case Math.Sign(Me._Degrees)
                    Case -1
                        Return "Ю"
                End Select
                Return "С"
            End Get
            Set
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
            _Degrees = Value Mod 90.0
        End Sub

        Public Overrides Function Clone() As Object
            Return New Latitude(Me._Degrees)
        End Function

        Public Overrides ReadOnly Property MaxDegrees As Integer
            Get
                Return 90
            End Get
        End Property

        Public Overrides ReadOnly Property Spheres As String()
            Get
                Return {"С", "Ю"}
            End Get
        End Property

        Public Shared Widening Operator CType(h As Double) As Latitude
            Return New Latitude(h)
        End Operator

        Public Shared Operator =(h As Latitude, m As Latitude) As Boolean
            Return (h.toDouble = m.toDouble)
        End Operator

        Public Shared Operator <>(h As Latitude, m As Latitude) As Boolean
            Return (h.toDouble <> m.toDouble)
        End Operator

        Public Shared Operator <(h As Latitude, m As Latitude) As Boolean
            Return (h.toDouble < m.toDouble)
        End Operator

        Public Shared Operator >(h As Latitude, m As Latitude) As Boolean
            Return (h.toDouble > m.toDouble)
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
        ''' <param name="h">Градусы</param>
        ''' <param name="m">Минуты</param>
        ''' <param name="q">Секунды</param>
        ''' <param name="t">Символ сферы: З (запад) или В (восток)</param>
        Public Sub New(h As Integer, m As Integer, Optional q As Integer = 0, Optional t As String = "")
            Dim s As Integer = Math.Sign(h)
            _Degrees = Math.Abs(h Mod 180) + Math.Abs(m) / 60 + Math.Abs(q) / 3600

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(t), 1)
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
        ''' Добавляет параметр как десятичную долю секунды
        ''' </summary>
        ''' <param name="h">Градусы</param>
        ''' <param name="m">Минуты</param>
        ''' <param name="q">Секунды</param>
        ''' <param name="t">Символ сферы: З (запад) или В (восток)</param>
        Public Sub New(h As Integer, m As Integer, q As Double, Optional t As String = "")
            Dim s As Integer = Math.Sign(h)
            _Degrees = Math.Abs(h Mod 180) + Math.Abs(m) / 60 + Math.Abs(q) / 3600

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(t), 1)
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
        ''' <param name="h">Градусы</param>
        ''' <param name="m">Минуты</param>
        ''' <param name="q">Символ сферы: З (запад) или В (восток)</param>
        Public Sub New(h As Integer, m As Double, Optional q As String = "")
            Dim s As Integer = Math.Sign(h)
            _Degrees = Math.Abs(h Mod 180) + Math.Abs(m) / 60

            If s < 0 Then
                _Degrees = -_Degrees
            End If

            Dim c As String = Left(Trim(q), 1)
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
        ''' <param name="h">Градусы</param>
        Public Sub New(h As Double)
            _Degrees = h Mod 180
        End Sub

        ''' <summary>
        ''' Добавляет дробный параметр (десятичный градус) и символ сферы
        ''' </summary>
        ''' <param name="h">Градусы</param>
        ''' <param name="m">Sphere</param>
        ''' <remarks>
        ''' Символ сферы может быть окружён пробелами, табуляциями, запятыми и точками с запятой.
        ''' </remarks>
        Public Sub New(h As Double, m As String)
            _Degrees = h Mod 180
            If Not String.IsNullOrEmpty(m) Then
                m = m.Trim(Chr(32), Chr(9), Chr(44), Chr(59))
                If Not String.IsNullOrEmpty(m) Then
                    Dim c As String = m.Substring(0, 1).ToUpper()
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
                Return Fix(_Degrees)
            End Get
            Set
                Dim s As Integer
                Dim h As Integer
                Dim m As Integer
                Dim q As Double
                Call Split(value, h, m, q, s)

                If value <> 0 Then
                    s = Math.Sign(value)
                End If
                With Me
                    ._Degrees = Join(value Mod 180, m, q, s)
                End With
            End Set
        End Property

        Public Overrides Property Sphere As String
            Get
                Select Case Math.Sign(Me._Degrees)
                    Case -1
                        Return "З"
                End Select
                Return "В"
            End Get
            Set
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
            _Degrees = Value Mod 180
        End Sub

        Public Overrides Function Clone() As Object
            Return New Longitude(Me._Degrees)
        End Function

        Public Overrides ReadOnly Property MaxDegrees As Integer
            Get
                Return 180
            End Get
        End Property

        Public Overrides ReadOnly Property Spheres As String()
            Get
                Return {"В", "З"}
            End Get
        End Property

        Public Shared Widening Operator CType(h As Double) As Longitude
            Return New Longitude(h)
        End Operator

        Public Shared Operator =(h As Longitude, m As Longitude) As Boolean
            Return (h.toDouble = m.toDouble)
        End Operator

        Public Shared Operator <>(h As Longitude, m As Longitude) As Boolean
            Return (h.toDouble <> m.toDouble)
        End Operator

        Public Shared Operator <(h As Longitude, m As Longitude) As Boolean
            Return (h.toDouble < m.toDouble)
        End Operator

        Public Shared Operator >(h As Longitude, m As Longitude) As Boolean
            Return (h.toDouble > m.toDouble)
        End Operator
    End Class
    <TypeConverter(GetType(GeoCoordinate))> Public Class GeoCoordinateConverter
        Inherits TypeConverter

        Public Overrides Function CanConvertFrom(h As ITypeDescriptorContext, m As Type) As Boolean
            If (m Is GetType(GeoCoordinate)) OrElse (m Is GetType(Latitude)) OrElse (m Is GetType(Longitude)) OrElse (m Is GetType(String)) Then Return True
            Return False
        End Function

        Public Overrides Function ConvertFrom(h As ITypeDescriptorContext, m As CultureInfo, q As Object) As Object

            If TypeOf q Is GeoCoordinate Then
                Return q
            ElseIf TypeOf q Is Latitude Then
                Return DirectCast(q, GeoCoordinate)
            ElseIf TypeOf q Is Longitude Then
                Return DirectCast(q, GeoCoordinate)
            ElseIf TypeOf q Is String Then
                Dim p As GeoCoordinate = Nothing
                If GeoCoordinate.TryParse(DirectCast(q, String), p) Then
                    Return p
                End If

                Dim text As String = ""
                Throw New ArgumentException(text)
            End If
            Throw New ArgumentException("")
        End Function

        Public Overrides Function CanConvertTo(h As ITypeDescriptorContext, m As Type) As Boolean

            If (m Is GetType(GeoCoordinate)) OrElse (m Is GetType(String)) OrElse (m Is GetType(Double)) Then
                Return True
            End If
            Return False
        End Function

        Public Overrides Function ConvertTo(h As ITypeDescriptorContext, m As CultureInfo, q As Object, t As Type) As Object
            If t Is GetType(GeoCoordinate) Then
                Return q
            End If

            If t Is GetType(String) Then
                Select Case m.Name
                    Case "ašȮ͆ф"
                        Return DirectCast(q, GeoCoordinate).ToString(GeoCoordinate.ViewFormat.German)
                    Case Else
                        Return DirectCast(q, GeoCoordinate).ToString(GeoCoordinate.ViewFormat.Standard)
                End Select
            End If

            If t Is GetType(Double) Then
                Return DirectCast(q, GeoCoordinate).toDouble
            End If

            Throw New ArgumentException("" & t.Name & "")
        End Function
    End Class
End Namespace
