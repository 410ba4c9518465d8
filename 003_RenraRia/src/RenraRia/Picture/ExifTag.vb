Namespace RenraRia.Picture
    ''' <summary>
    ''' Tag numbers are 16 bit because a TIFF IFD entry stores its tag as an unsigned short. A
    ''' number is only unique inside one IFD. This list mixes main, Exif, GPS and interoperability
    ''' tags, so a value means nothing without the IFD it was read from.
    ''' </summary>
    Public Enum ExifTag As UShort
        ''' <summary>
        ''' Values &amp;H0 to &amp;H2 come from the GPS and interoperability IFDs. They collide with
        ''' GPSTag members of the same number, e.g. InterOperabilityIndex and GPSTag.LatitudeRef are
        ''' both 1.
        ''' </summary>
        VersionID = &H0 '  GPS tag version
        InterOperabilityIndex = &H1
        InterOperabilityVersion = &H2
        ProcessingSoftware = &HB ' The company and the detailed model name and version ID of the software that processed this image
        ''' <summary>
        ''' NewSubfileType is a bit field; bit 0 set marks a reduced resolution copy such as a
        ''' thumbnail.
        ''' </summary>
        NewSubfileType = &HFE '  A general indication
        SubfileType = &HFF '  A general indication of the kind of data contained in this subfile.
        ImageWidth = &H100 '  width of the picture
        ImageLength = &H101 '  height of the picture
        BitsPerSample = &H102 '  Number of bits for each color
        ''' <summary>
        ''' Values are listed in TIFF_Compression; a JPEG thumbnail in IFD1 carries 6.
        ''' </summary>
        Compression = &H103 '  Compression not set, Huffman or JPEG
        ''' <summary>
        ''' Values are listed in TIFF_PhotoMetricInterpretation, where RGB is 2.
        ''' </summary>
        PhotometricInterpretation = &H106 '  Usually RGB
        Thresholding = &H107 '  Grayscale transform
        CellWidth = &H108 '  Width of the dithering cell
        CellLength = &H109 '  Length of the dithering cell
        FillOrder = &H10A '  The logical order of bits within a byte

        DocumentName = &H10D ' Document name
        ImageDescription = &H10E '  not used
        Make = &H10F '  camera's manufacturer
        Model = &H110 '  camera's make and its model
        ''' <summary>
        ''' StripOffsets and StripByteCounts pair by index: strip n starts at offset n and spans
        ''' byte count n, so both arrays hold the same number of entries.
        ''' </summary>
        StripOffsets = &H111 '  Byte number of each stripe
        ''' <summary>
        ''' Values 1 to 8 are listed in TiffOrientation; 5 to 8 swap width and height on display.
        ''' </summary>
        Orientation = &H112 ' orientation of the image, one of 8 values

        SamplesPerPixel = &H115 '  Number of color components per pixel.
        RowsPerStrip = &H116 '  Number of rows per strip (or stripe)
        StripByteCounts = &H117 '  Number of bytes in this strip (after compression)
        MinSampleValue = &H118 '  Obsolete
        MaxSampleValue = &H119 '  Obsolete
        ''' <summary>
        ''' XResolution and YResolution are rationals whose unit comes from ResolutionUnit, where 2
        ''' means inch and 3 centimetre. Example: 72/1 with unit 2 is 72 dpi.
        ''' </summary>
        XResolution = &H11A '  Pixels/Resolution in x
        YResolution = &H11B '  Pixels/Resolution in y
        PlanarConfiguration = &H11C '  R plane, G plane, B plane
        PageName = &H11D ' This tag is not used
        XPosition = &H11E ' X position of the image
        YPosition = &H11F ' Y position of the image

        FreeOffsets = &H120 '  Free offsets
        FreeByteCounts = &H121 '  Free byte counts

        GrayResponseUnit = &H122
        GrayResponseCurve = &H123
        T4Options = &H124 '  Fax group 3 options
        T6Options = &H125 '  Fax group 4 options

        ResolutionUnit = &H128 '  Units of resolutions
        PageNumber = &H129 '  Page numbers of the document (in group 5 and 7 faxes)
        TransferFunction = &H12D '  color space transfer function
        Software = &H131 '  software, firmware, and the module's version
        ''' <summary>
        ''' DateTime, DateTimeOriginal and DateTimeDigitized hold ASCII "YYYY:MM:DD HH:MM:SS" plus a
        ''' NUL, 20 bytes in all. Fractions and offsets live in the SubsecTime and OffsetTime tags.
        ''' </summary>
        DateTime = &H132 '  File change date and time
        Artist = &H13B '  name of the camera owner, photographer or image creator
        HostComputer = &H13C ' This tag contains information about the computer used to create the image
        Predictor = &H13D ' A predictor is used to store the difference between the value of adjacent locations in the image
        WhitePoint = &H13E ' Chromaticity of the white point of the image
        PrimaryChromaticities = &H13F '  Chromaticity of the color primaries of the image
        ColorMap = &H140 '  colormap used
        HalfToneHints = &H141
        TileWidth = &H142 '  Tile width in pixels
        TileLength = &H143 '  Tile length in pixels
        TileOffsets = &H144 ' Offsets of tile within the image file
        TileByteCounts = &H145 '  byte counts of compressed tiles
        SubIFDS = &H14A
        InkSet = &H14C '  information about the ink names and the number of inks
        InkNames = &H14D '  The name of each ink used in a separation
        NumberOfInks = &H14E '  Number of inks
        DotRange = &H150
        TargetPrinter = &H151
        ExtraSamples = &H152 ' Number of extra samples per pixel
        SampleFormat = &H153 '  Unsigned integer, 2's complement...
        SMinSampleValue = &H154 '  minimum sample value
        SMaxSampleValue = &H155 '  maximum sample value
        TransferRange = &H156 ' Expands the range of the TransferFunction
        ClipPath = &H157 ' Path Data
        Indexed = &H15A
        JPEGTables = &H15B
        OPIProxy = &H15F
        JPEGProc = &H200 '  JPEG proc
        ''' <summary>
        ''' JPEGInterchangeFormat gives the offset of the thumbnail's SOI and
        ''' JPEGInterchangeFormatLength its byte count; both are needed to cut the thumbnail out.
        ''' </summary>
        JPEGInterchangeFormat = &H201 ' JPEG SOI offset
        JPEGInterchangeFormatLength = &H202 '  JPEG data length
        JPEGRestartInterval = &H203
        JPEGLosslessPredictors = &H205
        JPEGPointTransforms = &H206
        JPEGQTables = &H207
        JPEGDCTables = &H208
        JPEGACTables = &H209

        YcbCrCoefficients = &H211
        YCbCrSubSampling = &H212
        YCbCrPositioning = &H213
        ReferenceBlackWhite = &H214 '  colorimetry info

        XMP = &H2BC ' XMP Data (XML)
        RelatedImageFileFormat = &H1000 'Related Images
        RelatedImageWidth = &H1001 'Related Images
        RelatedImageHeight = &H1002 'Related Images

        Rating = &H4746 'The user-specified rating for an image 0 -> Unrated, 1 and 2 -> Rejected, 3 -> One star, 4 -> Two stars, 5 -> Three stars, 6 -> Four stars, 7 -> Five stars
        StitchInfo = &H4748
        RatingPercent = &H4749 'The user-specified rating of an image. A percentage value between 0 and 100.

        MSThumbnail = &H501B
        MSThumbnailCompression = &H5023
        MSThumbnailXResolution = &H502D
        MSThumbnailYResolution = &H502E
        MSResolutionUnit = &H5030
        MSInterOperabilityIndex = &H5041
        MSInterOperabilityVersion = &H5042

        ImageID = &H800D
        TIFF_EPCFARepeatPatternDim = &H828D '  frequency information for the camera's color
        TIFF_EPCFAPattern = &H828E '  pattern is in the image

        BatteryLevel = &H828F '  power supply

        Copyright = &H8298 ' The Copyright tag (whose tag number is 33432) is for copyright notice
        Copyright1 = &H8298 '  Right to use an image, and usage terms
        Copyright2 = &H8298 '  Right to use an image, and usage terms
        ''' <summary>
        ''' ExposureTime and FNumber are rationals, e.g. 1/250 for 1/250 s or 28/10 for f/2.8.
        ''' </summary>
        ExposureTime = &H829A '  shutter speed at the time image capture
        FNumber = &H829D '  The actual F-number(F-stop)
        IPTCIIM = &H83BB
        RasterPadding = &H84E3
        BitsPerRunLength = &H84E4
        BitsPerExtendedRunLength = &H84E5

        ImageColorIndicator = &H84E7
        BackgroundColorIndicator = &H84E8
        PixelIntensityRange = &H84EB
        TransparencyIndicator = &H84EC
        HCUsage = &H84EE
        IPTCIIM2 = &H8568
        PhotoshopSettings = &H8649
        ''' <summary>
        ''' ExifIFDPointer, GPSInfoIFDPointer and InteroperabilityIFDPointer hold an offset to a sub
        ''' IFD rather than data. If a rewrite moves that IFD, the offset has to be updated with it.
        ''' </summary>
        ExifIFDPointer = &H8769 '  pointer to the Exif-related data
        ICCProfile = &H8773 ' Contains an ICC profile
        ExposureProgram = &H8822 '  exposure program used to shoot
        SpectralSensitivity = &H8824 ' for each channel
        GPSInfoIFDPointer = &H8825 '  pointer to the GPS data
        ''' <summary>
        ''' ISOSpeedRatings and PhotographicSensitivity are two names for &amp;H8827.
        ''' </summary>
        ISOSpeedRatings = &H8827
        PhotographicSensitivity = &H8827
        OECF = &H8828
        Interlace = &H8829
        TimeZoneOffset = &H882A ' Defines the time zone for the DateTimeOriginal et al tags
        SelfTimerMode = &H882B ' Self Timer Mode
        SensitivityType = &H8830
        StandardOutputSensitivity = &H8831
        RecommendedExposureIndex = &H8832
        ISOSpeed = &H8833
        ISOSpeedLatitudeyyy = &H8834
        ISOSpeedLatitudezzz = &H8835
        ExifVersion = &H9000 '  Exif version number
        DateTimeOriginal = &H9003 'the date and time when the original image data was generated
        DateTimeDigitized = &H9004 '  * when the image was made digital
        OffsetTime = &H9010 'The offset (+HH:MM, -HH:MM or +00:00) applied to the DateTime Tag
        OffsetTimeOriginal = &H9011 'The offset to the DateTimeOriginal
        OffsetTimeDigitized = &H9012 'The offset to the DateTimeDigitized
        ComponentsConfiguration = &H9101
        CompressedBitsPerPixel = &H9102
        ''' <summary>
        ''' ShutterSpeedValue and ApertureValue are APEX values: exposure time is 2^-value seconds
        ''' and the F-number is 2^(value/2). Example: 7 gives 1/128 s, and 4 gives f/4.
        ''' </summary>
        ShutterSpeedValue = &H9201 '  shutter speed
        ApertureValue = &H9202 '  aperture
        BrightnessValue = &H9203 '  brightness
        ExposureBiasValue = &H9204 '  exposure bias
        MaxApertureValue = &H9205 '  maximum lens aperture
        SubjectDistance = &H9206 '  distance to focus point
        MeteringMode = &H9207 '  metering mode
        LightSource = &H9208 '  kind of light source
        Flash = &H9209 '  flash status
        FocalLength = &H920A '  lens focal length
        FlashEnergy = &H920B
        Noise = &H920D
        ImageNumber = &H9211
        SecurityClassification = &H9212 ' 	Specified the security classification level for an image
        ImageHistory = &H9213 ' 	Specifies the Image editing software history
        SubjectArea = &H9214 ' 	Location and area of main subject
        TIFF_EPStandardID = &H9216 '  describe the version of TIFF/EP that the file follows
        ''' <summary>
        ''' MakerNotes is stored as UNDEFINED bytes in a maker specific layout. Offsets inside it
        ''' may be relative to the file start, so moving the block can break them.
        ''' </summary>
        MakerNotes = &H927C ' This tag contains information for each camera model
        UserComment = &H9286 ' Stores user comment
        SubsecTime = &H9290 ' Fractions of seconds for DateTime
        SubSecTimeOriginal = &H9291 '  for DateTimeOriginal
        SubSecTimeDigitized = &H9292 '  for DateTimeDigitized
        ''' <summary>
        ''' TIFF_EP tags from &amp;H920B to &amp;H9217 are TIFF/EP numbers for Exif tags that sit
        ''' &amp;H1000 higher, e.g. TIFF_EPFocalPlaneXResolution &amp;H920E and
        ''' FocalPlaneXResolution &amp;HA20E. TIFF_EPFlashEnergy shares &amp;H920B with FlashEnergy,
        ''' and TIFF_EPSubjectLocation shares &amp;H9214 with SubjectArea.
        ''' </summary>
        TIFF_EPFlashEnergy = &H920B
        TIFF_EPSpatialFrequencyResponse = &H920C '  to specify the camera's spatial frequency table and a color
        TIFF_EPFocalPlaneXResolution = &H920E '  horizontal pixel density
        TIFF_EPFocalPlaneYResolution = &H920F '  vertical pixel density
        TIFF_EPFocalPlaneResolutionUnit = &H9210 '  unit for above pair
        TIFF_EPSubjectLocation = &H9214
        TIFF_EPExposureIndex = &H9215 '  exposure index selected on the camera
        TIFF_EPSensingMethod = &H9217 '  image sensor

        Temperature = &H9400
        Humidity = &H9401
        Pressure = &H9402
        WaterDepth = &H9403
        Acceleration = &H9404
        CameraElevationAngle = &H9405

        ''' <summary>
        ''' XP tags are BYTE arrays holding UTF-16 little endian text that ends in a two byte zero.
        ''' </summary>
        XPTitle = &H9C9B ' The title of the image on Windows
        XPComment = &H9C9C ' The comments on the image on Windows
        XPAuthor = &H9C9D 'The image's author on Windows
        XPKeyWord = &H9C9E ' Keyword used in the image on Windows
        XPTheme = &H9C9F ' Theme of the image on Windows
        ''' <summary>
        ''' FlashPixVersion and ExifVersion are 4 ASCII bytes with no terminator, e.g. "0230".
        ''' </summary>
        FlashPixVersion = &HA000 '  fpx version supported
        ColorSpace = &HA001 ' defined color space
        PixelXDimension = &HA002 ' Valid width of meaningful image
        PixelYDimension = &HA003 ' Valid height of meaningful image
        RelatedSoundFile = &HA004 '  related sound file
        InteroperabilityIFDPointer = &HA005
        FlashEnergy2 = &HA20B ' Strobe energy in BCPS
        SpatialFrequencyResponse = &HA20C
        FocalPlaneXResolution = &HA20E ' Number of pixels per FocalPlaneResolutionUnit in the image width direction
        FocalPlaneYResolution = &HA20F ' Number of pixels per FocalPlaneResolutionUnit in the image height direction.
        FocalPlaneResolutionUnit = &HA210 '  Unit for the focal plane resolution
        SubjectLocation = &HA214 '  Indicates the location of major subject in the scene
        ExposureIndex = &HA215 '  Indicates the exposure index selected on the camera or input device
        SensingMethod = &HA217 '  Image sensor type on the camera or input device
        FileSource = &HA300
        SceneType = &HA301
        CFAPattern = &HA302 '  color filter array geometric pattern
        CustomRendered = &HA401
        ExposureMode = &HA402
        WhiteBalance = &HA403 '  white balancing mode
        DigitalZoomRatio = &HA404 '  digital zoom ratio
        ''' <summary>
        ''' FocalLengthIn35mmFilm is a SHORT in millimetres; 0 means unknown.
        ''' </summary>
        FocalLengthIn35mmFilm = &HA405 '  focal length
        SceneCaptureType = &HA406 ' Kind of scene that was shot
        GainControl = &HA407 '  degree of overall image gain adjustment
        Contrast = &HA408 '  direction of contrast processing applied by the camera
        Saturation = &HA409 '  direction of saturation processing applied by the camera
        Sharpness = &HA40A '  direction of sharpness processing applied by the camera
        DeviceSettingDescription = &HA40B
        SubjectDistanceRange = &HA40C '  distance to the subject
        ImageUniqueID = &HA420 '  unique image ID
        CameraOwnerName = &HA430
        BodySerialNumber = &HA431 '  serial number of the camera
        LensSpecification = &HA432 '  lens specification
        LensMake = &HA433
        LensModel = &HA434
        LensSerialNumber = &HA435
        ImageTitle = &HA436
        Photographer = &HA437
        ImageEditor = &HA438
        CameraFirmware = &HA439
        RAWDevelopingSoftware = &HA43A
        ImageEditingSoftware = &HA43B
        MetadataEditingSoftware = &HA43C
        CompositeImage = &HA460 '  describes the compose image.
        SourceImageNumberOfCompositeImage = &HA461
        SourceExposureTimesOfCompositeImage = &HA462
        Gamma = &HA500 '  Indicates the gamma value

        ''' <summary>
        ''' MPF tags &amp;HB000 to &amp;HB004 belong to the MP index IFD in APP2; &amp;HB101 and up
        ''' belong to each image's MP attribute IFD.
        ''' </summary>
        MPFVersion = &HB000
        MPFNumberOfImages = &HB001
        MPFEntry = &HB002 ' Multi Picture Format (MPF) entry
        MPFImageUIDList = &HB003
        MPFTotalFrames = &HB004

        MPIndividualNum = &HB101
        MPPanOrientation = &HB201
        MPPanOverlap_H = &HB202
        MPPanOverlap_V = &HB203
        MPBaseViewpointNum = &HB204
        MPConvergenceAngle = &HB205
        MPBaselineLength = &HB206
        MPVerticalDivergence = &HB207
        MPAxisDistance_X = &HB208
        MPAxisDistance_Y = &HB209
        MPAxisDistance_Z = &HB20A
        MPYawAngle = &HB20B
        MPPitchAngle = &HB20C
        MPRollAngle = &HB20D

        ''' <summary>
        ''' &amp;HBC01 to &amp;HBCC5 carry the same numbers as the matching JPEGXRTAG members.
        ''' </summary>
        JPXPixelFormat = &HBC01
        JPXTransformation = &HBC02
        JPXUncompressed = &HBC03
        JPXImageType = &HBC04
        JPXImageWidth = &HBC80 ' Width of the image in pixels
        JPXImageHeight = &HBC81 ' Height of the image in pixels
        JPXWidthResolution = &HBC82 ' Horizontal resolution of the original image in dots per inch.
        JPXHeightResolution = &HBC83 ' Vertical resolution of the original image in dots per inch.
        JPXImageOffset = &HBCC0
        JPXImageByteCount = &HBCC1
        JPXAlphaOffset = &HBCC2
        JPXAlphaByteCount = &HBCC3
        JPXImageDataDiscard = &HBCC4
        JPXAlphaDataDiscard = &HBCC5
        PrintIM = &HC4A5

        DNGVersion = &HC612
        DNGBackwardVersion = &HC613
        DNGUniqueCameraModel = &HC614
        DNGLocalizedCameraModel = &HC615
        DNGCFAPlaneColor = &HC616
        DNGCFALayout = &HC617
        DNGLinearizationTable = &HC618
        DNGBlackLevelRepeatDim = &HC619
        DNGBlackLevel = &HC61A
        DNGBlackLevelDeltaH = &HC61B
        DNGBlackLevelDeltaV = &HC61C
        DNGWhiteLevel = &HC61D
        DNGDefaultScale = &HC61E
        DNGDefaultCropOrigin = &HC61F
        DNGDefaultCropSize = &HC620
        DNGColorMatrix1 = &HC621
        DNGColorMatrix2 = &HC622
        DNGCameraCalibration1 = &HC623
        DNGCameraCalibration2 = &HC624
        DNGReductionMatrix1 = &HC625
        DNGReductionMatrix2 = &HC626
        DNGAnalogBalance = &HC627
        DNGAsShotNeutral = &HC628
        DNGAsShotWhiteXY = &HC629
        DNGBaselineExposure = &HC62A
        DNGBaselineNoise = &HC62B
        DNGBaselineSharpness = &HC62C
        DNGBayerGreenSplit = &HC62D
        DNGLinearResponseLimit = &HC62E
        DNGCameraSerialNumber = &HC62F
        DNGLensInfo = &HC630
        DNGChromaBlurRadius = &HC631
        DNGAntiAliasStrength = &HC632
        DNGShadowScale = &HC633
        DNGPrivateData = &HC634
        DNGMakerNoteSafety = &HC635
        DNGCalibrationIlluminant1 = &HC65A
        DNGCalibrationIlluminant2 = &HC65B
        DNGBestQualityScale = &HC65C
        DNGRawDataUniqueID = &HC65D
        DNGOriginalRawFileName = &HC68B
        DNGOriginalRawFileData = &HC68C
        DNGActiveArea = &HC68D
        DNGMaskedAreas = &HC68E
        DNGAsShotICCProfile = &HC68F
        DNGAsShotPreProfileMatrix = &HC690
        DNGCurrentICCProfile = &HC691
        DNGCurrentPreProfileMatrix = &HC692
        DNGColorimetricReference = &HC6BF
        DNGCameraCalibrationSignature = &HC6F3
        DNGProfileCalibrationSignature = &HC6F4
        DNGExtraCameraProfiles = &HC6F5
        DNGAsShotProfileName = &HC6F6
        DNGNoiseReductionApplied = &HC6F7
        DNGProfileName = &HC6F8
        DNGProfileHueSatMapDims = &HC6F9
        DNGProfileHueSatMapData1 = &HC6FA
        DNGProfileHueSatMapData2 = &HC6FB
        DNGProfileToneCurve = &HC6FC
        DNGProfileEmbedPolicy = &HC6FD
        DNGProfileCopyright = &HC6FE
        DNGForwardMatrix1 = &HC714
        DNGForwardMatrix2 = &HC715
        DNGPreviewApplicationName = &HC716
        DNGPreviewApplicationVersion = &HC717
        DNGPreviewSettingsName = &HC718
        DNGPreviewSettingsDigest = &HC719
        DNGPreviewColorSpace = &HC71A
        DNGPreviewDateTime = &HC71B
        DNGRawImageDigest = &HC71C
        DNGOriginalRawFileDigest = &HC71D
        DNGSubTileBlockSize = &HC71E
        DNGRowInterleaveFactor = &HC71F
        DNGProfileLookTableDims = &HC725
        DNGProfileLookTableData = &HC726
        DNGOpcodeList1 = &HC740
        DNGOpcodeList2 = &HC741
        DNGOpcodeList3 = &HC74E
        DNGNoiseProfile = &HC761

        DefaultUserCrop = &HC7B5

        ''' <summary>
        ''' MSPadding equals JPEGXRTAG.Padding and reserves bytes so tags can be rewritten in place.
        ''' </summary>
        MSPadding = &HEA1C
        MSOffsetMakerNotes = &HEA1D 'Contains the offset to the location of MakerNotes used to trick the TIFF_IFD.
        ' Nikon maker-note tags the BASIC lens evaluator reads (BASICResult.NikonLens.vb)
        SerialNumber = &H1D
        LensType = &H83
        LensData = &H98
        ShutterCount = &HA7
        ' Names under which other parts of the program call the same values
        APP13 = PhotoshopSettings
        ExifIFD = ExifIFDPointer
        Exif_IFD = ExifIFDPointer
        ExxifIFDPointer = ExifIFDPointer
        GPSIFD = GPSInfoIFDPointer
        GPSIFDPointer = GPSInfoIFDPointer
        GPSInfo = GPSInfoIFDPointer
        GPSInfo_IFD = GPSInfoIFDPointer
        ExifGPSIFDPointer = GPSInfoIFDPointer
        InteroperabilityIFD = InteroperabilityIFDPointer
        Interoperability_IFD = InteroperabilityIFDPointer
        InteropIFD = InteroperabilityIFDPointer
        InteroperabilityOffset = InteroperabilityIFDPointer
        ExifInteroperabilityPointer = InteroperabilityIFDPointer
        ExifExif_INTERopIFDPointer = InteroperabilityIFDPointer
        InteropIndex = InterOperabilityIndex
        Interoperability_IndexR98 = InterOperabilityIndex
        InteropVersion = InterOperabilityVersion
        ICC = ICCProfile
        ICC_Profile = ICCProfile
        InterColorProfileOffset = ICCProfile
        IPTC = IPTCIIM
        IPTC_Data = IPTCIIM
        IPTC_NAA = IPTCIIM
        IPTC2 = IPTCIIM2
        MakerNote = MakerNotes
        ExifImageWidth = PixelXDimension
        ExifImageHeight = PixelYDimension
        UncompressedImageWidth = PixelXDimension
        UncompressedImageHeight = PixelYDimension
        ImageHeight = ImageLength
        TIFFEPStandardID = TIFF_EPStandardID
        XPKeywords = XPKeyWord
        XPSubject = XPTheme
        WindowsTitle = XPTitle
        WindowsComment = XPComment
        WindowsAuthor = XPAuthor
        WindowsKeywords = XPKeyWord
        WindowsSubject = XPTheme
        modifyDate = DateTime
        ThumbNail = JPEGInterchangeFormat
        JpegIFOffset = JPEGInterchangeFormat
        CameraSerialNumber = BodySerialNumber
        OldSubfileType = SubfileType
        RelatedImageLength = RelatedImageHeight
        OffsetSchema = MSOffsetMakerNotes
        PreviewImageIFDArray = SubIFDS
        Unknown = &H0
        ImageSourceIndex = &H935C ' Photoshop: ImageSourceData (layers)
        SonyPreview = &H2001 ' Sony maker notes: preview image
        SensorTopBorder = &H4 ' Panasonic RAW IFD
        SensorLeftBorder = &H5
        SensorBottomBorder = &H6
        SensorRightBorder = &H7
        RawCompression = &HB
        RedBalance = &H11
        BlueBalance = &H12
        WhiteBalanceRedMultiplier = &H24
        WhiteBalanceGreenMultiplier = &H25
        WhiteBalanceBlueMultiplier = &H26
        NoiseReductionParams = &H2D
        ' Further names of RAW and maker-note tags (the numbers marked 'not known here' are of no tag a file holds, so the reader takes its other way)
        Exif = ExifIFDPointer
        SubIFD = SubIFDS
        XMLPacket = XMP
        SensorWidth = &H2 ' Panasonic RAW IFD
        SensorHeight = &H3
        ISO = &H17
        JpgFromRaw = &H2E
        AFInfo = &H12 ' Canon maker notes
        PentaxEXIF = &HFF01 ' not known here
        RawImageWidth = &HFF02 ' not known here
        RawInfo = &HFF03 ' not known here
        SEFData = &HFF04 ' not known here
        JPEGBCompressed = &HFF05 ' not known here
        DCRRawData = &HFF06 ' not known here
        DCRRawDataOffset = &HFF07 ' not known here
        DCRRawDataLength = &HFF08 ' not known here
    End Enum
End Namespace
