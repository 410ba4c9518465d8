Imports System.Threading
Imports RenraRia

Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One-shot timer that frmWPIPTC_Shown creates and starts; its first Tick stops it, disposes it
    ''' and sets the field back to Nothing.
    ''' </summary>
    Private WithEvents ShownWPIPTC As System.Windows.Forms.Timer

    ''' <summary>
    ''' Returns True only when a save succeeded, and then makes the saved file the current file. A
    ''' null picture returns False before any dialog is shown. Extensions in the first Case list go
    ''' through the save-format dialog. The BMP and PPM branches write the first frame themselves.
    ''' Any other extension matches no Case and returns False.
    ''' </summary>
    Private Function SavePictureAs(ByVal fileName As String, ByVal picture As RenraRia.Picture.Picture, ByVal extension As String) As Boolean
        ' A caller may pass no extension. The file name's own extension then decides the branch,
        ' lower-cased so that ".JPG" and ".jpg" match the same Case.
        If String.IsNullOrEmpty(extension) Then
            extension = System.IO.Path.GetExtension(fileName).ToLower()
        End If
        If picture Is Nothing Then
            Return False
        End If

        Dim result As Boolean = False
        Select Case extension
            Case "*ũɲͦ", "*Űɱͨ", "*ũɲͲ", "*Ůɲͮ", "*ŷɫͧ", "*ųɬͦ", "*ųɬͲ", "*šɯͱ", "*ųɲͬ", "+ųɦ͠ѱ", "*ũɺͳ", "*ūɦͱ", "*Ŵɦͱ", ""
                ' The last argument tells the dialog whether the Exif write character set is UTF8.
                Using dlg As New dlgPictureSaveFormat(fileName, picture, extension, AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8)
                    ' DialogResult.None reports a failed save. OK counts as success. Any other
                    ' result, such as Cancel, leaves result False without a message.
                    Select Case dlg.ShowDialog(Me)
                        Case System.Windows.Forms.DialogResult.None
                            RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.SaveFailed), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Case System.Windows.Forms.DialogResult.OK
                            result = True
                    End Select
                End Using
            Case "*šɯͱ"
                Try
                    ' Only frame 0 of the source is written. Any exception in building or saving
                    ' is swallowed, so result stays False and the method returns False.
                    Dim bitmap As New RenraRia.Picture.BMP(picture.Bitmap(0), RenraRia.Picture.BMP.BitmapCompressionMode.RGB, 97, RenraRia.Picture.SubSampling.Sampling_4_4_4)
                    Using bmpPicture As New RenraRia.Picture.Picture(bitmap, RenraRia.Picture.Type.BMP)
                        ' The DPI is carried over from the source picture, so the written file
                        ' keeps its resolution.
                        bmpPicture.DPI = picture.DPI
                        result = bmpPicture.SaveWithXMP(fileName)
                    End Using
                Catch ex As Exception
                End Try
            Case "*ųɲͬ"
                Dim ppm As New RenraRia.Picture.PPM()
                ppm.Picture = picture.Bitmap(0)
                Try
                    Dim ppmPicture As New RenraRia.Picture.Picture(ppm, RenraRia.Picture.Type.PPM)
                    result = ppmPicture.SaveWithXMP(fileName)
                Catch ex As Exception
                End Try
        End Select

        ' On success the dirty flag is cleared first. The saved file is then loaded through
        ' mv_Verbinder, so the views show the file just written.
        If result Then
            mv_Verbinder.Dirty = False
            mv_Verbinder.LoadFile(New Thumbnail.PictureInfo(fileName))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Edits the autotext replace definitions in a modal dialog. It does nothing when the IPTC view
    ''' has no replace INI. InitReplace runs after the dialog closes, so the view picks up the
    ''' edited definitions. The dialog is disposed by hand because it is not inside a Using block.
    ''' </summary>
    Private Sub AutotextEinrichtenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AutotextEinrichtenToolStripMenuItem.Click
        Dim dlg As frmReplaceEdit
        Dim replaceINI As INI.FileBase
        Dim view As IPTCView = mv_Verbinder.IPTCView()
        replaceINI = view.GetINIReplace()
        If replaceINI Is Nothing Then
            Return
        End If
        dlg = New frmReplaceEdit(replaceINI, view.INIReplaceSection)
        dlg.ShowDialog()
        mv_Verbinder.IPTCView().InitReplace()
        dlg.Dispose()
        dlg = Nothing
        view = Nothing
    End Sub

    ''' <summary>
    ''' Imports replace definitions into the replace INI, saves the INI and re-initialises the IPTC
    ''' view's replacements. It returns early when no replace INI exists.
    ''' </summary>
    Private Sub AutotextDefinitionenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AutotextDefinitionenToolStripMenuItem.Click
        Dim replaceINI As INI.FileBase
        Dim view As IPTCView = mv_Verbinder.IPTCView()
        replaceINI = view.GetINIReplace()
        If replaceINI Is Nothing Then
            Return
        End If
        ' VB declares an upper bound here, so sections(0) is an array with exactly one element.
        Dim sections(0) As String
        sections(0) = ""
        Import2INI.Dialog(replaceINI, sections, Me)
        replaceINI.Save(False)
        mv_Verbinder.IPTCView().InitReplace()
        view = Nothing
    End Sub

    ''' <summary>
    ''' Opens the subject-code dialog on the file named by SubjectCodesDataFile. A missing file is
    ''' created empty first, so the loading constructor has something to open.
    ''' </summary>
    Private Sub tsmImportIPTCSubjectCode_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmImportIPTCSubjectCode.Click
        Dim subjectINI As INI.FileBase
        Dim dataFile As String = mv_Verbinder.IPTCView().SubjectCodesDataFile
        If Not System.IO.File.Exists(dataFile) Then
            subjectINI = New INI.FileBase()
            subjectINI.Create(dataFile)
            subjectINI = Nothing
        End If
        Try
            subjectINI = New INI.FileBase(dataFile)
        Catch ex As Exception
            ' If the file cannot be loaded, the user is told and no dialog is shown.
            RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MessageLoadingDefFileSubjectCodesFailed), Environment.NewLine), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            subjectINI = Nothing
            Return
        End Try
        Using dlg As New dlgImportIPTCSubjectCodes(subjectINI)
            ' OK saves the changes. Any other result clears IsChanged instead of saving, so the
            ' dialog's edits are not kept as pending changes.
            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                subjectINI.Save(False)
            Else
                subjectINI.IsChanged = False
            End If
            subjectINI = Nothing
        End Using
    End Sub

    ''' <summary>
    ''' Resets the stored dialog layout. ResetINIT is called on mv_Verbinder.Show at the end, so a
    ''' ViewPicture over the property file is created first if none exists.
    ''' </summary>
    Private Sub ResetWindows_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ResetDialogdarstellungToolStripMenuItem.Click
        mv_WindowsINIT.Reset()
        If mv_Verbinder.Show Is Nothing Then
            mv_Verbinder.Show = New ViewPicture(AppFunctions.PropertyFile())
        End If
        ' The lookup that does not create is checked for Nothing first. The section is then
        ' cleared and saved only if it already exists.
        If AppFunctions.PropertyFile().Item("", False) IsNot Nothing Then
            AppFunctions.PropertyFile().Item("", True).Clear()
            AppFunctions.PropertyFile().IsChanged = True
            AppFunctions.PropertyFile().Save(False)
        End If
        mv_Verbinder.Show.ResetINIT()
        RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MessageResetDialogSurface), Environment.NewLine, My.Application.Info.AssemblyName), _Resources(ResourceIndex.MessageResetDialogSurfaceTitle), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
    End Sub

    Private Sub RestoreWindows_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DialogdarstellungWiederherstellenToolStripMenuItem.Click
        ' Layout of the tab control and its first page is suspended while the layout is restored,
        ' then resumed once.
        TabControl.SuspendLayout()
        TabControl.TabPages(0).SuspendLayout()
        mv_WindowsINIT.Restore()
        ' A menu bar left without a parent is joined back into the top tool strip panel at
        ' position 0, 0.
        If Menuzeile.Parent Is Nothing Then
            ToolStripContainer.TopToolStripPanel.Join(Menuzeile, 0, 0)
        End If
        TabControl.TabPages(0).ResumeLayout()
        TabControl.ResumeLayout()
        ' Re-selecting the current tab page refreshes it after the restore.
        TabPageSelected(TabControl.SelectedTab.Name)
    End Sub

    Private Sub ImportProperties_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExifDefinitionenToolStripMenuItem.Click
        ' The help handler is added inside Try and removed in Finally, so it is detached even when
        ' the dialog or the import throws.
        Using dlg As New System.Windows.Forms.OpenFileDialog()
            Try
                AddHandler dlg.HelpRequest, AddressOf OpenFileDialog_HelpRequest
                With dlg
                    .Title = _Resources(ResourceIndex.OFDExifDefsTitle)
                    .FileName = ""
                    .InitialDirectory = RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.Desktop)
                    .DefaultExt = "`Ŧɧ"
                    .Filter = _Resources(ResourceIndex.OFDExifDefsFilter) & ""
                    .ShowHelp = True
                    If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        ' A chosen file goes to ImportPropertyFile with the restart hint shown.
                        ImportPropertyFile(.FileName, True)
                    End If
                End With
            Finally
                RemoveHandler dlg.HelpRequest, AddressOf OpenFileDialog_HelpRequest
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Copies fileName over the program's property file. It stops with a message when no property
    ''' path is known. It stops silently when fileName already is that file. When a property file
    ''' exists, the user must confirm the overwrite.
    ''' </summary>
    Private Sub ImportPropertyFile(ByVal fileName As String, Optional ByVal showRestartHint As Boolean = True)
        Dim message As String
        Dim propertyPath As String = AppFunctions.PropertyPath()
        If propertyPath.Length = 0 Then
            RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.OFDExifDefsMsgBoxErrorNoLoad), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Return
        End If
        ' StrComp with CompareMethod.Text ignores case, so "C:\A.ini" and "c:\a.ini" count as the
        ' same file and nothing is copied.
        If StrComp(fileName, propertyPath & "", CompareMethod.Text) = 0 Then
            Return
        End If

        If System.IO.File.Exists(propertyPath & "") Then
            Dim newInfo As String
            Dim currentInfo As String = ""
            newInfo = ""
            ' Each details block is read in its own Try. An unreadable file leaves its details
            ' text empty, and the question is still asked.
            Try
                Dim currentINI As New INI.File(AppFunctions.INIKey) With {.FileName = propertyPath & ""}
                Dim currentSection As INI.Section = currentINI.Item("", True)
                currentInfo = String.Format(_Resources(ResourceIndex.MessageExifDefsQuestionOverrideDetails), Environment.NewLine, ControlChars.Tab, currentSection.KeyExt("", ""), currentSection.KeyExt("", ""), currentSection.KeyExt("", ""))
                currentSection = Nothing
                currentINI = Nothing
            Catch ex As Exception
            End Try
            Try
                If System.IO.File.Exists(fileName) Then
                    Dim newINI As New INI.File(AppFunctions.INIKey) With {.FileName = fileName}
                    Dim newSection As INI.Section = newINI.Item("", True)
                    newInfo = String.Format(_Resources(ResourceIndex.MessageExifDefsQuestionOverrideDetails), Environment.NewLine, ControlChars.Tab, newSection.KeyExt("", ""), newSection.KeyExt("", ""), newSection.KeyExt("", ""))
                    newSection = Nothing
                    newINI = Nothing
                End If
            Catch ex As Exception
            End Try
            message = String.Format(_Resources(ResourceIndex.MessageExifDefsQuestionOverride), Environment.NewLine, ControlChars.Tab, currentInfo, CStr(FileIO.FileSystem.GetFileInfo(propertyPath & "").LastWriteTime), fileName, newInfo, CStr(FileIO.FileSystem.GetFileInfo(fileName).LastWriteTime))
            ' Answering No leaves the existing property file untouched.
            If RenraRia.MessageBox.Message.Show(message, _Resources(ResourceIndex.OFDExifDefsTitle), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "") = RenraRia.MessageBox.eButton.No Then
                Return
            End If
        End If

        ' The third argument allows overwriting the existing property file.
        My.Computer.FileSystem.CopyFile(fileName, propertyPath & "", True)
        message = _Resources(ResourceIndex.MessageExifDefsDefinitionCopied)
        ' With showRestartHint the message gets a second line that names the assembly.
        If showRestartHint Then
            message = message & Environment.NewLine & String.Format(_Resources(ResourceIndex.MessageRestartProgram), My.Application.Info.AssemblyName)
        End If
        RenraRia.MessageBox.Message.Show(message, _Resources(ResourceIndex.OFDExifDefsTitle), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
    End Sub

    Private Sub OpenFileDialog_HelpRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Opens the help file set on the form's HelpProvider as a topic.
        System.Windows.Forms.Help.ShowHelp(Me, HelpProvider.HelpNamespace, System.Windows.Forms.HelpNavigator.Topic, "")
    End Sub

    Private Sub cmdExplore_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExplore.CheckedChanged
        ' Unchecking the explore button collapses Panel1 of SplitFile, which holds ViewFolder.
        SplitFile.Panel1Collapsed = Not cmdExplore.Checked
    End Sub

    Private Sub frmWPIPTC_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyData
            Case System.Windows.Forms.Keys.Escape
                ' Escape only sets Abort while an action runs. It is then marked handled and its
                ' key press suppressed. At other times the key passes on unchanged.
                If mv_Action Then
                    Me.Abort = True
                    e.Handled = True
                    e.SuppressKeyPress = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Setting Action always resets Abort to False. While True, the folder tree and file list are
    ''' disabled and the abort button is shown. Focus moves to cmdAbort each time.
    ''' </summary>
    Public Property Action() As Boolean
        Get
            Return mv_Action
        End Get
        Set(ByVal value As Boolean)
            mv_Action = value
            Abort = False
            ViewFolder.Enabled = Not value
            ViewList.Enabled = Not value
            cmdAbort.Visible = value
            Me.Focus()
            cmdAbort.Select()
        End Set
    End Property

    Private Sub cmdAbort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAbort.Click
        Abort = True
    End Sub

    ''' <summary>
    ''' Abort is also set on MouseDown, which fires when the button is pressed, before Click fires
    ''' on release.
    ''' </summary>
    Private Sub cmdAbort_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdAbort.MouseDown
        Abort = True
    End Sub

    Private Sub SelectAbort(ByVal sender As Object, ByVal e As EventArgs)
        cmdAbort.Select()
    End Sub

    Private Sub frmWPIPTC_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' The selected tab page is refreshed once the form is visible.
        TabPageSelected(TabControl.SelectedTab.Name)
        ' Creates the directory worker thread with the application culture and highest priority.
        ' Its start argument is True when there are no alternative command-line arguments, or when
        ' _FastNoParam or _FastDirectory is set. With arguments and neither flag, it is False.
        _ThreadDirectoryThread = New Thread(New ParameterizedThreadStart(AddressOf ThreadDirectory))
        _ThreadDirectoryThread.CurrentCulture = My.Application.Culture
        _ThreadDirectoryThread.Priority = ThreadPriority.Highest
        mv_FileView.Shown()
        If My.CommandLine.AlternativeCommandLine.Count = 0 OrElse _FastNoParam Then
            _ThreadDirectoryThread.Start(True)
        ElseIf _FastDirectory Then
            _ThreadDirectoryThread.Start(True)
        Else
            _ThreadDirectoryThread.Start(False)
        End If
        ' Any open CopyCard form is brought to the front after the main form is shown.
        For Each openForm As System.Windows.Forms.Form In My.Application.OpenForms
            If TypeOf openForm Is CopyCard Then
                openForm.Focus()
                openForm.Activate()
            End If
        Next
        ' About one second after the form is shown, the timer's single Tick moves focus to the
        ' folder tree.
        ShownWPIPTC = New System.Windows.Forms.Timer()
        ShownWPIPTC.Interval = 1000
        ShownWPIPTC.Start()
    End Sub

    Private Sub ShownWPIPTC_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ShownWPIPTC.Tick
        ' The timer is stopped and released on its first Tick, so focus is moved only once.
        ShownWPIPTC.Stop()
        ShownWPIPTC.Dispose()
        ShownWPIPTC = Nothing
        ViewFolder.Focus()
    End Sub

    Private Sub CheckLicense(ByVal sender As Object, ByVal e As EventArgs) Handles LizenzschlüsselEingebenToolStripMenuItem.Click
        ' If the licence dialog returns False and CheckForWork(30) also returns False, the program
        ' is closed through the exit menu item's click.
        If Not AppFunctions.LizenzDialog() Then
            If Not AppFunctions.CheckForWork(30) Then
                Me.BeendenToolStripMenuItem.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holding Ctrl and Shift switches the protocol on and opens no dialog. Otherwise the current
    ''' values are written to the property file, the options dialog is shown, and every setting is
    ''' then read back into the views, the favourites file and the JPEG/PNG statics.
    ''' </summary>
    Private Sub mnuOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOptions.Click
        ' Both bits must be set. Ctrl+Shift masks to Shift Or Control and matches, while Ctrl
        ' alone masks to Control and does not.
        If (Control.ModifierKeys And (System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Control)) = (System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Control) Then
            AppFunctions.ProtocolSwitch(True)
            Return
        End If

        Dim dlg As dlgOptions
        Dim propertyINI As INI.FileBase = AppFunctions.PropertyFile()
        ' The form's own section is made sure to exist before it is fetched and written.
        propertyINI.SectionAdd(Me.Name, True)
        Dim section As INI.Section = propertyINI.Item(Me.Name, True)
        section.Key(System.Windows.Forms.Application.ProductName & "") = _bEraseToRecycleBin
        section = propertyINI.Item("", True)
        Dim favoriteINI As INI.FileBase
        Dim favoriteFile As String
        Dim codec As RenraRia.Picture.JPEG.eJPEGCodec
        With section
            .Key("") = uscKeywords.Sorted
            .Key("") = lstSupplementalCategories.Sorted
        End With
        ' Folder-tree and view state are saved before the dialog, so the dialog reads current
        ' values from the files.
        ViewFolder.SaveProperties()
        mv_Verbinder.SaveAll()
        dlg = New dlgOptions(mv_WindowsINIT)
        dlg.ShowDialog(Me)
        If Not propertyINI.SectionExists("") Then
            propertyINI.SectionAdd("", True)
        End If
        Dim settings As INI.Section = propertyINI.Item("", True)
        ' Auto-load and auto-save default to True. The save interval defaults to 30 when its keys
        ' are missing.
        propertyINI.AutoLoad = settings.KeyExt("", True)
        propertyINI.AutoSave = settings.KeyExt("", True)
        propertyINI.SaveInterval = settings.KeyExt("", 30)
        settings = Nothing
        ' Views, escape sequences and IPTC replacements, sequences and forms are re-initialised
        ' from the settings the dialog may have changed.
        mv_Verbinder.Init()
        AppFunctions.InitiateIPTCEscapeSequences()
        With mv_Verbinder.IPTCView()
            .InitReplace()
            .InitSequences()
            .InitFormular()
        End With
        ViewFolder.LoadProperties()
        section = propertyINI.Item("", True)
        With section
            favoriteINI = New INI.FileBase()
            favoriteFile = propertyINI.NormPath(CType(.Key(""), INI.Key).Value)
            ' An existing favourites file is used as it is. If only its folder exists, the file is
            ' created empty and then opened. If neither exists, uscKeywords keeps its previous
            ' favourites INI.
            If System.IO.File.Exists(favoriteFile) Then
                favoriteINI.FileName = favoriteFile
                uscKeywords.FavoriteINI = favoriteINI
            ElseIf System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(favoriteFile)) Then
                favoriteINI.Create(favoriteFile)
                favoriteINI = Nothing
                favoriteINI = New INI.FileBase(favoriteFile)
                uscKeywords.FavoriteINI = favoriteINI
            End If
            uscKeywords.Sorted = .KeyExt("", True)
            lstSupplementalCategories.Sorted = .KeyExt("", True)
        End With
        section = propertyINI.Item(Me.Name, True)
        mv_Verbinder.ExifView().LoadProperties(section)
        ' The recycle-bin choice is read back with default True and passed on to the file view.
        _bEraseToRecycleBin = section.KeyExt(System.Windows.Forms.Application.ProductName & "", True)
        mv_FileView.DeleteToRecycleBin = _bEraseToRecycleBin
        dlg.Dispose()
        mv_ProgramStart.ReadProgramInfos()
        With propertyINI.Item("", True)
            ' An unparsable codec name, such as "XYZ", falls back to JPEGTurbo, as a missing key
            ' does.
            If [Enum].TryParse(Of RenraRia.Picture.JPEG.eJPEGCodec)(.KeyExt("", RenraRia.Picture.JPEG.eJPEGCodec.JPEGTurbo.ToString()), codec) Then
                RenraRia.Picture.JPEG.JPEGCodec = codec
            Else
                RenraRia.Picture.JPEG.JPEGCodec = RenraRia.Picture.JPEG.eJPEGCodec.JPEGTurbo
            End If
            ' These three library-wide flags default to False when their keys are missing.
            RenraRia.Picture.JPEG.FullExifCompatible = .KeyExt("", False)
            RenraRia.Picture.JPEG.CanArithmetic = .KeyExt("", False)
            RenraRia.Picture.PNG.ConvertExifIPTC2XMP = .KeyExt("", False)
        End With
        section = Nothing
        propertyINI = Nothing
    End Sub

    Private Sub OpenOptions(ByVal sender As Object, ByVal e As EventArgs) Handles tsbOptionen.Click
        ' The toolbar button runs the menu item's click. The Ctrl+Shift check therefore also
        ' applies to it.
        mnuOptions.PerformClick()
    End Sub

End Class
