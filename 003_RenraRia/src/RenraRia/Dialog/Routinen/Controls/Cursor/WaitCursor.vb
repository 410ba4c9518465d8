' Switches a Windows Forms control's wait cursor on and off. Once a window handle exists, the
' change is marshalled to the control's thread. On and Off each start a new highest-priority
' thread and return at once, while the State setter runs the same routine on the caller's thread.
' ThreadSaveUseWaitCursor chooses between Invoke, a direct call and waiting for the handle, and
' UseWaitCursor sets the property and asks the window to refresh its cursor.
Imports System.Text
Imports System.Windows.Forms

Namespace RenraRia.Dialog.Routinen.Controls.Cursor
    Public Class WaitCursor

        Private Delegate Sub UseWaitCursorDelegate(ByVal Value As Boolean)
        Private _Control As Control = Nothing

        Public Sub New(ByVal Control As Control)
            If Control Is Nothing Then
                ' A control is required, because every other member uses _Control without a null
                ' check.
                Throw New ArgumentException("")
            End If
            _Control = Control
        End Sub

        Private Sub ThreadSaveUseWaitCursor(ByVal Value As Object)
            Do
                Dim Timeout As DateTime
                ' With a handle, the update goes through Invoke onto the control's thread. If the
                ' control was disposed meanwhile, the property is set directly and any further
                ' error is ignored.
                Select Case _Control.IsHandleCreated
                    Case True
                        Try
                            DirectCast(_Control, Control).Invoke(New UseWaitCursorDelegate(AddressOf UseWaitCursor), CBool(Value))
                        Catch ex As ObjectDisposedException
                            Try
                                _Control.UseWaitCursor = CBool(Value)
                            Catch
                            End Try
                        End Try
                        Exit Do
                End Select
                ' The handle may have been created since the first check, in which case the loop
                ' goes back to the Invoke path.
                Select Case _Control.IsHandleCreated
                    Case True
                        Continue Do
                End Select
                ' Without a handle, the update is tried on the current thread. If that fails while
                ' switching off, messages are pumped for up to five seconds until a handle exists
                ' and the attempt is then repeated; a failed switch-on is abandoned.
                Try
                    UseWaitCursor(CBool(Value))
                Catch
                    Timeout = Now.AddSeconds(5)
                    Try
                        If CBool(Value) = False Then
                            Do
                                System.Windows.Forms.Application.DoEvents()
                                If Now > Timeout Then
                                    Return
                                End If
                                Select Case _Control.IsHandleCreated
                                    Case True : Exit Do
                                End Select
                            Loop
                            Continue Do
                        End If
                    Catch
                    End Try
                End Try
                Exit Do
            Loop
        End Sub

        Private Sub UseWaitCursor(ByVal Value As Boolean)
            _Control.UseWaitCursor = Value
            ' Sends message &H20 (WM_SETCURSOR) to the control's own handle so the window sets its
            ' cursor again with the new value.
            SendMessage(_Control.Handle, &H20, _Control.Handle.ToInt32, 1)
        End Sub

        ''' <summary>
        ''' Each call runs on its own thread, so an On followed quickly by an Off has no guaranteed
        ''' order of effect.
        ''' </summary>
        Public Sub [On]()
            Dim Threads As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf ThreadSaveUseWaitCursor))
            Threads.Priority = System.Threading.ThreadPriority.Highest
            Threads.Start(True)
        End Sub

        Public Sub Off()
            Dim Threads As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf ThreadSaveUseWaitCursor))
            Threads.Priority = System.Threading.ThreadPriority.Highest
            Threads.Start(False)
        End Sub

        ''' <summary>
        ''' Reading returns the property directly; setting runs ThreadSaveUseWaitCursor
        ''' synchronously on the caller's thread.
        ''' </summary>
        Public Property State() As Boolean
            Get
                Return _Control.UseWaitCursor
            End Get
            Set(ByVal Value As Boolean)
                ThreadSaveUseWaitCursor(Value)
            End Set
        End Property


        Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
        Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Int32, ByVal lParam As System.Text.StringBuilder) As Int32
    End Class
End Namespace
