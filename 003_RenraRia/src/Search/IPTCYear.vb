' Search criterion for a year. It overrides Test to compare only that field: the first four
' characters of a yyyymmdd date string, or the Year of a Date. A string that does not parse, or
' any other type, fails.
Namespace Search
Public Class IPTCYear
    Inherits IPTCDateTimeDefinitionMaster
    Private mv_Year As Integer
    Public Sub New(ByVal i As Integer)
        mv_Year = i
        mv_Value = i.ToString("0000")
    End Sub
    Public Overrides Function Test(ByVal testValue As Object) As Boolean
        Try
            If TypeOf (testValue) Is String Then
                Return mv_Year = Integer.Parse(Mid(CStr(testValue), 1, 4))
            ElseIf TypeOf (testValue) Is Date Then
                Return mv_Year = CDate(testValue).Year
            End If
        Catch

        End Try
        Return False
    End Function
    Public Overrides Function ToString() As String
        Return _Resources(3) & "8ġ" & mv_Year.ToString
    End Function
    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(3) & "<" & mv_Value
        End Get
    End Property

End Class
End Namespace
