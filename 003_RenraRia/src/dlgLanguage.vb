' Builds a sectioned grid that places the German and English reference texts beside one editable
' column of translations for a culture picked from a combo box. Translations for that culture are
' read from a per-culture INI file under the user's documents folder, and the saved values go
' through FillINI and LanguageResourceBase.SaveLocaleToDir. Saving happens when another culture is
' committed and when the form closes. A dirty flag drives those saves, and _InternCellChanging
' keeps programmatic fills from raising it. The form also serves its own localized strings through
' ILocalizationResource, offers clipboard cut, copy, paste and delete on the grid, shows the
' cursor position in the status bar, and hosts a search dialog.
Imports System.Globalization
Imports RenraRia.Dialog.Routinen.Controls.Grid
Imports RenraRia.Dialog.Routinen.Graphics
Imports RenraRia.Localization
Imports RenraRia.MessageBox

Partial Public Class dlgLanguage
    Implements RenraRia.Localization.ILocalizationResource

#Region "  Enumeration  "

    ''' <summary>
    ''' Indexes into _Resources and into the arrays built by GetLocalResources; the member names
    ''' double as the key names looked up in localization INI sections.
    ''' </summary>
    Public Enum ResourceIndex
        MsgSaveLocaleToDirNoSaveable
        AskChangeCulture
        AskCloseWindow
        StateImportGerman
        StateImportEnglish
        StateLoadCulture
        ''' <summary>
        ''' As the last member, Entries is also the array upper bound, so with seven members the
        ''' arrays run 0 To 6 and hold seven strings, Entries' own status format included.
        ''' </summary>
        Entries
    End Enum

#End Region

#Region "  Deklarationen  "

    ''' <summary>
    ''' German and English reference tables read in OnShown; their values fill grid columns 1 and 2,
    ''' while column 0 holds the key and column 3 the user's translation.
    ''' </summary>
    Protected oINI_DE As INI.FileBase
    Protected oINI_EN As INI.FileBase

    ''' <summary>
    ''' Set only by user edits through the Dirty property; CheckDirty and OnFormClosing test it
    ''' before writing column 3 back to disk.
    ''' </summary>
    Protected _Dirty As Boolean = False
    ''' <summary>
    ''' Root of the per-culture translation folders: My Documents, then the assembly name, then
    ''' LANGPATH; ReadINI and the save calls append the culture name.
    ''' </summary>
    Protected _BaseDir As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, My.Application.Info.AssemblyName, LANGPATH)
    Protected _INI As INI.FileBase

    ''' <summary>
    ''' Holds either a culture name such as "de-DE" when an INI section supplied the strings, or the
    ''' "Deutsch"/"English" label returned by GetLocalResources when the built-in table was used.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Defers the position update after row state changes; Start on a running timer does not
    ''' restart it, so a burst of changes yields one CreatePosition call on the next tick.
    ''' </summary>
    Private WithEvents _PosTimer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' True while code, not the user, writes cells, so grdLanguage_CellValueChanged leaves the
    ''' dirty flag untouched.
    ''' </summary>
    Private _InternCellChanging As Boolean = False
    ''' <summary>
    ''' Created lazily by btnSearchClick; WithEvents lets FormClosed reset the toolbar button.
    ''' </summary>
    Private WithEvents _DlgSearch As dlgSearchAndReplace = Nothing

#End Region

#Region "  Methoden (Form)  "

    ''' <summary>
    ''' Fills the culture combo box with every installed specific culture, ordered by display name;
    ''' the CultureInfo objects themselves are the items, so later code casts SelectedItem back to
    ''' CultureInfo.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Dim listCultures As New List(Of CultureInfo)
        listCultures.AddRange(CultureInfo.GetCultures(CultureTypes.InstalledWin32Cultures Or CultureTypes.SpecificCultures)) ' Mono lists no Win32 cultures
        ' Sorted here so the combo box shows names alphabetically without needing its own Sorted
        ' setting.
        listCultures.Sort(AddressOf CultureSort)

        With cmbCulture
            Try
                .BeginUpdate()
                .Items.Clear()
                .Items.AddRange(listCultures.ToArray)
                .DisplayMember = "DisplayName"
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Comparison for List.Sort; compares DisplayName with String.Compare under the current culture
    ''' rules.
    ''' </summary>
    Private Function CultureSort(x As CultureInfo, y As CultureInfo) As Integer
        Return String.Compare(x.DisplayName, y.DisplayName)
    End Function

    ''' <summary>
    ''' Runs after the form is visible so status texts and the wait cursor can be seen while both
    ''' reference files load; then it builds the grid and restores the saved layout and culture.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        Dim iniSec As INI.Section
        Dim iniProps As INI.Section

        GenerateBackgroundImageBarOS(ToolStrip, Color.White)
        GenerateBackgroundImageBarOS(StatusStrip, Color.White)

        MyBase.OnShown(e)
        Refresh()

        ' Init statusbar
        ProgressBar.Visible = False
        ' Busy cursor stays on until the grid is filled; the Finally below turns it off even if
        ' filling throws.
        SetWaitCursor(True)

        ' Read INI
        txtAction.Text = _Resources(ResourceIndex.StateImportGerman) & "..."
        StatusStrip.Update()
        ' German and English are read in turn, each preceded by a status text and a forced
        ' StatusStrip repaint, because the UI thread is blocked during the read.
        oINI_DE = LocalizationBase.LanguageResource.ReadLocaleStrings("de")
        txtAction.Text = _Resources(ResourceIndex.StateImportEnglish) & "..."
        StatusStrip.Update()
        oINI_EN = LocalizationBase.LanguageResource.ReadLocaleStrings("en")

        ' Now add the strings localized
        Try
            grdLanguage.SuspendLayout()
            ' Suppresses dirty tracking while the rows are added.
            _InternCellChanging = True
            For Each iniSecDE As INI.Section In oINI_DE.Sections(VariantType.Array Or VariantType.Object)
                Dim iniKeysDE() As INI.Key
                Dim iniKeysEN() As INI.Key

                ' Entries with no section name are skipped, so keys outside any named section
                ' never reach the grid.
                If String.IsNullOrEmpty(iniSecDE.Name) Then Continue For
                ' English section is looked up by the German section's name; the German file
                ' therefore decides which sections and keys appear.
                iniSec = oINI_EN(iniSecDE.Name, True)

                Dim sec As Section = grdLanguage.Sections.Add(iniSecDE.Name)
                sec.UseVirtualMode = True
                sec.Collapse(True)
                With sec.HeaderRow
                    .ForeColor = Color.White
                    .BackColor = Color.ForestGreen
                    .Text3D = Text3DDirection.UpperLeft
                End With

                iniKeysDE = iniSecDE.Keys
                iniKeysEN = iniSec.Keys
                ' German and English keys are paired by position, not by name, so the English
                ' section must hold at least as many keys in the same order as the German one.
                For Index As Integer = 0 To iniKeysDE.GetUpperBound(0)
                    ' Four columns per row: key name, German text, English text, and an empty user
                    ' cell that ReadINI fills later.
                    sec.Rows.Add(New Object() {iniKeysDE(Index).Name, iniKeysDE(Index).Value, iniKeysEN(Index).Value, ""})
                Next Index
            Next iniSecDE

        Finally
            ' Reset in Finally so a failure during loading cannot leave dirty tracking switched
            ' off.
            _InternCellChanging = False
            grdLanguage.ResumeLayout()
            SetWaitCursor(False)
        End Try

        ' Read in INI for current properties
        _INI = AppFunctions.PropertyFile()
        ' Ensures a section named after the form exists in the property file, so the indexer below
        ' and the save in OnFormClosing find it.
        _INI.SectionAddIfNotExist(Me.Name, True)
        iniProps = _INI(Me.Name, True)
        With iniProps
            ' Init the grid with default parameters
            grdLanguage.InitDefaults()

            ' Now load the settings
            grdLanguage.LoadProperties(iniProps)

            ' Restores the last chosen culture; selecting it in the combo box alone raises no
            ' SelectionChangeCommitted, hence the explicit ReadINI.
            If .KeyExists(gs_INICultureName) Then
                Try
                    ' GetCultureInfo throws for an unknown name, and the empty Catch then simply
                    ' leaves no culture selected.
                    Dim culture As CultureInfo = CultureInfo.GetCultureInfo(CType(.Key(gs_INICultureName), INI.Key).Value)
                    If culture IsNot Nothing Then
                        cmbCulture.SelectedItem = culture
                        ReadINI(culture)
                    End If
                Catch ex As Exception

                End Try

            End If
        End With

    End Sub

    ''' <summary>
    ''' Saves pending translations, asks before closing if saving fails, then stores grid layout and
    ''' culture choice and shuts the search dialog.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        Dim iniProps As INI.Section

        ' Saving needs both unsaved edits and a target culture, which ReadINI stores in
        ' colUser.Tag.
        If _Dirty AndAlso
            (TryCast(colUser.Tag, CultureInfo) IsNot Nothing) Then
            Dim userCulture As CultureInfo
            Dim INIFile As INI.FileBase = Nothing

            ' FillINI creates a new INI object holding only the non-empty user cells.
            FillINI(INIFile)
            userCulture = CType(colUser.Tag, CultureInfo)
            ' The question is asked only when saving fails and Windows or the task manager is not
            ' ending the program; answering No cancels the close.
            If Not LanguageResourceBase.SaveLocaleToDir(_BaseDir, userCulture.Name, INIFile) AndAlso
                Not e.CloseReason = CloseReason.TaskManagerClosing AndAlso
                    Not e.CloseReason = CloseReason.WindowsShutDown AndAlso
                        Message.Show(Me, _Resources(ResourceIndex.MsgSaveLocaleToDirNoSaveable) & Environment.NewLine & _Resources(ResourceIndex.AskCloseWindow), "", eIcon.Question, eButton.YesNo, eButton.None) = eButton.No Then
                Try
                    e.Cancel = True
                Catch ex As Exception
                End Try
            End If
            userCulture = Nothing
        End If

        ' Save to INI
        iniProps = _INI(Me.Name, True)
        With iniProps
            grdLanguage.SaveProperties(iniProps)

            ' With no culture selected the stored key is deleted, so the next OnShown restores
            ' nothing.
            If cmbCulture.SelectedIndex = -1 Then
                ' Delete entry
                .KeyDelete(gs_INICultureName)
            Else
                .Key(gs_INICultureName) = CType(cmbCulture.SelectedItem, CultureInfo).Name
            End If
        End With

        ' The search dialog is hidden, closed and disposed here; errors are ignored so they cannot
        ' stop the form from closing.
        If _DlgSearch IsNot Nothing Then
            _DlgSearch.Hide()
            Try
                _DlgSearch.Close()
                _DlgSearch.Dispose()
            Catch

            End Try
            _DlgSearch = Nothing
        End If

        MyBase.OnFormClosing(e)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

#End Region

#Region "  Ressourcen  "

    ''' <summary>
    ''' Shared hook into the program's localization service, set by _loadLocalizationResources and
    ''' used again by SetCurrentCultureName.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    Private Shared ReadOnly _ResourceClassName As String = "dlgLanguage"

    ''' <summary>
    ''' Returns a new built-in string array for the culture and writes the language label ("Deutsch"
    ''' or "English") into ChangeName; callers may change the array without affecting later calls.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal cultureName As String, ByRef ChangeName As String) As String()

        ' Only the first two letters decide: "de-CH" gives German, while any other name, an empty
        ' one included, falls through to English.
        Select Case Strings.Left(cultureName, 2)
            Case "de"
                ' Sized by the last enum member so every ResourceIndex value has a slot.
                Dim localResources(0 To ResourceIndex.Entries) As String

                localResources(ResourceIndex.MsgSaveLocaleToDirNoSaveable) = "Leider ist der Ort, welche die Texte aufbewahrt, schreibgeschützt."
                localResources(ResourceIndex.AskChangeCulture) = "Die Sprache wurde geändert." & vbCrLf & "Wollen Sie die Änderungen speichern?"
                localResources(ResourceIndex.AskCloseWindow) = "Wollen Sie dieses Fenster jetzt schließen?"
                localResources(ResourceIndex.StateImportGerman) = "Importiere die deutschen Resourcen..."
                localResources(ResourceIndex.StateImportEnglish) = "Importiere die englischen Resourcen..."
                localResources(ResourceIndex.StateLoadCulture) = "Lade Sprache: {0}..."
                localResources(ResourceIndex.Entries) = "Eintrag {0} von {1}, markiert: {2}, Spalte: {3}"
                ChangeName = "Deutsch"
                Return localResources
            Case Else
                Dim localResources(0 To ResourceIndex.Entries) As String

                localResources(ResourceIndex.MsgSaveLocaleToDirNoSaveable) = "Unfortunately, the place, that stores the texts, is write-protected."
                localResources(ResourceIndex.AskChangeCulture) = "The language has been changed." & vbNewLine & "Would you keep these changes?"
                localResources(ResourceIndex.AskCloseWindow) = "Do you want to close the window now?"
                localResources(ResourceIndex.StateImportGerman) = "Import german resources..."
                localResources(ResourceIndex.StateImportEnglish) = "Import english resources..."
                localResources(ResourceIndex.StateLoadCulture) = "Load language: {0}..."
                localResources(ResourceIndex.Entries) = "Entry {0} of {1}, Selected: {2}, Column: {3}"
                ChangeName = "English"
                Return localResources
        End Select
    End Function
    ''' <summary>
    ''' Shared initializers in one file run in textual order, so _ResourceClassName, declared above,
    ''' is already set when this call runs.
    ''' </summary>
    Private Shared _Resources() As String = _loadLocalizationResources()

    ''' <summary>
    ''' Loads the localization string resources.
    ''' </summary>
    ''' <returns>An array of localized resource strings.</returns>
    Private Shared Function _loadLocalizationResources() As String()
        ' Prefers strings from the localization service's section for the application culture;
        ' names missing there keep the built-in text passed as the default array.
        _LocalizationBase = LocalizationBase.LanguageResource

        Dim CultureName As String = My.Application.Culture.Name

        If _LocalizationBase IsNot Nothing Then
            Dim iniResources As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If iniResources IsNot Nothing Then
                _CurrentCultureName = CultureName
                ' Passing Nothing ByRef hands a temporary to ChangeName, so the label is discarded
                ' here and _CurrentCultureName keeps the real culture name.
                Return LanguageResourceBase.LoadLocalizationFromSection(iniResources, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        ' Fallback when no service or section exists; _CurrentCultureName is passed ByRef and
        ' receives "Deutsch" or "English".
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Returns the source code names of every resource string.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Cultures whose texts are built into GetLocalResources.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"en", "de"}
    End Function

    ''' <summary>
    ''' Reports the stored name if any, otherwise a label derived from the application culture's
    ''' "de" prefix.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        ElseIf My.Application.Culture.Name.StartsWith("de") Then
            Return "Deutsch"
        End If

        Return "English"
    End Function

    ''' <summary>
    ''' Names come from the enum and Values line up with them by index; the result is always True.
    ''' </summary>
    Private Function GetCultureData(cultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' Hands out a copy so the caller cannot change the live _Resources array.
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in texts for cultureName and overrides each entry whose name parses as
    ''' a ResourceIndex; Values must be at least as long as Names.
    ''' </summary>
    Private Function SetCultureData(cultureName As String, Names() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim resourceValues() As String = GetLocalResources(cultureName, Nothing)
        Dim rIndex As ResourceIndex
        Dim ResourceNames() As String = [Enum].GetNames(GetType(ResourceIndex))

        For Index As Integer = 0 To Names.GetUpperBound(0)
            ' Names that do not parse are skipped, so their built-in defaults remain.
            If [Enum].TryParse(Names(Index), rIndex) Then resourceValues(rIndex) = Values(Index)
        Next Index
        _CurrentCultureName = cultureName
        _Resources = resourceValues
        Return True
    End Function

    ''' <summary>
    ''' Switches the live strings to another culture, trying the service section first, as
    ''' _loadLocalizationResources does.
    ''' </summary>
    Private Sub SetCurrentCultureName(cultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim iniResources As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If iniResources IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(iniResources, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(cultureName, Nothing))
                _CurrentCultureName = cultureName
                Exit Sub
            End If
        End If
        ' In this branch _CurrentCultureName is overwritten with the "Deutsch"/"English" label by
        ' ByRef.
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

#End Region

#Region "  Methoden  "

    ''' <summary>
    ''' The setter assigns only on change and raises no event.
    ''' </summary>
    Public Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
        Set(value As Boolean)
            If _Dirty <> value Then
                _Dirty = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Runs when the user commits a new culture: pending edits for the previous culture
    ''' (colUser.Tag) are saved first, then the new culture is loaded.
    ''' </summary>
    Private Sub CheckDirty(sender As Object, e As EventArgs) Handles cmbCulture.SelectionChangeCommitted
        Dim culture As CultureInfo

        If _Dirty AndAlso
            (TryCast(colUser.Tag, CultureInfo) IsNot Nothing) Then
            Dim INIFile As INI.FileBase = Nothing

            FillINI(INIFile)
            ' If saving fails the user chooses; Yes continues and ReadINI below overwrites the
            ' unsaved edits.
            If Not LanguageResourceBase.SaveLocaleToDir(_BaseDir, CType(colUser.Tag, CultureInfo).Name, INIFile) Then
                If Message.Show(Me,
                                _Resources(ResourceIndex.MsgSaveLocaleToDirNoSaveable) & Environment.NewLine & _Resources(ResourceIndex.AskChangeCulture),
                                "",
                                eIcon.Question,
                                eButton.YesNo,
                                eButton.None) = eButton.No Then

                    Try
                        ' No restores the previous culture in the combo box and leaves the grid
                        ' and dirty flag untouched.
                        cmbCulture.SelectedItem = CType(colUser.Tag, CultureInfo)
                        Exit Sub
                    Catch ex As Exception
                    End Try

                End If
            End If
        End If
        ' Cleared before loading, since ReadINI replaces the whole user column.
        _Dirty = False
        If Not cmbCulture.SelectedIndex = -1 Then
            culture = CType(cmbCulture.SelectedItem, CultureInfo)
            ReadINI(culture)
        End If
    End Sub

    ''' <summary>
    ''' Replaces INI with a new object holding one section per grid section that has any non-empty
    ''' user cell, and one key per non-empty cell; a section whose three rows have text only in row
    ''' 2 yields a single key.
    ''' </summary>
    Public Sub FillINI(ByRef INI As INI.FileBase)
        Dim iniSec As INI.Section

        INI = New INI.FileBase()
        For Each pSection As Section In grdLanguage.Sections
            Dim containEntries As Boolean = False
            ' First pass only checks for content, so sections without translations are never
            ' added.
            For Index2 As Integer = 0 To pSection.Rows.Count - 1
                If Not String.IsNullOrEmpty(CStr(pSection.Rows(Index2).Cells(3).Value)) Then
                    containEntries = True
                    Exit For
                End If
            Next Index2

            If containEntries Then
                INI.SectionAddIfNotExist(pSection.Name, True)
                iniSec = INI(pSection.Name, True)
                For Index2 As Integer = 0 To pSection.Rows.Count - 1
                    ' Only add new entries. We definitely won't change the original file.
                    With pSection.Rows(Index2)
                        If Not String.IsNullOrEmpty(CStr(.Cells(3).Value)) Then iniSec.KeyAdd(CStr(.Cells(0).Value), CStr(.Cells(3).Value))
                    End With
                Next Index2
            End If
        Next pSection
    End Sub

    ''' <summary>
    ''' Total of data rows over all sections; serves as the progress bar maximum.
    ''' </summary>
    Public Function CalcRows() As Integer
        Dim c As Integer = 0

        For Index As Integer = 0 To grdLanguage.Sections.Count - 1
            c += grdLanguage.Sections(Index).Rows.Count
        Next Index
        Return c
    End Function

    ''' <summary>
    ''' Loads the user column for culture from its INI file and marks the culture as the save target
    ''' for CheckDirty and OnFormClosing.
    ''' </summary>
    Public Sub ReadINI(culture As CultureInfo)
        ' Read in INI
        txtAction.Text = String.Format(_Resources(ResourceIndex.StateLoadCulture), culture.DisplayName)
        StatusStrip.Update()

        Dim INIpath As String

        ' Read in language file
        INIpath = IO.Path.Combine(_BaseDir, culture.Name, My.Application.Info.ProductName & ".ini")

        ' Save language for later save
        colUser.Tag = culture

        ' ProgressBar on, set maximum
        ProgressBar.Value = 0
        ProgressBar.Visible = True
        ProgressBar.Step = 1
        ProgressBar.Minimum = 0
        ' One step per row, matching the single PerformStep call per row in each branch below.
        ProgressBar.Maximum = CalcRows()
        ProgressBar.Style = ProgressBarStyle.Blocks
        Try
            _InternCellChanging = True
            ' Now write it to the column and also highlight translated fields
            colUser.HeaderText = culture.DisplayName
            ' Every row is visited either way, so rows absent from the file are cleared rather
            ' than keeping the previous culture's text.
            If System.IO.File.Exists(INIpath) Then
                Dim iniFile As New INI.FileBase(INIpath)
                Dim Section As INI.Section
                For Index As Integer = 0 To grdLanguage.Sections.Count - 1
                    With grdLanguage.Sections(Index)
                        ' A missing section clears all of its rows.
                        Section = iniFile(.Name, True)
                        If Section Is Nothing Then
                            For Index2 As Integer = 0 To .Rows.Count - 1
                                ProgressBar.PerformStep()
                                StatusStrip.Update()
                                .Rows(Index2).Cells(3).Value = Nothing
                            Next Index2
                        Else
                            For Index2 As Integer = 0 To .Rows.Count - 1
                                With .Rows(Index2)
                                    ProgressBar.PerformStep()
                                    StatusStrip.Update()
                                    ' Value is looked up by the key name in column 0.
                                    .Cells(3).Value = Section.KeyExt(CStr(.Cells(0).Value))
                                End With
                            Next Index2
                        End If
                    End With
                Next Index
            Else
                ' No file: the column is emptied, giving a blank translation sheet for the
                ' culture.
                For Index As Integer = 0 To grdLanguage.Sections.Count - 1
                    With grdLanguage.Sections(Index)
                        For Index2 As Integer = 0 To .Rows.Count - 1
                            ProgressBar.PerformStep()
                            StatusStrip.Update()
                            .Rows(Index2).Cells(3).Value = Nothing
                        Next Index2
                    End With
                Next Index
            End If
        Finally
            _InternCellChanging = False
            ProgressBar.Visible = False
        End Try
        txtAction.Text = vbNullString
        StatusStrip.Update()
    End Sub

    Private Sub grdLanguage_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdLanguage.CellEnter
        CreatePosition()
    End Sub

    Private Sub grdLanguage_CellStateChanged(sender As Object, e As DataGridViewCellStateChangedEventArgs) Handles grdLanguage.CellStateChanged
        CreatePosition()
    End Sub

    ''' <summary>
    ''' Row state changes arrive in bursts while a selection is dragged, so the update goes through
    ''' the timer instead of running for each one.
    ''' </summary>
    Private Sub grdLanguage_RowStateChanged(sender As Object, e As DataGridViewRowStateChangedEventArgs) Handles grdLanguage.RowStateChanged
        _PosTimer.Start()
    End Sub

    ''' <summary>
    ''' Stopped first so each Start yields a single tick.
    ''' </summary>
    Private Sub tickPos(sender As Object, e As EventArgs) Handles _PosTimer.Tick
        _PosTimer.Stop()
        CreatePosition()
    End Sub

    ''' <summary>
    ''' Writes the status text: section number and row count for a section header row, otherwise
    ''' section, row, number of selected rows and column, all counted from one.
    ''' </summary>
    Public Sub CreatePosition()
        Dim Section As Section
        Dim Cell As DataGridViewCell = grdLanguage.CurrentCell

        If Cell Is Nothing Then Exit Sub

        Dim Row As DataGridViewRow = Cell.OwningRow
        Section = grdLanguage.GetSectionOfRow(Row)

        Try
            ' Header rows use a short format; the Entries text passed as a third argument has no
            ' placeholder there and is not shown.
            If TypeOf Row Is SectionRow Then
                With CType(Row, SectionRow)
                    staPosition.Text = String.Format("{0}, R: {1}", grdLanguage.Sections.IndexOf(Section) + 1, Section.Rows.Count, _Resources(ResourceIndex.Entries))
                End With
            Else
                ' Several selected cells may share a row; the dictionary keys count each row once,
                ' so four cells spread over rows 4 and 5 give 2.
                Dim rowsSel As New Dictionary(Of Integer, Integer)

                ' How many rows did we select?
                For Each Cell2 As DataGridViewCell In grdLanguage.SelectedCells
                    If Not rowsSel.ContainsKey(Cell2.RowIndex) Then rowsSel.Add(Cell2.RowIndex, Cell2.RowIndex)
                Next Cell2
                ' Entries supplies the format, such as "Entry {0} of {1}, Selected: {2}, Column:
                ' {3}" in English.
                staPosition.Text = String.Format(_Resources(ResourceIndex.Entries), grdLanguage.Sections.IndexOf(Section) + 1, Section.Rows.IndexOf(Cell.OwningRow) + 1, rowsSel.Count, Cell.ColumnIndex + 1)
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Starten das Kontextmenü, wenn es noch nicht gestartet ist.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub grdLanguage_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles grdLanguage.CellMouseClick
        ' Only the right button opens the menu, and only over the current cell or over a cell of
        ' the current selection.
        If e.Button = MouseButtons.Right Then
            Dim ptClick As Point

            With grdLanguage.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
                ' Cell's display origin plus the click offset inside the cell gives the point in
                ' grid coordinates that the menu needs.
                ptClick = .Location + CType(e.Location, Size)
            End With

            If True = (grdLanguage.CurrentCellAddress.Equals(New Point(e.ColumnIndex, e.RowIndex))) Then
                ' The cell is selected, we can operate it.
                StartContextMenu(grdLanguage.Rows(e.RowIndex).Cells(e.ColumnIndex), ptClick)
            ElseIf True = (grdLanguage.SelectedCells.Count > 0) Then
                ' It might be within a region of selected cells
                For Each sCell As DataGridViewCell In grdLanguage.SelectedCells
                    ' Each selected cell's rectangle is tested against the click point; the first
                    ' hit opens the menu and ends the loop.
                    If (grdLanguage.GetCellDisplayRectangle(sCell.ColumnIndex, sCell.RowIndex, False).Contains(ptClick)) Then
                        StartContextMenu(grdLanguage.Rows(e.RowIndex).Cells(e.ColumnIndex), ptClick)
                        Exit For
                    End If
                Next sCell
            End If
        End If
    End Sub

    Private Sub grdLanguage_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdLanguage.CellValueChanged
        ' Edits made by code while _InternCellChanging is set never mark the form dirty.
        If _InternCellChanging = False Then Dirty = True
    End Sub

    ''' <summary>
    ''' Shortcuts act only outside edit mode, so inside an editor the same keys keep their normal
    ''' text editing meaning.
    ''' </summary>
    Private Sub grdLanguage_KeyDown(sender As Object, e As KeyEventArgs) Handles grdLanguage.KeyDown
        If Not grdLanguage.IsCurrentCellInEditMode Then
            Select Case e.KeyData
                Case Keys.Delete
                    GrdDelete()
                Case Keys.Shift Or Keys.Insert, Keys.Control Or Keys.V
                    GrdPaste()
                Case Keys.Shift Or Keys.Delete, Keys.Control Or Keys.X
                    GrdCut()
                Case Keys.Apps
                    StartContextMenu(grdLanguage.CurrentCell)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Gets the center of the rectangle given.
    ''' </summary>
    ''' <param name="Rectangle">The rectangle the center should calculated.</param>
    ''' <returns>A point that is the origin of the rectangle moved half the distance of both sides.</returns>
    Public Function GetRectangleCenter(Rectangle As Rectangle) As Point
        ' Halving by right shift: Rectangle(10, 20, 50, 31) gives (10 + 25, 20 + 15) = (35, 35).
        Return New Point(Rectangle.X + (Rectangle.Width >> 1), Rectangle.Y + (Rectangle.Height >> 1))
    End Function

    ''' <summary>
    ''' Starts the contextmenu from the object excluding the columns, that are readonly.
    ''' </summary>
    ''' <param name="Cell">A cell where we want to open the contextmenu from.</param>
    ''' <param name="MenuLocation">The locaton we want the menu started with.</param>
    ''' <remarks></remarks>
    Public Sub StartContextMenu(Cell As DataGridViewCell, Optional MenuLocation As Point = Nothing)
        If Cell Is Nothing Then Exit Sub

        contStripGrid.Close()
        ctsmCopy.Enabled = True
        ctsmCut.Enabled = False
        ctsmDelete.Enabled = False
        ctsmPaste.Enabled = False

        ' Copy is always enabled; Cut and Delete need at least one writable selected cell, and
        ' Paste also needs text on the clipboard.
        For Each elem As DataGridViewCell In grdLanguage.SelectedCells
            If elem.ReadOnly = True Then Continue For

            ctsmDelete.Enabled = True
            ctsmCut.Enabled = True
            If System.Windows.Forms.Clipboard.ContainsText Then ctsmPaste.Enabled = True
            Exit For
        Next elem

        ' The default Nothing equals Point.Empty, so a keyboard call, or a click at exactly (0,
        ' 0), opens the menu at the cell's center.
        If MenuLocation.IsEmpty Then
            contStripGrid.Show(grdLanguage, GetRectangleCenter(grdLanguage.GetCellDisplayRectangle(Cell.ColumnIndex, Cell.RowIndex, True)))
        Else
            contStripGrid.Show(grdLanguage, MenuLocation)
        End If
    End Sub

#Region "  Grid  "

    ''' <summary>
    ''' Schneidet die markierten Zellen aus.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GrdCut()
        ' GrdDelete skips read-only cells, so those are copied but keep their values.
        GrdCopy()
        GrdDelete()
    End Sub

    ''' <summary>
    ''' Kopiert die markierten Zellen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GrdCopy()
        ' Without a selection only the current cell's value is copied.
        If grdLanguage.SelectedCells.Count = 0 Then
            If grdLanguage.CurrentCell IsNot Nothing Then
                Clipboard.SetText(CStr(grdLanguage.CurrentCell.Value))
            End If
            Exit Sub
        End If

        Dim iStart, iEnd, iLeft, iRight As Integer
        Dim cell As DataGridViewCell

        With grdLanguage.SelectedCells(0)
            iLeft = .ColumnIndex
            iStart = .ColumnIndex
            iRight = .RowIndex
            iEnd = .RowIndex
        End With

        ' Bounding box of the selection: iLeft and iStart become the smallest and largest column,
        ' iRight and iEnd the smallest and largest row; the array below spans that box.
        For Each cell In grdLanguage.SelectedCells
            iLeft = Math.Min(iLeft, cell.ColumnIndex)
            iRight = Math.Min(iRight, cell.RowIndex)
            iStart = Math.Max(iStart, cell.ColumnIndex)
            iEnd = Math.Max(iEnd, cell.RowIndex)
        Next cell

        ' Now we have the area. Create the array!
        Dim strArr(0 To iEnd - iRight, 0 To iStart - iLeft) As String

        ' Header rows and unselected cells inside the box stay Nothing and come out as empty
        ' fields, so cells at (row 3, col 1) and (row 4, col 3) give two lines of three
        ' tab-separated fields.
        For Each cell In grdLanguage.SelectedCells
            ' Only add text to the clipboard, if the current Section is an entry section
            If TypeOf cell.OwningRow Is SectionRow Then Continue For

            Dim iRow, iCol As Integer
            iRow = cell.RowIndex - iRight
            iCol = cell.ColumnIndex - iLeft
            strArr(iRow, iCol) = CStr(cell.Value)
        Next cell

        ' Rows become lines and columns tab-separated fields, the layout GrdPaste and spreadsheets
        ' read back.
        Dim sbCopy As New Text.StringBuilder
        For iRow As Integer = 0 To strArr.GetUpperBound(0)
            sbCopy.Append(strArr(iRow, 0))
            For iCol As Integer = 1 To strArr.GetUpperBound(1)
                sbCopy.Append(ControlChars.Tab)
                sbCopy.Append(strArr(iRow, iCol))
            Next iCol
            sbCopy.AppendLine()
        Next iRow

        ' Removes the final two-character line break; the array always has at least one row, so
        ' the length is at least two.
        Dim copyText As String = sbCopy.ToString(0, sbCopy.Length - 2)
        If copyText.Length > 0 Then
            Clipboard.SetText(copyText)
        Else
            ' Clipboard.SetText rejects an empty string, so an all-empty copy clears the clipboard
            ' instead.
            Clipboard.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Löscht die markierten Zellen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GrdDelete()
        ' Writes an empty string, not Nothing, into every writable selected cell.
        For Each cell As DataGridViewCell In grdLanguage.SelectedCells
            ' Ignore readonly cells
            If cell.ReadOnly Then Continue For
            cell.Value = String.Empty
        Next cell
    End Sub

    ''' <summary>
    ''' Fügt den Inhalt aus dem Clipboard in die markierten Zellen ein.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GrdPaste()
        ' Without a selection the clipboard text goes into the current cell whole.
        If grdLanguage.SelectedCells.Count = 0 Then
            If grdLanguage.CurrentCell IsNot Nothing Then
                grdLanguage.CurrentCell.Value = Clipboard.GetText(TextDataFormat.Text)
            End If
            Exit Sub
        End If

        Dim iStart, iEnd, iColLeft, iRowRight As Integer
        Dim cell As DataGridViewCell

        With grdLanguage.SelectedCells(0)
            iColLeft = .ColumnIndex
            iStart = .ColumnIndex
            iRowRight = .RowIndex
            iEnd = .RowIndex
        End With

        For Each cell In grdLanguage.SelectedCells
            iColLeft = Math.Min(iColLeft, cell.ColumnIndex)
            iRowRight = Math.Min(iRowRight, cell.RowIndex)
            iStart = Math.Max(iStart, cell.ColumnIndex)
            iEnd = Math.Max(iEnd, cell.RowIndex)
        Next cell

        ' Now we have the area. Create the array!
        Dim ClipString As String = Clipboard.GetText(TextDataFormat.UnicodeText)
        ' Lines are split on CR LF only; empty clipboard text gives an empty array, so the
        ' multi-line branch below runs and skips every cell.
        Dim sDataRows1 As String() = If(String.IsNullOrEmpty(ClipString), New String() {}, ClipString.Split({vbCrLf}, StringSplitOptions.None))
        ' One line fills every writable selected cell with its first tab field, so a single value
        ' spreads over the whole selection.
        If sDataRows1.Length = 1 Then
            If String.IsNullOrEmpty(sDataRows1(0)) Then
                ClipString = String.Empty
            Else
                ClipString = sDataRows1(0).Split(ControlChars.Tab)(0)
            End If
            For Each cell In grdLanguage.SelectedCells
                If cell.ReadOnly Then Continue For
                cell.Value = ClipString
            Next cell
        Else
            ' Several lines map onto the selection from its top-left cell: with "a\tb\r\nc\td" and
            ' top-left at row 5, column 2, the cell at row 6, column 3 gets "d".
            For Each cell In grdLanguage.SelectedCells
                ' Ignore readonly cells
                If cell.ReadOnly Then Continue For
                ' Only add text to the clipboard, if the current Section is an entry section
                If TypeOf cell.OwningRow Is SectionRow Then Continue For

                Dim iRow, iCol As Integer
                iRow = cell.RowIndex - iRowRight
                ' Cells beyond the pasted lines, or beyond a line's fields, keep their value; an
                ' empty line, such as one left by a trailing line break, is skipped as well.
                If iRow >= sDataRows1.Length Then Continue For
                iCol = cell.ColumnIndex - iColLeft
                If String.IsNullOrEmpty(sDataRows1(iRow)) Then Continue For
                Dim sDataRows2 As String() = sDataRows1(iRow).Split(ControlChars.Tab)
                If sDataRows2.Length <= iCol Then Continue For
                cell.Value = sDataRows2(iCol)
            Next cell
        End If
    End Sub

#End Region

    Private Sub tsbGridExpand_Click(sender As Object, e As EventArgs) Handles tsbGridExpand.Click
        grdLanguage.ExpandAll(False)
    End Sub

    Private Sub tsbCollapseGrid_Click(sender As Object, e As EventArgs) Handles tsbGridCollapse.Click
        grdLanguage.CollapseAll(False)
    End Sub

    ''' <summary>
    ''' Collapses everything, then expands only sections with at least one non-empty user cell, so
    ''' just translated sections stay open.
    ''' </summary>
    Private Sub tsbExpandFilledSections_click(sender As Object, e As EventArgs) Handles tsbGridExpandFilled.Click
        Try
            ' Do not output anything
            grdLanguage.SuspendLayout()

            ' Collapse all
            grdLanguage.CollapseAll(False)

            ProgressBar.Maximum = CalcRows()
            ProgressBar.Value = 0
            ProgressBar.Visible = True
            For Each Section As Section In grdLanguage.Sections
                txtAction.Text = Section.DisplayText
                StatusStrip.Update()
                If Section.Rows.Count > 0 Then
                    Dim containEntries As Boolean = False

                    For Each r As DataGridViewRow In Section.Rows
                        If Not String.IsNullOrEmpty(CStr(r.Cells(3).Value)) Then
                            containEntries = True
                            Exit For
                        End If
                    Next r
                    If containEntries Then
                        Section.Expand(False)
                    Else
                        Section.Collapse(True)
                    End If

                End If
                ' Advances by the section's row count, so the bar ends at the CalcRows total.
                ProgressBar.Value += Section.Rows.Count
                StatusStrip.Update()
            Next Section
        Finally
            ProgressBar.Visible = False
            txtAction.Text = vbNullString
            StatusStrip.Update()
            grdLanguage.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the button itself; the dialog is recreated if it was disposed, and it is shown with
    ''' this form as owner.
    ''' </summary>
    Private Sub btnSearchClick(sender As Object, e As EventArgs) Handles tsbSearch.Click
        tsbSearch.Checked = tsbSearch.Checked Xor True
        Select Case tsbSearch.Checked
            Case True
                If _DlgSearch Is Nothing OrElse _DlgSearch.IsDisposed Then
                    _DlgSearch = New dlgSearchAndReplace
                    _DlgSearch.Grid = grdLanguage
                End If
                _DlgSearch.Show(Me)
            Case False
                _DlgSearch?.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Also runs when the user closes the dialog directly, keeping the button state in step.
    ''' </summary>
    Private Sub _DlgSearch_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _DlgSearch.FormClosed
        tsbSearch.Checked = False
    End Sub

#End Region

#Region "  Grid methods  "

    Private Sub ctsmDelete_Click(sender As Object, e As EventArgs) Handles ctsmDelete.Click
        GrdDelete()
    End Sub

    Private Sub ctsmCopy_Click(sender As Object, e As EventArgs) Handles ctsmCopy.Click
        GrdCopy()
    End Sub

    Private Sub ctsmPaste_Click(sender As Object, e As EventArgs) Handles ctsmPaste.Click
        GrdPaste()
    End Sub

    Private Sub ctsmCut_Click(sender As Object, e As EventArgs) Handles ctsmCut.Click
        GrdCut()
    End Sub

#End Region

#Region "  Timer  "

    ''' <summary>
    ''' Invoke moves the call to the UI thread when the window handle exists; before that it runs
    ''' directly.
    ''' </summary>
    Public Sub ThreadSaveUseWaitCursor(busy As Boolean)
        If IsHandleCreated Then
            Invoke(New DSetWaitCursor(AddressOf SetWaitCursor), busy)
        Else
            SetWaitCursor(busy)
        End If
    End Sub

    Private Delegate Sub DSetWaitCursor(busy As Boolean)

    ''' <summary>
    ''' Sets the form's wait cursor flag, then sends a message to the form's own window handle using
    ''' the Integer overload declared below.
    ''' </summary>
    Private Sub SetWaitCursor(busy As Boolean)
        UseWaitCursor = busy
        SendMessage(Handle, 32, Handle.ToInt32, 1)
    End Sub

    ''' <summary>
    ''' Two overloads of the same export; VB picks the one whose last argument matches, an Integer
    ''' here or a StringBuilder in the next.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal Hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal Hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As System.Text.StringBuilder) As Integer

#End Region

End Class
