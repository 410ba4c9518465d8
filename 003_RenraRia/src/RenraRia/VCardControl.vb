' Moves contact data between one vCard document held in _VCard and the edit controls of this user
' control. The load routines read lines by type or by name and destination and fill text boxes,
' lists and pictures, clearing each group of fields when the document is Nothing or the matching
' line is absent. The V0X and V2X company loaders share several address fields, so whichever runs
' last decides what those boxes show. The write-back routine runs only when _Dirty is set,
' replaces each changed line group in the document, and then calls SynchronizeToContact. GetGroup
' extracts and lowercases the bracketed part of a text.
Namespace Global
  Partial Public Class VCardControl
    Inherits System.Windows.Forms.UserControl
#If False Then ' repeat: declared in another file of this class
    Implements Initialization.Initable, Localization.ILocalizationResource
#End If

    ''' <summary>
    ''' Aktuell verarbeitetes VCard-Dokument
    ''' </summary>
#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Document shown and edited by the control; every routine here treats Nothing as "no contact"
    ''' and clears the fields or returns early.
    ''' </summary>
    Private _VCard As RenraRia.Data.Address.VCard.Document
#End If

    ''' <summary>
    ''' Merker für geänderten Inhalt eines der Felder
    ''' </summary>
#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Overall change flag; CopyPersonForV0XControls writes nothing back unless this is True, even
    ''' if single controls report Dirty.
    ''' </summary>
    Private _Dirty As Boolean
#End If

    ''' <summary>
    ''' Merker, daß das Geschlecht selbst oder der Geschlechtsstring geändert wurde
    ''' </summary>
#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Gender lines are rewritten when this flag or txtPersonGenderInfo.Dirty is set;
    ''' CopyPersonForV0XControls resets it to False after writing.
    ''' </summary>
    Private _GenderDirty As Boolean
#End If

#If False Then ' repeat: declared in another file of this class
    Private WithEvents txtNote As WPTextBox
    Private WithEvents imgPerson As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Private WithEvents txtPersonAdditionalName As WPTextBox
    Private WithEvents txtPersonFirstName As WPTextBox
    Private WithEvents txtPersonLastName As WPTextBox
    Private WithEvents cmbPersonDescription As System.Windows.Forms.ComboBox
    Private WithEvents txtPersonTitlePrefix As WPTextBox
    Private WithEvents txtPersonNickName As WPTextBox
    Private WithEvents dtPersonBirthday As WPDateTimePicker
    Private WithEvents txtPersonTitlePostfix As WPTextBox
    Private WithEvents lstPersonEMail As VelmeLix
    Private WithEvents lstWorkEMail As VelmeLix
    Private WithEvents txtWorkPostLabel As WPTextBox
    Private WithEvents txtWorkWebSite As WPTextBox
    Private WithEvents lstWorkTel As VelmeLix
    ''' <summary>
    ''' Entry box for a new number; it is cleared together with cmbWorkTelType whenever the work
    ''' phone list is reloaded.
    ''' </summary>
    Private WithEvents txtWorkTel As System.Windows.Forms.TextBox
    Friend WithEvents cmbWorkTelType As System.Windows.Forms.ComboBox
    Private WithEvents txtWorkStreet As WPTextBox
    Private WithEvents txtWorkPostalCode As WPTextBox
    Private WithEvents txtWorkCity As WPTextBox
    Private WithEvents txtWorkAddressAdditionalInfo As WPTextBox
    Private WithEvents txtWorkPostOfficeBox As WPTextBox
    Private WithEvents txtWorkCountry As WPTextBox
    Private WithEvents txtWorkOrganizationName As WPTextBox
    Private WithEvents txtWorkTitle As WPTextBox
    Private WithEvents txtWorkSection As WPTextBox
    Private WithEvents txtWorkOffice As WPTextBox
    Private WithEvents imgWorkLogo As System.Windows.Forms.PictureBox
    Private WithEvents txtWorkPosition As WPTextBox
    Private WithEvents txtWorkParcelLabel As WPTextBox
    Friend WithEvents cmbPersonGender As System.Windows.Forms.ComboBox
    Private WithEvents txtPersonGenderInfo As WPTextBox
    Private WithEvents txtPersonGroup As WPTextBox
    Private WithEvents txtWorkState As WPTextBox
#End If

#Region "Firmendaten übertragen"

    ''' <summary>
    ''' Daten, die sich auf (1 VCF=)1 Firma beziehen, übertragen
    ''' </summary>
    Private Sub CopyCompanyForV0XControls()
      ' Reused for each single-line lookup by type; the type indexer yields Nothing when the
      ' document has no line of that type.
      Dim l As RenraRia.Data.Address.VCard.Definition.LineStructure

      ' Without a document, every company field and the logo are cleared, but the tooltip is still
      ' refreshed before leaving.
      If _VCard Is Nothing Then
        txtWorkOrganizationName.Clear()
        txtWorkOffice.Clear()
        txtWorkSection.Clear()

        txtWorkTitle.Clear()
        txtWorkPosition.Clear()

        txtWorkAddressAdditionalInfo.Clear()
        txtWorkStreet.Clear()
        txtWorkPostOfficeBox.Clear()
        txtWorkPostalCode.Clear()
        txtWorkCity.Clear()
        txtWorkCountry.Clear()
        txtWorkState.Clear()

        ' Anzeige des Headerbildes
        imgWorkLogo.Image = Nothing
        ' Hints setzen
        ToolTip.SetToolTip(imgWorkLogo, GetToolTip(imgPerson.Image))

        Exit Sub
      End If

      ' Organisation
      l = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.Organization))
      If l Is Nothing Then
        txtWorkOrganizationName.Clear()
        txtWorkOffice.Clear()
        txtWorkSection.Clear()

      Else
        ' The cast relies on the type indexer returning a line of the requested type.
        With DirectCast(l, RenraRia.Data.Address.VCard.VCardLineType.Organization)
          txtWorkOrganizationName.Data = .Name
          txtWorkOffice.Data = .Office
          txtWorkSection.Data = .Section
        End With

      End If

      ' Titel und Rolle(n)
      l = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.JobTitle))
      If l Is Nothing Then
        txtWorkTitle.Clear()
      Else
        ' Several titles are joined into one box with " ¦ ", e.g. titles {"A", "B"} become "A ¦
        ' B"; a single title appears unchanged.
        txtWorkTitle.Data = String.Join(" ¦ ", DirectCast(l, RenraRia.Data.Address.VCard.VCardLineType.JobTitle).Title.ToArray())
      End If
      l = _VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.JobRole))
      If l Is Nothing Then
        txtWorkPosition.Clear()
      Else
        txtWorkPosition.Data = String.Join(" ¦ ", DirectCast(l, RenraRia.Data.Address.VCard.VCardLineType.JobRole).Role.ToArray())
      End If

      ' '' Anschrift
      Dim la() As RenraRia.Data.Address.VCard.Definition.LineStructure
      Dim laa As RenraRia.Data.Address.VCard.VCardLineType.Address
      ' The name-and-destination indexer returns an array, so absence is tested with Length 0 and
      ' not with Nothing.
      la = _VCard("adr", RenraRia.Data.Address.VCard.Definition.Destination.work)
      If la.Length = 0 Then
        txtWorkAddressAdditionalInfo.Clear()
        txtWorkStreet.Clear()
        txtWorkPostOfficeBox.Clear()
        txtWorkPostalCode.Clear()
        txtWorkCity.Clear()
        txtWorkCountry.Clear()
        txtWorkState.Clear()

      Else
        ' "Firmenadresse" auswählen
        ' Entweder aus erste Eintrag aus der Liste
        ' oder, den nicht als "Parcel" ausgewiesenen Eintrag wählen
        For Each laa In la
          ' Parcel addresses are skipped and the first non-parcel entry fills the fields; if every
          ' work address is a parcel address, the fields keep whatever they showed before.
          If laa.IsParcel Then Continue For

          With laa
            txtWorkAddressAdditionalInfo.Data = .ExtendedAddress
            txtWorkStreet.Data = .Street
            txtWorkPostOfficeBox.Data = .PostOfficeBox

            txtWorkPostalCode.Data = .PostalCode
            txtWorkCity.Data = .City
            txtWorkCountry.Data = .Country
            txtWorkState.Data = .Region
          End With

          Exit For
        Next

      End If

      ' Logo
      Dim la2() As RenraRia.Data.Address.VCard.Definition.LineStructure = _VCard("logo")

      ' Only the first logo line is displayed; further logo lines are ignored.
      If la2.Length > 0 Then
        Dim lo As RenraRia.Data.Address.VCard.VCardLineType.Logo
        lo = DirectCast(la2(0), RenraRia.Data.Address.VCard.VCardLineType.Logo)

        imgWorkLogo.Image = lo.Image

      Else
        imgWorkLogo.Image = Nothing

      End If

      ' Hints setzen
      ToolTip.SetToolTip(imgWorkLogo, GetToolTip(imgPerson.Image))

    End Sub

    ''' <summary>
    ''' Daten, die sich auf (1 VCF=)1 Firma beziehen, übertragen
    ''' </summary>
    Private Sub CopyCompanyForV2XControls()
      Dim llist() As RenraRia.Data.Address.VCard.Definition.LineStructure
      Dim lth As RenraRia.Data.Address.VCard.VCardLineType.Address
      Dim ltt As RenraRia.Data.Address.VCard.VCardLineType.Telephone
      Dim ltel As ExtendedListItem_Telefon
      Dim ltu As RenraRia.Data.Address.VCard.VCardLineType.Url
      Dim lte As RenraRia.Data.Address.VCard.VCardLineType.EMail
      Dim lte2 As ExtendedListItem_Value
      Dim lttl As RenraRia.Data.Address.VCard.VCardLineType.Label

      ' Without a document, the address, postal label, phone entry and lists and web site are
      ' cleared; the parcel label box is not touched here.
      If _VCard Is Nothing Then
        txtWorkPostOfficeBox.Clear()
        txtWorkAddressAdditionalInfo.Clear()
        txtWorkStreet.Clear()
        txtWorkPostalCode.Clear()
        txtWorkCity.Clear()
        txtWorkState.Clear()
        txtWorkCountry.Clear()
        txtWorkPostLabel.Clear()
        txtWorkTel.Clear()
        lstWorkTel.Clear()
        lstWorkEMail.Clear()
        txtWorkWebSite.Clear()

        Exit Sub
      End If

      ' '' Anschrift
      llist = _VCard("adr", RenraRia.Data.Address.VCard.Definition.Destination.work)
      If llist.Length = 0 Then
        txtWorkPostOfficeBox.Clear()
        txtWorkAddressAdditionalInfo.Clear()
        txtWorkStreet.Clear()
        txtWorkPostalCode.Clear()
        txtWorkCity.Clear()
        txtWorkState.Clear()
        txtWorkCountry.Clear()

      Else
        ' Unlike the V0X loader, the first work address is taken as it is, whether or not it is
        ' marked as parcel.
        lth = DirectCast(llist(0), RenraRia.Data.Address.VCard.VCardLineType.Address)

        txtWorkPostOfficeBox.Data = lth.PostOfficeBox
        txtWorkAddressAdditionalInfo.Data = lth.ExtendedAddress
        txtWorkStreet.Data = lth.Street
        txtWorkPostalCode.Data = lth.PostalCode
        txtWorkCity.Data = lth.City
        txtWorkState.Data = lth.Region
        txtWorkCountry.Data = lth.Country

      End If

      ' Label
      llist = _VCard("label", RenraRia.Data.Address.VCard.Definition.Destination.work)

      ' Both label boxes are emptied first so that a card without labels does not keep old text;
      ' with several postal labels the last one wins.
      txtWorkPostLabel.Clear()
      txtWorkParcelLabel.Clear()
      For Each lx As RenraRia.Data.Address.VCard.Definition.LineStructure In llist
        lttl = DirectCast(lx, RenraRia.Data.Address.VCard.VCardLineType.Label)
        ' Postal is tested before parcel, so a label flagged as both ends up only in the postal
        ' label box.
        If lttl.IsPostal = True Then
          txtWorkPostLabel.Data = lttl.Label
        ElseIf lttl.IsParcel = True Then
          txtWorkParcelLabel.Data = lttl.Label
        End If
      Next

      ' '' Telefonnummern
      llist = _VCard("tel", RenraRia.Data.Address.VCard.Definition.Destination.work)

      txtWorkTel.Clear()
      ' Resetting to -1 leaves no phone type selected, matching the empty entry box.
      cmbWorkTelType.SelectedIndex = -1

      Try
        ' BeginUpdate sits inside Try so that EndUpdate in Finally runs even when a cast or
        ' property read throws part way through the loop.
        lstWorkTel.BeginUpdate()
        lstWorkTel.Clear()
        ' For Each casts each LineStructure to Telephone implicitly; a work "tel" line of another
        ' type would throw here.
        For Each ltt In llist
          ltel = New ExtendedListItem_Telefon
          With ltel
            .Value = ltt.Value()

            .Type = ltt.Type
            .CanFax = ltt.Faximile
            .CanVoice = ltt.Voice
            .CanMessage = ltt.Message
            ' A preferred number is marked by showing its list item in bold.
            .Bold = ltt.IsPreferred
            .Location = ltt.Location
          End With

          lstWorkTel.Add(ltel)
        Next
      Finally
        lstWorkTel.EndUpdate()
      End Try

      ' ''  Webseite
      llist = _VCard("url", RenraRia.Data.Address.VCard.Definition.Destination.work)
      ' Only the first work URL is shown.
      If llist.Length = 0 Then
        txtWorkWebSite.Clear()
      Else
        ltu = DirectCast(llist(0), RenraRia.Data.Address.VCard.VCardLineType.Url)
        txtWorkWebSite.Data = ltu.URL
      End If

      ' '' email
      llist = _VCard("email", RenraRia.Data.Address.VCard.Definition.Destination.work)
      Try
        ' Same update pattern as the phone list: the list is rebuilt from scratch and EndUpdate is
        ' guaranteed by Finally.
        lstWorkEMail.BeginUpdate()
        lstWorkEMail.Clear()
        For Each le As RenraRia.Data.Address.VCard.Definition.LineStructure In llist
          lte2 = New ExtendedListItem_Value
          lte = DirectCast(le, RenraRia.Data.Address.VCard.VCardLineType.EMail)

          lte2.Value = lte.Value
          ' Preferred addresses are shown in bold, mirroring the phone list.
          lte2.Bold = lte.IsPreferred

          lstWorkEMail.Add(lte2)
        Next le
      Finally
        lstWorkEMail.EndUpdate()
      End Try

    End Sub

    ''' <summary>
    ''' Daten, die sich auf (max.) 1 Person beziehen
    ''' </summary>
    Private Sub CopyNoteForV0XControls()
      Dim ln() As RenraRia.Data.Address.VCard.Definition.LineStructure

      ' Note
      If _VCard Is Nothing Then
        txtNote.Clear()
        Exit Sub
      End If

      ln = _VCard("note")
      If ln.Length = 0 Then
        txtNote.Clear()
      Else
        ' A failing cast or item access on the first note line clears the box instead of
        ' propagating the exception.
        Try
          txtNote.Data = DirectCast(ln(0), RenraRia.Data.Address.VCard.VCardLineType.Note).Item(0)
        Catch
          txtNote.Clear()
        End Try
      End If

    End Sub

#End Region

#Region "Daten zurückschreiben"

    Private Sub CopyPersonForV0XControls()
      Dim loViewName As RenraRia.Data.Address.VCard.VCardLineType.ViewName
      Dim loName As RenraRia.Data.Address.VCard.VCardLineType.Name
      Dim loNick As RenraRia.Data.Address.VCard.VCardLineType.NickName
      Dim loBDay As RenraRia.Data.Address.VCard.VCardLineType.Birthday
      Dim loG As RenraRia.Data.Address.VCard.VCardLineType.Gender
      Dim loC As RenraRia.Data.Address.VCard.VCardLineType.Categories
      Dim lte As RenraRia.Data.Address.VCard.VCardLineType.EMail
      Dim lte2 As ExtendedListItem_Value

      ' Nothing is written without a document, and nothing is written unless the overall _Dirty
      ' flag is set.
      If _VCard Is Nothing Then Exit Sub

      If _Dirty = False Then Exit Sub
      ' If any of the five name parts changed, the whole "n" line is replaced, so unchanged parts
      ' are rebuilt from the current box text.
      If txtPersonLastName.Dirty = True OrElse
         txtPersonFirstName.Dirty = True OrElse
         txtPersonTitlePrefix.Dirty = True OrElse
         txtPersonAdditionalName.Dirty = True OrElse
         txtPersonTitlePostfix.Dirty = True Then

        _VCard.RemoveAtType("n")

        loName = New RenraRia.Data.Address.VCard.VCardLineType.Name
        With loName
          .LastName = txtPersonLastName.Text.Trim()
          .FirstName = txtPersonFirstName.Text.Trim()
          ' Multi-valued parts are split on ":", "-" and "!" with empty pieces dropped, e.g.
          ' "A-B!" gives {"A", "B"}; last and first names are trimmed but never split.
          .AdditionalNames.AddRange(txtPersonAdditionalName.Text.Trim().Split({":", "-", "!"}, StringSplitOptions.RemoveEmptyEntries))
          .HonoricPrefixes.AddRange(txtPersonTitlePrefix.Text.Trim().Split({":", "-", "!"}, StringSplitOptions.RemoveEmptyEntries))
          .HonoricSuffixes.AddRange(txtPersonTitlePostfix.Text.Trim().Split({":", "-", "!"}, StringSplitOptions.RemoveEmptyEntries))
        End With
        _VCard.Add(loName)

      End If

      ' Description
      loViewName = DirectCast(_VCard(GetType(RenraRia.Data.Address.VCard.VCardLineType.ViewName)), RenraRia.Data.Address.VCard.VCardLineType.ViewName)
      ' An empty description removes the existing display-name line, if any.
      If cmbPersonDescription.Text.Length = 0 Then
        If loViewName IsNot Nothing Then
          _VCard.Remove(loViewName)
        End If
      Else
        ' When no display-name line exists, the new one is built from the name boxes and not from
        ' the combo text, e.g. last "L" and first "F" give "L!F".
        If loViewName Is Nothing Then
          ' Bei "alten" VCards ggf. die Anzeige-/Textzeile außerhalb der großen Kontrollgruppe ergänzen
          loViewName = New RenraRia.Data.Address.VCard.VCardLineType.ViewName()
          loViewName.Text = txtPersonLastName.Text.Trim() & "!" & txtPersonFirstName.Text.Trim()
          _VCard.Add(loViewName)
        ElseIf loViewName.Text <> cmbPersonDescription.Text Then
          loViewName.Text = cmbPersonDescription.Text
        End If
      End If

      ' Nickname
      If txtPersonNickName.Dirty = True Then

        ' The old nickname line is removed first, so an emptied box leaves the card without a
        ' nickname.
        _VCard.RemoveAtType("nickname")
        If txtPersonNickName.TextLength > 0 Then
          If txtPersonNickName.Dirty Then
            loNick = New RenraRia.Data.Address.VCard.VCardLineType.NickName
            ' Nicknames use the same ":", "-", "!" splitting as the name parts, but the text is
            ' not trimmed beforehand.
            loNick.NickNames.AddRange(txtPersonNickName.Text.Split({":", "-", "!"}, StringSplitOptions.RemoveEmptyEntries))
            _VCard.Add(loNick)
          End If
        End If
      End If

      ' Geburtstag
      If dtPersonBirthday.Dirty = True Then
        _VCard.RemoveAtType("bday")
        ' An empty picker means the birthday line is removed and not re-added.
        If dtPersonBirthday.IsEmpty() = False Then
          loBDay = New RenraRia.Data.Address.VCard.VCardLineType.Birthday()
          ' Only the date part of the picker value is stored; the time of day is discarded.
          loBDay.TimeValue = New RenraRia.Types.UTCDateTime(dtPersonBirthday.Value.Date, Nothing)
          _VCard.Add(loBDay)
        End If
      End If

      ' Geschlecht
      If _GenderDirty = True OrElse txtPersonGenderInfo.Dirty = True Then
        _VCard.RemoveAtType(GetType(RenraRia.Data.Address.VCard.VCardLineType.Gender))
        ' A gender line is written when there is info text or a combo selection above index 0;
        ' index 0 with empty text leaves no gender line.
        If txtPersonGenderInfo.TextLength > 0 OrElse cmbPersonGender.SelectedIndex > 0 Then
          loG = New RenraRia.Data.Address.VCard.VCardLineType.Gender()
          ' The combo index is cast directly to the Gender enum, so the combo item order must
          ' match the enum values.
          loG.Sex = CType(cmbPersonGender.SelectedIndex, RenraRia.Data.Address.VCard.Definition.Gender)
          loG.Text = Me.txtPersonGenderInfo.Text
          _VCard.Add(loG)
        End If

        _GenderDirty = False
      End If

      ' Gruppen
      If txtPersonGroup.Dirty = True Then
        _VCard.RemoveAtType(GetType(RenraRia.Data.Address.VCard.VCardLineType.Categories))
        If txtPersonGroup.TextLength > 0 Then
          loC = New RenraRia.Data.Address.VCard.VCardLineType.Categories
          ' Categories are split on the same three separators, listed in a different order, with
          ' empty pieces dropped.
          loC.Items.AddRange(txtPersonGroup.Text.Split({"-", ":", "!"}, StringSplitOptions.RemoveEmptyEntries))

          _VCard.Add(loC)
        End If
      End If

      ' email
      If lstPersonEMail.Dirty = True Then
        ' Only e-mail lines with destination Unknown are removed; work addresses loaded into
        ' lstWorkEMail stay in the document.
        _VCard.RemoveAtType("email", RenraRia.Data.Address.VCard.Definition.Destination.Unknown)
        If lstPersonEMail.Items.Count > 0 Then
          ' Each list item is cast to ExtendedListItem_Value implicitly by For Each.
          For Each lte2 In lstPersonEMail.Items
            lte = New RenraRia.Data.Address.VCard.VCardLineType.EMail()
            lte.Address = lte2.Value
            lte.IsPreferred = lte2.Bold
            ' Written back as Unknown so that the removal above finds them again on the next save.
            lte.Location = RenraRia.Data.Address.VCard.Definition.Destination.Unknown

            _VCard.Add(lte)
          Next lte2

        End If
      End If

      ' Called once after all line changes, and also when _Dirty is set but no individual field
      ' reported a change.
      _VCard.SynchronizeToContact()

    End Sub

#End Region

    ''' <summary>
    ''' Returns the lowercased text between the first "(" and the first ")", e.g. "Team (Sales)"
    ''' gives "sales"; without "(" the whole text is trimmed of spaces and lowercased; with "(" but
    ''' no ")" the rest of the text is used; empty or Nothing gives "".
    ''' </summary>
    Private Function GetGroup(ByVal text As String) As String
      If String.IsNullOrEmpty(text) Then
        Return ""
      Else
        Dim l1 As Integer
        Dim l2 As Integer

        l2 = text.IndexOf("("c)
        l1 = text.IndexOf(")"c)

        If l2 = -1 Then
          Return text.Trim(" "c).ToLower()
        End If

        If l1 = -1 Then
          l1 = text.Length
        End If

        ' The bracketed part itself is not trimmed, so "x ( A )" yields " a ".
        Return text.Substring(l2 + 1, l1 - l2 - 1).ToLower()
      End If

    End Function


  End Class


End Namespace
