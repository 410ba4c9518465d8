Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports RenraRia.Color.ColorSpace
Imports RenraRia.Color.ColorSpace.ICC
Imports RenraRia.Picture

' https://www.fileformat.info/format/wbmp/egff.htm
' Adobe dev
''' <summary>
''' Windows bitmap file format class
''' </summary>
Namespace RenraRia.Picture
Partial Public Class BMP
    Implements MetaPicture

#Region "Enums"

    ''' <summary>
    ''' Error numbers
    ''' </summary>
    Public Enum ErrNumber

        ''' <summary>
        ''' Unrecoverable system error
        ''' </summary>
        SystemError

        ''' <summary>
        ''' The DPI values are not supported
        ''' </summary>
        DPI

        ''' <summary>
        ''' Unknown decode uncompressed error
        ''' </summary>
        DecodeUncompressed

        ''' <summary>
        ''' Unknown decode RLE4 compressed error
        ''' </summary>
        DecodeCompressedRLE4

        ''' <summary>
        ''' Unknown decode RLE8 compressed error
        ''' </summary>
        DecodeCompressedRLE8

        ''' <summary>
        ''' RLE4 compression line overflow.
        ''' </summary>
        EncodeRLE4LineOverflow = 5

        ''' <summary>
        ''' RLE8 compression line overflow.
        ''' </summary>
        EncodeRLE8LineOverflow = 6

    End Enum

    ''' <summary>
    ''' Bitmap compression mode
    ''' </summary>
    Public Enum BitmapCompressionMode
        ''' <summary>
        ''' These numbers are the raw values stored in the header's Compression field, so they must
        ''' not be renumbered.
        ''' </summary>
        RGB = 0
        RLE8 = 1
        RLE4 = 2
        BitFields = 3
        JPEG = 4
        PNG = 5
        AlphaBitFields = 6
        CMYK = 11
        CMYKRLE8 = 12
        CMYKRLE4 = 13
        ' Names under which other parts of the program call the same values
        BI_RGB = RGB
        BI_RLE8 = RLE8
        BI_RLE4 = RLE4
        BI_BITFIELDS = BitFields
        BI_JPEG = JPEG
        BI_PNG = PNG
        BI_ALPHABITFIELDS = AlphaBitFields
        BI_CMYK = CMYK
    End Enum

#End Region

#Region "Properties"

#Region "Public"

#Region "Events"

    ''' <summary>
    ''' Handles the change of the Raw or ICC Profile data
    ''' </summary>
    ''' <param name="smI">The sender of this value changed</param>
    Public Delegate Sub DataChangedEventHandler(smI As BMP)

    ''' <summary>
    ''' Handles the change of an exif value
    ''' </summary>
    ''' <param name="smI">The sender of this value changed</param>
    Public Delegate Sub ValueChangedEventHandler(smI As BMP)

#End Region 'Events

#End Region 'Public

#Region "Private"

    ''' <summary>
    ''' The values are powers of two so they can be combined and tested with And; None is the empty
    ''' set.
    ''' </summary>
    <Flags>
    Protected Enum DirtyFlags
        None = 0
        Manual = 1
        Image = 2
        DPI = 4
        ICC = 8
    End Enum

#End Region

#Region "Friend"

    ''' <summary>
    ''' These are the codes that follow a zero byte in an RLE stream.
    ''' </summary>
    Private Enum RLEEscape As Byte
        EndOfLine = 0
        EndOfBitmap = 1
        Delta = 2
    End Enum

    ''' <summary>
    ''' Example: in 555 red is bits 10 to 14 (&amp;H7C00), while in 565 green widens to 6 bits, bits
    ''' 5 to 10 (&amp;H7E0).
    ''' </summary>
    Public Enum BitFieldMask As UInt32

        Red15Bit555 = &H7C00
        Green15Bit555 = &H3E0
        Blue15Bit555 = &H1F
        Red16Bit565 = &HF800
        Green16Bit565 = &H7E0
        Blue16Bit565 = &H1F
        Red32Bit = &HFF0000
        Green32Bit = &HFF00
        Blue32Bit = &HFF
        ''' <summary>
        ''' The UI suffix keeps the literal unsigned; plain &amp;HFF000000 is a negative Integer and
        ''' does not fit a UInt32 enum.
        ''' </summary>
        Alpha32Bit = &HFF000000UI
        ''' <summary>
        ''' In the 555 layout the spare top bit (&amp;H8000) carries alpha.
        ''' </summary>
        Alpha16Bit = &H8000
    End Enum

#End Region

#End Region

#Region "Methods"

#Region "Friend"

    ''' <summary>
    ''' Structure used when loading and saving the info header.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=2, Size:=124)>
    Private Class InfoHeaderStructure

        Public Enum eColorSpaceType
            Calibrated_RGB = 0
            Device_RGB = 1
            Device_CMYK = 2
        End Enum

        ''' <summary>
        ''' The layout is sequential with Pack 2, so declaration order decides each field's byte
        ''' position; keep the order in step with these offsets.
        ''' </summary>
        <FieldOffset(0)>
        <MarshalAs(UnmanagedType.U4)>
        Public InfoHeaderSize As Int32
        <FieldOffset(4)>
        <MarshalAs(UnmanagedType.I4)>
        Public ImageWidth As Int32
        <FieldOffset(8)>
        <MarshalAs(UnmanagedType.I4)>
        Public ImageHeight As Int32
        <FieldOffset(12)>
        <MarshalAs(UnmanagedType.U2)>
        Public Planes As Int16
        <FieldOffset(14)>
        <MarshalAs(UnmanagedType.U2)>
        Public BitsPerPixel As Int16
        ''' <summary>
        ''' The enum is marshalled as four bytes at offset 16.
        ''' </summary>
        <FieldOffset(16)>
        <MarshalAs(UnmanagedType.U4)>
        Public Compression As BitmapCompressionMode
        <FieldOffset(20)>
        <MarshalAs(UnmanagedType.U4)>
        Public ImageSize As Int32
        <FieldOffset(24)>
        <MarshalAs(UnmanagedType.I4)>
        Public XPixelPerMeter As Int32
        <FieldOffset(28)>
        <MarshalAs(UnmanagedType.I4)>
        Public YPixelPerMeter As Int32
        <FieldOffset(32)>
        <MarshalAs(UnmanagedType.U4)>
        Public PaletteColorCount As Int32
        <FieldOffset(36)>
        <MarshalAs(UnmanagedType.U4)>
        Public PaletteColorImportant As Int32
        <FieldOffset(40)>
        <MarshalAs(UnmanagedType.U4)>
        Public RedChannelBitMask As Int32
        <FieldOffset(44)>
        <MarshalAs(UnmanagedType.U4)>
        Public GreenChannelBitMask As Int32
        <FieldOffset(48)>
        <MarshalAs(UnmanagedType.U4)>
        Public BlueChannelBitMask As Int32
        <FieldOffset(52)>
        <MarshalAs(UnmanagedType.U4)>
        Public AlphaChannelBitMask As Int32
        <FieldOffset(56)>
        <MarshalAs(UnmanagedType.U4)>
        Public ColorSpaceType As Int32
        ''' <summary>
        ''' The 36 bytes fill offsets 60 to 95, which is why the next field sits at 96.
        ''' </summary>
        <FieldOffset(60)>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=36)>
        Public ColorSpaceEndPoints() As Byte
        <FieldOffset(96)>
        <MarshalAs(UnmanagedType.U4)>
        Public GammaForRedChannel As eColorSpaceType
        <FieldOffset(100)>
        <MarshalAs(UnmanagedType.U4)>
        Public GammaForGreenChannel As Int32
        <FieldOffset(104)>
        <MarshalAs(UnmanagedType.U4)>
        Public GammaForBlueChannel As Int32
        <FieldOffset(108)>
        <MarshalAs(UnmanagedType.U4)>
        Public Intent As Int32
        <FieldOffset(112)>
        <MarshalAs(UnmanagedType.U4)>
        Public ICCProfileOffset As Int32
        <FieldOffset(116)>
        <MarshalAs(UnmanagedType.U4)>
        Public ICCProfileSize As Int32
        <FieldOffset(120)>
        <MarshalAs(UnmanagedType.U4)>
        Public Reserved As Int32

        Public Sub New()

            ' The size comes from BitmapInfoHeaderV5 rather than from this class, so Type() only
            ' gives a known version if that size is one of the values listed there.
            InfoHeaderSize = Marshal.SizeOf(GetType(BitmapInfoHeaderV5))
            ImageWidth = 0
            ImageHeight = 0
            ' The bitmap format requires exactly one colour plane.
            Planes = 1
            BitsPerPixel = 0
            ImageSize = 0
            PaletteColorCount = 0
            PaletteColorImportant = 0
            RedChannelBitMask = 0
            GreenChannelBitMask = 0
            BlueChannelBitMask = 0
            AlphaChannelBitMask = 0
            ColorSpaceType = 0
            ' VB's ReDim takes the upper bound, so 35 gives 36 bytes, matching SizeConst; the
            ' array must exist at that length before marshalling.
            ReDim ColorSpaceEndPoints(35)
            GammaForRedChannel = eColorSpaceType.Calibrated_RGB
            GammaForGreenChannel = 0
            GammaForBlueChannel = 0
            Intent = 0
            ICCProfileOffset = 0
            ICCProfileSize = 0
            Reserved = 0
        End Sub

        Public Enum InfoType
            Unknown = -1
            Windows2 = 0
            OS2 = 1
            Windows3 = 2
            Adobe2 = 3
            Adobe3 = 4
            Windows4 = 5
            Windows5 = 6
            ''' <summary>
            ''' Standard is an alias of the 40-byte Windows3 header, not a separate version.
            ''' </summary>
            Standard = Windows3
        End Enum

        Public Function Type() As InfoType
            ' Window 3.1 = 40
            ' OS/2 1.x or Window NT = 12 (used with 1 bit monochrome or 4 bit color, and 24 bit true color)
            ' Win 95/98/2000 = 40
            ' Win/OS2 2.x = 64
            ' Adobe = 52 (extended with four color bitmasks corresponding to RGBA)
            ' Adobe = 56 (extended with five color bitmasks corresponding to RGBA plus CMYK)
            ' WindowsXP = 108
            ' WindowsVista = 124
            Select Case Me.InfoHeaderSize
                ' Any header size not listed falls through to Unknown.
                Case 12
                    Return InfoType.Windows2
                Case 64
                    Return InfoType.OS2
                Case 40
                    Return InfoType.Windows3
                Case 52
                    Return InfoType.Adobe2
                Case 56
                    Return InfoType.Adobe3
                Case 108
                    Return InfoType.Windows4
                Case 124
                    Return InfoType.Windows5
            End Select
            Return InfoType.Unknown
        End Function

    End Class

#End Region

#End Region

End Class
End Namespace
