Namespace RenraRia.Picture
    ''' <summary>
    ''' Auto = 255 sets bits 0 to 7, two of which have no name, so HasFlag(Auto) needs all eight
    ''' set.
    ''' </summary>
    <Flags()>
    Public Enum ThumbType As Integer
        NoThumb = 0
        ''' <summary>
        ''' Extracts the thumbnail from Exif (Only works if the image contains Exif)
        ''' </summary>
        Exif = 1 << 0
        ''' <summary>
        ''' Extracts the Embedded Jpeg from RAW images
        ''' </summary>
        JPEG = 1 << 1
        RGB = 1 << 2
        Palette = 1 << 3
        MPO = 1 << 4

        JXR = 1 << 5

        ''' <summary>
        ''' Automatic search for a Thumbmail
        ''' </summary>
        Auto = 255
        ' Names under which other parts of the program call the same values
        All = Auto
        EXIFThumbnail = Exif
        Thumbnail = Exif
        JXRDirectoryEntry = JXR
        Preview = 1 << 6
        LargePreview = 1 << 7
    End Enum
End Namespace
