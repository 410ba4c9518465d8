Option Explicit On
Option Infer On

Imports System.Text
Imports RenraRia.Picture
Imports RenraRia.Localization
Imports RenraRia.File
Imports FileAttributes = System.IO.FileAttributes
Imports IOException = System.IO.IOException

Partial Public Class dlgFileProperties
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    ''' <summary>
    ''' Runs when the dialog loads and turns the paths in _Path into _Items, expanding each folder
    ''' recursively through AddFolder. It then gathers counts, total and on-disk sizes, distinct
    ''' folders, extension counts and shared attribute states. It fills the labels, the title, the
    ''' icon or thumbnail and the attribute checkboxes, whose Tag keeps each starting state.
    ''' CheckDirty compares the checkboxes and the file name text box with those baselines, builds
    ''' _AttributeChangeMask and toggles the Apply button. The Apply handler writes attributes to
    ''' every item and renames a single file, then resets the baselines. Opening the second tab
    ''' starts a DetailReader on its own thread to fill grdDetails.
    ''' </summary>
    Private Sub dlgFileProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If _Path Is Nothing OrElse _Path.Length = 0 Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Exit Sub
        End If

        For Index As Integer = 0 To _Path.GetUpperBound(0)
            Dim v As _ItemInfo

            ' A path whose _ItemInfo cannot be built is skipped, so the dialog shows only the
            ' readable entries.
            Try
                v = New _ItemInfo(_Path(Index))
            Catch : Continue For
            End Try
            ' AddFolder adds the folder itself plus every nested folder and file. Counts and sizes
            ' below therefore include the whole tree.
            If v.IsDirectory = True Then
                AddFolder(v)
            Else
                _Items.Add(v)
            End If
        Next Index

        ' If nothing could be read, the form stays open with its designer defaults.
        If _Items.Count = 0 Then Exit Sub

        _Path = Nothing

        Dim Files As Integer = 0
        Dim Dirs As Integer = 0
        Dim SizeOnDisk As Long = 0
        Dim TotalSize As Long = 0
        Dim Paths As New Hashtable
        Dim Path As String = vbNullString
        Dim Exts As New Hashtable
        Dim Types As New StringBuilder
        ' The first item's attributes seed each state. The loop below downgrades a state to
        ' Indeterminate as soon as any item differs. For example, with two read-only files and one
        ' writable file, ReadOnly ends as Indeterminate.
        With _Items(0)
            Me.SettedAttributes(0) = If(.Archive, CheckState.Checked, CheckState.Unchecked)
            Me.SettedAttributes(1) = If(.ReadOnly, CheckState.Checked, CheckState.Unchecked)
            Me.SettedAttributes(2) = If(.Hidden, CheckState.Checked, CheckState.Unchecked)
            Me.SettedAttributes(3) = If(.Indexed, CheckState.Checked, CheckState.Unchecked)
            Me.SettedAttributes(4) = If(.Compressed, CheckState.Checked, CheckState.Unchecked)
            Me.SettedAttributes(5) = If(.IsEncrypted, CheckState.Checked, CheckState.Unchecked)
        End With
        If _Items.Count = 1 Then
            ' The small shell icon becomes the form icon, and the fallback image, only when the
            ' single item is a file.
            Dim smallIcon As Icon = FileIcon.GetDefaultIcon(_Items(0).Info, ShellFileInfo.SHGetFileInfoConstants.SHGFI_ICON Or ShellFileInfo.SHGetFileInfoConstants.SHGFI_SMALLICON)
            If smallIcon IsNot Nothing AndAlso TypeOf _Items(0).Info Is FileInfo Then
                Me.Icon = smallIcon
                If Picture.TestFileType(_Items(0).Extension) = True Then
                    Dim img As Picture = New Picture(CType(_Items(0).Info, FileInfo), True)
                    ' The Do loop lets Continue Do retry with a Picture opened with False as its
                    ' second argument. Every other path reaches Exit Do after one pass.
                    Do
                        Dim bm As Bitmap = Nothing
                        ' Only image types ordered at or after JPEG in Picture.Type are asked for
                        ' a thumbnail. Other types go straight to the shell icon below.
                        If img IsNot Nothing AndAlso img.ImageType >= RenraRia.Picture.Type.JPEG Then
                            Try
                                bm = img.Thumbnail
                                If bm Is Nothing Then
                                    ' If there is no embedded thumbnail, one is generated at
                                    ' 64x64.
                                    bm = img.GetThumbnail(New Size(64, 64))
                                End If
                                ' The retry happens only for types ordered after RAW that produced
                                ' no bitmap.
                                If bm Is Nothing AndAlso img.ImageType > RenraRia.Picture.Type.RAW Then
                                    img.Dispose()
                                    img = New Picture(CType(_Items(0).Info, FileInfo), False)
                                    Continue Do
                                End If
                                If bm IsNot Nothing Then
                                    imgIcon.BackColor = SystemColors.AppWorkspace
                                    imgIcon.Size = New Size(64, 64)
                                    imgIcon.Image = Picture.FastResize(bm, New Size(64, 64))
                                End If
                            Finally
                                img.Dispose()
                            End Try
                        End If
                        ' If no thumbnail was obtained, the large shell icon is used, or the small
                        ' icon if the large one is unavailable.
                        If bm Is Nothing Then
                            Dim iconL As Icon = FileIcon.GetDefaultIcon(_Items(0).Info, ShellFileInfo.SHGetFileInfoConstants.SHGFI_ICON Or ShellFileInfo.SHGetFileInfoConstants.SHGFI_LARGEICON)
                            If iconL IsNot Nothing Then
                                imgIcon.Image = iconL.ToBitmap
                            Else : imgIcon.Image = smallIcon.ToBitmap
                            End If
                        End If
                        Exit Do
                    Loop
                Else
                    Dim iconL As Icon = FileIcon.GetDefaultIcon(_Items(0).Info, ShellFileInfo.SHGetFileInfoConstants.SHGFI_ICON Or ShellFileInfo.SHGetFileInfoConstants.SHGFI_LARGEICON)
                    If iconL IsNot Nothing Then
                        imgIcon.Image = iconL.ToBitmap
                    Else : imgIcon.Image = smallIcon.ToBitmap
                    End If
                End If
            End If
            ' "G" is the culture's general date pattern with long time.
            staFileChanged.Text = _Items(0).Info.LastWriteTime.ToString("G")
            staFileCreated.Text = _Items(0).Info.CreationTime.ToString("G")
            ' The last access time is read only through IOFileInfo's wrapped System.IO object. For
            ' other Info types the label keeps its designer text.
            If TypeOf _Items(0).Info Is IOFileInfo Then
                staFileLastAccess.Text = CType(_Items(0).Info, IOFileInfo).SystemIOFileInfo.LastAccessTime.ToString("G")
            End If
        Else
            ' With several items, per-file dates make no sense. Each date label pair is removed
            ' and disposed, and its table row is collapsed to height 0. The last two rows are also
            ' switched to Absolute sizing so the zero height takes effect.
            Dim r As Integer = tlpMisc.GetRow(staFileChanged)
            tlpMisc.Controls.Remove(staFileChanged)
            tlpMisc.Controls.Remove(labFileChanged)
            tlpMisc.RowStyles.Item(r).Height = 0
            r = tlpMisc.GetRow(staFileCreated)
            tlpMisc.Controls.Remove(staFileCreated)
            tlpMisc.Controls.Remove(labFileCreated)
            tlpMisc.RowStyles.Item(r).Height = 0
            r = tlpMisc.GetRow(staFileLastAccess)
            tlpMisc.Controls.Remove(staFileLastAccess)
            tlpMisc.Controls.Remove(labFileLastAccess)
            tlpMisc.RowStyles.Item(r).SizeType = SizeType.Absolute
            tlpMisc.RowStyles.Item(r).Height = 0
            r = tlpMisc.GetRow(labSep3)
            tlpMisc.Controls.Remove(labSep3)
            tlpMisc.RowStyles.Item(r).SizeType = SizeType.Absolute
            tlpMisc.RowStyles.Item(r).Height = 0
            staFileChanged.Dispose() : staFileCreated.Dispose() : staFileLastAccess.Dispose()
            labFileChanged.Dispose() : labFileCreated.Dispose() : labFileLastAccess.Dispose()
            labSep3.Dispose()
        End If

        For Index As Integer = 0 To _Items.Count - 1
            Dim Entry As _ItemInfo = _Items(Index)
            ' For a folder, the folder itself counts as the path. For a file, its parent directory
            ' does. Paths works as a set, so its Count is the number of distinct locations.
            If Entry.IsDirectory Then
                Dirs += 1 : Path = Entry.Info.FullName
            Else
                Files += 1 : Path = CType(Entry.Info, FileInfo).DirectoryName
                ' Hashtable values cannot be incremented in place, so the count is removed and
                ' added back plus one. For example, a.jpg, b.jpg and c.txt give .jpg → 2 and .txt
                ' → 1.
                If Exts.ContainsKey(Entry.Extension) Then
                    Dim B As Integer = CInt(Exts.Item(Entry.Extension)) + 1
                    Exts.Remove(Entry.Extension)
                    Exts.Add(Entry.Extension, B)
                Else
                    Exts.Add(_Items(Index).Extension, 1)
                End If
            End If
            TotalSize += Entry.Size : SizeOnDisk += Entry.SizeOnDrive
            If Paths.ContainsKey(Path) = False Then
                Paths.Add(Path, "")
            End If
            If Me.SettedAttributes(0) <> If(Entry.Archive, CheckState.Checked, CheckState.Unchecked) Then Me.SettedAttributes(0) = CheckState.Indeterminate
            If Me.SettedAttributes(1) <> If(Entry.ReadOnly, CheckState.Checked, CheckState.Unchecked) Then Me.SettedAttributes(1) = CheckState.Indeterminate
            If Me.SettedAttributes(2) <> If(Entry.Hidden, CheckState.Checked, CheckState.Unchecked) Then Me.SettedAttributes(2) = CheckState.Indeterminate
            If Me.SettedAttributes(3) <> If(Entry.Indexed, CheckState.Checked, CheckState.Unchecked) Then Me.SettedAttributes(3) = CheckState.Indeterminate
            If Me.SettedAttributes(4) <> If(Entry.Compressed, CheckState.Checked, CheckState.Unchecked) Then Me.SettedAttributes(4) = CheckState.Indeterminate
            If Me.SettedAttributes(5) <> If(Entry.IsEncrypted, CheckState.Checked, CheckState.Unchecked) Then Me.SettedAttributes(5) = CheckState.Indeterminate
            Types.Append("9ġ" & Entry.Info.DisplayName)
            Entry = Nothing
        Next Index

        Me.Text = _Resources(5) & Types.ToString(2, Types.Length - 2)
        chkArchive.CheckState = Me.SettedAttributes(0)
        chkReadOnly.CheckState = Me.SettedAttributes(1)
        chkHidden.CheckState = Me.SettedAttributes(2)
        chkIndexed.CheckState = Me.SettedAttributes(3)
        ' ThreeState is switched on only for mixed attributes. Otherwise the user can cycle only
        ' between checked and unchecked.
        If chkArchive.CheckState = CheckState.Indeterminate Then chkArchive.ThreeState = True
        If chkReadOnly.CheckState = CheckState.Indeterminate Then chkReadOnly.ThreeState = True
        If chkHidden.CheckState = CheckState.Indeterminate Then chkHidden.ThreeState = True
        If chkIndexed.CheckState = CheckState.Indeterminate Then chkIndexed.ThreeState = True
        ' Tag stores the starting state. CheckDirty and the Apply handler compare against it to
        ' find user changes.
        chkArchive.Tag = Me.SettedAttributes(0)
        chkReadOnly.Tag = Me.SettedAttributes(1)
        chkHidden.Tag = Me.SettedAttributes(2)
        chkIndexed.Tag = Me.SettedAttributes(3)

        ' A single item gets an editable name box in place of the selection summary, at column 1,
        ' row 0 of tlpMisc. Its Data sets the baseline that Dirty is measured against.
        If _Items.Count = 1 Then
            tlpMisc.Controls.Remove(staSelectionInfo)
            staSelectionInfo.Dispose()
            txtFileName = New WPTextBox With {.Anchor = AnchorStyles.Left Or AnchorStyles.Right}
            tlpMisc.Controls.Add(txtFileName, 1, 0)
            txtFileName.Data = _Items(0).Info.DisplayName
        Else
            ' _Resources(0) is formatted with the file count as {0} and the folder count as {1}.
            staSelectionInfo.Text = String.Format(_Resources(0), Files, Dirs)
        End If
        staSize.Text = RenraRia.File.FileSystemInfo.FormatBytes(TotalSize) & """ĩ" & TotalSize.ToString("5Ĩȳ̲б") & " bytes)"
        staDataSize.Text = RenraRia.File.FileSystemInfo.FormatBytes(SizeOnDisk) & """ĩ" & SizeOnDisk.ToString("5Ĩȳ̲б") & " bytes)"
        ' The full path is shown only if every item sits in the same folder.
        If Paths.Count = 1 Then
            staPath.Text = String.Format(_Resources(1), Path)
        Else
            staPath.Text = _Resources(2)
        End If
        Paths = Nothing


        Dim TypeList As New StringBuilder
        ' Keys and Values of one Hashtable enumerate in matching order, so walking both
        ' enumerators together pairs each extension with its count.
        Dim ExtKeys As IEnumerator = Exts.Keys.GetEnumerator
        Dim ExtCounts As IEnumerator = Exts.Values.GetEnumerator
        Dim Ext As String
        Dim ExtCount As Integer
        While ExtKeys.MoveNext = True
            If ExtCounts.MoveNext = False Then Exit While
            Ext = CStr(ExtKeys.Current)
            ExtCount = CInt(ExtCounts.Current)
            ' Picture file types and other types use different format strings, _Resources(3) and
            ' _Resources(4). Each gets the extension without its leading dot and its count.
            If Picture.TestFileType(Ext) = True Then
                TypeList.Append(String.Format("" & _Resources(3), Ext.TrimStart("."c), ExtCount))
            Else
                TypeList.Append(String.Format("" & _Resources(4), Ext.TrimStart("."c), ExtCount))
            End If
        End While
        ' The first two characters of the joined type list are dropped before it is shown.
        staType.Text = TypeList.ToString(2, TypeList.Length - 2)
        TypeList.Length = 0

        ' This is called once so that Apply starts disabled while nothing differs from the
        ' baselines.
        CheckDirty()
    End Sub

    ''' <summary>
    ''' Recursion is depth-first. Each folder is added before its subfolders, and its subfolders are
    ''' expanded before its own files are added.
    ''' </summary>
    Private Sub AddFolder(f As _ItemInfo)
        _Items.Add(f)
        Dim d As DirectoryInfo, fi As FileInfo
        For Each d In CType(f.Info, DirectoryInfo).GetDirectories
            AddFolder(New _ItemInfo(d))
        Next d
        For Each fi In CType(f.Info, DirectoryInfo).GetFiles
            _Items.Add(New _ItemInfo(fi))
        Next fi
    End Sub

    Private Sub chkArchive_CheckStateChanged(sender As Object, e As EventArgs) Handles chkArchive.CheckStateChanged, chkReadOnly.CheckStateChanged, chkHidden.CheckStateChanged, chkIndexed.CheckStateChanged
        CheckDirty()
    End Sub

    ''' <summary>
    ''' Each checkbox whose state differs from its Tag adds one bit to _AttributeChangeMask. The
    ''' Indexed box maps to NotContentIndexed. The mask is rebuilt from zero on every call.
    ''' </summary>
    Private Sub CheckDirty()
        Dim hasChanged As Boolean = False
        _AttributeChangeMask = 0
        If chkArchive.CheckState.Equals(chkArchive.Tag) = False Then
            hasChanged = True
            _AttributeChangeMask = FileAttributes.Archive
        End If
        If chkReadOnly.CheckState.Equals(chkReadOnly.Tag) = False Then
            hasChanged = True
            _AttributeChangeMask = _AttributeChangeMask Or FileAttributes.ReadOnly
        End If
        If chkHidden.CheckState.Equals(chkHidden.Tag) = False Then
            hasChanged = True
            _AttributeChangeMask = _AttributeChangeMask Or FileAttributes.Hidden
        End If
        If chkIndexed.CheckState.Equals(chkIndexed.Tag) = False Then
            hasChanged = True
            _AttributeChangeMask = _AttributeChangeMask Or FileAttributes.NotContentIndexed
        End If
        If txtFileName IsNot Nothing AndAlso txtFileName.Dirty = True Then
            ' If the typed name equals the original name (ordinal comparison), the name box's
            ' baseline is reset so it is no longer Dirty, and hasChanged is cleared.
            If _Items(0).Info.DisplayName.Equals(txtFileName.Text, StringComparison.Ordinal) = True Then
                txtFileName.Data = txtFileName.Text
                hasChanged = False
            Else
                hasChanged = True
            End If
        End If
        _Dirty = hasChanged

        ' The Apply button is enabled only while something differs from the baselines.
        If _Dirty = True AndAlso btnApply.Enabled = False Then
            btnApply.Enabled = True
        ElseIf _Dirty = False AndAlso btnApply.Enabled = True Then
            btnApply.Enabled = False
        End If
    End Sub

    Private Sub chkArchive_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        ' newAttributes has a bit set for each changed attribute that is now on. Indexed is
        ' inverted: unchecking it sets NotContentIndexed. For example, Hidden going from
        ' Indeterminate to Checked gives mask Hidden and value Hidden.
        Dim newAttributes As FileAttributes = 0
        If chkArchive.CheckState.Equals(chkArchive.Tag) = False AndAlso chkArchive.CheckState = CheckState.Checked Then newAttributes = FileAttributes.Archive
        If chkReadOnly.CheckState.Equals(chkReadOnly.Tag) = False AndAlso chkReadOnly.CheckState = CheckState.Checked Then newAttributes = newAttributes Or FileAttributes.ReadOnly
        If chkHidden.CheckState.Equals(chkHidden.Tag) = False AndAlso chkHidden.CheckState = CheckState.Checked Then newAttributes = newAttributes Or FileAttributes.Hidden
        If chkIndexed.CheckState.Equals(chkIndexed.Tag) = False AndAlso chkIndexed.CheckState = CheckState.Unchecked Then newAttributes = newAttributes Or FileAttributes.NotContentIndexed

        For Index As Integer = 0 To _Items.Count - 1
            Dim f As _ItemInfo = _Items(Index)
            ' The mask from CheckDirty tells WriteAttributes which bits changed, and newAttributes
            ' gives their target values. Both are applied to every item, including the contents of
            ' expanded folders.
            f.WriteAttributes(_AttributeChangeMask, newAttributes)
            f = Nothing
        Next Index
        ' The current states become the new baselines, so the next CheckDirty sees no attribute
        ' change.
        chkArchive.Tag = chkArchive.CheckState : chkReadOnly.Tag = chkReadOnly.CheckState : chkHidden.Tag = chkHidden.CheckState : chkIndexed.Tag = chkIndexed.CheckState
        If txtFileName IsNot Nothing AndAlso txtFileName.Dirty = True Then
            Dim f As _ItemInfo = _Items(0)
            Try
                Dim fs As FileInfo = CType(f.Info, FileInfo)
                ' The new name is combined with the file's current directory. The file is moved
                ' only if the resulting full path actually differs.
                Dim newPath As String = fs.CombinePath(fs.DirectoryName, txtFileName.Text)
                If f.Info.FullName.Equals(newPath, StringComparison.Ordinal) = False Then
                    fs.MoveTo(fs.Clone(newPath))
                    ' After the move, the cached name is updated and the text box baseline is
                    ' reset, so the name no longer counts as dirty.
                    fs.UpdateFileName(newPath)
                    txtFileName.Data = txtFileName.Text
                End If
            Catch ex As IOException
                ' On an IOException, _Resources(10) is formatted with a newline, the old name and
                ' the new name, and the system message is appended.
                RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(10), Environment.NewLine, f.Info.DisplayName, txtFileName.Text) & Environment.NewLine & Environment.NewLine & ex.Message, Me.Text, RenraRia.MessageBox.eIcon.Exclamation)
            End Try
            f = Nothing
        End If

        ' Apply is re-evaluated, so it is disabled again once everything has been applied.
        CheckDirty()
    End Sub

    Private Sub tabMain_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl.SelectedIndexChanged
        ' The Static flag survives between calls. The details grid is therefore loaded at most
        ' once per dialog instance, the first time tab index 1 is selected.
        Static LoadingGrid As Boolean = False
        Select Case DirectCast(sender, AlleTro).SelectedIndex
            Case 1
                If LoadingGrid = True Then Exit Sub
                LoadingGrid = True
                ' FillDetailGrid clears UseWaitCursor on its _Form in its Finally block.
                Me.UseWaitCursor = True
                Dim o As New DetailReader(Me, grdDetails, _Items)
                Dim thrd As New System.Threading.Thread(AddressOf o.Start)
                ' The worker thread uses the application culture so its number and date formatting
                ' matches the dialog's.
                thrd.CurrentCulture = My.Application.Culture
                thrd.Priority = System.Threading.ThreadPriority.AboveNormal
                thrd.Start()
        End Select
    End Sub

    ''' <summary>
    ''' Column widths change when the form is resized, so wrapped cell text needs new row heights.
    ''' This uses the same AllCells measure as FillDetailGrid.
    ''' </summary>
    Private Sub dlgFileProperties_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Try
            grdDetails.SuspendLayout()
            For Index As Integer = 0 To grdDetails.RowCount - 1
                With grdDetails.Rows.Item(Index)
                    .Height = .GetPreferredHeight(Index, DataGridViewAutoSizeRowMode.AllCells, False)
                End With
            Next Index
        Finally
            grdDetails.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' This handles KeyUp. Ctrl+Shift+U upper-cases and Ctrl+U lower-cases the selected text, or
    ''' the whole name when nothing is selected. The selection is then restored.
    ''' </summary>
    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFileName.KeyUp
        Select Case e.KeyData
            Case Keys.Control Or Keys.Shift Or Keys.U
                Dim curPoz As Integer = txtFileName.SelectionStart, curSize As Integer = txtFileName.SelectionLength
                If txtFileName.SelectionLength > 0 Then
                    txtFileName.SelectedText = txtFileName.SelectedText.ToUpper
                Else : txtFileName.Text = txtFileName.Text.ToUpper
                End If
                txtFileName.SelectionStart = curPoz : txtFileName.SelectionLength = curSize
            Case Keys.Control Or Keys.U
                Dim curPoz As Integer = txtFileName.SelectionStart, curSize As Integer = txtFileName.SelectionLength
                If txtFileName.SelectionLength > 0 Then
                    txtFileName.SelectedText = txtFileName.SelectedText.ToLower
                Else : txtFileName.Text = txtFileName.Text.ToLower
                End If
                txtFileName.SelectionStart = curPoz : txtFileName.SelectionLength = curSize
        End Select
    End Sub

    ''' <summary>
    ''' Every edit of the name re-runs CheckDirty, so Apply follows the typed text.
    ''' </summary>
    Private Sub txtFileName_ValueChanged(control As Control) Handles txtFileName.ValueChanged
        CheckDirty()
    End Sub
End Class
