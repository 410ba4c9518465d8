Imports System.IO
Imports System.IO.Directory
Imports System.Net.NetworkInformation
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Threading
Imports RenraRia.Network
Imports RenraRia.Network.LocalNetWork

Partial Public Class DirView
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource


#Region " Private vars "

#End Region

#Region " DirView NetWork Names "

    ''' <summary>
    ''' Starts a background seek for every NetWorkNode one level below each child of _NodeNetWork,
    ''' then clears the busy state and removes placeholders without waiting for those threads.
    ''' Setting Seeking to False here only marks the launch phase as done; each NetWorkNodeSeek call
    ''' is still running when this method returns.
    ''' </summary>
    Private Sub NetWorkNodesSetText()
        Dim SubNode As TreeNode
        Dim NetNodes As List(Of NetWorkNode)
        Dim NodeIndex, NetIndex As Integer
        Dim SeekThread As Thread
        Dim ThreadArg As Tuple(Of NetWorkNode, Boolean)
        Dim RemoveIndex As Integer

        ' Each direct child of the network root is a group of network nodes; its own children are
        ' the machines or resources to be probed.
        For Each SubNode In _NodeNetWork.Nodes

            If SubNode.Nodes.Count > 0 Then

                NetNodes = New List(Of NetWorkNode)

                ' Children are copied into a separate list before any thread starts, so the
                ' threads never run against a collection that this loop is still walking.
                For NodeIndex = 0 To SubNode.Nodes.Count - 1

                    If TryCast(SubNode.Nodes.Item(NodeIndex), NetWorkNode) IsNot Nothing Then
                        NetNodes.Add(TryCast(SubNode.Nodes.Item(NodeIndex), NetWorkNode))
                    End If

                Next

                ' One thread is started per node, so a group with 12 network nodes starts 12
                ' concurrent seeks. A new Thread is a foreground thread by default, so these seeks
                ' can keep the process alive until they finish.
                For NetIndex = 0 To NetNodes.Count - 1

                    If NetNodes(NetIndex) IsNot Nothing Then
                        ' The tuple carries the node and the flag passed as NetWorkNodeSeek's
                        ' second argument, which is always False from here; NetWorkNodeThread
                        ' unpacks it.
                        SeekThread = New Thread(New ParameterizedThreadStart(AddressOf NetWorkNodeThread))
                        ThreadArg = New Tuple(Of NetWorkNode, Boolean)(NetNodes(NetIndex), False)
                        SeekThread.Priority = ThreadPriority.AboveNormal
                        SeekThread.Start(ThreadArg)
                    End If

                Next

                NetNodes.Clear()
                NetNodes = Nothing

            End If

            ' Children that are not SeekingNode are skipped, and each SeekingNode child has its
            ' busy state cleared whether or not it had any network nodes.
            If TypeOf SubNode Is SeekingNode Then
                DirectCast(SubNode, SeekingNode).Seeking = False
            End If

        Next

        ' With more than one child, placeholder DummyNodes are no longer needed once real entries
        ' exist. The loop runs backwards so that removing an item does not shift the indices still
        ' to be visited. For example, with [A, Dummy, B] it checks B at index 2, removes the Dummy
        ' at index 1, then checks A at index 0.
        If _NodeNetWork.Nodes.Count > 1 Then

            For RemoveIndex = _NodeNetWork.Nodes.Count - 1 To 0 Step -1

                If TypeOf _NodeNetWork.Nodes.Item(RemoveIndex) Is DummyNode Then
                    _NodeNetWork.Nodes.Item(RemoveIndex).Remove()
                End If

            Next

        ElseIf _NodeNetWork.Nodes.Count = 1 AndAlso TypeOf _NodeNetWork.Nodes.Item(0) Is DummyNode AndAlso _NodeNetWork.IsExpanded Then
            ' Only a lone placeholder is left, meaning nothing was found, so the expanded root is
            ' collapsed instead of showing an empty expansion.
            _NodeNetWork.Collapse()
        End If

        ' The cast requires _NodeNetWork to be a SeekingNode; any other node type throws
        ' InvalidCastException at this point.
        DirectCast(_NodeNetWork, SeekingNode).Seeking = False

    End Sub

    ''' <summary>
    ''' Thread entry for NetWorkNodesSetText. An argument of any other type is ignored silently, and
    ''' the third argument of NetWorkNodeSeek is always Nothing here.
    ''' </summary>
    Private Sub NetWorkNodeThread(ByVal Arg As Object)

        Dim _In As Tuple(Of NetWorkNode, Boolean)

        If TypeOf Arg Is Tuple(Of NetWorkNode, Boolean) Then
            _In = DirectCast(Arg, Tuple(Of NetWorkNode, Boolean))
            NetWorkNodeSeek(_In.Item1, _In.Item2, Nothing)
            _In = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The property is set directly with no marshalling, so a caller on a worker thread must invoke
    ''' this helper through the control.
    ''' </summary>
    Private Sub SetNodeForeColor(ByVal Node As TreeNode, ByVal NodeColor As Color)
        Node.ForeColor = NodeColor
    End Sub

    Private Sub SetNodeToolTipText(ByVal Node As TreeNode, ByVal Text As String)
        Node.ToolTipText = Text
    End Sub

    Private Function NodeIsExpanded(ByVal Node As TreeNode) As Boolean
        Return Node.IsExpanded
    End Function

    ''' <summary>
    ''' Marks the network root red and shows the exception message as its tooltip, but only for
    ''' NetWorkResourceException with one of the three codes below. All other errors, and events
    ''' without an exception, leave the node unchanged, and nothing here resets the colour
    ''' afterwards.
    ''' </summary>
    Private Sub _DirView_NetWorkError(ByVal sender As Object, ByVal e As NetworkErrorEvent)

        Dim ErrorCode As NetWorkResource.ErrorCodes

        If e.Exception IsNot Nothing Then

            If TypeOf e.Exception Is NetWorkResourceException Then

                ErrorCode = DirectCast(e.Exception, NetWorkResourceException).ErrorCode

                Select Case ErrorCode
                    Case NetWorkResource.ErrorCodes.ErrorNoBrowserServersFound,
                         NetWorkResource.ErrorCodes.ErrorBusy,
                         NetWorkResource.ErrorCodes.ErrorExtendedError
                        Me._NodeNetWork.ForeColor = Color.Red
                        _NodeNetWork.ToolTipText = e.Exception.Message
                End Select

            End If

        End If

    End Sub

#End Region

#Region " DirView ALL Filetree "

    ''' <summary>
    ''' Rebuilds the user branch from a fixed set of special folders. Each one becomes a SpezialNode
    ''' and is added only when _DirView_AddDriveInfo accepts it, so a folder that does not exist on
    ''' this machine is simply left out.
    ''' </summary>
    Private Sub DrivesInit()
        Dim Nod As TreeNode

        ' The branch is cleared first, so calling this again rebuilds the list without duplicates.
        _NodeUser.Nodes.Clear()

        '-------------------------------------------------------------

        Nod = ThreadSaveSharedAddNode(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), "", "", GetType(SpezialNode), DirFlags.AllowNewFolder Or DirFlags.AllowDrop)

        ' Rejected nodes are dropped here, never added to the tree.
        If _DirView_AddDriveInfo(Nod, Nothing, False) Then
            _NodeUser.Nodes.Add(Nod)
        End If

        '-------------------------------------------------------------

        Nod = ThreadSaveSharedAddNode(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "", "", GetType(SpezialNode), DirFlags.AllowNewFolder Or DirFlags.AllowDrop)

        If _DirView_AddDriveInfo(Nod, Nothing, False) Then
            _NodeUser.Nodes.Add(Nod)
        End If


        '-------------------------------------------------------------

        Nod = ThreadSaveSharedAddNode(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "", "", GetType(SpezialNode), DirFlags.AllowNewFolder Or DirFlags.AllowDrop)

        If _DirView_AddDriveInfo(Nod, Nothing, False) Then
            _NodeUser.Nodes.Add(Nod)
        End If

        '-------------------------------------------------------------

        Nod = ThreadSaveSharedAddNode(RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.MyDownloads), "", "", GetType(SpezialNode), DirFlags.AllowNewFolder Or DirFlags.AllowDrop)

        If _DirView_AddDriveInfo(Nod, Nothing, False) Then
            _NodeUser.Nodes.Add(Nod)
        End If

        '-------------------------------------------------------------

        Nod = ThreadSaveSharedAddNode(Environment.GetFolderPath(Environment.SpecialFolder.Favorites), "", "", GetType(SpezialNode), DirFlags.AllowDrop)

        ' Favorites, contacts and links get only AllowDrop, while the other folders also allow
        ' creating new folders.
        If _DirView_AddDriveInfo(Nod, Nothing, False) Then
            _NodeUser.Nodes.Add(Nod)
        End If

        '-------------------------------------------------------------

        Nod = ThreadSaveSharedAddNode(RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.MyContacts), "", "", GetType(SpezialNode), DirFlags.AllowDrop)

        If _DirView_AddDriveInfo(Nod, Nothing, False) Then
            _NodeUser.Nodes.Add(Nod)
        End If

        '-------------------------------------------------------------

        Nod = ThreadSaveSharedAddNode(RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.MyLinks), "", "", GetType(SpezialNode), DirFlags.AllowDrop)

        If _DirView_AddDriveInfo(Nod, Nothing, False) Then
            _NodeUser.Nodes.Add(Nod)
        End If

        '-------------------------------------------------------------

        Nod = ThreadSaveSharedAddNode(Environment.GetFolderPath(Environment.SpecialFolder.MyMusic), "", "", GetType(SpezialNode), DirFlags.AllowNewFolder Or DirFlags.AllowDrop)

        If _DirView_AddDriveInfo(Nod, Nothing, False) Then
            _NodeUser.Nodes.Add(Nod)
        End If

        '-------------------------------------------------------------

        Nod = ThreadSaveSharedAddNode(RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.MyVideo), "", "", GetType(SpezialNode), DirFlags.AllowNewFolder Or DirFlags.AllowDrop)

        If _DirView_AddDriveInfo(Nod, Nothing, False) Then
            _NodeUser.Nodes.Add(Nod)
        End If

        '-------------------------------------------------------------

        SeekFolderDirsInternal(_NodeUser, False, False)

        ' SeekFolderDirsInternal sorts only nodes with Level greater than 0, so this explicit sort
        ' orders the mixed special folders and any subfolders whatever level _NodeUser is on.
        RenraRia.Dialog.Routinen.TreeView.Basic.SortByText(_NodeUser, False, RenraRia.Enums.SortDirection.Asc)

    End Sub

#End Region

#Region " DirView SeekDirs "

    ''' <summary>
    ''' Worker-thread entry that marshals the directory read onto the UI thread. Arg must be a
    ''' SeekDirectorysClass or the cast throws. Invoke blocks until SeekFolderDirsInternal finishes,
    ''' and nothing happens if the tree has no handle yet.
    ''' </summary>
    Public Sub __DirData(ByVal Arg As Object)

        Dim _In As SeekDirectorysClass = DirectCast(Arg, SeekDirectorysClass)

        If TreeView.IsHandleCreated Then
            TreeView.Invoke(New DirView_Delegate_SeekFolderDirs(AddressOf SeekFolderDirsInternal),
                            _In.Node,
                            _In.Deletes,
                            _In.SuspendView)
        End If

        _In = Nothing

    End Sub

    ''' <summary>
    ''' Adds a child node for every subdirectory of the path in Node.Name that is not already
    ''' present, in batches, and returns True on success. It returns False when the path is missing
    ''' or any step throws. Nodes are keyed by full path, which is what makes the ContainsKey
    ''' duplicate check work.
    ''' </summary>
    Private Function SeekFolderDirsInternal(ByVal Node As TreeNode, ByVal Deletes As Boolean, ByVal suspendView As Boolean) As Boolean

#Region " Dirs Read "

        Static c_strDummy As String = ""

        Dim DirInfo As DirectoryInfo
        Dim DirectoryInfoSub As DirectoryInfo
        Dim El As List(Of String)
        Dim ElL As List(Of TreeNode)
        Dim SubNode As TreeNode
        Dim I As Integer

#End Region

        Try

            ' The Finally block below always resets this flag and the Seeking state, even on the
            ' early Return False paths.
            _DirReadBusy = True

            If TypeOf Node Is FolderNode Then
                DirectCast(Node, FolderNode).Seeking = True
            End If

            ' Unless the view is suspended, the tree's update batch is closed and messages are
            ' pumped so the control can repaint before the directory read starts.
            If Not suspendView Then
                TreeView.EndUpdate()
            End If

            Application.DoEvents()

            El = New List(Of String)()

            ' When Deletes is True the children are rebuilt from scratch; otherwise existing
            ' children stay and only missing paths are added.
            If Deletes Then
                Node.Nodes.Clear()
            End If

            If Exists(Node.Name) Then    ' Verzeichnis existiert

                Try
                    DirInfo = New DirectoryInfo(Node.Name)
                Catch
                    Return False
                End Try

                Try
                    For Each DirectoryInfoSub In DirInfo.GetDirectories()

                        ' TreeNodeCollection key lookup ignores case, so a subdirectory that
                        ' differs from an existing node only in case is not added twice.
                        If Not Node.Nodes.ContainsKey(DirectoryInfoSub.FullName) Then

                            If Not c_strDummy.Equals(DirectoryInfoSub.Name) Then
                                El.Add(DirectoryInfoSub.FullName)
                            End If

                        End If

                    Next

                    ' Paths are sorted before nodes are created, so each batch is appended in
                    ' ascending order.
                    El.Sort()

                    ElL = New List(Of TreeNode)

                    Try

                        UseWaitCursor = True

                        If TypeOf Node Is FolderNode Then
                            DirectCast(Node, FolderNode).Seeking = True
                        End If

                        ' Each path goes through _DirView_AddDriveInfo, which can reject it or add
                        ' a placeholder child so the expand glyph shows before the folder has been
                        ' read.
                        For I = 0 To El.Count - 1 Step 1

                            SubNode = ThreadSaveSharedAddNode(El(I), "", "", Nothing, DirFlags.[Nothing])

                            If _DirView_AddDriveInfo(SubNode, Nothing, False) Then
                                ElL.Add(SubNode)
                            End If

                            If (I Mod MaxFavorites) = 0 Then

                                If Not suspendView Then
                                    TreeView.BeginUpdate()
                                End If

                                Node.Nodes.AddRange(ElL.ToArray())
                                ElL.Clear()

                                If Not suspendView Then
                                    TreeView.EndUpdate()
                                End If

                                Application.DoEvents()

                            End If

                        Next

                        ' Adds whatever is left after the last full batch.
                        If ElL.Count > 0 Then

                            If Not suspendView Then
                                TreeView.BeginUpdate()
                            End If

                            Node.Nodes.AddRange(ElL.ToArray())

                            If Not suspendView Then
                                TreeView.EndUpdate()
                            End If

                        End If

                    Finally

                        ' The wait cursor and busy state are cleared even when adding nodes
                        ' throws.
                        UseWaitCursor = False

                        If TypeOf Node Is FolderNode Then
                            DirectCast(Node, FolderNode).Seeking = False
                        End If

                        If Not suspendView Then
                            TreeView.Update()
                        End If

                    End Try

                    El.Clear()
                    El = Nothing

                    ' Top-level nodes are left unsorted here; DrivesInit sorts its own branch
                    ' itself.
                    If Node.Level > 0 Then
                        RenraRia.Dialog.Routinen.TreeView.Basic.SortByText(Node, False, RenraRia.Enums.SortDirection.Asc)
                    End If

                Catch
                    Return False
                End Try

                Return True

            Else
                Return False
            End If

        Catch
            Return False

        Finally

            _DirReadBusy = False

            If TypeOf Node Is FolderNode Then
                DirectCast(Node, FolderNode).Seeking = False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Decides whether a directory node may appear in the tree, adds a placeholder child if the
    ''' directory has subdirectories, and colours the node by its attributes. Returns False for a
    ''' null node, a missing path, a path listed in _FolderSecurityError, or a directory rejected by
    ''' the checks below.
    ''' </summary>
    Private Function _DirView_AddDriveInfo(ByVal Node As TreeNode, Optional ByRef ex As Exception = Nothing, Optional ByVal SuspendView As Boolean = False) As Boolean

#Region " In Thread oder im GUI-Thread "

        Static c_strDummyAccess As String = ""

        Dim DirIO As DirectoryInfo = Nothing
        Dim DirIO_Ex As UnauthorizedAccessException = Nothing
        Dim Dirs As DirectoryInfo()
        Dim ex_Access As UnauthorizedAccessException
        Dim ex_base As Exception

        Dim Attr As FileAttributes
        Dim Attr_Bool As Boolean

        Dim FolderPath As String

#End Region

        If Node Is Nothing Then
            Return False
        End If

        If Exists(Node.Name) Then    ' Verzeichnis existiert

            Attr_Bool = False

            Try

                DirIO = New DirectoryInfo(Node.Name)

                ' Paths already recorded as security failures are rejected before the file system
                ' is touched again.
                If _FolderSecurityError.Contains(Node.Name) Then
                    Return False
                End If

                ' Only whether subdirectories exist matters here: one DummyNode stands in for all
                ' of them until the node is expanded and read.
                Dirs = DirIO.GetDirectories()

                Select Case Dirs.Length
                    Case 1

                        If Dirs(0).Name <> c_strDummyAccess Then
                            Node.Nodes.Add(New DummyNode)
                        End If

                    Case Is > 1
                        Node.Nodes.Add(New DummyNode)
                End Select

                Dirs = Nothing

                Attr = DirIO.Attributes

                ' Select Case True takes the first matching branch, so a Hidden+System directory
                ' gets DarkRed and never falls through to the Hidden-only or System-only colours.
                Select Case True

                    Case (Attr And (FileAttributes.Hidden Or FileAttributes.System)) = (FileAttributes.Hidden Or FileAttributes.System)    ' Verzeichnis oder Verknüpfung ist := Hidden & System

                        If Not SuspendView Then
                            Node.ForeColor = Color.DarkRed
                        End If

                        ' Non-administrators can have Hidden+System directories rejected at this
                        ' point, so those directories are left out of the tree.
                        If Not RenraRia.Security.Permissions.isWindowsAdministrator() Then

                            FolderPath = Node.Name

                            If FolderPath.EndsWith("", StringComparison.OrdinalIgnoreCase) Then
                                Return False
                            End If

                        End If

                    Case (Attr And FileAttributes.Hidden) <> 0    ' Verzeichnis oder Verknüpfung ist := Hidden
                        Node.ForeColor = Color.DarkGray

                    Case (Attr And FileAttributes.System) <> 0    ' Verzeichnis oder Verknüpfung ist := System
                        Node.ForeColor = Color.Red

                End Select

                ' Success returns here, so the ACL block further down is reached only after
                ' GetDirectories threw UnauthorizedAccessException while DirIO was already set.
                Return True


            Catch ex_Access

                ' The exception is kept and handled after the Try, so it can first pass through
                ' the owner and group checks.
                DirIO_Ex = ex_Access

            Catch ex_base

                ' Other errors still return True, so the node stays visible; when _ShowFaultAccess
                ' is set it is greyed and shows the message.
                If _ShowFaultAccess Then
                    Node.ForeColor = Color.Gray
                    Node.ToolTipText = ex_base.Message()
                    ex = ex_base
                End If

                Return True
            End Try

        Else
            Return False

        End If

        If DirIO IsNot Nothing Then

#Region " Rechteprüfung der Zugriffe auf Windows-Anmeldenamen oder Gruppe "

            Try

                ' Reads the directory's ACL and resolves the owner and group to account names.
                ' Each check that matches writes three log entries and returns False, so the node
                ' is not added.
                Dim NTAccount_Security As DirectorySecurity = DirIO.GetAccessControl()

                Dim NTAccount_Owner As NTAccount
                NTAccount_Owner = DirectCast(NTAccount_Security.GetOwner(GetType(NTAccount)), NTAccount)

                If NTAccount_Owner IsNot Nothing Then

                    If NTAccount_Owner.Value.EndsWith("") Then

                        AppFunctions.ProtokollAppendText("" & "Windows 4bb84750d8e2703d43563ebc3dd435904b9e4b38423160285a4692b34dd004d62c2b9a29258e3ea04ec6931e636d364ed0d75e065f6554c0252a34007046835e4")
                        AppFunctions.ProtokollAppendText("" & String.Format("" & "IO.DirInfo-------------", Node.Text, Node.Name))

                        AppFunctions.ProtokollAppendText("" & _Resources(27) & "8ġ" & NTAccount_Owner.Value)

                        Return False

                    End If

                End If

                Dim NTAccount_GroupId As IdentityReference
                NTAccount_GroupId = NTAccount_Security.GetGroup(NTAccount_Owner.GetType())

                If NTAccount_GroupId IsNot Nothing Then

                    If NTAccount_GroupId.Value.EndsWith("") Then

                        AppFunctions.ProtokollAppendText("" & "Windows 4bb84750d8e2703d43563ebc3dd435904b9e4b38423160285a4692b34dd004d62c9C7218491c904f724880cdeb5c0f179b4f60e065f6554c0252a34007046835e4")
                        AppFunctions.ProtokollAppendText("" & String.Format("" & "IO.DirInfo-------------", Node.Text, Node.Name))

                        AppFunctions.ProtokollAppendText("" & _Resources(27) & "8ġ" & NTAccount_GroupId.Value)

                        Return False

                    End If

                End If

            Catch ex_Access2 As UnauthorizedAccessException

                ' When even reading the ACL is denied, the node is not rejected. The message is
                ' logged with text chosen by whether the user is an administrator, and the node is
                ' then marked as a fault.
                AppFunctions.ProtokollAppendText("" & "Windows 4bb84750e4ee704c78a9624967b1d069b284bef84770a3b0f9a3a228d0b404eee9c0a138c6d47411e974d716df538e640a2b150564971dc80450e9ab1e81dc2d0859c6bf1875c5cad8e57c6b18e0e2461f4057dd5d410e")
                AppFunctions.ProtokollAppendText("" & String.Format("" & "IO.DirInfo-------------", Node.Text, Node.Name))

                If RenraRia.Security.Permissions.isWindowsAdministrator() Then
                    AppFunctions.ProtokollAppendText("" & _Resources(75) & ex_Access2.Message)
                Else
                    AppFunctions.ProtokollAppendText("" & _Resources(74) & ex_Access2.Message)
                End If

            Catch ex_System As Exception

                AppFunctions.ProtokollAppendText("" & "Windows 4e4e4a91090e7b0ebbeee652776223fa96493bb574a94d74a2fe7945fee346e7b48dbabd80503db5e8a35c8368333c4c6adba9a")
                AppFunctions.ProtokollAppendText("" & String.Format("" & "IO.DirInfo-------------", Node.Text, Node.Name))
                AppFunctions.ProtokollAppendText("" & _Resources(75) & ex_System.Message)
                ' Any other failure while checking the ACL rejects the node.
                Return False

            End Try

#End Region

        End If

        ' A node that reaches this point is kept. With _ShowFaultAccess set, it is greyed and its
        ' Tag and tooltip carry the access error, so later code can tell it was not readable.
        If _ShowFaultAccess AndAlso DirIO_Ex IsNot Nothing Then
            Node.ForeColor = Color.Gray
            Node.ToolTipText = DirIO_Ex.Message
            Node.Tag = DirIO_Ex
            ex = DirIO_Ex
        ElseIf _ShowFaultAccess Then
            Node.ForeColor = Color.Gray
            Node.ToolTipText = _Resources(76)
            ex = New ApplicationException(_Resources(76))
            Node.Tag = ex
        End If

        Return True

    End Function


#End Region

#Region " Netzwerk - Überwachung "

    ''' <summary>
    ''' Runs when network availability changes. It stores the new state, rebuilds the network nodes
    ''' on the UI thread, then tries to select the path that was selected before.
    ''' </summary>
    Private Sub _DirView_NetAvail(ByVal sender As Object, ByVal e As NetworkAvailabilityEventArgs)

        _NetIsAvaible = e.IsAvailable

        ' The current path is captured before the rebuild, because rebuilding the network nodes
        ' can remove the selected node.
        Dim OldPath As String = Path()

        If Me.IsHandleCreated Then
            ' Invoke waits for NetWorkNodesInit to finish, so SelectPath runs only after the
            ' rebuild.
            Me.Invoke(New DirView_Delegate(AddressOf NetWorkNodesInit))
        End If

        SelectPath(OldPath, False)

    End Sub

#End Region

    ''' <summary>
    ''' Worker-thread entry that runs ProcessNode on the UI thread. Arg must be a TreeNode or the
    ''' cast throws, and nothing runs if the control has no handle yet.
    ''' </summary>
    Private Sub ProcessNodeThread(ByVal Arg As Object)

        If Me.IsHandleCreated Then
            Me.Invoke(New DirView_Delegate_Node(AddressOf ProcessNode), DirectCast(Arg, TreeNode))
        End If

    End Sub

End Class
