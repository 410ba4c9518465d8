' Bit flags for what a container format offers, combined with Or, with None as zero.
Namespace RenraRia.Picture
    ''' <summary>
    ''' Flags makes ToString list combined names, e.g. &amp;H50 gives "Exif, XMP".
    ''' </summary>
    <Flags()>
    Public Enum SupportedFeatures As Integer
        None = &H0
        GDIPlus = &H1
        BitmapSource = &H2
        DPI = &H4
        ICC = &H8
        Exif = &H10
        IPTCIIM = &H20
        XMP = &H40
        Comment = &H80

        [Structure] = &H100
        WPBitmapData = &H200
    End Enum
End Namespace
