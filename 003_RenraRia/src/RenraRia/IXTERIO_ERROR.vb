Namespace RenraRia

    ''' <summary>
    ''' Texts of the error messages that BigBinary joins to its error numbers.
    ''' </summary>
    Public Module IXTERIO_ERROR
        Public Const E_PROG_ERROR As String = " - program error: "
    End Module

End Namespace
