''' <summary>
''' Imports sections into a target INI object, either from another INI file or from the lines of a
''' plain text file, and keeps only the tab page for the requested import type. For INI import, the
''' sections of the import file appear in lstBereiche and the target's sections in lstReplace. The
''' user's buttons turn target entries into pending INIListItem actions, and tpINI_Save applies them
''' to the target only when OK is pressed, in a fixed order. For text import, each non-empty line
''' becomes a value in one new section, with key names built from the template in txtKeyDef by
''' tpText_GetKey. Message texts come from a shared array indexed by ResourceIndex, which is loaded
''' once for the type and can be replaced through the localization interface.
''' </summary>
Public Class dlgImport2INI
    Implements RenraRia.Localization.ILocalizationResource

#Region "Declarations"
    ''' <summary>
    ''' Target INI that every save writes into; it is the caller's object and is changed in place,
    ''' so changes stay even though the dialog only reports OK or Cancel.
    ''' </summary>
    Private _INI As INI.FileBase
    ''' <summary>
    ''' Path of the file to import; both loaders return False without a message when it does not
    ''' exist.
    ''' </summary>
    Private _ImportFileName As String
    Private _Type As Type
    ''' <summary>
    ''' Section names hidden from both lists, compared case-insensitively through FilterExakt; the
    ''' constructor always appends "#" as the last entry.
    ''' </summary>
    Private _NoDisplayedSections() As String
    ''' <summary>
    ''' Holds the SavetoINI constructor argument.
    ''' </summary>
    Private _SaveINI As Boolean = False

    ' tpINI
    Private _tpINI_INI As INI.FileBase

    ' tpText
    Private _tpText_Section As INI.Section
    Private _tpText_Sections() As String
    ''' <summary>
    ''' Template from txtKeyDef split at "%": even positions hold literal text and odd positions
    ''' hold variable names, so "%z:3%_%n:2%" gives {"", "z:3", "_", "n:2", ""}.
    ''' </summary>
    Private _tpText_aKeys() As String
    ''' <summary>
    ''' Added to a zero-based count to give the number for the "n" variable, so the first line is
    ''' numbered 1.
    ''' </summary>
    Private _tpText_iStartIndex As Integer = 1
#End Region

#Region "Subs"

#Region "Konstruktor + Main"

    ''' <summary>
    ''' Chooses which tab page the constructor keeps; All removes no page and loads no file.
    ''' </summary>
    Public Enum Type
        All = 0
        INI = 1
        Text = 2
        CSV = 3
    End Enum

    ''' <summary>
    ''' One pending change in the target list. Because ListBox shows items through ToString, the
    ''' text built here is also what FindStringExact matches against.
    ''' </summary>
    Public Structure INIListItem
        Public Source As String
        Public Destination As String
        ''' <summary>
        ''' File the section comes from; tpINI_Save carries out a Delete only when this is the
        ''' target _INI itself.
        ''' </summary>
        Public Owner As INI.FileBase
        Public Action As eAction

        ''' <summary>
        ''' Deleting "A" shows "(A)" and integrating "B" into "A" shows "B -&gt; A"; Rename and
        ''' SaveTo show only the destination name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case Action
                Case eAction.Delete
                    Return "(" & Destination & ")"
                Case eAction.Integrate
                    Return Source & " -> " & Destination
            End Select
            Return Destination
        End Function

        ''' <summary>
        ''' The numeric values play no part in ordering; tpINI_Save always runs Delete, then Rename,
        ''' then SaveTo, then Integrate.
        ''' </summary>
        Public Enum eAction As Integer
            Integrate = 0
            Delete = 1
            Rename = 2
            SaveTo = 3
        End Enum
    End Structure

    ''' <summary>
    ''' The designer controls must exist before the tab pages are removed, which is why
    ''' InitializeComponent is called first. A failed load closes the form with Cancel before the
    ''' button handlers are attached.
    ''' </summary>
    Public Sub New(ByVal ImportFileName As String, ByVal INI As INI.FileBase, ByVal Type As Type, Optional ByVal NoDisplayedSections As String() = Nothing, Optional ByVal SavetoINI As Boolean = False)
        Call InitializeComponent()

        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()
        _INI = INI
        _ImportFileName = ImportFileName
        _Type = Type

        ' Nothing is turned into an empty array so that the ReDim Preserve below has an array to
        ' grow.
        If NoDisplayedSections Is Nothing Then
            _NoDisplayedSections = New String() {}
        Else
            _NoDisplayedSections = NoDisplayedSections
        End If

        ' ReDim Preserve copies into a new, longer array, so the caller's array is left as it was;
        ' {"A"} becomes {"A", "#"}, and no argument gives {"#"}.
        ReDim Preserve _NoDisplayedSections(_NoDisplayedSections.GetUpperBound(0) + 1)
        _NoDisplayedSections(_NoDisplayedSections.GetUpperBound(0)) = "#"

        _SaveINI = SavetoINI

        ' 20.04.2015 hartes Abbrechen ist bei Formularen immer so ein Problem
        ' 20.04.2015 außerdem ist Me.Visible, wenn man mehrere Standardfunktionen (Setting.Show) nacheinander abarbeitet, oftmals schon auf True gesetzt!
        Select Case Type
            ' Only the INI page stays; if the import file cannot be used, the dialog hides and
            ' cancels at once.
            Case Type.INI
                ' Überflüssige Tabs entfernen
                tcImportType.TabPages.Remove(tpText)
                tcImportType.TabPages.Remove(tpCSV)
                If Not tpINI_Loadfile() Then
                    Me.Hide()
                    Abort()
                    Exit Sub
                End If

            ' Only the text page stays; a missing file or one with no non-empty lines cancels the
            ' dialog.
            Case Type.Text
                ' Überflüssige Tabs entfernen
                tcImportType.TabPages.Remove(tpINI)
                tcImportType.TabPages.Remove(tpCSV)
                If Not tpText_Loadfile() Then
                    Me.Hide()
                    Abort()
                    Exit Sub
                End If
            Case Type.CSV
                ' Überflüssige Tabs entfernen
                tcImportType.TabPages.Remove(tpINI)
                tcImportType.TabPages.Remove(tpText)
                If Not tpCSV_Loadfile() Then
                    Me.Hide()
                    Abort()
                    Exit Sub
                End If
            ' No page is removed, nothing is loaded, and the OK button keeps its designer state.
            Case Type.All
        End Select

        ' These two handlers are attached in code rather than with Handles, so they are only wired
        ' once the constructor finishes without aborting.
        AddHandler btnIntegrate.Click, AddressOf btnIntegrate_Click
        AddHandler btnRenINISection.Click, AddressOf btnRenINISection_Click
    End Sub

    ''' <summary>
    ''' Saves according to the selected tab, which is the only remaining page unless the type was
    ''' All, and then closes with OK even if a save step was cancelled part way.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Select Case tcImportType.SelectedTab.Name
            Case tpINI.Name
                tpINI_Save()
            Case tpText.Name
                tpText_Save()
            Case tpCSV.Name
                tpCSV_Save()
        End Select

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Abort()
    End Sub

    ''' <summary>
    ''' Shared by the Cancel button and by the constructor's failed loads; nothing has been written
    ''' to _INI at that point.
    ''' </summary>
    Private Sub Abort()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

#End Region

#End Region

#Region "Functions"

#Region "Localization"

    ''' <summary>
    ''' Localization source that supplies externally stored texts; it is read when the resources are
    ''' loaded or the culture changes.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase

#Region "Enums"

    ''' <summary>
    ''' Each value is a position in _Resources, so the order here must match both arrays in
    ''' GetLocalResources and the numeric indexes used throughout the dialog.
    ''' </summary>
    Public Enum ResourceIndex

        ' MessageBox.Show

        ImportCancelled ' Import wird abgebrochen!

        ErrorByImportfile ' Bei der Definitionsdatei könnten Fehler vorhanden sein.
        NoCodedFiles ' Es können maximal sechs definierte Teils aus dem Text importiert werden.
        ImportFailed ' Vorgang wurde abgebrochen.
        IntegrationFailed ' Fehler beim Integrieren: "{0}" ist kein gültiger Abschnitt in der zu integrierenden INI.

        KeyExists ' Der Schlüssel "{0}" ist in der Zieldatei ebenfalls enthalten.
        OldValue ' Alter Wert:
        NewValue ' Neuer Wert:
        AskValueOverride ' Soll der alte Wert mit dem neuen Wert überschrieben werden?
        SaveUnderDuplicator ' Soll der neu zu speichernde Wert unter einem anderen Bezeichner abgespeichert werden?
        TargetSectionExists ' Die Zieldatei enthält bereits den angegebenen Abschnitt.
        AskApplySectionWithNewSectionName ' Soll der Abschnitt unter einem anderen Namen gespeichert werden?
        EnterNewSectionName ' Neuen Abschnittsname eingeben:
        InvalidSectionName ' Die Abschnittsbezeichnung beinhaltet ungültige Zeichen.
        DoesNotContainInvalidLiterals ' Der Ausdruck darf keine der folgenden Zeichen beinhalten:

        AskOverrideEntry ' Soll der Eintrag mit den neuen Daten überschrieben werden?
        SectionAlreadyExists ' Der Abschnitt existiert bereits.

        NoBackByDeletion ' Das Löschen des Bereichs kann nicht rückgängig gemacht werden. Fortfahren?

        'tpINI
        RenameSection ' Abschnitt umbenennen

        DlgTitleImportDefinitions ' Textdefinitionsinstanzen importieren

        'dlgFilter
        FilterPropertyFiles ' Eigenschaftsdateien (*.ini)|*.ini
        FilterTextFiles ' Textdateien (*.txt)|*.txt
        FilterAllFiles ' Alle Dateien (*.*)|*.*

    End Enum

#End Region

#Region "Resources loading"

    ''' <summary>
    ''' Section name under which this dialog's texts are looked up. It is declared before
    ''' _Resources, so it is already set when that field's initializer runs.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "dlgImport2INI"

    ''' <summary>
    ''' Filled by shared field initialization the first time the type is used, so every instance
    ''' shares one text array.
    ''' </summary>
    Private Shared _Resources As String() = LoadLanguageResources()

    ''' <summary>
    ''' Culture of the texts currently in _Resources; it stays Nothing until a load or
    ''' SetCultureData assigns it.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' Plain array lookup by enum position; an array shorter than ResourceIndex would throw here.
    ''' </summary>
    Public Shared Function ResourceString(ByVal Index As ResourceIndex) As String
        Return _Resources(Index)
    End Function

    ''' <summary>
    ''' Tries the externally stored section for the application culture first and passes the
    ''' built-in texts of that culture as the third argument. If there is no localization source or
    ''' no section, the built-in texts are returned and GetLocalResources records "de-DE" or "en-US"
    ''' as the current culture.
    ''' </summary>
    Private Shared Function LoadLanguageResources() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource

        Dim Section As INI.Section
        Dim CurrentCultureName As String = My.Application.Culture.Name

        If _LocalizationBase IsNot Nothing Then
            Section = _LocalizationBase.LoadResourceDataSection(CurrentCultureName, _ResourceClassName)
            If Section IsNot Nothing Then
                _CurrentCultureName = CurrentCultureName
                ' Nothing is passed for the ByRef culture parameter, so the name that
                ' GetLocalResources picks is discarded here.
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(CurrentCultureName, Nothing))
            End If
        End If

        ' The shared field is passed ByRef, so GetLocalResources writes the chosen culture name
        ' into it.
        Return GetLocalResources(CurrentCultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Only the first two letters count, so "de-AT" and "de-CH" get the German texts and every
    ''' other culture gets English. The chosen name is written to CurrentCultureName. Both arrays
    ''' must stay in ResourceIndex order.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef CurrentCultureName As String) As String()
        Select Case Microsoft.VisualBasic.Strings.Left(CultureName, 2)
            Case "de"
                CurrentCultureName = "de-DE"
                Return New String() _
                {
                "Import abgebrochen!",
                "Bei der Definitionsdatei könnten Fehler vorhanden sein.",
                "Es können maximal sechs definierte Teils aus dem Text importiert werden.",
                "Vorgang wurde abgebrochen.",
                "Fehler beim Integrieren: ""{0}"" ist kein gültiger Abschnitt in der zu integrierenden INI.",
                "Der Schlüssel ""{0}"" ist in der Zieldatei ebenfalls enthalten.",
                "Alter Wert:",
                "Neuer Wert:",
                "Soll der alte Wert mit dem neuen Wert überschrieben werden?",
                "Soll der neu zu speichernde Wert unter einem anderen Bezeichner abgespeichert werden?",
                "Die Zieldatei enthält bereits den angegebenen Abschnitt.",
                "Soll der Abschnitt unter einem anderen Namen gespeichert werden?",
                "Neuen Abschnittsname eingeben:",
                "Die Abschnittsbezeichnung beinhaltet ungültige Zeichen.",
                "Der Ausdruck darf keine der folgenden Zeichen beinhalten:",
                "Soll der Eintrag mit den neuen Daten überschrieben werden?",
                "Der Abschnitt existiert bereits.",
                "Das Löschen des Bereichs kann nicht rückgängig gemacht werden. Fortfahren?",
                "Abschnitt umbenennen",
                "Textdefinitionsinstanzen importieren",
                "Eigenschaftsdateien (*.ini)|*.ini",
                "Textdateien (*.txt)|*.txt",
                "Alle Dateien (*.*)|*.*"
                }
            Case Else
                CurrentCultureName = "en-US"
                Return New String() _
                {
                "Import cancelled!",
                "There might be errors in the definition file.",
                "May import a maximum of six defined text parts.",
                "Action has been cancelled.",
                "An error occurred while integrating: ""{0}"" is not a valid section in the integrable INI.",
                "The key ""{0}"" is already contained in the target file.",
                "Old value:",
                "New value:",
                "Shall the old value be overridden with the new value?",
                "Shall the new value be saved under another name?",
                "The target file already contains the stated section.",
                "Shall the section be saved under another name?",
                "Enter a new section name:",
                "The section name contains invalid characters.",
                "The expression may not contain any of the following characters:",
                "Shall the entry with the new data be overridden?",
                "The section already exists.",
                "Clearing the range cannot be undone. Continue?",
                "Rename section",
                "Import text definition instances",
                "Property files (*.ini)|*.ini",
                "Text files (*.txt)|*.txt",
                "All files (*.*)|*.*"
                }
        End Select
    End Function

    ''' <summary>
    ''' Returns an array containing the names of all constants defined in the enumeration <see cref="ResourceIndex"/>.
    ''' </summary>
    ''' <returns>Returns an array containing the names of all constants defined in the enumeration <see cref="ResourceIndex"/>.</returns>
    Public Shared Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Cultures that have built-in texts in GetLocalResources.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"de-DE", "en-US"}
    End Function

    ''' <summary>
    ''' Before any culture has been recorded, the answer is derived from the application culture by
    ''' the same "de" prefix rule as GetLocalResources.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If Not _CurrentCultureName Is Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("de") Then Return "de-DE" Else Return "en-US"
    End Function

    ''' <summary>
    ''' Hands out a copy of the shared array, so whatever the caller does to Values does not change
    ''' the texts the dialog shows.
    ''' </summary>
    Private Function GetCultureData(cultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Names = System.Enum.GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = DirectCast(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in texts of cultureName and overwrites each entry whose name parses as
    ''' a ResourceIndex member; other names are ignored. For example, Names {"OldValue"} with Values
    ''' {"Previous:"} sets position 6. Values must be at least as long as Names.
    ''' </summary>
    Private Function SetCultureData(cultureName As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim Names1() As String = System.Enum.GetNames(GetType(ResourceIndex))
        Dim Index As ResourceIndex
        Dim Data() As String = GetLocalResources(cultureName, Nothing)
        For i As Integer = 0 To Names.GetUpperBound(0)
            If System.Enum.TryParse(Of ResourceIndex)(Names(i), Index) Then
                Data(Index) = Values(i)
            End If
        Next
        _CurrentCultureName = cultureName
        _Resources = Data
        Return True
    End Function

    ''' <summary>
    ''' Tries the stored section for cultureName, passing the built-in texts of the previous culture
    ''' as the third argument. If no section or no result comes back, the built-in texts for
    ''' cultureName are used and the current culture becomes "de-DE" or "en-US".
    ''' </summary>
    Private Sub SetCurrentCultureName(cultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If Not _LocalizationBase Is Nothing Then
            Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If Not Section Is Nothing Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(_CurrentCultureName, Nothing))
                If Not _Resources Is Nothing Then
                    _CurrentCultureName = cultureName
                    Return
                End If
            End If
        End If
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub
#End Region

#End Region

#Region "Filter"

    ''' <summary>
    ''' Keeps the items whose text equals Filter when Include is True, or differs from it when
    ''' Include is False; for example {"A","B"} with "a", Include False and Text comparison gives
    ''' {"B"}.
    ''' </summary>
    Public Function FilterExakt(ByVal Items() As Object, ByVal Filter As String, Optional ByVal Include As Boolean = True, Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As Object()
        Dim Result As New List(Of Object)
        For i As Integer = 0 To Items.GetUpperBound(0)
            If (StrComp(Items(i).ToString, Filter, Compare) = 0) = Include Then
                Result.Add(Items(i))
            End If
        Next
        Return Result.ToArray
    End Function

    ''' <summary>
    ''' Keeps the items that match none of the filters when Include is False, or any of them when
    ''' Include is True. For example {"Main","#","Data"} with {"main","#"}, Include False and Text
    ''' comparison gives {"Data"}. An empty filter array matches nothing, so Include False keeps
    ''' every item.
    ''' </summary>
    Public Function FilterExakt(ByVal Items() As Object, ByVal Filters() As String, Optional ByVal Include As Boolean = True, Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As Object()
        Dim Result As New List(Of Object)
        Dim Found As Boolean = False
        For i As Integer = 0 To Items.GetUpperBound(0)
            Found = False
            For j As Integer = 0 To Filters.GetUpperBound(0)
                If StrComp(Items(i).ToString, Filters(j), Compare) = 0 Then
                    Found = True
                    Exit For
                End If
            Next
            If Found = Include Then
                Result.Add(Items(i))
            End If
        Next
        Return Result.ToArray
    End Function

    ''' <summary>
    ''' Stops at the first match; an empty array has upper bound -1, so the loop is skipped and the
    ''' result is False.
    ''' </summary>
    Public Function FindExakt(ByVal Items() As Object, ByVal Filter As String, Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As Boolean
        For i As Integer = 0 To Items.GetUpperBound(0)
            If StrComp(Items(i).ToString, Filter, Compare) = 0 Then Return True
        Next
        Return False
    End Function

#End Region

#Region "Einstellungsdialog: Propertyfiles"

    ''' <summary>
    ''' Loads the import file and rejects it on parse errors or on any CodeType other than UnCoded.
    ''' It then fills both lists with section names as plain strings, and a plain string in
    ''' lstReplace means a target section that is left unchanged.
    ''' </summary>
    Private Function tpINI_Loadfile() As Boolean
        If IO.File.Exists(_ImportFileName) Then
            _tpINI_INI = New INI.FileBase(_ImportFileName)

            ' Fehlerüberprüfung
            If _tpINI_INI.Error.Count() > 0 Then
                ' Collects every parse error into one message under the text at position 1.
                Dim Error_ As String = _Resources(1) & vbCrLf
                Dim Errors As ErrorContainer = _tpINI_INI.Error
                For i As Integer = 0 To Errors.Count() - 1
                    Dim err As ErrorSingle = Errors(i)
                    ' Hex gives the number without a prefix, so error number 255 is shown as
                    ' "0xFF".
                    Error_ = Error_ & "0x" & Hex(err.Number) & " - " & err.Description & " (" & err.Creator & ", " & err.Cause.ToString & ")" & vbCrLf
                Next
                ' The import object is dropped so that nothing else in the dialog works on a file
                ' that failed to parse.
                _tpINI_INI = Nothing
                RenraRia.MessageBox.Message.Show(Me, Error_ & vbCrLf & _Resources(0), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Return False
            End If

            Select Case _tpINI_INI.CodeType
                Case INI.CodeType.UnCoded
                Case Else
                    ' Die Datei wird nicht als INI-Datei erkannt und wird nicht verwendet.
                    RenraRia.MessageBox.Message.Show(Me, _Resources(2) & vbCrLf & _Resources(0), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return False
            End Select

            Me.lstBereiche.BeginUpdate()
            ' The section names come back as an object that is cast to String(); hidden names,
            ' including "#", are removed case-insensitively.
            Me.lstBereiche.Items.AddRange(FilterExakt(CType(_tpINI_INI.Sections(VariantType.Array Or VariantType.String), String()), _NoDisplayedSections, False, CompareMethod.Text))
            Me.lstBereiche.EndUpdate()

            Me.lstReplace.BeginUpdate()
            ' The target list starts as plain strings, which tpINI_Save treats as sections to
            ' leave alone.
            Me.lstReplace.Items.AddRange(FilterExakt(CType(_INI.Sections(VariantType.Array Or VariantType.String), String()), _NoDisplayedSections, False, CompareMethod.Text))
            Me.lstReplace.EndUpdate()

            ' OK becomes usable only after the import file has loaded without errors.
            OK_Button.Enabled = True
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Each step consumes its own entries from lstReplace. Deletions come first so that their names
    ''' are free for renames. Renames come before saves and integrations because those can target a
    ''' renamed or newly saved name.
    ''' </summary>
    Private Sub tpINI_Save()
        ' Vorab: Reihenfolge ist WICHTIG!
        Dim nItem As Integer
        Dim nRepeat As Integer
        Dim Repeat As Boolean
        Dim YesToAll As Boolean
        Dim YesToAllLines As Boolean

        ' Unveränderte Abschnitte (reine Strings) entfernen
        ' Bei rückwärtigen Schleifendurchläufen Integers statt Objekten verwenden! Das ist stabiler
        For nItem = lstReplace.Items.Count - 1 To 0 Step -1
            ' Untouched target sections are removed first so that every entry left can be cast to
            ' INIListItem by DirectCast in the loops below; a string there would throw.
            Dim Item As String = TryCast(lstReplace.Items(nItem), String)
            If Not Item Is Nothing Then
                lstReplace.Items.RemoveAt(nItem)
            End If
        Next

        ' 1. Löschungen vornehmen
        For nItem = lstReplace.Items.Count - 1 To 0 Step -1
            ' A Delete whose owner is not the target is only removed from the list and leaves the
            ' file untouched.
            With DirectCast(lstReplace.Items(nItem), INIListItem)
                Select Case .Action
                    Case INIListItem.eAction.Delete
                        If .Owner Is _INI Then
                            _INI.SectionDelete(.Destination)
                        End If
                        lstReplace.Items.RemoveAt(nItem)
                End Select
            End With
        Next

        ' 2. Umbenennen, solange das Ziel noch belegt ist (maximal 10 Durchläufe)
        Repeat = False
        ' A rename waits while its destination is still taken, and each pass may free names for
        ' the others. With B->C and A->B, the first pass renames B to C and the second renames A
        ' to B. After 10 passes, any renames still blocked are left undone.
        Do
            Repeat = False
            For nItem = lstReplace.Items.Count - 1 To 0 Step -1
                With DirectCast(lstReplace.Items(nItem), INIListItem)
                    Select Case .Action
                        Case INIListItem.eAction.Rename
                            If Not _INI.SectionExists(.Destination) Then
                                _INI.SectionRename(.Source, .Destination)
                                lstReplace.Items.RemoveAt(nItem)
                            Else
                                Repeat = True
                            End If
                    End Select
                End With
            Next
            nRepeat += 1
        Loop While Repeat AndAlso nRepeat <> 10

        ' 3. Abschnitte speichern unter
        For nItem = lstReplace.Items.Count - 1 To 0 Step -1
            With DirectCast(lstReplace.Items(nItem), INIListItem)
                Select Case .Action
                    Case INIListItem.eAction.SaveTo
                        If Not _INI.SectionImport(_tpINI_INI.Item(.Source, True), .Destination) Then
                            RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(3), .Source), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        End If
                        lstReplace.Items.RemoveAt(nItem)
                End Select
            End With
        Next

        ' 4. Integrieren
        YesToAll = False
        YesToAllLines = False
        For nItem = 0 To lstReplace.Items.Count - 1
            With DirectCast(lstReplace.Items(nItem), INIListItem)
                Select Case .Action
                    Case INIListItem.eAction.Integrate
                        ' 15.10.2015 Bereichsinhalt kopieren, nicht Key referenzieren!
                        Dim Section1 As INI.Section = _tpINI_INI.Item(.Source, True)
                        Dim Section2 As INI.Section = _INI.Item(.Destination, True)

                        ' If either section is missing, a message is shown and this entry is
                        ' skipped.
                        If Not Section1 Is Nothing AndAlso Not Section2 Is Nothing Then
                            Dim Keys1() As INI.Key = Section1.Keys
                            For iKey As Integer = 0 To Keys1.GetUpperBound(0)
                                ' Leerzeilen
                                If Not String.IsNullOrEmpty(Keys1(iKey).Name) Then
                                    If Section2.KeyExists(CStr(Keys1(iKey))) Then
                                        Dim Key2 As INI.Key = DirectCast(Section2.Key(Keys1(iKey).Name), INI.Key)

                                        ' When the key exists with the same value, nothing is
                                        ' changed.
                                        If Not Key2.Value = Keys1(iKey).Value Then ' Unterschiedliche Werte
                                            Dim AddNewKey As Boolean = False
                                            ' An earlier "All" answer to the overwrite question
                                            ' overwrites without asking, and an earlier "All"
                                            ' answer to the second question stores a numbered copy
                                            ' without asking.
                                            If YesToAll Then
                                                Key2.Value = Keys1(iKey).Value
                                            ElseIf YesToAllLines Then
                                                AddNewKey = True
                                            Else
                                                ' Yes overwrites this value, All overwrites this and
                                                ' every later conflict, and No leads to the second
                                                ' question. Cancel leaves the save, but deletions,
                                                ' renames, saves and keys already merged stay in
                                                ' _INI, and the dialog still closes with OK.
                                                Dim resSQ As RenraRia.MessageBox.eButton = RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(5), Key2.Name) & vbCrLf & vbCrLf &
                                                    _Resources(6) & " " & Key2.Value & vbCrLf & vbCrLf &
                                                    _Resources(7) & " " & Keys1(iKey).Value & vbCrLf & vbCrLf &
                                                    _Resources(8), "", RenraRia.MessageBox.eIcon.Asterisk, RenraRia.MessageBox.eButton.YesNoAllCancel, RenraRia.MessageBox.eButton.No, "")
                                                Select Case resSQ
                                                    Case RenraRia.MessageBox.eButton.Yes
                                                        Key2.Value = Keys1(iKey).Value
                                                    Case RenraRia.MessageBox.eButton.All
                                                        Key2.Value = Keys1(iKey).Value
                                                        YesToAll = True
                                                    Case RenraRia.MessageBox.eButton.No
                                                        ' Asks whether to keep the new value under a
                                                        ' numbered name instead; Yes is the default button,
                                                        ' All applies to later conflicts, and Cancel leaves
                                                        ' the save.
                                                        Dim resMultiLine As RenraRia.MessageBox.eButton = RenraRia.MessageBox.Message.Show(Me, _Resources(9), "", RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoAllCancel, RenraRia.MessageBox.eButton.Yes, "")
                                                        Select Case resMultiLine
                                                            Case RenraRia.MessageBox.eButton.Yes
                                                                AddNewKey = True
                                                            Case RenraRia.MessageBox.eButton.All
                                                                YesToAllLines = True
                                                                AddNewKey = True
                                                            Case RenraRia.MessageBox.eButton.No
                                                            Case RenraRia.MessageBox.eButton.Cancel
                                                                Exit Sub
                                                        End Select
                                                    Case RenraRia.MessageBox.eButton.Cancel
                                                        Exit Sub
                                                End Select
                                            End If

                                            ' n is raised before the first test, so the first
                                            ' candidate is "Name (2)"; if "Name (2)" already
                                            ' exists, the value goes to "Name (3)".
                                            If AddNewKey Then
                                                ' Wert unter einem neuen, gezählten Bezeichner speichern
                                                Dim strNewKey As String = Key2.Name
                                                Dim n As Integer = 1
                                                Do
                                                    n += 1
                                                Loop While Section2.KeyExists(strNewKey & " (" & n.ToString & ")")
                                                Section2.KeyAdd(strNewKey & " (" & n.ToString & ")", Keys1(iKey).Value, Keys1(iKey).Comment)
                                            End If
                                        End If
                                    Else
                                        ' A clone is added so that the target does not share the
                                        ' Key object with the import file.
                                        Section2.KeyAdd(DirectCast(Keys1(iKey).Clone(), INI.Key))
                                    End If
                                End If
                            Next
                        Else
                            RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(4), .Source, .Destination), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        End If
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Moves the selected import section into the target list as a SaveTo entry.
    ''' ListBox.FindStringExact ignores case, so "main" clashes with an existing "Main".
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        If lstBereiche.SelectedIndex > -1 Then
            Dim strItem As String = lstBereiche.SelectedItem.ToString
            Dim nx As Integer = 1

            ' Matching uses the display text, so a Delete shown as "(A)" or an integration shown
            ' as "B -> A" does not block the name "A".
            Do While lstReplace.FindStringExact(strItem) > -1
                ' Yes asks for another name, No or Cancel stops, and any other result keeps the
                ' clashing name.
                Select Case RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(10), strItem) & vbCrLf & _Resources(11), "", RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.None, "")
                    Case RenraRia.MessageBox.eButton.Yes
                        Dim strItemoriginal As String = strItem
                        Dim iIndex As Integer = -1
                        nx = 1
                        Do
                            nx += 1
                            ' Proposes the first free numbered name; with "Main (2)" already
                            ' listed, "Main (3)" is suggested.
                            strItem = strItemoriginal & " (" & CStr(nx) & ")"
                            iIndex = lstReplace.FindStringExact(strItem)
                        Loop Until iIndex = -1
                        Do
                            strItem = InputBox(_Resources(12), "", strItem, -1, -1)
                            ' Abbrechen beendet den Vorgang
                            If String.IsNullOrEmpty(strItem) Then Exit Sub
                            ' An entered name that passes TestSectionName ends the input loop, and
                            ' the outer loop then checks again whether it clashes.
                            If INI.FileBase.TestSectionName(strItem) Then Exit Do
                            RenraRia.MessageBox.Message.Show(Me, _Resources(13) & " " & String.Format(_Resources(14), INI.FileBase.SectionNameInvalidLiterals), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Loop
                    Case RenraRia.MessageBox.eButton.No, RenraRia.MessageBox.eButton.Cancel
                        Exit Sub
                    Case Else
                        Exit Do
                End Select
            Loop

            Dim item As New INIListItem
            With item
                .Action = INIListItem.eAction.SaveTo
                ' Source keeps the import file's own name even when the destination was changed,
                ' because tpINI_Save looks the section up under that name.
                .Source = lstBereiche.SelectedItem.ToString
                .Destination = strItem
                .Owner = _tpINI_INI
            End With
            ' SelectedItem is read above before this removal, because removing the item clears the
            ' selection.
            lstBereiche.Items.RemoveAt(lstBereiche.SelectedIndex)
            lstReplace.Items.Add(item)
        End If
    End Sub

#Region "Action"

    ''' <summary>
    ''' Puts the selected import section in place of a target entry: the selected one, or else the
    ''' one whose display text matches the import name, ignoring case. After confirmation, that
    ''' entry goes through btnDeleteINISection_Click with an index, so no second question is asked.
    ''' On save, the deletion runs before the SaveTo, which lets "A" replace "A".
    ''' </summary>
    Private Sub btnReplace_Click(sender As Object, e As EventArgs) Handles btnReplace.Click
        If lstBereiche.SelectedIndex <> -1 Then
            Dim nx As Integer = lstReplace.SelectedIndex
            If nx = -1 Then
                nx = lstReplace.FindStringExact(lstBereiche.SelectedItem.ToString)
            End If
            If nx > -1 Then
                ' No and Cancel stop; any other result goes on without marking the entry.
                Select Case RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(15), lstReplace.Items(nx).ToString), "", RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.None, "")
                    Case RenraRia.MessageBox.eButton.Yes
                        btnDeleteINISection_Click(nx)
                    Case RenraRia.MessageBox.eButton.No
                        Exit Sub
                    Case RenraRia.MessageBox.eButton.Cancel
                        Exit Sub
                End Select
            End If
            Dim item As New INIListItem
            With item
                .Action = INIListItem.eAction.SaveTo
                .Source = lstBereiche.SelectedItem.ToString
                ' With no matching target entry, the section keeps its own name; otherwise it
                ' takes the destination of the entry now at that index.
                If nx = -1 Then
                    .Destination = .Source
                Else
                    .Destination = DirectCast(lstReplace.Items(nx), INIListItem).Destination
                End If
                .Owner = _tpINI_INI
            End With
            lstReplace.Items.Add(item)
            lstBereiche.Items.RemoveAt(lstBereiche.SelectedIndex)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Throws away every pending action by rebuilding both lists from the two files. Nothing has
    ''' been applied before OK, so the target does not change.
    ''' </summary>
    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        With lstBereiche
            .BeginUpdate()
            .Items.Clear()
            .Items.AddRange(FilterExakt(CType(_tpINI_INI.Sections(VariantType.Array Or VariantType.String), String()), _NoDisplayedSections, False, CompareMethod.Text))
            .EndUpdate()
        End With
        With lstReplace
            .BeginUpdate()
            .Items.Clear()
            .Items.AddRange(FilterExakt(CType(_INI.Sections(VariantType.Array Or VariantType.String), String()), _NoDisplayedSections, False, CompareMethod.Text))
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Passing -1 makes the overload use the selection and ask for confirmation first.
    ''' </summary>
    Private Sub btnDeleteINISection_Click(sender As Object, e As EventArgs) Handles btnDeleteINISection.Click
        btnDeleteINISection_Click(-1)
    End Sub

    ''' <summary>Marks a section of the target list for deletion (done on OK). Index -1 takes the selected entry and asks first.</summary>
    Private Sub btnDeleteINISection_Click(Index As Integer)
        If Index = -1 Then
            Index = lstReplace.SelectedIndex
            If Index = -1 Then Exit Sub
            If RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.NoBackByDeletion), "", RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.No, "") <> RenraRia.MessageBox.eButton.Yes Then Exit Sub
        End If
        Dim Entry As Object = lstReplace.Items(Index)
        If TypeOf Entry Is String Then
            ' a section of the target file: deleted on OK, shown in brackets till then
            lstReplace.Items(Index) = New INIListItem With {.Action = INIListItem.eAction.Delete, .Source = CStr(Entry), .Destination = CStr(Entry), .Owner = _INI}
        Else
            Dim Item As INIListItem = DirectCast(Entry, INIListItem)
            Select Case Item.Action
                ' An entry already marked for deletion stays as it is.
                Case INIListItem.eAction.Delete
                Case INIListItem.eAction.Rename
                    ' the renamed section goes under its old name
                    lstReplace.Items(Index) = New INIListItem With {.Action = INIListItem.eAction.Delete, .Source = Item.Source, .Destination = Item.Source, .Owner = _INI}
                Case Else
                    ' a section taken from the import file: back to its list
                    lstReplace.Items.RemoveAt(Index)
                    ' The name is put back only if no entry with that text, ignoring case, is in
                    ' the import list.
                    If lstBereiche.FindStringExact(Item.Source) = -1 Then lstBereiche.Items.Add(Item.Source)
            End Select
        End If
    End Sub

    ''' <summary>Integrates the section selected in the import list into the section selected in the target list (done on OK).</summary>
    Private Sub btnIntegrate_Click(sender As Object, e As EventArgs)
        ' Both lists need a selection: the import section as the source and the target entry as
        ' the destination.
        If lstBereiche.SelectedIndex = -1 OrElse lstReplace.SelectedIndex = -1 Then Exit Sub
        Dim Target As Object = lstReplace.SelectedItem
        Dim Destination As String
        If TypeOf Target Is String Then
            Destination = CStr(Target)
        Else
            Dim Item As INIListItem = DirectCast(Target, INIListItem)
            ' only a section the target file keeps can take the keys
            If Item.Action = INIListItem.eAction.Delete OrElse Item.Action = INIListItem.eAction.Integrate Then Exit Sub
            ' A Rename or SaveTo entry gives its new name, so the keys go into the section as it
            ' will be named after the earlier save steps.
            Destination = Item.Destination
        End If
        ' The owner is the import file, because the keys are read from it on save.
        Dim NewItem As New INIListItem With {.Action = INIListItem.eAction.Integrate, .Source = lstBereiche.SelectedItem.ToString, .Destination = Destination, .Owner = _tpINI_INI}
        lstBereiche.Items.RemoveAt(lstBereiche.SelectedIndex)
        lstReplace.Items.Add(NewItem)
    End Sub

    ''' <summary>Renames the section selected in the target list (done on OK); a section taken from the import file is saved under the new name.</summary>
    Private Sub btnRenINISection_Click(sender As Object, e As EventArgs)
        Dim Index As Integer = lstReplace.SelectedIndex
        If Index = -1 Then Exit Sub
        Dim Entry As Object = lstReplace.Items(Index)
        Dim Item As INIListItem
        If TypeOf Entry Is String Then
            ' An untouched section becomes a Rename whose source and destination both start as its
            ' current name.
            Item = New INIListItem With {.Action = INIListItem.eAction.Rename, .Source = CStr(Entry), .Destination = CStr(Entry), .Owner = _INI}
        Else
            ' An existing Rename keeps its original Source and a SaveTo keeps its action, so only
            ' the destination changes.
            Item = DirectCast(Entry, INIListItem)
            If Item.Action = INIListItem.eAction.Delete OrElse Item.Action = INIListItem.eAction.Integrate Then Exit Sub
        End If
        Dim NewName As String = Item.Destination
        Do
            NewName = InputBox(_Resources(ResourceIndex.EnterNewSectionName), _Resources(ResourceIndex.RenameSection), NewName, -1, -1)
            ' InputBox returns an empty string on cancel; that, or an unchanged name, leaves the
            ' entry as it was.
            If String.IsNullOrEmpty(NewName) OrElse NewName = Item.Destination Then Exit Sub
            If Not INI.FileBase.TestSectionName(NewName) Then
                RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.InvalidSectionName) & " " & String.Format(_Resources(ResourceIndex.DoesNotContainInvalidLiterals), INI.FileBase.SectionNameInvalidLiterals), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            ElseIf lstReplace.FindStringExact(NewName) > -1 Then
                RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.SectionAlreadyExists), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Else
                Exit Do
            End If
        Loop
        Item.Destination = NewName
        ' INIListItem is a structure, so the changed copy has to be stored back; the assignment
        ' also refreshes the displayed text.
        lstReplace.Items(Index) = Item
    End Sub

    ''' <summary>
    ''' Space clears the selection in either list, which lets btnReplace fall back to matching by
    ''' name. The key is only swallowed when something was selected.
    ''' </summary>
    Private Sub lst_KeyDown(sender As Object, e As KeyEventArgs) Handles lstReplace.KeyDown, lstBereiche.KeyDown
        Select Case e.KeyData
            Case Keys.Space
                Dim lst As ListBox = DirectCast(sender, ListBox)
                If lst.SelectedIndex > -1 Then ' 16.10.2015 negative Indexe ausschließen!
                    lst.SelectedIndex = -1
                    e.Handled = True
                    e.SuppressKeyPress = True
                End If
                lst = Nothing
        End Select
    End Sub

    Private Sub lst_MouseClick(sender As Object, e As MouseEventArgs) Handles lstReplace.MouseClick, lstBereiche.MouseClick
        Dim lst As ListBox = DirectCast(sender, ListBox)
        ' Clicking the empty area below the items clears the selection.
        If lst.IndexFromPoint(New Point(e.X, e.Y)) = ListBox.NoMatches Then lst.SelectedIndex = -1
        lst = Nothing
    End Sub

#Region "TextImport"

    ''' <summary>
    ''' Resets the text page, reads the file line by line with the system default encoding, skipping
    ''' empty lines, and builds the first preview. It returns True only when at least one line was
    ''' read.
    ''' </summary>
    Private Function tpText_Loadfile() As Boolean
        If My.Computer.FileSystem.FileExists(_ImportFileName) Then
            Dim reader As New IO.StreamReader(_ImportFileName, System.Text.Encoding.Default)

            _tpText_Section = New INI.Section()
            txtBereich.Text = ""

            Dim state As Integer
            ' Red when there is no target, the trimmed name already exists in it, or the name
            ' fails TestSectionName; green otherwise. The same rule is used in
            ' tpText_txtISectionchange.
            If _INI Is Nothing OrElse _INI.SectionExists(txtBereich.Text.Trim) OrElse Not INI.FileBase.TestSectionName(txtBereich.Text) Then
                state = 0
            Else
                state = 1
            End If
            Select Case state
                Case 0
                    txtBereich.BackColor = Color.DarkRed
                Case 1
                    txtBereich.BackColor = Color.Green
            End Select

            ' 01.04.2016 Löschen relevant, sonst bleibt "ungültige Bereichsdaten" übrig!
            txtKeyDef.Text = ""

            Dim line As String
            Do
                line = reader.ReadLine
                If Not line Is Nothing Then
                    ' Only empty lines are skipped here; lines holding only whitespace are listed
                    ' and then dropped on save.
                    If line.Length > 0 Then lstTextImport.Items.Add(line)
                End If
            Loop Until line Is Nothing

            ' Selects the first line if none is selected and shows its key preview.
            tpText_GetValue()

            ' OK needs a key template and a green section name.
            If txtKeyDef.TextLength > 0 AndAlso txtBereich.BackColor = Color.Green Then
                If Not OK_Button.Enabled Then OK_Button.Enabled = True
            Else
                If OK_Button.Enabled Then OK_Button.Enabled = False
            End If

            If lstTextImport.Items.Count > 0 Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Every kept line is trimmed of spaces and tabs and becomes a value whose key comes from the
    ''' template. c counts only the kept lines, so lines "x", "  ", "y" are numbered 1 and 2. Keys
    ''' are built while the section fills, so the "a" and "1" uniqueness checks see the keys added
    ''' before.
    ''' </summary>
    Private Sub tpText_Save()
        _tpText_Section.Name = txtBereich.Text

        Dim c As Integer
        For Each objItem As Object In lstTextImport.Items
            Dim line As String = objItem.ToString.Trim(New Char() {" "c, ControlChars.Tab})
            If String.IsNullOrEmpty(line) Then Continue For
            _tpText_Section.KeyAdd(tpText_GetKey(line, c + _tpText_iStartIndex), line, "")
            c += 1
        Next
        ' The whole section is imported at once under the name from txtBereich; Nothing is passed
        ' as the destination.
        _INI.SectionImport(_tpText_Section, Nothing)
    End Sub

    ''' <summary>
    ''' Splits the current template again and refreshes the preview; other handlers call this to
    ''' pick up a changed template.
    ''' </summary>
    Private Sub tpText_GetValue()
        If lstTextImport.Items.Count = 0 Then Exit Sub
        If lstTextImport.SelectedIndex = -1 Then lstTextImport.SelectedIndex = 0
        _tpText_aKeys = txtKeyDef.Text.Split("%"c)
        txtVorschau.Text = tpText_GetKey(lstTextImport.SelectedItem.ToString, _tpText_iStartIndex + lstTextImport.SelectedIndex) & " = " & lstTextImport.SelectedItem.ToString
    End Sub

    ''' <summary>
    ''' Same rule as in tpText_Loadfile: a non-empty template and a green section name.
    ''' </summary>
    Private Sub tpText_CheckOKButton()
        If txtKeyDef.Text.Length > 0 AndAlso txtBereich.BackColor = Color.Green Then
            If Not OK_Button.Enabled Then OK_Button.Enabled = True
        Else
            If OK_Button.Enabled Then OK_Button.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Builds a key by joining the template's literal parts with the value of each variable part,
    ''' with values computed in template order. Index is only used by the "n" variable.
    ''' </summary>
    Private Function tpText_GetKey(ByVal Line As String, Optional ByVal Index As Integer = 0) As String
        If String.IsNullOrWhiteSpace(Line) Then Return ""

        ' Normalizes the line: "Foo   Bar = 1" becomes "Foo Bar=1", so the word and length
        ' variables below see single spaces.
        Line = Line.Replace(" = ", "=").Trim
        Do While Line.Contains("  ")
            Line = Line.Replace("  ", " ")
        Loop
        If String.IsNullOrWhiteSpace(Line) Then Return ""

        Dim keyparts() As String = Line.Split(" "c)
        If _tpText_aKeys Is Nothing Then _tpText_aKeys = New String() {}
        ' Works on a copy, so the template array keeps its variable names for the next line; an
        ' empty template gives an empty key.
        Dim importvariables(_tpText_aKeys.GetUpperBound(0)) As String
        Array.Copy(_tpText_aKeys, importvariables, importvariables.Length)

        ' Die Variablen stehen zwischen den Prozentzeichen, also an jeder zweiten Stelle
        For i As Integer = 1 To importvariables.GetUpperBound(0) Step 2
            Dim valueparts() As String = importvariables(i).Split(":"c)
            ' The variable name is the text before ":", with case ignored, and the part after ":"
            ' is an optional number.
            Select Case valueparts(0).ToLower
                Case ""
                    ' "%:3%" cuts each word to 3 lower-case letters, so "Hello big World" gives
                    ' "hel big wor". Without a number, the variable text is kept in quotes.
                    If valueparts.Length > 1 AndAlso IsNumeric(valueparts(1)) Then
                        Dim Splitchar As Integer = Math.Abs(CInt(valueparts(1)))
                        Dim keys As New List(Of String)
                        For k As Integer = 0 To keyparts.GetUpperBound(0)
                            If keyparts(k).Length > Splitchar Then
                                keys.Add(keyparts(k).Substring(0, Splitchar).ToLower)
                            Else
                                keys.Add(keyparts(k).ToLower)
                            End If
                        Next
                        importvariables(i) = String.Join(" ", keys.ToArray).Replace("  ", " ")
                    Else
                        importvariables(i) = ControlChars.Quote & importvariables(i) & ControlChars.Quote
                    End If
                ' First N characters of the line, then spaces removed and lower-cased: "Hello
                ' World" with "z:7" gives "hellow", so the key can be shorter than N.
                Case "z"
                    If valueparts.Length > 1 AndAlso IsNumeric(valueparts(1)) Then
                        Dim length As Integer = Math.Abs(CInt(valueparts(1)))
                        Dim key As String = Line.Trim
                        If key.Length > length Then
                            importvariables(i) = key.Substring(0, length).Replace(" ", "").ToLower
                        Else
                            importvariables(i) = key.Replace(" ", "").ToLower
                        End If
                        key = Nothing
                    Else
                        importvariables(i) = ControlChars.Quote & importvariables(i) & ControlChars.Quote
                    End If
                ' Last N characters of the line, spaces removed: "Hello World" with "y:5" gives
                ' "world".
                Case "y"
                    If valueparts.Length > 1 AndAlso IsNumeric(valueparts(1)) Then
                        Dim length As Integer = Math.Abs(CInt(valueparts(1)))
                        Dim key As String = Line.Trim
                        If key.Length > length Then
                            importvariables(i) = key.Substring(key.Length - length, length).Replace(" ", "").ToLower
                        Else
                            importvariables(i) = key.Replace(" ", "").ToLower
                        End If
                        key = Nothing
                    Else
                        importvariables(i) = ControlChars.Quote & importvariables(i) & ControlChars.Quote
                    End If
                ' The line number, zero-padded to N digits: Index 7 with "n:3" gives "007", and
                ' plain "n" gives "7".
                Case "n"
                    If valueparts.Length > 1 AndAlso IsNumeric(valueparts(1)) Then
                        importvariables(i) = CStr(Index).PadLeft(Math.Abs(CInt(valueparts(1))), "0"c)
                    Else
                        importvariables(i) = CStr(Index)
                    End If
                ' Starts empty and, while the joined key already exists in the section, takes 1,
                ' 2, 3 characters from the right of the line with spaces removed. Template
                ' "fruit%a%" gives "fruit" first, and then "fruite" for "Red Apple". Variables
                ' further right still hold their raw template text during this check.
                Case "a"
                    importvariables(i) = ""
                    Dim x As Integer = 0
                    Dim key As String = Line.Replace(" ", "").ToLower
                    ' Von rechts so viele Zeichen übernehmen, bis der Schlüssel eindeutig ist
                    Do While _tpText_Section.KeyExists(String.Join("", importvariables))
                        x += 1
                        ' Once the whole line has been tried and the key still clashes, counting
                        ' takes over at the Numbering label.
                        If x > key.Length Then GoTo Numbering
                        If key.Length > x Then
                            importvariables(i) = key.Substring(key.Length - x, x)
                        Else
                            importvariables(i) = key
                        End If
                    Loop
                ' Starts empty and counts from 2 until the key is new: template "k%1%" gives "k",
                ' then "k2", then "k3". Coming from "a", the part is reset to empty first.
                Case "1"
Numbering:
                    importvariables(i) = ""
                    Dim n As Integer = 1
                    Dim key As String = Line.Replace(" ", "").ToLower
                    ' Durchzählen, bis der Schlüssel eindeutig ist
                    Do While _tpText_Section.KeyExists(String.Join("", importvariables))
                        n += 1
                        importvariables(i) = n.ToString
                    Loop
                ' An unknown variable stays in the key as its name in quotes, so "%q%" gives a
                ' quoted q.
                Case Else
                    importvariables(i) = ControlChars.Quote & importvariables(i) & ControlChars.Quote
            End Select
        Next

        Return String.Join("", importvariables)
    End Function

    ''' <summary>
    ''' Puts the selected variable text in place of the current selection in txtKeyDef, or at the
    ''' caret when nothing is selected.
    ''' </summary>
    Private Sub cmbVariables_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbVariables.SelectedIndexChanged
        If cmbVariables.SelectedIndex > -1 Then
            txtKeyDef.SelectedText = cmbVariables.SelectedItem.ToString
        End If
    End Sub

    ''' <summary>
    ''' Shows the key and value the selected line would get, using its list position for the "n"
    ''' variable.
    ''' </summary>
    Private Sub lstTextImport_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstTextImport.SelectedIndexChanged
        If lstTextImport.SelectedIndex = -1 Then
            txtVorschau.Text = ""
        Else
            txtVorschau.Text = tpText_GetKey(lstTextImport.SelectedItem.ToString, _tpText_iStartIndex + lstTextImport.SelectedIndex) & " = " & lstTextImport.SelectedItem.ToString
        End If
    End Sub

    ''' <summary>
    ''' Every edit only re-checks OK; the preview waits until the field is left or Ctrl+Enter is
    ''' pressed.
    ''' </summary>
    Private Sub tpText_txtHostchange(ByVal sender As Object, ByVal e As EventArgs) Handles txtKeyDef.TextChanged
        tpText_CheckOKButton()
    End Sub

    Private Sub tpText_txtHostLeave(ByVal sender As Object, ByVal e As EventArgs) Handles txtKeyDef.Leave
        tpText_GetValue()
    End Sub

    Private Sub tpText_txtHostKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtKeyDef.KeyDown
        Select Case e.KeyData
            ' Matches Ctrl+Enter exactly; the key press is suppressed so it does not reach the
            ' text box.
            Case Keys.Control Or Keys.Enter
                ' Vorschau aktualisieren
                tpText_GetValue()
                e.Handled = True
                e.SuppressKeyPress = True
        End Select
    End Sub

    ''' <summary>
    ''' Re-colors the section name on every change, so OK follows whether the name is valid and new
    ''' in the target.
    ''' </summary>
    Private Sub tpText_txtISectionchange(ByVal sender As Object, ByVal e As EventArgs) Handles txtBereich.TextChanged
        Dim state As Integer
        If _INI Is Nothing OrElse _INI.SectionExists(txtBereich.Text.Trim) OrElse Not INI.FileBase.TestSectionName(txtBereich.Text) Then
            state = 0
        Else
            state = 1
        End If
        Select Case state
            Case 0
                txtBereich.BackColor = Color.DarkRed
            Case 1
                txtBereich.BackColor = Color.Green
        End Select
        tpText_CheckOKButton()
    End Sub

#End Region

    Private Function tpCSV_Loadfile() As Boolean
        Return False
    End Function

    Private Sub tpCSV_Save()

    End Sub

#End Region

#End Region

End Class
