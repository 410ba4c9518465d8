Namespace RenraRia.Picture
    ''' <summary>
    ''' Image data format field of an MP entry; JPEG is its only value.
    ''' </summary>
    Public Enum MPFileFormat As UInteger
        JPEG = 0
    End Enum

    ''' <summary>
    ''' The type code is the low 24 bits of an MP entry attribute, so mask with &amp;HFFFFFF before
    ''' comparing. Class1/VGA and Class2/FullHD are alias pairs.
    ''' </summary>
    Public Enum MPTypeCode As UInteger
        ''' <summary>
        ''' Baseline MP Primary Image
        ''' </summary>
        Baseline_MP_PrimaryImage = &H30000
        LargeThumbnailClass1 = &H10001
        LargeThumbnailClass2 = &H10002
        ''' <summary>
        ''' Large Thumbnail (VGA equivalent)
        ''' </summary>
        LargeThumbnailVGA = &H10001
        ''' <summary>
        ''' Large Thumbnail (full HD equivalent)
        ''' </summary>
        LargeThumbnailFullHD = &H10002

        ''' <summary>
        ''' Multi-Frame Image (Panorama)
        ''' </summary>
        MultiFrameImagePanorama = &H20001
        ''' <summary>
        ''' Multi-Frame Image (Disparity)
        ''' </summary>
        MultiFrameImageDisparity = &H20002
        ''' <summary>
        ''' Multi-Frame Image (Multi-Angle)
        ''' </summary>
        MultiFrameImageMultiAngle = &H20003

        ''' <summary>
        ''' Undefined
        ''' </summary>
        Undefined = &H0
        ' Names under which other parts of the program call the same values
        Baseline_MPIndex = Baseline_MP_PrimaryImage
        JPEG_Baseline = Baseline_MP_PrimaryImage
        JPEG_Large_Thumbnail = LargeThumbnailClass1
        LargeThumbnail_Class1 = LargeThumbnailClass1
        LargeThumbnail_Class2 = LargeThumbnailClass2
        MultiFrame_Panorama = MultiFrameImagePanorama
        MultiFrame_Disparity = MultiFrameImageDisparity
        MultiFrame_Separate = MultiFrameImageMultiAngle
    End Enum
End Namespace
