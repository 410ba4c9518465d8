' Colour models by number, with 2, 5 and 6 left unnamed.
Namespace RenraRia.Picture
    Public Enum JPEG_PhotoMetric As UShort
        None = 0
        Gray = 1
        Unknown2 = 2
        RGB = 3
        CMYK = 4
        Unknown5 = 5
        Unknown6 = 6
    End Enum
End Namespace
