' Lets an application optionally intercept left mouse button messages so that a release landing on
' a different window than the press is replayed to that window, instead of being left as an
' unmatched release. The shared Active property installs or removes one shared filter instance in
' the application's message loop. PreFilterMessage keeps the window that got the press in static
' locals and watches WM_MOUSELEAVE to learn whether the pointer left that window. On release it
' either lets the message pass, or it resends the message with SendMessage and swallows the
' original.
Namespace RenraRia.Dialog.Routinen
    Public Class ToolStripAction
        Implements IMessageFilter

        ''' <summary>
        ''' Win32 codes for left button press and release; the filter compares m.Msg against them
        ''' and reuses them when it resends.
        ''' </summary>
        Private Const WM_LBUTTONDOWN As Integer = 513
        Private Const WM_LBUTTONUP As Integer = 514

        ''' <summary>
        ''' Delivers a message synchronously to the window procedure; messages sent this way do not
        ''' pass through the Application message loop, so the filter never sees its own resent
        ''' messages.
        ''' </summary>
        <Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SendMessage")>
        Private Shared Function SendMessage(ByVal hWnd As IntPtr,
                                    ByVal msg As Integer,
                                    ByVal wParam As IntPtr,
                                    ByVal lParam As IntPtr) As IntPtr

        End Function

#Region "Windows Events"

        ''' <summary>
        ''' Aktiviert/Deaktiviert das Legacy-Verhalten der ToolStripMenuItem Events
        ''' </summary>
        Public Shared Property Active As Boolean
            Get
                Return _active
            End Get
            Set(value As Boolean)
                ' Returning on an unchanged value keeps the same instance from being registered
                ' twice, or removed when it was never added.
                If _active = value Then
                    Return
                End If
                _active = value
                If (_active) Then
                    ' The instance is created once and kept after deactivation, so its static
                    ' locals carry over into later activations.
                    If (instance Is Nothing) Then
                        instance = New ToolStripAction()
                    End If
                    Application.AddMessageFilter(instance)
                Else
                    If (instance IsNot Nothing) Then
                        Application.RemoveMessageFilter(instance)
                    End If
                End If

            End Set
        End Property
        Private Shared _active As Boolean = False
        Private Shared instance As ToolStripAction = Nothing

        ''' <summary>
        ''' Fängt Events ab und ändert die sie ggf. für die Events der ToolStripItems um
        ''' </summary>
        ''' <param name="m">Das ursprüngliche Event</param>
        ''' <returns>True, wenn die Nachricht behandelt wurde.</returns>
        <DebuggerStepThrough>
        Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
            ' Static locals in an instance method persist across calls on that instance: the
            ' handle that got the last press (zero when none is pending) and whether that window
            ' reported the pointer leaving.
            Static downed_initiator As IntPtr = IntPtr.Zero
            Static mouse_moved As Boolean = False

            Select Case m.Msg

                Case WM_LBUTTONDOWN
                    ' The press is only recorded; returning False lets it reach its window
                    ' unchanged.
                    downed_initiator = m.HWnd
                    mouse_moved = False
                    Return False

                Case WM_LBUTTONUP
                    Try

                        ' A release on the pressing window is an ordinary click; Return inside Try
                        ' still runs Finally, so the pending press is cleared on every path.
                        If m.HWnd.Equals(downed_initiator) Then Return False

                        If mouse_moved Then
                            mouse_moved = False
                            Return False
                        End If

                        ' The release reached another window and the pressing window reported no
                        ' leave. A ToolStrip first gets a synthetic press at the same coordinates,
                        ' so it sees a press/release pair. Then the release is resent and the
                        ' original is swallowed by returning True.
                        Dim c = Controls.Basic.Basic.GetControlByHandle(m.HWnd)
                        Dim ts = TryCast(c, ToolStrip)
                        If ts IsNot Nothing Then
                            SendMessage(m.HWnd, WM_LBUTTONDOWN, m.WParam, m.LParam)
                        End If

                        SendMessage(m.HWnd, WM_LBUTTONUP, m.WParam, m.LParam)
                        Return True

                    Finally
                        downed_initiator = IntPtr.Zero
                    End Try

                Case &H2A3 'WM_MOUSELEAVE

                    ' Only a leave from the pressing window sets the flag; a leave from any other
                    ' window clears it.
                    If m.HWnd.Equals(downed_initiator) Then mouse_moved = True Else mouse_moved = False
                    Return False

            End Select

            Return False
        End Function
#End Region

    End Class

End Namespace
