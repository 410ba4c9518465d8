' Search criterion for a day of the month. It overrides Test to compare only the day: characters 7
' and 8 of a yyyymmdd string, or the Day of a Date. A short or non-numeric string, or any other
' type, fails.
Namespace Search
Public Class IPTCDay
    Inherits IPTCDateTimeDefinitionMaster
    Private mv_Day As Integer
    Public Sub New(ByVal i As Integer)
        mv_Day = i
        mv_Value = i.ToString("00")
    End Sub
    Public Overrides Function Test(ByVal testValue As Object) As Boolean
        Try
            If TypeOf (testValue) Is String Then
                Return mv_Day = Integer.Parse(Mid(CStr(testValue), 7, 2))
            ElseIf TypeOf (testValue) Is Date Then
                Return mv_Day = CDate(testValue).Day
            End If
        Catch

        End Try
        Return False
    End Function
    Public Overrides Function ToString() As String
        Return _Resources(5) & "8ġ" & mv_Day.ToString("00")
    End Function
    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(5) & "<" & mv_Value
        End Get
    End Property

End Class
End Namespace
