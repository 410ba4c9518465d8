Namespace My

    Public Class CommandLine

        Public Shared IsAlternativeCommandLine As Boolean = False
        Public Shared AlternativeCommandLine As New List(Of String)
        Public Shared Function Command() As String
            Return String.Join(qi.gdo("!"), AlternativeCommandLine)
        End Function
    End Class
End Namespace
