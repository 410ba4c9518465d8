Imports System.Runtime.InteropServices

Namespace RenraRia.Dialog.Routinen.Forms
Public Module Form
#Region "Structures"
	Public Enum ShowParams As UInteger
		Hide = 0                ' Hides the window and activates another window.
		ShowNormal = 1          ' Activates and displays a window.In the case of a minimized window, the window is restored to its original size and position. An application should specify this flag when displaying the window for the first time.
		Normal = 1              ' Activates and displays a window.In the case of a minimized window, the window is restored to its original size and position. An application should specify this flag when displaying the window for the first time.
		ShowMinimized = 2       ' Activates the window and displays it as a minimized window.
		ShowMaximized = 3       ' Activates the window and displays it as a maximized window.
		Maximize = 3            ' Activates the window and displays it as a maximized window.
		ShowNoActivate = 4      ' Displays a window in its most recent size and position. The active window remains active.
		Show = 5                ' Activates the window and displays it in its current size and position.
		Minimize = 6            ' Minimizes the specified window and activates the next top-level window in the Z order.
		ShowMinNoActive = 7     ' Displays the window as a minimized window. The active window remains active.
		ShowNA = 8              ' Displays the window in its current size and position. The active window remains active.
		Restore = 9             ' Activates and displays the window. If the window is minimized or maximized, the system restores it to its original size and position. An application should specify this flag when restoring a minimized window.
	End Enum

	Private Structure WindowPlacement
		Public length As Integer
		Public flags As Integer
		Public showCmd As ShowParams
		Public ptMinPosition As Point
		Public ptMaxPosition As Point
		Public rcNormalPosition As Rectangle
	End Structure
#End Region
#Region "Kernel-Calls"
	Private Declare Function SetWindowPlacement Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpwndpl As WindowPlacement) As Boolean
	Private Declare Function GetWindowPlacement Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpwndpl As WindowPlacement) As Boolean
#End Region
#Region "Exportiert"
	Public Sub ShowForm(ByVal Form As System.Windows.Forms.Form, ByVal Params As ShowParams)
		Dim wPlacement As WindowPlacement
		Dim hWnd As IntPtr = Form.Handle
		wPlacement.length = Marshal.SizeOf(wPlacement)
		GetWindowPlacement(hWnd, wPlacement)
		wPlacement.length = Marshal.SizeOf(wPlacement)
		wPlacement.flags = 0
		wPlacement.showCmd = Params
		SetWindowPlacement(hWnd, wPlacement)
	End Sub
#End Region
End Module
End Namespace
