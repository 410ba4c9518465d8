Namespace RenraRia.Picture
    Public Enum JPEGXRTAG As UShort
        ''' <summary>
        ''' Document name
        ''' </summary>
        DocumentName = &H10D
        ''' <summary>
        ''' Image Description
        ''' </summary>
        ImageDescription = &H10E
        ''' <summary>
        ''' Camera's manufacturer
        ''' </summary>
        Make = &H10F
        ''' <summary>
        ''' Camera's make and its Model
        ''' </summary>
        Model = &H110

        ''' <summary>
        ''' Software
        ''' </summary>
        Software = &H131 '  software, firmware, and the module's version


        ''' <summary>
        ''' File change date and time
        ''' </summary>
        Datetime = &H132 '  File change date and time
        ''' <summary>
        ''' Copyright Artist Name
        ''' </summary>
        Artist = &H13B '  name of the camera owner, photographer or image creator
        ''' <summary>
        ''' Computer information
        ''' </summary>
        HostComputer = &H13C ' This tag contains information about the computer used to create the image
        ''' <summary>
        ''' Page Name
        ''' </summary>
        PageName = &H11D ' This tag is not used
        ''' <summary>
        ''' Page Number
        ''' </summary>
        PageNumber = &H129 '  Page numbers of the document (in group 5 and 7 faxes)

        ''' <summary>
        ''' Copyright Information
        ''' </summary>
        Copyright = &H8298 ' The Copyright tag (whose tag number is 33432) is for copyright notice
        ''' <summary>
        ''' Copyright Holder and Rights
        ''' </summary>
        Copyright1 = &H8298 '  Right to use an image, and usage terms
        ''' <summary>
        ''' Copyright Holder and Rights
        ''' </summary>
        Copyright2 = &H8298 '  Right to use an image, and usage terms

        ''' <summary>
        ''' Rating 0 -> Unrated, 1 and 2 -> Rejected, 3 -> One star, 4 -> Two stars, 5 -> Three stars, 6 -> Four stars, 7 -> Five stars
        ''' </summary>
        Rating = &H4746 'The user-specified rating for an image 0 -> Unrated, 1 and 2 -> Rejected, 3 -> One star, 4 -> Two stars, 5 -> Three stars, 6 -> Four stars, 7 -> Five stars
        ''' <summary>
        ''' Rating as percentage 0 to 100
        ''' </summary>
        RatingPercent = &H4749 'The user-specified rating of an image. A percentage value between 0 and 100.

        ''' <summary>
        ''' XMP-Datas XML
        ''' </summary>
        XMPMetaData = &H2BC ' XMP Data (XML)
        ''' <summary>
        ''' Exif-MetaData
        ''' </summary>
        ExifMetaData = &H8769 '  pointer to the Exif-related data
        ''' <summary>
        ''' ICC-Profile
        ''' </summary>
        ICCProfile = &H8773 ' Contains an ICC profile
        ''' <summary>
        ''' GPS-MetaData
        ''' </summary>
        GPSMetaData = &H8825 '  pointer to the GPS data 
        ''' <summary>
        ''' Pixel format
        ''' </summary>
        PixelFormat = &HBC01
        ''' <summary>
        ''' Image transformation
        ''' </summary>
        Transformation = &HBC02
        ''' <summary>
        ''' Uncompressed
        ''' </summary>
        Uncompressed = &HBC03
        ''' <summary>
        ''' Image type
        ''' </summary>
        ImageType = &HBC04
        ''' <summary>
        ''' Image width
        ''' </summary>
        ImageWidth = &HBC80 ' Width of the image in pixels
        ''' <summary>
        ''' Image height
        ''' </summary>
        ImageHeight = &HBC81 ' Height of the image in pixels
        ''' <summary>
        ''' X resolution
        ''' </summary>
        WidthResolution = &HBC82 ' Horizontal resolution of the original image in dots per inch.
        ''' <summary>
        ''' Y resolution
        ''' </summary>
        HeightResolution = &HBC83 ' Vertical resolution of the original image in dots per inch.

        ''' <summary>
        ''' Not used
        ''' </summary>
        ImageOffset = &HBCC0
        ''' <summary>
        ''' Not used
        ''' </summary>
        ImageByteCount = &HBCC1
        ''' <summary>
        ''' Not used
        ''' </summary>
        AlphaOffset = &HBCC2
        ''' <summary>
        ''' Not used
        ''' </summary>
        AlphaByteCount = &HBCC3
        ''' <summary>
        ''' Not used
        ''' </summary>
        ImageDataDiscard = &HBCC4
        ''' <summary>
        ''' Not used
        ''' </summary>
        AlphaDataDiscard = &HBCC5

        ''' <summary>
        ''' Padding is used for re-write suport
        ''' </summary>
        Padding = &HEA1C
        ' Names under which other parts of the program call the same values
        Unknown = &H0
        ExifIFDPointer = ExifMetaData
        ExifIFDOffset = ExifMetaData
        GPSInfoIFDPointer = GPSMetaData
        GPSInfoIFDOffset = GPSMetaData
        IPTCNAA = &H83BB
    End Enum
End Namespace
