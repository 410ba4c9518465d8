Namespace RenraRia.Picture
    ''' <summary>
    ''' JPEG is 0, so the full image is the default.
    ''' </summary>
    Public Enum JPEGType As Integer
        ''' <summary>
        ''' The Full JPEG
        ''' </summary>
        JPEG
        ''' <summary>
        ''' The Thumbnail
        ''' </summary>
        Thumbnail
        ' A JPEG made for the web (Save for web)
        Web
    End Enum
End Namespace
