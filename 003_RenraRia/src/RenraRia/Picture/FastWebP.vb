' Reads a WebP image from a file path, a byte array or a caller's stream and exposes its size,
' metadata and decoded pixels through the MetaPicture interface. Each constructor ends by calling
' InitFile, which parses the RIFF container with FastRIFF, takes the width and height from the VP8
' or VP8L chunk header, and loads any Exif chunk with FastTIFF, including a thumbnail from its
' second IFD. ICC and XMP payloads are read lazily on first access and cached, and IPTC is derived
' from XMP when asked for. Picture decodes the whole RIFF data with the shared native WebP wrapper
' into a GDI+ Bitmap and then applies the ICC profile when enabled. Failures are reported through
' the Error container rather than thrown, and Init tells whether parsing got far enough for the
' size to be set.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Text
Imports RenraRia.Picture.XMP

Namespace RenraRia.Picture
    Public Class FastWebP
        Implements MetaPicture, IDisposable

        ''' <summary>
        ''' Collects failures from the constructors and InitFile; callers check it, or Init, instead
        ''' of catching exceptions.
        ''' </summary>
        Public [Error] As New ErrorContainer("WebP")

#Region "dllimports"
        ''' <summary>
        ''' File-type signature that FastRIFF must find in the RIFF header for the stream to be
        ''' accepted.
        ''' </summary>
        Protected Shared ReadOnly Signature As String = "WEBP"
        ''' <summary>
        ''' Shared by every instance and created once, when the class is first used; Picture calls
        ''' its decode methods.
        ''' </summary>
        Protected Shared WebP As WebP.WebPDLL = Global.RenraRia.Picture.WebP.WebPDLL.InstallDLL
#End Region

        ''' <summary>
        ''' Every chunk read goes through this stream, so reads move its position.
        ''' </summary>
        Private _IOFile As System.IO.Stream
        Protected _Riff As FastRIFF
        Protected _sFile As String = ""
        Protected _Bitmap As Bitmap

        Protected _Exif As FastTIFF = Nothing
        Protected _XMP As Binary = Nothing
        Protected _ICCData As Binary = Nothing
        Protected _IPTCData As Binary = Nothing

        Protected _Init As Boolean = False
        Protected _IDName As String = "WebP"

        Private _StartOffset As Long = 0
        ''' <summary>
        ''' True only when the path constructor opened the stream itself; the byte-array and stream
        ''' constructors set it False.
        ''' </summary>
        Private _bIDisposableIOFile As Boolean = True

        Protected _Width As Integer ' Bild Weite
        Protected _Height As Integer ' Bild Höhe
        Private _tThumbnail As ThumbType ' Thumbnail Type
        Private _ThumbData As Binary = Nothing ' Thumbnail Picture data

        Protected _UseEXIF3UTFTagTypes As Boolean = False

#Region "New / Dispose"
        ''' <summary>
        ''' ReadOnlyAccess opens for reading while still letting other writers share the file;
        ''' otherwise it opens read-write and lets others only read. If opening fails, InitFile is
        ''' never called, so _Init stays False.
        ''' </summary>
        Public Sub New(ByVal File As String, Optional ReadOnlyAccess As Boolean = False)
            [Error].Name = ""
            _sFile = File
            Try
                If ReadOnlyAccess = True Then
                    _IOFile = New System.IO.FileStream(_sFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite, 16384, IO.FileOptions.RandomAccess)
                Else
                    _IOFile = New System.IO.FileStream(_sFile, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.Read, 16384, IO.FileOptions.RandomAccess)
                End If
            Catch ex As IO.IOException
                ' Both catch branches report the same code, passing the file name as detail.
                [Error].Raise(&H80040001, ex.Message.ToString, Me.GetType.Name & "->New", File)
                Exit Sub
            Catch ex As Exception
                [Error].Raise(&H80040001, ex.Message.ToString, Me.GetType.Name & "->New", File)
                Exit Sub
            End Try

            InitFile()
        End Sub

        ''' <summary>
        ''' Wraps the array in a MemoryStream, which starts at position 0, so the recorded start
        ''' offset is 0.
        ''' </summary>
        Public Sub New(ByVal File As Byte(), Optional ByVal FileName As String = "")
            [Error].Name = ""
            _sFile = FileName
            _IOFile = New System.IO.MemoryStream(File)
            _StartOffset = _IOFile.Position
            _bIDisposableIOFile = False
            InitFile()
        End Sub

        ''' <summary>
        ''' The caller keeps ownership of the stream; its current position is recorded as the start
        ''' offset before parsing.
        ''' </summary>
        Public Sub New(ByVal File As System.IO.Stream, Optional ByVal FileName As String = "")
            [Error].Name = ""
            _sFile = FileName
            _IOFile = File
            _StartOffset = _IOFile.Position
            _bIDisposableIOFile = False
            InitFile()
        End Sub

#End Region

#Region "ReadOnly"
        ''' <summary>
        ''' Writing needs both write and seek access. A path opened with ReadOnlyAccess gives True,
        ''' while a MemoryStream built over a byte array is writable and seekable and gives False.
        ''' </summary>
        Public ReadOnly Property IsReadOnly As Boolean
            Get
                If _IOFile.CanWrite = True AndAlso _IOFile.CanSeek = True Then Return False
                Return True
            End Get
        End Property
#End Region

#Region "UseICCProfile"

        ''' <summary>
        ''' Defaults to True; both Thumbnail and Picture check it before applying an embedded ICC
        ''' profile.
        ''' </summary>
        Private _UseICCProfile As Boolean = True

        Public Property UseICCProfile As Boolean
            Get
                Return _UseICCProfile
            End Get
            Set(value As Boolean)
                _UseICCProfile = value
            End Set
        End Property

#End Region

#Region "Init"

#Region "FindBytesSetPos"

        ''' <summary>
        ''' Scans forward from Offset for Needle, returning the position just after its first byte,
        ''' or -1 at end of stream or when no match starts within Length bytes. On success the
        ''' stream is left just past the whole needle, which is where the caller reads next.
        ''' Example: with 9D 01 2A at bytes 10 to 12 and Offset 0, it returns 11 and leaves the
        ''' stream at 13.
        ''' </summary>
        Private Function FindBytesSetPos(ByVal Needle As Byte(), ByVal Offset As Long, ByVal Length As Long) As Long
            Dim ret As Long = Offset
            Dim getal As Integer

            _IOFile.Position = ret
            For n As Long = 0 To Length - 1
                getal = _IOFile.ReadByte
                If getal <> -1 Then
                    If getal = Needle(0) Then
                        ret = _IOFile.Position
                        Dim bFound = True
                        For t = 1 To Needle.Length - 1
                            getal = _IOFile.ReadByte
                            If getal = Needle(t) Then
                            Else
                                bFound = False
                                Exit For
                            End If
                        Next
                        If bFound = True Then
                            Return ret
                        Else
                            ' On a partial match, rewinds to the byte after the candidate so a
                            ' match starting inside it is still found.
                            _IOFile.Position = ret
                        End If
                    End If
                Else
                    Return -1
                End If
            Next
            Return -1
        End Function

#End Region

        ''' <summary>
        ''' Order matters: the container must parse before any chunk lookup, and _Init is set only
        ''' after the image header has been read. Every failure path raises an error and returns
        ''' False.
        ''' </summary>
        Protected Function InitFile() As Boolean
            'Webp files supports the following chunks:
            '// * 'RIFF' 'WEBP'
            '//   - 'VP8 ' : raw VP8 image data.
            '//   - 'VP8L' : raw VP8L image data.
            '//   - 'VP8X' : extended VP8X format (eXtended WEBP).
            '//   - 'ALPH' : alpha data (when VP8X chunk is present).
            '//   - 'ANIM'
            '//   - 'ANMF'
            'Chunks should follow this order.

            _Riff = New FastRIFF(_IOFile, Signature)

            ' Maps each known FastRIFF failure to a raised error; any other code falls through to
            ' the chunk checks.
            Select Case _Riff.LastErrCode
                Case FastRIFF.ErrCode.Exception
                    Dim wex As Exception = _Riff.LastException
                    If Not wex Is Nothing Then
                        [Error].Raise(_Riff.LastErrCode, "", "", _Riff.LastException.Message)
                    Else
                        [Error].Raise(_Riff.LastErrCode, "", "", "")
                    End If
                    Return False
                Case FastRIFF.ErrCode.NoData
                    [Error].Raise(_Riff.LastErrCode, "", "", "")
                    Return False
                Case FastRIFF.ErrCode.NoRIFFSignature
                    [Error].Raise(_Riff.LastErrCode, "", "", "")
                    Return False
                Case FastRIFF.ErrCode.NoSeekable
                    [Error].Raise(_Riff.LastErrCode, "", "", "")
                    Return False
                Case FastRIFF.ErrCode.FiletypeSignatureDifferent
                    [Error].Raise(_Riff.LastErrCode, "", "", "")
                    Return False
                Case FastRIFF.ErrCode.FileSizeDifference
                    ' For a size mismatch, the actual stream length is passed as the detail.
                    [Error].Raise(_Riff.LastErrCode, "", "", _IOFile.Length)
                    Return False
            End Select

            ' Looks up the image chunk in the order VP8, then VP8L, then VP8X; the first found
            ' decides how the size is read.
            Dim fcc = _Riff(FourCC.VP8)
            If fcc Is Nothing Then
                fcc = _Riff(FourCC.VP8L)
                If fcc Is Nothing Then
                    fcc = _Riff(FourCC.VP8X)
                    If fcc Is Nothing Then
                        [Error].Raise(_Riff.LastErrCode, "", "", "No Webp Header")
                        Return False
                    End If
                End If
            End If

            Dim pos As Long
            Dim num As Integer
            Dim data As Byte()
            Select Case fcc.ToString
                Case FourCC.VP8
                    pos = 0

                    ' Byte sequence 9D 01 2A is the VP8 key-frame start code. The two 16-bit
                    ' values after it hold width and height in their low 14 bits.
                    Dim Needle As Byte() = {&H9D, &H1, &H2A}
                    pos = FindBytesSetPos(Needle, fcc.Offset, fcc.Length)

                    ' If the start code is not found, width and height stay 0 and initialisation
                    ' still succeeds.
                    If pos > -1 Then
                        num = 4
                        data = New Byte(num - 1) {}
                        _IOFile.Read(data, 0, data.Length)
                        ' Masking with 16383 keeps the low 14 bits; for example, 0x4280 gives
                        ' 0x0280, which is 640.
                        _Width = FastRIFF.IConvert.getUShort(data, 0) And 16383
                        _Height = FastRIFF.IConvert.getUShort(data, 2) And 16383
                    End If

                Case FourCC.VP8L
                    fcc = _Riff(FourCC.VP8L)
                    ' Takes the chunk payload. At least 8 bytes are needed because bytes 4 to 7
                    ' hold the two 14-bit size fields.
                    data = fcc(_IOFile)
                    If data Is Nothing OrElse data.Length < 8 Then
                        [Error].Raise(_Riff.LastErrCode, "", "", "No Webp Header")
                        Return False
                    End If
                    ' Width is byte 4 plus the low 6 bits of byte 5, shifted by 8, plus 1.
                    ' Example: bytes 7F C2 77 00 give 0x27F + 1, which is 640.
                    _Width = (data(4) Or ((data(5) And &H3F) << 8)) + 1
                    ' Height is the top 2 bits of byte 5, then byte 6 shifted by 2, then the low 4
                    ' bits of byte 7 shifted by 10, plus 1. With bytes 7F C2 77 00 that is 3 OR
                    ' 476, so 479 + 1, which is 480.
                    _Height = ((((data(5) And &HC0) >> 6) Or (CInt(data(6)) << 2)) Or ((data(7) And &HF) << 10)) + 1
                ' No size is read from a VP8X chunk, so width and height stay 0 here.
                Case FourCC.VP8X
                Case Else
                    [Error].Raise(_Riff.LastErrCode, "", "", "No Webp Header")
                    Return False
            End Select


            ' XMP, Exif(TIFF)
            fcc = _Riff(FourCC.EXIF)
            ' The Exif chunk is used only when its payload starts with a TIFF byte-order mark, II
            ' or MM. Otherwise it is ignored and _Exif stays Nothing.
            If fcc IsNot Nothing Then
                _IOFile.Seek(fcc.Offset, IO.SeekOrigin.Begin)

                Dim data2 = New Byte(5) {}
                _IOFile.Read(data2, 0, 6)

                Dim tmpStr As String = System.Text.Encoding.Default.GetString(data2)
                If tmpStr.StartsWith("II") OrElse tmpStr.StartsWith("MM") Then
                    ' Steps back over the 6 probe bytes so that FastTIFF starts reading at the
                    ' byte-order mark.
                    _IOFile.Seek(-6, IO.SeekOrigin.Current)
                    _Exif = New FastTIFF(_IOFile, _sFile, "EXIF")
                    ' The thumbnail is taken from the second IFD. With a single IFD, any thumbnail
                    ' state is cleared.
                    If _Exif.Pages > 1 Then
                        Dim ifd = _Exif.Page(1)
                        If ifd.ThumbNailExists = True Then
                            _ThumbData = ifd.ThumbNail

                            If _ThumbData Is Nothing = False AndAlso _ThumbData.Count > 0 Then
                                _tThumbnail = ThumbType.Exif
                            End If
                        End If
                    Else
                        _ThumbData = Nothing
                        _tThumbnail = ThumbType.NoThumb
                    End If
                End If
            End If

            ' Reached only after a supported image chunk was found, so Init returning True means
            ' the header was examined.
            _Init = True
            Return True
        End Function
#End Region

#Region "Comment"
        ''' <summary>
        ''' The getter always returns an empty string, and the setter discards the value.
        ''' </summary>
        Property Comment(ByVal [Type] As CommentType) As String
            Get
                Return ""
            End Get
            Set(ByVal Value As String)
            End Set
        End Property

#End Region

#Region "DPI"
        ''' <summary>
        ''' DPI comes from the parsed Exif block; without one it is Nothing. The setter discards the
        ''' value.
        ''' </summary>
        Property DPI As DPI Implements MetaPicture.DPI
            Set(Value As DPI)
            End Set
            Get
                ' When Exif Exists
                If Not _Exif Is Nothing Then
                    Return _Exif.DPI
                End If
                Return Nothing
            End Get
        End Property
#End Region

#Region "Exists"

        Function HasExif() As Boolean Implements MetaPicture.HasExif
            ' AndAlso binds tighter than OrElse, so this means "Exif parsed, or the RIFF has an
            ' Exif chunk". It can be True while _Exif is Nothing, when the chunk lacked a
            ' byte-order mark.
            If _Exif Is Nothing = False OrElse _Riff Is Nothing = False AndAlso _Riff.Exists(FourCC.EXIF) = True Then
                Return True
            End If
            Return False
        End Function

        Public Function HasICC() As Boolean
            If _ICCData Is Nothing = False OrElse _Riff.Exists(FourCC.ICC) = True Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Apart from stored IPTC data, the answer comes from XMP: it is True when the parsed XMP
        ''' items contain any one of three sections.
        ''' </summary>
        Public Function HasIPTC() As Boolean Implements MetaPicture.HasIPTC
            If _IPTCData Is Nothing = False Then Return True

            ' Otherwise create them from XMP and set it.
            If HasXMP() = True Then
                ' Reading XMPData caches the XMP payload in _XMP for later calls.
                If _XMP Is Nothing Then _XMP = XMPData

                Dim xdoc = New XMP.Document(XMPData)
                Dim Items As INI.FileBase = xdoc.XMPItems

                ' Falls das Flag True ist, werden alle Überprüfungen gemacht.
                Dim bWithCheck As Boolean = True

                ' Comparing with bWithCheck, which is True, makes each line return True as soon as
                ' one section exists.
                If Items.SectionExists(DataSlice.XMPSection._6_Flash) = bWithCheck Then Return True

                If Items.SectionExists(DataSlice.XMPSection.Crs) = bWithCheck Then Return True

                If Items.SectionExists(DataSlice.XMPSection.xmlns) = bWithCheck Then Return True

                Items = Nothing
                xdoc = Nothing
            End If

            Return False
        End Function

        Function HasXMP() As Boolean Implements MetaPicture.HasXMP
            If _XMP Is Nothing = False OrElse _Riff Is Nothing = False AndAlso _Riff.Exists(FourCC.XMP) = True Then
                Return True
            End If
            Return False
        End Function

#End Region

#Region "Exif Property / Only necessary for JPEG"
        ''' <summary>
        ''' Before returning the Exif object, copies the current UTF tag-type setting into it;
        ''' before a successful init it returns Nothing.
        ''' </summary>
        Function ExifObject() As FastTIFF
            If _Init = True Then
                _Exif.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
                Return _Exif
            End If
            Return Nothing
        End Function
#End Region

#Region "ICC"
        ''' <summary>
        ''' The getter reads the ICC chunk on first access and caches it in _ICCData; the setter
        ''' ignores its value.
        ''' </summary>
        Property ICCData As Binary
            Set(Value As Binary)
                ' InItFunction not necessary
            End Set
            Get
                If _ICCData Is Nothing Then
                    If _Riff.Exists(FourCC.ICC) = True Then
                        _ICCData = New Binary(_Riff(FourCC.ICC)(_IOFile), "II", "", BinaryCharSet.Default)
                    End If
                End If
                Return _ICCData
            End Get
        End Property
#End Region

#Region "XMP"
        ''' <summary>
        ''' The getter reads the XMP chunk on first access and caches it in _XMP; the setter ignores
        ''' its value.
        ''' </summary>
        Property XMPData As Binary
            Set(Value As Binary)
                ' InItFunction not necessary
            End Set
            Get
                If _XMP Is Nothing Then
                    If HasXMP() = True Then
                        _XMP = New Binary(_Riff(FourCC.XMP)(_IOFile), "II", "XMP", BinaryCharSet.Default)
                    End If
                End If
                Return _XMP
            End Get
        End Property
#End Region

        Function Init() As Boolean Implements MetaPicture.Init
            Return _Init
        End Function

#Region "IPTC"
        ''' <summary>
        ''' When no IPTC is stored, the getter converts the XMP document to IPTC on every call
        ''' without caching the result, and returns Nothing without XMP.
        ''' </summary>
        Property IPTCData As Binary Implements MetaPicture.IPTCData
            Set(value As Binary)

            End Set
            Get
                If Not _IPTCData Is Nothing Then Return _IPTCData

                ' Search for XMP and Convert
                If HasXMP() = True Then
                    If _XMP Is Nothing Then _XMP = XMPData

                    Dim xdoc = New XMP.Document(Me.XMPData)
                    Dim c = New XMP.ConvertToIPTC(xdoc)
                    Return c.Export.Data
                End If
                Return Nothing
            End Get
        End Property
#End Region

#Region "Orientation"
        ''' <summary>
        ''' The getter falls back to Normal when there is no Exif; the setter writes straight into
        ''' the parsed Exif block.
        ''' </summary>
        Property Orientation() As TiffOrientation
            Get
                If HasExif() = True Then Return _Exif.Orientation
                Return TiffOrientation.Normal
            End Get
            Set(ByVal Value As TiffOrientation)
                _Exif.Orientation = Value
            End Set
        End Property
#End Region

#Region "Resolution"

        ''' <summary>
        ''' Set by InitFile; 0 when the size could not be read, as for VP8X-only files.
        ''' </summary>
        Function Height() As Integer Implements MetaPicture.Height
            Return _Height
        End Function

        Function Width() As Integer Implements MetaPicture.Width
            Return _Width
        End Function

#End Region

#Region "Thumbnail / JPEG Spezial bis jetzt"

        Public ReadOnly Property ThumbnailType() As ThumbType
            Get
                Return _tThumbnail
            End Get
        End Property

        ''' <summary>
        ''' Decodes the raw thumbnail bytes through GDI+ and, when enabled, applies the embedded ICC
        ''' profile to the bitmap in place.
        ''' </summary>
        Public ReadOnly Property Thumbnail As Bitmap
            Get
                Dim ms = New IO.MemoryStream(_ThumbData.toArray)

                Try
                    Dim img = CType(Bitmap.FromStream(ms), Bitmap)
                    If HasICC() = True AndAlso _UseICCProfile = True Then ColorProfile.CMS.ApplyICCProfile(img, ICCData, ColorProfile.CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or ColorProfile.CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                    Return img
                Finally
                    ms.Close()
                    If ms Is Nothing = False Then DirectCast(ms, IDisposable).Dispose()
                End Try
            End Get
        End Property

#End Region

#Region "Picture"

        ''' <summary>
        ''' The decoded bitmap is cached in _Bitmap and returned on later calls while its pixel
        ''' format is not DontCare. A decode failure returns Nothing and caches nothing.
        ''' </summary>
        Public ReadOnly Property Picture() As Bitmap
            Get
                If _Bitmap Is Nothing = False AndAlso _Bitmap.PixelFormat <> PixelFormat.DontCare Then Return _Bitmap ' PixelFormat.DontCare =  0
                Dim data As Byte()

                Dim pHandle As GCHandle
                ' A VP8L chunk always counts as transparent; otherwise the alpha flag in the VP8X
                ' header decides.
                Dim HasTransparencyFlag = _Riff.Exists(FourCC.VP8L)
                If HasTransparencyFlag = False Then
                    If _Riff.Exists(FourCC.VP8X) = True Then
                        Dim tmpVP8X = New WebP.VP8X(New Binary(_Riff(FourCC.VP8X)(_IOFile)))
                        HasTransparencyFlag = tmpVP8X.Alpha
                    End If
                End If
                ' The whole RIFF data, not a single chunk, is passed to the native decoder.
                data = _Riff.Data.toArray

                Dim Pic As Bitmap = Nothing
                Dim bmd As System.Drawing.Imaging.BitmapData = Nothing ' initialize Bitmap data

                Try

#Region "Decode Data"
                    ' A VP8 chunk is checked first, so such files always decode into 32-bit ARGB
                    ' through the BGRA path.
                    If _Riff.Exists(FourCC.VP8) = True Then
                        Pic = New Bitmap(_Width, _Height, PixelFormat.Format32bppArgb) ' Needed for the Transparency in Alpha channel

                        ' Pins the managed array so that its address stays valid while the native
                        ' decoder reads from it.
                        pHandle = GCHandle.Alloc(data, GCHandleType.Pinned)
                        Dim ptr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(data, 0)

                        bmd = Pic.LockBits(New Rectangle(Point.Empty, Pic.Size), ImageLockMode.WriteOnly, Pic.PixelFormat)
                        ' The output buffer size is the stride times the height of the locked
                        ' bitmap, with the stride passed so that the decoder honours row padding.
                        WebP.DecodeBGRAInto(ptr, CUInt(data.Length), bmd.Scan0, bmd.Stride * bmd.Height, bmd.Stride)
                    ElseIf HasTransparencyFlag = True Then

                        ' VP8L always returns Format32bppArgb. In Decoder we decide the right PixelFormat
                        Pic = New Bitmap(_Width, _Height, PixelFormat.Format32bppArgb) ' Needed for the Transparency in Alpha channel
                        ' Decode Vp8 frame into a RGBA buffer.
                        pHandle = GCHandle.Alloc(data, GCHandleType.Pinned)
                        Dim ptr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(data, 0)

                        bmd = Pic.LockBits(New Rectangle(Point.Empty, Pic.Size), ImageLockMode.WriteOnly, Pic.PixelFormat)
                        WebP.DecodeBGRAInto(ptr, CUInt(data.Length), bmd.Scan0, bmd.Stride * bmd.Height, bmd.Stride)
                    Else
                        ' Without any alpha, decoding goes into a 24-bit BGR buffer.
                        Pic = New Bitmap(_Width, _Height, PixelFormat.Format24bppRgb)

                        pHandle = GCHandle.Alloc(data, GCHandleType.Pinned)
                        Dim ptr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(data, 0)

                        bmd = Pic.LockBits(New Rectangle(Point.Empty, Pic.Size), ImageLockMode.WriteOnly, Pic.PixelFormat)
                        WebP.DecodeBGRInto(ptr, CUInt(data.Length), bmd.Scan0, bmd.Stride * bmd.Height, bmd.Stride)
                    End If

#End Region
                Catch
                    Return Nothing ' Das Bild kaputt ist - also keine completten Default Informationen bekommen konnte.
                Finally
                    ' unlock bits (the images pixel data can now be accessed in the normal way)
                    If Pic Is Nothing = False AndAlso bmd Is Nothing = False Then Pic.UnlockBits(bmd)
                    ' Unlocking and unpinning run whether decoding succeeded or threw, so neither
                    ' the bitmap lock nor the pin outlives the call.
                    If pHandle.IsAllocated Then pHandle.Free()
                End Try
                ' The ICC profile is applied only after the bits are unlocked, and only when
                ' enabled.
                If HasICC() = True AndAlso _UseICCProfile = True Then ColorProfile.CMS.ApplyICCProfile(Pic, ICCData, ColorProfile.CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or ColorProfile.CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                _Bitmap = Pic
                Return Pic
            End Get
        End Property

#End Region

#Region "IDisposable Support"
        ''' <summary>
        ''' Set once by Dispose so that repeated calls do nothing more.
        ''' </summary>
        Private disposedValue As Boolean ' So för sig ermitteln, ob Dispose bereits aufgerufen wurde.

        ''' <summary>
        ''' Only marks the instance as disposed; calling it again has no further effect.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                Me.disposedValue = True
            End If
        End Sub

#Region " IDisposable Support "
        ' Dieser Code wurde von Visual Basic hinzugefügt, um das Dispose-Muster korrekt zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) weiter oben ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region

#Region "Export"
#Region "Structure"
        ''' <summary>
        ''' Always throws NotSupportedException; no structure dump is produced for WebP.
        ''' </summary>
        Function [Structure](Optional ByVal intend As Integer = 0, Optional ByVal Tab As String = vbTab, Optional TabChar As Char = " "c) As String Implements MetaPicture.Structure
            Throw New NotSupportedException
        End Function
#End Region
#End Region

        ''' <summary>
        ''' Any VP8L or VP8X chunk counts as transparent here. Picture instead reads the VP8X alpha
        ''' flag, so the two can differ for VP8X files without alpha.
        ''' </summary>
        Function HasTransparency() As Boolean
            If _Riff Is Nothing = False Then
                If _Riff.Exists(FourCC.VP8L) = True Then Return True

                If _Riff.Exists(FourCC.VP8X) = True Then Return True

            End If
            Return False
        End Function

        ''' <summary>
        ''' Page is ignored, because the answer depends only on HasTransparency: 32 when it is True,
        ''' otherwise 24.
        ''' </summary>
        Function BitsPerPixel(ByVal Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
            If HasTransparency() = False Then
                Return 24
            End If
            Return 32
        End Function

        ''' <summary>
        ''' Returns a new array on each call, so callers may change it freely.
        ''' </summary>
        Shared Function SupportedPixelFormats() As PixelFormat()
            Dim pf(1) As PixelFormat
            pf(0) = PixelFormat.Format24bppRgb
            pf(1) = PixelFormat.Format32bppArgb
            Return pf
        End Function

        ''' <summary>
        ''' The combined flags include ICC, Exif, XMP and Comment alongside GDI+.
        ''' </summary>
        Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
            Return RenraRia.Picture.SupportedFeatures.GDIPlus Or RenraRia.Picture.SupportedFeatures.ICC Or RenraRia.Picture.SupportedFeatures.Exif Or RenraRia.Picture.SupportedFeatures.XMP Or RenraRia.Picture.SupportedFeatures.Comment
        End Function

        Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
            Return RenraRia.Picture.SupportedFeatures.GDIPlus
        End Function

#Region "UseEXIF3UTFTagTypes"

        ''' <summary>
        ''' The setter updates an already parsed Exif block at once and stores the value so that
        ''' ExifObject copies it again later.
        ''' </summary>
        Property UseEXIF3UTFTagTypes As Boolean
            Set(Value As Boolean)
                If _Exif Is Nothing = False Then _Exif.UseEXIF3UTFTagTypes = Value
                _UseEXIF3UTFTagTypes = Value
            End Set
            Get
                Return _UseEXIF3UTFTagTypes
            End Get
        End Property

#End Region

    End Class
End Namespace
