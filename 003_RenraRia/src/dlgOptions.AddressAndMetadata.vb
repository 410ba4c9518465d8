Imports RenraRia.Dialog
Imports RenraRia.MessageBox
Imports RenraRia.Data.Address
Imports System.IO


Partial Public Class dlgOptions
    Inherits Form

#Region "Init Address"

    ''' <summary>
    ''' Opens the address book file found through FindRealFile in the property folder, creating an
    ''' empty file first so VCard.Container always has a file to read. It then restores the default
    ''' card name, last selection and import/export folders from the INI "Address" section, and
    ''' fills the combo box and editor. The combo items and container documents are kept as parallel
    ''' lists with the same indices.
    ''' </summary>
    Private Sub InitAddressData()

        Dim iAddressLast As Integer
        Dim sPath As String = Link.LinkMove.FindRealFile(Path.Combine(AppFunctions.PropertyPath, "Addressbook.vcf"), "")
        If Not File.Exists(sPath) Then File.WriteAllText(sPath, "")
        _AddressContainer = New VCard.Container(sPath)

        ' The section is created before the With block, so every KeyExt call reads from an
        ' existing section and falls back to its default.
        If Not _oINI.SectionExists("Address") Then _oINI.SectionAdd("Address", True)
        With _oINI("Address", True)
            _AddressDefaultName = .KeyExt("Default", "")
            tslDefault.Text = _AddressDefaultName
            ' -1 means that no selection is stored.
            iAddressLast = .KeyExt("Last", -1)
            _AddressLastExportPath = .KeyExt("ExportPath", INI.FileBase.GetSpecialFolderPath(INI.FileBase.SpecialFolderNames.Desktop))
            _AddressLastImportPath = .KeyExt("ImportPath", INI.FileBase.GetSpecialFolderPath(INI.FileBase.SpecialFolderNames.MyContacts))
        End With

        ' With an empty book the editor, Remove and Export are disabled, while Add and Import stay
        ' usable.
        If _AddressContainer.Count = 0 Then
            VCardControl.Enabled = False
            tsbVCardRemove.Enabled = False
            tsbVCardExport.Enabled = False
        Else
            ' The stored index is clamped into range. For example, Last=7 with 3 cards selects
            ' index 2, and -1 selects 0.
            If iAddressLast = -1 Then iAddressLast = 0
            If iAddressLast > _AddressContainer.Count - 1 Then
                iAddressLast = _AddressContainer.Count - 1
            End If
            VCardControl.VCard = _AddressContainer(iAddressLast)
            With tscVCard
                Try
                    .WPComboBoxControl.BeginUpdate()
                    ' While _AddressIntern is True, VCardSelectedIndexChanged and VCardEnter
                    ' return at once, so setting SelectedIndex here does not reload the card the
                    ' editor already shows.
                    _AddressIntern = True
                    .Items.AddRange(_AddressContainer.DocumentDescriptions)
                    .SelectedIndex = iAddressLast
                Finally
                    _AddressIntern = False
                    .WPComboBoxControl.EndUpdate()
                End Try
            End With
            ' Remove starts disabled when the book holds a single card.
            If _AddressContainer.Count = 1 Then tsbVCardRemove.Enabled = False
        End If
        ' Cleared last, so filling the controls does not count as an unsaved change.
        _AddressDirty = False

    End Sub

#End Region

#Region "Address Toolbar"

    ''' <summary>
    ''' Any edit in the card editor marks the book to be written by SaveAddressData.
    ''' </summary>
    Private Sub VCardControlDataChanged(obj As Control) Handles VCardControl.DataChanged
        _AddressDirty = True
    End Sub

    ''' <summary>
    ''' Appends a new empty document and adds the placeholder text _Resources(34) to the combo box,
    ''' because the new card has no description yet. Both go at the end, which keeps the combo and
    ''' container indices aligned. The new card is then selected and shown in the editor.
    ''' </summary>
    Private Sub VCardAddClick(sender As Object, e As EventArgs) Handles tsbVCardAdd.Click
        Try
            _AddressIntern = True
            Dim vcard As New VCard.Document
            _AddressContainer.Add(vcard)
            With tscVCard
                Try
                    .WPComboBoxControl.BeginUpdate()
                    .Items.Add(_Resources(34))
                    .SelectedIndex = .Items.Count - 1
                Finally
                    .WPComboBoxControl.EndUpdate()
                End Try
            End With
            tsbVCardExport.Enabled = True
            ' Remove is enabled only while at least two cards exist.
            If _AddressContainer.Count <= 1 Then tsbVCardRemove.Enabled = False Else tsbVCardRemove.Enabled = True
            VCardControl.Enabled = True
            VCardControl.VCard = vcard
        Finally
            _AddressIntern = False
        End Try
        _AddressDirty = True
    End Sub

    ''' <summary>
    ''' Removes the card shown in the editor from the container and the combo box at the same index,
    ''' then shows the card now at that index, or the new last card. For example, removing index 2
    ''' of 3 shows index 1. Removing the only card clears and disables the controls instead.
    ''' </summary>
    Private Sub VCardRemoveClick(sender As Object, e As EventArgs) Handles tsbVCardRemove.Click
        Try
            _AddressIntern = True
            Dim vcard As VCard.Document = VCardControl.VCard
            ' With no card shown there is nothing to remove; the Finally block still resets
            ' _AddressIntern.
            If vcard Is Nothing Then Exit Sub
            ' Pending edits are flushed into the document before its index is looked up.
            VCardControl.Flush()
            Dim tmp As Integer = _AddressContainer.IndexOf(VCardControl.VCard)
            If tmp > -1 Then
                _AddressContainer.RemoveAt(tmp)
                tscVCard.Items.RemoveAt(tmp)
                If tmp >= _AddressContainer.Count Then tmp = _AddressContainer.Count - 1
                If tmp = -1 Then
                    tsbVCardRemove.Enabled = False
                    tscVCard.Items.Clear()
                    tsbVCardExport.Enabled = False
                    VCardControl.VCard = Nothing
                    VCardControl.Enabled = False
                    Exit Sub
                End If
                If tmp >= _AddressContainer.Count Then tmp = _AddressContainer.Count - 1
                VCardControl.VCard = _AddressContainer(tmp)
                tscVCard.SelectedIndex = tmp
                _AddressDirty = True
            End If
        Finally
            _AddressIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' When the combo box gains focus and its items include either of the two checked entries, the
    ''' list is rebuilt from the current card descriptions and the selected index is kept. This
    ''' shows the names users gave new cards in the editor.
    ''' </summary>
    Private Sub VCardEnter(sender As Object, e As EventArgs) Handles tscVCard.Enter
        ' Ignores focus changes caused by the code's own updates.
        If _AddressIntern Then Exit Sub
        If tscVCard.Items.Contains("") OrElse tscVCard.Items.Contains("") Then
            Dim iSel As Integer = tscVCard.SelectedIndex
            With tscVCard
                Try
                    .WPComboBoxControl.BeginUpdate()
                    _AddressIntern = True
                    .Items.Clear()
                    .Items.AddRange(_AddressContainer.DocumentDescriptions())
                    .SelectedIndex = iSel
                Finally
                    _AddressIntern = False
                    .WPComboBoxControl.EndUpdate()
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Loads the card the user picked. Edits in the editor are flushed first, so they land in the
    ''' previously shown document before it is swapped out. Selection -1 empties and disables the
    ''' editor.
    ''' </summary>
    Private Sub VCardSelectedIndexChanged(sender As Object, e As EventArgs) Handles tscVCard.SelectedIndexChanged
        If _AddressIntern Then Exit Sub
        Try
            Dim tsco As ToolStripWPComboBox = DirectCast(sender, ToolStripWPComboBox)
            _AddressIntern = True
            VCardControl.Flush()
            If tsco.SelectedIndex = -1 Then
                VCardControl.VCard = Nothing
                VCardControl.Enabled = False
                Exit Sub
            End If
            VCardControl.VCard = _AddressContainer(tsco.SelectedIndex)
        Finally
            _AddressIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Imports cards from one or more chosen files. A card whose description already exists is
    ''' skipped and named in a message afterwards; all other cards are appended. iCount holds the
    ''' old count, which is the index of the first new card. With 3 cards and 2 added, index 3 is
    ''' selected. If nothing was added, the current selection is kept.
    ''' </summary>
    Private Sub VCardImportClick(sender As Object, e As EventArgs) Handles tsbVCardImport.Click
        VCardControl.Flush()
        Dim iCount As Integer = _AddressContainer.Count
        Using ofd As New OpenFileDialog
            With ofd
                .InitialDirectory = _AddressLastImportPath
                .FileName = ""
                .Multiselect = True
                ' Two filter entries, *.vcf and *.*; the labels come from the text table.
                .Filter = _Resources(80) & "|*.vcf|" & _Resources(67) & "|*.*"
                .RestoreDirectory = True
                .CheckPathExists = True
                .CheckFileExists = True
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .DereferenceLinks = True
                .SupportMultiDottedExtensions = True
                .Title = _Resources(81)
                .ValidateNames = True
                .DefaultExt = "vcf"
                Select Case ofd.ShowDialog(Me)
                    Case DialogResult.OK
                        Dim sNames As String() = .FileNames
                        Dim al As New List(Of String)
                        Dim vi As Integer
                        For Each sPath As String In sNames
                            Dim container As New VCard.Container(sPath)
                            ' Files without cards add nothing.
                            If container.Count = 0 Then Continue For
                            Dim sDes As String
                            For vi = 0 To container.Count - 1
                                sDes = container(vi).Description
                                ' The duplicate check also sees cards appended earlier in this
                                ' same import, because they are already in _AddressContainer.
                                If _AddressContainer.ContainsDescription(sDes) Then
                                    al.Add(sDes)
                                Else
                                    _AddressContainer.Add(container(vi))
                                End If
                            Next
                            container = Nothing
                        Next
                        _AddressDirty = True
                        With tscVCard
                            If iCount >= _AddressContainer.Count Then iCount = .SelectedIndex
                            Try
                                _AddressIntern = True
                                .WPComboBoxControl.BeginUpdate()
                                .Items.Clear()
                                .Items.AddRange(_AddressContainer.DocumentDescriptions)
                            Finally
                                .WPComboBoxControl.EndUpdate()
                                _AddressIntern = False
                            End Try
                            ' This is set after _AddressIntern is reset, so SelectedIndexChanged
                            ' runs (when the index changes) and loads the selected card into the
                            ' editor.
                            .SelectedIndex = iCount
                        End With
                        If _AddressContainer.Count > 0 Then
                            tsbVCardExport.Enabled = True
                            tsbVCardRemove.Enabled = True
                            VCardControl.Enabled = True
                        End If
                        ' Remembers the folder of the first chosen file for the next import.
                        _AddressLastImportPath = Path.GetDirectoryName(sNames(0))
                        ' The skipped descriptions are listed one per line below the message text.
                        If al.Count > 0 Then Message.Show(_Resources(82) & vbCrLf & String.Join(vbCrLf, al.ToArray), _Resources(83), eIcon.Information, eButton.Ok, eButton.None, "")
                End Select
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Saves the card shown in the editor to a file. FilterIndex counts from 1: entries 1 (*.vcf)
    ''' and 3 (*.*) use Save, and entry 2 (*.vcard) uses ExportV2. Any exception is reported with
    ''' the file name.
    ''' </summary>
    Private Sub VCardExportClick(sender As Object, e As EventArgs) Handles tsbVCardExport.Click
        VCardControl.Flush()
        If VCardControl.VCard Is Nothing Then Exit Sub
        Using sfd As New SaveFileDialog
            With sfd
                Dim vcard As VCard.Document = VCardControl.VCard
                .InitialDirectory = _AddressLastExportPath
                ' The suggested file name is the card's description.
                .FileName = vcard.Description & ".vcf"
                .Filter = _Resources(76) & "|*.vcf|" & _Resources(77) & "|*.vcard|" & _Resources(67) & "|*.*"
                .RestoreDirectory = True
                .CheckPathExists = True
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .DereferenceLinks = True
                .SupportMultiDottedExtensions = True
                .Title = _Resources(78)
                .ValidateNames = True
                .DefaultExt = "vcf"
                Select Case .ShowDialog(Me)
                    Case DialogResult.OK
                        ' The folder is remembered before saving, so it is kept even when the save
                        ' fails.
                        _AddressLastExportPath = Path.GetDirectoryName(.FileName)
                        Try
                            Select Case .FilterIndex
                                Case 1
                                    vcard.Save(.FileName)
                                Case 2
                                    vcard.ExportV2(.FileName)
                                Case 3
                                    vcard.Save(.FileName)
                            End Select
                        Catch ex As Exception
                            Message.Show(Me, String.Format(_Resources(79), .FileName), _Resources(78), eIcon.Exclamation, eButton.Ok, eButton.None, "")
                        End Try
                End Select
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Lets the user reorder the card descriptions in a list editor, then rebuilds the container in
    ''' the returned order by looking up each description. Descriptions that match no card are
    ''' skipped. Cards whose description is not in the returned list are no longer in the container
    ''' after the rebuild.
    ''' </summary>
    Private Sub VCardSortClick(sender As Object, e As EventArgs) Handles tsbVCardSort.Click
        Dim sel As String() = RenraRia.Dialog.EditDialog.EditList(Me, _AddressContainer.DocumentDescriptions, "Sort Address book", Nothing, False, -1, True, False)
        Dim tmp As New List(Of VCard.Document)
        For Each i As String In sel
            Dim doc As VCard.Document = _AddressContainer.FindByDescription(i)
            If doc Is Nothing Then Continue For
            tmp.Add(doc)
        Next
        _AddressContainer.Clear()
        _AddressContainer.AddRange(tmp)
        tmp.Clear()
        sel = Nothing
        With tscVCard
            Try
                .WPComboBoxControl.BeginUpdate()
                _AddressIntern = True
                .Items.Clear()
                .Items.AddRange(_AddressContainer.DocumentDescriptions)
                ' Reselects the card shown in the editor at its new position.
                .SelectedIndex = _AddressContainer.IndexOf(VCardControl.VCard)
            Finally
                _AddressIntern = False
                .WPComboBoxControl.EndUpdate()
            End Try
        End With
        _AddressDirty = True
    End Sub

    ''' <summary>
    ''' Stores the default as a description, not an index, so sorting, importing and removing other
    ''' cards do not change it. Does nothing while no card is selected.
    ''' </summary>
    Private Sub VCardMakeStandard(sender As Object, e As EventArgs) Handles tsbMakeStandard.Click
        Dim iVal As Integer = tscVCard.SelectedIndex
        If iVal <= -1 Then Exit Sub
        _AddressDefaultName = VCardControl.VCard.Description
        tslDefault.Text = _AddressDefaultName
    End Sub

#End Region

#Region "Address save"

    ''' <summary>
    ''' Writes the address state into the INI "Address" section: the selected index, both folders,
    ''' and the default name only while a card with that description still exists. The vcf file is
    ''' written only when something changed. The INI is always marked as changed.
    ''' </summary>
    Private Sub SaveAddressData()
        If Not _oINI.SectionExists("Address") Then _oINI.SectionAdd("Address", True)
        With _oINI("Address", True)
            .Key("Last") = tscVCard.SelectedIndex
            .Key("ExportPath") = _AddressLastExportPath
            .Key("ImportPath") = _AddressLastImportPath
            ' The editor's pending edits are flushed before the description check and the save, so
            ' both see the current data.
            VCardControl.Flush()
            If _AddressContainer.ContainsDescription(_AddressDefaultName) Then
                .Key("Default") = _AddressDefaultName
            Else
                ' Drops a default whose card was removed or renamed.
                .KeyDelete("Default")
            End If
            If _AddressDirty Then _AddressContainer.Save("")
            _oINI.IsChanged = True
        End With
    End Sub

#End Region

#Region "XMP"

    ''' <summary>
    ''' Reads the three import checkboxes and fills three list boxes with the Exif, GPS and IPTC
    ''' tags currently set for conversion. Each add and delete button carries its list box in Tag,
    ''' so a handler can reach the list through the button.
    ''' </summary>
    Private Sub InitXMPData()

        chkXMPExifImport.Checked = _oSection.KeyExt("XMPExifImport", False)
        chkXMPIPTCImport.Checked = _oSection.KeyExt("XMPIPTCImport", False)
        chkXMPAddressImport.Checked = _oSection.KeyExt("XMPAddressImport", False)

        Dim aExif As Picture.ExifTag() = Picture.XMP.ConvertData.Exif.ConvertableItems
        Try
            lstXMPUsedExifTags.SuspendLayout()
            For Each i As Picture.ExifTag In aExif
                lstXMPUsedExifTags.Items.Add(i.ToString)
            Next
        Finally
            lstXMPUsedExifTags.ResumeLayout()
        End Try
        btnXMPUsedExifTagsAdd.Tag = lstXMPUsedExifTags
        btnXMPUsedExifTagsDel.Tag = lstXMPUsedExifTags

        Dim aGPS As Picture.GPSTag() = Picture.XMP.ConvertData.GPS.ConvertableItems
        Try
            lstXMPUsedGPSTags.SuspendLayout()
            For Each i As Picture.GPSTag In aGPS
                lstXMPUsedGPSTags.Items.Add(i.ToString)
            Next
        Finally
            lstXMPUsedGPSTags.ResumeLayout()
        End Try
        btnXMPUsedGPSTagsAdd.Tag = lstXMPUsedGPSTags
        btnXMPUsedGPSTagsDel.Tag = lstXMPUsedGPSTags

        Dim aIPTC As IPTCApplicationTag() = Picture.XMP.ConvertData.IPTC.ConvertableItems
        Try
            lstXMPUsedIPTCTags.SuspendLayout()
            For Each i As IPTCApplicationTag In aIPTC
                lstXMPUsedIPTCTags.Items.Add(i.ToString)
            Next
        Finally
            lstXMPUsedIPTCTags.ResumeLayout()
        End Try
        btnXMPUsedIPTCTagsAdd.Tag = lstXMPUsedIPTCTags
        btnXMPUsedIPTCTagsDel.Tag = lstXMPUsedIPTCTags

    End Sub

    ''' <summary>
    ''' Stores the checkboxes, then rebuilds each conversion list from its list box, parsing each
    ''' entry back into its enum. This works because the entries were written with ToString of the
    ''' same enum; Enum.Parse throws on any text that is not a member name. The rebuilt lists are
    ''' then saved as strings under three keys.
    ''' </summary>
    Private Sub SaveXMPData()

        _oSection.Key("XMPExifImport") = chkXMPExifImport.Checked
        _oSection.Key("XMPIPTCImport") = chkXMPIPTCImport.Checked
        _oSection.Key("XMPAddressImport") = chkXMPAddressImport.Checked

        With Picture.XMP.ConvertData.Exif
            .Clear()
            For Each s As String In lstXMPUsedExifTags.Items
                .Item2ConvertAdd(CType([Enum].Parse(GetType(Picture.ExifTag), s), Picture.ExifTag))
            Next
        End With

        With Picture.XMP.ConvertData.GPS
            .Clear()
            For Each s As String In lstXMPUsedGPSTags.Items
                .Item2ConvertAdd(CType([Enum].Parse(GetType(Picture.GPSTag), s), Picture.GPSTag))
            Next
        End With

        With Picture.XMP.ConvertData.IPTC
            .Clear()
            For Each s As String In lstXMPUsedIPTCTags.Items
                .Item2ConvertAdd(CType([Enum].Parse(GetType(IPTCApplicationTag), s), IPTCApplicationTag))
            Next
        End With

        ' These keys are written after the lists are rebuilt, so they match the list box contents.
        _oSection.Key("XMPExifToIPTC") = Picture.XMP.ConvertData.Exif.SaveConvertListToString
        _oSection.Key("XMPGPSToIPTC") = Picture.XMP.ConvertData.GPS.SaveConvertListToString
        _oSection.Key("XMPIPTCToOther") = Picture.XMP.ConvertData.IPTC.SaveConvertListToString

    End Sub


#End Region

#Region "IPTC Replace"

    ''' <summary>
    ''' Fills the grid with rows that edit the IPTCReplaceStrings section: the enabled flag, the
    ''' separator choice, the CSL delimiter and a combo box for the default section. Each
    ''' Create*Entry call gets the section and key name for its row.
    ''' </summary>
    Private Sub InitIPTCData()
        Dim s As INI.Section
        Try
            _oIPTCReplace.SectionAddIfNotExist("IPTCReplaceStrings", True) ' a fresh replacement file lacks it
            s = _oIPTCReplace("IPTCReplaceStrings", True)
            dgvIPTCReplace.Rows.Clear()
            dgvIPTCReplace.Rows.Add(CreateBoolEntry(_Resources(35), s, "Enabled", True))
            dgvIPTCReplace.Rows.Add(CreateComboEntry(_Resources(36), s, "Seperator", "Colon", "Colon Comma Pipe Semicolon CrLf".Split(" "c)))
            dgvIPTCReplace.Rows.Add(CreateCSLEntry(_Resources(37), s, "CslDelimiter", ChrW(44), "Tag", "Find Replace".Split(","c)))
            ' The file's section names, returned as a string array.
            Dim sSections As String() = CType(_oIPTCReplace.Sections(VariantType.Array Or VariantType.String), String())
            Try
                ' Reversing and then trimming the array drops the first two section names of the
                ' original order; the rest is sorted. For example, {A, B, C, D} becomes {D, C, B,
                ' A}, then {D, C}, then {C, D}. If this throws, the catch block skips adding the
                ' default-section row.
                Array.Reverse(sSections)
                ReDim Preserve sSections(0 To sSections.Length - 3)
                Array.Sort(sSections)
                dgvIPTCReplace.Rows.Add(CreateComboEntry(_Resources(38), s, "SectionDefault", "", sSections))
            Catch
            End Try
        Finally
            s = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes the grid's edits back into the INI keys bound to each row. Column 1's Tag holds one
    ''' key or an array of keys. Every key receives the cell value converted by GetValue, and rows
    ''' without a Tag are skipped.
    ''' </summary>
    Private Sub SaveIPTCData()
        With dgvIPTCReplace
            For i As Integer = 0 To .RowCount - 1
                Dim dgvc As DataGridViewCell = .Rows(i).Cells(1)
                Select Case True
                    Case dgvc.Tag Is Nothing
                    Case TypeOf dgvc.Tag Is INI.Key
                        Dim key As INI.Key = DirectCast(dgvc.Tag, INI.Key)
                        key.Value = GetValue(dgvc.Value)
                    Case TypeOf dgvc.Tag Is INI.Key()
                        For Each key As INI.Key In DirectCast(dgvc.Tag, INI.Key())
                            key.Value = GetValue(dgvc.Value)
                        Next
                End Select
                dgvc = Nothing
            Next
        End With
    End Sub

#End Region

End Class
