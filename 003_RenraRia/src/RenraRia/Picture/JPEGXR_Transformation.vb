' Eight JPEG XR orientation codes, where Rotate0, Landscape and Normal share zero, the unchanged
' image.
Namespace RenraRia.Picture
    Public Enum JPEGXR_Transformation As UInteger
        Rotate0 = 0
        Landscape = 0
        Normal = 0
        ''' <summary>
        ''' These numbers differ from TiffOrientation, where 1 means unchanged, so convert by name
        ''' rather than by cast.
        ''' </summary>
        MirrorVertical = 1
        MirrorHorizontal = 2
        Rotate180 = 3
        Rotate90 = 4
        MirrorHorizontalRotate90 = 5
        MirrorHorizontalRotate270 = 6
        Rotate270 = 7
    End Enum
End Namespace
