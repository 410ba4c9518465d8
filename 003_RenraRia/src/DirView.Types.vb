Option Strict On

Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Security.AccessControl
Imports System.Threading
Imports Microsoft.WindowsAPICodePack
Imports RenraRia.Initialization
Imports RenraRia.Localization

Partial Public Class DirView
  Inherits UserControl

#Region "Classes, Structures, Enumerations and Delegates"

  ''' <summary>
  ''' Bit flags that are combined with Or and tested with And. For example, AllowDelete Or
  ''' AllowRename is &amp;H5. The values &amp;H80 to &amp;H800 are unused, and the drag and drop
  ''' flags sit above that gap.
  ''' </summary>
  <Flags()> Public Enum DirFlags
    [Nothing] = &H0
    AllowDelete = &H1
    AllowNewFolder = &H2
    AllowRename = &H4
    AllowDriveRefresh = &H8
    AllowNetAccount = &H10
    AllowNetRefresh = &H20
    AllowEject = &H40
    AllowDrag = &H1000
    AllowDrop = &H2000
  End Enum

#Region "Resources"

  ''' <summary>
  ''' The enum positions are used as indexes into _Resources. Code elsewhere in DirView also uses
  ''' bare numbers, such as 45 to 53, that match these positions. Inserting or reordering entries
  ''' therefore shifts which text those calls show.
  ''' </summary>
  Public Enum ResourceIndex
    Desktop
    ErrorNetworkPath
    ErrorServerNotFound
    ErrorNetworkPathNotFound
    mnuEject
    mnuRefresh
    mnuExplorer
    mnuOpen
    mnuDeleteFolder
    mnuRenameFolder
    mnuNew
    mnuNewFolder
    mnuPermissionShow
    mnuPermissionActivate
    mnuProperties
    mnuNetRefreshServer
    mnuNetConnect
    mnuNetDisConnect
    mnuNetRefresh
    mnuNetAutoRefresh
    menuNewFolder
    menuNewFolderToolTipText
    menuRenameFolder
    menuRenameFolderToolTipText
    menuDeleteFolder
    menuDeleteFolderToolTipText
    MessageDiscCanEject
    Owner
    [Error]
    MainGroup
    ForbiddenAccess
    AllowedAccess
    Rules
    InheritedRules
    Yes
    No
    InheritanceTargets
    Subdirectories
    Files
    None
    InheritOnly
    NoPropagateInherit
    NoneFlags
    DeleteFailed
    NewFolder
    TitlePermissionFailed
    MessageStartIxteRioWithAdmin
    MessageAlternateProperty
    MessageOwnershipOfRights
    NetServerWasDisconnected
    NetServerIsDisconnected
    NetServerWasNotDisconnected
    ErrorCode
    MessageErrorDisconnectFrom
    [Public]
    Network
    Libraries
    ToolTipDirNameMustNotEmpty
    ToolTipDirXNotAvailable
    ToolTipDriveNotAvailable
    ToolTipDirNotAvailable
    ToolTipAccessNotAllowed
    ToolTipUnknownError
    MessageDriveNotReady
    MessageAskWaitDriveNotReady
    labCDRom
    labFixed
    labNetwork
    labNoRootDirectory
    labRam
    labRemovable
    labUnknown
    DrivesReadFailed
    ExceptionNotTested
    RightsAdminPrivilegesRequired
    RightsUnexpectedError
    RightsNoReadAccess
    AskForDragAndDrop
    CopyFailed
    MoveFailed
    PathNotFound
  End Enum

#End Region

  Private Delegate Sub bt(ByVal p0 As Boolean)
  Private Delegate Sub StatusSetCallback(ByVal Text As String, ByVal TextColor As Color)
  Private Delegate Sub StatusColorCallback(ByVal TextColor As Color)
  Private Delegate Function bz() As TreeNode
  Private Delegate Function ca(ByVal p0 As TreeNode, ByRef p1 As Exception) As Boolean
  Private Delegate Sub ck(ByVal p0 As Boolean)
  ''' <summary>
  ''' The parameter list matches the fields of SeekFolderDirsArgs.
  ''' </summary>
  Private Delegate Function SeekFolderDirsCallback(ByVal Node As TreeNode, ByVal Deletes As Boolean, ByVal SuspendView As Boolean) As Boolean
  Private Delegate Sub co(ByVal p0 As TreeNode)
  Private Delegate Function SelectPathCallback(ByVal Path As String, ByVal Refresh As Boolean) As Boolean

  Public Delegate Sub InvokeChangeFolder()

  Public Delegate Sub NoFolderEventHandler _
    (ByVal Path As String)
  Public Delegate Sub ChangeFolderEventHandler _
   (ByVal Path As String,
    ByVal Node As TreeNode)

#End Region

#Region "DirView: Member"

#End Region

#Region "Methods"

#Region "[Public]"

  Private Delegate Sub AddTriStateImageCallback(ByVal Picture As Drawing.Image, ByVal Name As String)
  Private Delegate Sub SetNodeImageKeyCallback(ByVal Node As TreeNode, ByVal NodeText As String, ByVal Key As String, ByVal SelectedKey As String)
  Private Delegate Sub cj()

  Partial Private Class DriveInfoEnumerator

    ''' <summary>
    ''' Holds the readiness of one drive by name. Readiness can be set only once, and reading it
    ''' before then throws.
    ''' </summary>
    Class DriveStatus

#Region "DriveStatus: Member"

      Private _Name As String = Nothing
      Private _Ready As Boolean = False
      Private _Tested As Boolean = False

#End Region

#Region "DriveStatus: Methoden"

#Region "[Public]"

#Region "New"

      Sub New(ByVal Name As String)
        _Name = Name
      End Sub

#End Region

#End Region

#End Region

#Region "DriveStatus: Properties: Public"

      ReadOnly Property Name As String
        Get
          Return _Name
        End Get
      End Property

      ''' <summary>
      ''' Reading before a value is set raises ApplicationException with the ExceptionNotTested
      ''' text, formatted with the drive name. Once a value is set, later writes are ignored, so the
      ''' first result wins.
      ''' </summary>
      Property IsReady As Boolean
        Get
          If Not _Tested Then _
            Throw New ApplicationException _
              (String.Format _
                 (_Resources _
                    (ResourceIndex.ExceptionNotTested),
                  _Name))
          Return _Ready
        End Get
        Set(value As Boolean)
          If _Tested Then Return
          _Tested = True
          _Ready = value
        End Set
      End Property

      ReadOnly Property Tested As Boolean
        Get
          Return _Tested
        End Get
      End Property

#End Region

    End Class

#Region "ch: Member"


#End Region

#Region "ch: Methoden"

#Region "Private"

#Region "apx"

    ''' <summary>
    ''' Builds one DriveStatus per drive on first use, then tests readiness from _StartIndex onward.
    ''' _IsInited turns True before the tests run, so only IsReady (_Ready) signals that the loop
    ''' has finished. It is also set after Stop breaks the loop early.
    ''' </summary>
    Private Sub __Looping()

      Dim aa As Integer

      If _Drives Is Nothing Then

        _DriveInfos = IO.DriveInfo.GetDrives
        ReDim _Drives(_DriveInfos.GetUpperBound(0))
        For aa = 0 To _Drives.GetUpperBound(0)
          _Drives(aa) = New DriveStatus(_DriveInfos(aa).Name)
        Next

      End If

      _IsInited = True

      If _DriveInfos Is Nothing Then _DriveInfos = IO.DriveInfo.GetDrives

      If _DriveInfos Is Nothing Then

        RenraRia.MessageBox.Message.ShowPopup _
          (10, _Resources(ResourceIndex.DrivesReadFailed), "",
           RenraRia.MessageBox.eIcon.Error,
           RenraRia.MessageBox.eButton.Ok,
           RenraRia.MessageBox.eButton.None, "")

        Return

      Else

        For aa = _StartIndex To _DriveInfos.GetUpperBound(0)
          ' Stop only sets _Stop, which is checked once per drive. A drive whose IsReady call is
          ' still blocking is not interrupted.
          If _Stop Then Exit For
          Try

            ' DriveInfo.IsReady can throw for a drive that has gone away. Such a drive is recorded
            ' as not ready and the loop carries on.
            _Drives(aa).IsReady =
              _DriveInfos(aa).IsReady

          Catch

            _Drives(aa).IsReady = False

          End Try

          ' _ActualCount holds the index of the last drive tested, not a count. For example, three
          ' drives tested from index 0 leave WorkCount at 2.
          _ActualCount = aa

        Next

      End If

      _Ready = True

    End Sub

#End Region

#End Region

#Region "[Public]"

#Region "Stop"

    Public Sub [Stop]()
      _Stop = True
    End Sub

#End Region

#End Region

#End Region

#Region "ch: Eigenschaften"

#Region "[Public]"

    ReadOnly Property DriveInfo As IO.DriveInfo()
      Get
        Return _DriveInfos
      End Get
    End Property

    ReadOnly Property Drives As DriveStatus()
      Get
        Return _Drives
      End Get
    End Property

    ReadOnly Property IsReady As Boolean
      Get
        Return _Ready
      End Get
    End Property

    ReadOnly Property Count As Integer
      Get
        ' Returns -1 until the drive list has been built, which lets callers tell "not enumerated"
        ' apart from zero drives.
        If _Drives Is Nothing Then Return -1
        Return _Drives.Length
      End Get
    End Property

    ReadOnly Property WorkCount As Integer
      Get
        Return _ActualCount
      End Get
    End Property

    ReadOnly Property IsInited As Boolean
      Get
        Return _IsInited
      End Get
    End Property

#End Region

#End Region

  End Class

  ''' <summary>
  ''' Tests one drive on its own thread, which starts in the constructor. Callers poll IsBusy until
  ''' it is False and then read IsReady.
  ''' </summary>
  Private Class DriveReadyTest
    Implements IDisposable

#Region "DriveReadyTest: Member"

    Private _DriveInfo As DriveInfo
    Private _Thread As Thread
    Private _IsBusy As Boolean = True
    Private _IsReady As Boolean = False
    Private _bStart As Boolean = False
    Private disposedValue As Boolean

#End Region

#Region "DriveReadyTest: Methoden"

#Region "Private"

#Region "Init"

    Private Sub Init()

      Try

        ' Fixed drives are taken as ready without querying IsReady. Other drive types may block,
        ' and any exception leaves them marked not ready.
        If _DriveInfo.DriveType = DriveType.Fixed Then
          _IsReady = True
          _IsBusy = False
          Exit Sub
        End If

        If _DriveInfo.IsReady Then _IsReady = True

      Catch ex As Exception

      End Try

      ' Clearing _IsBusy last means IsReady has its final value by the time IsBusy reads False.
      _IsBusy = False

    End Sub

#End Region

#End Region

#Region "[Public]"

#Region "New"

    Sub New(ByVal DriveInfo As DriveInfo)
      _DriveInfo = DriveInfo
      _Thread = New Thread(AddressOf Init)
      _Thread.Priority = ThreadPriority.AboveNormal
      Call Start()
    End Sub

#End Region

#Region "Start"

    Public Sub Start()
      ' Thread.Start may only be called once per Thread object, so _bStart makes repeat calls do
      ' nothing. The constructor already calls Start.
      If _bStart Then Return
      _bStart = True
      _Thread.Start()
    End Sub

#End Region

#End Region

#Region "Dispose"

    ''' <summary>
    ''' Only drops the references to the thread and the drive. It does not wait for or stop a test
    ''' that is still running.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not Me.disposedValue Then
        If disposing Then
          _Thread = Nothing
          _DriveInfo = Nothing
        End If
      End If
      Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

#Region "DriveReadyTest: Eigenschaften"

#Region "[Public]"

    ReadOnly Property IsBusy As Boolean
      Get
        Return _IsBusy
      End Get
    End Property

    ReadOnly Property IsReady As Boolean
      Get
        Return _IsReady
      End Get
    End Property

    ReadOnly Property DriveInfo As DriveInfo
      Get
        Return _DriveInfo
      End Get
    End Property

#End Region

#End Region

  End Class

  ''' <summary>
  ''' Bundles the SeekFolderDirsCallback arguments into one object. By default, Deletes is True and
  ''' SuspendView is False.
  ''' </summary>
  Private Class SeekFolderDirsArgs
    Public Node As TreeNode
    Public Deletes As Boolean = True
    Public SuspendView As Boolean = False
  End Class

#End Region

#End Region

End Class
