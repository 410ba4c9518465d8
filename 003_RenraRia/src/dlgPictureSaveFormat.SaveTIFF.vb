Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports RenraRia.Picture.ColorProfile.CMS
Imports RenraRia.ErrorContainer
Imports RenraRia.File
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Picture

Partial Public Class dlgPictureSaveFormat
  Inherits System.Windows.Forms.Form
  Implements ILocalizationResource

  ''' <summary>
  ''' Encodes the dialog's image as TIFF and writes it to TargetFile. It returns False when no
  ''' source or target exists, scaling fails, the pixel format is unsupported or JPEG encoding
  ''' throws; otherwise it returns what Picture.Save reports. Pixels come from _BitmapData when that
  ''' is set, otherwise from SourcePicture (defaulting to _Picture), while metadata always comes
  ''' from SourcePicture. The encoded bytes land in mThumb: a complete TIFF for compression indexes
  ''' 0, 1 and 4, or JPEG data for 2 and 3, which mExport flags.
  ''' </summary>
  Public Function SaveTIFF(Optional ByVal SourcePicture As Picture = Nothing,
                           Optional ByVal TargetFile As RenraRia.File.FileInfo = Nothing, Optional ByVal Scale As Boolean = True) As Boolean

    If (SourcePicture Is Nothing) Then
      SourcePicture = _Picture
    End If

    If (SourcePicture Is Nothing) AndAlso (_BitmapData Is Nothing) Then Return False
    If (TargetFile Is Nothing) Then
      If String.IsNullOrWhiteSpace(_FileName) Then Return False
      ' Without an explicit target, _FileName must be non-blank; e.g. "out.tif" becomes an
      ' IOFileInfo.
      TargetFile = New IOFileInfo(_FileName)
    End If

    '#########################################################
    Dim mOrgWidth As Int32
    Dim mOrgHeight As Int32
    Dim mSourceBMP As IntPtr
    Dim mSize As System.Drawing.Size
    Dim mWidth As Int32
    Dim mHeight As Int32
    Dim mBmp As System.Drawing.Bitmap = Nothing
    Dim mBmpRes As System.Drawing.Bitmap = Nothing
    Dim mExport As Boolean
    Dim mThumb As Binary
    Dim TIFER As Tiff
    Dim mDone As Boolean
    Dim mPict As Picture

    ' mThumb stays Nothing if the compression index is outside 0 to 4.
    mThumb = Nothing
    mExport = False

    If (_BitmapData IsNot Nothing) Then
      Dim mSource As BitmapSource

      ' 300 DPI is used when no _Picture supplies a resolution.
      Dim mDPI As Double = 300
      If (_Picture IsNot Nothing) Then mDPI = _Picture.DPI.CalcDPIX()

      mOrgWidth = _BitmapData.Width
      mOrgHeight = _BitmapData.Height

      ' Scaling happens only when requested and the width differs; a change in height alone does
      ' not trigger it.
      If (Scale) AndAlso (mOrgWidth <> CInt(numWidth.Value)) Then
        Using mData = _BitmapData.ScaledClientDataEx(System.Drawing.Rectangle.Empty, New System.Drawing.Size(CInt(numWidth.Value), CInt(numHeight.Value)), CMSBitmapData.ScaleType.Bicubic)

          mWidth = mData.Width
          mHeight = mData.Height

          ' ConvertBitmap may yield a GDI+ Bitmap, which the shared GDI+ block further down
          ' handles. When it returns Nothing, the data becomes a WPF BitmapSource instead, after
          ' conversion to a WPF-compatible pixel format if needed.
          mBmp = ConvertBitmap(mData)
          If mBmp Is Nothing Then
            If (CMSBitmapData.CanMediaPixelFormat(mData.PixelFormat) = False) Then
              If (mData.ConvertToPixelFormat(CMSBitmapData.GetCompatibleFormat4MediaPixelFormat(mData.PixelFormat)) = False) Then
                Return False
              End If
            End If

            Dim mPxF As PixelFormat = CMSBitmapData.GetMediaPixelFormat(mData.PixelFormat)
            mSource = BitmapSource.Create(mData.Width, mData.Height, mDPI, mDPI, mPxF, Nothing,
                                          mData.PixelArray, mData.Stride)
          End If
        End Using
      Else
        mWidth = _BitmapData.Width
        mHeight = _BitmapData.Height

        mBmp = ConvertBitmap(_BitmapData)
        If mBmp Is Nothing Then
          If (CMSBitmapData.CanMediaPixelFormat(_BitmapData.PixelFormat) = False) Then
            ' Here the conversion is requested on _BitmapData itself rather than on a scaled copy.
            If (_BitmapData.ConvertToPixelFormat(CMSBitmapData.GetCompatibleFormat4MediaPixelFormat(_BitmapData.PixelFormat)) = False) Then
              Return False
            End If
          End If

          Dim mPxF As PixelFormat = CMSBitmapData.GetMediaPixelFormat(_BitmapData.PixelFormat)
          mSource = BitmapSource.Create(_BitmapData.Width, _BitmapData.Height, mDPI, mDPI, mPxF, Nothing,
                                        _BitmapData.PixelArray, _BitmapData.Stride)
        End If
      End If

      ' Only the BitmapSource route is encoded here; a Bitmap from ConvertBitmap skips this block
      ' and goes through the GDI+ block below.
      If mBmp Is Nothing Then
        Select Case cmbTIFFCompression.SelectedIndex
          Case 0, 1, 4
            ' Indexes 0 (none), 1 (LZW) and 4 (RLE) map to native TIFF encoder options, and the
            ' whole encoded file goes into mThumb.
            Dim mWVSrc As New TiffBitmapEncoder
            mWVSrc.Frames.Add(BitmapFrame.Create(mSource))

            Select Case cmbTIFFCompression.SelectedIndex
              Case 0
                mWVSrc.Compression = TiffCompressOption.None

              Case 1
                mWVSrc.Compression = TiffCompressOption.Lzw

              Case 4
                mWVSrc.Compression = TiffCompressOption.Rle
            End Select

            Using mS As New MemoryStream
              mWVSrc.Save(mS)
              mThumb = New Binary(mS.ToArray, Nothing, String.Empty, BinaryCharSet.Default, -1)
            End Using

          ' Index 2 JPEG-compresses with 4:4:4 chroma and index 3 with 4:2:0, both at
          ' numTIFFQuality; mExport records that mThumb holds JPEG rather than TIFF.
          Case 2
            Dim mJpg As New JPEG(mSource, CInt(numTIFFQuality.Value), SubSampling.Sampling_4_4_4, False)

            mThumb = mJpg.Data()
            mExport = True

          Case 3
            Dim mJpg As New JPEG(mSource, CInt(numTIFFQuality.Value), SubSampling.Sampling_4_2_0, False)

            mThumb = mJpg.Data()
            mExport = True

          Case Else

        End Select
      End If
    Else
      ' Pictures that can provide a WPF BitmapSource are scaled into mSource, or split when Scale
      ' is False. All others fall back to a GDI+ Bitmap in mBmp.
      If (SourcePicture.CanBitmapSource) Then
        Dim mSource As BitmapSource = Nothing
        Dim mThumbSource As BitmapSource = Nothing

        If (Scale) Then
          If (ScaleBitmap(SourcePicture, mSource, mThumbSource, Me.chkTIFFTransparency.Checked) = False) Then Return False
        Else
          If (SplitImage(SourcePicture, mSource, mThumbSource) = False) Then Return False
        End If

        If mSource Is Nothing Then Return False

        mWidth = mSource.PixelWidth
        mHeight = mSource.PixelHeight

        ' The WPF format is translated to a GDI+ format so that the single list
        ' Tiff.SupportedPixelFormats gates both routes.
        If Tiff.SupportedPixelFormats.Contains(translateMediaPixelFormat(mSource.Format)) = False Then
          RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), "TIFF"), "Unsupported Picture", eIcon.Information, eButton.Ok, eButton.None, String.Empty)
          Return False
        End If

        Select Case cmbTIFFCompression.SelectedIndex
          Case 0, 1, 4
            Dim mWVSrc As New TiffBitmapEncoder
            mWVSrc.Frames.Add(BitmapFrame.Create(mSource))

            Select Case cmbTIFFCompression.SelectedIndex
              Case 0
                mWVSrc.Compression = TiffCompressOption.None

              Case 1
                mWVSrc.Compression = TiffCompressOption.Lzw

              Case 4
                mWVSrc.Compression = TiffCompressOption.Rle
            End Select

            Using mS As New MemoryStream
              mWVSrc.Save(mS)
              mThumb = New Binary(mS.ToArray, Nothing, String.Empty, BinaryCharSet.Default, -1)
            End Using

          Case 2
            ' Encoder exceptions are shown to the user and turned into a False result.
            Try
              Dim mJpg As New JPEG(mSource, CInt(numTIFFQuality.Value), SubSampling.Sampling_4_4_4, False)

              mThumb = mJpg.Data()
              mExport = True
            Catch ex As Exception
              RenraRia.MessageBox.Message.Show(ex.Message, String.Empty, eIcon.Exclamation, eButton.Ok, eButton.None, String.Empty)
              Return False
            End Try

          Case 3
            Try
              Dim mJpg As New JPEG(mSource, CInt(numTIFFQuality.Value), SubSampling.Sampling_4_2_0, False)

              mThumb = mJpg.Data()
              mExport = True
            Catch ex As Exception
              RenraRia.MessageBox.Message.Show(ex.Message, String.Empty, eIcon.Exclamation, eButton.Ok, eButton.None, String.Empty)
              Return False
            End Try

          Case Else

        End Select
      Else
        ' The original size is recorded before scaling so the Exif crop and scale steps below can
        ' start from it.
        mOrgWidth = SourcePicture.Width
        mOrgHeight = SourcePicture.Height

        If (Scale) Then
          If (ScaleBitmap(SourcePicture, mBmp, mBmpRes, Me.chkTIFFTransparency.Checked) = False) Then Return False
        Else
          If (SplitImage(SourcePicture, mBmp, mBmpRes) = False) Then Return False
        End If

        If mBmp Is Nothing Then Return False
      End If
    End If

    ' Shared GDI+ route for bitmaps from ConvertBitmap or from the picture fallback.
    If (mBmp IsNot Nothing) Then
      mWidth = mBmp.Width
      mHeight = mBmp.Height

      If Tiff.SupportedPixelFormats.Contains(mBmp.PixelFormat) = False Then
        RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), "TIFF"), "Unsupported Picture", eIcon.Information, eButton.Ok, eButton.None, String.Empty)
        Return False
      End If

      Select Case cmbTIFFCompression.SelectedIndex
        Case 0, 1, 4
          Dim mSource As BitmapSource
          ' CMYK pixels are copied under LockBits into a WriteableBitmap in WPF Cmyk32 instead of
          ' taking the HBITMAP route. Math.Abs gives the byte count for bottom-up bitmaps too, and
          ' UnlockBits runs only if LockBits succeeded.
          If (mBmp.PixelFormat = CType(&H200F, System.Drawing.Imaging.PixelFormat)) Then ' GDI+ 32-bit CMYK (PixelFormat32bppCMYK)
            mSource = New WriteableBitmap(mBmp.Width, mBmp.Height, mBmp.HorizontalResolution, mBmp.VerticalResolution, PixelFormats.Cmyk32, Nothing)

            Dim rect = New System.Drawing.Rectangle(System.Drawing.Point.Empty, mBmp.Size)
            Dim data As System.Drawing.Imaging.BitmapData = Nothing
            Try
              data = mBmp.LockBits(rect, System.Drawing.Imaging.ImageLockMode.ReadWrite, mBmp.PixelFormat)
              Dim stride = Math.Abs(data.Stride)
              Dim ptr = data.Scan0
              Dim sourceRect = New System.Windows.Int32Rect(0, 0, mBmp.Width, mBmp.Height)

              With DirectCast(mSource, WriteableBitmap)
                Try
                  .Lock()
                  .WritePixels(sourceRect, data.Scan0, stride * data.Height, data.Stride)
                  .AddDirtyRect(sourceRect)
                Finally
                  .Unlock()
                End Try
              End With
            Catch ex As Exception
              RenraRia.MessageBox.Message.Show(ex.Message, String.Empty, eIcon.Exclamation, eButton.Ok, eButton.None, String.Empty)
              Return False
            Finally
              If (data IsNot Nothing) Then mBmp.UnlockBits(data)
            End Try
          Else
            ' GetHbitmap creates a GDI object that the Finally below deletes with
            ' GDI.DeleteObject. On the CMYK route mSourceBMP stays IntPtr.Zero, so nothing is
            ' deleted there.
            mSourceBMP = mBmp.GetHbitmap()
            mSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(mSourceBMP, IntPtr.Zero, New System.Windows.Int32Rect(0, 0, mBmp.Width, mBmp.Height), BitmapSizeOptions.FromEmptyOptions)
          End If

          Try
            ' Re-expresses the source in the WPF format matching the GDI+ original. 24- and 32-bit
            ' RGB both become Bgr24, 32-bit ARGB and PARGB are kept as read, and any unlisted
            ' format becomes Bgr24.
            Select Case mBmp.PixelFormat

              Case System.Drawing.Imaging.PixelFormat.Format24bppRgb, System.Drawing.Imaging.PixelFormat.Format32bppRgb
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Bgr24, Nothing, 0)

              Case System.Drawing.Imaging.PixelFormat.Format16bppRgb555
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Bgr555, Nothing, 0)

              Case System.Drawing.Imaging.PixelFormat.Format16bppRgb565
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Bgr565, Nothing, 0)

              Case System.Drawing.Imaging.PixelFormat.Format1bppIndexed

                ' Indexed formats rebuild a palette of the same size from the GDI+ entries;
                ' Color.FromRgb drops each entry's alpha.
                Dim colors(mBmp.Palette.Entries.Count() - 1) As Color
                With mBmp.Palette
                  For i As Integer = 0 To colors.GetUpperBound(0)

                    With .Entries(i)
                      colors(i) = Color.FromRgb(.R, .G, .B)
                    End With
                  Next
                End With

                Dim myBWPalette As New BitmapPalette(colors)
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Indexed1, myBWPalette, 0)

              Case System.Drawing.Imaging.PixelFormat.Format4bppIndexed

                Dim colors(mBmp.Palette.Entries.Count() - 1) As Color
                With mBmp.Palette
                  For i As Integer = 0 To colors.GetUpperBound(0)

                    With .Entries(i)
                      colors(i) = Color.FromRgb(.R, .G, .B)
                    End With
                  Next
                End With

                Dim my16ColorPalette As New BitmapPalette(colors)
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Indexed4, my16ColorPalette, 0)

              Case System.Drawing.Imaging.PixelFormat.Format8bppIndexed

                Dim colors(mBmp.Palette.Entries.Count() - 1) As Color
                With mBmp.Palette
                  For i As Integer = 0 To colors.GetUpperBound(0)

                    With .Entries(i)
                      colors(i) = Color.FromRgb(.R, .G, .B)
                    End With
                  Next
                End With

                Dim my256ColorsPalette As New BitmapPalette(colors)
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Indexed8, my256ColorsPalette, 0)

              Case (System.Drawing.Imaging.PixelFormat.Format48bppRgb)
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Rgb48, Nothing, 0)

              Case (System.Drawing.Imaging.PixelFormat.Format64bppArgb)
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Rgba64, Nothing, 0)

              Case (System.Drawing.Imaging.PixelFormat.Format64bppPArgb)
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Prgba64, Nothing, 0)

              Case (CType(&H200F, System.Drawing.Imaging.PixelFormat)) ' GDI+ 32-bit CMYK (PixelFormat32bppCMYK)
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Cmyk32, Nothing, 0)

              Case System.Drawing.Imaging.PixelFormat.Format32bppArgb, System.Drawing.Imaging.PixelFormat.Format32bppPArgb
              Case Else
                mSource = New FormatConvertedBitmap(mSource, PixelFormats.Bgr24, Nothing, 0)
            End Select

            Dim mWVSrc As New TiffBitmapEncoder
            mWVSrc.Frames.Add(BitmapFrame.Create(mSource))

            Select Case cmbTIFFCompression.SelectedIndex
              Case 0
                mWVSrc.Compression = TiffCompressOption.None

              Case 1
                mWVSrc.Compression = TiffCompressOption.Lzw

              Case 4
                mWVSrc.Compression = TiffCompressOption.Rle
            End Select

            Using mS As New MemoryStream
              mWVSrc.Save(mS)
              mThumb = New Binary(mS.ToArray, Nothing, String.Empty, BinaryCharSet.Default, -1)
            End Using
          Finally
            ' Runs whether encoding succeeds or throws, so the HBITMAP is released on every path
            ' through this block.
            If (mSourceBMP <> IntPtr.Zero) Then GDI.DeleteObject(mSourceBMP)
            mSource = Nothing
          End Try

        Case 2
          Try
            ' Same JPEG split as the other routes, here encoding from the GDI+ bitmap.
            Dim mJpg As New JPEG(mBmp, CInt(numTIFFQuality.Value), SubSampling.Sampling_4_4_4, False)

            mThumb = mJpg.Data()
            mExport = True
          Catch ex As Exception
            RenraRia.MessageBox.Message.Show(ex.Message, String.Empty, eIcon.Exclamation, eButton.Ok, eButton.None, String.Empty)
            Return False
          End Try

        Case 3
          Try
            Dim mJpg As New JPEG(mBmp, CInt(numTIFFQuality.Value), SubSampling.Sampling_4_2_0, False)

            mThumb = mJpg.Data()
            mExport = True
          Catch ex As Exception
            RenraRia.MessageBox.Message.Show(ex.Message, String.Empty, eIcon.Exclamation, eButton.Ok, eButton.None, String.Empty)
            Return False
          End Try

        Case Else

      End Select
    End If

    '#########################################################
    If (mExport) Then
      ' JPEG bytes go onto page 0 of an empty Tiff through its ThumbNail member, and tag 254 (TIFF
      ' NewSubfileType) is added to that page. Otherwise the encoder's TIFF bytes are loaded into
      ' a Tiff directly.
      TIFER = New Tiff()
      With TIFER.Page(0)
        .ThumbNail = mThumb
        .TagAdd(254, 0, 0)
      End With
    Else
      TIFER = New Tiff(mThumb, 42, String.Empty, True, Nothing, Nothing, Nothing)
    End If

    '-- Import EXIF Data here
    If (SourcePicture IsNot Nothing) AndAlso (chkTIFFExif.Checked) Then
      TIFER.ExifImport(SourcePicture.ExifObject, 42, String.Empty, True)

      ' For 90 and 270 degree orientations the original size is swapped, e.g. 4000 by 3000 becomes
      ' 3000 by 4000. Crops are applied in the order they were added, and each crop's size becomes
      ' the base for the next, so each rectangle is relative to the previous crop.
      If (_CropRectangles.Count > 0) Then
        Select Case TIFER.Orientation
          Case TiffOrientation.Normal
            mSize = New System.Drawing.Size(mOrgWidth, mOrgHeight)

          Case TiffOrientation.Rotate90
            mSize = New System.Drawing.Size(mOrgHeight, mOrgWidth)

          Case TiffOrientation.Rotate270
            mSize = New System.Drawing.Size(mOrgHeight, mOrgWidth)

          Case TiffOrientation.Rotate180
            mSize = New System.Drawing.Size(mOrgWidth, mOrgHeight)

          Case TiffOrientation.MirrorHorizontal, TiffOrientation.MirrorVertical, TiffOrientation.MirrorHorizontalRotate270, TiffOrientation.MirrorHorizontalRotate90

        End Select

        For i As Integer = 0 To _CropRectangles.Count - 1
          Picture.CropExifInfo(TIFER, mSize, _CropRectangles(i))
          mSize = _CropRectangles(i).Size
        Next
      End If

      ' Exif dimensions are then rescaled from the orientation-adjusted original size to the saved
      ' mWidth by mHeight; only the three rotation cases call ScaleExifInfo.
      Select Case TIFER.Orientation
        Case TiffOrientation.Rotate90
          Picture.ScaleExifInfo(TIFER, New System.Drawing.Size(mOrgHeight, mOrgWidth), New System.Drawing.Size(mWidth, mHeight))

        Case TiffOrientation.Rotate270
          Picture.ScaleExifInfo(TIFER, New System.Drawing.Size(mOrgHeight, mOrgWidth), New System.Drawing.Size(mWidth, mHeight))

        Case TiffOrientation.Rotate180
          Picture.ScaleExifInfo(TIFER, New System.Drawing.Size(mOrgWidth, mOrgHeight), New System.Drawing.Size(mWidth, mHeight))

        Case TiffOrientation.MirrorVertical, TiffOrientation.MirrorHorizontalRotate270, TiffOrientation.MirrorHorizontalRotate90

      End Select

      ' After the crop and scale adjustments, Orientation is written as Normal.
      TIFER.Orientation = TiffOrientation.Normal
      TIFER.Page(0).PageDelete()

      ' Extra tags go into the Exif IFD, and the Exif block is created first when absent.
      If (_NewTags IsNot Nothing) AndAlso (_NewTags.Length > 0) Then
        With TIFER.ExifObject()
          If (.ExifExists() = False) Then .ExifCreate()

          With .GetIFDByDef(IFDPos.ExifIFD)
            For i As Integer = 0 To _NewTags.Length - 1
              .TagAdd(_NewTags(i))
            Next
          End With
        End With
      End If
    End If

    If (SourcePicture IsNot Nothing) AndAlso (chkTIFFIPTC.Checked) Then
      TIFER.IPTCData = SourcePicture.IPTCObject
    End If

    If (SourcePicture IsNot Nothing) AndAlso (chkTIFFXMP.Checked) Then
      Dim mXMP As RenraRia.Picture.XMP.Document = Nothing
      Dim mChanged As Boolean = False
      Dim mXml As System.Xml.XmlDocument

      ' For orientations above 1, the XMP is loaded as an XML document and its values are adjusted
      ' through RotateXMPInfo. Otherwise the source's XMP bytes are copied unchanged.
      If (SourcePicture.Orientation > 1) Then
        mXMP = SourcePicture.XMPDocument
        If (mXMP IsNot Nothing) Then
          mXml = mXMP.DataBase()

          Select Case SourcePicture.Orientation
            Case TiffOrientation.Rotate90
              mChanged = Picture.RotateXMPInfo(mXml, TiffOrientation.Rotate90)

            Case TiffOrientation.Rotate270
              mChanged = Picture.RotateXMPInfo(mXml, TiffOrientation.Rotate270)

            Case TiffOrientation.Rotate180
              mChanged = Picture.RotateXMPInfo(mXml, TiffOrientation.Rotate180)

            Case TiffOrientation.MirrorVertical, TiffOrientation.MirrorHorizontalRotate270, TiffOrientation.MirrorHorizontalRotate90

          End Select
        End If
      Else
        TIFER.XMPData = SourcePicture.XMPDataEx
      End If

      If (_CropRectangles.Count > 0) Then
        If (mXMP Is Nothing) Then mXMP = SourcePicture.XMPDocument

        If (mXMP IsNot Nothing) Then
          mXml = mXMP.DataBase()
          ' Every crop is applied with the same original size. Or, unlike OrElse, calls
          ' CropXMPInfo for each rectangle even after one has reported a change.
          Dim mXMPSize As New System.Drawing.Size(mOrgWidth, mOrgHeight)

          For i As Integer = 0 To _CropRectangles.Count - 1
            mChanged = mChanged Or Picture.CropXMPInfo(mXml, mXMPSize, _CropRectangles(i))
          Next
        End If
      End If

      ' mChanged can only be true when mXMP was loaded. The edits went into the XmlDocument from
      ' mXMP.DataBase(), and BuildXMP on that same document serializes them; with no change, the
      ' source's XMP bytes are copied.
      If (mChanged) Then
        TIFER.XMPData = New Binary(mXMP.BuildXMP(RenraRia.Picture.XMP.Optimize.Default, String.Empty), Nothing, String.Empty, BinaryCharSet.Default, -1)
      Else
        TIFER.XMPData = SourcePicture.XMPDataEx
      End If
    Else
      ' XMP is cleared explicitly when there is no source picture or the option is off.
      TIFER.XMPData = Nothing
    End If

    If (SourcePicture IsNot Nothing) AndAlso (SourcePicture.HasICC) AndAlso (chkICCCopy.Checked) Then
      TIFER.ICCData = SourcePicture.ICCObject
    End If

    If (chkTIFFEXIFThumb.Checked) Then
      ' Exif and RGB thumbnails are each created when their own option is checked, so both may be
      ' present.
      TIFER.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
    End If

    If (chkTIFFTiffThumb.Checked) Then
      TIFER.ThumbnailCreate(ThumbType.RGB, JPEG.ThumbCreate.Allways)
    End If

    ' The Tiff is wrapped in a Picture for saving, with DPI copied from the source. The Picture is
    ' disposed in Finally even if Save throws, and the method returns Save's result.
    mPict = New Picture(TIFER, RenraRia.Picture.Type.TIFF)
    If (SourcePicture IsNot Nothing) Then
      mPict.DPI = SourcePicture.DPI
    End If

    Try
      mDone = mPict.Save(TargetFile)
    Finally
      mPict.Dispose()
    End Try

    Return mDone
  End Function

End Class
