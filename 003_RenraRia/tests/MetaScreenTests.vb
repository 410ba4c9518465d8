Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

' Tests of the metadata screens of the main program (area 4-META), each through the screen's own classes.
Public Class MetaScreenTests

    Public Sub New()
        ' The program runs in the user's culture; some controls take the first two letters of its name.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
    End Sub

    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "meta-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Function Named(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ' The first control of that type on the form (the designer fields of the screens are Friend).
    Private Shared Function Find(Of T As Control)(ByVal parent As Control) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then Return DirectCast(c, T)
            Dim inner As T = Find(Of T)(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ' Structure dump (frmStructure, made with the settings file as the main window's Image Info Dump makes it): the
    ' main window hands the picture's structure text to StrucView; each line is a node under the line of the next lower
    ' indent (the Exif directories under the JPEG markers), the value after the separator is the node's tool tip.
    <Fact>
    Public Sub StructureDumpIsShownAsTree()
        Dim b As Char = ChrW(8)
        Using pic As New RenraRia.Picture.Picture(MakeJpeg()), frm As New frmStructure(AppFunctions.PropertyFile())
            Dim exif As New RenraRia.Picture.Tiff()
            exif.ExifCreate()
            Assert.True(pic.ExifImport(exif))
            Dim view As WPStructure = Find(Of WPStructure)(frm)
            view.Text = pic.Structure(0, b, b)
            Dim roots As TreeNodeCollection = Find(Of TreeView)(view).Nodes
            Assert.Equal({"SOI", "0"}, DirectCast(roots(0).Tag, String()))
            Dim last As TreeNode = roots.Cast(Of TreeNode)().First(Function(n) n.Text.StartsWith("EOI"))
            Assert.StartsWith("IFD:", last.Nodes(0).Text)
            Assert.True(last.Nodes(0).Nodes.Count > 0)
        End Using
    End Sub

    ' Autotext import (Import2INI, INI page of dlgImport2INI): a section of the imported file integrated into a
    ' section of the autotext INI brings its keys there on OK; the keys the section had stay.
    <Fact>
    Public Sub AutotextImportIntegratesASection()
        Dim dir As String = TempDir()
        Dim source As String = Path.Combine(dir, "import.ini")
        File.WriteAllText(source, String.Join(vbCrLf, {"[Staedte]", "HH=Hamburg"}))
        Dim targetFile As String = Path.Combine(dir, "replace.ini")
        File.WriteAllText(targetFile, String.Join(vbCrLf, {"[Orte]", "B=Berlin"}))
        Dim target As New INI.FileBase(targetFile)
        Using dlg As New dlgImport2INI(source, target, dlgImport2INI.Type.INI)
            dlg.Show()
            Named(Of ListBox)(dlg, "lstBereiche").SelectedItem = "Staedte"
            Named(Of ListBox)(dlg, "lstReplace").SelectedItem = "Orte"
            Named(Of Button)(dlg, "btnIntegrate").PerformClick()
            Named(Of Button)(dlg, "OK_Button").PerformClick()
        End Using
        Assert.Equal("Hamburg", target.Item("Orte", True).KeyExt("HH", ""))
        Assert.Equal("Berlin", target.Item("Orte", True).KeyExt("B", ""))
    End Sub

    ' Autotext (frmReplaceEdit): in the fresh autotext file the IPTC tab makes, a section added with the dialog's Add is
    ' the only one listed; a variable added to it is listed and kept there.
    <Fact>
    Public Sub AutotextEditorAddsAVariable()
        Dim replaceINI As INI.FileBase
        Using page As New TabPage
            replaceINI = New IPTCView(page, Nothing, Nothing).GetINIReplace()
        End Using
        Using frm As New frmReplaceEdit(replaceINI, "")
            frm.Show()
            Named(Of ComboBox)(frm, "lstBereich").Text = "Orte"
            Named(Of Button)(frm, "btnAdd").PerformClick()
            Assert.Equal({"Orte"}, Named(Of ComboBox)(frm, "lstBereich").Items.Cast(Of String)().ToArray())
            Dim keys As ListBox = Named(Of ListBox)(frm, "lstKey")
            Named(Of TextBox)(frm, "txtKey").Text = "HH"
            Named(Of Button)(frm, "btnAddKey").PerformClick()
            Assert.Contains("HH", keys.Items.Cast(Of String)())
        End Using
        Assert.True(replaceINI.Item("Orte", True).KeyExists("HH"))
    End Sub

    ' Search and replace (dlgSearchAndReplace): "replace all" changes the text in the editable cells of the grid's
    ' sections; a read-only cell keeps it.
    <Fact>
    Public Sub SearchAndReplaceAllChangesEditableCells()
        Using form As New Form, dlg As New dlgSearchAndReplace
            Dim grid As New RenraRia.Dialog.Routinen.Controls.WPSectionGrid With {.Dock = DockStyle.Fill}
            grid.Columns.Add("Name", "Name")
            grid.Columns.Add("Wert", "Wert")
            form.Controls.Add(grid)
            form.Show()
            Dim section As RenraRia.Dialog.Routinen.Controls.Grid.Section = grid.Sections.Add("Ort", "Ort")
            Dim editable As DataGridViewRow = section.Rows.Add("Stadt", "Berlin Mitte")
            Dim fixed As DataGridViewRow = section.Rows.Add("Fest", "Berlin")
            fixed.Cells(1).ReadOnly = True
            dlg.Grid = grid
            dlg.Search("Berlin", "Bonn", True, True)
            Assert.Equal("Bonn Mitte", editable.Cells(1).Value)
            Assert.Equal("Berlin", fixed.Cells(1).Value)
        End Using
    End Sub

    ' A tool strip whose item clicks are raised as a mouse click raises them (Mono's PerformClick leaves out ItemClicked).
    Private Class ClickStrip
        Inherits ToolStrip
        Public Sub New()
            MyBase.New(New ToolStripItem() {})
        End Sub
        Public Sub ClickItem(ByVal name As String)
            OnItemClicked(New ToolStripItemClickedEventArgs(Items(name)))
        End Sub
    End Class

    ' A JPEG file of a small picture.
    Private Shared Function MakeJpeg() As String
        Dim file As String = Path.Combine(TempDir(), "bild.jpg")
        Using b As New Bitmap(16, 12, PixelFormat.Format24bppRgb)
            b.Save(file, ImageFormat.Jpeg)
        End Using
        Return file
    End Function

    ' ICC tab (ICCView): the profile of the picture is listed in the tab's grid; the tab's delete button takes it
    ' out of the picture and marks the picture changed.
    <Fact>
    Public Sub IccTabShowsAndDeletesTheProfile()
        Using page As New TabPage, pic As New RenraRia.Picture.Picture(MakeJpeg())
            Dim grid As New RenraRia.Dialog.Routinen.Controls.WPSectionGrid
            grid.Columns.Add("Name", "Name")
            grid.Columns.Add("Wert", "Wert")
            Dim strip As New ClickStrip
            strip.Items.Add(New ToolStripButton("ICCDelete") With {.Name = ICCView.ToolStripItemDelete})
            page.Controls.Add(grid)
            page.Controls.Add(strip)
            pic.ICCObject = New Binary(RenraRia.Picture.ICCProfile.AdobeRGB)

            Dim view As New ICCView(page, Nothing)
            view.Picture = pic
            Assert.True(grid.Sections("ICC").Rows.Count > 0)

            strip.ClickItem(ICCView.ToolStripItemDelete)
            Assert.False(pic.HasICC)
            Assert.True(view.Dirty)
            Assert.Equal(0, grid.Sections("ICC").Rows.Count)
        End Using
    End Sub

    ' Info tab, flash (dlgFlash): the flash settings chosen are written into the Exif Flash tag as its bits on OK
    ' (fired: bit 0, mode: bits 3-4, red-eye reduction: bit 6).
    <Fact>
    Public Sub FlashDialogWritesTheFlashTag()
        Dim tiff As New RenraRia.Picture.Tiff()
        tiff.ExifCreate()
        Using dlg As New dlgFlash(tiff)
            dlg.Show()
            Named(Of ComboBox)(dlg, "cmbFlash").SelectedIndex = 1
            Named(Of ComboBox)(dlg, "cmbMode").SelectedIndex = 2
            Named(Of ComboBox)(dlg, "cmbReady").SelectedIndex = 1
            Named(Of ComboBox)(dlg, "cmbRedEye").SelectedIndex = 1
            Named(Of Button)(dlg, "btnOk").PerformClick()
        End Using
        Dim flash As RenraRia.Picture.IFDTag = tiff.GetIFDByDef(RenraRia.Picture.IFDPos.ExifIFD).Tag(RenraRia.Picture.ExifTag.Flash)
        Assert.Equal(&H1 Or (2 << 3) Or &H40, CInt(flash.Value))
    End Sub

    ' Exif tab, tag editor (EditTiffTags): the value edited in the tag's value list is written into the tag on "accept".
    <Fact>
    Public Sub TagEditorWritesTheEditedValue()
        Dim tiff As New RenraRia.Picture.Tiff()
        tiff.ExifCreate()
        Dim ifd0 As RenraRia.Picture.IFD = tiff.Page(0)
        Dim tag As RenraRia.Picture.IFDTag = ifd0.TagAdd(RenraRia.Picture.ExifTag.ImageDescription, "alt", RenraRia.Picture.TIFF_IFDType.ASCIIZ)
        Using form As New Form
            Dim editor As New EditTiffTags With {.Dock = DockStyle.Fill}
            form.Controls.Add(editor)
            form.Show()
            editor.SetTiffTag(tag)
            Named(Of ListBox)(editor, "lstValues").SelectedIndex = 0
            Named(Of TextBox)(editor, "txtExifEditValue").Text = "neu"
            Named(Of Button)(editor, "cmdExifWorkAccept").PerformClick()
        End Using
        Assert.Equal("neu", CStr(ifd0.Tag(RenraRia.Picture.ExifTag.ImageDescription).Value).TrimEnd(ChrW(0)))
    End Sub

    ' Exif tab, tag editor (EditTiffTags): a tag name of type UNDEFINED picked in the name list (the user comment) takes
    ' that type and enables the kinds of an undefined value, set to ASCII.
    <Fact>
    Public Sub TagEditorSetsUpAnUndefinedTagPickedByName()
        Dim tiff As New RenraRia.Picture.Tiff()
        tiff.ExifCreate()
        Dim ifd0 As RenraRia.Picture.IFD = tiff.Page(0)
        ifd0.Name = "IFD0"
        Dim tag As RenraRia.Picture.IFDTag = ifd0.TagAdd(RenraRia.Picture.ExifTag.ImageDescription, "alt", RenraRia.Picture.TIFF_IFDType.ASCIIZ)
        Using form As New Form
            Dim editor As New EditTiffTags With {.Dock = DockStyle.Fill}
            form.Controls.Add(editor)
            form.Show()
            editor.SetTiffTag(tag)
            Dim kinds As ComboBox = Named(Of ComboBox)(editor, "cmbUndefValueType")
            Assert.False(kinds.Enabled)
            Named(Of ComboBox)(editor, "cmbExifTagNames").SelectedItem = RenraRia.Picture.ExifTag.UserComment.ToString()
            Assert.Equal(RenraRia.Picture.TIFF_IFDType.UNDEFINED.ToString(), CStr(Named(Of ComboBox)(editor, "cmbValueType").SelectedItem))
            Assert.True(kinds.Enabled)
            Assert.Equal(0, kinds.SelectedIndex)
        End Using
    End Sub

    ' Exif tab, date cell (IFDTreeNodeEXIF): a date shown with its time offset and written back unchanged keeps date and offset.
    <Fact>
    Public Sub ExifDateWithOffsetIsWrittenBackAsShown()
        Dim tiff As New RenraRia.Picture.Tiff()
        tiff.ExifCreate()
        Dim exif As RenraRia.Picture.IFD = tiff.GetIFDByDef(RenraRia.Picture.IFDPos.ExifIFD)
        Dim tag As RenraRia.Picture.IFDTag = exif.TagAdd(RenraRia.Picture.ExifTag.DateTimeOriginal, "2020:01:02 03:04:05", RenraRia.Picture.TIFF_IFDType.ASCIIZ)
        exif.TagAdd(RenraRia.Picture.ExifTag.OffsetTimeOriginal, "+02:00", RenraRia.Picture.TIFF_IFDType.ASCIIZ)
        Dim kind As Type = GetType(ExifView).GetNestedType("IFDTreeNodeEXIF", Reflection.BindingFlags.NonPublic)
        Dim cell As Object = Activator.CreateInstance(kind, tag, exif, RenraRia.Picture.ExifTag.DateTimeOriginal, [Enum].ToObject(kind.GetNestedType("UserCommentType"), 0), 0)
        kind.GetMethod("WriteInfo").Invoke(cell, {kind.GetMethod("ReadInfo").Invoke(cell, Nothing)})
        Assert.Equal("2020:01:02 03:04:05", CStr(exif.Tag(RenraRia.Picture.ExifTag.DateTimeOriginal).Value).TrimEnd(ChrW(0)))
        Assert.Equal("+02:00", CStr(exif.Tag(RenraRia.Picture.ExifTag.OffsetTimeOriginal).Value).TrimEnd(ChrW(0)))
    End Sub

    ' Exif tab, user comment cell (IFDTreeNodeEXIF): a comment typed in as Unicode is read back as typed.
    <Fact>
    Public Sub ExifUnicodeUserCommentIsReadBackAsTyped()
        Dim tiff As New RenraRia.Picture.Tiff()
        tiff.ExifCreate()
        Dim kind As Type = GetType(ExifView).GetNestedType("IFDTreeNodeEXIF", Reflection.BindingFlags.NonPublic)
        Dim cell As Object = Activator.CreateInstance(kind, Nothing, tiff.GetIFDByDef(RenraRia.Picture.IFDPos.ExifIFD), RenraRia.Picture.ExifTag.UserComment, [Enum].ToObject(kind.GetNestedType("UserCommentType"), 2), 0)
        kind.GetMethod("WriteInfo").Invoke(cell, {"Grüße"})
        Assert.Equal("Grüße", kind.GetMethod("ReadInfo").Invoke(cell, Nothing))
    End Sub

    ' Exif tab, Windows tags (IFDTreeNodeEXIF): a title is written as UCS-2 ending in a null and read back as typed; keywords
    ' are written as Windows reads them.
    <Fact>
    Public Sub ExifWindowsTitleIsWrittenAndReadBack()
        Dim tiff As New RenraRia.Picture.Tiff()
        tiff.ExifCreate()
        Dim kind As Type = GetType(ExifView).GetNestedType("IFDTreeNodeEXIF", Reflection.BindingFlags.NonPublic)
        Dim cell As Object = Activator.CreateInstance(kind, Nothing, tiff.Page(0), RenraRia.Picture.ExifTag.XPTitle, [Enum].ToObject(kind.GetNestedType("UserCommentType"), 0), 0)
        kind.GetMethod("WriteInfo").Invoke(cell, {"Hallo"})
        Assert.Equal("Hallo", kind.GetMethod("ReadInfo").Invoke(cell, Nothing))
        cell = Activator.CreateInstance(kind, Nothing, tiff.Page(0), RenraRia.Picture.ExifTag.XPKeywords, [Enum].ToObject(kind.GetNestedType("UserCommentType"), 0), 0)
        kind.GetMethod("WriteInfo").Invoke(cell, {"Rom;Oper"}) ' keywords are kept sorted, parted by semicolons
        Assert.Equal("Oper;Rom" & ChrW(0), System.Text.Encoding.Unicode.GetString(CType(tiff.Page(0).Tag(RenraRia.Picture.ExifTag.XPKeywords).Value, Byte())))
    End Sub

    ' Exif tab, detail view (ExifDetailGrid): the display of the sections kept in the settings is given back at the next
    ' start: the Exif sections and GPS shown stay shown, and the keys of no other group make a page of their own.
    <Fact>
    Public Sub DetailGridGetsItsSectionsDisplayBackFromTheSettings()
        Dim settings As New INI.FileBase(Path.Combine(TempDir(), "view.ini"))
        settings.SectionAdd("View", True)
        Dim section As INI.Section = settings.Item("View", True)
        Using grid As New DataGridView
            Dim saved As New ExifDetailGrid("Detail", grid, CType(Nothing, INI.File))
            saved.ExpandAll()
            saved.SaveProperties(section)
        End Using
        Using grid As New DataGridView
            Dim loaded As New ExifDetailGrid("Detail", grid, CType(Nothing, INI.File))
            loaded.LoadProperties(section)
            ' the sections' lists are the grid's own (private) fields
            Dim Field = Function(owner As Object, name As String) owner.GetType().GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(owner)
            Assert.Empty(DirectCast(Field(loaded, "_Pages"), IEnumerable).Cast(Of Object)())
            For Each exif As Object In DirectCast(Field(loaded, "_Exif"), IEnumerable)
                Assert.True(CBool(Field(exif, "IsVisible")))
            Next
            Assert.True(CBool(Field(Field(loaded, "_GPS"), "IsVisible")))
        End Using
    End Sub

    ' Contact tab (VCardControl): the name of a vCard is shown in the person page; the last name edited there is in
    ' the summary page the user turns to next and in the vCard the control gives back and in the text written from it.
    <Fact>
    Public Sub ContactTabEditsTheVCard()
        Dim doc As New RenraRia.Data.Address.VCard.Document
        doc.Add(New RenraRia.Data.Address.VCard.VCardLineType.Name With {.LastName = "Muster", .FirstName = "Max"})
        Using form As New Form
            Dim card As New VCardControl With {.Dock = DockStyle.Fill}
            form.Controls.Add(card)
            form.Show()
            card.TabPage = VCardControl.Pages.Person
            card.VCard = doc
            Dim lastName As RenraRia.WPTextBox = Named(Of RenraRia.WPTextBox)(card, "txtPersonLastName")
            Assert.Equal("Muster", lastName.Text)
            lastName.Text = "Meier"
            lastName.LeaveAction()
            card.TabPage = VCardControl.Pages.Summery
            Dim edited As RenraRia.Data.Address.VCard.Document = card.VCard
            Assert.Equal("Meier", DirectCast(edited(GetType(RenraRia.Data.Address.VCard.VCardLineType.Name)), RenraRia.Data.Address.VCard.VCardLineType.Name).LastName)
            Assert.Contains("Meier;Max", edited.Raw())
        End Using
    End Sub

    ' Contact tab, the vCard behind it: name parts join in the display format's order; a
    ' photo read from a vCard line keeps its data in the text written (also one the picture library can't open).
    ' A contact without photo and logo becomes a vCard (as the control's Contact does).
    <Fact>
    Public Sub VCardDataOfTheContactTab()
        Dim order As RenraRia.Data.Address.VCard.Definition.eDisplayFormat = RenraRia.Data.Address.VCard.Definition.eDisplayFormat.LastNameFirstName
        Assert.Equal("Muster Max", RenraRia.Data.Address.VCard.Definition.NameConvention.NamePart.Join(" ", New RenraRia.Data.Address.VCard.Definition.NameConvention.NamePart() {
            New RenraRia.Data.Address.VCard.Definition.NameConvention.FirstName("Max", order), New RenraRia.Data.Address.VCard.Definition.NameConvention.LastName("Muster", order)}))
        Dim card As New RenraRia.Data.Address.VCard.Document
        Dim data As String = "UklGRjwAAABXRUJQVlA4IDAAAADQAQCdASoBAAEAAgA0JaACdLoB+AADsAD+8MQL/yC5YXXI1/8gP+QH/ID/+PIAAAA=" ' a 1x1 WebP
        card.Add(New RenraRia.Data.Address.VCard.VCardLineType.Photo With {.Line = "photo;TYPE=WEBP:" & data})
        Assert.Contains(data, card.Raw())
        card = RenraRia.Data.Address.VCard.Document.FromContact(New RenraRia.Data.Address.Contact With {.LastName = "Muster", .FirstName = "Max"})
        Assert.Contains("Muster;Max", card.Raw())
    End Sub

    ' Info tab (PictureInfo): the picture's file name and the rating kept in its Exif data are shown; the next picture,
    ' one without Exif, shows no camera of the one before.
    <Fact>
    Public Sub InfoTabShowsFileAndRating()
        Using pic As New RenraRia.Picture.Picture(MakeJpeg()), plain As New RenraRia.Picture.Picture(MakeJpeg())
            Dim exif As New RenraRia.Picture.Tiff()
            exif.ExifCreate()
            exif.Page(0).TagAdd(RenraRia.Picture.ExifTag.Rating, 4, RenraRia.Picture.TIFF_IFDType.SHORT)
            exif.Page(0).TagAdd(RenraRia.Picture.ExifTag.Make, "Canon", RenraRia.Picture.TIFF_IFDType.ASCIIZ)
            Assert.True(pic.ExifImport(exif))
            Using form As New Form
                Dim info As New PictureInfo With {.Dock = DockStyle.Fill, .ToggleFullRowClick = True} ' set at once, as FastDialog's designer does
                form.Controls.Add(info)
                form.Show()
                info.Picture = pic
                Assert.Equal("bild.jpg", Named(Of TextBox)(info, "staFileName").Text)
                Assert.Equal(4, Named(Of Rating)(info, "Rating").Rating)
                Assert.Contains("Canon", Named(Of Control)(info, "staMake").Text)
                info.Picture = plain
                Assert.Equal("", Named(Of Control)(info, "staMake").Text.Trim(ChrW(0), " "c))
            End Using
        End Using
    End Sub

    ' Info tab, resolution field: a resolution typed with a decimal point or as a fraction is taken when the field is left.
    <Fact>
    Public Sub InfoTabTakesATypedResolution()
        Dim file As String = Path.Combine(TempDir(), "bild.tif") ' a TIFF keeps its resolution as fractions
        Using b As New Bitmap(16, 12, PixelFormat.Format24bppRgb)
            b.Save(file, ImageFormat.Tiff)
        End Using
        Using pic As New RenraRia.Picture.Picture(file), form As New Form
            Dim info As New PictureInfo With {.Dock = DockStyle.Fill}
            form.Controls.Add(info)
            form.Show()
            info.Picture = pic
            Dim box As TextBox = Named(Of TextBox)(info, "staDPI")
            For Each typed As String In {"72.5", "300/4"}
                box.Text = typed
                GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(box, {EventArgs.Empty})
                Assert.Equal(If(typed = "72.5", 72.5, 75.0), pic.DPI.XResolution.ToDouble())
            Next
        End Using
    End Sub

    ' IPTC combo field (ComboWorks): Enter while the Exif-variable autocompletion is user-active ends that, so the next
    ' Enter moves on.
    <Fact>
    Public Sub ComboEnterEndsTheUserActiveExifAutocompletion()
        Using form As New Form, combo As New ComboBox, autotext As New AutoComplete, exifVars As New AutoComplete
            form.Controls.Add(combo)
            Dim works As New ComboWorks(combo, New CheckBox)
            Dim replaceFile As String = Path.Combine(TempDir(), "replace.ini")
            File.WriteAllText(replaceFile, "[Orte]" & vbCrLf & "HH=Hamburg")
            works.SetReplaceReferenz(autotext, New INI.FileBase(replaceFile).Item("Orte", True), "#")
            works.SetExifVarReferenz(exifVars)
            exifVars.UserActive = True
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(combo, {New KeyEventArgs(Keys.Enter)})
            Assert.False(exifVars.UserActive)
        End Using
    End Sub

    ' IPTC field with a favourites list (EditWorks): a tag whose value is a number (Urgency) is shown in the field.
    <Fact>
    Public Sub FavouritesFieldShowsANumberTag()
        Using form As New Form, text As New TextBox With {.Name = "txtUrgency"}, combo As New ComboBox With {.Name = "cmbUrgency"}
            form.Controls.Add(text)
            Dim works As New EditWorks(text, New CheckBox, New Button, combo, New Button, New Button, New INI.FileBase(Path.Combine(TempDir(), "favorites.ini")))
            works.SetIPTCTagNr(IPTCRecord.Application, CByte(IPTCApplicationTag.Urgency))
            ' 2:10 Urgency "5" as read from a picture
            Dim raw As Byte() = {&H1C, 2, 10, 0, 1, AscW("5"c)}
            works.AddIPTCTag(New RenraRia.Metadata.IPTC(New Binary(raw, Nothing, "", BinaryCharSet.Default, -1)).Tag(IPTCApplicationTag.Urgency)(0))
            works.LoadFromIPTC(True)
            Assert.Equal("5", text.Text)
        End Using
    End Sub

End Class
