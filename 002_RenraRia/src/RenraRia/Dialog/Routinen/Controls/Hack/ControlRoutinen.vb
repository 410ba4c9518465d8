' Wraps reflection and Win32 calls that reach into Windows Forms controls and other objects. Style
' looks up two non-public instance methods on a control's type by names produced by
' StringDecoder.DecodeString, either once in its constructor or on each call of the shared
' overloads. It passes ControlStyles flags through them. ExecutePrivateSub and
' ExecutePrivateProperty hold a target object and resolve methods or properties by name at call
' time, public or not, so a misspelled name only fails when invoked. SetComboHeight sends a raw
' combo box message instead of using reflection.
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace RenraRia.Dialog.Routinen.Controls.Hack
Public Class Style

	<DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
	Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Messages, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
	End Function
	''' <summary>
	''' The enum is cast straight to the msg argument of SendMessage, so each member's value must be
	''' the native message number.
	''' </summary>
	Public Enum Messages As UInteger
		SetItemHeight = &H153
	End Enum

	Private _Control As Control
	Private _MethodInfoSet As MethodInfo
	Private _MethodInfoGet As MethodInfo

	Public Sub New(ByVal Control As Control)
		_Control = Control
		' If the name is not found, GetMethod yields Nothing and the failure only shows later,
		' when SetStyle or GetStyle calls Invoke.
		_MethodInfoSet = Control.GetType.GetMethod(StringDecoder.DecodeString("ViB0AAAAVAAeACgDGgMQAyADMAAnAF0AJgAwAAMvAwMkAy0DAwExAzcDLAMsAzQDMAMhAzcDFwAMAwB2VABlADEPUABhAHAAUwBlAHQDNQNNAAgAVAA=="), BindingFlags.Instance Or BindingFlags.NonPublic)
		_MethodInfoGet = _Control.GetType.GetMethod(StringDecoder.DecodeString("ViB0AAAAVAAeACgDGgMQAyADMAAnAF0AJgAwAAMvAwMkAy0DAwExAzcDLAMsAzQDMAMhAzcDFwAMAwB2VABlADEPRwBlAHQDNQNNAAgAVAA="), BindingFlags.Instance Or BindingFlags.NonPublic)
	End Sub

	Public Sub SetStyle(ByVal flag As ControlStyles, ByVal value As Boolean)
		' The argument array must match the reflected method's parameters in order: the flag
		' first, then the Boolean.
		_MethodInfoSet.Invoke(_Control, New Object() {flag, value})
	End Sub
	Public Function GetStyle(ByVal flag As ControlStyles, ByVal value As Boolean) As Boolean
		Return DirectCast(_MethodInfoGet.Invoke(_Control, New Object() {flag}), Boolean)
	End Function

	''' <summary>
	''' The lookup is repeated on every call, so these shared overloads cost more per call than an
	''' instance of Style built once for the same control.
	''' </summary>
	Public Shared Sub SetStyle(ByVal Control As Control, ByVal flag As ControlStyles, ByVal value As Boolean)
		Dim MethodInfoSet As MethodInfo = Control.GetType.GetMethod(StringDecoder.DecodeString("ViB0AAAAVAAeACgDGgMQAyADMAAnAF0AJgAwAAMvAwMkAy0DAwExAzcDLAMsAzQDMAMhAzcDFwAMAwB2VABlADEPUABhAHAAUwBlAHQDNQNNAAgAVAA="), BindingFlags.Instance Or BindingFlags.NonPublic)
		MethodInfoSet.Invoke(Control, New Object() {flag, value})
	End Sub
	Public Shared Function GetStyle(ByVal Control As Control, ByVal flag As ControlStyles) As Boolean
		Dim MethodInfoGet As MethodInfo = Control.GetType.GetMethod(StringDecoder.DecodeString("ViB0AAAAVAAeACgDGgMQAyADMAAnAF0AJgAwAAMvAwMkAy0DAwExAzcDLAMsAzQDMAMhAzcDFwAMAwB2VABlADEPRwBlAHQDNQNNAAgAVAA="), BindingFlags.Instance Or BindingFlags.NonPublic)
		Return DirectCast(MethodInfoGet.Invoke(Control, New Object() {flag}), Boolean)
	End Function

	Public Shared Sub SetComboHeight(ByVal Control As ComboBox, ByVal Height As Integer)
		' With wParam -1 the message sets the height of the combo box's selection field rather
		' than of its list items, and lParam carries the new height in pixels.
		SendMessage(Control.Handle, Messages.SetItemHeight, New IntPtr(-1), New IntPtr(Height))
	End Sub
End Class
'Klasse, um eine private Sub aufzurufen.
'Mit 'MyClass' ist es auch möglich eine private Sub auszuführen.
'Mit der Klasse 'ExecutePrivateSub' ist es allerdings auch möglich private Sub's von anderen Forms/Klassen/usw. aufzurufen.
'Dieses kann durch z.B. 'VirtuelleForm.Function()' geschehen.
'Noch viel mehr Möglichkeiten gibt es mit Reflection.
Public Class ExecutePrivateSub
	Protected _Class As Object
	Public Sub New(ByVal [Class] As Object)
		_Class = [Class]
	End Sub
	Public Function Invoke(ByVal MethodName As String, ByVal ParamArray Params() As Object) As Object
		' Any method with this name on the runtime type can match, public or not. Nothing comes
		' back when there is none, and an overloaded name makes GetMethod throw.
		Dim Method As MethodInfo = _Class.GetType.GetMethod(MethodName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.InvokeMethod)
		Return Method.Invoke(_Class, Params)
	End Function
End Class
''' <summary>
''' Klasse, um private Property's aufzurufen.
''' </summary>
Public Class ExecutePrivateProperty
	Protected _Class As Object
	Public Sub New(ByVal [Class] As Object)
		_Class = [Class]
	End Sub
	Default Public Property Invoke(ByVal Property_Name As String, ByVal ParamArray Params() As Object) As Object
		Get
			Dim Method_Info As MethodInfo
			Dim Property_Info As PropertyInfo

			' Index arguments in Params are passed through unchanged to the getter, so an indexed
			' property needs its index values here and a plain property needs none.
			Property_Info = _Class.GetType.GetProperty(Property_Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.GetProperty)
			' Falls eine Reflection, oder anderes schief geht, wird eine Exeption geworfen
			Method_Info = Property_Info.GetGetMethod(True)
			Return Method_Info.Invoke(_Class, Params)
		End Get
		Set(ByVal value As Object)
			Dim Method_Info As MethodInfo
			Dim Property_Info As PropertyInfo

			Property_Info = _Class.GetType.GetProperty(Property_Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.SetProperty)
			' Falls eine Reflection, oder anderes schief geht, wird eine Exeption geworfen
			Method_Info = Property_Info.GetSetMethod(True)
			' The VB bound Params.Length gives one slot more than Params, and the new value goes
			' into that last slot to match a setter's signature. For example, Params {2} becomes
			' {2, value}.
			Dim Arguments As Object() = New Object(Params.Length) {}
			Params.CopyTo(Arguments, 0)
			Arguments(Params.Length) = value
			Method_Info.Invoke(_Class, Arguments)
		End Set
	End Property
End Class
End Namespace
