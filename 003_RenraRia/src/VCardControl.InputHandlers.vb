Imports System.ComponentModel
Imports RenraRia.Data.Address
Imports RenraRia.Localization
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Initialization

Partial Public Class VCardControl
    Inherits UserControl
    Implements Initable, ILocalizationResource
#Region "Fields"

#End Region

#Region "Methods"

#Region "Control"
    Private Sub VCardControl_Validating(sender As Object, e As CancelEventArgs) Handles txtPrivateWebSite.Validating, txtWorkWebSite.Validating
        Dim textbox As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)
        Dim strText As String
        Dim i As Int32 = textbox.TextLength
        If (i = 0) Then Return
        strText = textbox.Text
        Do
            Dim result As Boolean = True

            Select Case result
                Case Not strText.Contains("/")
                    RenraRia.MessageBox.Message.Show(Me, _Resources(27), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    ' Cancelling Validating keeps focus in the box and leaves the text exactly as
                    ' typed.
                    e.Cancel = True
                    Return
                Case Not (strText.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse strText.ToLower.Contains("www."))
                    strText = "www." & strText
                Case Not strText.StartsWith("http://", StringComparison.OrdinalIgnoreCase)
                    strText = "http://" & strText
                Case Else
                    Exit Do
            End Select
        Loop

        ' Reached only through Exit Do; the refused case returns earlier and never alters the
        ' text.
        textbox.Text = strText
    End Sub

    Private Sub btnPrivateEMailAdd_Click(sender As Object, e As EventArgs) Handles btnPrivateEMailAdd.Click
        lstAddMail(lstPrivateEMail, txtPrivateEMail)
    End Sub

    Private Sub btnPrivateEMailWork_Click(sender As Object, e As EventArgs) Handles btnPrivateEMailWork.Click
        ' The edit, preferred and delete buttons act on the list's current selection and then call
        ' MarkDirty whether or not anything was selected.
        lstPrivateEMail.SelectedItemEdit()
        Call MarkDirty()
    End Sub

    Private Sub btnPrivateEMailStandard_Click(sender As Object, e As EventArgs) Handles btnPrivateEMailStandard.Click
        lstPrivateEMail.SelectedItemTogglePreferred()
        Call MarkDirty()
    End Sub

    Private Sub btnPrivateEMailDel_Click(sender As Object, e As EventArgs) Handles btnPrivateEMailDel.Click
        lstPrivateEMail.SelectedItemsDelete()
        Call MarkDirty()
    End Sub

    ''' <summary>
    ''' Enter and Ctrl+Enter both add the typed address. SuppressKeyPress keeps the key from
    ''' reaching the text box. The trimmed text joins the autocomplete list even when lstAddMail
    ''' then refuses it.
    ''' </summary>
    Private Sub txtPrivateEMail_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPrivateEMail.KeyDown
        Select Case e.KeyData
            Case Keys.Enter, Keys.Enter Or Keys.Control
                e.SuppressKeyPress = True
                txtPrivateEMail.AutoCompleteCustomSource.Add(txtPrivateEMail.Text.Trim)
                lstAddMail(lstPrivateEMail, txtPrivateEMail)
                txtPrivateEMail.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Builds the postal label in three parts: the organization parts, then the name parts, then at
    ''' most one work address.
    ''' </summary>
    Private Sub btnWorkLabelPostGenerator_Click(sender As Object, e As EventArgs) Handles btnWorkLabelPostGenerator.Click
        Dim strText As String = ""
        Dim additional1 As RenraRia.Data.Address.VCard.Definition.LineStructure
        Dim aL As RenraRia.Data.Address.VCard.Definition.LineStructure()
        Dim p As RenraRia.Data.Address.VCard.VCardLineType.Address
        Dim strPostOfJustBox As String

        ' With an organization, the structured name is appended after it. Without one, the
        ' structured name alone is used, and without that the display name. If none exists, the
        ' name part stays empty.
        additional1 = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Organization))
        If (additional1 IsNot Nothing) Then
            With CType(additional1, RenraRia.Data.Address.VCard.VCardLineType.Organization)
                ' Name, office and section are concatenated with a separator, split on it with
                ' empty entries removed, and rejoined, so empty organization parts leave nothing
                ' behind.
                strText = String.Join("", (.Name & "" & .Office & "" & .Section).Split(New String() {""}, StringSplitOptions.RemoveEmptyEntries))
            End With

            additional1 = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Name))
            If (additional1 IsNot Nothing) Then
                With CType(additional1, RenraRia.Data.Address.VCard.VCardLineType.Name)
                    ' Prefixes, first name, last name and suffixes are joined with "!", so missing
                    ' parts still leave their "!" marks; with no prefixes or suffixes the result
                    ' is "!First!Last!".
                    strText = strText & "" & Join(.HonoricPrefixes.ToArray, "!") &
                        "!" & .FirstName & "!" & .LastName & "!" &
                        Join(.HonoricSuffixes.ToArray, "!")
                End With
            End If
        Else
            additional1 = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Name))
            If (additional1 IsNot Nothing) Then
                With CType(additional1, RenraRia.Data.Address.VCard.VCardLineType.Name)
                    strText = Join(.HonoricPrefixes.ToArray, "!") &
                        "!" & .FirstName & "!" & .LastName & "!" &
                        Join(.HonoricSuffixes.ToArray, "!")
                End With
            Else
                additional1 = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.ViewName))
                If (additional1 IsNot Nothing) Then
                    With CType(additional1, RenraRia.Data.Address.VCard.VCardLineType.ViewName)
                        strText = .Text
                    End With
                End If
            End If
        End If

        ' Replaces one marker sequence with "!" and removes the tab-led marker sequence from the
        ' name part, then trims leading and trailing line breaks and spaces.
        strText = strText.Trim.Replace("""ġ", "!").Replace(vbTab & "ĉȏ̋", "").Trim({Chr(10), Chr(13), " "c})

        ' Only work addresses are read. When there is none, the loop does nothing and the label
        ' holds just the name part.
        aL = _VCard("adr", RenraRia.Data.Address.VCard.Definition.Destination.work)
        For i As Int32 = 0 To aL.Length - 1  'Int32
            p = CType(aL(i), RenraRia.Data.Address.VCard.VCardLineType.Address)

            ' Takes the first work address that is not a parcel address, or the single work
            ' address of whatever kind. Exit For stops after that one, so at most one address is
            ' appended.
            If (Not p.IsParcel) OrElse (aL.Length = 1) Then
                With p
                    strPostOfJustBox = ""
                    ' For this label a post office box wins over the street; the parcel label uses
                    ' the opposite order.
                    If (.PostOfficeBox.Length > 0) Then
                        strPostOfJustBox = .PostOfficeBox
                    ElseIf (.Street.Length > 0) Then
                        strPostOfJustBox = .Street
                    End If
                    ' Postal code and city are joined with "!" after the tab-led marker that
                    ' follows the box or street.
                    strPostOfJustBox = strPostOfJustBox & vbTab & "ĉȏ̋" & .PostalCode & "!" & .City
                    If (.Country.Length >= 0) Then
                        ' The country is appended only for addresses marked as international.
                        If (.International = RenraRia.Data.Address.VCard.Definition.Country.intl) Then
                            strPostOfJustBox = strPostOfJustBox & "" & .Country
                        End If
                    End If
                    strText = strText & "" & strPostOfJustBox.Trim({Chr(13), Chr(10), " "c})
                End With
                Exit For
            End If
        Next

        txtWorkPostLabel.Text = strText
        Call MarkDirty()
    End Sub

    ''' <summary>
    ''' Built the same way as the postal label. It differs only in which work address it takes and
    ''' in preferring the street.
    ''' </summary>
    Private Sub btnWorkParcelLabel_Click(sender As Object, e As EventArgs) Handles btnWorkParcelLabel.Click
        Dim strText As String = ""
        Dim additional1 As RenraRia.Data.Address.VCard.Definition.LineStructure
        Dim aL As RenraRia.Data.Address.VCard.Definition.LineStructure()
        Dim p As RenraRia.Data.Address.VCard.VCardLineType.Address
        Dim strPostOfJustBox As String

        additional1 = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Organization))
        If (additional1 IsNot Nothing) Then
            With CType(additional1, RenraRia.Data.Address.VCard.VCardLineType.Organization)
                strText = String.Join("", (.Name & "" & .Office & "" & .Section).Split(New String() {""}, StringSplitOptions.RemoveEmptyEntries))
            End With

            additional1 = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Name))
            If (additional1 IsNot Nothing) Then
                With CType(additional1, RenraRia.Data.Address.VCard.VCardLineType.Name)
                    strText = strText & "" & Join(.HonoricPrefixes.ToArray, "!") &
                        "!" & .FirstName & "!" & .LastName & "!" &
                        Join(.HonoricSuffixes.ToArray, "!")
                End With
            End If
        Else
            additional1 = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Name))
            If (additional1 IsNot Nothing) Then
                With CType(additional1, RenraRia.Data.Address.VCard.VCardLineType.Name)
                    strText = Join(.HonoricPrefixes.ToArray, "!") &
                        "!" & .FirstName & "!" & .LastName & "!" &
                        Join(.HonoricSuffixes.ToArray, "!")
                End With
            Else
                additional1 = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.ViewName))
                If (additional1 IsNot Nothing) Then
                    With CType(additional1, RenraRia.Data.Address.VCard.VCardLineType.ViewName)
                        strText = .Text
                    End With
                End If
            End If
        End If

        strText = strText.Trim.Replace("""ġ", "!").Replace(vbTab & "ĉȏ̋", "").Trim({Chr(10), Chr(13), " "c})

        aL = _VCard("adr", RenraRia.Data.Address.VCard.Definition.Destination.work)
        For i As Int32 = 0 To aL.Length - 1  'Int32
            p = CType(aL(i), RenraRia.Data.Address.VCard.VCardLineType.Address)

            ' Here the first parcel address is taken, or the single work address when there is
            ' only one.
            If (p.IsParcel) OrElse (aL.Length = 1) Then
                With p
                    strPostOfJustBox = ""
                    ' The street wins over the post office box for this label.
                    If (.Street.Length > 0) Then
                        strPostOfJustBox = .Street
                    ElseIf (.PostOfficeBox.Length > 0) Then
                        strPostOfJustBox = .PostOfficeBox
                    End If
                    strPostOfJustBox = strPostOfJustBox & vbTab & "ĉȏ̋" & .PostalCode & "!" & .City
                    If (.Country.Length >= 0) Then
                        If (.International = RenraRia.Data.Address.VCard.Definition.Country.intl) Then
                            strPostOfJustBox = strPostOfJustBox & "" & .Country
                        End If
                    End If
                    strText = strText & "" & strPostOfJustBox.Trim({Chr(13), Chr(10), " "c})
                End With
                Exit For
            End If
        Next

        txtWorkParcelLabel.Text = strText
        Call MarkDirty()
    End Sub


    ''' <summary>
    ''' Entering the number box clears the list selection, so the controls describe a new number.
    ''' The preset to voice and the first type runs under _WorkTelIntern, so no list item is
    ''' changed.
    ''' </summary>
    Private Sub txtWorkTel_Enter(sender As Object, e As EventArgs) Handles txtWorkTel.Enter
        lstWorkTel.SelectedIndex = -1

        Try
            _WorkTelIntern = True
            chkWorkSpeechOption.Checked = True
            cmbWorkTelType.SelectedIndex = 0
        Finally
            _WorkTelIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected number into the check boxes and the type box under _WorkTelIntern, so
    ''' these programmatic changes are not written back to the item. With no selection, everything
    ''' is cleared.
    ''' </summary>
    Private Sub lstWorkTel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstWorkTel.SelectedIndexChanged
        With CType(sender, System.Windows.Forms.ListBox)
            Try
                _WorkTelIntern = True
                Select Case .SelectedIndex
                    Case -1
                        chkWorkFaxOption.Checked = False
                        chkWorkMessageOption.Checked = False
                        chkWorkSpeechOption.Checked = False
                        cmbWorkTelType.SelectedIndex = -1

                    Case Else
                        With CType(.SelectedItem, ExtendedListItem_Telefon)
                            chkWorkFaxOption.Checked = .CanFax
                            chkWorkMessageOption.Checked = .CanMessage
                            chkWorkSpeechOption.Checked = .CanVoice
                            ' The type is matched by the text eToString builds from the type and
                            ' the fax flag. Text that is not among the items gives IndexOf -1 and
                            ' leaves no type selected. Because the type is set last here, the
                            ' presets in cmbWorkTelType_SelectedIndexChanged apply after the flags
                            ' were loaded.
                            cmbWorkTelType.SelectedIndex = cmbWorkTelType.Items.IndexOf(eToString(.Type, .CanFax))
                        End With
                End Select
            Finally
                _WorkTelIntern = False
            End Try
        End With
    End Sub

    Private Sub cmbWorkTelType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbWorkTelType.SelectedIndexChanged
        ' These presets run before the _WorkTelIntern test, so they also apply during internal
        ' fills. Indexes 0, 2 and 4 set voice and clear fax; 1 sets fax and clears voice; other
        ' indexes leave both unchanged.
        Select Case cmbWorkTelType.SelectedIndex
            Case 0, 2, 4
                chkWorkSpeechOption.Checked = True
                chkWorkFaxOption.Checked = False
            Case 1
                chkWorkFaxOption.Checked = True
                chkWorkSpeechOption.Checked = False
            Case Else
        End Select
        ' For a user change with a selected number, eToType converts the item text back into a
        ' type and stores it on that number. The preset check changes above have already reached
        ' the item through their own CheckedChanged handlers.
        If (_WorkTelIntern) Then Exit Sub

        With lstWorkTel
            Select Case .SelectedIndex
                Case -1
                Case Else
                    With CType(.SelectedItem, ExtendedListItem_Telefon)
                        .Type = eToType(CStr(cmbWorkTelType.SelectedItem))
                    End With
                    Call MarkDirty()
            End Select
        End With
    End Sub

    Private Sub chkWorkSpeechOption_CheckedChanged(sender As Object, e As EventArgs) Handles chkWorkSpeechOption.CheckedChanged
        ' Each option handler writes its one flag to the selected number only for user changes
        ' with a selection, then marks the control dirty.
        If (_WorkTelIntern) Then Exit Sub

        With lstWorkTel
            Select Case .SelectedIndex
                Case -1
                Case Else
                    With CType(.SelectedItem, ExtendedListItem_Telefon)
                        .CanVoice = chkWorkSpeechOption.Checked
                    End With
                    Call MarkDirty()
            End Select
        End With
    End Sub

    Private Sub chkWorkFaxOption_CheckedChanged(sender As Object, e As EventArgs) Handles chkWorkFaxOption.CheckedChanged
        If (_WorkTelIntern) Then Exit Sub

        With lstWorkTel
            Select Case .SelectedIndex
                Case -1
                Case Else
                    With CType(.SelectedItem, ExtendedListItem_Telefon)
                        .CanFax = chkWorkFaxOption.Checked
                    End With
                    Call MarkDirty()
            End Select
        End With
    End Sub

    Private Sub chkWorkMessageOption_CheckedChanged(sender As Object, e As EventArgs) Handles chkWorkMessageOption.CheckedChanged
        If (_WorkTelIntern) Then Exit Sub

        With lstWorkTel
            Select Case .SelectedIndex
                Case -1
                Case Else
                    With CType(.SelectedItem, ExtendedListItem_Telefon)
                        .CanMessage = chkWorkMessageOption.Checked
                    End With
                    Call MarkDirty()
            End Select
        End With
    End Sub

    Private Sub btnWorkTelAdd_Click(sender As Object, e As EventArgs) Handles btnWorkTelAdd.Click
        ' An empty number is ignored without a message; a missing type shows a message and adds
        ' nothing.
        If (txtWorkTel.TextLength = 0) Then Exit Sub
        If (cmbWorkTelType.SelectedIndex = -1) Then
            RenraRia.MessageBox.Message.Show(
                CType(_Resources(25), String), CType(_Resources(24), String),
                RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Exit Sub
        End If
        ' The new entry takes its voice, fax and message flags from the three check boxes as they
        ' stand.
        Dim i As New ExtendedListItem_Telefon(txtWorkTel.Text, False, eToType(CStr(cmbWorkTelType.SelectedItem)), RenraRia.Data.Address.VCard.Definition.Destination.home,
                        chkWorkSpeechOption.Checked, chkWorkFaxOption.Checked, chkWorkMessageOption.Checked)
        lstWorkTel.BeginUpdate()
        Try
            ' Add returns the new item's index, which is selected at once. That selection fires
            ' lstWorkTel_SelectedIndexChanged, which refills the controls from the new entry.
            lstWorkTel.SelectedIndex =
                lstWorkTel.Add(i)
        Finally
            lstWorkTel.EndUpdate()
        End Try

        txtWorkTel.Clear()
        lstWorkTel.Focus()
        Call MarkDirty()
    End Sub

    Private Sub txtWorkTel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtWorkTel.KeyDown
        Select Case e.KeyData
            ' Enter and Ctrl+Enter run the add button's click, so the same checks apply. Focus
            ' then returns to the number box, overriding the list focus set by the add.
            Case Keys.Enter Or Keys.Control, Keys.Enter
                e.SuppressKeyPress = True
                txtWorkTel.AutoCompleteCustomSource.Add(txtWorkTel.Text.Trim)
                btnWorkTelAdd.PerformClick()
                txtWorkTel.Focus()
        End Select
    End Sub

    Private Sub btnWorkTelEdit_Click(sender As Object, e As EventArgs) Handles btnWorkTelEdit.Click
        lstWorkTel.SelectedItemEdit()
        Call MarkDirty()
    End Sub

    Private Sub btnWorkTelStandard_Click(sender As Object, e As EventArgs) Handles btnWorkTelStandard.Click
        lstWorkTel.SelectedItemTogglePreferred()
        Call MarkDirty()
    End Sub

    Private Sub telWorkTelDel_Click(sender As Object, e As EventArgs) Handles telWorkTelDel.Click
        lstWorkTel.SelectedItemsDelete()
        Call MarkDirty()
    End Sub

    ''' <summary>
    ''' Text containing "@" but no "//" is opened as an e-mail address with a mailto: prefix;
    ''' anything else goes to Process.Start as typed. Any exception from the start is shown in a
    ''' message box instead of being thrown.
    ''' </summary>
    Private Sub btnWorkWebSite_Click(sender As Object, e As EventArgs) Handles btnWorkWebSite.Click
        Try
            Dim strUrl As String = txtWorkWebSite.Text
            If (String.IsNullOrEmpty(strUrl)) Then Exit Sub
            If (strUrl.Contains("@") AndAlso Not strUrl.Contains("//")) Then
                Process.Start("mailto:" & strUrl)
            Else
                Process.Start(strUrl)
            End If
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(Me, ex.Message, CType(_Resources(26), String),
                RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        End Try
    End Sub

    Private Sub btnWorkEMailAdd_Click(sender As Object, e As EventArgs) Handles btnWorkEMailAdd.Click
        lstAddMail(lstWorkEMail, txtWorkEMail)
    End Sub

    Private Sub btnWorkEMailWork_Click(sender As Object, e As EventArgs) Handles btnWorkEMailWork.Click
        lstWorkEMail.SelectedItemEdit()
        Call MarkDirty()
    End Sub

    Private Sub btnWorkEMailStandard_Click(sender As Object, e As EventArgs) Handles btnWorkEMailStandard.Click
        lstWorkEMail.SelectedItemTogglePreferred()
        Call MarkDirty()
    End Sub

    Private Sub btnWorkEMailDel_Click(sender As Object, e As EventArgs) Handles btnWorkEMailDel.Click
        lstWorkEMail.SelectedItemsDelete()
        Call MarkDirty()
    End Sub

    Private Sub txtWorkEMail_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtWorkEMail.KeyDown
        Select Case e.KeyData
            Case Keys.Enter, Keys.Enter Or Keys.Control
                e.SuppressKeyPress = True
                txtWorkEMail.AutoCompleteCustomSource.Add(txtWorkEMail.Text.Trim)
                lstAddMail(lstWorkEMail, txtWorkEMail)
                txtWorkEMail.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Shared by the private and work e-mail boxes. It trims the text, checks its shape and refuses
    ''' duplicates; otherwise it adds the address, selects it and marks the control dirty.
    ''' </summary>
    Private Overloads Sub lstAddMail(ByVal lst As VelmeLix, ByVal txt As System.Windows.Forms.TextBox)
        Dim strValue As String = txt.Text
        If (strValue = Nothing) Then Exit Sub
        strValue = strValue.Trim()
        If (strValue.Length = 0) Then Exit Sub

        Dim iPos As Integer = strValue.IndexOf("@"c)
        Dim iPos2 As Integer = strValue.LastIndexOf("."c)
        If (iPos = -1) Or (iPos2 = -1) Or (iPos > iPos2) Then
            RenraRia.MessageBox.Message.Show(Me, CStr(_Resources(28)), CStr(_Resources(29)), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Exit Sub
        End If

        Dim item As New ExtendedListItem_Value(strValue, False)
        Dim bExists As Boolean = False
        For Each mailItem As ExtendedListItem_Value In lst.Items
            If (String.Compare(mailItem.Value, strValue, True) = 0) Then
                bExists = True
                Exit For
            End If
        Next
        If (bExists = False) Then
            ' As with telephone numbers, the index returned by Add becomes the selection. The text
            ' box is then cleared and the list focused.
            lst.SelectedIndex = lst.Add(item)
            txt.Clear()
            lst.Focus()
            Call MarkDirty()
        Else
            RenraRia.MessageBox.Message.Show(Me, CStr(_Resources(30)), CStr(_Resources(31)), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            item = Nothing
        End If
    End Sub
#End Region

#End Region

End Class
