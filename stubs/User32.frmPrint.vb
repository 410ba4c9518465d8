' Stand-in: user32's SendMessage, which the print screen (frmPrint) sends itself with WM_SETCURSOR after it set
' UseWaitCursor, so that the wait cursor shows at once. There is no user32 under Mono: here the form's cursor
' is set as the message would have it. Only the message that frmPrint sends.
Partial Public Class frmPrint

    Private Const WM_SETCURSOR As Integer = &H20

    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        If wMsg = WM_SETCURSOR Then
            Dim window As Control = Control.FromHandle(hWnd)
            If window IsNot Nothing Then Cursor.Current = If(window.UseWaitCursor, Cursors.WaitCursor, window.Cursor)
            Return 1
        End If
        Return 0
    End Function

End Class
