Imports System.IO

Partial Public Class DirView
    Inherits UserControl
    Implements RenraRia.Initialization.Initable
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Drop onto the currently selected node. The target is checked, then the drop goes to an
    ''' extension node's CopyTo, to a registered drop handler, or to a shell copy, move or link
    ''' after a Yes/No/Cancel prompt. Stop_Operation and Continue_AtEnd decide in Finally whether
    ''' the tree is re-read.
    ''' </summary>
    Private Sub TreeView_DragDrop(sender As Object, e As DragEventArgs) Handles TreeView.DragDrop
        ' Continue_AtEnd stays True unless at least one dropped path is a directory. Only then,
        ' and only if the drop was not stopped, does Finally call RefreshNodes.
        Dim TreeView1 As TreeView = DirectCast(sender, TreeView), Stop_Operation As Boolean = False, Continue_AtEnd As Boolean = True

        ' Each Exit Sub below still runs the Finally block, so drag state is reset and the
        ' selection restored on every way out.
        Try
            Dim Node_SelectedNode As TreeNode = _TreeView.SelectedNode

            'SelectedNode kann "Nothing" sein wenn Nodes.Clear aufgerufen wird bevor Dragdrop beendet wird.
            If Node_SelectedNode Is Nothing Then
                e.Effect = DragDropEffects.None
                Stop_Operation = True
                Exit Sub
            End If

            'Bei FileCopy dürfen Source- und Target-Directory nicht identisch sein
            If Node_SelectedNode Is _DragNode Then
                e.Effect = DragDropEffects.None
                Stop_Operation = True
                Exit Sub
            End If

            ' Base nodes accept a drop only when their WorkFlags contain AllowDrop.
            If TypeOf Node_SelectedNode Is DirView.BaseNode AndAlso (CType(Node_SelectedNode, DirView.BaseNode).WorkFlags And DirView.DirFlags.AllowDrop) = 0 Then
                e.Effect = DragDropEffects.None
                Stop_Operation = True
                Exit Sub
            End If

            ' Extension nodes take only plain files. Data in any registered drop-handler format is
            ' refused, and directories and paths that do not exist are filtered out. The result of
            ' CopyTo decides the effect, and the tree is never re-read afterwards.
            If TypeOf Node_SelectedNode Is DirView.ExtensionNode Then
                e.Effect = DragDropEffects.Copy
                '
                For Each DropItem As RenraRia.DragAndDrop.DragAndDropInterface In _DropHandler
                    If e.Data.GetDataPresent(DropItem.DropType, True) Then
                        e.Effect = DragDropEffects.None
                        Stop_Operation = True
                        Exit Sub
                    End If
                Next
                '
                Dim Dragged_Files As String() = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
                Dim AllowedFiles As New List(Of String)
                For i As Integer = 0 To Dragged_Files.GetUpperBound(0)
                    If File.Exists(Dragged_Files(i)) Then AllowedFiles.Add(Dragged_Files(i))
                Next
                If AllowedFiles.Count = 0 Then
                    e.Effect = DragDropEffects.None
                    Stop_Operation = True
                    Exit Sub
                End If

                'Wenn es eine "Extension"-Node ist, Dateien kopieren
                With DirectCast(Node_SelectedNode, DirView.ExtensionNode)
                    If Not .CopyTo(AllowedFiles.ToArray) Then e.Effect = DragDropEffects.None
                End With

                Stop_Operation = True
                Exit Sub
            End If

            ' Any other target needs an existing directory; its path is the node's Name.
            If Not IO.Directory.Exists(Node_SelectedNode.Name) Then
                e.Effect = DragDropEffects.None
                Stop_Operation = True
                Exit Sub
            End If

            'drop-handler aufrufen
            For Each item As RenraRia.DragAndDrop.DragAndDropInterface In _DropHandler
                ' The first handler whose DropType is present takes the whole drop, and later
                ' handlers are not asked. Its return value becomes the effect, and only the
                ' target's children are re-read; Continue_AtEnd stays True, so there is no full
                ' refresh.
                If e.Data.GetDataPresent(item.DropType, True) Then
                    e.Effect = item.DropUseData(TryCast(e.Data.GetData(item.DropType, True), String), Node_SelectedNode.Name)
                    SeekFolderDirsInternal(Node_SelectedNode, True, False)
                    Exit Sub
                End If
            Next

            ' Directories among the dropped paths clear Continue_AtEnd, so that new subfolders
            ' show up through the refresh at the end.
            Dim Dragged_Files_Dirs As String() = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)

            For i As Integer = 0 To Dragged_Files_Dirs.GetUpperBound(0)
                If Directory.Exists(Dragged_Files_Dirs(i)) Then
                    Continue_AtEnd = False
                    Exit For
                End If
            Next


            Dim Persisting_Path As String = Node_SelectedNode.Name, AskDirectory As Boolean = False

            ' One destination per dropped path, in the same order: the target directory plus the
            ' source's last name part. For example, "C:\A\b.txt" dropped on "D:\X" gives
            ' "D:\X\b.txt".
            Dim MovedFiles As String() = New String(Dragged_Files_Dirs.GetUpperBound(0)) {}
            For i As Integer = 0 To MovedFiles.GetUpperBound(0)
                MovedFiles(i) = IO.Path.Combine(Persisting_Path, IO.Path.GetFileName(Dragged_Files_Dirs(i)))
            Next

            ' Yes goes on with the drop. No and Cancel both set the effect to None and stop, and
            ' No is the default button.
            Select Case RenraRia.MessageBox.Message.ShowPopup(Me, 10, _Resources(77), "", RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.No, "")
                Case RenraRia.MessageBox.eButton.Cancel, RenraRia.MessageBox.eButton.No
                    '=No: Drag'N'Drop abbrechen | =Cancel: Drag'N'Drop und ContextMenu abbrechen
                    e.Effect = DragDropEffects.None
                    Stop_Operation = True
                    Exit Sub
            End Select

            ' The effect already in e.Effect on entry picks the shell operation. Any other value
            ' leaves the file system untouched.
            Select Case e.Effect
                Case DragDropEffects.Copy
                    Try
                        ' The form's handle is passed as owner window. A False result or an
                        ' exception sets the effect to None and shows the copy error text; an
                        ' exception's message is appended to it.
                        If API.API.ShellCopy(Dragged_Files_Dirs, MovedFiles, TreeView1.FindForm().Handle) Then
                            e.Effect = DragDropEffects.Copy
                        Else
                            e.Effect = DragDropEffects.None
                            'DragDrop Fehler melden
                            RenraRia.MessageBox.Message.ShowPopup(Me, 10, _Resources(78), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        End If
                    Catch ex As Exception
                        e.Effect = DragDropEffects.None
                        'DragDrop Fehler melden
                        RenraRia.MessageBox.Message.ShowPopup(Me, 10, _Resources(78) & vbCrLf & ex.Message, "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    End Try

                Case DragDropEffects.Move
                    Try
                        ' Same pattern as the copy branch, with the move error text.
                        If API.API.ShellMove(Dragged_Files_Dirs, MovedFiles, TreeView1.FindForm().Handle) Then
                            e.Effect = DragDropEffects.Move
                        Else
                            e.Effect = DragDropEffects.None
                            'DragDrop Fehler melden
                            RenraRia.MessageBox.Message.ShowPopup(Me, 10, _Resources(79), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        End If
                    Catch ex As Exception
                        e.Effect = DragDropEffects.None
                        'DragDrop Fehler melden
                        RenraRia.MessageBox.Message.ShowPopup(Me, 10, _Resources(79) & vbCrLf & ex.Message, "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    End Try

                ' Link creates one shortcut per dropped path, named after its destination with the
                ' extension changed. For example, "D:\X\b.txt" becomes "D:\X\b.lnk".
                Case DragDropEffects.Link
                    For i As Integer = 0 To Dragged_Files_Dirs.GetUpperBound(0)
                        Dim sfi As New ShellFileInfo(Dragged_Files_Dirs(i), ShellFileInfo.SHGetFileInfoConstants.Icon Or ShellFileInfo.SHGetFileInfoConstants.IconLocation)
                        Dim MyLink As New ShellLink
                        With MyLink
                            .Target = Dragged_Files_Dirs(i)
                            .Save(IO.Path.ChangeExtension(MovedFiles(i), ".lnk"))
                            .IconPath = sfi.DisplayName
                            .IconIndex = sfi.ShellIcon_Nr
                        End With
                        MyLink.Dispose()

                        sfi = Nothing
                    Next
            End Select
        Finally
            ' Reset in every case, including the early exits above.
            _DragNode = Nothing
            _bDragDropTreeView = False
            'Wenn das Zielverzeichnis nicht mehr existiert, den Node löschen
            If Not IO.Directory.Exists(_DragDropTreeViewSelectedBefore.Name) AndAlso _DragDropTreeViewSelectedBefore IsNot _NodeComputer Then
                _DragDropTreeViewSelectedBefore = Nothing
            End If
            If _DragDropTreeViewSelectedBefore IsNot Nothing Then TreeView1.SelectedNode = _DragDropTreeViewSelectedBefore
            _DragDropTreeViewSelectedBefore = Nothing
            ' With no selection left, the node whose key equals _Path is selected, or the first
            ' root node if none is found. SelectPath is then given the first root's name.
            If TreeView1.SelectedNode Is Nothing Then
                Dim FoundNodes As TreeNode() = TreeView1.Nodes.Find(_Path, True)
                If FoundNodes Is Nothing OrElse FoundNodes.Length <= 0 Then
                    TreeView1.SelectedNode = TreeView1.Nodes(0)
                Else
                    TreeView1.SelectedNode = FoundNodes(0)
                End If
                SelectPath(TreeView1.Nodes(0).Name, False)
            End If
            ' The empty Then branch means the refresh runs only when the drop was not stopped and
            ' contained at least one directory.
            If Stop_Operation OrElse Continue_AtEnd Then
            Else
                'TreeView neu einlesen
                RefreshNodes(TreeView1)
            End If
        End Try
        TreeView1 = Nothing
    End Sub

    ''' <summary>
    ''' The drag left the tree without a drop, so the node selected before the drag is selected
    ''' again and the drag flags are cleared.
    ''' </summary>
    Private Sub TreeView_DragLeave(sender As Object, e As EventArgs) Handles TreeView.DragLeave
        Dim TV As TreeView = DirectCast(sender, TreeView)
        'Die zuletzt ausgewählte Node wieder selektieren
        TV.SelectedNode = _DragDropTreeViewSelectedBefore
        _DragDropTreeViewSelectedBefore = Nothing
        _bDragDropTreeView = False
        'Ende...
        TV = Nothing

        _bOK_DragDrop = False
    End Sub

    <DebuggerStepThrough>
    Private Sub TreeView_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles TreeView.DrawNode
        ' Nodes that are not laid out yet have empty bounds and are skipped.
        If e.Node.Bounds.Size.IsEmpty Then Exit Sub

        Dim TV As TreeView = DirectCast(sender, TreeView)
        Dim bounds As Rectangle = e.Bounds, bounds2 As Rectangle = bounds, TextColor As Color = e.Node.ForeColor
        If TextColor = Color.Empty Then TextColor = TV.ForeColor
        Dim Text As String = e.Node.Text
        If Text Is Nothing Then Text = ""

        With e.Graphics
            ' The highlight box is sized to the measured text plus 4 pixels and moved 1 pixel
            ' right. For example, text 50 pixels wide gives a box 54 wide, not the full row width.
            bounds2.Size = TextRenderer.MeasureText(e.Graphics, Text, TreeView.Font, bounds.Size, _TextFormatFlags)
            bounds.Width = bounds2.Width + 4
            bounds.X += 1
        End With

        ' Select Case True takes the first matching case. Focused nodes, selected nodes and the
        ' node selected before the drag get the highlight colours, so that node still looks
        ' selected while the drag moves the selection.
        Select Case True
            Case (e.State And TreeNodeStates.Focused) <> 0
                e.Graphics.FillRectangle(SystemBrushes.Highlight, bounds)
                TextRenderer.DrawText(e.Graphics, e.Node.Text, TV.Font, bounds, SystemColors.HighlightText, _TextFormatFlags)
            Case (e.State And TreeNodeStates.Selected) <> 0
                e.Graphics.FillRectangle(SystemBrushes.Highlight, bounds)
                TextRenderer.DrawText(e.Graphics, e.Node.Text, TV.Font, bounds, SystemColors.HighlightText, _TextFormatFlags)
            Case e.Node Is _DragDropTreeViewSelectedBefore
                e.Graphics.FillRectangle(SystemBrushes.Highlight, bounds)
                TextRenderer.DrawText(e.Graphics, e.Node.Text, TV.Font, bounds, SystemColors.HighlightText, _TextFormatFlags)
            Case (e.State And TreeNodeStates.Hot) <> 0
                If (e.State And TreeNodeStates.Selected) <> 0 Then
                    TextRenderer.DrawText(e.Graphics, e.Node.Text, TV.Font, bounds, SystemColors.HighlightText, _TextFormatFlags)
                Else
                    TextRenderer.DrawText(e.Graphics, e.Node.Text, TV.Font, bounds, TextColor, _TextFormatFlags)
                End If
                ' Shrunk by one pixel so that the silver frame around a hot node lies inside the
                ' measured box.
                bounds.Width -= 1
                bounds.Height -= 1
                e.Graphics.DrawRectangle(Pens.Silver, bounds)
            Case Else
                TextRenderer.DrawText(e.Graphics, e.Node.Text, TV.Font, bounds, TextColor, _TextFormatFlags)
        End Select
        TV = Nothing
    End Sub

    Private Sub TreeView_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles TreeView.BeforeExpand
        '
        If _InternSelect Then Exit Sub
        '
        If e.Node.Name.StartsWith("^([A-Z]:)") Then
            Dim t As New System.Threading.Thread(AddressOf ExpandNodeThread)
            t.Priority = System.Threading.ThreadPriority.Highest
            Try
                ' OutOfMemoryException and AccessViolationException from starting the thread are
                ' swallowed, and the node is then not expanded here.
                t.Start(e.Node)
            Catch ex2 As OutOfMemoryException
            Catch ex As AccessViolationException
            End Try
        Else
            ExpandNodeInternal(e.Node)
        End If
    End Sub

    Private Sub TreeView_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeView.AfterCollapse
        If e.Node IsNot Nothing Then
            ' A selection inside the collapsed branch moves up to the collapsed node. The
            ' separator is appended so that, for example, "C:\Ab" is not taken as lying under
            ' "C:\A".
            If TreeView.SelectedNode IsNot Nothing AndAlso TreeView.SelectedNode.FullPath.StartsWith(e.Node.FullPath & TreeView.PathSeparator) Then TreeView.SelectedNode = e.Node
            Dim B As TreeNodeCollection = e.Node.Nodes
            If B.Count = 0 Then Exit Sub

            ' File-system nodes and virtual nodes keep their children, and extension nodes handle
            ' collapsing themselves.
            If TypeOf e.Node Is DirView.FileSystemNode Then Exit Sub
            ' The library node and ordinary directory nodes drop their children for a single
            ' DummyNode. The node keeps its expand button, and the next expand reads the folder
            ' again.
            If e.Node Is _NodeLibrary Then
                'Library update
                B.Clear()
                B.Add(New DirView.DummyNode)
            ElseIf TypeOf e.Node Is DirView.VirtualNode Then
                Exit Sub
            ElseIf TypeOf e.Node Is DirView.ExtensionNode Then
                CType(e.Node, DirView.ExtensionNode).CollapseAction()
            Else
                'nur einen DummyNode als Child einfügen
                B.Clear()
                B.Add(New DirView.DummyNode)
            End If
            B = Nothing
        End If
    End Sub

    Private Sub TreeView_Disposed(sender As Object, e As EventArgs) Handles TreeView.Disposed
        ' The _Stop flag is set when the tree is disposed.
        _Stop = True
    End Sub

    Private Sub TreeView_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles TreeView.AfterLabelEdit
        Try
            ' A Nothing label means the edit ended with no change, so nothing is renamed.
            If e.Label IsNot Nothing Then
                Dim PushEnabled As Boolean = _DirChangeHandler.EnableRaisingEvents
                Try
                    ' Watcher events are switched off during the rename, so the program's own
                    ' change does not come back as a file-system event. The previous setting is
                    ' restored even if RenameDirectory throws, and errors while restoring are
                    ' ignored.
                    _DirChangeHandler.EnableRaisingEvents = False
                    My.Computer.FileSystem.RenameDirectory(e.Node.Name, e.Label)
                Finally
                    Try
                        _DirChangeHandler.EnableRaisingEvents = PushEnabled
                    Catch
                    End Try
                End Try

                Dim OldName As String = e.Node.Name
                ' The node's key becomes the full path of the parent plus the new label.
                ' ChangeNodes then gets the old and new path for every child, so the keys of the
                ' subtree match the renamed folder.
                e.Node.Name = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(e.Node.Name), e.Label))

                'Einträge im TreeView ändern...
                For Each Node2 As TreeNode In e.Node.Nodes
                    ChangeNodes(Node2, OldName, e.Node.Name)
                Next

                _Path = e.Node.Name
                'Anzeige aktualisieren
                RefreshView()

                e.Node.EnsureVisible()
            End If
        Catch ex As Exception
            ' Any failure, in the rename or in updating the tree, cancels the edit, so the label
            ' goes back to its old text.
            e.CancelEdit = True
        End Try

        ' Label editing is switched off after every edit, whether it succeeded or not.
        DirectCast(sender, TreeView).LabelEdit = False
    End Sub

    Private Sub TreeView_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeView.NodeMouseClick
        Select Case e.Button
            Case MouseButtons.Right
                'Kontext-Menu
                _Node = _TreeView.GetNodeAt(e.Location)
            Case MouseButtons.Left
                If _RefreshOnNextMouseClick Then
                    ' The one-shot refresh flag is used up by any left click, but the view is
                    ' refreshed only when the clicked node is the current path.
                    _RefreshOnNextMouseClick = False
                    If e.Node.Name = _Path Then
                        RefreshView()
                    End If
                End If
        End Select
    End Sub

    Private Sub _DirChangeHandler_Created(sender As Object, e As FileSystemEventArgs) Handles _DirChangeHandler.Created
        Select Case e.ChangeType
            Case WatcherChangeTypes.Created
                ' Every node whose key equals the new folder's parent path is found at all levels.
                ' Several can match, and each one gets the new child.
                Dim NodeFoundPart() As TreeNode = TreeView.Nodes.Find(IO.Path.GetDirectoryName(e.FullPath), True)
                Dim InsertPos As Integer = 0

                Dim HasChilds As Boolean
                ' HasChilds says whether the new folder has subfolders. If reading fails, the
                ' error is logged and HasChilds stays False, so the node gets no expand button.
                Try
                    HasChilds = (Directory.GetDirectories(e.FullPath).Length > 0)
                Catch ex2 As UnauthorizedAccessException
                    ProtokollAppendText("" + e.FullPath + ": " & ex2.Message)
                Catch ex2 As DirectoryNotFoundException
                    ProtokollAppendText("" + e.FullPath + ": " & ex2.Message)
                Catch ex3 As Exception
                    ProtokollAppendText("" + e.FullPath + ": " & ex3.Message)
                End Try

                For i As Integer = 0 To NodeFoundPart.GetUpperBound(0)
                    With NodeFoundPart(i)
                        ' Under the desktop node, insertion starts at the first child that is not
                        ' a special, virtual or file-system node, so those leading entries stay in
                        ' front. If no such child exists, the new node goes at the end.
                        If NodeFoundPart(i) Is _NodeDesktop Then
                            Dim PosFound As Boolean = False
                            For ii As Integer = 0 To .Nodes.Count - 1
                                If TypeOf .Nodes(ii) Is DirView.SpezialNode Then Continue For
                                If TypeOf .Nodes(ii) Is DirView.VirtualNode Then Continue For
                                If TypeOf .Nodes(ii) Is DirView.FileSystemNode Then Continue For
                                InsertPos = ii
                                PosFound = True
                                Exit For
                            Next
                            If Not PosFound Then InsertPos = .Nodes.Count
                        Else
                            InsertPos = 0
                        End If

                        'Prüfen, ob eine Node für das Verzeichnis schon besteht
                        If Not .Nodes.ContainsKey(e.FullPath) Then
                            Dim ne As TreeNode = ThreadSaveSharedAddNode(e.FullPath, "", "", Nothing, DirView.DirFlags.Nothing)
                            Dim NodeInsertet As Boolean = False
                            'TreeView aktualisieren, neue Node einfügen
                            For ii As Integer = InsertPos To .Nodes.Count - 1
                                If String.Compare(.Nodes(ii).Text, ne.Text, True) = 1 Then
                                    NodeInsertet = True
                                    .Nodes.Insert(ii, ne)
                                    Exit For
                                End If
                            Next
                            'Node anhängen?
                            If Not NodeInsertet Then .Nodes.Add(ne)
                            'DummyNode einfügen
                            If HasChilds Then ne.Nodes.Add(New DirView.DummyNode)
                        End If
                    End With
                Next
        End Select
    End Sub
End Class
