Imports RenraRia.Data.Address.VCard

Partial Public Class VCardControl
    Inherits System.Windows.Forms.UserControl

#Region " Summaries "

    Private Sub ShowSummaries()

        ' With no card, the grid and both images are emptied here. The Try block below clears the
        ' grid again and returns early, so the version and update labels keep whatever text they
        ' had.
        If _VCard Is Nothing Then
            dgvSummary.ClearAllSection()
            imgSumLogo.Image = Nothing
            imgSummery.Image = Nothing
        End If

        Dim intWidth As Integer
        Dim VCardLine As RenraRia.Data.Address.VCard.Definition.LineStructure
        Dim VCardLines As RenraRia.Data.Address.VCard.Definition.LineStructure()
        Dim Sektion As RenraRia.Dialog.Routinen.Controls.Grid.Section

        With dgvSummary
            Try
                ' AllCells makes the name column fit its contents while rows are added. The width
                ' it measures is frozen once filling is done.
                colName.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .SuspendLayout()
                .ClearAllSection()
                ' Returning here still runs the Finally block, so layout is resumed and rows are
                ' resized even when there is no card.
                If _VCard Is Nothing Then Return
                Sektion = dgvSummary.Sections("")
                With Sektion
                    ' AndAlso means the organization is tried in this section only when adding the
                    ' view name reports False. If adding the organization then reports True, the
                    ' first cell of the last row gets resource text 3 followed by a semicolon as
                    ' its caption. If both report False, nothing is relabelled.
                    If AddVCardItems(Sektion, _VCard(VCardLineType.ViewName.BaseTypeName)) = False AndAlso _
                        AddVCardItems(Sektion, _VCard(VCardLineType.Organization.BaseTypeName)) = True Then
                        .Rows(.Rows.Count - 1).Cells(0).Value = _Resources(3) & ";"
                    End If
                    AddVCardItems(Sektion, _VCard(VCardLineType.JobTitle.BaseTypeName))
                    ' Gender and Categories are fetched by type as a single line and go through
                    ' AddVCardItem. The other entries are arrays fetched by base type and
                    ' location.
                    AddVCardItem(Sektion, _VCard(GetType(VCardLineType.Gender)))
                    ' Destination.Unknown selects the entries that carry neither a home nor a work
                    ' location.
                    AddVCardUrlItems(Sektion, _VCard(VCardLineType.EMail.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.Unknown))
                    AddVCardItems(Sektion, _VCard(VCardLineType.Telephone.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.Unknown))
                    AddVCardUrlItems(Sektion, _VCard(VCardLineType.Url.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.Unknown))
                    AddVCardItem(Sektion, _VCard(GetType(VCardLineType.Categories)))
                End With
                ' Work data goes into a second section fetched under its own key. Organization and
                ' job title are added here again, even if they already appeared in the first
                ' section.
                Sektion = dgvSummary.Sections("SŬɰͪ")
                AddVCardItems(Sektion, _VCard(VCardLineType.Name.BaseTypeName))
                AddVCardItems(Sektion, _VCard(VCardLineType.Organization.BaseTypeName))
                AddVCardItems(Sektion, _VCard(VCardLineType.JobTitle.BaseTypeName))
                AddVCardItems(Sektion, _VCard(VCardLineType.Address.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.work))
                AddVCardUrlItems(Sektion, _VCard(VCardLineType.EMail.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.work))
                AddVCardItems(Sektion, _VCard(VCardLineType.Telephone.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.work))
                AddVCardUrlItems(Sektion, _VCard(VCardLineType.Url.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.work))
                ' Back to the first section: home and location-less addresses, then home e-mail,
                ' telephone and URL, are appended after the general entries.
                Sektion = dgvSummary.Sections("")
                AddVCardItems(Sektion, _VCard(VCardLineType.Address.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.home))
                AddVCardItems(Sektion, _VCard(VCardLineType.Address.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.Unknown))
                AddVCardUrlItems(Sektion, _VCard(VCardLineType.EMail.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.home))
                AddVCardItems(Sektion, _VCard(VCardLineType.Telephone.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.home))
                AddVCardUrlItems(Sektion, _VCard(VCardLineType.Url.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.home))

                ' Only the first photo line is shown, so a card with several photos still shows
                ' one image. A missing photo or logo empties the picture box.
                VCardLines = _VCard(VCardLineType.Photo.BaseTypeName)
                If VCardLines.Length > 0 Then
                    imgSummery.Image = CType(VCardLines(0), RenraRia.Data.Address.VCard.VCardLineType.Photo).Image
                Else
                    imgSummery.Image = Nothing
                End If

                VCardLines = _VCard(VCardLineType.Logo.BaseTypeName)
                If VCardLines.Length > 0 Then
                    imgSumLogo.Image = CType(VCardLines(0), RenraRia.Data.Address.VCard.VCardLineType.Logo).Image
                Else
                    imgSumLogo.Image = Nothing
                End If
                ' Reading Width while the mode is still AllCells gives the content-fitted width.
                ' Switching to None and writing that width back keeps the column at that size from
                ' then on.
                intWidth = colName.Width
                colName.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                colName.Width = intWidth

                ' Version is looked up by type and is Nothing when the card has no version line.
                ' The label is then emptied rather than showing only the resource prefix.
                VCardLine = _VCard(GetType(VCardLineType.Version))
                If VCardLine Is Nothing Then
                    labVersion.Text = ""
                Else
                    labVersion.Text = _Resources(19) & " " & VCardLine.Value
                End If

                VCardLine = _VCard(GetType(VCardLineType.UpdateTime))
                If VCardLine Is Nothing Then
                    labUpdate.Text = ""
                Else
                    ' The update line is cast to DateTimeStructure to reach TimeValue.
                    ' FormatDateTime without a format argument uses the general date format.
                    labUpdate.Text = FormatDateTime(CType(VCardLine, RenraRia.Data.Address.VCard.Definition.DateTimeStructure).TimeValue.DateTime)
                End If
            Finally
                ' This runs on every path, including the early Return, so SuspendLayout is always
                ' balanced. AutoResizeRows then fits row heights to the text that was added.
                .ResumeLayout()
                .AutoResizeRows()
            End Try
        End With
    End Sub

#End Region

#Region " Person data "

    ''' <summary>
    ''' Loads the person page from _VCard: name parts, a list of display-name suggestions, nickname,
    ''' birthday, gender, groups, e-mails without a location, and the photo.
    ''' </summary>
    Private Sub ShowPerson()

        Dim VCardLines As RenraRia.Data.Address.VCard.Definition.LineStructure()
        Dim EMailData As RenraRia.Data.Address.VCard.VCardLineType.EMail
        Dim NAME_Line As RenraRia.Data.Address.VCard.Definition.LineStructure

        ' The gender change flag is reset first, before the gender controls are assigned further
        ' down.
        _GenderDirty = False
        If _VCard Is Nothing Then
            ' Wird am Schluß noch konsistent gemacht.
            ' Assign all controls fix to empty values.
            txtPersonLastName.Clear()
            txtPersonFirstName.Clear()
            txtPersonAdditionalName.Clear()
            cmbPersonDescription.Items.Clear()
            cmbPersonDescription.Text = ""
            txtPersonTitlePrefix.Clear()
            txtPersonTitlePostfix.Clear()
            txtPersonNickName.Clear()
            cmbPersonDescription.Items.Clear()
            cmbPersonDescription.Text = ""
            dtPersonBirthday.Text = ""
            dtPersonBirthday.Text = ""
            ' An index of -1 leaves the gender combo with no selection.
            cmbPersonGender.SelectedIndex = -1
            txtPersonGenderInfo.Clear()
            txtPersonGroup.Clear()
            lstPersonEMail.Clear()
            imgPerson.Image = Nothing
            ' The tooltip is still set for the empty picture box, which gives the resource 20
            ' text.
            ToolTip.SetToolTip(imgPerson, GetToolTip(imgPerson.Image))
            Return
        End If

        ' Name
        NAME_Line = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Name))
        ' Without a name line, only the name fields and description are cleared. Each later
        ' section is handled on its own.
        If NAME_Line Is Nothing Then
            txtPersonLastName.Clear()
            txtPersonFirstName.Clear()
            txtPersonAdditionalName.Clear()
            cmbPersonDescription.Items.Clear()
            cmbPersonDescription.Text = ""
            txtPersonTitlePrefix.Clear()
            txtPersonTitlePostfix.Clear()
        Else
            With CType(NAME_Line, RenraRia.Data.Address.VCard.VCardLineType.Name)
                txtPersonLastName.Data = .LastName
                txtPersonFirstName.Data = .FirstName
                ' Several additional names, prefixes or suffixes share one text box, joined by a
                ' period and two spaces. For example, prefixes "Dr" and "Prof" become "Dr.  Prof".
                txtPersonAdditionalName.Data = Join(.AdditionalNames.ToArray, ".  ")
                txtPersonTitlePrefix.Data = Join(.HonoricPrefixes.ToArray, ".  ")
                txtPersonTitlePostfix.Data = Join(.HonoricSuffixes.ToArray, ".  ")
                ' Der Anzeigename kann direkt übernommen werden. Er soll nur ergänzt werden,
                ' falls Vor- / Nachnamen nicht unter den Anzeigeoptionen auftauchen.
                Try
                    cmbPersonDescription.BeginUpdate()
                    ' The description list is rebuilt from scratch for this card. Later sections
                    ' only append to it, so this clearing has to come first.
                    cmbPersonDescription.Items.Clear()
                    ' Each candidate goes through AppendListItem, which drops empty text and
                    ' duplicates. For example, last name Muster and first name Hans give "Muster!
                    ' Hans" first, and "Muster! Hans! " second when there are no additional names.
                    Call AppendListItem(cmbPersonDescription, String.Concat(.LastName, "! ", .FirstName))
                    Call AppendListItem(cmbPersonDescription, String.Concat(.LastName, "! ", .FirstName, "! ", Join(.AdditionalNames.ToArray, "! "))) 'Lastname and Firstname nur als Vorschlag
                    Call AppendListItem(cmbPersonDescription, String.Concat(.FirstName, "! ", .LastName))
                    Call AppendListItem(cmbPersonDescription, String.Concat(.FirstName, "! ", Join(.AdditionalNames.ToArray, "! "), "! ", .LastName)) 'Firstname and Lastname nur als Vorschlag
                Finally
                    cmbPersonDescription.EndUpdate()
                End Try
            End With
        End If

        ' Nick name
        NAME_Line = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.NickName))
        If NAME_Line Is Nothing Then
            txtPersonNickName.Clear()
        Else
            With CType(NAME_Line, RenraRia.Data.Address.VCard.VCardLineType.NickName)
                ' Nicknames are joined the same way and are also offered as a description choice.
                txtPersonNickName.Data = Join(.NickNames.ToArray, ".  ")
                AppendListItem(cmbPersonDescription, Join(.NickNames.ToArray, ".  "))
            End With
        End If

        ' Firma
        NAME_Line = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Organization))
        ' The organization choices combine its name with the last and first names already in the
        ' text boxes, so the name section above must run first. Without a name line those boxes
        ' are empty, and the entries hold only the separators and the organization name.
        If Not NAME_Line Is Nothing Then
            With CType(NAME_Line, RenraRia.Data.Address.VCard.VCardLineType.Organization)
                cmbPersonDescription.BeginUpdate()
                Try
                    Call AppendListItem(cmbPersonDescription, .Name)
                    Call AppendListItem(cmbPersonDescription, String.Concat(txtPersonLastName.Text, "! ", txtPersonFirstName.Text, """", .Name, "("))
                    Call AppendListItem(cmbPersonDescription, String.Concat(txtPersonFirstName.Text, "! ", txtPersonLastName.Text, """", .Name, "("))
                    Call AppendListItem(cmbPersonDescription, String.Concat(.Name, """", txtPersonLastName.Text, "! ", txtPersonFirstName.Text, "("))
                    Call AppendListItem(cmbPersonDescription, String.Concat(.Name, """", txtPersonFirstName.Text, "! ", txtPersonLastName.Text, "("))
                Finally
                    cmbPersonDescription.EndUpdate()
                End Try
            End With
        End If

        ' Anzeigename
        NAME_Line = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.ViewName))
        ' Without a view name, the description text is emptied, but the suggestions already
        ' collected stay in the list.
        If NAME_Line Is Nothing Then
            cmbPersonDescription.Text = ""
        Else
            ' The view name is added to the list before it is set as the text, so it can also be
            ' picked from the list.
            Call AppendListItem(cmbPersonDescription, NAME_Line.Value)
            ' Wennm ein anderes Profil mit einer angegebenen Anzeigeoption geladen wird, und in diesem Profil
            ' aber kein Anzeigename angegeben ist, dann kann so die Anzeigeoption im Profil verbleiben.
            cmbPersonDescription.Text = NAME_Line.Value
        End If

        ' Geburtstag
        NAME_Line = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Birthday))
        If NAME_Line Is Nothing Then
            dtPersonBirthday.Text = ""
        Else
            With CType(NAME_Line, RenraRia.Data.Address.VCard.VCardLineType.Birthday)
                ' Assigning Value replaces any empty text set earlier. Refresh redraws the picker
                ' straight away.
                dtPersonBirthday.Value = .TimeValue.DateTime
                dtPersonBirthday.Refresh()
            End With
        End If

        ' Geschlecht
        NAME_Line = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Gender))
        If NAME_Line Is Nothing Then
            cmbPersonGender.SelectedIndex = -1
            txtPersonGenderInfo.Clear()
        Else
            With CType(NAME_Line, RenraRia.Data.Address.VCard.VCardLineType.Gender)
                ' Sex is used directly as the combo index, so the combo items must be in the same
                ' order as the Sex values.
                cmbPersonGender.SelectedIndex = .Sex
                txtPersonGenderInfo.Data = .Text
            End With
        End If

        ' Gruppen
        NAME_Line = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Categories))
        If NAME_Line Is Nothing Then
            txtPersonGroup.Clear()
        Else
            With CType(NAME_Line, RenraRia.Data.Address.VCard.VCardLineType.Categories)
                ' Category items are joined with the same period-and-two-spaces separator as the
                ' name parts.
                txtPersonGroup.Data = String.Join(".  ", .Items.ToArray)
            End With
        End If

        ' Only e-mail lines without a home or work location are listed on this page. Home e-mails
        ' are shown on the address page.
        lstPersonEMail.Clear()
        VCardLines = _VCard(VCardLineType.EMail.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.Unknown)
        If VCardLines.Length > 0 Then
            Try
                lstPersonEMail.BeginUpdate()
                With lstPersonEMail
                    ' For Each converts each element to EMail. Its address and preferred flag are
                    ' handed to the list through the Data property.
                    For Each EMailData In VCardLines
                        .Data = New ExtendedListItem_Value(EMailData.Address, EMailData.IsPreferred)
                    Next
                End With
            Finally
                lstPersonEMail.EndUpdate()
            End Try
        End If

        'Photo
        NAME_Line = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Photo))
        If NAME_Line Is Nothing Then
            imgPerson.Image = Nothing
        Else
            imgPerson.Image = CType(NAME_Line, RenraRia.Data.Address.VCard.VCardLineType.Photo).Image
        End If
        ' The tooltip gives the photo's format and size, or the resource 20 text when there is no
        ' photo.
        ToolTip.SetToolTip(imgPerson, GetToolTip(imgPerson.Image))

    End Sub

    ''' <summary>
    ''' Adds a suggestion to the combo unless the text is null, empty, or already listed.
    ''' </summary>
    Private Sub AppendListItem(ByVal cmb As ComboBox, ByVal Text As String)
        Dim intLoop As Integer
        Dim intMax As Integer

        If Not String.IsNullOrEmpty(Text) Then
            ' Each quote-comma-space sequence is replaced with an exclamation mark and a space,
            ' repeating until none remain. The duplicate check below therefore compares the
            ' rewritten text.
            Do Until Not Text.Contains(""", ")
                Text = Text.Replace(""", ", "! ")
            Loop
            With cmb
                intMax = .Items.Count - 1
                For intLoop = 0 To intMax
                    ' Items are compared by their displayed text. The first match ends the method
                    ' without adding anything.
                    If cmb.GetItemText(cmb.Items(intLoop)) = Text Then
                        Return
                    End If
                Next
                cmb.Items.Add(Text)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Builds the picture-box tooltip: a short format tag, a space, then width x height.
    ''' </summary>
    Private Function GetToolTip(ByVal image As System.Drawing.Image) As String
        ' Resource 20 is formatted with a line break as its argument.
        If image Is Nothing Then Return String.Format(_Resources(20), Environment.NewLine)
        Dim ImgFormat As System.Drawing.Imaging.ImageFormat
        Dim str As String
        Dim DefaultType As Boolean
        With image
            ImgFormat = .RawFormat
            str = ""
            DefaultType = True
            ' Select Case on a True value runs the first Case whose comparison yields True, so
            ' formats are tested in the order listed. Exif and unlisted formats leave the tag
            ' empty, so the result starts with a space.
            Select Case DefaultType
                Case ImgFormat.Equals(System.Drawing.Imaging.ImageFormat.Jpeg)
                    str = "JPG"
                Case ImgFormat.Equals(System.Drawing.Imaging.ImageFormat.Exif)
                    str = ""
                Case ImgFormat.Equals(System.Drawing.Imaging.ImageFormat.Gif)
                    str = "GIf"
                Case ImgFormat.Equals(System.Drawing.Imaging.ImageFormat.Png)
                    str = "PNG"
                Case ImgFormat.Equals(System.Drawing.Imaging.ImageFormat.Tiff)
                    str = "TIF"
                Case ImgFormat.Equals(System.Drawing.Imaging.ImageFormat.MemoryBmp)
                    str = "MBM"
                Case ImgFormat.Equals(System.Drawing.Imaging.ImageFormat.Bmp)
                    str = "BMP"
                Case Else
                    str = ""
            End Select
            ' PhysicalDimension is converted with ToSize, which truncates to whole numbers. For
            ' example, a 640 by 480 PNG bitmap gives "PNG 640x480".
            Return String.Concat(str, " ", .PhysicalDimension.ToSize.Width.ToString, "x", .PhysicalDimension.ToSize.Height.ToString)
        End With
    End Function

#End Region

#Region " Address Data "

    ''' <summary>
    ''' Loads the private address page from _VCard: the home address, its label, home telephones,
    ''' the home web site and home e-mails.
    ''' </summary>
    Private Sub ShowAddress()

        Dim VCardLines As RenraRia.Data.Address.VCard.Definition.LineStructure()
        Dim TelefonData As RenraRia.Data.Address.VCard.VCardLineType.Telephone
        Dim ListItem As VCardControl.ExtendedListItem_Telefon
        Dim EMailData As RenraRia.Data.Address.VCard.VCardLineType.EMail
        Dim ListEMailItem As VCardControl.ExtendedListItem_Value
        ' With no card, the fields are cleared and the method returns. The person picture box is
        ' emptied here as well.
        If _VCard Is Nothing Then
            txtPrivatePostOfficeBox.Clear()
            txtPrivateAddressAdditionalInfo.Clear()
            txtPrivateStreet.Clear()
            txtPrivatePostalCode.Clear()
            txtPrivateCity.Clear()
            txtPrivateState.Clear()
            txtPrivateCountry.Clear()
            txtPrivateLabel.Clear()
            txtPrivateTel.Clear()
            lstPrivateTel.Clear()
            txtPrivateWebSite.Clear()
            lstPrivateEMail.Clear()
            imgPerson.Image = Nothing
            Return
        End If

        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        '   Adresse
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        VCardLines = _VCard(VCardLineType.Address.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.home)
        ' Falls back to addresses with no location when the card has no home address.
        If VCardLines.Length = 0 Then VCardLines = _VCard(VCardLineType.Address.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.Unknown)
        If VCardLines.Length = 0 Then
            txtPrivatePostOfficeBox.Clear()
            txtPrivateAddressAdditionalInfo.Clear()
            txtPrivateStreet.Clear()
            txtPrivatePostalCode.Clear()
            txtPrivateCity.Clear()
            txtPrivateState.Clear()
            txtPrivateCountry.Clear()
        Else
            ' Only the first matching address is shown.
            With CType(VCardLines(0), RenraRia.Data.Address.VCard.VCardLineType.Address)
                ' Setting Location changes the address line itself. An address picked by the
                ' location-less fallback is stored as a home address from then on.
                .Location = RenraRia.Data.Address.VCard.Definition.Destination.home
                txtPrivatePostOfficeBox.Data = .PostOfficeBox
                txtPrivateAddressAdditionalInfo.Data = .ExtendedAddress
                txtPrivateStreet.Data = .Street
                txtPrivatePostalCode.Data = .PostalCode
                txtPrivateCity.Data = .City
                txtPrivateState.Data = .Region
                txtPrivateCountry.Data = .Country
            End With
        End If

        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        '   Adresse Label
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        VCardLines = _VCard(VCardLineType.Label.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.home)
        ' Only home labels are read. Unlike the address, there is no fallback to labels without a
        ' location.
        If VCardLines.Length = 0 Then
            txtPrivateLabel.Clear()
        Else
            txtPrivateLabel.Data = CType(VCardLines(0), RenraRia.Data.Address.VCard.VCardLineType.Label).Value
        End If
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        '   Telefon
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        txtPrivateTel.Clear()
        ' The entry fields for a new number are reset before the list is rebuilt.
        cmbPrivateTelType.SelectedIndex = -1
        VCardLines = _VCard(VCardLineType.Telephone.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.home)
        Try
            lstPrivateTel.BeginUpdate()
            lstPrivateTel.Clear()
            ' Nothing is added when there are no home numbers; the list was already cleared just
            ' above.
            If VCardLines.Length <= 0 Then
            Else
                For Each TelefonData In VCardLines
                    ' Each number gets its own list item, copying its value, type,
                    ' fax/voice/message flags and location. The preferred number is shown in bold.
                    ListItem = New ExtendedListItem_Telefon()
                    With ListItem
                        .Value = TelefonData.Value
                        .Type = TelefonData.Type
                        .CanFax = TelefonData.Faximile
                        .CanVoice = TelefonData.Voice
                        .CanMessage = TelefonData.Message
                        .Bold = TelefonData.IsPreferred
                        .Location = TelefonData.Location
                    End With

                    lstPrivateTel.Add(ListItem)
                Next
            End If
        Finally
            lstPrivateTel.EndUpdate()
        End Try
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        '   Home-Page
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        VCardLines = _VCard(VCardLineType.Url.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.home)
        ' Only the first home URL is shown.
        If VCardLines.Length <= 0 Then
            txtPrivateWebSite.Clear()
        Else
            txtPrivateWebSite.Data = CType(VCardLines(0), RenraRia.Data.Address.VCard.VCardLineType.Url).URL
        End If
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        '   EMail
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        VCardLines = _VCard(VCardLineType.EMail.BaseTypeName, RenraRia.Data.Address.VCard.Definition.Destination.home)
        Try
            lstPrivateEMail.BeginUpdate()
            ' Here only the items are cleared, while the other lists call Clear on the control
            ' itself.
            lstPrivateEMail.Items.Clear()
            If VCardLines.Length <= 0 Then
            Else
                ' Each home e-mail becomes a list item holding its raw value, shown in bold when
                ' preferred.
                For Each EMailData In VCardLines
                    ListEMailItem = New ExtendedListItem_Value()
                    With ListEMailItem
                        .Value = EMailData.Value
                        .Bold = EMailData.IsPreferred
                    End With
                    lstPrivateEMail.Add(ListEMailItem)
                Next
            End If
        Finally
            lstPrivateEMail.EndUpdate()
        End Try
    End Sub

#End Region

End Class
