' Reaches members of a WinForms control, or of any object, that are not public by looking them up
' by name through reflection and invoking them on the given instance. Style binds to one control
' and caches the MethodInfo for SetStyle, GetStyle, OnPaint and OnPaintBackground from its runtime
' type, so later calls only invoke, while its Shared twins look the method up again on each call.
' ExecutePrivateSub and ExecutePrivateProperty hold a target and resolve a method or property by
' name on every access.
Imports System.Reflection
Namespace RenraRia.Dialog.Routinen.Controls.Hack
    Public Class Style
        Public Enum Messages As UInteger
            SetItemHeight = &H153
        End Enum
        ''' <summary>
        ''' SetComboHeight uses this to send Messages.SetItemHeight to the combo box's window.
        ''' </summary>
        <Runtime.InteropServices.DllImport("user32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
        Public Shared Function SendMessage(ByVal hWnd As System.IntPtr, ByVal msg As Messages, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As System.IntPtr
        End Function

        Private _Control As Control
        Private _MethodInfoSet As MethodInfo
        Private _MethodInfoGet As MethodInfo
        Private _MethodOnPaint As MethodInfo
        Private _MethodOnPaintBackground As MethodInfo

        Public Sub New(ctrl As Control)
            _Control = ctrl
            ' Lookups use the control's runtime type with Instance and NonPublic, which also finds
            ' protected members inherited from Control. A name that is not found leaves its field
            ' Nothing, and the matching wrapper then throws NullReferenceException when called.
            _MethodInfoSet = ctrl.GetType.GetMethod("SetStyle", BindingFlags.Instance Or BindingFlags.NonPublic)
            _MethodInfoGet = ctrl.GetType.GetMethod("GetStyle", BindingFlags.Instance Or BindingFlags.NonPublic)
            _MethodOnPaint = ctrl.GetType.GetMethod("OnPaint", BindingFlags.Instance Or BindingFlags.NonPublic)
            _MethodOnPaintBackground = ctrl.GetType.GetMethod("OnPaintBackground", BindingFlags.Instance Or BindingFlags.NonPublic)
        End Sub
        Public Sub SetStyle(flag As ControlStyles, SetFlag As Boolean)
            ' MethodInfo.Invoke boxes the arguments and wraps any exception thrown by the target
            ' in a TargetInvocationException.
            _MethodInfoSet.Invoke(_Control, New Object() {flag, SetFlag})
        End Sub
        Public Function GetStyle(flag As ControlStyles, SetFlag As Boolean) As Boolean
            Return DirectCast(_MethodInfoGet.Invoke(_Control, New Object() {flag}), Boolean)
        End Function
        Public Sub OnPaintBackground(e As PaintEventArgs)
            _MethodOnPaintBackground.Invoke(_Control, New Object() {e})
        End Sub
        Public Sub OnPaint(e As PaintEventArgs)
            _MethodOnPaint.Invoke(_Control, New Object() {e})
        End Sub
        Public Shared Sub SetStyle(obj As Control, flag As ControlStyles, SetFlag As Boolean)
            Dim _MethodInfoSet As MethodInfo = obj.GetType.GetMethod("SetStyle", BindingFlags.Instance Or BindingFlags.NonPublic)
            _MethodInfoSet.Invoke(obj, New Object() {flag, SetFlag})
        End Sub
        Public Shared Function GetStyle(obj As Control, flag As ControlStyles) As Boolean
            Dim _MethodInfoGet As MethodInfo = obj.GetType.GetMethod("GetStyle", BindingFlags.Instance Or BindingFlags.NonPublic)
            Return DirectCast(_MethodInfoGet.Invoke(obj, New Object() {flag}), Boolean)
        End Function

        Public Shared Sub SetComboHeight(combo As System.Windows.Forms.ComboBox, Height As Integer)
            ' A wParam of -1 addresses the combo box's selection field rather than its list items.
            ' Reading combo.Handle creates the window if it does not exist yet.
            SendMessage(combo.Handle, Messages.SetItemHeight, New IntPtr(-1), New IntPtr(Height))
        End Sub
    End Class
    Public Class ExecutePrivateSub
        Protected _Class As Object
        Public Sub New(Target As Object)
            _Class = Target
        End Sub
        Public Function Invoke(Name As String, ParamArray Arguments() As Object) As Object
            Dim meth As MethodInfo
            ' GetMethod by name alone throws AmbiguousMatchException when the type has more than
            ' one instance overload of that name. A call with no arguments passes a zero-length
            ' array, which matches a parameterless method.
            meth = _Class.GetType.GetMethod(Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.InvokeMethod)
            Return meth.Invoke(_Class, Arguments)
        End Function
    End Class
    Public Class ExecutePrivateProperty
        Protected _Class As Object
        Public Sub New(Target As Object)
            _Class = Target
        End Sub
        ''' <summary>
        ''' As the default property, wrapper("Name") reads and wrapper("Name") = value writes.
        ''' GetGetMethod(True) and GetSetMethod(True) also return non-public accessors.
        ''' </summary>
        Public Default Property Invoke(Name As String) As Object
            Get
                Dim PropertyInfo As PropertyInfo
                Dim MethodInfo As MethodInfo
                PropertyInfo = _Class.GetType.GetProperty(Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.GetProperty)
                MethodInfo = PropertyInfo.GetGetMethod(True)
                Return MethodInfo.Invoke(_Class, New Object() {})
            End Get
            Set(value As Object)
                Dim PropertyInfo As PropertyInfo
                Dim MethodInfo As MethodInfo
                PropertyInfo = _Class.GetType.GetProperty(Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.SetProperty)
                MethodInfo = PropertyInfo.GetSetMethod(True)
                MethodInfo.Invoke(_Class, New Object() {value})
            End Set
        End Property
    End Class
End Namespace
