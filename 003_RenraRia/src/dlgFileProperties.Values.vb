Partial Public Class dlgFileProperties

    ''' <summary>
    ''' Text eines Tag-Wertes ohne abschließende Null- und Leerzeichen
    ''' </summary>
    Private Shared Function brr(ByVal Value As Object) As String
        If Value Is Nothing Then Return ""
        If TypeOf Value Is Byte() Then Return System.Text.Encoding.Default.GetString(DirectCast(Value, Byte())).TrimEnd(ChrW(0), " "c)
        Return CStr(Value).TrimEnd(ChrW(0), " "c)
    End Function

    ''' <summary>
    ''' Ganzzahl eines Tag-Wertes (bei mehreren Werten der erste)
    ''' </summary>
    Private Shared Function brs(ByVal Value As Object) As Integer
        If Value Is Nothing Then Return 0
        If TypeOf Value Is Array Then
            If DirectCast(Value, Array).Length = 0 Then Return 0
            Value = DirectCast(Value, Array).GetValue(0)
        End If
        Return CInt(Value)
    End Function

    ''' <summary>
    ''' Zahl eines Tag-Wertes, auch eines Bruchs (bei mehreren Werten der erste)
    ''' </summary>
    Private Shared Function brt(ByVal Value As Object) As Double
        If Value Is Nothing Then Return 0
        If TypeOf Value Is Array Then
            If DirectCast(Value, Array).Length = 0 Then Return 0
            Value = DirectCast(Value, Array).GetValue(0)
        End If
        If TypeOf Value Is RenraRia.Types.Bruch Then Return DirectCast(Value, RenraRia.Types.Bruch).ToDouble
        Return CDbl(Value)
    End Function

End Class
