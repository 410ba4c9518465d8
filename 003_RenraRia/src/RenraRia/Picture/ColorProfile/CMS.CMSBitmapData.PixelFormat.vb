' Converts the pixel buffer of a CMSBitmapData between Little CMS pixel layouts and maps those
' layouts to and from System.Drawing pixel formats. ConvertToPixelFormat is the central routine.
' It hands some CMYK/RGB pairs to dedicated converters, and ConvertToCMYK8 uses WPF's
' FormatConvertedBitmap to produce CMYK. Every other pair goes through a colour transform whose
' input and output profile are both sRGB, so only the channel layout changes. The buffer is
' rewritten row by row inside _PixelArray, and the format, bits-per-pixel, stride and stride-type
' fields are updated only once all rows are done. The two shared mapping functions let callers
' check whether a format round-trips through a System.Drawing Bitmap.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Media.Imaging
Imports Media = System.Windows.Media

Namespace RenraRia.Picture.ColorProfile
    Partial Public Class CMS

        ''' <summary>
        ''' An enhanced version of System.Drawing.Imaging.BitmapData
        ''' </summary>
        ''' <remarks>CMSBitmapData should enable to work with Bitmap for exemple, more efficiently.
        ''' Still disabled because it's still experimental</remarks>
        Partial Public Class CMSBitmapData

            Implements IDisposable, ICloneable

            ''' <summary>
            ''' Convert the pixel format
            ''' </summary>
            ''' <param name="PixelFormat"></param>
            ''' <returns></returns>
            ''' <remarks>Warning, this function should be only used when converting a "display" pixel format to
            ''' a "fake display" intermediate pixel format used by CMS, the other way, it woun't work "lossless"
            ''' 
            ''' ALPHA is NOT converted, only premulteded alpha is supported!!!
            ''' INDEXED are not supported
            ''' 
            ''' When converting grayscale to RGB or CMYK, the data are duplicated on the new "channels" (G and B)
            ''' </remarks>
            Public Function ConvertToPixelFormat(PixelFormat As CMSEnum.LCMSPixelFormat) As Boolean

                ' Handles and native pointers are declared outside the Try so the Finally can
                ' release them; an unassigned IntPtr is Zero, which makes the Finally skip
                ' anything not yet created.
                Dim h As GCHandle
                Dim ICC_Virtual As IntPtr
                Dim ICCsRGB As IntPtr
                Dim Transform As IntPtr
                Dim dcm As GCHandle

                ' Asking for the current format is a no-op that succeeds without creating any
                ' native object.
                If PixelFormat = Me._Pixelformat Then Return True

                ' Pixel format where the alpha channel is different from the color channels
                Dim flag As CMSEnum.LCMSdwFlags = 0

                '---------------------------------------
                ' From CMYK to RGB (Not profile related)
                Select Case Me._Pixelformat
                    ' CMYK_8_REV to any 8-bit RGB or BGR layout is handed wholly to
                    ' ConvertCMYK2RGB and its result is returned as is; 16-bit RGB targets fall
                    ' through to the generic path below.
                    Case CMSEnum.LCMSPixelFormat.CMYK_8_REV
                        Select Case PixelFormat
                            Case CMSEnum.LCMSPixelFormat.BGR_8, CMSEnum.LCMSPixelFormat.RGB_8, CMSEnum.LCMSPixelFormat.RGBA_8, CMSEnum.LCMSPixelFormat.BGRA_8
                                Return Me.ConvertCMYK2RGB()
                        End Select
                End Select

                ' Depending of the destination pixel format
                Dim BitsPerPixel As Integer
                Dim NewStride As Integer
                Dim NewStrideType As StrideType

                ' The target fixes the bits per pixel and stride type used to size the new rows;
                ' alpha layouts add COPY_ALPHA so the alpha channel is carried through the
                ' transform.
                Select Case PixelFormat
                    Case CMSEnum.LCMSPixelFormat.BGR_8
                        BitsPerPixel = 24
                        NewStrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.BGR_16
                        BitsPerPixel = 48
                        NewStrideType = StrideType.BMP
                    Case CMSEnum.LCMSPixelFormat.BGRA_8
                        BitsPerPixel = 32
                        NewStrideType = StrideType.BMP
                        flag = CMSEnum.LCMSdwFlags.COPY_ALPHA
                    Case CMSEnum.LCMSPixelFormat.BGRA_16
                        BitsPerPixel = 64
                        NewStrideType = StrideType.BMP
                        flag = CMSEnum.LCMSdwFlags.COPY_ALPHA
                    Case CMSEnum.LCMSPixelFormat.RGB_8
                        BitsPerPixel = 24
                        NewStrideType = StrideType.TIFF
                    Case CMSEnum.LCMSPixelFormat.RGB_16
                        BitsPerPixel = 48
                        NewStrideType = StrideType.TIFF
                    Case CMSEnum.LCMSPixelFormat.RGBA_8
                        BitsPerPixel = 32
                        NewStrideType = StrideType.TIFF
                        flag = CMSEnum.LCMSdwFlags.COPY_ALPHA
                    Case CMSEnum.LCMSPixelFormat.RGBA_16
                        BitsPerPixel = 64
                        NewStrideType = StrideType.TIFF
                        flag = CMSEnum.LCMSdwFlags.COPY_ALPHA

                    ' For a CMYK_8_REV target, ConvertRGB2CMYK is tried first; if it declines, the
                    ' data is brought to CMYK_8 through WPF (its result is not checked) and the
                    ' generic transform then reorders CMYK_8 into CMYK_8_REV.
                    Case CMSEnum.LCMSPixelFormat.CMYK_8_REV
                        If Me.ConvertRGB2CMYK() Then Return True
                        If Me._Pixelformat <> CMSEnum.LCMSPixelFormat.CMYK_8 Then
                            Me.ConvertToCMYK8()
                        End If
                        BitsPerPixel = 32
                        NewStrideType = StrideType.BMP
                        flag = CMSEnum.LCMSdwFlags.COPY_ALPHA

                    ' Any source other than CMYK_8_REV reaches CMYK_8 through ConvertToCMYK8
                    ' alone; only CMYK_8_REV uses the transform below, and it gets no COPY_ALPHA
                    ' flag.
                    Case CMSEnum.LCMSPixelFormat.CMYK_8
                        If Me._Pixelformat <> CMSEnum.LCMSPixelFormat.CMYK_8_REV Then Return Me.ConvertToCMYK8()
                        BitsPerPixel = 32
                        NewStrideType = StrideType.BMP

                    Case CMSEnum.LCMSPixelFormat.YUV_8
                        BitsPerPixel = 24
                        NewStrideType = StrideType.TIFF
                    Case CMSEnum.LCMSPixelFormat.YUV_16
                        BitsPerPixel = 48
                        NewStrideType = StrideType.TIFF

                    Case CMSEnum.LCMSPixelFormat.GRAY_8
                        BitsPerPixel = 8
                        NewStrideType = StrideType.BMP

                    Case CMSEnum.LCMSPixelFormat.GRAY_16
                        BitsPerPixel = 16
                        NewStrideType = StrideType.BMP

                    ' Unlisted targets, indexed layouts included, return False and leave the
                    ' buffer and fields unchanged.
                    Case Else
                        Return False

                End Select

                ' New row length in bytes for the target layout; for example a 10-pixel row at 24
                ' bits holds 30 bytes of pixel data before any padding CalcStride adds for the
                ' stride type.
                NewStride = CalcStride(BitsPerPixel, NewStrideType)

                Try
                    ' Marks the block as one where an interruption could leave the shared pixel
                    ' buffer half converted, since rows are overwritten in place.
                    Thread.BeginCriticalRegion() ' keyword: ThreadAbortException

                    ' Create a virtual profile for the transformation
                    ICC_Virtual = _CMS.CreateBCHSWabstractProfileTHR(IntPtr.Zero, 32, 0.0, 1.0, 0.0, 0.0, 0, 0)
                    ' A Return inside the Try still runs the Finally, which releases whatever was
                    ' already created.
                    If ICC_Virtual = IntPtr.Zero Then Return False

                    ' No need to create a profile if the bitmap has an invalid/missing profile
                    ' Create an arbitrary sRGB profile (most widely used RGB profile)
                    ICCsRGB = _CMS.Create_sRGBProfile
                    If ICCsRGB = IntPtr.Zero Then Return False ' Really weird...

                    ' NULLTRANSFORM makes Little CMS repack channels from the current layout to
                    ' the target layout without colour maths; COPY_ALPHA is added only for alpha
                    ' targets.
                    Transform = _CMS.CreateProofingTransform(ICCsRGB, Me._Pixelformat, ICCsRGB, PixelFormat, ICC_Virtual,
                                                             CMSEnum.ICCIntent.PERCEPTUAL, CMSEnum.ICCIntent.ABSOLUTE_COLORIMETRIC, CMSEnum.LCMSdwFlags.NULLTRANSFORM Or flag)
                    If Transform = IntPtr.Zero Then Return False

                    ' The case is chosen by comparing new and old row lengths, because that
                    ' decides whether rows can be rewritten in place, compacted forward or must be
                    ' spread out from the bottom.
                    Select Case True
                        Case NewStride = Me._Stride
                            ' Each row is transformed into this pinned one-row buffer and then
                            ' copied back over the same row, so the source row is fully read
                            ' before it is overwritten.
                            Dim DestArray(Me._Stride - 1) As Byte
                            Try
                                ' The handle from Lock is given back to Unlock in the Finally,
                                ' even if the transform throws.
                                dcm = Me.Lock
                                ' Pinning keeps the address passed to native code valid while
                                ' DoTransform writes into the array.
                                h = GCHandle.Alloc(DestArray, GCHandleType.Pinned)
                                Dim p1 As IntPtr = Me.Scan0
                                Dim p2 As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(DestArray, 0)
                                Dim Width As UInteger = Me._Width
                                For i As Integer = 0 To Me._Height - 1
                                    ' Width is a pixel count, so each call converts exactly one
                                    ' row.
                                    _CMS.DoTransform(Transform, p1, p2, Width)
                                    System.Runtime.InteropServices.Marshal.Copy(DestArray, 0, p1, Me._Stride)
                                    p1 += Me._Stride
                                Next
                            Finally
                                If h.IsAllocated Then h.Free()
                                Me.Unlock(dcm)
                            End Try
                            ' Format fields change only after every row is converted, so
                            ' Scan0-based reads inside the loop still use the old stride.
                            Me._Pixelformat = PixelFormat
                            Me._BitsPerPixel = BitsPerPixel
                            Me._Stride = NewStride
                            Me._StrideType = NewStrideType

                            Return True

                        Case NewStride < Me._Stride ' Resize array if necessary
                            Dim DestArray(NewStride - 1) As Byte
                            Try
                                dcm = Me.Lock
                                h = GCHandle.Alloc(DestArray, GCHandleType.Pinned)
                                Dim p1 As IntPtr = Me.Scan0
                                Dim p2 As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(DestArray, 0)
                                ' Compacted rows are written forward from the start of
                                ' _PixelArray. Because NewStride is smaller than _Stride, the
                                ' write offset i*NewStride never passes the read offset i*_Stride,
                                ' so unread rows are never overwritten.
                                Dim p3 As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(Me._PixelArray, 0)
                                Dim Width As UInteger = Me._Width
                                For i As Integer = 0 To Me._Height - 1
                                    _CMS.DoTransform(Transform, p1, p2, Width)
                                    System.Runtime.InteropServices.Marshal.Copy(DestArray, 0, p3, NewStride)
                                    p1 += Me._Stride
                                    p3 += NewStride
                                Next
                            Finally
                                If h.IsAllocated Then h.Free()
                                Me.Unlock(dcm)
                            End Try

                            ' The array is shrunk only when the size difference exceeds 8 bytes
                            ' per row. With height 100 (limit 800), a stride going from 40 to 30
                            ' saves about 1000 bytes and is resized, while 32 to 30 saves about
                            ' 200 and keeps the longer array with an unused tail. Array.Resize
                            ' keeps the leading bytes, which hold the compacted rows.
                            Dim newlength As Integer = NewStride * Me._Height + Me.CalcPadding(BitsPerPixel, NewStrideType)
                            If (Math.Abs(newlength - Me._PixelArray.Length) > Me._Height * 8) Then
                                Array.Resize(Me._PixelArray, newlength)
                            End If

                            Me._Pixelformat = PixelFormat
                            Me._BitsPerPixel = BitsPerPixel
                            Me._Stride = NewStride
                            Me._StrideType = NewStrideType

                            Return True

                        Case NewStride > Me._Stride ' Create a new destination image
                            ' The existing array is reused as the destination when it is already
                            ' long enough; otherwise a fresh zeroed array of the new length is
                            ' allocated.
                            Dim newlength As Integer = NewStride * Me._Height + Me.CalcPadding(BitsPerPixel, NewStrideType)
                            Dim DestArray() As Byte 'MMX Crashes without pinnned arrays
                            If Me._PixelArray.Length < newlength Then
                                ReDim DestArray(newlength - 1)
                            Else
                                DestArray = Me._PixelArray
                            End If
                            ' Pinned one-row buffer that receives each transformed row before it
                            ' is copied to its final place.
                            Dim RowArray(NewStride - 1) As Byte
                            Dim hr As GCHandle

                            Try
                                dcm = Me.Lock
                                h = GCHandle.Alloc(DestArray, GCHandleType.Pinned)
                                hr = GCHandle.Alloc(RowArray, GCHandleType.Pinned)
                                Dim p3 As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(RowArray, 0)
                                Dim p2 As IntPtr = Me.Scan0
                                ' Both the read pointer and the write pointer start at the last
                                ' row.
                                Dim p22 As IntPtr = IntPtr.Add(p2, Me._Stride * (Me._Height - 1))
                                Dim p1 As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(DestArray, 0)
                                Dim p11 As IntPtr = IntPtr.Add(p1, NewStride * (Me._Height - 1))
                                Dim Width As UInteger = Me._Width
                                For i As Integer = 0 To Me._Height - 1
                                    ' Rows go bottom to top, so writing into the same array never
                                    ' overwrites unread rows. For example, from stride 30 to 40,
                                    ' row 2 is written at offset 80, while the unread rows 0 and 1
                                    ' end at offset 60.
                                    _CMS.DoTransform(Transform, p22, p3, Width)
                                    System.Runtime.InteropServices.Marshal.Copy(RowArray, 0, p11, NewStride)
                                    p22 -= Me._Stride
                                    p11 -= NewStride
                                Next
                            Finally
                                If hr.IsAllocated Then hr.Free()
                                If h.IsAllocated Then h.Free()
                                Me.Unlock(dcm)
                            End Try

                            ' The destination becomes the pixel buffer, whether it is the same
                            ' array or a new one.
                            Me._PixelArray = Nothing
                            Me._PixelArray = DestArray

                            Me._Pixelformat = PixelFormat
                            Me._BitsPerPixel = BitsPerPixel
                            Me._Stride = NewStride
                            Me._StrideType = NewStrideType

                            Return True
                    End Select
                Finally
                    ' Runs on every exit from the Try, including the early False returns, so each
                    ' native transform and profile created above is released exactly once.
                    If Transform <> IntPtr.Zero Then _CMS.DeleteTransform(Transform)
                    If ICC_Virtual <> IntPtr.Zero Then _CMS.CloseProfile(ICC_Virtual)
                    If ICCsRGB <> IntPtr.Zero Then _CMS.CloseProfile(ICCsRGB)
                    Thread.EndCriticalRegion() ' keyword: ThreadAbortException
                End Try
                ' Reached only when none of the stride comparisons above matched.
                Return False
            End Function

            ''' <summary>
            ''' Produces 8-bit CMYK through WPF. It wraps the current buffer in a BitmapSource of a
            ''' matching WPF format, after first repacking layouts WPF has no format for (BGR_16 to
            ''' RGB_16, RGBA_8 to BGRA_8, BGRA_16 to RGBA_16). It then converts to Cmyk32 and copies
            ''' the pixels into a new buffer. A CMYK_8 source is turned into CMYK_8_REV instead, and
            ''' gray or YUV sources return False.
            ''' </summary>
            Private Function ConvertToCMYK8() As Boolean
                ' Nothing is converted until the object has been initialised.
                If Me._Init = False Then Return False

                Dim ColorTable As BitmapSource
                Select Case Me._Pixelformat
                    Case CMSEnum.LCMSPixelFormat.BGR_8
                        ColorTable = BitmapSource.Create(Me._Width, Me._Height, 96, 96, Media.PixelFormats.Bgr24, Nothing, Me._PixelArray, Me._Stride)
                    Case CMSEnum.LCMSPixelFormat.RGB_8
                        ColorTable = BitmapSource.Create(Me._Width, Me._Height, 96, 96, Media.PixelFormats.Rgb24, Nothing, Me._PixelArray, Me._Stride)
                    Case CMSEnum.LCMSPixelFormat.BGR_16
                        Me.ConvertToPixelFormat(CMSEnum.LCMSPixelFormat.RGB_16)
                        ColorTable = BitmapSource.Create(Me._Width, Me._Height, 96, 96, Media.PixelFormats.Rgb48, Nothing, Me._PixelArray, Me._Stride)
                    Case CMSEnum.LCMSPixelFormat.RGB_16
                        ColorTable = BitmapSource.Create(Me._Width, Me._Height, 96, 96, Media.PixelFormats.Rgb48, Nothing, Me._PixelArray, Me._Stride)
                    Case CMSEnum.LCMSPixelFormat.BGRA_8
                        ColorTable = BitmapSource.Create(Me._Width, Me._Height, 96, 96, Media.PixelFormats.Bgra32, Nothing, Me._PixelArray, Me._Stride)
                    Case CMSEnum.LCMSPixelFormat.RGBA_8
                        Me.ConvertToPixelFormat(CMSEnum.LCMSPixelFormat.BGRA_8)
                        ColorTable = BitmapSource.Create(Me._Width, Me._Height, 96, 96, Media.PixelFormats.Bgra32, Nothing, Me._PixelArray, Me._Stride)
                    Case CMSEnum.LCMSPixelFormat.BGRA_16
                        Me.ConvertToPixelFormat(CMSEnum.LCMSPixelFormat.RGBA_16)
                        ColorTable = BitmapSource.Create(Me._Width, Me._Height, 96, 96, Media.PixelFormats.Rgba64, Nothing, Me._PixelArray, Me._Stride)
                    Case CMSEnum.LCMSPixelFormat.RGBA_16
                        ColorTable = BitmapSource.Create(Me._Width, Me._Height, 96, 96, Media.PixelFormats.Rgba64, Nothing, Me._PixelArray, Me._Stride)
                    Case CMSEnum.LCMSPixelFormat.CMYK_8
                        Me.ConvertToPixelFormat(CMSEnum.LCMSPixelFormat.CMYK_8_REV)
                        Return True
                    Case CMSEnum.LCMSPixelFormat.CMYK_8_REV
                        Return True
                    Case Else
                        Return False
                End Select

                ' The conversion to Cmyk32 needs no palette; the converted pixels are read out by
                ' CopyPixels below.
                Dim Bitmap As New FormatConvertedBitmap(ColorTable, Media.PixelFormats.Cmyk32, Nothing, 0)

                Me._Pixelformat = CMSEnum.LCMSPixelFormat.CMYK_8
                Me._BitsPerPixel = 32
                Me._StrideType = StrideType.BMP
                Me._Stride = CalcStride()

                ' The WPF bitmaps were created from the old array, which is no longer needed, so a
                ' fresh array sized for 32-bit rows replaces it before CopyPixels fills it.
                ReDim Me._PixelArray(Me._Stride * Me._Height - 1) 'New buffer array... NO preserve!
                Bitmap.CopyPixels(Me._PixelArray, Me._Stride, 0)

                Return True
            End Function

            ''' <summary>
            ''' Check if the CMSBitmapData object can be converted into a Bitmap
            ''' Useful for the moment for providing thumbnails using the fastest method possible
            ''' </summary>
            ''' <param name="PixelFormat"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function Can_Bitmap_PixelFormat(PixelFormat As CMSEnum.LCMSPixelFormat) As Boolean
                ' True for the 8- and 16-bit RGB layouts with or without alpha and for both CMYK
                ' orders; gray, YUV and everything else return False.
                Select Case PixelFormat

                    ' Standard Bitmap/System.Drawing.Image with Tiff/Icc/Logo/Magick.net
                    Case CMSEnum.LCMSPixelFormat.BGR_8, CMSEnum.LCMSPixelFormat.RGB_8, CMSEnum.LCMSPixelFormat.BGRA_8, CMSEnum.LCMSPixelFormat.RGBA_8
                        Return True

                        ' .NET 3 WPF/Photoshop & all/Logo (only partially)
                    Case CMSEnum.LCMSPixelFormat.RGB_16, CMSEnum.LCMSPixelFormat.BGR_16, CMSEnum.LCMSPixelFormat.RGBA_16, CMSEnum.LCMSPixelFormat.BGRA_16
                        Return True

                    Case CMSEnum.LCMSPixelFormat.CMYK_8_REV, CMSEnum.LCMSPixelFormat.CMYK_8
                        Return True

                    Case Else
                        Return False

                End Select
            End Function

            ''' <summary>
            ''' Get the lowest bit depth compatible pixel format (the best choice you can do considering CMS requirements are met)
            ''' You can get the compatible format only for PARTIAL transformations (Between two different ICC, not inside one single ICC)
            ''' </summary>
            ''' <param name="PixelFormat"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function GetCompatibleFormat4_Bitmap_PixelFormat(PixelFormat As Imaging.PixelFormat) As CMSEnum.LCMSPixelFormat
                ' Maps a System.Drawing format to the CMS layout with the same channel depth.
                ' 8bppIndexed is treated as 8-bit gray without looking at its palette, and the
                ' premultiplied and straight alpha variants map to the same layout. Unlisted
                ' formats yield the enum's zero value.
                Select Case PixelFormat
                    Case Drawing.Imaging.PixelFormat.Format24bppRgb
                        Return CMSEnum.LCMSPixelFormat.BGR_8

                    Case Drawing.Imaging.PixelFormat.Format8bppIndexed
                        Return CMSEnum.LCMSPixelFormat.GRAY_8
                    Case Drawing.Imaging.PixelFormat.Format32bppArgb
                        Return CMSEnum.LCMSPixelFormat.BGRA_8
                    Case Drawing.Imaging.PixelFormat.Format32bppPArgb
                        Return CMSEnum.LCMSPixelFormat.BGRA_8

                    Case Drawing.Imaging.PixelFormat.Format48bppRgb
                        Return CMSEnum.LCMSPixelFormat.BGR_16

                    Case Drawing.Imaging.PixelFormat.Format64bppArgb, Drawing.Imaging.PixelFormat.Format64bppPArgb
                        Return CMSEnum.LCMSPixelFormat.BGRA_16

                    Case CType(8207, Drawing.Imaging.PixelFormat) ' PixelFormat32bppCMYK
                        Return CMSEnum.LCMSPixelFormat.CMYK_8_REV

                    Case Drawing.Imaging.PixelFormat.Format16bppGrayScale
                        Return CMSEnum.LCMSPixelFormat.GRAY_16

                    Case Else
                        Return 0
                End Select
            End Function

            ''' <summary>
            ''' Get a System.Drawing.Imaging.PixelFormat compatible with the CMSBitmapData
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function BitmapPixelFormat() As Imaging.PixelFormat
                ' Reverse mapping in which both byte orders collapse to one System.Drawing format
                ' and alpha always maps to the non-premultiplied form. Format32bppPArgb therefore
                ' comes back as Format32bppArgb (via BGRA_8), and GRAY_8, which
                ' GetCompatibleFormat4_Bitmap_PixelFormat returns for 8bppIndexed, comes back as
                ' Undefined.
                Select Case Me._Pixelformat

                    ' Standard Bitmap/System.Drawing.Image with Tiff/Icc/Logo/Magick.net
                    Case CMSEnum.LCMSPixelFormat.BGR_8, CMSEnum.LCMSPixelFormat.RGB_8
                        Return Imaging.PixelFormat.Format24bppRgb
                    Case CMSEnum.LCMSPixelFormat.BGRA_8, CMSEnum.LCMSPixelFormat.RGBA_8
                        Return Imaging.PixelFormat.Format32bppArgb
                        ' .NET 3 WPF/Photoshop & all/Logo (only partially)
                    Case CMSEnum.LCMSPixelFormat.RGB_16, CMSEnum.LCMSPixelFormat.BGR_16
                        Return Imaging.PixelFormat.Format48bppRgb
                    Case CMSEnum.LCMSPixelFormat.RGBA_16, CMSEnum.LCMSPixelFormat.BGRA_16
                        Return Imaging.PixelFormat.Format64bppArgb
                        ' Only Photoshop for the moment
                    Case CMSEnum.LCMSPixelFormat.CMYK_8_REV, CMSEnum.LCMSPixelFormat.CMYK_8
                        Return CType(8207, Imaging.PixelFormat) ' PixelFormat32bppCMYK
                        ' The rest is not a native format for most of the IC Profile
                    Case Else
                        Return Imaging.PixelFormat.Undefined
                End Select
            End Function

        End Class

    End Class
End Namespace
