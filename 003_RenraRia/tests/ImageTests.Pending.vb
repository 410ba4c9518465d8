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
    ' into the window, and zoomed on request.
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
                view.ZoomFactor = 2
                Assert.Equal(2.0, view.ZoomFactor)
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
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub()
                                    For Each open As Form In Application.OpenForms
                                        If TypeOf open Is dlgMessage AndAlso open.Visible Then open.Close() : Exit For
                                    Next
                                End Sub
        closer.Start()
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

    Private Shared Function Member(Of T)(ByVal owner As Object, ByVal name As String) As T
        Return DirectCast(owner.GetType().GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(owner), T)
    End Function

End Class
