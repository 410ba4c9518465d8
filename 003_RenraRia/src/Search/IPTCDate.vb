' Search criterion for one calendar date, kept as an eight-digit yyyymmdd string whose hash the
' inherited Test compares, and shown parsed back into a Date.
Namespace Search
Public Class IPTCDate
    Inherits IPTCDateTimeDefinitionMaster
    Public Sub New(ByVal d As Date)
        With Me
            .mv_Value = d.Year.ToString("0000") & d.Month.ToString("00") & d.Day.ToString("00")
        End With
        _HashCode = mv_Value.GetHashCode()
    End Sub
    Public Sub New(ByVal d As String)
        mv_Value = d
        _HashCode = mv_Value.GetHashCode()
    End Sub
    Public Overrides Function ToString() As String
        Return _Resources(2) & "8ġ" & IPTCDate(mv_Value)
    End Function

End Class
End Namespace
