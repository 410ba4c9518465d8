Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

' Tests of the memory-card import and the batch worker (area 6-BRW): CopyCard, dlgCopyCardVariable, frmProcess.
' A folder stands for the card: <card>/DCIM/100TEST holds the pictures the test makes.
Public Class CardTests

    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "card-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' The card with small JPEGs; a title given goes into each picture's IPTC object name.
    Friend Shared Function MakeCard(ByVal title As String, ParamArray names() As String) As String
        Dim card As String = TempDir()
        Dim folder As String = Path.Combine(card, "DCIM", "100TEST")
        Directory.CreateDirectory(folder)
        For Each name As String In names
            Dim file As String = Path.Combine(folder, name)
            Using b As New Bitmap(16, 12)
                b.Save(file, ImageFormat.Jpeg)
            End Using
            If title Is Nothing Then Continue For
            Using pic As New RenraRia.Picture.Picture(file, False, True)
                Dim iptc As New RenraRia.Metadata.IPTC(New EscapeSequence() {})
                iptc.TagAdd(IPTCRecord.Application, IPTCApplicationTag.ObjectName, title)
                pic.IPTCObject = iptc.Data
                pic.Save(file)
            End Using
        Next
        Return card
    End Function

    ' The IPTC city of a picture, "" where it has none.
    Friend Shared Function City(ByVal file As String) As String
        Using pic As New RenraRia.Picture.Picture(file, True, False)
            If Not pic.HasIPTC Then Return ""
            Dim tags = New RenraRia.Metadata.IPTC(pic.IPTCObject).Tag(IPTCApplicationTag.City)
            Return If(tags.Length = 0, "", CType(tags(0).Value, Binary).getASCIIZ(0, 0))
        End Using
    End Function

    ' Fills the card dialog (source DCIM, the JPEGs to <target>/Pictures renamed by IPTC title and running number from 7,
    ' the rest to <target>/Other, pictures kept on the card, the batch list named, if any) and starts the import.
    Private Shared Sub Import(ByVal dlg As CopyCard, ByVal card As String, ByVal target As String, ByVal batch As String)
        AppTests.Find(Of TextBox)(dlg, "txtSourcePathDCF").Text = "DCIM"
        AppTests.Find(Of TextBox)(dlg, "txtDestPath").Text = ""
        AppTests.WhenShown(Of dlgCopyCardVariable)(
            Sub(variables)
                AppTests.Find(Of TextBox)(variables, "txtFileExt").Text = "*.jpg"
                AppTests.Find(Of ComboBox)(variables, "cmbParam").SelectedIndex = 0  ' only these extensions
                With AppTests.Find(Of TextBox)(variables, "txtRenameString")
                    .AppendText(Path.Combine(target, "Pictures", "%IPTC_ObjectName%_%NN%"))
                    .AppendText(Environment.NewLine & Path.Combine(target, "Other") & Path.DirectorySeparatorChar)
                End With
                AppTests.Find(Of Button)(variables, "OK_Button").PerformClick()
            End Sub)
        AppTests.Find(Of Button)(dlg, "cmdDirectoryBrowse").PerformClick()
        AppTests.Find(Of CheckBox)(dlg, "chkBackup").Checked = False
        AppTests.Find(Of CheckBox)(dlg, "chkBatch").Checked = batch IsNot Nothing
        AppTests.Find(Of ComboBox)(dlg, "cmbBatch").Text = batch
        AppTests.Find(Of ComboBox)(dlg, "cmbQuestion").SelectedIndex = 3     ' keep the pictures on the card
        AppTests.Find(Of ComboBox)(dlg, "cmbIndex").SelectedIndex = 0
        AppTests.Find(Of NumericUpDown)(dlg, "numIndex").Value = 7
        If card Is Nothing Then
            ' the card chosen as a user does: Load From Folder, and OK in the folder browser, which opens on the desktop
            Dim browse As New Timer With {.Interval = 50}
            AddHandler browse.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                            If f.Visible AndAlso f.Text = "Browse For Folder" Then browse.Dispose() : DirectCast(f.AcceptButton, Button).PerformClick() : Exit For
                                        Next
                                    End Sub
            browse.Start()
            AppTests.Find(Of Button)(dlg, "cmdLoadFromFolder").PerformClick()
        Else
            With AppTests.Find(Of ListBox)(dlg, "lstDrives")
                .Items.Clear()
                .Items.Add(New DictionaryEntry("card", card))
                .SetSelected(0, True)
            End With
        End If
        AppTests.Find(Of Button)(dlg, "OK_Button").PerformClick()
    End Sub

    ' Card import: the target paths are put together in dlgCopyCardVariable (one line for the JPEGs, one for the rest);
    ' the files of the card are copied there under the names the rename pattern gives (IPTC title, running number from
    ' the number set in the dialog), stay on the card when the dialog is told to keep them, and the copies go through
    ' the batch list chosen in the dialog (frmProcess).
    <Fact>
    Public Sub CardImportCopiesRenamesAndHandsTheCopiesToTheBatch()
        Dim card As String = MakeCard("Jane", "IMG_0001.JPG", "IMG_0002.JPG")
        File.WriteAllText(Path.Combine(card, "DCIM", "100TEST", "IMG_0001.WAV"), "voice memo")
        Dim target As String = TempDir()
        Call New INI.FileBase().Create(AppFunctions.PropertyPath() & "Batch.ini") ' a saved work list: the file is there
        Dim batchLists As New INI.FileBase(AppFunctions.PropertyPath() & "Batch.ini")
        batchLists.SectionAddIfNotExist("CardImport", True)
        batchLists.Item("CardImport", True).Key("0") = New Batch.ValueSet With {.MetaType = Batch.MetaType.IPTC, .Variable = "City", .Value = "Berlin"}.Save()
        batchLists.Save(False)
        Using dlg As New CopyCard()
            dlg.Show()
            Import(dlg, card, target, "CardImport")
        End Using
        Dim pictures As String() = Directory.GetFiles(Path.Combine(target, "Pictures")).OrderBy(Function(f) f).ToArray()
        Assert.Equal({"Jane_07.JPG", "Jane_08.JPG"}, pictures.Select(Function(f) Path.GetFileName(f)))
        Assert.Equal({"Berlin", "Berlin"}, pictures.Select(Function(f) City(f)))
        Assert.Equal({"IMG_0001.WAV"}, Directory.GetFiles(Path.Combine(target, "Other")).Select(Function(f) Path.GetFileName(f)))
        Assert.Equal(3, Directory.GetFiles(Path.Combine(card, "DCIM", "100TEST")).Length)
    End Sub

    ' Favourite target paths: added while another is chosen, the list is filled anew; chosen, a favourite gives its
    ' path to the target box; deleted while chosen, it leaves the list.
    <Fact>
    Public Sub FavouritePathsAreAddedChosenAndDeleted()
        Dim names As String() = {"A" & Guid.NewGuid().ToString("N"), "B" & Guid.NewGuid().ToString("N")}
        Using dlg As New CopyCard()
            dlg.Show()
            Dim list As ComboBox = AppTests.Find(Of ComboBox)(dlg, "cmbRenameList")
            Dim target As TextBox = AppTests.Find(Of TextBox)(dlg, "txtDestPath")
            For Each name As String In names
                target.Text = Path.Combine(Path.GetTempPath(), name)
                list.Text = name
                AppTests.Find(Of Button)(dlg, "btnFavoriteAdd").PerformClick()
                list.SelectedItem = list.Items.Cast(Of INI.Key)().Single(Function(k) k.Name = name)
            Next
            target.Text = ""
            list.SelectedItem = list.Items.Cast(Of INI.Key)().Single(Function(k) k.Name = names(0))
            Assert.Equal(Path.Combine(Path.GetTempPath(), names(0)), target.Text)
            AppTests.Find(Of Button)(dlg, "btnFavoritesDel").PerformClick()
            Assert.Equal({names(1)}, list.Items.Cast(Of INI.Key)().Select(Function(k) k.Name).Where(Function(n) names.Contains(n)))
        End Using
    End Sub

    ' Card scan sorted by file date over two numbered folders: a file of the second folder joins the card of the
    ' picture of the same number in the first, also when the sort after the first folder has moved that card.
    <Fact>
    Public Sub CardScanByFileDateJoinsTheFilesOfBothFoldersByNumber()
        Dim dcim As String = Path.Combine(TempDir(), "DCIM")
        Directory.CreateDirectory(Path.Combine(dcim, "100TEST"))
        Directory.CreateDirectory(Path.Combine(dcim, "101TEST"))
        Dim folders As String() = Directory.GetDirectories(dcim)          ' in the order the scan reads them
        File.WriteAllText(Path.Combine(folders(0), "IMG_0001.JPG"), "")
        File.WriteAllText(Path.Combine(folders(0), "IMG_0002.JPG"), "")
        Dim pictures As String() = Directory.GetFiles(folders(0)).Select(Function(f) Path.GetFileName(f)).ToArray()
        File.SetLastWriteTime(Path.Combine(folders(0), pictures(0)), New Date(2020, 1, 2)) ' the sort turns them round
        File.SetLastWriteTime(Path.Combine(folders(0), pictures(1)), New Date(2020, 1, 1))
        File.WriteAllText(Path.Combine(folders(1), Path.ChangeExtension(pictures(0), "WAV")), "voice memo")
        Using form As New Form, scan As New CopyCard.ScanDrive(form, Path.GetDirectoryName(dcim), "DCIM", CopyCard.LinkSortingInfo.FileDateTime, False)
            scan.Start()
            Assert.True(WaitFor(Function() scan.IsCompleted), "the scan does not end")
            Assert.Equal({pictures(1), pictures(0)}, scan.Files.Select(Function(c) c.FileNames(0).Source.DisplayName))
            Assert.Equal({pictures(0), Path.ChangeExtension(pictures(0), "WAV")}, scan.Files(1).FileNames.Select(Function(f) f.Source.DisplayName))
        End Using
    End Sub

    ' Copy of the scanned cards (as Cache And Wait copies them): a card whose scan found no files is passed over, and
    ' the files of the cards scanned after it are copied too (each copy then stands in for its file on the card).
    <Fact>
    Public Sub CardCopyGoesOnPastACardWithoutFiles()
        Dim empty As String = MakeCard(Nothing)
        Dim card As String = MakeCard(Nothing, "IMG_0001.JPG")
        Dim original As String = Path.Combine(card, "DCIM", "100TEST", "IMG_0001.JPG")
        Using dlg As New CopyCard(), first As New CopyCard.ScanDrive(dlg, empty, "DCIM", CopyCard.LinkSortingInfo.UnSorted, False),
              last As New CopyCard.ScanDrive(dlg, card, "DCIM", CopyCard.LinkSortingInfo.UnSorted, False)
            dlg.Show()
            first.Start()
            last.Start()
            Assert.True(WaitFor(Function() first.IsCompleted AndAlso last.IsCompleted), "the scans do not end")
            Assert.Empty(first.Files)
            Dim copy As Reflection.MethodInfo = GetType(CopyCard).GetMethod("CopyScannedFiles", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Assert.True(CBool(copy.Invoke(dlg, {New List(Of CopyCard.ScanDrive) From {first, last}, TempDir(), False, New List(Of String)})))
            Dim copied As String = last.Files(0).FileNames(0).Source.FullName
            Try
                Assert.NotEqual(original, copied)
                Assert.True(File.Exists(copied), copied)
            Finally
                If copied <> original Then Directory.Delete(Path.GetDirectoryName(copied), True)
            End Try
        End Using
    End Sub

    ' Lets the forms work (invokes of the worker threads) until the condition holds or the time is up.
    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 20000) As Boolean
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms AndAlso Not condition()
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function

    ' Batch work, unattended (the main window's command-line switch -6 and its list of pictures): the saved work list
    ' (here a value set into IPTC City) is read from Batch.ini and frmProcess works it on every picture, saves them and
    ' is ready when no error came up.
    <Fact>
    Public Sub UnattendedBatchSetsTheValueInEveryPicture()
        Dim folder As String = Path.Combine(MakeCard(Nothing, "a.jpg", "b.jpg"), "DCIM", "100TEST")
        Dim files = Directory.GetFiles(folder).Select(Function(f) RenraRia.File.FileInfo.Create(f)).ToArray()
        Call New INI.FileBase().Create(AppFunctions.PropertyPath() & "Batch.ini") ' a saved work list: the file is there
        Dim batchLists As New INI.FileBase(AppFunctions.PropertyPath() & "Batch.ini")
        batchLists.SectionAddIfNotExist("Unattended", True)
        batchLists.Item("Unattended", True).Key("0") = New Batch.ValueSet With {.MetaType = Batch.MetaType.IPTC, .Variable = "City", .Value = "Berlin"}.Save()
        batchLists.Save(False)
        Using worker As frmProcess = Batch.View.CreateProcessInstance("Unattended", files)
            Assert.True(WaitFor(Function() worker.IsReady), "the worker is not ready")
        End Using
        Assert.Equal({"Berlin", "Berlin"}, Directory.GetFiles(folder).Select(Function(f) City(f)))
    End Sub

    ' Batch work on a list field: a value set of the current-value placeholder (frmProcess.UnknownValue), a line break and
    ' a new keyword keeps the picture's two keywords and adds the new one, with neither the placeholder nor the line break.
    <Fact>
    Public Sub UnattendedBatchAddsAKeywordBehindThePlaceholder()
        Dim file As String = Path.Combine(MakeCard(Nothing, "a.jpg"), "DCIM", "100TEST", "a.jpg")
        Using pic As New RenraRia.Picture.Picture(file, False, True)
            Dim iptc As New RenraRia.Metadata.IPTC(New EscapeSequence() {})
            iptc.TagAdd(IPTCRecord.Application, IPTCApplicationTag.Keywords, "alpha")
            iptc.TagAdd(IPTCRecord.Application, IPTCApplicationTag.Keywords, "beta")
            pic.IPTCObject = iptc.Data
            pic.Save(file)
        End Using
        Call New INI.FileBase().Create(AppFunctions.PropertyPath() & "Batch.ini") ' a saved work list: the file is there
        Dim batchLists As New INI.FileBase(AppFunctions.PropertyPath() & "Batch.ini")
        batchLists.SectionAddIfNotExist("Keywords", True)
        batchLists.Item("Keywords", True).Key("0") = New Batch.ValueSet With {.MetaType = Batch.MetaType.IPTC, .Variable = "Keywords", .Value = "&ĨȤ" & vbCrLf & "gamma"}.Save()
        batchLists.Save(False)
        Using worker As frmProcess = Batch.View.CreateProcessInstance("Keywords", {RenraRia.File.FileInfo.Create(file)})
            Assert.True(WaitFor(Function() worker.IsReady), "the worker is not ready")
        End Using
        Using pic As New RenraRia.Picture.Picture(file, True, False)
            Dim keywords = New RenraRia.Metadata.IPTC(pic.IPTCObject).Tag(IPTCApplicationTag.Keywords)
            Assert.Equal({"alpha", "beta", "gamma"}, keywords.Select(Function(t) CType(t.Value, Binary).getASCIIZ(0, 0)))
        End Using
    End Sub

    ' Card import from the main window's start (switch ",2"): the card dialog comes up over the main window, the card
    ' (its DCIM folder on the desktop) is chosen with Load From Folder, and its pictures are copied into the target folder.
    <Fact>
    Public Sub SwitchTwoStartsTheCardImport()
        Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Directory.CreateDirectory(desktop)
        Directory.Move(Path.Combine(MakeCard("Jane", "IMG_0001.JPG"), "DCIM"), Path.Combine(desktop, "DCIM"))
        Dim target As String = TempDir()
        ' the dialog may come up while the main window is still being made (its start lets messages through)
        AppTests.WhenShown(Of CopyCard)(Sub(dlg) Import(dlg, Nothing, target, Nothing))
        AppTests.StartMainWindow({",2"}, Sub(main) Assert.True(WaitFor(Function() Directory.Exists(Path.Combine(target, "Pictures"))), "no import"))
        Assert.Equal({"Jane_07.JPG"}, Directory.GetFiles(Path.Combine(target, "Pictures")).Select(Function(f) Path.GetFileName(f)))
    End Sub

End Class
