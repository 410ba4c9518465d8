' Lets the user build a rename command string in txtRenameString, preview its effect on a chosen
' example file, and keep named favorites of such strings. Favorites live in the Keys section of a
' separate .ren file that OnLoad finds or creates in the property folder, following a .lnk
' shortcut when one exists; the example list lives in the TMP section of the property file. Combo
' boxes hold RenameCommandItem entries whose values are spliced into the rename string, and each
' change to that string, the example selection or numIndex runs RenameStringChanged to refresh
' txtResult. UI texts come from a shared table built on first use of the class and replaceable
' through the ILocalizationResource members. OnFormClosing writes favorites, examples and window
' state back whether the dialog was confirmed or cancelled.
Imports INI
Imports RenraRia.Dialog
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Picture

Partial Public Class dlgCopyCardVariable
    Implements ILocalizationResource

    ''' <summary>
    ''' Property file shared with the application; its TMP section is cached in _Section for the
    ''' example list.
    ''' </summary>
    Protected _INI As FileBase
    ''' <summary>
    ''' Restores the window settings in OnLoad and stores them again in OnFormClosing.
    ''' </summary>
    Protected _WinInit As RenraRia.Initialization.InitClasses

    ''' <summary>
    ''' Favorites file; it stays open from OnLoad until closing so that Save_lstFavorites can write
    ''' the Keys section back.
    ''' </summary>
    Private _RenameINI As FileBase
    ''' <summary>
    ''' TMP section of _INI; Save_lstExample clears it completely before writing the Example key, so
    ''' nothing else stored there survives closing.
    ''' </summary>
    Private _Section As Section


#Region "Localization"


    ''' <summary>
    ''' Must stay declared above _Resources: shared field initializers run in declaration order, and
    ''' ManageLocalization reads this name while _Resources is being initialized.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "dlgCopyCardVariable"

    ''' <summary>
    ''' Member order is the index into _Resources and must match the order of the built-in English
    ''' texts in GetLocalResources.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        FavoriteNotAllowed
        CharsNotAllowed
        FavoriteExists
        Overwrite
        FavoriteAskToDelete
        AllFiles
        AllPictures
        ExampleOpenTitle
        FileNameNotValid
        SelectDestPath
    End Enum

    ''' <summary>
    ''' Set by ManageLocalization; when it is Nothing only the built-in texts are used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Built once on first use of the class, so every dialog instance shares the same texts until
    ''' SetCultureData or SetCurrentCultureName replaces the array.
    ''' </summary>
    Private Shared _Resources As String() = ManageLocalization()

    ''' <summary>
    ''' Chooses the built-in texts by the first two letters of the culture. For "de" or "it" the
    ''' values are the resource names themselves and loadedCultureName keeps its value; for anything
    ''' else, e.g. "en-US" or "fr-FR", the English texts are returned and loadedCultureName becomes
    ''' "en". Each call builds a new array, so callers may change it freely.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal cultureName As String, ByRef loadedCultureName As String) As String()

        Dim p2 As String = Strings.Left(cultureName, 2)

        Select Case p2

            Case "de", "it" '\\ Kann gelöscht werden, wenn Resource nur in Englisch vorliegen (default)

                Return System.Enum.GetNames(GetType(ResourceIndex))

            Case Else

                loadedCultureName = "en"

                ' One entry per ResourceIndex member, in the same order.
                Return {
                String.Format("Favorite '{0}' cannot be used!", vbNullChar), ' FavoriteNotAllowed
                String.Format("{0} Contains one of the following characters:{1}{2}", vbCrLf, vbCrLf, FileBase.SectionNameInvalidLiterals), ' CharsNotAllowed
                String.Format("Section '{0}' exists already!", vbNullChar), ' FavoriteExists
                String.Format("{0}Overwrite existing Favorite '{1}' with the new one '{2}'{0}.", vbCrLf, vbNullChar, vbNullChar), ' Overwrite
                "Delete selected Favorites from the list?", ' FavoriteAskToDelete
                "All files", ' AllFiles
                "All compatible pictures", ' AllPictures
                "Select file name for Example...", ' ExampleOpenTitle
                "The resulting filename contains not allowed characters", ' FileNameNotValid
                "Select destination path..."} ' SelectDestPath

        End Select

    End Function

    ''' <summary>
    ''' Same name list that GetCultureData and SetCultureData use as keys.
    ''' </summary>
    Public Shared Function ResourceNames() As String()

        Return System.Enum.GetNames(GetType(ResourceIndex))

    End Function

    ''' <summary>
    ''' Picks the start texts. If a language resource exists and holds a section for the current
    ''' culture under this class name, the texts come from that section and the full culture name,
    ''' e.g. "de-DE", becomes current. Otherwise the built-in texts are used, and for cultures other
    ''' than German and Italian _CurrentCultureName becomes "en".
    ''' </summary>
    Private Shared Function ManageLocalization() As String()

        _LocalizationBase = LocalizationBase.LanguageResource

        Dim WorkingLanguageName As String = My.Application.Culture.Name ' z.B.: "en-US"

        If _LocalizationBase IsNot Nothing Then

            Dim section As Section = _LocalizationBase.LoadResourceDataSection(WorkingLanguageName, _ResourceClassName) ' Regionsspezifischen Teil der Datei laden

            If section IsNot Nothing Then

                _CurrentCultureName = WorkingLanguageName ' Resourcen-Cultur-Name wird gesetzt

                ' Nothing is passed for the ByRef culture name, so GetLocalResources cannot
                ' overwrite the name set just above.
                Return LanguageResourceBase.LoadLocalizationFromSection(section, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(WorkingLanguageName, Nothing))

            End If

        End If

        ' Passing _CurrentCultureName ByRef lets GetLocalResources set it to "en"; for "de" and
        ' "it" it stays Nothing and GetCurrentCultureName derives the name later.
        Return GetLocalResources(WorkingLanguageName, _CurrentCultureName) ' Default, wenn Datei nicht existiert

    End Function

    ''' <summary>
    ''' Nothing until a culture has been loaded; GetCurrentCultureName falls back to the application
    ''' culture in that case.
    ''' </summary>
    Private Shared _CurrentCultureName As String


    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName

        Return _ResourceClassName

    End Function

    ''' <summary>
    ''' Cultures this class reports as having built-in texts.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames

        Return {"en", "de"}

    End Function

    ''' <summary>
    ''' Without a loaded culture the application culture decides: "de-AT" gives "de", any other name
    ''' gives "en".
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName

        If _CurrentCultureName Is Nothing Then

            Select Case My.Application.Culture.Name.StartsWith("de")

                Case True

                    Return "de"

                Case Else

                    Return "en"

            End Select

        Else

            Return _CurrentCultureName

        End If

    End Function

    ''' <summary>
    ''' Returns the resource names and either the active texts or, when none are loaded, the
    ''' built-in texts. The active array is cloned, so changes made by the caller reach _Resources
    ''' only through SetCultureData. cultureName is not used.
    ''' </summary>
    Private Function GetCultureData(cultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData

        Names = System.Enum.GetNames(GetType(ResourceIndex))

        Select Case _Resources Is Nothing

            Case True '\\ Anzeige resgional abhängige Themes: Default wird angezeigt

                Values = GetLocalResources(GetCurrentCultureName(), Nothing)

            Case False '\\ Aktuelle Anzeigeneinstellungen werden geladen

                Values = DirectCast(_Resources.Clone, String())

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Starts from the built-in texts of cultureName and overwrites only entries whose name matches
    ''' a ResourceIndex member; unknown names are ignored and missing ones keep the default.
    ''' Example: Names {"AllFiles", "Foo"} with Values {"x", "y"} changes only entry 5 to "x". The
    ''' result becomes the active table for all instances.
    ''' </summary>
    Private Function SetCultureData(cultureName As String, Names() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData

        Dim definedNames As String() = System.Enum.GetNames(GetType(ResourceIndex))

        Dim definedValues As String() = GetLocalResources(cultureName, Nothing) ' Kopie der Default-Label-Texte erstellen

        For i As Integer = 0 To Names.GetUpperBound(0) ' Namen durchlaufen

            Dim index As ResourceIndex

            ' The parsed enum value doubles as the array index, which relies on ResourceIndex
            ' counting up from 0 without gaps.
            If System.Enum.TryParse(Of ResourceIndex)(Names(i), index) Then definedValues(index) = Values(i) ' Wenn übergebener Indexname in Liste der vordefinierten Indexnamen vorhanden ist, wird dieser Wert in Ziel übernommen

        Next i

        _CurrentCultureName = cultureName
        _Resources = definedValues

        Return True

    End Function

    ''' <summary>
    ''' Tries the language resource section first, and only a non-Nothing result marks cultureName
    ''' as current. Otherwise the built-in texts are used and, for cultures other than de and it,
    ''' the current name becomes "en".
    ''' </summary>
    Private Sub SetCurrentCultureName(cultureName As String) Implements ILocalizationResource.SetCurrentCultureName

        If _LocalizationBase IsNot Nothing Then

            Dim section As Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName()) ' Regionsspezifischen Teil der Datei laden

            If section IsNot Nothing Then

                _Resources = LanguageResourceBase.LoadLocalizationFromSection(section, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(cultureName, Nothing))

                If _Resources IsNot Nothing Then

                    _CurrentCultureName = cultureName

                    Return

                End If

            End If

        End If

        _Resources = GetLocalResources(cultureName, _CurrentCultureName)

    End Sub


#End Region 'Localization


#Region "Properties"


    ''' <summary>
    ''' Exchanges the rename string as a single line with ";" between commands, the same form the
    ''' favorites store. Reading trims line feeds, carriage returns, spaces and tabs from both ends
    ''' first, so "A\r\nB\r\n" gives "A;B". Writing turns each ";" back into a line break and puts
    ''' the caret at the end.
    ''' </summary>
    Public Property TargetPath() As String
        Get
            Select Case txtRenameString.TextLength
                Case 0 : Return ""
                Case Else : Return txtRenameString.Text.Trim(New Char() {ChrW(10), ChrW(13), ChrW(32), ChrW(9)}).Replace(Environment.NewLine, ";")
            End Select
        End Get
        Set(value As String)
            txtRenameString.Text = value.Replace(";", Environment.NewLine)
            txtRenameString.SelectionStart = txtRenameString.TextLength
        End Set
    End Property


#End Region 'Properties


#Region "Events"


    ''' <summary>
    ''' Order matters: the TMP section must exist before Initialize_lstExample reads it, the
    ''' favorites file must be open before Initialize_lstFavorites, and the combo items must be
    ''' converted to RenameCommandItem before any selection handler casts them.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)

        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

        _WinInit = New RenraRia.Initialization.InitClasses(Me, AppFunctions.PropertyFile(), Me.Name, Nothing)
        _WinInit.Load()

        _INI = AppFunctions.PropertyFile()

        ' SectionAdd runs only when TMP is missing, so the lookup below always finds the section.
        Select Case _INI.SectionExists("TMP")

            Case False : _INI.SectionAdd("TMP", True)

        End Select

        _Section = _INI("TMP", True)

        Initialize_lstExample()

        Dim sfull As String

        Dim rPath As String = ""
        ' Base name of the favorites file, looked up first in the property folder.
        Dim cString As String = "Default.ren"
        Dim name As String

        Dim p As String = AppFunctions.PropertyPath()

        ' Runs once unless a shortcut named after the file with ".lnk" added exists and its target
        ' folder exists; then name and folder switch to the target and the loop checks again
        ' there. Every other case ends with sfull set to folder plus name, whether or not that
        ' file exists yet.
        Do

            If System.IO.File.Exists(p & cString & ".lnk") Then ' die Verknüpfung auf die Datei in einem anderen Ordner (wie Batch.View)

                Using l As ShellLink = New ShellLink(p & cString & ".lnk")

                    If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(l.Target)) Then

                        ' The next pass looks for this prefixed name in the target folder, both as
                        ' a file and as a further shortcut.
                        cString = "#link##" & System.IO.Path.GetFileName(l.Target)
                        p = System.IO.Path.GetDirectoryName(l.Target)

                        Continue Do

                    Else

                        sfull = p & cString

                    End If

                End Using

            ElseIf System.IO.File.Exists(p & cString) Then

                sfull = p & cString

            Else

                sfull = p & cString

            End If

            Exit Do

        Loop

        name = sfull

        ' A missing file is created empty first, so the FileBase constructor below has a file to
        ' open.
        If Not System.IO.File.Exists(name) Then

            _RenameINI = New FileBase
            _RenameINI.Create(name)
            _RenameINI = Nothing

        End If

        _RenameINI = New FileBase(name)

        ' Keys holds one key per favorite: the key name is the favorite name, the value is the
        ' rename string with ";" in place of line breaks.
        If Not _RenameINI.SectionExists("Keys") Then

            _RenameINI.SectionAdd("Keys", True)

        End If

        Initialize_lstFavorites()

        ' Turns the designer's "Display|Value" strings into RenameCommandItem; the handlers below
        ' cast SelectedItem to that type.
        Initialize_cmbParam(cmbParam)
        Initialize_cmbParam(cmbDirectories)
        Initialize_cmbParam(cmbExif)
        Initialize_cmbParam(cmbNumbers)
        Initialize_cmbParam(cmbTextCaseSensitive)
        Initialize_cmbParam(cmbTextReplace)

        ' The extension list is sorted alphabetically; any error while filling it is ignored, and
        ' EndUpdate still runs.
        With cmbExt
            Try
                .BeginUpdate()

                .Sorted = True
                .Items.AddRange(Picture.CompatibleFileTypes())

            Catch

            Finally
                .EndUpdate()
            End Try
        End With

        MyBase.OnLoad(e)

    End Sub
    ''' <summary>
    ''' Runs for OK and Cancel alike, so favorite and example edits are kept either way.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)

        ' Releases the preview picture before saving.
        _Picture = Nothing

        Save_lstFavorites()
        Save_lstExample()

        _WinInit.Save()

        MyBase.OnFormClosing(e)

    End Sub


#End Region 'Events


#Region "Favorite List, Buttons and Text Box"


    ''' <summary>
    ''' Füllt die Favoriten-Liste mit den gespeicherten Eistellungen
    ''' </summary>
    Private Sub Initialize_lstFavorites()

        ' Each list item is the Key object itself; Save_lstFavorites and the handlers cast items
        ' back to Key.
        Dim Sect As Section = _RenameINI("Keys", True)
        With lstFavorite
            Try
                .BeginUpdate()

                .Items.Clear() ' === Liste leeren
                .Items.AddRange(Sect.Keys) ' === Speicherinhalt hinzufügen

            Catch

            Finally
                .EndUpdate()
            End Try
        End With

    End Sub
    ''' <summary>
    ''' Rewrites Keys in list order, so moves and deletions made in the list reach the file only
    ''' here. Any failure, including a failed save, is ignored.
    ''' </summary>
    Private Sub Save_lstFavorites()

        Dim Sect As Section = _RenameINI("Keys", True)

        With Sect
            Try
                .Clear()

                For iX As Integer = 0 To lstFavorite.Items.Count - 1

                    .KeyAdd(DirectCast(lstFavorite.Items(iX), Key))

                Next

                _RenameINI.Save(False)

            Catch

            End Try
        End With

    End Sub
    ''' <summary>
    ''' Stores the current rename string under the name in txtFavorite. An empty name does nothing,
    ''' a name rejected by FileBase.TestSectionName shows the invalid characters, and an existing
    ''' name is overwritten only after the user agrees.
    ''' </summary>
    Private Sub btnFavoriteAdd_Click(sender As Object, e As EventArgs) Handles btnFavoriteAdd.Click

        Dim Sect As Section = _RenameINI("Keys", True)

        Dim k As String = txtFavorite.Text

        If String.IsNullOrEmpty(k) Then Exit Sub '\\ Falls der zugewiesene Begriff ungültig ist...

        If Not FileBase.TestSectionName(k) Then '\\ Option darf keine Sonderzeichen enthalten und darf nicht "Default" sein...

            RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.FavoriteNotAllowed) & Environment.NewLine & _Resources(ResourceIndex.CharsNotAllowed) & FileBase.SectionNameInvalidLiterals, "", eIcon.Exclamation, eButton.Ok, eButton.None, "")

            Exit Sub

        End If

        If Sect.KeyExists(k) Then ' Wenn die Option bereits existiert, wird der Nutzer gefragt, ob die existierende Option überschrieben werden soll

            Select Case RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.FavoriteExists) & Environment.NewLine & _Resources(ResourceIndex.Overwrite), "", eIcon.Question, eButton.YesNo, eButton.None, "")

                Case eButton.No

                    Exit Sub

            End Select

        End If

        ' Line breaks become ";" so each favorite fits a single INI value; DoubleClick and
        ' Ctrl+Enter reverse this.
        Sect.Key(k) = txtRenameString.Text.Replace(Environment.NewLine, ";")

        ' Rebuilds the list from the section, so it shows the section's key order rather than
        ' moves made in the list since loading.
        Initialize_lstFavorites()

    End Sub
    Private Sub cmdFavoriteUp_Click(sender As Object, e As EventArgs) Handles cmdFavoriteUp.Click
        Routinen.ListBox.MoveUp(lstFavorite)
    End Sub
    Private Sub cmdFavoriteDown_Click(sender As Object, e As EventArgs) Handles cmdFavoriteDown.Click
        Routinen.ListBox.MoveDn(lstFavorite)
    End Sub
    ''' <summary>
    ''' Asks only when at least one item is selected; removal changes the list only, and the file
    ''' follows in Save_lstFavorites.
    ''' </summary>
    Private Sub btnFavoritesDel_Click(sender As Object, e As EventArgs) Handles btnFavoritesDel.Click

        Select Case lstFavorite.SelectedIndices.Count
            Case 0
                Exit Sub
            Case Else

                Select Case RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.FavoriteAskToDelete), "", eIcon.Question, eButton.YesNo, eButton.None, "")

                    Case eButton.Yes
                        Routinen.ListBox.DelItem(lstFavorite, -2)
                End Select
        End Select

    End Sub
    ''' <summary>
    ''' Loads the favorite's rename string into the editor with ";" turned back into line breaks;
    ''' setting the text also triggers the preview.
    ''' </summary>
    Private Sub lstFavorites_DoubleClick(sender As Object, e As EventArgs) Handles lstFavorite.DoubleClick

        Dim lst As ListBox = DirectCast(sender, ListBox)

        Select Case lst.SelectedIndex
            Case -1
                Exit Sub
        End Select

        Try

            txtRenameString.Text = DirectCast(lst.SelectedItem, Key).Value.Replace(";", Environment.NewLine)

        Catch ex As NullReferenceException

        End Try

    End Sub
    ''' <summary>
    ''' Owner-drawn rows: selected rows use the system highlight colours, the others a coloured
    ''' background with white text.
    ''' </summary>
    Private Sub lstFavorites_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstFavorite.DrawItem

        Select Case e.Index

            Case -1 ' Wenn kein Item vorhanden ist, oder das Steuerelement nur aktiviert wird

                Exit Sub

            Case Else

                If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then

                    e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                    TextRenderer.DrawText(e.Graphics, lstFavorite.GetItemText(lstFavorite.Items(e.Index)), lstFavorite.Font, e.Bounds, SystemColors.HighlightText, TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)

                Else

                    Dim key As Key = DirectCast(lstFavorite.Items(e.Index), Key)

                    If key.Value.Contains("") Then
                        e.Graphics.FillRectangle(Brushes.ForestGreen, e.Bounds)
                    Else

                        e.Graphics.FillRectangle(Brushes.Maroon, e.Bounds)

                    End If

                    TextRenderer.DrawText(e.Graphics, lstFavorite.GetItemText(lstFavorite.Items(e.Index)), lstFavorite.Font, e.Bounds, Color.White, TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)

                End If

        End Select

        ' A light top line and a dark bottom line on every drawn row give each entry a raised
        ' edge.
        e.Graphics.DrawLine(Routinen.Graphics.PenWhiteTransparent, e.Bounds.X, e.Bounds.Y, e.Bounds.Right - 1, e.Bounds.Y)
        e.Graphics.DrawLine(Routinen.Graphics.PenBlackTransparent, e.Bounds.X, e.Bounds.Bottom - 1, e.Bounds.Right - 1, e.Bounds.Bottom - 1)

    End Sub
    ''' <summary>
    ''' Ctrl+Enter loads the favorite, Ctrl+Up and Ctrl+Down move it, Delete asks and removes;
    ''' handled keys do not reach the list box.
    ''' </summary>
    Private Sub lstFavorite_KeyDown(sender As Object, e As KeyEventArgs) Handles lstFavorite.KeyDown

        Dim list As ListBox = DirectCast(sender, ListBox)

        Select Case e.KeyData

            Case Keys.Control Or Keys.Enter

                Select Case list.SelectedIndex
                    Case -1
                        Exit Sub
                End Select

                Try
                    txtRenameString.Text = DirectCast(list.SelectedItem, Key).Value.Replace(";", Environment.NewLine)

                Catch ex As NullReferenceException

                End Try
                e.Handled = True

            Case Keys.Control Or Keys.Down
                Routinen.ListBox.MoveDn(lstFavorite)
                e.Handled = True

            Case Keys.Control Or Keys.Up
                Routinen.ListBox.MoveUp(lstFavorite)
                e.Handled = True

            Case Keys.Delete
                btnFavoritesDel.PerformClick()
                e.Handled = True

        End Select

    End Sub
    ''' <summary>
    ''' Copies the selected favorite's name into txtFavorite, so pressing Add with the name
    ''' unchanged goes through the overwrite question.
    ''' </summary>
    Private Sub lstFavorite_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFavorite.SelectedIndexChanged

        Select Case lstFavorite.SelectedIndex
            Case -1
                Me.txtFavorite.Text = ""
            Case Else
                Me.txtFavorite.Text = DirectCast(lstFavorite.SelectedItem, Key).Name
        End Select
    End Sub

    ''' <summary>
    ''' Ctrl+Enter in the name box acts as the Add button.
    ''' </summary>
    Private Sub txtFavorite_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFavorite.KeyDown

        Select Case e.KeyData

            Case Keys.Control Or Keys.Enter
                btnFavoriteAdd.PerformClick()

        End Select

    End Sub
#End Region 'Favorite List, Buttons and Text Box


#Region "OK, Cancel"


    ''' <summary>
    ''' DialogResult is set before Close so the caller sees OK; saving happens in OnFormClosing.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub


#End Region 'OK, Cancel


#Region "Example List, InputBox and DeleteButton"


    ''' <summary>
    ''' Loads the example file names from the Example key array of the TMP section. With nothing
    ''' stored, one empty entry is added, so the list is never empty. There is no Catch, so errors
    ''' reach OnLoad, but EndUpdate still runs.
    ''' </summary>
    Private Sub Initialize_lstExample()

        With lstExample

            Dim keys() As String

            Try
                .BeginUpdate()

                keys = _Section.KeyArray("Example")

                With .Items

                    .Clear()

                    .AddRange(keys)

                    Select Case .Count
                        Case 0 : .Add("")
                    End Select

                End With

            Finally
                .EndUpdate()
            End Try
        End With

    End Sub
    ''' <summary>
    ''' Copies every list entry, an empty placeholder included, into an array of the same size and
    ''' writes it as the Example key array after clearing the section.
    ''' </summary>
    Private Sub Save_lstExample()

        Dim s(lstExample.Items.Count - 1) As String

        lstExample.Items.CopyTo(s, 0)

        With _Section

            .Clear()
            .KeyArray("Example") = s

        End With

    End Sub
    ''' <summary>
    ''' FilterIndex counts from 1, so 2 preselects the compatible-pictures filter; the chosen file
    ''' only fills txtExample and is listed through btnExampleAdd.
    ''' </summary>
    Private Sub btnExampleExplore_Click(sender As Object, e As EventArgs) Handles btnExampleExplore.Click

        Using dlg As OpenFileDialog = New OpenFileDialog

            With dlg

                .Title = _Resources(ResourceIndex.ExampleOpenTitle)

                .Filter = _Resources(ResourceIndex.AllFiles) & "|*.*|" & _Resources(ResourceIndex.AllPictures) & "|" & String.Join(";", Picture.CompatibleFileTypes())
                .FilterIndex = 2

                Select Case dlg.ShowDialog(Me)
                    Case DialogResult.OK

                        txtExample.Text = .FileName

                End Select

            End With

        End Using

    End Sub
    ''' <summary>
    ''' An existing file is added straight away, even when it is already listed. A non-existing
    ''' entry is added only when it is not empty, holds no character from
    ''' Path.GetInvalidFileNameChars and is not listed yet.
    ''' </summary>
    Private Sub btnExampleAdd_Click(sender As Object, e As EventArgs) Handles btnExampleAdd.Click

        Select Case System.IO.File.Exists(txtExample.Text)

            Case False

                Select Case txtExample.TextLength

                    Case 0
                        Exit Sub

                    Case Else

                        ' GetInvalidFileNameChars includes the directory separators, so a
                        ' non-existing entry passes only as a bare name without folder parts.
                        Select Case IsValidFileName(txtExample.Text)

                            Case True

                                Select Case lstExample.Items.Contains(txtExample.Text)

                                    Case False

                                        Exit Select

                                    Case True

                                        Exit Sub

                                End Select

                            Case False

                                Exit Sub

                        End Select

                End Select

        End Select

        lstExample.Items.Add(txtExample.Text)

    End Sub


    ''' <summary>
    ''' Interne Funktion um auf ungültige Zeichen im Dateinamen zu testen.
    ''' </summary>
    ''' <param name="path">Zu überprüfende Zeichenfolge</param>
    ''' <returns>Boolean</returns>
    Private Function IsValidFileName(path As String) As Boolean
        ' IndexOfAny returns -1 when none of the invalid characters occurs; any other position
        ' shows the message and yields False.
        Select Case path.IndexOfAny(System.IO.Path.GetInvalidFileNameChars)
            Case -1
                Return True
            Case Else
                RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.FileNameNotValid), path), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
                Return False
        End Select
    End Function
    Private Sub btnExampleDelete_Click(sender As Object, e As EventArgs) Handles btnExampleDelete.Click
        Routinen.ListBox.DelItem(lstExample, -2)
    End Sub

    ''' <summary>
    ''' While one of these fields has focus the dialog has no accept button, so Enter stays in the
    ''' field instead of closing the dialog; Leave restores OK.
    ''' </summary>
    Private Sub txtExample_Enter(sender As Object, e As EventArgs) Handles txtExample.Enter, numIndex.Enter, txtRenameString.Enter
        Me.AcceptButton = Nothing
    End Sub
    Private Sub txtExample_Leave(sender As Object, e As EventArgs) Handles txtExample.Leave, numIndex.Leave, txtRenameString.Leave
        Me.AcceptButton = OK_Button
    End Sub
    ''' <summary>
    ''' SuppressKeyPress keeps the Enter from reaching the text box before the entry is added.
    ''' </summary>
    Private Sub txtExample_KeyDown(sender As Object, e As KeyEventArgs) Handles txtExample.KeyDown

        Select Case e.KeyData

            Case Keys.Control Or Keys.Enter

                e.SuppressKeyPress = True
                e.Handled = True
                btnExampleAdd.PerformClick()

        End Select

    End Sub
    ''' <summary>
    ''' Delete and Ctrl+D both remove the selected examples.
    ''' </summary>
    Private Sub lstExample_KeyDown(sender As Object, e As KeyEventArgs) Handles lstExample.KeyDown

        Select Case e.KeyData

            Case Keys.Delete
                btnExampleDelete.PerformClick()

            Case Keys.Control Or Keys.D
                btnExampleDelete.PerformClick()

        End Select

    End Sub


#End Region 'Example List, InputBox and DeleteButton


#Region "Parameters"


    ''' <summary>
    ''' Loaded example picture used for the preview; Nothing when the example is not a file of a
    ''' supported picture type.
    ''' </summary>
    Private _Picture As Picture = Nothing

    ''' <summary>
    ''' Each selection resets _Picture, shows the entry in txtExample and its name without extension
    ''' in txtTextSource, whose selection feeds the SUB= and REP= inserts. The preview runs in
    ''' Finally, so it refreshes even after an empty selection or a load error.
    ''' </summary>
    Private Sub lstExample_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstExample.SelectedIndexChanged

        _Picture = Nothing

        Try

            Select Case lstExample.SelectedIndex
                Case -1
                    Exit Sub
            End Select

            txtExample.Text = lstExample.GetItemText(lstExample.Items(lstExample.SelectedIndex))
            txtTextSource.Text = System.IO.Path.GetFileNameWithoutExtension(txtExample.Text)

            Select Case System.IO.File.Exists(txtExample.Text)

                Case True

                    Select Case Picture.TestFileType(txtExample.Text)

                        Case True

                            _Picture = New Picture(txtExample.Text, False, False)

                            ' An ImageType at or below Type.Nothing means the file cannot be used
                            ' as a picture, so the preview falls back to working on the file name
                            ' alone.
                            Select Case _Picture.ImageType
                                Case Is <= RenraRia.Picture.Type.Nothing
                                    _Picture = Nothing
                            End Select

                    End Select

            End Select

        Finally

            RenameStringChanged()

        End Try

    End Sub


#Region "cmb"


    ''' <summary>
    ''' Each design-time string is replaced in place by a RenameCommandItem parsed from it; errors
    ''' are ignored.
    ''' </summary>
    Private Sub Initialize_cmbParam(cmb As ComboBox)

        With cmb
            Try

                .BeginUpdate()

                For index As Integer = 0 To .Items.Count - 1

                    .Items(index) = New RenameCommandItem(CStr(.Items(index)))

                Next

            Catch

            Finally

                .EndUpdate()

            End Try
        End With

    End Sub


#End Region 'cmb


#Region "numIndex, txtResult, RenameString"


    Private _RenameActionIntern As Boolean = False ' Wird benötigt um Events vom Code-Verhalten zu unterscheiden
    ''' <summary>
    ''' Recomputes txtResult from the selected example, the rename string and numIndex. The flag
    ''' stops nested runs while one is active and is reset in Finally, which also runs on the early
    ''' Exit Sub paths. With no example selected or an empty rename string the result is cleared.
    ''' </summary>
    Private Sub RenameStringChanged()

        Select Case _RenameActionIntern

            Case True

                Exit Sub

            Case False

                Try

                    _RenameActionIntern = True

                    Select Case lstExample.SelectedIndex
                        Case -1
                            txtResult.Text = ""
                            Exit Sub
                    End Select

                    Select Case txtRenameString.TextLength
                        Case 0
                            txtResult.Text = ""
                            Exit Sub
                    End Select

                    Dim AllCaps As Casing = Casing.None, AllCapsExt As Casing = Casing.None
                    ' The lower-cased copy serves only to spot the case options; the original text
                    ' is what gets passed on.
                    Dim RenameString As String = txtRenameString.Text.ToLower
                    Dim result As String

                    ' First match wins, so a string holding both case=upper and case=lower gets
                    ' Upper. "caseext=..." does not contain "case=...", so the two checks are
                    ' independent: "_CASEEXT=LOWER_" alone sets only AllCapsExt.
                    Select Case True

                        Case RenameString.Contains("case=upper") : AllCaps = Casing.Upper
                        Case RenameString.Contains("case=lower") : AllCaps = Casing.Lower

                    End Select

                    Select Case True

                        Case RenameString.Contains("caseext=upper") : AllCapsExt = Casing.Upper
                        Case RenameString.Contains("caseext=lower") : AllCapsExt = Casing.Lower

                    End Select

                    ' Without a loaded picture the name-only variant works on the list entry text;
                    ' with one, the picture object does the renaming. Line breaks are removed
                    ' rather than replaced, so the commands of all lines run together:
                    ' "_CASE=UPPER_\r\nabc" becomes "_CASE=UPPER_abc".
                    If _Picture Is Nothing Then

                        result = Picture.GetRenamedFileName4All(lstExample.GetItemText(lstExample.Items(lstExample.SelectedIndex)), txtRenameString.Text.Replace(Environment.NewLine, ""), CInt(numIndex.Value), True, AllCaps, AllCapsExt, True)

                    Else

                        result = _Picture.GetRenamedFileName(txtRenameString.Text.Replace(Environment.NewLine, ""), CInt(numIndex.Value), True, AllCaps, AllCapsExt)

                    End If

                    Select Case result.Contains(":/")

                        Case True

                            result = RenraRia.Path.Normalize(result)

                    End Select

                    txtResult.Text = result

                Finally

                    _RenameActionIntern = False

                End Try

        End Select

    End Sub


#End Region


    ''' <summary>
    ''' Every text change, including those made by the insert handlers below, refreshes the preview.
    ''' </summary>
    Private Sub txtRenameString_TextChanged(sender As Object, e As EventArgs) Handles txtRenameString.TextChanged
        RenameStringChanged()
    End Sub
    ''' <summary>
    ''' Inserts a text command at the caret, replacing any selection. SUB= takes the start and
    ''' length of the selection in txtTextSource: with "IMG_1234" and "1234" selected it inserts
    ''' "_SUB=4,4,". REP= inserts "_REP=", the selected source text, a comma, txtTextReplace and
    ''' "_". SEL= inserts nothing.
    ''' </summary>
    Private Sub cmbTextReplace_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTextReplace.SelectionChangeCommitted

        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        Dim text As String

        Select Case cmb.SelectedIndex
            Case -1
                Exit Sub
        End Select

        Const format As String = "_"

        Dim position As Integer = txtRenameString.SelectionStart

        text = ""

        Dim v As String = DirectCast(cmb.SelectedItem, RenameCommandItem).Value

        Select Case v

            Case "SEL="
                text = ""

            Case "SUB="
                text = format & "SUB=" & txtTextSource.SelectionStart & "," & txtTextSource.SelectionLength & ","

            Case "REP="
                text = format & "REP=" & txtTextSource.SelectedText & "," & txtTextReplace.Text & format

        End Select

        ' The caret position is taken before the edit and moved past the inserted text.
        position += text.Length

        ' Keeps the text before the selection and after its end: "abcd" with "c" selected (start
        ' 2, length 1) and insert "X" gives "abXd".
        txtRenameString.Text = txtRenameString.Text.Substring(0, txtRenameString.SelectionStart) & text & txtRenameString.Text.Substring(txtRenameString.SelectionStart + txtRenameString.SelectionLength, txtRenameString.Text.Length - (txtRenameString.SelectionStart + txtRenameString.SelectionLength))
        txtRenameString.SelectionStart = position

        ' Clearing the selection lets the same entry be chosen again; SelectionChangeCommitted
        ' fires only on user choices, so this does not re-enter the handler.
        cmb.SelectedIndex = -1
        txtRenameString.Focus()

    End Sub
    ''' <summary>
    ''' Inserts the chosen value at the caret in place of any selection and puts the caret right
    ''' after it.
    ''' </summary>
    Private Sub cmbExif_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbExif.SelectionChangeCommitted

        Dim cmb As ComboBox = DirectCast(sender, ComboBox)

        Select Case cmb.SelectedIndex

            Case -1

                Exit Sub

            Case Else

                Dim position As Integer = txtRenameString.SelectionStart + DirectCast(cmb.SelectedItem, RenameCommandItem).Value.Length

                txtRenameString.Text = txtRenameString.Text.Substring(0, txtRenameString.SelectionStart) & DirectCast(cmb.SelectedItem, RenameCommandItem).Value & txtRenameString.Text.Substring(txtRenameString.SelectionStart + txtRenameString.SelectionLength, txtRenameString.Text.Length - (txtRenameString.SelectionStart + txtRenameString.SelectionLength))
                txtRenameString.SelectionStart = position

                cmb.SelectedIndex = -1
                txtRenameString.Focus()

        End Select

    End Sub
    ''' <summary>
    ''' Same insertion as cmbExif, for the number commands.
    ''' </summary>
    Private Sub cmbNumbers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbNumbers.SelectionChangeCommitted

        Dim cmb As ComboBox = DirectCast(sender, ComboBox)

        Select Case cmb.SelectedIndex

            Case -1

                Exit Sub

            Case Else

                Dim position As Integer = txtRenameString.SelectionStart + DirectCast(cmb.SelectedItem, RenameCommandItem).Value.Length

                txtRenameString.Text = txtRenameString.Text.Substring(0, txtRenameString.SelectionStart) & DirectCast(cmb.SelectedItem, RenameCommandItem).Value & txtRenameString.Text.Substring(txtRenameString.SelectionStart + txtRenameString.SelectionLength, txtRenameString.Text.Length - (txtRenameString.SelectionStart + txtRenameString.SelectionLength))
                txtRenameString.SelectionStart = position

                cmb.SelectedIndex = -1
                txtRenameString.Focus()

        End Select

    End Sub
    ''' <summary>
    ''' Moves the case options to the end: every existing _CASE=..._ and _CASEEXT=..._ token is
    ''' removed, ignoring letter case, and the chosen value is appended. Example: "abc_case=lower_"
    ''' with a value "X" gives "abcX", with the caret at 3, just before the appended value.
    ''' </summary>
    Private Sub cmbTextCaseSensitive_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTextCaseSensitive.SelectionChangeCommitted

        Dim Param As String

        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        Dim idx As Integer = cmb.SelectedIndex

        Select Case idx

            Case -1

                Exit Sub

            Case Else

                Dim item As RenameCommandItem = DirectCast(cmb.SelectedItem, RenameCommandItem)

                Param = txtRenameString.Text

                If Param Is Nothing OrElse Param.Length = 0 Then

                    Param = ""

                Else

                    Try

                        Param = Replace(Param, "_CASE=UPPER_", "", , , CompareMethod.Text)
                        Param = Replace(Param, "_CASE=LOWER_", "", , , CompareMethod.Text)
                        Param = Replace(Param, "_CASEEXT=UPPER_", "", , , CompareMethod.Text)
                        Param = Replace(Param, "_CASEEXT=LOWER_", "", , , CompareMethod.Text)

                    Catch

                        ' Any failure in the replacements drops the whole text, leaving only the
                        ' new value.
                        Param = ""

                    End Try

                End If

                txtRenameString.Text = Param & item.Value
                txtRenameString.SelectionStart = Param.Length

                cmb.SelectedIndex = -1
                txtRenameString.Focus()

        End Select

    End Sub

    ''' <summary>
    ''' Inserts a directory command plus "_" at the start of the current line, or right after its
    ''' first character when the line starts with "_". This handler listens to SelectedIndexChanged,
    ''' so resetting the index to -1 at the end fires it again, and the -1 check ends that call.
    ''' </summary>
    Private Sub cmbDirectories_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDirectories.SelectedIndexChanged

        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        Dim idx As Integer = cmb.SelectedIndex

        Select Case idx
            Case -1
                Exit Sub
        End Select

        Dim pos1 = txtRenameString.SelectionStart
        Dim pos2 = txtRenameString.GetFirstCharIndexOfCurrentLine

        Select Case If(pos2 < txtRenameString.TextLength, txtRenameString.Text.Substring(pos2, 1), "")

            Case "_"

                ' The search starts at pos2 itself, so it finds the leading underscore and the
                ' insertion point lands one character after it: a line "_ABC" starting at 0 gets
                ' the value inserted at 1.
                Dim pos4 = txtRenameString.Text.IndexOf("_", pos2)

                Select Case pos4

                    Case -1

                    Case Else

                        Dim pos5 = 1
                        pos4 += pos5

                        pos2 = pos4

                End Select

        End Select

        pos1 = pos2
        pos2 = pos1 + DirectCast(cmb.SelectedItem, RenameCommandItem).Value.Length + 1

        Dim result As String = txtRenameString.Text.Substring(0, pos1) & DirectCast(cmb.SelectedItem, RenameCommandItem).Value & "_" & txtRenameString.Text.Substring(pos1, txtRenameString.Text.Length - pos1)

        ' Collapses double underscores anywhere in the text, for example where a value ending in
        ' "_" meets the added "_".
        result = result.Replace("__", "_") ' === solln nich doppelt vorkommen

        txtRenameString.Text = result
        txtRenameString.SelectionStart = pos2

        cmb.SelectedIndex = -1
        txtRenameString.Focus()

    End Sub

    ''' <summary>
    ''' Appends one entry made of the chosen value, the extension text and "&gt;" at the end of the
    ''' rename string. Nothing happens without an extension, or when that exact text is already
    ''' found from index 1 on. Example: value "V" and extension "jpg" append "Vjpg&gt;". txtFileExt
    ''' is cleared afterwards; since cmbExt adds one extension per line, the appended text can span
    ''' several lines.
    ''' </summary>
    Private Sub cmbParam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbParam.SelectedIndexChanged

        Dim cmb As ComboBox = DirectCast(sender, ComboBox)

        Select Case cmb.SelectedIndex
            Case -1
                Exit Sub
        End Select

        Dim text As String

        Select Case txtFileExt.TextLength

            Case 0
                Exit Sub

            Case Else

                text = DirectCast(cmb.SelectedItem, RenameCommandItem).Value & txtFileExt.Text & ">"

                Select Case txtRenameString.TextLength

                    Case Is > 0

                        Select Case txtRenameString.Text.IndexOf(text, 1)

                            Case Is > -1
                                Exit Sub

                        End Select

                End Select

                Dim position As Integer = txtRenameString.SelectionStart

                Select Case position

                    Case Is > 0

                        text = Environment.NewLine & text

                End Select

                ' AppendText always adds at the end; the caret position only decides whether a
                ' line break comes first.
                txtRenameString.AppendText(text)
                txtRenameString.SelectionStart = txtRenameString.TextLength

                cmb.SelectedIndex = -1
                txtFileExt.Clear()
                txtRenameString.Focus()

        End Select

    End Sub


#Region "RenameCommandItem"


    Private Partial Structure RenameCommandItem

        ''' <summary>
        ''' Display is the text shown in the combo box, Value the command inserted into the rename
        ''' string; the constructor sets both.
        ''' </summary>
        Public Display As String
        Public Value As String

        ''' <summary>
        ''' Eintrag einer Auswahlliste der Umbenennungsbefehle: "Anzeige|Befehl"; ohne | ist der Text nur die Anzeige.
        ''' </summary>
        Public Sub New(ByVal Text As String)
            If Text Is Nothing Then Text = ""
            ' Splits at the first "|" only, so later bars stay in Value: "Year|_Y|_" gives Display
            ' "Year" and Value "_Y|_". Without a bar Value is empty, and inserting the item adds
            ' nothing.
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
        ''' Shows Display, then ": ", Value and a closing quote when Value is set: Display "Year"
        ''' with Value "_Y_" gives Year: _Y_". An empty Display yields an empty string whatever
        ''' Value holds. Clearing back in Finally does not affect the value already returned.
        ''' </summary>
        Public Overrides Function ToString() As String

            Dim back As String = Display

            Select Case Value.Length
                Case 0
                Case Else
                    back &= ": " & Value & """"
            End Select

            Try

                Select Case Display.Length
                    Case 0 : Return ""
                End Select

                Return back

            Finally

                back = Nothing

            End Try

        End Function

    End Structure


#End Region 'RenameCommandItem


#Region "Directory"


    ''' <summary>
    ''' Adds the chosen extension to txtFileExt, one per line, for cmbParam to use; resetting the
    ''' index lets the same entry be chosen again.
    ''' </summary>
    Private Sub cmbExt_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbExt.SelectionChangeCommitted

        Select Case cmbExt.SelectedIndex
            Case -1
                Exit Sub
        End Select

        Select Case txtFileExt.TextLength

            Case 0

                txtFileExt.Text = CStr(cmbExt.SelectedItem)

            Case Else
                txtFileExt.AppendText(vbCrLf & CStr(cmbExt.SelectedItem))

        End Select

        cmbExt.SelectedIndex = -1

        txtRenameString.Focus()

    End Sub
    ''' <summary>
    ''' Lets the user pick a target folder for the line at the caret. Without directory tokens the
    ''' whole rename string is replaced by the chosen path plus a separator. When the line holds
    ''' _NEW-DIR= or _REL-DIR=, only that line is rebuilt: its first path segment becomes the chosen
    ''' folder and the segments before the _REL-DIR= one are dropped.
    ''' </summary>
    Private Sub btnDirectory_Click(sender As Object, e As EventArgs) Handles btnDirectory.Click

        Using dlg As FolderBrowserDialog = New FolderBrowserDialog

            Dim begin As Integer = 0

            Dim preview As String = ""
            Dim pos2 As Integer

            Dim pos1 As Integer = txtRenameString.GetFirstCharIndexOfCurrentLine
            ' Index of the caret's line, used later as the position in lines.
            pos2 = txtRenameString.GetLineFromCharIndex(pos1)

            Dim preset As String = ""
            Dim lines As String() = New String() {}

            Select Case txtRenameString.TextLength
                Case Is > 0

                    lines = txtRenameString.Text.Split(New String() {Environment.NewLine}, StringSplitOptions.None)

                    preview = lines(pos2)

                    ' For a SUB= line the part before the first ">" is kept as a prefix with "_"
                    ' added, and only the part after ">" is treated as the path; with no ">" the
                    ' path is empty.
                    Select Case preview.StartsWith("SUB=")

                        Case True

                            Dim Param As String() = preview.Split(New [Char]() {">"c})

                            preset = Param(0) & "_"

                            Select Case Param.Length
                                Case Is <= 1

                                    preview = ""

                                Case Else

                                    preview = Param(1)

                            End Select

                    End Select

                Case Else
                    preview = ""

            End Select

            ' Presets the dialog folder; a path the dialog rejects is ignored by the empty Catch.
            ' The token cases set begin to 1 and start at the normalized first segment.
            Try

                Select Case True

                    Case String.IsNullOrEmpty(preview)

                        dlg.SelectedPath = RenraRia.Path.Normalize("")

                    ' begin becomes 1 only when the text is not empty, so lines is filled when the
                    ' rebuild below uses it.
                    Case preview.StartsWith("_NEW-DIR=")

                        begin = 1

                        dlg.SelectedPath = RenraRia.Path.Normalize(preview.Split(New [Char]() {System.IO.Path.DirectorySeparatorChar})(0))

                    Case preview.Contains("_REL-DIR=")

                        dlg.SelectedPath = RenraRia.Path.Normalize(preview.Split(New [Char]() {System.IO.Path.DirectorySeparatorChar})(0))

                        begin = 1

                    Case Else

                        dlg.SelectedPath = preview

                End Select

            Catch

            End Try

            dlg.Description = _Resources(ResourceIndex.SelectDestPath)
            dlg.ShowNewFolderButton = True

            Select Case dlg.ShowDialog()

                Case DialogResult.OK

                    Select Case begin

                        Case 0 ' ohne _NEW-DIR und _REL-DIR

                            txtRenameString.Text = dlg.SelectedPath & CStr(System.IO.Path.DirectorySeparatorChar)

                        Case 1 ' mit _NEW-DIR und _REL-DIR

                            ' Example: preview "_NEW-DIR=a\b\c\_REL-DIR=d\e" and chosen folder
                            ' "D:\Out" give {"D:\Out", "", "", "_REL-DIR=d", "e"}; joined this is
                            ' "D:\Out\\\_REL-DIR=d\e", which the loop below reduces to
                            ' "D:\Out\_REL-DIR=d\e".
                            Dim Param As String() = preview.Split(New Char() {System.IO.Path.DirectorySeparatorChar})

                            Param(0) = dlg.SelectedPath

                            Const start As Integer = 1
                            Dim ende As Integer = Param.GetUpperBound(0)
                            Dim cutWord As String
                            Dim piece As String

                            For i As Integer = start To ende

                                Select Case Param(i).Contains("_REL-DIR=")
                                    Case True
                                        Exit For
                                    Case Else
                                        Param(i) = "" '' === Alle Items zwischen: _NEW-DIR und _REL-DIR löschen
                                End Select
                            Next

                            cutWord = String.Join(CStr(System.IO.Path.DirectorySeparatorChar), Param)

                            piece = StrDup(2, System.IO.Path.DirectorySeparatorChar)

                            ' Repeated because one Replace pass turns three separators into two,
                            ' as in the example above.
                            While cutWord.Contains(piece) '' === Doppeltvorkommende Path.DirectorySeparatorChar löschen.
                                cutWord = cutWord.Replace(piece, CStr(System.IO.Path.DirectorySeparatorChar))
                            End While

                            ' The SUB= prefix, if any, goes back in front; the other lines are
                            ' kept unchanged.
                            lines(pos2) = preset & cutWord
                            txtRenameString.Text = String.Join(Environment.NewLine, lines)

                    End Select

            End Select

        End Using

    End Sub


#End Region 'Directory


#Region "Index"


    ''' <summary>
    ''' The counter value is passed as the index to the rename preview.
    ''' </summary>
    Private Sub numIndex_ValueChanged(sender As Object, e As EventArgs) Handles numIndex.ValueChanged

        RenameStringChanged()

    End Sub
#End Region 'Index


#End Region 'Parameters


End Class
