' Names the two TIFF byte orders, II little-endian and MM big-endian.
Namespace RenraRia.Types
    Public Enum eByteOrder
        II
        MM
    End Enum
End Namespace
