' Copies the edits made on the control's private, business and note tabs back into the vCard held
' in _VCard, then asks the card to push them to its contact. Most groups of fields follow one
' pattern: when a group's control reports Dirty, the card's existing lines of that element and
' destination are removed, and a freshly built line is added only if the fields hold text, so
' clearing a field deletes the line. Addresses and labels are tagged domestic or international by
' comparing the typed country with the country named by the application culture, through
' CultureDisplayName. SyncTabBusinessContact reads the work address already stored on the card, so
' its labels reflect address edits only after SyncTabBusinessAddress has written them. The two row
' builders return detached two-cell grid rows that callers add to a grid.
Option Strict On

Imports RenraRia.Data.Address
Imports RenraRia.Data.Address.VCard
Imports RenraRia.Initialization
Imports RenraRia.Localization

Partial Public Class VCardControl
    Inherits System.Windows.Forms.UserControl
    Implements Initable
    Implements ILocalizationResource

#Region "Contact Sync"

    ''' <summary>
    ''' Rewrites the home address, home postal label, home phones, home web site and home e-mail
    ''' lines from the private tab. Both guards return before anything is removed, so a missing card
    ''' or a clear _Dirty field leaves the card untouched; otherwise the method ends with
    ''' SynchronizeToContact.
    ''' </summary>
    Private Sub SyncTabPrivateAddress()
        If _VCard Is Nothing Then Exit Sub
        If Not _Dirty Then Exit Sub

        ' Sonstige Anschriften löschen
        _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Label, RenraRia.Data.Address.VCard.Definition.Destination.Unknown)

        ' Privat: Prüfen, um welchen Ländercode es sich handelt
        Dim intlPrivate As RenraRia.Data.Address.VCard.Definition.Country
        ' The trimmed country is both stored on the address and used for the domestic check, so an
        ' address with a blank country counts as domestic.
        Dim strPrivateCountry As String = txtPrivateCountry.Text.Trim
        Dim langCulture As System.Globalization.CultureInfo = My.Application.Culture
        ' Matching is a lowercase substring test against the culture's country, tried with both
        ' the localized and the English display name. For a culture whose English name is "German
        ' (Germany)", typing "Germany" or "Federal Republic of Germany" gives dom, while "Austria"
        ' gives intl.
        If String.IsNullOrEmpty(strPrivateCountry) OrElse
       strPrivateCountry.ToLower.Contains(CultureDisplayName(langCulture.DisplayName)) OrElse
       strPrivateCountry.ToLower.Contains(CultureDisplayName(langCulture.EnglishName)) Then
            intlPrivate = RenraRia.Data.Address.VCard.Definition.Country.dom
        Else
            intlPrivate = RenraRia.Data.Address.VCard.Definition.Country.intl
        End If
        langCulture = Nothing

        ' Privat
        If txtPrivatePostOfficeBox.Dirty OrElse
        txtPrivateAddressAdditionalInfo.Dirty OrElse
        txtPrivateStreet.Dirty OrElse
        txtPrivatePostalCode.Dirty OrElse
        txtPrivateCity.Dirty OrElse
        txtPrivateCountry.Dirty OrElse
        txtPrivateState.Dirty Then
            Dim tmpAddress As VCardLineType.Address
            ' Both home and Unknown addresses are removed before the new one is built, so an
            ' untagged address read from the card is replaced by the home address rather than kept
            ' beside it.
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Address, RenraRia.Data.Address.VCard.Definition.Destination.home)
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Address, RenraRia.Data.Address.VCard.Definition.Destination.Unknown)
            tmpAddress = New VCardLineType.Address
            With tmpAddress
                .Location = RenraRia.Data.Address.VCard.Definition.Destination.home
                .PostOfficeBox = txtPrivatePostOfficeBox.Text.Trim
                .ExtendedAddress = txtPrivateAddressAdditionalInfo.Text.Trim
                .Street = txtPrivateStreet.Text.Trim
                .PostalCode = txtPrivatePostalCode.Text.Trim
                .City = txtPrivateCity.Text.Trim
                .Region = txtPrivateState.Text.Trim
                .Country = strPrivateCountry
                .International = intlPrivate
            End With
            ' The address is added only if at least one field has text; if every field was
            ' cleared, the removals above leave the card with no home address at all.
            If tmpAddress.PostOfficeBox.Length > 0 OrElse
           tmpAddress.PostalCode.Length > 0 OrElse
           tmpAddress.ExtendedAddress.Length > 0 OrElse
           tmpAddress.Street.Length > 0 OrElse
           tmpAddress.City.Length > 0 OrElse
           tmpAddress.Region.Length > 0 OrElse
           tmpAddress.Country.Length > 0 Then
                _VCard.Add(tmpAddress)
            End If
        End If

        ' Privat (Postal Label)
        If txtPrivateLabel.Dirty Then
            Dim tmpLabel As VCardLineType.Label
            ' Existing home labels are dropped first, so a cleared label box removes the label; a
            ' new one is built only when the trimmed text is not empty.
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Label, RenraRia.Data.Address.VCard.Definition.Destination.home)
            If txtPrivateLabel.Text.Trim.Length > 0 Then
                tmpLabel = New VCardLineType.Label
                With tmpLabel
                    .Location = RenraRia.Data.Address.VCard.Definition.Destination.home
                    ' Unlike the other fields, the label text is stored untrimmed, keeping the
                    ' box's leading and trailing whitespace as typed.
                    .Label = txtPrivateLabel.Text
                    .IsPostal = True
                    ' The label reuses the domestic or international tag computed for the address,
                    ' even when only the label changed.
                    .International = intlPrivate
                End With
                _VCard.Add(tmpLabel)
            End If
        End If

        ' Privat: Telefonnummern
        If lstPrivateTel.Dirty Then
            Dim tmpTel As VCardLineType.Telephone
            Dim itemTel As ExtendedListItem_Telefon
            ' All home telephone lines are replaced by the list's current contents in list order;
            ' an emptied list leaves no home numbers on the card.
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Telephone, RenraRia.Data.Address.VCard.Definition.Destination.home)
            If lstPrivateTel.Items.Count > 0 Then
                ' Each list item must be a ExtendedListItem_Telefon, because the loop casts it and throws
                ' InvalidCastException otherwise. Bold marks the preferred number.
                For Each itemTel In lstPrivateTel.Items
                    tmpTel = New VCardLineType.Telephone
                    With tmpTel
                        .Location = RenraRia.Data.Address.VCard.Definition.Destination.home
                        .Type = itemTel.Type
                        .Number = itemTel.Value
                        .IsPreferred = itemTel.Bold
                        .Faximile = itemTel.CanFax
                        .Voice = itemTel.CanVoice
                        .Message = itemTel.CanMessage
                    End With
                    _VCard.Add(tmpTel)
                Next
            End If
        End If

        ' Privat: Webseite
        If txtPrivateWebSite.Dirty Then
            Dim tmpUrl As VCardLineType.Url
            ' The old home URL is removed before adding, so this box yields at most one home URL
            ' line.
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Url, RenraRia.Data.Address.VCard.Definition.Destination.home)
            If txtPrivateWebSite.TextLength > 0 Then
                tmpUrl = New VCardLineType.Url
                With tmpUrl
                    .URL = txtPrivateWebSite.Text.Trim
                    .Location = RenraRia.Data.Address.VCard.Definition.Destination.home
                End With
                _VCard.Add(tmpUrl)
            End If
        End If

        ' Privat: E-Mail-Adressen
        If lstPrivateEMail.Dirty Then
            Dim tmpEMail As VCardLineType.EMail
            Dim itemEMail As ExtendedListItem_Value
            ' As with phones, the whole set of home e-mail lines is rebuilt from the list. The
            ' bold item becomes the preferred address, and the address text comes from the item's
            ' ToString.
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.eMail, RenraRia.Data.Address.VCard.Definition.Destination.home)
            If lstPrivateEMail.Items.Count > 0 Then
                For Each itemEMail In lstPrivateEMail.Items
                    tmpEMail = New VCardLineType.EMail
                    With tmpEMail
                        .Location = RenraRia.Data.Address.VCard.Definition.Destination.home
                        .Address = itemEMail.ToString
                        .IsPreferred = itemEMail.Bold
                    End With
                    _VCard.Add(tmpEMail)
                Next
            End If
        End If

        ' Synchronisieren
        _VCard.SynchronizeToContact()
    End Sub

    ''' <summary>
    ''' Rewrites organization, job title, job role and work address from the business tab. It uses
    ''' the same _VCard and _Dirty guards as the private tab and ends by synchronizing the card to
    ''' its contact.
    ''' </summary>
    Private Sub SyncTabBusinessAddress()
        If _VCard Is Nothing Then Exit Sub
        If Not _Dirty Then Exit Sub

        ' Firmenname
        If txtWorkOrganizationName.Dirty OrElse txtWorkOffice.Dirty OrElse txtWorkSection.Dirty Then
            ' Organization lines are removed without a destination filter, so every organization
            ' on the card is replaced by the single one built from these three boxes. Any one of
            ' the three being dirty rebuilds all three parts.
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Organization)
            If txtWorkOrganizationName.TextLength > 0 OrElse txtWorkOffice.TextLength > 0 OrElse txtWorkSection.TextLength > 0 Then
                Dim tmpOrg As VCardLineType.Organization
                tmpOrg = New VCardLineType.Organization
                With tmpOrg
                    .Name = txtWorkOrganizationName.Text.Trim
                    .Office = txtWorkOffice.Text.Trim
                    .Section = txtWorkSection.Text.Trim
                End With
                _VCard.Add(tmpOrg)
            End If
        End If

        ' Firmenjob-Titel
        If txtWorkTitle.Dirty Then
            Dim tmpTitle As VCardLineType.JobTitle
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.JobTitle)
            If txtWorkTitle.TextLength > 0 Then
                tmpTitle = New VCardLineType.JobTitle
                With tmpTitle
                    ' The title box holds several titles joined by ":". Splitting drops empty
                    ' pieces, and DoTrim receives the pieces together with the characters of
                    ' Chars2Replace. For "Manager ¦ :Director" the split gives "Manager ¦ " and
                    ' "Director".
                    .Title.AddRange(DoTrim(txtWorkTitle.Text.Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries), Chars2Replace.ToCharArray()))
                End With
                _VCard.Add(tmpTitle)
            End If
        End If

        ' Firmenjob-Rolle
        If txtWorkPosition.Dirty Then
            Dim tmpRole As VCardLineType.JobRole
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Role)
            If txtWorkPosition.TextLength > 0 Then
                tmpRole = New VCardLineType.JobRole
                With tmpRole
                    ' Roles use the same ":"-separated format and the same trimming characters as
                    ' titles.
                    .Role.AddRange(DoTrim(txtWorkPosition.Text.Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries), Chars2Replace.ToCharArray()))
                End With
                _VCard.Add(tmpRole)
            End If
        End If

        ' Firmenanschrift
        Dim strWorkCountry As String = txtWorkCountry.Text.Trim.ToLower
        Dim intlWork As RenraRia.Data.Address.VCard.Definition.Country = RenraRia.Data.Address.VCard.Definition.Country.Unknown
        Dim langCulture As System.Globalization.CultureInfo = My.Application.Culture
        ' This test is the negation of the private tab's. Text that is non-empty and names neither
        ' form of the culture's country is intl; anything else, including a blank country, is dom.
        ' The Unknown initial value is therefore always overwritten.
        If Not String.IsNullOrEmpty(strWorkCountry) AndAlso Not strWorkCountry.Contains(CultureDisplayName(langCulture.DisplayName)) AndAlso Not strWorkCountry.Contains(CultureDisplayName(langCulture.EnglishName)) Then
            intlWork = RenraRia.Data.Address.VCard.Definition.Country.intl
        Else
            intlWork = RenraRia.Data.Address.VCard.Definition.Country.dom
        End If
        langCulture = Nothing

        ' Firmenanschrift: Erweiterung / Straße / Bundesland
        If txtWorkAddressAdditionalInfo.Dirty OrElse txtWorkStreet.Dirty OrElse txtWorkPostOfficeBox.Dirty OrElse txtWorkPostalCode.Dirty OrElse txtWorkCity.Dirty OrElse txtWorkCountry.Dirty OrElse txtWorkState.Dirty Then
            Dim tmpAddress As VCardLineType.Address
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Address, RenraRia.Data.Address.VCard.Definition.Destination.work)
            ' The presence check runs on the raw box lengths before the address is built; any
            ' non-empty box causes a work address to be added.
            If txtWorkAddressAdditionalInfo.TextLength > 0 OrElse txtWorkStreet.TextLength > 0 OrElse txtWorkPostOfficeBox.TextLength > 0 OrElse txtWorkPostalCode.TextLength > 0 OrElse txtWorkCity.TextLength > 0 OrElse txtWorkCountry.TextLength > 0 OrElse txtWorkState.TextLength > 0 Then
                tmpAddress = New VCardLineType.Address
                With tmpAddress
                    .International = intlWork
                    .Location = RenraRia.Data.Address.VCard.Definition.Destination.work
                    .ExtendedAddress = txtWorkAddressAdditionalInfo.Text.Trim
                    .Street = txtWorkStreet.Text.Trim
                    .PostOfficeBox = txtWorkPostOfficeBox.Text.Trim
                    .PostalCode = txtWorkPostalCode.Text.Trim
                    .City = txtWorkCity.Text.Trim
                    .Country = txtWorkCountry.Text.Trim
                    .Region = txtWorkState.Text.Trim
                End With
                _VCard.Add(tmpAddress)
            End If
        End If

        ' Synchronisieren
        _VCard.SynchronizeToContact()
    End Sub

    ''' <summary>
    ''' Rewrites the work postal and parcel labels, work phones, work web site and work e-mail
    ''' lines, after first dropping every label that has no destination. It is guarded and
    ''' synchronized like the other tabs.
    ''' </summary>
    Private Sub SyncTabBusinessContact()
        If _VCard Is Nothing Then Exit Sub
        If Not _Dirty Then Exit Sub

        ' Sonstige Adressetiketten löschen
        _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Label, RenraRia.Data.Address.VCard.Definition.Destination.Unknown)

        ' Firmenanschrift: Prüfen, um welchen Ländercode es sich handelt
        Dim tmpAddressLines As RenraRia.Data.Address.VCard.Definition.LineStructure() = _VCard.Types(RenraRia.Data.Address.VCard.Structure.Element.Address, RenraRia.Data.Address.VCard.Definition.Destination.work)
        ' The country comes from the first work address currently on the card, not from the text
        ' box. With no work address the labels keep Country.Unknown.
        Dim intlWork As RenraRia.Data.Address.VCard.Definition.Country = RenraRia.Data.Address.VCard.Definition.Country.Unknown
        If tmpAddressLines.Length > 0 Then
            Dim strWorkCountry As String = CType(tmpAddressLines(0), VCardLineType.Address).Country.ToLower
            Dim langCulture As System.Globalization.CultureInfo = My.Application.Culture
            If Not String.IsNullOrEmpty(strWorkCountry) AndAlso Not strWorkCountry.Contains(CultureDisplayName(langCulture.DisplayName)) AndAlso Not strWorkCountry.Contains(CultureDisplayName(langCulture.EnglishName)) Then
                intlWork = RenraRia.Data.Address.VCard.Definition.Country.intl
            Else
                intlWork = RenraRia.Data.Address.VCard.Definition.Country.dom
            End If
            langCulture = Nothing
        End If

        ' Snapshot of the work labels, taken once and shared by the postal and parcel passes
        ' below.
        Dim tmpLines As RenraRia.Data.Address.VCard.Definition.LineStructure() = _VCard.Types(RenraRia.Data.Address.VCard.Structure.Element.Label, RenraRia.Data.Address.VCard.Definition.Destination.work)

        ' Firmenanschrift (Postal Label)
        If txtWorkPostLabel.Dirty Then
            Dim i As Integer
            Dim tmpLabel As VCardLineType.Label
            ' Only postal labels are removed in this pass, and nulling the slot keeps the parcel
            ' pass from touching a line already removed. For a snapshot of [postal label, parcel
            ' label] with only the postal box dirty, slot 0 is removed and the parcel label stays
            ' on the card. A label flagged both postal and parcel is removed here and skipped by
            ' the next pass.
            For i = 0 To tmpLines.GetUpperBound(0)
                If tmpLines(i) Is Nothing Then
                    ' nichts machen
                ElseIf Not CType(tmpLines(i), VCardLineType.Label).IsPostal Then
                    ' nichts machen
                Else
                    _VCard.Remove(tmpLines(i))
                    tmpLines(i) = Nothing
                End If
            Next
            ' New labels are single-purpose: this postal label sets IsParcel False, and the parcel
            ' label below does the reverse.
            If txtWorkPostLabel.TextLength > 0 Then
                tmpLabel = New VCardLineType.Label
                With tmpLabel
                    .International = intlWork
                    .Location = RenraRia.Data.Address.VCard.Definition.Destination.work
                    .IsPostal = True
                    .IsParcel = False
                    .Label = txtWorkPostLabel.Text.Trim
                End With
                _VCard.Add(tmpLabel)
            End If
        End If

        ' Firmenanschrift (Parcel Label)
        If txtWorkParcelLabel.Dirty Then
            Dim i As Integer
            Dim tmpLabel As VCardLineType.Label
            For i = 0 To tmpLines.GetUpperBound(0)
                If tmpLines(i) Is Nothing Then
                    ' nichts machen
                ElseIf Not CType(tmpLines(i), VCardLineType.Label).IsParcel Then
                    ' nichts machen
                Else
                    _VCard.Remove(tmpLines(i))
                    tmpLines(i) = Nothing
                End If
            Next
            If txtWorkParcelLabel.TextLength > 0 Then
                tmpLabel = New VCardLineType.Label
                With tmpLabel
                    .International = intlWork
                    .Location = RenraRia.Data.Address.VCard.Definition.Destination.work
                    .IsPostal = False
                    .IsParcel = True
                    .Label = txtWorkParcelLabel.Text.Trim
                End With
                _VCard.Add(tmpLabel)
            End If
        End If
        tmpLines = Nothing

        ' Arbeit: Telefonnummern
        If lstWorkTel.Dirty Then
            Dim tmpTel As VCardLineType.Telephone
            Dim item As ExtendedListItem_Telefon
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Telephone, RenraRia.Data.Address.VCard.Definition.Destination.work)
            ' Work phones are rebuilt in list order like home phones. With no count check, an
            ' empty list simply leaves the removed lines gone.
            For Each item In lstWorkTel.Items
                tmpTel = New VCardLineType.Telephone
                With tmpTel
                    .Location = RenraRia.Data.Address.VCard.Definition.Destination.work
                    .Type = item.Type
                    .Number = item.Value
                    .IsPreferred = item.Bold
                    .Faximile = item.CanFax
                    .Message = item.CanMessage
                    .Voice = item.CanVoice
                End With
                _VCard.Add(tmpTel)
            Next
        End If

        ' Arbeit: Webseite
        If txtWorkWebSite.Dirty Then
            Dim tmpUrl As VCardLineType.Url
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Url, RenraRia.Data.Address.VCard.Definition.Destination.work)
            If txtWorkWebSite.TextLength > 0 Then
                tmpUrl = New VCardLineType.Url
                With tmpUrl
                    .URL = txtWorkWebSite.Text.Trim
                    .Location = RenraRia.Data.Address.VCard.Definition.Destination.work
                End With
                _VCard.Add(tmpUrl)
            End If
        End If


        ' Arbeit: E-Mail-Adressen
        If lstWorkEMail.Dirty Then
            Dim tmpEMail As VCardLineType.EMail
            Dim item As ExtendedListItem_Value
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.eMail, RenraRia.Data.Address.VCard.Definition.Destination.work)
            For Each item In lstWorkEMail.Items
                tmpEMail = New VCardLineType.EMail
                With tmpEMail
                    ' Work e-mail takes the item's Value, whereas the home list uses ToString.
                    .Address = item.Value
                    .Location = RenraRia.Data.Address.VCard.Definition.Destination.work
                    .IsPreferred = item.Bold
                End With
                _VCard.Add(tmpEMail)
            Next
        End If

        ' Synchronisieren
        _VCard.SynchronizeToContact()
    End Sub

    ' Zeichen, die um Titel und Rollen abgeschnitten werden (Leerzeichen und der Trenner der Anzeige " ¦ ")
    Private Const Chars2Replace As String = " ¦"

    ''' <summary>
    ''' Landesname aus dem Anzeigenamen einer Kultur, klein geschrieben: der Teil in Klammern
    ''' ("Deutsch (Deutschland)" gibt "deutschland"), ohne Klammern der ganze Name.
    ''' </summary>
    Private Shared Function CultureDisplayName(ByVal DisplayName As String) As String
        ' Returning the NUL character means the callers' Contains checks match only if the country
        ' text contains that character.
        If String.IsNullOrEmpty(DisplayName) Then Return ChrW(0)
        Dim Start As Integer = DisplayName.IndexOf("("c)
        Dim Ende As Integer = DisplayName.LastIndexOf(")"c)
        ' Takes the text between the first "(" and the last ")", so "Name (Region (Sub))" yields
        ' "region (sub)". A ")" that comes before the "(" leaves the whole name.
        If Start >= 0 AndAlso Ende > Start Then DisplayName = DisplayName.Substring(Start + 1, Ende - Start - 1)
        Return DisplayName.Trim.ToLower
    End Function

    ' Entfernt Leerzeichen und Leerzeilen am Anfang und Ende der Notiz.
    Private Sub PrepareNoteText()
        txtNote.Text = txtNote.Text.Trim
    End Sub

    ''' <summary>
    ''' Rewrites the card's note from the note tab. Unlike the other tabs, it checks only that the
    ''' card exists, not _Dirty, and it does not call SynchronizeToContact.
    ''' </summary>
    Private Sub SyncTabNote()
        If _VCard Is Nothing Then Exit Sub

        ' Notiz
        If txtNote.Dirty Then
            Dim tmpNote As VCardLineType.Note
            ' The box itself is trimmed first, so TextLength below measures the trimmed note. A
            ' note of only blanks and line breaks removes the old note without adding one.
            PrepareNoteText()
            _VCard.RemoveAtType(RenraRia.Data.Address.VCard.Structure.Element.Note)
            If txtNote.TextLength > 0 Then
                tmpNote = New VCardLineType.Note
                tmpNote.Item.Add(txtNote.Text.Trim)
                ' The note is written twice: once to the card's Note property and once as a Note
                ' line added to the card.
                _VCard.Note = txtNote.Text.Trim
                _VCard.Add(tmpNote)
            End If
        End If
    End Sub

#End Region

#Region "Adress Label"

    ''' <summary>
    ''' Builds a detached two-cell row: a description cell with ";" appended, bold when asked,
    ''' followed by a plain text value cell; the caller must add the row to a grid. For ("Phone",
    ''' "123", True), the row shows "Phone;" in bold and then "123".
    ''' </summary>
    Public Function AddTextRow(ByVal Description As String, ByVal Value As String, ByVal Bold As Boolean) As DataGridViewRow
        Dim gridRow As New DataGridViewRow()
        Dim cell As New DataGridViewTextBoxCell()
        cell.Value = (Description & ";"c)
        If Bold Then
            ' A new cell's own style carries no font, so the bold font is derived from the
            ' control's DefaultFont.
            Dim f As Font = If(cell.Style.Font, DefaultFont)
            cell.Style.Font = New Font(f, FontStyle.Bold)
        End If
        gridRow.Cells.Add(cell)
        gridRow.Cells.Add(New DataGridViewTextBoxCell() With {.Value = Value})
        Return gridRow
    End Function

    ''' <summary>
    ''' Same row layout as AddTextRow, except that the value goes into a DataGridViewLinkCell so it
    ''' shows as a link.
    ''' </summary>
    Public Function AddUrlRow(ByVal Description As String, ByVal Value As String, ByVal Bold As Boolean) As DataGridViewRow
        Dim gridRow As New DataGridViewRow()
        Dim cell As New DataGridViewTextBoxCell()
        cell.Value = (Description & ";"c)
        If Bold Then
            Dim f As Font = If(cell.Style.Font, DefaultFont)
            cell.Style.Font = New Font(f, FontStyle.Bold)
        End If
        gridRow.Cells.Add(cell)
        gridRow.Cells.Add(New DataGridViewLinkCell() With {.Value = Value})
        Return gridRow
    End Function

#End Region

End Class
