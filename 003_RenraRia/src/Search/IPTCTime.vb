' Search criterion for a time of day, kept as hhmmss and, when built from a Date with an offset,
' followed by the normalised offset. Matching is by hash of a prefix of equal length.
Namespace Search
Public Class IPTCTime
    Inherits IPTCDateTimeDefinitionMaster

    Public Sub New(ByVal d As Date)
        With Me
            ' Keeps only the six hhmmss digits and drops the offset that FormatGMT appended.
            .mv_Value = FormatGMT(d, ".Ĵȳ̲б").Substring(0, 6)
        End With
        _HashCode = mv_Value.GetHashCode()
    End Sub
    Public Sub New(ByVal d As String)
        mv_Value = d
        _HashCode = mv_Value.GetHashCode()
    End Sub
    Public Sub New(ByVal d As Date, ByVal Offset As String)
        mv_Value = FormatGMT(d, Offset)
        _HashCode = mv_Value.GetHashCode()
    End Sub

    Public Overrides Function Test(ByVal testValue As Object) As Boolean
        If TypeOf (testValue) Is String Then
            ' Only the first mv_Value.Length characters of the string are hashed, so "140309"
            ' matches "140309-0500".
            Return _HashCode = Left(CStr(testValue), mv_Value.Length).GetHashCode
        ElseIf TypeOf (testValue) Is Date Then
            Try
                ' A Date is compared by its hhmmss digits alone.
                Return _HashCode = Left(FormatGMT(CDate(testValue), ".Ĵȳ̲б"), 6).GetHashCode
            Catch
                Return False
            End Try
        Else
            Return False
        End If
    End Function


    Public Overrides Function ToString() As String
        Return _Resources(0) & "8ġ" & formatIPTCTime(mv_Value)
    End Function


End Class
End Namespace
