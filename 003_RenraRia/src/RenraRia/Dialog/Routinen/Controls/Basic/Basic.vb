Namespace RenraRia.Dialog.Routinen.Controls.Basic
    Public Module Basic
        <System.Diagnostics.DebuggerStepThrough>
        Public Function GetControlByHandle(Handle As IntPtr) As Control
            Try ' a form opened or closed meanwhile (Collection was modified, a disposed form) finds none, as GetControl does
                For Each OpenForm As Form In Application.OpenForms
                    If OpenForm.Handle.Equals(Handle) Then Return OpenForm
                    For Each Ctrl As Control In OpenForm.Controls
                        Ctrl = GetControl(Ctrl, Handle)
                        If Ctrl IsNot Nothing Then Return Ctrl
                    Next
                Next
            Catch ex As InvalidOperationException
                Return Nothing
            End Try
            Return Nothing
        End Function
        <System.Diagnostics.DebuggerStepThrough>
        Private Function GetControl(c As Control, Handle As IntPtr) As Control
            Try
                If Not c.IsHandleCreated Then Return Nothing ' no window yet: not the one sought (asking for its Handle would create it, and Mono's DataGridView throws there)
                If c.Handle.Equals(Handle) Then Return c
                For Each Ctrl As Control In c.Controls
                    Ctrl = GetControl(Ctrl, Handle)
                    If Ctrl IsNot Nothing Then Return Ctrl
                Next
            Catch ex As InvalidOperationException
                Return Nothing
            End Try
            Return Nothing
        End Function
    End Module
End Namespace
