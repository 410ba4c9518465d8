Namespace RenraRia.Picture.ColorProfile
    Partial Public Class CMS

#Region "CMSBitmapData"
        ''' <summary>
        ''' Contains bytes of bitmap for color transformation.
        ''' </summary>
        Partial Public Class CMSBitmapData
            Implements IDisposable, ICloneable

            ''' <summary>
            ''' Pixel rows lie _Stride bytes apart in _PixelArray, and each pixel takes _BitsPerPixel /
            ''' 8 bytes.
            ''' </summary>
            Protected _PixelArray As Byte()
            ''' <summary>
            ''' Size in pixels. The Bitmap and BitmapSource constructors set these before they
            ''' choose a format, so the values remain even when an unsupported format leaves
            ''' _PixelArray empty.
            ''' </summary>
            Protected _Width As Int32
            Protected _Height As Int32
            ''' <summary>
            ''' The early exits for a missing source leave this default in place, together with an
            ''' empty _PixelArray.
            ''' </summary>
            Protected _Pixelformat As CMSEnum.LCMSPixelFormat = CMSEnum.LCMSPixelFormat.BGR_8
            ''' <summary>
            ''' Byte distance between row starts in _PixelArray; it can exceed width times bytes per
            ''' pixel.
            ''' </summary>
            Protected _Stride As Int32
            ''' <summary>
            ''' These constructors use only 8, 16, 24, 32, 48 and 64, so _BitsPerPixel &gt;&gt; 3
            ''' gives whole bytes per pixel.
            ''' </summary>
            Protected _BitsPerPixel As Int32

            ''' <summary> Size and format have already been computed. </summary>
            Protected _Init As Boolean = False
            ''' <summary>
            ''' Decides whether CalcPadding adds trailing bytes; each constructor sets it for its
            ''' format.
            ''' </summary>
            Protected _StrideType As StrideType = StrideType.BMP

#Region "Sync Object"
            Private SyncObject As New Object
#End Region


            ''' <summary>
            ''' A missing bitmap or an Undefined format leaves an empty array and _Init False.
            ''' </summary>
            Sub New(SourceBitmap As Drawing.Bitmap)
                If SourceBitmap Is Nothing OrElse SourceBitmap.PixelFormat = Imaging.PixelFormat.Undefined Then
                    _PixelArray = {}
                    Exit Sub
                End If

                _Width = SourceBitmap.Width
                _Height = SourceBitmap.Height
                Dim bmpdata As Drawing.Imaging.BitmapData = Nothing
                Dim disposetemp As Boolean = False

                ' The whole bitmap serves as the DrawImage source and destination and as the
                ' LockBits area, so redrawn copies keep the same size and pixel positions.
                Dim w As New Drawing.Rectangle(Drawing.Point.Empty, SourceBitmap.Size)

                ' GDI+ keeps 24 and 32 bpp pixels in memory with blue first, which is why those
                ' formats map to BGR_8 and BGRA_8.
                Select Case SourceBitmap.PixelFormat
                    Case Imaging.PixelFormat.Format16bppGrayScale
                        _Pixelformat = CMSEnum.LCMSPixelFormat.GRAY_16
                        _BitsPerPixel = 16
                    Case Imaging.PixelFormat.Format16bppArgb1555
                        ' Redrawn into a 32bpp ARGB copy. SourceCopy writes the source pixels,
                        ' alpha included, instead of blending them over the empty copy.
                        Dim bmpcopy As New Drawing.Bitmap(SourceBitmap.Width, SourceBitmap.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
                        bmpcopy.SetResolution(SourceBitmap.HorizontalResolution, SourceBitmap.VerticalResolution)
                        Using gdest As Drawing.Graphics = Drawing.Graphics.FromImage(bmpcopy)
                            gdest.CompositingMode = Drawing.Drawing2D.CompositingMode.SourceCopy
                            gdest.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
                            gdest.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighQuality
                            gdest.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
                            gdest.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                            gdest.DrawImage(SourceBitmap, w, w, Drawing.GraphicsUnit.Pixel)
                        End Using
                        ' The copy replaces SourceBitmap for the LockBits step and is disposed at
                        ' the end; the caller's bitmap is never disposed here.
                        disposetemp = True
                        SourceBitmap = bmpcopy
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_8
                        _BitsPerPixel = 32
                    Case Imaging.PixelFormat.Format24bppRgb
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGR_8
                        _BitsPerPixel = 24
                    Case Imaging.PixelFormat.Format32bppArgb
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_8
                        _BitsPerPixel = 32
                    ' Premultiplied and no-alpha 32 bpp data are also labelled BGRA_8. LockBits
                    ' below requests the bitmap's own format, so their bytes are copied unchanged.
                    Case Imaging.PixelFormat.Format32bppPArgb
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_8
                        _BitsPerPixel = 32
                    Case Imaging.PixelFormat.Format32bppRgb
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_8
                        _BitsPerPixel = 32
                    Case Imaging.PixelFormat.Format48bppRgb
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGR_16
                        _BitsPerPixel = 48

                        ' The pixels come from saving the bitmap as an uncompressed TIFF into a
                        ' BitmapReadDataStream over this instance. Return skips the stride, buffer
                        ' and LockBits steps below, so this path depends on that stream to fill
                        ' _PixelArray.
                        Try
                            Using dstStream As New BitmapReadDataStream(Me)
                                Using ep As New Imaging.EncoderParameters(1)
                                    ep.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Compression, Fix(Imaging.EncoderValue.CompressionNone))
                                    SourceBitmap.Save(dstStream, Tiff.GetEncoderInfo(), ep)
                                    dstStream.Close()
                                End Using
                            End Using
                            Return
                        Catch
                            Dim bitmap16b48RGBcopy As New Drawing.Bitmap(SourceBitmap.Width, SourceBitmap.Height, Drawing.Imaging.PixelFormat.Format48bppRgb)
                            bitmap16b48RGBcopy.SetResolution(SourceBitmap.HorizontalResolution, SourceBitmap.VerticalResolution)
                            Using gdest As Drawing.Graphics = Drawing.Graphics.FromImage(bitmap16b48RGBcopy)
                                gdest.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighQuality
                                gdest.CompositingMode = Drawing.Drawing2D.CompositingMode.SourceCopy
                                gdest.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
                                gdest.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
                                gdest.DrawImage(SourceBitmap, New Drawing.Rectangle(0, 0, SourceBitmap.Width, SourceBitmap.Height), New Drawing.Rectangle(0, 0, SourceBitmap.Width, SourceBitmap.Height), Drawing.GraphicsUnit.Pixel)
                            End Using
                            Using dstStream As New BitmapReadDataStream(Me)
                                Using ep As New Imaging.EncoderParameters(1)
                                    ep.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Compression, Fix(Imaging.EncoderValue.CompressionNone))
                                    bitmap16b48RGBcopy.Save(dstStream, Tiff.GetEncoderInfo(), ep)
                                    dstStream.Close()
                                End Using
                            End Using
                            bitmap16b48RGBcopy.Dispose()
                            Exit Sub
                        End Try
                    ' Indexed and 16-bit RGB formats are redrawn into a 24bpp copy and treated as
                    ' BGR_8.
                    Case Imaging.PixelFormat.Format16bppRgb565, Imaging.PixelFormat.Format16bppRgb555, Imaging.PixelFormat.Format8bppIndexed, Imaging.PixelFormat.Format1bppIndexed, Imaging.PixelFormat.Format4bppIndexed
                        Dim bmp24bppRGBcopy As New Drawing.Bitmap(SourceBitmap.Width, SourceBitmap.Height, Drawing.Imaging.PixelFormat.Format24bppRgb)
                        bmp24bppRGBcopy.SetResolution(SourceBitmap.HorizontalResolution, SourceBitmap.VerticalResolution)
                        Using gdest As Drawing.Graphics = Drawing.Graphics.FromImage(bmp24bppRGBcopy)
                            gdest.CompositingMode = Drawing.Drawing2D.CompositingMode.SourceCopy
                            gdest.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
                            gdest.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighQuality
                            gdest.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
                            gdest.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                            gdest.DrawImage(SourceBitmap, w, w, Drawing.GraphicsUnit.Pixel)
                        End Using
                        SourceBitmap = bmp24bppRGBcopy
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGR_8
                        _BitsPerPixel = 24
                        disposetemp = True
                    ' 64 bpp data takes the same TIFF path as 48 bpp, but with no fallback.
                    Case Imaging.PixelFormat.Format64bppArgb
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_16
                        _BitsPerPixel = 64
                        Using dstStream As New BitmapReadDataStream(Me)
                            Using ep As New Imaging.EncoderParameters(1)
                                ep.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Compression, Fix(Imaging.EncoderValue.CompressionNone))
                                SourceBitmap.Save(dstStream, Tiff.GetEncoderInfo(), ep)
                                dstStream.Close()
                            End Using
                        End Using
                        Return
                    Case Imaging.PixelFormat.Format64bppPArgb
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_16
                        _BitsPerPixel = 64
                        Using dstStream As New BitmapReadDataStream(Me)
                            Using ep As New Imaging.EncoderParameters(1)
                                ep.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Compression, Fix(Imaging.EncoderValue.CompressionNone))
                                SourceBitmap.Save(dstStream, Tiff.GetEncoderInfo(), ep)
                                dstStream.Close()
                            End Using
                        End Using
                        Return
                    Case CType(8207, Imaging.PixelFormat) ' 32 bpp CMYK
                        _Pixelformat = CMSEnum.LCMSPixelFormat.CMYK_8_REV
                        _BitsPerPixel = 32
                    ' Unknown formats leave _Width and _Height set, _PixelArray empty and _Init
                    ' False.
                    Case Else
                        _PixelArray = {}
                        Exit Sub
                End Select

                _StrideType = StrideType.BMP
                _Stride = CalcStride()
                ' CalcPadding returns 0 for BMP, so the buffer is exactly _Stride times _Height
                ' bytes.
                ReDim Me._PixelArray(_Stride * _Height + CalcPadding(_BitsPerPixel, _StrideType) - 1)
                Dim tmpOffset As Int32 = 0
                Try
                    bmpdata = SourceBitmap.LockBits(w, Imaging.ImageLockMode.ReadWrite, SourceBitmap.PixelFormat)
                    Dim tmpScan0 As IntPtr = bmpdata.Scan0
                    ' GDI+ strides are negative for bottom-up bitmaps, hence the Abs. Copying the
                    ' smaller of the two strides keeps each row copy within both buffers.
                    Dim Stride As Int32 = Math.Min(Math.Abs(bmpdata.Stride), _Stride)
                    For l As Int32 = 0 To _Height - 1
                        System.Runtime.InteropServices.Marshal.Copy(tmpScan0, _PixelArray, tmpOffset, Stride)
                        ' Adding the signed stride moves to the next source row whatever its sign,
                        ' while the target advances by _Stride.
                        tmpScan0 += bmpdata.Stride
                        tmpOffset += _Stride
                    Next
                Finally
                    ' Unlocks even when a row copy throws.
                    If Not bmpdata Is Nothing Then SourceBitmap.UnlockBits(bmpdata)
                End Try
                ' Only the temporary copies are disposed.
                If disposetemp = True Then SourceBitmap.Dispose()
                ' Set last, after the buffer is filled.
                _Init = True
            End Sub

            ''' <summary>
            ''' Rgb24 and Rgb48 get the TIFF stride type and every other accepted format gets BMP. A
            ''' missing source or an unknown format gives an empty array.
            ''' </summary>
            Sub New(Source As Windows.Media.Imaging.BitmapSource)
                If Source Is Nothing Then
                    _PixelArray = {}
                    Exit Sub
                End If

                _Width = Source.PixelWidth
                _Height = Source.PixelHeight

                ' Premultiplied Pbgra32 and Prgba64 keep their premultiplied bytes under the same
                ' format as the straight ones.
                Select Case Source.Format
                    Case Windows.Media.PixelFormats.Gray16
                        _Pixelformat = CMSEnum.LCMSPixelFormat.GRAY_16
                        _BitsPerPixel = 16
                        _StrideType = StrideType.BMP
                    Case Windows.Media.PixelFormats.Gray8
                        _Pixelformat = CMSEnum.LCMSPixelFormat.GRAY_8
                        _BitsPerPixel = 8
                        _StrideType = StrideType.BMP
                    Case Windows.Media.PixelFormats.Rgb24
                        _Pixelformat = CMSEnum.LCMSPixelFormat.RGB_8
                        _BitsPerPixel = 24
                        _StrideType = StrideType.TIFF
                    Case Windows.Media.PixelFormats.Bgr24
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGR_8
                        _BitsPerPixel = 24
                        _StrideType = StrideType.BMP
                    Case Windows.Media.PixelFormats.Bgra32
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_8
                        _BitsPerPixel = 32
                        _StrideType = StrideType.BMP
                    Case Windows.Media.PixelFormats.Pbgra32
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_8
                        _BitsPerPixel = 32
                        _StrideType = StrideType.BMP
                    Case Windows.Media.PixelFormats.Bgr32
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_8
                        _BitsPerPixel = 32
                        _StrideType = StrideType.BMP
                    Case Windows.Media.PixelFormats.Rgb48
                        _Pixelformat = CMSEnum.LCMSPixelFormat.RGB_16
                        _BitsPerPixel = 48
                        _StrideType = StrideType.TIFF
                    Case Windows.Media.PixelFormats.Indexed1, Windows.Media.PixelFormats.Indexed4, Windows.Media.PixelFormats.Indexed8, Windows.Media.PixelFormats.Bgr555, Windows.Media.PixelFormats.Bgr565, Windows.Media.PixelFormats.BlackWhite
                        ' Converting to Bgr24 lets these low-depth and indexed formats share the
                        ' BGR_8 path, and CopyPixels below reads from the converted source.
                        Source = New Windows.Media.Imaging.FormatConvertedBitmap(Source, Windows.Media.PixelFormats.Bgr24, Nothing, 0)
                        _Pixelformat = CMSEnum.LCMSPixelFormat.BGR_8
                        _BitsPerPixel = 24
                        _StrideType = StrideType.BMP
                    Case Windows.Media.PixelFormats.Rgba64
                        _Pixelformat = CMSEnum.LCMSPixelFormat.RGBA_16
                        _BitsPerPixel = 64
                        _StrideType = StrideType.BMP
                    Case Windows.Media.PixelFormats.Prgba64
                        _Pixelformat = CMSEnum.LCMSPixelFormat.RGBA_16
                        _BitsPerPixel = 64
                        _StrideType = StrideType.BMP
                    Case Windows.Media.PixelFormats.Cmyk32
                        _Pixelformat = CMSEnum.LCMSPixelFormat.CMYK_8_REV
                        _BitsPerPixel = 32
                        _StrideType = StrideType.BMP
                    Case Else
                        _PixelArray = {}
                        Exit Sub
                End Select

                _Stride = CalcStride()
                ' For the TIFF stride type, CalcPadding appends (BMP stride - TIFF stride) *
                ' _Height bytes. Strides of 12 and 9 with height 2 add 6 bytes.
                ReDim Me._PixelArray(_Stride * _Height + CalcPadding(_BitsPerPixel, _StrideType) - 1)
                ' CopyPixels writes every row at _Stride spacing from offset 0, and the buffer
                ' sized above holds at least _Stride * _Height bytes.
                Source.CopyPixels(_PixelArray, _Stride, 0)
                _Init = True
            End Sub

            ''' <summary>
            ''' Makes a blank image of the given size and format. The format fixes the bits per
            ''' pixel and the stride type, and any format not listed throws before a buffer is made.
            ''' </summary>
            Sub New(Width As Int32, Height As Int32, Stride As Int32, PixelFormat As CMSEnum.LCMSPixelFormat)
                _Width = Width
                _Height = Height
                _Pixelformat = PixelFormat

                Select Case PixelFormat
                    Case CMSEnum.LCMSPixelFormat.BGR_8
                        _BitsPerPixel = 24
                        _StrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.BGR_16
                        _BitsPerPixel = 48
                        _StrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.BGRA_8
                        _BitsPerPixel = 32
                        _StrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.BGRA_16
                        _BitsPerPixel = 64
                        _StrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.RGB_8
                        _BitsPerPixel = 24
                        _StrideType = StrideType.TIFF
                    Case CMSEnum.LCMSPixelFormat.RGB_16
                        _BitsPerPixel = 48
                        _StrideType = StrideType.TIFF
                    Case CMSEnum.LCMSPixelFormat.RGBA_8
                        _BitsPerPixel = 32
                        _StrideType = StrideType.TIFF
                    Case CMSEnum.LCMSPixelFormat.RGBA_16
                        _BitsPerPixel = 64
                        _StrideType = StrideType.TIFF
                    Case CMSEnum.LCMSPixelFormat.CMYK_8_REV
                        _BitsPerPixel = 32
                        _StrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.CMYK_8
                        _BitsPerPixel = 32
                        _StrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.CMYK_16_REV
                        _BitsPerPixel = 64
                        _StrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.GRAY_8
                        _BitsPerPixel = 8
                        _StrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.GRAY_16
                        _BitsPerPixel = 16
                        _StrideType = StrideType.BMP
                    Case Else
                        Throw New NotSupportedException("")
                End Select

                ' A negative Stride, such as the -1 that the scaling methods pass, asks for the
                ' computed stride. Any other value is taken as given and sizes the buffer.
                If Stride < 0 Then
                    _Stride = CalcStride()
                Else
                    _Stride = Stride
                End If

                ' A new array is zero-filled, so the image starts as all zero bytes.
                ReDim _PixelArray(_Stride * _Height + CalcPadding(_BitsPerPixel, _StrideType) - 1)
                _Init = True
            End Sub

            ''' <summary>
            ''' This reads _Height, so each constructor sets it before calling here.
            ''' </summary>
            Private Function CalcPadding(BitsPerPixel As Int32, TargetType As StrideType) As Int32
                If TargetType = StrideType.BMP Then Return 0
                ' The per-row difference between the BMP layout and the target layout, times the
                ' number of rows.
                Return (CalcStride(BitsPerPixel, StrideType.BMP) - CalcStride(BitsPerPixel, TargetType)) * _Height
            End Function

            ''' <summary>
            ''' Returns a Stream which you can use to write directly into the Bitmap.
            ''' </summary>
            Public Function WriteStream() As BitmapWriteDataStream
                ' Each call builds a new stream, and with it a new TIFF header, over this bitmap.
                ' The stream gives out the pixels as TIFF file bytes and rejects writes.
                Return New BitmapWriteDataStream(Me)
            End Function
        End Class
#End Region

    End Class

End Namespace
