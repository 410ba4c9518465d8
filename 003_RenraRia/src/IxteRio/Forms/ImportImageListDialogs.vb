' Loads and saves lists of image files through file dialogs, and applies a loaded list to a
' thumbnail view. Load lets the user pick either an INI-style list with named sections or a plain
' text list of paths. It keeps only entries whose files still exist, then either opens the
' recorded folder with those files selected or builds a view from them. Save writes the view's
' selected or all files into such a list, replacing or merging a section's entries. Both use one
' section of the application's property file to remember the last file and section, and both save
' that file in a Finally block.
Imports System.IO
Imports RenraRia.Localization

Namespace IxteRio.Forms
    <HideModuleName>
    Friend Module ImportImageListDialogs

        ' Abschnitt und Schlüssel der Dialogeinstellungen in der Eigenschaftendatei
        Friend Const ptDialog As String = "ImageListDialog"
        Friend Const ptDialogLoadImageList As String = "LoadImageList"
        ''' <summary>
        ''' The Path and Section keys are written only after a list was applied successfully. The
        ''' Section key is deleted again after a text list is loaded, because text lists have no
        ''' sections.
        ''' </summary>
        Friend Const ptDialogLoadImageListPath As String = "LoadImageListPath"
        Friend Const ptDialogLoadImageListSection As String = "LoadImageListSection"
        Friend Const ptDialogSaveImageList As String = "SaveImageList"
        ''' <summary>
        ''' Save writes these keys only after a successful export, and removes the Section key after
        ''' writing a text list.
        ''' </summary>
        Friend Const ptDialogSaveImageListPath As String = "SaveImageListPath"
        Friend Const ptDialogSaveImageListSection As String = "SaveImageListSection"
        ' vorgeschlagener Ordner der Bildlisten im Datenverzeichnis
        Friend Const ptDataPath As String = "ImageLists"
        ' Schlüssel eines Abschnitts einer Bildliste (wie die Stapelverarbeitung ihre Listen schreibt):
        ' die Dateien, die Ansicht (ViewMode + 1) und der Ordner einer Ordneransicht
        Friend Const ptKeySource As String = "File"
        ''' <summary>
        ''' A section without a Type key is read as -1 by both methods. Load colours such a section
        ''' like any unknown type and refuses to apply it.
        ''' </summary>
        Friend Const ptKeyFixViewType As String = "Type"
        Friend Const ptKeyFixDestinationPath As String = "Path"

        ''' <summary>
        ''' Entry for the section picker in Load. It carries a section name and four colours exposed
        ''' through the ColorListItem interface. Colours stay Color.Empty unless Load assigns them,
        ''' which it does for every type except 1.
        ''' </summary>
        Private Class ColorizeDialogItem : Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem

            Public Property Value As String

            Private _BackColor As Color = Color.Empty
            Public Property BackColor() As Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.BackColor
                Get
                    Return Me._BackColor
                End Get
                Set
                    Me._BackColor = Value
                End Set
            End Property

            Private _ForeColor As Color = Color.Empty
            Public Property ForeColor() As Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.ForeColor
                Get
                    Return Me._ForeColor
                End Get
                Set
                    Me._ForeColor = Value
                End Set
            End Property

            Private _SelectedBackColor As Color = Color.Empty
            Public Property SelectedBackColor() As Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.SelectedBackColor
                Get
                    Return Me._SelectedBackColor
                End Get
                Set
                    Me._SelectedBackColor = Value
                End Set
            End Property

            Private _SelectedForeColor As Color = Color.Empty
            Public Property SelectedForeColor() As Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.SelectedForeColor
                Get
                    Return Me._SelectedForeColor
                End Get
                Set
                    Me._SelectedForeColor = Value
                End Set
            End Property

            ''' <summary>
            ''' The picker shows ToString, so each entry appears under its section name.
            ''' </summary>
            Public Overrides Function ToString() As String
                Return Value
            End Function

        End Class

        ''' <summary>
        ''' Returns True only when a list was applied to View. Cancelling, failed checks and
        ''' unsupported types all return False. ListFile and ListSection are passed in and out: on
        ''' success they hold the file and section used. Sections receives every section name of an
        ''' INI list. If the caller passes ListFile with RestoreOnly False, no dialog is shown and
        ''' the file is dispatched by its extension. With RestoreOnly True the dialog only starts
        ''' preset to that file and section.
        ''' </summary>
        Public Function Load(View As Thumbnail.View,
                             Optional ByRef ListFile As String = Nothing,
                             Optional ByRef ListSection As String = Nothing,
                             Optional ByRef Sections() As String = Nothing,
                             Optional RestoreOnly As Boolean = False
                             ) As Boolean
            ' The Finally at the end saves this property file on every exit, including cancel,
            ' error messages and early returns.
            Dim Sci As INI.FileBase = AppFunctions.PropertyFile()
            Try
                ' The dialog section is created first so that the indexer on the next line finds
                ' it.
                If Not Sci.SectionExists(ptDialog) Then Sci.SectionAdd(ptDialog, True)
                Dim DialogSection As INI.Section = Sci(ptDialog, True)
                With DialogSection

                    ' The suggested start folder is ImageLists under the data directory. If that
                    ' folder cannot be created, My Documents is used instead, so the dialog still
                    ' gets a start folder.
                    Dim Dataname As String = System.IO.Path.Combine(AppFunctions.DataPath(), ptDataPath)
                    If Not Directory.Exists(Dataname) Then
                        Try
                            Directory.CreateDirectory(Dataname)
                        Catch e As Exception
                            Dataname = RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.MyDocuments)
                        End Try
                    End If

                    ' KeyExt returns its second argument when the key is absent. On a first run
                    ' the dialog therefore starts in the folder chosen above, with no file or
                    ' section preselected.
                    Dim FileDir As String = .KeyExt(ptDialogLoadImageList, Dataname)
                    Dim FileName As String = .KeyExt(ptDialogLoadImageList, String.Empty)
                    Dim Section As String = .KeyExt(ptDialogLoadImageListSection, String.Empty)

                    Using OpenDialog As New OpenFileDialog
                        With OpenDialog
                            ' The caller's file only presets the dialog when its folder still
                            ' exists. Otherwise the stored defaults stay in place.
                            If Not String.IsNullOrEmpty(ListFile) Then
                                If Not RestoreOnly Then GoTo NoImageList
                                If Directory.Exists(IO.Path.GetDirectoryName(ListFile)) Then
                                    FileDir = IO.Path.GetDirectoryName(ListFile)
                                    FileName = ListFile
                                    Section = ListSection
                                End If
                            End If

                            .Title = ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleLoadImageList)
                            .InitialDirectory = FileDir

                            ' The filter has four entries and FilterIndex is 1-based. The cases 1
                            ' to 4 below therefore mean INI lists, dia files, text lists and all
                            ' files, in that order.
                            .Filter =
                                String.Format("{0} (*.ini,*.meta)|*.ini;*.meta|{1} (*.dia)|*.dia|{2} (*.txt,*.list)|*.txt;*.list|{3} (*.*)|*.*",
                                              ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgImageLists),
                                              ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgDiaFiles),
                                              ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgTextLists),
                                              ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgAllFiles))
                            .DefaultExt = "ini"

                            ' The previous file's extension preselects the filter entry. Only
                            ' ".ini", ".dia" and ".txt" have their own case. For example,
                            ' "urlaub.meta" or "fotos.list" land on entry 4, the all-files entry,
                            ' from where the dispatch below asks for the format.
                            If Not String.IsNullOrEmpty(FileName) Then
                                Select Case System.IO.Path.GetExtension(FileName).ToLower
                                    Case ".ini"
                                        .FilterIndex = 1
                                    Case ".dia"
                                        .FilterIndex = 2
                                    Case ".txt"
                                        .FilterIndex = 3
                                    Case Else
                                        .FilterIndex = 4
                                End Select
                                ' Substring(1) drops the dot, so ".dia" becomes "dia". A name
                                ' without an extension makes Substring(1) throw on the empty
                                ' extension; the exception is swallowed and DefaultExt stays
                                ' "ini".
                                Try : .DefaultExt = System.IO.Path.GetExtension(FileName).ToLower.Substring(1) : Catch : End Try
                            End If

                            .FileName = FileName
                            .CheckFileExists = True
                            .CheckPathExists = True
                            .AddExtension = True
                            .RestoreDirectory = True
                            .DereferenceLinks = True
                            .Multiselect = False
                            .SupportMultiDottedExtensions = True
                            .ValidateNames = True

                            ' The dialog result is compared as an integer. OK falls through.
                            ' Cancel leaves with the function's default value False, and any other
                            ' result returns False explicitly. Both exits pass through the
                            ' Finally.
                            Select Case CType(.ShowDialog(View.Form), Int32)
                                Case Windows.Forms.DialogResult.OK
                                Case Windows.Forms.DialogResult.Cancel : Exit Function
                                Case Else : Return False
                            End Select

                            ' The filter entry chosen in the dialog decides how the file is read,
                            ' not the file's extension. For example, "bilder.txt" picked under the
                            ' INI entry is parsed as an INI list.
                            Select Case .FilterIndex

                                Case 1 'INI
                                    ListFile = .FileName
' This label is also reached by jumps from the all-files branch and from the no-dialog path; in
' both, ListFile is already set.
Import_IniFile:
                                    Dim cIni As New INI.FileBase(ListFile)

                                    ' Only unencoded lists are read. Any other CodeType shows the
                                    ' FileEncrypted message, with the file name in the title, and
                                    ' returns False.
                                    If cIni.CodeType = INI.CodeType.UnCoded Then
                                        ' The picker is shown only when no section was requested
                                        ' or the requested one is absent from the file. An absent
                                        ' requested name is still handed to the picker as its
                                        ' preselected value.
                                        If String.IsNullOrEmpty(ListSection) OrElse Not cIni.SectionExists(ListSection) Then
                                            If Not String.IsNullOrEmpty(ListSection) Then Section = ListSection

                                            ' The sections are fetched as Section objects, not
                                            ' names, so that each one's Type key can be read for
                                            ' colouring.
                                            Dim cSecs() As INI.Section = DirectCast(cIni.Sections(VariantType.Array Or VariantType.Object), INI.Section())
                                            Dim DialogItems As New List(Of ColorizeDialogItem)
                                            Dim cItem As ColorizeDialogItem
                                            For Each cSec As INI.Section In cSecs
                                                ' Sections with an empty name are never offered in
                                                ' the picker.
                                                If String.IsNullOrEmpty(cSec.Name) Then Continue For
                                                ' Colours by Type: 1 plain, 2 light cyan, 3 navajo
                                                ' white with maroon selection. Any other value,
                                                ' including a missing key (-1), gets light salmon
                                                ' with maroon selection.
                                                Select Case cSec.KeyExt(ptKeyFixViewType, -1)
                                                    Case 1
                                                        cItem = New ColorizeDialogItem
                                                        With cItem : .Value = cSec.Name : End With
                                                        DialogItems.Add(cItem) : cItem = Nothing
                                                    Case 2
                                                        cItem = New ColorizeDialogItem
                                                        With cItem : .Value = cSec.Name : .BackColor = Color.LightCyan : .ForeColor = Color.Black : End With
                                                        DialogItems.Add(cItem) : cItem = Nothing
                                                    Case 3
                                                        cItem = New ColorizeDialogItem
                                                        With cItem : .Value = cSec.Name : .BackColor = Color.NavajoWhite : .ForeColor = Color.Black : .SelectedBackColor = Color.Maroon : .SelectedForeColor = Color.White : End With
                                                        DialogItems.Add(cItem) : cItem = Nothing
                                                    Case Else
                                                        cItem = New ColorizeDialogItem
                                                        With cItem : .Value = cSec.Name : .BackColor = Color.LightSalmon : .ForeColor = Color.Black : .SelectedBackColor = Color.Maroon : .SelectedForeColor = Color.White : End With
                                                        DialogItems.Add(cItem) : cItem = Nothing
                                                End Select
                                            Next
                                            ' The picker's result replaces ListSection. If nothing
                                            ' is chosen, the result is empty and the next line
                                            ' returns False.
                                            ListSection = RenraRia.Dialog.Listen.ListenAuswahl(View.Form, DialogItems.ToArray, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSelectImageList), False, Section, Nothing)
                                        End If

                                        If String.IsNullOrEmpty(ListSection) Then Return False
                                        With cIni(ListSection, True)
                                            ' Sections returns the names of all sections in the
                                            ' file, not just the chosen one.
                                            Sections = DirectCast(cIni.Sections(VariantType.Array Or VariantType.String), String())
                                            cIni.INIType = INI.Typ.FixFoto
                                            Dim Files As New List(Of RenraRia.File.FileInfo)
                                            ' KeyPos yields the position of every File key, so one
                                            ' section lists many files under the same key name.
                                            ' Entries whose file no longer exists are dropped
                                            ' without notice; the rest keep their order.
                                            For Each Pos As Int32 In .KeyPos(ptKeySource)
                                                Dim f As RenraRia.File.FileInfo = RenraRia.File.FileInfo.Create(.Key(Pos).Value)
                                                If f.Exists Then Files.Add(f)
                                            Next
                                            ' Type 1 opens a folder and restores a selection in
                                            ' it. Type 2 builds a new view named after the
                                            ' section. Every other type is reported as
                                            ' unsupported.
                                            Select Case .KeyExt(ptKeyFixViewType, -1)
                                                Case 1
                                                    ' The folder comes from the Path key, or else from
                                                    ' the first surviving file's directory. For example,
                                                    ' with no Path and files "D:\A\1.jpg" and
                                                    ' "D:\B\2.jpg", D:\A is opened while both files are
                                                    ' passed to RestoreSelect. With no Path and no
                                                    ' surviving file, a message is shown and False is
                                                    ' returned.
                                                    Dim Destination As String = .KeyExt(ptKeyFixDestinationPath, String.Empty)
                                                    If String.IsNullOrEmpty(Destination) Then
                                                        If Not Files.Count > 0 Then
                                                            RenraRia.MessageBox.Message.Show(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.NotDetectDestPathOfDirList), ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleLoadImageList), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                                                            Return False
                                                        End If
                                                        Destination = Files(0).DirectoryName
                                                    End If
                                                    View.ViewPath(Destination)
                                                    If Files.Count > 0 Then
                                                        ' The first surviving file gets the focus, then the
                                                        ' selection is restored over all surviving files
                                                        ' with that file as the anchor.
                                                        View.SetFileFocus(Files(0).FullName, False, False)
                                                        View.RestoreSelect(Files.ToArray,
                                                                        Files(0), -1,
                                                                        True)
                                                    End If

                                                Case 2 : View.CreateItems(Files.ToArray, ListSection)
                                                Case Else
                                                    RenraRia.MessageBox.Message.Show(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TypeNotSupported), ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleLoadImageList), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                                                    Return False
                                            End Select
                                        End With

                                        ' These values are remembered only after the list was
                                        ' applied. IsChanged lets the Save in the Finally write
                                        ' them.
                                        DialogSection.Key(ptDialogLoadImageListPath) = IO.Path.GetDirectoryName(ListFile)
                                        DialogSection.Key(ptDialogLoadImageListSection) = ListSection
                                        DialogSection.Key(ptDialogLoadImageList) = ListFile
                                        Sci.IsChanged = True
                                        Return True

                                    Else
                                        RenraRia.MessageBox.Message.Show(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.FileEncrypted), String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleLoadImageList), " : ", IO.Path.GetFileName(ListFile)), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                                        Return False
                                    End If

                                Case 2, 3
                                    ListFile = .FileName
                                    Dim Files() As String
' Also reached from the all-files path. ReadAllLines lies outside the Try below, so an exception
' while reading propagates to the caller; the Finally still saves the property file.
Import_TextFile_ReadTextFile:       Files = IO.File.ReadAllLines(ListFile)

                                    ' Each line is treated as a full path, and lines naming no
                                    ' existing file, blank lines included, are dropped. For
                                    ' example, the lines "C:\a.jpg", "" and "C:\weg.jpg" yield
                                    ' only "C:\a.jpg" if only that file exists.
                                    Dim NewFiles As New List(Of String)
                                    Try
                                        For Each Str As String In Files
                                            If IO.File.Exists(Str) Then NewFiles.Add(Str)
                                        Next
                                    Catch ex As Exception
                                        RenraRia.MessageBox.Message.Show(String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.ReadError), Environment.NewLine, ex.Message), String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleLoadImageList), " : ", IO.Path.GetFileName(ListFile)), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                                        Return False
                                    End Try
                                    DialogSection.Key(ptDialogLoadImageListPath) = IO.Path.GetDirectoryName(ListFile)
                                    ' Text lists have no sections, so the stored section key is
                                    ' removed and ListSection comes back as Nothing.
                                    DialogSection.KeyDelete(ptDialogLoadImageListSection)
                                    DialogSection.Key(ptDialogLoadImageList) = ListFile
                                    ' The new view is named after the list's file name, without
                                    ' its folder.
                                    View.CreateItems(NewFiles.ToArray, IO.Path.GetFileName(ListFile))
                                    ListSection = Nothing : Return True

                                Case 4
                                    ListFile = .FileName
' Also the target of the jump at the top when the caller supplied ListFile without RestoreOnly.
NoImageList:
                                    ' ".ini" goes to the INI branch, and ".dia" or ".txt" go to
                                    ' the text branch. Every other extension, including ".meta"
                                    ' and ".list", asks the user for the format. Index 0 means
                                    ' INI, and 1 or 2 mean text. Any other answer leaves this
                                    ' Select and ends with False below.
                                    Select Case System.IO.Path.GetExtension(ListFile).ToLower
                                        Case ".ini"
                                            GoTo Import_IniFile
                                        Case ".dia", ".txt"
                                            GoTo Import_TextFile_ReadTextFile
                                        Case Else
                                            Select Case RenraRia.Dialog.Listen.ListenAuswahlToIndex(View.Form, {String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgImageLists), " (*.ini,*.meta)"), String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgDiaFiles), " (*.dia)"), String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgTextLists), " (*.txt,*.list)")}, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.SelectFormat))
                                                Case 0 : GoTo Import_IniFile
                                                Case 1 : GoTo Import_TextFile_ReadTextFile
                                                Case 2 : GoTo Import_TextFile_ReadTextFile
                                            End Select
                                    End Select

                            End Select

                        End With
                    End Using

                End With
                ' Reached when the format question yields no usable index, or when the filter
                ' index is outside 1 to 4.
                Return False

            Finally
                Sci.Save(False)
            End Try

        End Function

        ''' <summary>
        ''' Writes the view's files into a list chosen in a save dialog. Returns True only when the
        ''' list file was written. FilesFromContextMenu selects all files of the view instead of the
        ''' selected ones. ReplaceList True replaces a section's File entries, while False merges
        ''' them with the existing ones. ListFile, ListSection and RestoreOnly behave as in Load.
        ''' Sections receives all section names after an INI export.
        ''' </summary>
        Public Function Save(View As Thumbnail.View,
                             Optional ByRef ListFile As String = Nothing,
                             Optional ByRef ListSection As String = Nothing,
                             Optional ByRef Sections() As String = Nothing,
                             Optional RestoreOnly As Boolean = False,
                             Optional ReplaceList As Boolean = False,
                             Optional FilesFromContextMenu As Boolean = False
                             ) As Boolean
            Dim Files() As RenraRia.File.FileInfo
            Dim Sci As INI.FileBase = AppFunctions.PropertyFile()

            If FilesFromContextMenu Then
                Files = View.Files
            Else
                Files = View.SelectedFiles
            End If

            ' This check comes before the Try, so an empty file set returns without saving the
            ' property file.
            If Not Files.Length > 0 Then
                RenraRia.MessageBox.Message.Show(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.NoFilesForExportSelected), ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSaveImageList), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                Return False
            End If

            Try
                If Not Sci.SectionExists(ptDialog) Then Sci.SectionAdd(ptDialog, True)
                Dim DialogSection As INI.Section = Sci(ptDialog, True)
                With DialogSection

                    Dim Dataname As String = System.IO.Path.Combine(AppFunctions.DataPath(), ptDataPath)
                    If Not Directory.Exists(Dataname) Then
                        Try
                            Directory.CreateDirectory(Dataname)
                        Catch e As Exception
                            Dataname = RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.MyDocuments)
                        End Try
                    End If

                    ' Defaults come from the last successful save; missing keys give the folder
                    ' from above and no preselected file or section.
                    Dim FileDir As String = .KeyExt(ptDialogSaveImageList, Dataname)
                    Dim FileName As String = .KeyExt(ptDialogSaveImageList, String.Empty)
                    Dim Section As String = .KeyExt(ptDialogSaveImageListSection, String.Empty)

                    Using SaveDialog As New SaveFileDialog
                        With SaveDialog
                            ' As in Load, a caller file either skips the dialog or presets it.
                            ' Here the caller's section replaces the stored one only when it is
                            ' not empty.
                            If Not String.IsNullOrEmpty(ListFile) Then
                                If Not RestoreOnly Then GoTo NoImageList
                                If Directory.Exists(IO.Path.GetDirectoryName(ListFile)) Then
                                    FileDir = IO.Path.GetDirectoryName(ListFile)
                                    FileName = ListFile
                                    If Not String.IsNullOrEmpty(ListSection) Then
                                        Section = ListSection
                                    End If
                                End If
                            End If

                            .Title = ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSaveImageList)
                            .InitialDirectory = FileDir

                            .Filter = String.Format("{0} (*.ini,*.meta)|*.ini;*.meta|{1} (*.dia)|*.dia|{2} (*.txt,*.list)|*.txt;*.list|{3} (*.*)|*.*",
                                                    ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgImageLists),
                                                    ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgDiaFiles),
                                                    ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgTextLists),
                                                    ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgAllFiles))
                            .DefaultExt = "ini"

                            If Not String.IsNullOrEmpty(FileName) Then
                                Select Case System.IO.Path.GetExtension(FileName).ToLower
                                    Case ".ini"
                                        .FilterIndex = 1
                                    Case ".dia"
                                        .FilterIndex = 2
                                    Case ".txt"
                                        .FilterIndex = 3
                                    Case Else
                                        .FilterIndex = 4
                                End Select
                                Try : .DefaultExt = System.IO.Path.GetExtension(FileName).ToLower.Substring(1) : Catch : End Try
                            End If

                            .FileName = FileName
                            ' CheckFileExists is off so a new list name can be typed. The
                            ' overwrite prompt is off because the text branch asks itself, and the
                            ' INI branch adds to an existing file rather than overwriting it.
                            .CheckFileExists = False
                            .CheckPathExists = True
                            .AddExtension = True
                            .RestoreDirectory = True
                            .DereferenceLinks = True
                            .SupportMultiDottedExtensions = True
                            .OverwritePrompt = False
                            .ValidateNames = True
0:
                            Select Case CType(.ShowDialog(View.Form), Int32)
                                Case Windows.Forms.DialogResult.OK
                                Case Windows.Forms.DialogResult.Cancel : Return False
                                Case Else : Return False
                            End Select

                            ' ListFile is taken from the dialog before dispatch, so every branch
                            ' writes to the file the user picked.
                            ListFile = .FileName
                            Select Case .FilterIndex
                                Case 1 'INI
Export_IniFile:
                                    ' A missing list file is first created and saved empty, then
                                    ' reopened from disk. The steps below then work the same for
                                    ' new and existing files.
                                    Dim ImageList As New INI.FileBase()
                                    If Not File.Exists(ListFile) Then
                                        ImageList.Create(ListFile)
                                        ImageList.Save(False)
                                    End If
                                    ImageList = New INI.FileBase(ListFile)
                                    ' As in Load, only unencoded lists are written. Any other
                                    ' CodeType shows FileEncrypted and returns False.
                                    If ImageList.CodeType = INI.CodeType.UnCoded Then

                                        ' Reversing, shrinking the upper bound by one and
                                        ' reversing again removes the first section name and keeps
                                        ' the rest in order. For example, ["A", "B", "C"] becomes
                                        ' ["B", "C"].
                                        Dim SectionNames() As String = DirectCast(ImageList.Sections(VariantType.Array Or VariantType.String), String())
                                        Array.Reverse(SectionNames)
                                        ReDim Preserve SectionNames(SectionNames.GetUpperBound(0) - 1)
                                        Array.Reverse(SectionNames)

                                        ' In folder-list mode, the first file's folder is proposed
                                        ' as the section name.
                                        If View.Mode = Thumbnail.View.ViewMode.DirectoryList Then Section = Files(0).DirectoryName

                                        ' The picker runs only when no section was supplied. Here
                                        ' its fourth argument is True, where Load passes False. An
                                        ' empty result returns False. A name that TestSectionName
                                        ' rejects shows a message and reopens the picker.
                                        If String.IsNullOrEmpty(ListSection) Then
Export_IniFile_AddNewSection:
                                            ListSection = RenraRia.Dialog.Listen.ListenAuswahl(View.Form, SectionNames, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSelectImageList), True, Section, Nothing)

                                            If String.IsNullOrEmpty(ListSection) Then Return False
                                            If Not INI.FileBase.TestSectionName(ListSection) Then
                                                RenraRia.MessageBox.Message.Show(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.SectionNameNotValid), ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSelectImageList), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                                                GoTo Export_IniFile_AddNewSection
                                            End If
                                        End If

                                        ' A new section gets Type set to the view mode plus one
                                        ' and, for folder lists, Path set to the first file's
                                        ' folder. An existing section keeps its keys and is
                                        ' checked below.
                                        If Not ImageList.SectionExists(ListSection) Then
                                            ImageList.SectionAdd(ListSection, True)
                                            With ImageList(ListSection, True)
                                                .INIType = INI.Typ.FixFoto

                                                ' For example, a mode whose value is 1 is stored as
                                                ' Type "2".
                                                .KeyAdd(ptKeyFixViewType, (CInt(View.Mode) + 1).ToString(), String.Empty)
                                                If View.Mode = Thumbnail.View.ViewMode.DirectoryList Then .KeyAdd(ptKeyFixDestinationPath, Files(0).DirectoryName, String.Empty)
                                            End With

                                        End If

                                        With ImageList(ListSection, True)

                                            ' The stored type must equal the view mode plus one.
                                            ' Retry returns to the picker, even when the caller
                                            ' supplied the section. Cancel returns False, and any
                                            ' other button continues. In the message, type 1 is
                                            ' named as a folder list, type 2 as an image list, and
                                            ' every other type with the FTPList text.
                                            Dim ListType As Int32 = .KeyExt(ptKeyFixViewType, -1)
                                            If CInt(View.Mode) + 1 <> ListType Then
                                                Select Case RenraRia.MessageBox.Message.Show(String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.ImageListTypeNotCompatible), Environment.NewLine, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.List), ": ", CStr(IIf(ListType = 1, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DirectoryList), IIf(ListType = 2, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.ImageList), ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.FTPList)))), Environment.NewLine, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.Display), ": ", CStr(IIf(View.Mode = Thumbnail.View.ViewMode.DirectoryList, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DirectoryList), ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.ImageList))), Environment.NewLine, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.SelectOtherList)), ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSaveImageList), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.RetryCancel, RenraRia.MessageBox.eButton.None, String.Empty)
                                                    Case RenraRia.MessageBox.eButton.Retry : GoTo Export_IniFile_AddNewSection
                                                    Case RenraRia.MessageBox.eButton.Cancel : Return False
                                                End Select
                                            End If

                                            'Pfad prüfen?
                                            Select Case View.Mode
                                                ' In folder-list mode, the stored Path must equal
                                                ' the first file's folder. String.Equals is ordinal
                                                ' and case-sensitive, so "C:\Bilder" against
                                                ' "C:\bilder" triggers the prompt. A section created
                                                ' just above always passes, because its Path was
                                                ' written from the same folder.
                                                Case Thumbnail.View.ViewMode.DirectoryList
                                                    Dim Destination As String = .KeyExt(ptKeyFixDestinationPath, String.Empty)
                                                    If Not Destination.Equals(Files(0).DirectoryName) Then
                                                        Select Case RenraRia.MessageBox.Message.Show(String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.PathNotCongruent), " ", ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.SelectOtherList)), ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSaveImageList), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.RetryCancel, RenraRia.MessageBox.eButton.None, String.Empty)
                                                            Case RenraRia.MessageBox.eButton.Retry : GoTo Export_IniFile_AddNewSection
                                                            Case RenraRia.MessageBox.eButton.Cancel : Return False
                                                        End Select
                                                    End If
                                            End Select

                                            ' The dialog settings are recorded before the File
                                            ' entries are rewritten. The list file itself is
                                            ' written only at the end of this branch.
                                            DialogSection.Key(ptDialogSaveImageListPath) = IO.Path.GetDirectoryName(ListFile)
                                            DialogSection.Key(ptDialogSaveImageListSection) = ListSection
                                            DialogSection.Key(ptDialogSaveImageList) = ListFile
                                            Sci.IsChanged = True

                                            ImageList.INIType = INI.Typ.FixFoto
                                            ' With ReplaceList, every File key is deleted and the
                                            ' view's files are written in their current order.
                                            If ReplaceList Then
                                                .KeyDelete(ptKeySource)
                                                .KeyAdd(ptKeySource, RenraRia.File.FileSystemInfo.toStringArray(Files))
                                            Else
                                                ' Merging keeps existing entries whose file still
                                                ' exists, in order, then appends new files not yet
                                                ' present. Contains is case-sensitive. For example,
                                                ' [a, b (missing), c] merged with [c, d] gives [a,
                                                ' c, d]. All File keys are then deleted and
                                                ' rewritten in that order.
                                                Dim SortedFileList As New List(Of String)
                                                Dim PossToDelete() As Int32 = .KeyPos(ptKeySource)
                                                For Each Pos As Int32 In PossToDelete
                                                    Dim sFile As String = .Key(Pos).Value
                                                    If File.Exists(sFile) Then SortedFileList.Add(sFile)
                                                Next
                                                For Each cFile As RenraRia.File.FileInfo In Files
                                                    Dim sFile As String = cFile.FullName
                                                    If Not SortedFileList.Contains(sFile) Then SortedFileList.Add(sFile)
                                                Next
                                                .KeyDelete(ptKeySource)
                                                .KeyAdd(ptKeySource, SortedFileList.ToArray)
                                            End If
                                            ' Sections is read after the change, so it includes a
                                            ' newly added section.
                                            Sections = DirectCast(ImageList.Sections(VariantType.Array Or VariantType.String), String())

                                        End With

                                        ' IsChanged makes Save write the list. An exception while
                                        ' writing passes to the caller after the Finally has saved
                                        ' the property file.
                                        ImageList.IsChanged = True
                                        ImageList.Save(False)
                                        Return True

                                    Else
                                        RenraRia.MessageBox.Message.Show(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.FileEncrypted), String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSaveImageList), " : ", IO.Path.GetFileName(ListFile)), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                                        Return False
                                    End If

                                Case 2, 3
Export_TextFile:
                                    ' For an existing text list, Yes overwrites it, No reopens the
                                    ' save dialog through label 0, and Cancel returns False.
                                    If IO.File.Exists(ListFile) Then
                                        Select Case RenraRia.MessageBox.Message.Show(String.Format(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.ListExistsAskRetry), ListFile, Environment.NewLine), ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSaveImageList), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.None, String.Empty)
                                            Case RenraRia.MessageBox.eButton.Yes
                                            Case RenraRia.MessageBox.eButton.No : GoTo 0
                                            Case RenraRia.MessageBox.eButton.Cancel : Return False
                                        End Select
                                    End If

                                    Try
                                        ' Writes one full path per line, which is the format
                                        ' Load's text branch reads back.
                                        IO.File.WriteAllLines(ListFile, RenraRia.File.FileSystemInfo.toStringArray(Files))
                                    Catch ex As Exception
                                        RenraRia.MessageBox.Message.Show(String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.WriteError), Environment.NewLine, ex.Message), String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.TitleSaveImageList), " : ", IO.Path.GetFileName(ListFile)), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                                        Return False
                                    End Try

                                    ' Text lists have no sections, so the stored section key is
                                    ' removed.
                                    DialogSection.Key(ptDialogSaveImageListPath) = IO.Path.GetDirectoryName(ListFile)
                                    DialogSection.KeyDelete(ptDialogSaveImageListSection)
                                    DialogSection.Key(ptDialogSaveImageList) = ListFile
                                    Return True

                                Case 4
' Same extension dispatch as in Load. This label is also the target of the jump at the top when
' the caller supplied ListFile without RestoreOnly.
NoImageList:
                                    Select Case System.IO.Path.GetExtension(ListFile).ToLower
                                        Case ".ini"
                                            GoTo Export_IniFile
                                        Case ".dia", ".txt"
                                            GoTo Export_TextFile
                                        Case Else
                                            Select Case RenraRia.Dialog.Listen.ListenAuswahlToIndex(View.Form, {String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgImageLists), " (*.ini,*.meta)"), String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgDiaFiles), " (*.dia)"), String.Concat(ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.DlgTextLists), " (*.txt,*.list)")}, ImportImageListDialogsLanguageResource.ResourceString(ImportImageListDialogsLanguageResource.ResourceIndex.SelectFormat))
                                                Case 0 : GoTo Export_IniFile
                                                Case 1 : GoTo Export_TextFile
                                                Case 2 : GoTo Export_TextFile
                                            End Select
                                    End Select

                            End Select

                        End With
                    End Using

                End With
                ' Reached when the format question yields no index from 0 to 2, or when the filter
                ' index is outside 1 to 4.
                Return False

            Finally
                Sci.Save(False)
            End Try

        End Function

        ''' <summary>
        ''' Supplies the dialog texts by ResourceIndex. _Resources is filled once when the class is
        ''' first used. It can later be replaced through the ILocalizationResource members
        ''' SetCultureData and SetCurrentCultureName. Array position equals the enum value
        ''' throughout.
        ''' </summary>
        Private Class ImportImageListDialogsLanguageResource : Implements ILocalizationResource

            Private Shared WithEvents _LocalizationBase As LanguageResourceBase
            ''' <summary>
            ''' The index is used directly as an array position, so it must lie within the 24 slots.
            ''' </summary>
            Public Shared Function ResourceString(enumIndex As ResourceIndex) As String
                Return _Resources(CInt(enumIndex))
            End Function
            ''' <summary>
            ''' Chooses strings by the first two letters of the culture name, so "de-AT" and "de-DE"
            ''' both get the German set, and every other culture gets the second array.
            ''' enuRealCultureName reports the branch chosen; callers that don't need it pass
            ''' Nothing.
            ''' </summary>
            Public Shared Function GetLocalResources(enuCultureName As String,
                                                     ByRef enuRealCultureName As String) As String()
                Select Case Strings.Left(enuCultureName, 2)
                    Case "de"
                        ' The slots follow the enum order. Slot 22 is a format string whose {0}
                        ' receives the list path when Save asks before overwriting.
                        Dim arrstrReturn(23) As String
                        arrstrReturn(0) = "Metadateien importieren"
                        arrstrReturn(1) = "Metadateien (*.ini,*.meta)"
                        arrstrReturn(2) = "Diashow à los Yelow (*.dia)"
                        arrstrReturn(3) = "Listen (*.txt,*.list)"
                        arrstrReturn(4) = "alle Dateien (*.*)"
                        arrstrReturn(5) = "Liste auswählen"
                        arrstrReturn(6) = "Zielpfad für Dateiliste wurde nicht ermittelt."
                        arrstrReturn(7) = "Typ wird nicht unterstützt."
                        arrstrReturn(8) = "Datei verschlüsselt"
                        arrstrReturn(9) = "Fehler beim Lesen der Datei."
                        arrstrReturn(10) = "Dateityp wählen"
                        arrstrReturn(11) = "Metadateien exportieren"
                        arrstrReturn(12) = "Es sind keine Dateien zum exportieren ausgewählt."
                        arrstrReturn(13) = "Name der Sektion ist nicht gültig."
                        arrstrReturn(14) = "Metadatei ist nicht kompatibel."
                        arrstrReturn(15) = "Liste"
                        arrstrReturn(16) = "Ansicht"
                        arrstrReturn(17) = "Der Ornderpfad ist nicht kongruent."
                        arrstrReturn(18) = "Wählen Sie eine andere Liste."
                        arrstrReturn(19) = "Ordnerliste"
                        arrstrReturn(20) = "Metadatei"
                        arrstrReturn(21) = "Sammeldiagramm"
                        arrstrReturn(22) = "Die Datei existiert bereits." & vbLf & "{0}" & vbLf & vbLf & "Die Datei wird überschrieben."
                        arrstrReturn(23) = "Fehler beim Schreiben der Datei."
                        enuRealCultureName = "de"
                        Return arrstrReturn

                    Case Else
                        ' This array has the same 24 slots, so indexing by enum works for every
                        ' culture.
                        Dim arrstrReturn(23) As String
                        arrstrReturn(0) = ""
                        arrstrReturn(1) = ""
                        arrstrReturn(2) = ""
                        arrstrReturn(3) = ""
                        arrstrReturn(4) = ""
                        arrstrReturn(5) = ""
                        arrstrReturn(6) = ""
                        arrstrReturn(7) = ""
                        arrstrReturn(8) = ""
                        arrstrReturn(9) = ""
                        arrstrReturn(10) = ""
                        arrstrReturn(11) = ""
                        arrstrReturn(12) = ""
                        arrstrReturn(13) = ""
                        arrstrReturn(14) = ""
                        arrstrReturn(15) = ""
                        arrstrReturn(16) = ""
                        arrstrReturn(17) = ""
                        arrstrReturn(18) = ""
                        arrstrReturn(19) = ""
                        arrstrReturn(20) = ""
                        arrstrReturn(21) = ""
                        arrstrReturn(22) = ""
                        arrstrReturn(23) = ""
                        enuRealCultureName = ""
                        Return arrstrReturn

                End Select
            End Function
            ''' <summary>
            ''' _CurrentCultureName stays Nothing until GetResources or one of the setters assigns
            ''' it. Until then, GetCurrentCultureName derives the name from the application culture.
            ''' </summary>
            Private Shared _CurrentCultureName As String
            Private Shared ReadOnly _ResourceClassName As String = ""
            ''' <summary>
            ''' Shared field initializers run in declaration order, so _ResourceClassName is already
            ''' set when GetResources runs here. If this line moved above that declaration,
            ''' GetResources would read an unset class name.
            ''' </summary>
            Private Shared _Resources() As String = GetResources()

            ''' <summary>
            ''' Prefers a resource section for the current culture from LocalizationBase, merged by
            ''' enum names together with the local strings for that culture. Without a localization
            ''' base, or without such a section, the local strings are returned and
            ''' _CurrentCultureName gets the branch name chosen by GetLocalResources.
            ''' </summary>
            Private Shared Function GetResources() As String()

                _LocalizationBase = LocalizationBase.LanguageResource

                Dim sectionResourceData As INI.Section = Nothing
                Dim currentCultureName As String = My.Application.Culture.Name
                If Not _LocalizationBase Is Nothing Then
                    sectionResourceData = _LocalizationBase.LoadResourceDataSection(currentCultureName, _ResourceClassName)
                End If

                If sectionResourceData Is Nothing Then
                    Return GetLocalResources(currentCultureName, _CurrentCultureName)
                End If

                _CurrentCultureName = currentCultureName
                ' On this path _CurrentCultureName holds the full culture name, such as "de-DE".
                ' On the local path it holds only the name of the branch chosen.
                Return LanguageResourceBase.LoadLocalizationFromSection(sectionResourceData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(currentCultureName, Nothing))

            End Function

            ''' <summary>
            ''' The names come in enum order, so position i names the text at array index i.
            ''' </summary>
            Public Shared Function ResourceNames() As String()
                Return [Enum].GetNames(GetType(ResourceIndex))
            End Function

            Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
                Return _ResourceClassName
            End Function

            Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
                Return {"de", ""}
            End Function

            Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
                ' Without an assigned name, an application culture starting with "de" gives "de",
                ' and any other culture gives the same value the non-German branch of
                ' GetLocalResources reports.
                If Not _CurrentCultureName Is Nothing Then Return _CurrentCultureName Else If My.Application.Culture.Name.StartsWith("de") Then Return "de" Else Return ""
            End Function

            ''' <summary>
            ''' Hands out a copy of the live texts, so later changes by the caller don't alter them.
            ''' When _Resources is Nothing, the local strings for the current culture are used
            ''' instead.
            ''' </summary>
            Private Function GetCultureData(CultureName As String, ByRef ResourceNames() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
                ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
                If _Resources Is Nothing Then
                    Values = GetLocalResources(GetCurrentCultureName(), Nothing)
                Else
                    Values = DirectCast(_Resources.Clone(), String())
                End If

                Return True
            End Function

            ''' <summary>
            ''' Starts from the local strings for CultureName and overlays each value whose name
            ''' parses as a ResourceIndex; names that don't parse are skipped. Values is read at the
            ''' same position as ResourceNames, so it needs at least as many elements. TryParse also
            ''' accepts numeric text, so "5" sets TitleSelectImageList.
            ''' </summary>
            Private Function SetCultureData(CultureName As String, ResourceNames() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
                Dim enumResources() As String = [Enum].GetNames(GetType(ResourceIndex))
                Dim useResources() As String = GetLocalResources(CultureName, Nothing)
                Dim enumResoueceItem As ResourceIndex

                For intPos As Int32 = 0 To ResourceNames.GetUpperBound(0)
                    If Not [Enum].TryParse(ResourceNames(intPos), enumResoueceItem) Then Continue For
                    useResources(CInt(enumResoueceItem)) = Values(intPos)
                Next
                _CurrentCultureName = CultureName
                _Resources = useResources

                Return True
            End Function

            ''' <summary>
            ''' Uses the external section when it yields texts, then adopts CultureName. The local
            ''' defaults merged here are requested with Nothing, which matches the non-German branch
            ''' rather than CultureName. Without an external section, the local strings for
            ''' CultureName are loaded and the branch name is stored.
            ''' </summary>
            Private Sub SetCurrentCultureName(CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
                If Not _LocalizationBase Is Nothing Then
                    Dim sectionResourceData As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
                    If Not sectionResourceData Is Nothing Then
                        _Resources = LanguageResourceBase.LoadLocalizationFromSection(sectionResourceData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Nothing, Nothing))
                        If Not _Resources Is Nothing Then _CurrentCultureName = CultureName : Exit Sub
                    End If
                End If
                _Resources = GetLocalResources(CultureName, _CurrentCultureName)
            End Sub

            ''' <summary>
            ''' Each value is an array index from 0 to 23. A new entry needs a slot in both arrays
            ''' of GetLocalResources, whose upper bounds are 23. The member names are also the keys
            ''' used with external resource sections, so renaming one changes which text is found.
            ''' </summary>
            Public Enum ResourceIndex As Int32

                TitleLoadImageList = 0
                DlgImageLists = 1
                DlgDiaFiles = 2
                DlgTextLists = 3
                DlgAllFiles = 4
                TitleSelectImageList = 5
                NotDetectDestPathOfDirList = 6
                TypeNotSupported = 7
                FileEncrypted = 8
                ReadError = 9
                SelectFormat = 10
                TitleSaveImageList = 11
                NoFilesForExportSelected = 12
                SectionNameNotValid = 13
                ImageListTypeNotCompatible = 14
                List = 15
                Display = 16
                PathNotCongruent = 17
                SelectOtherList = 18
                DirectoryList = 19
                ImageList = 20
                FTPList = 21
                ListExistsAskRetry = 22
                WriteError = 23

            End Enum

        End Class

    End Module
End Namespace
