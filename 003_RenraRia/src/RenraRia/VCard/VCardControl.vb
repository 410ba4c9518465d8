' A user control for editing a contact card, built from phone and e-mail lists and text fields
' spread over titled tabs. Every edit handler calls MarkDirty unless the _Intern flag is set. The
' move buttons take the selected entries out of one list, switch the tab control to the target
' page and add the same item objects to the target list, where they come out selected. Phone type
' labels and TelefonType values are converted through the localized _Resources array, which is
' indexed by ResourceIndex. The HotTracking and ToggleFullRowClick settings go to an INI section,
' and InitDefaults must run before LoadProperties or ResetProperties so their fallback values
' exist.
Imports System.ComponentModel
Imports RenraRia.Data.Address
Imports RenraRia.Data.Address.VCard
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.Windows.Forms

Namespace Global
''' <summary>
''' VCardControl
''' </summary>
Partial Public Class VCardControl
    Inherits UserControl
    Implements Initable
    Implements ILocalizationResource

    Public Enum ControlMode As Integer
        VCard
        XMP
    End Enum

    ''' <summary> Flag for recursion </summary>
#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' While True, every change handler below returns at once without calling MarkDirty, so filling
    ''' the fields from code does not count as a user edit.
    ''' </summary>
    Private _Intern As Boolean
#End If

#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Localized texts indexed by ResourceIndex; they serve both as phone type labels and as the
    ''' titles used to select tabs.
    ''' </summary>
    Private Shared _Resources As String()
#End If

#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Tabs are selected by passing their localized title from _Resources, so each tab's key must
    ''' equal that resource text.
    ''' </summary>
    Private WithEvents TabControlVCard As AlleTro
#End If

#Region "Steuerelemente"

#Region "Startseite"

#Region "Aktuelles Profil"

#If False Then ' repeat: declared in another file of this class
    Private WithEvents lstPersonEMail As VelmeLix
#End If

#End Region

#Region "Anrede und Ausbildungstitel"

    ''' <summary> Ist True, wenn die Anrede explizit gesetzt wurde </summary>
#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Set only by the gender selection handler, and only outside internal updates.
    ''' </summary>
    Private _GenderDirty As Boolean
#End If

#End Region

#End Region

#Region "Private Daten"

#If False Then ' repeat: declared in another file of this class
    Private WithEvents lstPrivateTel As VelmeLix
    Private WithEvents lstPrivateEMail As VelmeLix
#End If

#End Region

#Region "Berufliche Daten"

#Region "Globale Einstellungen"

#If False Then ' repeat: declared in another file of this class
    Private WithEvents lstWorkTel As VelmeLix
    Private WithEvents lstWorkEMail As VelmeLix
#End If

#End Region

#End Region

#End Region

#Region "Konfiguration"

#If False Then ' repeat: declared in another file of this class
    Private _InitHotTracking As Boolean
    Private _InitToggleFullRowClick As Boolean
    Private _DoInit As Boolean
#End If

#End Region

    ' Endungen der Schlüssel, unter denen die Darstellung der Übersicht gespeichert wird
    Private Const KEY_APPEND_TOGGLEFULLROWCLICK As String = ".ToggleFullRowClick"
    ''' <summary>
    ''' Each key is the control name plus one of these suffixes; a control named VCard1 stores
    ''' "VCard1.HotTracking" and "VCard1.ToggleFullRowClick".
    ''' </summary>
    Private Const KEY_APPEND_HOTTRACKING As String = ".HotTracking"

    ''' <summary>
    ''' Turns a displayed phone type label back into a TelefonType by exact, case-sensitive
    ''' comparison with each resource text, tested in order; the Phone label, the Fax label and any
    ''' unmatched text all return Standard.
    ''' </summary>
    Private Function eToType(ByVal Text As String) As Definition.TelefonType

        If Text = _Resources(ResourceIndex.Phone) Then
            Return Definition.TelefonType.Standard
        ElseIf Text = _Resources(ResourceIndex.Fax) Then
            Return Definition.TelefonType.Standard

        ElseIf Text = _Resources(ResourceIndex.Cell) Then
            ' For example, the Cell resource text returns cell, which eToString turns back into
            ' the same Cell text.
            Return Definition.TelefonType.cell

        ElseIf Text = _Resources(ResourceIndex.Car) Then
            Return Definition.TelefonType.car
        ElseIf Text = _Resources(ResourceIndex.ISDN) Then
            Return Definition.TelefonType.isdn
        ElseIf Text = _Resources(ResourceIndex.Video) Then
            Return Definition.TelefonType.video
        ElseIf Text = _Resources(ResourceIndex.Pager) Then
            Return Definition.TelefonType.pager
        ElseIf Text = _Resources(ResourceIndex.PCS) Then
            Return Definition.TelefonType.pcs

        ElseIf Text = _Resources(ResourceIndex.BBS) Then
            Return Definition.TelefonType.bbs
        ElseIf Text = _Resources(ResourceIndex.Modem) Then
            Return Definition.TelefonType.modem

        Else
            Return Definition.TelefonType.Standard

        End If

    End Function

    ''' <summary>
    ''' Turns a TelefonType into its localized label; each listed special type returns its own
    ''' resource text at once.
    ''' </summary>
    Private Function eToString(ByVal Type As Definition.TelefonType, ByVal WithDefault As Boolean) As String

        Select Case Type
            ' Standard returns nothing here and leaves the Select, reaching the WithDefault branch
            ' below.
            Case Definition.TelefonType.Standard

            Case Definition.TelefonType.cell
                Return _Resources(ResourceIndex.Cell)

            Case Definition.TelefonType.car
                Return _Resources(ResourceIndex.Car)
            Case Definition.TelefonType.isdn
                Return _Resources(ResourceIndex.ISDN)
            Case Definition.TelefonType.video
                Return _Resources(ResourceIndex.Video)
            Case Definition.TelefonType.pager
                Return _Resources(ResourceIndex.Pager)
            Case Definition.TelefonType.pcs
                Return _Resources(ResourceIndex.PCS)

            Case Definition.TelefonType.bbs
                Return _Resources(ResourceIndex.BBS)
            Case Definition.TelefonType.modem
                Return _Resources(ResourceIndex.Modem)

            ' Types not listed also leave the Select and reach the WithDefault branch below.
            Case Else

        End Select

        ' With WithDefault True the Fax resource text is returned, otherwise an empty string, so a
        ' caller can leave the label blank for Standard.
        If WithDefault Then
            Return _Resources(ResourceIndex.Fax)

        Else
            Return ""

        End If

    End Function

    ''' <summary> Alle Elemente trimmen </summary>
    Protected Function DoTrim(ByVal Values() As [String], ByVal Chars() As Char) As [String]()

        ' The array is trimmed in place and the same instance is returned; every element must be
        ' non-Nothing because Trim is called on each one.
        If Values IsNot Nothing Then
            For i As Integer = 0 To Values.GetUpperBound(0)
                Values(i) = Values(i).Trim(Chars)
            Next

            Return Values
        Else
            ' A zero-length array (upper bound -1), so callers can loop over the result without
            ' checking for Nothing.
            Return New [String](-1) {}
        End If
    End Function


#Region "Steuerelement"

    ''' <summary>
    ''' One shared handler for the DataChanged events of all text fields and value lists; the event
    ''' passes only the changed control, matching DataChangedEventHandler.
    ''' </summary>
    Private Sub txtXxxxx_DataChanged(ByVal obj As Control) Handles txtNote.DataChanged, _
        txtPersonAdditionalName.DataChanged, txtPersonFirstName.DataChanged, txtPersonLastName.DataChanged, _
        lstPersonEMail.DataChanged, _
        txtPrivateCity.DataChanged, txtPrivateCountry.DataChanged, txtPrivateLabel.DataChanged, txtPrivatePostalCode.DataChanged, txtPrivatePostOfficeBox.DataChanged, txtPrivateState.DataChanged, txtPrivateStreet.DataChanged, txtPrivateWebSite.DataChanged, _
        lstPrivateTel.DataChanged, _
        txtPrivateAddressAdditionalInfo.DataChanged, _
        lstWorkEMail.DataChanged, txtWorkCity.DataChanged, txtWorkCountry.DataChanged, txtWorkOrganizationName.DataChanged, txtWorkPostalCode.DataChanged, txtWorkParcelLabel.DataChanged, txtWorkPostOfficeBox.DataChanged, txtWorkPostLabel.DataChanged, txtWorkState.DataChanged, txtWorkStreet.DataChanged, txtWorkTitle.DataChanged, txtWorkWebSite.DataChanged, _
        lstWorkTel.DataChanged, txtWorkSection.DataChanged, txtWorkOffice.DataChanged, txtWorkPosition.DataChanged, txtPersonGroup.DataChanged, _
        txtPersonNickName.DataChanged, txtPersonTitlePrefix.DataChanged, txtPersonTitlePostfix.DataChanged, _
        txtWorkAddressAdditionalInfo.DataChanged

        ' Skips changes made while the control fills itself.
        If _Intern Then Exit Sub

        Call MarkDirty()
    End Sub

    ''' <summary>
    ''' Both selecting from the list and typing in the description combo box count as an edit.
    ''' </summary>
    Private Sub cmbXxxx_TextChanged(sender As Object, e As EventArgs) Handles cmbPersonDescription.SelectedIndexChanged, cmbPersonDescription.TextChanged
        If _Intern Then Exit Sub

        Call MarkDirty()
    End Sub

    Private Sub cmbPersonGender_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPersonGender.SelectedIndexChanged
        If _Intern Then Exit Sub

        Call MarkDirty()

        ' Set after MarkDirty so the record shows that the salutation was chosen by the user
        ' rather than filled in.
        _GenderDirty = True
    End Sub

#Region "Telefonieren"

    ''' <summary>
    ''' Moves the selected private phone numbers to the work list. The selection is copied into an
    ''' array first because removing items changes SelectedItems while it is enumerated.
    ''' </summary>
    Private Sub btnPrivateTelMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrivateTelMove.Click
        If lstPrivateTel.SelectedIndices.Count = 0 Then
            Return
        End If

        Dim items(lstPrivateTel.SelectedIndices.Count - 1) As ExtendedListItem_Telefon
        lstPrivateTel.SelectedItems.CopyTo(items, 0)

        Try
            ' The Try/Finally ensures EndUpdate runs even if a removal throws, so the list does
            ' not stay frozen.
            lstPrivateTel.BeginUpdate()
            For Each item As ExtendedListItem_Telefon In items
                lstPrivateTel.Remove(item)
            Next

            Call MarkDirty()

        Finally
            lstPrivateTel.EndUpdate()

        End Try

        ' The work tab is deselected and then selected again by its localized title before the
        ' numbers are added there.
        TabControlVCard.DeselectTab(_Resources(ResourceIndex.Work))
        TabControlVCard.SelectTab(_Resources(ResourceIndex.Work))

        Try
            lstWorkTel.BeginUpdate()

            For Each Item As ExtendedListItem_Telefon In items
                ' Add returns the new index, which is added to SelectedIndices so the moved
                ' numbers appear selected in the target list; the same item objects are reused,
                ' keeping type and location fields.
                lstWorkTel.SelectedIndices.Add(lstWorkTel.Add(Item))
            Next
            ' Marks the receiving list as changed; the source list change is covered by the
            ' MarkDirty call above.
            lstWorkTel.Dirty = True

        Finally
            lstWorkTel.endUPDATE()

        End Try

        ' Focus goes to the receiving list so the user sees the moved selection.
        lstWorkTel.Focus()
    End Sub

#End Region

#Region "Versenden"

    ''' <summary>
    ''' Moves the selected private e-mail addresses to the work list, in the same order of steps as
    ''' the phone move: copy the selection, remove, mark dirty, switch tab, add and select, focus.
    ''' </summary>
    Private Sub btnPrivateEMailMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrivateEMailMove.Click
        If lstPrivateEMail.SelectedIndices.Count = 0 Then
            Return
        End If

        Dim items(lstPrivateEMail.SelectedIndices.Count - 1) As ExtendedListItem_Value
        lstPrivateEMail.SelectedItems.CopyTo(items, 0)

        Try
            lstPrivateEMail.BeginUpdate()
            For Each item As ExtendedListItem_Value In items
                lstPrivateEMail.Remove(item)
            Next

            Call MarkDirty()

        Finally
            lstPrivateEMail.endUPDATE()

        End Try

        TabControlVCard.DeselectTab(_Resources(ResourceIndex.Work))
        TabControlVCard.SelectTab(_Resources(ResourceIndex.Work))

        Try
            lstWorkEMail.BeginUpdate()

            For Each i As ExtendedListItem_Value In items
                lstWorkEMail.SelectedIndices.Add(lstWorkEMail.Add(i))
            Next

            lstWorkEMail.Dirty = True

        Finally
            lstWorkEMail.endUPDATE()

        End Try

        lstWorkEMail.Focus()
    End Sub

#End Region

    ''' <summary>
    ''' Moves the selected work phone numbers back to the private list and switches to the private
    ''' tab.
    ''' </summary>
    Private Sub btnWorkTelMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWorkTelMove.Click
        If lstWorkTel.SelectedIndices.Count = 0 Then
            Return
        End If

        Dim items(lstWorkTel.SelectedIndices.Count - 1) As ExtendedListItem_Telefon
        lstWorkTel.SelectedItems.CopyTo(items, 0)

        Try
            lstWorkTel.BeginUpdate()

            For Each item As ExtendedListItem_Telefon In items
                lstWorkTel.Remove(item)
            Next

            Call MarkDirty()

        Finally
            lstWorkTel.EndUpdate()

        End Try

        TabControlVCard.DeselectTab(_Resources(ResourceIndex.Private))
        TabControlVCard.SelectTab(_Resources(ResourceIndex.Private))

        Try
            lstPrivateTel.BeginUpdate()

            For Each Item As ExtendedListItem_Telefon In items
                lstPrivateTel.SelectedIndices.Add(lstPrivateTel.Add(Item))
            Next
            lstPrivateTel.Dirty = True

        Finally
            lstPrivateTel.endUPDATE()

        End Try

        lstPrivateTel.Focus()
    End Sub

    ''' <summary>
    ''' Moves the selected work e-mail addresses to the private list.
    ''' </summary>
    Private Sub btnWorkEMailMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWorkEMailMove.Click
        If lstWorkEMail.SelectedIndices.Count = 0 Then
            Return
        End If

        Dim items(lstWorkEMail.SelectedIndices.Count - 1) As ExtendedListItem_Value
        lstWorkEMail.SelectedItems.CopyTo(items, 0)

        Try
            lstWorkEMail.BeginUpdate()

            For Each item As ExtendedListItem_Value In items
                lstWorkEMail.Remove(item)
            Next

            Call MarkDirty()

        Finally
            lstWorkEMail.EndUpdate()

        End Try

        TabControlVCard.DeselectTab(_Resources(ResourceIndex.Private))
        TabControlVCard.SelectTab(_Resources(ResourceIndex.Private))

        Try
            lstPrivateEMail.BeginUpdate()

            For Each Item As ExtendedListItem_Value In items
                lstPrivateEMail.SelectedIndices.Add(lstPrivateEMail.Add(Item))
            Next

            lstPrivateEMail.Dirty = True

        Finally
            lstPrivateEMail.EndUpdate()

        End Try

        lstPrivateEMail.Focus()
    End Sub

#Region "Versenden"

    ''' <summary>
    ''' Moves the selected e-mail addresses of the person page to the private list.
    ''' </summary>
    Private Sub btnPersonEMailToPrivate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPersonEMailToPrivate.Click
        If lstPersonEMail.SelectedIndices.Count = 0 Then
            Return
        End If
        Dim items(lstPersonEMail.SelectedIndices.Count - 1) As ExtendedListItem_Value
        lstPersonEMail.SelectedItems.CopyTo(items, 0)

        Try
            lstPersonEMail.BeginUpdate()

            For Each item As ExtendedListItem_Value In items
                lstPersonEMail.Remove(item)
            Next

            Call MarkDirty()

        Finally
            lstPersonEMail.EndUpdate()

        End Try

        TabControlVCard.DeselectTab(_Resources(ResourceIndex.Private))
        TabControlVCard.SelectTab(_Resources(ResourceIndex.Private))

        Try
            lstPrivateEMail.BeginUpdate()

            For Each Item As ExtendedListItem_Value In items
                lstPrivateEMail.SelectedIndices.Add(lstPrivateEMail.Add(Item))
            Next

            lstPrivateEMail.Dirty = True

        Finally
            lstPrivateEMail.EndUpdate()

        End Try

        lstPrivateEMail.Focus()
    End Sub

    ''' <summary>
    ''' Moves the selected e-mail addresses of the person page to the work list.
    ''' </summary>
    Private Sub btnPersonEMailToWork_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPersonEMailToWork.Click
        If lstPersonEMail.SelectedIndices.Count = 0 Then
            Return
        End If
        Dim items(lstPersonEMail.SelectedIndices.Count - 1) As ExtendedListItem_Value
        lstPersonEMail.SelectedItems.CopyTo(items, 0)

        Try
            lstPersonEMail.BeginUpdate()

            For Each item As ExtendedListItem_Value In items
                lstPersonEMail.Remove(item)
            Next

            Call MarkDirty()

        Finally
            lstPersonEMail.EndUpdate()

        End Try

        TabControlVCard.DeselectTab(_Resources(ResourceIndex.Work))
        TabControlVCard.SelectTab(_Resources(ResourceIndex.Work))

        Try
            lstWorkEMail.BeginUpdate()

            For Each Item As ExtendedListItem_Value In items
                lstWorkEMail.SelectedIndices.Add(lstWorkEMail.Add(Item))
            Next

            lstWorkEMail.Dirty = True

        Finally
            lstWorkEMail.EndUpdate()

        End Try

        lstWorkEMail.Focus()
    End Sub

    ''' <summary>
    ''' Moves the selected work e-mail addresses to the person page list and selects the person tab.
    ''' </summary>
    Private Sub btnWorkEMailMoveToPerson_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWorkEMailMoveToPerson.Click
        If lstWorkEMail.SelectedIndices.Count = 0 Then
            Return
        End If
        Dim items(lstWorkEMail.SelectedIndices.Count - 1) As ExtendedListItem_Value
        lstWorkEMail.SelectedItems.CopyTo(items, 0)

        Try
            lstWorkEMail.BeginUpdate()

            For Each item As ExtendedListItem_Value In items
                lstWorkEMail.Remove(item)
            Next

            Call MarkDirty()

        Finally
            lstWorkEMail.EndUpdate()

        End Try

        TabControlVCard.DeselectTab(_Resources(ResourceIndex.Person))
        TabControlVCard.SelectTab(_Resources(ResourceIndex.Person))

        Try
            lstPersonEMail.BeginUpdate()

            For Each Item As ExtendedListItem_Value In items
                lstPersonEMail.SelectedIndices.Add(lstPersonEMail.Add(Item))
            Next

            lstPersonEMail.Dirty = True

        Finally
            lstPersonEMail.EndUpdate()

        End Try

        lstPersonEMail.Focus()
    End Sub

    ''' <summary>
    ''' Moves the selected private e-mail addresses to the person page list.
    ''' </summary>
    Private Sub btnPrivateEMailMoveToPerson_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrivateEMailMoveToPerson.Click
        If lstPrivateEMail.SelectedIndices.Count = 0 Then
            Return
        End If
        Dim items(lstPrivateEMail.SelectedIndices.Count - 1) As ExtendedListItem_Value
        lstPrivateEMail.SelectedItems.CopyTo(items, 0)

        Try
            lstPrivateEMail.BeginUpdate()

            For Each item As ExtendedListItem_Value In items
                lstPrivateEMail.Remove(item)
            Next

            Call MarkDirty()

        Finally
            lstPrivateEMail.EndUpdate()

        End Try

        TabControlVCard.DeselectTab(_Resources(ResourceIndex.Person))
        TabControlVCard.SelectTab(_Resources(ResourceIndex.Person))

        Try
            lstPersonEMail.BeginUpdate()

            For Each Item As ExtendedListItem_Value In items
                lstPersonEMail.SelectedIndices.Add(lstPersonEMail.Add(Item))
            Next

            lstPersonEMail.Dirty = True

        Finally
            lstPersonEMail.EndUpdate()

        End Try

        lstPersonEMail.Focus()
    End Sub

#End Region

#End Region

#Region "Initialisierung"

    ''' <summary>
    ''' Captures the current display settings as defaults; without this call the fallbacks below
    ''' stay at False, the Boolean default.
    ''' </summary>
    Public Sub InitDefaults() Implements Initable.InitDefaults
        Me._InitHotTracking = HotTracking
        Me._InitToggleFullRowClick = ToggleFullRowClick
    End Sub

    Public Sub LoadProperties(ini As INI.Section) Implements Initable.LoadProperties
        ' KeyExt is given the captured default as its fallback value for a key that holds no
        ' setting.
        Me.ToggleFullRowClick = ini.KeyExt(Me.Name & KEY_APPEND_TOGGLEFULLROWCLICK, Me._InitToggleFullRowClick)
        Me.HotTracking = ini.KeyExt(Me.Name & KEY_APPEND_HOTTRACKING, Me._InitHotTracking)
    End Sub

    ''' <summary>
    ''' Hides the writable control Name behind a read-only one; the INI keys are built from it, so
    ''' renaming the control changes where settings are stored.
    ''' </summary>
    Public Shadows ReadOnly Property Name() As String
        Get
            Return MyBase.Name
        End Get
    End Property

    ''' <summary>
    ''' Restores the values captured by InitDefaults, not the values last loaded from the INI
    ''' section.
    ''' </summary>
    Public Sub ResetProperties() Implements Initable.ResetProperties
        Me.HotTracking = _InitHotTracking
        Me.ToggleFullRowClick = _InitToggleFullRowClick
    End Sub

    ''' <summary>
    ''' Writes both settings under the same keys that LoadProperties reads, so a save followed by a
    ''' load gives the same values.
    ''' </summary>
    Public Sub SaveProperties(ini As INI.Section) Implements Initable.SaveProperties
        ini.Key(Me.Name & KEY_APPEND_TOGGLEFULLROWCLICK) = Me.ToggleFullRowClick
        ini.Key(Me.Name & KEY_APPEND_HOTTRACKING) = Me.HotTracking
    End Sub

    ''' <summary>
    ''' Returns the runtime type, so a derived control reports its own type.
    ''' </summary>
    Public ReadOnly Property SourceType() As Type Implements Initable.SourceType
        Get
            Return Me.[GetType]()
        End Get
    End Property

    Public Property DoInit() As Boolean Implements Initable.DoInit
        Get
            Return Me._DoInit
        End Get
        Set(value As Boolean)
            Me._DoInit = value
        End Set
    End Property

#End Region

#Region "Formatierung"

    ''' <summary>
    ''' State of one group of grid rows: its name, its header row, visibility and load flags, and
    ''' its colors.
    ''' </summary>
    Private Class GridGroup
        Public Name As [String]
        Public Header As DataGridViewRow

        Public IsVisible As Boolean = False
        Public IsLoaded As Boolean = False
        Public IsExisting As Boolean = False
        Public ForeColor As Color = Color.Black
        Public BackColor As Color = Color.White

        ''' <summary>
        ''' Resets the header and the loaded and existing flags, while Name, IsVisible and both
        ''' colors keep their values.
        ''' </summary>
        Public Sub Clear(Optional v As Boolean = True)
            Me.Header = Nothing
            Me.IsLoaded = False
            Me.IsExisting = False
        End Sub

    End Class

#End Region

    ''' <summary>
    ''' Holds a name used to find the matching GridGroup.
    ''' </summary>
    Private Class TabReference
        Public Property Name As String = ""

        Public Sub New()
            Name = ""
        End Sub

        Public Sub New(value As String)
            Name = value
        End Sub

        ''' <summary>
        ''' Ordinal comparison that ignores case, so "Work" matches a group named "WORK"; a group
        ''' whose Name is Nothing gives False, but the group passed in must not be Nothing.
        ''' </summary>
        Public Function Found(value As GridGroup) As Boolean
            Return Name.Equals(value.Name, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' List entry for a plain text value such as an e-mail address; Bold and Image are carried for
    ''' the list's display.
    ''' </summary>
    Private Class ExtendedListItem_Value
        Implements ListBasics.ExtendedListItem
        Public Property Value As String = "" Implements ListBasics.ExtendedListItem.Value
        Public Property Bold As Boolean = False Implements ListBasics.ExtendedListItem.Bold
        Public Property Image As Image = Nothing Implements ListBasics.ExtendedListItem.Image

        Public Sub New()
            Value = ""
            Bold = False
            Image = Nothing
        End Sub

        ''' <summary>
        ''' MyBase.New is the Object constructor; the fields are then set from the arguments.
        ''' </summary>
        Public Sub New(Value As String, Bold As Boolean)
            MyBase.New()
            Image = Nothing
            Me.Value = Value
            Me.Bold = Bold
        End Sub

        ''' <summary>
        ''' Returns the Value property's backing field, so the list shows the stored text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _Value
        End Function

    End Class

    ''' <summary>
    ''' List entry for a phone number that carries its type, location and the voice, fax and message
    ''' flags; a new entry defaults to voice only.
    ''' </summary>
    Private Class ExtendedListItem_Telefon
        Implements ListBasics.ExtendedListItem
        Public Property Value As String = "" Implements ListBasics.ExtendedListItem.Value
        Public Property Bold As Boolean = False Implements ListBasics.ExtendedListItem.Bold
        Public Property Image As Image = Nothing Implements ListBasics.ExtendedListItem.Image

        Public Type As Definition.TelefonType = Definition.TelefonType.Standard
        Public Location As Definition.Destination = Definition.Destination.Unknown
        Public CanVoice As Boolean = True
        Public CanFax As Boolean = False
        Public CanMessage As Boolean = False

        Public Sub New()
            Bold = False
            Image = Nothing
        End Sub

        ''' <summary>
        ''' The Message argument sets CanMessage.
        ''' </summary>
        Public Sub New(Value As String, Bold As Boolean, Type As Definition.TelefonType, Location As Definition.Destination,
                       CanVoice As Boolean, CanFax As Boolean, Message As Boolean)
            MyBase.New()
            Image = Nothing
            Me.Value = Value
            Me.Bold = Bold
            Me.Type = Type
            Me.Location = Location
            Me.CanVoice = CanVoice
            Me.CanFax = CanFax
            Me.CanMessage = Message
        End Sub

        ''' <summary>
        ''' Displays only the number text, not the type or location.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _Value
        End Function

    End Class

    ''' <summary>
    ''' Signature of the DataChanged events, which pass the control whose data changed.
    ''' </summary>
    Public Delegate Sub DataChangedEventHandler(sender As Control)

    ''' <summary>
    ''' Values run from 0 in declaration order, from Summery to Note.
    ''' </summary>
    Public Enum Pages As Integer
        Summery
        Person
        [Private]
        WorkBase
        WorkContact
        Note
    End Enum

    ''' <summary>
    ''' Positions into _Resources; the values run from 0 in declaration order (Person 0, Work 1,
    ''' Private 2, Name 3, Phone 4, Fax 5, Cell 6), so the resource strings must be in the same
    ''' order, and inserting a member shifts every later index.
    ''' </summary>
    Public Enum ResourceIndex As Integer
#Region "Haupttitel"
        Person
        Work
        [Private]

#End Region

        Name

#Region "Telefontypen"
        ''' <summary>
        ''' These ten members match the label tests in eToType and eToString.
        ''' </summary>
        Phone
        Fax
        Cell

        Car
        ISDN
        Video
        Pager
        PCS

        BBS
        Modem

        Unknown
#End Region

        Female
        Male

        None
        Other

#Region "Rein Informativ"
        Version
#End Region

#Region "Bild öffnen"

        ''' <summary>
        ''' Texts for the image picker: the tooltip, the dialog title, the failure message and the
        ''' image label.
        ''' </summary>
        ImageToolTip
        TitleImageLoad
        ImageLoadFailed
        Image

#End Region

#Region "Fehlermeldungen"

        ''' <summary>
        ''' Titles and messages for validating input; they come in pairs, each message next to its
        ''' title.
        ''' </summary>
        TitleAddNumber
        NumberTypeMustDefined

        OpenWEB
        TopLevelDomainMissing

        WrongEMailAddressFormat
        TitleCheckEMailAddress

        EntryAlreadyExists
        TitleAddEMailAddress

#End Region
    End Enum

End Class
End Namespace
