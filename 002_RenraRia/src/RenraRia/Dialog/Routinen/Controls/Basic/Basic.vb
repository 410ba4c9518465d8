' Finds the window or control with a given native handle by walking every open form and then,
' depth first, each form's child controls. The public overload checks each form itself before
' searching its children, and the private overload does the recursion below that, returning the
' first match or Nothing.
Namespace RenraRia.Dialog.Routinen.Controls.Basic

Public Module Basic

#Region "Control"
	<DebuggerStepThrough()> Public Function GetControlByHandle(ByVal Handle As IntPtr) As Control
		Dim Steuerelement As Control

		For Each Form As Form In Application.OpenForms
			If Form.Handle.Equals(Handle) Then
				Return Form
			End If
			For Each Steuerelement In Form.Controls
				Steuerelement = GetControlByHandle(Steuerelement, Handle)
				If Not Steuerelement Is Nothing Then Return Steuerelement
			Next
		Next

		Return Nothing
	End Function

	<DebuggerStepThrough()> Private Function GetControlByHandle(ByVal Control As Control, ByVal hWnd As IntPtr) As Control
		Dim Steuerelement As Control

		' Reading Handle forces a native handle to be created for any control that has none yet,
		' so the search can create windows as it goes.
		If Control.Handle.Equals(hWnd) Then Return Control

		For Each Steuerelement In Control.Controls
			Steuerelement = GetControlByHandle(Steuerelement, hWnd)
			If Not Steuerelement Is Nothing Then Return Steuerelement
		Next

		Return Nothing
	End Function
#End Region

End Module

End Namespace
