Imports System.Drawing
Imports System.Windows.Forms

' Tests of the viewer and stereo jobs (area 5-IMG).
Public Class ImageJobTests

    Shared Sub New()
        ' The program runs in the user's culture; some controls take the first two letters of its name.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
    End Sub

    Private Shared Function TestPicture() As String
        Dim f As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".jpg")
        Using b As New Bitmap(320, 200)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.CornflowerBlue)
                g.FillEllipse(Brushes.Yellow, 100, 50, 120, 100)
            End Using
            b.Save(f, Imaging.ImageFormat.Jpeg)
        End Using
        Return f
    End Function

    ' The viewer (the IPTC window's Show button: New ViewPicture(settings), SetPicture): the picture is shown fitted
    ' into the window, zoomed by the zoom menu and fitted again.
    <Fact>
    Public Sub ViewerShowsAndZoomsThePicture()
        Dim cfg As New INI.FileBase(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini"))
        Using viewer As New ViewPicture(cfg)
            Using pic As New RenraRia.Picture.Picture(TestPicture())
                viewer.SetPicture(pic, False)
                viewer.Show()
                For i As Integer = 0 To 10
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                Next
                Dim view As WPImage = DirectCast(GetType(ViewPicture).GetProperty("ImageView", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(viewer), WPImage)
                Assert.Equal(New Size(320, 200), view.Image.Size)
                Assert.Equal(-1.0, view.ZoomFactor)
                Member(Of ToolStripMenuItem)(viewer, "Zoom2").PerformClick()
                Assert.Equal(2.0, view.ZoomFactor)
                Member(Of ToolStripMenuItem)(viewer, "InFensterEinpassenToolStripMenuItem").PerformClick()
                Assert.Equal(-1.0, view.ZoomFactor)
                ' The zoom keys: + and - step by 0.1 from the zoom of the fitted picture (0 fits it again).
                Dim fitted As Double = view.GetZoomFactor()
                PressKey(view, "+"c)
                Assert.Equal(Math.Round(fitted + 0.1, 1), view.ZoomFactor)
                PressKey(view, "0"c)
                PressKey(view, "-"c)
                Assert.Equal(Math.Round(fitted - 0.1, 1), view.ZoomFactor)
                viewer.Close()
            End Using
        End Using
    End Sub

    ' The viewer's face regions (MWG): the regions of the picture's XMP, as the viewer reads them, and the region dialog
    ' it opens for one (the figure double-clicked): the dialog shows the region's name, and a name typed there becomes
    ' the region's. (The viewer's region figures take their label colour from their pen's HatchBrush; Mono's Pen.Brush
    ' gives a SolidBrush, so the figures themselves are followed through the code.)
    <Fact>
    Public Sub ViewerReadsTheFaceRegionsAndTheRegionDialogRenamesThem()
        Dim f As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".jpg")
        Dim jpeg As Byte()
        Using b As New Bitmap(320, 200), ms As New MemoryStream
            b.Save(ms, Imaging.ImageFormat.Jpeg)
            jpeg = ms.ToArray()
        End Using
        Dim packet As String = "<x:xmpmeta xmlns:x=""adobe:ns:meta/""><rdf:RDF xmlns:rdf=""http://www.w3.org/1999/02/22-rdf-syntax-ns#"">" &
            "<rdf:Description rdf:about="""" xmlns:mwg-rs=""http://www.metadataworkinggroup.com/schemas/regions/"" xmlns:stDim=""http://ns.adobe.com/xap/1.0/sType/Dimensions#"" xmlns:stArea=""http://ns.adobe.com/xmp/sType/Area#"">" &
            "<mwg-rs:RegionInfo rdf:parseType=""Resource""><mwg-rs:AppliedToDimensions stDim:w=""320"" stDim:h=""200"" stDim:unit=""pixel""/>" &
            "<mwg-rs:RegionList><rdf:Bag><rdf:li rdf:parseType=""Resource""><mwg-rs:Name>Anna</mwg-rs:Name><mwg-rs:Type>Face</mwg-rs:Type>" &
            "<mwg-rs:Area stArea:x=""0.5"" stArea:y=""0.5"" stArea:w=""0.25"" stArea:h=""0.25"" stArea:unit=""normalized""/></rdf:li></rdf:Bag></mwg-rs:RegionList>" &
            "</mwg-rs:RegionInfo></rdf:Description></rdf:RDF></x:xmpmeta>"
        Dim app1 As Byte() = System.Text.Encoding.UTF8.GetBytes("http://ns.adobe.com/xap/1.0/" & ChrW(0) & packet)
        Using o As New FileStream(f, FileMode.Create)
            o.Write(jpeg, 0, 2)
            o.Write(New Byte() {&HFF, &HE1, CByte((app1.Length + 2) >> 8), CByte((app1.Length + 2) And &HFF)}, 0, 4)
            o.Write(app1, 0, app1.Length)
            o.Write(jpeg, 2, jpeg.Length - 2)
        End Using
        Dim regions As RenraRia.Picture.XMP.MWGRegion()
        Using pic As New RenraRia.Picture.Picture(f)
            regions = New RenraRia.Picture.XMP.XMP_MWG_ExportRegions(pic.XMPDocument).Export()
        End Using
        Assert.Equal(1, regions.Length)
        Assert.Equal(RenraRia.Picture.XMP.MWGRegionType.Face, regions(0).Type)
        Assert.Equal(New Rectangle(160, 100, 80, 50), New Rectangle(regions(0).Data.AFCenter, regions(0).Data.AFSize))

        Dim cfg As New INI.FileBase(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini"))
        AppFunctions.AutoComplete = New AutoComplete(cfg.Item("AutoComplete", True), "#") ' the main window's IPTC word list
        Using viewer As New ViewPicture(cfg)
            Using dlg As New dlgMWGRegion(viewer, regions(0))
                dlg.Show(viewer)
                Application.DoEvents()
                Dim name As RenraRia.WPTextBox = DirectCast(dlg.Controls.Find("txtName", True)(0), RenraRia.WPTextBox)
                Assert.Equal("Anna", name.Text)
                name.Text = "Bob"
                name.LeaveAction()
                DirectCast(dlg.Controls.Find("btnCancel", True)(0), Button).PerformClick()
                Assert.Equal("Bob", regions(0).Name)
            End Using
        End Using
    End Sub

    ' Stereo (frmStereo): a stereo picture (JPS: the two views side by side) is split into its left and right view and
    ' shown as cross view. The anaglyph views run in the program's native filter library (ValteVel), which is not
    ' here: the window tells so and stays.
    <Fact>
    Public Sub StereoWindowSplitsAStereoPictureIntoItsViews()
        Dim f As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".jps")
        Using b As New Bitmap(640, 200)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.White)
                g.FillEllipse(Brushes.Black, 120, 50, 100, 100)
                g.FillEllipse(Brushes.Black, 420, 50, 100, 100)
            End Using
            b.Save(f, Imaging.ImageFormat.Jpeg)
        End Using
        Dim closer As Timer = MessageCloser()
        Try
            Using frm As New frmStereo()
                frm.Show()
                Application.DoEvents()
                Member(Of ComboBox)(frm, "cmb3DView").SelectedIndex = 6 ' Cross3D
                frm.LoadFromSource(New RenraRia.File.IOFileInfo(f))
                Application.DoEvents()
                Assert.Equal(New Size(320, 200), Member(Of WPImage)(frm, "imgLeft").Image.Size)
                Assert.Equal(New Size(320, 200), Member(Of WPImage)(frm, "imgRight").Image.Size)
                Assert.Equal(New Size(640, 200), Member(Of WPImage)(frm, "img3DView").Image.Size)
                frm.Close()
            End Using
        Finally
            closer.Stop()
        End Try
    End Sub

    ' Closes each message the windows show (the anaglyph views' message of frmStereo: ValteVel is not here).
    Private Shared Function MessageCloser() As Timer
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub()
                                    For Each open As Form In Application.OpenForms
                                        If TypeOf open Is dlgMessage AndAlso open.Visible Then open.Close() : Exit For
                                    Next
                                End Sub
        closer.Start()
        Return closer
    End Function

    ' The main window's file view (Thumbnail.View on a virtual list) holding the given pictures.
    Private Shared Function FileView(ByVal host As Form, ByVal ParamArray files As String()) As Thumbnail.View
        Dim list As New ListView With {.VirtualMode = True}
        host.Controls.Add(list)
        host.Show()
        Dim view As New Thumbnail.View(list, Nothing, New ToolStripLabel, Nothing)
        view.Shown()
        view.CreateItems(files)
        Dim until As Date = Now.AddSeconds(10)
        While list.VirtualListSize < files.Length AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return view
    End Function

    ' Stereo from two pictures (the main window's tsm3DImageCreate: New frmStereo(file view), Show): the two pictures
    ' selected in the file view become the left and right view, shown side by side as cross view.
    <Fact>
    Public Sub StereoWindowMakesAStereoPictureFromTheTwoSelectedPictures()
        Dim closer As Timer = MessageCloser()
        Try
            Using host As New Form
                Dim view As Thumbnail.View = FileView(host, TestPicture(), TestPicture())
                Dim list As ListView = DirectCast(host.Controls(0), ListView)
                list.SelectedIndices.Add(0)
                list.SelectedIndices.Add(1)
                Using frm As New frmStereo(view)
                    frm.Show(host)
                    Application.DoEvents()
                    Member(Of ComboBox)(frm, "cmb3DView").SelectedIndex = 6 ' Cross3D
                    Assert.Equal(New Size(320, 200), Member(Of WPImage)(frm, "imgLeft").Image.Size)
                    Assert.Equal(New Size(320, 200), Member(Of WPImage)(frm, "imgRight").Image.Size)
                    Assert.Equal(New Size(640, 200), Member(Of WPImage)(frm, "img3DView").Image.Size)
                    frm.Close()
                End Using
            End Using
        Finally
            closer.Stop()
        End Try
    End Sub

    ' The viewer's "save with areas" (mnuSaveViewPictureWithAreas): dlgWorkFigure, then the file dialog, then the
    ' format dialog for the chosen file's format, handed the worked picture (its figures burnt in). The format dialog's
    ' own save picks the writer by hidden extension names, so the test ends at the dialog.
    <Fact>
    Public Sub ViewerHandsThePictureWithItsFiguresToTheFormatDialog()
        Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
        Dim target As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Dim page As TabPage = Nothing
        Dim worker As New Timer With {.Interval = 50}
        AddHandler worker.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If Not f.Visible Then Continue For
                    If TypeOf f Is dlgWorkFigure Then
                        DirectCast(f.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                    ElseIf f.GetType().Name = "DialogForm" Then ' Mono's file dialog
                        Dim dialog As Object = f.GetType().GetField("owner", Flags).GetValue(f)
                        DirectCast(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(dialog), ComboBox).Text = target
                        DirectCast(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(dialog), Button).PerformClick()
                    ElseIf TypeOf f Is dlgPictureSaveFormat Then
                        page = DirectCast(f, dlgPictureSaveFormat).tbcParameter.SelectedTab
                        DirectCast(f.Controls.Find("Cancel_Button", True)(0), Button).PerformClick()
                    ElseIf TypeOf f Is dlgMessage Then
                        f.Close()
                    Else
                        Continue For
                    End If
                    Exit For
                Next
            End Sub
        worker.Start()
        Try
            Dim cfg As New INI.FileBase(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini"))
            Using viewer As New ViewPicture(cfg), pic As New RenraRia.Picture.Picture(TestPicture())
                viewer.SetPicture(pic, False)
                viewer.Show()
                Application.DoEvents()
                Member(Of WPImage)(viewer, "ImageView").AddFigure(New WPImage.RectangleFigure(New Point(20, 30), New Size(100, 60), New Pen(Color.Red, 4), "frame"))
                Member(Of ToolStripMenuItem)(viewer, "mnuSaveViewPictureWithAreas").PerformClick()
                Assert.NotNull(page)
                Assert.Equal("tabPNG", page.Name)
                viewer.Close()
            End Using
        Finally
            worker.Stop()
        End Try
    End Sub

    ' The face detection helper (frmFaceDetectHelper, made with the file view; nothing in the main window opens it):
    ' for the picture focused in the file view it shows the grey image the detector scans (the picture scaled to
    ' ImageMaxSideLength) and its brightness histogram (the Accord stand-in finds no faces here).
    ' The histogram window frmColorUtilities holds WPF fields, which Mono cannot load: followed through the code only.
    <Fact>
    Public Sub FaceDetectionHelperShowsTheScanImageAndItsHistogram()
        Dim f As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Using b As New Bitmap(512, 256, Imaging.PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.White)
                g.FillRectangle(Brushes.Black, 0, 0, 256, 256)
            End Using
            b.Save(f, Imaging.ImageFormat.Png)
        End Using
        Using host As New Form
            Dim view As Thumbnail.View = FileView(host, f)
            Dim list As ListView = DirectCast(host.Controls(0), ListView)
            list.Items(0).Focused = True
            list.SelectedIndices.Add(0)
            Using frm As New frmFaceDetectHelper(view)
                frm.Show()
                Application.DoEvents()
                Assert.Equal(New Size(256, 128), Member(Of WPImage)(frm, "DetectImage").Image.Size)
                Dim histogram As Bitmap = DirectCast(Member(Of PictureBox)(frm, "imgHistogram").Image, Bitmap)
                Assert.Equal(Color.Yellow.ToArgb, histogram.GetPixel(0, histogram.Height - 1).ToArgb)
                Assert.Equal(Color.Green.ToArgb, histogram.GetPixel(128, histogram.Height - 1).ToArgb)
                Assert.Equal(Color.Yellow.ToArgb, histogram.GetPixel(255, histogram.Height - 1).ToArgb)
                frm.Close()
            End Using
        End Using
    End Sub

    ' A key typed into the picture control, as its window hands it on.
    Friend Shared Sub PressKey(ByVal view As WPImage, ByVal key As Char)
        GetType(WPImage).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {New KeyPressEventArgs(key)})
    End Sub

    Private Shared Function Member(Of T)(ByVal owner As Object, ByVal name As String) As T
        Return DirectCast(owner.GetType().GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(owner), T)
    End Function

End Class
