Imports System.ComponentModel

Partial Public Class FTPControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Ctrl+A selects every transfer row. KeyData must match exactly, so a combination such as
    ''' Ctrl+Shift+A is ignored.
    ''' </summary>
    Private Sub lvTransAction_KeyDown(sender As Object, e As KeyEventArgs) Handles lvTransAction.KeyDown
        Dim lvView As ListView = DirectCast(sender, ListView)
        Select Case e.KeyData
            Case Keys.Control Or Keys.A
                lvView.SuspendLayout()
                Try
                    For Count As Int32 = 0 To lvView.Items.Count - 1 Step 1
                        lvView.SelectedIndices.Add(Count)
                    Next
                Finally
                    lvView.ResumeLayout()
                End Try
            Case Else
                Exit Sub
        End Select
    End Sub

    Private Sub FilePreviewControl()
        If SplitDetail.Panel2Collapsed Then Exit Sub
        If lvFTP.SelectedIndices.Count <> 1 Then Exit Sub

        Dim FTP As RenraRia.FTP
        Dim lvItem As ListViewItem
        Dim Node As TreeNode

        lvItem = lvFTP.SelectedItems(0)
        Node = tvFTP.SelectedNode

        FTP = Me._FTP
        If FTP Is Nothing Then Exit Sub
        If Node Is Nothing Then Exit Sub

        Dim FullFileName As String

        Dim NewText As String = Node.FullPath.TrimEnd("/\".ToCharArray()) & "/"
        FullFileName = NewText & IO.Path.GetFileName(lvItem.Name)

        ' Prüfen ob schon vorhanden
        Dim Uri As New Uri(FullFileName)
        ' Loaders are cached in _PicInfo by URI, so returning to a file reuses the loader that
        ' already exists.
        Dim Index As Int32 = _PicInfo.FindIndex(AddressOf New ClassFTPFindUri(Uri).PicInfoFindByUri)

        If Index <> -1 Then
            'Schon vorhanden
        Else
            'Check if picture is loaded an can be load
            Select Case _PresslvFTPMoveButton
                ' When _PresslvFTPMoveButton holds Left, no new loader is started and the preview
                ' is cleared.
                Case Keys.Left
                    PreviewInfoErase()
                    Exit Sub
            End Select


            Dim ImageStream As System.Net.FtpWebResponse = Nothing

            Dim ItemPicInfo As PreviewInfoLoader

            ' ToLower makes the extension test case-insensitive. Any other extension clears the
            ' preview.
            Select Case IO.Path.GetExtension(lvItem.Name).ToLower
                Case ".png", ".bmp", ".tiff", ".gif", ".jpg", ".jpeg"
                    Try
                        ItemPicInfo = New PreviewInfoLoader(Uri, _FTP.Credentials, _FTP.UseSSL)
                        AddHandler ItemPicInfo.InfoReady, AddressOf PicInfoReady
                        AddHandler ItemPicInfo.InfoError, AddressOf PicInfoError
                        _PicInfo.Add(ItemPicInfo)
                    Catch
                        Exit Sub
                    End Try
                    ' The new loader may not have finished yet, so PreviewInfoLoad may show an
                    ' empty image and list. PicInfoReady shows them again once loading completes.
                    Index = _PicInfo.Count - 1

                Case Else
                    PreviewInfoErase()
                    Exit Sub
            End Select
        End If

        PreviewInfoLoad(Index)
    End Sub

    ''' <summary>
    ''' Index must point into _PicInfo; -1 throws. It replaces the preview image and refills the
    ''' info list.
    ''' </summary>
    Private Sub PreviewInfoLoad(Index As Int32)
        Dim PicInfo As PreviewInfoLoader = _PicInfo(Index)

        Me.PreView.Image = PicInfo.Image
        Try
            Me.lstPreviewInfos.BeginUpdate()
            Me.lstPreviewInfos.Clear()

            For Each Info As Tuple(Of String, String) In PicInfo.Infos
                Me.lstPreviewInfos.Items.Add(Info.Item1 & "!" & Info.Item2)
            Next

        Finally
            Me.lstPreviewInfos.EndUpdate()
        End Try
    End Sub

    Private Sub PreviewInfoErase()
        Me.PreView.Image = Nothing

        Me.lstPreviewInfos.Clear()
    End Sub


    ''' <summary>
    ''' Handlers are detached before each loader is disposed, so a late event cannot reach this
    ''' control.
    ''' </summary>
    Private Sub DisposePicInfo()
        For Each Item As PreviewInfoLoader In _PicInfo
            RemoveHandler Item.InfoReady, AddressOf PicInfoReady
            RemoveHandler Item.InfoError, AddressOf PicInfoError
            Item.Dispose()
        Next
        _PicInfo.Clear()
    End Sub


    Private Function GetListViewItem() As ListViewItem
        Return lvFTP.SelectedItems(0)
    End Function

    Private Function GetTreeViewItem() As TreeNode
        Return tvFTP.SelectedNode
    End Function

    ''' <summary>
    ''' A failed loader is removed from the cache, so selecting that file again starts a new load.
    ''' </summary>
    Private Sub PicInfoError(sender As PreviewInfoLoader, Message As String)
        RemoveHandler sender.InfoReady, AddressOf PicInfoReady
        RemoveHandler sender.InfoError, AddressOf PicInfoError

        _PicInfo.Remove(sender)
    End Sub


    ''' <summary>
    ''' Selection reads go through Invoke so they run on the control's thread. If the user has since
    ''' selected a different file, the result stays cached and is not displayed.
    ''' </summary>
    Private Sub PicInfoReady(sender As PreviewInfoLoader, Message As String)
        RemoveHandler sender.InfoReady, AddressOf PicInfoReady
        RemoveHandler sender.InfoError, AddressOf PicInfoError

        Dim lvItem As ListViewItem

        lvItem = DirectCast(lvFTP.Invoke(New GetListViewItemCallback(AddressOf GetListViewItem)), ListViewItem)
        Dim itemName As String
        itemName = lvItem.Name

        Dim Node As TreeNode

        Node = DirectCast(tvFTP.Invoke(New GetTreeViewItemCallback(AddressOf GetTreeViewItem)), TreeNode)

        Dim FTP As RenraRia.FTP

        FTP = Me._FTP
        If FTP Is Nothing Then Exit Sub
        If Node Is Nothing Then Exit Sub
        Dim FullFileName As String

        Dim NewText As String = Node.FullPath.TrimEnd("/\".ToCharArray()) & "/"

        FullFileName = NewText & IO.Path.GetFileName(itemName)

        ' Compares the loader's URI with one rebuilt the same way as in FilePreviewControl.
        If sender.Uri <> New Uri(FullFileName) Then Exit Sub

        Me.Invoke(New LoadPreviewInfoToGuiCallback(AddressOf PreviewInfoLoad), _PicInfo.IndexOf(sender))
    End Sub

    ''' <summary>
    ''' With no selection the menu does not open, and rename is allowed only for a single file.
    ''' </summary>
    Private Sub FileContextMenu_Opening(sender As Object, e As CancelEventArgs) Handles FileContextMenu.Opening

        Select Case lvFTP.SelectedIndices.Count
            Case 0
                e.Cancel = True
            Case 1
                Me.tsmFilesRename.Enabled = True
            Case Else
                Me.tsmFilesRename.Enabled = False
        End Select
    End Sub

    Private Sub FilesDownLoads(sender As Object, e As EventArgs) Handles tsmFilesDownload.Click, tsmFTPFilesDownload.Click
        Dim FTP As RenraRia.FTP = Me._FTP
        If FTP Is Nothing Then Exit Sub
        If lvFTP.SelectedIndices.Count = 0 Then Exit Sub

        Using DirectoryDialog As New FolderBrowserDialog

            ' With no remembered folder, the dialog starts in the user's Downloads folder. The
            ' chosen folder is kept for the next download.
            If String.IsNullOrEmpty(_DownLoadDirectory) Then _DownLoadDirectory = INI.FileBase.GetSpecialFolderPath(INI.FileBase.SpecialFolderNames.MyDownloads)

            With DirectoryDialog
                .SelectedPath = _DownLoadDirectory
                .ShowNewFolderButton = True
                .Description = _Resources(39)
            End With

            Select Case DirectoryDialog.ShowDialog(Me.lvFTP)
                Case Windows.Forms.DialogResult.OK

                    _DownLoadDirectory = DirectoryDialog.SelectedPath

                    Dim FTPItemList As New List(Of RenraRia.FTP.FTPItem)

                    ' Each selected item's Name is passed on as a file entry.
                    For Each Item As ListViewItem In lvFTP.SelectedItems

                        FTPItemList.Add(New RenraRia.FTP.FTPItem(Item.Name, RenraRia.FTP.FTPFileSystemType.File))

                    Next
                    DownLoadFiles(DirectoryDialog.SelectedPath, FTPItemList.ToArray)

            End Select
        End Using

    End Sub

    ''' <summary>
    ''' Starts in-place editing of the focused item. The server rename happens in
    ''' lvFTP_AfterLabelEdit.
    ''' </summary>
    Private Sub tsmFilesRename_Click(sender As Object, e As EventArgs) Handles tsmFilesRename.Click, tsmFTPFilesRename.Click
        Dim Item As ListViewItem

        Item = lvFTP.FocusedItem
        If Item Is Nothing Then Exit Sub

        Item.BeginEdit()
    End Sub

    Private Sub lvFTP_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles lvFTP.AfterLabelEdit

        Dim lvItem As ListViewItem

        lvItem = lvFTP.Items(e.Item)

        Try
            ' When the rename fails the edit is cancelled, so the old label comes back. Errors are
            ' shown only if the FTP object recorded any.
            If Not _FTP.Rename(lvItem.Name, e.Label) Then
                e.CancelEdit = True
                If _FTP.Error.Count <= 0 Then Exit Sub

                RenraRia.MessageBox.Message.Show(_FTP.Error.ToString(False), _Resources(40), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                _FTP.Error.Clear()
                Exit Sub
            End If
            ' Keeps the item's directory and swaps in the new name, for example "/pub/a.txt"
            ' renamed to "b.txt": GetDirectoryName gives "\pub", Combine gives "\pub\b.txt", and
            ' Replace gives "/pub/b.txt".
            lvItem.Name = IO.Path.Combine(IO.Path.GetDirectoryName(lvItem.Name), e.Label).Replace("\"c, "/"c)
        Catch ex As Exception

            RenraRia.MessageBox.Message.Show(_FTP.Error.ToString(False), "", RenraRia.MessageBox.eIcon.Error, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            _FTP.Error.Clear()
        Finally
        End Try
    End Sub

    Private Sub FilesDeletes(sender As Object, e As EventArgs) Handles tsmFilesDelete.Click, tsmFTPFilesDelete.Click
        FilesDelete()
    End Sub

    ''' <summary>
    ''' Remembers the clicked node for the folder menu handlers, because a right-click does not
    ''' change the tree selection.
    ''' </summary>
    Private Sub tvFTP_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvFTP.NodeMouseClick
        _Node = e.Node
    End Sub
    Private Sub DirectoryContextMenu_Opening(sender As Object, e As CancelEventArgs) Handles DirectoryContextMenu.Opening
        Dim Node As TreeNode = _Node

        ' A While loop with an immediate Exit While acts as a single If: it falls back to the
        ' selection only when no node was clicked.
        While Node Is Nothing
            Node = tvFTP.SelectedNode

            Exit While
        End While

        If Node Is Nothing Then Exit Sub

        With DirectCast(sender, ContextMenuStrip)
            ' For the root node the menu items are hidden and the method returns. For any other
            ' node they are shown.
            If Node.FullPath = tvFTP.Nodes(0).FullPath Then
                .Items(Name).Visible = False
                .Items(Name).Visible = False
                Exit Sub
            End If
            With .Items(Name)
                .Visible = True
            End With
            .Items(Name).Visible = True

        End With

    End Sub

    Private Sub DirectoryDownloads(sender As Object, e As EventArgs) Handles tsmFolderDownload.Click, tsmFTPFolderDownload.Click
        Dim Node As TreeNode
        Node = tvFTP.SelectedNode

        Dim FTP As RenraRia.FTP

        FTP = Me._FTP
        If FTP Is Nothing Then Exit Sub

        If Node Is Nothing Then Exit Sub

        Using DirectoryDialog As New FolderBrowserDialog

            If String.IsNullOrEmpty(_DownLoadDirectory) Then _DownLoadDirectory = INI.FileBase.GetSpecialFolderPath(INI.FileBase.SpecialFolderNames.MyDownloads)

            With DirectoryDialog
                .SelectedPath = _DownLoadDirectory
                .ShowNewFolderButton = True
                .Description = _Resources(39)
            End With

            Select Case DirectoryDialog.ShowDialog(Me.lvFTP)
                Case Windows.Forms.DialogResult.OK

                    _DownLoadDirectory = DirectoryDialog.SelectedPath

                    Dim FTPItemList As RenraRia.FTP.FTPItem()

                    ReDim FTPItemList(0)
                    FTPItemList(0) = New RenraRia.FTP.FTPItem(Node.FullPath.Substring(tvFTP.Nodes(0).Name.Length), RenraRia.FTP.FTPFileSystemType.Folder)

                    DownLoadFiles(DirectoryDialog.SelectedPath, FTPItemList)

            End Select
        End Using

    End Sub

    Private Sub tsmFTPFolderNew_Click(sender As Object, e As EventArgs) Handles tsmFolderNew.Click, tsmFTPFolderNew.Click
        Dim Node As TreeNode = _Node

        While Node Is Nothing
            Node = tvFTP.SelectedNode
            Exit While
        End While

        ' Without a node, the root is used only when the menu item's Name equals the root node's
        ' Name; otherwise nothing is done.
        While Node Is Nothing
            If DirectCast(sender, ToolStripMenuItem).Name = tvFTP.Nodes(0).Name Then
                Node = tvFTP.Nodes(0)
                Exit While
            End If
            Exit Sub
        End While

        If Node Is Nothing Then Exit Sub
        Dim NewText As String = _Resources(41)

        Dim NewTextFormat As String = NewText & "; {0}"
        Dim Index As Int32

        ' The first clash gives the suffix "; 2". For example, if the base name and "base; 2" both
        ' exist, the new folder is called "base; 3".
        Index = 1 ' Start mit 1 da 0 NewFolder.
        While Node.Nodes.ContainsKey(NewText)
            Index += 1
            NewText = String.Format(NewTextFormat, Index)
        End While

        Try
            ' The folder is created on the server first. Only on success is the node added,
            ' selected and put into label editing.
            If _FTP.DirectoryCreate(Node.FullPath.Substring(tvFTP.Nodes(0).Name.Length) & "/" & NewText) Then
                With Node.Nodes.Add(NewText)
                    .Name = NewText
                    .Text = NewText
                    .ImageKey = ""
                    .ContextMenuStrip = Me.DirectoryContextMenu
                    .EnsureVisible()
                End With
                _Node = Node.Nodes(NewText)
                Me.tvFTP.SelectedNode = _Node
                _Node.BeginEdit()
            Else
                RenraRia.MessageBox.Message.Show(_FTP.Error.ToString(False), _Resources(42), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                _FTP.Error.Clear()
            End If
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(_FTP.Error.ToString(False), _Resources(42), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            _FTP.Error.Clear()
        End Try
        _Node = Nothing


    End Sub


    Private Sub tvFTP_BeforeLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles tvFTP.BeforeLabelEdit
        ' Names containing ";" cannot be edited, which includes the suffixed names made by
        ' tsmFTPFolderNew_Click.
        If e.Node.Name.Contains(";") Then
            e.CancelEdit = True
        End If
    End Sub


    Private Sub tsmFTPFolderRename_Click(sender As Object, e As EventArgs) Handles tsmFolderRename.Click, tsmFTPFolderRename.Click
        Dim Node As TreeNode = _Node

        While Node Is Nothing
            Node = tvFTP.SelectedNode
            Exit While
        End While

        If Node Is Nothing Then Exit Sub
        If Node IsNot Nothing Then
            Node.BeginEdit()
        End If
        _Node = Nothing
    End Sub


    Private Sub tvFTP_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles tvFTP.AfterLabelEdit

        Try
            ' Label is Nothing when the user cancels the edit or leaves the text unchanged;
            ' nothing is renamed then.
            If String.IsNullOrEmpty(e.Label) Then Exit Sub
            If e.Node Is Nothing Then Exit Sub

            If Not _FTP.Rename(e.Node.FullPath.Substring(tvFTP.Nodes(0).Name.Length), e.Label) Then
                e.CancelEdit = True
                If _FTP.Error.Count <= 0 Then Exit Sub

                RenraRia.MessageBox.Message.Show(Me, _FTP.Error.ToString(False), _Resources(40), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                _FTP.Error.Clear()
                Exit Sub
            End If

            Try
                ' Updating Name keeps ContainsKey lookups, such as the one in
                ' tsmFTPFolderNew_Click, in step with the new label.
                e.Node.Name = e.Label
            Catch ex As Exception
            End Try
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(Me, _FTP.Error.ToString(False), "", RenraRia.MessageBox.eIcon.Error, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            _FTP.Error.Clear()
            e.CancelEdit = True
        End Try


    End Sub

    Private Sub tsmFTPFolderDelete_Click(sender As Object, e As EventArgs) Handles tsmFolderDelete.Click, tsmFTPFolderDelete.Click
        Dim Node As TreeNode = _Node

        While Node Is Nothing
            Node = tvFTP.SelectedNode
            Exit While
        End While
        If Node Is Nothing Then Exit Sub

        ' The server path is formed the same way as in DirectoryDownloads.
        FolderDelete(Node.FullPath.Substring(tvFTP.Nodes(0).Name.Length))
        _Node = Nothing
    End Sub


    Private Sub TransferContextMenu_Opening(sender As Object, e As CancelEventArgs) Handles TransferContextMenu.Opening
        Select Case lvTransAction.SelectedIndices.Count
            Case 0
                tsmTransferDeleteItem.Enabled = False
            Case Else
                tsmTransferDeleteItem.Enabled = True
        End Select
    End Sub


    ''' <summary>
    ''' The buttons switch to the paused state before the FTP object is told to wait.
    ''' </summary>
    Private Sub TransferContinuePause(sender As Object, e As EventArgs) Handles tsmTransferPause.Click
        TransferAll_ActionPause()
        If _FTP Is Nothing Then Exit Sub
        _FTP.AllActionsWait()
    End Sub


    Private Sub TransferContinueStart(sender As Object, e As EventArgs) Handles tsmTransferContinue.Click
        TransferAll_ActionRunning()
        Dim FTP As RenraRia.FTP
        FTP = _FTP

        If FTP Is Nothing Then Exit Sub

        _FTP.AllActionsContinue()

        'Nun ist kein Eintag mehr in Pause
        If _FTP.TransferDownloadToDo > 0 OrElse _FTP.TransferUploadToDo > 0 Then
            If lvTransAction.Items.Count = 0 Then Exit Sub
        End If

        Dim DownLoads As Boolean = False
        Dim UpLoads As Boolean = False

        ' Iterates over a copy of the rows, so removing rows inside the loop does not disturb the
        ' enumeration. Rows without an FtpState tag are dropped.
        For Each Item As ListViewItem In lvTransAction.Items.Cast(Of ListViewItem)().ToArray()
            If TypeOf Item.Tag Is RenraRia.FTP.FtpState Then
            Else
                Item.Remove()
                Continue For
            End If

            With DirectCast(Item.Tag, RenraRia.FTP.FtpState)
                .OperationException = Nothing
            End With
            ' The marker character in the second column decides whether a row is queued again as
            ' an upload or as a download. The previous error is cleared first.
            Select Case Item.SubItems(1).Text
                Case ChrW(&HF8FF)
                    _FTP.FilesUpLoad(TryCast(Item.Tag, RenraRia.FTP.FtpState))
                    UpLoads = True
                Case ChrW(&HF8EC)
                    _FTP.FilesDownLoad(TryCast(Item.Tag, RenraRia.FTP.FtpState))
                    DownLoads = True
            End Select
        Next


        ' Downloads and uploads start in separate Try blocks, so a failure in one still lets the
        ' other start.
        Try
            If DownLoads Then
                _FTP.StartDownload()
            End If
        Catch Ex As Exception
            RenraRia.MessageBox.Message.Show(Me, Ex.Message, "", RenraRia.MessageBox.eIcon.Error, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        End Try


        Try
            If UpLoads Then
                _FTP.StartUpload()
            End If
        Catch Ex As Exception
            RenraRia.MessageBox.Message.Show(Me, Ex.Message, "", RenraRia.MessageBox.eIcon.Error, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        End Try
    End Sub

    ''' <summary>
    ''' The three Action methods set the toolbar state. Stop leaves only continue enabled, running
    ''' enables pause and stop, and pause enables continue and stop. All three disable every button
    ''' when there is no FTP object.
    ''' </summary>
    Private Sub TransferAll_ActionStop()
        Dim FTP As RenraRia.FTP

        FTP = _FTP

        If FTP Is Nothing Then
            tsbAllActionStop.Enabled = False
            tsbAllActionPause.Enabled = False
            tsbAllActionContinue.Enabled = False
            Exit Sub
        End If

        tsbAllActionContinue.Enabled = True
        tsbAllActionPause.Enabled = False
        tsbAllActionStop.Enabled = False
    End Sub

    Private Sub TransferAll_ActionRunning()
        Dim FTP As RenraRia.FTP

        FTP = _FTP

        If FTP Is Nothing Then
            tsbAllActionStop.Enabled = False
            tsbAllActionPause.Enabled = False
            tsbAllActionContinue.Enabled = False
            Exit Sub
        End If

        tsbAllActionContinue.Enabled = False
        tsbAllActionPause.Enabled = True
        tsbAllActionStop.Enabled = True
    End Sub

    Private Sub TransferAll_ActionPause()
        Dim FTP As RenraRia.FTP

        FTP = _FTP

        If FTP Is Nothing Then
            tsbAllActionStop.Enabled = False
            tsbAllActionPause.Enabled = False
            tsbAllActionContinue.Enabled = False
            Exit Sub
        End If

        tsbAllActionContinue.Enabled = True
        tsbAllActionPause.Enabled = False
        tsbAllActionStop.Enabled = True
    End Sub


End Class
