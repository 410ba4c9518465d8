' Part of a user control that edits a vCard document held in _VCard and shows its contents in a
' summary grid. Grid helpers turn vCard lines into text or link rows, and clicking a link row
' opens a mail or web address through the shell. The right-hand editors for e-mail, photo and
' logo, name suggestions, the address label and private phone numbers write into the list boxes or
' _VCard, and each user edit ends in MarkDirty. The phone editors share the _PrivateTelIntern flag
' so that filling the type combo and option boxes from the selection is not mistaken for a user
' edit and written back into the selected entry.
#Region "OptionenJ"
Option Explicit On
Option Infer On
Option Strict On
#End Region

#Region "Imports"
Imports RenraRia.Data.Address.VCard
Imports RenraRia.Data.Address.VCard.Definition
Imports RenraRia.Data.Address.VCard.VCardLineType
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.Dialog.Routinen.Controls.Grid
Imports System.IO
Imports RenraRia.Picture.Picture
Imports RenraRia.Dialog.Routinen.ComboBox
Imports RenraRia.Dialog.Routinen.Controls

#End Region

Namespace Global
Partial Public Class VCardControl
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

#Region "Eigenschaften"
#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' vCard document that this control reads from and writes to; photo and logo changes are stored
    ''' in it directly.
    ''' </summary>
    Private _VCard As Document
    ''' <summary>
    ''' While True, data changes such as the birthday's are not reported through MarkDirty.
    ''' </summary>
    Private _Intern As Boolean
    ''' <summary>
    ''' Upper bound in pixels for the width and for the height of a picked photo or logo; a larger
    ''' image is resized before it is stored.
    ''' </summary>
    Private _MaxImagePixelSize As Integer
    ''' <summary>
    ''' Set while code fills the phone type combo and option check boxes, so their change handlers
    ''' leave the selected phone entry untouched and do not call MarkDirty.
    ''' </summary>
    Private _PrivateTelIntern As Boolean
    ''' <summary>
    ''' Localized strings shared by all instances, read by index for dialog titles, filters and
    ''' messages.
    ''' </summary>
    Private Shared _Resources As String()
#End If

#If False Then ' repeat: declared in another file of this class
    Private WithEvents imgPerson As PictureBox
    Friend WithEvents ToolTip As ToolTip
    Private WithEvents txtPersonAdditionalName As WPTextBox
    Private WithEvents txtPersonFirstName As WPTextBox
    Private WithEvents txtPersonLastName As WPTextBox
    Private WithEvents cmbPersonDescription As System.Windows.Forms.ComboBox
    Private WithEvents txtPersonNickName As WPTextBox
    Private WithEvents txtPersonEMail As TextBox
    Private WithEvents lstPersonEMail As VelmeLix
    Private WithEvents txtPrivateStreet As WPTextBox
    Private WithEvents txtPrivatePostOfficeBox As WPTextBox
    Private WithEvents txtPrivatePostalCode As WPTextBox
    Private WithEvents txtPrivateCity As WPTextBox
    Private WithEvents txtPrivateCountry As WPTextBox
    Private WithEvents txtPrivateLabel As WPTextBox
    Private WithEvents txtPrivateWebSite As WPTextBox
    Private WithEvents lstPrivateTel As VelmeLix
    Private WithEvents btnPrivateTelAdd As Button
    Private WithEvents txtPrivateTel As TextBox
    Friend WithEvents cmbPrivateTelType As System.Windows.Forms.ComboBox
    Friend WithEvents chkPrivateMessageOption As CheckBox
    Friend WithEvents chkPrivateFaxOption As CheckBox
    Friend WithEvents chkPrivateSpeechOption As CheckBox
    Private WithEvents imgWorkLogo As PictureBox
#End If
#End Region

#Region "Methoden"
    ''' <summary>
    ''' Fügt den Inhalt einer Datenstruktur nach VCard-Standard in eine Grid-Section als Text ein.
    ''' </summary>
    ''' <param name="Items">Aufzulistene Items mit allen Zusatzinformationen</param>
    ''' <returns>True bei Erfolg, false, wenn keine Daten angegeben wurden.</returns>
    Public Function AddVCardItems(Section As Section, ByVal Items As LineStructure()) As Boolean
        ' Starts as False so an empty array reports that nothing was added; a Nothing array throws
        ' in For Each instead.
        Dim Result As Boolean = False
        For Each i As LineStructure In Items
            ' Each item becomes one plain text row built from its description, value and preferred
            ' flag, in array order.
            Section.Rows.Add(AddTextRow(i.Description, i.Value, i.IsPreferred))
            Result = True
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Single-item form: Nothing adds no row and returns False; any other item adds exactly one row
    ''' and returns True, because the loop body returns on its first pass.
    ''' </summary>
    Public Function AddVCardItem(Section As Section, ByVal _Item As LineStructure) As Boolean
        Dim i As LineStructure = _Item
        While i IsNot Nothing
            With Section.Rows
                .Add(AddTextRow(_Item.Description, _Item.Value, _Item.IsPreferred))
                Return True
            End With
        End While
        Return False
    End Function

    ''' <summary>
    ''' Fügt den Inhalt einer Datenstruktur nach VCard-Standard als Hyperlink in eine Grid-Section ein.
    ''' </summary>
    ''' <param name="Items">Aufzulistene Items mit allen Zusatzinformationen</param>
    ''' <returns>True bei Erfolg, false, wenn keine Daten angegeben wurden.</returns>
    Public Function AddVCardUrlItems(Section As Section, ByVal Items As LineStructure()) As Boolean
        ' Same contract as AddVCardItems, but the rows come from AddUrlRow so their values appear
        ' as links that dgvSummary_CellClick can open.
        Dim Result As Boolean = False
        For Each i As LineStructure In Items
            Section.Rows.Add(AddUrlRow(i.Description, i.Value, i.IsPreferred))
            Result = True
        Next
        Return Result
    End Function

#End Region

#Region "Ereignisbehandlungsroutinen"

#Region "LINKS"

#Region "DataGridView"

    ''' <summary>
    ''' Repaints the whole row of the changed cell, so a change in one cell's state, such as
    ''' selection, is redrawn across every cell of that row.
    ''' </summary>
    Private Sub dgvSummary_CellStateChanged(sender As Object, e As DataGridViewCellStateChangedEventArgs) Handles dgvSummary.CellStateChanged
        Dim dgv As DataGridView = CType(sender, DataGridView)
        dgv.InvalidateRow(e.Cell.RowIndex)
        dgv = Nothing
    End Sub

    Private Sub dgvSummary_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvSummary.CellClick
        ' Header clicks report -1 as the row or column index; returning early keeps them from
        ' indexing Rows or Cells.
        If e.RowIndex = -1 Then Return
        If e.ColumnIndex = -1 Then Return
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If TypeOf dgv.Rows(e.RowIndex).Cells(e.ColumnIndex) Is DataGridViewLinkCell = True Then
            ' Opens a link only while the grid shows the hand cursor, so a click on a link cell in
            ' any other cursor state does nothing.
            If dgv.Cursor = Cursors.Hand = True Then
                Dim c As DataGridViewLinkCell = CType(dgv.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewLinkCell)
                Try
                    Dim _Value As String = CStr(c.Value)
                    ' A value with "@" and no "." is sent as mailto with the contact's display
                    ' name, for example "Name<user@host>"; every other value goes through
                    ' GetLinkUri.
                    If _Value.Contains("@") = True AndAlso _Value.Contains(".") = False Then
                        Process.Start("mailto:" & _VCard.DisplayName & "<" & _Value & ">")
                    Else
                        Process.Start(GetLinkUri(_Value).AbsoluteUri)
                    End If
                Catch ex As Exception
                    ' Any failure, such as an unsupported scheme thrown by GetLinkUri or a failing
                    ' Process.Start, is shown to the user and not passed on.
                    RenraRia.MessageBox.Message.Show(ex.Message, "Fehler beim Öffnen", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None)
                End Try
                c = Nothing
            End If
        End If
        dgv = Nothing
    End Sub

    Private Sub dtPersonBirthday_DataChanged(sender As Object) Handles dtPersonBirthday.DataChanged
        ' Birthday edits count as user changes only while _Intern is False.
        If _Intern = False Then MarkDirty()
    End Sub

#End Region

#End Region

#Region "RECHTS"

#Region "Person"

    Private Sub btnEMailPersonAdd_Click(sender As Object, e As EventArgs) Handles btnEMailPersonAdd.Click
        lstAddMail(lstPersonEMail, txtPersonEMail)
    End Sub

    Private Sub btnEMailPersonWork_Click(sender As Object, e As EventArgs) Handles btnEMailPersonWork.Click
        ' Edit, preferred toggle and delete act on the list's current selection, and each handler
        ' then calls MarkDirty whether or not anything was selected.
        lstPersonEMail.SelectedItemEdit()
        MarkDirty()
    End Sub

    Private Sub btnEMailPersonStandard_Click(sender As Object, e As EventArgs) Handles btnEMailPersonStandard.Click
        lstPersonEMail.SelectedItemTogglePreferred()
        MarkDirty()
    End Sub

    Private Sub btnEMailPersonDel_Click(sender As Object, e As EventArgs) Handles btnEMailPersonDel.Click
        lstPersonEMail.SelectedItemsDelete()
        MarkDirty()
    End Sub

    Private Sub txtPersonEMail_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPersonEMail.KeyDown
        Select Case e.KeyData
            ' Both Enter and Ctrl+Enter add the typed address, the same as the add button.
            Case Keys.Enter, Keys.Control Or Keys.Enter
                ' Suppressing the key press keeps Enter from being handled further by the text box
                ' after the address is taken.
                e.SuppressKeyPress = True
                ' The trimmed text goes into the autocomplete source before lstAddMail runs, so
                ' the address is offered again later.
                txtPersonEMail.AutoCompleteCustomSource.Add(txtPersonEMail.Text.Trim)
                lstAddMail(lstPersonEMail, txtPersonEMail)
                txtPersonEMail.Focus()
        End Select
    End Sub

    Private Sub imgPerson_Click(sender As Object, e As EventArgs) Handles imgPerson.Click
        Using ofd As New OpenFileDialog
            With ofd
                ' The filter allows JPEG, PNG and BMP files only; its caption comes from the
                ' resource table.
                .Filter = String.Format("{0}|*.jpg;*.jpeg;*.jpe;*.png;*.bmp", _Resources(23))
                .DefaultExt = "jpg"
                .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyPictures
                .AddExtension = True
                .CheckFileExists = True
                .CheckPathExists = True
                .Multiselect = False
                .Title = _Resources(21)
                .SupportMultiDottedExtensions = True
                Select Case .ShowDialog(Me)
                    Case DialogResult.OK
                        Try
                            Dim _VCardImage As New VCardLineType.Photo
                            ' The cast to Bitmap and the file read sit inside the Try, so an
                            ' unreadable or unsupported file ends in the error message and _VCard
                            ' stays unchanged.
                            Dim _Image As Bitmap = CType(Image.FromFile(.FileName), Bitmap)
                            ' An image is resized when either side exceeds the limit; with a limit
                            ' of 256, a 300×200 picture is resized to fit New Size(256, 256),
                            ' while a 200×200 picture keeps its original bytes and extension.
                            If _Image.Width > _MaxImagePixelSize OrElse _Image.Height > _MaxImagePixelSize Then
                                _Image = RenraRia.Picture.Picture.FastResize(_Image, New Size(_MaxImagePixelSize, _MaxImagePixelSize))
                                _VCardImage.Image = _Image
                            Else
                                _VCardImage.SetImageData(File.ReadAllBytes(.FileName), IO.Path.GetExtension(.FileName))
                            End If
                            imgPerson.Image = _Image
                            ' Any existing photo line is removed before the new one is added, so
                            ' the document keeps at most the one photo just chosen.
                            _VCard.RemoveAtType(VCardLineType.Photo.VCardName)
                            _VCard.Add(_VCardImage)
                            ' The tooltip is rebuilt from the image now shown, and only after the
                            ' vCard was updated.
                            ToolTip.SetToolTip(imgPerson, GetToolTip(imgPerson.Image))
                            MarkDirty()
                        Catch ex As Exception
                            RenraRia.MessageBox.Message.Show(Me, _Resources(22) & Environment.NewLine & ex.Message, _Resources(21), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None)
                        End Try
                    Case DialogResult.Cancel
                    Case DialogResult.Abort
                End Select
            End With
        End Using
    End Sub

    Private Sub imgWorkLogo_Click(sender As Object, e As EventArgs) Handles imgWorkLogo.Click
        Using ofd As New OpenFileDialog
            With ofd
                .Filter = String.Format("{0}|*.jpg;*.jpeg;*.jpe;*.png;*.bmp", _Resources(23))
                .DefaultExt = "jpg"
                .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyPictures
                .AddExtension = True
                .CheckFileExists = True
                .CheckPathExists = True
                .Multiselect = False
                .Title = _Resources(21)
                .SupportMultiDottedExtensions = True
                Select Case .ShowDialog(Me)
                    Case DialogResult.OK
                        Try
                            Dim _VCardImage As New VCardLineType.Logo
                            Dim _Image As Bitmap = CType(Image.FromFile(.FileName), Bitmap)
                            ' Same size rule as for the photo: only a logo wider or taller than
                            ' _MaxImagePixelSize is resized, otherwise the file bytes are kept
                            ' unchanged.
                            If _Image.Width > _MaxImagePixelSize OrElse _Image.Height > _MaxImagePixelSize Then
                                _Image = RenraRia.Picture.Picture.FastResize(_Image, New Size(_MaxImagePixelSize, _MaxImagePixelSize))
                                _VCardImage.Image = _Image
                            Else
                                _VCardImage.SetImageData(File.ReadAllBytes(.FileName), IO.Path.GetExtension(.FileName))
                            End If
                            imgWorkLogo.Image = _Image
                            ' Drops the previous logo line so the new logo replaces it and is not
                            ' added alongside it.
                            _VCard.RemoveAtType(VCardLineType.Logo.VCardName)
                            _VCard.Add(_VCardImage)
                            ToolTip.SetToolTip(imgWorkLogo, GetToolTip(imgWorkLogo.Image))
                            MarkDirty()
                        Catch ex As Exception
                            RenraRia.MessageBox.Message.Show(Me, _Resources(22) & Environment.NewLine & ex.Message, _Resources(21), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None)
                        End Try
                    Case DialogResult.Cancel
                    Case DialogResult.Abort
                End Select
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Runs when focus leaves any of the four name boxes and rebuilds the display-name suggestions
    ''' from their current text.
    ''' </summary>
    Private Sub txtPersonAdditionalName_Leave(sender As Object, e As EventArgs) Handles txtPersonAdditionalName.Leave, txtPersonFirstName.Leave, txtPersonLastName.Leave, txtPersonNickName.Leave
        'Description
        With cmbPersonDescription
            Try
                .BeginUpdate()
                ' Clearing first means the suggestions always reflect the current name fields and
                ' never pile up across calls.
                .Items.Clear()
                RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, (CStr(txtPersonLastName.Text) & "!" & CStr(txtPersonFirstName.Text)).Trim)
                ' In additional names and nicknames, commas become spaces and ":" and ">" become
                ' "!" before the parts are joined with "!".
                RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, CStr(txtPersonLastName.Text & "!" & CStr(txtPersonFirstName.Text & "!" & CStr(txtPersonAdditionalName.Text.Replace(","c, " "c).Replace(":", "!").Replace(">", "!")))).Trim)
                RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, CStr(txtPersonFirstName.Text & "!" & CStr(txtPersonLastName.Text)).Trim)
                RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, CStr(txtPersonFirstName.Text & "!" & CStr(txtPersonAdditionalName.Text.Replace(","c, " "c).Replace(":", "!").Replace(">", "!")) & "!" & CStr(txtPersonLastName.Text)).Trim)
                RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, CStr(txtPersonNickName.Text.Replace(","c, " "c).Replace(":", "!").Replace(">", "!")).Trim)
            Finally
                .EndUpdate()
            End Try
        End With
        ' Suggestions that combine the name with the organization are added only when the vCard
        ' has an organization line; they are appended after the plain name suggestions.
        Dim _VCardEntry As Organization = CType(_VCard(GetType(VCardLineType.Organization)), Organization)
        If _VCardEntry IsNot Nothing Then
            With _VCardEntry
                cmbPersonDescription.BeginUpdate()
                Try
                    RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, CStr(.Name).Trim)
                    ' Organization variants put ">" between person and organization and end with
                    ' "(", in both name orders and both positions of the organization.
                    RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, CStr(txtPersonLastName.Text & "!" & CStr(txtPersonFirstName.Text) & ">" & CStr(.Name) & "(").Trim)
                    RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, CStr(txtPersonFirstName.Text & "!" & CStr(txtPersonLastName.Text) & ">" & CStr(.Name) & "(").Trim)
                    RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, (CStr(.Name) & ">" & CStr(txtPersonLastName.Text) & "!" & CStr(txtPersonFirstName.Text) & "(").Trim)
                    RenraRia.Dialog.Routinen.ComboBox.AddItem(cmbPersonDescription, (CStr(.Name) & ">" & CStr(txtPersonFirstName.Text) & "!" & CStr(txtPersonLastName.Text) & "(").Trim)
                Finally
                    cmbPersonDescription.EndUpdate()
                End Try
            End With
        End If
    End Sub

    Private Sub btnPrivateLabelGenerator_Click(sender As Object, e As EventArgs) Handles btnPrivateLabelGenerator.Click
        Dim _Label As String = String.Empty
        ' The name line is preferred as the label's first line; the view-name text is used only
        ' when no name line exists.
        Dim _VCardEntry As LineStructure = _VCard(GetType(VCardLineType.Name))
        If _VCardEntry IsNot Nothing Then
            With CType(_VCardEntry, VCardLineType.Name)
                ' Builds prefixes, first name, last name and suffixes joined by "!", so empty
                ' parts leave separators such as "!Max!Muster!".
                _Label = Join(.HonoricPrefixes.ToArray(), "!") & "!" &
                    CStr(.FirstName) & "!" & CStr(.LastName) & "!" & Join(.HonoricSuffixes.ToArray(), "!")
            End With
        Else
            _VCardEntry = _VCard(GetType(VCardLineType.ViewName))
            If _VCardEntry IsNot Nothing Then
                With CType(_VCardEntry, ViewName)
                    _Label = .Text
                End With
            End If
        End If
        ' Splitting on "!" with RemoveEmptyEntries and rejoining collapses the empty parts:
        ' "!Max!Muster!" becomes "Max!Muster"; with neither a name nor a view name, the first line
        ' stays empty.
        _Label = String.Join("!", _Label.Trim.Split(New String() {"!"}, StringSplitOptions.RemoveEmptyEntries))
        ' Post office box and street are added on their own lines only when filled, in that order,
        ' above the postal code and city.
        If txtPrivatePostOfficeBox.TextLength > 0 Then _Label = CStr(_Label & Environment.NewLine & txtPrivatePostOfficeBox.Text)
        If txtPrivateStreet.TextLength > 0 Then _Label = CStr(_Label & Environment.NewLine & txtPrivateStreet.Text)
        ' The postal code and city line is always added, even when both boxes are empty.
        _Label = _Label & Environment.NewLine & CStr(txtPrivatePostalCode.Text.Trim) & "!" & CStr(txtPrivateCity.Text.Trim)
        With txtPrivateCountry.Text.Trim.ToLower
            If .Contains("deutschland") = False OrElse .Contains("germany") = True Then
                _Label = CStr(_Label & Environment.NewLine & txtPrivateCountry.Text.Trim)
            End If
        End With
        ' The generated label replaces anything the user typed in the label box before.
        txtPrivateLabel.Text = _Label
        MarkDirty()
    End Sub

    Private Sub txtPrivateTel_Enter(sender As Object, e As EventArgs) Handles txtPrivateTel.Enter
        ' Clearing the selection fires lstPrivateTel_SelectedIndexChanged, which resets the
        ' options; then voice and the first type are set as defaults for a new number.
        lstPrivateTel.SelectedIndex = -1
        Try
            ' The flag keeps the type and check box handlers from writing to any entry or calling
            ' MarkDirty while the defaults are set.
            _PrivateTelIntern = True
            chkPrivateSpeechOption.Checked = True
            cmbPrivateTelType.SelectedIndex = 0
        Finally
            _PrivateTelIntern = False
        End Try
    End Sub

    Private Sub lstPrivateTel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstPrivateTel.SelectedIndexChanged
        With CType(sender, ListBox)
            Try
                _PrivateTelIntern = True
                ' With no selection every option is cleared; otherwise the options and the type
                ' are loaded from the selected phone entry.
                Select Case .SelectedIndex
                    Case -1
                        chkPrivateFaxOption.Checked = False
                        chkPrivateMessageOption.Checked = False
                        chkPrivateSpeechOption.Checked = False
                        cmbPrivateTelType.SelectedIndex = -1
                    Case Else
                        Dim _ContactInfo As ExtendedListItem_Telefon = CType(.SelectedItem, ExtendedListItem_Telefon)
                        chkPrivateFaxOption.Checked = _ContactInfo.CanFax
                        chkPrivateMessageOption.Checked = _ContactInfo.CanMessage
                        chkPrivateSpeechOption.Checked = _ContactInfo.CanVoice
                        ' Finds the combo entry by the text eToString builds from the type and fax
                        ' flag; if no entry matches, IndexOf returns -1 and the combo shows no
                        ' selection.
                        cmbPrivateTelType.SelectedIndex = cmbPrivateTelType.Items.IndexOf(eToString(_ContactInfo.Type, _ContactInfo.CanFax))
                        _ContactInfo = Nothing
                End Select
            Finally
                _PrivateTelIntern = False
            End Try
        End With
    End Sub

    Private Sub cmbPrivateTelType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPrivateTelType.SelectedIndexChanged
        Select Case cmbPrivateTelType.SelectedIndex
            ' The type choice sets the voice and fax boxes: types 0, 2 and 4 mean voice only, type
            ' 1 means fax only, and type 3 leaves both as they are.
            Case 0, 2, 4
                chkPrivateSpeechOption.Checked = True
                chkPrivateFaxOption.Checked = False
            Case 1
                chkPrivateFaxOption.Checked = True
                chkPrivateSpeechOption.Checked = False
            Case 3
        End Select
        ' This guard runs after the check boxes are set, so for a user choice their own handlers
        ' have already updated the selected entry's voice and fax flags.
        If _PrivateTelIntern = True Then Return
        If lstPrivateTel.SelectedIndex = -1 Then Return
        With CType(lstPrivateTel.SelectedItem, ExtendedListItem_Telefon)
            ' Writes the chosen type back into the selected entry; the list item is changed in
            ' place.
            .Type = eToType(CStr(cmbPrivateTelType.SelectedItem))
        End With
        MarkDirty()
    End Sub

    Private Sub chkPrivateSpeechOption_CheckedChanged(sender As Object, e As EventArgs) Handles chkPrivateSpeechOption.CheckedChanged
        ' Each option box changes its flag on the selected entry only for a user click with an
        ' entry selected.
        If _PrivateTelIntern = True Then Return
        If lstPrivateTel.SelectedIndex = -1 Then Return
        With CType(lstPrivateTel.SelectedItem, ExtendedListItem_Telefon)
            .CanVoice = chkPrivateSpeechOption.Checked
        End With
        MarkDirty()
    End Sub

    Private Sub chkPrivateFaxOption_CheckedChanged(sender As Object, e As EventArgs) Handles chkPrivateFaxOption.CheckedChanged
        If _PrivateTelIntern = True Then Return
        If lstPrivateTel.SelectedIndex = -1 Then Return
        With CType(lstPrivateTel.SelectedItem, ExtendedListItem_Telefon)
            .CanFax = chkPrivateFaxOption.Checked
        End With
        MarkDirty()
    End Sub

    Private Sub chkPrivateMessageOption_CheckedChanged(sender As Object, e As EventArgs) Handles chkPrivateMessageOption.CheckedChanged
        If _PrivateTelIntern = True Then Return
        If lstPrivateTel.SelectedIndex = -1 Then Return
        With CType(lstPrivateTel.SelectedItem, ExtendedListItem_Telefon)
            .CanMessage = chkPrivateMessageOption.Checked
        End With
        MarkDirty()
    End Sub

    Private Sub btnPrivateTelAdd_Click(sender As Object, e As EventArgs) Handles btnPrivateTelAdd.Click
        ' An empty number is ignored without a message; a missing type shows a message and adds
        ' nothing.
        If txtPrivateTel.TextLength = 0 Then Return
        If cmbPrivateTelType.SelectedIndex = -1 Then
            RenraRia.MessageBox.Message.Show(Me, _Resources(25), _Resources(24), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None)
            Return
        End If
        ' New entries start as not preferred with destination home, taking type and options from
        ' the current controls.
        Dim _ContactInfo As New ExtendedListItem_Telefon(txtPrivateTel.Text, False, eToType(CStr(cmbPrivateTelType.SelectedItem)), Destination.home,
                                 chkPrivateSpeechOption.Checked, chkPrivateFaxOption.Checked, chkPrivateMessageOption.Checked)
        lstPrivateTel.BeginUpdate()
        Try
            ' Selecting the new entry fires lstPrivateTel_SelectedIndexChanged, which reloads the
            ' option controls from the entry just added.
            lstPrivateTel.SelectedIndex = lstPrivateTel.Add(CType(_ContactInfo, ExtendedListItem))
        Finally
            lstPrivateTel.EndUpdate()
        End Try
        txtPrivateTel.Clear()
        lstPrivateTel.Focus()
        MarkDirty()
    End Sub

    Private Sub txtPrivateTel_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPrivateTel.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.Enter, Keys.Enter
                e.SuppressKeyPress = True
                ' Enter adds the trimmed number to autocomplete and then runs the same path as the
                ' add button.
                txtPrivateTel.AutoCompleteCustomSource.Add(txtPrivateTel.Text.Trim)
                btnPrivateTelAdd.PerformClick()
                txtPrivateTel.Focus()
        End Select
    End Sub

    Private Sub btnPrivateTelEdit_Click(sender As Object, e As EventArgs) Handles btnPrivateTelEdit.Click
        lstPrivateTel.SelectedItemEdit()
        MarkDirty()
    End Sub

    Private Sub btnPrivateTelStandard_Click(sender As Object, e As EventArgs) Handles btnPrivateTelStandard.Click
        lstPrivateTel.SelectedItemTogglePreferred()
        MarkDirty()
    End Sub

    Private Sub telPrivateTelDel_Click(sender As Object, e As EventArgs) Handles telPrivateTelDel.Click
        lstPrivateTel.SelectedItemsDelete()
        MarkDirty()
    End Sub

    Private Sub btnPrivateWebSite_Click(sender As Object, e As EventArgs) Handles btnPrivateWebSite.Click
        Try
            Dim _Value As String = txtPrivateWebSite.Text
            ' An empty address does nothing; a value with "@" and no "." opens as plain mailto,
            ' anything else as a link from GetLinkUri.
            If String.IsNullOrEmpty(_Value) = True Then Return
            'Es gibt eine E-Mail-Adresse?
            If _Value.Contains("@") = True AndAlso _Value.Contains(".") = False Then
                'Es ist eher eine E-Mail-Addresse.
                Process.Start("mailto:" & _Value)
                Return
            End If
            Process.Start(GetLinkUri(_Value).AbsoluteUri)
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(Me, ex.Message, _Resources(26), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None)
        End Try
    End Sub

    Private Shared Function GetLinkUri(ByVal Value As String) As System.Uri
        Dim _Uri As System.Uri = Nothing
        Dim _Text As String = Value.Trim
        If System.Uri.TryCreate(_Text, UriKind.Absolute, _Uri) = False Then
            ' Text that does not parse even with the added prefix throws UriFormatException.
            If System.Uri.TryCreate("http://" & _Text, UriKind.Absolute, _Uri) = False Then Throw New System.UriFormatException()
        End If
        ' Only HTTP, HTTPS, FTP, mailto and news are returned; any other scheme, such as file,
        ' throws UriFormatException, which each caller catches and shows.
        Select Case _Uri.Scheme
            Case System.Uri.UriSchemeHttp, System.Uri.UriSchemeHttps, System.Uri.UriSchemeFtp, System.Uri.UriSchemeMailto, System.Uri.UriSchemeNews
                Return _Uri
        End Select
        Throw New System.UriFormatException()
    End Function

#End Region

#End Region

#End Region

End Class
End Namespace
