' Adds to the print form class an enumeration of named resource entries for its localized text,
' such as messages, titles, field names and tooltips. The form also implements the localization
' resource interface.
Imports System.Drawing.Printing
Imports RenraRia.IxteRio.Antialias
Imports RenraRia.IxteRio.Graphics

Partial Public Class frmPrint
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Enumerations"
    ''' <summary>
    ''' No member sets an explicit value, so each one takes its position counting from zero: Group
    ''' is 0, Page is 2 and DateTimeOriginal is 24. Inserting, removing or reordering a member
    ''' renumbers every member after it.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        Group
        Elements
        Page
        DeletePrintOperation
        AskContinue
        LoadPrintOperationTitle
        PrintOperation
        Load
        OldFormatCannotLoad
        SavePrintOperationTitle
        Grid
        InputGridSize
        WrongValue
        Transparency
        InsertVariable
        ReplacementValue
        Editing
        FieldName
        Width
        Height
        Software
        Artist
        Make
        Model
        DateTimeOriginal
        ''' <summary>
        ''' Date is a Visual Basic keyword, so the brackets are required to use it as a member name;
        ''' its value is 25.
        ''' </summary>
        [Date]
        Time
        Copyright1
        Copyright2
        ImageDescription
        UserComment
        CameraOwnerName
        BodySerialNumber
        LensSpecification
        LensMake
        LensModel
        LensSerialNumber
        FocalLengthIn35mmFilm
        FocalLength
        ye
        ye2
        mo
        da
        nmo
        nda
        we
        y
        q
        FileName
        File
        Application
        Version
        TIFFPageIFDTag
        EXIFIFDTag
        IOPIFDTag
        GPSIFDTag
        IPTCField
        IPTC_Headline
        IPTC_Urgency
        IPTC_Category
        IPTC_SupplementalCategories
        IPTC_Keywords
        IPTC_SpecialInstructions
        IPTC_DateCreated
        IPTC_TimeCreated
        IPTC_OriginatingProgram
        IPTC_ProgramVersion
        IPTC_ByLine
        IPTC_ByLineTitle
        IPTC_City
        IPTC_SubLocation
        IPTC_CountryCode
        IPTC_Country
        IPTC_OriginalTransmissionReference
        IPTC_Credit
        IPTC_Source
        IPTC_CopyrightNotice
        IPTC_CaptionAbstract
        IPTC_WriterEditor
        SelectTextServerTitle
        CompatiblePrintOff
        CompatiblePrintOffToolTipText
        CompatiblePrintOn
        CompatiblePrintOnToolTipText

        ''' <summary>
        ''' The blank line does not restart the numbering: PrinterError follows
        ''' CompatiblePrintOnToolTipText (83) and takes 84, making TypeDocumentServer 86, the
        ''' highest value.
        ''' </summary>
        PrinterError
        CompatibilityProblem
        TypeDocumentServer
    End Enum
#End Region

End Class
