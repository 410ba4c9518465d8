Imports System.Runtime.InteropServices

Namespace RenraRia.Picture
Partial Public Class BMP

#Region "File header"

    ''' <summary>
    ''' BITMAPFILEHEADER: the 14 bytes at the start of a bitmap file ("BM", file size, two reserved words, offset of the pixel data).
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Class FileHeader
        ''' <summary>
        ''' With Pack:=1 these five fields take 2+4+2+2+4 = 14 bytes with no padding between them,
        ''' which is the size Marshal.SizeOf reports when FromBitmapSource adds the file header to
        ''' the pixel offset.
        ''' </summary>
        Public Signature As UInt16 = &H4D42US
        ''' <summary>
        ''' Total byte count of the file; FromBitmapSource sums the headers, the palette, the pixel
        ''' bytes and any embedded profile into it.
        ''' </summary>
        Public FileSize As Int32
        Public Reserved1 As UInt16
        Public Reserved2 As UInt16
        ''' <summary>
        ''' Position of the first pixel byte, counted from the start of the file, e.g. 14 + 40 + 256
        ''' * 4 = 1078 for an 8-bit image with a 40-byte info header.
        ''' </summary>
        Public Offset As Int32

        ''' <summary>
        ''' Writes the header at the start of 'Data' (little endian).
        ''' </summary>
        Public Sub Write(Data As Binary)
            ' Dim b(13) gives indices 0 to 13, so the array holds exactly the 14 header bytes.
            Dim b(13) As Byte
            ' Each field's bytes are copied to a fixed position, so this byte layout does not
            ' depend on the StructLayout attribute. GetBytes returns 2 bytes for a UInt16 and 4
            ' for an Int32.
            Array.Copy(BitConverter.GetBytes(Signature), 0, b, 0, 2)
            Array.Copy(BitConverter.GetBytes(FileSize), 0, b, 2, 4)
            Array.Copy(BitConverter.GetBytes(Reserved1), 0, b, 6, 2)
            Array.Copy(BitConverter.GetBytes(Reserved2), 0, b, 8, 2)
            Array.Copy(BitConverter.GetBytes(Offset), 0, b, 10, 4)
            ' Data is resized only when it is too short to hold the header; setByteArray is then
            ' asked for the first 14 bytes only.
            If Data.Count < 14 Then Data.Resize(14)
            Data.setByteArray(0, b, 14)
        End Sub
    End Class

#End Region

#Region "Info headers"

    ''' <summary>
    ''' The part every info header has (BITMAPCOREHEADER, 12 bytes): its size, width, height, planes and bits per pixel.
    ''' The size tells which header follows; the derived classes add the fields of the larger headers.
    ''' </summary>
    Public Class BitmapInfoHeaderCore

        ''' <summary>
        ''' Type returns Unknown (-1) for any size missing from its table, and ConvertTo returns the
        ''' same header unchanged for it. Several names share a value: OS2v1, Core,
        ''' OS2_PRESENTATIONMANAGER_1X and V2 all equal Windows2, and Standard and V1 equal
        ''' Windows3. A Select on this enum therefore treats each group as a single case.
        ''' </summary>
        Public Enum InfoType
            Unknown = -1
            Windows2 = 0
            ''' <summary>OS/2 1.x uses the same 12-byte header as Windows 2.</summary>
            OS2v1 = Windows2
            ''' <summary>
            ''' The values do not follow header size, because OS2 (64 bytes) sits between the
            ''' 12-byte and 40-byte kinds. Comparing two values therefore says nothing about which
            ''' header is larger.
            ''' </summary>
            OS2 = 1
            Windows3 = 2
            Adobe2 = 3
            Adobe3 = 4
            Windows4 = 5
            Windows5 = 6
            Standard = Windows3
            ' Names under which other parts of the program call the same values
            Core = Windows2
            OS2_PRESENTATIONMANAGER_1X = Windows2
            V2 = Windows2
            V1 = Windows3
        End Enum

        ''' <summary>
        ''' Calibrated_RGB and LCS_CALIBRATED_RGB share 0. Each of the four large values packs four
        ''' characters into one Int32, which ColorSpaceType2 reads and writes as text.
        ''' </summary>
        Public Enum eColorSpaceType As Int32
            Calibrated_RGB = 0
            LCS_CALIBRATED_RGB = 0
            Device_RGB = 1
            Device_CMYK = 2
            LCS_sRGB = &H73524742
            LCS_WINDOWS_COLOR_SPACE = &H57696E20
            PROFILE_LINKED = &H4C494E4B
            PROFILE_EMBEDDED = &H4D424544
        End Enum

        ''' <summary>
        ''' Type decides the header kind from this value alone, I32 uses it as the read limit, and
        ''' the Adobe readers raise it briefly while they read the masks.
        ''' </summary>
        Public InfoHeaderSize As UInteger
        ''' <summary>
        ''' Width and Height are Int32 even though the 12-byte header stores them in 16 bits. Read
        ''' sign-extends the short values, and ToBytes narrows them with CShort, so values outside
        ''' the Int16 range cannot be written in the 12-byte form.
        ''' </summary>
        Public Width As Integer
        Public Height As Integer
        ''' <summary>
        ''' Defaults to 1, the same plane count FromBitmapSource sets explicitly.
        ''' </summary>
        Public Planes As Int16 = 1
        Public BitsPerPixel As Int16

        ''' <summary>Planes, Width and Height under the names of the BITMAPV4HEADER fields.</summary>
        Public Property BitmapPlanes As Int16
            Get
                Return Planes
            End Get
            Set(value As Int16)
                Planes = value
            End Set
        End Property
        Public Property ImageWidth As Integer
            Get
                Return Width
            End Get
            Set(value As Integer)
                Width = value
            End Set
        End Property
        Public Property ImageHeight As Integer
            Get
                Return Height
            End Get
            Set(value As Integer)
                Height = value
            End Set
        End Property

        ''' <summary>
        ''' DefaultSize is Overridable, so calling it from this base constructor already runs the
        ''' derived override. A new BitmapInfoHeaderV5, for example, starts with InfoHeaderSize 124,
        ''' not 12.
        ''' </summary>
        Public Sub New()
            InfoHeaderSize = CUInt(DefaultSize)
        End Sub

        ''' <summary>
        ''' Size of this kind of header in bytes.
        ''' </summary>
        Public Overridable ReadOnly Property DefaultSize As UInteger
            Get
                Return 12UI
            End Get
        End Property

        ''' <summary>
        ''' The kind of header, taken from its size.
        ''' </summary>
        Public Function Type() As InfoType
            ' Only exact sizes are matched. A 40-byte header that carries bit-field masks still
            ' reports Windows3, and any unlisted size gives Unknown.
            Select Case InfoHeaderSize
                Case 12UI
                    Return InfoType.Windows2
                Case 64UI
                    Return InfoType.OS2
                Case 40UI
                    Return InfoType.Windows3
                Case 52UI
                    Return InfoType.Adobe2
                Case 56UI
                    Return InfoType.Adobe3
                Case 108UI
                    Return InfoType.Windows4
                Case 124UI
                    Return InfoType.Windows5
            End Select
            Return InfoType.Unknown
        End Function

        Public ReadOnly Property BPP As Integer
            Get
                Return BitsPerPixel
            End Get
        End Property

        ''' <summary>
        ''' The 12-byte header has no compression field, so the base always reports RGB;
        ''' BitmapInfoHeader overrides this to return its stored value.
        ''' </summary>
        Public Overridable ReadOnly Property CompressionType As BitmapCompressionMode
            Get
                Return BitmapCompressionMode.RGB
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 because the core header has no resolution fields. BitmapInfoHeader and its
        ''' subclasses return the stored values instead.
        ''' </summary>
        Public Overridable ReadOnly Property HorizontalPixelPerMeter As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overridable ReadOnly Property VerticalPixelPerMeter As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Bytes of one pixel row, padded to four bytes.
        ''' </summary>
        Public ReadOnly Property Stride As Integer
            Get
                ' Adding 31 and dividing by 32 rounds the bit count up to whole 32-bit words, and
                ' multiplying by 4 gives bytes. For example, Width 3 at 24 bpp is 72 bits,
                ' (72+31)\32 = 3 words, so 12 bytes: 9 data bytes plus 3 padding. The sign of
                ' Width is dropped by Abs, and Height plays no part.
                Return ((Math.Abs(Width) * BitsPerPixel + 31) \ 32) * 4
            End Get
        End Property

        ''' <summary>
        ''' Reads the header at 'Offset' of 'Data' (little endian).
        ''' </summary>
        Public Overridable Sub Read(Data As Binary, Offset As Integer)
            ' The first four bytes choose the layout. Exactly 12 means 16-bit width and height;
            ' any other size uses the 32-bit layout that every larger header shares.
            InfoHeaderSize = BitConverter.ToUInt32(Data.getByteArray(Offset, 4), 0)
            If InfoHeaderSize = 12UI Then
                ' ToInt16 values widen to Integer with their sign kept, so 0xFFFF reads as -1.
                Width = BitConverter.ToInt16(Data.getByteArray(Offset + 4, 2), 0)
                Height = BitConverter.ToInt16(Data.getByteArray(Offset + 6, 2), 0)
                Planes = BitConverter.ToInt16(Data.getByteArray(Offset + 8, 2), 0)
                BitsPerPixel = BitConverter.ToInt16(Data.getByteArray(Offset + 10, 2), 0)
            Else
                Width = BitConverter.ToInt32(Data.getByteArray(Offset + 4, 4), 0)
                Height = BitConverter.ToInt32(Data.getByteArray(Offset + 8, 4), 0)
                Planes = BitConverter.ToInt16(Data.getByteArray(Offset + 12, 2), 0)
                BitsPerPixel = BitConverter.ToInt16(Data.getByteArray(Offset + 14, 2), 0)
            End If
        End Sub

        ''' <summary>
        ''' Writes the header at 'Offset' of 'Data' (little endian).
        ''' </summary>
        Public Sub Write(Data As Binary, Offset As Integer)
            ' ToBytes is overridden per class, so the bytes written match the runtime header kind
            ' and their count is that kind's DefaultSize.
            Dim b() As Byte = ToBytes()
            If Data.Count < Offset + b.Length Then Data.Resize(Offset + b.Length)
            Data.setByteArray(Offset, b, b.Length)
        End Sub

        ''' <summary>
        ''' The size field written is DefaultSize, not InfoHeaderSize. A header read with another
        ''' size is therefore written back with its class's standard size.
        ''' </summary>
        Protected Overridable Function ToBytes() As Byte()
            Dim b(CInt(DefaultSize) - 1) As Byte
            Array.Copy(BitConverter.GetBytes(DefaultSize), 0, b, 0, 4)
            Array.Copy(BitConverter.GetBytes(CShort(Width)), 0, b, 4, 2)
            Array.Copy(BitConverter.GetBytes(CShort(Height)), 0, b, 6, 2)
            Array.Copy(BitConverter.GetBytes(Planes), 0, b, 8, 2)
            Array.Copy(BitConverter.GetBytes(BitsPerPixel), 0, b, 10, 2)
            Return b
        End Function

        ''' <summary>
        ''' A header of another kind holding the fields both kinds have.
        ''' </summary>
        Public Function ConvertTo(Target As InfoType) As BitmapInfoHeaderCore
            ' Fields are copied group by group. The core fields are always copied; each larger
            ' group is copied only when both the source and the target are at least that class.
            ' Converting to a smaller kind drops the extra fields, and converting to a larger kind
            ' leaves them at their defaults.
            Dim n As BitmapInfoHeaderCore
            Select Case Target
                Case InfoType.Windows2 : n = New BitmapInfoHeaderV2
                Case InfoType.OS2 : n = New BitmapInfoHeaderOS2V2
                Case InfoType.Windows3 : n = New BitmapInfoHeader
                Case InfoType.Adobe2 : n = New BitmapInfoHeaderAdobe2
                Case InfoType.Adobe3 : n = New BitmapInfoHeaderAdobe3
                Case InfoType.Windows4 : n = New BitmapInfoHeaderV4
                Case InfoType.Windows5 : n = New BitmapInfoHeaderV5
                ' For Unknown the current instance itself is returned, not a copy, so changes to
                ' the result also change the source.
                Case Else : Return Me
            End Select
            n.Width = Width : n.Height = Height : n.Planes = Planes : n.BitsPerPixel = BitsPerPixel
            Dim s As BitmapInfoHeader = TryCast(Me, BitmapInfoHeader), d As BitmapInfoHeader = TryCast(n, BitmapInfoHeader)
            If s IsNot Nothing AndAlso d IsNot Nothing Then
                d.Compression = s.Compression : d.ImageSize = s.ImageSize
                d.XPixelPerMeter = s.XPixelPerMeter : d.YPixelPerMeter = s.YPixelPerMeter
                d.PaletteColorCount = s.PaletteColorCount : d.PaletteColorImportant = s.PaletteColorImportant
            End If
            Dim sm As BitmapInfoHeaderAdobe2 = TryCast(Me, BitmapInfoHeaderAdobe2), dm As BitmapInfoHeaderAdobe2 = TryCast(n, BitmapInfoHeaderAdobe2)
            If sm IsNot Nothing AndAlso dm IsNot Nothing Then
                dm.RedChannelBitMask = sm.RedChannelBitMask : dm.GreenChannelBitMask = sm.GreenChannelBitMask : dm.BlueChannelBitMask = sm.BlueChannelBitMask
            End If
            Dim sa As BitmapInfoHeaderAdobe3 = TryCast(Me, BitmapInfoHeaderAdobe3), da As BitmapInfoHeaderAdobe3 = TryCast(n, BitmapInfoHeaderAdobe3)
            If sa IsNot Nothing AndAlso da IsNot Nothing Then da.AlphaChannelBitMask = sa.AlphaChannelBitMask
            Dim s4 As BitmapInfoHeaderV4 = TryCast(Me, BitmapInfoHeaderV4), d4 As BitmapInfoHeaderV4 = TryCast(n, BitmapInfoHeaderV4)
            If s4 IsNot Nothing AndAlso d4 IsNot Nothing Then
                ' Clone gives the new header its own 36-byte array, so editing one header's end
                ' points leaves the other's unchanged.
                d4.ColorSpaceType = s4.ColorSpaceType : d4.ColorSpaceEndPoints = CType(s4.ColorSpaceEndPoints.Clone, Byte())
                d4.GammaForRedChannel = s4.GammaForRedChannel : d4.GammaForGreenChannel = s4.GammaForGreenChannel : d4.GammaForBlueChannel = s4.GammaForBlueChannel
            End If
            Return n
        End Function
    End Class

    ''' <summary>
    ''' Windows 2 / OS/2 1.x header (12 bytes).
    ''' </summary>
    Public Class BitmapInfoHeaderV2 : Inherits BitmapInfoHeaderCore
    End Class

    ''' <summary>
    ''' BITMAPINFOHEADER (Windows 3, 40 bytes).
    ''' </summary>
    Public Class BitmapInfoHeader : Inherits BitmapInfoHeaderCore
        Public Compression As BitmapCompressionMode = BitmapCompressionMode.RGB
        ''' <summary>
        ''' FromBitmapSource sets this to stride times height, the byte count of the pixel rows.
        ''' </summary>
        Public ImageSize As Int32
        Public XPixelPerMeter As Int32
        Public YPixelPerMeter As Int32
        ''' <summary>
        ''' FromBitmapSource sizes its palette array from this count; 0 means no entries and an
        ''' empty array.
        ''' </summary>
        Public PaletteColorCount As Int32
        Public PaletteColorImportant As Int32

        Public Overrides ReadOnly Property DefaultSize As UInteger
            Get
                Return 40UI
            End Get
        End Property

        Public Overrides ReadOnly Property CompressionType As BitmapCompressionMode
            Get
                Return Compression
            End Get
        End Property

        Public Overrides ReadOnly Property HorizontalPixelPerMeter As Integer
            Get
                Return XPixelPerMeter
            End Get
        End Property

        Public Overrides ReadOnly Property VerticalPixelPerMeter As Integer
            Get
                Return YPixelPerMeter
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 instead of reading when the field would lie past the header's declared size or
        ''' past the end of Data, so a short header leaves its later fields at 0. With
        ''' InfoHeaderSize 40, for example, Pos 40 fails the test (44 &gt; 40) and gives 0.
        ''' </summary>
        Protected Function I32(Data As Binary, Offset As Integer, Pos As Integer) As Int32
            If Pos + 4 > InfoHeaderSize OrElse Offset + Pos + 4 > Data.Count Then Return 0
            Return BitConverter.ToInt32(Data.getByteArray(Offset + Pos, 4), 0)
        End Function

        Public Overrides Sub Read(Data As Binary, Offset As Integer)
            ' The base Read sets InfoHeaderSize first, and every I32 call below then uses it as
            ' its limit.
            MyBase.Read(Data, Offset)
            Compression = CType(I32(Data, Offset, 16), BitmapCompressionMode)
            ImageSize = I32(Data, Offset, 20)
            XPixelPerMeter = I32(Data, Offset, 24)
            YPixelPerMeter = I32(Data, Offset, 28)
            PaletteColorCount = I32(Data, Offset, 32)
            PaletteColorImportant = I32(Data, Offset, 36)
        End Sub

        Protected Overrides Function ToBytes() As Byte()
            ' DefaultSize resolves to the most derived override. When the OS/2, Adobe, V4 or V5
            ' classes call MyBase.ToBytes, the array is therefore already long enough for their
            ' extra fields (124 bytes for V5); bytes 0 to 39 are filled here and the rest stay 0
            ' for the subclass to fill.
            Dim b(CInt(DefaultSize) - 1) As Byte
            Array.Copy(BitConverter.GetBytes(DefaultSize), 0, b, 0, 4)
            Array.Copy(BitConverter.GetBytes(Width), 0, b, 4, 4)
            Array.Copy(BitConverter.GetBytes(Height), 0, b, 8, 4)
            Array.Copy(BitConverter.GetBytes(Planes), 0, b, 12, 2)
            Array.Copy(BitConverter.GetBytes(BitsPerPixel), 0, b, 14, 2)
            Array.Copy(BitConverter.GetBytes(CInt(Compression)), 0, b, 16, 4)
            Array.Copy(BitConverter.GetBytes(ImageSize), 0, b, 20, 4)
            Array.Copy(BitConverter.GetBytes(XPixelPerMeter), 0, b, 24, 4)
            Array.Copy(BitConverter.GetBytes(YPixelPerMeter), 0, b, 28, 4)
            Array.Copy(BitConverter.GetBytes(PaletteColorCount), 0, b, 32, 4)
            Array.Copy(BitConverter.GetBytes(PaletteColorImportant), 0, b, 36, 4)
            Return b
        End Function
    End Class

    ''' <summary>
    ''' OS/2 2.x header (64 bytes): the Windows 3 fields and 24 bytes of OS/2 data, kept as they are.
    ''' </summary>
    Public Class BitmapInfoHeaderOS2V2 : Inherits BitmapInfoHeader
        Public OS2Data(23) As Byte

        Public Overrides ReadOnly Property DefaultSize As UInteger
            Get
                Return 64UI
            End Get
        End Property

        Public Overrides Sub Read(Data As Binary, Offset As Integer)
            MyBase.Read(Data, Offset)
            ' OS2Data is replaced only when all 64 bytes are present; otherwise the previous array
            ' stays, which is 24 zero bytes on a new header. ToBytes can then always copy 24
            ' bytes.
            If Offset + 64 <= Data.Count Then OS2Data = Data.getByteArray(Offset + 40, 24)
        End Sub

        Protected Overrides Function ToBytes() As Byte()
            Dim b() As Byte = MyBase.ToBytes()
            Array.Copy(OS2Data, 0, b, 40, 24)
            Return b
        End Function
    End Class

    ''' <summary>
    ''' Adobe header with red, green and blue bit masks (52 bytes). With CompatibilityMode the masks are written
    ''' after a 40-byte header (BI_BITFIELDS), which every reader understands.
    ''' </summary>
    Public Class BitmapInfoHeaderAdobe2 : Inherits BitmapInfoHeader
        Public RedChannelBitMask As UInt32
        Public GreenChannelBitMask As UInt32
        Public BlueChannelBitMask As UInt32
        Public CompatibilityMode As Boolean = False

        Public Overrides ReadOnly Property DefaultSize As UInteger
            Get
                Return 52UI
            End Get
        End Property

        Public Overrides Sub Read(Data As Binary, Offset As Integer)
            MyBase.Read(Data, Offset)
            ' A 40-byte header with bit fields has its masks right after it.
            Dim s As UInteger = InfoHeaderSize
            ' I32 refuses positions past InfoHeaderSize, so for a 40-byte header the limit is
            ' raised to 56. This makes the masks at bytes 40 to 51, and Adobe3's alpha mask at 52,
            ' readable. Other sizes such as 108 are left unchanged, so the V4 and V5 fields stay
            ' within reach.
            If s = 40UI Then InfoHeaderSize = 56UI
            ' I32 returns a signed value, and And with a Long widens it to the 0 to 4294967295
            ' range before CUInt. For example, a mask read as -16777216 becomes 4278190080 instead
            ' of overflowing.
            RedChannelBitMask = CUInt(I32(Data, Offset, 40) And &HFFFFFFFFL)
            GreenChannelBitMask = CUInt(I32(Data, Offset, 44) And &HFFFFFFFFL)
            BlueChannelBitMask = CUInt(I32(Data, Offset, 48) And &HFFFFFFFFL)
            ' ReadMore runs while the raised limit is still in force, so the derived classes read
            ' their fields under the same bound.
            ReadMore(Data, Offset)
            InfoHeaderSize = s
            ' Records that the masks followed a 40-byte header, so that ToBytes writes 40 back
            ' into the size field.
            CompatibilityMode = (s = 40UI)
        End Sub

        Protected Overridable Sub ReadMore(Data As Binary, Offset As Integer)
        End Sub

        Protected Overrides Function ToBytes() As Byte()
            Dim b() As Byte = MyBase.ToBytes()
            Array.Copy(BitConverter.GetBytes(RedChannelBitMask), 0, b, 40, 4)
            Array.Copy(BitConverter.GetBytes(GreenChannelBitMask), 0, b, 44, 4)
            Array.Copy(BitConverter.GetBytes(BlueChannelBitMask), 0, b, 48, 4)
            ' Only the size field becomes 40; the array still has DefaultSize bytes (52 here), so
            ' the masks are written directly after the 40-byte header in the same block.
            ' FromBitmapSource computes the pixel offset from DefaultSize, so the pixels start
            ' after the masks.
            If CompatibilityMode Then Array.Copy(BitConverter.GetBytes(40UI), 0, b, 0, 4)
            Return b
        End Function
    End Class

    ''' <summary>
    ''' Adobe header with red, green, blue and alpha bit masks (56 bytes).
    ''' </summary>
    Public Class BitmapInfoHeaderAdobe3 : Inherits BitmapInfoHeaderAdobe2
        Public AlphaChannelBitMask As UInt32

        Public Overrides ReadOnly Property DefaultSize As UInteger
            Get
                Return 56UI
            End Get
        End Property

        Protected Overrides Sub ReadMore(Data As Binary, Offset As Integer)
            ' Byte 52 lies inside the limit Read raised to 56, so this also works for a 40-byte
            ' header in compatibility mode.
            AlphaChannelBitMask = CUInt(I32(Data, Offset, 52) And &HFFFFFFFFL)
        End Sub

        Protected Overrides Function ToBytes() As Byte()
            Dim b() As Byte = MyBase.ToBytes()
            Array.Copy(BitConverter.GetBytes(AlphaChannelBitMask), 0, b, 52, 4)
            Return b
        End Function
    End Class

    ''' <summary>
    ''' BITMAPV4HEADER (108 bytes): masks, colour space, end points and gamma.
    ''' </summary>
    Public Class BitmapInfoHeaderV4 : Inherits BitmapInfoHeaderAdobe3
        Public ColorSpaceType As eColorSpaceType = eColorSpaceType.LCS_CALIBRATED_RGB
        ''' <summary>
        ''' ToBytes copies exactly 36 bytes from this array, so any replacement array must be at
        ''' least 36 bytes long.
        ''' </summary>
        Public ColorSpaceEndPoints(35) As Byte
        Public GammaForRedChannel As Int32
        Public GammaForGreenChannel As Int32
        Public GammaForBlueChannel As Int32

        Public Overrides ReadOnly Property DefaultSize As UInteger
            Get
                Return 108UI
            End Get
        End Property

        ''' <summary>
        ''' The colour space as its four characters (e.g. "sRGB"), as a profile names it.
        ''' </summary>
        Public Property ColorSpaceType2 As String
            Get
                ' BitConverter yields the machine's byte order. On a little-endian machine,
                ' reversing puts the most significant byte first, the order in which the four
                ' characters are read.
                Dim b() As Byte = BitConverter.GetBytes(CInt(ColorSpaceType))
                Array.Reverse(b)
                Return System.Text.Encoding.ASCII.GetString(b)
            End Get
            Set(value As String)
                Dim b(3) As Byte
                ' Longer strings are cut to four bytes; shorter ones leave the remaining bytes 0
                ' before the same reversal as in the getter.
                Dim a() As Byte = System.Text.Encoding.ASCII.GetBytes(If(value, ""))
                Array.Copy(a, 0, b, 0, Math.Min(4, a.Length))
                Array.Reverse(b)
                ColorSpaceType = CType(BitConverter.ToInt32(b, 0), eColorSpaceType)
            End Set
        End Property

        Protected Overrides Sub ReadMore(Data As Binary, Offset As Integer)
            MyBase.ReadMore(Data, Offset)
            ColorSpaceType = CType(I32(Data, Offset, 56), eColorSpaceType)
            ' The end points are replaced only when all 36 bytes lie inside both Data and the
            ' declared header; otherwise the previous array is kept.
            If Offset + 96 <= Data.Count AndAlso InfoHeaderSize >= 96UI Then ColorSpaceEndPoints = Data.getByteArray(Offset + 60, 36)
            GammaForRedChannel = I32(Data, Offset, 96)
            GammaForGreenChannel = I32(Data, Offset, 100)
            GammaForBlueChannel = I32(Data, Offset, 104)
        End Sub

        Protected Overrides Function ToBytes() As Byte()
            Dim b() As Byte = MyBase.ToBytes()
            Array.Copy(BitConverter.GetBytes(CInt(ColorSpaceType)), 0, b, 56, 4)
            Array.Copy(ColorSpaceEndPoints, 0, b, 60, 36)
            Array.Copy(BitConverter.GetBytes(GammaForRedChannel), 0, b, 96, 4)
            Array.Copy(BitConverter.GetBytes(GammaForGreenChannel), 0, b, 100, 4)
            Array.Copy(BitConverter.GetBytes(GammaForBlueChannel), 0, b, 104, 4)
            Return b
        End Function
    End Class

    ''' <summary>
    ''' BITMAPV5HEADER (124 bytes): the V4 fields, rendering intent and the embedded profile's offset and size.
    ''' </summary>
    Public Class BitmapInfoHeaderV5 : Inherits BitmapInfoHeaderV4
        Public Intent As Int32
        ''' <summary>
        ''' As set by FromBitmapSource for a 2x2 Bgr24 image: the stride is 8 and the pixel data 16
        ''' bytes. The running position is 14 + 124 + 0 + 16 = 154, so the offset stored here is
        ''' 140.
        ''' </summary>
        Public ICCProfileOffset As Int32
        Public ICCProfileSize As Int32
        Public Reserved As Int32

        Public Overrides ReadOnly Property DefaultSize As UInteger
            Get
                Return 124UI
            End Get
        End Property

        ''' <summary>
        ''' This runs after V4's ReadMore, so the fields are read in file order. For a 108-byte
        ''' header all four positions fall outside InfoHeaderSize and read as 0.
        ''' </summary>
        Protected Overrides Sub ReadMore(Data As Binary, Offset As Integer)
            MyBase.ReadMore(Data, Offset)
            Intent = I32(Data, Offset, 108)
            ICCProfileOffset = I32(Data, Offset, 112)
            ICCProfileSize = I32(Data, Offset, 116)
            Reserved = I32(Data, Offset, 120)
        End Sub

        Protected Overrides Function ToBytes() As Byte()
            ' The base chain has already filled bytes 0 to 107, so only the last four V5 fields
            ' are added here.
            Dim b() As Byte = MyBase.ToBytes()
            Array.Copy(BitConverter.GetBytes(Intent), 0, b, 108, 4)
            Array.Copy(BitConverter.GetBytes(ICCProfileOffset), 0, b, 112, 4)
            Array.Copy(BitConverter.GetBytes(ICCProfileSize), 0, b, 116, 4)
            Array.Copy(BitConverter.GetBytes(Reserved), 0, b, 120, 4)
            Return b
        End Function
    End Class

#End Region

End Class
End Namespace
