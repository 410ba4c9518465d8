Namespace RenraRia.Picture
    ''' <summary>
    ''' No member has 7. Codes from 32803 upward exceed Short, hence the UShort base. A 0 sample is
    ''' white under WhiteIsNull and black under BlackIsNull. LinearRAW shares 34892 with
    ''' TIFF_Compression.JPEGLossy, but the two values come from different tags.
    ''' </summary>
    Public Enum TIFF_PhotoMetricInterpretation As UShort
        ''' <summary>
        ''' min value is white (Bilevel and grayscale images: ‘0’ is imaged as white). TIFF 6 - Extensions
        ''' </summary>
        WhiteIsNull = 0
        ''' <summary>
        ''' min value is black (Bilevel and grayscale images: ‘0’ is imaged as black). TIFF 6 - Extensions
        ''' </summary>
        BlackIsNull = 1
        ''' <summary>
        ''' RGB value - TIFF 6 - Full Colour
        ''' </summary>
        RGB = 2
        ''' <summary>
        ''' Palette color - TIFF 6
        ''' </summary>
        Palette = 3
        ''' <summary>
        ''' Transparency Mask - TIFF 6
        ''' </summary>
        Mask = 4
        ''' <summary>
        ''' Separated values, usually CMYK (Ink 0=100%=Max) - TIFF 6
        ''' </summary>
        CMYK = 5
        ''' <summary>
        ''' CCIR 601-1, YCbCr - TIFF 6
        ''' </summary>
        YcBCr = 6
        ''' <summary>
        ''' 1976 CIE L*a*b* - TIFF 6
        ''' </summary>
        CieLab = 8
        ''' <summary>
        ''' ICC L*a*b* Color Image Encodings
        ''' </summary>
        ICCLab = 9
        ''' <summary>
        ''' ITU L*a*b*
        ''' </summary>
        ITULab = 10
        ''' <summary>
        ''' Color Filter Array (CFA) - TIFF/EP (ISO 12234-2)
        ''' </summary>
        ColorFilterArray = 32803
        ''' <summary>
        ''' LogL - SGI LogL (single channel Luminance)
        ''' </summary>
        LogL = 32844
        ''' <summary>
        ''' LogLuv - SGI LogLuv High Dynamic Range
        ''' </summary>
        LogLUV = 32845
        ''' <summary>
        ''' Sequential Color Filter - TIFF/EP (ISO 12234-2)
        ''' </summary>
        SequentialColorFilter = 32892
        ''' <summary>
        ''' Linear RAW - DNG Adobe Digital Negative file format
        ''' </summary>
        LinearRAW = 34892
        ''' <summary>
        ''' Depth Map (Linear Scaled)
        ''' </summary>
        DepthMap = 51177
    End Enum
End Namespace
