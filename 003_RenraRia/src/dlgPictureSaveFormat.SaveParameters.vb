Imports System.IO
Imports RenraRia.Localization
Imports RenraRia.Picture.JPEG
Imports RenraRia.Picture
Imports RenraRia.Picture.Tiff

Partial Public Class dlgPictureSaveFormat
   Inherits Form

   Implements ILocalizationResource

   ''' <summary>
   ''' Builds a new parameter object from whichever tab of tbcParameter is selected, so the active
   ''' tab decides the concrete type returned, and a tab not listed here yields Nothing. Reading the
   ''' property can change state: the JPEG, PNG and JPEG XR branches copy the file name's extension
   ''' into _NewExtension when that field is empty, so later reads and other members see the stored
   ''' value. Every object returned passes through ApplyCommonParameters first.
   ''' </summary>
   Public ReadOnly Property SaveParameters As ImageConvert.ParamStandard

      Get

         Dim store As ImageConvert.ParamJPEG
         Dim storeTiff As ImageConvert.ParamTIFF
         Dim storePNG As ImageConvert.ParamPNG
         Dim storeWebP As ImageConvert.ParamWebP
         Dim storeJXR As ImageConvert.ParamJPEGXR
         Dim storeBMP As ImageConvert.ParamBMP
         Dim storePPM As ImageConvert.ParamPPM
         Dim storePCX As ImageConvert.ParamPCX

         Dim selectedPage As TabPage = tbcParameter.SelectedTab

         If selectedPage Is tabJPEG Then

            store = New ImageConvert.ParamJPEG

            ' The sub-format combo decides type and extension only when neither a target extension
            ' nor a file name is known; otherwise the extension decides the type.
            If String.IsNullOrEmpty(_NewExtension) AndAlso String.IsNullOrEmpty(_FileName) Then

               ' Index -1 (nothing selected) and index 0 both fall back to plain JPEG with ".jpg".
               Select Case cmbJPEGSubFormat.SelectedIndex
                  Case -1, 0
                     store.ImageType = RenraRia.Picture.Type.JPEG
                     store.Extension = ".jpg"
                  Case 1
                     store.ImageType = RenraRia.Picture.Type.MPO
                     store.Extension = ".mpo"
                  Case 2
                     store.ImageType = RenraRia.Picture.Type.JPS
                     store.Extension = ".jps"
                  Case 3
                     store.ImageType = RenraRia.Picture.Type.SSI
                     store.Extension = ".ssi"
               End Select

            Else

               ' The extension comes from the file name, e.g. "photo.mpo" gives ".mpo", which
               ' becomes both the stored extension and the selector below. An extension matching
               ' none of the four cases still sets Extension but leaves ImageType as the new
               ' object had it.
               If String.IsNullOrEmpty(_NewExtension) Then _NewExtension = Path.GetExtension(_FileName)
               store.Extension = _NewExtension
               Select Case _NewExtension

                  Case ".jpg"
                     store.ImageType = RenraRia.Picture.Type.JPEG
                  Case ".mpo"
                     store.ImageType = RenraRia.Picture.Type.MPO
                  Case ".jps"
                     store.ImageType = RenraRia.Picture.Type.JPS
                  Case ".ssi"
                     store.ImageType = RenraRia.Picture.Type.SSI

               End Select

            End If

            store.Quality = numJPEGQuality.Value

            ' Index -1, 0 and 4 all give 4:4:4, so index 4 cannot be told apart from index 0 in
            ' the result.
            Select Case cmbJPEGSubSampling.SelectedIndex
               Case -1, 0
                  store.SubSampling = RenraRia.Picture.SubSampling.Sampling_4_4_4
               Case 1
                  store.SubSampling = RenraRia.Picture.SubSampling.Sampling_4_2_2
               Case 2
                  store.SubSampling = RenraRia.Picture.SubSampling.Sampling_4_2_0
               Case 3
                  store.SubSampling = RenraRia.Picture.SubSampling.Sampling_4_4_0
               Case 4
                  store.SubSampling = RenraRia.Picture.SubSampling.Sampling_4_4_4
            End Select
            store.UseExif = chkJPEGExif.Checked
            store.UseIPTCIIM = chkJPEGIPTC.Checked
            store.UseXMP = chkJPEGXMP.Checked
            store.UseExifThumbnail = chkJPEGEXIFThumbnail.Checked
            store.UseJPEGThumbnail = chkJPEGThumbnail.Checked
            store.UseMPOThumbnailVGA = chkJPEGMPOVGAThumbnail.Checked
            store.UseMPOThumbnailHD = chkJPEGMPOFullHDThumb.Checked
            ' Applies the scaling and ICC-copy settings that every branch shares.
            ApplyCommonParameters(store)

            Return store

         ElseIf selectedPage Is tabTiff Then

            storeTiff = New ImageConvert.ParamTIFF

            ' TIFF has no sub-format choice: type and ".tif" are fixed whatever _NewExtension or
            ' _FileName hold.
            storeTiff.ImageType = RenraRia.Picture.Type.TIFF
            storeTiff.Extension = ".tif"
            storeTiff.Quality = numTIFFQuality.Value
            ' Combo order is Uncompressed, LZW, JPEG 4:4:4, JPEG 4:2:0, RLE. SaveTIFF reads the
            ' same indexes directly, so reordering the items affects both members.
            Select Case cmbTIFFCompression.SelectedIndex

               Case -1, 0
                  storeTiff.Compression = Compression.UnCompressed

               Case 1
                  storeTiff.Compression = Compression.LZW

               Case 2
                  storeTiff.Compression = Compression.JPEG_444

               Case 3
                  storeTiff.Compression = Compression.JPEG_420

               Case 4
                  storeTiff.Compression = Compression.RLE

            End Select
            storeTiff.UseTransparency = chkTIFFTransparency.Checked
            storeTiff.UseExif = chkTIFFExif.Checked
            storeTiff.UseIPTCIIM = chkTIFFIPTC.Checked
            storeTiff.UseXMP = chkTIFFXMP.Checked
            storeTiff.UseExifThumbnail = chkTIFFEXIFThumb.Checked
            storeTiff.UseTiffThumbnail = chkTIFFTiffThumb.Checked
            ApplyCommonParameters(storeTiff)

            Return storeTiff

         ElseIf selectedPage Is tabPNG Then

            storePNG = New ImageConvert.ParamPNG

            If String.IsNullOrEmpty(_NewExtension) AndAlso String.IsNullOrEmpty(_FileName) Then

               ' Only index 1 selects PNS; -1, 0 and any other index give PNG.
               Select Case cmbPNGSubFormat.SelectedIndex
                  Case 1
                     storePNG.ImageType = RenraRia.Picture.Type.PNS
                     storePNG.Extension = ".pns"
                  Case Else
                     storePNG.ImageType = RenraRia.Picture.Type.PNG
                     storePNG.Extension = ".png"
               End Select

            Else

               If String.IsNullOrEmpty(_NewExtension) Then _NewExtension = Path.GetExtension(_FileName)
               storePNG.Extension = _NewExtension
               ' Any extension other than ".pns", including ".png", yields the PNG type while
               ' Extension keeps the value as given.
               Select Case _NewExtension

                  Case ".pns"
                     storePNG.ImageType = RenraRia.Picture.Type.PNS
                  Case Else
                     storePNG.ImageType = RenraRia.Picture.Type.PNG

               End Select

            End If

            storePNG.UseTransparency = chkPNGTransparency.Checked
            storePNG.UseExif = chkPNGExif.Checked
            storePNG.UseIPTCIIM = chkPNGIPTC.Checked
            storePNG.UseXMP = chkPNGXMP.Checked
            ' Choosing any entry past the first in the Exif or IPTC format combo switches that
            ' metadata to its XMP-embedded form; index -1 counts as off.
            Select Case cmbPNGFormatExif.SelectedIndex
               Case -1, 0
                  storePNG.UseExifXMP = False
               Case Else
                  storePNG.UseExifXMP = True
            End Select
            Select Case cmbPNGFormatIPTC.SelectedIndex
               Case -1, 0
                  storePNG.UseIPTCXMP = False
               Case Else
                  storePNG.UseIPTCXMP = True
            End Select
            ApplyCommonParameters(storePNG)

            Return storePNG

         ElseIf selectedPage Is tabWebP Then

            storeWebP = New ImageConvert.ParamWebP

            storeWebP.ImageType = RenraRia.Picture.Type.WEBP
            storeWebP.Extension = ".webp"
            storeWebP.Quality = numWebPQuality.Value
            ' Index -1 or 0 means lossy at numWebPQuality; any other index means lossless.
            Select Case cmbWebPCompression.SelectedIndex
               Case -1, 0
                  storeWebP.LossLess = False
               Case Else
                  storeWebP.LossLess = True
            End Select
            storeWebP.UseTransparency = chkWebPTransparency.Checked
            storeWebP.UseExif = chkWebPExif.Checked
            storeWebP.UseIPTCIIM = chkWebPIPTC.Checked
            storeWebP.UseXMP = chkWebPXMP.Checked
            storeWebP.UseDPI = chkWebPDPI.Checked
            storeWebP.UseExifThumbnail = chkWebPExifThumbnail.Checked
            ApplyCommonParameters(storeWebP)

            Return storeWebP

         ElseIf selectedPage Is tabJPEGXR Then

            storeJXR = New ImageConvert.ParamJPEGXR
            With storeJXR

               .ImageType = RenraRia.Picture.Type.JPEGXR

               ' JPEG XR has a single image type; the sub-format only picks ".jxr", ".hdp" or
               ' ".wdp". When an extension is already known, it is taken verbatim.
               If String.IsNullOrEmpty(_NewExtension) AndAlso String.IsNullOrEmpty(_FileName) Then

                  Select Case cmbJXRSubFormat.SelectedIndex
                     Case -1, 0
                        .Extension = ".jxr"
                     Case 1
                        .Extension = ".hdp"
                     Case 2
                        .Extension = ".wdp"
                  End Select

               Else

                  If String.IsNullOrEmpty(_NewExtension) Then _NewExtension = Path.GetExtension(_FileName)
                  .Extension = _NewExtension

               End If

               .Quality = numJXRQuality.Value
               ' Quality 100 forces lossless before the compression combo is read. Indexes 1 to 4
               ' only set subsampling and never clear LossLess, so quality 100 with index 2 stays
               ' lossless with 4:2:2 stored. Index -1, 0 or any index past 4 makes the result
               ' lossless at any quality.
               If .Quality = 100 Then .LossLess = True
               Select Case cmbJXRCompression.SelectedIndex
                  Case -1, 0
                     .LossLess = True
                  Case 1
                     .SubSampling = RenraRia.Picture.SubSampling.Sampling_4_4_4
                  Case 2
                     .SubSampling = RenraRia.Picture.SubSampling.Sampling_4_2_2
                  Case 3
                     .SubSampling = RenraRia.Picture.SubSampling.Sampling_4_2_0
                  Case 4
                     .SubSampling = RenraRia.Picture.SubSampling.Sampling_4_4_0
                  Case Else
                     .LossLess = True
               End Select
               .UseTransparency = chkJXRTransparency.Checked
               .UseExif = chkJXRExif.Checked
               .UseIPTCIIM = chkJXRIPTC.Checked
               .UseXMP = chkJXRXMP.Checked
               .UseThumbnail = chkJXRThumbnail.Checked
               ApplyCommonParameters(storeJXR)

            End With

            Return storeJXR

         ElseIf selectedPage Is tabBMP Then

            storeBMP = New ImageConvert.ParamBMP
            With storeBMP
               .Extension = ".bmp"
               .ImageType = RenraRia.Picture.Type.BMP
               .Quality = numBMPQuality.Value
               Select Case cmbBMPSubSampling.SelectedIndex
                  Case -1, 0
                     .SubSampling = RenraRia.Picture.SubSampling.Sampling_4_4_4
                  Case 1
                     .SubSampling = RenraRia.Picture.SubSampling.Sampling_4_2_2
                  Case 2
                     .SubSampling = RenraRia.Picture.SubSampling.Sampling_4_2_0
                  Case 3
                     .SubSampling = RenraRia.Picture.SubSampling.Sampling_4_4_0
               End Select
               ' The comparison yields a Boolean, so compression is on only when index 1 is
               ' selected.
               .Compression = cmbBMPCompression.SelectedIndex = 1
               .UseTransparency = chkBMPTransparency.Checked
               ' Set unconditionally; no control on the tab feeds it.
               .UseTransparencyWarning = True
               ApplyCommonParameters(storeBMP)
            End With

            Return storeBMP

         ElseIf selectedPage Is tabPPM Then

            storePPM = New ImageConvert.ParamPPM
            With storePPM
               .Extension = ".ppm"
               .ImageType = RenraRia.Picture.Type.PPM
               ' PPM takes only the common settings.
               ApplyCommonParameters(storePPM)
            End With

            Return storePPM

         ElseIf selectedPage Is tabPCX Then

            storePCX = New ImageConvert.ParamPCX
            With storePCX
               ' This branch sets Extension to an empty string, unlike the branches above.
               .Extension = ""
               .ImageType = RenraRia.Picture.Type.PCX
               ApplyCommonParameters(storePCX)
               ' The combo index is cast straight to the PCX compression enum, so item order must
               ' match that enum's numeric values; index -1 is cast as well when nothing is
               ' selected.
               .Compression = CType(cmbPCXCompression.SelectedIndex, PCX.PCXHeader.PCXCompression)
               .UseTransparency = chkPCXTransparency.Checked
            End With

            Return storePCX

         Else

            Return Nothing

         End If

      End Get

   End Property

   ''' <summary>
   ''' Sizeable follows whether the scale group box is enabled, not a checkbox.
   ''' </summary>
   Private Sub ApplyCommonParameters(ByVal parameters As ImageConvert.ParamStandard)

      parameters.Sizeable = grpScale.Enabled
      parameters.CopyICCProfile = chkICCCopy.Checked

   End Sub

   ''' <summary>
   ''' Rectangles accumulate in call order, and SaveTIFF applies them to Exif and XMP metadata in
   ''' that same order.
   ''' </summary>
   Public Sub AddCropRectangle(ByVal Rect As Rectangle)

      _CropRectangles.Add(Rect)

   End Sub

   ''' <summary>
   ''' Sets the limits and starting values of the width, height and scale controls from the picture
   ''' size. _InternScale stays true for the whole update and is reset in Finally, even if a control
   ''' setter throws.
   ''' </summary>
   Public Sub FillSize()

      Dim Size As Size

      _InternScale = True

      Try

         ' When both _Picture and _BitmapData are set, the bitmap data's size wins because it is
         ' assigned second.
         If _Picture IsNot Nothing Then Size = New Size(_Picture.Width, _Picture.Height)
         If _BitmapData IsNot Nothing Then Size = New Size(_BitmapData.Width, _BitmapData.Height)

         Dim ScaleValue As Integer = Size.Width

         ' For JPS, SSI and PNS pictures the width is halved with a right shift, e.g. 4000 becomes
         ' 2000, and the halved value bounds the width control.
         If _Picture IsNot Nothing Then
            Select Case _Picture.ImageType
               Case RenraRia.Picture.Type.JPS, RenraRia.Picture.Type.SSI, RenraRia.Picture.Type.PNS
                  ScaleValue >>= 1
            End Select
         End If

         ' Minimum is set to 1 before Maximum and Value, so the NumericUpDown never receives a
         ' Value outside its range, which would throw.
         numWidth.Minimum = 1
         numWidth.Maximum = ScaleValue
         numWidth.Value = ScaleValue
         numHeight.Maximum = Size.Height
         numHeight.Minimum = 1
         ' The aspect ratio picks the driving dimension. For example, 2000 by 1500 gives 1.333, so
         ' width drives and numWidth.Minimum becomes Truncate(2.333) = 2. For 1500 by 3000 the
         ' ratio is 0.5, so height drives and numHeight.Minimum becomes Truncate(3) = 3. In both
         ' cases the trackbar maximum ends equal to the driving control's maximum.
         _Aspect = ScaleValue / Size.Height
         If _Aspect >= 1 Then

            trkScale.Maximum = ScaleValue
            _ScaleType = bScaleType.Width
            numWidth.Minimum = CType(Math.Truncate(_Aspect + 1), Integer)
            trkScale.Maximum = numWidth.Maximum

         Else

            trkScale.Maximum = Size.Height
            _ScaleType = bScaleType.Height
            numHeight.Minimum = CType(Math.Truncate((1 / _Aspect) + 1), Integer)
            trkScale.Maximum = numHeight.Maximum

         End If

         ' The trackbar starts at full size. numHeight.Value is set last, after its Minimum may
         ' have been raised, and stays in range because it equals Maximum.
         trkScale.Value = trkScale.Maximum
         numHeight.Value = Size.Height

      Finally

         _InternScale = False

      End Try

   End Sub

   ''' <summary>
   ''' Sets up the dialog for JPEG-family output by disabling every other format tab except PPM,
   ''' then presetting options from the extension and the picture's metadata.
   ''' </summary>
   Public Sub FillJPEG()

      FillSize()

      tabTiff.Enabled = False
      tabPNG.Enabled = False
      tabJPEGXR.Enabled = False
      tabPCX.Enabled = False
      tabBMP.Enabled = False
      tabWebP.Enabled = False

      Select Case JPEGCodec
#If False Then ' no IJL codec in this version (JPEG.eJPEGCodec)

         Case eJPEGCodec.IJL

            With cmbJPEGSubSampling
               Try
                  .BeginUpdate()
                  With .Items
                     .RemoveAt(4)
                     .RemoveAt(3)
                     .RemoveAt(1)
                  End With
               Finally
                  .EndUpdate()
               End Try
            End With

#End If
      End Select

      ' MPO, JPS and SSI preselect 4:2:2 subsampling (index 1) and retitle and recolour the JPEG
      ' tab. Every other extension preselects 4:4:4.
      Select Case _NewExtension
         Case "*.mpo"
            cmbJPEGSubSampling.SelectedIndex = 1
            tabJPEG.Text = "MPO"
            tabJPEG.TabColor = Color.DarkGoldenrod
            tabJPEG.TabColorSelected = Color.DarkGoldenrod
         Case "*.jps"
            cmbJPEGSubSampling.SelectedIndex = 1
            tabJPEG.Text = "JPS"
            tabJPEG.TabColor = Color.DarkKhaki
            tabJPEG.TabColorSelected = Color.DarkKhaki
         Case "*.ssi"
            cmbJPEGSubSampling.SelectedIndex = 1
            tabJPEG.Text = "SSI"
            tabJPEG.TabColor = Color.DarkKhaki
            tabJPEG.TabColorSelected = Color.DarkKhaki
         Case Else
            cmbJPEGSubSampling.SelectedIndex = 0
      End Select

      ' This is a substring test against the combined list, so either "*.jps" or "*.ssi" disables
      ' both MPO thumbnail options; their checked state is left unchanged.
      If "*.jps;*.ssi".Contains(_NewExtension) Then
         chkJPEGMPOVGAThumbnail.Enabled = False
         chkJPEGMPOFullHDThumb.Enabled = False
      End If
      ' For MPO, the Full HD thumbnail is preselected instead of the VGA one.
      If _NewExtension = "*.mpo" Then
         chkJPEGMPOVGAThumbnail.Checked = False
         chkJPEGMPOFullHDThumb.Checked = True
      End If
      ' Each metadata option is checked when the picture has that block and disabled otherwise,
      ' and a null _Picture counts as having none. Without Exif, the plain JPEG thumbnail is
      ' checked instead of the Exif thumbnail.
      If _Picture IsNot Nothing AndAlso _Picture.HasExif() Then
         chkJPEGExif.Checked = True
         chkJPEGEXIFThumbnail.Checked = True
      Else
         chkJPEGExif.Enabled = False
         chkJPEGThumbnail.Checked = True
      End If
      If _Picture IsNot Nothing AndAlso _Picture.HasIPTC Then
         chkJPEGIPTC.Checked = True
      Else
         chkJPEGIPTC.Enabled = False
      End If
      If _Picture IsNot Nothing AndAlso _Picture.HasXMP Then
         chkJPEGXMP.Checked = True
      Else
         chkJPEGXMP.Enabled = False
      End If

   End Sub

   ''' <summary>
   ''' Sets up the dialog for TIFF output by switching to the TIFF tab and defaulting to
   ''' uncompressed. Quality is disabled because SaveTIFF reads it only for the two JPEG compression
   ''' indexes.
   ''' </summary>
   Public Sub FillTIFF()

      FillSize()

      tabJPEG.Enabled = False
      tabPNG.Enabled = False
      tabJPEGXR.Enabled = False
      tabPCX.Enabled = False
      tabBMP.Enabled = False
      tabWebP.Enabled = False

      tbcParameter.SelectedTab = tabTiff
      cmbTIFFCompression.SelectedIndex = 0
      numTIFFQuality.Enabled = False
      labTIFFQuality.Enabled = False

      ' Transparency is offered only for PCD pictures whose first bitmap has an alpha pixel format
      ' (32- or 64-bit ARGB, straight or premultiplied). Tag mirrors the resulting state alongside
      ' Enabled and Checked.
      If _Picture IsNot Nothing AndAlso
         (_Picture.ImageType = RenraRia.Picture.Type.PCD) Then

         Dim bm As Bitmap = _Picture.Bitmap(0)

         Select Case bm.PixelFormat
            Case Imaging.PixelFormat.Format32bppArgb,
                 Imaging.PixelFormat.Format32bppPArgb,
                 Imaging.PixelFormat.Format64bppArgb,
                 Imaging.PixelFormat.Format64bppPArgb
               chkTIFFTransparency.Enabled = True
               chkTIFFTransparency.Checked = True
               chkTIFFTransparency.Tag = True
            Case Else
               chkTIFFTransparency.Enabled = False
               chkTIFFTransparency.Checked = False
               chkTIFFTransparency.Tag = False
         End Select

      Else

         chkTIFFTransparency.Enabled = False
         chkTIFFTransparency.Checked = False
         chkTIFFTransparency.Tag = False

      End If

      ' Without Exif, the TIFF thumbnail is checked and the Exif thumbnail option disabled.
      If _Picture IsNot Nothing AndAlso _Picture.HasExif() Then
         chkTIFFExif.Checked = True
         chkTIFFEXIFThumb.Checked = True
      Else
         chkTIFFExif.Enabled = False
         chkTIFFTiffThumb.Checked = True
         chkTIFFEXIFThumb.Enabled = False
      End If
      If _Picture IsNot Nothing AndAlso _Picture.HasIPTC Then
         chkTIFFIPTC.Checked = True
      Else
         chkTIFFIPTC.Enabled = False
      End If
      If _Picture IsNot Nothing AndAlso _Picture.HasXMP Then
         chkTIFFXMP.Checked = True
      Else
         chkTIFFXMP.Enabled = False
      End If

   End Sub

End Class
