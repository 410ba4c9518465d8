' Stand-in: shell32's ShellExecuteEx, with which FilePropertyDialog asks the Windows shell for a file's or folder's
' property sheet. The sheet is the Windows shell's own screen, and there is no shell32 under Mono: here no sheet is
' shown and the call answers False, as a failed call does, so that PropertyDialog returns its error text.
Namespace RenraRia.File

    Partial Public Class FilePropertyDialog

        Private Shared Function ShellExecuteEx(ByRef ShellExecuteInfo As SHELLEXECUTEINFO) As Boolean
            Return False
        End Function

    End Class

End Namespace
