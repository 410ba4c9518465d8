Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.ListView
Imports RenraRia

Partial Public Class FTPControl
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Localization.ILocalizationResource
    Implements RenraRia.DragAndDrop.DragAndDropInterface
    Implements RenraRia.Initialization.Initable

    ''' <summary>
    ''' Starts a drag of the tree's dragged folder node once the pointer leaves the drag box; the
    ''' serialized FTPData carries server, creator and profile so a drop target can refuse data from
    ''' another connection.
    ''' </summary>
    Private Sub tvFTP_MouseMove(sender As Object, e As MouseEventArgs) Handles tvFTP.MouseMove
        Dim ControlArray As TreeView
        If tvFTP.AllowDrop Then
            ' The box is Rectangle.Empty when no press is pending, so a plain mouse move over the
            ' tree never starts a drag.
            If _dragBoxFromMouseDown <> Rectangle.Empty And Not _dragBoxFromMouseDown.Contains(e.X, e.Y) Then
                Dim HoverNode As TreeNode = tvFTP.GetNodeAt(e.Location)
                ' Continues only when the pointer is no longer over the dragged node, either
                ' because it hovers another node or because it has left that node's bounds;
                ' clearing the box first lets one press start at most one drag.
                If Not HoverNode Is _DragNode_tvFTP OrElse Not _DragNode_tvFTP.Bounds.Contains(e.Location) Then
                    _dragBoxFromMouseDown = Rectangle.Empty
                    If Not _DragNode_tvFTP Is Nothing Then
                        ControlArray = CType(sender, System.Windows.Forms.TreeView)
                        Dim FTPData As New FTP.FTPData
                        FTPData.Server = _FTP.Server
                        FTPData.Creator = My.Application.Info.AssemblyName
                        FTPData.Profil = tscProfileList.SelectedItem.ToString
                        Try
                            ' The server path is whatever follows the root node's Name in
                            ' FullPath. For example, with a slash as separator, a FullPath of
                            ' "Srv/docs" under a root named "Srv" gives "/docs".
                            FTPData.Add(_DragNode_tvFTP.FullPath.Substring(tvFTP.Nodes(0).Name.Length), FTP.FTPFileSystemType.Folder)
                        Catch
                            ' If the path is shorter than the root name, Substring throws and the
                            ' drag is dropped silently, before any DataObject exists.
                            Exit Sub
                        End Try
                        Dim data As New DataObject()
                        ' Stores the data under the private format VParamDropType, the format that
                        ' CheckDragEvents maps to a Move.
                        data.SetData(VParamDropType, True, FTPData.Serialize)
                        FTPData = Nothing
                        ' DoDragDrop blocks until the drop ends. A Move result means the folder
                        ' was renamed on the server, so the tree has to be checked again.
                        Dim dropEffect As DragDropEffects = ControlArray.DoDragDrop(data, DragDropEffects.All)
                        If (dropEffect And DragDropEffects.Move) <> 0 Then
                            _DragNode_tvFTP = Nothing
                            DirectoryTreeValidate()
                        End If
                        ControlArray = Nothing
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub tvFTP_DragDrop(sender As Object, e As DragEventArgs) Handles tvFTP.DragDrop
        Dim FTPTreePath_SelectedNode As TreeNode
        Dim DropDirectory As String
        Dim ControlArray As TreeView = CType(sender, System.Windows.Forms.TreeView)
        ' Brings the hosting form to the front and focuses the tree, so that message boxes shown
        ' during the drop appear over this control.
        ControlArray.FindForm.Activate()
        ControlArray.Select()

        FTPTreePath_SelectedNode = ControlArray.SelectedNode
        ' The target directory is the selected node, because tvFTP_DragOver keeps the selection on
        ' the node under the pointer.
        DropDirectory = FTPTreePath_SelectedNode.FullPath.Substring(ControlArray.Nodes(0).Name.Length)
        Try
            ' Dropping a folder onto itself is refused. The Exit Sub still runs the outer Finally,
            ' which restores the selection saved in DragEnter because the effect is None.
            If True AndAlso FTPTreePath_SelectedNode Is _DragNode_tvFTP Then
                e.Effect = DragDropEffects.None
                Exit Sub
            ElseIf True AndAlso e.Data.GetDataPresent(VParamDropType) Then
                ' Data from another profile or server is refused, because a rename can only move
                ' items within the one connection.
                Dim _FTPData As New FTP.FTPData(e.Data.GetData(VParamDropType))
                If Not _FTPData.Ready Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                ElseIf _FTPData.Profil = tscProfileList.SelectedItem.ToString AndAlso _FTPData.Server = _FTP.Server Then
                    Dim _FTPItems As FTP.FTPItem() = _FTPData.ToArray(Nothing)
                    Dim Item As FTP.FTPItem
                    Dim NewFullPath As String
                    ' The bar counts one step per item. Three dragged items give Maximum 3, and
                    ' each item steps once whether or not its rename succeeded.
                    ProgressBar.Minimum = 0 : ProgressBar.Maximum = _FTPItems.Length : ProgressBar.Step = 1 : ProgressBar.Visible = True
                    Try
                        For Each Item In _FTPItems
                            ' Keeps the file name and puts it in the target directory. "/docs" and
                            ' "/a/b.txt" combine to "/docs\b.txt", and the Replace turns that into
                            ' the FTP path "/docs/b.txt".
                            NewFullPath = System.IO.Path.Combine(DropDirectory, System.IO.Path.GetFileName(Item.FullPath)).Replace("\"c, "/"c)
                            Status.Text = String.Format(_Resources(32), Item.FullPath, NewFullPath)
                            StatusStrip.Refresh()
                            ' A move is an FTP rename. On failure, every entry in _FTP.Error is
                            ' examined before the next item.
                            If Not _FTP.Rename(Item.FullPath, NewFullPath) Then
                                Dim FTPError As ErrorSingle
                                Try
                                    For i As Integer = 0 To _FTP.Error.Count - 1
                                        FTPError = _FTP.Error(i)
                                        Select Case FTPError.Number
                                            ' 450 is the FTP reply for a file action not taken.
                                            ' Only this code lets the user choose to go on, and
                                            ' only for files.
                                            Case 450
                                                e.Effect = DragDropEffects.None
                                                Select Case Item.Type
                                                    Case FTP.FTPFileSystemType.File
                                                        Select Case MessageBox.Message.Show(_Resources(33) & "" & CStr(FTPError.Cause) & "" & _Resources(35), "", MessageBox.eIcon.Question, MessageBox.eButton.YesNoCancel, MessageBox.eButton.None, "")
                                                            Case MessageBox.eButton.Yes
                                                                e.Effect = DragDropEffects.Move
                                                                ' Exit Select leaves just the inner Select, so the
                                                                ' error loop and then the item loop go on with the
                                                                ' next item.
                                                                Exit Select
                                                            Case MessageBox.eButton.Cancel, MessageBox.eButton.No
                                                                ' No and Cancel both stop the whole drop. Both
                                                                ' Finally blocks still run, so the errors are
                                                                ' cleared, the status is reset and the tree is
                                                                ' validated.
                                                                Exit Sub
                                                        End Select
                                                    Case FTP.FTPFileSystemType.Folder
                                                        MessageBox.Message.Show(_Resources(34) & "" & Item.FullPath & "" & NewFullPath, "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                                                        Exit Sub
                                                End Select
                                            Case Else
                                                ' Any error other than 450 is shown with its text
                                                ' and ends the drop with effect None.
                                                MessageBox.Message.Show(FTPError.ToString(False) & "" & _Resources(38), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                                                e.Effect = DragDropEffects.None
                                                Exit Sub
                                        End Select
                                    Next
                                Finally
                                    ' Clearing after each failed rename keeps errors from an
                                    ' earlier item out of the next item's loop.
                                    _FTP.Error.Clear()
                                End Try
                            End If
                            ProgressBar.PerformStep()
                        Next
                    Finally
                        ' Runs on normal completion and on every Exit Sub inside the loop. It
                        ' leaves the effect at Move, so the outer Finally keeps the drop-target
                        ' selection.
                        Status.Text = ""
                        StatusStrip.Refresh()
                        ProgressBar.Visible = False
                        e.Effect = DragDropEffects.Move
                        DirectoryTreeValidate()
                    End Try
                    e.Effect = DragDropEffects.Move
                Else
                    e.Effect = DragDropEffects.None
                End If
            ElseIf True AndAlso e.Data.GetDataPresent(DataFormats.FileDrop) Then
                ' Local files dragged in from outside are uploaded into the server, not renamed.
                Dim Dateien As String() = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
                If Dateien.Length > 0 Then
                    ' The upload runs on its own thread so the drop returns at once. The thread is
                    ' kept in _ThreadPool, takes the application's culture, and gets the path
                    ' array as its Start argument.
                    Dim UploadThread As New System.Threading.Thread(AddressOf UpLoadFilesThread)
                    UploadThread.CurrentCulture = My.Application.Culture
                    _ThreadPool.Add(UploadThread)
                    UploadThread.Priority = System.Threading.ThreadPriority.Normal
                    UploadThread.Start(Dateien)
                End If
                ' Copy is reported even when DragFiles returned no paths.
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Finally
            ' Ends the drop state for every outcome, including each early Exit Sub above.
            _bDragDropTreeView = False
            ' A refused drop puts back the selection from before the drag; any other outcome keeps
            ' the node the drop landed on.
            Select Case e.Effect
                Case DragDropEffects.None
                    ControlArray.SelectedNode = _DragDropTreeViewSelectedBefore
                    _DragDropTreeViewSelectedBefore = Nothing
                Case Else
                    _DragDropTreeViewSelectedBefore = Nothing
                    If ControlArray.SelectedNode Is Nothing Then
                        ' If nothing is selected, Find looks up the target node by its key, which
                        ' is the root name plus the target path, searching all levels. The root is
                        ' the fallback when that key is not found.
                        Dim i As TreeNode() = ControlArray.Nodes.Find(ControlArray.Nodes(0).Name & DropDirectory, True)
                        If Not i Is Nothing AndAlso i.Length > 0 Then
                            ControlArray.SelectedNode = i(0)
                        Else
                            ControlArray.SelectedNode = (ControlArray.Nodes(0))
                        End If
                    Else
                        ' Re-applies the current selection, which keeps the drop-target node
                        ' selected.
                        _DragDropTreeViewSelectedBefore = ControlArray.SelectedNode
                        ControlArray.SelectedNode = _DragDropTreeViewSelectedBefore
                        _DragDropTreeViewSelectedBefore = Nothing
                    End If
            End Select
            _DragNode_tvFTP = Nothing
            ' Reloads the selected directory's subfolders and files, so the list shows the state
            ' after the move or the start of an upload.
            DirectoryRead()
            ControlArray.Refresh()
        End Try
        ControlArray = Nothing
    End Sub

    Private Sub tvFTP_DragEnter(sender As Object, e As DragEventArgs) Handles tvFTP.DragEnter
        ' The selection is saved here because DragOver moves it onto each hovered node. DragLeave
        ' and a refused drop put it back.
        _bDragDropTreeView = True
        _DragDropTreeViewSelectedBefore = tvFTP.SelectedNode

        Dim ControlArray As TreeView = CType(sender, System.Windows.Forms.TreeView)
        ControlArray.FindForm.Activate()
        ControlArray.Select()
        CheckDragEvents(e)

        ControlArray = Nothing
    End Sub

    Private Sub tvFTP_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles tvFTP.DragOver
        Dim ControlArray As TreeView = CType(sender, System.Windows.Forms.TreeView)

        ' Drag coordinates are in screen space and must be converted before hit-testing the tree.
        Dim pt As Point = ControlArray.PointToClient(New Point(e.X, e.Y))
        Dim hoverNode As TreeNode = ControlArray.GetNodeAt(pt)
        ' Moving the selection with the pointer is what makes the selected node the drop target in
        ' tvFTP_DragDrop.
        If Not hoverNode Is Nothing Then ControlArray.SelectedNode = hoverNode
        ' Hovering within 5 pixels of the top scrolls up one visible node, unless the root is
        ' already the top node.
        If pt.Y < 5 Then
            If Not ControlArray.Nodes.Item(0) Is ControlArray.TopNode Then
                Try
                    ControlArray.SuspendLayout()
                    ' Any exception from the scroll step is ignored, and the Finally always
                    ' resumes layout.
                    ControlArray.TopNode = ControlArray.TopNode.PrevVisibleNode
                Catch
                Finally
                    ControlArray.ResumeLayout()
                End Try
            End If
        End If
        ' Within 5 pixels of the bottom, the tree scrolls down one node, but only while a visible
        ' node follows the hovered one.
        If pt.Y > ControlArray.ClientSize.Height - 5 Then
            If hoverNode IsNot Nothing Then
                Dim i As TreeNode = hoverNode.NextVisibleNode
                If Not i Is Nothing Then
                    Try
                        ControlArray.SuspendLayout()
                        ControlArray.TopNode = ControlArray.TopNode.NextVisibleNode
                    Catch
                    Finally
                        ControlArray.ResumeLayout()
                    End Try
                End If
            End If
        End If
        ' The root node can never be dragged, and a node cannot be dropped onto itself. Everything
        ' else takes the effect CheckDragEvents gives.
        If _DragNode_tvFTP Is tvFTP.Nodes(0) Then
            e.Effect = DragDropEffects.None
        ElseIf hoverNode Is _DragNode_tvFTP Then
            e.Effect = DragDropEffects.None
        Else
            CheckDragEvents(e)
        End If
        ControlArray = Nothing
    End Sub

    Private Sub tvFTP_DragLeave(sender As Object, e As System.EventArgs) Handles tvFTP.DragLeave
        Dim ControlArray As TreeView = CType(sender, System.Windows.Forms.TreeView)
        ' Leaving the tree without a drop restores the selection saved in tvFTP_DragEnter.
        ControlArray.SelectedNode = _DragDropTreeViewSelectedBefore
        _DragDropTreeViewSelectedBefore = Nothing
        _bDragDropTreeView = False
        ControlArray = Nothing
    End Sub

    Private Sub lvFTP_MouseDown(sender As Object, e As MouseEventArgs) Handles lvFTP.MouseDown
        If tvFTP.AllowDrop Then
            ' Drags from the list are allowed only while the tree accepts drops. The helper
            ' returns the box the pointer must leave before a drag begins.
            _dragBoxFromMouseDown = RenraRia.Dialog.Routinen.DragDrop.GetDragBoxFromMouseDown(CType(sender, ListView), e)
        End If
    End Sub

    Private Sub lvFTP_MouseUp(sender As Object, e As MouseEventArgs) Handles lvFTP.MouseUp
        _dragBoxFromMouseDown = Rectangle.Empty
    End Sub

    Private Sub lvFTP_MouseMove(sender As Object, e As MouseEventArgs) Handles lvFTP.MouseMove
        If tvFTP.AllowDrop Then
            ' Clearing the box before DoDragDrop means one press starts at most one drag.
            If _dragBoxFromMouseDown <> Rectangle.Empty And Not _dragBoxFromMouseDown.Contains(e.X, e.Y) Then
                _dragBoxFromMouseDown = Rectangle.Empty
                Dim ControlArray As ListView = CType(sender, ListView)
                ' With nothing selected there is nothing to drag, and no data object is built.
                If ControlArray.SelectedIndices.Count = 0 Then Exit Sub
                Dim FTPData As New FTP.FTPData
                FTPData.Server = _FTP.Server
                FTPData.Creator = My.Application.Info.AssemblyName
                FTPData.Profil = tscProfileList.SelectedItem.ToString
                ' Each selected item is added by its Name as a file, so a drop target renames
                ' exactly the selected entries.
                For Each Item As ListViewItem In ControlArray.SelectedItems
                    FTPData.Add(Item.Name, FTP.FTPFileSystemType.File)
                Next
                Dim data As New DataObject()
                data.SetData(VParamDropType, True, FTPData.Serialize)
                ' The returned effect is not used. The list is reloaded after every drag, whatever
                ' the drop did.
                Dim dropEffect As DragDropEffects = ControlArray.DoDragDrop(data, DragDropEffects.All)
                DirectoryRead()
                ControlArray = Nothing
            End If
        End If
    End Sub

    Private Sub lvFTP_DragDrop(sender As Object, e As DragEventArgs) Handles lvFTP.DragDrop
        Dim ControlArray As ListView = CType(sender, ListView)
        ControlArray.FindForm.Activate()
        ControlArray.Select()
        ' Mirrors tvFTP_DragDrop. Here the target directory is the tree's selected node, so items
        ' dropped on the list move into the directory the list already shows.
        If True AndAlso e.Data.GetDataPresent(VParamDropType) Then
            Dim _FTPData As New FTP.FTPData(e.Data.GetData(VParamDropType))
            If Not _FTPData.Ready Then
                e.Effect = DragDropEffects.None
                Exit Sub
            ElseIf _FTPData.Profil = tscProfileList.SelectedItem.ToString AndAlso _FTPData.Server = _FTP.Server Then
                Dim _FTPItems As FTP.FTPItem() = _FTPData.ToArray(Nothing)
                ' Uses the same root-name cut as NodeServerPath and throws if the tree has no
                ' selected node.
                Dim DropDirectory As String = tvFTP.SelectedNode.FullPath.Substring(tvFTP.Nodes(0).Name.Length)
                Dim NewFullPath As String
                ProgressBar.Minimum = 0 : ProgressBar.Maximum = _FTPItems.Length : ProgressBar.Step = 1 : ProgressBar.Visible = True
                Try
                    For Each Item As FTP.FTPItem In _FTPItems
                        NewFullPath = System.IO.Path.Combine(DropDirectory, System.IO.Path.GetFileName(Item.FullPath)).Replace("\"c, "/"c)
                        Status.Text = String.Format(_Resources(32), Item.FullPath, NewFullPath)
                        StatusStrip.Refresh()
                        ' The error handling matches the tree drop, except that the message boxes
                        ' are owned by this control and a few message texts differ.
                        If Not _FTP.Rename(Item.FullPath, NewFullPath) Then
                            Dim FTPError As ErrorSingle
                            Try
                                For i As Integer = 0 To _FTP.Error.Count - 1
                                    FTPError = _FTP.Error(i)
                                    Select Case FTPError.Number
                                        Case 450
                                            e.Effect = DragDropEffects.None
                                            Select Case Item.Type
                                                Case FTP.FTPFileSystemType.File
                                                    Select Case MessageBox.Message.Show(Me, _Resources(33) & "" & CStr(FTPError.Cause) & _Resources(52), "", MessageBox.eIcon.Question, MessageBox.eButton.YesNoCancel, MessageBox.eButton.None, "")
                                                        Case MessageBox.eButton.Yes
                                                            e.Effect = DragDropEffects.Move
                                                            Exit Select
                                                        Case MessageBox.eButton.Cancel, MessageBox.eButton.No
                                                            Exit Sub
                                                    End Select
                                                Case FTP.FTPFileSystemType.Folder
                                                    MessageBox.Message.Show(Me, _Resources(34) & "" & _Resources(36) & "" & Item.FullPath & "" & _Resources(37) & "" & NewFullPath, "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                                                    Exit Sub
                                            End Select
                                        Case Else
                                            MessageBox.Message.Show(Me, FTPError.ToString(False) & "" & _Resources(38), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                    End Select
                                Next
                            Finally
                                _FTP.Error.Clear()
                            End Try
                        End If
                        ProgressBar.PerformStep()
                    Next
                Finally
                    Status.Text = ""
                    StatusStrip.Refresh()
                    ProgressBar.Visible = False
                    e.Effect = DragDropEffects.Move
                    ' No selection handling is needed here; reloading the directory is enough to
                    ' show the moved files.
                    DirectoryRead()
                End Try
            Else
                e.Effect = DragDropEffects.None
            End If
        ElseIf True AndAlso e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Local files dropped on the list go to the same upload thread routine as drops on the
            ' tree. No effect is set on this path.
            Dim Dateien As String() = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
            If Dateien.Length > 0 Then
                Dim UploadThread As New System.Threading.Thread(AddressOf UpLoadFilesThread)
                UploadThread.CurrentCulture = My.Application.Culture
                _ThreadPool.Add(UploadThread)
                UploadThread.Priority = System.Threading.ThreadPriority.Normal
                UploadThread.Start(Dateien)
            End If
        End If
        ControlArray = Nothing
    End Sub

    Private Sub lvFTP_DragEnter(sender As Object, e As DragEventArgs) Handles lvFTP.DragEnter
        Dim ControlArray As ListView = CType(sender, ListView)
        ControlArray.FindForm.Activate()
        ControlArray.Select()
        CheckDragEvents(e)
        ControlArray = Nothing
    End Sub

    Private Sub lvFTP_DragOver(sender As Object, e As DragEventArgs) Handles lvFTP.DragOver
        CheckDragEvents(e)
    End Sub

    Private Sub lvFTP_DragLeave(sender As Object, e As System.EventArgs) Handles lvFTP.DragLeave

    End Sub

    ''' <summary>
    ''' Chooses the effect from the data formats alone: Copy for local files, Move for this
    ''' control's own data, and None otherwise.
    ''' </summary>
    Public Sub CheckDragEvents(e As DragEventArgs)
        ' The first true Case wins, so data that offers both local files and the private format is
        ' treated as a Copy.
        Select Case True
            Case e.Data.GetDataPresent(DataFormats.FileDrop)
                e.Effect = DragDropEffects.Copy
            Case e.Data.GetDataPresent(VParamDropType)
                e.Effect = DragDropEffects.Move
            Case Else
                e.Effect = DragDropEffects.None
        End Select
    End Sub

    Private Sub lvFTP_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles lvFTP.KeyDown
        ' KeyData includes modifier flags, so each Case matches one exact key combination.
        Select Case e.KeyData
            Case Keys.F2
                ' Renaming in place needs exactly one selected item.
                If lvFTP.SelectedIndices.Count <> 1 Then Exit Sub
                lvFTP.SelectedItems(0).BeginEdit()
            Case Keys.Delete
                FilesDelete()
            ' Ctrl+A has its own Case. With the Control flag set, KeyData lies far outside the
            ' letter ranges below.
            Case Keys.Control Or Keys.A
                Dim _ControlArray As ListView = DirectCast(sender, ListView)
                _ControlArray.SuspendLayout()
                Try
                    For i As Integer = 0 To _ControlArray.Items.Count - 1
                        _ControlArray.SelectedIndices.Add(i)
                    Next i
                Finally
                    _ControlArray.ResumeLayout()
                End Try
                _ControlArray = Nothing
            ' Plain letters, digits and navigation keys are remembered. Shift+A is Keys.A plus the
            ' Shift flag, which is above Keys.Z, so it is not stored.
            Case Keys.A To Keys.Z, Keys.NumPad0 To Keys.NumPad9, Keys.D0 To Keys.D9, Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                _PresslvFTPMoveButton = e.KeyData

        End Select
    End Sub

    Private Sub lvFTP_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles lvFTP.KeyUp
        Select Case e.KeyData
            ' Only releasing the same key combination that was stored refreshes the status
            ' display, once per press.
            Case _PresslvFTPMoveButton
                _PresslvFTPMoveButton = Keys.None
                StatusDataDisplay()
        End Select
    End Sub

    Private Sub lvFTP_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lvFTP.SelectedIndexChanged
        FilePreviewControl()
        StatusDataDisplay()
    End Sub

    Private Sub lvFTP_DoubleClick(sender As Object, e As System.EventArgs) Handles lvFTP.DoubleClick
        ' A double click with items selected runs the same path as the Download menu item.
        Select Case lvFTP.SelectedIndices.Count
            Case 0
                Exit Sub
            Case Else
                ' PerformClick raises the item's Click handler, so both ways of downloading share
                ' one code path.
                tsmFilesDownload.PerformClick()
        End Select
    End Sub

#Region "lvTransAction"

    Private Sub lvTransAction_DrawColumnHeader(sender As Object, e As DrawListViewColumnHeaderEventArgs) Handles lvTransAction.DrawColumnHeader
        ' Headers are drawn normally; only the cells need custom handling.
        e.DrawDefault = True
    End Sub

    ''' <summary>
    ''' Left empty so that all row painting goes through DrawSubItem.
    ''' </summary>
    Private Sub lvTransAction_DrawItem(sender As Object, e As DrawListViewItemEventArgs) Handles lvTransAction.DrawItem
    End Sub

    ''' <summary>
    ''' Rows whose Tag holds an FtpState are transfers still running. FileDirectoryCreation clears
    ''' the Tag and disposes the controls when a transfer ends, after which the row is drawn
    ''' normally.
    ''' </summary>
    Private Sub lvTransAction_DrawSubItem(sender As Object, e As DrawListViewSubItemEventArgs) Handles lvTransAction.DrawSubItem
        Dim _State As FTP.FtpState = TryCast(e.Item.Tag, FTP.FtpState)
        If _State Is Nothing Then
            e.DrawDefault = True
            Exit Sub
        End If
        Dim _tag As Object = e.Item.Tag
        Dim State As FTP.FtpState = CType(_tag, FTP.FtpState)
        Select Case e.ColumnIndex
            ' Column 4 holds the transfer's progress bar, moved and sized over the cell on every
            ' repaint so it follows scrolling and column resizing.
            Case 4
                With State.ProgressBar
                    .Location = e.Bounds.Location
                    .Size = e.Bounds.Size
                End With
            ' Column 5 holds the speed label, kept over its cell the same way; other columns draw
            ' their text by default.
            Case 5
                With State.SpeedLabel
                    .Location = e.Bounds.Location
                    .Size = e.Bounds.Size
                End With
            Case Else
                e.DrawDefault = True
        End Select
    End Sub

#End Region

End Class
