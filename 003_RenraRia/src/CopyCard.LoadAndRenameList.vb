Option Explicit On

Imports System.IO
Imports RenraRia.Initialization
Imports RenraRia.MessageBox
Imports RenraRia.Localization
Imports ZIP = ZLibNet
Imports RenraRia.Classes.ExtensionMethods
Imports INI
Imports System.Text

Partial Public Class CopyCard
    Inherits Form
    Implements ILocalizationResource

#Region "Deklarationen"


#End Region

    ''' <summary>
    ''' Builds the form's state from the settings file in a fixed order. The settings section,
    ''' exclude list, batch list, option checkboxes, IPTC charsets and rename list come first. Then
    ''' the controls are registered and _WinInit.Load runs before LoadCards, because LoadCards reads
    ''' _ExcludePaths and txtSourcePathDCF.Text.
    ''' </summary>
    Private Sub CopyCard_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()
        _DelegateStatus = AddressOf UpdateStatus

        Me._WinInit = New InitClasses(Me, AppFunctions.PropertyFile(), Me.Name, Nothing)
        _INI = AppFunctions.PropertyFile()

        ' Creates the section if it is missing, so every later _Section.KeyExt read has a section
        ' to fall back on.
        If Not (_INI.SectionExists(My.Resources.IniSecCopyCard) = True) _
            Then _INI.SectionAdd(My.Resources.IniSecCopyCard, True)

        _Section = _INI.Item(My.Resources.IniSecCopyCard, True)
        Dim Favorites() As INI.Key = _Section.KeyFind(My.Resources.IniKeyFavorit, False)
        Me.cmbYear.Sorted = True
        For Each Key As INI.Key In Favorites
            ' Only favourite keys whose name starts with the batch section text (IndexOf equals 0)
            ' are listed. Replace removes every occurrence of that text, not only the prefix.
            ' cmbYear is sorted, so the list follows text order rather than file order.
            Dim li As Integer = Key.Name.IndexOf(My.Resources.IniSecBatch)
            If li = 0 _
                Then Me.cmbYear.Items.Add(Key.Name.Replace(My.Resources.IniSecBatch, ""))

        Next
        ' Stored as one upper-case string wrapped in PathSeparator, with tabs, spaces, "]" and ";"
        ' removed. LoadCards can then test a drive letter with a single Contains. A stored "e"
        ' matches drive "E:\", which LoadCards trims to "E".
        _ExcludePaths = My.Resources.PathSeparator _
            & _Section.KeyExt(My.Resources.IniKeyExcludePaths, String.Empty).Trim(ControlChars.Tab, " "c).ToUpper().Replace("]", "").Replace(";", "") & My.Resources.PathSeparator

        Dim LinkPath As String = AppFunctions.PropertyPath()
        ' die Arbeitslisten der Stapelverarbeitung (dieselbe Datei wie Batch.View)
        Dim FileName As String = "Batch.ini"
        Dim LinkName As String = "Batch.ini.lnk"
        Dim Result As String
        ' Follows shortcut files. If a link with this name exists in LinkPath, its target folder
        ' becomes the new LinkPath and the name becomes "]" plus the target's file name, and the
        ' loop checks again there. A link whose target folder is missing, or the absence of a
        ' link, ends the loop with the current LinkPath and FileName.
        Do
            If System.IO.File.Exists(LinkPath & LinkName) = True Then
                Using NewLink As ShellLink = New ShellLink(LinkPath & LinkName)
                    If Directory.Exists(Path.GetDirectoryName(NewLink.Target)) = False Then
                        Result = LinkPath & FileName
                        Exit Do
                    Else
                        FileName = "]" & Path.GetFileName(NewLink.Target)
                        LinkPath = Path.GetDirectoryName(NewLink.Target)
                    End If
                End Using
            Else
                If System.IO.File.Exists(LinkPath & FileName) = True Then
                    Result = LinkPath & FileName
                Else
                    Result = LinkPath & FileName
                End If

                Exit Do
            End If

        Loop

        ' A missing batch file is created empty and saved first, so the reopen below always finds
        ' a file.
        If System.IO.File.Exists(Result) = False Then
            _BatchINI = New INI.FileBase()
            _BatchINI.Create(Result)
            _BatchINI.Save(False)
            _BatchINI = Nothing
        End If

        _BatchINI = New INI.FileBase(Result)
        Dim cmbNeu As ComboBox = Me.cmbBatch
        cmbNeu.Items.AddRange(CType(_BatchINI.Sections(VariantType.Array Or VariantType.String), String()))
        ' The first section name is always dropped, so the batch file has to begin with that
        ' section.
        cmbNeu.Items.RemoveAt(0) '--> Remove '[General]'
        cmbNeu = Nothing

        Me.chkBatch.Checked = _
            _Section.KeyExt(My.Resources.IniKeyAutomaticBatch, False)
        ' IndexOf returns -1 for a name that is not listed, and that leaves cmbBatch with no
        ' selection.
        Me.cmbBatch.SelectedIndex = cmbBatch.Items.IndexOf( _
            _Section.KeyExt(My.Resources.IniKeyDefaultBatch, String.Empty))

        Me.chkRepair.Checked = _
            _Section.KeyExt(My.Resources.IniKeyRepairDB, True)


        Me.chkThumbnailCreate.Checked = _
            _Section.KeyExt(My.Resources.IniKeyCreateThumbnailImage, True)
        Me.chkThumbShow.Checked = _
            _Section.KeyExt(My.Resources.IniKeyShowThumbnailImage, True)
        If _INI.SectionExists(My.Resources.IniSecIPTC) = True Then
            Dim SecIPTC As INI.Section = _INI.Item(My.Resources.IniSecIPTC, True)
            Dim Sequences() As INI.Key = SecIPTC.KeyFind(My.Resources.IniKeyEscSeq, False)
            ' With no escape-sequence keys, the upper bound is -1 and ReDim gives an empty array,
            ' so the loop does not run.
            Dim UpperBound As Integer = Sequences.GetUpperBound(0)

            ReDim _IPTCSequences(UpperBound)

            For i As Integer = 0 To UpperBound
                ' Looks up the keys named after the sequence key minus its prefix and uses their
                ' values at positions 2, 1 and 0 plus the decoded escape string. Fewer than three
                ' matches, or a non-numeric value, throws and is skipped, which leaves a Nothing
                ' slot in _IPTCSequences.
                Dim Values() As INI.Key = SecIPTC.KeyFind(Replace(Sequences(i).Name, My.Resources.IniKeyEscSeq, ""), False)
                Try
                    _IPTCSequences(i) = _
                        New EscapeSequence(Values(2).Value, Values(1).Value, CInt(Values(0).Value), GetHexToChar(Sequences(i).Value))
                    cmbIPTCCharset.Items.Add(_IPTCSequences(i))
                Catch
                End Try
            Next
        End If

        cmbIPTCCharset.Text = _
            _Section.KeyExt(My.Resources.IniKeyIPTCEncode, String.Empty)

        ' Same shortcut-following lookup as for the batch list, this time for the rename rules
        ' file.
        LinkPath = AppFunctions.PropertyPath()
        ' die Umbenennungsvorschriften (dieselbe Datei wie dlgCopyCardVariable)
        FileName = "Default.ren"
        LinkName = "Default.ren.lnk"
        Do
            If System.IO.File.Exists(LinkPath & LinkName) = True Then
                Using NewLink As ShellLink = New ShellLink(LinkPath & LinkName)
                    If Directory.Exists(Path.GetDirectoryName(NewLink.Target)) = False Then
                        Result = LinkPath & FileName
                        Exit Do
                    Else
                        FileName = "]" & Path.GetFileName(NewLink.Target)
                        LinkPath = Path.GetDirectoryName(NewLink.Target)
                    End If
                End Using
            Else
                If System.IO.File.Exists(LinkPath & FileName) = True Then
                    Result = LinkPath & FileName
                Else
                    Result = LinkPath & FileName
                End If

                Exit Do
            End If

        Loop

        If System.IO.File.Exists(Result) = False Then
            _RenameINI = New INI.FileBase()
            _RenameINI.Create(Result)
            _RenameINI = Nothing
        End If

        _RenameINI = New INI.FileBase(Result)
        ' AutoLoad is set, and the rename section is added and saved when missing, so the Keys
        ' call below always has a section to read.
        _RenameINI.AutoLoad = True
        If _RenameINI.SectionExists(My.Resources.IniSecRename) = False Then
            _RenameINI.SectionAdd(My.Resources.IniSecRename, True)
            _RenameINI.Save(False)
        End If
        ' The items are INI.Key objects, not strings. The DrawItem and SelectedIndexChanged
        ' handlers and the delete button cast them back with DirectCast.
        Me.cmbRenameList.Items.AddRange( _
            _RenameINI.Item(My.Resources.IniSecRename, True).Keys())

        Me.chkBackup.Checked = _
            _Section.KeyExt(My.Resources.IniKeyCopieToList, True)
        Me.chkCacheAndWait.Checked = _
            _Section.KeyExt(My.Resources.IniKeyCacheAndWait, False)
        Me.chkDoEject.Checked = _
            _Section.KeyExt(My.Resources.IniKeyDoEject, False)

        Me.radOwnPath.Checked = _
            _Section.KeyExt(My.Resources.IniKeyShowOwnEntry, False)
        Me.radPriorCopy.Checked = _
            _Section.KeyExt(My.Resources.IniKeySuggestionLast, False)
        Me.radSort.Checked = _
            _Section.KeyExt(My.Resources.IniKeyDefaultSortFormat, True)
        Me.cmbRenameList.Text = _
            _Section.KeyExt(My.Resources.IniKeyDefaultCopyPath, String.Empty)

        ' The sort-format key is deleted from the section right after it is read, so once the
        ' settings are saved the next load falls back to the default of True.
        _Section.KeyDelete(My.Resources.IniKeyDefaultSortFormat)

        Me.chkSetFileAttribute.Checked = _
            _Section.KeyExt(My.Resources.IniKeySetFileAttributes, True)

        Me.chkCopyOnlyArchiv.Checked = _
            _Section.KeyExt(My.Resources.IniKeyOnlyProcessArchivedFiles, False)

        Me.chkDelAlsoReadOnly.Checked = _
            _Section.KeyExt(My.Resources.IniKeyAlsoDeleteMediaReadOnly, False)

        Me.chkXMPImport.Checked = _
            _Section.KeyExt(My.Resources.IniKeyIfXMPFileExistsReplaceMetaImportTag, False)

        ' These defaults are set before the combos are registered and _WinInit.Load runs.
        cmbQuestion.SelectedIndex = 0
        cmbSort.SelectedIndex = 0
        cmbIndex.SelectedIndex = 0

        ' Setting SelectedIndex to 0 on an empty combo would throw, hence the count check.
        If cmbYear.Items.Count > 0 Then
            cmbYear.SelectedIndex = 0
        End If

        _WinInit.Add(Me.cmbQuestion)
        _WinInit.Add(Me.cmbSort)
        _WinInit.Add(Me.cmbIndex)
        _WinInit.Add(Me.cmbYear)

        _WinInit.Add(Me.cmbIPTCCharset)
        _WinInit.Add(Me.txtDestPath)
        _WinInit.Add(Me.txtSourcePathDCF)
        _WinInit.Add(Me.txtBackupPath)
        _WinInit.Load()
        ' Drives are listed only after _WinInit.Load, because the DCF source path text they depend
        ' on is one of the registered controls.
        LoadCards()
        radbtn()

        Me.lstDrives.Select()

    End Sub

    ''' <summary>
    ''' Turns comma-separated "high/low" number pairs into a string that starts with character 27.
    ''' Each pair adds Chr(high * 16 + low); for example "2/8,4/2" yields 27, 40 and 66. Any
    ''' malformed pair or non-numeric part is caught and gives an empty string, the same as empty
    ''' input.
    ''' </summary>
    Private Function GetHexToChar(ByVal value As String) As String
        If value.Length = 0 _
            Then Return String.Empty

        Dim tmp() As String = value.Split(","c)
        Dim str() As String
        Dim st As StringBuilder = New StringBuilder
        Dim i As Integer

        Try
            st.Append(ChrW(27))
            For i = 0 To tmp.GetUpperBound(0)
                str = tmp(i).Split("/"c)
                st.Append(Chr((CInt(str(0)) << 4) + CInt(str(1))))
            Next

            Return st.ToString()
        Catch ex As Exception

        End Try

        Return String.Empty
    End Function

    Public Sub LoadCards()
        ' Fills listbox with drives
        Me.lstDrives.SuspendLayout()
        Me.lstDrives.BeginUpdate()
        Me.lstDrives.Items.Clear()

        Me.lstDrives.DisplayMember = DisplayText.DisplayMember


        Dim i As Integer = 0
        ' For each ready drive not on the exclude list, looks for the DCF source path under its
        ' root. The first subfolder whose name starts with three digits adds one entry for that
        ' drive, and Exit For then stops further folders.
        For Each d As DriveInfo In DriveInfo.GetDrives()

            ' A drive name such as "E:\" is trimmed to "E" and wrapped in separators to match the
            ' format built in CopyCard_Load.
            If _ExcludePaths.Contains(My.Resources.PathSeparator & d.Name.ToUpper().Trim(":"c, "\"c) & My.Resources.PathSeparator) = False Then
                If d.IsReady = True Then
                    ' The leading backslash is trimmed because Path.Combine returns a rooted
                    ' second argument unchanged, which would drop the drive.
                    Dim SrcPath As String = System.IO.Path.Combine(d.Name.ToString(), txtSourcePathDCF.Text.TrimStart("\"c))

                    If Directory.Exists(SrcPath) = True Then
                        Dim ChildDirs() As String = Directory.GetDirectories(SrcPath)

                        For Each PathNo As String In ChildDirs
                            ' Left takes up to three characters. "100ABCDE" qualifies through
                            ' "100", and a shorter all-digit name such as "12" also qualifies.
                            If IsNumeric(Strings.Left(Path.GetFileName(PathNo), 3)) = True Then
                                Dim TotalSize As Long = d.TotalSize
                                Dim S() As String = Directory.GetFiles(PathNo)
                                Dim firstfile As String = String.Empty
                                If S.Length > 0 Then
                                    firstfile = Path.GetFileName(S(0))
                                End If

                                If String.IsNullOrEmpty(firstfile) Then
                                    ' Each entry is a DictionaryEntry with the display text as key
                                    ' and the drive name as value. Used space is total size minus
                                    ' total free space, and the first file name in the folder is
                                    ' added when there is one.
                                    Me.lstDrives.Items.Add(New DictionaryEntry(String.Concat(d.Name, My.Resources.StatusDeviation, d.DriveFormat, My.Resources.VolumeSerialNumberDeviation, d.VolumeLabel, My.Resources.FreeOfTotal, FormatBytes(TotalSize - d.TotalFreeSpace), _Resources(3), FormatBytes(TotalSize), My.Resources.BracketOpen), d.Name))
                                Else
                                    Me.lstDrives.Items.Add(New DictionaryEntry(String.Concat(d.Name, My.Resources.StatusDeviation, d.DriveFormat, My.Resources.VolumeSerialNumberDeviation, d.VolumeLabel, My.Resources.FreeOfTotal, FormatBytes(TotalSize - d.TotalFreeSpace), _Resources(3), FormatBytes(TotalSize), My.Resources.ImageFileNameSeparator, firstfile, My.Resources.BracketOpen & My.Resources.BracketClose), d.Name))
                                End If

                                i += 1
                                Exit For
                            End If
                        Next


                    End If
                End If
            End If
        Next

        Me.lstDrives.EndUpdate()
        Me.lstDrives.ResumeLayout()

        ' Every listed drive starts out selected.
        For i = 0 To Me.lstDrives.Items.Count - 1
            Me.lstDrives.SetSelected(i, True)
        Next

        Me.Activate()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Divides by 1024 at most three times and picks the unit suffix to match, then formats with
    ''' grouping and up to two decimals. For example, 1536 gives 1.5 with the KB suffix, and
    ''' 5368709120 gives 5 with the GB suffix. GB is the largest unit, so 2 TiB shows as 2,048 with
    ''' the GB suffix.
    ''' </summary>
    Public Function FormatBytes(ByVal Size As Long) As String
        Dim SizeD As Double
        Dim Suffix As String = ""

        SizeD = Size
        Suffix = My.Resources.clsInfo_Byte

        If SizeD >= 1024 Then
            SizeD /= 1024
            Suffix = My.Resources.clsInfo_FileSizeKByte
        End If

        If SizeD >= 1024 Then
            SizeD /= 1024
            Suffix = My.Resources.clsInfo_FileSizeMByte
        End If

        If SizeD >= 1024 Then
            SizeD /= 1024
            Suffix = My.Resources.clsInfo_FileSizeGByte
        End If

        If Suffix = My.Resources.clsInfo_Byte Then
            Return SizeD.ToString("#,##0.##") & Suffix
        End If

        Return SizeD.ToString("#,##0.##") & Suffix
    End Function

    Private Sub cmbRenameList_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) _
        Handles cmbRenameList.DrawItem
        ' Index -1 is drawn when there is no item, for example with an empty list, so nothing is
        ' painted then.
        If e.Index <> -1 Then
            Dim cmbNew As ComboBox = DirectCast(sender, ComboBox)
            Dim Selected As Boolean = (e.State And DrawItemState.Selected) <> 0

            If Selected = True Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                TextRenderer.DrawText(e.Graphics, _
                                      cmbNew.GetItemText(cmbNew.Items(e.Index)), _
                                          cmbNew.Font, e.Bounds, SystemColors.HighlightText, _
                                          TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter)
            Else
                ' Unselected items are coloured by their stored value: ForestGreen when it
                ' contains "]", Maroon otherwise, with white text. Every item is assumed to be an
                ' INI.Key.
                Dim KeyNeu As INI.Key = DirectCast(cmbNew.Items(e.Index), INI.Key)
                Dim BatchExists As Boolean = KeyNeu.Value.Contains("]")

                If BatchExists = True Then
                    e.Graphics.FillRectangle(Brushes.ForestGreen, e.Bounds)
                Else
                    e.Graphics.FillRectangle(Brushes.Maroon, e.Bounds)
                End If
                TextRenderer.DrawText(e.Graphics, _
                                      cmbNew.GetItemText(cmbNew.Items(e.Index)), _
                                          cmbNew.Font, e.Bounds, Color.White, _
                                          TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter)

                KeyNeu = Nothing
            End If
            ' A light top line and a dark bottom line separate neighbouring items.
            e.Graphics.DrawLine(RenraRia.Dialog.Routinen.Graphics.PenWhiteTransparent, e.Bounds.X, e.Bounds.Y, e.Bounds.Right - 1, e.Bounds.Y)
            e.Graphics.DrawLine(RenraRia.Dialog.Routinen.Graphics.PenBlackTransparent, e.Bounds.X, e.Bounds.Bottom - 1, e.Bounds.Right - 1, e.Bounds.Bottom - 1)
        End If
    End Sub

    Private Sub cmbRenameList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmbRenameList.SelectedIndexChanged
        Dim KeyCard As INI.Key = DirectCast(cmbRenameList.SelectedItem, INI.Key)
        If KeyCard Is Nothing Then Exit Sub
        ' The favourite's stored value becomes the destination path.
        Dim Pathvalue As String = KeyCard.Value

        Me.txtDestPath.Text = Pathvalue

        Dim Keyname As String = KeyCard.Name
        Dim BatchExists As Boolean = _INI.SectionExists(My.Resources.IniSecBatch)
        If BatchExists = True Then
            With _INI.Item(My.Resources.IniSecBatch, True)
                ' Per-favourite settings are read from keys named favourite name plus a suffix.
                ' Each default is the control's current value, so a missing key leaves that
                ' control unchanged.
                chkBackup.Checked = .KeyExt(Keyname & My.Resources.IniKeyBackup, chkBackup.Checked)
                txtBackupPath.Text = .KeyExt(Keyname & My.Resources.IniKeyBackupPath, txtBackupPath.Text)
                chkBatch.Checked = .KeyExt(Keyname & My.Resources.IniKeyAutomaticBatch, chkBatch.Checked)
                cmbBatch.Text = .KeyExt(Keyname & My.Resources.IniKeyDefaultBatch, cmbBatch.Text)
            End With
        End If

        KeyCard = Nothing
    End Sub

    Private Sub btnFavoriteAdd_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnFavoriteAdd.Click
        Dim tstBox As String = cmbRenameList.Text
        Dim replace As Boolean = False

        ' A favourite needs a destination path, a name, and a name that is valid as an INI section
        ' name before anything is written.
        If String.IsNullOrEmpty(txtDestPath.Text) = True Then
            Message.Show(Me, _Resources(4), String.Empty, [eIcon].Information, [eButton].Ok, [eButton].None, String.Empty)
            Exit Sub
        End If
        If String.IsNullOrEmpty(tstBox) = True Then
            Message.Show(Me, _Resources(5), String.Empty, [eIcon].Information, [eButton].Ok, [eButton].None, String.Empty)
            Exit Sub
        End If
        If FileBase.TestSectionName(tstBox) = False Then
            Message.Show(Me, [String].Format(_Resources(6), tstBox) & Environment.NewLine & FileBase.SectionNameInvalidLiterals, String.Empty, eIcon.Information, eButton.Ok, eButton.None, String.Empty)
            Exit Sub
        End If

        ' An existing name is overwritten only after a Yes; No and Cancel leave without changes.
        If _RenameINI.Item(My.Resources.IniSecRename, True).KeyExists(tstBox) = True Then
            Select Case Message.Show(Me, String.Format(_Resources(7), tstBox), String.Empty, [eIcon].Question, [eButton].YesNoCancel, [eButton].None, String.Empty)
                Case eButton.Yes
                    replace = True
                Case eButton.No
                    Exit Sub
                Case eButton.Cancel
                    Exit Sub
            End Select
        End If

        ' Listbox aktualisieren 
        _RenameINI.Item(My.Resources.IniSecRename, True).Key(tstBox) = txtDestPath.Text
        _RenameINI.IsChanged = True
        _RenameINI.Save(False)

        With Me.cmbRenameList
            Try
                .BeginUpdate()
                .Items.Clear()
                ' The list is rebuilt from the file so it holds the new or updated INI.Key objects
                ' that the owner-draw and selection code cast.
                .Items.AddRange(_RenameINI.Item(My.Resources.IniSecRename, True).Keys())
            Finally
                .EndUpdate()
            End Try
        End With

        ' Ini ergänzen
        _INI.SectionAddIfNotExist(My.Resources.IniSecBatch, True)
        ' The four per-favourite settings are stored with the same name-plus-suffix keys that
        ' SelectedIndexChanged reads and btnFavoritesDel removes.
        With _INI.Item(My.Resources.IniSecBatch, True)
            .Key(tstBox & My.Resources.IniKeyBackup) = Me.chkBackup.Checked
            .Key(tstBox & My.Resources.IniKeyBackupPath) = Me.txtBackupPath.Text
            .Key(tstBox & My.Resources.IniKeyAutomaticBatch) = Me.chkBatch.Checked
            .Key(tstBox & My.Resources.IniKeyDefaultBatch) = Me.cmbBatch.Text
        End With

        ' sichern
        _INI.Save(False)
    End Sub

    Private Sub btnFavoritesDel_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnFavoritesDel.Click
        Dim x As Integer = cmbRenameList.SelectedIndex

        ' Nothing happens when no favourite is selected.
        If x > -1 Then
            Dim KeyName As String = DirectCast(Me.cmbRenameList.Items(x), INI.Key).Name
            ' liste löschen
            _RenameINI.Item(My.Resources.IniSecRename, True).KeyDelete(KeyName)
            _RenameINI.IsChanged = True
            _RenameINI.Save(False)
            ' The combo item is removed by the same index, so the list order is expected to match
            ' the order of the keys it was filled from.
            cmbRenameList.Items.RemoveAt(x)

            ' sections
            If _INI.SectionExists(My.Resources.IniSecBatch) = True _
                Then

                ' The four per-favourite keys in the batch section are removed together with the
                ' favourite.
                With _INI.Item(My.Resources.IniSecBatch, True)
                    .KeyDelete(KeyName & My.Resources.IniKeyBackup)
                    .KeyDelete(KeyName & My.Resources.IniKeyBackupPath)
                    .KeyDelete(KeyName & My.Resources.IniKeyAutomaticBatch)
                    .KeyDelete(KeyName & My.Resources.IniKeyDefaultBatch)
                End With

                ' sichern
                _INI.Save(False)
            End If
        End If

    End Sub

End Class
