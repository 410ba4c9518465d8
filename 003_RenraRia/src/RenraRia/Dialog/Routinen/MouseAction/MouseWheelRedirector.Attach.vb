Namespace RenraRia.Dialog.Routinen.MouseAction

    Partial Public Class MouseWheelRedirector

        ''' <summary>
        ''' Meldet das Control an: Maus- und Fokuswechsel bestimmen, an welches Control das Mausrad geht.
        ''' </summary>
        Public Shared Sub Attach(ByVal control As Control)
            ' A null control is ignored, and a control already in _Controls is not added again, so
            ' its five handlers are attached at most once per control.
            If control Is Nothing OrElse _Controls.Contains(control) Then Return
            ' The shared instance is created on the first Attach. Every attached control routes
            ' its events to handler methods of this one object.
            If instance Is Nothing Then instance = New MouseWheelRedirector()
            _Controls.Add(control)
            ' Mouse enter and leave, disposal, and focus gain and loss are hooked. These five
            ' events are what the instance reacts to for each registered control.
            AddHandler control.MouseEnter, AddressOf instance.MouseEntered
            AddHandler control.MouseLeave, AddressOf instance.MouseLeft
            AddHandler control.Disposed, AddressOf instance.ControlDisposed
            AddHandler control.GotFocus, AddressOf instance.ControlGotFocus
            AddHandler control.LostFocus, AddressOf instance.ControlGotLostFocus
        End Sub

        ''' <summary>
        ''' Meldet das Control wieder ab.
        ''' </summary>
        Public Shared Sub Detach(ByVal control As Control)
            ' Remove returns False for a control that is not in the list, so detaching a null or
            ' unknown control does nothing.
            If control Is Nothing OrElse Not _Controls.Remove(control) Then Return
            RemoveHandler control.MouseEnter, AddressOf instance.MouseEntered
            RemoveHandler control.MouseLeave, AddressOf instance.MouseLeft
            RemoveHandler control.Disposed, AddressOf instance.ControlDisposed
            RemoveHandler control.GotFocus, AddressOf instance.ControlGotFocus
            RemoveHandler control.LostFocus, AddressOf instance.ControlGotLostFocus
            ' After unhooking, the same handler the Disposed event would call is run directly,
            ' with the control as sender.
            instance.ControlDisposed(control, EventArgs.Empty)
        End Sub
    End Class
End Namespace
