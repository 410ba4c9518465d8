Imports System.IO
Imports Microsoft.WindowsAPICodePack.Shell
Imports RenraRia

Partial Public Class DirView
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Initialization.Initable
    Implements RenraRia.Localization.ILocalizationResource

#Region "Properties"


#End Region

#Region "ThreadSave Properties"
    Public Property ThreadSaveUseWaitCursor As Boolean
        Get
            Return UseWaitCursor
        End Get
        Set(value As Boolean)
            SetThreadSaveUseWaitCursor(value)
        End Set
    End Property

    ''' <summary>
    ''' Marshals the UseWaitCursor change onto the UI thread by picking the first control in the
    ''' order Me, Favorites, EditFavorites, TreeView whose window handle already exists. Invoke
    ''' blocks until the delegate has run on that control's thread. When no handle exists yet, the
    ''' value is applied directly, and Me.Invoke is tried only if that direct call throws. Every
    ''' failure is swallowed, so the cursor change is best effort and never raises to the caller.
    ''' </summary>
    Private Sub SetThreadSaveUseWaitCursor(ByVal Value As Object)
        'https://stackoverflow.com/questions/435599/get-ready-to-invoke-a-text-change-on-a-windows-control-created-in-a-different
        'https://stackoverflow.com/questions/11824627/cross-thread-operation-not-valid-in-this-context

        If Me.IsHandleCreated Then
            Try
                Me.Invoke(New UseWaitCursorCallback(AddressOf ThreadSaveUseWaitCursor_), CBool(Value))
            Catch ex As Exception

            End Try
        ElseIf Favorites.IsHandleCreated Then
            Try
                Favorites.Invoke(New UseWaitCursorCallback(AddressOf ThreadSaveUseWaitCursor_), CBool(Value))
            Catch ex As Exception

            End Try
        ElseIf EditFavorites.IsHandleCreated Then
            Try
                EditFavorites.Invoke(New UseWaitCursorCallback(AddressOf ThreadSaveUseWaitCursor_), CBool(Value))
            Catch ex As Exception

            End Try
        ElseIf TreeView.IsHandleCreated Then
            Try
                TreeView.Invoke(New UseWaitCursorCallback(AddressOf ThreadSaveUseWaitCursor_), CBool(Value))
            Catch ex As Exception

            End Try
        Else
            Try
                ThreadSaveUseWaitCursor_(CBool(Value))
            Catch ex As Exception
                Try
                    Me.Invoke(New UseWaitCursorCallback(AddressOf ThreadSaveUseWaitCursor_), CBool(Value))
                Catch

                End Try
            End Try
        End If
    End Sub
#End Region

#Region "non UI Thread safe"
    ''' <summary>
    ''' Must be called on the thread that owns TreeView. Suspend and Resume calls are expected in
    ''' pairs, and the caller keeps that pairing, as the Try/Finally in
    ''' ThreadSaveSharedSetUseWaitCursor shows.
    ''' </summary>
    Private Sub ThreadSaveSharedSuspend(ByVal Suspend As Boolean)
        Dim true_bool As Boolean = True

        If Not Suspend Then
            'https://stackoverflow.com/questions/1227796/allowing-another-thread-to-update-the-user-interface-while-recalculating
            'https://stackoverflow.com/questions/2014373/treeview-and-suspendlayout
            TreeView.ResumeLayout()
        ElseIf Suspend = true_bool Then
            'https://stackoverflow.com/questions/1227796/allowing-another-thread-to-update-the-user-interface-while-recalculating
            'https://stackoverflow.com/questions/2014373/treeview-and-suspendlayout
            TreeView.SuspendLayout()
        End If
    End Sub

    ''' <summary>
    ''' Has no UI-thread marshalling of its own. Callers on other threads reach it through
    ''' TreeView.Invoke so the ImageList is only changed on the UI thread. A duplicate Name is not
    ''' checked here, so callers test ContainsKey first.
    ''' </summary>
    Private Sub ThreadSaveSharedAddTriStateImage(ByVal Picture As Image, ByVal Name As String)
        TreeView.ImageList.Images.Add(Name, Picture)
    End Sub

    ''' <summary>
    ''' The While loop runs at most once, because Node is cleared at the end of the body. It acts as
    ''' a null guard for a method that is invoked through a delegate.
    ''' </summary>
    Private Sub ThreadSaveSharedSetCurNodeImagekey(ByVal Node As TreeNode, ByVal NodeText As String, ByVal Key As String, ByVal SelectedKey As String)
        While Node IsNot Nothing
            ' An empty or Nothing NodeText leaves the current caption unchanged. Only the image
            ' keys are replaced in that case.
            If String.IsNullOrEmpty(NodeText) Then
            Else
                Node.Text = NodeText
            End If
            Node.ImageKey = Key
            Node.SelectedImageKey = SelectedKey
            Node = Nothing
        End While
    End Sub

    ''' <summary>
    ''' Tries to grant full NTFS control on the folder in _Node, and on success refreshes that
    ''' node's text and icon. It only acts when _Node is set and its Name is an existing directory.
    ''' The wait cursor stays on for the whole operation.
    ''' </summary>
    Private Sub ThreadSaveSharedSetUseWaitCursor()
        If _Node IsNot Nothing Then

            If Directory.Exists(_Node.Name) Then
                Dim ErrorEx As Exception = Nothing

                Try
                    ' The property setter routes through SetThreadSaveUseWaitCursor, so this is
                    ' safe to call from a worker thread.
                    ThreadSaveUseWaitCursor = True

                    If TypeOf _Node Is FolderNode Then
                        CType(_Node, FolderNode).Seeking = True
                    End If

                    ' The account name is joined from two environment values with the
                    ' administrator string between them. The rule is inherited by the folder, its
                    ' subfolders and its files. ErrorEx is filled by the call when it fails.
                    If RenraRia.Security.Permissions.SetFolderNTFSPermissions(_Node.Name, Environ(FilePattern.Administry) & Permissions.PermissionStrings.administrator & Environ(FilePattern.Username), RenraRia.Security.Permissions.NTFSInherit.ThisFolderSubFoldersAndFiles, System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow, ErrorEx) = True Then
                        ' Clearing Tag, ForeColor and ToolTipText removes the marking a node
                        ' carries while access to it is denied.
                        _Node.Tag = Nothing
                        _Node.ForeColor = Nothing
                        _Node.ToolTipText = Nothing

                        ' The callback runs on TreeView's thread through Invoke, which returns
                        ' Object, hence the CBool. The icon is refreshed only when the callback
                        ' returns True.
                        If CBool(TreeView.Invoke(New SetNoAdministratorPermissionsCallback(AddressOf ThreadSaveSharedSetNoAdministratorPermissions), _Node, ErrorEx)) Then
                            Dim Icon As Icon
                            Dim Text As String = String.Empty
                            Dim ImageList As ImageList = TreeView.ImageList
                            Dim IconKey As String = String.Empty
                            Dim IconIndex As Integer = Nothing

                            Try
                                ' Fills Text with the shell display name, IconIndex with the
                                ' system icon index, and IconKey with a key when one is known.
                                Icon = RenraRia.File.FileIcon.GetDefaultIcon(_Node.Name, ShellFileInfo.SHGetFileInfoConstants.SmallIcon Or ShellFileInfo.SHGetFileInfoConstants.Icon Or ShellFileInfo.SHGetFileInfoConstants.DisplayName, Text, IconIndex, ImageList, IconKey, _NormalFolderPos)

                                ' An index equal to _NormalFolderPos means the plain folder image,
                                ' so an empty key lets the TreeView fall back to its default
                                ' image. Any other index missing from the list is stored under its
                                ' number as text. For example, index 17 is added as "17" and the
                                ' node uses key "17".
                                If Not IconIndex = _NormalFolderPos Then
                                    Try
                                        If Not ImageList.Images.ContainsKey(IconKey) Then
                                            IconKey = IconIndex.ToString
                                            TreeView.Invoke(New DirView_Image_String(AddressOf ThreadSaveSharedAddTriStateImage), Icon.ToBitmap, IconIndex.ToString)
                                        End If
                                    Catch
                                        IconKey = String.Empty
                                    End Try
                                Else
                                    IconKey = String.Empty
                                End If

                                ' Layout stays suspended while the node changes. The Finally below
                                ' resumes it even if an icon step throws.
                                ThreadSaveSuspend(True)
                                TreeView.Invoke(New SetCurNodeImageKeyCallback(AddressOf ThreadSaveSharedSetCurNodeImagekey), _Node, Text, IconKey, IconKey)

                                If TypeOf _Node Is FolderNode Then
                                    Dim Fd As FolderNode = DirectCast(_Node, FolderNode)
                                    Fd.ReloadImageKey()
                                    Fd.Seeking = False
                                    Fd = Nothing
                                End If
                            Catch ex As Exception
                            Finally
                                ThreadSaveSuspend(False)
                            End Try

                            ' Exit Sub still runs the outer Finally, which turns the wait cursor
                            ' off.
                            Exit Sub
                        End If
                    End If

                    ' A failed grant that left ErrorEx as Nothing ends quietly, with no message
                    ' shown.
                    If ErrorEx Is Nothing Then Exit Sub
                    ' Indexes 45 to 48 are the positions of TitlePermissionFailed through
                    ' MessageOwnershipOfRights in ResourceIndex. Non-administrators get an
                    ' informational hint, while administrators see the system error text.
                    If TypeOf ErrorEx Is UnauthorizedAccessException Then
                        If Not RenraRia.Security.Permissions.isWindowsAdministrator Then
                            RenraRia.MessageBox.Message.Show(Me, _Resources(46) & Environment.NewLine & Environment.NewLine & _Resources(47), _Resources(45), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, FilePattern.Nothing)
                        Else
                            RenraRia.MessageBox.Message.Show(Me, ErrorEx.Message & FilePattern.Nothing & _Resources(48), _Resources(45), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, FilePattern.Nothing)
                        End If
                    Else
                        RenraRia.MessageBox.Message.Show(Me, ErrorEx.Message, TypeName(ErrorEx) & FilePattern.Nothing, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, FilePattern.Nothing)
                    End If
                Finally
                    ' Nothing converts to False for a Boolean, so this always clears the wait
                    ' cursor, whatever path was taken above.
                    ThreadSaveUseWaitCursor = Nothing
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for the server and network context menus. The While loop is only a null guard
    ''' on _Node and is left after one pass by Exit While. Items are matched by comparing
    ''' ClickedItem.Name with NameOf of the menu fields, so renaming a field changes the name it
    ''' matches.
    ''' </summary>
    Private Sub ThreadSaveSharedMenuServerTree_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles _MenuContextServer.ItemClicked, _MenuContextNetwork.ItemClicked
        _MenuContextServer.Close()

        While _Node IsNot Nothing
            Select Case e.ClickedItem.Name
                Case NameOf(NewFolderToolStripMenuItem)
                    Seeking(True)
                Case NameOf(ReloadServerToolStripMenuItem)
                    Dim Node As TreeNode

                    Try
                        _TreeView.BeginUpdate()
                        ' Children are cleared first so that CreateNetWorkSubFolders rebuilds them
                        ' from scratch.
                        _Node.Nodes.Clear()

                        If TypeOf _Node Is NetworkNode Then
                            If CreateNetWorkSubFolders(DirectCast(_Node, NetworkNode), True, Nothing) Then
                                _Node.Expand()
                            End If
                        ElseIf TypeOf _Node Is ShareNode Then
                            ' A share is refreshed by walking its ancestors up to the root. Each
                            ' NetworkNode ancestor is rebuilt. The loop ends after the root, whose
                            ' Parent is Nothing; TypeOf Nothing is False, so no extra iteration
                            ' acts.
                            Node = _Node

                            Do
                                Node = Node.Parent

                                If TypeOf Node Is NetworkNode Then
                                    'IsExpanded > because of node.clear
                                    If Node.IsExpanded Then Node.Collapse()

                                    CreateNetWorkSubFolders(DirectCast(Node, NetworkNode), True, Nothing)

                                    ' Each rebuilt child with no children gets a DummyNode, which
                                    ' makes the TreeView draw an expand button before the real
                                    ' contents are loaded.
                                    For Each Subnode As TreeNode In Node.Nodes
                                        'Node has no children, but after load you need a child for the node image ExpandButton
                                        If Subnode.Nodes.Count = 0 Then Subnode.Nodes.Add(New DummyNode)
                                    Next

                                    Node.Expand()
                                End If
                            Loop While Not Node Is Nothing

                            If _Node.IsExpanded Then _Node.Collapse()
                        End If
                    Finally
                        ' EndUpdate sits in Finally so drawing is re-enabled even if a rebuild
                        ' throws.
                        _TreeView.EndUpdate()
                    End Try

                    ' Whichever branch ran, _Node ends collapsed if it was expanded.
                    If _Node.IsExpanded Then _Node.Collapse()
                Case NameOf(ConnectToolStripMenuItem)
                    Dim bIsServerNode As Boolean = False

                    ' GrayText is the colour the Disconnect branch below gives a node, so it marks
                    ' a node as disconnected. SpezialNode instances are always treated as
                    ' connectable servers.
                    If _Node.ForeColor.Equals(SystemColors.GrayText) Then
                        'disconnected
                        bIsServerNode = True
                    End If

                    If TypeOf _Node Is SpezialNode Then
                        bIsServerNode = True
                    End If

                    If bIsServerNode Then
                        Dim Errorcode As Network.NetWorkResource.ErrorCodes = Network.NetWorkResource.ErrorCodes.Success
                        Dim Username As String = String.Empty
                        Dim Password As String = String.Empty

                        ' The dialog returns the credentials through ByRef Username and Password.
                        ' ConnectServer is called only after the dialog reports True, and the
                        ' children are rebuilt only after a successful connect.
                        If Network.ConnectDialog.ConnectNetDialog(_Node.Name, Username, Password) Then
                            If Network.NetWorkResource.ConnectServer(_Node.Name, Username, Password, Errorcode, False) Then
                                Try
                                    TreeView.BeginUpdate()
                                    _Node.Nodes.Clear()

                                    If TypeOf _Node Is NetworkNode Then
                                        If CreateNetWorkSubFolders(DirectCast(_Node, NetworkNode), True, Nothing) Then
                                            _Node.Expand()
                                        End If
                                    End If
                                Finally
                                    TreeView.EndUpdate()
                                End Try
                            End If
                        End If
                    End If
                Case NameOf(DisconnectToolStripMenuItem)
                    Try
                        Dim UnmountError As Network.NetWorkResource.ErrorCodes = Network.NetWorkResource.ErrorCodes.Success

                        ' Resource positions 49 to 53 are NetServerWasDisconnected through
                        ' MessageErrorDisconnectFrom. Each message is formatted with the node's
                        ' Text.
                        If Network.NetWorkResource.DisConnectServer(_Node.Name, UnmountError) Then
                            RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(49), _Node.Text), FilePattern.Nothing, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, FilePattern.Nothing)

                            Try
                                _TreeView.BeginUpdate()
                                _Node.Collapse()
                                ' After a disconnect, the old children are replaced with a single
                                ' DummyNode so the expand button stays. The grey colour set below
                                ' is what the Connect branch checks.
                                _Node.Nodes.Clear()
                                _Node.Nodes.Add(New DummyNode())
                                _Node.ForeColor = SystemColors.GrayText
                            Finally
                                _TreeView.EndUpdate()
                            End Try
                        Else
                            Select Case UnmountError
                                Case Network.NetWorkResource.ErrorCodes.ErrorNotConnected
                                    'nodes have ist own catch handler
                                    'https://docs.microsoft.com/en-us/previous-versions/windows/desktop/automat/automation-error-codes
                                    'https://docs.microsoft.com/en-us/windows/desktop/wnet/wnetgetconnection
                                    RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(50), _Node.Text), FilePattern.Nothing, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, FilePattern.Nothing)
                                Case Else
                                    ' For any other error code, the message lists its enum name
                                    ' after the ErrorCode label.
                                    RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(51), _Node.Text) & Environment.NewLine & _Resources(52) & FilePattern.Nothing & UnmountError.ToString, FilePattern.Nothing, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, FilePattern.Nothing)
                            End Select
                        End If
                    Catch ex As Exception
                        RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(53), _Node.Text) & Environment.NewLine & ex.Message, FilePattern.Nothing, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, FilePattern.Nothing)
                    End Try
                Case Else
            End Select

            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Builds a detached node for sDir without adding it to a tree; an empty sDir returns Nothing.
    ''' A caller-supplied Key skips the shell icon lookup. The text is chosen in this order: sText,
    ''' the shell display name, DirectoryInfo.Name, then the raw path. For example, "C:\Data\Docs"
    ''' with no text and no display name becomes "Docs".
    ''' </summary>
    Private Function ThreadSaveSharedAddNode(ByVal sDir As String, Optional ByVal sText As String = "", Optional ByVal Key As String = "", Optional ByVal t As Type = Nothing, Optional ByVal f As DirFlags = DirFlags.[Nothing]) As TreeNode
        If String.IsNullOrEmpty(sDir) Then Return Nothing

        Dim Node As TreeNode
        Dim NodeIconIndex As Integer
        Dim ImageList As ImageList = _TreeView.ImageList
        Dim IconLabel As String = String.Empty
        Dim Icon As Icon

        NodeIconIndex = Nothing

        If String.IsNullOrEmpty(Key) Then
            Icon = RenraRia.File.FileIcon.GetDefaultIcon(sDir, ShellFileInfo.SHGetFileInfoConstants.SmallIcon Or ShellFileInfo.SHGetFileInfoConstants.Icon Or ShellFileInfo.SHGetFileInfoConstants.DisplayName, IconLabel, NodeIconIndex, ImageList, Key, _NormalFolderPos)

            ' An index equal to _NormalFolderPos gives an empty key, meaning the default folder
            ' image. A new index is added to the ImageList under its number as text. A missing
            ' Icon, or a failure while adding, also gives an empty key.
            If Not NodeIconIndex = _NormalFolderPos Then
                Try
                    If Not ImageList.Images.ContainsKey(Key) Then
                        If Icon Is Nothing Then
                            Key = String.Empty
                        Else
                            Key = NodeIconIndex.ToString
                            ImageList.Images.Add(NodeIconIndex.ToString, Icon.ToBitmap)
                        End If
                    End If
                Catch ex As Exception
                    Key = String.Empty
                End Try
            Else
                Key = String.Empty
            End If
        End If

        If String.IsNullOrEmpty(sText) Then sText = IconLabel

        If String.IsNullOrEmpty(sText) Then
            Try
                Dim di As DirectoryInfo

                di = New DirectoryInfo(sDir)
                sText = di.Name
            Catch
                sText = sDir
            End Try
        End If

        ' Select Case True takes the first case whose expression is True. A Nothing or TreeNode
        ' type gives a FolderNode. ExtensionNode is created through Activator with the same four
        ' constructor arguments. Any unlisted type gives a plain TreeNode, which has no WorkFlags,
        ' so f is dropped for it.
        Select Case True
            Case t Is Nothing, t.Equals(GetType(TreeNode))
                Node = New FolderNode(sDir, sText, Key, Key)
                CType(Node, FolderNode).WorkFlags = f
            Case t.Equals(GetType(SpezialNode))
                Node = New SpezialNode(sDir, sText, Key, Key)
                CType(Node, SpezialNode).WorkFlags = f
            Case t.Equals(GetType(DriveNode))
                Node = New DriveNode(sDir, sText, Key, Key)
                CType(Node, DriveNode).WorkFlags = f
            Case t.Equals(GetType(FolderNode))
                Node = New FolderNode(sDir, sText, Key, Key)
                CType(Node, FolderNode).WorkFlags = f
            Case t.Equals(GetType(ExtensionNode))
                Node = CType(Activator.CreateInstance(t, sDir, sText, Key, Key), TreeNode)
                CType(Node, ExtensionNode).WorkFlags = f
            Case Else
                Node = New TreeNode
                Node.Name = sDir
                Node.Text = sText
                Node.ImageKey = Key
                Node.SelectedImageKey = Key
        End Select

        ' Every node this method returns gets the general folder context menu.
        Node.ContextMenuStrip = _MenuContext

        Return Node
    End Function

    ''' <summary>
    ''' Unlike the overload above, this one adds the new node straight into the given TreeView's
    ''' root Nodes and uses that TreeView's ImageList. Only SpezialNode receives the flags f. Every
    ''' other type becomes a plain TreeNode whose Name is sDir.
    ''' </summary>
    Private Function ThreadSaveSharedAddNode(ByVal Node As System.Windows.Forms.TreeView, ByVal sDir As String, Optional ByVal sText As String = "", Optional ByVal Key As String = "", Optional ByVal t As Type = Nothing, Optional ByVal f As DirFlags = DirFlags.[Nothing]) As TreeNode
        If String.IsNullOrEmpty(sDir) Then Return Nothing

        Dim NewNode As TreeNode
        Dim NodeIconIndex As Integer
        Dim ImageList As ImageList = Node.ImageList
        Dim IconLabel As String = String.Empty
        Dim Icon As Icon

        NodeIconIndex = Nothing

        ' Key.Length is used here instead of IsNullOrEmpty, so this check relies on the optional
        ' default "" rather than Nothing.
        If Key.Length = 0 Then
            Icon = RenraRia.File.FileIcon.GetDefaultIcon(sDir, ShellFileInfo.SHGetFileInfoConstants.SmallIcon Or ShellFileInfo.SHGetFileInfoConstants.Icon Or ShellFileInfo.SHGetFileInfoConstants.DisplayName, IconLabel, NodeIconIndex, ImageList, Key, _NormalFolderPos)

            If Not NodeIconIndex = _NormalFolderPos Then
                Try
                    If Not ImageList.Images.ContainsKey(Key) Then
                        Key = NodeIconIndex.ToString
                        ImageList.Images.Add(NodeIconIndex.ToString, Icon.ToBitmap)
                    End If
                Catch
                    Key = String.Empty
                End Try
            Else
                Key = String.Empty
            End If
        End If

        If String.IsNullOrEmpty(sText) Then sText = IconLabel

        If String.IsNullOrEmpty(sText) Then
            Try
                Dim di As DirectoryInfo

                di = New DirectoryInfo(sDir)
                sText = di.Name
            Catch
                sText = sDir
            End Try
        End If

        Select Case True
            Case t Is Nothing, t.Equals(GetType(TreeNode))
                ' Nodes.Add(key, text, imageKey, selectedImageKey) sets Name to sDir, so the node
                ' can be found later by path.
                NewNode = Node.Nodes.Add(sDir, sText, Key, Key)
                NewNode.ContextMenuStrip = _MenuContext
            Case t.Equals(GetType(SpezialNode))
                Dim SpezialNode As SpezialNode = New SpezialNode(sDir, sText, Key, Key) With {
                    .WorkFlags = f
                }
                NewNode = SpezialNode
                Node.Nodes.Add(NewNode)
                NewNode.ContextMenuStrip = _MenuContext
            Case Else
                NewNode = Node.Nodes.Add(sDir, sText, Key, Key)
                NewNode.ContextMenuStrip = _MenuContext
        End Select

        Return NewNode
    End Function
#End Region

End Class
