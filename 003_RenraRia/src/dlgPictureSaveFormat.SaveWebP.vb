Option Strict On
Option Explicit On
Option Infer Off

Imports RenraRia.File
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Picture
Imports RenraRia.Picture.ColorProfile.CMS

Partial Public Class dlgPictureSaveFormat
    Inherits Form
    Implements ILocalizationResource

#Region "Data"

#End Region 'Data

#Region "WebP"

    ''' <summary>
    ''' Uses the dialog's _Picture and _FileName when no arguments are given, and returns False at
    ''' once if there is neither a Picture nor _BitmapData, or no file name. When _BitmapData is set
    ''' it supplies the pixels, while pic (possibly _Picture) still supplies the EXIF, XMP, IPTC,
    ''' DPI and ICC data copied below. Otherwise the result is whatever newPic.Save returns.
    ''' </summary>
    Public Function SaveWebP(Optional ByVal pic As Picture = Nothing, Optional ByVal FileInf As FileInfo = Nothing, Optional ByVal Scale As Boolean = True) As Boolean
        If pic Is Nothing Then pic = _Picture
        If pic Is Nothing AndAlso _BitmapData Is Nothing Then Return False
        If FileInf Is Nothing Then
            If String.IsNullOrWhiteSpace(_FileName) Then Return False
            FileInf = New IOFileInfo(_FileName)
        End If

        Dim myBmp As Drawing.Bitmap = Nothing
        Dim myImgSize As Drawing.Size
        Dim myImage As Bitmap = Nothing

        If _BitmapData IsNot Nothing Then
            ' The source format is checked before any scaling or conversion, so the message names
            ' the format of the loaded data.
            If Not WebP.SupportedPixelFormats().Contains(_BitmapData.BitmapPixelFormat) Then
                Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), _BitmapData.BitmapPixelFormat), _Resources(ResourceIndex.MsgWebPFormat), eIcon.Information, eButton.Ok, eButton.None, "")
                Return False
            Else
                ' myImgSize keeps the unscaled source size, which the EXIF crop and scale steps
                ' below compare with the size of the final image.
                myImgSize.Width = _BitmapData.Width
                myImgSize.Height = _BitmapData.Height
            End If
            ' Only the width decides whether to scale; the copy is then made at numWidth by
            ' numHeight. For example, 4000 wide with numWidth 2000 scales, and Using disposes the
            ' scaled data once it has been turned into a bitmap.
            If Scale AndAlso _BitmapData.Width <> CInt(numWidth.Value) Then
                Using tmpData As CMSBitmapData = _BitmapData.ScaledClientData(Drawing.Rectangle.Empty, New Drawing.Size(CInt(numWidth.Value), CInt(numHeight.Value)))
                    myImage = ConvertBitmap(tmpData)
                    If myImage Is Nothing Then
                        myImage = tmpData.toBitmap
                    End If
                End Using
            Else
                ' A Nothing result means no bitmap was produced. For non-indexed targets
                ' ConvertBitmap has already replaced _BitmapData with a converted clone through
                ' ByRef, so toBitmap then yields the chosen format.
                myImage = ConvertBitmap(_BitmapData)
                If myImage Is Nothing Then
                    myImage = _BitmapData.toBitmap
                End If
            End If
        Else
            myBmp = Nothing
            myImgSize.Width = pic.Width
            myImgSize.Height = pic.Height

            ' ScaleBitmap and SplitImage fill myImage and myBmp through ByRef, and a False result
            ' aborts the save.
            If Scale Then
                If Not ScaleBitmap(pic, myImage, myBmp, chkWebPTransparency.Checked) Then Return False
            Else
                If Not SplitImage(pic, myImage, myBmp) Then Return False
            End If
        End If

        If myImage Is Nothing Then Return False
        ' Checked again because scaling or conversion can have changed the format.
        If Not WebP.SupportedPixelFormats().Contains(myImage.PixelFormat) Then
            Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), myImage.PixelFormat), _Resources(ResourceIndex.MsgWebPFormat), eIcon.Information, eButton.Ok, eButton.None, "")
            Return False
        End If

        Dim newWebP As WebP

        ' Index 1 passes True as the third constructor argument. Every other index, including -1
        ' for no selection, passes False.
        Select Case cmbWebPCompression.SelectedIndex
            Case 1
                newWebP = New WebP(myImage, CSng(numWebPQuality.Value), True)
            Case Else
                newWebP = New WebP(myImage, CSng(numWebPQuality.Value), False)
        End Select

        If chkWebPExif.Checked Then
            If pic IsNot Nothing Then
                newWebP.ExifImport(pic.ExifObject)
            End If
            ' Each crop rectangle is in the coordinates of the image left by the previous crop.
            ' The start size is swapped for 90/270 orientations (4000x3000 becomes 3000x4000), and
            ' after each crop it becomes that rectangle's size.
            If _CropRectangles.Count > 0 Then
                Dim oBmpSize As Drawing.Size
                Select Case newWebP.Orientation
                    Case TiffOrientation.Normal
                        oBmpSize = New Drawing.Size(myImgSize.Width, myImgSize.Height)
                    Case TiffOrientation.Rotate90, TiffOrientation.Rotate270
                        oBmpSize = New Drawing.Size(myImgSize.Height, myImgSize.Width)
                    Case TiffOrientation.Rotate180
                        oBmpSize = New Drawing.Size(myImgSize.Width, myImgSize.Height)
                End Select
                For i As Integer = 0 To _CropRectangles.Count - 1
                    Picture.CropExifInfo(newWebP.ExifObject, oBmpSize, _CropRectangles(i))
                    oBmpSize = _CropRectangles(i).Size
                Next
            End If
            ' Scales the EXIF values from the oriented source size to the final pixel size.
            Select Case newWebP.Orientation
                Case TiffOrientation.Rotate90
                    Picture.ScaleExifInfo(newWebP.ExifObject, New Drawing.Size(myImgSize.Height, myImgSize.Width), New Drawing.Size(myImage.Width, myImage.Height))
                Case TiffOrientation.Rotate270
                    Picture.ScaleExifInfo(newWebP.ExifObject, New Drawing.Size(myImgSize.Height, myImgSize.Width), New Drawing.Size(myImage.Width, myImage.Height))
                Case TiffOrientation.Rotate180
                    Picture.ScaleExifInfo(newWebP.ExifObject, New Drawing.Size(myImgSize.Width, myImgSize.Height), New Drawing.Size(myImage.Width, myImage.Height))
            End Select
            ' This must follow the crop and scale steps, because both branch on the orientation
            ' stored in the EXIF.
            newWebP.Orientation = TiffOrientation.Normal
            ' User-added tags go into the Exif IFD, and an EXIF block is created first if the
            ' source had none.
            If _NewTags IsNot Nothing AndAlso _NewTags.Length > 0 Then
                With newWebP.ExifObject
                    If Not .ExifExists Then .ExifCreate()
                    With .GetIFDByDef(IFDPos.ExifIFD)
                        For i As Integer = 0 To _NewTags.Length - 1
                            .TagAdd(_NewTags(i))
                        Next
                    End With
                End With
            End If
            If Not chkWebPExifThumbnail.Checked Then
                newWebP.ExifObject.Page(0).PageDelete()
            End If
        End If
        If pic IsNot Nothing Then
            If chkWebPXMP.Checked Then
                Dim xmpDoc As XMP.Document = Nothing
                Dim xmpChangetOrientation As Boolean = False
                ' Orientation values above 1 are the rotated cases. The XMP is rotated to match,
                ' and the flag records whether anything changed.
                If pic.Orientation > 1 Then
                    xmpDoc = pic.XMPDocument
                    If xmpDoc IsNot Nothing Then
                        Select Case pic.Orientation
                            Case TiffOrientation.Rotate90
                                xmpChangetOrientation = Picture.RotateXMPInfo(xmpDoc.DataBase, TiffOrientation.Rotate90)
                            Case TiffOrientation.Rotate270
                                xmpChangetOrientation = Picture.RotateXMPInfo(xmpDoc.DataBase, TiffOrientation.Rotate270)
                            Case TiffOrientation.Rotate180
                                xmpChangetOrientation = Picture.RotateXMPInfo(xmpDoc.DataBase, TiffOrientation.Rotate180)
                        End Select
                    End If
                End If
                If _CropRectangles.Count > 0 Then
                    If xmpDoc Is Nothing Then xmpDoc = pic.XMPDocument()
                    If xmpDoc IsNot Nothing Then
                        Dim oBmpSize As Drawing.Size
                        oBmpSize = New Drawing.Size(myImgSize.Width, myImgSize.Height)
                        For i As Integer = 0 To _CropRectangles.Count - 1
                            ' Or accumulates the change flags over all crops, so one changed crop
                            ' is enough to rebuild the XMP.
                            xmpChangetOrientation = xmpChangetOrientation Or Picture.CropXMPInfo(xmpDoc.DataBase, oBmpSize, _CropRectangles(i))
                        Next
                    End If
                End If
                ' The XMP is rebuilt from the edited database only when something changed;
                ' otherwise the source's XMP data is copied unchanged.
                If xmpChangetOrientation Then
                    newWebP.XMPData = New Binary(xmpDoc.BuildXMP(XMP.Optimize.Default, ""), Nothing, "XMP", BinaryCharSet.Default, -1)
                Else
                    newWebP.XMPData = pic.XMPDataEx
                End If
            End If
            If chkWebPIPTC.Checked Then
                newWebP.IPTCData = pic.IPTCObject
            End If
        End If
        ' The thumbnail is created after all EXIF edits and only when the box is checked.
        If chkWebPExifThumbnail.Checked Then
            newWebP.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
        End If
        Dim newPic As New Picture(newWebP, Type.WEBP)
        If chkWebPDPI.Checked Then
            If pic IsNot Nothing Then
                Dim pDPI As DPI = pic.DPI
                ' A DPI from pic is copied only when its calculated value is positive. Without
                ' pic, the DPI of the CMS data is used.
                If pDPI IsNot Nothing AndAlso pDPI.CalcDPI > 0 Then
                    newPic.DPI = pic.DPI
                End If
            ElseIf _BitmapData IsNot Nothing Then
                newPic.DPI = _BitmapData.DPI
            End If
        End If
        ' This matches SplitImage, which stops pixels being colour-managed whenever the profile is
        ' to be copied.
        If pic IsNot Nothing AndAlso pic.HasICC AndAlso chkICCCopy.Checked Then
            newPic.ICCObject = pic.ICCObject
        End If
        ' Finally disposes newPic whether Save returns or throws.
        Try
            Return newPic.Save(FileInf)
        Finally
            newPic.Dispose()
        End Try
    End Function

#End Region 'WebP

End Class
