#Region "Imports"
Imports RenraRia.Picture
Imports RenraRia.Picture.Binary
Imports RenraRia.Picture.IFD

Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.File

Imports System.ComponentModel
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Drawing.Imaging
Imports RenraRia.Picture.ColorProfile.CMS
Imports System.Runtime.InteropServices
Imports RenraRia.Picture.XMP
Imports System.Windows.Forms
#End Region

#Region "Partial"
Partial Public Class dlgPictureSaveFormat

    ''' <summary>
    ''' Copied into the encoder's UseEXIF3UTFTagTypes before Exif is imported, so it controls how
    ''' imported text tags are typed.
    ''' </summary>
    Protected _UseExifUTF8 As Boolean

#Region "Localization"
#End Region

    ''' <summary>
    ''' Picks pixels the same way SaveBMP does, with _BitmapData first, but builds the encoder from
    ''' either a WPF source or a GDI+ bitmap without a GoTo. It then carries over Exif, IPTC and
    ''' XMP, adjusting them for crops, scaling and orientation. It returns False on a missing
    ''' target, a refused ICC warning, an unsupported format or an unknown compression index.
    ''' </summary>
    Public Function SaveJPEGXR(Optional SourcePicture As Picture = Nothing, Optional TargetFile As FileInfo = Nothing, Optional Scale As Boolean = True) As Boolean
        Dim newHeight, newWidth As Integer
        Dim cropSize As Size

        If SourcePicture Is Nothing Then SourcePicture = _Picture
        If SourcePicture Is Nothing AndAlso _BitmapData Is Nothing Then Return False

        If TargetFile Is Nothing Then
            If String.IsNullOrWhiteSpace(_FileName) Then Return False
            TargetFile = New IOFileInfo(_FileName)
        End If

        ' Yes continues with the ICC copy, while No or Cancel abort the whole save. Any other
        ' answer also continues.
        If chkICCCopy.Checked Then
            Select Case RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgJXRICCWarning), ""), _Resources(ResourceIndex.MsgTitleICCProfile), eIcon.Question, eButton.YesNoCancel, eButton.No, "")
                Case eButton.Cancel, eButton.No
                    Return False
            End Select
        End If

        ' These hold the size before scaling. The Exif and XMP crop and scale adjustments below
        ' measure from them.
        Dim sourceHeight, sourceWidth As Integer
        Dim jxr As JPEGXR = Nothing
        Dim bmp As Bitmap = Nothing

        If _BitmapData IsNot Nothing Then
            sourceWidth = _BitmapData.Width
            sourceHeight = _BitmapData.Height

            Dim source As BitmapSource = Nothing
            Dim resolution As Double = 300
            If _Picture IsNot Nothing Then
                resolution = _Picture.DPI.CalcDPIX()
            ElseIf _BitmapData.DPI IsNot Nothing Then
                resolution = _BitmapData.DPI.CalcDPIX()
            End If

            ' Only a width mismatch triggers scaling. This uses ScaledClientData, which takes no
            ' explicit scale type, unlike the bicubic variant in SaveBMP.
            If Scale AndAlso sourceWidth <> CInt(numWidth.Value) Then
                Using scaledData As CMSBitmapData = _BitmapData.ScaledClientData(Rectangle.Empty, New Size(CInt(numWidth.Value), CInt(numHeight.Value)))
                    bmp = ConvertBitmap(scaledData)
                    ' The WPF source is built only when no GDI+ bitmap could be made. Exactly one
                    ' of bmp and source ends up set unless the method returned.
                    If bmp Is Nothing Then
                        If Not CMSBitmapData.CanMediaPixelFormat(scaledData.PixelFormat) AndAlso Not scaledData.ConvertToPixelFormat(CMSBitmapData.GetCompatibleFormat4MediaPixelFormat(scaledData.PixelFormat)) Then Return False
                        Dim mediaFormat As System.Windows.Media.PixelFormat = CMSBitmapData.GetMediaPixelFormat(scaledData.PixelFormat)
                        source = System.Windows.Media.Imaging.BitmapSource.Create(scaledData.Width, scaledData.Height, resolution, resolution, mediaFormat, Nothing, scaledData.PixelArray(), scaledData.Stride)
                    End If
                End Using
            Else
                bmp = ConvertBitmap(_BitmapData)
                If bmp Is Nothing Then
                    If Not CMSBitmapData.CanMediaPixelFormat(_BitmapData.PixelFormat) AndAlso Not _BitmapData.ConvertToPixelFormat(CMSBitmapData.GetCompatibleFormat4MediaPixelFormat(_BitmapData.PixelFormat)) Then Return False
                    Dim mediaFormat As System.Windows.Media.PixelFormat = CMSBitmapData.GetMediaPixelFormat(_BitmapData.PixelFormat)
                    source = System.Windows.Media.Imaging.BitmapSource.Create(_BitmapData.Width, _BitmapData.Height, resolution, resolution, mediaFormat, Nothing, _BitmapData.PixelArray(), _BitmapData.Stride)
                End If
            End If

            ' Index 0 uses a fixed quality of 95 at 4:4:4 with the boolean argument True. Indices
            ' 1 to 4 use numJXRQuality with the listed subsampling. Any other index ends the save
            ' with False.
            If bmp Is Nothing Then
                Select Case cmbJXRCompression.SelectedIndex
                    Case 0
                        jxr = New JPEGXR(source, 95.0F, SubSampling.Sampling_4_4_4, True, chkJXRTransparency.Checked)
                    Case 1
                        jxr = New JPEGXR(source, CSng(numJXRQuality.Value), SubSampling.Sampling_4_4_4, False, chkJXRTransparency.Checked)
                    Case 2
                        jxr = New JPEGXR(source, CSng(numJXRQuality.Value), SubSampling.Sampling_4_2_2, False, chkJXRTransparency.Checked)
                    Case 3
                        jxr = New JPEGXR(source, CSng(numJXRQuality.Value), SubSampling.Sampling_4_2_0, False, chkJXRTransparency.Checked)
                    Case 4
                        jxr = New JPEGXR(source, CSng(numJXRQuality.Value), SubSampling.Sampling_4_4_0, False, chkJXRTransparency.Checked)
                    Case Else
                        Return False
                End Select
            End If
        Else
            Dim alphaBitmap As Bitmap = Nothing
            ' The picture's own size is recorded before ScaleBitmap or SplitImage, so it reflects
            ' the unscaled image.
            sourceWidth = SourcePicture.Width()
            sourceHeight = SourcePicture.Height()
            If Scale Then
                If Not ScaleBitmap(SourcePicture, bmp, alphaBitmap, chkJXRTransparency.Checked) Then Return False
            Else
                If Not SplitImage(SourcePicture, bmp, alphaBitmap) Then Return False
            End If
        End If

        ' Covers both the GDI+ result of the _BitmapData branch and the picture branch. newWidth
        ' and newHeight are assigned only here.
        If jxr Is Nothing Then
            If bmp Is Nothing Then Return False

            newWidth = bmp.Width
            newHeight = bmp.Height

            If Not JPEGXR.SupportedPixelFormats().Contains(bmp.PixelFormat) Then
                RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), ""), "", eIcon.Information, eButton.Ok, eButton.None, "")
                Return False
            End If

            Select Case cmbJXRCompression.SelectedIndex
                Case 0
                    jxr = New JPEGXR(bmp, 95.0F, SubSampling.Sampling_4_4_4, True, chkJXRTransparency.Checked)
                Case 1
                    jxr = New JPEGXR(bmp, CSng(numJXRQuality.Value), SubSampling.Sampling_4_4_4, False, chkJXRTransparency.Checked)
                Case 2
                    jxr = New JPEGXR(bmp, CSng(numJXRQuality.Value), SubSampling.Sampling_4_2_2, False, chkJXRTransparency.Checked)
                Case 3
                    jxr = New JPEGXR(bmp, CSng(numJXRQuality.Value), SubSampling.Sampling_4_2_0, False, chkJXRTransparency.Checked)
                Case 4
                    jxr = New JPEGXR(bmp, CSng(numJXRQuality.Value), SubSampling.Sampling_4_4_0, False, chkJXRTransparency.Checked)
                Case Else
                    Return False
            End Select
        End If

        ' Exif
        If SourcePicture IsNot Nothing AndAlso chkJXRExif.Checked Then
            ' Exif is handled only with a source picture and the Exif checkbox ticked. The UTF
            ' setting must be applied before ExifImport, since the import is what writes the tags.
            jxr.UseEXIF3UTFTagTypes = _UseExifUTF8
            jxr.ExifImport(SourcePicture.ExifObject)

            ' Crops are replayed in order, each one measured against the size left by the previous
            ' crop. For a 4000x3000 source tagged Rotate90, the first crop is measured against
            ' 3000x4000; after a 1000x2000 crop, the next one is measured against 1000x2000. Any
            ' orientation outside the four listed leaves cropSize as Size.Empty.
            If _CropRectangles.Count > 0 Then
                Select Case jxr.Orientation
                    Case TiffOrientation.Normal
                        cropSize = New Size(sourceWidth, sourceHeight)
                    Case TiffOrientation.Rotate90
                        cropSize = New Size(sourceHeight, sourceWidth)
                    Case TiffOrientation.Rotate270
                        cropSize = New Size(sourceHeight, sourceWidth)
                    Case TiffOrientation.Rotate180
                        cropSize = New Size(sourceWidth, sourceHeight)
                End Select

                For i As Integer = 0 To _CropRectangles.Count - 1
                    RenraRia.Picture.Picture.CropExifInfo(jxr.ExifObject(), cropSize, _CropRectangles(i))
                    cropSize = _CropRectangles(i).Size
                Next
            End If

            ' Exif dimensions are rescaled from the source size to the output bitmap size. Width
            ' and height are swapped for 90 and 270 degrees, and Normal orientation is not
            ' rescaled here.
            Select Case jxr.Orientation
                Case TiffOrientation.Rotate90
                    RenraRia.Picture.Picture.ScaleExifInfo(jxr.ExifObject(), New Size(sourceHeight, sourceWidth), New Size(newWidth, newHeight))
                Case TiffOrientation.Rotate270
                    RenraRia.Picture.Picture.ScaleExifInfo(jxr.ExifObject(), New Size(sourceHeight, sourceWidth), New Size(newWidth, newHeight))
                Case TiffOrientation.Rotate180
                    RenraRia.Picture.Picture.ScaleExifInfo(jxr.ExifObject(), New Size(sourceWidth, sourceHeight), New Size(newWidth, newHeight))
            End Select

            ' After the adjustments the written Exif always claims Normal orientation.
            jxr.Orientation = TiffOrientation.Normal

            ' An Exif block is created if the import left none, so the extra tags always have an
            ' Exif IFD to go into.
            If _NewTags IsNot Nothing AndAlso _NewTags.Length > 0 Then
                With jxr
                    If Not .ExifExists() Then .ExifCreate()
                    With .GetIFDByDef(IFDPos.ExifIFD)
                        For i As Integer = 0 To _NewTags.Length - 1
                            .TagAdd(_NewTags(i))
                        Next
                    End With
                End With
            End If
        End If

        ' IPTC
        If SourcePicture IsNot Nothing AndAlso chkJXRIPTC.Checked Then
            ' IPTC is copied unchanged. Unlike XMP, there is no Else branch that clears it.
            jxr.IPTCData = SourcePicture.IPTCObject
        End If

        ' XMP
        If SourcePicture IsNot Nothing AndAlso chkJXRXMP.Checked Then
            Dim xmpDoc As Document = Nothing
            Dim xmpChanged As Boolean = False
            Dim xmlData As System.Xml.XmlDocument

            ' Comparing against Normal relies on the enum order: only orientations after Normal
            ' cause the XMP to be rotated.
            If SourcePicture.Orientation() > TiffOrientation.Normal Then
                xmpDoc = SourcePicture.XMPDocument
                If xmpDoc IsNot Nothing Then
                    xmlData = xmpDoc.DataBase()
                    Select Case SourcePicture.Orientation()
                        Case TiffOrientation.Rotate90
                            xmpChanged = RenraRia.Picture.Picture.RotateXMPInfo(xmlData, TiffOrientation.Rotate90)
                        Case TiffOrientation.Rotate270
                            xmpChanged = RenraRia.Picture.Picture.RotateXMPInfo(xmlData, TiffOrientation.Rotate270)
                        Case TiffOrientation.Rotate180
                            xmpChanged = RenraRia.Picture.Picture.RotateXMPInfo(xmlData, TiffOrientation.Rotate180)
                    End Select
                End If
            End If

            ' Unlike the Exif loop, xmpSize is never updated. Every crop is therefore measured
            ' against the original source size.
            If _CropRectangles.Count > 0 Then
                If xmpDoc Is Nothing Then xmpDoc = SourcePicture.XMPDocument
                If xmpDoc IsNot Nothing Then
                    xmlData = xmpDoc.DataBase()
                    Dim xmpSize As New Size(sourceWidth, sourceHeight)
                    For i As Integer = 0 To _CropRectangles.Count - 1
                        ' Or keeps the flag set once any step has changed the XMP, so a later crop
                        ' that changes nothing cannot clear it.
                        xmpChanged = xmpChanged Or RenraRia.Picture.Picture.CropXMPInfo(xmlData, xmpSize, _CropRectangles(i))
                    Next
                End If
            End If

            ' A changed document is serialised again. Otherwise the source's XMP bytes are copied
            ' as they are.
            If xmpChanged Then
                jxr.XMPData = New Binary(xmpDoc.BuildXMP(Optimize.Default, ""), Nothing, "", BinaryCharSet.Default, -1)
            Else
                jxr.XMPData = SourcePicture.XMPDataEx
            End If
        Else
            ' Without a source picture or with XMP unchecked, any XMP the encoder carries is
            ' cleared.
            jxr.XMPData = Nothing
        End If

        Dim jxrPicture As New Picture(jxr, RenraRia.Picture.Type.JPEGXR)

        If SourcePicture IsNot Nothing Then
            ' DPI is copied whenever a picture exists. The ICC profile is set only when it exists
            ' and copying is requested, and it is cleared in every other case.
            jxrPicture.DPI = SourcePicture.DPI
            If SourcePicture.HasICC() AndAlso chkICCCopy.Checked Then
                jxrPicture.ICCObject = SourcePicture.ICCObject
            Else
                jxrPicture.ICCObject = Nothing
            End If
        Else
            jxrPicture.ICCObject = Nothing
        End If

        If chkJXRThumbnail.Checked Then
            ' The thumbnail is generated on the encoder after it has been wrapped, so it is part
            ' of what Save writes.
            jxr.ThumbnailCreate(ThumbType.JXR, JPEG.ThumbCreate.Allways)
        End If

        Try
            ' The Finally block disposes the wrapper even when Save throws.
            Return jxrPicture.Save(TargetFile)
        Finally
            jxrPicture.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Uses the same source selection as the other savers but never asks for transparency. A
    ''' WPF-only result is turned into a GDI+ bitmap before PPM is built, and Init acts as the last
    ''' format check.
    ''' </summary>
    Public Function SavePPM(Optional SourcePicture As Picture = Nothing, Optional TargetFile As FileInfo = Nothing, Optional Scale As Boolean = True) As Boolean
        If SourcePicture Is Nothing Then SourcePicture = _Picture
        If SourcePicture Is Nothing AndAlso _BitmapData Is Nothing Then Return False

        If TargetFile Is Nothing Then
            If String.IsNullOrWhiteSpace(_FileName) Then Return False
            TargetFile = New IOFileInfo(_FileName)
        End If

        Dim bmp As Bitmap
        Dim ppmImage As PPM = Nothing
        bmp = Nothing

        If _BitmapData IsNot Nothing Then
            Dim source As BitmapSource = Nothing
            Dim resolution As Double = 300
            If _Picture IsNot Nothing Then
                resolution = _Picture.DPI.CalcDPIX()
            ElseIf _BitmapData.DPI IsNot Nothing Then
                resolution = _BitmapData.DPI.CalcDPIX()
            End If

            ' Only a width mismatch triggers scaling, as in the other savers.
            If Scale AndAlso _BitmapData.Width <> CInt(numWidth.Value) Then
                Using scaledData As CMSBitmapData = _BitmapData.ScaledClientData(Rectangle.Empty, New Size(CInt(numWidth.Value), CInt(numHeight.Value)))
                    bmp = ConvertBitmap(scaledData)
                    If bmp Is Nothing Then
                        If Not CMSBitmapData.CanMediaPixelFormat(scaledData.PixelFormat) AndAlso Not scaledData.ConvertToPixelFormat(CMSBitmapData.GetCompatibleFormat4MediaPixelFormat(scaledData.PixelFormat)) Then Return False
                        Dim mediaFormat As System.Windows.Media.PixelFormat = CMSBitmapData.GetMediaPixelFormat(scaledData.PixelFormat)
                        source = System.Windows.Media.Imaging.BitmapSource.Create(scaledData.Width, scaledData.Height, resolution, resolution, mediaFormat, Nothing, scaledData.PixelArray(), scaledData.Stride)
                    End If
                End Using
            Else
                bmp = ConvertBitmap(_BitmapData)
                If bmp Is Nothing Then
                    If Not CMSBitmapData.CanMediaPixelFormat(_BitmapData.PixelFormat) AndAlso Not _BitmapData.ConvertToPixelFormat(CMSBitmapData.GetCompatibleFormat4MediaPixelFormat(_BitmapData.PixelFormat)) Then Return False
                    Dim mediaFormat As System.Windows.Media.PixelFormat = CMSBitmapData.GetMediaPixelFormat(_BitmapData.PixelFormat)
                    source = System.Windows.Media.Imaging.BitmapSource.Create(_BitmapData.Width, _BitmapData.Height, resolution, resolution, mediaFormat, Nothing, _BitmapData.PixelArray(), _BitmapData.Stride)
                End If
            End If

            If bmp Is Nothing Then
                ' PPM is given a GDI+ bitmap made from the WPF source by a PNG round trip. This
                ' path skips the SupportedPixelFormats check and relies on Init.
                ppmImage = New PPM(BitmapOfSource(source))
            End If
        Else
            Dim alphaBitmap As Bitmap = Nothing
            If Scale Then
                ' False asks ScaleBitmap for no transparency handling.
                If Not ScaleBitmap(SourcePicture, bmp, alphaBitmap, False) Then Return False
            Else
                If Not SplitImage(SourcePicture, bmp, alphaBitmap) Then Return False
            End If
        End If

        If ppmImage Is Nothing Then
            If bmp Is Nothing Then Return False

            If Not PPM.SupportedPixelFormats().Contains(bmp.PixelFormat) Then
                RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), ""), "", eIcon.Information, eButton.Ok, eButton.None, "")
                Return False
            End If

            ppmImage = New PPM(bmp)
        End If

        ' An Init failure is reported with the same unsupported-format message as the earlier
        ' check.
        If Not ppmImage.Init() Then
            RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), ""), "", eIcon.Information, eButton.Ok, eButton.None, "")
            Return False
        End If

        ' The wrapper is disposed by Using once Save has returned.
        Using ppmPicture As New Picture(ppmImage, RenraRia.Picture.Type.PPM)
            Return ppmPicture.Save(TargetFile)
        End Using
    End Function

    ''' <summary>
    ''' A GDI+ bitmap of a WPF picture (passed through PNG), for the writers that take an Image.
    ''' </summary>
    Private Shared Function BitmapOfSource(ByVal Source As BitmapSource) As System.Drawing.Bitmap
        ' Nothing in gives Nothing out, which leaves PPM without a bitmap.
        If Source Is Nothing Then Return Nothing
        Dim enc As New PngBitmapEncoder
        enc.Frames.Add(BitmapFrame.Create(Source))
        ' The stream is left open because a GDI+ Bitmap built from a stream needs that stream for
        ' its whole lifetime.
        Dim m As New IO.MemoryStream
        enc.Save(m)
        ' The stream is rewound so the Bitmap constructor reads the PNG from its first byte.
        m.Position = 0
        Return New System.Drawing.Bitmap(m)
    End Function

End Class
#End Region

#Region "Designer"
Partial Class dlgPictureSaveFormat
    Inherits System.Windows.Forms.Form

End Class
#End Region
