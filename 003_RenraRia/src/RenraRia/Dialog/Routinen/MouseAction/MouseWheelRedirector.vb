Namespace RenraRia.Dialog.Routinen.MouseAction

    ''' <summary>
    ''' A MessageFilter class which redirects mouse wheel messages to the control currently under the mouse pointer.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Partial Public Class MouseWheelRedirector
        Implements Windows.Forms.IMessageFilter

        ''' <summary>
        ''' The filter object is created once and reused, so RemoveMessageFilter always gets the
        ''' same object that AddMessageFilter registered.
        ''' </summary>
        Private Shared instance As MouseWheelRedirector = Nothing

        Private Shared _active As Boolean = False
        Public Shared Property Active As Boolean
            Get
                Return _active
            End Get
            Set(value As Boolean)
                ' Returning when nothing changes keeps the filter from being added twice or
                ' removed when it was never added.
                If _active = value Then Return

                _active = value
                If _active Then
                    If instance Is Nothing Then
                        instance = New MouseWheelRedirector()
                    End If
                    ' From here on, PreFilterMessage sees each message of the calling thread's
                    ' message loop before it is dispatched.
                    Application.AddMessageFilter(instance)
                Else
                    If instance IsNot Nothing Then
                        Application.RemoveMessageFilter(instance)
                    End If
                End If
            End Set
        End Property

        Private Shared _Controls As New List(Of Control)
        Public Shared Sub DetachByForm(frm As Form)
            ' Matches are collected first, so _Controls is not being walked by For Each while
            ' Detach runs on its members.
            Dim controlListToRemove As New List(Of Control)
            For Each c As Control In _Controls
                Dim f As Form = c.FindForm
                If f Is frm Then controlListToRemove.Add(c)
            Next c
            For Each c As Control In controlListToRemove
                Detach(c)
            Next c
            controlListToRemove.Clear()
            controlListToRemove = Nothing
        End Sub

        Private Sub New()
            ' Private constructor to prevent instantiation from outside the class.
        End Sub

        ''' <summary>
        ''' Listens to when a control is entered, so we know which control 
        ''' we should redirect messages to.
        ''' </summary>
        Private Sub MouseEntered(sender As Object, e As EventArgs)
            Dim senderctrl As Control = DirectCast(sender, Control)
            Dim senderfrm As Form = senderctrl.FindForm
            Dim activefrm As Form = Form.ActiveForm
            ' Only a control on the active form becomes the wheel target, so a control under the
            ' pointer in an inactive window does not take the wheel.
            If senderfrm Is activefrm Then currentMouseControl = senderctrl
        End Sub

        ''' <summary>
        ''' Listens to when a control is left, so we know that we 
        ''' shouldn't redirect messages to it any more.
        ''' </summary>
        Private Sub MouseLeft(sender As Object, e As EventArgs)
            ' The target is cleared only if it is still this control, so a late leave from an
            ' older control does not drop a newer target.
            If currentMouseControl Is DirectCast(sender, Control) Then currentMouseControl = Nothing
        End Sub

        ''' <summary>
        ''' Listens to when a control is disposed, so we know that we 
        ''' shouldn't redirect messages to it any more.
        ''' </summary>
        Private Sub ControlDisposed(sender As Object, e As EventArgs)
            ' A disposed control's Handle must no longer be used as a target.
            If currentMouseControl Is DirectCast(sender, Control) Then currentMouseControl = Nothing
            If currentFocusControl Is DirectCast(sender, Control) Then currentFocusControl = Nothing
        End Sub

        Private Sub ControlGotFocus(sender As Object, e As EventArgs)
            Dim senderctrl As Control = DirectCast(sender, Control)
            Dim senderfrm As Form = senderctrl.FindForm
            Dim activefrm As Form = Form.ActiveForm
            ' This uses the same active-form rule as MouseEntered, so both tracked controls belong
            ' to the form that receives input.
            If senderfrm Is activefrm Then currentFocusControl = senderctrl
        End Sub

        Private Sub ControlGotLostFocus(sender As Object, e As EventArgs)
            Dim senderctrl As Control = DirectCast(sender, Control)
            If currentFocusControl Is senderctrl Then currentFocusControl = Nothing
        End Sub

        ' The control that the mouse pointer is above right now. Can be null.
        Private currentMouseControl As Control

        ' The control that has the focus now. Can be null.
        Private currentFocusControl As Control

        ' SendMessage (user32): stubs/User32.MouseWheelRedirector.vb

        ''' <summary>
        ''' Pre-filters the message queue.
        ''' </summary>
        ''' <remarks>
        ''' This is where the magic happens.
        ''' </remarks>
        <System.Diagnostics.DebuggerStepThrough()>
        Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
            Select Case m.Msg
                Case &H20A
                    ' WM_MOUSEWHEEL
                    ' Redirect this message if the mouse is over a control, 
                    ' but the control doesn't have the focus.
                    If currentMouseControl IsNot Nothing Then
                        ' Get the control that has the focus now.
                        Dim oldfocusctrl = currentFocusControl
                        ' Get the control that is under the mouse pointer.
                        Dim mousectrl = currentMouseControl
                        ' If different, redirect message and return true (filter out).
                        If mousectrl IsNot oldfocusctrl Then
                            ' SendMessage runs synchronously, so the control under the pointer
                            ' handles the wheel before the filter returns. WParam and LParam are
                            ' passed on unchanged.
                            SendMessage(currentMouseControl.Handle, m.Msg, m.WParam, m.LParam)
                            ' Returning True drops the original message, so the focused control
                            ' does not scroll as well.
                            Return True
                        End If
                    End If
                Case Else
                    Return False
            End Select
            ' A wheel message with no target, or aimed at the focused control itself, goes on to
            ' normal dispatch.
            Return False
        End Function
    End Class
End Namespace
