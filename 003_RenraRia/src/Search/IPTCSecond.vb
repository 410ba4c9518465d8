' Search criterion for a second. It overrides Test to compare only that field: characters 5 and 6
' of an hhmmss time string, or the Second of a Date. A string that does not convert, or any other
' type, fails.
Namespace Search
Public Class IPTCSecond
    Inherits IPTCDateTimeDefinitionMaster
    Private mv_Second As Integer
    Public Sub New(ByVal i As Integer)
        mv_Second = i
        mv_Value = i.ToString("00")
    End Sub
    Public Overrides Function Test(ByVal testValue As Object) As Boolean
        Try
            If TypeOf (testValue) Is String Then
                Return mv_Second = CInt(Mid(CStr(testValue), 5, 2))
            ElseIf TypeOf (testValue) Is Date Then
                Return mv_Second = CDate(testValue).Second
            End If
        Catch

        End Try
        Return False
    End Function
    Public Overrides Function ToString() As String
        Return _Resources(8) & "8ġ" & mv_Second.ToString("00")
    End Function
    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(8) & "<" & mv_Value
        End Get
    End Property

End Class
End Namespace
