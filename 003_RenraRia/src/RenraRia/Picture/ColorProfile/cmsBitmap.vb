' Builds and maintains the pixel buffer of a CMSBitmapData and writes a TIFF header for it. ReLoad
' and ReLoadScaled refill the buffer from the parent bitmap: a straight row copy of a
' sub-rectangle, or a WPF scale of it. Both take the parent's pixel format, stride type and bit
' depth. The remembered _ParentArea lets a later call with an empty rectangle reuse the last
' region. TiffStreamHeader reads the finished buffer's size and format to lay out a single-IFD,
' uncompressed, one-row-per-strip TIFF header, and records the file offset at which each pixel row
' belongs.
Imports System.Runtime.InteropServices
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Imports RenraRia.InteropServices.ValteVel
Imports RenraRia.Picture.ColorProfile.CMS.CMSEnum

Namespace RenraRia.Picture.ColorProfile
Partial Public Class CMS

    Partial Public Class CMSBitmapData : Implements IDisposable, ICloneable

        ''' <summary>
        ''' Refills this buffer from _Parent for rc and returns False if there is no live parent or
        ''' no usable area. Format fields are always copied from the parent first, so the stride and
        ''' byte math below uses the parent's layout.
        ''' </summary>
        Public Function ReLoad(ByVal rc As Rectangle) As Boolean
            If _Parent Is Nothing OrElse _Parent.disposedValue Then Return False

            Dim rcParent As New Rectangle(0, 0, _Parent.Width, _Parent.Height)

            ' An empty rc falls back to the last loaded area, then to the whole parent. Only a
            ' parent with zero width or height reaches the final False.
            If rc.IsEmpty Then rc = _ParentArea
            If rc.IsEmpty Then rc = rcParent
            If rc.IsEmpty Then Return False

            _Pixelformat = _Parent._Pixelformat
            _StrideType = _Parent._StrideType
            _BitsPerPixel = _Parent._BitsPerPixel
            _Init = _Parent._Init

            ' When rc has the parent's size, width, height and stride are taken from the parent
            ' and the existing buffer is replaced by a copy of the parent's whole array. rc's X
            ' and Y play no part in this branch.
            If rc.Size = rcParent.Size Then
                _Width = _Parent._Width
                _Height = _Parent._Height
                _Stride = _Parent._Stride
                If _PixelArray IsNot Nothing Then
                    _PixelArray = New Byte(_Parent._PixelArray.GetUpperBound(0)) {}
                    Array.Copy(_Parent._PixelArray, _PixelArray, _Parent._PixelArray.Length)
                End If
            Else
                _Width = rc.Width
                _Height = rc.Height
                ' The crop gets its own stride from CalcStride and a buffer of exactly stride
                ' times height bytes.
                _Stride = CalcStride()
                ReDim _PixelArray(_Stride * rc.Height - 1)

                Dim lCopySize As Integer
                Dim lSrcStartOffset As Integer
                Dim lDestStartOffset As Integer
                Dim lSrcOffset As Integer
                Dim lDestOffset As Integer

                ' The source start is row rc.Y times the parent stride plus rc.X whole pixels. For
                ' a 24-bit parent with stride 3000 and rc (10,5,100,50), it starts at 15000 + 30 =
                ' 15030 and copies 300 bytes per row for 50 rows.
                lSrcStartOffset = _Parent._Stride * rc.Y
                lSrcOffset = rc.X * (_Parent._BitsPerPixel >> 3)
                lCopySize = rc.Width * (_Parent._BitsPerPixel >> 3)
                lSrcOffset += lSrcStartOffset

                lDestStartOffset = 0
                lDestOffset = lDestStartOffset

                ' The source pointer advances by the parent's stride and the destination by this
                ' buffer's stride, so any row padding on either side is skipped.
                For i As Integer = 0 To rc.Height - 1
                    Array.Copy(_Parent._PixelArray, lSrcOffset, _PixelArray, lDestOffset, lCopySize)
                    lSrcOffset += _Parent._Stride
                    lDestOffset += _Stride
                Next i
            End If
            ' Remembers the area so a later ReLoad or ReLoadScaled with an empty rectangle repeats
            ' this region.
            Me._ParentArea = rc
            Return True
        End Function
        ''' <summary>
        ''' Rebuilds this buffer as a resampled copy of the parent region rc. It goes through a WPF
        ''' BitmapSource and TransformedBitmap, and leaves _ParentArea unchanged.
        ''' </summary>
        Public Function ReLoadScaled(ByVal rc As Rectangle, ByVal scaled As Size) As Boolean
            Dim lStride As Integer
            If _Parent Is Nothing OrElse _Parent.disposedValue Then Return False

            Dim rcParent As New Rectangle(0, 0, _Parent.Width, _Parent.Height)

            If rc.IsEmpty Then rc = _ParentArea
            If rc.IsEmpty Then rc = rcParent
            If rc.IsEmpty Then Return False

            ' WPF can only wrap formats that CanMediaPixelFormat accepts. For other formats
            ' ConvertToPixelFormat is called with the compatible format, and a failed conversion
            ' ends the call with False.
            If Not CanMediaPixelFormat(_Parent._Pixelformat) Then
                If Not Me.ConvertToPixelFormat(GetCompatibleFormat4MediaPixelFormat(_Parent._Pixelformat)) Then Return False
            End If

            'Copy local to avoid complaining from VB.Net
            Dim loc_PixelArray() As Byte = _Parent.GetClientDataBytes(rc, lStride)
            ' GetClientDataBytes returns the parent's bytes for rc and sets lStride, which
            ' BitmapSource.Create needs to walk the rows.
            Dim tsBitmap As BitmapSource = BitmapSource.Create(rc.Width, rc.Height, DPI.CalcDPIX(), DPI.CalcDPIY(), GetMediaPixelFormat(_Parent._Pixelformat), Nothing, loc_PixelArray, lStride)
            ' The factor is rc size divided by scaled. A 200x100 region with scaled 100x50 gives a
            ' factor of 2, so the transformed bitmap is 400x200 pixels.
            Dim scale As New ScaleTransform(rc.Width / scaled.Width, rc.Height / scaled.Height)

            Dim tsTransform As New TransformedBitmap(tsBitmap, scale)

            ' Format fields come from the parent, while width and height come from the transformed
            ' bitmap's actual pixel size.
            _Pixelformat = _Parent._Pixelformat
            _StrideType = _Parent._StrideType
            _BitsPerPixel = _Parent._BitsPerPixel
            _Init = _Parent._Init

            _Width = tsTransform.PixelWidth
            _Height = tsTransform.PixelHeight
            _Stride = CalcStride()
            ReDim _PixelArray(_Stride * tsTransform.PixelHeight - 1)

            ' CopyPixels fills the new buffer from its first row using this buffer's own stride,
            ' so the stride from CalcStride must cover PixelWidth times the bytes per pixel.
            tsTransform.CopyPixels(_PixelArray, _Stride, 0)
            Return True
        End Function

        ''' <summary>
        ''' Releases the buffer and, if _Lock is positive, frees every recorded GCHandle. Errors
        ''' from Free are swallowed so the remaining handles are still freed.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _PixelArray = Nothing
                End If
                'Release all GCHandles
                If _Lock > 0 Then
                    For i As Integer = 0 To _GCHandle.Count - 1
                        Dim h As GCHandle = _GCHandle.Item(i)
                        Try
                            If h.IsAllocated Then h.Free()
                        Catch
                        End Try
                    Next i
                    _GCHandle.Clear()
                    _Lock = 0
                End If
                ' The buffer is dropped on both the explicit and the finalizer path, not only when
                ' disposing is True.
                _PixelArray = Nothing
            End If
            ' ReLoad and ReLoadScaled test this flag on the parent and refuse to read from a
            ' disposed parent.
            Me.disposedValue = True
        End Sub
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Set once by Dispose(Boolean) so that repeated calls free nothing twice.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ''' <summary>
        ''' Same deep copy as Clone, returned as Object for ICloneable.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Dim bmp As New CMSBitmapData
            If Me._PixelArray IsNot Nothing Then
                bmp._PixelArray = New Byte(_PixelArray.GetUpperBound(0)) {}
                Array.Copy(Me._PixelArray, bmp._PixelArray, _PixelArray.Length)
            End If
            bmp._Width = Me._Width
            bmp._Height = Me._Height
            bmp._Pixelformat = Me._Pixelformat
            bmp._Stride = Me._Stride
            bmp._BitsPerPixel = Me._BitsPerPixel
            bmp._StrideType = Me._StrideType
            bmp._Init = Me._Init
            Return bmp
        End Function
        ''' <summary>
        ''' Copies the pixel array into a new array of equal length, plus the size and format
        ''' fields. _Parent, _ParentArea, _Lock and the GCHandles are not copied, so the clone
        ''' starts with no parent.
        ''' </summary>
        Public Function Clone() As CMSBitmapData
            Dim bmp As New CMSBitmapData
            If Me._PixelArray IsNot Nothing Then
                bmp._PixelArray = New Byte(_PixelArray.GetUpperBound(0)) {}
                Array.Copy(Me._PixelArray, bmp._PixelArray, _PixelArray.Length)
            End If
            bmp._Width = Me._Width
            bmp._Height = Me._Height
            bmp._Pixelformat = Me._Pixelformat
            bmp._Stride = Me._Stride
            bmp._BitsPerPixel = Me._BitsPerPixel
            bmp._StrideType = Me._StrideType
            bmp._Init = Me._Init
            Return bmp
        End Function

        ''' <summary>
        ''' Paints every pixel with one color: it builds one pixel, repeats it across one row, then
        ''' copies that row to the start of each stride.
        ''' </summary>
        Public Sub FillColor(ByVal def As System.Drawing.Color)
            Dim c, m, y, k As Byte
            ' Supplies the byte position of each channel for the current format, where -1 means
            ' the format lacks that channel.
            Dim bmp = BMPDataFromPixelFormat(_Width, _Height, _Pixelformat)
            Dim bytespp As Integer = BitsPerPixel >> 3
            Dim TempPx(bytespp - 1) As Byte
            ' RGB and alpha bytes are written only when the format has a red channel. CMYK formats
            ' instead get the value from ConvertRGB2CMYK.
            If bmp.RedPos > -1 Then
                TempPx(bmp.RedPos) = def.R
                If bmp.GreenPos > -1 Then TempPx(bmp.GreenPos) = def.G
                If bmp.BluePos > -1 Then TempPx(bmp.BluePos) = def.B
                If bmp.TransparencyPos > -1 Then TempPx(bmp.TransparencyPos) = def.A
            End If
            If bmp.CyanPos > -1 Then
                ConvertRGB2CMYK(def.R, def.G, def.B, c, m, y, k)
                TempPx(bmp.CyanPos) = c
                If bmp.MagentaPos > -1 Then TempPx(bmp.MagentaPos) = m
                If bmp.YellowPos > -1 Then TempPx(bmp.YellowPos) = y
                If bmp.BlackPos > -1 Then TempPx(bmp.BlackPos) = k
            End If
            ' The row template holds width times bytes-per-pixel bytes. For example, width 4 at 24
            ' bits gives 12 bytes.
            Dim buff As Byte() = New Byte(_Width * bytespp - 1) {}
            Dim bytes As Integer
            Dim sPos As Integer = 0
            For ichunk As Integer = 0 To _Width - 1
                Array.Copy(TempPx, 0, buff, sPos, bytespp)
                sPos += bytespp
            Next
            ' Each row starts at a multiple of _Stride. Padding bytes beyond the template length
            ' keep their old values.
            sPos = 0
            bytes = buff.Length
            For ichunk As Integer = 0 To _Height - 1
                Array.Copy(buff, 0, _PixelArray, sPos, bytes)
                sPos += _Stride
            Next
            buff = Nothing
            TempPx = Nothing

        End Sub

        Partial Public Class TiffStreamHeader

            ''' <summary>
            ''' Shared byte writer used for every numeric field written into _Data.
            ''' </summary>
            Protected Shared oConvert As New IConvert()

            ''' <summary>
            ''' Bitmap the header describes. Create may convert it in place to RGB channel order.
            ''' </summary>
            Protected _BitmapData As CMSBitmapData
            Protected _Data() As Byte
            ''' <summary>
            ''' File offset at which each pixel row must be written, one entry per row.
            ''' </summary>
            Public LineOffsets() As Long
            ''' <summary>
            ''' Length of the header, which is also where the first pixel row begins.
            ''' </summary>
            Protected _DataOffset As Integer

            ''' <summary>
            ''' The header is built at once, so the bitmap must already hold its final size and
            ''' format.
            ''' </summary>
            Public Sub New(ByVal bmp As CMSBitmapData)
                _BitmapData = bmp
                Create()
            End Sub

            ''' <summary>
            ''' Lays out, in order: the 8-byte TIFF header, the IFD entry count, the 12-byte
            ''' entries, a 4-byte next-IFD offset, then the out-of-line values (BitsPerSample, strip
            ''' offsets, strip byte counts and two resolutions).
            ''' </summary>
            Private Sub Create()
                Dim PixelFormat() As UInt16
                Dim iefd() As IFDEntry
                Dim IsRGBA As Boolean = False
                Dim ImgDataOfs As UInt32
                Dim LineSize As UInt32
                Dim count As UInt16 = 2
                Dim _IFDCnt As UInt16 = 13
                Dim size As Integer
                Dim da As Integer
                Select Case _BitmapData._Pixelformat
                    Case LCMSPixelFormat.BGR_8
                        ' BGR and BGRA inputs are reordered to RGB or RGBA on the bitmap itself,
                        ' since TIFF RGB samples are stored red first.
                        _BitmapData.ConvertToPixelFormat(LCMSPixelFormat.RGB_8)
                        PixelFormat = New UInt16(2) {8, 8, 8}
                    Case LCMSPixelFormat.RGB_8
                        PixelFormat = New UInt16(2) {8, 8, 8}
                    Case LCMSPixelFormat.RGBA_8
                        PixelFormat = New UInt16(3) {8, 8, 8, 8}
                        IsRGBA = True
                        _IFDCnt += 1
                    Case LCMSPixelFormat.BGRA_8
                        _BitmapData.ConvertToPixelFormat(LCMSPixelFormat.RGBA_8)
                        PixelFormat = New UInt16(3) {8, 8, 8, 8}
                        IsRGBA = True
                        _IFDCnt += 1
                    Case LCMSPixelFormat.BGR_16
                        _BitmapData.ConvertToPixelFormat(LCMSPixelFormat.RGB_16)
                        PixelFormat = New UInt16(2) {16, 16, 16}
                    Case LCMSPixelFormat.RGB_16
                        PixelFormat = New UInt16(2) {16, 16, 16}
                    Case LCMSPixelFormat.BGRA_16
                        _BitmapData.ConvertToPixelFormat(LCMSPixelFormat.RGBA_16)
                        PixelFormat = New UInt16(3) {16, 16, 16, 16}
                        IsRGBA = True
                        _IFDCnt += 1
                    Case LCMSPixelFormat.RGBA_16
                        PixelFormat = New UInt16(3) {16, 16, 16, 16}
                        IsRGBA = True
                        _IFDCnt += 1
                    Case LCMSPixelFormat.CMYK_8_REV
                        PixelFormat = New UInt16(3) {8, 8, 8, 8}
                        count = 5
                    Case LCMSPixelFormat.CMYK_16_REV
                        PixelFormat = New UInt16(3) {16, 16, 16, 16}
                        count = 5
                    ' Any format other than the listed RGB, RGBA and reversed CMYK variants cannot
                    ' be described and throws.
                    Case Else
                        Throw New NotSupportedException("Unsupported pixel format: 0x" & CStr(CUInt(_BitmapData.PixelFormat)))
                End Select

                ' 10 is the header plus the entry count, 4 is the next-IFD offset, 16 holds two
                ' rationals, and each row needs 4 bytes of strip offset and 4 of byte count. For
                ' RGB_8 with 13 entries and 100 rows this is 10 + 156 + 4 + 6 + 16 + 800 = 992.
                size = 10 + _IFDCnt * 12 + 4 + PixelFormat.Length * 2 + 16 + _BitmapData._Height * 8
                ' Zeroing leaves the next-IFD offset at 0, marking this as the only IFD. II
                ' declares little-endian byte order, 42 is the TIFF identifier, and the IFD starts
                ' at byte 8.
                ReDim _Data(size - 1) : Array.Clear(_Data, 0, _Data.Length)
                'TIFF-Header
                _Data(0) = &H49                       'II
                _Data(1) = &H49                       'II
                oConvert.setUShort(_Data, 2, 42)           'TiffID
                oConvert.setUInteger(_Data, 4, 8)          'IFD Offset
                'TIFF Image File Directory
                oConvert.setUShort(_Data, 8, _IFDCnt)      'IFD Entry count
                ' Entries are filled in ascending tag order, which TIFF requires, with
                ' ExtraSamples last when present.
                ReDim iefd(_IFDCnt - 1)
                ' da points at the first byte after the IFD and next-IFD offset, where out-of-line
                ' values are appended.
                da = 10 + iefd.Length * 12 + 4
                iefd(0) = New IFDEntry : With iefd(0)      'NewSubfileType
                    .Tag = ExifTag.NewSubfileType
                    .Type = TIFF_IFDType.LONG
                    .Length = 1
                    .LONGValue = 0
                End With
                iefd(1) = New IFDEntry : With iefd(1)      'ImageWidth
                    .Tag = ExifTag.ImageWidth
                    .Type = TIFF_IFDType.LONG
                    .Length = 1
                    .LONGValue = _BitmapData.Width
                End With
                iefd(2) = New IFDEntry : With iefd(2)      'ImageHeight
                    .Tag = ExifTag.ImageLength
                    .Type = TIFF_IFDType.LONG
                    .Length = 1
                    .LONGValue = _BitmapData.Height
                End With
                iefd(3) = New IFDEntry : With iefd(3)      'BitsPerSample
                    .Tag = ExifTag.BitsPerSample
                    .Type = TIFF_IFDType.SHORT
                    .Length = PixelFormat.Length
                    .Offset = da
                End With
                ' Three or four shorts exceed the 4-byte inline field, so BitsPerSample is stored
                ' at da. BlockCopy copies the array's raw memory bytes.
                Buffer.BlockCopy(PixelFormat, 0, _Data, da, PixelFormat.Length << 1)
                da += PixelFormat.Length << 1
                ' Compression 1 means uncompressed.
                iefd(4) = New IFDEntry : With iefd(4)      'Compression
                    .Tag = ExifTag.Compression
                    .Type = TIFF_IFDType.SHORT
                    .Length = 1
                    .SHORTValue = {1, 0}
                End With
                ' 2 is RGB and 5 is separated (CMYK).
                iefd(5) = New IFDEntry : With iefd(5)      'PhotometricInterpretation
                    .Tag = ExifTag.PhotometricInterpretation
                    .Type = TIFF_IFDType.SHORT
                    .Length = 1
                    .SHORTValue = {count, 0}
                End With
                ' Each row is its own strip, so there are as many strip offsets as rows, all
                ' stored out of line at da.
                iefd(6) = New IFDEntry : With iefd(6)      'StripOffsets
                    .Tag = ExifTag.StripOffsets
                    .Type = TIFF_IFDType.LONG
                    .Length = _BitmapData._Height
                    .Offset = da
                End With
                ' Row starts are spaced by the row byte size rounded up to even. A width of 5 at
                ' 24 bits gives 15 bytes, spaced 16 apart.
                LineSize = (_BitmapData._Width * (_BitmapData._BitsPerPixel >> 3) + 1) >> 1 << 1
                ' The first row begins right after the header, so the pixel data follows _Data
                ' directly.
                ImgDataOfs = _Data.Length
                ReDim LineOffsets(_BitmapData._Height - 1)
                For i As Integer = 0 To _BitmapData._Height - 1
                    oConvert.setUInteger(_Data, da, ImgDataOfs)
                    LineOffsets(i) = ImgDataOfs
                    da += 4
                    ImgDataOfs += LineSize
                Next i
                iefd(7) = New IFDEntry : With iefd(7)      'SamplesPerPixel
                    .Tag = ExifTag.SamplesPerPixel
                    .Type = TIFF_IFDType.SHORT
                    .Length = 1
                    .SHORTValue = {CUShort(PixelFormat.Length), 0}
                End With
                iefd(8) = New IFDEntry : With iefd(8)      'RowsPerStrip
                    .Tag = ExifTag.RowsPerStrip
                    .Type = TIFF_IFDType.LONG
                    .Length = 1
                    .LONGValue = 1
                End With
                iefd(9) = New IFDEntry : With iefd(9)      'StripByteCounters
                    .Tag = ExifTag.StripByteCounts
                    .Type = TIFF_IFDType.LONG
                    .Length = _BitmapData._Height
                    .Offset = da
                End With
                ' Byte counts use the exact unpadded row size (15 in the example above), not the
                ' even spacing.
                LineSize = (_BitmapData._Width * (_BitmapData._BitsPerPixel >> 3))
                For i As Integer = 0 To _BitmapData._Height - 1
                    oConvert.setUInteger(_Data, da, LineSize)
                    da += 4
                Next i
                ' Both resolutions are 96/1, written as numerator and denominator.
                iefd(10) = New IFDEntry : With iefd(10)    'XResolution
                    .Tag = ExifTag.XResolution
                    .Type = TIFF_IFDType.RATIONAL
                    .Length = 1
                    .Offset = da
                    oConvert.setUIntegerArray(_Data, da, {96, 1}, -1)
                    da += 8
                End With
                iefd(11) = New IFDEntry : With iefd(11)   'YResolution
                    .Tag = ExifTag.YResolution
                    .Type = TIFF_IFDType.RATIONAL
                    .Length = 1
                    .Offset = da
                    oConvert.setUIntegerArray(_Data, da, {96, 1}, -1)
                    da += 8
                End With
                ' ResolutionUnit 2 means inch.
                iefd(12) = New IFDEntry : With iefd(12)   'ResolutionUnit
                    .Tag = ExifTag.ResolutionUnit
                    .Type = TIFF_IFDType.SHORT
                    .Length = 1
                    .SHORTValue = {2, 0}
                End With
                ' ExtraSamples 2 marks the fourth sample as unassociated alpha.
                If IsRGBA Then
                    iefd(13) = New IFDEntry : With iefd(13)   'ExtraSamples
                        .Tag = ExifTag.ExtraSamples
                        .Type = TIFF_IFDType.SHORT
                        .Length = 1
                        .SHORTValue = {2, 0}
                    End With
                End If
                ' Entries are written last, after every out-of-line offset is known, into the
                ' 12-byte slots starting at byte 10.
                da = 10
                For i As Integer = 0 To _IFDCnt - 1
                    iefd(i).Write(_Data, da)
                    da += 12
                Next i
                ' Recorded after layout, so it equals the header length and the first LineOffsets
                ' value.
                _DataOffset = _Data.Length
            End Sub

            ''' <summary>
            ''' Returns the header bytes only. The caller appends the pixel rows at the positions in
            ''' LineOffsets.
            ''' </summary>
            Public Function Data() As Byte()
                Return _Data
            End Function

        End Class

    End Class

End Class
End Namespace
