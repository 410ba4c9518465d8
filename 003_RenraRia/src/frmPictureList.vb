' Shows the pictures of a picture list file in a thumbnail list view and lets the user load and
' save lists, switch between the named sections of a ".wpml" list, add, delete and rename
' sections, change the view mode, and open a preview window and info dialogs. UI texts come from a
' shared string array that is built once per type, from a language resource section when one
' exists and otherwise from the built-in German or English table. The ILocalizationResource
' members read or replace that array. The ActualListFile setter does the loading: it fills the
' section combo box and points the FileSystemWatcher at the file, and the watcher's Changed
' handler runs the setter again to reload. On closing, the last list file and section are written
' back to the property file.
Imports System.ComponentModel
Imports RenraRia.File.Recent
Imports RenraRia.Dialog.Show
Imports RenraRia.File

Imports RenraRia.MessageBox
Imports RenraRia.Picture

Partial Public Class frmPictureList
    Implements RenraRia.Localization.ILocalizationResource

#Region "Localization"

    ''' <summary>
    ''' Each member is an index into _Resources, and its name is the key used in language resource
    ''' files, so the members must stay in the same order as the entries of both tables in
    ''' GetLocalResources.
    ''' </summary>
    Public Enum ResourceIndex
        ViewDetails                         ' "Details"
        ViewTiles                           ' "Tiles"
        ViewList                            ' "List"
        ViewLargeIcon                       ' "Large icon"
        ViewSmallIcon                       ' "Small icon"
        StateNoFileLoaded                   ' "No list loaded"
        MsgBoxSectionAddText                ' "Please enter new section name:"
        MsgBoxSectionQuestionAddAllImagesText   ' "Should the complete files folder" & vbCrLf & _
        '                                   ' "be attached to the image list?"
        MsgBoxEditListErrorNoSectionName    ' "No section name exists!"
        MsgBoxEditListErrorNoSectionSelected ' "No section selected!"
        MsgBoxEditListErrorSourceAndDestinationEqual ' "Source and destination are equal!"
        MsgBoxEditListErrorSectionInvalidChars '"The section name """"{0}"""" is invalid." & vbCrLf & vbCrLf & _
        ' "The name must not contain the following characters:" & vbCrLf & _
        '"{1}"
        MsgBoxEditListErrorSectionExists    ' 	"The section """{0}""" already exists!"
        MsgBoxEditListErrorSectionNotExists ' "The section """"{0}"""" not exists!"
        MsgBoxEditListErrorOccured          ' "The following error occurs: ""{0}"""
        MsgBoxEditListTitleImageListSave
    End Enum


    ''' <summary>
    ''' Set while _GetCultureResources runs; when it stays Nothing, only the built-in tables are
    ''' used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    Private Shared ReadOnly _ResourceClassName As String = "frmPictureList"
    ''' <summary>
    ''' Shared initializers run in declaration order, so _ResourceClassName must be declared above
    ''' this line or it would still be Nothing when _GetCultureResources reads it.
    ''' </summary>
    Private Shared _Resources As String() = _GetCultureResources()
    ''' <summary>
    ''' Holds the culture whose texts are in _Resources, such as "de-DE"; it has no initializer, so
    ''' the value set while _Resources is initialized is not overwritten.
    ''' </summary>
    Private Shared _CurrentCultureName As String

#Region "GetLocalResources"
    ''' <summary>
    ''' Chooses a table by the first two letters of the culture name: "de-AT" gives the German table
    ''' and sets realCultureName to "de-DE", while any other prefix gives English and "en-US".
    ''' Callers that don't need the name pass Nothing as realCultureName.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal cultureName As String, ByRef realCultureName As String) As String()
        Dim language As String = Strings.Left(cultureName, 2)

        Select Case language
            Case "de"
                ' Sixteen entries, one per ResourceIndex member in enum order; a missing or extra
                ' entry would shift every later text to the wrong index.
                Dim retValues As String() = {
                    "Details",                          ' ViewDetails
                    "Kacheln",                          ' ViewTiles
                    "Liste",                            ' ViewList
                    "Symbole (groß)",                   ' ViewLargeIcon
                    "Symbole (klein)",                  ' ViewSmallIcon
                    "Keine Liste geladen",              ' StateNoFileLoaded
                    "Bitte geben Sie den neuen Abschnittsnamen ein:", ' MsgBoxSectionAddText
                    "Soll der komplette Dateiordner" & vbCrLf &
                        "in die Liste übernommen werden?",
                    "Es ist kein Abschnittsname eingegeben!",
                    "Es ist kein Abschnitt ausgewählt!",
                    "Quelle und Ziel sind gleich!",
                    """{0}"" ist ein ungültiger Abschnittsname." & vbCrLf & vbCrLf &
                        "Der Name darf nicht die folgenden Zeichen enthalten:" & vbCrLf &
                        """{1}""",
                    """{0}"" existiert schon.",
                    "Es ist kein Abschnitt mit dem Namen """"{0}"""" vorhanden!",
                    "Der folgende Fehler ist aufgetreten: ""{0}""",
                    "BildListe"                    ' MsgBoxEditListTitleImageListSave
                }
                realCultureName = "de-DE"
                Return retValues
            Case Else
                Dim retValues As String() = {
                    "Details",                          ' ViewDetails
                    "Tiles",                            ' ViewTiles
                    "List",                             ' ViewList
                    "Large icon",                       ' ViewLargeIcon
                    "Small icon",                       ' ViewSmallIcon
                    "No list loaded",                   ' StateNoFileLoaded
                    "Please enter new section name:",   ' MsgBoxSectionAddText
                    "Should the complete files folder" & vbCrLf &
                        "be attached to the image list?",
                    "No section name exists!",          ' MsgBoxEditListErrorNoSectionName
                    "No section selected!",
                    "Source and destination are equal!",
                    """{0}"" is an invalid section name." & vbCrLf & vbCrLf &
                        "The name must not contain the following characters:" & vbCrLf &
                        """{1}""",              ' MsgBoxEditListErrorSectionInvalidChars
                    "The section """"{0}"""" already exists!",
                    "The section """"{0}"""" not exists!",
                    "The following error occurs: """"{0}""""",
                    "PictureList"               ' MsgBoxEditListTitleImageListSave
                }
                realCultureName = "en-US"
                Return retValues
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Returns the key names in declaration order, which is the same order as the value arrays.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' Type initializer for _Resources: when the language resource has a section for this class in
    ''' the current UI culture, that section's values are loaded by key name, with the built-in
    ''' table for the culture passed along; otherwise the built-in table is used directly.
    ''' </summary>
    Private Shared Function _GetCultureResources() As String()

        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim sectionData As INI.Section
        Dim cultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            sectionData = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            If sectionData IsNot Nothing Then
                _CurrentCultureName = cultureName
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(sectionData,
                                                                                                [Enum].GetNames(GetType(ResourceIndex)),
                                                                                                GetLocalResources(cultureName, Nothing))
            End If
        End If
        ' The ByRef argument sets _CurrentCultureName to "de-DE" or "en-US" to match the table
        ' returned.
        Return GetLocalResources(cultureName, _CurrentCultureName)
    End Function
    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' The two language prefixes that GetLocalResources has built-in tables for.
    ''' </summary>
    Public Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Dim lang As String() = {
                           "de",
                           "en"}
        Return lang
    End Function

    ''' <summary>
    ''' Falls back to the same prefix rule as GetLocalResources when no culture has been recorded
    ''' yet.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("de") Then Return "de-DE"
        Return "en-US"
    End Function

    ''' <summary>
    ''' Keys are the enum names; values are a copy of the active texts, or a fresh built-in table
    ''' when _Resources is Nothing, so a caller can change the returned array without touching the
    ''' form's texts. Always reports success.
    ''' </summary>
    Private Function GetCultureData(ByVal cultureName As String,
                                    ByRef resourceKeys As String(),
                                    ByRef resourceValues As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Dim realCultureName As String = Nothing
        resourceKeys = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Dim cultName As String = GetCurrentCultureName()
            resourceValues = GetLocalResources(cultName, realCultureName)
        Else
            ' Array Clone makes a shallow copy, which is enough because strings are immutable.
            resourceValues = _Resources.Clone()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in table for cultureName and overwrites only the entries whose key
    ''' parses as a ResourceIndex name. For example, keys {"ViewList"} with values {"Rows"} set
    ''' values(2) = "Rows" and keep all other defaults. resourceValues must be at least as long as
    ''' resourceKeys.
    ''' </summary>
    Private Function SetCultureData(ByVal cultureName As String,
                                    ByVal resourceKeys As String(),
                                    ByVal resourceValues As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim keys As String() = [Enum].GetNames(GetType(ResourceIndex))
        Dim realCultureName As String = Nothing

        Dim values As String() = GetLocalResources(cultureName, realCultureName)
        Dim key As ResourceIndex
        For index As Integer = 0 To resourceKeys.GetUpperBound(0)
            If [Enum].TryParse(resourceKeys(index), key) Then
                values(key) = resourceValues(index)
            End If
        Next
        _CurrentCultureName = cultureName
        ' Forms created afterwards use these texts; an open form keeps the view combo items it
        ' filled in its constructor.
        _Resources = values
        Return True
    End Function

    ''' <summary>
    ''' Uses the language resource section for cultureName when it loads and yields values;
    ''' otherwise falls back to the built-in table, whose real culture name then becomes current.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal cultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim sectionData As INI.Section
            sectionData = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            If sectionData IsNot Nothing Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(sectionData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(_ResourceClassName, Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = cultureName
                    Return
                End If
            End If
        End If
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

#End Region

#Region "Public Properties/Events"

    ''' <summary>
    ''' Raised by the IxteRio edit button with the files currently selected in the list view.
    ''' </summary>
    Public Event List(ByVal FilesOfList As FileInfo())

#End Region

#Region "Private Properties"
    ''' <summary>
    ''' Wraps ListViewPictureList and the staFile status label; its ListUserChanged and FileFocused
    ''' events drive saving and the preview.
    ''' </summary>
    Private WithEvents _ListView As Thumbnail.View
    ''' <summary>
    ''' An empty string means no list is loaded; the extension decides whether the section tools are
    ''' enabled.
    ''' </summary>
    Private _ActualListFile As String = ""
    ''' <summary>
    ''' Name of the section inside the ".wpml" file whose pictures are shown.
    ''' </summary>
    Private _ActualSection As String = ""
    Private _INI As INI.FileBase
    ''' <summary>
    ''' Declared WithEvents so the AutoLoad handler can swap in the new section object when the
    ''' property file reloads it.
    ''' </summary>
    Private WithEvents _Section As INI.Section
    ''' <summary>
    ''' Watches the list file's folder, filtered to the file name; a change reloads the list.
    ''' </summary>
    Private WithEvents _FileSystemWatcher As New IO.FileSystemWatcher()
    ''' <summary>
    ''' A Changed event is handled only when the file's LastWriteTime is later than this value.
    ''' </summary>
    Private _PictureListFileTime As Date
    ''' <summary>
    ''' Info dialogs still open; the FormClosing handler closes them together with this form.
    ''' </summary>
    Private _InfoDlgs As New List(Of FastDialog)
#End Region

#Region "Declarations"
    Private WithEvents _PictureView As ViewPicture = Nothing
    ''' <summary>
    ''' Lock object that serialises the watcher's Changed handler.
    ''' </summary>
    Private _FSW_SyncLoc As Object = New Object
#End Region

#Region "Form events"

#Region "Created"
    ''' <summary>
    ''' Builds the view and restores its settings, but only stores List and SectionName; the file is
    ''' loaded later in OnShown through the ActualListFile setter.
    ''' </summary>
    Public Sub New(ByVal Parent As Form, ByVal List As String, ByVal SectionName As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        HelpProvider.HelpNamespace = AppFunctions.HelpProvider

        _ListView = New Thumbnail.View(ListViewPictureList, Nothing, staFile, Nothing)
        _INI = AppFunctions.PropertyFile

        _ListView.FileGroups = AppFunctions.FileGroups

        ' Creates the main section first, so the Item call below always finds it.
        If Not _INI.SectionExists(Constanten.FilePropertiesSectionMain) Then _INI.SectionAdd(Constanten.FilePropertiesSectionMain, True)
        _Section = _INI.Item(Constanten.FilePropertiesSectionMain, True)
        _ListView.LoadProperties(_Section)
        _ListView.Mode = Thumbnail.View.ViewMode.PictureList

        ' The three items are in the order Details, List, Small icon;
        ' tscmbView_SelectionChangeCommitted maps indices 0 to 2 to exactly these views.
        With tscmbView.WPComboBoxControl
            Try
                .BeginUpdate()
                .Items.Clear()
                .Items.AddRange({_Resources(ResourceIndex.ViewDetails),
                                 _Resources(ResourceIndex.ViewList),
                                 _Resources(ResourceIndex.ViewSmallIcon)})
            Finally
                .EndUpdate()
            End Try
        End With

        ' Selects the text that matches the view restored by LoadProperties; the Tiles and Large
        ' icon texts are not among the three items.
        Select Case ListViewPictureList.View
            Case View.Details
                tscmbView.SelectedItem = _Resources(ResourceIndex.ViewDetails)
            Case View.Tile
                tscmbView.SelectedItem = _Resources(ResourceIndex.ViewTiles)
            Case View.List
                tscmbView.SelectedItem = _Resources(ResourceIndex.ViewList)
            Case View.LargeIcon
                tscmbView.SelectedItem = _Resources(ResourceIndex.ViewLargeIcon)
            Case View.SmallIcon
                tscmbView.SelectedItem = _Resources(ResourceIndex.ViewSmallIcon)
        End Select

        ' Makes the watcher raise its events on the form's UI thread, so the Changed handler may
        ' update controls directly.
        _FileSystemWatcher.SynchronizingObject = Me

        ' Assigned to the fields and not to the properties, so nothing is loaded before the form
        ' is shown.
        _ActualSection = SectionName
        _ActualListFile = List
    End Sub
#End Region

#Region "Shown"
    ''' <summary>
    ''' Loads the stored list once the window is visible, after the list view has been told it is
    ''' shown.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        _ListView.Shown()

        ToolPictureList.Tag = ""
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(ToolPictureList, 0)
        StatusPictureList.Tag = ""
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(StatusPictureList, 0)

        ' Assigning the property its own value runs the setter, which loads the file, fills the
        ' section combo and arms the watcher.
        ActualListFile = _ActualListFile

        MyBase.OnShown(e)
    End Sub
#End Region

#Region "FormClosing"
    ''' <summary>
    ''' Saves the last list's folder, file and section under the image list keys of the property
    ''' file. MyBase.OnFormClosing raises FormClosing, so frmPictureList_FormClosing runs after
    ''' these keys are written.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)

        With AppFunctions.PropertyFile
            If Not .SectionExists(Constanten.FilePropertiesSectionImageList) Then
                .SectionAdd(Constanten.FilePropertiesSectionImageList)
            End If
            With .Item(Constanten.FilePropertiesSectionImageList)
                If String.IsNullOrEmpty(_ActualListFile) Then
                    ' FilePropertiesKeyName has the same value as FilePropertiesKeyImageList, so
                    ' this removes the stored file name while the stored folder stays.
                    .KeyDelete(Constanten.FilePropertiesKeyName)
                Else
                    .Key(Constanten.FilePropertiesKeyImageListFolder) = IO.Path.GetDirectoryName(_ActualListFile)
                    .Key(Constanten.FilePropertiesKeyImageList) = _ActualListFile
                End If
                If String.IsNullOrEmpty(_ActualSection) Then
                    .KeyDelete(Constanten.FilePropertiesKeyImageListSection)
                Else
                    .Key(Constanten.FilePropertiesKeyImageListSection) = _ActualSection
                End If
            End With
            ' Marks the property file as changed so it gets written; the write itself happens
            ' elsewhere.
            .IsChanged = True
        End With

        MyBase.OnFormClosing(e)
    End Sub
#End Region

#Region "FormClosed"
    ''' <summary>
    ''' Hides and disposes the preview window before the list view; errors while doing so are
    ''' ignored because the form is already being disposed.
    ''' </summary>
    Private Sub frmPictureList_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

        If _PictureView IsNot Nothing Then
            Try
                If Not _PictureView.IsDisposed Then _PictureView.Hide()
                _PictureView.Dispose()
            Catch ex As Exception
            Finally
                _PictureView = Nothing
            End Try
        End If

        If _ListView IsNot Nothing Then
            _ListView.Dispose()
        End If
        _ListView = Nothing
    End Sub


#End Region

#End Region

#Region "Private Routinen"
    ''' <summary>
    ''' The setter loads the list without a dialog (last argument False); on success it refills the
    ''' section combo and watches the file, and on failure it clears the combo and stops watching.
    ''' Afterwards the section tools are enabled only for ".wpml": "C:\a.wpml" enables them,
    ''' "C:\a.txt" disables them but shows the path, and "" disables them and shows "No list
    ''' loaded".
    ''' </summary>
    Public Property ActualListFile As String
        Get
            Return _ActualListFile
        End Get
        Set(ByVal value As String)
            _ActualListFile = value
            Dim ImageLists As String() = Nothing
            If IxteRio.Forms.ImportImageListDialogs.Load(_ListView,
                            _ActualListFile,
                            _ActualSection,
                             ImageLists,
                             False) Then
                With tscImageList
                    Try
                        .BeginUpdate()
                        .Items.Clear()
                        If ImageLists IsNot Nothing Then
                            .Items.AddRange(ImageLists)
                            ' The first name returned with the section names is dropped, so the
                            ' combo lists only the entries after it.
                            .Items.RemoveAt(0)

                            .SelectedItem = _ActualSection
                        End If
                    Finally
                        .EndUpdate()
                    End Try
                End With

                With _FileSystemWatcher
                    Try
                        .BeginInit()
                        ' Setting Path throws when the folder doesn't exist; the empty Catch
                        ' swallows this so the loaded list still shows, only without watching.
                        .Path = System.IO.Path.GetDirectoryName(value)
                        .Filter = System.IO.Path.GetFileName(value)
                        .EnableRaisingEvents = True
                    Catch
                    Finally
                        .EndInit()
                    End Try
                End With
            Else
                ' Nothing is Date.MinValue, so any real write time counts as newer in the Changed
                ' handler.
                _PictureListFileTime = Nothing
                With tscImageList
                    Try
                        .BeginUpdate()
                        .Items.Clear()
                    Finally
                        .EndUpdate()
                    End Try
                End With
                With _FileSystemWatcher
                    Try
                        .BeginInit()
                        .EnableRaisingEvents = False
                    Catch
                    Finally
                        .EndInit()
                    End Try
                End With
            End If

            If String.IsNullOrEmpty(_ActualListFile) Then
                tscImageList.Enabled = False
                tsbSectionAdd.Enabled = False
                tsbSectionDelete.Enabled = False
                tsbEditList.Enabled = False
                staFileList.Text = _Resources(ResourceIndex.StateNoFileLoaded)
            ElseIf IO.Path.GetExtension(_ActualListFile).ToLower = ".wpml" Then
                tscImageList.Enabled = True
                tsbSectionAdd.Enabled = True
                tsbSectionDelete.Enabled = True
                tsbEditList.Enabled = True
                staFileList.Text = _ActualListFile
            Else
                tscImageList.Enabled = False
                tsbSectionAdd.Enabled = False
                tsbSectionDelete.Enabled = False
                tsbEditList.Enabled = False
                staFileList.Text = _ActualListFile
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the section reloads the list view from the same file; the section combo is not
    ''' refilled, because the set of sections is unchanged.
    ''' </summary>
    Public Property ActualSection As String
        Get
            Return _ActualSection
        End Get
        Set(ByVal value As String)
            _ActualSection = value
            IxteRio.Forms.ImportImageListDialogs.Load(_ListView,
                        _ActualListFile,
                        _ActualSection,
                        Nothing,
                        False)
        End Set
    End Property
#End Region

#Region "Coding"
#Region "Toolstrip"

    ''' <summary>
    ''' Removes the selected items; the resulting ListUserChanged event writes the change to the
    ''' list file.
    ''' </summary>
    Private Sub tsbRemoveEntries_Click(sender As Object, e As EventArgs) Handles tsbRemoveEntries.Click
        _ListView.RemoveItems()
    End Sub

    ''' <summary>
    ''' Writes the view's current content back into the active list file and section after a user
    ''' edit, then refills the section combo from the names returned by Save.
    ''' </summary>
    Private Sub _ListView_ListUserChanged() Handles _ListView.ListUserChanged
        Dim imageLists As String() = Nothing
        If IxteRio.Forms.ImportImageListDialogs.Save(_ListView,
                       _ActualListFile,
                       _ActualSection,
                        imageLists,
                        False, True, True) Then
            With tscImageList
                Try
                    .BeginUpdate()
                    .Items.Clear()
                    If imageLists IsNot Nothing Then
                        .Items.AddRange(imageLists)
                        .Items.RemoveAt(0)

                        .SelectedItem = _ActualSection
                    End If
                Finally
                    .EndUpdate()
                End Try
            End With
        End If
        staFileList.Text = _ActualListFile
    End Sub


    Private Sub tscImageList_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles tscImageList.SelectionChangeCommitted
        ' Ignores a commit with no selection, so the section is not set to an empty name.
        If tscImageList.SelectedIndex = -1 Then Exit Sub
        ' Going through the property reloads the pictures of the chosen section.
        ActualSection = CStr(tscImageList.SelectedItem)
    End Sub

    ''' <summary>
    ''' Loads a list with the last argument True, then refills or empties the section combo. The
    ''' section tools end up enabled only for a ".wpml" file, because the Select below overrides the
    ''' empty-name check above it.
    ''' </summary>
    Private Sub tsbPicListLoad_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPicListLoad.Click
        Dim imageLists As String() = Nothing
        If IxteRio.Forms.ImportImageListDialogs.Load(_ListView,
                       _ActualListFile,
                       _ActualSection,
                       imageLists,
                       True) Then
            With tscImageList
                Try
                    .BeginUpdate()
                    .Items.Clear()
                    If imageLists IsNot Nothing Then
                        .Items.AddRange(imageLists)
                        .Items.RemoveAt(0)
                        .SelectedItem = _ActualSection
                    Else
                        .Text = ""
                    End If
                Finally
                    .EndUpdate()
                End Try
            End With
        Else
            With tscImageList
                Try
                    .BeginUpdate()
                    .Items.Clear()
                    .Text = ""
                Finally
                    .EndUpdate()
                End Try
            End With
        End If

        If String.IsNullOrEmpty(_ActualListFile) Then
            tscImageList.Enabled = False
            tsbSectionAdd.Enabled = False
            tsbSectionDelete.Enabled = False
            tsbEditList.Enabled = False
        End If
        ' An empty path has an empty extension, so it also falls into Case Else.
        Select Case IO.Path.GetExtension(_ActualListFile).ToLower
            Case ".wpml"
                tscImageList.Enabled = True
                tsbSectionAdd.Enabled = True
                tsbSectionDelete.Enabled = True
                tsbEditList.Enabled = True
            Case Else
                tscImageList.Enabled = False
                tsbSectionAdd.Enabled = False
                tsbSectionDelete.Enabled = False
                tsbEditList.Enabled = False
        End Select
        staFileList.Text = _ActualListFile
    End Sub

    ''' <summary>
    ''' Saves the shown pictures into the active list file and section, with the last three
    ''' arguments True, False, False, and refreshes the section combo.
    ''' </summary>
    Private Sub tsbPicListSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPicListSave.Click
        Dim imageLists As String() = Nothing
        If IxteRio.Forms.ImportImageListDialogs.Save(_ListView,
                          _ActualListFile,
                          _ActualSection,
                        imageLists,
                        True, False, False) Then
            With tscImageList
                Try
                    .BeginUpdate()
                    .Items.Clear()
                    If imageLists IsNot Nothing Then
                        .Items.AddRange(imageLists)
                        .Items.RemoveAt(0)

                        .SelectedItem = _ActualSection
                    End If
                Finally
                    .EndUpdate()
                End Try
            End With
        End If
        staFileList.Text = _ActualListFile
    End Sub

    ''' <summary>
    ''' Creates a section named by the text typed into the section combo and saves the list into it.
    ''' When only part of the list is selected (say 3 of 10), the user can pick Yes to select all
    ''' first, No to keep the current selection, or Cancel to stop; with all 10 selected no question
    ''' is asked.
    ''' </summary>
    Private Sub tsbSectionAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbSectionAdd.Click
        Dim sectionName As String = tscImageList.Text
        Dim ImageLists As String()

        If String.IsNullOrEmpty(sectionName) Then Exit Sub
        If Not INI.FileBase.TestSectionName(sectionName) Then
            RenraRia.MessageBox.Message.Show(Me,
                                               String.Format(_Resources(ResourceIndex.MsgBoxSectionAddText),
                                                             Environment.NewLine,
                                                             INI.FileBase.SectionNameInvalidLiterals),
                                               "",
                                               eIcon.Exclamation,
                                               eButton.Ok,
                                               eButton.None,
                                               "")
            Exit Sub
        End If

        If _ListView.SelectedFilesCount <> _ListView.ItemCount Then
            Select Case RenraRia.MessageBox.Message.Show(Me,
                                                           _Resources(ResourceIndex.MsgBoxSectionQuestionAddAllImagesText),
                                                           "",
                                                           eIcon.Question,
                                                           RenraRia.MessageBox.eButton.YesNoCancel,
                                                           eButton.Yes,
                                                           "")
                Case eButton.Cancel
                    Exit Sub
                Case eButton.Yes
                    _ListView.SelectAll()
            End Select
        End If

        ' The field is set directly, not through the property, so Save writes the shown pictures
        ' into the new section instead of loading it first.
        _ActualSection = sectionName
        ImageLists = Nothing
        If IxteRio.Forms.ImportImageListDialogs.Save(_ListView,
                       _ActualListFile,
                       _ActualSection,
                      ImageLists,
                      False, False, False) Then
            With tscImageList
                Try
                    .BeginUpdate()
                    .Items.Clear()
                    If ImageLists IsNot Nothing Then
                        .Items.AddRange(ImageLists)
                        .Items.RemoveAt(0)
                        .SelectedItem = _ActualSection
                    End If
                Finally
                    .EndUpdate()
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Deletes the section selected in the combo from the ".wpml" file, then selects the entry at
    ''' the same position or the last one. For sections A, B, C, deleting C (index 2) leaves two
    ''' entries and selects B (index 1); deleting the only entry leaves SelectedIndex at -1 and
    ''' empties the view.
    ''' </summary>
    Private Sub tsbSectionDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbSectionDelete.Click
        Dim objINI As INI.FileBase
        Dim sectionName As String = CStr(tscImageList.SelectedItem)
        Dim ImageLists As String()

        If String.IsNullOrEmpty(sectionName) Then Exit Sub
        If String.IsNullOrEmpty(_ActualListFile) Then Exit Sub

        ' The position is read before the combo is refilled; FindStringExact ignores case.
        Dim sectionNr As Integer = tscImageList.FindStringExact(sectionName)
        If Not IO.Path.GetExtension(_ActualListFile).ToLower.Equals(".wpml") Then Exit Sub
        objINI = New INI.FileBase(_ActualListFile)
        If Not objINI.SectionExists(sectionName) Then Exit Sub
        objINI.SectionDelete(sectionName)
        objINI.Save(False)

        ' Reads the names back from the saved file, so the combo shows what is really stored.
        ImageLists = objINI.Sections(VariantType.Array Or VariantType.String)
        With tscImageList
            Try
                .BeginUpdate()
                .Items.Clear()
                If ImageLists IsNot Nothing Then
                    .Items.AddRange(ImageLists)
                    .Items.RemoveAt(0)
                    If sectionNr >= .Items.Count Then
                        .SelectedIndex = .Items.Count - 1
                    Else
                        .SelectedIndex = sectionNr
                    End If
                    ' A SelectedIndex set in code doesn't raise SelectionChangeCommitted, so the
                    ' new section is loaded here explicitly.
                    Select Case .SelectedIndex
                        Case -1
                            _ListView.CreateItems(New String() {}, Nothing)
                        Case Else
                            ActualSection = CStr(tscImageList.SelectedItem)
                    End Select
                End If
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Renames the section currently loaded (newSection) to the text typed into the combo
    ''' (actSection); for example, with "Holiday" loaded and "Summer" typed, Holiday becomes Summer.
    ''' Each check below stops with a message: empty text, no section loaded, both names equal
    ''' ignoring case, invalid characters in the new name, the new name already in use, or the
    ''' loaded section missing from the file.
    ''' </summary>
    Private Sub tsbEditList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbEditList.Click
        If String.IsNullOrEmpty(_ActualListFile) Then Exit Sub

        Dim actSection As String = tscImageList.Text
        Dim newSection As String = _ActualSection

        If Not IO.Path.GetExtension(_ActualListFile).Equals(".wpml",
                                                            StringComparison.CurrentCultureIgnoreCase) Then Exit Sub

        If String.IsNullOrEmpty(actSection) Then
            RenraRia.MessageBox.Message.Show(Me,
                                               _Resources(ResourceIndex.MsgBoxEditListErrorNoSectionName),
                                               "",
                                               eIcon.Information,
                                               eButton.Ok,
                                               eButton.None,
                                               "")
            Exit Sub
        End If

        If String.IsNullOrEmpty(newSection) Then
            RenraRia.MessageBox.Message.Show(Me,
                                               _Resources(ResourceIndex.MsgBoxEditListErrorNoSectionSelected),
                                               "",
                                               eIcon.Information,
                                               eButton.Ok,
                                               eButton.None,
                                               "")
            Exit Sub
        End If
        If actSection.Equals(newSection, StringComparison.OrdinalIgnoreCase) Then
            RenraRia.MessageBox.Message.Show(Me,
                                               _Resources(ResourceIndex.MsgBoxEditListErrorSourceAndDestinationEqual),
                                               "",
                                               eIcon.Information,
                                               eButton.Ok,
                                               eButton.None,
                                               "")
            Exit Sub
        End If

        If Not INI.FileBase.TestSectionName(actSection) Then
            RenraRia.MessageBox.Message.Show(Me,
                                               String.Format(_Resources(ResourceIndex.MsgBoxEditListErrorSectionInvalidChars),
                                                             Environment.NewLine,
                                                              actSection,
                                                             INI.FileBase.SectionNameInvalidLiterals),
                                               "",
                                               eIcon.Information,
                                               eButton.Ok,
                                               eButton.None,
                                               "")
            Exit Sub
        End If
        Dim objINI As New INI.FileBase(_ActualListFile)
        Try
            If objINI.SectionExists(actSection) Then
                RenraRia.MessageBox.Message.Show(Me,
                                                   String.Format(_Resources(ResourceIndex.MsgBoxEditListErrorSectionExists),
                                                                 actSection),
                                                   "",
                                                   eIcon.Information,
                                                   eButton.Ok,
                                                   eButton.None,
                                                   "")
                Exit Sub
            End If

            ' Only the section's name changes and its entries stay, so _ActualSection is updated
            ' without reloading the list view.
            If objINI.SectionExists(newSection) Then
                objINI.Item(newSection, True).Name = actSection
                objINI.IsChanged = True
                objINI.Save(False)

                Dim imageLists As String() = objINI.Sections(VariantType.Array Or VariantType.String)
                With tscImageList
                    Try
                        .BeginUpdate()
                        .Items.Clear()
                        If imageLists IsNot Nothing Then
                            .Items.AddRange(imageLists)
                            .Items.RemoveAt(0)
                            .SelectedItem = actSection
                            _ActualSection = actSection
                        End If
                    Finally
                        .EndUpdate()
                    End Try
                End With
                ' Exit Sub inside the Try still runs the Finally block.
                Exit Sub
            Else
                RenraRia.MessageBox.Message.Show(Me,
                                                   String.Format(_Resources(ResourceIndex.MsgBoxEditListErrorSectionNotExists),
                                                                 newSection),
                                                   "",
                                                   eIcon.Exclamation,
                                                   eButton.Ok,
                                                   eButton.None,
                                                   "")
            End If
        Catch ex As Exception
            ' Any failure while reading, renaming or saving the file is reported with the error
            ' text, and the list stays as it was before.
            RenraRia.MessageBox.Message.Show(Me,
                                               String.Format(_Resources(ResourceIndex.MsgBoxEditListErrorOccured),
                                                             ex.Message),
                                                _Resources(ResourceIndex.MsgBoxEditListTitleImageListSave),
                                                RenraRia.MessageBox.eIcon.Exclamation,
                                                RenraRia.MessageBox.eButton.Ok,
                                                RenraRia.MessageBox.eButton.None,
                                                "")
        Finally
            objINI = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Index 0 to 2 follow the item order filled in the constructor.
    ''' </summary>
    Private Sub tscmbView_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles tscmbView.SelectionChangeCommitted
        If tscmbView.SelectedIndex = -1 Then Exit Sub
        Select Case tscmbView.SelectedIndex
            Case 0
                ListViewPictureList.View = View.Details
            Case 1
                ListViewPictureList.View = View.List
                ' In List and Small icon views column 0 is made 100 pixels wider than the small
                ' image, for example 116 for 16-pixel icons.
                ListViewPictureList.Columns(0).Width = ListViewPictureList.SmallImageList.ImageSize.Width + 100
                ListViewPictureList.Refresh()
            Case 2
                ListViewPictureList.View = View.SmallIcon
                ListViewPictureList.Columns(0).Width = ListViewPictureList.SmallImageList.ImageSize.Width + 100
        End Select
    End Sub

    Private Sub tsbIxteRioEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbIxteRioEdit.Click
        RaiseEvent List(_ListView.SelectedFiles)
    End Sub
#End Region

#Region "Picture Viewer"
    ''' <summary>
    ''' Works as a toggle: a visible preview is hidden. Otherwise the focused file is opened, files
    ''' with ImageType 0 or lower are skipped, and a preview window is created if there is none or
    ''' it was disposed.
    ''' </summary>
    Private Sub tsbShowPicture_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbShowPicture.Click
        Dim pictureInfo As Thumbnail.PictureInfo = Nothing
        Dim filInfo As FileInfo = _ListView.GetFileFocus(pictureInfo)
        Dim pic As Picture

        If _PictureView IsNot Nothing AndAlso _PictureView.Visible = True Then
            _PictureView.Hide()
            Exit Sub
        End If

        If filInfo Is Nothing Then Exit Sub
        pic = New Picture(filInfo, False, False)
        Try
            If pic.ImageType <= 0 Then Exit Sub

            If _PictureView Is Nothing OrElse
                          _PictureView.IsDisposed Then

                _PictureView = New ViewPicture
                Select Case WindowState
                    Case FormWindowState.Normal
                        _PictureView.StartPosition = FormStartPosition.Manual
                        _PictureView.Left = Left + Width
                        _PictureView.Top = Top
                        _PictureView.Height = Height
                        ' Places the preview to the right with this form's top and height. Because
                        ' \ binds tighter than + and -, the width is Height minus a twelfth of the
                        ' vertical border plus the horizontal border: Height 600, vertical border
                        ' 40 and horizontal border 20 give 600 - 3 + 20 = 617.
                        _PictureView.Width = Height - (_PictureView.Height - _PictureView.ImageView.Height) \ 12 +
                            (_PictureView.Width - _PictureView.ImageView.Width)
                End Select
            End If
            _PictureView.SetPicture(pic, True)
            _PictureView.Show(Me)

        Finally
            ' Runs on every exit, including the early Exit Sub for an unsupported image type.
            If pic IsNot Nothing Then pic.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' While the preview is visible, it follows the file the user focuses in the list view;
    ''' otherwise nothing is loaded.
    ''' </summary>
    Private Sub _ListView_FileFocused(pictureInfo As Thumbnail.PictureInfo) Handles _ListView.FileFocused
        If _PictureView Is Nothing OrElse _PictureView.Visible = False Then Exit Sub

        Dim pic As New Picture(pictureInfo.FileInfo, False, False)
        Try
            If pic.ImageType <= 0 Then Exit Sub

            If _PictureView Is Nothing Then

                _PictureView = New ViewPicture
                Select Case WindowState
                    Case FormWindowState.Normal
                        _PictureView.StartPosition = FormStartPosition.Manual
                        _PictureView.Left = Left + Width
                        _PictureView.Top = Top
                        _PictureView.Height = Height
                        _PictureView.Width = Height - (_PictureView.Height - _PictureView.ImageView.Height) \ 12 +
                            (_PictureView.Width - _PictureView.ImageView.Width)
                End Select
            End If
            _PictureView.SetPicture(pic, True)

        Finally
            If pic IsNot Nothing Then pic.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the toggle button in step when the user closes the preview window.
    ''' </summary>
    Private Sub _PictureView_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles _PictureView.FormClosed
        tsbShowPicture.Checked = False
    End Sub

#End Region
#Region "FileWatcher"
    ''' <summary>
    ''' Runs from MyBase.OnFormClosing after the image list keys are stored. Disposing the watcher
    ''' first stops reloads during shutdown, and the view's settings are saved into _Section last.
    ''' </summary>
    Private Sub frmPictureList_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        _FileSystemWatcher.Dispose()
        _FileSystemWatcher = Nothing

        ' Goes backwards because each Close raises FormClosing, and infoDlg_FormClosing then
        ' removes that dialog from _InfoDlgs; counting down keeps the remaining indices valid.
        For i As Integer = _InfoDlgs.Count - 1 To 0 Step -1
            Try
                _InfoDlgs(i).Close()
            Catch ex As Exception

            End Try
        Next i

        _ListView.SaveProperties(_Section)
    End Sub
    ''' <summary>
    ''' Keeps _Section pointing at the section object the property file reloaded, so SaveProperties
    ''' writes into the current one.
    ''' </summary>
    Private Sub _INI_AutoLoad(sender As Object, e As INI.INIEventArgs) Handles _Section.AutoLoad
        If e.NewSection IsNot Nothing Then
            _Section = e.NewSection
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread because of SynchronizingObject. Changes no newer than
    ''' _PictureListFileTime are ignored; otherwise the selection and focus are saved, the file is
    ''' reloaded through the setter, which also re-arms the watcher, and then restored.
    ''' </summary>
    Private Sub _FileSystemWatcher_Changed(sender As Object, e As IO.FileSystemEventArgs) Handles _FileSystemWatcher.Changed
        SyncLock (_FSW_SyncLoc)
            Dim objFileInfo As New IO.FileInfo(e.FullPath)

            If objFileInfo.LastWriteTime <= _PictureListFileTime Then Exit Sub

            Dim selectedFiles As FileInfo() = Nothing,
            focusedFile As FileInfo = Nothing
            _ListView.SaveSelect(selectedFiles, focusedFile, 0)
            ActualListFile = e.FullPath
            _ListView.RestoreSelect(selectedFiles, focusedFile, -1, True)
        End SyncLock
    End Sub
#End Region
    ''' <summary>
    ''' Opens a non-modal info dialog, owned by this form, for the selected files and tracks it so
    ''' the form can close it later.
    ''' </summary>
    Private Sub tsbInfo_Click(sender As Object, e As EventArgs) Handles tsbInfo.Click
        If _ListView.SelectedFilesCount = 0 Then Exit Sub
        Dim infoDlg As New FastDialog(_ListView.SelectedFiles)
        infoDlg.TopMost = False
        _InfoDlgs.Add(infoDlg)
        AddHandler infoDlg.FormClosing, AddressOf infoDlg_FormClosing
        infoDlg.btnIxteRio.Visible = False
        infoDlg.Show(Me)
    End Sub

    ''' <summary>
    ''' Unhooks the handler and drops the dialog from _InfoDlgs, so the form keeps no reference to
    ''' closed dialogs.
    ''' </summary>
    Private Sub infoDlg_FormClosing(xSender As Object, xe As EventArgs)
        _InfoDlgs.Remove(DirectCast(xSender, FastDialog))
        RemoveHandler DirectCast(xSender, FastDialog).FormClosing, AddressOf infoDlg_FormClosing
    End Sub
#End Region

    ''' <summary>
    ''' Abschnitte und Schlüssel in der Eigenschaftendatei: die Eigenschaften der Listenansicht und die zuletzt
    ''' bearbeitete Bildliste (dieselben Schlüssel, unter denen der Ladedialog der Bildlisten sie sucht).
    ''' </summary>
    Private NotInheritable Class Constanten
        ''' <summary>
        ''' Section of the property file that holds the list view settings loaded in the constructor
        ''' and saved on closing.
        ''' </summary>
        Public Const FilePropertiesSectionMain As String = "frmPictureList"
        Public Const FilePropertiesSectionImageList As String = IxteRio.Forms.ImportImageListDialogs.ptDialog
        ''' <summary>
        ''' Same value as FilePropertiesKeyImageList; OnFormClosing uses it to delete the stored
        ''' file name.
        ''' </summary>
        Public Const FilePropertiesKeyName As String = IxteRio.Forms.ImportImageListDialogs.ptDialogLoadImageList
        Public Const FilePropertiesKeyImageList As String = IxteRio.Forms.ImportImageListDialogs.ptDialogLoadImageList
        Public Const FilePropertiesKeyImageListFolder As String = IxteRio.Forms.ImportImageListDialogs.ptDialogLoadImageListPath
        Public Const FilePropertiesKeyImageListSection As String = IxteRio.Forms.ImportImageListDialogs.ptDialogLoadImageListSection
    End Class

End Class
