' Saves one side of a stereo pair to disk as a single image file. Each save button passes the
' bitmap shown for its side, plus the form's Picture object and page index for that side by
' reference. The save routine asks SaveAs for a target path and a compression value, then branches
' on the chosen file extension. BMP and PNG write the bitmap directly, while the JPEG, TIFF and
' PPM paths build a new Picture, save it, and replace the caller's Picture and page index with the
' result.
Imports System.Drawing.Imaging
Imports System.IO
Imports RenraRia.MessageBox
Imports RenraRia.Localization
Imports RenraRia.Picture

Partial Public Class frmStereo
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Declarations"

#End Region

#Region "Save Image"
    ''' <summary>Store Single Image to Disk</summary>
    Public Sub _SaveSingleImage(ByVal bmpPicture As Bitmap, ByRef Pic As Picture, ByRef PicNr As Integer, ByVal addName As String)
        ' An empty image box casts to Nothing, so nothing is saved and no dialog is shown.
        If bmpPicture Is Nothing Then Exit Sub
        'Make Filename
        Dim FileOut As String = ""
        If Pic IsNot Nothing Then FileOut = Pic.FileName
        Dim _Compression As Integer
        ' The suffix is "_M" or "_S" from the button handlers. Later branches treat a _Compression
        ' of -1 as no choice made: JPEG then uses 97, and TIFF stays uncompressed.
        FileOut = SaveAs(FileOut, "_" & addName, Pic.ImageType, _Compression)
        ' An empty path means the dialog produced no file, so nothing is written.
        If String.IsNullOrEmpty(FileOut) Then Exit Sub
        'Pic is Class in Form. Only Create new Class in Form and refresh Pic
        Select Case IO.Path.GetExtension(FileOut).ToLower
            Case ".bmp"
                Try
                    bmpPicture.Save(FileOut, ImageFormat.Bmp)
                Catch ex As Exception
                    ' Format placeholder {0} receives a line break and {1} receives the exception
                    ' text.
                    Message.Show(String.Format(_Resources(9), Environment.NewLine, ex.Message), _Resources(4), eIcon.Exclamation, eButton.Ok, eButton.None, "")
                End Try
            Case ".png"
                Try
                    bmpPicture.Save(FileOut, ImageFormat.Png)
                Catch ex As Exception
                    Message.Show(String.Format(_Resources(9), Environment.NewLine, ex.Message), _Resources(4), eIcon.Exclamation, eButton.Ok, eButton.None, "")
                End Try
            Case ".jpg", ".jpeg"
                ' With the checkbox cleared, a JPEG source reuses its stored page data instead of
                ' re-encoding the displayed bitmap, which avoids a second lossy compression.
                If chkJPEGNewCompress.Checked = False Then
                    Select Case Pic.ImageType
                        Case Type.JPEG
                            ' Copies the raw data of page PicNr of the source JPEG, so PicNr must
                            ' be a valid page index here.
                            Dim JPegPic As New JPEG(CType(Pic.SourceClass, JPEG).Page(PicNr).Data)

                            ' Strips the page's 3D data before it is wrapped as a standalone file.
                            JPegPic.ClearAll3DData()
                            Dim saveFile As New Picture(JPegPic, Type.JPEG)
                            ' Metadata already inside the page is kept. Exif, IPTC and XMP are
                            ' only copied from the parent Picture when the page lacks them.
                            If JPegPic.HasExif = False Then
                                JPegPic.ExifImport(Pic.ExifObject)
                            End If
                            If saveFile.HasIPTC = False Then
                                saveFile.IPTCObject = Pic.IPTCObject
                            End If
                            If saveFile.HasXMP = False Then
                                saveFile.XMPDocument = Pic.XMPDocument
                            End If
                            saveFile.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                            saveFile.FileName = FileOut
                            saveFile.Save("")
                            ' Both parameters are ByRef, so the form's field for this side now
                            ' refers to the saved file, and its page index becomes -1.
                            Pic = saveFile
                            PicNr = -1
                        Case Type.PNG
                            ' The existing Picture is written unchanged to the new path and keeps
                            ' its page index.
                            Pic.Save(FileOut)
                            Pic.FileName = FileOut
#If False Then ' no MNG picture type in this version (RenraRia.Picture.Type)
                        Case Type.MNG
                            Dim JPegPic As New JPEG(CType(Pic.SourceClass, JPEG).Data)

                            JPegPic.MarkerDelete(JPEG_Marker.Pic_Ext, 0, -1)
                            If _Compression = -1 Then _Compression = 97
                            JPegPic.Quality = _Compression
                            JPegPic.Picture = bmpPicture
                            Dim saveFile As New Picture(JPegPic, Type.JPEG)
                            saveFile.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                            saveFile.FileName = FileOut
                            saveFile.Save("")
                            Pic = saveFile
                            PicNr = -1
#End If
                        Case Else
                            If _Compression = -1 Then _Compression = 97
                            ' Re-encodes the displayed bitmap with 4:2:0 chroma subsampling. For
                            ' example, a _Compression of -1 becomes quality 97, while 90 is used
                            ' as given.
                            Dim JPegPic As New JPEG(bmpPicture, _Compression, SubSampling.Sampling_4_2_0, False)
                            Dim saveFile As New Picture(JPegPic, Type.JPEG)
                            JPegPic.ExifImport(Pic.ExifObject)
                            saveFile.IPTCObject = Pic.IPTCObject
                            saveFile.XMPDocument = Pic.XMPDocument
                            saveFile.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                            saveFile.FileName = FileOut
                            saveFile.Save("")
                            Pic = saveFile
                            PicNr = -1
                    End Select
                Else
                    ' A checked box forces a fresh encode from the bitmap for every source type,
                    ' copying all three metadata blocks from the parent.
                    If _Compression = -1 Then _Compression = 97
                    Dim JPegPic As New JPEG(bmpPicture, _Compression, SubSampling.Sampling_4_2_0, False)
                    Dim saveFile As New Picture(JPegPic, Type.JPEG)
                    JPegPic.ExifImport(Pic.ExifObject)
                    saveFile.IPTCObject = Pic.IPTCObject
                    saveFile.XMPDocument = Pic.XMPDocument
                    saveFile.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                    saveFile.FileName = FileOut
                    saveFile.Save("")
                    Pic = saveFile
                    PicNr = -1
                End If
            Case ".tif", ".tiff"
                ' GDI+ encodes the TIFF into memory first, so the bytes can be wrapped in the Tiff
                ' class, which can carry metadata.
                Dim MemStream As New IO.MemoryStream
                Try
                    Using myEncoderParameters As New EncoderParameters(1)
                        Dim myEncoderParameter As EncoderParameter = Nothing
                        Try
                            Dim myCodecInfo As ImageCodecInfo = Tiff.GetEncoderInfo
                            ' For example, 0 or -1 gives an uncompressed TIFF, and any other value
                            ' such as 85 gives LZW.
                            Select Case _Compression
                                Case 0, -1
                                    myEncoderParameter = New EncoderParameter(Encoder.Compression, CLng(Fix(EncoderValue.CompressionNone)))
                                Case Else
                                    myEncoderParameter = New EncoderParameter(Encoder.Compression, CLng(Fix(EncoderValue.CompressionLZW)))
                            End Select
                            myEncoderParameters.Param(0) = myEncoderParameter
                            bmpPicture.Save(MemStream, myCodecInfo, myEncoderParameters)
                        Finally
                            myEncoderParameter.Dispose()
                        End Try
                    End Using
                    ' 42 and "MM" are the TIFF magic number and the big-endian byte-order mark.
                    Dim TiffPic As New Tiff(New Binary(MemStream.ToArray, Nothing, "", BinaryCharSet.Default, -1), 42, "MM", True, Nothing, Nothing, Nothing)
                    MemStream.Close()
                    Dim saveFile As New Picture(TiffPic, Type.TIFF)
                    ' Exif is imported with the same magic number and byte order as the wrapping
                    ' TIFF, so the file stays consistent.
                    Call TiffPic.ExifImport(Pic.ExifObject, 42, "MM", True)
                    saveFile.IPTCObject = Pic.IPTCObject
                    saveFile.XMPDocument = Pic.XMPDocument
                    saveFile.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                    saveFile.FileName = FileOut
                    saveFile.Save("")
                    Pic = saveFile
                    PicNr = -1
                Finally
                    ' Runs even when encoding throws. This path has no Catch, so errors reach the
                    ' button handler.
                    If MemStream IsNot Nothing Then CType(MemStream, IDisposable).Dispose()
                End Try
            Case ".ppm"
                ' The PPM path copies no Exif, IPTC or XMP metadata and creates no thumbnail.
                Dim PPMPic As New PPM
                PPMPic.Picture = bmpPicture
                Dim saveFile As New Picture(PPMPic, Type.PPM)
                saveFile.FileName = FileOut
                saveFile.Save("")
                Pic = saveFile
                PicNr = -1
        End Select
    End Sub

    ''' <summary>
    ''' The left image is saved with the "M" suffix.
    ''' </summary>
    Private Sub btnLeftSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLeftSave.Click
        _SaveSingleImage(CType(imgLeft.Image, Bitmap), _LeftImage, _LeftImageNr, "M")
    End Sub

    Private Sub btnRightSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRightSave.Click
        ' The right image is saved with the "S" suffix.
        _SaveSingleImage(CType(imgRight.Image, Bitmap), _RightImage, _RightImageNr, "S")
    End Sub
#End Region

End Class
