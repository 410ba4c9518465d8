' Stand-in: Microsoft.WindowsAPICodePack (Taskbar), a Windows library that cannot be had here.
' Holds only the members the program calls. There is no Windows taskbar on this machine, so
' IsPlatformSupported answers False and the taskbar calls change nothing.

Namespace Microsoft.WindowsAPICodePack.Taskbar

    Public Enum TaskbarProgressBarState
        NoProgress = 0
        Indeterminate = &H1
        Normal = &H2
        [Error] = &H4
        Paused = &H8
    End Enum

    Public NotInheritable Class TaskbarManager
        Private Shared ReadOnly _Instance As New TaskbarManager()

        Private Sub New()
        End Sub

        ''' <summary>True only where a Windows 7 (or later) taskbar is present.</summary>
        Public Shared ReadOnly Property IsPlatformSupported As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property Instance As TaskbarManager
            Get
                Return _Instance
            End Get
        End Property

        Public Sub SetProgressState(ByVal state As TaskbarProgressBarState)
        End Sub

        Public Sub SetProgressState(ByVal state As TaskbarProgressBarState, ByVal windowHandle As IntPtr)
        End Sub

        Public Sub SetProgressValue(ByVal currentValue As Integer, ByVal maximumValue As Integer, ByVal windowHandle As IntPtr)
        End Sub

        Public Sub SetOverlayIcon(ByVal windowHandle As IntPtr, ByVal icon As System.Drawing.Icon, ByVal accessibilityText As String)
        End Sub

        Public Sub SetApplicationIdForSpecificWindow(ByVal windowHandle As IntPtr, ByVal appId As String)
        End Sub
    End Class

End Namespace
