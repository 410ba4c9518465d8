' Stand-in: two more of the project's string-hiding helpers, called by the options dialog
' (dlgOptions), which no file of the first commit holds. Each gives back the string it is given
' and decodes nothing; the hidden strings stay as they are.

Public Module FixTextDecoder
    Public Function FixText(ByVal value As String) As String
        Return value
    End Function
End Module

Public NotInheritable Class LanguageText
    Public Shared Function GetString(ByVal value As String) As String
        Return value
    End Function
End Class
