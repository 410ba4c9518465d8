Namespace RenraRia.Picture
    ''' <summary>
    ''' Stored as Integer, so 0 is the default and an unset field selects Exif.
    ''' </summary>
    Public Enum ExifType As Integer
        ''' <summary>
        ''' The original TIFF_IFD structure. Exif is compatible with TIFF and TIFF_IFD structure is still used in Exif (with added content and merged with Primary Image Description Tags)
        ''' </summary>
        Exif = 0
        ''' <summary>
        ''' Sub-structures with headers. Eventually if a structure is known, it's fast and hopefully reliable.
        ''' </summary>
        FastExif = 1
    End Enum
End Namespace
