' Declares ResourceIndex, an enumeration of named indices, inside the partial ExifView class,
' which implements ILocalizationResource from the imported RenraRia.Localization namespace.
Imports RenraRia.Localization


Partial Public Class ExifView
    Implements ILocalizationResource

#Region "Definitions and declarations"

    ''' <summary>
    ''' No member has an explicit value, so the values start at 0 and rise by one in declaration
    ''' order: ShowSummaryInfo is 0 and ImageNo is 5. Inserting, removing or reordering a member
    ''' shifts every later value. That matters wherever the numbers, rather than the names, are
    ''' stored or compared.
    ''' </summary>
    Public Enum ResourceIndex
        ShowSummaryInfo
        ShowDetailedInfo
        ShowTreeInfo
        HideAllDetails
        ShowAllDetails
        ImageNo
        MPOExtensionAPP2
        ImageProperties

        ''' <summary>
        ''' Blank lines between groups do not affect the numbering, so MPOBasicPrimaryImage
        ''' continues from ImageProperties (7) as 8.
        ''' </summary>
        MPOBasicPrimaryImage
        MPOLargePreviewImageVGA
        MPOLargePreviewImageFullHD
        MPO3DElement
        MPOMultipleAngleElement
        MPOPanoramaElement
        Undefined
        MPFEntry
        RepresentativeImage
        ImageDataFormat
        Usage
        ImageOffset
        ImageSize
        ParentImage
        ChildImage
        DependentImage1
        DependentImage2

        ''' <summary>
        ''' Counting the seventeen members from MPOBasicPrimaryImage (8) through DependentImage2
        ''' (24), NoEXIFStructure is 25.
        ''' </summary>
        NoEXIFStructure
        TIFFHeader
        ByteOrder
        ByteOrderToolTip
        ToggleByteOrder
        IDCode
        StartAddress
        Time
        MainStreamData
        Camera
        GPS
        DateTimeOriginal
        DateTimeDigitized
        Rating
        ImageDescription
        Comment
        Artist


        CopyrightPhotographer
        CopyrightEditor
        Software
        Title
        Theme
        Keywords
        Owner
        Make
        Model
        CameraSerialnumber
        ISOSpeedRatings
        ISOSpeed
        FocalLength
        FocalLength35mmFilm

        FNumber
        ExposureTime
        Flash
        SubjectDistance
        LensManufacturer
        Lens
        LensData
        LensSerialnumber
        Latitude
        Longitude
        Altitude


        WrongUserComment
        CurrentlyNotSupported
        Invalid
        Type
        Length
        Entries
        Pages
        Optimizing
        Name
        IsIFDPointer
        IFDEntries
        MemorySize
        TagInfo


        AskDeleteEntry
        ReferInvalidPageNotDeleted
        MPOMustNotRemoved
        NoIFDNodeNoDelete
        EntryCantDelete


        AskTagOverride
        NoDataAvaible
        NoImageLoaded
        TitleEnterCropFactor
        EnterCropFactor


        AskOverwriteValue
        IncorrectEnterValidNumeric


        Address
        ErrorTextGPSDegreesBetween
        ErrorTextGPSMinutesBetween
        ErrorTextGPSSecondsBetween
        ErrorTextInputError


        TitleExifBaseInfo
        ImageTitle
        Photographer
        ImageEditor
        CameraFirmware
        RAWDevelopingSoftware
        ImageEditingSoftware
        MetadataEditingSoftware

        MsgBoxExifWorkingTitle
        MsgBoxInfoNoWorking
        MsgBoxDoesNoWorking
        CmdExifMainView
        CmdExifDetailView
        CmdExifTreeView
        MnuExifRemove
        ''' <summary>
        ''' Appending new members after MnuExifRemoveAll, the last one, leaves every existing value
        ''' unchanged.
        ''' </summary>
        MnuExifRemoveAll
    End Enum

#End Region

End Class
