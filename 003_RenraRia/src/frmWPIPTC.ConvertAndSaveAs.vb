Imports System.IO
Imports System.Threading
Imports RenraRia.Picture
Imports RenraRia.Picture.ImageConvert

Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    Private Sub tsbConvertAllSelected_MenuItemClick(sender As Object, e As System.EventArgs) Handles tsmConvertTo.Click
        Dim files() As RenraRia.File.FileInfo

        ' Tag anpassen
        tsbConvert.Tag = tsmConvertTo
        ' Copying the menu item's image and storing the item in the Tag lets
        ' tsbConvert_ButtonClick repeat this flat conversion when the split button itself is
        ' clicked.
        tsbConvert.Image = tsmConvertTo.Image

        tsbConvert.HideDropDown()

        ' Bildainformationen ermitteln
        Dim selectedFiles() As RenraRia.File.FileInfo = mv_FileView.SelectedFiles
        ' With nothing selected the handler ends before any dialog opens.
        If selectedFiles.Length = 0 Then Return

        ' tPfad starts as the displayed folder and is only preselected in the browser when that
        ' folder exists on disk.
        Dim tPfad As String = mv_FileView.DirView.Path
        Dim ResDialog As DialogResult
        Dim SelDirectory As RenraRia.File.DirectoryInfo = Nothing

        ' Zielverzeichnis ermitteln
        Using FolderDialog As New FolderBrowserDialog
            With FolderDialog
                If Directory.Exists(tPfad) Then .SelectedPath = tPfad
                .Description = String.Format(_Resources(ResourceIndex.DescriptionBrowserConvertPath), MsgTitleMarkChar)
                .ShowNewFolderButton = True
                ' Any result other than OK leaves SelDirectory as Nothing; the conversion still
                ' goes ahead and then writes each output next to its source file.
                ResDialog = .ShowDialog(Me)
                Select Case ResDialog
                    Case Windows.Forms.DialogResult.OK
                        SelDirectory = New RenraRia.File.DirectoryInfo(New IO.DirectoryInfo(.SelectedPath))
                        tPfad = .SelectedPath
                End Select
            End With
        End Using

        ' ParameterEingabe
        Dim paraSave As dlgPictureSaveFormat
        Dim DialogParameter As DialogResult
        Dim SelTab As TabPage
        Dim SaveParameter As ImageConvert.ParamStandard

        ' The last constructor argument is the Boolean result of comparing ExifWriteSupport with
        ' UTF8, not the setting itself.
        paraSave = New dlgPictureSaveFormat(True, True, True, True, True, AppFunctions.PropertyFile, AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8)
        Using paraSave
            With paraSave
                ' All four quality fields are seeded from the one shared _ConvertQuality, so a
                ' value chosen for one format becomes the starting value for every format next
                ' time.
                .numJPEGQuality.Value = _ConvertQuality
                .numJXRQuality.Value = _ConvertQuality
                .numTIFFQuality.Value = _ConvertQuality
                .numWebPQuality.Value = _ConvertQuality
                DialogParameter = .ShowDialog(Me)
                Select Case DialogParameter
                    Case Windows.Forms.DialogResult.OK
                        ' Übernehme die Konvertierungs-Qualität
                        SelTab = .tbcParameter.SelectedTab
                        If SelTab Is .tabJPEG Then
                            _ConvertQuality = .numJPEGQuality.Value
                        ElseIf SelTab Is .tabJPEGXR Then
                            _ConvertQuality = .numJXRQuality.Value
                        ElseIf SelTab Is .tabTiff Then
                            _ConvertQuality = .numTIFFQuality.Value
                        ElseIf SelTab Is .tabWebP Then
                            _ConvertQuality = .numWebPQuality.Value
                        End If

                        ' The save parameters are read here, before the Using block disposes the
                        ' dialog.
                        SaveParameter = .SaveParameters
                    Case Else
                        ' Cancelling the format dialog aborts the whole conversion, unlike
                        ' cancelling the folder dialog.
                        Exit Sub
                End Select
            End With
        End Using

        ' DateiListe generieren
        ReDim files(selectedFiles.GetUpperBound(0))

        ' Überprüfe die PParameter
        If SelDirectory Is Nothing Then

            ' Originalverzeichnisspeichern
            For i As Integer = 0 To selectedFiles.GetUpperBound(0)
                ' Each target name is the source's base name plus a new extension. The lower-cased
                ' source extension selects how that extension is asked for: BMP sources are opened
                ' to pass their Is3D flag, extensions in SupportFileSearchStringMeta pass True,
                ' and all others use the parameterless overload.
                Select Case selectedFiles(i).Extension.ToLower
                    Case ExtBMP
                        ' The picture is opened only to read Is3D and is disposed right after; for
                        ' example, photo.bmp becomes photo followed by Extension(pict.Is3D).
                        Using pict As New Picture(selectedFiles(i), True, False)
                            files(i) = selectedFiles(i).Directory.GenerateFileInfoForThisDirectory(IO.Path.GetFileNameWithoutExtension(selectedFiles(i).FullName) & SaveParameter.Extension(pict.Is3D))
                        End Using
                    Case Else
                        If SupportFileSearchStringMeta.Contains(selectedFiles(i).Extension.ToLower) Then
                            files(i) = selectedFiles(i).Directory.GenerateFileInfoForThisDirectory(IO.Path.GetFileNameWithoutExtension(selectedFiles(i).FullName) & SaveParameter.Extension(True))
                        Else

                            files(i) = selectedFiles(i).Directory.GenerateFileInfoForThisDirectory(IO.Path.GetFileNameWithoutExtension(selectedFiles(i).FullName) & SaveParameter.Extension)
                        End If
                End Select
            Next

        Else
            ' Zielverzeichnis
            For i As Integer = 0 To selectedFiles.GetUpperBound(0)
                ' The rules match the branch above, but every target file is created in the chosen
                ' folder, so sources with equal base names from different folders map to the same
                ' target name.
                Select Case selectedFiles(i).Extension.ToLower
                    Case ExtBMP
                        Using pict As New Picture(selectedFiles(i), True, False)
                            files(i) = SelDirectory.GenerateFileInfoForThisDirectory(IO.Path.GetFileNameWithoutExtension(selectedFiles(i).FullName) & SaveParameter.Extension(pict.Is3D))
                        End Using
                    Case Else
                        If SupportFileSearchStringMeta.Contains(selectedFiles(i).Extension.ToLower) Then
                            files(i) = SelDirectory.GenerateFileInfoForThisDirectory(IO.Path.GetFileNameWithoutExtension(selectedFiles(i).FullName) & SaveParameter.Extension(True))
                        Else
                            files(i) = SelDirectory.GenerateFileInfoForThisDirectory(IO.Path.GetFileNameWithoutExtension(selectedFiles(i).FullName) & SaveParameter.Extension)
                        End If
                End Select
            Next
        End If

        ' Both values are filled by ConvertPicture through ByRef; -1 means no position below the
        ' main window was found.
        Dim LeftUpper As Integer
        Dim TopUpper As Integer

        ' ConvertPicture creates the worker thread but does not start it; the thread reaches
        ' dlgProgress inside the returned parameter object. Show is non-modal, so the handler
        ' returns while the progress window stays open.
        Dim DlgProg As New dlgProgress(ConvertPicture(AddressOf ConvertFilesProc, SaveParameter, selectedFiles, files, LeftUpper, TopUpper), _Resources(ResourceIndex.TitleConvertImages), LeftUpper, TopUpper, ToolIPTC.Renderer)
        DlgProg.Show()
    End Sub

    ''' <summary>
    ''' The hierarchical conversion finds the deepest folder common to all selected files and
    ''' rebuilds each file's subfolder path below the chosen target folder.
    ''' </summary>
    Private Sub tsbConvertAllSelectedHierarchical_MenuItemClick(sender As Object, e As System.EventArgs) Handles tsmConvertToHierarchical.Click
        Dim files() As RenraRia.File.FileInfo

        ' Tag anpassen
        tsbConvert.Tag = tsmConvertToHierarchical
        tsbConvert.Image = tsmConvertToHierarchical.Image

        tsbConvert.HideDropDown()

        ' Bildainformationen ermitteln
        Dim selectedFiles() As RenraRia.File.FileInfo = mv_FileView.SelectedFiles
        If selectedFiles.Length = 0 Then Return

        Dim tPfad As String = mv_FileView.DirView.Path
        Dim ResDialog As DialogResult
        Dim SelDirectory As RenraRia.File.DirectoryInfo = Nothing

        ' Quellverzeichnis ermitteln
        Dim Basis As String = selectedFiles(0).DirectoryName
        ' The first file's folder, split on both kinds of separator, is the starting common prefix
        ' and is narrowed by every later file.
        Dim PathParts() As String = Basis.Split({"/"c, "\"c})
        ' Files whose folder equals the current base need no comparison.
        For i As Integer = 1 To selectedFiles.GetUpperBound(0)
            Dim Path As String = selectedFiles(i).DirectoryName
            If Path = Basis Then Continue For
            Dim ThisPath As String() = Path.Split({"/"c, "\"c})
            Dim Matched As Boolean = True
            ' Components are compared only up to the shorter of the two paths; the first mismatch
            ' cuts the prefix there.
            For j As Integer = 0 To Math.Min(ThisPath.GetUpperBound(0), PathParts.GetUpperBound(0))
                If ThisPath(j) <> PathParts(j) Then
                    ' A mismatch in the first component (the root) leaves no common base, so the
                    ' user is told and the conversion is not started.
                    If j = 0 Then
                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgConvertNoCommonRootPath), MsgTitleMarkChar), _Resources(ResourceIndex.TitleConvertImages), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Exit Sub
                    End If

                    ' The base is rebuilt from the components before the mismatch, joined with
                    ' backslashes. For example, base C:\A\B\C and file folder C:\A\X differ at j =
                    ' 2, giving base C:\A and PathParts {C:, A}.
                    Basis = PathParts(0)
                    For k As Integer = 1 To j - 1
                        Basis &= "\" & PathParts(k)
                    Next

                    ReDim Preserve PathParts(j - 1)
                    Matched = False
                    Exit For
                End If
            Next

            ' Kürzerer Pfad ist selbst das gemeinsame Verzeichnis
            If Matched AndAlso ThisPath.Length < PathParts.Length Then
                ' When every compared component matched and this folder is shorter, it is an
                ' ancestor of the base and becomes the base itself, e.g. C:\A\B with C:\A gives
                ' C:\A.
                Basis = Path
                ReDim Preserve PathParts(ThisPath.GetUpperBound(0))
            End If
        Next

        ' Zielverzeichnis ermitteln
        Using FolderDialog As New FolderBrowserDialog
            With FolderDialog
                If Directory.Exists(tPfad) Then .SelectedPath = tPfad
                .Description = String.Format(_Resources(ResourceIndex.DescriptionBrowserConvertPathHierarchically), MsgTitleMarkChar)
                .ShowNewFolderButton = True
                ' If the browser is not confirmed, tPfad keeps the displayed folder, which then
                ' becomes the target root; SelDirectory is not used for the file list here.
                ResDialog = .ShowDialog(Me)
                Select Case ResDialog
                    Case Windows.Forms.DialogResult.OK
                        SelDirectory = New RenraRia.File.DirectoryInfo(New IO.DirectoryInfo(.SelectedPath))
                        tPfad = .SelectedPath
                End Select
            End With
        End Using

        ' ParameterEingabe
        Dim paraSave As dlgPictureSaveFormat
        Dim DialogParameter As DialogResult
        Dim SelTab As TabPage
        Dim SaveParameter As ImageConvert.ParamStandard

        paraSave = New dlgPictureSaveFormat(True, True, True, True, True, AppFunctions.PropertyFile, AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8)
        Using paraSave
            With paraSave
                .numJPEGQuality.Value = _ConvertQuality
                .numJXRQuality.Value = _ConvertQuality
                .numTIFFQuality.Value = _ConvertQuality
                .numWebPQuality.Value = _ConvertQuality
                DialogParameter = .ShowDialog(Me)
                Select Case DialogParameter
                    Case Windows.Forms.DialogResult.OK
                        ' Übernehme die Konvertierungs-Qualität
                        SelTab = .tbcParameter.SelectedTab
                        If SelTab Is .tabJPEG Then
                            _ConvertQuality = .numJPEGQuality.Value
                        ElseIf SelTab Is .tabJPEGXR Then
                            _ConvertQuality = .numJXRQuality.Value
                        ElseIf SelTab Is .tabTiff Then
                            _ConvertQuality = .numTIFFQuality.Value
                        ElseIf SelTab Is .tabWebP Then
                            _ConvertQuality = .numWebPQuality.Value
                        End If

                        SaveParameter = .SaveParameters
                    Case Else
                        Exit Sub
                End Select
            End With
        End Using

        ' DateiListe generieren
        ReDim files(selectedFiles.GetUpperBound(0))

        For i As Integer = 0 To selectedFiles.GetUpperBound(0)
            ' Forward slashes are replaced so the path uses the same separator as the rebuilt base
            ' and its length lines up for Substring.
            Dim FilePath As String = selectedFiles(i).DirectoryName.Replace("/"c, "\"c)

            Dim Extension As String
            Select Case selectedFiles(i).Extension.ToLower
                Case ExtBMP
                    Using pict As New Picture(selectedFiles(i), True, False)
                        Extension = SaveParameter.Extension(pict.Is3D)
                    End Using
                Case Else
                    If SupportFileSearchStringMeta.Contains(selectedFiles(i).Extension.ToLower) Then
                        Extension = SaveParameter.Extension(True)
                    Else
                        Extension = SaveParameter.Extension
                    End If
            End Select

            ' Only a folder deeper than the base keeps a relative part: base C:\A and folder
            ' C:\A\X\Y give Substring(5) = X\Y, so the output goes to tPfad\X\Y\name plus the new
            ' extension; files directly in the base go straight into tPfad.
            If FilePath.Length() > Basis.Length + 1 Then
                files(i) = New RenraRia.File.IOFileInfo(Path.Combine(tPfad, FilePath.Substring(Basis.Length + 1), Path.GetFileNameWithoutExtension(selectedFiles(i).FullName) & Extension))
            Else
                files(i) = New RenraRia.File.IOFileInfo(Path.Combine(tPfad, Path.GetFileNameWithoutExtension(selectedFiles(i).FullName) & Extension))
            End If
        Next

        Dim LeftUpper As Integer
        Dim TopUpper As Integer

        Dim DlgProg As New dlgProgress(ConvertPicture(AddressOf ConvertFilesProc, SaveParameter, selectedFiles, files, LeftUpper, TopUpper), _Resources(ResourceIndex.TitleConvertImages), LeftUpper, TopUpper, ToolIPTC.Renderer)
        DlgProg.Show()
    End Sub

    ''' <summary>
    ''' The split button repeats whichever conversion menu item was used last and falls back to
    ''' tsmConvert when none has been used yet.
    ''' </summary>
    Private Sub tsbConvert_ButtonClick(sender As Object, e As System.EventArgs) Handles tsbConvert.ButtonClick
        Dim TSItem As ToolStripMenuItem

        If tsbConvert.Tag Is Nothing Then
            ' Action des Default-Menüpunktes aufrufen
            tsmConvert.PerformClick()
        ElseIf TypeOf (tsbConvert.Tag) Is ToolStripMenuItem Then
            ' Bild-Daten anpassen wie bei einem Klick auf dem entsprechenden MenüPunkt
            TSItem = DirectCast(tsbConvert.Tag, ToolStripMenuItem)

            ' PerformClick runs the menu item's handler, which also sets the Tag and Image again;
            ' the image is then set once more here.
            TSItem.PerformClick()
            tsbConvert.Image = TSItem.Image
        End If
    End Sub

    ''' <summary>
    ''' Builds the worker thread and wraps it with source files, targets, count and save parameters
    ''' into a ConvertProgressParameter, returned as its ProgressBarParameter type. It also computes
    ''' where the progress window may appear.
    ''' </summary>
    Private Function ConvertPicture(ByVal funcProc As System.Threading.ParameterizedThreadStart, ByVal Param As ImageConvert.ParamStandard, ByVal Files() As RenraRia.File.FileInfo, ByVal DestFiles() As RenraRia.File.FileInfo, ByRef LeftBoundery As Integer, ByRef TopBoundery As Integer) As RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter
        Dim ThreadString As Thread
        Dim Count As Integer

        ThreadString = New Thread(funcProc)
        ' The worker gets the application's culture, so text it formats follows the application's
        ' language, not the thread default.
        ThreadString.CurrentCulture = My.Application.Culture
        ThreadString.Priority = ThreadPriority.Highest
        Count = Files.Length
        ConvertPicture = New ConvertProgressParameter With {
            .Parameter = Files,
            .Thread = ThreadString,
            .Count = Count,
            .Param = Param,
            .DestFiles = DestFiles
        }

        ' -1 is kept for both coordinates when the form is not in Normal state or there is no room
        ' below it.
        LeftBoundery = -1
        TopBoundery = -1

        If Me.WindowState = Windows.Forms.FormWindowState.Normal Then
            Dim TopCoord As Integer = Me.Top + Me.Height
            Dim ScreenHeight As Integer = My.Computer.Screen.WorkingArea.Height

            ' The window is placed under the form only if at least 64 pixels remain. Example: Top
            ' 100 and Height 600 give 700, and 764 is less than a working-area height of 1040, so
            ' the position is (Left, 700).
            If TopCoord + 64 < ScreenHeight Then
                LeftBoundery = Me.Left
                TopBoundery = Me.Top + Me.Height
            End If
        End If
    End Function

    ''' <summary>
    ''' Shows the given text as an information popup owned by the form, with the application name as
    ''' caption and 2.5F as the popup's duration argument.
    ''' </summary>
    Private Sub ChangeConvertButton(ByVal Text As String)
        RenraRia.MessageBox.Message.ShowPopup(Me, 2.5F, Text, Application.ProductName, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.Ok, "")
    End Sub

    Private Sub tsmIPTCExport_Click(sender As System.Object, e As System.EventArgs)
        ' The IPTC export has no logic of its own and starts the Save As flow by clicking its menu
        ' item.
        Me.SpeichernUnterToolStripMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' Saves the current file under a new name, either by writing it through the connector or
    ''' through SavePictureAs, or by copying the file. Afterwards it moves the file view to the new
    ''' file.
    ''' </summary>
    Private Sub mSaveAs_Click(sender As System.Object, e As System.EventArgs) Handles SpeichernUnterToolStripMenuItem.Click, tsbSaveAs.Click
        ' Static keeps the last export folder across calls for the form's lifetime; Nothing means
        ' no save dialog has finished yet.
        Static ExportDir As String = Nothing

        Dim curFile As RenraRia.File.FileInfo = mv_Verbinder.File

        Using fDialog As New SaveFileDialog()

            ' The folder watcher is suspended so the save does not trigger view reloads; the
            ' Finally block resumes it on every exit, including the early Exit Sub calls.
            Try

                ' Suchpfad der Datei für den aktuellen BildSpeicherpfad übernehmen
                mv_FileView.SuspendWatcher()

                ' Without a loaded file there is nothing to save; the Finally block still resumes
                ' the watcher.
                If curFile Is Nothing Then Exit Sub

                With fDialog
                    .AddExtension = True
                    .CheckPathExists = True
                    .CheckFileExists = False
                    .FileName = curFile.DisplayName

                    ' Local files start in their own folder and all other access types in the
                    ' user's Pictures folder, unless an earlier export folder was remembered;
                    ' errors while finding the folder are ignored and the dialog's default folder
                    ' is used.
                    Try
                        Select Case curFile.AccessType

                            Case RenraRia.File.AccessType.Local

                                ' Suchpfad der Datei übernehmen
                                If ExportDir Is Nothing Then
                                    .InitialDirectory = curFile.DirectoryName
                                Else
                                    .InitialDirectory = ExportDir
                                End If
                            Case Else

                                ' Suchpfad ist die verborgene Kameradarstellung
                                If ExportDir Is Nothing Then
                                    .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
                                Else
                                    .InitialDirectory = ExportDir
                                End If
                        End Select
                    Catch
                        ' Ermittlung des Pfades wird ignoriert
                    End Try

                    ' The first filter pair offers the current file's own extension; for 3D
                    ' pictures the resource string is appended to the filter.
                    Dim sFormat As String = MsgFilterSelectFile & curFile.Extension & "|" & MsgFilterSelectFile & curFile.Extension

                    If mv_Verbinder.Picture.Is3D Then
                        .Filter = sFormat & "|" & My.Resources.ErrNoAVG
                    Else
                        .Filter = sFormat
                    End If

                    ' Index 1 preselects the file's own format.
                    .FilterIndex = 1

                    ' Suchpfad für die Datei verwenden
                    .RestoreDirectory = True

                    Dim res As DialogResult = fDialog.ShowDialog(Me)

                    Select Case res
                        Case Windows.Forms.DialogResult.OK

                            Dim Extension As String = Nothing

                            ' The 1-based filter index chooses the target extension; index 7 adds
                            ' the multipage addendum to the TIFF extension, and an index not
                            ' listed leaves Extension as Nothing.
                            Select Case fDialog.FilterIndex
                                Case 1
                                    ' Pictureparameter kann bestehendes Plugin bedienen
                                    Extension = curFile.Extension

                                Case 2
                                    ' Pictureparameter kann BMP bedienen
                                    Extension = ExtDIB

                                Case 3
                                    ' Pictureparameter kann JPG bedienen
                                    Extension = ExtJPG

                                Case 4
                                    ' Pictureparameter kann JpegXR bedienen
                                    Extension = ExtJPE

                                Case 5
                                    ' Pictureparameter kann JNG bedienen
                                    Extension = ExtMNG

                                Case 6
                                    ' Pictureparameter kann PNG bedienen
                                    Extension = ExtPNG

                                Case 7
                                    ' Pictureparameter kann TIFF bedienen
                                    Extension = ExtTIF & RenraRia.File.Monikers.FileNameAddendMultiPage

                                Case 8
                                    ' Pictureparameter kann WEBP bedienen
                                    Extension = ExtWEBP

                                Case 9
                                    ' Pictureparameter kann Bilddaten mit Metainformation speichern
                                    Extension = ExtMeta

                                Case 10
                                    Extension = ExtBMP

                                Case 11
                                    Extension = ExtDDS

                                Case 12
                                    Extension = ExtEXR

                                Case 13
                                    ' Dateisuche für Metadaten
                                    Extension = SupportFileSearchStringMeta

                            End Select

                            ' SpeicherParameter übernehmen
                            Select Case fDialog.FilterIndex
                                ' For the file's own format, writable types are saved through the
                                ' connector; other types are copied byte for byte.
                                Case 1
                                    ' Speicherparameter bestimmt selbst Dateiendung
                                    If Picture.IsFileTypeMetaWriteable(curFile.DisplayName) Then
                                        mv_Verbinder.SaveFile(.FileName)
                                    Else
                                        Try
                                            ' An existing target is first renamed to the temp-file
                                            ' extension as a backup; a failed rename is ignored.
                                            If (File.Exists(.FileName)) Then
                                                Try
                                                    File.Move(.FileName, Path.ChangeExtension(.FileName, RenraRia.File.Monikers.FileNameAddendTempFile))
                                                Catch ex As Exception
                                                    ' Umbenennung wird ignoriert
                                                End Try
                                            End If

                                            ' On a successful copy the backup is deleted; on
                                            ' failure it is moved back to the target name and an
                                            ' error is shown.
                                            If curFile.CopyTo(New RenraRia.File.IOFileInfo(fDialog.FileName)) Then
                                                File.Delete(Path.ChangeExtension(.FileName, RenraRia.File.Monikers.FileNameAddendTempFile))
                                            Else
                                                File.Move(Path.ChangeExtension(.FileName, RenraRia.File.Monikers.FileNameAddendTempFile), fDialog.FileName)
                                                RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.SaveFailed), fDialog.FileName, RenraRia.MessageBox.eIcon.Error, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                            End If
                                        Catch ex As Exception
                                            ' Any exception is reported and ends the save before
                                            ' the view is refreshed.
                                            RenraRia.MessageBox.Message.Show(ex.Message, fDialog.FileName, RenraRia.MessageBox.eIcon.Error, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                            Exit Sub
                                        End Try
                                    End If
                                ' Every other filter index goes through SavePictureAs with the
                                ' chosen extension; a False result skips the view refresh.
                                Case Else
                                    ' Externer Speicherparameter bestimmt selbst Dateiendung
                                    If Not SavePictureAs(fDialog.FileName, mv_Verbinder.Picture, Extension) Then Exit Sub
                            End Select

                            ' Dateien für Neuanzeige vorbereiten
                            If mv_FileView.DirView.Path <> System.IO.Path.GetDirectoryName(fDialog.FileName) Then
                                ' Dateiverzeichnis ist verschieden zum aktuellen Verzeichnis. Anzeige wechseln
                                mv_FileView.DirView.SelectPath(System.IO.Path.GetDirectoryName(fDialog.FileName), False)
                            Else
                                ' Dateiverzeichnis ist gleich zum aktuellen Verzeichnis. Daten aktuallisieren
                                mv_FileView.ThreadSaveViewUpdate()
                            End If

                            ' Thumbnail aktuallisieren
                            mv_FileView.RefreshThumbnails(True)
                            ' After the full thumbnail refresh the saved file's thumbnail is
                            ' rebuilt on its own, then focused; a last update follows.
                            mv_FileView.RefreshThumbnail(fDialog.FileName)

                            ' Datei aktivieren
                            mv_FileView.SetFileFocus(fDialog.FileName, True, True)

                            mv_FileView.ThreadSaveViewUpdate()
                    End Select

                    ' This runs after every dialog result, so the next call starts in the folder
                    ' of the last file name, or in the initial folder when there is no name.
                    If String.IsNullOrEmpty(fDialog.FileName) Then
                        ExportDir = fDialog.InitialDirectory
                    Else
                        ExportDir = System.IO.Path.GetDirectoryName(fDialog.FileName)
                    End If
                End With
            Finally
                ' Anzeige Watcher neu starten
                mv_FileView.ResumeWatcher()
            End Try
        End Using
    End Sub

End Class
