' Search criterion for a month. It overrides Test to compare only that field: characters 5 and 6
' of a yyyymmdd date string, or the Month of a Date. A string that does not parse, or any other
' type, fails.
Namespace Search
Public Class IPTCMonth
    Inherits IPTCDateTimeDefinitionMaster
    Private mv_Month As Integer
    Public Sub New(ByVal i As Integer)
        mv_Month = i
        mv_Value = i.ToString("00")
    End Sub
    Public Overrides Function Test(ByVal testValue As Object) As Boolean
        Try
            If TypeOf (testValue) Is String Then
                Return mv_Month = Integer.Parse(Mid(CStr(testValue), 5, 2))
            ElseIf TypeOf (testValue) Is Date Then
                Return mv_Month = CDate(testValue).Month
            End If
        Catch

        End Try
        Return False
    End Function
    Public Overrides Function ToString() As String
        Return _Resources(4) & "8ġ" & mv_Month.ToString("00")
    End Function
    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(4) & "<" & mv_Value
        End Get
    End Property

End Class
End Namespace
