Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture
    ''' <summary>
    ''' A WebP picture made from a bitmap or read from WebP data: the image is encoded and decoded by libwebp
    ''' (WebPDLL), the metadata (Exif as Tiff, XMP, ICC profile) is kept in the chunks of the RIFF container
    ''' (VP8X extended format where there is metadata).
    ''' </summary>
    Public Class WebP

        ''' <summary>
        ''' Holds the pixels, either as passed in or as decoded from WebP data. It is Nothing when
        ''' decoding failed, which makes Width and Height return 0 and Data return Nothing.
        ''' </summary>
        Private _Bitmap As Bitmap
        ''' <summary>
        ''' Passed to the lossy encoders only; when _LossLess is True, Encode ignores it.
        ''' </summary>
        Private _Quality As Single = 75
        Private _LossLess As Boolean
        ''' <summary>
        ''' Nothing until an EXIF chunk is read or ExifObject creates one; HasExif and Data both
        ''' test this field rather than calling ExifObject.
        ''' </summary>
        Private _Exif As Tiff
        Private _XMP As Binary
        Private _ICC As Binary
        Private _IPTC As Binary
        Public [Error] As New ErrorContainer("WebP")

        ''' <summary>
        ''' A single library wrapper, obtained from InstallDLL, shared by every WebP instance.
        ''' </summary>
        Private Shared ReadOnly _Lib As WebPDLL = WebPDLL.InstallDLL

        ''' <summary>Pixel formats the encoder takes as they are; others are converted first.</summary>
        Public Shared Function SupportedPixelFormats() As List(Of PixelFormat)
            ' A new list is built on each call, so a caller that changes it affects no other
            ' caller.
            Return New List(Of PixelFormat) From {PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb, PixelFormat.Format32bppRgb}
        End Function

        ''' <summary>
        ''' The bitmap is kept by reference, so changes made to it before Data is called show up in
        ''' the encoded output.
        ''' </summary>
        Public Sub New(ByVal Source As Bitmap, ByVal Quality As Single, ByVal LossLess As Boolean)
            _Bitmap = Source
            _Quality = Quality
            _LossLess = LossLess
        End Sub

        ''' <summary>Reads WebP data (RIFF container).</summary>
        Public Sub New(ByVal Data As Byte())
            ' The 12-byte RIFF header ("RIFF", size, "WEBP") is skipped without being read;
            ' whether the data really is WebP is decided by _Lib.Decode at the end.
            Dim pos As Integer = 12
            ' Each chunk is a 4-byte ASCII FourCC, then a 4-byte size as BitConverter reads it,
            ' then the payload; the loop needs at least those 8 header bytes.
            While pos + 8 <= Data.Length
                Dim fourCC As String = System.Text.Encoding.ASCII.GetString(Data, pos, 4)
                Dim size As Integer = BitConverter.ToInt32(Data, pos + 4)
                ' A negative size, or one running past the end of the data, stops the scan; chunks
                ' read before it are kept and the image is still decoded.
                If size < 0 OrElse pos + 8 + size > Data.Length Then Exit While
                Dim chunk(size - 1) As Byte
                Array.Copy(Data, pos + 8, chunk, 0, size)
                Select Case fourCC
                    Case "EXIF"
                        ' An Exif payload may begin with a 6-byte "Exif" prefix, which is
                        ' stripped. For example, a 100-byte chunk starting with "Exif" yields 94
                        ' bytes of TIFF data taken from offset 6; otherwise the whole chunk is
                        ' used.
                        Dim start As Integer = If(size > 6 AndAlso System.Text.Encoding.ASCII.GetString(chunk, 0, 4) = "Exif", 6, 0)
                        Dim tiffData(size - start - 1) As Byte
                        Array.Copy(chunk, start, tiffData, 0, tiffData.Length)
                        _Exif = New Tiff(tiffData)
                    ' XMP and ICC payloads are kept whole as Binary objects; Data writes them back
                    ' unchanged as the XMP and ICCP chunks.
                    Case "XMP " : _XMP = New Binary(chunk, "II", "XMP", BinaryCharSet.Default, -1)
                    Case "ICCP" : _ICC = New Binary(chunk, "MM", "ICC", BinaryCharSet.Default, -1)
                End Select
                ' Odd-sized chunks are followed by one pad byte. For example, a 5-byte chunk at
                ' position 12 moves the position to 12 + 8 + 5 + 1 = 26.
                pos += 8 + size + (size And 1)
            End While
            ' Decoding reads the whole data again, independently of the chunk scan, and gives
            ' Nothing when the data is not a decodable WebP picture.
            _Bitmap = _Lib.Decode(Data)
        End Sub

        Public ReadOnly Property Picture As Bitmap
            Get
                Return _Bitmap
            End Get
        End Property

        Public Function Width() As Integer
            Return If(_Bitmap Is Nothing, 0, _Bitmap.Width)
        End Function

        Public Function Height() As Integer
            Return If(_Bitmap Is Nothing, 0, _Bitmap.Height)
        End Function

        Public Function ExifObject() As Tiff
            If _Exif Is Nothing Then
                ' Created on first use with "II" byte order and an Exif directory. After that,
                ' HasExif is True and Data writes an extended file with an EXIF chunk, even if
                ' nothing else was ever set.
                _Exif = New Tiff("II", Tiff.ID_TIFF, "EXIF")
                _Exif.ExifCreate()
            End If
            Return _Exif
        End Function

        Public Function HasExif() As Boolean
            Return _Exif IsNot Nothing
        End Function

        Public Function ExifImport(ByVal Exif As Tiff) As Boolean
            ' A Nothing argument returns False without creating an Exif object.
            If Exif Is Nothing Then Return False
            Return ExifObject().ExifImport(Exif)
        End Function

        Public Property Orientation As TiffOrientation
            Get
                ' The getter never creates Exif data; a picture without Exif reports Normal.
                If _Exif Is Nothing Then Return TiffOrientation.Normal
                Return _Exif.Orientation
            End Get
            Set(ByVal value As TiffOrientation)
                ' Setting the orientation goes through ExifObject, so it creates Exif data if
                ' there was none.
                ExifObject().Orientation = value
            End Set
        End Property

        Public Property XMPData As Binary
            Get
                Return _XMP
            End Get
            Set(ByVal value As Binary)
                _XMP = value
            End Set
        End Property

        Public Property ICCData As Binary
            Get
                Return _ICC
            End Get
            Set(ByVal value As Binary)
                _ICC = value
            End Set
        End Property

        ''' <summary>IPTC-IIM data; WebP has no chunk for it, so it goes into the file only by way of XMP.</summary>
        Public Property IPTCData As Binary
            Get
                Return _IPTC
            End Get
            Set(ByVal value As Binary)
                _IPTC = value
            End Set
        End Property

        ''' <summary>
        ''' Puts a thumbnail (a JPEG of at most 160 pixels) into the Exif data.
        ''' </summary>
        Public Function ThumbnailCreate(ByVal Kind As ThumbType, ByVal Method As JPEG.ThumbCreate) As Boolean
            If _Bitmap Is Nothing Then Return False
            Dim t As Tiff = ExifObject()
            ' Page(1) of the Exif Tiff holds the thumbnail. With IfNotExist and a thumbnail
            ' already present, the existing one is kept and False is returned; any other method
            ' replaces it.
            If Method = JPEG.ThumbCreate.IfNotExist AndAlso t.Pages > 1 AndAlso t.Page(1).ThumbNailExists Then Return False
            ' FastResize receives 160 by 160 as the target size; the result is stored as a JPEG
            ' with quality 75 and 4:2:0 subsampling.
            Dim thumb As Bitmap = RenraRia.Picture.Picture.FastResize(_Bitmap, New Size(160, 160))
            Dim jpg As New JPEG(thumb, 75, SubSampling.Sampling_4_2_0, True)
            ' Adds a second page when there is only one, so that Page(1) exists for the assignment
            ' below.
            If t.Pages <= 1 Then t.Page(0).PageAdd("")
            t.Page(1).ThumbNail = jpg.Data
            Return True
        End Function

        ''' <summary>
        ''' The WebP file: the encoded image and, in the extended format, the ICC profile, Exif and XMP chunks.
        ''' </summary>
        Public Function Data() As Binary
            If _Bitmap Is Nothing Then Return Nothing
            ' Alpha is judged from the bitmap's own pixel format, the same test Encode uses to
            ' choose between the BGRA and BGR encoders.
            Dim alpha As Boolean = Image.IsAlphaPixelFormat(_Bitmap.PixelFormat)
            ' Encode returns a complete simple-format RIFF file: header, then one VP8 or VP8L
            ' chunk.
            Dim encoded As Byte() = _Lib.Encode(_Bitmap, _Quality, _LossLess)
            ' Fewer than 20 bytes cannot hold the 12-byte RIFF header plus an 8-byte chunk header.
            ' The error is raised through the Error container, and the method returns Nothing.
            If encoded Is Nothing OrElse encoded.Length < 20 Then
                [Error].Raise(-2147221503, "libwebp could not encode the picture", "WebP.Data")
                Return Nothing
            End If
            ' The bitstream chunk (VP8 or VP8L) follows the 12 bytes of the RIFF header.
            Dim bitstream(encoded.Length - 13) As Byte
            ' Copies everything after the RIFF header, that is, the bitstream chunk with its own
            ' header and any pad byte. A 1000-byte result gives a 988-byte bitstream.
            Array.Copy(encoded, 12, bitstream, 0, bitstream.Length)

            Dim exifBytes As Byte() = Nothing
            If _Exif IsNot Nothing Then
                Dim d As Binary = _Exif.Data()
                If d IsNot Nothing Then exifBytes = d.toArray
            End If
            ' Without metadata, libwebp's output is returned as it is, in the simple format.
            If exifBytes Is Nothing AndAlso _XMP Is Nothing AndAlso _ICC Is Nothing Then Return New Binary(encoded, "II", "WebP", BinaryCharSet.Default, -1)

            Using ms As New IO.MemoryStream
                ' VP8X feature bits are set here; the VP8X class reads the same bits back. The
                ' animation bit is never set here.
                Dim flags As Byte = 0
                If _ICC IsNot Nothing Then flags = flags Or CByte(&H20)
                If alpha Then flags = flags Or CByte(&H10)
                If exifBytes IsNot Nothing Then flags = flags Or CByte(&H8)
                If _XMP IsNot Nothing Then flags = flags Or CByte(&H4)
                ' The 10-byte VP8X payload is the flags byte, three reserved zero bytes, then
                ' width and height in 3 bytes each.
                Dim vp8x(9) As Byte
                vp8x(0) = flags
                ' The canvas size is stored minus one as 24-bit little-endian values. For example,
                ' width 640 is written as 639 = &H27F, giving the bytes 7F 02 00.
                Dim w As Integer = _Bitmap.Width - 1, h As Integer = _Bitmap.Height - 1
                vp8x(4) = CByte(w And &HFF) : vp8x(5) = CByte((w >> 8) And &HFF) : vp8x(6) = CByte((w >> 16) And &HFF)
                vp8x(7) = CByte(h And &HFF) : vp8x(8) = CByte((h >> 8) And &HFF) : vp8x(9) = CByte((h >> 16) And &HFF)
                WriteChunk(ms, "VP8X", vp8x)
                ' Chunks are written in the order the WebP container expects: VP8X, ICCP, the
                ' image, EXIF, then XMP.
                If _ICC IsNot Nothing Then WriteChunk(ms, "ICCP", _ICC.toArray)
                ' The bitstream already carries its chunk header and padding, so it is written
                ' directly rather than through WriteChunk.
                ms.Write(bitstream, 0, bitstream.Length)
                If exifBytes IsNot Nothing Then WriteChunk(ms, "EXIF", exifBytes)
                If _XMP IsNot Nothing Then WriteChunk(ms, "XMP ", _XMP.toArray)
                Dim body As Byte() = ms.ToArray
                Dim result(body.Length + 11) As Byte
                System.Text.Encoding.ASCII.GetBytes("RIFF", 0, 4, result, 0)
                ' The RIFF size counts the 4 bytes of "WEBP" plus the body, but not the first 8
                ' header bytes; result is therefore body.Length + 12 bytes long.
                BitConverter.GetBytes(body.Length + 4).CopyTo(result, 4)
                System.Text.Encoding.ASCII.GetBytes("WEBP", 0, 4, result, 8)
                body.CopyTo(result, 12)
                Return New Binary(result, "II", "WebP", BinaryCharSet.Default, -1)
            End Using
        End Function

        ''' <summary>
        ''' FourCC must be 4 ASCII characters. The size field records the unpadded length, and odd
        ''' payloads get one zero pad byte. A 5-byte payload writes 8 + 5 + 1 = 14 bytes.
        ''' </summary>
        Private Shared Sub WriteChunk(ByVal s As IO.Stream, ByVal FourCC As String, ByVal Data As Byte())
            s.Write(System.Text.Encoding.ASCII.GetBytes(FourCC), 0, 4)
            s.Write(BitConverter.GetBytes(Data.Length), 0, 4)
            s.Write(Data, 0, Data.Length)
            If (Data.Length And 1) = 1 Then s.WriteByte(0)
        End Sub

        ''' <summary>
        ''' The extended-format header chunk (VP8X): which features the file uses and the canvas size.
        ''' </summary>
        Public Class VP8X
            Private ReadOnly _Flags As Byte
            Public ReadOnly Width As Integer
            Public ReadOnly Height As Integer

            Public Sub New(ByVal Data As Binary)
                Dim b As Byte() = Data.getByteArray(0, -1)
                ' Data shorter than 10 bytes leaves flags, Width and Height at 0, so every flag
                ' property reads False.
                If b.Length < 10 Then Exit Sub
                _Flags = b(0)
                ' This reverses the size encoding in Data: bytes 7F 02 00 give 639, plus one makes
                ' 640.
                Width = (b(4) Or (CInt(b(5)) << 8) Or (CInt(b(6)) << 16)) + 1
                Height = (b(7) Or (CInt(b(8)) << 8) Or (CInt(b(9)) << 16)) + 1
            End Sub

            Public ReadOnly Property ICC As Boolean
                Get
                    Return (_Flags And &H20) <> 0
                End Get
            End Property
            Public ReadOnly Property Alpha As Boolean
                Get
                    Return (_Flags And &H10) <> 0
                End Get
            End Property
            Public ReadOnly Property Exif As Boolean
                Get
                    Return (_Flags And &H8) <> 0
                End Get
            End Property
            Public ReadOnly Property XMP As Boolean
                Get
                    Return (_Flags And &H4) <> 0
                End Get
            End Property
            Public ReadOnly Property Animation As Boolean
                Get
                    Return (_Flags And &H2) <> 0
                End Get
            End Property
        End Class

        ''' <summary>
        ''' The calls into libwebp (the program's .config maps the library to the system's libwebp).
        ''' </summary>
        Public Class WebPDLL
            Private Const WebPLib As String = "libwebp.dll"

            ''' <summary>
            ''' Returns 0 when the data has no valid WebP header; otherwise it fills in width and
            ''' height without decoding.
            ''' </summary>
            <DllImport(WebPLib, CallingConvention:=CallingConvention.Cdecl)>
            Private Shared Function WebPGetInfo(ByVal data As IntPtr, ByVal data_size As UIntPtr, ByRef width As Integer, ByRef height As Integer) As Integer
            End Function
            ''' <summary>
            ''' The Into functions write into a caller-owned buffer with the given stride and return
            ''' Zero on failure.
            ''' </summary>
            <DllImport(WebPLib, CallingConvention:=CallingConvention.Cdecl, EntryPoint:="WebPDecodeBGRAInto")>
            Private Shared Function NativeDecodeBGRAInto(ByVal data As IntPtr, ByVal data_size As UIntPtr, ByVal output As IntPtr, ByVal output_size As UIntPtr, ByVal stride As Integer) As IntPtr
            End Function
            <DllImport(WebPLib, CallingConvention:=CallingConvention.Cdecl, EntryPoint:="WebPDecodeBGRInto")>
            Private Shared Function NativeDecodeBGRInto(ByVal data As IntPtr, ByVal data_size As UIntPtr, ByVal output As IntPtr, ByVal output_size As UIntPtr, ByVal stride As Integer) As IntPtr
            End Function
            ''' <summary>
            ''' The encoders allocate the output buffer themselves and return its size, 0 on
            ''' failure. That buffer must be released with WebPFree.
            ''' </summary>
            <DllImport(WebPLib, CallingConvention:=CallingConvention.Cdecl)>
            Private Shared Function WebPEncodeBGR(ByVal bgr As IntPtr, ByVal width As Integer, ByVal height As Integer, ByVal stride As Integer, ByVal quality As Single, ByRef output As IntPtr) As UIntPtr
            End Function
            <DllImport(WebPLib, CallingConvention:=CallingConvention.Cdecl)>
            Private Shared Function WebPEncodeBGRA(ByVal bgra As IntPtr, ByVal width As Integer, ByVal height As Integer, ByVal stride As Integer, ByVal quality As Single, ByRef output As IntPtr) As UIntPtr
            End Function
            <DllImport(WebPLib, CallingConvention:=CallingConvention.Cdecl)>
            Private Shared Function WebPEncodeLosslessBGR(ByVal bgr As IntPtr, ByVal width As Integer, ByVal height As Integer, ByVal stride As Integer, ByRef output As IntPtr) As UIntPtr
            End Function
            <DllImport(WebPLib, CallingConvention:=CallingConvention.Cdecl)>
            Private Shared Function WebPEncodeLosslessBGRA(ByVal bgra As IntPtr, ByVal width As Integer, ByVal height As Integer, ByVal stride As Integer, ByRef output As IntPtr) As UIntPtr
            End Function
            <DllImport(WebPLib, CallingConvention:=CallingConvention.Cdecl)>
            Private Shared Sub WebPFree(ByVal ptr As IntPtr)
            End Sub

            Private Shared _Instance As WebPDLL

            ''' <summary>The one wrapper of the library.</summary>
            Public Shared Function InstallDLL() As WebPDLL
                ' The wrapper is created on the first call; every later call returns the same
                ' object.
                If _Instance Is Nothing Then _Instance = New WebPDLL
                Return _Instance
            End Function

            Public Function DecodeBGRAInto(ByVal Data As IntPtr, ByVal DataSize As UInteger, ByVal Output As IntPtr, ByVal OutputSize As Integer, ByVal Stride As Integer) As IntPtr
                ' Managed sizes are widened to the native size type before the call.
                Return NativeDecodeBGRAInto(Data, New UIntPtr(DataSize), Output, New UIntPtr(CUInt(OutputSize)), Stride)
            End Function

            Public Function DecodeBGRInto(ByVal Data As IntPtr, ByVal DataSize As UInteger, ByVal Output As IntPtr, ByVal OutputSize As Integer, ByVal Stride As Integer) As IntPtr
                Return NativeDecodeBGRInto(Data, New UIntPtr(DataSize), Output, New UIntPtr(CUInt(OutputSize)), Stride)
            End Function

            ''' <summary>Decodes WebP data to a 32-bit ARGB bitmap; Nothing where the data is no WebP picture.</summary>
            Public Function Decode(ByVal Data As Byte()) As Bitmap
                ' The array is pinned so the garbage collector cannot move it while native code
                ' reads it; the outer Finally unpins it on every return path.
                Dim h As GCHandle = GCHandle.Alloc(Data, GCHandleType.Pinned)
                Try
                    Dim p As IntPtr = h.AddrOfPinnedObject
                    Dim w, ht As Integer
                    If WebPGetInfo(p, New UIntPtr(CUInt(Data.Length)), w, ht) = 0 Then Return Nothing
                    ' The result is always 32-bit ARGB, whose in-memory byte order is the BGRA
                    ' layout that WebPDecodeBGRAInto writes.
                    Dim bmp As New Bitmap(w, ht, PixelFormat.Format32bppArgb)
                    Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, ht), ImageLockMode.WriteOnly, bmp.PixelFormat)
                    Try
                        ' The buffer size is stride times height. A 100-pixel-wide, 50-row bitmap
                        ' has stride 400, giving 20000 bytes.
                        If DecodeBGRAInto(p, CUInt(Data.Length), bd.Scan0, bd.Stride * ht, bd.Stride) = IntPtr.Zero Then
                            ' bd is cleared after unlocking so that the Finally block does not
                            ' unlock the bitmap a second time.
                            bmp.UnlockBits(bd) : bd = Nothing
                            bmp.Dispose()
                            Return Nothing
                        End If
                    Finally
                        If bd IsNot Nothing Then bmp.UnlockBits(bd)
                    End Try
                    Return bmp
                Finally
                    h.Free()
                End Try
            End Function

            ''' <summary>Encodes a bitmap (lossy with the quality 0..100, or lossless) to a WebP file.</summary>
            Public Function Encode(ByVal Source As Bitmap, ByVal Quality As Single, ByVal LossLess As Boolean) As Byte()
                Dim alpha As Boolean = Image.IsAlphaPixelFormat(Source.PixelFormat)
                ' 32bpp ARGB is BGRA in memory and 24bpp RGB is BGR, matching the two encoder
                ' families. Any other format, such as 8bpp indexed, is first drawn onto a new
                ' bitmap of the chosen format.
                Dim fmt As PixelFormat = If(alpha, PixelFormat.Format32bppArgb, PixelFormat.Format24bppRgb)
                Dim src As Bitmap = Source
                If Source.PixelFormat <> fmt Then
                    src = New Bitmap(Source.Width, Source.Height, fmt)
                    Using g As Graphics = Graphics.FromImage(src)
                        g.DrawImage(Source, 0, 0, Source.Width, Source.Height)
                    End Using
                End If
                Dim bd As BitmapData = src.LockBits(New Rectangle(0, 0, src.Width, src.Height), ImageLockMode.ReadOnly, fmt)
                Dim output As IntPtr = IntPtr.Zero
                Try
                    Dim size As UIntPtr
                    If LossLess Then
                        size = If(alpha, WebPEncodeLosslessBGRA(bd.Scan0, src.Width, src.Height, bd.Stride, output), WebPEncodeLosslessBGR(bd.Scan0, src.Width, src.Height, bd.Stride, output))
                    Else
                        size = If(alpha, WebPEncodeBGRA(bd.Scan0, src.Width, src.Height, bd.Stride, Quality, output), WebPEncodeBGR(bd.Scan0, src.Width, src.Height, bd.Stride, Quality, output))
                    End If
                    ' The native size is narrowed to Integer to size the managed copy.
                    Dim n As Integer = CInt(size.ToUInt64)
                    If n = 0 OrElse output = IntPtr.Zero Then Return Nothing
                    Dim result(n - 1) As Byte
                    Marshal.Copy(output, result, 0, n)
                    Return result
                Finally
                    ' Cleanup order: unlock the pixels, free libwebp's buffer once it has been
                    ' copied, and dispose only a converted copy, never the caller's bitmap.
                    src.UnlockBits(bd)
                    If output <> IntPtr.Zero Then WebPFree(output)
                    If src IsNot Source Then src.Dispose()
                End Try
            End Function
        End Class

    End Class
End Namespace
