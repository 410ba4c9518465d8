' Lets the user pick a placeholder for a TIFF picture and hands it to the owner through the
' TransferVariable event. The placeholder comes from one of three sources: a fixed standard or
' extended token, an IPTC token, or an EXIF tag row in a detail grid. The shared _Resources table,
' indexed by ResourceIndex, supplies every list label and message. LoadResources builds it once
' when the class is first used, laying an INI language section over a built-in table from
' GetLocalResources, and the ILocalizationResource members can replace it later. The constructor
' fills the grid from the picture, then FillListboxes copies labels from _Resources into list
' items. Enter handlers record the last focused source so OK_Button_Click knows what to transfer,
' while double-clicks transfer at once and set _IsDone, after which OK only closes.
Imports System.ComponentModel
Imports RenraRia.Picture
Imports RenraRia.Localization

''' <summary>
''' Dialog that exposes a shared, replaceable localization table through ILocalizationResource, and
''' per-instance selection state for one picture. The table is static, so every open instance reads
''' the same strings and a culture switch affects all of them.
''' </summary>
Public Class dlgExifVariable
    Implements ILocalizationResource

    ''' <summary>
    ''' Records which source control last received focus. OK_Button_Click branches on it; None, the
    ''' start value, makes OK close without any transfer.
    ''' </summary>
    Private Enum LastControlType
        None
        ListboxStandard
        ListboxIPTC
        Grid
    End Enum

    ''' <summary>
    ''' Key under which this class's section is looked up in the language resource data. It is
    ''' declared above the shared _Resources initializer, so it is already set when LoadResources
    ''' runs during type initialization.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "IxteRio.dlgExifVariable"

    ''' <summary>
    ''' Each member's numeric value is its slot in the resource arrays: Software is 0,
    ''' IPTC_EnvelopeRecordVersion is 28, IPTC_SupplementalType is 96, and NoValidValueForStandard
    ''' is the last at 103, giving 104 slots. Both tables in GetLocalResources must follow this
    ''' order and size. Inserting a member shifts every later slot. The member names are also the
    ''' keys matched in the INI overlay and in SetCultureData.
    ''' </summary>
    Public Enum ResourceIndex
        Software
        Artist
        DateTimeOriginal
        [Date]
        Time
        Copyright1
        Copyright2
        ImageDescription
        CameraOwnerName
        BodySerialNumber
        LensSpecification
        LensMake
        LensModel
        LensSerialNumber
        FocalLengthIn35mmFilm
        Ye
        Ye2
        Mo
        Da
        NMo
        NDa
        We
        Y
        Q
        FileName
        File
        Application
        Version
        IPTC_EnvelopeRecordVersion
        IPTC_Destination
        IPTC_FileFormat
        IPTC_FileVersion
        IPTC_ServiceIdentifier
        IPTC_EnvelopeNumber
        IPTC_ProductID
        IPTC_EnvelopePriority
        IPTC_DateSent
        IPTC_TimeSent
        IPTC_CodedCharacterSet
        IPTC_UniqueObjectName
        IPTC_ARMIdentifier
        IPTC_ARMVersion
        IPTC_ApplicationRecordVersion
        IPTC_ObjectTypeReference
        IPTC_ObjectAttributeReference
        IPTC_ObjectName
        IPTC_EditStatus
        IPTC_EditorialUpdate
        IPTC_Urgency
        IPTC_SubjectReference
        IPTC_Category
        IPTC_SupplementalCategories
        IPTC_FixtureIdentifier
        IPTC_Keywords
        IPTC_ContentLocationCode
        IPTC_ContentLocationName
        IPTC_ReleaseDate
        IPTC_ReleaseTime
        IPTC_ExpirationDate
        IPTC_ExpirationTime
        IPTC_SpecialInstructions
        IPTC_ActionAdvised
        IPTC_ReferenceService
        IPTC_ReferenceDate
        IPTC_ReferenceNumber
        IPTC_DateCreated
        IPTC_TimeCreated
        IPTC_DigitalCreationDate
        IPTC_DigitalCreationTime
        IPTC_OriginatingProgram
        IPTC_ProgramVersion
        IPTC_ObjectCycle
        IPTC_ByLine
        IPTC_ByLineTitle
        IPTC_City
        IPTC_SubLocation
        IPTC_ProvinceState
        IPTC_CountryCode
        IPTC_Country
        IPTC_OriginalTransmissionReference
        IPTC_Headline
        IPTC_Credit
        IPTC_Source
        IPTC_CopyrightNotice
        IPTC_Contact
        IPTC_CaptionAbstract
        IPTC_WriterEditor
        IPTC_ImageType
        IPTC_ImageOrientation
        IPTC_LanguageIdentifier
        IPTC_NewsPhotoVersion
        IPTC_IPTCPictureNumber
        IPTC_IPTCImageWidth
        IPTC_IPTCImageHeight
        IPTC_IPTCPixelWidth
        IPTC_IPTCPixelHeight
        IPTC_SupplementalType

        'Aufzählung der charManipulate
        NoOperation
        ''' <summary>
        ''' This group occupies slots 97 to 101 (NoOperation through ASCIIZ). FillListboxes uses it
        ''' for the five cmbCharManipulate entries in the same order.
        ''' </summary>
        Trim
        RTrim
        LTrim
        ASCIIZ

        'Sonstige
        NoValidValueFromExtEXIF
        NoValidValueForStandard
    End Enum


    ''' <summary>
    ''' Returns a fresh 104-slot built-in table for a language and reports through the ByRef
    ''' parameter which culture the table belongs to. Only the first two characters of lang decide
    ''' the branch, so each call allocates a new array that callers may change freely. Callers that
    ''' pass a shared field as CultureName, such as LoadResources and SetCurrentCultureName, use
    ''' this to normalise the stored culture name.
    ''' </summary>
    Public Shared Function GetLocalResources(lang As String, ByRef CultureName As String) As String()
        ' Strings.Left yields at most two characters and gives an empty string for Nothing. For
        ' example, "de-AT" and "de-CH" select the "de" branch and report "de-DE", while "fr-FR",
        ' "en-GB" or Nothing fall to Case Else and report "en-US".
        Select Case Strings.Left(lang, 2)
            Case "de"
                ' The German table has the same 104 slots as the other branch, all set to empty
                ' strings, so indexing by ResourceIndex stays in range whichever branch is taken.
                Dim LocalResources As String() = New String(103) {}

                LocalResources(0) = ""
                LocalResources(1) = ""
                LocalResources(2) = ""
                LocalResources(3) = ""
                LocalResources(4) = ""
                LocalResources(5) = ""
                LocalResources(6) = ""
                LocalResources(7) = ""
                LocalResources(8) = ""
                LocalResources(9) = ""
                LocalResources(10) = ""
                LocalResources(11) = ""
                LocalResources(12) = ""
                LocalResources(13) = ""
                LocalResources(14) = ""
                LocalResources(15) = ""
                LocalResources(16) = ""
                LocalResources(17) = ""
                LocalResources(18) = ""
                LocalResources(19) = ""
                LocalResources(20) = ""
                LocalResources(21) = ""
                LocalResources(22) = ""
                LocalResources(23) = ""
                LocalResources(24) = ""
                LocalResources(25) = ""
                LocalResources(26) = ""
                LocalResources(27) = ""
                LocalResources(28) = ""
                LocalResources(29) = ""
                LocalResources(30) = ""
                LocalResources(31) = ""
                LocalResources(32) = ""
                LocalResources(33) = ""
                LocalResources(34) = ""
                LocalResources(35) = ""
                LocalResources(36) = ""
                LocalResources(37) = ""
                LocalResources(38) = ""
                LocalResources(39) = ""
                LocalResources(40) = ""
                LocalResources(41) = ""
                LocalResources(42) = ""
                LocalResources(43) = ""
                LocalResources(44) = ""
                LocalResources(45) = ""
                LocalResources(46) = ""
                LocalResources(47) = ""
                LocalResources(48) = ""
                LocalResources(49) = ""
                LocalResources(50) = ""
                LocalResources(51) = ""
                LocalResources(52) = ""
                LocalResources(53) = ""
                LocalResources(54) = ""
                LocalResources(55) = ""
                LocalResources(56) = ""
                LocalResources(57) = ""
                LocalResources(58) = ""
                LocalResources(59) = ""
                LocalResources(60) = ""
                LocalResources(61) = ""
                LocalResources(62) = ""
                LocalResources(63) = ""
                LocalResources(64) = ""
                LocalResources(65) = ""
                LocalResources(66) = ""
                LocalResources(67) = ""
                LocalResources(68) = ""
                LocalResources(69) = ""
                LocalResources(70) = ""
                LocalResources(71) = ""
                LocalResources(72) = ""
                LocalResources(73) = ""
                LocalResources(74) = ""
                LocalResources(75) = ""
                LocalResources(76) = ""
                LocalResources(77) = ""
                LocalResources(78) = ""
                LocalResources(79) = ""
                LocalResources(80) = ""
                LocalResources(81) = ""
                LocalResources(82) = ""
                LocalResources(83) = ""
                LocalResources(84) = ""
                LocalResources(85) = ""
                LocalResources(86) = ""
                LocalResources(87) = ""
                LocalResources(88) = ""
                LocalResources(89) = ""
                LocalResources(90) = ""
                LocalResources(91) = ""
                LocalResources(92) = ""
                LocalResources(93) = ""
                LocalResources(94) = ""
                LocalResources(95) = ""
                LocalResources(96) = ""
                LocalResources(97) = ""
                LocalResources(98) = ""
                LocalResources(99) = ""
                LocalResources(100) = ""
                LocalResources(101) = ""
                LocalResources(102) = ""
                LocalResources(103) = ""

                ' Any "de" prefix is reported as the single culture "de-DE", matching one of the
                ' two names returned by GetLocalCultureNames.
                CultureName = "de-DE"
                GetLocalResources = LocalResources
            Case Else
                ' The default table is used for every language whose two-letter prefix is not
                ' "de". Entries 0 to 96 each describe one placeholder token and match the Name
                ' strings built in FillListboxes.
                Dim LocalResources As String() = New String(103) {}

                LocalResources(0) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Software%"
                LocalResources(1) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Artist%"
                LocalResources(2) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %DateTimeOriginal%"
                LocalResources(3) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Date%"
                LocalResources(4) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Time%"
                LocalResources(5) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Copyright1%"
                LocalResources(6) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Copyright2%"
                LocalResources(7) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %ImageDescription%"
                LocalResources(8) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Camera Owner Name%"
                LocalResources(9) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Body Serial Number%"
                LocalResources(10) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Lens Specification%"
                LocalResources(11) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Lens Make%"
                LocalResources(12) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Lens Model%"
                LocalResources(13) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Lens Serial Number%"
                LocalResources(14) = "Funktion = Komprimieren (char 32 = '_'); Standard-Variable = %Focal Length In 35mm Film%"
                LocalResources(15) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %Ye% (Jahr)"
                LocalResources(16) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %Ye2% (Jahr)"
                LocalResources(17) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %Mo% (Monat)"
                LocalResources(18) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %Da% (Tag)"
                LocalResources(19) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %NMo% (Monatsname)"
                LocalResources(20) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %NDa% (Tagname)"
                LocalResources(21) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %We% (Woche)"
                LocalResources(22) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %Y% (Jahr)"
                LocalResources(23) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %Q% (Quartal was)"
                LocalResources(24) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %FileName%"
                LocalResources(25) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %File%"
                LocalResources(26) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %Application%"
                LocalResources(27) = "Funktion = Komprimieren (char 32 = '_'); Erweiterte Variable = %Version%"
                LocalResources(28) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_EnvelopeRecordVersion%"
                LocalResources(29) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_Destination%"
                LocalResources(30) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_FileFormat%"
                LocalResources(31) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_FileVersion%"
                LocalResources(32) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ServiceIdentifier%"
                LocalResources(33) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_EnvelopeNumber%"
                LocalResources(34) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ProductID%"
                LocalResources(35) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_EnvelopePriority%"
                LocalResources(36) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_DateSent%"
                LocalResources(37) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_TimeSent%"
                LocalResources(38) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_CodedCharacterSet%"
                LocalResources(39) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_UniqueObjectName%"
                LocalResources(40) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ARMIdentifier%"
                LocalResources(41) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ARMVersion%"
                LocalResources(42) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ApplicationRecordVersion%"
                LocalResources(43) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ObjectTypeReference%"
                LocalResources(44) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ObjectAttributeReference%"
                LocalResources(45) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ObjectName%"
                LocalResources(46) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_EditStatus%"
                LocalResources(47) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_EditorialUpdate%"
                LocalResources(48) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_Urgency%"
                LocalResources(49) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_SubjectReference%"
                LocalResources(50) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_Category%"
                LocalResources(51) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_SupplementalCategories%"
                LocalResources(52) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_FixtureIdentifier%"
                LocalResources(53) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_Keywords%"
                LocalResources(54) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ContentLocationCode%"
                LocalResources(55) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ContentLocationName%"
                LocalResources(56) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ReleaseDate%"
                LocalResources(57) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ReleaseTime%"
                LocalResources(58) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ExpirationDate%"
                LocalResources(59) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ExpirationTime%"
                LocalResources(60) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_SpecialInstructions%"
                LocalResources(61) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ActionAdvised%"
                LocalResources(62) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ReferenceService%"
                LocalResources(63) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ReferenceDate%"
                LocalResources(64) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ReferenceNumber%"
                LocalResources(65) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_DateCreated%"
                LocalResources(66) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_TimeCreated%"
                LocalResources(67) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_DigitalCreationDate%"
                LocalResources(68) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_DigitalCreationTime%"
                LocalResources(69) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_OriginatingProgram%"
                LocalResources(70) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ProgramVersion%"
                LocalResources(71) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ObjectCycle%"
                LocalResources(72) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ByLine%"
                LocalResources(73) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ByLineTitle%"
                LocalResources(74) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_City%"
                LocalResources(75) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_SubLocation%"
                LocalResources(76) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ProvinceState%"
                LocalResources(77) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_CountryCode%"
                LocalResources(78) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_Country%"
                LocalResources(79) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_OriginalTransmissionReference%"
                LocalResources(80) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_Headline%"
                LocalResources(81) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_Credit%"
                LocalResources(82) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_Source%"
                LocalResources(83) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_CopyrightNotice%"
                LocalResources(84) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_Contact%"
                LocalResources(85) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_CaptionAbstract%"
                LocalResources(86) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_WriterEditor%"
                LocalResources(87) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ImageType%"
                LocalResources(88) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_ImageOrientation%"
                LocalResources(89) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_LanguageIdentifier%"
                LocalResources(90) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_NewsPhotoVersion%"
                LocalResources(91) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_IPTCPictureNumber%"
                LocalResources(92) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_IPTCImageWidth%"
                LocalResources(93) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_IPTCImageHeight%"
                LocalResources(94) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_IPTCPixelWidth%"
                LocalResources(95) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_IPTCPixelHeight%"
                LocalResources(96) = "Funktion = Komprimieren (char 32 = '_'); IPTC-Variable = %IPTC_SupplementalType%"

                ' Slots 97 to 103 are not token descriptions. Slots 97 to 101 label the character
                ' functions offered in cmbCharManipulate, and 102 and 103 are the information
                ' messages shown when OK cannot transfer anything.
                LocalResources(97) = "Funktion"
                LocalResources(98) = "Komprimieren (char 32 = '_')"
                LocalResources(99) = "RTrim (Leerzeichen am Ende Löschen)"
                LocalResources(100) = "LTrim (Leerzeichen am Anfang Löschen)"
                LocalResources(101) = "ASCIIZ (liest bis erste 0x00 ohne 0x00)"
                LocalResources(102) = "Es konnte auf kein Wert aus der erweiterten TIFF-Kopfdaten zugegriffen werden. Die gewählte Standard-Variable ist als Ausgabe irreführend."
                LocalResources(103) = "Es konnte auf kein Wert eines gewählten Standards zugegriffen werden. Die Ausgabe könnte irreführend sein."

                ' Every language without the "de" prefix is normalised to "en-US" here, which is
                ' also what GetCurrentCultureName falls back to.
                CultureName = "en-US"
                GetLocalResources = LocalResources
        End Select
    End Function


    ''' <summary>
    ''' Runs once, from the shared _Resources initializer, and captures the global
    ''' LanguageResourceBase in _LocalizationBase for later culture switches. It first tries an INI
    ''' section for the application's current culture. If that section exists, its values are laid
    ''' over the built-in table by enum name. Otherwise the built-in table is returned directly.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        ' The language resource object is read here rather than in a field initializer. Because it
        ' is assigned inside the _Resources initializer, SetCurrentCultureName can rely on it
        ' being set once any instance exists.
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim CurrentCulture As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(CurrentCulture, _ResourceClassName)
            If section IsNot Nothing Then
                _CurrentCultureName = CurrentCulture
                ' The built-in table passed last acts as the default for every name the section
                ' lacks. Its ByRef culture output is not used on this path, because
                ' _CurrentCultureName was just set to the exact culture name, for example "de-AT"
                ' rather than "de-DE".
                Return LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CurrentCulture, String.Empty))
            End If
        End If
        ' Fallback path: passing the shared field ByRef stores the normalised name, "de-DE" or
        ' "en-US", in _CurrentCultureName.
        Return GetLocalResources(CurrentCulture, _CurrentCultureName)
    End Function


    ' Gibt eine Liste der ResourceString als Array zurück.
    Public Shared Function ResourceNames() As String()
        ' Enum names come back in declaration order, which equals value order here, so element i
        ' names resource slot i. For example, element 0 is "Software" and element 103 is
        ' "NoValidValueForStandard".
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function


#Region "LanguageResource"
    ''' <summary>
    ''' Shared reference to the application's language resource object. It stays Nothing if
    ''' LanguageResource returned Nothing, in which case culture switches use only the built-in
    ''' tables.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase


    ''' <summary>
    ''' Culture of the table currently held in _Resources. It is Nothing only until LoadResources
    ''' finishes, and GetCurrentCultureName derives a name itself in that case.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Shared field initializers run in source order, so this line depends on _ResourceClassName
    ''' being declared above it. Moving that declaration below would make the section lookup run
    ''' with Nothing. The table is shared by all dialog instances, and FillListboxes reads it by
    ''' ResourceIndex value.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

    ''' <summary>
    ''' Supplies the section key so the localization framework reads and writes this class under the
    ''' same name LoadResources uses.
    ''' </summary>
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' The two cultures that have built-in tables. Any other culture only has strings if an INI
    ''' section supplies them.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"en-US", "de-DE"}
    End Function

    ''' <summary>
    ''' Prefers the name recorded by the last load or switch. Before one exists it maps the
    ''' application culture by prefix, so "de-CH" gives "de-DE" and "en-GB" or "fr-FR" gives
    ''' "en-US".
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        End If

        If My.Application.Culture.Name.StartsWith("de") = True Then
            Return "de-DE"
        End If
        Return "en-US"
    End Function

    ''' <summary>
    ''' Exports the live table for editing, paired by index with the enum names. The CultureName
    ''' argument is not consulted: the values returned are always those of the table currently
    ''' loaded, and the function always returns True.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef Resources() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        Resources = [Enum].GetNames(GetType(ResourceIndex))

        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), String.Empty)
        Else
            ' A cloned array is handed out so the caller can edit the values without changing the
            ' table this dialog reads. Strings are immutable, so the shallow copy is enough.
            Values = CType(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds a new table for CultureName: it starts from that culture's built-in defaults and
    ''' overwrites only the slots whose names appear in Resources. Values(i) belongs to
    ''' Resources(i), so Values must be at least as long as Resources. Labels already copied into
    ''' open list boxes are not refreshed; only later FillListboxes calls and later messages see the
    ''' new strings.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String, ByVal Resources() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim ResourceNames() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim LocalResources() As String = GetLocalResources(CultureName, String.Empty)
        Dim enumResource As ResourceIndex

        ' Example: Resources = {"Artist", "Foo"} and Values = {"X", "Y"} sets slot 1 to "X". "Foo"
        ' does not parse, so it is skipped and every other slot keeps its built-in default.
        For i As Integer = 0 To Resources.GetUpperBound(0)
            ' Enum.TryParse with this overload matches names case-sensitively, so "artist" is
            ' ignored rather than mapped to Artist.
            If [Enum].TryParse(Resources(i), enumResource) Then
                LocalResources(CInt(enumResource)) = Values(i)
            End If
        Next
        ' The culture name is stored as given, not normalised, and the new table replaces the
        ' shared one for every instance.
        _CurrentCultureName = CultureName
        _Resources = LocalResources
        Return True
    End Function

    ''' <summary>
    ''' Switches the shared table to another culture. It tries that culture's INI section laid over
    ''' the built-in defaults first, and otherwise uses the built-in table alone.
    ''' </summary>
    Private Sub SetCurrentCultureName(CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        Dim section As INI.Section = Nothing

        If _LocalizationBase IsNot Nothing Then
            section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If section IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, String.Empty))
                ' Only a successful section load records the exact culture name and stops here; a
                ' Nothing result falls through to the built-in table below.
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Exit Sub
                End If
            End If
        End If
        ' Fallback path: the ByRef argument overwrites _CurrentCultureName with the normalised
        ' name from GetLocalResources, "de-DE" or "en-US", so it stays consistent with the table
        ' actually loaded.
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

#End Region


    ''' <summary>
    ''' Raised once per successful transfer with the placeholder text to insert and a human-readable
    ''' description. Double-clicks can raise it several times before the dialog closes.
    ''' </summary>
    Public Event TransferVariable(ByVal Variable As String, ByVal Description As String)
    ''' <summary>
    ''' Helper that fills and owns the contents of the Grid control for the picture passed to the
    ''' constructor.
    ''' </summary>
    Private _ExifGrid As ExifDetailGrid
    ''' <summary>
    ''' Set by any successful transfer, whether from a double-click or from OK. Once True, OK closes
    ''' immediately without transferring again.
    ''' </summary>
    Private _IsDone As Boolean = False
    ''' <summary>
    ''' Updated only by the Enter handlers of the grid and the two list boxes.
    ''' </summary>
    Private _LastControl As LastControlType = LastControlType.None

    ''' <summary>
    ''' The designer controls must exist before the grid helper binds to Grid, so
    ''' InitializeComponent comes first. The picture's tags are loaded into the grid before the
    ''' lists are filled from the shared resource table.
    ''' </summary>
    Public Sub New(ByVal TiffPicture As Tiff)
        InitializeComponent()
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider

        ' The helper is bound to this dialog's Grid and to the application's definition file;
        ' SetExif then loads the given picture's data into it.
        _ExifGrid = New ExifDetailGrid("", Grid, AppFunctions.DefinitionFile, True)
        _ExifGrid.SetExif(TiffPicture)

        ' List labels are copied from _Resources at this moment, so a later culture switch does
        ' not relabel an already open dialog.
        FillListboxes()
    End Sub


    ''' <summary>
    ''' Fills the standard list, the IPTC list and the character-function combo from fixed token
    ''' names and localized labels. Each item's Name is what a transfer emits and Display is what
    ''' the user sees. Items are appended, not replaced, so a second call would list every entry
    ''' twice.
    ''' </summary>
    Public Sub FillListboxes()

        Dim StandardVariableEXIF() As Batch.ListTranslateItem
        Try
            ' Layout and repainting are suspended while items are added. The Finally block always
            ' restores them, even if a resource lookup throws, so the control never stays frozen.
            lstStandardVariable.SuspendLayout()
            lstStandardVariable.BeginUpdate()
            With lstStandardVariable.Items
                ' Token names are fixed strings independent of culture, while each label is looked
                ' up by ResourceIndex value, so this array's order does not have to match the
                ' enum. The list shows 28 entries, drawn from slots 0 to 27.
                StandardVariableEXIF = New Batch.ListTranslateItem() {
                                    New Batch.ListTranslateItem() With {.Name = "%Software%", .Display = _Resources(CInt(ResourceIndex.Software))},
                                    New Batch.ListTranslateItem() With {.Name = "%Artist%", .Display = _Resources(CInt(ResourceIndex.Artist))},
                                    New Batch.ListTranslateItem() With {.Name = "%DateTimeOriginal%", .Display = _Resources(CInt(ResourceIndex.DateTimeOriginal))},
                                    New Batch.ListTranslateItem() With {.Name = "%Date%", .Display = _Resources(CInt(ResourceIndex.Date))},
                                    New Batch.ListTranslateItem() With {.Name = "%Time%", .Display = _Resources(CInt(ResourceIndex.Time))},
                                    New Batch.ListTranslateItem() With {.Name = "%Copyright1%", .Display = _Resources(CInt(ResourceIndex.Copyright1))},
                                    New Batch.ListTranslateItem() With {.Name = "%Copyright2%", .Display = _Resources(CInt(ResourceIndex.Copyright2))},
                                    New Batch.ListTranslateItem() With {.Name = "%ImageDescription%", .Display = _Resources(CInt(ResourceIndex.ImageDescription))},
                                    New Batch.ListTranslateItem() With {.Name = "%CameraOwnerName%", .Display = _Resources(CInt(ResourceIndex.CameraOwnerName))},
                                    New Batch.ListTranslateItem() With {.Name = "%BodySerialNumber%", .Display = _Resources(CInt(ResourceIndex.BodySerialNumber))},
                                    New Batch.ListTranslateItem() With {.Name = "%LensSpecification%", .Display = _Resources(CInt(ResourceIndex.LensSpecification))},
                                    New Batch.ListTranslateItem() With {.Name = "%LensMake%", .Display = _Resources(CInt(ResourceIndex.LensMake))},
                                    New Batch.ListTranslateItem() With {.Name = "%LensModel%", .Display = _Resources(CInt(ResourceIndex.LensModel))},
                                    New Batch.ListTranslateItem() With {.Name = "%LensSerialNumber%", .Display = _Resources(CInt(ResourceIndex.LensSerialNumber))},
                                    New Batch.ListTranslateItem() With {.Name = "%FocalLengthIn35mmFilm%", .Display = _Resources(CInt(ResourceIndex.FocalLengthIn35mmFilm))},
                                    New Batch.ListTranslateItem() With {.Name = "%Ye%", .Display = _Resources(CInt(ResourceIndex.Ye))},
                                    New Batch.ListTranslateItem() With {.Name = "%Ye2%", .Display = _Resources(CInt(ResourceIndex.Ye2))},
                                    New Batch.ListTranslateItem() With {.Name = "%Mo%", .Display = _Resources(CInt(ResourceIndex.Mo))},
                                    New Batch.ListTranslateItem() With {.Name = "%Da%", .Display = _Resources(CInt(ResourceIndex.Da))},
                                    New Batch.ListTranslateItem() With {.Name = "%NMo%", .Display = _Resources(CInt(ResourceIndex.NMo))},
                                    New Batch.ListTranslateItem() With {.Name = "%NDa%", .Display = _Resources(CInt(ResourceIndex.NDa))},
                                    New Batch.ListTranslateItem() With {.Name = "%We%", .Display = _Resources(CInt(ResourceIndex.We))},
                                    New Batch.ListTranslateItem() With {.Name = "%Y%", .Display = _Resources(CInt(ResourceIndex.Y))},
                                    New Batch.ListTranslateItem() With {.Name = "%Q%", .Display = _Resources(CInt(ResourceIndex.Q))},
                                    New Batch.ListTranslateItem() With {.Name = "%FileName%", .Display = _Resources(CInt(ResourceIndex.FileName))},
                                    New Batch.ListTranslateItem() With {.Name = "%File%", .Display = _Resources(CInt(ResourceIndex.File))},
                                    New Batch.ListTranslateItem() With {.Name = "%Application%", .Display = _Resources(CInt(ResourceIndex.Application))},
                                    New Batch.ListTranslateItem() With {.Name = "%Version%", .Display = _Resources(CInt(ResourceIndex.Version))}
                                    }

                ' AddRange inserts the whole batch at once; the list box's DoubleClick handler
                ' later casts SelectedItem back to ListTranslateItem, so only that type may be
                ' added here.
                .AddRange(StandardVariableEXIF)
            End With

        Finally
            ' EndUpdate and ResumeLayout undo the calls made before the Try, in reverse order, so
            ' the list repaints once with all items.
            lstStandardVariable.EndUpdate()
            lstStandardVariable.ResumeLayout()
        End Try

        Dim stdIPTCVariableIPTC() As Batch.ListTranslateItem

        Try
            lstIPTCVariable.SuspendLayout()
            lstIPTCVariable.BeginUpdate()
            With lstIPTCVariable.Items
                ' The IPTC list holds the 69 tokens from slots 28 to 96, each Name wrapped in
                ' percent signs like the standard tokens.
                stdIPTCVariableIPTC = New Batch.ListTranslateItem() {
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_EnvelopeRecordVersion%", .Display = _Resources(CInt(ResourceIndex.IPTC_EnvelopeRecordVersion))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_Destination%", .Display = _Resources(CInt(ResourceIndex.IPTC_Destination))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_FileFormat%", .Display = _Resources(CInt(ResourceIndex.IPTC_FileFormat))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_FileVersion%", .Display = _Resources(CInt(ResourceIndex.IPTC_FileVersion))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ServiceIdentifier%", .Display = _Resources(CInt(ResourceIndex.IPTC_ServiceIdentifier))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_EnvelopeNumber%", .Display = _Resources(CInt(ResourceIndex.IPTC_EnvelopeNumber))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ProductID%", .Display = _Resources(CInt(ResourceIndex.IPTC_ProductID))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_EnvelopePriority%", .Display = _Resources(CInt(ResourceIndex.IPTC_EnvelopePriority))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_DateSent%", .Display = _Resources(CInt(ResourceIndex.IPTC_DateSent))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_TimeSent%", .Display = _Resources(CInt(ResourceIndex.IPTC_TimeSent))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_CodedCharacterSet%", .Display = _Resources(CInt(ResourceIndex.IPTC_CodedCharacterSet))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_UniqueObjectName%", .Display = _Resources(CInt(ResourceIndex.IPTC_UniqueObjectName))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ARMIdentifier%", .Display = _Resources(CInt(ResourceIndex.IPTC_ARMIdentifier))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ARMVersion%", .Display = _Resources(CInt(ResourceIndex.IPTC_ARMVersion))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ApplicationRecordVersion%", .Display = _Resources(CInt(ResourceIndex.IPTC_ApplicationRecordVersion))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ObjectTypeReference%", .Display = _Resources(CInt(ResourceIndex.IPTC_ObjectTypeReference))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ObjectAttributeReference%", .Display = _Resources(CInt(ResourceIndex.IPTC_ObjectAttributeReference))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ObjectName%", .Display = _Resources(CInt(ResourceIndex.IPTC_ObjectName))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_EditStatus%", .Display = _Resources(CInt(ResourceIndex.IPTC_EditStatus))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_EditorialUpdate%", .Display = _Resources(CInt(ResourceIndex.IPTC_EditorialUpdate))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_Urgency%", .Display = _Resources(CInt(ResourceIndex.IPTC_Urgency))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_SubjectReference%", .Display = _Resources(CInt(ResourceIndex.IPTC_SubjectReference))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_Category%", .Display = _Resources(CInt(ResourceIndex.IPTC_Category))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_SupplementalCategories%", .Display = _Resources(CInt(ResourceIndex.IPTC_SupplementalCategories))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_FixtureIdentifier%", .Display = _Resources(CInt(ResourceIndex.IPTC_FixtureIdentifier))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_Keywords%", .Display = _Resources(CInt(ResourceIndex.IPTC_Keywords))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ContentLocationCode%", .Display = _Resources(CInt(ResourceIndex.IPTC_ContentLocationCode))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ContentLocationName%", .Display = _Resources(CInt(ResourceIndex.IPTC_ContentLocationName))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ReleaseDate%", .Display = _Resources(CInt(ResourceIndex.IPTC_ReleaseDate))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ReleaseTime%", .Display = _Resources(CInt(ResourceIndex.IPTC_ReleaseTime))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ExpirationDate%", .Display = _Resources(CInt(ResourceIndex.IPTC_ExpirationDate))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ExpirationTime%", .Display = _Resources(CInt(ResourceIndex.IPTC_ExpirationTime))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_SpecialInstructions%", .Display = _Resources(CInt(ResourceIndex.IPTC_SpecialInstructions))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ActionAdvised%", .Display = _Resources(CInt(ResourceIndex.IPTC_ActionAdvised))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ReferenceService%", .Display = _Resources(CInt(ResourceIndex.IPTC_ReferenceService))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ReferenceDate%", .Display = _Resources(CInt(ResourceIndex.IPTC_ReferenceDate))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ReferenceNumber%", .Display = _Resources(CInt(ResourceIndex.IPTC_ReferenceNumber))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_DateCreated%", .Display = _Resources(CInt(ResourceIndex.IPTC_DateCreated))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_TimeCreated%", .Display = _Resources(CInt(ResourceIndex.IPTC_TimeCreated))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_DigitalCreationDate%", .Display = _Resources(CInt(ResourceIndex.IPTC_DigitalCreationDate))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_DigitalCreationTime%", .Display = _Resources(CInt(ResourceIndex.IPTC_DigitalCreationTime))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_OriginatingProgram%", .Display = _Resources(CInt(ResourceIndex.IPTC_OriginatingProgram))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ProgramVersion%", .Display = _Resources(CInt(ResourceIndex.IPTC_ProgramVersion))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ObjectCycle%", .Display = _Resources(CInt(ResourceIndex.IPTC_ObjectCycle))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ByLine%", .Display = _Resources(CInt(ResourceIndex.IPTC_ByLine))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ByLineTitle%", .Display = _Resources(CInt(ResourceIndex.IPTC_ByLineTitle))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_City%", .Display = _Resources(CInt(ResourceIndex.IPTC_City))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_SubLocation%", .Display = _Resources(CInt(ResourceIndex.IPTC_SubLocation))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ProvinceState%", .Display = _Resources(CInt(ResourceIndex.IPTC_ProvinceState))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_CountryCode%", .Display = _Resources(CInt(ResourceIndex.IPTC_CountryCode))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_Country%", .Display = _Resources(CInt(ResourceIndex.IPTC_Country))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_OriginalTransmissionReference%", .Display = _Resources(CInt(ResourceIndex.IPTC_OriginalTransmissionReference))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_Headline%", .Display = _Resources(CInt(ResourceIndex.IPTC_Headline))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_Credit%", .Display = _Resources(CInt(ResourceIndex.IPTC_Credit))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_Source%", .Display = _Resources(CInt(ResourceIndex.IPTC_Source))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_CopyrightNotice%", .Display = _Resources(CInt(ResourceIndex.IPTC_CopyrightNotice))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_Contact%", .Display = _Resources(CInt(ResourceIndex.IPTC_Contact))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_CaptionAbstract%", .Display = _Resources(CInt(ResourceIndex.IPTC_CaptionAbstract))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_WriterEditor%", .Display = _Resources(CInt(ResourceIndex.IPTC_WriterEditor))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ImageType%", .Display = _Resources(CInt(ResourceIndex.IPTC_ImageType))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_ImageOrientation%", .Display = _Resources(CInt(ResourceIndex.IPTC_ImageOrientation))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_LanguageIdentifier%", .Display = _Resources(CInt(ResourceIndex.IPTC_LanguageIdentifier))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_NewsPhotoVersion%", .Display = _Resources(CInt(ResourceIndex.IPTC_NewsPhotoVersion))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_IPTCPictureNumber%", .Display = _Resources(CInt(ResourceIndex.IPTC_IPTCPictureNumber))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_IPTCImageWidth%", .Display = _Resources(CInt(ResourceIndex.IPTC_IPTCImageWidth))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_IPTCImageHeight%", .Display = _Resources(CInt(ResourceIndex.IPTC_IPTCImageHeight))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_IPTCPixelWidth%", .Display = _Resources(CInt(ResourceIndex.IPTC_IPTCPixelWidth))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_IPTCPixelHeight%", .Display = _Resources(CInt(ResourceIndex.IPTC_IPTCPixelHeight))},
                    New Batch.ListTranslateItem() With {.Name = "%IPTC_SupplementalType%", .Display = _Resources(CInt(ResourceIndex.IPTC_SupplementalType))}
                    }
                .AddRange(stdIPTCVariableIPTC)
            End With
        Finally
            lstIPTCVariable.EndUpdate()
            lstIPTCVariable.ResumeLayout()
        End Try

        Dim CmdCombo() As Batch.ListTranslateItem

        Try
            cmbCharManipulate.SuspendLayout()
            cmbCharManipulate.BeginUpdate()
            With cmbCharManipulate.Items
                ' The first entry has an empty Name and stands for no operation; the other four
                ' carry the function names Trim, RTrim, LTrim and ASCIIZ. CreateInternalName reads
                ' the selected item's ToString, not its Name field.
                CmdCombo = New Batch.ListTranslateItem() {
                    New Batch.ListTranslateItem() With {.Name = "", .Display = _Resources(CInt(ResourceIndex.NoOperation))},
                    New Batch.ListTranslateItem() With {.Name = "Trim", .Display = _Resources(CInt(ResourceIndex.Trim))},
                    New Batch.ListTranslateItem() With {.Name = "RTrim", .Display = _Resources(CInt(ResourceIndex.RTrim))},
                    New Batch.ListTranslateItem() With {.Name = "LTrim", .Display = _Resources(CInt(ResourceIndex.LTrim))},
                    New Batch.ListTranslateItem() With {.Name = "ASCIIZ", .Display = _Resources(CInt(ResourceIndex.ASCIIZ))}
                    }
                .AddRange(CmdCombo)
            End With
        Finally
            cmbCharManipulate.EndUpdate()
            cmbCharManipulate.ResumeLayout()
        End Try
    End Sub


#Region "Buttons"
    ''' <summary>
    ''' Commits the choice from whichever source last had focus. A failed transfer shows a message
    ''' and keeps the dialog open; success, an earlier double-click transfer, or no focused source
    ''' closes it with DialogResult.OK.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        ' A double-click already raised TransferVariable, so OK only closes; without this check
        ' the current selection would be sent a second time.
        If _IsDone = True Then GoTo QuitOk

        ' There is no Case for None: if no source ever had focus, control falls through to QuitOk
        ' and the dialog closes with OK without raising the event.
        Select Case _LastControl
            Case LastControlType.Grid
                ' Only the first selected row is offered for transfer, even when several rows are
                ' selected.
                Dim RowCount As Integer = Grid.SelectedRows.Count

                If RowCount > 0 Then
                    If DoGridTransfer(Grid, Grid.SelectedRows(0).Index) = True Then GoTo QuitOk
                End If
                ' Reached both when no row is selected and when the row does not qualify in
                ' DoGridTransfer. Return keeps the dialog open so the user can choose again.
                RenraRia.MessageBox.Message.Show(Me, _Resources(CInt(ResourceIndex.NoValidValueFromExtEXIF)), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Return
            Case LastControlType.ListboxStandard
                ' A successful list transfer leaves the Select block and continues to QuitOk. The
                ' standard and IPTC lists share the same failure message, slot 103.
                If DoListboxTransfer(lstStandardVariable) = False Then
                    RenraRia.MessageBox.Message.Show(Me, _Resources(CInt(ResourceIndex.NoValidValueForStandard)), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return
                End If
            Case LastControlType.ListboxIPTC
                If DoListboxTransfer(lstIPTCVariable) = False Then
                    RenraRia.MessageBox.Message.Show(Me, _Resources(CInt(ResourceIndex.NoValidValueForStandard)), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return
                End If
        End Select

' Common exit for every successful path: setting DialogResult before Close makes a ShowDialog
' caller see OK.
QuitOk:
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub


    ''' <summary>
    ''' Closes without raising TransferVariable here, although earlier double-clicks may already
    ''' have raised it.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Transfers on double-click but leaves the dialog open, so several grid tags can be sent in
    ''' one session. The Boolean result is ignored, so unsuitable rows do nothing.
    ''' </summary>
    Private Sub grid_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellContentDoubleClick
        DoGridTransfer(CType(sender, DataGridView), e.RowIndex)
    End Sub

    ''' <summary>
    ''' Entering the grid makes OK transfer from the grid's selected row.
    ''' </summary>
    Private Sub Grid_Enter(sender As Object, e As EventArgs) Handles Grid.Enter
        _LastControl = LastControlType.Grid
    End Sub

    ''' <summary>
    ''' Emits the tag named in the first cell's tooltip of the given row, passed through
    ''' CreateInternalName, with the cell's value as description. It returns True only when the
    ''' event was raised.
    ''' </summary>
    Private Function DoGridTransfer(ByVal ThisGrid As DataGridView, RowIndex As Integer) As Boolean
        ' A row index of -1 comes from the header row; it has no data cells, so nothing is
        ' transferred.
        If RowIndex = -1 Then Return False

        With ThisGrid.Rows(RowIndex)
            With .Cells(0)  'muss Name sein
                Dim DataRowIndexEx As Object = .Tag

                ' A row qualifies only if the first cell has no Tag and a non-empty tooltip. For
                ' example, a cell with Tag set is refused even if its tooltip holds a name, and an
                ' untagged cell with an empty tooltip is refused too.
                If DataRowIndexEx Is Nothing = True AndAlso String.IsNullOrEmpty(.ToolTipText) = False Then
                    _IsDone = True
                    ' _IsDone is set before raising the event, so OK only closes afterwards. The
                    ' cell's value is cast to String for the description.
                    RaiseEvent TransferVariable(CreateInternalName(.ToolTipText), CType(.Value, String))
                    Return True
                End If
            End With
        End With
        Return False
    End Function

    ''' <summary>
    ''' Handles double-clicks on both list boxes; the sender tells which list to transfer from, and
    ''' the dialog stays open.
    ''' </summary>
    Private Sub lstStandardVariable_DoubleClick(sender As Object, e As EventArgs) Handles lstStandardVariable.DoubleClick, lstIPTCVariable.DoubleClick
        DoListboxTransfer(CType(sender, ListBox))
    End Sub

    ''' <summary>
    ''' Entering this list makes OK transfer from the standard token list.
    ''' </summary>
    Private Sub lstStandardVariable_Enter(sender As Object, e As EventArgs) Handles lstStandardVariable.Enter
        _LastControl = LastControlType.ListboxStandard
    End Sub

    Private Sub lstIPTCVariable_Enter(sender As Object, e As EventArgs) Handles lstIPTCVariable.Enter
        _LastControl = LastControlType.ListboxIPTC
    End Sub

    ''' <summary>
    ''' Emits the selected item's token and label unchanged; list tokens never pass through
    ''' CreateInternalName, so the character function and replacement text do not apply to them.
    ''' Returns False when nothing is selected.
    ''' </summary>
    Private Function DoListboxTransfer(ByVal ThisList As ListBox) As Boolean
        With ThisList
            ' SelectedIndex -1 means no selection; OK_Button_Click then shows the message in slot
            ' 103.
            If .SelectedIndex = -1 Then Return False
            _IsDone = True
            Dim p = CType(.SelectedItem, Batch.ListTranslateItem)
            RaiseEvent TransferVariable(p.Name, p.Display)
            p = Nothing
            ' Clearing the selection after sending means a second double-click or OK cannot resend
            ' the same item unless the user selects it again.
            .SelectedIndex = -1
            Return True
        End With
    End Function

    ''' <summary>
    ''' Builds the text sent for a grid tag by appending the selected character function and the
    ''' replacement text, separated by slashes. Trailing parts are dropped only when they are empty.
    ''' </summary>
    Private Function CreateInternalName(ExifTagName As String) As String
        Dim [char] As String = txtReplace.Text
        Dim Funk As String = ""

        ' Nothing selected in the combo counts as no function. Selecting the first entry still
        ' yields whatever that item's ToString returns.
        If cmbCharManipulate.SelectedIndex > -1 Then
            Funk = cmbCharManipulate.SelectedItem.ToString
        End If

        ' Example: tag "Artist" with neither a function nor replacement text yields just "Artist".
        If String.IsNullOrEmpty([char]) = True AndAlso String.IsNullOrEmpty(Funk) = True Then
            Return ExifTagName
        End If

        ' Example: tag "Artist" with function text "Trim" and an empty replacement box yields
        ' "Artist/Trim".
        If String.IsNullOrEmpty([char]) = True Then
            Return ExifTagName & "/" & Funk
        End If

        ' Example: "Artist" with "Trim" and "_" yields "Artist/Trim/_". With no function selected
        ' but "_" entered, the function part stays empty and the result is "Artist//_", keeping
        ' the replacement text in the third position.
        Return ExifTagName & "/" & Funk & "/" & [char]
    End Function

#End Region


End Class
