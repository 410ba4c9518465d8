Imports System.ComponentModel
Imports RenraRia.Core.Extensions
Imports RenraRia.Core.Windows
Imports RenraRia.Data.Address.VCard
Imports RenraRia.Initialization
Imports RenraRia.Localization

Partial Public Class VCardControl
    Inherits UserControl
    Implements Initable, ILocalizationResource

#Region "Localization Support"
    ''' <summary>
    ''' Built-in strings for the two supported cultures, chosen by the first two letters of the
    ''' name. "de-AT" yields the German list and reports "de-DE"; "fr-FR" falls to the English list
    ''' and reports "en-US". Both lists hold 32 entries that the control reads by position, so an
    ''' entry added to one list must go at the same place in the other. Callers that pass Nothing
    ''' for MatchingCultureName discard the reported name.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef MatchingCultureName As String) As String()
        'Beachte die Reihenfolge der Resourcen in der Aufzählung ResourceIndex!
        Select Case Microsoft.VisualBasic.Strings.Left(CultureName, 2)
            Case "de"
                MatchingCultureName = "de-DE"
                Return {
                    "Die Sichtbarkeit von Beschriftungen muss beim ersten Anhalten der Maus aktiviert werden bzw. kann abgeschaltet werden.",
                    "Um ein Anzeigeproblem bei gestreckten Schriftarten zu vermeiden, möge der Benutzer einen der Schriftartenfamilie ""Lucida"" zuzuordnenden Schriftschnitt (empfohlen) per Programms-Startparameter und -Kommandozeile oder in einer kulturabhängigen Ressourcendatei einstellen.",
                    "Nicht möglich im Modus {0}.",
                    "Nicht unterstützt im Modus {0}.",
                    "Nicht möglich mit Mehrfachauswahl.",
                    "Ungültige Mehrfachauswahl.",
                    "E-Mail-Adressen",
                    "Telefondaten",
                    "Dateikodierung ""{0}"" wird nicht unterstützt:" & vbNewLine & "{1}",
                    "Datei kodieren",
                    "Nur absoluter Pfad",
                    "Nur relativer Pfad",
                    "Absoluter und relativer Pfad",
                    "Pfad",
                    "Dateisystem",
                    "Internet",
                    "Intern",
                    "Datei in Datenbank einbetten",
                    "Datei aus Datenbank entfernen",
                    "Einbettung in Datenbank extrahieren",
                    "Datenbankeinbettung ungültig",
                    "Summary",
                    "Detail",
                    "E-Mail klient",
                    "Undefined",
                    "Base64",
                    "Base85",
                    "Base64x",
                    "Use Quoted-Printable",
                    "Quoted-Printable",
                    "",
                    ""
                }
            Case Else
                MatchingCultureName = "en-US"
                Return {
                    "Visibility of labels is enabled when the cursor is paused on a node.",
                    "To prevent a ""value clipped"" issue with outline fonts, either install a ""Lucida"" font (recommended) or launch this program using the appropriate startup parameter or configure such a language file.",
                    "Impossible in mode {0}.",
                    "Not supported in mode {0}.",
                    "Not supported with multiple selection.",
                    "Multiple selection is not valid.",
                    "Email addresses",
                    "Telephone data",
                    "File encoding ""{0}"" is not supported:" & vbNewLine & "{1}",
                    "Encode file",
                    "Only absolute path",
                    "Only relative path",
                    "Absolute and relative path",
                    "Path",
                    "File system",
                    "Internet",
                    "Intern",
                    "Embed file in database",
                    "Remove file from database",
                    "Extract embedded data from database",
                    "Database embedding not valid",
                    "Summary",
                    "Detail",
                    "EMail client",
                    "Undefined",
                    "Base64",
                    "Base85",
                    "Base64x",
                    "Use Quoted-Printable",
                    "Quoted-Printable",
                    "",
                    ""
                }
        End Select
    End Function

#Region "ILocalizationResource Implementierung für statische Member-Funktionen"
    ''' <summary>
    ''' Runs once through the shared _Resources initializer. If the language resource file has a
    ''' section for the current culture and this class, the strings are loaded from it, with the
    ''' enum names as keys and the built-in list passed along. Otherwise the built-in list is used.
    ''' </summary>
    Private Shared Function GetResourceFromClass() As String()
        ' Kept in _LocalizationBase so SetCurrentCultureName can load sections again later.
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim CultureName As String = My.Application.Culture.Name, Data As INI.Section
        If _LocalizationBase IsNot Nothing Then
            Data = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If Data IsNot Nothing Then
                ' On this path the exact culture name is recorded; on the built-in path below, the
                ' matched "de-DE" or "en-US" is recorded through the ByRef argument.
                _CurrentCultureName = CultureName
                Return LanguageResourceBase.LoadLocalizationFromSection(Data, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    Public Shared Function ResourceNames() As String()
        ' The enum names, in declaration order, are the keys under which resource entries are
        ' stored.
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function
#End Region
#End Region

#Region "Besitzereigenschaften"
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        ' Only these two cultures have built-in strings in GetLocalResources.
        Return {"de-DE", "en-US"}
    End Function

    ''' <summary>
    ''' Liefert die Bezeichnung der aktuell ausgewählten Kultur.
    ''' </summary>
    ''' <returns>Die Zeichenfolge, die den Namen der aktuellen Kultur enthält.</returns>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Before any culture has been recorded, it answers with the same two-letter rule as
        ' GetLocalResources but does not store the result.
        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith("de") Then
                Return "de-DE"
            Else
                Return "en-US"
            End If
        Else
            Return _CurrentCultureName
        End If
    End Function

    Private Function GetCultureData(ByVal CultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources IsNot Nothing Then
            ' Returns a copy, so a caller editing Values does not change the shared array. Without
            ' loaded strings, the built-ins for the current culture are returned. The function
            ' always reports success.
            Values = CType(_Resources.Clone(), String())
        Else
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        End If
        Return True
    End Function

    Private Function SetCultureData(ByVal CultureName As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        ' Starts from the built-in list for the target culture and overrides only entries whose
        ' name parses as a ResourceIndex member; other names are skipped. Names and Values are
        ' paired by position, so Values needs at least as many entries as Names. Enum.TryParse
        ' also accepts numeric text, which then selects an entry by number.
        Dim Index As ResourceIndex, Resources() As String = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To Names.GetUpperBound(0)
            If [Enum].TryParse(Of ResourceIndex)(Names(i), Index) Then Resources(Index) = Values(i)
        Next
        _CurrentCultureName = CultureName
        ' Replaces the shared array, so every instance sees the new strings from now on. Texts the
        ' constructor already copied into section headers and combo boxes keep their old values.
        _Resources = Resources
        Return True
    End Function

    ''' <summary>
    ''' Legt die aktuelle Kultur fest und lädt die zugehörigen Ressourcendaten.
    ''' </summary>
    ''' <param name="CultureName">Die aktuelle Kultur.</param>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        ' Follows the same order as GetResourceFromClass: the file section if it is present and
        ' loads, otherwise the built-in list, whose matched name becomes the current culture.
        If _LocalizationBase IsNot Nothing Then
            Dim Data As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName()), Culture As String = Nothing
            If Data IsNot Nothing Then
                ' Culture only receives the matched name and is not used further; on this path the
                ' requested name is stored exactly as given.
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(Data, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Culture))
                ' If loading yields Nothing, execution falls through to the built-in list.
                If _Resources IsNot Nothing Then _CurrentCultureName = CultureName : Exit Sub
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub
#End Region

    <Category("Appearance"), DefaultValue(GetType(ControlMode), "VCard")>
    Public Property Mode() As ControlMode
        Get
            Return _Mode
        End Get
        Set(ByVal value As ControlMode)
            ' Assigning the current mode again does nothing, including no refresh.
            If value <> _Mode Then
                _Mode = value
                Select Case _Mode
                    ' VCard mode enables pages 1 to 5 as whole pages. Controls that XMP mode
                    ' disabled one by one inside pages 1, 3 and 4 are not touched here.
                    Case ControlMode.VCard
                        With TabControlVCard.TabPages
                            .Item(1).Enabled = True
                            .Item(2).Enabled = True
                            .Item(3).Enabled = True
                            .Item(4).Enabled = True
                            .Item(5).Enabled = True
                        End With
                    ' XMP mode disables pages 2 and 5 entirely. In pages 1, 3 and 4 it disables
                    ' single controls, looked up by key in the TableLayoutPanel that is the first
                    ' child of each page. Page 0 is left unchanged.
                    Case ControlMode.XMP
                        With TabControlVCard.TabPages
                            With CType(.Item(1).Controls(0), TableLayoutPanel)
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                            End With
                            .Item(2).Enabled = False
                            With CType(.Item(3).Controls(0), TableLayoutPanel)
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                            End With
                            With CType(.Item(4).Controls(0), TableLayoutPanel)
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                                .Controls("").Enabled = False
                            End With
                            .Item(5).Enabled = False
                        End With
                        TabControlVCard.Refresh()
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue only guides designer serialization and reset; the starting value comes from the
    ''' backing field.
    ''' </summary>
    <DefaultValue(GetType(Integer), "300"), Category("Appearance")>
    Public Property MaxImagePixelSize() As Integer
        Get
            Return _MaxImagePixelSize
        End Get
        Set(ByVal value As Integer)
            _MaxImagePixelSize = value
        End Set
    End Property

    <DefaultValue(GetType(Integer), "75"), Category("Appearance")>
    Public Property JPEGCompressionPercent() As Integer
        Get
            Return _JPEGCompressionPercent
        End Get
        Set(ByVal value As Integer)
            _JPEGCompressionPercent = value
        End Set
    End Property

    Public Sub Flush()
        ' Writes the visible tab's controls back into the document. Other tabs were already
        ' written when the user left them through Deselecting.
        GetTabulator(TabControlVCard.SelectedTab.Name)
    End Sub

    <Browsable(False)>
    Public Property Dirty() As Boolean
        Get
            Return _Dirty
        End Get
        Set(ByVal value As Boolean)
            ' Assigns directly and raises no DataChanged, even when set to True.
            _Dirty = value
        End Set
    End Property

    Private Sub MarkDirty()
        ' Because of this test, any number of edits after the first raises nothing until Dirty is
        ' cleared again.
        If Not _Dirty Then
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End If
    End Sub

    <Browsable(False)>
    Public Property VCard() As RenraRia.Data.Address.VCard.Document
        Get
            ' Reading flushes the visible tab first, so the returned document includes edits still
            ' held in that page's controls.
            Flush()
            Return _VCard
        End Get
        Set(ByVal value As RenraRia.Data.Address.VCard.Document)
            ' Assigning clears Dirty and then fills only the visible tab, with _Intern set; other
            ' tabs are filled when they are selected.
            _Dirty = False
            _VCard = value
            SetTabulator(TabControlVCard.SelectedTab.Name)
        End Set
    End Property

    <Browsable(False)>
    Public Property Contact() As RenraRia.Data.Address.Contact
        Get
            Flush()
            ' Returns the same document object as the VCard property.
            Return _VCard
        End Get
        Set(ByVal value As RenraRia.Data.Address.Contact)
            _Dirty = False
            ' A Document is kept as the same object; any other contact is converted through
            ' Document.FromContact first.
            If TypeOf value Is RenraRia.Data.Address.VCard.Document Then
                _VCard = DirectCast(value, RenraRia.Data.Address.VCard.Document)
            Else
                _VCard = RenraRia.Data.Address.VCard.Document.FromContact(value)
            End If
            SetTabulator(TabControlVCard.SelectedTab.Name)
        End Set
    End Property

    Public Sub RefreshControl()
        ' Refills the visible tab from the current document without flushing it first.
        SetTabulator(TabControlVCard.SelectedTab.Name)
    End Sub

    <DefaultValue(GetType(Pages), "Summery"), Category("Appearance")>
    Public Property TabPage() As Pages
        Get
            ' The tab index maps straight to Pages by number, so the enum order must match the tab
            ' order.
            Return CType(TabControlVCard.SelectedIndex, Pages)
        End Get
        Set(ByVal value As Pages)
            If TabControlVCard.SelectedIndex <> value Then
                ' SelectTab raises Deselecting and Selected, which write the old page back and
                ' fill the new one.
                TabControlVCard.SelectTab(CInt(value))
            End If
        End Set
    End Property

    <Description("Legt fest, ob eine beliebige Stelle zum Anklicken genügt, um die Sichtbarkeit des Bereichs umzuschalten."), DefaultValue(GetType(Boolean), "False"), Category("Behavior")>
    Public Overridable Property ToggleFullRowClick() As Boolean
        Get
            ' Pure pass-through to the summary grid; the control stores nothing itself.
            Return dgvSummary.ToggleFullRowClick
        End Get
        Set(ByVal value As Boolean)
            dgvSummary.ToggleFullRowClick = value
        End Set
    End Property

    <Description("Zeigt an, ob Knoten ein Feedback geben, wenn die Maus über sie bewegt wird."), DefaultValue(GetType(Boolean), "True"), Category("Behavior")>
    Public Overridable Property HotTracking() As Boolean
        Get
            Return dgvSummary.HotTracking
        End Get
        Set(ByVal value As Boolean)
            dgvSummary.HotTracking = value
        End Set
    End Property

    Private Sub TabControlVCard_Deselecting(ByVal sender As Object, ByVal e As TabControlCancelEventArgs) Handles TabControlVCard.Deselecting
        ' Leaving a page writes it back through GetTabulator; the Selected handler below then
        ' fills the arriving page.
        GetTabulator(e.TabPage.Name)
    End Sub

    Private Sub TabControlVCard_Selected(ByVal sender As Object, ByVal e As TabControlEventArgs) Handles TabControlVCard.Selected
        SetTabulator(e.TabPage.Name)
    End Sub

    Public Sub SetTabulator(ByVal TabName As String)
        Try
            ' _Intern stays True for the whole fill and is reset in Finally even if filling
            ' throws; a name matching no page does nothing.
            _Intern = True
            Select Case TabName
                Case tpSummery.Name
                    ShowSummaries()
                Case tpPerson.Name
                    ShowPerson()
                Case tpPrivate.Name
                    ShowAddress()
                Case tpWorkBase.Name
                    CopyCompanyForV0XControls()
                Case tpWorkContact.Name
                    CopyCompanyForV2XControls()
                Case tpNote.Name
                    CopyNoteForV0XControls()
            End Select
        Finally
            _Intern = False
        End Try
    End Sub

    Public Sub GetTabulator(ByVal TabName As String)
        ' Runs without _Intern and has no case for the summary page, so leaving that page writes
        ' nothing back.
        Select Case TabName
            Case tpPerson.Name
                CopyPersonForV0XControls()
            Case tpPrivate.Name
                SyncTabPrivateAddress()
            Case tpWorkBase.Name
                SyncTabBusinessAddress()
            Case tpWorkContact.Name
                SyncTabBusinessContact()
            Case tpNote.Name
                SyncTabNote()
        End Select
    End Sub

End Class
