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

' The jump list of the taskbar (Windows 7 and later). The main window builds it only where
' TaskbarManager.IsPlatformSupported, so here it is never shown.
Namespace Microsoft.WindowsAPICodePack.Taskbar

    Public Enum JumpListKnownCategoryType
        Neither = 0
        Recent = 1
        Frequent = 2
    End Enum

    Public Interface IJumpListItem
        Property Path As String
    End Interface

    Public Class JumpListLink
        Implements IJumpListItem

        Public Sub New(ByVal pathValue As String, ByVal titleValue As String)
            Path = pathValue
            Title = titleValue
        End Sub

        Public Property Path As String Implements IJumpListItem.Path
        Public Property Title As String
        Public Property Arguments As String
        Public Property IconReference As Microsoft.WindowsAPICodePack.Shell.IconReference
    End Class

    Public Class JumpListCustomCategory
        Private ReadOnly _Items As New List(Of IJumpListItem)

        Public Sub New(ByVal categoryName As String)
            Name = categoryName
        End Sub

        Public Property Name As String

        Public Sub AddJumpListItems(ByVal ParamArray items As IJumpListItem())
            _Items.AddRange(items)
        End Sub
    End Class

    Public Class JumpList
        Private ReadOnly _Categories As New List(Of JumpListCustomCategory)

        Private Sub New()
        End Sub

        Public Shared Function CreateJumpList() As JumpList
            Return New JumpList()
        End Function

        Public Property KnownCategoryToDisplay As JumpListKnownCategoryType
        Public Property KnownCategoryOrdinalPosition As Integer

        Public Sub AddCustomCategories(ByVal ParamArray customCategories As JumpListCustomCategory())
            _Categories.AddRange(customCategories)
        End Sub

        ''' <summary>Hands the list to the Windows taskbar; there is none here.</summary>
        Public Sub Refresh()
        End Sub
    End Class

End Namespace

Namespace Microsoft.WindowsAPICodePack.Shell

    Public Structure IconReference
        Public Sub New(ByVal moduleName As String, ByVal resourceId As Integer)
            Me.ModuleName = moduleName
            Me.ResourceId = resourceId
        End Sub

        Public Property ModuleName As String
        Public Property ResourceId As Integer
    End Structure

End Namespace
