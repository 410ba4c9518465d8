Namespace RenraRia.Dialog.Routinen.Controls.Basic
    Public Module Basic
        <System.Diagnostics.DebuggerStepThrough>
        Public Function GetControlByHandle(h As IntPtr) As Control
            For Each OpenForm As Form In Application.OpenForms
                If OpenForm.Handle.Equals(h) Then Return OpenForm
                For Each Ctrl As Control In OpenForm.Controls
                    Ctrl = GetControl(Ctrl, h)
                    If Ctrl IsNot Nothing Then Return Ctrl
                Next
            Next
            Return Nothing
        End Function
        <System.Diagnostics.DebuggerStepThrough>
        Private Function GetControl(c As Control, h As IntPtr) As Control
            Try
                If c.Handle.Equals(h) Then Return c
                For Each Ctrl As Control In c.Controls
                    Ctrl = GetControl(Ctrl, h)
                    If Ctrl IsNot Nothing Then Return Ctrl
                Next
            Catch ex As InvalidOperationException
                Return Nothing
            End Try
            Return Nothing
        End Function
    End Module
End Namespace
