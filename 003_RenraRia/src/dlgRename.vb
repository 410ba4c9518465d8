' Provides a dialog for renaming a list of files. The dialog builds each new name from a command
' string, which the user types or assembles from combo boxes, and renames the files when OK is
' clicked. The constructor reads the last command string, the start number and the named favorites
' from an INI file, and OnFormClosing writes them back. Edits to the command string, start number
' or source text restart a timer. The timer tick, and some handlers directly, call
' GenerateFileNames, which asks the FileNameFormat object for each row's name and colours the row
' by its error and warning state. OK is refused while a regeneration is pending or errors exist;
' otherwise RenameFiles moves the files through temporary names and raises RenamedFiles. Picture
' details for the selected row come either straight from the file or asynchronously from a
' thumbnail manager, matched by the _GUID timestamp.
Imports System.IO
Imports Microsoft.Win32
Imports RenraRia.MessageBox

Partial Public Class dlgRename
    Implements RenraRia.Localization.ILocalizationResource

#Region "Private Shared"
    ''' <summary>
    ''' Shared localization source, fetched once in LoadResources. When it is Nothing, only the
    ''' built-in texts of GetLocalResources are used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    ''' <summary>
    ''' Culture of the texts currently held in _Resources. While it is Nothing,
    ''' GetCurrentCultureName falls back to the application culture.
    ''' </summary>
    Private Shared _CurrentCultureName As String
#End Region

#Region "Private"
    ''' <summary>
    ''' INI file opened in the constructor. OnFormClosing saves it and sets it to Nothing, so no
    ''' handler may use it after closing.
    ''' </summary>
    Private _INI As INI.FileBase
    ''' <summary>
    ''' Section holding the last command string and the counter start value. The constructor creates
    ''' it if it is missing.
    ''' </summary>
    Private _SecDialog As INI.Section
    ''' <summary>
    ''' Section whose keys are the favorites: the key name is what the list shows and the key value
    ''' is a command string.
    ''' </summary>
    Private _SecFavorite As INI.Section
    ''' <summary>
    ''' Optional thumbnail manager. When it is Nothing, SelectionChanged reads picture data from the
    ''' file itself; otherwise the data arrives through PictureInfoReady and PictureInfoError.
    ''' </summary>
    Private WithEvents _Manager As Thumbnail.Manager
    ''' <summary>
    ''' Name generator fed with the command string, the start number and the source text. Its Errors
    ''' and Warnings counts steer the OK button, the status line and the Ctrl+Up/Down navigation.
    ''' </summary>
    Private WithEvents _oRename As Rename.FileNameFormat


    ''' <summary>
    ''' Badge images for the EXIF and IPTC status panels. They are built once in the constructor and
    ''' only swapped afterwards; _BlancImage resets both panels.
    ''' </summary>
    Private _IPTCImage As Image
    Private _ExifImage As Image
    Private _BlancImage As Image

    ''' <summary>
    ''' Each reply from the manager carries a GUID, and the event handlers drop any reply whose GUID
    ''' differs from this value. Its Ticks also make the temporary file names in RenameFiles
    ''' distinct per dialog instance.
    ''' </summary>
    Private _GUID As Date       'Ein Eindeutiger Schlüssel über dem der Datensatz erkannt wird (Das in der Zentralableage gespeicherte Bild muss zum Datensatz passen)

    Private _WaitCursor As RenraRia.Dialog.Routinen.Controls.Cursor.WaitCursor = New RenraRia.Dialog.Routinen.Controls.Cursor.WaitCursor(Me)
    ''' <summary>
    ''' True from CellBeginEdit until the first CellValueChanged, so that only a value the user
    ''' typed marks a cell as a manual name.
    ''' </summary>
    Private _Edit As Boolean = False
    ''' <summary>
    ''' Set when the user actually changed the edited cell; CellEndEdit regenerates the names only
    ''' in that case.
    ''' </summary>
    Private _Change As Boolean = False
    ''' <summary>
    ''' Extension cut from the proposed name at the start of an edit and appended again at the end,
    ''' so the user edits only the base name.
    ''' </summary>
    Private _EditExtensions As String
    ''' <summary>
    ''' True while a timer-deferred regeneration is pending. OK_Button_Click ignores clicks during
    ''' that time, so files are never renamed with stale proposals.
    ''' </summary>
    Private _TimerAction As Boolean = False
#End Region

#Region "Public Enum"
    ''' <summary>
    ''' The order must match the arrays in GetLocalResources, because texts are fetched by enum
    ''' value. The member names also serve as item keys for external resource sections.
    ''' </summary>
    Public Enum ResourceIndex
        MessageErrorsNoRename
        MessageNoGuiltyFavoriteName
        MessageAskFavoriteOveride
        MessageDeleteFavorite
        MessageEntryNotSuitableForRenaming
        Errors
        TimeWarnigs
        ErrorFileNotFound
        ErrorCreateDirectory
        ErrorRename
    End Enum
#End Region

#Region "Komructor, Dispose"
    ''' <summary>
    ''' Builds the form, locates and opens the INI file, restores the settings and favorites,
    ''' converts the combo items, creates the name generator and prepares the status images. Manager
    ''' may be Nothing.
    ''' </summary>
    Public Sub New(Optional ByVal Manager As Thumbnail.Manager = Nothing)
        InitializeComponent()
        ' Points the form's help provider at the application help file.
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

        ' Set before anything else so that every manager request issued later carries this
        ' dialog's key.
        _GUID = Now()
        'Der Komructor  öffnet die INI-Datei in der ALLE zuletzt eingestllten Parameter festgehalten werden.
        Dim DB As String
        Dim FileINI As String
        Dim KeyValue As String = ""
        Dim Dir As String
        Dim tempINI As String
        Dim LinkFileName As String

        'Arbeitsverzeichnis (Eigenschaft) ermitteln
        Dir = AppFunctions.PropertyPath()

        '************
        'LOOP Anfang
        '************
GetTargetFromINI: LinkFileName = ""

        ' Candidate shortcut path, built from the working directory and the link file name.
        tempINI = Dir & LinkFileName

        'Zuletzt gewählte INI-Datei aus Eigenschaft auslesen
        If (File.Exists(tempINI) = True) Then

            'Datei existiert
            Dim sl As ShellLink = New ShellLink(tempINI)
            ' If the shortcut target's folder exists, that folder becomes the working directory
            ' and the target's file name becomes the key, and the lookup starts over. The Finally
            ' block disposes the link on every exit.
            Try

                'Target ermitteln
                If (Directory.Exists(System.IO.Path.GetDirectoryName(sl.Target))) Then

                    'Ziel ist ein Verzeichnis
                    KeyValue = System.IO.Path.DirectorySeparatorChar & System.IO.Path.GetFileName(sl.Target)
                    Dir = System.IO.Path.GetDirectoryName(sl.Target)

                    ' Leaving the Try block with GoTo still runs the Finally block, so the link is
                    ' disposed before the next pass.
                    GoTo GetTargetFromINI

                End If

            Finally
                If Not sl Is Nothing Then DirectCast(sl, IDisposable).Dispose()
            End Try

            ' INI path made of the resolved directory, the file name taken from the target and the
            ' link file name.
            FileINI = Dir & KeyValue & LinkFileName
        Else

            'Datei existiert nicht
            DB = Dir & KeyValue
            If (File.Exists(DB) = True) Then
                FileINI = DB
            Else
                FileINI = Dir & KeyValue
            End If
        End If

        ' Creates an empty file first, so that the FileBase constructor on the next line always
        ' opens an existing file; the temporary instance is discarded.
        If Not (System.IO.File.Exists(FileINI)) Then _INI = New INI.FileBase : _INI.Create(FileINI) : _INI = Nothing
        _INI = New INI.FileBase(FileINI)

        ' Ensures the dialog section exists, so that Item on the next line returns a section to
        ' read from and write to.
        If Not _INI.SectionExists(RenraRia.AppGeneral.Constants.DialogName) Then _INI.SectionAdd(RenraRia.AppGeneral.Constants.DialogName, True)
        _SecDialog = _INI.Item(RenraRia.AppGeneral.Constants.DialogName, True)
        ' Restores the command string that OK_Button_Click stored on the last successful run.
        txtRenameString.Text = _SecDialog.KeyExt(RenraRia.AppGeneral.Constants.Generaly.SettingKey, "NA")
        ' A non-numeric stored value makes CDec throw, and a value outside the control's range
        ' makes the Value setter throw. Either way the counter starts at 1.
        Try
            numLfdNr.Value = CDec(_SecDialog.KeyExt(RenraRia.AppGeneral.Constants.Generaly.Number, "NA"))
        Catch
            numLfdNr.Value = 1
        End Try

        ' Same as the dialog section: the favorites section is created if missing, so that
        ' SaveFavorites and FillFavorites always have a section.
        If Not _INI.SectionExists(RenraRia.AppGeneral.Constants.FavoriteName) Then _INI.SectionAdd(RenraRia.AppGeneral.Constants.FavoriteName, True)
        _SecFavorite = _INI.Item(RenraRia.AppGeneral.Constants.FavoriteName, True)

        ' Clears the manager's cache before use, so that no information from an earlier use
        ' appears in this dialog.
        If Not Manager Is Nothing Then Manager.CacheClear()
        _Manager = Manager
        FillFavorites()
        ' Replaces the designer's "display|command" strings in each combo box with
        ' RenameCommandItem values.
        FillCombo(cmbTextReplace)
        FillCombo(cmbExif)
        FillCombo(cmbNumbers)
        FillCombo(cmbTextCaseSensitive)

        ' Created only after txtRenameString and numLfdNr hold their restored values. Their change
        ' handlers fired earlier saw _oRename as Nothing and did nothing.
        _oRename = New Rename.FileNameFormat(, txtRenameString.Text, Rename.RenReturn.FileName, CInt(numLfdNr.Value))

        gridFileList.Select()
        StatusLine.Tag = RenraRia.AppGeneral.Constants.BackgroundImageStatus
        ' Draws the status bar background; the tag set just above is read by the graphics helper.
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(StatusLine, 0)
        ' The same helper runs on staExif three times with different colours. Each result is
        ' captured before the next call overwrites BackgroundImage, so staExif ends with the blank
        ' image.
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(staExif, Color.Yellow)
        _ExifImage = staExif.BackgroundImage
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(staIPTC, Color.DeepSkyBlue)
        _IPTCImage = staIPTC.BackgroundImage
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(staExif, SystemColors.AppWorkspace)
        _BlancImage = staExif.BackgroundImage
        staIPTC.BackgroundImage = _BlancImage
    End Sub

    ''' <summary>
    ''' Releases the images, clears the manager cache, disposes the generator, copies the favorites
    ''' list into its section and saves the INI file. The base call, which raises FormClosing, comes
    ''' last.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        _IPTCImage = Nothing
        _ExifImage = Nothing
        _BlancImage = Nothing
        If Not _Manager Is Nothing Then _Manager.CacheClear()
        ' After this the generator must not be used; _INI is cleared below as well.
        _oRename.Dispose()

        ' Must come before Save, because the list, not the section, holds the current order,
        ' additions and deletions.
        SaveFavorites()
        _INI.Save(False)

        _SecDialog = Nothing
        _SecFavorite = Nothing
        _INI = Nothing
        MyBase.OnFormClosing(e)
    End Sub
#End Region

#Region "Localization"
    ''' <summary>
    ''' Picks a built-in text set by the first two letters of the culture name: "de" gives German,
    ''' anything else, including an empty name, gives English. For example, "de-AT" gives "de" and
    ''' "fr-FR" gives "en". FoundCultureName receives that short name. Each call returns a new
    ''' array, so callers may change it without affecting later calls.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef FoundCultureName As String) As String()
        Select Case Strings.Left(CultureName, 2)
            Case "de"
                'Deutsch
                FoundCultureName = "de"
                ' Entries must stay in ResourceIndex order, because every caller reads them by
                ' enum position.
                Return New String() {"Umbenennung konnte aufgrund von Fehlern in" & ControlChars.CrLf _
                                     & "folgenden Dateien nicht richtig vorgenommen werden:" & ControlChars.CrLf _
                                     & "Die Datei(en) konnten nicht oder falsch umbenannt werden werden", _
                                     "Der Favoritenname enthält entweder keine Angabe, keine darstellbaren Zeichen" & ControlChars.CrLf _
                                     & "oder andere Zeichen als ASCII-Zeichen. Das ist unzulässig. Der Name kann keine der" & ControlChars.CrLf _
                                     & "folgenden Zeichen Enthalten: {0}. Bitte Favoritennamen korrigieren.", _
                                     "Der Favorit ""{1}"" existiert schon. Die Konfiguration dieses Favoriten ersetzen?" & ControlChars.CrLf _
                                     & "JA: Die Eingabe unter dem Namen ""{1}"" ersetzen oder" & ControlChars.CrLf _
                                     & "Schaltfläche ""Ja"" ""Änderungen werden in den bestehenden Favoriten übernommen.", _
                                     "Soll der Favorit ""{1}"" wirklich aus der Liste gelöscht werden.", _
                                     "Der Eintrag ist trotzdem ungeeignet, damit eine Datei oder ein Verzeichnis mit diesem" & ControlChars.CrLf _
                                     & "Namen erstellt werden kann. Damit eine Datei oder ein Verzeichnis mit diesem" & ControlChars.CrLf _
                                     & "Namen erstellt wirden kann, treffen Sie eine Auswahl der ASCII Zeichen:" & ControlChars.CrLf _
                                     & "eingebunden in" & ControlChars.CrLf _
                                     & "[1] [Zeichen] [2],  werden mit einem _ ersetzt." & ControlChars.CrLf _
                                     & "Zusammenhängende Zeichen werden zu einem _ zusammengezogen" & ControlChars.CrLf _
                                     & "Unzulässige Zeichen am Anfang oder Ende des Namens werden entfernt." & ControlChars.CrLf _
                                     & "Empfohlene Spracheinstellung für dir korrekte Wiedergabe dieses Hinweises: Englisch - vereinigte Staaten", _
                                     "Fehler", _
                                     "Voreilung ermittelt (Uhr geht vor) oder LastWriteTime liegt in der Zukunft", _
                                     "Quelldatei wurde nicht oder nicht mehr gefunden", _
                                     "Es konnte kein erforderliches Verzeichnis angelegt werden", _
                                     "Die Quelldatei konnte nicht umbenannt werden"}
            ' Every culture other than German falls through to the English texts.
            Case Else
                'Englisch
                FoundCultureName = "en"
                Return New String() {"The renaming with error(s) in the following" & ControlChars.CrLf _
                                     & "files could not be performed correctly:" & ControlChars.CrLf _
                                     & "The file or files could not be renamed or was renamed incorrectly.", _
                                     "The Favorite name does not contain any information, no displayable characters" & ControlChars.CrLf _
                                     & "or characters other than ASCII characters. This is not allowed. The name may" & ControlChars.CrLf _
                                     & "contain none of the following characters: {0}. Please correct the favorite name." & ControlChars.CrLf _
                                     & "Empfohlene spracheinstellung für dir korrekte wiedergabe dieses Hinweises: ""English (United states)""", _
                                     "The Favorite ""{1}"" already exists. Do you want to overwrite it?" & ControlChars.CrLf _
                                     & "YES: Overwriting favorite with current entries" & ControlChars.CrLf _
                                     & "NO: Applying the favorite without overwriting", _
                                     "Should the Favorite ""{1}"" really be deleted from the list?", _
                                     "The entry is still unsuitable in order to create a file or directory with this name." & ControlChars.CrLf _
                                     & "So that a file or directory can be created with this name please chose a" & ControlChars.CrLf _
                                     & "combination of ASCII chars" & ControlChars.CrLf _
                                     & "included in" & ControlChars.CrLf _
                                     & "[1] [char] [2], are replaced by a _." & ControlChars.CrLf _
                                     & "Contiguous chars are drawn into a _" & ControlChars.CrLf _
                                     & "Invalid chars at the beginning or end of name are removed.", _
                                     "Errors", _
                                     "Warnings", _
                                     "File does not exist", _
                                     "Cannot create directory.", _
                                     "Failed to rename file."}
        End Select
    End Function
    ''' <summary>
    ''' Names of the text items in ResourceIndex order, used as keys when texts are exchanged with a
    ''' localization source.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function
    ''' <summary>
    ''' Section name under which the localization source keeps this dialog's texts; it is the same
    ''' for every culture.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "dlgRename_en"
    ''' <summary>
    ''' Shared initializer that runs LoadResources once, when the class is first used.
    ''' _ResourceClassName is declared above it, so it is already set when LoadResources reads it.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

    ''' <summary>
    ''' If the localization source has a section for the application culture, the texts are taken
    ''' from it and the full culture name is recorded. Otherwise the built-in set is used, and the
    ''' ByRef argument records "de" or "en".
    ''' </summary>
    Private Shared Function LoadResources() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim r As INI.Section
        Dim aCultureName As String = My.Application.Culture.Name
        If Not (_LocalizationBase Is Nothing) Then
            r = _LocalizationBase.LoadResourceDataSection(aCultureName, _ResourceClassName)
            If Not (r Is Nothing) Then
                _CurrentCultureName = aCultureName
                ' Hands over the item names together with the built-in texts of the same culture,
                ' both in ResourceIndex order.
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(r, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(aCultureName, Nothing))
            End If
        End If
        ' The ByRef argument stores the short name of the built-in set that was chosen in
        ' _CurrentCultureName.
        Return GetLocalResources(aCultureName, _CurrentCultureName)
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function
    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        ' The two cultures for which built-in texts exist.
        Return New String() {"en", "de"}
    End Function
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        ' Order of precedence: the stored culture name first, then "de" if the application culture
        ' starts with "de", and "en" otherwise.
        If Not (_CurrentCultureName Is Nothing) Then GetCurrentCultureName = _CurrentCultureName Else If (My.Application.Culture.Name.StartsWith("de")) Then GetCurrentCultureName = "de" Else GetCurrentCultureName = "en"
    End Function
    ''' <summary>
    ''' Returns a copy of the live texts, so that a caller editing Values does not change what the
    ''' dialog shows. The result is always True.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef ItemNames() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        ItemNames = [Enum].GetNames(GetType(ResourceIndex))
        If (_Resources Is Nothing) Then Values = GetLocalResources(GetCurrentCultureName(), Nothing) Else Values = DirectCast(_Resources.Clone(), String())
        Return True
    End Function
    ''' <summary>
    ''' Starts from the built-in texts of the given culture and overwrites only the items whose
    ''' names parse as ResourceIndex; unknown names are skipped. For example, names {"Errors","Foo"}
    ''' replace only aValues(5). Values needs at least as many entries as ItemNames.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String, ByVal ItemNames() As String, ByVal Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim aRes As ResourceIndex
        Dim aValues() As String
        Dim aCultureName As String = CultureName

        aValues = GetLocalResources(aCultureName, Nothing)
        For i As Integer = 0 To ItemNames.GetUpperBound(0)
            If [Enum].TryParse(ItemNames(i), aRes) Then aValues(aRes) = Values(i)
        Next

        _CurrentCultureName = CultureName
        _Resources = aValues
        Return True
    End Function
    ''' <summary>
    ''' Switches the live texts to another culture. The localization source's section is preferred;
    ''' if there is no source or no section, the built-in set for the requested culture is used and
    ''' the ByRef argument records its short name.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If Not (_LocalizationBase Is Nothing) Then
            Dim r As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If Not (r Is Nothing) Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(r, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(GetCurrentCultureName(), Nothing))
                If Not (_Resources Is Nothing) Then _CurrentCultureName = CultureName Else _Resources = GetLocalResources(CultureName, _CurrentCultureName)
            Else
                _Resources = GetLocalResources(CultureName, _CurrentCultureName)
            End If
        Else
            _Resources = GetLocalResources(CultureName, _CurrentCultureName)
        End If
    End Sub
#End Region

#Region "Form"
    ''' <summary>
    ''' Raised once per RenameFiles call with the full target paths of the files that were actually
    ''' moved. The array can be empty.
    ''' </summary>
    Public Event RenamedFiles(ByVal Files() As String)

    ''' <summary>
    ''' Ignored while a deferred regeneration is pending. If the last pass reported errors, the
    ''' dialog only shows a message and stays open. Otherwise it renames the files, and only on full
    ''' success does it store the settings, stop the manager and close with OK.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If _TimerAction = True Then Exit Sub

        ' Errors counted by the last GenerateFileNames pass.
        If _oRename.Errors > 0 Then

            'Es konnten nicht alle Dateien korrekt umbenannt werden
            Dim aTopMost As Boolean = TopMost
            ' TopMost is lowered so the message box cannot end up behind the dialog, and restored
            ' afterwards. The same pattern recurs before every message below.
            If aTopMost = True Then TopMost = False
            Message.Show(Me, String.Format(_Resources(ResourceIndex.MessageErrorsNoRename), Environment.NewLine, _oRename.Errors), String.Empty, eIcon.Exclamation, eButton.Ok, eButton.None, String.Empty)
            If aTopMost = True Then TopMost = True

        Else
            ' Disabled and repainted at once, because the renaming runs synchronously on the UI
            ' thread and a second click must not start it again.
            OK_Button.Enabled = False
            OK_Button.Update()

            'Suche nach Fehlssignalen bei der Umbenennung.
            Dim bRecheck As Boolean = RenameFiles()
            If bRecheck = False Then

                ' On any failure the dialog stays open with the button enabled again. Files that
                ' did move keep their new names.
                OK_Button.Enabled = True

            Else
                ' The command string and counter are written to the section only after a fully
                ' successful rename; the file itself is saved in OnFormClosing.
                _SecDialog.Key(RenraRia.AppGeneral.Constants.Generaly.SettingKey) = txtRenameString.Text
                _SecDialog.Key(RenraRia.AppGeneral.Constants.Generaly.Number) = CStr(numLfdNr.Value)
                If Not _Manager Is Nothing Then _Manager.StopAction()

                DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancel skips storing the command string and counter. OnFormClosing still saves the favorites
    ''' and the INI file.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Partial Private Structure RenameCommandItem
        ''' <summary>
        ''' Text shown in the combo list.
        ''' </summary>
        Public Display As String
        ''' <summary>
        ''' Command text inserted into the command string; it is empty when the source had no "|".
        ''' </summary>
        Public Value As String

        ''' <summary>
        ''' Eintrag einer Auswahlliste der Umbenennungsbefehle: "Anzeige|Befehl"; ohne | ist der Text nur die Anzeige.
        ''' </summary>
        Public Sub New(ByVal Text As String)
            ' Splits at the first "|" only. For example, "Text|abc" gives Display "Text" and Value
            ' "abc", "a|b|c" gives "a" and "b|c", and Nothing is treated as empty.
            If Text Is Nothing Then Text = ""
            Dim Position As Integer = Text.IndexOf("|"c)
            If Position < 0 Then
                Display = Text
                Value = ""
            Else
                Display = Text.Substring(0, Position)
                Value = Text.Substring(Position + 1)
            End If
        End Sub

        ''' <summary>
        ''' Shows the display text followed by the quoted command, for example "Year   '[Y]'". An
        ''' item with an empty display text shows "_" so its combo entry is never blank. The Finally
        ''' block only clears the local variable.
        ''' </summary>
        Public Overloads Overrides Function ToString() As String
            Dim s As String = Display
            If Not (Value.Length = 0) Then s &= "   '" & Value & "'"
            Try
                If Not (Display.Length = 0) Then
                    Return s
                End If
            Finally
                s = Nothing
            End Try
            Return "_"
        End Function
    End Structure

#Region "Datei Liste"
    ''' <summary>
    ''' Used with Invoke to move the manager's callbacks onto the UI thread.
    ''' </summary>
    Public Delegate Sub DelPicData(ByVal p As Thumbnail.PictureInfo)
    ''' <summary>
    ''' Builds one row per file, with the FileInfo in the first cell's Tag and its display name as
    ''' the cell value. The generator learns the folders of the files before GenerateFileNames fills
    ''' the proposals. An empty array gives an empty grid.
    ''' </summary>
    Public Sub FillFiles(ByVal FileList() As RenraRia.File.FileInfo)
        Dim dr As DataGridViewRow
        Dim NameCell As DataGridViewTextBoxCell
        gridFileList.Rows.Clear()
        For i As Integer = 0 To FileList.GetUpperBound(0)
            dr = New DataGridViewRow()
            NameCell = New DataGridViewTextBoxCell
            NameCell.Tag = FileList(i)
            NameCell.Value = FileList(i).DisplayName
            dr.Cells.Add(NameCell)
            gridFileList.Rows.Add(dr)
        Next
        _oRename.ReadDirectoriesByActiveFiles(FileList)
        GenerateFileNames()
        Status.Text = "ElemenESte: " & FileList.Length.ToString
    End Sub

    ''' <summary>
    ''' Shows the proposal without an extension while it is being edited. The number of characters
    ''' cut comes from the extension of the name in column 0. For example, "img.jpg" with the
    ''' proposal "Trip_01.jpg" is edited as "Trip_01", and CellEndEdit appends ".jpg" again.
    ''' </summary>
    Private Sub gridFileList_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles gridFileList.CellBeginEdit
        _EditExtensions = System.IO.Path.GetExtension(CStr(gridFileList.Rows(e.RowIndex).Cells(0).Value))
        With gridFileList.Rows(e.RowIndex).Cells(1)
            .Value = CStr(.Value).Substring(0, CStr(.Value).Length - _EditExtensions.Length)
        End With

        ' Clears the change flag and arms CellValueChanged for this edit.
        _Change = False
        _Edit = True
    End Sub

    ''' <summary>
    ''' An emptied cell loses its manual mark, so the next pass generates its name again; any other
    ''' value gets its extension back. Names are regenerated only if the user changed the value.
    ''' </summary>
    Private Sub gridFileList_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles gridFileList.CellEndEdit
        ' Cleared first so that the value written at the extension step below does not count as a
        ' user change.
        _Edit = False
        Dim Grid As DataGridView = DirectCast(sender, DataGridView)
        With Grid.Rows(e.RowIndex).Cells(e.ColumnIndex)
            If String.IsNullOrEmpty(CStr(.Value)) Then
                .Tag = Nothing
            Else
                .Value = CStr(.Value) & _EditExtensions
            End If
            If _Change = True Then GenerateFileNames()
        End With
        Grid = Nothing
    End Sub

    ''' <summary>
    ''' Reacts only to the first change during an edit. It sets the cell's Tag to True, which
    ''' GenerateFileNames reads as a manually entered name, and records that the value changed.
    ''' </summary>
    Private Sub gridFileList_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles gridFileList.CellValueChanged

        If _Edit = True Then
            _Edit = False

            Dim Grid As DataGridView = DirectCast(sender, DataGridView)
            With Grid.Rows(e.RowIndex).Cells(e.ColumnIndex)
                .Tag = True
            End With
            Grid = Nothing
            _Change = True
        End If

    End Sub

    ''' <summary>
    ''' Ctrl+Up and Ctrl+Down jump to the previous or next row whose proposal is not DarkGreen, that
    ''' is, one with an error, a warning or a manual name, and wrap around the ends. Nothing happens
    ''' when the last pass found neither errors nor warnings.
    ''' </summary>
    Private Sub gridFileList_KeyDown(sender As Object, e As KeyEventArgs) Handles gridFileList.KeyDown

        Select Case e.KeyData

            Case Keys.Control Or Keys.Up
                e.Handled = True
                If _oRename.Errors = 0 AndAlso _oRename.Warnings = 0 Then Exit Sub
                ' Without a selection the search starts from the last row.
                If gridFileList.SelectedRows.Count = 0 Then gridFileList.Rows(gridFileList.RowCount - 1).Selected = True
                ' Searches upward from the row above the selection.
                For Index As Integer = gridFileList.SelectedRows(0).Index - 1 To 0 Step -1
                    With gridFileList.Rows(Index)
                        If .Cells(1).Style.ForeColor <> Color.DarkGreen Then
                            gridFileList.ClearSelection()
                            .Cells(1).Selected = True
                            .Selected = True
                            ' Scrolls so the found row is the last visible one. For example, row
                            ' 30 with 10 displayed rows sets the first displayed row to 21; the
                            ' value is clamped at 0 near the top.
                            Dim FistDisplayedScrollingRowIndex As Integer = Index - gridFileList.DisplayedRowCount(False) + 1
                            If FistDisplayedScrollingRowIndex < 0 Then FistDisplayedScrollingRowIndex = 0
                            gridFileList.FirstDisplayedScrollingRowIndex = FistDisplayedScrollingRowIndex
                            Exit Sub
                        End If
                    End With
                Next
                ' Wraps around: searches from the last row down to the selected row itself.
                For Index As Integer = gridFileList.RowCount - 1 To gridFileList.SelectedRows(0).Index Step -1
                    With gridFileList.Rows(Index)
                        If .Cells(1).Style.ForeColor <> Color.DarkGreen Then
                            gridFileList.ClearSelection()
                            .Cells(1).Selected = True
                            .Selected = True
                            Dim FistDisplayedScrollingRowIndex As Integer = Index - gridFileList.DisplayedRowCount(False) + 1
                            If FistDisplayedScrollingRowIndex < 0 Then FistDisplayedScrollingRowIndex = 0
                            gridFileList.FirstDisplayedScrollingRowIndex = FistDisplayedScrollingRowIndex
                            Exit Sub
                        End If
                    End With
                Next

            ' Searches downward and scrolls the found row to the top of the view.
            Case Keys.Control Or Keys.Down
                e.Handled = True
                If _oRename.Errors = 0 AndAlso _oRename.Warnings = 0 Then Exit Sub
                ' Without a selection the search starts from the first row.
                If gridFileList.SelectedRows.Count = 0 Then gridFileList.Rows(0).Selected = True
                For Index As Integer = gridFileList.SelectedRows(0).Index + 1 To gridFileList.RowCount - 1
                    With gridFileList.Rows(Index)
                        If .Cells(1).Style.ForeColor <> Color.DarkGreen Then
                            gridFileList.ClearSelection()
                            .Cells(1).Selected = True
                            .Selected = True
                            gridFileList.FirstDisplayedScrollingRowIndex = Index
                            Exit Sub
                        End If
                    End With
                Next
                ' Wraps around: searches from row 0 up to and including the selected row.
                For Index As Integer = 0 To gridFileList.SelectedRows(0).Index
                    With gridFileList.Rows(Index)
                        If .Cells(1).Style.ForeColor <> Color.DarkGreen Then
                            gridFileList.ClearSelection()
                            .Cells(1).Selected = True
                            .Selected = True
                            gridFileList.FirstDisplayedScrollingRowIndex = Index
                            Exit Sub
                        End If
                    End With
                Next

            Case Else

                Exit Sub
        End Select
    End Sub


#End Region

#Region "Status"
    ''' <summary>
    ''' Shows "position/count" in the status line and loads the selected file's preview: the source
    ''' text used by the text commands, the EXIF and IPTC badges, the thumbnail, the picture size,
    ''' the change time and the file size.
    ''' </summary>
    Private Sub gridFileList_SelectionChanged(sender As Object, e As EventArgs) Handles gridFileList.SelectionChanged
        If Not Me.IsHandleCreated Then Exit Sub

        Try
            ' With no selected row, SelectedRows(0) throws and only the row count is shown.
            Status.Text = CStr(gridFileList.SelectedRows(0).Index + 1) & "/" & gridFileList.RowCount.ToString
        Catch
            Status.Text = gridFileList.RowCount.ToString
        End Try


        If gridFileList.SelectedRows.Count = 0 Then Exit Sub

        Dim dr As DataGridViewRow = gridFileList.SelectedRows(0)
        If dr.Cells(0).Tag Is Nothing Then Exit Sub
        Dim FI As RenraRia.File.FileInfo = DirectCast(dr.Cells(0).Tag, RenraRia.File.FileInfo)

        'Quelldatei für Umbenennung festlegen
        txtTextSource.Text = IO.Path.GetFileNameWithoutExtension(FI.FullName)

        ' Resets the badges before the new information arrives, so badges of the previous file do
        ' not remain.
        staExif.BackgroundImage = _BlancImage
        staIPTC.BackgroundImage = _BlancImage

        ' Without a manager the file is read synchronously here. With a manager a request is sent,
        ' and the answer arrives later through PictureInfoReady or PictureInfoError, which route
        ' it to ManagerPicInfo.
        If _Manager Is Nothing Then

            'Die Bildinformation wird unabhängig von der Zentralablage bereitgestellt
            Dim Pic As New RenraRia.Picture.Picture(FI.FullName, True, False)
            ' Fills the preview only when the picture loaded without errors and with a recognised
            ' type; otherwise the image is cleared and the size shows "-".
            If Pic.Error.Count = 0 AndAlso Not Pic.ImageType = RenraRia.Picture.Type.Nothing Then
                If Pic.HasExif(False) = True Then staExif.BackgroundImage = _ExifImage
                If Pic.HasIPTC = True Then staIPTC.BackgroundImage = _IPTCImage

                Dim img As System.Drawing.Image = Pic.Thumbnail
                If img Is Nothing Then img = Pic.NewThumbnail(0)
                If img Is Nothing Then
                    picImage.Image = Nothing
                Else
                    ' Thumbnails larger than 160 pixels in either direction are stretched, smaller
                    ' ones are centred. For example, 200x120 is stretched and 120x90 is centred.
                    If img.Width > 160 OrElse img.Height > 160 Then
                        picImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
                    Else
                        picImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
                    End If
                    picImage.Image = img
                End If

                ' Picture dimensions as width x height, for example "4000x3000".
                txtPictureSize.Text = CStr(Pic.Width()) & "x" & CStr(Pic.Height())
            Else
                picImage.Image = Nothing
                txtPictureSize.Text = "-"
            End If
            Pic.Dispose()
            Pic = Nothing

            'Datei-Information Laden. Hier wird extra die datei geladen, auch wenn dieselbe Datei bereits oben schon einmal verwendet wurde. Die Datei wurde ggf. schon umbenannt oder verschoben.
            Dim FIN As New IO.FileInfo(FI.FullName)

            ' Change time in the general date format of the current culture.
            txtChangeTime.Text = FormatDateTime(FIN.LastWriteTime, DateFormat.GeneralDate)
            ' Shows the formatted size next to the exact byte count.
            txtFileSize.Text = RenraRia.File.FileSystemInfo.FormatBytes(FIN.Length) & "  /  " & FIN.Length.ToString & " bytes"
            FIN = Nothing

        Else

            '********************************
            'Bildinformation aus der Zentralablage beziehen
            '         GUID
            '1. _GUID OK, Status OK : Ereignis kann mit den aktuell vorgefundenen Werten ausgefüllt werden
            '2. _GUID OK, Status Timeout oder Fehler : Bildinformation konnt nicht empfangen werden. Anzeige leerräumen
            '3  _GUID NOK, Status OK : Werte können nicht angezeigt werden 
            _Manager.ApplyPictureInfo(FI, -1, _GUID, False)

        End If

    End Sub

#End Region

#End Region

#Region "Favorites"
    ''' <summary>
    ''' The list items are the INI.Key objects themselves. The list shows their ToString, while the
    ''' draw, load and save code reads their Name and Value.
    ''' </summary>
    Public Sub FillFavorites()
        lstFavorite.BeginUpdate()
        Try
            lstFavorite.Items.Clear()
            lstFavorite.Items.AddRange(_SecFavorite.Keys())
        Finally
            lstFavorite.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the section from the list in list order, so moves and deletions made in the list
    ''' become the stored state.
    ''' </summary>
    Public Sub SaveFavorites()
        _SecFavorite.Clear()
        For i As Integer = 0 To lstFavorite.Items.Count - 1
            _SecFavorite.KeyAdd(CType(lstFavorite.Items(i), INI.Key))
        Next
    End Sub

    ''' <summary>
    ''' Mirrors the selected favorite's name into the name box, so it can be saved again under the
    ''' same name.
    ''' </summary>
    Private Sub lstFavorite_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFavorite.SelectedIndexChanged
        If lstFavorite.SelectedIndex = -1 Then
            txtFavorite.Text = ""
        Else
            txtFavorite.Text = CType(lstFavorite.SelectedItem, INI.Key).Name
        End If
    End Sub

#Region "EditFavorites"

    ''' <summary>
    ''' Stores the current command string as a favorite under the name in txtFavorite. An empty name
    ''' is ignored, a name the INI section check rejects produces a message, and an existing name is
    ''' overwritten only after the user confirms.
    ''' </summary>
    Private Sub btnFavoriteAdd_Click(sender As Object, e As EventArgs) Handles btnFavoriteAdd.Click
        'Lädt den Inhalt des Textfached in die Favoritenliste
        Dim sExtText As String = txtFavorite.Text
        If String.IsNullOrEmpty(sExtText) Then
            Exit Sub
        End If

        ' Favorite names become INI key names, so they must pass the same name check as sections.
        If INI.FileBase.TestSectionName(sExtText) = False Then
            'Es dürfen keine Namen in Klammern eingegeben werden.
            String.Format(_Resources(ResourceIndex.MessageNoGuiltyFavoriteName), Environment.NewLine, INI.FileBase.SectionNameInvalidLiterals)
            Dim aTopMost As Boolean = TopMost
            If aTopMost = True Then TopMost = False
            Message.Show(Me, String.Format(_Resources(ResourceIndex.MessageNoGuiltyFavoriteName), Environment.NewLine, INI.FileBase.SectionNameInvalidLiterals), String.Empty, eIcon.Exclamation, eButton.Ok, eButton.None, String.Empty)
            If aTopMost = True Then TopMost = True
            Exit Sub
        End If

        ' On Yes the method goes on and overwrites the favorite; any other answer leaves it
        ' unchanged. The Finally block restores TopMost even on that early exit.
        If _SecFavorite.KeyExists(sExtText) = True Then

            'wenn ja - Hinweis ausgeben, da der Eintrag bereits exisitiert.
            'Soll der bestehende Eintrag überschrieben werden?

            Dim aTopMost As Boolean = TopMost
            If aTopMost = True Then TopMost = False
            Try
                Dim errret As Integer = Message.Show(Me, String.Format(_Resources(ResourceIndex.MessageAskFavoriteOveride), Environment.NewLine, sExtText), String.Empty, eIcon.Question, eButton.YesNo, eButton.None, String.Empty)
                Select Case errret
                    Case eButton.Yes
                        'fortfahren

                    Case Else
                        'keine Aktion
                        Exit Sub
                End Select

            Finally
                If aTopMost = True Then TopMost = True
            End Try
        End If

        'Neuen eintrag in die FavoritenListe aufnehmnen
        SaveFavorites()
        ' The list was just copied into the section, so setting the key here does not lose earlier
        ' moves or deletions. FillFavorites then reloads the list from the section.
        _SecFavorite.Key(sExtText) = txtRenameString.Text
        FillFavorites()
    End Sub

    ''' <summary>
    ''' Moving an item changes the stored order, because SaveFavorites writes the section in list
    ''' order.
    ''' </summary>
    Private Sub btnFavoriteUp_Click(sender As Object, e As EventArgs) Handles cmdBatchUp.Click
        RenraRia.Dialog.Routinen.ListBox.MoveUp(lstFavorite)
    End Sub

    Private Sub btnFavoriteDown_Click(sender As Object, e As EventArgs) Handles cmdBatchDown.Click
        RenraRia.Dialog.Routinen.ListBox.MoveDn(lstFavorite)
    End Sub

    ''' <summary>
    ''' Removes the selected favorite from the list only after the user confirms. The section
    ''' follows the next time SaveFavorites runs, when a favorite is added or the form closes.
    ''' </summary>
    Private Sub btnFavoritesDel_Click(sender As Object, e As EventArgs) Handles btnFavoritesDel.Click
        'Fragt nach und löscht den gewählten Favoriten in der Favoritenliste'
        If lstFavorite.SelectedIndices.Count = 0 Then Exit Sub

        Dim aTopMost As Boolean = TopMost
        If aTopMost = True Then TopMost = False
        Dim errret As Integer = Message.Show(Me, _Resources(ResourceIndex.MessageDeleteFavorite), String.Empty, eIcon.Question, eButton.YesNo, eButton.None, String.Empty)
        Select Case errret
            Case eButton.Yes
                RenraRia.Dialog.Routinen.ListBox.DelItem(lstFavorite, -2)
            Case Else
        End Select
        If aTopMost = True Then TopMost = True
    End Sub

#End Region

    ''' <summary>
    ''' Loads the double-clicked favorite into the command string. Values containing [1], [3], [5]
    ''' or [7] are refused with a hint; DrawItem shows the same entries in maroon.
    ''' </summary>
    Private Sub lstFavorite_DoubleClick(sender As Object, e As EventArgs) Handles lstFavorite.DoubleClick

        'Lädt den gewählten Favoriten in InputBox
        Dim lst As System.Windows.Forms.ListBox = DirectCast(sender, System.Windows.Forms.ListBox)

        If lst.SelectedIndex = -1 Then Exit Sub

        With DirectCast(lst.SelectedItem, INI.Key).Value
            If (.Contains("[1]") = True OrElse
                    .Contains("[3]") = True OrElse
                    .Contains("[5]") = True OrElse
                    .Contains("[7]") = True) Then

                Dim aTopMost As Boolean = TopMost
                If aTopMost = True Then TopMost = False
                Message.Show(Me, _Resources(ResourceIndex.MessageEntryNotSuitableForRenaming), String.Empty, eIcon.Information, eButton.Ok, eButton.None, String.Empty)
                If aTopMost = True Then TopMost = True
                Exit Sub
            End If
        End With

        Try
            ' Setting the text raises txtRenameString_TextChanged, which regenerates the names and
            ' sets chkDublettes. Changing the check below in turn runs
            ' chkDublettes_CheckedChanged, which rewrites the text.
            txtRenameString.Text = CType(lst.SelectedItem, INI.Key).Value
            With txtRenameString.Text.ToLower
                If .Contains("[1]") = True OrElse .Contains("[3]") = True Then
                    chkDublettes.Checked = True
                Else
                    chkDublettes.Checked = False
                End If
            End With
        Catch Ex As NullReferenceException

        End Try

    End Sub

    ''' <summary>
    ''' Ctrl+Enter loads the favorite with the same marker check as a double-click, but without the
    ''' checkbox update. Ctrl+Up and Ctrl+Down move the item, and Delete goes through the delete
    ''' button and its confirmation.
    ''' </summary>
    Private Sub lstFavorite_KeyDown(sender As Object, e As KeyEventArgs) Handles lstFavorite.KeyDown
        Dim lst As System.Windows.Forms.ListBox = DirectCast(sender, System.Windows.Forms.ListBox)
        Select Case e.KeyData
            Case Keys.Control Or Keys.Enter
                e.Handled = True
                If lst.SelectedIndex = -1 Then Exit Sub
                Try
                    With DirectCast(lst.SelectedItem, INI.Key).Value
                        If (.Contains("[1]") = True OrElse
                                .Contains("[3]") = True OrElse
                                .Contains("[5]") = True OrElse
                                .Contains("[7]") = True) Then

                            Dim aTopMost As Boolean = TopMost
                            If aTopMost = True Then TopMost = False
                            Message.Show(Me, _Resources(ResourceIndex.MessageEntryNotSuitableForRenaming), String.Empty, eIcon.Information, eButton.Ok, eButton.None, String.Empty)
                            If aTopMost = True Then TopMost = True
                            Exit Sub
                        End If
                    End With
                    txtRenameString.Text = CType(lst.SelectedItem, INI.Key).Value
                Catch Ex As NullReferenceException

                End Try
                e.Handled = True


            Case Keys.Control Or Keys.Down
                RenraRia.Dialog.Routinen.ListBox.MoveDn(lstFavorite)
                e.Handled = True
            Case Keys.Control Or Keys.Up
                RenraRia.Dialog.Routinen.ListBox.MoveUp(lstFavorite)
                e.Handled = True
            Case Keys.Delete
                btnFavoritesDel.PerformClick()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Draws favorites by hand. A selected item uses the system highlight. Other items get a maroon
    ''' background when their value contains [1], [3], [5] or [7], the entries refused on loading,
    ''' and green otherwise, with white text. A light top line and a dark bottom line separate the
    ''' rows.
    ''' </summary>
    Private Sub lstFavorite_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstFavorite.DrawItem
        Dim ItemIndex = e.Index
        ' The index is -1 when there is no item to draw, for example in an empty list.
        If ItemIndex = -1 Then Exit Sub

        If (e.State And DrawItemState.Selected) <> 0 Then
            e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
            TextRenderer.DrawText(e.Graphics, lstFavorite.Items.Item(e.Index).ToString, lstFavorite.Font, e.Bounds, SystemColors.HighlightText, TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        Else
            Dim oKey As INI.Key = DirectCast(lstFavorite.Items.Item(e.Index), INI.Key)
            If oKey.Value.Contains("[1]") = True OrElse
                        oKey.Value.Contains("[3]") = True OrElse
                        oKey.Value.Contains("[5]") = True OrElse
                        oKey.Value.Contains("[7]") = True Then
                e.Graphics.FillRectangle(Brushes.Maroon, e.Bounds)
            Else
                e.Graphics.FillRectangle(Brushes.Green, e.Bounds)
            End If
            TextRenderer.DrawText(e.Graphics, lstFavorite.Items.Item(e.Index).ToString, lstFavorite.Font, e.Bounds, Color.White, TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        End If
        With e.Bounds
            e.Graphics.DrawLine(RenraRia.Dialog.Routinen.Graphics.PenWhiteTransparent, .Location, New Point(.Right - 1, .Y))
            e.Graphics.DrawLine(RenraRia.Dialog.Routinen.Graphics.PenBlackTransparent, New Point(.X, .Bottom - 1), New Point(.Right - 1, .Bottom - 1))
        End With
    End Sub

    ''' <summary>
    ''' Ctrl+Enter in the name box adds the favorite, just like the add button.
    ''' </summary>
    Private Sub txtFavorite_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFavorite.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.Enter
                btnFavoriteAdd.PerformClick()
        End Select
    End Sub


    ''' <summary>
    ''' Turns each designer string into a RenameCommandItem in place. An item that is not a string
    ''' makes CStr throw; the empty Catch then leaves the remaining items unchanged.
    ''' </summary>
    Private Sub FillCombo(ByVal cmb As ComboBox)
        Try
            cmb.BeginUpdate()
            For i As Integer = 0 To cmb.Items.Count - 1
                cmb.Items(i) = New RenameCommandItem(CStr(cmb.Items(i)))
            Next
        Catch
        Finally
            cmb.EndUpdate()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Handles the manager's error reply. Replies for another GUID are ignored. Otherwise whatever
    ''' the info holds is shown on the UI thread; if the form is already disposed, ManagerPicInfo is
    ''' called directly instead. The cache is cleared afterwards.
    ''' </summary>
    Private Sub _Manager_PictureInfoError(ByVal pif As Thumbnail.PictureInfo, ByVal OriginalIndex As Integer, ByVal GUID As System.DateTime) Handles _Manager.PictureInfoError
        '**********
        'Foto Info empfangen
        '**********
        If GUID <> _GUID Then Exit Sub
        Try
            ' Invoke waits for the UI thread, so the cache is cleared only after the display has
            ' finished.
            If Me.IsHandleCreated Then Invoke(New DelPicData(AddressOf ManagerPicInfo), New Object() {pif})
        Catch Ex As ObjectDisposedException
            'ObjectDisposedException tritt häufig nach einer Abbruchanfrage auf.
            'Der Cache-Manager tritt unabhängig von dpeessen Status mit dieser Ausnahme beim Aufruf der ersten Befehlszeile auf.
            ManagerPicInfo(pif)
        End Try
        _Manager.CacheClear()
    End Sub

    ''' <summary>
    ''' Handles the manager's normal reply, filtered by GUID like the error reply. A form already
    ''' disposed is skipped silently.
    ''' </summary>
    Private Sub _Manager_PictureInfoReady(ByVal pif As Thumbnail.PictureInfo, ByVal OriginalIndex As Integer, ByVal GUID As System.DateTime) Handles _Manager.PictureInfoReady
        If GUID <> _GUID Then Exit Sub
        Try
            If Me.IsHandleCreated Then Invoke(New DelPicData(AddressOf ManagerPicInfo), New Object() {pif})
        Catch Ex As ObjectDisposedException

        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and only switches badges on; turning them off happened in
    ''' SelectionChanged before the request was sent. The thumbnail follows the same 160-pixel rule
    ''' as the direct file path. The texts are set inside a Try, so missing file information leaves
    ''' them unchanged.
    ''' </summary>
    Private Sub ManagerPicInfo(ByVal pif As Thumbnail.PictureInfo)

        '***************
        '____EXIF_____
        '***************
        If pif.DBThumb.HasExif = True Then staExif.BackgroundImage = _ExifImage
        '***************
        '____IPTC_____
        '***************
        If pif.DBThumb.HasIPTC = True Then staIPTC.BackgroundImage = _IPTCImage
        'Foto Info verarbeiten

        Dim img As Image = pif.DBThumb.Image
        If img Is Nothing Then
            picImage.Image = Nothing
        Else
            If img.Width > 160 OrElse img.Height > 160 Then
                picImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            Else
                picImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
            End If
            picImage.Image = img
        End If
        Try

            txtPictureSize.Text = CStr(pif.DBThumb.Width) & "x" & CStr(pif.DBThumb.Height)
            txtChangeTime.Text = FormatDateTime(pif.FileInfo.LastWriteTime, DateFormat.GeneralDate)
            txtFileSize.Text = RenraRia.File.FileSystemInfo.FormatBytes(pif.FileInfo.Length) & "  /  " & pif.FileInfo.Length.ToString & " bytes"
        Catch

        End Try

    End Sub


#Region "Rename"
#Region "Paremeter und Optionen"

    ''' <summary>
    ''' Inserts the selected EXIF command at the caret, replacing any selected text, and places the
    ''' caret after it. For example, "abcd" with the caret at 2 and the command "wxyz" gives
    ''' "abwxyzcd" with the caret at 6. The combo is reset so the same item can be picked again.
    ''' </summary>
    Private Sub cmbExif_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbExif.SelectionChangeCommitted
        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        If cmb.SelectedIndex = -1 Then Exit Sub
        Dim lng As Integer = txtRenameString.SelectionStart + (DirectCast(cmb.SelectedItem, RenameCommandItem).Value).Length
        ' The second Substring takes everything after the selection, because its length is the
        ' text length minus the selection end.
        txtRenameString.Text = txtRenameString.Text.Substring(0, txtRenameString.SelectionStart) & DirectCast(cmb.SelectedItem, RenameCommandItem).Value & txtRenameString.Text.Substring(txtRenameString.SelectionStart + txtRenameString.SelectionLength, txtRenameString.Text.Length - (txtRenameString.SelectionStart + txtRenameString.SelectionLength))
        txtRenameString.SelectionStart = lng
        cmb.SelectedIndex = -1
        cmb = Nothing
    End Sub

    ''' <summary>
    ''' Works like the EXIF insert, but a numbering command already present anywhere in the text,
    ''' compared without regard to case, is not inserted again.
    ''' </summary>
    Private Sub cmbNumbers_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbNumbers.SelectionChangeCommitted
        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        If cmb.SelectedIndex = -1 Then Exit Sub
        ' InStr is 1-based and returns 0 when nothing is found. An empty command gives 1, so
        ' nothing is inserted.
        Dim p As Integer = InStr(txtRenameString.Text, DirectCast(cmb.SelectedItem, RenameCommandItem).Value, CompareMethod.Text)
        If p > 0 Then Exit Sub
        Dim lng As Integer = txtRenameString.SelectionStart + (DirectCast(cmb.SelectedItem, RenameCommandItem).Value).Length
        txtRenameString.Text = txtRenameString.Text.Substring(0, txtRenameString.SelectionStart) & DirectCast(cmb.SelectedItem, RenameCommandItem).Value & txtRenameString.Text.Substring(txtRenameString.SelectionStart + txtRenameString.SelectionLength, txtRenameString.Text.Length - (txtRenameString.SelectionStart + txtRenameString.SelectionLength))
        txtRenameString.SelectionStart = lng
        cmb.SelectedIndex = -1
        cmb = Nothing
    End Sub

    ''' <summary>
    ''' Appends the case command at the end of the text, not at the caret, and places the caret just
    ''' before it. An empty text receives only the command.
    ''' </summary>
    Private Sub cmbTextCaseSensitive_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbTextCaseSensitive.SelectionChangeCommitted
        Dim cmb As ComboBox = DirectCast(sender, ComboBox)

        If cmb.SelectedIndex = -1 Then Exit Sub
        Dim oItem As RenameCommandItem = DirectCast(cmb.SelectedItem, RenameCommandItem)

        '[1] transforms all chars to lower case ("abcdefghijklmnopqrstuvwxyz")
        '[2] transforms all chars to upper case ("ABCDEFGHIJKLMNOPQRSTUVWXYZ")
        '[3] converts all first chars to upper case and other to lower case ("Abcdefghijklmnopqrstuvwxyz")
        '[4] converts all words beginning with upper case letters and the others to lower case ("Text Beispiel Test")

        Dim repString As String = txtRenameString.Text
        If repString Is Nothing OrElse repString.Length <= 0 Then
            repString = ""
        Else
            Try
                ' A case-insensitive replace of the command by itself rewrites every existing
                ' occurrence in the item's own spelling.
                repString = Replace(repString, oItem.Value, oItem.Value, 1, -1, CompareMethod.Text)
                repString = Replace(repString, oItem.Value, oItem.Value, 1, -1, CompareMethod.Text)
                repString = Replace(repString, oItem.Value, oItem.Value, 1, -1, CompareMethod.Text)
                repString = Replace(repString, oItem.Value, oItem.Value, 1, -1, CompareMethod.Text)
            Catch
                ' If replacing fails, the old text is dropped and only the command remains.
                repString = ""
            End Try
        End If
        txtRenameString.Text = repString & oItem.Value
        txtRenameString.SelectionStart = repString.Length
        cmb.SelectedIndex = -1
        cmb = Nothing
    End Sub

    ''' <summary>
    ''' Inserts at the caret a text chosen by the item's command. The first and third markers take
    ''' the selected part of the source name, the second marker inserts the first marker itself, and
    ''' every other item takes the text of txtTextReplace. The caret then moves behind the inserted
    ''' text.
    ''' </summary>
    Private Sub cmbTextReplace_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbTextReplace.SelectionChangeCommitted
        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        If cmb.SelectedIndex = -1 Then Exit Sub
        Dim lng As Integer = txtRenameString.SelectionStart
        Dim repString As String
        Dim oItem As RenameCommandItem = CType(cmb.SelectedItem, RenameCommandItem)
        Select Case oItem.Value
            Case Chr(1) & "1" & Chr(1)
                repString = txtTextSource.SelectedText
            Case Chr(1) & "2" & Chr(1)
                repString = Chr(1) & "1" & Chr(1)
            Case Chr(1) & "3" & Chr(1)
                repString = txtTextSource.SelectedText
            Case Else
                repString = txtTextReplace.Text
        End Select
        ' The caret position is computed before the text changes, because setting Text resets the
        ' selection.
        lng += repString.Length
        txtRenameString.Text = txtRenameString.Text.Substring(0, txtRenameString.SelectionStart) & repString & txtRenameString.Text.Substring(txtRenameString.SelectionStart + txtRenameString.SelectionLength, txtRenameString.Text.Length - (txtRenameString.SelectionStart + txtRenameString.SelectionLength))
        txtRenameString.SelectionStart = lng
        cmb.SelectedIndex = -1
        cmb = Nothing
    End Sub

    ''' <summary>
    ''' Removes every occurrence of the first two Chr(1) markers, then appends the second marker
    ''' once if the box is checked. For example, "ab" becomes "ab" plus the marker when checked and
    ''' "ab" again when unchecked. Setting the text runs txtRenameString_TextChanged.
    ''' </summary>
    Private Sub chkDublettes_CheckedChanged(sender As Object, e As EventArgs) Handles chkDublettes.CheckedChanged
        Dim s As String = txtRenameString.Text
        If s Is Nothing Then s = ""
        s = Replace(Replace(s, Chr(1) & "1" & Chr(1), "", 1, -1, CompareMethod.Text), Chr(1) & "2" & Chr(1), "", 1, -1, CompareMethod.Text)
        Dim My_CheckBox As CheckBox = DirectCast(sender, CheckBox)
        Dim Convert As Boolean = My_CheckBox.Checked
        If Convert = True Then s = s & Chr(1) & "2" & Chr(1)
        txtRenameString.Text = s
        My_CheckBox = Nothing
    End Sub

    ''' <summary>
    ''' Reading Value parses the typed text, so the generator's start index follows each keystroke
    ''' before ValueChanged fires. Restarting the timer defers the regeneration.
    ''' </summary>
    Private Sub numLfdNr_KeyUp(sender As Object, e As KeyEventArgs) Handles numLfdNr.KeyUp
        If Not _oRename Is Nothing Then
            ' Marks the deferred regeneration as pending only after the timer has restarted; OK
            ' stays blocked until the tick.
            _TimerAction = False
            Timer.Stop()
            _oRename.Index = CType(numLfdNr.Value, Integer)
            Timer.Start()
            _TimerAction = True
        End If
    End Sub

    ''' <summary>
    ''' Same update for changes made with the arrows or committed input.
    ''' </summary>
    Private Sub numLfdNr_ValueChanged(sender As Object, e As EventArgs) Handles numLfdNr.ValueChanged
        If Not _oRename Is Nothing Then
            _TimerAction = False
            Timer.Stop()
            _oRename.Index = CType(numLfdNr.Value, Integer)
            Timer.Start()
            _TimerAction = True
        End If
    End Sub

    ''' <summary>
    ''' Syncs chkDublettes with the presence of "[1]" or "[2]", passes the commands to the generator
    ''' and regenerates at once. The timer restart adds a second pass on the tick.
    ''' </summary>
    Private Sub txtRenameString_TextChanged(sender As Object, e As EventArgs) Handles txtRenameString.TextChanged
        If Not _oRename Is Nothing Then
            _TimerAction = False
            Timer.Stop()
            If InStr(1, txtRenameString.Text, "[2]", CompareMethod.Text) > 0 OrElse InStr(1, txtRenameString.Text, "[1]", CompareMethod.Text) > 0 Then
                chkDublettes.Checked = True
            Else
                chkDublettes.Checked = False
            End If
            _oRename.RenameCommands = txtRenameString.Text
            Timer.Start()
            _TimerAction = True
            GenerateFileNames()
        End If
    End Sub

    ''' <summary>
    ''' One-shot tick: the timer is stopped first, the names are regenerated and the pending flag is
    ''' cleared, which enables OK again.
    ''' </summary>
    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        Timer.Stop()
        GenerateFileNames()
        _TimerAction = False
    End Sub
#End Region

#Region "File Name"

    ''' <summary>
    ''' Passes the new source text to the generator and restarts the timer; the names are
    ''' regenerated on the tick.
    ''' </summary>
    Private Sub txtTextSource_TextChanged(sender As Object, e As EventArgs) Handles txtTextSource.TextChanged
        If Not _oRename Is Nothing Then _TimerAction = False
        Timer.Stop()
        _oRename.SourceFileName = txtTextSource.Text
        Timer.Start()
        _TimerAction = True
    End Sub

#End Region

#Region "Generate Names"
    ''' <summary>
    ''' Benennt die Dateien der Liste nach der zweiten Spalte um, zuerst auf vorläufige Namen, damit sich Dateien, die
    ''' ihre Namen tauschen, nicht im Weg stehen. Fehlende Ordner eines neuen Namens werden angelegt. Meldet die
    ''' umbenannten Dateien mit <see cref="RenamedFiles"/>.
    ''' </summary>
    ''' <returns>True, wenn alle Dateien umbenannt wurden.</returns>
    Private Function RenameFiles() As Boolean
        ' First pass: collects the rows to rename. Rows without a file or a proposal, and rows
        ' whose target equals the current path, are skipped, and files that no longer exist are
        ' reported as failures.
        Dim Sources As New List(Of RenraRia.File.FileInfo)
        Dim Targets As New List(Of String)
        Dim Failed As New List(Of String)
        For Each Row As DataGridViewRow In gridFileList.Rows
            Dim FI As RenraRia.File.FileInfo = TryCast(Row.Cells(0).Tag, RenraRia.File.FileInfo)
            Dim NewName As String = CStr(Row.Cells(1).Value)
            If FI Is Nothing OrElse String.IsNullOrEmpty(NewName) Then Continue For
            ' Relative names are resolved against the file's own folder, and rooted names are used
            ' as they are. For example, "C:\x\a.jpg" with the name "sub\b.jpg" gives
            ' "C:\x\sub\b.jpg", so a name with a folder part moves the file.
            Dim Target As String = If(System.IO.Path.IsPathRooted(NewName), NewName, System.IO.Path.Combine(FI.DirectoryName, NewName))
            ' The comparison is ordinal, so only an identical path is skipped. A change of case
            ' alone, such as "a.jpg" to "A.jpg", still goes through the temporary step.
            If String.Equals(Target, FI.FullName, StringComparison.Ordinal) Then Continue For
            If Not System.IO.File.Exists(FI.FullName) Then
                Failed.Add(FI.FullName & ": " & _Resources(ResourceIndex.ErrorFileNotFound))
                Continue For
            End If
            Sources.Add(FI)
            Targets.Add(Target)
        Next

        ' With no sources this declares an empty array, and both loops below do nothing.
        Dim Temporary(Sources.Count - 1) As String
        For i As Integer = 0 To Sources.Count - 1
            ' For example, "C:\x\a.jpg" becomes "C:\x\a.jpg.<ticks>.tmp". A failed move sets the
            ' entry to Nothing, which the second pass skips.
            Temporary(i) = Sources(i).FullName & "." & _GUID.Ticks.ToString & ".tmp"
            Try
                ' Moving every file aside first frees all the original names, so that swaps such
                ' as a to b and b to a both succeed.
                System.IO.File.Move(Sources(i).FullName, Temporary(i))
            Catch ex As Exception
                Failed.Add(Sources(i).FullName & ": " & _Resources(ResourceIndex.ErrorRename))
                Temporary(i) = Nothing
            End Try
        Next

        ' Second pass: moves each parked file to its target, creating missing folders first.
        Dim Renamed As New List(Of String)
        For i As Integer = 0 To Sources.Count - 1
            If Temporary(i) Is Nothing Then Continue For
            Try
                Dim Folder As String = System.IO.Path.GetDirectoryName(Targets(i))
                If Not System.IO.Directory.Exists(Folder) Then
                    Try
                        ' CreateDirectory also creates missing parent folders. If it fails, the
                        ' file goes back to its original name and is reported.
                        System.IO.Directory.CreateDirectory(Folder)
                    Catch ex As Exception
                        Failed.Add(Targets(i) & ": " & _Resources(ResourceIndex.ErrorCreateDirectory))
                        System.IO.File.Move(Temporary(i), Sources(i).FullName)
                        Continue For
                    End Try
                End If
                ' If the move fails, for example because the target exists, the Catch below moves
                ' the file back. If moving it back fails as well, that is ignored and the file
                ' keeps its temporary name.
                System.IO.File.Move(Temporary(i), Targets(i))
                ' Tells the manager about the new path, so its cached entry follows the file.
                If _Manager IsNot Nothing Then _Manager.Rename(Sources(i).FullName, Targets(i), _GUID)
                Renamed.Add(Targets(i))
            Catch ex As Exception
                Failed.Add(Sources(i).FullName & ": " & _Resources(ResourceIndex.ErrorRename))
                Try
                    System.IO.File.Move(Temporary(i), Sources(i).FullName)
                Catch
                End Try
            End Try
        Next

        ' Raised even when some files failed, listing only the successful targets.
        RaiseEvent RenamedFiles(Renamed.ToArray)

        If Failed.Count > 0 Then
            Dim aTopMost As Boolean = TopMost
            If aTopMost = True Then TopMost = False
            ' Shows the failure count followed by one line per failed file.
            Message.Show(Me, String.Format(_Resources(ResourceIndex.MessageErrorsNoRename), Environment.NewLine, Failed.Count) & Environment.NewLine & String.Join(Environment.NewLine, Failed), String.Empty, eIcon.Exclamation, eButton.Ok, eButton.None, String.Empty)
            If aTopMost = True Then TopMost = True
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills or checks the proposal of every row and colours it. A row with a manual name is only
    ''' tested: brown if the test reports a problem, black otherwise. A generated row is DarkGreen
    ''' when clean, Orange on a warning, Red on an error and DarkRed on both. The Ctrl+Up/Down
    ''' navigation skips DarkGreen rows.
    ''' </summary>
    Public Sub GenerateFileNames()
        UseWaitCursor = True

        ' Reset before the pass; the Errors and Warnings read after the loop are what the status
        ' line, OK_Button_Click and the navigation keys act on.
        _oRename.Reset()

        Progress.Visible = True
        Progress.Minimum = 0
        ' One progress step per row.
        Progress.Maximum = gridFileList.RowCount
        Progress.Value = 0

        Dim Test, Warning As Boolean
        For i As Integer = 0 To gridFileList.RowCount() - 1
            Progress.Increment(1)
            With gridFileList.Rows(i)
                Test = False
                Warning = False

                'umzubenennende Datei ermitteln
                Dim FI As RenraRia.File.FileInfo = TryCast(.Cells(0).Tag, RenraRia.File.FileInfo)

                ' CBool(Nothing) is False, so only cells marked True by CellValueChanged keep
                ' their manual names.
                If FI IsNot Nothing AndAlso CBool(.Cells(1).Tag) = True Then
                    'Manuell eingegebener Name
                    Test = _oRename.TestFile(FI.Clone(FI.CombinePath(FI.DirectoryName, CStr(.Cells(1).Value))))
                    If Test = True Then
                        .Cells(1).Style.ForeColor = Color.Brown
                    Else
                        .Cells(1).Style.ForeColor = Color.Black
                    End If
                Else
                    ' The colour below is chosen from Test and Warning as they stand after this
                    ' call.
                    .Cells(1).Value = _oRename.ProcessFile(FI, Test, Warning)

                    ' Colour mapping: neither flag gives DarkGreen, a warning alone gives Orange,
                    ' an error alone gives Red and both give DarkRed.
                    If Test = False AndAlso Warning = False Then
                        .Cells(1).Style.ForeColor = Color.DarkGreen
                    ElseIf Test = False Then
                        .Cells(1).Style.ForeColor = Color.Orange
                    ElseIf Warning = False Then
                        .Cells(1).Style.ForeColor = Color.Red
                    Else
                        .Cells(1).Style.ForeColor = Color.DarkRed
                    End If
                End If

            End With

        Next i

        Progress.Visible = False

        ' Shows the error and warning counts of this pass with their localized labels.
        StatusFehler.Text = _oRename.Errors.ToString & " " & _Resources(ResourceIndex.Errors) & "   " & CStr(_oRename.Warnings) & " " & _Resources(ResourceIndex.TimeWarnigs)

        UseWaitCursor = False
    End Sub


#End Region
#End Region

End Class
