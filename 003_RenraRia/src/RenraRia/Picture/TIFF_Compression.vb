Namespace RenraRia.Picture
    ''' <summary>
    ''' No member has 0, so an unset field holds a value with no name. The UShort base is needed for
    ''' codes above 32767, such as JPEGLossy 34892. CCITT_T4/CCITT_Fax3, CCITT_T6/CCITT_Fax4 and
    ''' ThumbJpeg/OldJpeg are alias pairs, so Enum.GetName returns either name.
    ''' </summary>
    Public Enum TIFF_Compression As UShort
        ''' <summary>
        ''' No Compressions - TIFF 6.0
        ''' </summary>
        None = 1
        ''' <summary>
        ''' CCITT modified Huffman RLE - TIFF 6.0
        ''' </summary>
        CCITTRLE = 2
        ''' <summary>
        ''' CCITT Group 3 Fax Encoding - TIFF 6.0 (T.4)
        ''' </summary>
        CCITT_T4 = 3
        ''' <summary>
        ''' CCITT Group 3 Fax Encoding - TIFF 6.0 (T.4)
        ''' </summary>
        CCITT_Fax3 = 3
        ''' <summary>
        ''' CCITT Group 4 Fax Encoding - TIFF 6.0 (T.6)
        ''' </summary>
        CCITT_T6 = 4
        ''' <summary>
        ''' CCITT Group 4 Fax Encoding - TIFF 6.0 (T.6)
        ''' </summary>
        CCITT_Fax4 = 4
        ''' <summary>
        ''' LZW - TIFF 6.0 - Use this value for TIFF 5 LZW.
        ''' </summary>
        LZW = 5
        ''' <summary>
        ''' O'LD JPEG Format - TIFF 6.0
        ''' </summary>
        ThumbJpeg = 6
        ''' <summary>
        ''' O'LD JPEG Format - TIFF 6.0
        ''' </summary>
        OldJpeg = 6
        ''' <summary>
        ''' JPEG - TIFF 6.0 (new style JPEG)
        ''' </summary>
        Jpeg = 7
        ''' <summary>
        ''' NeXT 2-bit RLE
        ''' </summary>
        [Next] = 32766
        ''' <summary>
        ''' CCITT RLE with word alignment
        ''' </summary>
        CCITT_RLEW = 32771
        ''' <summary>
        ''' PackBits Compression, Apple Macintosh RLE
        ''' </summary>
        PackBits = 32773
        ''' <summary>
        ''' ThunderScan RLE
        ''' </summary>
        ThunderScan = 32809
        ''' <summary>
        ''' IT8 CT w/padding
        ''' </summary>
        IT8CTPAD = 32895
        ''' <summary>
        ''' IT8 Linework RLE
        ''' </summary>
        IT8LW = 32896
        ''' <summary>
        ''' IT8 Monochrome picture
        ''' </summary>
        IT8MP = 32897
        ''' <summary>
        ''' IT8 Binary Line Art
        ''' </summary>
        IT8BL = 32898
        ''' <summary>
        ''' Pixar companded 10bit LZW
        ''' </summary>
        PIXARFilm = 32908
        ''' <summary>
        ''' Pixar companded 11bit ZIP
        ''' </summary>
        PIXARLog = 32909
        ''' <summary>
        ''' Deflate (ZLib) Compression, Adobe Flate - Adobe, Inc.
        ''' </summary>
        Deflate = 32946
        ''' <summary>
        ''' Adobe_Deflate 8 and Deflate 32946 both mark deflate data; files use either code.
        ''' </summary>
        Adobe_Deflate = &H8
        ''' <summary>
        ''' DCS - Kodak DCS encoding
        ''' </summary>
        DCS = 32947
        ''' <summary>
        ''' JBIG
        ''' </summary>
        JBIG = 34661
        ''' <summary>
        ''' SGILog - Silicon Graphics, Inc.
        ''' </summary>
        SGILog = 34676
        ''' <summary>
        ''' SGILog 24 bits per pixel - Silicon Graphics, Inc.
        ''' </summary>
        SGILog24 = 34677
        ''' <summary>
        ''' Jpeg 2000
        ''' </summary>
        JP2000 = 34712
        ''' <summary>
        ''' JPEG (new) - Lossy JPEG used in DNG images
        ''' </summary>
        JPEGLossy = 34892
        ' Names under which other parts of the program call the same values
        JPEG_old = OldJpeg
        JPEG_new = Jpeg
        ' Internal value
        Tiled = &H7FFF ' internal: data in tiles
    End Enum
End Namespace
