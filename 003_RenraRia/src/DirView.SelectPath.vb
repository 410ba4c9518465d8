Imports RenraRia.Desktop
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Network

Partial Public Class DirView
	Inherits UserControl
	Implements Initable
	Implements ILocalizationResource
#Region "privat"

#End Region

#Region "Funktionen"

	''' <summary>
	''' Finds or builds the tree node for Path and selects it. Local, network, portable-device and
	''' extension paths each take their own branch. It returns False on the early exits and True
	''' otherwise, also when the path was only reported through PathNotFound. Refresh is used only
	''' when the parent path is re-selected after a missing folder.
	''' </summary>
	Private Function SelectPathInternal(ByVal Path As String, Optional ByVal Refresh As Boolean = False) As Boolean
		If TreeView.IsDisposed Then Return False
		' Network, NodeFavorites and IsExtensionNode also decide in the Finally block whether the
		' directory watcher stays on, so they are worked out before the Try.
		Dim Network As Boolean = Path.StartsWith(Caching.Network.NetWrkPrefix)
		Dim IsExtensionNode As Boolean = False
		Dim NodeFavorites As Boolean = Path.StartsWith(Caching.Favorites.FavDirName)
		Dim ExtNode As ExtensionNode = Nothing
		' The first extension node that claims the path wins; later ones are not asked.
		For Each Node As ExtensionNode In _NodesExtensions
			If Node.ContainsPath(Path) Then
				IsExtensionNode = True
				ExtNode = Node
				Exit For
			End If
		Next
		Try
			' While _InternSelect is set, all selection steps are skipped and only the final
			' EnsureVisible and Focus run. Each block below that assigns SelectedNode sets the
			' flag around the assignment.
			If Not _InternSelect Then
				If String.IsNullOrEmpty(Path) Then
					PathNotFound(Path)
					Return False
				ElseIf Path.Contains(ShellSpace.ComputerInner) AndAlso Not New IO.DriveInfo(IO.Path.GetPathRoot(Path)).IsReady Then
					PathNotFound(Path)
					RefreshComputerNode()
					TreeView.SelectedNode = _NodeComputer
					Return False
				ElseIf Network Then
					If _NetIsAvaible Then
						If _NodeNetWork Is Nothing Then Return False
						If Not _NodeNetWork.IsExpanded Then _NodeNetWork.Expand()
						Try
							TreeView.UseWaitCursor = True
							Application.DoEvents()
							Dim TimeOut As Date = Now.AddMilliseconds(_NetTimeOut)
							Dim ConnectHandel As Boolean = False
							Dim NetWorkfound As Boolean = False
							Do
								For Each Server As TreeNode In _NodeNetWork.Nodes
									For Each Resource As ServerNode In Server.Nodes
										' Resource names are compared as a case-insensitive
										' prefix, so "\\SRV\share" matches a path
										' "\\srv\share\dir".
										If Path.StartsWith(Resource.Name, StringComparison.OrdinalIgnoreCase) Then
											ConnectHandel = True
											' A grey resource is not yet connected. Its shares are
											' read, and on AccessDenied the user is asked for
											' credentials. After the login the read is retried
											' once.
											If Resource.ForeColor = SystemColors.GrayText Then
												Dim Net As NetException = Nothing
												If ConnectServerNode(Resource, False, Net) Then
													Exit Do
												End If
												If Net IsNot Nothing Then
													Select Case Net.ErrorCode
														Case ShareModule.ErrorCodes.AccessDenied
															Dim User As String = ""
															Dim Password As String = ""
															If ConnectDialog.ConnectNetDialog(Resource.Name, User, Password) Then
																If NetWorkResource.ConnectServer(Resource.Name, User, Password, , True) Then
																	If ConnectServerNode(Resource, False, Nothing) Then
																		NetWorkfound = True
																		Exit Do
																	End If
																	Return False
																End If
															Else
																Return False
															End If
													End Select
												End If
											Else
												NetWorkfound = True
												Exit Do
											End If
										End If
									Next
								Next
								' DoEvents around the sleep keeps the UI responsive and lets the
								' reader's events add server nodes between passes.
								Application.DoEvents()
								Threading.Thread.Sleep(100)
								Application.DoEvents()
								If Not _Network.IsBusy OrElse Now >= TimeOut Then Exit Do
							Loop
						Finally
							' The Finally resets the wait cursor even when a Return inside the
							' loop leaves the method.
							TreeView.UseWaitCursor = False
							Application.DoEvents()
						End Try
					Else : Return False
					End If
				End If
				' The Desktop node is expanded first so its fixed children exist. Find then
				' matches node keys (Name) recursively, so node keys are full paths.
				If Not _NodeDesktop.IsExpanded Then _NodeDesktop.Expand()
				Dim Nodes As TreeNode() = TreeView.Nodes.Find(Path, True)
				' A portable-device path is handled only when _PortableDevices is on. This branch
				' always returns False, even after the node was selected.
				If NodeFavorites Then
					If Not _PortableDevices Then Return False
					If Not _NodeComputer.IsExpanded Then _NodeComputer.Expand()
					Application.DoEvents()
					If Nodes IsNot Nothing AndAlso Nodes.Length > 0 Then
						Try
							_InternSelect = True
							TreeView.SelectedNode = Nodes(0)
							If TreeView.SelectedNode IsNot Nothing Then
								With TreeView.SelectedNode
									.EnsureVisible()
									_Path = .Name
									Application.DoEvents()
									' The status line shows the FolderNode's FriendlyPath instead
									' of the raw key.
									StatusSet(DirectCast(Nodes(0), FolderNode).FriendlyPath)
								End With
							End If
						Finally
							_InternSelect = False
						End Try
						Nodes(0).Expand()
					Else
						Try
							_InternSelect = True
							Return False
						Finally
							_InternSelect = False
						End Try
					End If
					Return False
				Else
					' The node already exists in the tree.
					If Nodes.Length > 0 Then
						Try
							_InternSelect = True
							' The node exists but the directory is gone. Every parent of a match
							' is collapsed and expanded so it reloads, then the first match's
							' parent is selected instead.
							If Path.Contains(ShellSpace.ComputerInner) AndAlso Not System.IO.Directory.Exists(Path) Then
								PathNotFound(Path)
								Dim Node As TreeNode = Nodes(0).Parent
								For Each n As TreeNode In Nodes
									Dim parend As TreeNode = n.Parent
									If parend IsNot Nothing Then
										Try
											parend.Collapse()
											parend.Expand()
										Catch NulEx As NullReferenceException
										End Try
									End If
								Next
								SelectPath(Node.FullPath, Refresh)
								Return False
							Else
								TreeView.SelectedNode = Nodes(0)
								If TreeView.SelectedNode IsNot Nothing Then
									With TreeView.SelectedNode
										.EnsureVisible()
										_Path = .Name
										Application.DoEvents()
										StatusSet(_Path)
									End With
								End If
							End If
						Catch ded As ObjectDisposedException
							Return False
						Finally
							_InternSelect = False
						End Try
						' The node is expanded after the flag is cleared so its subfolders load.
						Nodes(0).Expand()
					Else
						' The directory exists but has no node yet. The chain of nodes is built
						' segment by segment while updates and favorite saving are paused.
						If System.IO.Directory.Exists(Path) Then
							Dim x As Integer
							_InternSelect = True
							x = 0
							_SaveFolderToFavorites = False
							TreeView.BeginUpdate()
							Dim ADD As String
							Dim Temp As String()
							If Network Then
								If _NodeNetWork IsNot Nothing Then _NodeNetWork.Expand()
								' Example: "\\srv\share\dir" trims to "srv\share\dir" and splits
								' into {"srv","share","dir"}. Temp(0) then becomes "\\srv", the
								' key of the server node.
								Temp = Path.TrimStart("\"c).Split("\"c)
								Temp(0) = Caching.Network.NetWrkPrefix & Temp(0)
								ADD = Temp(0)
							Else
								RefreshComputerNode()
								_NodeComputer.Expand()
								' Example: "C:\Users\x\" trims to "C:\Users\x" and splits into
								' {"C:","Users","x"}, so ADD is the drive key "C:\".
								Temp = Path.TrimEnd(IO.Path.DirectorySeparatorChar).Split(IO.Path.DirectorySeparatorChar)
								ADD = Temp(0) & IO.Path.DirectorySeparatorChar
							End If
							Nodes = TreeView.Nodes.Find(ADD, True)
							' A server the reader has not found is placed under the "[Network]"
							' node. That node is created at index 0 if missing, and a ServerNode
							' is added for the server when needed.
							If Nodes.Length = 0 AndAlso Network Then
								Nodes = _NodeNetWork.Nodes.Find(ADD, True)
								Dim LoaclNode As TreeNode
								If Nodes.Length = 0 Then
									If _NodeNetWork.Nodes.ContainsKey(Caching.Network.NetLocalPrefix) Then
										LoaclNode = _NodeNetWork.Nodes(Caching.Network.NetLocalPrefix)
									Else
										LoaclNode = New LocalNetNode(Caching.Network.NetLocalPrefix, Caching.Network.NetLocalPrefix, "", "")
										_NodeNetWork.Nodes.Insert(0, LoaclNode)
									End If
									LoaclNode.Expand()
									If LoaclNode.Nodes.ContainsKey(Temp(0)) Then
										LoaclNode = LoaclNode.Nodes(Temp(0))
									Else
										Dim Serv As New ServerNode(Temp(0), Temp(0).TrimStart("\"c), "", "")
										Serv.ContextMenuStrip = _MenuContextServer
										LoaclNode.Nodes.Insert(0, Serv)
										LoaclNode.Expand()
										LoaclNode = Serv
									End If
								Else
									LoaclNode = Nodes(0)
								End If
								Nodes = {LoaclNode}
							End If
							If Network Then
								Dim LoaclNode As TreeNode = Nodes(0)
								' The share segment Temp(1) is appended, giving "\\srv\share". The
								' ShareNode is reused or created, and each further segment becomes
								' a FolderNode keyed by the path built so far.
								ADD &= "\" & Temp(1)
								Dim SN As SpezialNode
								If LoaclNode.Nodes.ContainsKey(ADD) Then
									LoaclNode.Expand()
									LoaclNode = LoaclNode.Nodes(ADD)
									SN = DirectCast(LoaclNode, SpezialNode)
								Else
									SN = New ShareNode(ADD, Temp(1), "", "")
									LoaclNode.Nodes.Add(DirectCast(SN, TreeNode))
									LoaclNode.Expand()
									LoaclNode = SN
								End If
								For Index As Integer = 2 To Temp.GetUpperBound(0)
									ADD &= "\" & Temp(Index)
									If LoaclNode.Nodes.ContainsKey(ADD) Then
										LoaclNode = LoaclNode.Nodes(ADD)
									Else
										For Each Node As TreeNode In LoaclNode.Nodes
											' DummyNode placeholders are removed before a real
											' child is added so no expand placeholder is left next
											' to it.
											If TypeOf Node Is DummyNode Then Node.Remove()
										Next
										Dim n As New FolderNode(ADD, Temp(Index), "", "") With {
											.ContextMenuStrip = _MenuContext
										}
										LoaclNode.Nodes.Add(n)
										LoaclNode = n
									End If
									LoaclNode.Expand()
								Next
								For Each Node As TreeNode In SN.Nodes
									If TypeOf Node Is DummyNode Then Node.Remove()
								Next
								Nodes = {LoaclNode}
								LoaclNode.EnsureVisible()
							Else
								' Starting at the drive node, each level is loaded and then
								' searched by key only among its direct children. The walk stops
								' at the first segment without a node.
								Nodes = _NodeComputer.Nodes.Find(ADD, True)
								If Nodes.Length > 0 Then
									LoadNode(Nodes(0))
									Nodes(0).Expand()
									ADD = ADD.TrimEnd(IO.Path.DirectorySeparatorChar)
									For Index As Integer = 1 To Temp.GetUpperBound(0)
										ADD &= IO.Path.DirectorySeparatorChar & Temp(Index)
										Nodes = Nodes(0).Nodes.Find(ADD, False)
										If Nodes.Length > 0 Then
											LoadNode(Nodes(0))
											Nodes(0).Expand()
										Else
											Exit For
										End If
									Next
								End If
							End If
							' Both flags are reset before the final selection so that selection is
							' not skipped as an internal one.
							_SaveFolderToFavorites = True
							_InternSelect = False
							Try
								Dim Node As TreeNode
								If Network Then
									Node = Nodes(0)
									StatusSet(_Path)
									ShowNode(Node, True, False)
								Else
									Node = Nodes(0)
									If Node IsNot Nothing Then
										With Node
											.EnsureVisible()
											StatusSet(_Path)
										End With
									End If
								End If
								TreeView.SelectedNode = Node
							Catch ded As ObjectDisposedException
								Return False
							Catch
							Finally
								' EndUpdate pairs with the BeginUpdate above and runs on every way
								' out of this Try.
								TreeView.EndUpdate()
							End Try
						ElseIf Network Then
							' A network path that is not an existing directory is only accepted as
							' a server or share. For example, "\\srv\share" gives {"srv","share"},
							' with Temp(0) set to "\\SRV". Deeper paths are reported as not found.
							If _NodeNetWork IsNot Nothing Then _NodeNetWork.Expand()
							Dim Temp As String() = Path.TrimStart("\"c).Split("\"c)
							Temp(0) = Caching.Network.NetWrkPrefix & Temp(0).ToUpper
							If Temp.Length <= 2 Then
								Dim Name As String = Temp(0)
								Dim NewNode As TreeNode = Nothing
								Dim LoaclNode As TreeNode
								Dim NewLocal As Boolean
								Dim NewServer As Boolean
								' NewLocal and NewServer record which nodes were created here, so
								' a failed connect can remove them again.
								If _NodeNetWork.Nodes.ContainsKey(Caching.Network.NetLocalPrefix) Then
									LoaclNode = _NodeNetWork.Nodes(Caching.Network.NetLocalPrefix)
								Else
									LoaclNode = New LocalNetNode(Caching.Network.NetLocalPrefix, Caching.Network.NetLocalPrefix, "", "")
									_NodeNetWork.Nodes.Insert(0, LoaclNode)
									NewNode = LoaclNode
									NewLocal = True
								End If
								If LoaclNode.Nodes.ContainsKey(Name) Then
									LoaclNode = LoaclNode.Nodes(Name)
								Else
									LoaclNode = New ServerNode(Name, Name.TrimStart("\"c), "", "")
									LoaclNode.ContextMenuStrip = _MenuContextServer
									_NodeNetWork.Nodes(Caching.Network.NetLocalPrefix).Nodes.Add(LoaclNode)
									NewServer = True
								End If
								Dim Server As ServerNode = DirectCast(LoaclNode, ServerNode)
								Dim Net As NetException = Nothing
								If ConnectServerNode(Server, False, Net) Then
									Server.ForeColor = Color.Empty
									TreeView.SelectedNode = Server
									If Temp.Length >= 2 Then
										If Server.Nodes.ContainsKey(Temp(1)) Then TreeView.SelectedNode = Server.Nodes(Temp(1))
									End If
								Else
									' ConnectServerNode sets Net on both of its False returns, so
									' Net is set here.
									Select Case Net.ErrorCode
										Case ShareModule.ErrorCodes.AccessDenied
											Dim User As String = ""
											Dim Password As String = ""
											If ConnectDialog.ConnectNetDialog(Server.Name, User, Password) Then
												If NetWorkResource.ConnectServer(Server.Name, User, Password, , True) Then
													If ConnectServerNode(Server, False, Nothing) Then
														Server.ForeColor = Color.Empty
														TreeView.SelectedNode = Server
														If Temp.Length >= 2 Then
															If Server.Nodes.ContainsKey(Temp(1)) Then TreeView.SelectedNode = Server.Nodes(Temp(1))
														End If
													Else
														Server.ForeColor = SystemColors.GrayText
														PathNotFound(Path)
													End If
												End If
											Else
												Return False
											End If
										' On these three errors a message from _Resources is shown
										' and the nodes created above are removed. Any other error
										' code leaves the nodes in place.
										Case ShareModule.ErrorCodes.BadNetPath
											Message.Show(Me, _Resources(1), "", eIcon.Information, eButton.Ok, eButton.None, "")
											If NewServer Then Server.Remove()
											If NewLocal Then NewNode.Remove()
											PathNotFound(Path)
										Case ShareModule.ErrorCodes.NetworkAccessDenied
											Message.Show(Me, _Resources(2), "", eIcon.Information, eButton.Ok, eButton.None, "")
											If NewServer Then Server.Remove()
											If NewLocal Then NewNode.Remove()
											PathNotFound(Path)
										Case ShareModule.ErrorCodes.NetNameNotFound
											Message.Show(Me, _Resources(3), "", eIcon.Information, eButton.Ok, eButton.None, "")
											If NewServer Then Server.Remove()
											If NewLocal Then NewNode.Remove()
											PathNotFound(Path)
									End Select
								End If
								LoaclNode.Expand()
							Else
								PathNotFound(Path)
							End If
						ElseIf IsExtensionNode Then
							' An extension node resolves the path through its own lookup.
							Dim Resource As TreeNode = ExtNode.FindNode(Path)
							If Resource IsNot Nothing Then
								TreeView.SelectedNode = Resource
							Else
								PathNotFound(Path)
							End If
						Else
							PathNotFound(Path)
						End If
					End If
				End If
			End If
			If TreeView.SelectedNode IsNot Nothing Then
				TreeView.SelectedNode.EnsureVisible()
			End If
			TreeView.Focus()
		Catch ded As ObjectDisposedException
			Return False
		Finally
			' The watcher covers the root of _Path for local paths; for example, "D:\Docs" gives
			' "D:\". For network, device and extension paths it is switched off. BeginInit and
			' EndInit group the Path change, and a failure to enable events is ignored.
			If _DirChangeHandler Is Nothing Then
				' the watcher is made when the first folder is loaded (LoadDirectory)
			ElseIf Not Network AndAlso Not NodeFavorites AndAlso Not IsExtensionNode AndAlso Not String.IsNullOrEmpty(_Path) Then
				Try
					_DirChangeHandler.BeginInit()
					Dim NewPath As String = IO.Path.GetPathRoot(_Path)
					If Not String.IsNullOrEmpty(NewPath) Then
						If NewPath <> _DirChangeHandler.Path Then _DirChangeHandler.Path = NewPath
					End If
				Finally
					_DirChangeHandler.EndInit()
					Try
						_DirChangeHandler.EnableRaisingEvents = True
					Catch
					End Try
				End Try
			Else
				_DirChangeHandler.EnableRaisingEvents = False
			End If
		End Try
		' True is returned also when the path was not found and only the status line shows it.
		Return True
	End Function

	''' <summary>
	''' Returns Nothing when reading the selection throws either of the two caught exceptions.
	''' </summary>
	Private Function GetSelectedNode() As TreeNode
		Try
			Return TreeView.SelectedNode
		Catch ex As NullReferenceException

		Catch ex As UnauthorizedAccessException
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' With a handle, the read runs on the control's thread through Invoke; without one it reads
	''' directly. Any exception gives Nothing.
	''' </summary>
	Public Function PathNode() As TreeNode
		Try
			If TreeView.IsHandleCreated Then
				Return CType(Invoke(New GetNodeCallback(AddressOf GetSelectedNode)), TreeNode)
			Else
				Return GetSelectedNode()
			End If
		Catch
			Return Nothing
		End Try
	End Function

#End Region
End Class
