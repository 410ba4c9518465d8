Imports System.Drawing
Imports System.Windows.Forms
Imports RF = RenraRia.File

' Tests of the shared controls and dialogs of the main program (area 2-CTRL).
Public Class CtrlTests

    ' Works the next dialog of type T once it is shown (a timer ticks inside its modal loop); the dialog is
    ' closed afterwards in any case, so a failing step cannot leave the test waiting.
    Private Shared Sub WhenShown(Of T As Form)(act As Action(Of T), Optional closeAfter As Boolean = True)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    Dim dialog As T = TryCast(f, T)
                    If dialog Is Nothing OrElse Not dialog.Visible Then Continue For
                    timer.Stop()
                    timer.Dispose()
                    Try
                        act(dialog)
                    Finally
                        If closeAfter AndAlso Not dialog.IsDisposed AndAlso dialog.Visible Then dialog.Close()
                    End Try
                    Exit For
                Next
            End Sub
        timer.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ' A control of a form whose designer gives it no name: through the form's member of that name.
    Private Shared Function Member(Of T)(form As Object, name As String) As T
        Return DirectCast(form.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).GetValue(form), T)
    End Function

    ' A click as the user gives it (a check box toggles itself before it reports the click).
    Private Shared Sub Click(control As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(control, {EventArgs.Empty})
    End Sub

    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ctrl-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' The main window keeps its place, size and the layout of its controls in the settings INI through InitClasses.
    <Fact>
    Public Sub WindowLayoutIsSavedToTheIniAndRestored()
        Dim file As String = Path.Combine(TempDir(), "settings.cfg")
        IO.File.WriteAllText(file, "")

        Using form As New Form With {.Name = "frmLayout", .StartPosition = FormStartPosition.Manual, .FormBorderStyle = FormBorderStyle.Sizable}
            Dim panel As New Panel With {.Name = "pnlLeft", .Location = New Point(5, 5), .Size = New Size(50, 60)}
            form.Controls.Add(panel)
            Dim init As New RenraRia.Initialization.InitClasses(form, New INI.FileBase(file))
            init.Add(panel)
            form.Location = New Point(40, 50)
            form.Size = New Size(420, 310)
            panel.Location = New Point(12, 14)
            panel.Size = New Size(80, 90)
            init.Save()
        End Using

        Using form As New Form With {.Name = "frmLayout", .StartPosition = FormStartPosition.Manual, .FormBorderStyle = FormBorderStyle.Sizable}
            Dim panel As New Panel With {.Name = "pnlLeft", .Location = New Point(5, 5), .Size = New Size(50, 60)}
            form.Controls.Add(panel)
            Dim init As New RenraRia.Initialization.InitClasses(form, New INI.FileBase(file))
            init.Add(panel)
            init.Load()
            Assert.Equal(New Point(40, 50), form.Location)
            Assert.Equal(New Size(420, 310), form.Size)
            Assert.Equal(New Point(12, 14), panel.Location)
            Assert.Equal(New Size(80, 90), panel.Size)
        End Using
    End Sub

    ' The file system model behind the folder tree and the thumbnails: a folder's files and sub-folders with their
    ' sizes, dates and types.
    <Fact>
    Public Sub FolderModelListsFilesAndSubFolders()
        Dim dir As String = TempDir()
        IO.File.WriteAllBytes(Path.Combine(dir, "Bild.jpg"), New Byte(4) {})
        IO.File.WriteAllText(Path.Combine(dir, "Notiz.txt"), "abc")
        Dim stamp As New Date(2020, 5, 6, 7, 8, 9)
        IO.File.SetLastWriteTime(Path.Combine(dir, "Bild.jpg"), stamp)
        Directory.CreateDirectory(Path.Combine(dir, "Unter"))

        Dim folder As New RenraRia.File.DirectoryInfo(dir)
        Dim files As RenraRia.File.FileInfo() = folder.GetFiles().OrderBy(Function(f) f.Name).ToArray()
        Assert.Equal({"Bild.jpg", "Notiz.txt"}, files.Select(Function(f) f.Name).ToArray())
        Assert.Equal({5L, 3L}, files.Select(Function(f) f.Length).ToArray())
        Assert.Equal(stamp, files(0).LastWriteTime)
        Assert.Equal(".jpg", files(0).Extension)
        Assert.Equal(RenraRia.File.AccessType.Local, files(0).AccessType)
        Assert.Equal(dir, files(0).DirectoryName)

        Dim pictures As RenraRia.File.FileInfo() = folder.GetFiles(".jpg", ".png")
        Assert.Equal("Bild.jpg", pictures.Single().Name)

        Dim subFolder As RenraRia.File.DirectoryInfo = folder.GetDirectories().Single()
        Assert.Equal("Unter", subFolder.Name)
        Assert.Empty(subFolder.GetFiles())
    End Sub

    ' Overwrite: copying onto a file that exists asks first; "replace" overwrites it with the copied file.
    <Fact>
    Public Sub CopyOntoAnExistingFileAsksAndReplacesIt()
        Dim source As String = TempDir(), target As String = TempDir()
        IO.File.WriteAllText(Path.Combine(source, "a.txt"), "neu")
        IO.File.WriteAllText(Path.Combine(target, "a.txt"), "alt")
        Dim asked As Boolean = False
        WhenShown(Of RenraRia.Dialog.FileActionDialog)(
            Sub(dialog)
                asked = (dialog.Page = RenraRia.Dialog.FileActionDialog.ePage.ReplaceOrIgnore)
                Member(Of Button)(dialog, "btnReplace").PerformClick()
            End Sub, closeAfter:=False)
        Dim copied As Boolean = RenraRia.File.FileSystemInfo.Copy({New RenraRia.File.IOFileInfo(Path.Combine(source, "a.txt"))},
                                                                   {New RenraRia.File.DirectoryInfo(target)}, Nothing)
        Assert.True(asked)
        Assert.True(copied)
        Assert.Equal("neu", IO.File.ReadAllText(Path.Combine(target, "a.txt")))
        Assert.Equal("neu", IO.File.ReadAllText(Path.Combine(source, "a.txt")))
    End Sub

    ' Overwrite by choice: "choose" opens the compare view of the file on both sides; the source side ticked for all,
    ' Continue copies it over the target's file.
    <Fact>
    Public Sub ChoiceInTheCompareViewReplacesTheTargetFile()
        Dim source As String = TempDir(), target As String = TempDir()
        IO.File.WriteAllText(Path.Combine(source, "a.txt"), "neu")
        IO.File.WriteAllText(Path.Combine(target, "a.txt"), "alt")
        Dim listed As Integer = 0
        WhenShown(Of FileCompareOverrideDialog)(
            Sub(dialog)
                listed = Member(Of ListBox)(dialog, "lstFiles").Items.Count
                Click(Member(Of CheckBox)(dialog, "chkFileSource"))
                Member(Of Button)(dialog, "btnCONTINUE").PerformClick()
            End Sub, closeAfter:=False)
        WhenShown(Of RenraRia.Dialog.FileActionDialog)(Sub(dialog) Member(Of Button)(dialog, "btnChoice").PerformClick(), closeAfter:=False)
        Assert.True(RenraRia.File.FileSystemInfo.Copy({New RenraRia.File.IOFileInfo(Path.Combine(source, "a.txt"))},
                                                      {New RenraRia.File.DirectoryInfo(target)}, Nothing))
        Assert.Equal(1, listed)
        Assert.Equal("neu", IO.File.ReadAllText(Path.Combine(target, "a.txt")))
    End Sub

    ' Moving a file to a place of another kind (written through that place's own stream, as FTP): the data lands at the
    ' target and the source goes.
    <Fact>
    Public Sub MoveToAnotherKindOfPlaceKeepsTheDataAtTheTarget()
        Dim dir As String = TempDir()
        IO.File.WriteAllText(Path.Combine(dir, "a.txt"), "daten")
        Assert.True(New RF.IOFileInfo(Path.Combine(dir, "a.txt")).MoveTo(New OtherPlaceFile(Path.Combine(dir, "b.txt"))))
        Assert.False(IO.File.Exists(Path.Combine(dir, "a.txt")))
        Assert.Equal("daten", IO.File.ReadAllText(Path.Combine(dir, "b.txt")))
    End Sub

    Private Class OtherPlaceFile : Inherits RF.FileInfo
        Public Sub New(file As String)
            MyBase.New(file, Nothing, RF.AccessType.FTP)
        End Sub
        Public Overrides Function OpenWrite() As Stream
            Return IO.File.Create(FullName)
        End Function
    End Class

    ' A folder copied into another folder: its files keep their names there.
    <Fact>
    Public Sub CopyOfAFolderKeepsTheNamesOfItsFiles()
        Dim source As String = TempDir(), target As String = TempDir()
        IO.File.WriteAllText(Path.Combine(source, "a.txt"), "a")
        Assert.True(RF.FileSystemInfo.Copy({New RF.DirectoryInfo(source)}, {New RF.DirectoryInfo(target)}, Nothing))
        Assert.Equal("a", IO.File.ReadAllText(Path.Combine(target, "a.txt")))
    End Sub

    ' A folder in a container (as a ZIP file or a device): the properties asked for are those of the file named.
    <Fact>
    Public Sub ContainerFolderGivesThePropertiesOfTheFileNamed()
        Dim folder As New RF.DirectoryInfo("box:/a", Nothing, RF.AccessType.ZIPCollection) With {.ItemContainer = New ItemBox}
        Assert.Equal("box:/a/x.jpg", folder.GetFileProperties("box:/a/x.jpg").FullName)
    End Sub

    ' A file copied to another folder of its container: the container copies it to that folder under its name.
    <Fact>
    Public Sub CopyWithinAContainerGoesToTheTargetFolder()
        Dim box As New ItemBox
        Dim source As New RF.DirectoryInfo("box:/a", Nothing, RF.AccessType.ZIPCollection) With {.ItemContainer = box}
        Dim target As New RF.DirectoryInfo("box:/b", Nothing, RF.AccessType.ZIPCollection) With {.ItemContainer = box}
        Assert.True(RF.FileSystemInfo.Copy({New RF.FileInfo("box:/a/x.jpg", Nothing, RF.AccessType.ZIPCollection, source, box)}, {target}, Nothing))
        Assert.Equal("box:/a/x.jpg > box:/b/x.jpg", box.Copied)
    End Sub

    ' A container that holds nothing, gives an item's properties by its name and notes the copy it is asked for.
    Private Class ItemBox : Implements RF.ItemContainer, RF.StreamHelper
        Public Copied As String
        Public Function ItemProperties(name As String) As RF.FileInfo Implements RF.ItemContainer.ItemProperties
            Return New RF.FileInfo(name, Nothing, RF.AccessType.ZIPCollection)
        End Function
        Public Function CopyItem(name As String, newName As String) As Boolean Implements RF.ItemContainer.CopyItem
            Copied = name & " > " & newName
            Return True
        End Function
        Public Function PathSeparator() As Char Implements RF.ItemContainer.PathSeparator
            Return "/"c
        End Function
        Public Function StreamHelper() As RF.StreamHelper Implements RF.ItemContainer.StreamHelper
            Return Me
        End Function
        Public Function Items(name As String) As RF.FileInfo() Implements RF.ItemContainer.Items
            Return {}
        End Function
        Public Function Items(name As String, ext As String) As RF.FileInfo() Implements RF.ItemContainer.Items
            Return {}
        End Function
        Public Function Items(name As String, ParamArray exts() As String) As RF.FileInfo() Implements RF.ItemContainer.Items
            Return {}
        End Function
        Public Function Container(name As String) As RF.DirectoryInfo() Implements RF.ItemContainer.Container
            Return {}
        End Function
        Public Function RenameItem(name As String, newName As String) As Boolean Implements RF.ItemContainer.RenameItem
            Return False
        End Function
        Public Function MoveItem(name As String, newName As String) As Boolean Implements RF.ItemContainer.MoveItem
            Return False
        End Function
        Public Function DeleteItem(name As String) As Boolean Implements RF.ItemContainer.DeleteItem
            Return False
        End Function
        Public Function CreateContainer(name As String) As Boolean Implements RF.ItemContainer.CreateContainer
            Return False
        End Function
        Public Function Exists(name As String) As Boolean Implements RF.ItemContainer.Exists
            Return False
        End Function
        Public Function ReadStream(name As String, ByRef length As Long) As Stream Implements RF.StreamHelper.ReadStream
            Return Nothing
        End Function
        Public Function WriteStream(name As String) As Stream Implements RF.StreamHelper.WriteStream
            Return Nothing
        End Function
        Public Function Open(name As String, mode As FileMode, ByRef length As Long) As Stream Implements RF.StreamHelper.Open
            Return Nothing
        End Function
        Public Function Open(name As String, mode As FileMode, access As FileAccess, ByRef length As Long) As Stream Implements RF.StreamHelper.Open
            Return Nothing
        End Function
        Public Function Open(name As String, mode As FileMode, access As FileAccess, share As FileShare, ByRef length As Long) As Stream Implements RF.StreamHelper.Open
            Return Nothing
        End Function
        Public Function SupportsOpen() As Boolean Implements RF.StreamHelper.SupportsOpen
            Return False
        End Function
        Public Function SupportsFileMode(mode As FileMode) As Boolean Implements RF.StreamHelper.SupportsFileMode
            Return False
        End Function
        Public Function SupportsFileAccess(access As FileAccess) As Boolean Implements RF.StreamHelper.SupportsFileAccess
            Return False
        End Function
        Public Function SupportsFileShare(share As FileShare) As Boolean Implements RF.StreamHelper.SupportsFileShare
            Return False
        End Function
    End Class

    ' A rating column of a grid: the cell hands its stars (in the column's star colour) to the rating editor and takes
    ' the edited stars back.
    <Fact>
    Public Sub RatingCellEditsTheStarsAndGivesThemBack()
        Using form As New Form, grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
            grid.Columns.Add(New RenraRia.Grid.RatingColumn(5, False, Color.Red))
            grid.Rows.Add(New Object() {3})
            form.Controls.Add(grid)
            form.Show()
            grid.CurrentCell = grid(0, 0)
            Assert.True(grid.BeginEdit(False))
            Dim editor As Rating = DirectCast(grid.EditingControl, Rating)
            Assert.Equal(3, editor.Rating)
            Assert.Equal(Color.Red, editor.StarColor)
            editor.Rating = 5
            editor.Dirty = True
            Assert.True(grid.EndEdit())
            Assert.Equal(5, CInt(grid(0, 0).Value))
            editor.RatingPercent = 50 ' a percent rating (Exif RatingPercent) shows the nearest stars
            Assert.Equal(3, editor.Rating)
        End Using
    End Sub

    ' A colour-button column: the cell hands its text to the button editor and takes the editor's text and image back.
    <Fact>
    Public Sub ColorButtonCellHandsItsTextToTheButtonAndBack()
        Using form As New Form, grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
            grid.Columns.Add(New RenraRia.Grid.ColorButtonColumn())
            grid.Rows.Add(New Object() {"Rot"})
            form.Controls.Add(grid)
            form.Show()
            grid.CurrentCell = grid(0, 0)
            Assert.True(grid.BeginEdit(False))
            Dim editor As ColorButton = DirectCast(grid.EditingControl, ColorButton)
            Assert.Equal("Rot", editor.Text)
            editor.Text = "Blau"
            grid.NotifyCurrentCellDirty(True)
            Assert.True(grid.EndEdit())
            Assert.Equal("Blau", DirectCast(grid(0, 0).Value, RenraRia.Grid.ColorButtonValue).Text)
        End Using
    End Sub

    ' The editors of a masked and a big text column: typing marks their value changed, so the grid commits it when the
    ' cell is left.
    <Fact>
    Public Sub MaskedTextEditorMarksTypingAsChanged()
        For Each cell As DataGridViewCell In {New RenraRia.Grid.Ableitungen.DataGridView_MaskedTextBoxCell(), New RenraRia.Grid.Ableitungen.DataGridView_BigTextBoxCell()}
            Using grid As New DataGridView
                Dim editor = DirectCast(Activator.CreateInstance(cell.EditType), IDataGridViewEditingControl)
                editor.EditingControlDataGridView = grid
                DirectCast(editor, Control).Text = "12"
                Assert.True(editor.EditingControlValueChanged)
                DirectCast(editor, Control).Dispose()
            End Using
        Next
    End Sub

    ' A colour button put on a form with a red fore colour, without one of its own, paints its text in red.
    <Fact>
    Public Sub ColorButtonPaintsItsTextInTheForeColorOfItsForm()
        Using form As New Form With {.ForeColor = Color.Red, .StartPosition = FormStartPosition.Manual, .Location = New Point(-3000, -3000)},
              button As New ColorButton With {.Text = "WWWW", .Size = New Size(120, 40), .Font = New Font(FontFamily.GenericSansSerif, 16, FontStyle.Bold)},
              bmp As New Bitmap(120, 40)
            form.Controls.Add(button)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                GetType(ColorButton).GetMethod("OnPaint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(button, {New PaintEventArgs(g, button.ClientRectangle)})
            End Using
            Dim red As Integer = 0
            For x As Integer = 0 To 119
                For y As Integer = 0 To 39
                    Dim c As Color = bmp.GetPixel(x, y)
                    If c.R > 160 AndAlso c.G < 90 AndAlso c.B < 90 Then red += 1
                Next
            Next
            Assert.True(red > 30, "red text pixels: " & red)
        End Using
    End Sub

    ' A standard colour button paints its face under an Office skin style; a 3x3 one paints too (nothing to see, no exception).
    <Fact>
    Public Sub ColorButtonPaintsUnderAnOfficeSkinAndWhenTiny()
        Dim paint As Func(Of Size, Color) =
            Function(size)
                Using button As New ColorButton With {.BackColor = SystemColors.Control, .Size = size}, bmp As New Bitmap(80, 24), g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.Magenta)
                    GetType(ColorButton).GetMethod("OnPaint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(button, {New PaintEventArgs(g, button.ClientRectangle)})
                    Return bmp.GetPixel(40, 12)
                End Using
            End Function
        Dim before As RenraRia.Skin.Skin.SkinStyleMember = RenraRia.Skin.Skin.SkinStyle
        Try
            RenraRia.Skin.Skin.SkinStyle = RenraRia.Skin.Skin.SkinStyleMember.Office2007
            Assert.NotEqual(Color.Magenta.ToArgb(), paint(New Size(80, 24)).ToArgb())
            RenraRia.Skin.Skin.SkinStyle = RenraRia.Skin.Skin.SkinStyleMember.Vista
            paint(New Size(3, 3))
        Finally
            RenraRia.Skin.Skin.SkinStyle = before
        End Try
    End Sub

    ' Compare and edit an INI key: old and new value stand side by side; on apply the target key takes the edited value.
    <Fact>
    Public Sub IniKeyCompareAppliesTheEditedValue()
        Dim target As New INI.Key("Farbe", "rot", "alt")
        WhenShown(Of dlgCompareEditINIKey)(
            Sub(dialog)
                Assert.Equal("rot", Find(Of TextBox)(dialog, "txtOldValue").Text)
                Dim newValue As TextBox = Find(Of TextBox)(dialog, "txtNewValue")
                Assert.Equal("blau", newValue.Text)
                newValue.Text = "grün"
                Find(Of Button)(dialog, "btnApply").PerformClick()
            End Sub)
        Dim result As DialogResult = RenraRia.Dialog.INIForms.KeyCompare(target, New INI.Key("Farbe", "blau", "neu"), "Übernehmen")
        Assert.Equal(DialogResult.OK, result)
        Assert.Equal("grün", target.Value)
        Assert.Equal("neu", target.Comment)
    End Sub

    ' Fast dialog: the pictures of a folder one by one (other files left out), the arrows step through them.
    <Fact>
    Public Sub FastDialogStepsThroughThePicturesOfAFolder()
        Dim dir As String = TempDir()
        For Each name As String In {"a.jpg", "b.jpg"}
            Using bmp As New Bitmap(16, 16)
                bmp.Save(Path.Combine(dir, name), Imaging.ImageFormat.Jpeg)
            End Using
        Next
        IO.File.WriteAllText(Path.Combine(dir, "notiz.txt"), "x")
        Dim format As String = FastDialog.GetLocalResources(Globalization.CultureInfo.CurrentCulture.Name, Nothing)(5)
        Using dialog As New FastDialog({New RenraRia.File.DirectoryInfo(dir)})
            dialog.Show()
            Dim status As TextBox = Member(Of TextBox)(dialog, "Status")
            Assert.Equal(String.Format(format, 1, 2), status.Text)
            Member(Of Button)(dialog, "btnRight").PerformClick()
            Assert.Equal(String.Format(format, 2, 2), status.Text)
            Assert.False(Member(Of Button)(dialog, "btnRight").Enabled)
            Assert.True(Member(Of Button)(dialog, "btnLeft").Enabled)
        End Using
    End Sub

    ' Fast dialog, the Model field of a picture with Make and Model edited as the user does (focus, type, leave): the
    ' picture is marked changed; the save question of the next step names the picture, Cancel keeps it and the edit,
    ' and the next step (changes not saved) goes on from that picture.
    <Fact>
    Public Sub FastDialogEditedModelFieldIsKeptOnCancelledStep()
        Dim dir As String = TempDir()
        For Each name As String In {"a.jpg", "b.jpg", "c.jpg"}
            Using bmp As New Bitmap(16, 16)
                bmp.Save(Path.Combine(dir, name), Imaging.ImageFormat.Jpeg)
            End Using
            Dim pic As New RenraRia.Picture.Picture(Path.Combine(dir, name), False, True)
            Dim jpg As RenraRia.Picture.JPEG = CType(pic.SourceClass, RenraRia.Picture.JPEG)
            jpg.ExifCreate()
            jpg.ExifObject().Page(0).TagAdd(RenraRia.Picture.ExifTag.Make, "M")
            jpg.ExifObject().Page(0).TagAdd(RenraRia.Picture.ExifTag.Model, "X")
            pic.Save(Path.Combine(dir, name))
            pic.Dispose()
        Next
        Dim format As String = FastDialog.GetLocalResources(Globalization.CultureInfo.CurrentCulture.Name, Nothing)(5)
        Using dialog As New FastDialog({New RenraRia.File.DirectoryInfo(dir)})
            dialog.Show()
            Dim model As ExifTextBox = Find(Of ExifTextBox)(dialog, "staModel")
            Assert.Equal("X", model.Text)
            model.Select()
            model.Text = "XY"
            Find(Of ExifTextBox)(dialog, "staMake").Select()
            Assert.True(dialog.Dirty)
            Dim question As String = Nothing
            WhenShown(Of dlgMessage)(Sub(message)
                                         question = CStr(GetType(dlgMessage).GetField("_Message", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(message)) ' the text it paints
                                         Find(Of Button)(message, "cmdCancel").PerformClick()
                                     End Sub, False)
            Member(Of Button)(dialog, "btnRight").PerformClick()
            Assert.Contains(Path.Combine(dir, Find(Of Control)(dialog, "staFileName").Text), question)
            Assert.Equal(String.Format(format, 1, 3), Member(Of TextBox)(dialog, "Status").Text)
            Assert.Equal("XY", model.Text)
            WhenShown(Of dlgMessage)(Sub(message) Find(Of Button)(message, "cmdNo").PerformClick(), False)
            Member(Of Button)(dialog, "btnRight").PerformClick()
            Assert.Equal(String.Format(format, 2, 3), Member(Of TextBox)(dialog, "Status").Text)
        End Using
    End Sub

    ' Rational field on an Exif tag in its scalar mode (ArrayIndex -1): the value edited is kept in the tag when the
    ' field is left.
    <Fact>
    Public Sub RationalFieldKeepsTheEditOfASingleValueTag()
        Dim tiff As New RenraRia.Picture.Tiff()
        tiff.ExifCreate()
        tiff.GetIFDByDef(RenraRia.Picture.IFDPos.ExifIFD).TagAdd(RenraRia.Picture.ExifTag.ExposureTime, New RenraRia.Types.Bruch_UINT(1UI, 60UI), RenraRia.Picture.TIFF_IFDType.Auto)
        Using form As New Form, field As New RationalField With {.ArrayIndex = -1}
            form.Controls.Add(field)
            form.Show()
            field.ExifInfo = tiff
            field.ExifTag = RenraRia.Picture.ExifTag.ExposureTime
            field.Numerator.Value = 2
            GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(field, {EventArgs.Empty})
            Dim kept As RenraRia.Types.Bruch_UINT = tiff.GetIFDByDef(RenraRia.Picture.IFDPos.ExifIFD).Tag(RenraRia.Picture.ExifTag.ExposureTime).Value
            Assert.Equal({2UI, 60UI}, {kept.Numerator, kept.Denominator})
        End Using
    End Sub

    ' Coordinate field (GeoField, as POI and the GPS reading use it): read-only locks the fields of a coordinate shown,
    ' read-only switched off unlocks them again.
    <Fact>
    Public Sub GeoFieldReadOnlyLocksTheFields()
        Using field As New GeoField()
            field.Value = New RenraRia.Types.Latitude(-33.5)
            field.ReadOnly = True
            Assert.False(Member(Of NumericUpDown)(field, "numDegrees").Enabled)
            Assert.False(Member(Of ColorButton)(field, "btnSphere").Enabled)
            field.ReadOnly = False
            Assert.True(Member(Of NumericUpDown)(field, "numDegrees").Enabled)
            Assert.True(Member(Of ColorButton)(field, "btnSphere").Enabled)
        End Using
    End Sub

    ' A date column of an Exif date: the cells of its rows show their dates as read in the column's format.
    <Fact>
    Public Sub DateTimePickerColumnShowsItsRowsInItsFormat()
        Using form As New Form, grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
            grid.Columns.Add(New RenraRia.Grid.WPDateTimePickerColumn(RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.ExifDateTime))
            grid.Rows.Add(New Object() {"2020:01:02 03:04:05"})
            form.Controls.Add(grid)
            form.Show()
            Assert.Equal(RenraRia.WPDateTimePicker.DisplayFormattedValue("2020:01:02 03:04:05", RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.ExifDateTime), grid(0, 0).FormattedValue)
        End Using
    End Sub

    ' HTML show: a document is shown in the viewer window under its title; disposing the document closes the window.
    <Fact>
    Public Sub HtmlDocumentIsShownUnderItsTitleAndClosedWithIt()
        Dim doc As New HTML.Document("<html><body>Hallo</body></html>", "Hilfe")
        Dim shown As HTMLShow = Application.OpenForms.OfType(Of HTMLShow)().Single()
        Assert.True(shown.Visible)
        Assert.Equal("Hilfe", shown.Text)
        doc.Dispose()
        Assert.True(doc.Disposed)
        Assert.True(shown.IsDisposed)
    End Sub

    ' List choice: the dialog shows the list with the given entry chosen and gives back the entry the user takes.
    <Fact>
    Public Sub ListChoiceGivesBackTheChosenEntry()
        WhenShown(Of dlgListAuswahl)(
            Sub(dialog)
                Dim list As ListBox = Find(Of ListBox)(dialog, "lstListe")
                Assert.Equal("Grün", CStr(list.SelectedItem))
                list.SelectedIndex = 2
                Find(Of Button)(dialog, "OK_Button").PerformClick()
            End Sub)
        Dim result As String = RenraRia.Dialog.Listen.ListenAuswahl(Nothing, {"Rot", "Grün", "Blau"}, "Farbe", False, "Grün")
        Assert.Equal("Blau", result)
    End Sub

    ' List choice by index: an empty list gives no entry (-1), not the first.
    <Fact>
    Public Sub ListChoiceByIndexOfAnEmptyListGivesNoEntry()
        Assert.Equal(-1, RenraRia.Dialog.Listen.ListenAuswahlToIndex(Nothing, {}, "Format"))
    End Sub

    ' Combined values: pairs are shown in the grid, a value missing from its list is marked, the edited pairs come back.
    <Fact>
    Public Sub CombinedValuesGiveBackTheEditedPairs()
        WhenShown(Of dlgCombinedValues)(
            Sub(dialog)
                Dim grid As DataGridView = Find(Of DataGridView)(dialog, "grdValues")
                Assert.Equal("Ort", grid(1, 1).ErrorText)
                grid(1, 1).Value = "City"
                Find(Of Button)(dialog, "OK_Button").PerformClick()
            End Sub)
        Dim result As Tuple(Of String, String)() = RenraRia.Dialog.CombineValues.MakeCombinedValues(Nothing,
            {"Name", "Stadt"}, {"Name", "City"}, {Tuple.Create("Name", "Name"), Tuple.Create("Stadt", "Ort")}, False)
        Assert.Equal(2, result.Length)
        Assert.Equal(Tuple.Create("Name", "Name"), result(0))
        Assert.Equal(Tuple.Create("Stadt", "City"), result(1))
    End Sub

    ' Combined values as text: pairs joined by an item separator of two characters end with the last pair.
    <Fact>
    Public Sub CombinedValuesJoinedByALongerSeparatorEndWithTheLastPair()
        Assert.Equal("a=b, c=d", RenraRia.Dialog.CombineValues.MakeTupleArray2String({Tuple.Create("a", "b"), Tuple.Create("c", "d")}, ", ", "="))
    End Sub

    ' Progress dialog: it starts the work thread with its parameters once shown, counts the steps the work reports
    ' and is closed by the work when it is done.
    <Fact>
    Public Sub ProgressDialogRunsTheWorkAndIsClosedByIt()
        Dim steps As Integer = 0
        Dim received As Object = Nothing
        Dim parameter As New RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter With {.Count = 3, .Parameter = "job"}
        parameter.Thread = New Threading.Thread(
            Sub(o As Object)
                Dim p As RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter = DirectCast(o, RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter)
                received = p.Parameter
                For i As Integer = 1 To p.Count
                    p.ProgressDialog.ThreadingSave_PerformProgress()
                    steps += 1
                Next
                p.ProgressDialog.ThreadingSave_SetStatusText("fertig")
                p.ProgressDialog.ThreadingSave_Close()
            End Sub)
        Using dialog As New dlgProgress(parameter, "Arbeit")
            dialog.ShowDialog()
            Assert.False(dialog.IsStopped)
        End Using
        Assert.True(parameter.Thread.Join(5000))
        Assert.Equal("job", CStr(received))
        Assert.Equal(3, steps)
    End Sub

    ' Autotext called again without a control while its list is open (taken from the box it was opened for) works on that box.
    <Fact>
    Public Sub AutoTextWithoutAControlWorksOnTheBoxOfTheOpenList()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        IO.File.WriteAllText(file, "[AutoComplete]" & vbCrLf & "ort=Berlin")
        Dim cfg As New INI.FileBase(file)
        Using form As New Form, box As New TextBox With {.Name = "box"}, auto As New AutoComplete(cfg.Item("AutoComplete", True), "#")
            form.Controls.Add(box)
            form.Show()
            auto.AutoText(box)
            Assert.True(auto.Active)
            auto.AutoText()
            Assert.True(auto.Active)
            Assert.Equal("box", auto.ControlName)
        End Using
    End Sub

    ' Categorized favourites: an entry whose key gives level 0 after a deeper entry stands under its category.
    <Fact>
    Public Sub FavoritesPutAnEntryOfLevelZeroUnderItsCategory()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        IO.File.WriteAllText(file, "[Orte]" & vbCrLf & "1=Berlin" & vbCrLf & "2=Mitte" & vbCrLf & "0=Hamburg")
        Using box As New VelmeLixWithCategorizedFavorites
            box.FavoriteINI = New INI.FileBase(file)
            Assert.Equal("Hamburg", box.Favorites.Nodes(1).LastNode.Text)
        End Using
    End Sub

    ' Info form: lines appended from another thread end up in its text box, in order.
    <Fact>
    Public Sub InfoFormCollectsTheLinesOfAWorkThread()
        Using info As New frmInfo
            info.Show()
            Dim worker As New Threading.Thread(Sub()
                                                   info.ThreadSaveAppendLine("eins")
                                                   info.ThreadSaveAppendLine("zwei")
                                               End Sub)
            worker.Start()
            Do While worker.IsAlive
                Application.DoEvents()
            Loop
            Application.DoEvents()
            Assert.Equal("eins" & Environment.NewLine & "zwei" & Environment.NewLine, info.Info.Text)
        End Using
    End Sub

End Class
