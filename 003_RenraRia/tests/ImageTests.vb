Imports System.Drawing
Imports System.Windows.Forms

' Tests of viewing, editing, printing and converting pictures (area 5-IMG).
Public Class ImageTests

    ' The viewer's "save with areas" asks dlgWorkFigure for the font of the figure texts; a font handed
    ' in before the dialog has filled its font list is the one selected once it has loaded.
    <Fact>
    Public Sub FigureDialogSelectsTheFontGivenBeforeItLoads()
        Dim family As String = FontFamily.Families.Last().Name
        Using dlg As New dlgWorkFigure
            dlg.FontName = family
            dlg.Show()
            Application.DoEvents()
            Assert.Equal(family, dlg.FontName)
            dlg.Close()
        End Using
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ' The viewer's face search settings (tsmFaceAutomaticProperties): a saved favourite is listed and
    ' chosen, a new one is written into the section as size,search type,direction,divisor,parallel,filter
    ' (the form FaceDetection's SerializeString reads).
    <Fact>
    Public Sub FaceSearchSettingsListAndSaveFavourites()
        Dim cfg As INI.FileBase = INI.FileBase.FromString("[FaceSearchAutomatic]" & vbCrLf & "Portrait=512,Single,GreaterToSmaller,8,True,True")
        Dim section As INI.Section = cfg.Item("FaceSearchAutomatic")
        Using dlg As New dlgFaceSearchProperties(section)
            dlg.Show()
            Application.DoEvents()
            Dim favourites = Find(Of ComboBox)(dlg, "cmbFaceParamerters")
            Assert.Equal(1, favourites.Items.Count)
            favourites.SelectedIndex = 0
            Assert.Equal("512", Find(Of ComboBox)(dlg, "cmbImageSize").SelectedItem.ToString)
            Assert.Equal("Single", Find(Of ComboBox)(dlg, "cmbSearchType").SelectedItem.ToString)
            Assert.Equal(8D, Find(Of NumericUpDown)(dlg, "numMinFaceDivisor").Value)
            Assert.True(Find(Of CheckBox)(dlg, "chkFilter").Checked)

            favourites.Text = "Group"
            Find(Of Button)(dlg, "btnFavoriteAdd").PerformClick()
            Assert.True(section.KeyExists("Group"))
            Dim detector As New RenraRia.Picture.FaceDetection.FaceDetection(CStr(DirectCast(section.Key("Group"), INI.Key).Value))
            Assert.StartsWith("512-Single-GreaterToSmaller-8-", detector.SerializeString)
            dlg.Close()
        End Using
    End Sub

    ' Convert (the main window's tsbConvert, as frmWPIPTC runs it): the tab chosen in dlgPictureSaveFormat gives the
    ' parameters; the target is the picture's name with the parameters' extension, written by their converter.
    <Fact>
    Public Sub SaveFormatDialogConvertsToTheChosenFormat()
        Dim src As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".jpg")
        Using b As New Bitmap(320, 200)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.CornflowerBlue)
            End Using
            b.Save(src, Imaging.ImageFormat.Jpeg)
        End Using
        Dim param As RenraRia.Picture.ImageConvert.ParamStandard
        Using dlg As New dlgPictureSaveFormat(True, True, True, True, True, AppFunctions.PropertyFile, True)
            dlg.Show()
            Application.DoEvents()
            dlg.tbcParameter.SelectedTab = Find(Of TabPage)(dlg, "tabBMP")
            Application.DoEvents()
            Find(Of ComboBox)(dlg, "cmbBMPCompression").SelectedIndex = 0 ' uncompressed (the choice is kept in the settings)
            param = dlg.SaveParameters
            dlg.Close()
        End Using
        Dim source As New RenraRia.File.IOFileInfo(src)
        Dim target As RenraRia.File.FileInfo = source.Directory.GenerateFileInfoForThisDirectory(Path.GetFileNameWithoutExtension(src) & param.Extension)
        Assert.Equal(Path.ChangeExtension(src, ".bmp"), target.FullName)
        Using result As RenraRia.Picture.Picture = param.Convert(New RenraRia.Picture.Picture(source, True, False))
            Assert.True(result.SaveWithXMP(target.FullName))
        End Using
        Dim written As Byte() = IO.File.ReadAllBytes(target.FullName)
        Assert.Equal("BM", System.Text.Encoding.ASCII.GetString(written, 0, 2))
        Assert.Equal(320, BitConverter.ToInt32(written, 18))
        Assert.Equal(200, BitConverter.ToInt32(written, 22))
    End Sub

    ' Editing (frmWorkImage's WPF path is followed through the code; its picture control WPImage runs): a frame figure
    ' drawn on the picture is burnt into the worked picture (the viewer's "save with areas"), the picture turned by 90
    ' degrees swaps its sides. The figure's origin is its centre: the frame runs from (-30, 0) to (70, 60).
    <Fact>
    Public Sub PictureControlBurnsFiguresInAndTurnsThePicture()
        Using view As New WPImage
            view.Size = New Size(400, 300)
            Using b As New Bitmap(320, 200)
                Using g As Graphics = Graphics.FromImage(b)
                    g.Clear(Color.White)
                End Using
                view.Image = b
                view.AddFigure(New WPImage.RectangleFigure(New Point(20, 30), New Size(100, 60), New Pen(Color.Red, 4), "frame"))
                Using worked As Bitmap = view.WorkedImage()
                    Assert.Equal(New Size(320, 200), worked.Size)
                    Assert.Equal(Color.Red.ToArgb, worked.GetPixel(20, 60).ToArgb)
                    Assert.Equal(Color.Red.ToArgb, worked.GetPixel(70, 60).ToArgb)
                    Assert.Equal(Color.White.ToArgb, worked.GetPixel(21, 31).ToArgb)
                    Assert.Equal(Color.White.ToArgb, worked.GetPixel(120, 60).ToArgb)
                End Using
                view.RotateBase(RotateFlipType.Rotate90FlipNone)
                Using worked As Bitmap = view.WorkedImage()
                    Assert.Equal(New Size(200, 320), worked.Size)
                End Using
            End Using
        End Using
    End Sub

    ' The picture control's zoom keys before a picture is shown: there is nothing to zoom, and the control stays fitted.
    <Fact>
    Public Sub PictureControlZoomKeysWithoutAPictureChangeNothing()
        Using view As New WPImage
            view.Size = New Size(400, 300)
            ImageJobTests.PressKey(view, "+"c)
            ImageJobTests.PressKey(view, "-"c)
            Assert.Equal(-1.0, view.ZoomFactor)
        End Using
    End Sub

End Class
