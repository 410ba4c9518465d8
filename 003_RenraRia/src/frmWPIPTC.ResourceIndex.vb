' Declares, inside the partial form class that implements ILocalizationResource, an integer
' enumeration that names each localizable text the form uses. These cover startup status texts,
' message box texts, dialog titles and filters, list captions and jump list labels. Every member
' has an explicit value, and the values run without gaps from 0 to 81.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports IxteRio.ExternalPrograms
Imports IxteRio.XMPHelper
Imports IxteRio.XMPStandards
Imports RenraRia.Localization
Imports ZLibNet
Imports Taskbar = Microsoft.WindowsAPICodePack.Taskbar
Imports RenraRia.PathCompare

Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    ''' <summary>
    ''' Because every value is written out, reordering or inserting members does not shift existing
    ''' numbers. A new key should take the next free value, 82.
    ''' </summary>
    Public Enum ResourceIndex As Integer

        ''' <summary>
        ''' Keys 0 to 21 name the steps of program startup, from the log file handler through file
        ''' representation.
        ''' </summary>
        StateLogFileHandler = 0
        StateCheckAuthorization = 1
        StateInitializeWin7 = 2
        StateInitializeInterface = 3
        StateInitializeToolbar = 4
        StateCommandLineArgumentsWork = 5
        StateOpenCopyCardDialog = 6
        StateOpenQuicklyDialog = 7
        StateInitWindow = 8
        StateInitFocalLengthDatabase = 9
        StateInitContextMenus = 10
        StateInitFTP = 11
        StateInitToolbarDockMechanisms = 12
        StateInitDirectoryView = 13
        StateInitPreviewImages = 14
        StateInitFileConnector = 15
        StateInitSerialWork = 16
        StateInitExternalPrograms = 17
        StateInitMemoryService = 18
        StateInitTrash = 19
        StateDownloadSurfaceData = 20
        StateInitFileRepresentation = 21

        ''' <summary>
        ''' From 22 on, the keys name message texts rather than startup steps.
        ''' </summary>
        MessageUIReset = 22
        MessageNotSupportedFilePassed = 23
        MessageClosePOIBeforeQuit = 24
        MessageCloseProcessWindowBeforeQuit = 25

        MessageSaveAsTitle = 26 'only for messagebox (title)
        MessageSaveAs = 27
        MessageLoadingDefFileSubjectCodesFailed = 28
        MessageResetDialogSurfaceTitle = 29
        MessageResetDialogSurface = 30

        ''' <summary>
        ''' The OFDExifDefs keys group a dialog's title, its filter string and a load error message.
        ''' The override questions and the copy confirmation follow them.
        ''' </summary>
        OFDExifDefsTitle = 31
        OFDExifDefsFilter = 32
        OFDExifDefsMsgBoxErrorNoLoad = 33
        MessageExifDefsQuestionOverride = 34
        MessageExifDefsQuestionOverrideDetails = 35
        MessageExifDefsDefinitionCopied = 36

        MessageRestartProgram = 37
        MessageCurrentCharSet = 38

        MessageRegisterTitle = 39
        MessageRegisterErrorMsg = 40
        MessageRegisterPathCouldNotGenerated = 41
        MessageRegisterOldRegFileCouldNotRemoved = 42
        MessageRegisterCouldNotCreateRegFile = 43
        MessageRegisterRemoveTitle = 44
        MessageRegisterRemoveErrorMsg = 45

        ''' <summary>
        ''' Captions for the two XMP style choices.
        ''' </summary>
        XMPStyleItemClassic = 46
        XMPStyleItemModern = 47

        ''' <summary>
        ''' Five captions for the XMP optimize choices: standard, none, CR, LF and space.
        ''' </summary>
        XMPOptimizeItemStandard = 48
        XMPOptimizeItemNoOptimize = 49
        XMPOptimizeItemCR = 50
        XMPOptimizeItemLF = 51
        XMPOptimizeItemSpace = 52

        WaitForOpenPrograms = 53

        ''' <summary>
        ''' Two category labels come first, then task entries and the German and English language
        ''' entries.
        ''' </summary>
        JumpListCatSpecialTasks = 54
        JumpListCatLanguage = 55
        JumpListCopyCard = 56
        JumpListReset = 57
        JumpListProtocol = 58
        JumpListGerman = 59
        JumpListEnglish = 60

        CopyCardInvokeStartFailed = 61
        StartDirInvokeFailed = 62
        INIStartProcess = 63
        ImagesProcessed = 64
        SubmitGPS = 65

        SaveFailed = 66

        TitleConvertImages = 67
        MessageSaveFailed = 68

        MessageConvertedImages = 69

        ''' <summary>
        ''' The brackets let the reserved word Error serve as a member name; its value stays 70.
        ''' </summary>
        [Error] = 70
        MessageAskOverride = 71

        DescriptionBrowserConvertPath = 72
        MsgConvertNoCommonRootPath = 73
        DescriptionBrowserConvertPathHierarchically = 74

        ExpertModeOn = 75
        ExpertModeOff = 76

        MessageFileNotExists = 77

        CommandLineTitle = 78
        CommandLineImageListFileNotFound = 79
        CommandLineNoFilesFound = 80

        ''' <summary>
        ''' This is the highest value in the enumeration.
        ''' </summary>
        MessageBlock = 81

    End Enum

End Class
