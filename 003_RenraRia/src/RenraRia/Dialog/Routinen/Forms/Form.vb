' Shows a form in a chosen window state through the Win32 window placement calls. ShowForm reads
' the current placement, replaces the show command, clears the flags and writes it back, so the
' stored restore position is kept.
Namespace RenraRia.Dialog.Routinen.Forms
    Public Module Form
        Private Structure WINDOWPLACEMENT
            Public length As Integer
            Public flags As Integer
            Public showCmd As ShowParams
            Public ptMinPosition As Point
            Public ptMaxPosition As Point
            ''' <summary>
            ''' Rectangle holds four Integers like a Win32 RECT, so the structure's size matches.
            ''' The value is only carried from Get to Set and is never read.
            ''' </summary>
            Public rcNormalPosition As Rectangle
        End Structure
        Public Enum ShowParams As UInteger
            Hide = 0
            ShowNormal = 1
            Normal = 1
            ShowMinimized = 2
            ShowMaximized = 3
            [Maximize] = 3
            ShowNoActivate = 4
            Show = 5
            Minimize = 6
            ShowMinNoActive = 7
            ShowNA = 8
            Restore = 9

        End Enum
        <Runtime.InteropServices.DllImportAttribute("user32.dll")>
        Private Function SetWindowPlacement(ByVal hWnd As System.IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
        End Function
        <Runtime.InteropServices.DllImportAttribute("user32.dll")>
        Private Function GetWindowPlacement(ByVal hWnd As System.IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
        End Function
        Public Sub ShowForm(Form As System.Windows.Forms.Form, ShowParam As ShowParams)
            Dim wp As New WINDOWPLACEMENT
            Dim handle As IntPtr = Form.Handle

            ' length must hold the structure's size for both calls, so it is set again after Get,
            ' which rewrites the whole structure.
            wp.length = System.Runtime.InteropServices.Marshal.SizeOf(wp)
            GetWindowPlacement(handle, wp)
            wp.length = System.Runtime.InteropServices.Marshal.SizeOf(wp)
            wp.flags = 0
            wp.showCmd = ShowParam
            SetWindowPlacement(handle, wp)
        End Sub

    End Module
End Namespace
