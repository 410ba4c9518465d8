Imports System.Drawing
Imports System.Drawing.Imaging
Imports RenraRia.Picture

' Area 3-PIC: the picture formats (JPEG, PNG, BMP, GIF, TIFF), their Exif data and the converter behind "save as".
Public Class PicTests

    Public Sub New()
        ' The JPEG codec the options offer besides TurboJPEG: under Mono the TurboJPEG wrapper cannot load (its
        ' methods name WPF types, which Mono lacks), so the tests encode with the .NET codec.
        JPEG.JPEGCodec = JPEG.eJPEGCodec.DotNet
    End Sub

    ' A picture the tests make themselves: red left half, blue right half.
    Private Shared Function MakeBitmap(ByVal w As Integer, ByVal h As Integer) As Bitmap
        Dim b As New Bitmap(w, h, PixelFormat.Format24bppRgb)
        Using g As Graphics = Graphics.FromImage(b)
            g.FillRectangle(Brushes.Red, 0, 0, w \ 2, h)
            g.FillRectangle(Brushes.Blue, w \ 2, 0, w - w \ 2, h)
        End Using
        Return b
    End Function

    Private Shared Function TempFile(ByVal ext As String) As String
        Return Path.Combine(Path.GetTempPath(), "pictest_" & Guid.NewGuid().ToString("N") & "." & ext)
    End Function

    Private Shared Function GdiFormat(ByVal ext As String) As ImageFormat
        Select Case ext
            Case "jpg" : Return ImageFormat.Jpeg
            Case "png" : Return ImageFormat.Png
            Case "bmp" : Return ImageFormat.Bmp
            Case "gif" : Return ImageFormat.Gif
            Case Else : Return ImageFormat.Tiff
        End Select
    End Function

    Private Shared Function Convert(ByVal pic as RenraRia.Picture.Picture, ByVal target As String) As RenraRia.Picture.Picture
        Select Case target
            Case "jpg" : Return ImageConvert.Convert2JPEG(pic, ImageConvert.ParamJPEG.DefaultParam())
            Case "png" : Return ImageConvert.Convert2PNG(pic, ImageConvert.ParamPNG.DefaultParam())
            Case "bmp" : Return ImageConvert.Convert2BMP(pic, ImageConvert.ParamBMP.DefaultParam())
            Case Else : Return ImageConvert.Convert2TIFF(pic, ImageConvert.ParamTIFF.DefaultParam())
        End Select
    End Function

    ' Save as: a picture of each format is read to a bitmap and written in another format; read back, it keeps
    ' its size and colours.
    <Theory>
    <InlineData("jpg", "bmp")>
    <InlineData("png", "jpg")>
    <InlineData("bmp", "jpg")>
    <InlineData("gif", "bmp")>
    <InlineData("tif", "jpg")>
    Public Sub SaveAsConvertsBetweenFormats(ByVal source As String, ByVal target As String)
        Dim src As String = TempFile(source), dst As String = TempFile(target)
        Try
            Using b As Bitmap = MakeBitmap(32, 24)
                b.Save(src, GdiFormat(source))
            End Using
            Dim pic As New RenraRia.Picture.Picture(src, False, False)
            Assert.NotNull(pic.Bitmap(0))
            Assert.Equal(New Size(32, 24), pic.Bitmap(0).Size)

            Dim converted As RenraRia.Picture.Picture = Convert(pic, target)
            Assert.NotNull(converted)
            Assert.True(converted.Save(dst))

            Dim back As New RenraRia.Picture.Picture(dst, False, False)
            Dim bmp As Bitmap = back.Bitmap(0)
            Assert.Equal(New Size(32, 24), bmp.Size)
            Dim left As Color = bmp.GetPixel(4, 12), right As Color = bmp.GetPixel(28, 12)
            Assert.True(left.R > 180 AndAlso left.B < 80, "left half stays red: " & left.ToString)
            Assert.True(right.B > 180 AndAlso right.R < 80, "right half stays blue: " & right.ToString)
        Finally
            File.Delete(src) : File.Delete(dst)
        End Try
    End Sub

    ' Save as JPEG (quality 90): the scan's last bits are written out, so the last block (bottom right) keeps its
    ' colours.
    <Fact>
    Public Sub SaveAsJpegKeepsTheLastBlock()
        Dim src As String = TempFile("png"), dst As String = TempFile("jpg")
        Try
            Using b As Bitmap = MakeBitmap(32, 24)
                Using g As Graphics = Graphics.FromImage(b)
                    g.FillRectangle(Brushes.Yellow, 28, 20, 4, 4)
                End Using
                b.Save(src, ImageFormat.Png)
            End Using
            Dim param As ImageConvert.ParamJPEG = ImageConvert.ParamJPEG.DefaultParam()
            param.Quality = 90
            Assert.True(ImageConvert.Convert2JPEG(New RenraRia.Picture.Picture(src, False, False), param).Save(dst))
            Dim c As Color = New RenraRia.Picture.Picture(dst, False, False).Bitmap(0).GetPixel(31, 23)
            Assert.True(c.R > 180 AndAlso c.G > 180 AndAlso c.B < 80, "the last block stays yellow: " & c.ToString)
        Finally
            File.Delete(src) : File.Delete(dst)
        End Try
    End Sub

    ' Exif of a JPEG: tags of IFD0 are written into a JPEG without Exif (a changed one with its new value) and
    ' read back from the file.
    <Fact>
    Public Sub JpegExifIsWrittenChangedAndReadBack()
        Dim f As String = TempFile("jpg")
        Try
            Using b As Bitmap = MakeBitmap(40, 30)
                b.Save(f, ImageFormat.Jpeg)
            End Using
            Dim pic As New RenraRia.Picture.Picture(f, False, True)
            Assert.Null(pic.ExifObject)
            Dim jpg As JPEG = CType(pic.SourceClass, JPEG)
            jpg.ExifCreate()
            Dim t As Tiff = jpg.ExifObject()
            t.Page(0).TagAdd(ExifTag.Make, "RenraRia Test")
            t.Page(0).TagAdd(ExifTag.Artist, "Tester")
            t.Page(0).Tag(ExifTag.Make).Value = "Changed"
            Assert.True(pic.Save(f))

            Dim again As New RenraRia.Picture.Picture(f, False, False)
            Dim t2 As Tiff = again.ExifObject
            Assert.NotNull(t2)
            Assert.Equal("Changed", CStr(t2.Page(0).Tag(ExifTag.Make).Value))
            Assert.Equal("Tester", CStr(t2.Page(0).Tag(ExifTag.Artist).Value))
            Assert.Equal(New Size(40, 30), again.Bitmap(0).Size)
        Finally
            File.Delete(f)
        End Try
    End Sub

    ' Exif of a TIFF: a tag of IFD0 survives writing and reading; a changed tag is read back changed.
    <Fact>
    Public Sub TiffExifIsWrittenChangedAndReadBack()
        Dim f As String = TempFile("tif")
        Try
            Dim t As Tiff
            Using b As Bitmap = MakeBitmap(20, 10)
                t = New Tiff(b)
            End Using
            t.Page(0).TagAdd(ExifTag.Artist, "Tester")
            File.WriteAllBytes(f, t.Data().toArray())

            Dim pic As New RenraRia.Picture.Picture(f, False, True)
            Assert.Equal(RenraRia.Picture.Type.TIFF, pic.ImageType)
            Dim t2 As Tiff = pic.ExifObject
            Assert.Equal("Tester", CStr(t2.Page(0).Tag(ExifTag.Artist).Value))
            Assert.Equal(20, CInt(t2.Page(0).Tag(ExifTag.ImageWidth).Value))

            t2.Page(0).Tag(ExifTag.Artist).Value = "Other"
            Assert.True(pic.Save(f))
            Dim back As New RenraRia.Picture.Picture(f, False, False)
            Assert.Equal("Other", CStr(back.ExifObject.Page(0).Tag(ExifTag.Artist).Value))
        Finally
            File.Delete(f)
        End Try
    End Sub

    ' Thumbnail: the picture is scaled into the thumbnail box, keeping its side ratio.
    <Fact>
    Public Sub PictureIsScaledToAThumbnail()
        Dim f As String = TempFile("png")
        Try
            Using b As Bitmap = MakeBitmap(400, 200)
                b.Save(f, ImageFormat.Png)
            End Using
            Dim pic As New RenraRia.Picture.Picture(f, False, False)
            Dim thumb As Bitmap = pic.GetThumbnail(New Size(160, 160))
            Assert.Equal(New Size(160, 80), thumb.Size)
            Assert.True(thumb.GetPixel(10, 40).R > 180)
            Assert.True(thumb.GetPixel(150, 40).B > 180)
        Finally
            File.Delete(f)
        End Try
    End Sub

    ' Rename pattern: metadata variables, the running number (as many digits as N), part of the old name and the
    ' casing command.
    <Fact>
    Public Sub RenamePatternBuildsTheNewName()
        Dim f As String = TempFile("jpg")
        Try
            Using b As Bitmap = MakeBitmap(16, 16)
                b.Save(f, ImageFormat.Jpeg)
            End Using
            Dim pic As New RenraRia.Picture.Picture(f, False, True)
            Dim jpg As JPEG = CType(pic.SourceClass, JPEG)
            jpg.ExifCreate()
            jpg.ExifObject().Page(0).TagAdd(ExifTag.Artist, "Tester")
            Assert.True(pic.Save(f))

            Dim caps As Casing = Casing.None, capsExt As Casing = Casing.None
            Using again As New RenraRia.Picture.Picture(f, True, False)
                Assert.Equal("TESTER_007", again.GetRenamedFileName("%Artist%_%NNN%_CASE=UPPER_", 7, True, caps, capsExt))
            End Using
            Assert.Equal(Casing.Upper, caps)
            Assert.Equal("Copy1234", RenraRia.Picture.Picture.GetRenamedFileName4All("IMG_1234.jpg", "Copy_SUB=4,4,_", 1, True, Casing.None, capsExt, True))
        Finally
            File.Delete(f)
        End Try
    End Sub

    ' Exif changed in place (time shift of raw files): a value is read straight from the file and overwritten
    ' where it stands; the file read anew has the new value.
    <Fact>
    Public Sub FastExifChangesAValueInPlace()
        Dim f As String = TempFile("tif")
        Try
            Dim t As Tiff
            Using b As Bitmap = MakeBitmap(20, 10)
                t = New Tiff(b)
            End Using
            t.Page(0).TagAdd(ExifTag.Artist, "Tester")
            File.WriteAllBytes(f, t.Data().toArray())
            Dim length As Long = New FileInfo(f).Length

            Using pic As New RenraRia.Picture.Picture(f, True, True)
                Dim ifd0 As FastIFD = pic.FastExifObject.Page(0)
                Assert.Equal("Tester", CStr(ifd0.Value(ExifTag.Artist)))
                Assert.Equal(20, CInt(ifd0.Value(ExifTag.ImageWidth)))
                ifd0(ExifTag.Artist, 0, False) = "Other"
            End Using

            Assert.Equal(length, New FileInfo(f).Length)
            Dim back As New RenraRia.Picture.Picture(f, False, False)
            ' the room of the old text stays: the new one ends at its first NUL
            Assert.Equal("Other", CStr(back.ExifObject.Page(0).Tag(ExifTag.Artist).Value).Split(ChrW(0))(0))
        Finally
            File.Delete(f)
        End Try
    End Sub

    ' Save with fewer colours: a picture dithered to 4-bit indexed keeps its colours where they are.
    <Fact>
    Public Sub PictureIsReducedToIndexedColours()
        Using b As Bitmap = MakeBitmap(16, 8)
            Using r As Bitmap = BitmapConverterAccord.ConvertBitmapToSpecified(b, PixelFormat.Format4bppIndexed, BitmapConverterAccord.Dithering.Stucki)
                Assert.Equal(PixelFormat.Format4bppIndexed, r.PixelFormat)
                Assert.Equal(New Size(16, 8), r.Size)
                Assert.True(r.GetPixel(2, 4).R > 200 AndAlso r.GetPixel(2, 4).B < 50)
                Assert.True(r.GetPixel(13, 4).B > 200 AndAlso r.GetPixel(13, 4).R < 50)
            End Using
        End Using
    End Sub

    ' Save as 32-bit CMYK (the save dialog of Work Picture): a black pixel becomes pure black ink.
    <Fact>
    Public Sub BlackPixelIsConvertedToCmyk()
        Dim c, m, y, k As Byte
        ColorProfile.CMS.CMSBitmapData.ConvertRGB2CMYK(0, 0, 0, c, m, y, k)
        Assert.Equal(New Byte() {0, 0, 0, 255}, {c, m, y, k})
    End Sub

    ' BMP with run-length coding (the save dialog's compressed BMP of a 4 or 8-bit picture): the header the picture is
    ' built with counts the palette in bytes, 4 a colour, as the header of the file written from it.
    <Theory>
    <InlineData(PixelFormat.Format8bppIndexed, BMP.BitmapCompressionMode.RLE8, 1078)>
    <InlineData(PixelFormat.Format4bppIndexed, BMP.BitmapCompressionMode.RLE4, 118)>
    Public Sub IndexedBmpHeaderCountsThePaletteInBytes(ByVal format As PixelFormat, ByVal mode As BMP.BitmapCompressionMode, ByVal offset As Integer)
        Dim x As New BMP()
        Using b As Bitmap = BitmapConverterAccord.ConvertBitmapToSpecified(MakeBitmap(16, 8), format, BitmapConverterAccord.Dithering.Stucki)
            x.Picture(mode) = b
        End Using
        Dim built As String = x.Structure()
        Assert.Contains("Offset: " & offset, built)
        x.Data()
        Assert.Equal(x.Structure(), built)
    End Sub

End Class
