' Stand-in: user32's SendMessage, with which MouseWheelRedirector hands a wheel message (WM_MOUSEWHEEL) to the control
' under the pointer. There is no user32 under Mono: here the message goes to that control's own window procedure, as
' SendMessage would deliver it, so the control zooms or scrolls as its wheel handling says.
Namespace RenraRia.Dialog.Routinen.MouseAction

    Partial Public Class MouseWheelRedirector

        Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
            Dim target As Control = Control.FromHandle(hWnd)
            If target Is Nothing Then Return IntPtr.Zero
            Dim args() As Object = {Message.Create(hWnd, msg, wp, lp)}
            GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(target, args)
            Return DirectCast(args(0), Message).Result
        End Function

    End Class
End Namespace
