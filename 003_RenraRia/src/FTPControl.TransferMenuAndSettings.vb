Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports RenraRia
Imports RenraRia.FTP

Partial Public Class FTPControl
    Inherits UserControl
    Implements Localization.ILocalizationResource
    Implements DragAndDrop.DragAndDropInterface
    Implements Initialization.Initable

    ''' <summary>
    ''' All transfers are stopped before the session is checked. The pause and DoEvents give pending
    ''' UI messages a chance to run before the rows' controls are disposed.
    ''' </summary>
    Private Sub _tsmTransferStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmTransferStop.Click
        TransferAll_ActionStop()

        If _FTP Is Nothing Then Return

        _FTP.AllActionsAbort()
        Thread.Sleep(500)
        Application.DoEvents()
        Try
            With lvTransAction
                .SuspendLayout()
                For Each item As ListViewItem In .Items
                    Dim fs As FtpState = TryCast(item.Tag, FtpState)
                    If fs Is Nothing Then Continue For
                    With fs
                        Dim pb As ProgressBar = .ProgressBar
                        Dim sl As Label = .SpeedLabel
                        item.Tag = Nothing
                        If pb IsNot Nothing Then
                            lvTransAction.Controls.Remove(pb)
                            pb.Dispose()
                            pb = Nothing
                        End If
                        If sl IsNot Nothing Then
                            ' The speed label's last text is copied into subitem 5 before the
                            ' label is disposed.
                            item.SubItems(5).Text = sl.Text
                            lvTransAction.Controls.Remove(sl)
                            sl.Dispose()
                            sl = Nothing
                        End If
                        fs.ListItem = Nothing
                    End With
                Next
            End With
        Finally
            lvTransAction.ResumeLayout()
        End Try
        ' After the rows are cleared, the toolbar is disabled and the session is told to continue,
        ' so it can accept new transfers.
        lvTransAction.Items.Clear()
        ToolStripSetEnabled(False)
        _FTP.AllActionsContinue()
    End Sub

    Private Sub _tsmTransferDeleteItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmTransferDeleteItem.Click
        Dim DeleteCount As Integer = lvTransAction.SelectedIndices.Count

        If DeleteCount = 0 Then Return

        ' Transfers are paused while rows are removed, and the Finally continues them again even
        ' if Cancel is chosen.
        tsmTransferPause.PerformClick()

        Try
            Dim yesAll As Boolean
            Dim list As Windows.Forms.ListView.SelectedIndexCollection = lvTransAction.SelectedIndices
            With lvTransAction
                .SuspendLayout()

                yesAll = False
                ' The selected indices are walked from last to first, so removing a row does not
                ' shift the indices of rows not yet handled.
                For idx As Integer = list.Count - 1 To 0 Step -1
                    Dim Item As ListViewItem = .Items(list(idx))
                    Dim fs As FtpState = TryCast(Item.Tag, FtpState)
                    If fs IsNot Nothing Then
                        _FTP.TransferKill(fs)
                        With fs
                            Dim pb As ProgressBar
                            Dim sl As Label

                            ' A progress value above zero means the transfer has started. It is
                            ' flagged to abort and given 100 ms before the prompt.
                            If .ProgressBar.Value > 0 Then
                                Try
                                    .AbortAction = True
                                    Thread.Sleep(100)
                                Catch ex As Exception
                                    AppFunctions.ProtokollAppendText(StringCodec.Decode("") & ex.Message)
                                End Try
                            End If

                            ' Yes and All delete through DeleteFtpAction, and All skips the prompt
                            ' for every later row. No only deletes the temporary file, marking the
                            ' state when that fails, and resets the transferred byte count. Cancel
                            ' clears the abort flag and leaves the loop, and the rows already
                            ' removed stay removed.
                            If Not yesAll Then
                                Select Case MessageBox.Message.Show(
                                String.Format(_Resources(43), StringCodec.Decode(""), .FileName), .Request.RequestUri.AbsoluteUri,
                                MessageBox.eIcon.Question, MessageBox.eButton.YesNoAllCancel, MessageBox.eButton.Yes, _Resources(44))
                                    Case MessageBox.eButton.Yes
                                        DeleteFtpAction(fs, True)
                                    Case MessageBox.eButton.All
                                        DeleteFtpAction(fs, True)
                                        yesAll = True
                                    Case MessageBox.eButton.No
                                        If File.Exists(fs.TemporaryFile) Then
                                            Try
                                                File.Delete(fs.TemporaryFile)
                                            Catch ex As IOException
                                                fs.DeleteFileByFailure = True
                                            End Try
                                        End If
                                        fs.TransferedBytes = 0
                                    Case MessageBox.eButton.Cancel
                                        .AbortAction = False
                                        Return
                                End Select
                            Else
                                DeleteFtpAction(fs, True)
                            End If

                            pb = .ProgressBar
                            sl = .SpeedLabel
                            Item.Tag = Nothing
                            If pb IsNot Nothing Then
                                lvTransAction.Controls.Remove(pb)
                                pb.Dispose()
                                pb = Nothing
                            End If
                            If sl IsNot Nothing Then
                                Item.SubItems(5).Text = sl.Text
                                lvTransAction.Controls.Remove(sl)
                                sl.Dispose()
                                sl = Nothing
                            End If
                            fs.ListItem = Nothing
                        End With
                    End If
                    Item.Remove()
                Next
            End With
        Finally
            lvTransAction.ResumeLayout()
            ' The toolbar is disabled once the list is empty.
            If lvTransAction.Items.Count = 0 Then ToolStripSetEnabled(False)
            tsmTransferContinue.PerformClick()
        End Try

    End Sub
#Region "MenuEvents"
    Private Sub _tsmFTP_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles tsmFTP.DropDownOpening
        Try
            ' The upload caption shows the selected folder's server-relative path with leading
            ' slashes trimmed. If there is no node or no selection an exception is thrown, and the
            ' Catch shows the disabled caption instead.
            tsmFTPUpLoad.Text = _Resources(45) & StringCodec.Decode("") & tvFTP.SelectedNode.FullPath.Substring(tvFTP.Nodes(0).Name.Length).TrimStart(New Char() {"/"c})
            tsmFTPUpLoad.Enabled = True
        Catch
            tsmFTPUpLoad.Text = _Resources(46)
            tsmFTPUpLoad.Enabled = False
        End Try
    End Sub
    Private Sub _tsmFTP_Paint(sender As Object, e As PaintEventArgs) Handles tsmFTP.Paint
        With DirectCast(sender, ToolStripMenuItem)
            ' While visible, the menu caption shows the connected server name, or the
            ' _Resources(47) text and a disabled state when there is no session.
            If .Visible Then
                Dim currentFtp As RenraRia.FTP = _FTP
                If currentFtp Is Nothing Then
                    .Enabled = False
                    .Text = _Resources(47)
                Else
                    .Enabled = True
                    .Text = _FTP.Server
                End If
            End If
        End With
    End Sub

    Private Sub _FTPMenuItem_OwnerChanged(sender As Object, e As EventArgs) Handles FTPMenuItem.OwnerChanged
        ' The item shows text only when it sits on a MenuStrip and image plus text in any other
        ' owner. Paint applies the same rule again in case the owner changed without this event.
        If TypeOf FTPMenuItem.GetCurrentParent Is MenuStrip Then
            FTPMenuItem.DisplayStyle = ToolStripItemDisplayStyle.Text
        Else
            FTPMenuItem.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        End If
    End Sub
    Private Sub _FTPMenuItem_Paint(sender As Object, e As PaintEventArgs) Handles FTPMenuItem.Paint
        If TypeOf FTPMenuItem.GetCurrentParent Is MenuStrip Then
            FTPMenuItem.DisplayStyle = ToolStripItemDisplayStyle.Text
        Else
            FTPMenuItem.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        End If
    End Sub
    Private Sub _FTPMenuItem_DropDownOpening(sender As Object, e As EventArgs) Handles FTPMenuItem.DropDownOpening
        ' FFirstIndex and FLastIndex bound a range of dropdown items found by key, and the range
        ' is switched as a group. IndexOfKey returns -1 for a missing key.
        Me.Select()
        Dim FFirstIndex As Integer = FTPMenuItem.DropDownItems.IndexOfKey(StringCodec.Decode(""))
        Dim FLastIndex As Integer = FTPMenuItem.DropDownItems.IndexOfKey(StringCodec.Decode(""))

        tsmFTPConnectWith.DropDownItems.Clear()
        Dim currentFtp As RenraRia.FTP = _FTP
        ' While disconnected, only item 0 is enabled in the range, and the connect-with submenu is
        ' rebuilt from the non-empty profile names with each item's Name set to its profile. The
        ' method then returns before the selection checks below.
        If currentFtp Is Nothing Then
            FTPMenuItem.DropDownItems(0).Enabled = True
            For i As Integer = FFirstIndex To FLastIndex
                FTPMenuItem.DropDownItems(i).Enabled = False
            Next

            With tsmFTPConnectWith.DropDownItems()
                For Each Item In tscProfileList.Items
                    If String.IsNullOrEmpty(TryCast(Item, String)) Then Continue For
                    With .Add(CStr(Item), Nothing, AddressOf _tsmFTPConnectWith_Click)
                        .Name = CStr(Item)
                    End With
                Next
            End With
            Return
        Else
            ' While connected, item 0 is disabled, item 1 is enabled, and the items after the
            ' first index follow the control's Visible state.
            FTPMenuItem.DropDownItems(0).Enabled = False
            FTPMenuItem.DropDownItems(1).Enabled = True

            For i As Integer = FFirstIndex + 1 To FLastIndex
                If Visible Then
                    FTPMenuItem.DropDownItems(i).Enabled = True
                Else
                    FTPMenuItem.DropDownItems(i).Enabled = False
                End If
            Next
        End If

        ' The selection checks only ever disable items: folder actions for the root node, every
        ' file action when no file is selected, and rename when more than one file is selected.
        If tvFTP.SelectedNode Is tvFTP.Nodes(0) Then
            tsmFTPFolderDelete.Enabled = False
            tsmFTPFolderRename.Enabled = False
        End If

        If lvFTP.SelectedIndices.Count = 0 Then
            tsmFTPFilesDelete.Enabled = False
            tsmFTPFilesRename.Enabled = False
            tsmFTPFilesDownload.Enabled = False
        ElseIf lvFTP.SelectedIndices.Count <> 1 Then
            tsmFTPFilesRename.Enabled = False
        End If
    End Sub
    Private Sub _tsmFTPConnectWith_Click(sender As Object, e As EventArgs)
        With DirectCast(sender, ToolStripMenuItem)
            ' Setting SelectedItem raises SelectedIndexChanged, which fills server, user, password
            ' and SSL from the profile before the connect click.
            tscProfileList.SelectedItem = .Name
            tsbConnect.PerformClick()
        End With
    End Sub
    Private Sub _tsmFTPDisconnect_Click(sender As Object, e As EventArgs) Handles tsmFTPDisconnect.Click
        Dim currentFtp As RenraRia.FTP = _FTP
        If currentFtp IsNot Nothing Then
            ' The connect button is enabled first because PerformClick has no effect on a disabled
            ' item.
            tsbConnect.Enabled = True
            tsbConnect.PerformClick()
        End If
    End Sub
    Public Sub MenuInit()
        ' The FTP menu is placed in the form's main menu before the first item whose name contains
        ' one of three markers. When none matches, the position stays -1 and the menu is added at
        ' the end.
        Dim Menu As MenuStrip = FindForm.MainMenuStrip
        Dim HilfeEntferntPos As Integer
        Const HilfeIndex As Integer = -1

        Menu.SuspendLayout()
        HilfeEntferntPos = -1
        For I As Integer = 0 To Menu.Items.Count - 1
            If Menu.Items(I).Name.Contains(StringCodec.Decode("")) Then
                HilfeEntferntPos = I
                Exit For
            ElseIf Menu.Items(I).Name.Contains(StringCodec.Decode("MŭɯͤѤ")) Then
                HilfeEntferntPos = I
                Exit For
            ElseIf Menu.Items(I).Name.Contains(StringCodec.Decode("")) Then
                HilfeEntferntPos = I
                Exit For
            End If
        Next

        If HilfeEntferntPos = HilfeIndex Then HilfeEntferntPos = Menu.Items.Count

        FTPMenuItem.DisplayStyle = ToolStripItemDisplayStyle.Text
        Menu.Items.Insert(HilfeEntferntPos, FTPMenuItem)
        Menu.Refresh()
        Menu.ResumeLayout()
    End Sub
#End Region
#Region "DragAndDrop"
    Private Function VParamDropTestType(Type As String) As Boolean Implements DragAndDrop.DragAndDropInterface.DropTestType
        ' A drop type is accepted when its uppercase form equals the control's decoded drop type
        ' constant.
        Return Type.ToUpper = StringCodec.Decode("")
    End Function
    Private ReadOnly Property VParamDropType As String Implements DragAndDrop.DragAndDropInterface.DropType
        Get
            Return StringCodec.Decode("")
        End Get
    End Property
    ''' <summary>
    ''' A drop is rejected when the data cannot be parsed, when its version is newer than
    ''' DropVersion (1), or when there is no local target. It is accepted only when the profile and
    ''' server match the current session, and then its items are downloaded to DirectData.
    ''' </summary>
    Private Function VParamDropUseData(Data As String, DirectData As String) As DragDropEffects Implements DragAndDrop.DragAndDropInterface.DropUseData
        Dim fd As New RenraRia.FTP.FTPData(Data)

        If Not fd.Ready Then Return DragDropEffects.None
        If fd.Version > DirectCast(Me, DragAndDrop.DragAndDropInterface).DropVersion Then Return DragDropEffects.None
        If String.IsNullOrEmpty(DirectData) Then Return DragDropEffects.None

        If fd.Profil = tscProfileList.SelectedItem.ToString AndAlso _FTP IsNot Nothing AndAlso fd.Server = _FTP.Server Then
            DownLoadFiles(DirectData, DirectCast(fd.ToArray(Nothing), RenraRia.FTP.FTPItem()))
            fd.Clear()
            fd = Nothing
            Return DragDropEffects.All
        End If

        Return DragDropEffects.None
    End Function
    Private ReadOnly Property VParamDropVersion As Integer Implements DragAndDrop.DragAndDropInterface.DropVersion
        Get
            Return 1
        End Get
    End Property
    Public Function DropTestData(Data As String, AddFolders As Boolean, AddFiles As Boolean, Optional ExtensionFilter() As String = Nothing) As Boolean Implements DragAndDrop.DragAndDropInterface.DropTestData
        Dim fd As New RenraRia.FTP.FTPData(Data)
        Dim Extensions As String = StringCodec.Decode("")

        If fd.Ready Then
            Dim files() As RenraRia.FTP.FTPItem = DirectCast(fd.ToArray, RenraRia.FTP.FTPItem())

            ' With a filter, the extensions are joined into one string, and each file's extension,
            ' with the same suffix added, is searched in it ignoring case.
            If ExtensionFilter IsNot Nothing AndAlso ExtensionFilter.Length > 0 Then Extensions = String.Join(StringCodec.Decode(""), ExtensionFilter) & StringCodec.Decode("")

            ' Returns True at the first folder when folders are allowed, or at the first allowed
            ' file that passes the filter. Otherwise the function ends without Return and yields
            ' the Boolean default False.
            For Each item As RenraRia.FTP.FTPItem In files
                Select Case item.Type
                    Case RenraRia.FTP.FTPFileSystemType.Folder
                        If AddFolders Then Return True
                    Case RenraRia.FTP.FTPFileSystemType.File
                        If AddFiles AndAlso (ExtensionFilter Is Nothing OrElse ExtensionFilter.Length = 0 OrElse _
                                Extensions.IndexOf(IO.Path.GetExtension(item.FullPath) & StringCodec.Decode(""), StringComparison.CurrentCultureIgnoreCase) > -1) _
                                Then
                            Return True
                        End If
                End Select
            Next
        End If
    End Function
#End Region
#Region "RenraRia.VariableCollection"
    ''' <summary>
    ''' Records the current column widths and splitter distance as the defaults that ResetProperties
    ''' restores. It must therefore run before any saved widths are loaded.
    ''' </summary>
    Private Sub _VariableCollectionAddProperties()
        _colDirectionWidth = colDirection.Width
        _colFileLocalWidth = colFileLocal.Width
        _colFTPAttribute_Width = colFTPAttribute.Width
        _colFTPFile_Width = colFTPFile.Width
        _colFTPGroup_Width = colFTPGroup.Width
        _colFTPLastModified_Width = colFTPLastModified.Width
        _colFTPSize_Width = colFTPSize.Width
        _colFTPType_Width = colFTPType.Width
        _colServer_Width = colServer.Width
        _colSize_Width = colSize.Width
        _colSpeed_Width = colSpeed.Width
        _colState_Width = colState.Width
        _colUser_Width = colUser.Width
        _SplitFTP_SplitterDistance = SplitFTP.SplitterDistance
    End Sub
#End Region
    Public Sub LoadProperties(section As INI.Section) Implements Initialization.Initable.LoadProperties
        ' Every key is prefixed with the control's Name, so several instances can share one
        ' section. An unknown profile name gives index -1, which clears the selection, while the
        ' text is still set to the stored name.
        Dim ftppr As String = section.KeyExt(Name & StringCodec.Decode(""), StringCodec.Decode(""))
        tscProfileList.SelectedIndex = tscProfileList.FindStringExact(ftppr)
        tscProfileList.Text = ftppr

        ' The download directory falls back to the user's Downloads folder. Each column keeps its
        ' current width when its key is missing.
        _DownLoadDirectory = section.KeyExt(Name & StringCodec.Decode(""), INI.FileBase.GetSpecialFolderPath(INI.FileBase.SpecialFolderNames.MyDownloads))
        colDirection.Width = section.KeyExt(Name & StringCodec.Decode(""), colDirection.Width)
        colFileLocal.Width = section.KeyExt(Name & StringCodec.Decode(""), colFileLocal.Width)
        colFTPAttribute.Width = section.KeyExt(Name & StringCodec.Decode(""), colFTPAttribute.Width)
        colFTPFile.Width = section.KeyExt(Name & StringCodec.Decode(""), colFTPFile.Width)
        colFTPGroup.Width = section.KeyExt(Name & StringCodec.Decode(""), colFTPGroup.Width)
        colFTPLastModified.Width = section.KeyExt(Name & StringCodec.Decode(""), colFTPLastModified.Width)
        colFTPSize.Width = section.KeyExt(Name & StringCodec.Decode(""), colFTPSize.Width)
        colFTPType.Width = section.KeyExt(Name & StringCodec.Decode(""), colFTPType.Width)
        colServer.Width = section.KeyExt(Name & StringCodec.Decode(""), colServer.Width)
        colSize.Width = section.KeyExt(Name & StringCodec.Decode(""), colSize.Width)
        colSpeed.Width = section.KeyExt(Name & StringCodec.Decode(""), colSpeed.Width)
        colState.Width = section.KeyExt(Name & StringCodec.Decode(""), colState.Width)
        colUser.Width = section.KeyExt(Name & StringCodec.Decode(""), colUser.Width)

        SplitFTP.LoadProperties(section)

        ' The abort-works controls start hidden and are shown only when a connection finds saved
        ' work.
        tsbAbortWorksDelete.Visible = False
        tsbAbortWorksNow.Visible = False
        tscAbortWorks.Visible = False
    End Sub

    Private ReadOnly Property _Name() As String
        Get
            Return Name
        End Get
    End Property
    Private Sub _Name_InitDefaults() Implements Initialization.Initable.InitDefaults
        SplitFTP.InitDefaults()
    End Sub
    Public Sub ResetProperties() Implements Initialization.Initable.ResetProperties
        ' Clears the profile text, resets the download directory to the Downloads folder, and
        ' restores the widths captured by _VariableCollectionAddProperties.
        tscProfileList.Text = StringCodec.Decode("")
        _DownLoadDirectory = INI.FileBase.GetSpecialFolderPath(INI.FileBase.SpecialFolderNames.MyDownloads)
        colDirection.Width = _colDirectionWidth
        colFileLocal.Width = _colFileLocalWidth
        colFTPAttribute.Width = _colFTPAttribute_Width
        colFTPFile.Width = _colFTPFile_Width
        colFTPGroup.Width = _colFTPGroup_Width
        colFTPLastModified.Width = _colFTPLastModified_Width
        colFTPSize.Width = _colFTPSize_Width
        colFTPType.Width = _colFTPType_Width
        colServer.Width = _colServer_Width
        colSize.Width = _colSize_Width
        colSpeed.Width = _colSpeed_Width
        colState.Width = _colState_Width
        colUser.Width = _colUser_Width
        SplitFTP.ResetProperties()
    End Sub
    Public Sub SaveProperties(section As INI.Section) Implements Initialization.Initable.SaveProperties
        section.Key(Name & StringCodec.Decode("")) = tscProfileList.Text
        ' An empty download directory is not written, so the key keeps any value it already has.
        If Not String.IsNullOrEmpty(_DownLoadDirectory) Then section.Key(Name & StringCodec.Decode("")) = _DownLoadDirectory
        section.Key(Name & StringCodec.Decode("")) = colDirection.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colFileLocal.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colFTPAttribute.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colFTPFile.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colFTPGroup.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colFTPLastModified.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colFTPSize.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colFTPType.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colServer.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colSize.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colSpeed.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colState.Width.ToString
        section.Key(Name & StringCodec.Decode("")) = colUser.Width.ToString
        SplitFTP.SaveProperties(section)
    End Sub
End Class
