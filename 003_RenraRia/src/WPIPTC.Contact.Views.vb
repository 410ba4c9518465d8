' Drives the contact tab of the IPTC form. It fills a toolbar combo with contact descriptions from
' the shared address container. It shows the current picture's XMP contact in the shared VCard
' editor, and on Save writes editor changes back into that picture's XMP document. Toolbar clicks
' show the stored default or the combo's contact in the editor, remove or add a contact, export a
' .vcf file, or start a worker thread that writes one contact into every selected thumbnail's
' picture or sidecar. Localized strings sit in one shared array, built when the type is first used
' and replaced through the ILocalizationResource members. Setting Picture clears the dirty state,
' editor changes set it again through OnDirty, and Save acts only while it is set.
Imports RenraRia.Localization

Public Class ContactView

    Implements ILocalizationResource

    Private _TabPage As TabPage

    ''' <summary>
    ''' Settings file whose Contact section holds the saved combo index, the default contact
    ''' description and the last export folder.
    ''' </summary>
    Private _INI As INI.FileBase

    ''' <summary>
    ''' Shared editor instance taken from AppFunctions; WithEvents so its DataChanged marks this
    ''' view dirty. It can be Nothing until CheckControls loads it.
    ''' </summary>
    Private WithEvents _VCardControl As VCardControl = Nothing
    Private WithEvents _ToolStrip As ToolStrip

    Private _Picture As RenraRia.Picture.Picture = Nothing
    ''' <summary>
    ''' Set by OnDirty or the Dirty property and cleared whenever a new Picture is assigned; Save
    ''' writes only while it is True.
    ''' </summary>
    Private _Dirty As Boolean = False

    Private WithEvents _cmbVCardAddress As ToolStripWPComboBox

    ''' <summary>
    ''' Contact found in the container by the description stored under ContactDefault; the
    ''' SetContactDefaults button shows it in the editor. Nothing when no default is stored.
    ''' </summary>
    Private _DefaultVCard As RenraRia.Data.Address.VCard.Document

    Private _IPTC As IPTC

    ''' <summary>
    ''' XMP document of the current picture; Save creates and attaches one when the picture has
    ''' none.
    ''' </summary>
    Private _XMP As RenraRia.Picture.XMP.Document

    ''' <summary>
    ''' Thumbnail view whose selection enables the batch import buttons and supplies the files and
    ''' refresh calls for ContactThread.
    ''' </summary>
    Private WithEvents _Source As Thumbnail.View

    Public Event IsDirty()

    ''' <summary>
    ''' Held True while the combo list is changed from code in Init and AddContact, and reset in
    ''' Finally.
    ''' </summary>
    Private _Intern As Boolean = False

    ' Namen der Einträge in der Werkzeugleiste des Kontakt-Reiters (ToolStripContactView)
    Private NotInheritable Class ContactViewStripItems
        ''' <summary>
        ''' Each value must equal the Name of a toolstrip item, because _ToolStrip_ItemClicked and
        ''' the enable logic look items up by these strings.
        ''' </summary>
        Public Const VCardAddress As String = "tscContactChoice"
        Public Const AddContact As String = "tsbContactAdd"
        Public Const RemoveContact As String = "tsbContactRemove"
        Public Const ContactExport As String = "tsbContactExport"
        Public Const ResetContactDefaults As String = "tsbContactApply"
        Public Const SetContactDefaults As String = "tsbContactDefaultApply"
        Public Const ContactImport As String = "btnContactStandardWriteThrough"
        Public Const ContactImportSelected As String = "btnContactWriteThrough"
        Public Const DefaultLabel As String = "tslContactDefault"
    End Class

    ' Abschnitt und Schlüssel der Kontakt-Einstellungen
    Private NotInheritable Class IPTCSections
        Public Const Contact As String = "Contact"
    End Class

    Private NotInheritable Class IPTCKeys
        ''' <summary>
        ''' Holds the combo SelectedIndex written by SaveAll; -1 means nothing was selected.
        ''' </summary>
        Public Const ContactIndex As String = "ContactIndex"
        ''' <summary>
        ''' Holds the description of the default contact, resolved against the address container by
        ''' Init.
        ''' </summary>
        Public Const ContactDefault As String = "ContactDefault"
    End Class

    ' Abschnitt und Schlüssel des zuletzt für Visitenkarten benutzten Ordners (im Kontakt-Abschnitt, den Init anlegt)
    Private NotInheritable Class INIFiles
        Public NotInheritable Class IPTC
            Public NotInheritable Class Main
                Public Const Section As String = IPTCSections.Contact
                Public Const DoublePath As String = "VCardPath"
            End Class
        End Class
    End Class

    ''' <summary>
    ''' The toolbar comes from the form hosting Page, so Page must already sit on a frmWPIPTC. Init
    ''' runs before _Source is assigned; it does not use the thumbnail view, and the selection
    ''' handlers only start once _Source is set.
    ''' </summary>
    Public Sub New(ByVal Page As TabPage, ByVal INI As INI.FileBase, ByVal Source As Thumbnail.View)

        _TabPage = Page

        _INI = INI

        Dim WPIPTC As frmWPIPTC = Page.FindForm

        _ToolStrip = WPIPTC.ToolStripContactView

        _VCardControl = AppFunctions.VCardControl

        _cmbVCardAddress = _ToolStrip.Items(ContactViewStripItems.VCardAddress)

        WPIPTC = Nothing

        Call Init()

        _Source = Source

    End Sub

    ''' <summary>
    ''' Shared, so all instances use one localization source and one string array.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    ''' <summary>
    ''' Either the full application culture name, e.g. "de-DE", when a language section was loaded,
    ''' or "de"/"en" from the built-in tables.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    Private Shared ReadOnly _ResourceClassName As String = "ContactView"

    ''' <summary>
    ''' Member order is the array index of each string, and StateContactsImported, the last member,
    ''' is the array upper bound in GetLocalResources; a member added after it needs those bounds
    ''' changed too.
    ''' </summary>
    Public Enum ResourceIndex

        SaveTitle

        ErrorWriteSideCarFile

        MessageNoStandardVCard
        MessageImageContainsNoVCard
        MessageTitleVCardAdd
        MessageVCardCantAddNoName
        MessageVCardAddNameAlreadyExists
        MessageNoVCardProtocol
        MessageNoCardSelected
        MessageVCardNotFound
        MessageNoVCardForExport

        SFDFilter
        MessageExportTitle
        MessageErrorVCardExport

        MessageImportContact

        ErrorWriteTrough

        StateContactsImported

    End Enum

    ''' <summary>
    ''' Picks a table by the first two letters: "de-AT" gives the German strings, anything else the
    ''' English ones, and CultureName reports "de" or "en". Callers that don't need the name pass
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetLocalResources(Language As String, ByRef CultureName As String) As String()

        Dim Language2 As String = Strings.Left(Language, 2)

        Select Case Language2
            Case "de"

                ' Upper bound StateContactsImported (16) gives 17 slots, one per enum member.
                Dim _ResDe(ResourceIndex.StateContactsImported) As String

                _ResDe(ResourceIndex.SaveTitle) = "Contact speichern"

                _ResDe(ResourceIndex.ErrorWriteSideCarFile) = "Bei der Verarbeitung der Datei '{0}' ist ein Fehler aufgetreten."

                _ResDe(ResourceIndex.MessageNoStandardVCard) = "Keine verfügbaren Kontakte vorhanden." & vbNewLine & "Erstellen Sie neue Kontakte auf dem Tab 'Kontakte anlegen'."
                _ResDe(ResourceIndex.MessageImageContainsNoVCard) = "Kontakt hinzufügen" & vbNewLine & "Soll dass Bild mit new dem Kontakt verküpft werden?"
                _ResDe(ResourceIndex.MessageTitleVCardAdd) = "Die Adresse ist nicht verfügbar." & vbNewLine & "Diesen Kontakt auf dem Tab 'Kontakt anlegen' speichern,"
                ' {1} receives the description; AddContact passes Environment.NewLine as {0}.
                _ResDe(ResourceIndex.MessageVCardCantAddNoName) = "Unter' {1}' ist kein Name vorhanden."
                _ResDe(ResourceIndex.MessageVCardAddNameAlreadyExists) = "Unter' {1}' ist der Name vorhanden."
                _ResDe(ResourceIndex.MessageNoVCardProtocol) = "Kein Kontakt zum Bild verküpft."
                _ResDe(ResourceIndex.MessageNoCardSelected) = "Kein Kontakt vorhanden."
                _ResDe(ResourceIndex.MessageVCardNotFound) = "Kontakt konnte nicht geladen werden."
                _ResDe(ResourceIndex.MessageNoVCardForExport) = "Es ist kein Kontakt zum Exportieren vorhanden."

                _ResDe(ResourceIndex.SFDFilter) = "Alle Dateien (*.*)|*.*|VCard V.4 (*.vcf)|*.vcf|VCard V.3 (*.vcf)|*.vcf"
                _ResDe(ResourceIndex.MessageExportTitle) = "Kontakt exportieren"
                _ResDe(ResourceIndex.MessageErrorVCardExport) = "Beim Export des Kontaktes '{0}' ist ein Fehler aufgereten."

                _ResDe(ResourceIndex.MessageImportContact) = "Sollen die Kontakte in die Dateien geschrieben werden?"

                _ResDe(ResourceIndex.ErrorWriteTrough) = "Die Kontakte können nicht in die Dateien geschrieben werden."

                ' {0} is the number of files written, {1} the number of files passed to the
                ' worker.
                _ResDe(ResourceIndex.StateContactsImported) = "'{0}' von '{1}' Dateien verarbeitet."

                CultureName = "de"
                Return _ResDe

        End Select

        Dim _Res As String() = New String(ResourceIndex.StateContactsImported) {}

        _Res(ResourceIndex.SaveTitle) = "Save Contact"

        _Res(ResourceIndex.ErrorWriteSideCarFile) = "An error occurred processing the file '{0}'."

        _Res(ResourceIndex.MessageNoStandardVCard) = "No contacts available." & vbNewLine & "Create a new contact in the 'New Contact' tab."
        _Res(ResourceIndex.MessageImageContainsNoVCard) = "Add contact to image." & vbNewLine & "Do you like to continue and add a contact to the image?"
        _Res(ResourceIndex.MessageTitleVCardAdd) = "The address is not available." & vbNewLine & "Please save them first under 'Create new Contact'."
        _Res(ResourceIndex.MessageVCardCantAddNoName) = "In ' {1}' is no name."
        _Res(ResourceIndex.MessageVCardAddNameAlreadyExists) = "In ' {1}' the name already exists."
        _Res(ResourceIndex.MessageNoVCardProtocol) = "This image contains no contact."
        _Res(ResourceIndex.MessageNoCardSelected) = "No contacts available."
        _Res(ResourceIndex.MessageVCardNotFound) = "Could not load contact."
        _Res(ResourceIndex.MessageNoVCardForExport) = "There is no contact to export."

        _Res(ResourceIndex.SFDFilter) = "All Files (*.*)|*.*|VCard V.4 (*.vcf)|*.vcf|VCard V.3 (*.vcf)|*.vcf"
        _Res(ResourceIndex.MessageExportTitle) = "Export contact"
        _Res(ResourceIndex.MessageErrorVCardExport) = "An error occurred while exporting contacts '{0}'."

        _Res(ResourceIndex.MessageImportContact) = "Do you want to write contacts in files?"

        _Res(ResourceIndex.ErrorWriteTrough) = "The contacts can not be written to files."

        _Res(ResourceIndex.StateContactsImported) = "'{0}' from '{1}' files processed."

        CultureName = "en"
        Return _Res

    End Function

    ''' <summary>
    ''' Shared field initializers run in declaration order, so _ResourceClassName above is already
    ''' set when InitializeLanguage runs here.
    ''' </summary>
    Private Shared _Resources As String() = InitializeLanguage()

    ''' <summary>
    ''' With a language section for the application culture, the section and the built-in table for
    ''' that culture go to LoadLocalizationFromSection and the full culture name is recorded.
    ''' Without one, the built-in table is returned and the ByRef argument sets _CurrentCultureName
    ''' to "de" or "en".
    ''' </summary>
    Private Shared Function InitializeLanguage() As String()

        _LocalizationBase = LocalizationBase.LanguageResource

        If _LocalizationBase IsNot Nothing Then

            Dim _DataSection As INI.Section = _LocalizationBase.LoadResourceDataSection(My.Application.Culture.Name, _ResourceClassName)

            If _DataSection IsNot Nothing Then

                _CurrentCultureName = My.Application.Culture.Name

                Return LanguageResourceBase.LoadLocalizationFromSection(_DataSection, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(My.Application.Culture.Name, Nothing))

            End If

        End If

        Return GetLocalResources(My.Application.Culture.Name, _CurrentCultureName)

    End Function

    ''' <summary>
    ''' These enum names are the keys under which the strings are read from and written to a
    ''' language section.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return {"de", "en"}
    End Function

    ''' <summary>
    ''' Before any culture was recorded, derives "de" or "en" from the application culture the same
    ''' way GetLocalResources does.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("de") Then Return "de"
        Return "en"
    End Function

    ''' <summary>
    ''' Returns the enum names and a copy of the current strings, so a caller editing Values does
    ''' not change the shared array. Always reports success.
    ''' </summary>
    Private Function GetCultureData(Language As String, ByRef Resources() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData

        Resources = System.Enum.GetNames(GetType(ResourceIndex))

        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            Values = _Resources.Clone
        End If

        Return True

    End Function

    ''' <summary>
    ''' Starts from the built-in table for Language so names absent from Resources keep a default,
    ''' then copies each value whose name parses to a ResourceIndex; other names are skipped.
    ''' Resources and Values are matched by position.
    ''' </summary>
    Private Function SetCultureData(Language As String, Resources() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData

        Dim _ResNames As String() = System.Enum.GetNames(GetType(ResourceIndex))

        Dim _Res As String() = GetLocalResources(Language, Nothing) 'to init the array

        For i As Integer = 0 To Resources.GetUpperBound(0)
            Dim _ResIndex As ResourceIndex
            If System.Enum.TryParse(Resources(i), _ResIndex) Then
                _Res(_ResIndex) = Values(i)
            Else
                Continue For
            End If
        Next

        ' Culture name and array are shared, so every ContactView sees the new strings.
        _CurrentCultureName = Language

        _Resources = _Res

        Return True

    End Function

    ''' <summary>
    ''' Prefers a language section for Language, loaded over the English table; if there is no
    ''' section or no result, the built-in table for Language is used and _CurrentCultureName
    ''' becomes "de" or "en".
    ''' </summary>
    Private Sub SetCurrentCultureName(Language As String) Implements ILocalizationResource.SetCurrentCultureName

        If _LocalizationBase IsNot Nothing Then

            Dim _DataSection As INI.Section = _LocalizationBase.LoadResourceDataSection(Language, GetResourceClassName)

            If _DataSection IsNot Nothing Then

                _Resources = LanguageResourceBase.LoadLocalizationFromSection(_DataSection, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources("en", Nothing))

                If _Resources IsNot Nothing Then
                    _CurrentCultureName = Language
                    Return
                End If

            End If

        End If

        _Resources = GetLocalResources(Language, _CurrentCultureName)

    End Sub

    ''' <summary>
    ''' Loads the shared editor on demand through the hosting form and leaves it disabled until a
    ''' Picture is assigned.
    ''' </summary>
    Private Sub CheckControls()
        If _VCardControl Is Nothing Then
            Dim _WPIPTC As frmWPIPTC = _TabPage.FindForm
            AppFunctions.LoadVCardControl(_WPIPTC)
            _VCardControl = AppFunctions.VCardControl
            _VCardControl.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Refills the combo from the shared address container and restores the saved selection and
    ''' default contact. Everything after the section check runs only when
    ''' ConvertData.AddressContainer is a VCard.Container; otherwise combo, buttons and label keep
    ''' their state.
    ''' </summary>
    Public Sub Init()

        ' Ensures the Contact section exists so the reads below and SaveAll find it.
        If _INI.SectionExists(IPTCSections.Contact) = False Then
            _INI.SectionAdd(IPTCSections.Contact, True)
        End If

        Dim _Section As INI.Section = _INI.Item(IPTCSections.Contact, True)

        If TryCast(RenraRia.Picture.XMP.ConvertData.AddressContainer, RenraRia.Data.Address.VCard.Container) IsNot Nothing Then

            Dim _Container As RenraRia.Data.Address.VCard.Container = RenraRia.Picture.XMP.ConvertData.AddressContainer
            ' Reload runs before the descriptions are listed, so the combo shows the container's
            ' state at this call.
            _Container.Reload()

            Try

                _Intern = True

                ' BeginUpdate/EndUpdate suppress redraws during the refill; the Finally restores
                ' drawing and _Intern even if filling throws.
                _cmbVCardAddress.WPComboBoxControl.BeginUpdate()

                _cmbVCardAddress.Items.Clear()

                _cmbVCardAddress.Items.AddRange(_Container.DocumentDescriptions)

                ' Default -1 leaves nothing selected. A saved index at or beyond the new item
                ' count, e.g. 3 with two contacts, is not applied, so the combo stays unselected
                ' after Clear.
                Dim index As Integer = _Section.KeyExt(IPTCKeys.ContactIndex, -1)

                If index < _cmbVCardAddress.Items.Count Then
                    _cmbVCardAddress.SelectedIndex = index
                End If

            Finally

                _cmbVCardAddress.WPComboBoxControl.EndUpdate()

                _Intern = False

            End Try

            ' The button that loads the combo's contact is enabled only when the combo has at
            ' least one entry.
            With _ToolStrip.Items(ContactViewStripItems.ResetContactDefaults)

                Select Case _cmbVCardAddress.Items.Count
                    Case 0
                        .Enabled = False
                    Case Else
                        .Enabled = True
                End Select

            End With

            Dim _Default As String = _Section.KeyExt(IPTCKeys.ContactDefault, "")

            If String.IsNullOrEmpty(_Default) = False Then

                ' The found contact also becomes the shared ConvertData.Address, which the
                ' ContactImport button and the selection handler read.
                _DefaultVCard = _Container.FindByDescription(_Default)

                RenraRia.Picture.XMP.ConvertData.Address = _DefaultVCard

                _ToolStrip.Items(ContactViewStripItems.SetContactDefaults).Enabled = True

            Else

                _DefaultVCard = Nothing

                _ToolStrip.Items(ContactViewStripItems.SetContactDefaults).Enabled = False

            End If

            ' Label shows the default description and is greyed out when none is stored.
            With _ToolStrip.Items(ContactViewStripItems.DefaultLabel)

                .Text = _Default

                If String.IsNullOrEmpty(_Default) Then
                    .Enabled = False
                Else
                    .Enabled = True
                End If

            End With

            _Container = Nothing

        End If

        _Section = Nothing

    End Sub

    ''' <summary>
    ''' Writes the editor's contact into the current picture's XMP document; does nothing unless
    ''' Dirty is set, and needs Picture to be set.
    ''' </summary>
    Public Sub Save(Optional Reload As Boolean = True)

        If _Dirty Then

            ' Flush moves pending editor input into _VCardControl.VCard before it is converted.
            _VCardControl.Flush()

            If _XMP Is Nothing Then

                ' A picture without XMP gets a new document with header, assigned to the picture
                ' so both refer to it.
                _XMP = _Picture.XMPDocument

                If _XMP Is Nothing Then

                    _XMP = New RenraRia.Picture.XMP.Document

                    _XMP.hasXMPHeader = True

                    _Picture.XMPDocument = _XMP

                End If

            End If

            Try

                ' Events stay suspended during conversion; the Finally resumes them, refreshes and
                ' fires one Changed notification, also when the import throws.
                _XMP.SuspendEvents()

                Dim _Convert As RenraRia.Picture.XMP.ConvertFromAddress = Nothing

                _Convert = New RenraRia.Picture.XMP.ConvertFromAddress(_VCardControl.VCard, _XMP.DataBase)

                _Convert.Import(False, False, True)

                _Convert.SetModifyTime(Now)

                _Convert.SetCreatorTool()

                _Convert = Nothing

            Finally

                _XMP.ResumeEvents()

                _XMP.Refresh()

                _XMP.FireChanged()

            End Try

        End If

    End Sub

    Public Sub SaveAll()

        If _INI.SectionExists(IPTCSections.Contact) = False Then _INI.SectionAdd(IPTCSections.Contact, True)

        Dim Section As INI.Section = _INI.Item(IPTCSections.Contact, True)
        Section.Key(IPTCKeys.ContactIndex) = _cmbVCardAddress.SelectedIndex

        _INI.IsChanged = True

    End Sub

    ''' <summary>
    ''' Nothing disables and empties the editor. Otherwise the editor receives a new VCard document,
    ''' filled from the picture's XMP when it has embedded or sidecar XMP, so a picture without
    ''' contact still opens an empty, editable card.
    ''' </summary>
    Public Property Picture As RenraRia.Picture.Picture
        Get
            Return _Picture
        End Get
        Set(value As RenraRia.Picture.Picture)

            ' Cleared first, so Save does nothing for the new picture until the editor reports a
            ' change.
            _Dirty = False

            _Picture = value

            If _VCardControl Is Nothing Then
                CheckControls()
            End If

            _VCardControl.TabPage = VCardControl.Pages.Summery

            If _Picture Is Nothing Then

                _IPTC = Nothing

                _XMP = Nothing

                _VCardControl.Enabled = False

                _VCardControl.VCard = Nothing

                Return

            End If

            Dim _Document = New RenraRia.Data.Address.VCard.Document

            If _Picture.HasXMP OrElse _Picture.HasXMPSideCar Then

                _XMP = _Picture.XMPDocument

                If _XMP IsNot Nothing Then

                    ' The converter runs the other way here: Export copies the XMP contact data
                    ' into _Document, then SynchronizeFromContact is called on it before it
                    ' reaches the editor.
                    Dim _Convert As New RenraRia.Picture.XMP.ConvertFromAddress(_Document, _XMP.DataBase)

                    _Convert.Export(Nothing)

                    _Document.SynchronizeFromContact()

                    _Convert = Nothing

                End If

            End If

            If _VCardControl.Enabled = False Then _VCardControl.Enabled = True

            _VCardControl.VCard = _Document

        End Set
    End Property

    ''' <summary>
    ''' Setting False also clears the editor's own dirty flag; setting True raises IsDirty every
    ''' time, even when already dirty, unlike OnDirty.
    ''' </summary>
    Public Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
        Set(value As Boolean)

            Const _Update As Boolean = True

            _Dirty = value

            Select Case value

                Case = False
                    If _VCardControl IsNot Nothing Then
                        _VCardControl.Dirty = False
                    End If

                Case = _Update

                    RaiseEvent IsDirty()

            End Select

        End Set
    End Property

    ''' <summary>
    ''' Raises IsDirty only on the change from False to True, so a burst of DataChanged events gives
    ''' one notification until Dirty is cleared.
    ''' </summary>
    Protected Sub OnDirty()

        If _Dirty = False Then
            _Dirty = True
            RaiseEvent IsDirty()
        End If

    End Sub

    Private Sub _VCardControl_DataChanged(Control As Control) Handles _VCardControl.DataChanged
        Call OnDirty()
    End Sub

    ''' <summary>
    ''' Dispatches toolbar clicks by item name. Most actions need a current Picture and return
    ''' silently without one; editor changes made here only mark the view dirty, and writing them is
    ''' left to Save.
    ''' </summary>
    Private Sub _ToolStrip_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _ToolStrip.ItemClicked

        If _VCardControl Is Nothing Then
            Call CheckControls()
        End If

        Select Case e.ClickedItem.Name

            ' Shows the default contact resolved by Init in the editor; without a stored default
            ' it shows MessageNoStandardVCard.
            Case ContactViewStripItems.SetContactDefaults

                If _Picture Is Nothing Then Return

                If _DefaultVCard Is Nothing Then
                    RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageNoStandardVCard), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return
                End If

                _VCardControl.Enabled = True

                _VCardControl.VCard = _DefaultVCard

                OnDirty()

            ' Needs a loaded XMP document. The converter built without a source deletes the
            ' contact data from the XMP database and stamps creator tool and modify time; the
            ' editor then gets an empty card.
            Case ContactViewStripItems.RemoveContact

                If _Picture Is Nothing Then Return

                If _XMP Is Nothing Then Return

                _XMP.SuspendEvents()

                Try

                    Dim _Convert As New RenraRia.Picture.XMP.ConvertFromAddress(Nothing, _XMP.DataBase)

                    _Convert.Delete()

                    _Convert.SetCreatorTool()

                    _Convert.SetModifyTime(Now)

                    _Convert = Nothing

                    _VCardControl.VCard = New RenraRia.Data.Address.VCard.Document

                Finally

                    _XMP.ResumeEvents()

                    _XMP.Refresh()

                    _XMP.FireChanged()

                End Try

                OnDirty()

            ' Adds the edited card to the shared address container. A card without description, or
            ' whose description is already in the combo, is refused, because the combo and
            ' GetContact identify contacts by description.
            Case ContactViewStripItems.AddContact

                If _Picture Is Nothing Then Return

                Dim _Document As RenraRia.Data.Address.VCard.Document = _VCardControl.VCard

                If _Document Is Nothing Then
                    RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageImageContainsNoVCard), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return
                End If

                _VCardControl.Flush()

                ' Read again after Flush so the description check sees the flushed card.
                _Document = _VCardControl.VCard

                Dim _Description As String = _Document.Description

                If String.IsNullOrEmpty(_Description) Then
                    RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MessageVCardCantAddNoName), Environment.NewLine, _Description), _Resources(ResourceIndex.MessageTitleVCardAdd), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return
                End If

                ' Items.Contains compares with Equals, so for strings "Anna" and "anna" count as
                ' different.
                If _cmbVCardAddress.Items.Contains(_Description) Then
                    RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MessageVCardAddNameAlreadyExists), Environment.NewLine, _Description), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return
                End If

                If TryCast(RenraRia.Picture.XMP.ConvertData.AddressContainer, RenraRia.Data.Address.VCard.Container) IsNot Nothing Then

                    Dim _Container As RenraRia.Data.Address.VCard.Container = RenraRia.Picture.XMP.ConvertData.AddressContainer

                    _Container.Add(_VCardControl.VCard)

                    _Container.Save("")

                    _Container = Nothing

                    With _cmbVCardAddress
                        Try
                            _Intern = True
                            .WPComboBoxControl.BeginUpdate()
                            ' The new description is appended to the combo without a full Init
                            ' refill.
                            .Items.Add(_Description)
                        Finally
                            .WPComboBoxControl.EndUpdate()
                            _Intern = False
                        End Try
                    End With

                    _ToolStrip.Items(ContactViewStripItems.ResetContactDefaults).Enabled = True

                Else

                    RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageNoVCardProtocol), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")

                End If

                _Document = Nothing

            ' Loads the contact chosen in the combo into the editor. Needs a selection; a
            ' description the container cannot resolve shows MessageVCardNotFound.
            Case ContactViewStripItems.ResetContactDefaults

                If _Picture Is Nothing Then Return

                If _cmbVCardAddress.Items.Count = 0 OrElse _cmbVCardAddress.SelectedIndex = -1 Then
                    RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageNoCardSelected), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return
                End If

                _VCardControl.Enabled = True

                Dim _Contact As RenraRia.Data.Address.Contact = RenraRia.Picture.XMP.ConvertData.AddressContainer.GetContact(CStr(_cmbVCardAddress.Items(_cmbVCardAddress.SelectedIndex)))

                If _Contact Is Nothing Then
                    RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageVCardNotFound), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return
                End If

                _VCardControl.Contact = _Contact

                OnDirty()

            ' Exports the editor's card to a .vcf file named after its description. The dialog
            ' starts in the folder stored under VCardPath, else the desktop, and the chosen folder
            ' is stored back after OK.
            Case ContactViewStripItems.ContactExport

                If _Picture Is Nothing Then Return

                Dim _Document As RenraRia.Data.Address.VCard.Document = _VCardControl.VCard

                If _Document Is Nothing Then
                    RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageNoVCardForExport), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return
                End If

                Using _Dialoge As New SaveFileDialog

                    _Document = _VCardControl.VCard

                    With _Dialoge

                        .InitialDirectory = _INI.Item(INIFiles.IPTC.Main.Section, True).KeyExt(INIFiles.IPTC.Main.DoublePath, INI.FileBase.GetSpecialFolderPath(INI.FileBase.SpecialFolderNames.Desktop))

                        .FileName = String.Concat(_Document.Description, ".vcf")

                        .Filter = _Resources(ResourceIndex.SFDFilter)
                        .RestoreDirectory = True
                        .CheckPathExists = True
                        .AddExtension = True
                        .AutoUpgradeEnabled = True
                        .DereferenceLinks = True
                        .SupportMultiDottedExtensions = True
                        .Title = _Resources(ResourceIndex.MessageExportTitle)
                        .ValidateNames = True
                        .DefaultExt = ".vcf"

                    End With

                    Select Case _Dialoge.ShowDialog(_TabPage.FindForm)

                        Case DialogResult.OK

                            _INI.Item(INIFiles.IPTC.Main.Section, True).Key(INIFiles.IPTC.Main.DoublePath) = System.IO.Path.GetDirectoryName(_Dialoge.FileName)

                            _INI.IsChanged = True

                            Try

                                ' FilterIndex is 1-based and follows the SFDFilter entries: 1 all
                                ' files, 2 the "V.4" entry, 3 the "V.3" entry. Index 2 goes
                                ' through ExportV2, 1 and 3 through Save.
                                Select Case _Dialoge.FilterIndex

                                    Case 1 'All

                                        _Document.Save(_Dialoge.FileName)

                                    Case 2 'VCard V.4

                                        _Document.ExportV2(_Dialoge.FileName)

                                    Case 3 'VCard V.3

                                        _Document.Save(_Dialoge.FileName)

                                End Select

                            Catch ex As Exception

                                ' Any export exception is reported with the chosen file name; the
                                ' stored folder was already updated by then.
                                RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MessageErrorVCardExport), _Dialoge.FileName), _Resources(ResourceIndex.MessageExportTitle), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")

                            End Try

                    End Select

                End Using

            ' Writes the default contact (ConvertData.Address) to all selected files on a worker
            ' thread, with a progress dialog placed at X, Y.
            Case ContactViewStripItems.ContactImport

                Dim X As Integer
                Dim Y As Integer

                Dim _Localized As New dlgProgress(GetThreadStartParameter(AddressOf ContactThread, X, Y), _Resources(ResourceIndex.MessageImportContact), X, Y, _ToolStrip.Renderer)

                _Localized.Show()

            ' Same as ContactImport, but with the contact selected in the combo.
            Case ContactViewStripItems.ContactImportSelected

                Dim X As Integer
                Dim Y As Integer

                Dim _Localized As New dlgProgress(GetThreadStartParameter2(AddressOf ContactThread, X, Y), _Resources(ResourceIndex.MessageImportContact), X, Y, _ToolStrip.Renderer)

                _Localized.Show()

        End Select

    End Sub

    Private Delegate Sub _delegate()

    ''' <summary>
    ''' Handles both selection and deselection, so the import buttons follow the current thumbnails:
    ''' importing the default needs files and ConvertData.Address, importing the combo entry needs
    ''' files and a selected entry. No files disables both.
    ''' </summary>
    Private Sub _Source_FilesSelectionChanged(Files() As RenraRia.File.FileInfo) Handles _Source.FilesSelected, _Source.FilesDeSelected

        If Files IsNot Nothing AndAlso Files.Length <> 0 Then

            If RenraRia.Picture.XMP.ConvertData.Address IsNot Nothing Then
                _ToolStrip.Items(ContactViewStripItems.ContactImport).Enabled = True
            Else
                _ToolStrip.Items(ContactViewStripItems.ContactImport).Enabled = False
            End If

            If _cmbVCardAddress.Items.Count > 0 AndAlso _cmbVCardAddress.SelectedIndex > -1 Then
                _ToolStrip.Items(ContactViewStripItems.ContactImportSelected).Enabled = True
            Else
                _ToolStrip.Items(ContactViewStripItems.ContactImportSelected).Enabled = False
            End If

        Else

            _ToolStrip.Items(ContactViewStripItems.ContactImport).Enabled = False
            _ToolStrip.Items(ContactViewStripItems.ContactImportSelected).Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Bundles what the worker needs, as ParameterizedThreadStart passes one Object; view, contact
    ''' and file list are captured on the UI thread at click time.
    ''' </summary>
    Private Class ContactThreadParameter

        Public FileControl As Thumbnail.View
        Public Contact As RenraRia.Data.Address.Contact = Nothing

        Public Files() As RenraRia.File.FileInfo = Nothing

    End Class

    ''' <summary>
    ''' Prepares but does not start the worker thread; the returned parameter carries the thread,
    ''' the contact payload and the file count. X and Y return the dialog position.
    ''' </summary>
    Private Function GetThreadStartParameter(ThreadFunction As System.Threading.ParameterizedThreadStart, ByRef X As Integer, ByRef Y As Integer) As RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter

        Dim _Thread As New System.Threading.Thread(ThreadFunction)

        'setup a thread and assign it to our progress bar
        _Thread.CurrentCulture = My.Application.Culture

        _Thread.Priority = Threading.ThreadPriority.Highest

        GetThreadStartParameter = New RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter

        With GetThreadStartParameter

            ' Contact is the shared default ConvertData.Address as it stands at click time.
            .Parameter = New ContactThreadParameter With {.Contact = RenraRia.Picture.XMP.ConvertData.Address, .Files = _Source.SelectedFiles, .FileControl = _Source}

            .Thread = _Thread

            ' Files.Length is the progress count, e.g. 12 selected thumbnails give 12 steps, one
            ' per ThreadingSave_PerformProgress in ContactThread.
            .Count = CType(.Parameter, ContactThreadParameter).Files.Length

        End With

        ' Both stay -1 unless the form is in Normal state with room below it: Top 100, Height 500
        ' and a 900-pixel working area give 664 < 900, so X is the form's Left and Y 600; a
        ' maximized form keeps -1.
        X = -1
        Y = -1

        With _TabPage.FindForm

            Select Case .WindowState

                Case FormWindowState.Normal

                    If .Top + .Height + 64 < My.Computer.Screen.WorkingArea.Height Then
                        X = .Left
                        Y = .Top + .Height
                    End If

            End Select

        End With

    End Function

    ''' <summary>
    ''' Same as GetThreadStartParameter except the contact, resolved from the combo's selected
    ''' description; it stays Nothing without a selection, and ContactThread then closes the dialog
    ''' at once.
    ''' </summary>
    Private Function GetThreadStartParameter2(ThreadFunction As System.Threading.ParameterizedThreadStart, ByRef X As Integer, ByRef Y As Integer) As RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter

        Dim _Thread As New System.Threading.Thread(ThreadFunction)

        'setup a thread and assign it to our progress bar
        _Thread.CurrentCulture = My.Application.Culture

        _Thread.Priority = Threading.ThreadPriority.Highest

        GetThreadStartParameter2 = New RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter

        With GetThreadStartParameter2

            Dim _Contact As RenraRia.Data.Address.Contact = Nothing

            If _cmbVCardAddress.Items.Count > 0 Then

                If _cmbVCardAddress.SelectedIndex > -1 Then

                    Dim _Address As String = CStr(_cmbVCardAddress.Items(_cmbVCardAddress.SelectedIndex))

                    _Contact = RenraRia.Picture.XMP.ConvertData.AddressContainer.GetContact(_Address)

                End If

            End If

            .Parameter = New ContactThreadParameter With {.Contact = _Contact, .Files = _Source.SelectedFiles, .FileControl = _Source}

            .Thread = _Thread

            .Count = CType(.Parameter, ContactThreadParameter).Files.Length

        End With

        X = -1
        Y = -1

        With _TabPage.FindForm

            Select Case .WindowState

                Case FormWindowState.Normal

                    If .Top + .Height + 64 < My.Computer.Screen.WorkingArea.Height Then
                        X = .Left
                        Y = .Top + .Height
                    End If

            End Select

        End With

    End Function

    ''' <summary>
    ''' Worker body: writes one contact into each file's XMP, either inside the picture or as a
    ''' sidecar, counts the files written, collects failed paths, then refreshes the thumbnails and
    ''' reports the count.
    ''' </summary>
    Private Sub ContactThread(Parameter As Object)

        Dim _Progress As dlgProgress = Nothing

        Dim _Files() As RenraRia.File.FileInfo
        Dim r As Integer

        Dim _Contact As RenraRia.Data.Address.Contact

        Dim _FileControl As Thumbnail.View

        Dim _Restult As String

        r = 0

        Try

            ' A parameter of another type returns while _Progress is still Nothing, so the Finally
            ' closes nothing.
            Dim _Thread = TryCast(Parameter, RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter)

            If _Thread IsNot Nothing Then

                Dim _Parameter = DirectCast(_Thread.Parameter, ContactThreadParameter)

                _Files = _Parameter.Files

                _Contact = _Parameter.Contact

                _FileControl = _Parameter.FileControl

                _Parameter = Nothing

                ' No files or no contact closes the dialog right away; _Progress is not set yet,
                ' so the Finally does not close it a second time.
                If _Files.Length = 0 OrElse _Contact Is Nothing Then
                    _Thread.ProgressDialog.ThreadingSave_Close()
                    Return
                End If

                _Progress = _Thread.ProgressDialog

                _Thread = Nothing

            Else

                Return

            End If

            Dim _Errors As New Generic.List(Of String)

            ' The view's FileSystemAction is switched off while files are rewritten and restored
            ' in the inner Finally, also after errors or a stop.
            Dim LoadMetaOnDemand As Boolean = _FileControl.FileSystemAction
            _FileControl.FileSystemAction = False

            Try

                For Each _FileInfo As RenraRia.File.FileInfo In _Files

                    ' A stop request ends the loop; files not reached count neither as written nor
                    ' as errors.
                    If _Progress.IsStopped Then Exit For

                    _Progress.ThreadingSave_PerformProgress()
                    _Progress.ThreadingSave_SetStatusText(_FileInfo.DisplayName)

                    Try

                        ' Using disposes each picture, also when a later step throws.
                        Using _Picture As New RenraRia.Picture.Picture(_FileInfo, False, False)

                            Dim _XMP As RenraRia.Picture.XMP.Document

                            ' With no embedded XMP (HasXMP False) a new document is started.
                            If _Picture.HasXMP = True Then

                                _XMP = _Picture.XMPDocument

                            Else

                                _XMP = New RenraRia.Picture.XMP.Document

                            End If

                            _XMP.hasXMPHeader = True

                            Dim _Convert As New RenraRia.Picture.XMP.ConvertFromAddress(_Contact, _XMP.DataBase)

                            _Convert.Import(False, False, True)

                            ' Writes into the image only for a meta-writeable file type while
                            ' ReadWriteType is InPicture, and only this branch stamps creator tool
                            ' and modify time; every other case writes a sidecar.
                            If RenraRia.Picture.Picture.IsFileTypeMetaWriteable(_Picture.ImageType) AndAlso RenraRia.Picture.XMP.ConvertData.ReadWriteType = RenraRia.Picture.XMP.ConvertData.XMPType.InPicture Then

                                _Convert.SetCreatorTool()

                                _Convert.SetModifyTime(Now)

                                _Picture.XMPDocument = _XMP

                                _Picture.Save("")

                            Else

                                'Create XMP Sidecar-File

                                _XMP.hasXMPHeader = False

                                ' The sidecar is written as UTF-8 without XMP header to the
                                ' picture's sidecar name, replacing any existing file.
                                IO.File.WriteAllText(_Picture.XMPSideCarFileName, _XMP.BuildXMP(RenraRia.Picture.XMP.Optimize.Default, ""), System.Text.Encoding.UTF8)

                            End If

                            _Convert = Nothing

                            _XMP = Nothing

                        End Using

                        ' Counted only after the file was written without an exception.
                        r += 1

                    Catch ex As Exception

                        ' A failing file is recorded by full path and the loop goes on with the
                        ' next one.
                        _Errors.Add(_FileInfo.FullName)

                    End Try

                Next

            Finally

                _FileControl.FileSystemAction = LoadMetaOnDemand

            End Try

            _Restult = ""

            ' Example: five files with one failure give "'4' from '5' files processed." followed
            ' by the error text and the failed path, each on its own line.
            If _Errors.Count > 0 Then

                _Restult = vbNewLine & _Resources(ResourceIndex.ErrorWriteTrough) & vbNewLine & String.Join(Environment.NewLine, _Errors.ToArray)

                _Errors.Clear()

            End If

            ' Thumbnails of all passed files are refreshed, whether written or not.
            _Source.ThreadSaveRefreshThumbnails(_Files)

            _Source.ThreadSaveViewUpdate()

            RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.StateContactsImported), r, _Files.Length) & _Restult, "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")

        Finally

            ' Closes the dialog once _Progress was set, also after an exception in the loop.
            If _Progress IsNot Nothing Then _Progress.ThreadingSave_Close()

        End Try

    End Sub

End Class
