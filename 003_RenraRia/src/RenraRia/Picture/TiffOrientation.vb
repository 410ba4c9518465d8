Namespace RenraRia.Picture
    ''' <summary>
    ''' None = 0 lies outside the 1 to 8 range and marks an undefined orientation. Normal, Landscape
    ''' and Rotate0 share 1. Values 5 to 8 swap width and height on display.
    ''' </summary>
    Public Enum TiffOrientation As UShort
        ''' <summary>
        ''' Undefined for no Rotation Does'n rotate
        ''' </summary>
        None = 0
        ''' <summary>
        ''' Does'n rotate
        ''' </summary>
        Normal = 1
        ''' <summary>
        ''' Does'n rotate
        ''' </summary>
        Landscape = 1
        ''' <summary>
        ''' Does'n rotate
        ''' </summary>
        Rotate0 = 1
        ''' <summary>
        ''' Horizontal flip
        ''' </summary>
        MirrorHorizontal = 2
        ''' <summary>
        ''' Rotate 180
        ''' </summary>
        Rotate180 = 3
        ''' <summary>
        ''' Vertical flip
        ''' </summary>
        MirrorVertical = 4
        ''' <summary>
        ''' Rotate 90 CCW horizontal flip
        ''' </summary>
        MirrorHorizontalRotate270 = 5
        ''' <summary>
        ''' Rotate 90 CW
        ''' </summary>
        Rotate90 = 6
        ''' <summary>
        ''' Rotate 90 CW horizontal flip
        ''' </summary>
        MirrorHorizontalRotate90 = 7
        ''' <summary>
        ''' Rotate 90 CCW
        ''' </summary>
        Rotate270 = 8
        ' Names under which other parts of the program call the same values
        Unknown = None
        TopLeft = Normal
        top_left = Normal
    End Enum
End Namespace
