Namespace RenraRia.Picture
    ''' <summary>
    ''' Tiff EP Stereo STIM
    ''' </summary>
    Public Enum StimTag As UShort
        StimVersion = &H0 ' All 4 Bytes of "0001"
        ''' <summary>
        ''' 20 bytes is the 19 characters of "YYYY:MM:DD HH:MM:SS" plus a NUL.
        ''' </summary>
        ApplicationData = &H1 ' DateTime <Length 20 Bytes>
        ImageArrangement = &H2 ' ULong
        ImageRotation = &H3 ' ULong
        ''' <summary>
        ''' Two doubles take 16 bytes, too many for the 4 byte inline field.
        ''' </summary>
        ScalingFactor = &H4 ' 2 Double
        CropSizeX = &H5 ' ULong
        CropSizeY = &H6 ' ULong
        CropOffsetX = &H7 ' ULong
        CropOffsetY = &H8 ' ULong
        ViewType = &H9 ' ULong
        RepresentativeImage = &HA ' ULong
        ConvergenceBaseImage = &HB ' ULong
        AssumedDisplaySize = &HC '  ULong
        AssumedViewDistance = &HD '  ULong
        RepresentativeDisparityNear = &HE '  ULong
        RepresentativeDisparityFar = &HF '  ULong
        InitialDisplayEffect = &H10 '  ULong
        ConvergenceDistance = &H11 '  ULong
        CameraArrangementInterval = &H12 '  ULong
        ShootingCount = &H13 '  ULong
        ' Names under which other parts of the program call the same values
        ViewPointImage = RepresentativeImage
    End Enum
End Namespace
