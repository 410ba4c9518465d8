Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

' Jobs of the metadata screens (area 4-META), each through the screen's own class, created with the tab page and
' controls (names and nesting) that the main window's designer gives it.
Public Class MetaJobTests

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
    End Sub

    Private Shared Function MakeJpeg() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "metajob-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim file As String = Path.Combine(dir, "bild.jpg")
        Using b As New Bitmap(16, 12, PixelFormat.Format24bppRgb)
            b.Save(file, ImageFormat.Jpeg)
        End Using
        Return file
    End Function

    Private Shared Function Named(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ' IPTC tab (IPTCView over the tab "Suchen"): the headline of the picture is shown in its field; the text edited
    ' there goes into the IPTC data the main window saves into the picture.
    <Fact>
    Public Sub IptcTabShowsEditsAndSavesTheHeadline()
        Dim file As String = MakeJpeg(), saved As String = file & ".iptc.jpg"
        Using pic As New RenraRia.Picture.Picture(file)
            Dim iptc As New RenraRia.Metadata.IPTC()
            iptc.TagAdd(IPTCApplicationTag.Headline, "Alt")
            pic.IPTCObject = iptc.Data
            Using form As New Form, page As New TabPage With {.Name = "Suchen"}
                page.Controls.Add(New CheckBox With {.Name = "chkHeadline", .Checked = True}) ' the user ticks the fields to write
                page.Controls.Add(New TextBox With {.Name = "txtHeadline"})
                form.Controls.Add(page)
                form.Show()
                Dim view As New IPTCView(page, Nothing, Nothing)
                view.View(pic)
                Dim box As TextBox = Named(Of TextBox)(page, "txtHeadline")
                Assert.Equal("Alt", box.Text)
                box.Text = "Neu"
                pic.IPTCObject = view.IPTCObject()
            End Using
            Assert.True(pic.Save(saved))
        End Using
        Using pic As New RenraRia.Picture.Picture(saved)
            Dim iptc As New RenraRia.Metadata.IPTC(pic.IPTCObject)
            Assert.Equal("Neu", DirectCast(iptc.Tag(IPTCApplicationTag.Headline)(0).Value, Binary).getString(0, -1))
        End Using
    End Sub

    ' IPTC tab, Urgency: the urgency picked in its list (entries 0 to 8, added with Ctrl+Enter) is saved into the
    ' picture as the IIM's numeric character (2:10, one octet).
    <Fact>
    Public Sub IptcTabSavesThePickedUrgency()
        Dim file As String = MakeJpeg(), saved As String = file & ".iptc.jpg"
        Using pic As New RenraRia.Picture.Picture(file)
            Using form As New Form, page As New TabPage With {.Name = "Suchen"}
                page.Controls.Add(New CheckBox With {.Name = "chkUrgency", .Checked = True})
                Dim combo As New ComboBox With {.Name = "cmbUrgency"}
                page.Controls.Add(combo)
                form.Controls.Add(page)
                form.Show()
                Dim view As New IPTCView(page, Nothing, Nothing)
                view.View(pic)
                combo.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8"})
                combo.SelectedIndex = 5
                pic.IPTCObject = view.IPTCObject()
            End Using
            Assert.True(pic.Save(saved))
        End Using
        Using pic As New RenraRia.Picture.Picture(saved)
            Dim tag As IPTCTag = New RenraRia.Metadata.IPTC(pic.IPTCObject).Tag(IPTCApplicationTag.Urgency)(0)
            Assert.Equal(New Byte() {AscW("5"c)}, tag.BinaryValue.getByteArray(0, tag.BinaryValue.Count))
        End Using
    End Sub

    ' The Exif tab as the main window's designer lays it out: tool strip container, main split (detail split with the
    ' main and detail grid; tree split with the tree and its context menu), and the tab's tool strip.
    Private Shared Function ExifTab(ByVal form As Form) As TabPage
        Dim page As New TabPage With {.Name = "Exif"}
        Dim container As New ToolStripContainer With {.Dock = DockStyle.Fill}
        Dim strip As New ToolStrip With {.Name = AppFunctions.TOOLSTRIPNAME}
        For Each name As String In {"cmdExifMainView", "cmdExifTreeView", "cmdExifDetailView", "cmdExifCreate"}
            strip.Items.Add(New ToolStripButton(name) With {.Name = name})
        Next
        container.TopToolStripPanel.Controls.Add(strip)
        Dim main As New WPSplitContainer With {.Dock = DockStyle.Fill}, detail As New WPSplitContainer With {.Dock = DockStyle.Fill}, treeSplit As New WPSplitContainer With {.Dock = DockStyle.Fill}
        detail.Panel1.Controls.Add(New RenraRia.Dialog.Routinen.Controls.WPSectionGrid)
        detail.Panel2.Controls.Add(New DataGridView)
        Dim menu As New ContextMenuStrip
        For Each name As String In {"cmiEditTag", "cmiNewTag", "cmiDeleteTags"}
            menu.Items.Add(New ToolStripMenuItem(name) With {.Name = name})
        Next
        Dim clip As New ToolStripMenuItem With {.Name = ExifTranslateTags.ClipboardMenuKey}
        clip.DropDownItems.Add(New ToolStripMenuItem With {.Name = ExifTranslateTags.ClpBrdInsertMenuKey})
        menu.Items.Add(clip)
        treeSplit.Panel2.Controls.Add(New TreeView With {.Name = "TreeExif", .ContextMenuStrip = menu})
        main.Panel1.Controls.Add(detail)
        main.Panel2.Controls.Add(treeSplit)
        container.ContentPanel.Controls.Add(main)
        page.Controls.Add(container)
        form.Controls.Add(page)
        Return page
    End Function

    ' Exif tab (ExifView): the tag tree of a picture lists its IFD with the tags it holds.
    <Fact>
    Public Sub ExifTabShowsTheTagTree()
        Using pic As New RenraRia.Picture.Picture(MakeJpeg()), form As New Form
            Dim exif As New RenraRia.Picture.Tiff()
            exif.ExifCreate()
            exif.Page(0).TagAdd(RenraRia.Picture.ExifTag.Artist, "Meier", RenraRia.Picture.TIFF_IFDType.ASCIIZ)
            Assert.True(pic.ExifImport(exif))
            Dim page As TabPage = ExifTab(form)
            form.Show()
            Dim view As New ExifView(page, Nothing)
            view.View(pic, True, True)
            Dim texts As New List(Of String)
            Dim walk As Action(Of TreeNodeCollection) = Sub(nodes)
                                                            For Each n As TreeNode In nodes
                                                                texts.Add(n.Text) : walk(n.Nodes)
                                                            Next
                                                        End Sub
            walk(Named(Of TreeView)(page, "TreeExif").Nodes)
            Assert.Contains(texts, Function(t) t.Contains("Meier"))
        End Using
    End Sub

    ' Clicks an enabled menu item as Mono's mouse-up does: the strip's ItemClicked, then the item's click.
    Private Shared Sub ClickMenuItem(ByVal menu As ToolStrip, ByVal name As String)
        Dim item As ToolStripItem = menu.Items(name), flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Assert.True(item.Enabled)
        GetType(ToolStrip).GetMethod("OnItemClicked", flags).Invoke(menu, {New ToolStripItemClickedEventArgs(item)})
        item.GetType().GetMethod("HandleClick", flags).Invoke(item, {1, EventArgs.Empty})
    End Sub

    ' Exif tab, the tag tree's context menu: a tag copied goes into the clipboard's insert menu; a tag deleted (the
    ' question answered Yes) leaves the IFD and marks the view changed.
    <Fact>
    Public Sub ExifTabCopiesAndDeletesATagThroughTheTreeMenu()
        Using pic As New RenraRia.Picture.Picture(MakeJpeg()), form As New Form
            Dim exif As New RenraRia.Picture.Tiff()
            exif.ExifCreate()
            exif.Page(0).TagAdd(RenraRia.Picture.ExifTag.Artist, "Meier", RenraRia.Picture.TIFF_IFDType.ASCIIZ)
            Assert.True(pic.ExifImport(exif))
            Dim page As TabPage = ExifTab(form)
            form.Show()
            Dim view As New ExifView(page, Nothing)
            view.View(pic, True, True)
            Dim tree As TreeView = Named(Of TreeView)(page, "TreeExif")
            Dim artist As TreeNode = Nothing
            Dim walk As Action(Of TreeNodeCollection) = Sub(nodes)
                                                            For Each n As TreeNode In nodes
                                                                If n.ContextMenuStrip IsNot Nothing AndAlso TypeOf n.Tag Is RenraRia.Picture.IFDTag AndAlso CType(n.Tag, RenraRia.Picture.IFDTag).Tag = RenraRia.Picture.ExifTag.Artist Then artist = n
                                                                walk(n.Nodes)
                                                            Next
                                                        End Sub
            walk(tree.Nodes)
            tree.SelectedNode = artist
            Dim menu As ContextMenuStrip = artist.ContextMenuStrip
            menu.Show(tree, Point.Empty)
            Dim clip As ToolStripMenuItem = CType(menu.Items(ExifTranslateTags.ClipboardMenuKey), ToolStripMenuItem)
            ClickMenuItem(clip.DropDown, ExifTranslateTags.ClpBrdInsertMenuKey)
            Dim insert As ToolStripMenuItem = CType(clip.DropDownItems(ExifTranslateTags.ClpBrdInsertMenuKey), ToolStripMenuItem)
            Assert.Same(artist.Tag, insert.DropDownItems(0).Tag)
            menu.Show(tree, Point.Empty)
            AnswerMessages("cmdYes")
            ClickMenuItem(menu, "cmiDeleteTags")
            Assert.False(pic.ExifObject.Page(0).TagExists(RenraRia.Picture.ExifTag.Artist))
            Assert.True(view.Dirty)
        End Using
    End Sub

    ' Info tab, variables (dlgExifVariable, opened from PictureInfo's grid tool strip): the IPTC variable double-clicked
    ' is handed on under its internal name.
    <Fact>
    Public Sub ExifVariableDialogHandsOnTheChosenVariable()
        Dim tiff As New RenraRia.Picture.Tiff()
        tiff.ExifCreate()
        Dim got As String = Nothing
        Using dlg As New dlgExifVariable(tiff)
            AddHandler dlg.TransferVariable, Sub(v, d) got = v
            dlg.Show()
            Dim list As ListBox = Named(Of ListBox)(dlg, "lstIPTCVariable")
            list.SelectedIndex = list.Items.Cast(Of Batch.ListTranslateItem)().ToList().FindIndex(Function(i) i.Name = "%IPTC_City%")
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(list, {EventArgs.Empty})
        End Using
        Assert.Equal("%IPTC_City%", got)
    End Sub

    ' Answers the next file dialog (Mono's open/save dialog form) with the file given, as a user types its name and
    ' presses Open or Save.
    Private Shared Sub AnswerFileDialog(ByVal file As String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If Not f.GetType().Name = "DialogForm" OrElse Not f.Visible Then Continue For
                    timer.Stop()
                    timer.Dispose()
                    f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                    f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
                    Exit For
                Next
            End Sub
        timer.Start()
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

    ' ICC tab (ICCView): a profile file imported through the tab's import button goes into the picture; the export
    ' button writes the picture's profile into a file again.
    <Fact>
    Public Sub IccTabImportsAndExportsAProfile()
        Dim file As String = MakeJpeg()
        Dim profile As String = Path.Combine(Path.GetDirectoryName(file), "in.icc"), exported As String = Path.Combine(Path.GetDirectoryName(file), "out.icc")
        IO.File.WriteAllBytes(profile, RenraRia.Picture.ICCProfile.AdobeRGB)
        Using form As New Form, page As New TabPage With {.Name = "ICCProfil"}, pic As New RenraRia.Picture.Picture(file)
            Dim grid As New RenraRia.Dialog.Routinen.Controls.WPSectionGrid
            grid.Columns.Add("Name", "Name")
            grid.Columns.Add("Wert", "Wert")
            Dim strip As New ClickStrip
            strip.Items.Add(New ToolStripButton("Import") With {.Name = ICCView.ToolStripItemImport})
            strip.Items.Add(New ToolStripButton("Export") With {.Name = ICCView.ToolStripItemExport})
            page.Controls.Add(grid)
            page.Controls.Add(strip)
            form.Controls.Add(page)
            form.Show()
            Dim view As New ICCView(page, Nothing)
            view.Picture = pic
            AnswerFileDialog(profile)
            strip.ClickItem(ICCView.ToolStripItemImport)
            Assert.True(pic.HasICC)
            Assert.True(view.Dirty)
            AnswerFileDialog(exported)
            strip.ClickItem(ICCView.ToolStripItemExport)
        End Using
        Assert.Equal(IO.File.ReadAllBytes(profile), IO.File.ReadAllBytes(exported))
    End Sub

    ' Answers the next message of the program (dlgMessage) with the button named, as a user clicks it.
    Private Shared Sub AnswerMessages(ParamArray buttons As String())
        Dim queue As New Queue(Of String)(buttons)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If Not TypeOf f Is dlgMessage OrElse Not f.Visible OrElse f.Tag Is "answered" Then Continue For
                    f.Tag = "answered"
                    Named(Of Button)(f, queue.Dequeue()).PerformClick()
                    If queue.Count = 0 Then timer.Stop() : timer.Dispose()
                    Exit For
                Next
            End Sub
        timer.Start()
    End Sub

    ' IPTC tab, import of IPTC subject codes (dlgImportIPTCSubjectCodes): the codes of an IPTC subject reference XML
    ' file go into the chosen section of the subject code file, each with its name and description.
    <Fact>
    Public Sub SubjectCodesAreImportedFromXml()
        Dim dir As String = Path.GetDirectoryName(MakeJpeg())
        Dim xml As String = Path.Combine(dir, "subjects.xml"), codes As String = Path.Combine(dir, "IPTCSubjectCodes.txt")
        IO.File.WriteAllText(xml, "<SubjectReferenceSystem id=""IPTC"" version=""1""><ItemSet><Set type=""subj"" /></ItemSet>" &
            "<Item><Item id=""subj:01000000"" /><Set>arts, culture and entertainment</Set><Description xml:lang=""en"">Matters of art</Description></Item></SubjectReferenceSystem>")
        IO.File.WriteAllText(codes, String.Join(vbCrLf, {"[Einstellungen]", "[IPTC]", "Section=Subject"}))
        Dim subjectINI As New INI.FileBase(codes)
        Using dlg As New dlgImportIPTCSubjectCodes(subjectINI)
            dlg.Show()
            AnswerFileDialog(xml)
            AnswerMessages("cmdYes", "cmdOk")
            Named(Of Button)(dlg, "btnOpenImportFile").PerformClick()
        End Using
        Dim key As INI.Key = subjectINI.Item("IPTC", True).Key("01000000")
        Assert.Equal("arts, culture and entertainment", key.Value)
        Assert.Equal("Matters of art", key.Comment)
    End Sub

    ' Places, GPS tracks (dlgGPSTracksImport, from the Exif tab's GPS/GPX buttons or a track dropped on the window): a GPX
    ' track opened in the dialog gives its number of points and its time span.
    <Fact>
    Public Sub GpxTrackIsOpenedInTheImportDialog()
        Dim gpx As String = Path.Combine(Path.GetDirectoryName(MakeJpeg()), "track.gpx")
        IO.File.WriteAllText(gpx, "<?xml version=""1.0""?><gpx version=""1.1"" creator=""test"" xmlns=""http://www.topografix.com/GPX/1/1""><trk><trkseg>" &
            "<trkpt lat=""50.7374"" lon=""7.0982""><ele>60</ele><time>2003-05-06T10:00:00Z</time></trkpt>" &
            "<trkpt lat=""50.7380"" lon=""7.0990""><ele>61</ele><time>2003-05-06T10:01:00Z</time></trkpt></trkseg></trk></gpx>")
        Using dlg As New dlgGPSTracksImport
            dlg.Show()
            dlg.Import(gpx)
            Assert.StartsWith("Records: 2 ", Named(Of Control)(dlg, "staImportFile").Text)
        End Using
    End Sub

    ' GPS tracks, Add: the points of the opened track are written into the GPS database, a data file and an index a year,
    ' and the dialog's database list shows their year.
    <Fact>
    Public Sub GpxTrackIsAddedToTheGpsDatabase()
        Dim db As String = Path.Combine(AppFunctions.DataPath(), "gpsdb")
        If Directory.Exists(db) Then Directory.Delete(db, True)
        Dim gpx As String = Path.Combine(Path.GetDirectoryName(MakeJpeg()), "track.gpx")
        IO.File.WriteAllText(gpx, "<?xml version=""1.0""?><gpx version=""1.1"" creator=""test""><trk><trkseg>" &
            "<trkpt lat=""50.7374"" lon=""7.0982""><time>2003-05-06T10:00:00Z</time></trkpt>" &
            "<trkpt lat=""50.738"" lon=""7.099""><time>2003-05-06T10:01:00Z</time></trkpt></trkseg></trk></gpx>")
        Using dlg As New dlgGPSTracksImport
            dlg.Show()
            dlg.Import(gpx)
            AnswerMessages("cmdOk") ' the number of points added
            Named(Of Button)(dlg, "btnAddImport").PerformClick()
            Assert.Equal(2 * 32, New FileInfo(Path.Combine(db, "2003.tmp")).Length)
            Assert.Equal("2003", Named(Of RenraRia.Dialog.Routinen.Controls.WPSectionGrid)(dlg, "grdData").Sections(0).Name) ' the year is listed
        End Using
    End Sub

    ' Places (POI, from the main window's tool bar): a place with its coordinates (as the GPS reading sets them) and a
    ' name is added; the first place asks for the name of its section.
    <Fact>
    Public Sub PlaceIsAddedToTheList()
        Using form As New Form With {.Name = "frmWPIPTC"} ' POI's window settings go under the main window's name
            form.Show()
            Using poi As New POI(FileView(form))
                poi.Show(form)
                Named(Of GeoField)(poi, "geoLatitude").Value = New RenraRia.Types.Latitude(-33.5)
                Named(Of GeoField)(poi, "geoLongitude").Value = New RenraRia.Types.Longitude(151.25)
                Named(Of TextBox)(poi, "txtPOI").Text = "Sydney"
                Dim add As Button = Named(Of Button)(poi, "btnPOIAdd")
                Assert.True(add.Enabled)
                Dim timer As New Timer With {.Interval = 50}
                AddHandler timer.Tick, Sub()
                                           Dim dlg As Form = Application.OpenForms.OfType(Of DlgGridSectionHeaderEdit)().FirstOrDefault()
                                           If dlg Is Nothing OrElse Not dlg.Visible Then Return
                                           timer.Stop()
                                           Named(Of TextBox)(dlg, "txtSectionName").Text = "Orte"
                                           Named(Of Button)(dlg, "OK_Button").PerformClick()
                                       End Sub
                timer.Start()
                add.PerformClick()
                timer.Dispose()
                Dim row As DataGridViewRow = Named(Of RenraRia.Dialog.Routinen.Controls.WPSectionGrid)(poi, "grdPOIList").Rows.Cast(Of DataGridViewRow).Last()
                Assert.Equal("Sydney", row.Cells(0).Value)
                Assert.Equal(-33.5, CType(row.Cells(1).Value, RenraRia.Types.Latitude).toDouble, 6)
            End Using
        End Using
    End Sub

    ' Places: a closing that is cancelled (as by the main window, which refuses to quit while Places is open, after its
    ' owned Places heard of the closing) leaves Places as it was: the priority entries of the list's context menu and
    ' the text boxes of its number fields stay.
    <Fact>
    Public Sub PlacesStayUsableWhenTheirClosingIsCancelled()
        Using form As New Form With {.Name = "frmWPIPTC"}
            form.Show()
            Using first As New POI(FileView(form)) ' a first start writes the icon list (poi.ini) that the next one reads
                first.Show(form)
                WaitFor(Function() False, 1000) ' lets its delayed load (and the wait cursor's thread) invoke into it
            End Using
            Using poi As New POI(FileView(form))
                poi.Show(form)
                WaitFor(Function() False, 1000)
                Dim member As Func(Of String, Object) = Function(name) GetType(POI).GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).GetValue(poi)
                Dim priority As ToolStripMenuItem = DirectCast(DirectCast(member("grdContextMenu"), ContextMenuStrip).Items("FileIDNum"), ToolStripMenuItem)
                Dim count As Integer = priority.DropDownItems.Count
                Assert.True(count > 2)
                AddHandler poi.FormClosing, Sub(sender As Object, e As FormClosingEventArgs) e.Cancel = True
                poi.Close()
                Assert.True(poi.Visible)
                Assert.Equal(count, priority.DropDownItems.Count)
                Assert.NotNull(member("_txtRadius"))
            End Using
        End Using
    End Sub

    ' Places, OK: a list that can't be saved (the disk is full; its name is taken by a folder, as by a file that may not
    ' be written) stays open and unsaved after the error message.
    <Fact>
    Public Sub PlacesStayOpenWhenTheirSavingFails()
        Dim prop As INI.FileBase = AppFunctions.PropertyFile()
        prop.SectionAddIfNotExist("MyPOI", True)
        Dim answer As New Timer With {.Interval = 50} ' OK to the error, No to a question whether to save
        AddHandler answer.Tick, Sub()
                                    For Each f As dlgMessage In Application.OpenForms.OfType(Of dlgMessage)().Where(Function(m) m.Visible).ToArray()
                                        Named(Of Button)(f, If(Named(Of Button)(f, "cmdOk").Visible, "cmdOk", "cmdNo")).PerformClick()
                                    Next
                                End Sub
        answer.Start()
        Using form As New Form With {.Name = "frmWPIPTC"}
            form.Show()
            Using poi As New POI(FileView(form))
                poi.Show(form)
                poi.LoadPOIFromFile(PlaceList())
                For Each target As String In {"/dev/full", Path.GetTempPath()}
                    prop.Item("MyPOI", True).Key("FileName") = target
                    poi.Dirty = True
                    Named(Of Button)(poi, "btnOK").PerformClick()
                    Assert.True(poi.Visible)
                    Assert.True(poi.Dirty)
                Next
            End Using
        End Using
        answer.Dispose()
        prop.Item("MyPOI", True).Key("FileName") = ""
    End Sub

    ' Places, Import of a text list (the import dialog's third file type; the filter texts are hidden here, so the test
    ' fills the dialog's type list): a blank line of a CRLF file at a progress step is passed over, and the places after it
    ' are imported into the section chosen.
    <Fact>
    Public Sub PlacesImportATextListPastABlankLine()
        Dim list As String = Path.Combine(Path.GetDirectoryName(MakeJpeg()), "liste.txt")
        Dim place As Func(Of String, String) = Function(name) String.Join(vbTab, "x", "y", name, "a", "b", "c", "d", "e", "f", "48.1", "16.3", "g")
        IO.File.WriteAllText(list, String.Join(vbCrLf, place("Erste"), "", place("Zweite"), ""))
        Using form As New Form With {.Name = "frmWPIPTC"}
            form.Show()
            Using poi As New POI(FileView(form))
                poi.Show(form)
                poi.LoadPOIFromFile(PlaceList())
                Dim grid As RenraRia.Dialog.Routinen.Controls.WPSectionGrid = Named(Of RenraRia.Dialog.Routinen.Controls.WPSectionGrid)(poi, "grdPOIList")
                grid.CurrentCell = grid.Rows(0).Cells(1)
                Dim pick As New Timer With {.Interval = 50}
                AddHandler pick.Tick, Sub()
                                          Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "DialogForm" AndAlso f.Visible)
                                          If dlg Is Nothing Then Return
                                          pick.Stop()
                                          Dim types As ComboBox = dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDownList)
                                          types.Items.AddRange({"*", "GPX", "Text", "POI"})
                                          types.SelectedIndex = 2
                                          AnswerFileDialog(list)
                                      End Sub
                pick.Start()
                AnswerMessages("cmdYes") ' into the section Orte
                Named(Of Button)(poi, "btnImport").PerformClick()
                Assert.Equal({"Oper", "Erste", "Zweite"}, grid.Sections("Orte").Rows.List.Select(Function(r) CStr(r.Cells(0).Value)))
            End Using
        End Using
    End Sub

    ' Places, coordinates from the IPTC location fields (POI._RoutineLocation, the job that Find GPS names; no handler in
    ' these files joins it, so it is called as its handler): a picture whose keywords name neighbouring places of the
    ' keyword list chosen, with no location list chosen, gets their coordinates written into a new Exif.
    <Fact>
    Public Sub PlacesWriteTheCoordinatesOfKeywordPlaces()
        Dim file As String = MakeJpeg(), saved As String = file & ".k.jpg"
        Using pic As New RenraRia.Picture.Picture(file)
            Dim iptc As New RenraRia.Metadata.IPTC()
            iptc.TagAdd(IPTCApplicationTag.Keywords, "Oper")
            iptc.TagAdd(IPTCApplicationTag.Keywords, "Dom")
            pic.IPTCObject = iptc.Data
            Assert.True(pic.Save(saved))
        End Using
        IO.File.Delete(file)
        Dim lists As Integer = 0 ' the location list is cancelled, the keyword list takes the section Orte
        Dim answer As New Timer With {.Interval = 50}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.Tag IsNot "answered").ToArray()
                                        If TypeOf f Is dlgListAuswahl Then
                                            f.Tag = "answered"
                                            lists += 1
                                            If lists = 2 Then Named(Of ListBox)(f, "lstListe").SelectedIndex = 0
                                            Named(Of Button)(f, If(lists = 1, "Cancel_Button", "OK_Button")).PerformClick()
                                        ElseIf TypeOf f Is dlgMessage Then
                                            f.Tag = "answered"
                                            Named(Of Button)(f, "cmdOk").PerformClick()
                                        End If
                                    Next
                                End Sub
        answer.Start()
        Using form As New Form With {.Name = "frmWPIPTC"}
            form.Show()
            Dim view As Thumbnail.View = ViewWithChosenPicture(form, saved)
            Using poi As New POI(view)
                poi.Show(form)
                poi.LoadPOIFromFile(PlaceList(String.Join(vbTab, "Dom", "48.205", "16.372", "0", "1", "0")))
                GetType(POI).GetMethod("_RoutineLocation", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(poi, {Nothing, EventArgs.Empty})
            End Using
        End Using
        answer.Dispose()
        Using pic As New RenraRia.Picture.Picture(saved)
            Assert.True(pic.HasExif(False))
        End Using
    End Sub

    ' Places, Serial Set (Places opened from the main window's tool bar): the chosen place's latitude, longitude and
    ' altitude go to the batch tab's work list as Exif value sets. (The altitude's text is formatted with a hidden culture
    ' name, which fails here after the other two were added.)
    <Fact>
    Public Sub PlacesSetTheirCoordinatesAsExifValuesOfTheBatch()
        AppTests.StartMainWindow({}, Sub(main)
            AppTests.LetTheWelcomeScreenClose() ' as a user opens Places after it (its form name is hidden: Places can't read its settings while it is open)
            Named(Of ToolStrip)(main, "Toolzeile").Items("tsbPOI").PerformClick()
            Using poi As POI = Application.OpenForms.OfType(Of POI)().Single()
                poi.LoadPOIFromFile(PlaceList())
                WaitFor(Function() False, 1000) ' lets the start's folder tree and the wait cursor's threads invoke
                Dim grid As RenraRia.Dialog.Routinen.Controls.WPSectionGrid = Named(Of RenraRia.Dialog.Routinen.Controls.WPSectionGrid)(poi, "grdPOIList")
                grid.Sections("Orte").Expand(True)
                grid.CurrentCell = grid.Rows(1).Cells(0)
                Record.Exception(Sub() Named(Of Button)(poi, "btnSerialSet").PerformClick())
            End Using
            Dim work As ListBox = AppJobTests.Field(Of ListBox)(AppJobTests.Field(Of Object)(main, "mv_BatchView"), "mv_lstBatchWork")
            Assert.Equal({"EXIF", "EXIF"}, work.Items.Cast(Of Global.Batch.ValueSet)().Select(Function(v) v.MetaType.ToString()))
        End Sub)
    End Sub

    ' The file view of the form, on the folder of the picture given, with that picture chosen.
    Private Shared Function ViewWithChosenPicture(form As Form, file As String) As Thumbnail.View
        Dim view As Thumbnail.View = FileView(form)
        view.DirView.SelectPath(Path.GetDirectoryName(file), True)
        Assert.True(WaitFor(Function() view.Files().Length = 1))
        view.SetFileFocus(file, True, True)
        Assert.True(WaitFor(Function() view.SelectedFiles().Length = 1))
        Return view
    End Function

    ' A place list in Places' own format: the section Orte with the place Oper (radius 1 km) and the lines given.
    Private Shared Function PlaceList(ParamArray lines As String()) As String
        Dim list As String = Path.Combine(Path.GetDirectoryName(MakeJpeg()), "orte.txt")
        IO.File.WriteAllLines(list, {"[Orte]", String.Join(vbTab, "Oper", "48.2", "16.37", "0", "1", "0")}.Concat(lines))
        Return list
    End Function

    ' Camera profiles (dlgCameraProfiles, from the main window's menu): a profile added for a maker is written into the
    ' camera index file by OK and listed again when the dialog opens next.
    <Fact>
    Public Sub CameraProfileIsAddedAndSaved()
        Dim name As String = "Profil-" & Guid.NewGuid().ToString("N")
        Using form As New Form With {.Name = "frmWPIPTC"}
            form.Show()
            Using dlg As New dlgCameraProfiles(FileView(form))
                dlg.Show(form)
                Named(Of Control)(dlg, "txtProfile").Text = name
                Named(Of Control)(dlg, "txtMake").Text = "Kamerawerk"
                Named(Of Button)(dlg, "btnProfileEdit").PerformClick()
                Named(Of Button)(dlg, "OK_Button").PerformClick()
            End Using
            Using dlg As New dlgCameraProfiles(FileView(form))
                dlg.Show(form)
                Dim rows = Named(Of DataGridView)(dlg, "dgvProfiles").Rows.Cast(Of DataGridViewRow)()
                Assert.Contains(rows, Function(r) CStr(r.Cells(0).Value) = name AndAlso CStr(r.Cells(1).Value) = "Kamerawerk")
            End Using
        End Using
    End Sub

    ' Camera profiles as the dialog writes them: each profile's two specific properties and their values are loaded.
    <Fact>
    Public Sub CameraProfileLoadsBothSpecificPropertiesOfAProfile()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        IO.File.WriteAllText(file, "[Kamera]" & vbCrLf & "Specific1=%a%" & vbCrLf & "Specific-Value1=x" & vbCrLf & "Specific2=%b%" & vbCrLf & "Specific-Value2=y")
        Dim profile As New RenraRia.Camera.CameraProfile(file)
        Dim defs = CType(GetType(RenraRia.Camera.CameraProfile).GetField("_CameraDefs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(profile), List(Of RenraRia.Camera.CameraDefinition))
        Assert.Equal({"%a%=x", "%b%=y"}, defs.Single().Keys.Select(Function(k) k.Name & "=" & k.Value))
    End Sub

    ' Exif tab in the main window: a new tag asked for on an IFD of the picture's tag tree opens the tag editor
    ' (EditTiffTags, which takes its tool tip and help from the main window) beside the tree; the tag filled in there
    ' and taken with OK stands in the tree.
    <Fact>
    Public Sub ExifTabAddsATagInTheMainWindow()
        Dim file As String = CameraJpeg(RenraRia.Picture.ExifTag.Artist, "Meier")
        AppTests.StartMainWindow({Path.GetDirectoryName(file)},
            Sub(main)
                ShowExifTabOfTheOnlyPicture(main)
                Dim tree As TreeView = Named(Of TreeView)(main, "TreeExif")
                Dim ifd As TreeNode = Nothing
                Dim walk As Action(Of TreeNodeCollection) = Sub(nodes)
                                                                For Each n As TreeNode In nodes
                                                                    If ifd Is Nothing AndAlso n.ContextMenuStrip IsNot Nothing AndAlso TypeOf n.Tag Is RenraRia.Picture.IFD Then ifd = n
                                                                    walk(n.Nodes)
                                                                Next
                                                            End Sub
                walk(tree.Nodes)
                tree.SelectedNode = ifd
                ifd.ContextMenuStrip.Show(tree, Point.Empty)
                ClickMenuItem(ifd.ContextMenuStrip, "cmiNewTag")
                Dim editor As EditTiffTags = CType(tree.Parent.Parent, SplitContainer).Panel1.Controls.OfType(Of EditTiffTags)().FirstOrDefault()
                Assert.NotNull(editor)
                Named(Of NumericUpDown)(editor, "txtExifTag").Value = RenraRia.Picture.ExifTag.ImageDescription
                Named(Of ComboBox)(editor, "cmbValueType").SelectedItem = "ASCII"
                Named(Of TextBox)(editor, "txtExifEditValue").Text = "Neu"
                Named(Of Button)(editor, "cmdExifValueAdd").PerformClick()
                Named(Of Button)(editor, "cmdExifWorkOk").PerformClick()
                Assert.True(TreeHoldsTag(tree.Nodes, RenraRia.Picture.ExifTag.ImageDescription))
            End Sub)
    End Sub

    ' Exif tab in the main window: New Exif on the tab's tool bar gives a picture without Exif an Exif tree (its Exif
    ' directory's version tag stands in it); after a look at the IPTC tab and back, Speichern writes that Exif into the
    ' file.
    <Fact>
    Public Sub ExifTabCreatesExifInTheMainWindow()
        Dim file As String = MakeJpeg()
        AppTests.StartMainWindow({Path.GetDirectoryName(file)},
            Sub(main)
                ShowExifTabOfTheOnlyPicture(main)
                Named(Of ToolStrip)(main, "ToolStripExifView").Items("cmdExifCreate").PerformClick()
                Assert.True(TreeHoldsTag(Named(Of TreeView)(main, "TreeExif").Nodes, RenraRia.Picture.ExifTag.ExifVersion))
                Dim tabs As TabControl = Named(Of TabControl)(main, "TabControl")
                tabs.SelectedTab = tabs.TabPages("Suchen") ' the IPTC tab
                tabs.SelectedTab = tabs.TabPages("Exif")
                Named(Of ToolStrip)(main, "Toolzeile").Items("Speichern").PerformClick()
            End Sub)
        Using pic As New RenraRia.Picture.Picture(file)
            Assert.True(pic.HasExif(False))
        End Using
    End Sub

    ' Exif tab in the main window: a wheel notch down with the pointer over the tag tree, while the file list has the
    ' focus, goes through the main window's message filter (MouseWheelRedirector) to the tree, which scrolls down.
    <Fact>
    Public Sub WheelOverTheExifTreeScrollsIt()
        Dim file As String = CameraJpeg(RenraRia.Picture.ExifTag.Artist, "Meier", RenraRia.Picture.ExifTag.Make, "Werk", RenraRia.Picture.ExifTag.Model, "Eins", RenraRia.Picture.ExifTag.Software, "Prog")
        AppTests.StartMainWindow({Path.GetDirectoryName(file)},
            Sub(main)
                ShowExifTabOfTheOnlyPicture(main)
                main.Height = 300 ' a short window: the tree's nodes reach below its bottom
                Dim tree As TreeView = Named(Of TreeView)(main, "TreeExif"), list As ListView = Named(Of ListView)(main, "ViewList")
                ' the redirector takes the wheel only for the active window: there is no window manager here, so the
                ' window gets the input focus as a window manager gives it to the window clicked
                Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
                XSetInputFocus(display, main.Handle, 2, IntPtr.Zero)
                XCloseDisplay(display)
                Assert.True(WaitFor(Function() Form.ActiveForm Is main))
                list.Focus()
                Dim entered As Boolean = False
                AddHandler tree.MouseEnter, Sub() entered = True
                Cursor.Position = tree.PointToScreen(New Point(tree.Width \ 2, tree.Height \ 2))
                Assert.True(WaitFor(Function() entered))
                Dim top As TreeNode = tree.TopNode
                Dim wheel As Message = Message.Create(list.Handle, &H20A, New IntPtr(-120 << 16), New IntPtr(Cursor.Position.Y << 16 Or Cursor.Position.X))
                Assert.True(Application.FilterMessage(wheel))
                Assert.True(top.Bounds.Bottom <= 0)
            End Sub)
    End Sub

    ' the X library of the display the tests run on
    Private Declare Function XOpenDisplay Lib "libX11" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XSetInputFocus Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal revertTo As Integer, ByVal time As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11" (ByVal display As IntPtr) As Integer

    ' Chooses the one picture of the main window's file list and shows the Exif tab.
    Private Shared Sub ShowExifTabOfTheOnlyPicture(ByVal main As Form)
        Dim list As ListView = Named(Of ListView)(main, "ViewList")
        Assert.True(WaitFor(Function() list.VirtualListSize = 1))
        list.FocusedItem = list.Items(0)
        list.SelectedIndices.Add(0)
        Dim tabs As TabControl = Named(Of TabControl)(main, "TabControl")
        tabs.SelectedTab = tabs.TabPages("Exif")
    End Sub

    ' Whether a node of the Exif tree, at any depth, stands for the tag.
    Private Shared Function TreeHoldsTag(ByVal nodes As TreeNodeCollection, ByVal tag As RenraRia.Picture.ExifTag) As Boolean
        For Each n As TreeNode In nodes
            If (TypeOf n.Tag Is RenraRia.Picture.IFDTag AndAlso CType(n.Tag, RenraRia.Picture.IFDTag).Tag = tag) OrElse TreeHoldsTag(n.Nodes, tag) Then Return True
        Next
        Return False
    End Function

    ' A file view over an empty folder list, as the main window hands it to its tool windows.
    Private Shared Function FileView(ByVal form As Form) As Thumbnail.View
        Dim list As New ListView With {.VirtualMode = True}, tree As New DirView
        form.Controls.Add(list)
        form.Controls.Add(tree)
        tree.PropertyFile = AppFunctions.PropertyFile()
        Return New Thumbnail.View(list, tree, New ToolStripLabel, New ToolStripProgressBar)
    End Function

    ' Lets the forms work (the invokes of background threads) until the condition holds or the time is up.
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 20000) As Boolean
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function

    ' A JPEG with the Exif tags given (text), its APP1 segment named as a camera names it (the program's own writer takes
    ' that name from a hidden string).
    Private Shared Function CameraJpeg(ParamArray tags As Object()) As String
        Dim file As String = MakeJpeg()
        Using pic As New RenraRia.Picture.Picture(file)
            Dim exif As New RenraRia.Picture.Tiff()
            exif.ExifCreate()
            For i As Integer = 0 To tags.Length - 1 Step 2
                exif.Page(0).TagAdd(CType(tags(i), RenraRia.Picture.ExifTag), tags(i + 1), If(TypeOf tags(i + 1) Is String, RenraRia.Picture.TIFF_IFDType.ASCIIZ, RenraRia.Picture.TIFF_IFDType.Auto))
            Next
            Assert.True(pic.ExifImport(exif))
            Assert.True(pic.Save(file & ".exif.jpg"))
        End Using
        Dim bytes As Byte() = IO.File.ReadAllBytes(file & ".exif.jpg")
        Dim app1 As Integer = 4 + bytes(4) * 256 + bytes(5)
        System.Text.Encoding.ASCII.GetBytes("Exif").CopyTo(bytes, app1 + 4)
        IO.File.Delete(file & ".exif.jpg")
        IO.File.WriteAllBytes(file, bytes)
        Return file
    End Function

    ' Exif patch (PatchExif, from the Exif tab's tool strip): a search-and-replace entry for a tag, run on the picture
    ' chosen in the file view, rewrites that tag in the file; a fraction typed for a rational tag is written whole.
    <Fact>
    Public Sub ExifPatchRewritesATagOfTheChosenPicture()
        Dim file As String = CameraJpeg(RenraRia.Picture.ExifTag.Artist, "Meier", RenraRia.Picture.ExifTag.XResolution, New RenraRia.Types.Bruch_UINT(72UI, 1UI))
        Using form As New Form With {.Name = "frmWPIPTC"}
            form.Show()
            Dim view As Thumbnail.View = ViewWithChosenPicture(form, file)
            Using patch As New PatchExif(view)
                patch.Show(form)
                Named(Of ComboBox)(patch, "cmbTag").SelectedItem = "Artist"
                Named(Of TextBox)(patch, "txtSearch").Text = "Meier"
                Named(Of TextBox)(patch, "txtReplace").Text = "Bauer"
                Named(Of Button)(patch, "btnAdd").PerformClick()
                Named(Of ComboBox)(patch, "cmbTag").SelectedItem = "XResolution"
                Named(Of TextBox)(patch, "txtSearch").Text = ""
                Named(Of TextBox)(patch, "txtReplace").Text = "300/4"
                Named(Of Button)(patch, "btnAdd").PerformClick()
                Named(Of Button)(patch, "btnOK").PerformClick()
            End Using
            ' the worker ends with a message of its own thread: it is answered there
            Dim done As dlgMessage = Nothing
            Assert.True(WaitFor(Function()
                                    done = Application.OpenForms.OfType(Of dlgMessage)().FirstOrDefault()
                                    Return done IsNot Nothing
                                End Function))
            done.Invoke(Sub() Named(Of Button)(done, "cmdOk").PerformClick())
            Assert.True(WaitFor(Function() Not Application.OpenForms.OfType(Of dlgMessage)().Any()))
        End Using
        Using pic As New RenraRia.Picture.Picture(file)
            Assert.Equal("Bauer", CStr(pic.ExifObject.Page(0).Tag(RenraRia.Picture.ExifTag.Artist).Value).TrimEnd(ChrW(0)))
            Dim res As RenraRia.Types.Bruch_UINT = pic.ExifObject.Page(0).Tag(RenraRia.Picture.ExifTag.XResolution).Value
            Assert.Equal({300UI, 4UI}, {res.Numerator, res.Denominator})
        End Using
    End Sub

    ' XMP tab (XMPView, as the main window's file binder joins it): the XMP packet of the picture chosen in the main
    ' window's file list is shown in the tab's text view when the tab is chosen; grid view, sidecar export and import.
    <Fact>
    Public Sub XmpTabShowsThePacketOfTheChosenPicture()
        Dim file As String = MakeJpeg(), withXmp As String = Path.Combine(Path.GetDirectoryName(file), "xmp.jpg")
        Dim doc As New RenraRia.Picture.XMP.Document("<x:xmpmeta xmlns:x=""adobe:ns:meta/""><rdf:RDF xmlns:rdf=""http://www.w3.org/1999/02/22-rdf-syntax-ns#"">" &
            "<rdf:Description rdf:about="""" xmlns:xmp=""http://ns.adobe.com/xap/1.0/"" xmp:Rating=""3"" /></rdf:RDF></x:xmpmeta>")
        doc.hasXMPHeader = True
        Using pic As New RenraRia.Picture.Picture(file)
            CType(pic.SourceClass, RenraRia.Picture.JPEG).XMPData = New Binary(doc.BuildXMP(RenraRia.Picture.XMP.Optimize.Default), Nothing, "", BinaryCharSet.Default, -1)
            Assert.True(pic.Save(withXmp))
        End Using
        IO.File.Delete(file)
        ' the messages of the start (the FTP tab's settings file refuses to open without the licence key) are closed
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If TypeOf f Is dlgMessage AndAlso f.Visible Then f.Close()
                                    Next
                                End Sub
        answer.Start()
        My.CommandLine.AlternativeCommandLine.Clear()
        My.CommandLine.AlternativeCommandLine.Add(Path.GetDirectoryName(withXmp))
        Try
            Using main As New frmWPIPTC()
                main.Show()
                Dim list As ListView = Named(Of ListView)(main, "ViewList")
                Assert.True(WaitFor(Function() list.VirtualListSize = 1))
                list.FocusedItem = list.Items(0)
                list.SelectedIndices.Add(0)
                Dim tabs As TabControl = Named(Of TabControl)(main, "TabControl")
                Dim expert As ToolStripMenuItem = CType(Named(Of MenuStrip)(main, "Menuzeile").Items("mnuExpertMode"), ToolStripMenuItem)
                If Not expert.Checked Then expert.PerformClick() ' the pages from the XMP tab on are those of the expert mode
                tabs.SelectedTab = tabs.TabPages("XMP")
                Dim split As SplitContainer = CType(CType(tabs.TabPages("XMP").Controls(0), ToolStripContainer).ContentPanel.Controls(0), SplitContainer)
                Dim text As TextBox = CType(split.Panel1.Controls(0), TextBox) ' the text view, where XMPView takes it
                Assert.Contains("xmp:Rating", text.Text)
                Dim strip As ToolStrip = CType(tabs.TabPages("XMP").Controls(0), ToolStripContainer).TopToolStripPanel.Controls.OfType(Of ToolStrip)().First()
                Dim grid As DataGridView = CType(CType(split.Panel2.Controls(0), SplitContainer).Panel1.Controls(0), DataGridView)
                ' with the section row shown, the queue that a folder click pumps (DoEvents) runs empty: the grid's
                ' paints are counted, and past a bound the grid is hidden so that the pump returns
                Dim paints As Integer = 0
                AddHandler grid.Paint, Sub()
                                           paints += 1
                                           If paints = 200 Then grid.Hide()
                                       End Sub
                Application.DoEvents()
                Assert.InRange(paints, 1, 199)
                ' the grid view, its section opened by a click on the section row's left edge (its +/- sign), lists the
                ' property under its section's header
                Dim sign As New Point(5, grid.GetRowDisplayRectangle(0, True).Top + 5), flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
                Cursor.Position = grid.PointToScreen(sign)
                For Each name As String In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
                    GetType(DataGridView).GetMethod(name, flags).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, sign.X, sign.Y, 0)})
                Next
                Assert.Equal({"xmp", "xmlns;", "Rating;"}, grid.Rows.Cast(Of DataGridViewRow).Take(3).Select(Function(r) CStr(r.Cells(0).Value)))
                Assert.Equal("3", grid.Rows(2).Cells(1).Value)
                ' a value typed into the grid goes into the packet (the export below writes it) and marks the grid changed
                grid.CurrentCell = grid.Rows(2).Cells(1)
                Assert.True(grid.BeginEdit(True))
                grid.EditingControl.Text = "4"
                Assert.True(grid.EndEdit())
                Assert.True(CType(grid, RenraRia.XMPGrid).Dirty)
                ' the next clicks on the sign close the section (its rows hidden) and open it again; the tool bar's
                ' Collapse All closes the opened section
                For Each shown As Boolean In {False, True}
                    For Each name As String In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
                        GetType(DataGridView).GetMethod(name, flags).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, sign.X, sign.Y, 0)})
                    Next
                    Assert.Equal(shown, grid.Rows(2).Visible)
                Next
                ClickMenuItem(strip, "btnXMPCollapseAll")
                Assert.False(grid.Rows(2).Visible)
                ' export writes the sidecar file; the sidecar, changed outside, is imported back into the text view
                ClickMenuItem(strip, "btnSaveXMPSidecar")
                Dim sidecar As String = Path.ChangeExtension(withXmp, ".xmp")
                IO.File.WriteAllText(sidecar, IO.File.ReadAllText(sidecar).Replace("Rating=""4""", "Rating=""5"""))
                ClickMenuItem(strip, "btnReadSideCar")
                Assert.Contains("xmp:Rating=""5""", text.Text)
                AppTests.LetTheWelcomeScreenClose()
            End Using
        Finally
            answer.Dispose()
            My.CommandLine.AlternativeCommandLine.Clear()
        End Try
    End Sub

End Class
