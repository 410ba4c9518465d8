Imports System.IO
Imports System.Threading
Imports RenraRia
Imports RenraRia.Initialization
Imports RenraRia.Network
Imports RenraRia.File.DriveChangeWatcher
Imports RenraRia.Dialog.Routinen.TreeView

Partial Public Class DirView
	Inherits UserControl
	Implements Initable, Localization.ILocalizationResource

#Region "Variablen | Konstanten"
#End Region

#Region "Methoden, ..."

	''' <summary>
	''' Expandiert den Node aus dem TaskThread
	''' </summary>
	''' <param name="Node"></param>
	''' <remarks></remarks>
	Private Sub ExpandNodeThread(Node As TreeNode)
		' When the tree's window handle exists, the expansion is marshalled to the UI thread
		' through Invoke, so node collections are changed only there. Without a handle, a direct
		' call is tried first and Invoke is the fallback; a second failure is swallowed.
		If TreeView.IsHandleCreated = True Then
			TreeView.Invoke(New ExpandNodeInvoke(AddressOf ExpandNodeInternal), Node)
		Else
			Try
				ExpandNodeInternal(Node)
			Catch
				Try
					TreeView.Invoke(New ExpandNodeInvoke(AddressOf ExpandNodeInternal), Node)
				Catch
				End Try
			End Try
		End If
	End Sub

	''' <summary>
	''' Expandiert ein Node aus dem echten TreadThred
	''' </summary>
	''' <param name="Node"></param>
	''' <remarks></remarks>
	Private Sub ExpandNodeInternal(Node As TreeNode)
		Dim Children As Generic.List(Of String)
		Dim Child As TreeNode
		UseWaitCursor = True
		If (Node Is Nothing) Then Exit Sub
		' _ExpandBusy and BeginUpdate are undone in the Finally below. Every early Exit Sub in the
		' branches therefore still ends the tree update, clears the wait cursor and releases the
		' busy flag.
		Try
			_ExpandBusy = True
			TreeView.BeginUpdate()
			' Select Case True takes the first matching case, so the fixed root nodes are matched
			' by identity before the type checks. Network, library, extension and MTP nodes leave
			' the method right after their branch and skip the child pass further down.
			Select Case True
				Case Node Is _NodeDesktop
					ExpandNodeDesktop()
				Case Node Is _NodeComputer
					ExpandNodeComputer()
				Case Node Is _NodeUser
					ExpandNodeUser()
				Case Node Is _NodeNetWork
					If _NoExpandNetworkNode = True Then Exit Sub
					ExpandNetworkNode(False)
					Exit Sub
				Case Node Is _NodeLibrary
					ExpandLibraryNode()
					Exit Sub
				Case TypeOf Node Is ExtensionNode
					Dim _ExtensionNode As ExtensionNode = Node
					_ExtensionNode.ExpandAction()
					Exit Sub
				Case TypeOf Node Is MTPFileGroup
					Exit Sub
				Case TypeOf Node Is ServerNode
					' A server node is expanded only while its single child is the DummyNode
					' placeholder. A server that already has real children falls through
					' unchanged.
					If Node.Nodes.Count = 1 Then
						If TypeOf Node.Nodes(0) Is DummyNode Then
							Try
								' Seeking marks the node as busy while credentials are asked for
								' and the connection is made. The Finally resets it whether the
								' connection succeeds or not.
								DirectCast(Node, ServerNode).Seeking = True
								Node.Nodes.Clear()
								Dim _Benutzer As String = [Default], _Passwort As String = [Default]
								Dim _ErrorCode As NetWorkResource.ErrorCodes = NetWorkResource.ErrorCodes.Success
								' A cancelled dialog or a failed connection puts the placeholder
								' back and collapses the node, so expanding it again retries the
								' login.
								If ConnectDialog.ConnectNetDialog(Node.Name, _Benutzer, _Passwort) = True Then
									If NetWorkResource.ConnectServer(Node.Name, _Benutzer, _Passwort, _ErrorCode, False) = True Then
										ExpandServerNode(DirectCast(Node, ServerNode), True, Nothing)
									Else
										Node.Nodes.Add(New DummyNode())
										Node.Collapse()
									End If
								Else
									Node.Nodes.Add(New DummyNode())
									Node.Collapse()
									Exit Sub
								End If
							Finally
								DirectCast(Node, ServerNode).Seeking = False
							End Try
						End If
					End If
				Case TypeOf Node Is FolderNode
					' The Do loop normally runs once and ends at Exit Do. Continue Do reruns the
					' whole listing only after a successful network login for the access error
					' handled below.
					Do
						Children = New Generic.List(Of String)
						' Existing children, including the placeholder, are cleared on each pass,
						' so a retry starts from an empty node.
						Node.Nodes.Clear()
						Dim _DirectoryInfo As DirectoryInfo
						Try
							_DirectoryInfo = New DirectoryInfo(Node.Name)
						Catch ex As Exception
							Node.Collapse()
							Node.Nodes.Add(ex.Message, _Resources(ResourceIndex.ToolTipUnknownError)).BackColor = Color.Red
							Exit Sub
						End Try
						Try
							For Each _SubDirectory As DirectoryInfo In _DirectoryInfo.GetDirectories()
								If Not (Node.Nodes.ContainsKey(_SubDirectory.FullName)) Then Children.Add(_SubDirectory.FullName)
							Next
							' Sorting the full paths orders the children before nodes are created.
							' For non-root levels a text sort follows below.
							Children.Sort()
							Dim ChildNodes As New Generic.List(Of TreeNode)
							Try
								UseWaitCursor = True
								If (TypeOf Node Is FolderNode) Then DirectCast(Node, FolderNode).Seeking = True
								For i As Integer = 0 To Children.Count - 1 ' Programm FASTER 
									' Each subdirectory becomes a node through
									' ThreadSaveSharedAddNode and is kept only when
									' _DirView_AddDriveInfo returns True.
									Child = ThreadSaveSharedAddNode(Children(i), "", "", Nothing, DirFlags.Nothing)
									If _DirView_AddDriveInfo(Child, Nothing, False) = True Then ChildNodes.Add(Child)
									' Nodes are flushed in batches so DoEvents can keep the window
									' responsive. With MaxFavorites = 10, flushes happen at i = 0,
									' 10, 20, so the first batch holds one node and later batches
									' ten.
									If (i Mod MaxFavorites = 0) Then
										TreeView.BeginUpdate()
										Node.Nodes.AddRange(ChildNodes.ToArray()) ' array alle nodes auf einmal
										ChildNodes.Clear()
										TreeView.EndUpdate()
										Application.DoEvents()
									End If
								Next
								' Nodes collected after the last batch boundary are added here.
								If ChildNodes.Count > 0 Then
									TreeView.BeginUpdate()
									Node.Nodes.AddRange(ChildNodes.ToArray())
									TreeView.EndUpdate()
								End If
							Finally
								UseWaitCursor = False
								If (TypeOf Node Is FolderNode) Then DirectCast(Node, FolderNode).Seeking = False
								TreeView.Update()
							End Try
							Children.Clear()
							Children = Nothing
							' Level 0 is the tree root; deeper nodes are re-sorted by display
							' text.
							If Node.Level > 0 Then Basic.SortByText(Node, False, Enums.SortDirection.Asc)
						Catch ex As IOException
							' Only this HResult leads to a login prompt; any other IOException
							' adds no error child. After a successful login the listing is
							' retried; otherwise a dark red error child is added.
							If ex.HResult = -2147022976 Then
								Dim _Benutzer As String = [Default], _Passwort As String = [Default]
								If ConnectDialog.ConnectNetDialog(Node.Name, _Benutzer, _Passwort) = True Then
									If NetWorkResource.ConnectServer(Node.Name, _Benutzer, _Passwort, NetWorkResource.ErrorCodes.Success, True) = True Then
										Continue Do
									Else
										With Node.Nodes.Add(ex.Message, _Resources(ResourceIndex.ToolTipUnknownError))
											.BackColor = Color.DarkRed
											.ForeColor = Color.White
										End With
									End If
								Else
									With Node.Nodes.Add(ex.Message, _Resources(ResourceIndex.ToolTipUnknownError))
										.BackColor = Color.DarkRed
										.ForeColor = Color.White
									End With
								End If
							End If
						Catch ex As Exception
							' Any other exception appears as a dark red child carrying the
							' message.
							With Node.Nodes.Add(ex.Message, _Resources(ResourceIndex.ToolTipUnknownError))
								.BackColor = Color.DarkRed
								.ForeColor = Color.White
							End With
						End Try
						Exit Do
					Loop
				' Search nodes are left as they are. Every other node type is filled by
				' SeekFolderDirsInternal.
				Case TypeOf Node Is SearchNode
				Case Else
					SeekFolderDirsInternal(Node, True, False)
			End Select
			' Children that are the desktop, computer or user root nodes are filled in place, so
			' expanding a parent of those roots also populates them.
			Dim RemoveNodes As New Generic.List(Of TreeNode)
			For Each myChild As TreeNode In Node.Nodes
				Select Case True
					Case myChild Is Nothing
					Case myChild Is _NodeDesktop
						ExpandNodeDesktop()
					Case myChild Is _NodeComputer
						ExpandNodeComputer()
					Case myChild Is _NodeUser
						ExpandNodeUser()
					Case myChild Is _NodeNetWork
					Case String.IsNullOrEmpty(myChild.Name)
					Case TypeOf myChild Is ServerNode
					Case TypeOf myChild Is SearchNode
				End Select
			Next
			For i As Integer = RemoveNodes.Count - 1 To 0 Step -1
				Node.Nodes.Remove(RemoveNodes(i))
			Next
			RemoveNodes.Clear()
		Finally
			_TreeView.EndUpdate()
			UseWaitCursor = False
			_ExpandBusy = False
		End Try
	End Sub

	''' <summary>
	''' The flag is set on every selection change. AfterSelect clears it once a folder is loaded
	''' with no pending keyboard events.
	''' </summary>
	Private Sub TreeView_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles TreeView.BeforeSelect
		_MustTransfer = True
	End Sub

	Private Sub TreeView_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView.AfterSelect
		If _bDragDropTreeView = True Then Exit Sub
		Dim SelectedFolder As FolderNode
		Try
			If _TreeView.SelectedNode IsNot Nothing Then
				' The selected node is cast to FolderNode and its Name is used as the folder path.
				' Reloading happens only when that path differs from _Path.
				SelectedFolder = _TreeView.SelectedNode
				If (_Path <> SelectedFolder.Name) Then
					_Path = SelectedFolder.Name
					SelectedFolder.EnsureVisible()
					Try
						Application.DoEvents()
					Catch
					End Try
					StatusSet(SelectedFolder.FriendlyPath)
					' While _TastaturEventCount is non-zero, loading is deferred and _MustTransfer
					' stays True.
					If _TastaturEventCount = 0 Then
						_MustTransfer = False
						If (_Stop = False) Then
							' Two cases fall back to a valid node through GetBackRootNode instead
							' of loading: an extension node that does not contain the new path,
							' and a semicolon path that is not a real directory.
							If (TypeOf TreeView.SelectedNode Is ExtensionNode) Then
								Dim _ExtensionNode As ExtensionNode = TreeView.SelectedNode
								If _ExtensionNode.ContainsPath(_Path) = False Then
									TreeView.SelectedNode = GetBackRootNode(_TreeView.SelectedNode)
									Exit Sub
								End If
							ElseIf _Path.Contains(";") = True AndAlso Not Directory.Exists(_Path) Then
								Try
									TreeView.SelectedNode = GetBackRootNode(_TreeView.SelectedNode)
									Exit Sub
								Catch
								End Try
							End If
							LoadDirInNode(_Path, SelectedFolder)
							' _NoEventsOnce suppresses exactly one RaiseChangeFolder and then
							' resets itself.
							If _NoEventsOnce = True Then
								_NoEventsOnce = False
							Else
								RaiseChangeFolder()
							End If
						Else
							Thread.Sleep(2000)
							Exit Sub
						End If
					End If
				End If
			Else
				Try
					_TreeView.SelectedNode.EnsureVisible()
				Catch ex As NullReferenceException
				End Try
				Application.DoEvents()
				StatusSet(_Path)
				If _TastaturEventCount = 0 Then
					_MustTransfer = False
					If (_Stop = False) Then
						LoadDirInNode(_Path, _TreeView.SelectedNode)
						RaiseChangeFolder()
					Else
						Thread.Sleep(2000)
					End If
				End If
			End If
		Finally
			' The Finally updates the directory watcher on every outcome. MTP paths, empty paths,
			' extension nodes and paths starting with \\ turn watching off; other paths are
			' watched from their root, including subdirectories.
			If (_Path.StartsWith("MTP:\\|")) = True OrElse String.IsNullOrEmpty(_Path) = True OrElse
			 (TreeView.SelectedNode IsNot Nothing AndAlso TypeOf TreeView.SelectedNode Is ExtensionNode) Then
				Select Case True
					Case _DirChangeHandler Is Nothing
					Case Else
						_DirChangeHandler.EnableRaisingEvents = False
				End Select
			ElseIf _Path.StartsWith("\\") = True Then
				Select Case True
					Case _DirChangeHandler Is Nothing
					Case Else
						_DirChangeHandler.EnableRaisingEvents = False
				End Select
			Else
				Dim CloseAtEnd As Boolean = False
				If _DirChangeHandler Is Nothing Then
					' The watcher is created lazily and reports only directory name changes.
					' SynchronizingObject = TreeView delivers its events on the UI thread.
					_DirChangeHandler = New FileSystemWatcher
					_DirChangeHandler.NotifyFilter = NotifyFilters.DirectoryName
					_DirChangeHandler.SynchronizingObject = TreeView
					_DirChangeHandler.IncludeSubdirectories = True
					_DirChangeHandler.EnableRaisingEvents = False
				End If
				Try
					_DirChangeHandler.BeginInit()
					' GetPathRoot reduces "C:\Data\Sub" to "C:\", so one watcher covers the whole
					' drive. Path is reassigned only when the drive changes.
					Dim NewPath As String = IO.Path.GetPathRoot(_Path)
					If String.IsNullOrEmpty(NewPath) Then
						' When the root is empty or cannot be assigned, CloseAtEnd keeps events
						' disabled after EndInit.
						CloseAtEnd = True
						_DirChangeHandler.EnableRaisingEvents = False
					Else
						Try
							If (NewPath = _DirChangeHandler.Path) = False Then _DirChangeHandler.Path = NewPath
						Catch
							CloseAtEnd = True
							_DirChangeHandler.EnableRaisingEvents = False
						End Try
					End If
				Finally
					_DirChangeHandler.EndInit()
					Try
						If CloseAtEnd = False Then _DirChangeHandler.EnableRaisingEvents = True
					Catch
					End Try
				End Try
			End If
		End Try
	End Sub

	''' <summary>
	''' Gibt das aktuelemn Node zurück
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CurrentNode() As TreeNode
		Return TreeView.SelectedNode
	End Function

	''' <summary>
	''' Stellt sicher das das Node gültig ist, sonst gehe eine Gültige Ebene zurück
	''' </summary>
	''' <param name="Node"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetBackRootNode(Node As TreeNode) As TreeNode
		' Walks up from a node whose path may no longer be valid. MTP group nodes, their direct
		' children and the computer root are returned unchanged.
		Dim Path As String = Node.Name
		Select Case True
			Case TypeOf Node Is MTPFileGroup
				Return Node
			Case Node.Parent IsNot Nothing AndAlso TypeOf Node.Parent Is MTPFileGroup
				Return Node
			Case Node Is _NodeComputer
				Return Node
			Case Path.StartsWith("MTP:\\|")
				' An MTP path is kept if it starts with the shell root ID of a currently detected
				' device. Otherwise the node is removed and the check repeats on its parent, so
				' removals can cascade over several levels.
				Dim MTPDevices As MTPDetect.MTPDeviceInfo() = MTPDetect.GetMTPDevices
				For Each MTPDevice As MTPDetect.MTPDeviceInfo In MTPDevices
					If (Path.StartsWith(MTPDevice.WDPShellRootID)) = True Then Return Node
				Next
				If Node.Parent IsNot Nothing Then
					Dim Backup As TreeNode = Node.Parent
					Node.Remove()
					Return GetBackRootNode(Backup)
				End If
				' A parentless node outside any tree falls back to the desktop. A SpezialNode
				' instead falls back to the computer root, unless _Node is already the computer
				' root.
				If (Node.TreeView Is Nothing) Then
					If (TypeOf Node Is SpezialNode) Then
						If _Node Is _NodeComputer Then Return _NodeDesktop
						Return _NodeComputer
					End If
					Return _NodeDesktop
				End If
				Return _NodeDesktop
			' Semicolon paths that are not existing directories get the same removal cascade as
			' stale MTP paths.
			Case Path.Contains(";") = True AndAlso Directory.Exists(Path) = False
				' Dies ist Irgend eine virtuelle Ferbindung, z.b Favoriten, Dokumente, ... 
				If Node.Parent IsNot Nothing Then
					Dim Backup As TreeNode = Node.Parent
					Node.Remove()
					Return GetBackRootNode(Backup)
				End If
				If (Node.TreeView Is Nothing) Then
					If (TypeOf Node Is SpezialNode) Then
						If _Node Is _NodeComputer Then Return _NodeDesktop
						Return _NodeComputer
					End If
					Return _NodeDesktop
				End If
				Return _NodeDesktop
			Case TypeOf Node Is BaseNode
				Return Node
		End Select
		Return Node
	End Function

#End Region

End Class
