Imports RenraRia
Imports RenraRia.MessageBox
Imports RenraRia.Dialog.Routinen
Imports RenraRia.FTP
Imports RenraRia.Localization
Imports RenraRia.Dialog

#Region "Partial FTPControl"
Partial Public Class FTPControl
    Inherits UserControl
    Implements ILocalizationResource
    Implements RenraRia.DragAndDrop.DragAndDropInterface
    Implements RenraRia.Initialization.Initable

#Region "User Interface"

#Region "Datei herunterladen"
    ''' <summary>
    ''' Download eine oder mehrere Dateien basierend auf einer bereits vorhandenen Struktur
    ''' </summary>
    ''' <param name="DownloadLocation">Die lokale Zielposition des Downloads</param>
    ''' <param name="Elements">Das oder die zu FTP-Elemente, die geladen werden sollten</param>
    ''' <returns>True bei einem Gelingen, sonst False</returns>
    Public Function DownLoadFiles(ByVal DownloadLocation As String, ByVal Elements() As FTPItem) As Boolean
        ' Returns False at once when no session exists, so no rows are added; otherwise the
        ' session's FilesDownLoadInit turns the elements into one FtpState per file, and each
        ' state gets a transfer-list row.
        If _FTP Is Nothing Then Return False
        ToolStripSetEnabled(True)

        Dim FTPEss As List(Of FtpState) = _FTP.FilesDownLoadInit(DownloadLocation, Elements)

        ' Each row holds its FtpState in Tag, and the other handlers find the transfer state
        ' through that Tag. Its subitems, in order, are the _Resources(18) text, the request URI,
        ' the size, an empty cell and the _Resources(17) text, so subitem index 5 is the last
        ' cell.
        For Each FTPEs As FtpState In FTPEss
            Dim lvItem As New ListViewItem
            lvItem.Name = FTPEs.FileName
            lvItem.Text = FTPEs.FileName

            FTPEs.DeleteFileByFailure = False
            lvItem.SubItems.Add(_Resources(18))
            lvItem.SubItems.Add(FTPEs.Request.RequestUri.OriginalString)

            ' The progress bar and speed label start hidden and with zero size. They are added to
            ' the list view's Controls and stored on the FtpState, and the stop and delete
            ' handlers later remove and dispose them.
            Dim ProgressBar As New ProgressBar
            ProgressBar.Visible = False
            ProgressBar.Size = System.Drawing.Size.Empty

            Dim SpeedLabel As New Label
            SpeedLabel.Visible = False
            SpeedLabel.Size = System.Drawing.Size.Empty

            lvItem.Tag = FTPEs
            ' The "#,##0" format groups thousands using the current culture, e.g. 1234567 becomes
            ' "1,234,567".
            lvItem.SubItems.Add(FTPEs.FileSize.ToString("#,##0"))
            lvItem.SubItems.Add(String.Empty)
            lvItem.SubItems.Add(_Resources(17))

            lvTransAction.Items.Add(lvItem)
            lvTransAction.Controls.Add(ProgressBar)
            lvTransAction.Controls.Add(SpeedLabel)

            FTPEs.ProgressBar = ProgressBar
            FTPEs.SpeedLabel = SpeedLabel
            FTPEs.ListItem = lvItem
        Next

        ' The download is started only after every row and its controls exist, so each state
        ' already has its ListItem, ProgressBar and SpeedLabel when the transfer begins.
        _FTP.StartDownload()
        Return True
    End Function
#End Region

#Region "Struktur anzeigen"
    Public Sub RefreshView()
        DirectoryRead()
    End Sub
#End Region

#End Region

#Region "FTPControl (class events)"
    ''' <summary>
    ''' Handles both per-file events, for uploads and downloads. Invoke runs FileDirectoryCreation
    ''' on the list view's UI thread and blocks until it is done, so the event can be raised from
    ''' any thread.
    ''' </summary>
    Private Sub FTP_DownLoadFileFinished(FTPEs As FtpState) Handles _FTP.DownLoadFileFinished, _FTP.UpLoadFileFinished
        lvTransAction.Invoke(New FileDirectoryCreationCallback(AddressOf FileDirectoryCreation), FTPEs)
    End Sub

    Private Sub FTP_UpLoadFinished() Handles _FTP.UpLoadFinished
        _UploadFinished = True
    End Sub

    Private Sub FTP_DownLoadFinished() Handles _FTP.DownLoadFinished
        ' Sets the flag and then raises RefreshFileSystem so that listeners can reload the local
        ' view after the downloads.
        _DownloadFinished = True
        RaiseEvent RefreshFileSystem()
    End Sub
#End Region

#Region "Adresse"
    ''' <summary>
    ''' FTP-Server-Validator-Steuerung
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tstServer_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tstServer.TextChanged
        Dim ts As WPToolstripTextBox = CType(sender, WPToolstripTextBox)
        Try
            If String.IsNullOrEmpty(ts.Text) = False Then
                Dim ftpuri As New Uri(ts.Text)
                If ftpuri.Scheme = Uri.UriSchemeFtp Then
                    tsbConnect.Enabled = True

                    ' An empty user name is filled with "ftp", and an empty password is filled
                    ' from _eMail when one is set. After that, adding a profile is allowed only
                    ' when both fields are non-empty.
                    If String.IsNullOrEmpty(tstUser.Text) = True Then tstUser.Text = "ftp"

                    If String.IsNullOrEmpty(tstPassword.Text) = True AndAlso String.IsNullOrEmpty(_eMail) = False Then
                        tstPassword.Text = _eMail
                    End If

                    If String.IsNullOrEmpty(tstUser.Text) = False AndAlso String.IsNullOrEmpty(tstPassword.Text) = False Then
                        tsbAddProfile.Enabled = True
                    Else
                        tsbAddProfile.Enabled = False
                    End If
                    ' Leaves the Try, so the disabling lines after the If block run only for empty
                    ' or non-ftp input.
                    Exit Try
                End If
            End If
            tsbAddProfile.Enabled = False
            tsbConnect.Enabled = False
        Catch
            tsbAddProfile.Enabled = False
            tsbConnect.Enabled = False
        End Try
        ts = Nothing
    End Sub
#End Region

#Region "Profil"
    Private Sub tscProfileList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tscProfileList.SelectedIndexChanged
        ' Any profile change needs the INI object, and its absence is reported as an
        ' FTPControlException rather than a null reference.
        If _INI Is Nothing Then Throw New FTPControlException("", FTPControlException.FTPErrorCode.INIPropertyClassNotValid)

        ' An empty selection clears all the login fields and unchecks SSL.
        If String.IsNullOrEmpty(tscProfileList.SelectedItem) = True Then
            tstServer.Text = String.Empty
            tstUser.Text = String.Empty
            tstPassword.Text = String.Empty
            tsbSSL.Checked = False
            Exit Sub
        End If

        Try
            Dim Section As INI.Section = _INI.Item(tscProfileList.SelectedItem.ToString, True)

            tstServer.Text = Section.KeyExt("Адрес", "")
            tstUser.Text = Section.KeyExt("Пользователь", "")
            tstPassword.Text = Section.KeyExt("Пароль", "")

            ' SSL defaults to "1" when the key is missing, and any non-zero number checks the box.
            ' A non-numeric value makes CInt throw, which the Catch wraps as an InnerException
            ' error.
            tsbSSL.Checked = CInt(Section.KeyExt("SSL", "1")) <> 0

            Section = Nothing
        Catch ex As Exception
            Throw New FTPControlException(ex.Message, ex, FTPControlException.FTPErrorCode.InnerException)
        End Try
    End Sub

    Private Sub tscProfileList_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tscProfileList.TextChanged
        Dim cb As ToolStripWPComboBox = CType(sender, ToolStripWPComboBox)
        If String.IsNullOrEmpty(cb.Text) = True Then
            tsbDelProfile.Enabled = False
            Exit Sub
        End If

        ' FindStringExact returns -1 when no item matches, so deleting is enabled only when the
        ' typed text is exactly an existing profile name.
        Dim SelectedIndex As Integer = cb.FindStringExact(cb.Text)
        Dim startIndex As Integer = -1

        If SelectedIndex > startIndex Then
            tsbDelProfile.Enabled = True
        Else
            tsbDelProfile.Enabled = False
        End If

        cb = Nothing
    End Sub

    Private Sub tsbAddProfile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbAddProfile.Click
        ' The checks run in this order: a profile name is present, the name is valid as a section
        ' name, and server, user and password are all filled. The first check that fails shows its
        ' message and stops.
        If String.IsNullOrEmpty(tscProfileList.Text) = True Then
            Message.Show(_Resources(21), "", eIcon.Information, eButton.Ok, eButton.None, "")
            Exit Sub
        End If

        If INI.FileBase.TestSectionName(tscProfileList.Text) = False Then
            Message.Show(String.Format(_Resources(22), vbTab, tscProfileList.Text, INI.FileBase.SectionNameInvalidLiterals), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Exit Sub
        End If

        If String.IsNullOrEmpty(tstServer.Text) = True OrElse String.IsNullOrEmpty(tstUser.Text) = True OrElse String.IsNullOrEmpty(tstPassword.Text) = True Then
            Message.Show(_Resources(23), "", eIcon.Information, eButton.Ok, eButton.None, "")
            Exit Sub
        End If

        ' An existing profile is overwritten only after a Yes. A new name is first added as an INI
        ' section and as a combo box entry, so the Item lookup below finds it.
        If _INI.SectionExists(tscProfileList.Text) = True Then
            If Message.Show(String.Format(_Resources(24), vbTab, tscProfileList.Text), "", eIcon.Question, eButton.YesNo, eButton.None, "") = eButton.No Then Exit Sub
        Else
            _INI.SectionAdd(tscProfileList.Text, True)
            tscProfileList.Items.Add(tscProfileList.Text)
        End If

        Dim Section As INI.Section = _INI.Item(tscProfileList.Text, True)

        Section.Key("Адрес") = tstServer.Text
        Section.Key("Пользователь") = tstUser.Text
        Section.Key("Пароль") = tstPassword.Text
        ' CInt of a VB Boolean gives -1 for True and 0 for False, so a checked box is stored as
        ' "-1". This still loads as checked because the load code tests for a value other than
        ' zero.
        Section.Key("SSL") = CInt(tsbSSL.Checked).ToString

        Section = Nothing
        ' The INI file is written at once, so the profile persists without a separate save.
        _INI.Save(False)
    End Sub

    Private Sub tsbDelProfile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbDelProfile.Click
        ' Nothing happens unless the text names an existing section and the user confirms. The
        ' section, the combo entry and the file are then updated together.
        If String.IsNullOrEmpty(tscProfileList.Text) = True Then Exit Sub
        If _INI.SectionExists(tscProfileList.Text) = False Then Exit Sub

        If Message.Show(String.Format(_Resources(25), tscProfileList.Text), "", eIcon.Question, eButton.YesNo, eButton.None, "") = eButton.No Then Exit Sub

        _INI.SectionDelete(tscProfileList.Text)
        tscProfileList.Items.Remove(tscProfileList.Text)

        _INI.Save(False)
    End Sub
#End Region

#Region "Verbinden"
    Private Sub tsbConnect_CheckStateChanged(sender As Object, e As EventArgs) Handles tsbConnect.CheckStateChanged
        Dim ChangeTo As Boolean = True

        With CType(sender, ToolStripButton)
            ' Case ChangeTo is the True branch. Unchecked restores the status texts and the
            ' connect caption and clears the preview; checked switches the button to its
            ' disconnect caption and tooltip.
            Select Case .Checked
                Case False
                    staPath.Text = _Resources(0)
                    Status.Text = String.Empty
                    .Text = _Resources(26)
                    .ToolTipText = _Resources(27)
                    PreviewInfoErase()
                Case ChangeTo
                    .Text = _Resources(28)
                    .ToolTipText = _Resources(29)
            End Select
        End With
    End Sub

    Private Sub tsbConnect_Click(sender As Object, e As EventArgs) Handles tsbConnect.Click
        Me.tvFTP.SuspendLayout()
        Me.lvFTP.SuspendLayout()
        Try
            With tsbConnect
                ' An unchecked button means the control is disconnected, so this branch connects
                ' and the Else branch disconnects. In both branches the button toggles its own
                ' Checked state, which raises CheckStateChanged to update its caption.
                If .Checked = False Then
                    tvFTP.Nodes.Clear()

                    Try
                        Me.ToolStrip.SuspendLayout()

                        .Checked = True

                        ' The login and profile fields are hidden while connected and shown again
                        ' on disconnect.
                        tstServer.Visible = False
                        tsbSSL.Visible = False
                        tstUser.Visible = False
                        tstPassword.Visible = False
                        tscProfileList.Visible = False

                        tsbAddProfile.Visible = False
                        tsbDelProfile.Visible = False
                    Finally
                        Me.ToolStrip.ResumeLayout()
                        Me.ToolStrip.Refresh()
                    End Try

                    Dim FTPB As New FTP(tstServer.Text, tstUser.Text, tstPassword.Text, tsbSSL.Checked)
                    _FTP = FTPB
                    lvFTP.AllowDrop = True
                    tvFTP.AllowDrop = True

                    With tvFTP.Nodes
                        ' The single root node is named after the server text. Other code strips
                        ' this name's length from a node's FullPath to get the server-relative
                        ' path.
                        Dim StartNode As New TreeNode
                        With StartNode
                            .Name = tstServer.Text
                            .Text = tstServer.Text
                            .ImageKey = ""
                            .SelectedImageKey = ""
                            .ContextMenuStrip = DirectoryContextMenu
                        End With
                        .Add(StartNode)
                    End With

                    ' Selecting the root raises AfterSelect, which reads the directory listing
                    ' unless a tree drag is in progress.
                    tvFTP.SelectedNode = tvFTP.Nodes(0)

                    ' The abort-works combo is shown only when _INIWork has more than one section.
                    ' It lists the section names minus the first one that Sections returns, starts
                    ' with nothing selected, and has its two action buttons disabled until a
                    ' choice is made.
                    If _INIWork.Count > 1 Then
                        Me.tscAbortWorks.BeginUpdate()
                        Try
                            With Me.tscAbortWorks
                                .Items.Clear()
                                .Items.AddRange(CType(_INIWork.Sections(VariantType.Array Or VariantType.String), String()))
                                .Items.RemoveAt(0)
                                .SelectedIndex = -1
                            End With
                            Me.tscAbortWorks.Visible = True
                            tsbAbortWorksNow.Enabled = False
                            tsbAbortWorksDelete.Enabled = False
                        Finally
                            Me.tscAbortWorks.EndUpdate()
                        End Try
                        Me.tscAbortWorks.Visible = True
                    Else
                        Me.tscAbortWorks.Visible = False
                    End If

                Else
                    .Checked = False

                    ' Disconnecting first aborts every action of the session and then clears both
                    ' views.
                    If _FTP IsNot Nothing Then _FTP.AllActionsAbort()

                    tvFTP.Nodes.Clear()
                    lvFTP.Items.Clear()

                    Me.ToolStrip.SuspendLayout()

                    tstServer.Visible = True
                    tsbSSL.Visible = True
                    tstUser.Visible = True
                    tstPassword.Visible = True
                    tscProfileList.Visible = True

                    tsbAddProfile.Visible = True
                    tsbDelProfile.Visible = True

                    Me.ToolStrip.ResumeLayout()

                    ToolStripSetEnabled(False)

                    lvFTP.AllowDrop = False
                    tvFTP.AllowDrop = False

                    Dim NoFilesAreAborted = False

                    ' Each transfer row is aborted. Only the first upload found asks the user what
                    ' to do, because after that TransferIsKilled or KillAll is set. Yes keeps the
                    ' remaining uploads as unfinished work through AbortWorkUnchanged and later
                    ' saves _INIWork. No or Cancel deletes each upload's temporary file, and when
                    ' the delete fails the state is marked with DeleteFileByFailure. Downloads
                    ' take no special step.
                    If lvTransAction.Items.Count > 0 Then
                        Dim TransferIsKilled As Boolean = False
                        Dim KillAll As Boolean = False

                        For Each LVIt As ListViewItem In lvTransAction.Items
                            Dim FTPdl As FtpState = TryCast(LVIt.Tag, FtpState)
                            If FTPdl Is Nothing Then Continue For
                            Dim FTPLvt As FtpState = CType(LVIt.Tag, FtpState)

                            Try
                                ' Both abort steps are wrapped, so a request that cannot be
                                ' aborted does not stop the loop.
                                FTPLvt.AbortAction = True
                                FTPLvt.Request.Abort()
                            Catch ex As Exception
                            End Try

                            Select Case FTPLvt.Request.Method
                                Case Net.WebRequestMethods.Ftp.UploadFile
                                    If KillAll = False Then
                                        If TransferIsKilled = False Then
                                            Select Case Message.Show(_Resources(30), _Resources(31), eIcon.Question, eButton.YesNoCancel, eButton.No, "")
                                                Case eButton.Yes
                                                    TransferIsKilled = True
                                                Case eButton.No, eButton.Cancel
                                                    KillAll = True
                                            End Select
                                        End If
                                    End If
                                    If KillAll = True Then
                                        If String.IsNullOrEmpty(FTPLvt.TemporaryFile) = False Then
                                            If IO.File.Exists(FTPLvt.TemporaryFile) = True Then
                                                Try
                                                    IO.File.Delete(FTPLvt.TemporaryFile)
                                                Catch ex As Exception
                                                    FTPLvt.DeleteFileByFailure = True
                                                    FTPLvt.AbortAction = True
                                                End Try
                                            End If
                                        End If
                                    ElseIf TransferIsKilled = True Then
                                        AbortWorkUnchanged(FTPLvt, False)
                                        NoFilesAreAborted = True
                                    End If
                                Case Net.WebRequestMethods.Ftp.DownloadFile
                            End Select

                            ' The state's ListItem and the row's Tag are cleared so the state and
                            ' the row no longer refer to each other after TransferKill.
                            FTPLvt.ListItem = Nothing

                            _FTP.TransferKill(FTPLvt)
                            LVIt.Tag = Nothing

                            FTPLvt = Nothing
                        Next
                    End If

                    If NoFilesAreAborted = True Then _INIWork.Save(False)

                    lvTransAction.Items.Clear()

                    ' ToArray takes a snapshot because controls are removed inside the loop. Only
                    ' the progress bars and speed labels created per transfer are removed and
                    ' disposed.
                    For Each c As Control In lvTransAction.Controls.Cast(Of Control)().ToArray()
                        If TypeOf c Is ProgressBar OrElse TypeOf c Is Label Then
                            lvTransAction.Controls.Remove(c)
                            c.Dispose()
                        End If
                    Next

                    _FTP = Nothing

                    Try
                        Me.tscAbortWorks.Visible = False
                        Me.tscAbortWorks.BeginUpdate()
                        Me.tscAbortWorks.Items.Clear()
                    Finally
                        Me.tscAbortWorks.EndUpdate()
                    End Try
                    Try
                        ' Every live thread in _ThreadPool is aborted, and the list is then
                        ' emptied. Exceptions from this cleanup are ignored so the disconnect can
                        ' finish.
                        For Each thrd In _ThreadPool
                            Try
                                If thrd.IsAlive = True Then thrd.Abort()
                            Catch ex As System.Threading.ThreadAbortException

                            End Try
                        Next
                        _ThreadPool.Clear()
                        _ThreadPool.TrimExcess()
                    Catch ex As Exception

                    End Try
                End If
            End With
        Finally
            ' The Finally resumes layout of both views even when connecting or disconnecting
            ' throws.
            Me.tvFTP.ResumeLayout()
            Me.lvFTP.ResumeLayout()
        End Try
    End Sub
#End Region

#Region "Statuskontrolle"
    Private Sub tsbAllActionContinue_Click(sender As Object, e As EventArgs) Handles tsbAllActionContinue.Click
        ' The three toolbar buttons only forward to the matching transfer menu items, so each
        ' action has one implementation.
        tsmTransferContinue.PerformClick()
    End Sub

    Private Sub tsbAllActionPause_Click(sender As Object, e As EventArgs) Handles tsbAllActionPause.Click
        tsmTransferPause.PerformClick()
    End Sub

    Private Sub tsbAllActionStop_Click(sender As Object, e As EventArgs) Handles tsbAllActionStop.Click
        tsmTransferStop.PerformClick()
    End Sub
#End Region

#Region "tvFTP-Ereignisse"
    Private Sub tvFTP_KeyDown(sender As Object, e As KeyEventArgs) Handles tvFTP.KeyDown
        Dim connode As TreeNode
        Select Case e.KeyData
            Case Keys.F2
                connode = tvFTP.SelectedNode
                ' The root node, which stands for the server itself, can be neither renamed with
                ' F2 nor deleted.
                If connode Is tvFTP.Nodes(0) Then Exit Select
                If connode IsNot Nothing Then connode.BeginEdit()
            Case Keys.Delete
                Dim connode2 As TreeNode = tvFTP.SelectedNode
                If connode2 Is tvFTP.Nodes(0) Then Exit Select
                ' Removing the root name's length from FullPath leaves the server-relative folder
                ' path, starting with the tree's path separator, which is what FolderDelete
                ' receives.
                If connode2 IsNot Nothing Then FolderDelete(connode2.FullPath.Substring(tvFTP.Nodes(0).Name.Length))
        End Select
    End Sub

    Private Sub tvFTP_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvFTP.AfterSelect
        If e.Node Is Nothing Then
            staPath.Text = String.Empty
        Else
            ' The listing is not reloaded while a tree drag is in progress. FullPath throws
            ' InvalidOperationException for a node not attached to a tree, and that case leaves
            ' the path text unchanged.
            If _bDragDropTreeView = False Then DirectoryRead()
            Try
                staPath.Text = e.Node.FullPath
            Catch ex As InvalidOperationException

            End Try
        End If

        PreviewInfoErase()
        StatusDataDisplay()
    End Sub

    Private Sub tvFTP_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles tvFTP.BeforeExpand
        ' Before a node expands, EmptyTreeNode is called for each of its direct children.
        For Each Node As TreeNode In e.Node.Nodes
            EmptyTreeNode(Node)
        Next
    End Sub

    <System.Diagnostics.DebuggerStepThrough>
    Private Sub tvFTP_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles tvFTP.DrawNode
        ' Owner drawing is skipped for nodes with empty bounds.
        If e.Node.Bounds.Size.IsEmpty = True Then Exit Sub
        Dim CurTreeView As System.Windows.Forms.TreeView = CType(sender, System.Windows.Forms.TreeView)

        ' Selected or focused nodes, and the node remembered as the drag target, are drawn with
        ' highlight colors. Other nodes get a plain background fill unless the mouse is over them.
        If ((e.State And TreeNodeStates.Selected) <> 0) OrElse _
            ((e.State And TreeNodeStates.Focused) <> 0) OrElse _
            (e.Node Is _DragDropTreeViewSelectedBefore) Then

            e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
            TextRenderer.DrawText(e.Graphics, e.Node.Text, CurTreeView.Font, e.Bounds, SystemColors.HighlightText, _TextFormatFlags)
        Else
            If Not (e.State And TreeNodeStates.Hot) > 0 Then
                Using backBrush As New SolidBrush(CurTreeView.BackColor)
                    e.Graphics.FillRectangle(backBrush, e.Bounds)
                    TextRenderer.DrawText(e.Graphics, e.Node.Text, CurTreeView.Font, e.Bounds, SystemColors.WindowText, _TextFormatFlags)
                End Using
            Else
                If Not (e.State And TreeNodeStates.Selected) > 0 Then
                    TextRenderer.DrawText(e.Graphics, e.Node.Text, CurTreeView.Font, e.Bounds, Color.Black, _TextFormatFlags)
                Else
                    TextRenderer.DrawText(e.Graphics, e.Node.Text, CurTreeView.Font, e.Bounds, SystemColors.HighlightText, _TextFormatFlags)
                End If
                ' The hot outline shrinks the rectangle by one pixel because DrawRectangle draws
                ' its right and bottom edges one pixel beyond the width and height it is given.
                Dim r As Rectangle = e.Bounds
                r.Width -= 1 : r.Height -= 1
                e.Graphics.DrawRectangle(Pens.Silver, r)
            End If
        End If
        CurTreeView = Nothing
    End Sub
#End Region

#Region "Drag&Drop"
    Private Sub tvFTP_MouseDown(sender As Object, e As MouseEventArgs) Handles tvFTP.MouseDown
        ' A drag can only start while connected, since AllowDrop is true only then, and only when
        ' the press falls inside the bounds of the selected node.
        If tvFTP.AllowDrop = True Then
            ' Merke den Knoten am Startpunkt des Ziehens.
            Dim cdtv As TreeNode = tvFTP.SelectedNode

            ' Überprüfe, ob sich der Mauszeiger in dem Knoten befindet.
            If cdtv IsNot Nothing AndAlso cdtv.Bounds.Contains(e.Location) = True Then
                ' Merke, wo der Knoten gezogen wird.
                _dragBoxFromMouseDown = RenraRia.Dialog.Routinen.DragDrop.GetDragBoxFromMouseDown(CType(sender, System.Windows.Forms.TreeView), e)

                ' Merke den gezogenen Knoten
                _DragNode_tvFTP = cdtv
            End If
        End If
    End Sub

    Private Sub tvFTP_MouseUp(sender As Object, e As MouseEventArgs) Handles tvFTP.MouseUp
        ' Clearing the drag box on mouse up keeps a later mouse move from starting a drag from an
        ' old press.
        _dragBoxFromMouseDown = Rectangle.Empty
    End Sub
#End Region

End Class
#End Region
