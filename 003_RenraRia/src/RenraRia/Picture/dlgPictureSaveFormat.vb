' Saves the dialog's image as a JPEG or as a stereo container (MPO, JPS or PNS), using the
' dialog's controls and the state held in fields from the other file of this class. Pixels come
' either from the colour-managed bitmap data or from a Picture, and are converted, rescaled or
' split into a main image plus a second view. A JPEG object is then built and Exif, IPTC, XMP, ICC
' and thumbnails are added, removed or adjusted to match the checkboxes and any earlier crops.
' Finally the picture is written to the target file and disposed whether or not saving succeeds.
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Progress

Imports misc = RenraRia.Misc


    ''' <summary>
    ''' Picture Save Format
    ''' </summary>
    Partial Public Class dlgPictureSaveFormat
        Inherits System.Windows.Forms.Form
        Implements ILocalizationResource

#Region " Declarations "

#If False Then ' repeat: declared in another file of this class
        Protected _Picture As Picture
#End If

#If False Then ' repeat: declared in another file of this class
        Protected _BitmapData As ColorProfile.CMS.CMSBitmapData
#End If

#If False Then ' repeat: declared in another file of this class
        Protected _FileName As String
#End If

#If False Then ' repeat: declared in another file of this class
        Protected _NewExtension As String
#End If

#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Crops applied earlier, in order; SaveJPEG reads Count without a null check, so the list
        ''' must exist before saving.
        ''' </summary>
        Protected _CropRectangles As List(Of Rectangle)
#End If

#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Extra tags that SaveJPEG appends to the Exif IFD when Exif is kept; Nothing or an empty
        ''' array adds none.
        ''' </summary>
        Protected _NewTags As IFDTag()
#End If

#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Copied to the JPEG's UseEXIF3UTFTagTypes before the source Exif is imported.
        ''' </summary>
        Protected _UseExifUTF8 As Boolean
#End If

#If False Then ' repeat: declared in another file of this class
        Private Shared _Resources As String()
#End If

#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Its SelectedIndex is mapped to a SubSampling value, with a different mapping for the
        ''' .NET codec than for the others.
        ''' </summary>
        Friend WithEvents cmbJPEGSubSampling As WPComboBox
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents chkJPEGThumbnail As System.Windows.Forms.CheckBox
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents chkJPEGExif As System.Windows.Forms.CheckBox
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents chkJPEGXMP As System.Windows.Forms.CheckBox
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents chkJPEGIPTC As System.Windows.Forms.CheckBox
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents chkJPEGEXIFThumbnail As System.Windows.Forms.CheckBox
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents chkJPEGMPOVGAThumbnail As System.Windows.Forms.CheckBox
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents chkJPEGMPOFullHDThumb As System.Windows.Forms.CheckBox
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents numJPEGQuality As System.Windows.Forms.NumericUpDown
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents chkICCCopy As System.Windows.Forms.CheckBox
#End If
#If False Then ' repeat: declared in another file of this class
        Friend WithEvents cmbPixelFormat As WPComboBox
#End If

#End Region

#Region " Public Functions "

        ''' <summary>
        ''' Save JPEG Image
        ''' </summary>
        ''' <param name="Picture">Picture</param>
        ''' <param name="file">FileInfo</param>
        ''' <param name="Scale">Scale Bitmap</param>
        Public Function SaveJPEG(Optional ByVal Picture As Picture = Nothing, Optional ByVal file As RenraRia.File.FileInfo = Nothing, Optional ByVal Scale As Boolean = True) As Boolean

            ' A pending extension from the dialog wins over the target file's own extension when
            ' the dialog's extension is not blank.
            Dim fileEx As String = Me._NewExtension

            If String.IsNullOrWhiteSpace(fileEx) Then
                fileEx = file.Extension.ToLower()
            End If

            If Picture Is Nothing Then
                Picture = Me._Picture
            End If
            ' Fails early only when there is neither a Picture nor bitmap data to encode.
            If Picture Is Nothing AndAlso Me._BitmapData Is Nothing Then Return False
            If file Is Nothing Then
                ' With no FileInfo given, the stored file name is used; a blank name makes the
                ' save fail.
                If String.IsNullOrWhiteSpace(Me._FileName) Then Return False
                file = New RenraRia.File.IOFileInfo(Me._FileName)
            End If

            Dim myPicture As Picture = Nothing
            Dim myMPO As JPEG = Nothing
            Dim myBitmap As Bitmap = Nothing
            Dim myDMap As Bitmap = Nothing
            Dim myWidth As Integer
            Dim myHeight As Integer
            Dim mySubSampling As SubSampling

            ' Bitmap data takes priority over the Picture as the pixel source, while Picture is
            ' still read later for metadata, ICC and DPI.
            If Me._BitmapData IsNot Nothing Then
                myWidth = Me._BitmapData.Width
                myHeight = Me._BitmapData.Height
                ' Data deeper than 32 bits per pixel, or in the reversed CMYK format, needs a
                ' pixel format chosen in cmbPixelFormat first; it is converted on a disposable
                ' clone so that _BitmapData keeps its own format.
                If Me._BitmapData.BitsPerPixel > 32 OrElse Me._BitmapData.PixelFormat = ColorProfile.CMS.CMSEnum.LCMSPixelFormat.TYPE_CMYK_8_REV Then
                    If cmbPixelFormat.SelectedIndex = -1 Then
                        RenraRia.MessageBox.Message.Show(Me, _Resources(6), _Resources(7), RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "MsgNewPicture")
                        Return False
                    End If
                    Using bmpDataClone As ColorProfile.CMS.CMSBitmapData = Me._BitmapData.Clone()
                        If bmpDataClone.ConvertToPixelFormat(System.Drawing.Imaging.PixelFormat.Format24bppRgb) = False Then
                            RenraRia.MessageBox.Message.Show(Me, _Resources(8), _Resources(9), RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "MsgNewPicture")
                            Return False
                        End If
                        If (myBitmap Is Nothing) Then
                            myBitmap = bmpDataClone.toBitmap()
                        End If
                    End Using
                Else
                    ' Other formats go through ConvertBitmap; a Nothing result falls through to
                    ' the CMS path below.
                    myBitmap = ConvertBitmap(Me._BitmapData)
                End If
                ' Without a GDI bitmap, scaling is done by the CMS data itself; resampling happens
                ' only when numWidth differs from the source width, and the target height is then
                ' taken from numHeight.
                If myBitmap Is Nothing Then
                    If Scale AndAlso myWidth <> CInt(Me.numWidth.Value) Then
                        Using bmpData2 As ColorProfile.CMS.CMSBitmapData = Me._BitmapData.ScaledClientData(Rectangle.Empty, New Size(CInt(Me.numWidth.Value), CInt(Me.numHeight.Value)))
                            myBitmap = bmpData2.toBitmap
                        End Using
                    Else
                        myBitmap = Me._BitmapData.toBitmap
                    End If
                Else
                    ' The GDI bitmap is resampled bicubically and the pre-scale bitmap is disposed
                    ' right after, because only the new one is kept.
                    If Scale AndAlso myWidth <> CInt(Me.numWidth.Value) Then
                        Dim resample2 As Bitmap = myBitmap
                        myBitmap = Picture.HQScale(myBitmap, New Size(CInt(Me.numWidth.Value), CInt(Me.numHeight.Value)), False, System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic)
                        resample2.Dispose()
                    End If
                End If
            Else
                myWidth = Picture.Width
                myHeight = Picture.Height
                If Scale Then
                    ' For a Picture source, ScaleBitmap or SplitImage supplies myBitmap and
                    ' myDMap, the second view used when building a stereo container.
                    If Not Me.ScaleBitmap(Picture, myBitmap, myDMap, False) Then Return False
                Else
                    If Not Me.SplitImage(Picture, myBitmap, myDMap) Then Return False
                End If
            End If
            If myBitmap Is Nothing Then Return False

            ' The JPEG encoder's supported pixel formats are checked before any encoding, so an
            ' unsupported bitmap only produces an information message.
            If Not JPEG.SupportedPixelFormats().Contains(myBitmap.PixelFormat) Then

                RenraRia.MessageBox.Message.Show(String.Format(_Resources(5), file.FullName), _Resources(1), _
                RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "MsgNewPicture")

                Return False

            End If

            ' The .NET codec offers two entries: 0 is 4:4:4 and 1 is 4:2:0. Other codecs offer
            ' five, and index 4 also maps to 4:4:4. An index with no case leaves mySubSampling at
            ' its default value.
            Select Case JPEG.JPEGCodec
                Case JPEG.eJPEGCodec.DotNet

                    Select Case Me.cmbJPEGSubSampling.SelectedIndex
                        Case 1
                            mySubSampling = SubSampling.Sampling_4_2_0
                        Case 0
                            mySubSampling = SubSampling.Sampling_4_4_4
                    End Select

                Case Else

                    Select Case Me.cmbJPEGSubSampling.SelectedIndex
                        Case 1
                            mySubSampling = SubSampling.Sampling_4_2_2
                        Case 2
                            mySubSampling = SubSampling.Sampling_4_2_0
                        Case 3
                            mySubSampling = SubSampling.Sampling_4_4_0
                        Case 0
                            mySubSampling = SubSampling.Sampling_4_4_4
                        Case 4
                            mySubSampling = SubSampling.Sampling_4_4_4
                    End Select

            End Select

            ' Matching uses the "*.ext" pattern form; any other value, including a plain ".jpg",
            ' saves as an ordinary JPEG with the chosen subsampling.
            Select Case fileEx

                Case "*.mpo"

                    ' Stereo containers get both views and the quality but not the subsampling
                    ' setting; myMPO is taken from the created picture so that the metadata steps
                    ' below act on its JPEG.
                    myPicture = Picture.Create3DPicture(myBitmap, myDMap, Type.MPO, CInt(Me.numJPEGQuality.Value), Nothing, Nothing, Nothing, Picture.StereoViewType.Unknown, 0)
                    myMPO = CType(myPicture.SourceClass(), JPEG)

                Case "*.jps"

                    myPicture = Picture.Create3DPicture(myBitmap, myDMap, Type.JPS, CInt(Me.numJPEGQuality.Value), Nothing, Nothing, Nothing, Picture.StereoViewType.Unknown, 0)
                    myMPO = CType(myPicture.SourceClass(), JPEG)

                Case "*.pns"

                    myPicture = Picture.Create3DPicture(myBitmap, myDMap, Type.SSI, CInt(Me.numJPEGQuality.Value), Nothing, Nothing, Nothing, Picture.StereoViewType.Unknown, 0)
                    myMPO = CType(myPicture.SourceClass(), JPEG)

                Case Else

                    myMPO = New JPEG(myBitmap, CInt(Me.numJPEGQuality.Value), mySubSampling, False)
                    myPicture = New Picture(myMPO, Type.JPEG)

            End Select

            With myMPO

                If Me.chkJPEGExif.Checked Then

                    .UseEXIF3UTFTagTypes = Me._UseExifUTF8

                    .ExifImport(Picture.ExifObject)

                    Dim newSize As New Size()

                    ' The crop base size follows the imported Exif orientation, and the quarter
                    ' turns swap the sides: 4000x3000 with Rotate90 gives 3000x4000. Any
                    ' orientation outside these cases leaves the size at 0x0.
                    If Me._CropRectangles.Count > 0 Then

                        With CType(myMPO.ExifObject, Tiff)
                            Select Case .Orientation
                                Case TiffOrientation.Normal
                                    newSize = New Size(myWidth, myHeight)
                                Case TiffOrientation.Rotate270, TiffOrientation.Rotate90
                                    newSize = New Size(myHeight, myWidth)
                                Case TiffOrientation.Rotate180
                                    newSize = New Size(myWidth, myHeight)
                            End Select
                        End With

                        ' Each crop is measured against the size left by the previous one, so the
                        ' order of _CropRectangles matters.
                        For i As Integer = 0 To Me._CropRectangles.Count - 1
                            Picture.CropExifInfo(myMPO.ExifObject, newSize, Me._CropRectangles(i))
                            newSize = Me._CropRectangles(i).Size
                        Next

                    End If

                    ' Exif dimensions are rescaled from the source size, with sides swapped for
                    ' quarter turns, to the output bitmap's size; a Normal orientation is not
                    ' rescaled here.
                    Select Case myMPO.Orientation
                        Case TiffOrientation.Rotate270, TiffOrientation.Rotate90
                            Picture.ScaleExifInfo(myMPO.ExifObject, New Size(myHeight, myWidth), New Size(myBitmap.Width, myBitmap.Height))
                        Case TiffOrientation.Rotate180
                            Picture.ScaleExifInfo(myMPO.ExifObject, New Size(myWidth, myHeight), New Size(myBitmap.Width, myBitmap.Height))
                    End Select

                    ' The saved Exif always declares Normal orientation, whatever the source Exif
                    ' said.
                    .Orientation = TiffOrientation.Normal

                    If Me._NewTags IsNot Nothing Then
                        If Me._NewTags.Length > 0 Then

                            With CType(myMPO.ExifObject, Tiff)

                                ' An Exif IFD is created if missing so that the new tags have a
                                ' place to go.
                                If Not .ExifExists() Then .ExifCreate()

                                With .GetIFDByDef(IFDPos.ExifIFD)

                                    For j As Integer = 0 To Me._NewTags.Length - 1
                                        .TagAdd(Me._NewTags(j))
                                    Next

                                End With

                            End With

                        End If
                    End If

                Else

                    ' Unchecking Exif strips it completely, including any Exif thumbnail.
                    .ExifDelete()

                End If

                If Me.chkJPEGIPTC.Checked Then
                    .IPTCData = Picture.IPTCObject
                Else
                    .IPTCData = Nothing
                End If

                If Me.chkJPEGXMP.Checked Then

                    Dim myXMPdoc As XMP.Document = Nothing
                    Dim Rotated As Boolean = False
                    Dim xmpDataBase As System.Xml.XmlDocument

                    ' XMP region data is rotated only for a source that is not in Normal
                    ' orientation and that has an XMP document; Rotated records whether the XMP
                    ' was changed.
                    If Picture.Orientation() > TiffOrientation.Normal Then

                        myXMPdoc = Picture.XMPDocument

                        If myXMPdoc IsNot Nothing Then

                            xmpDataBase = myXMPdoc.DataBase()

                            Select Case Picture.Orientation()

                                Case TiffOrientation.Rotate270, TiffOrientation.Rotate90
                                    Rotated = Picture.RotateXMPInfo(xmpDataBase, Picture.Orientation())
                                Case TiffOrientation.Rotate180
                                    Rotated = Picture.RotateXMPInfo(xmpDataBase, Picture.Orientation())

                            End Select

                        End If

                    End If

                    ' For crops, every rectangle is passed the same unrotated source size; any
                    ' crop that changes the XMP also sets Rotated.
                    If Me._CropRectangles.Count > 0 Then

                        If myXMPdoc Is Nothing Then
                            myXMPdoc = Picture.XMPDocument()
                        End If

                        If myXMPdoc IsNot Nothing Then
                            xmpDataBase = myXMPdoc.DataBase()
                            Dim newSize As New Size(myWidth, myHeight)

                            For i As Integer = 0 To Me._CropRectangles.Count - 1
                                Rotated = Rotated Or Picture.CropXMPInfo(xmpDataBase, newSize, Me._CropRectangles(i))
                            Next
                        End If

                    End If

                    ' A changed XMP database is serialised again through BuildXMP; otherwise the
                    ' source's XMP bytes are copied as they are.
                    If Rotated Then

                        .XMPData = New Binary(myXMPdoc.BuildXMP(XMP.Optimize.Default, _Resources(10)), Nothing, "", BinaryCharSet.Default, -1)

                    Else

                        .XMPData = Picture.XMPDataEx

                    End If

                Else

                    .XMPData = Nothing

                End If

                ' Kept outside the ICC block so that the stereo thumbnail below can be
                ' colour-managed with the same profile.
                Dim iccBinary As Binary = Nothing

                If Picture IsNot Nothing Then
                    If Picture.HasICC AndAlso Me.chkICCCopy.Checked Then

                        iccBinary = Picture.ICCObject
                        myPicture.ICCObject = iccBinary

                    End If
                End If

                ' EXIF
                If Me.chkJPEGEXIFThumbnail.Checked Then

                    ' Stereo pictures get a hand-made Exif thumbnail, either through MakeExifThumb
                    ' on a clone or fitted to 160x160. It is stored in a second Exif page at
                    ' quality 75 with 4:2:2, and only when the picture has no Exif yet.
                    If myPicture.Is3D Then

                        Dim myThumb As Image

                        If JPEG.FullExifCompatible Then
                            myThumb = CType(myBitmap.Clone(), Image)
                            JPEG.MakeExifThumb(myThumb)
                        Else
                            myThumb = Picture.FastResize(myBitmap, New Size(160, 160))
                        End If

                        If iccBinary IsNot Nothing Then
                            ColorProfile.CMS.ApplyICCProfile(myThumb, iccBinary, ColorProfile.CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or ColorProfile.CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                        End If

                        If Not .HasExif Then

                            .ExifCreate()

                            With CType(.ExifObject, Tiff)

                                .Page(0).PageAdd(Nothing)

                                With .Page(1)

                                    .ThumbNail = New JPEG(myThumb, 75, SubSampling.Sampling_4_2_2, True).Data

                                End With

                            End With

                        End If

                    Else

                        ' Single images let the JPEG object build its Exif thumbnail, which it
                        ' always does under this mode.
                        .ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)

                    End If

                Else

                    ' With the Exif thumbnail unchecked, a two-page Exif block has PageDelete
                    ' called on its first page; a single page is left as it is.
                    If .HasExif Then

                        With CType(.ExifObject, Tiff)

                            If .Pages = 2 Then
                                .Page(0).PageDelete()
                            End If

                        End With
                    End If

                End If

                ' JFIF
                If Me.chkJPEGThumbnail.Checked Then
                    .ThumbnailCreate(ThumbType.JPEG, JPEG.ThumbCreate.Allways)
                End If

                ' Both MPO thumbnail options may be set together; the VGA checkbox passes False
                ' and the Full HD checkbox passes True.
                If Me.chkJPEGMPOVGAThumbnail.Checked Then
                    myMPO.MPOCreateThumbnail(False)
                End If

                If Me.chkJPEGMPOFullHDThumb.Checked Then
                    myMPO.MPOCreateThumbnail(True)
                End If

                If Picture IsNot Nothing Then
                    myPicture.DPI = Picture.DPI
                End If

                ' The result of Save becomes the return value, and Finally disposes the new
                ' picture even when Save throws.
                Try
                    SaveJPEG = myPicture.Save(file)
                Finally
                    myPicture.Dispose()
                End Try

            End With

        End Function

#End Region

    End Class

