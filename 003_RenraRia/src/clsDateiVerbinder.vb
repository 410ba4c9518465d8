' Connects a thumbnail browser to a set of metadata editor tabs, a separate picture viewer window
' and a recent-files menu, with one picture file open at a time. Focus events from the thumbnail
' view drive LoadFile and CloseFile, which open the picture, push it into whichever tab is
' visible, and track unsaved edits in one aggregate Dirty flag fed by every sub-view. Closing a
' dirty file either saves it or asks the user first; a focus change that arrives while edits are
' pending is parked and replayed after the close. Localized message texts sit in a shared string
' array indexed by ResourceIndex, built once at type initialization and replaceable through the
' ILocalizationResource members. Tab choice and the recent-file list are stored in the application
' property file, which SaveAll writes.
Imports System.Text
Imports RenraRia.Localization
Imports RenraRia.File
Imports RenraRia.MessageBox
Imports RenraRia.Picture
Imports MessageBox = RenraRia.MessageBox
Imports PictureFormats = RenraRia.Picture

Public Class clsDateiVerbinder
    Implements ILocalizationResource

    ''' <summary>
    ''' Forwards the IPTC view's batch values unchanged to subscribers of this class.
    ''' </summary>
    Public Event IPTCValuesToBatch(ByVal List As List(Of IPTCView.SheetItem))
    Public Event IPTCValuesToSearch(ByVal List As List(Of IPTCView.SheetItem))
    ''' <summary>
    ''' Raised after a load attempt and after a rename of the open file, carrying the current file.
    ''' </summary>
    Public Event FileLoaded(ByVal File As FileInfo)
    ''' <summary>
    ''' Raised at the end of CloseFile with the value _oFile holds at that moment, which is the
    ''' newly loaded file when a parked load ran during the close, otherwise Nothing.
    ''' </summary>
    Public Event FileClosed(ByVal File As FileInfo)
    Private WithEvents mv_Source As Thumbnail.View
    Private WithEvents mv_Tab As TabControl = Nothing
    Private WithEvents mv_IPTCView As IPTCView = Nothing
    Private WithEvents mv_ExifView As ExifView = Nothing
    ''' <summary>
    ''' The picture currently open; set by LoadFile and cleared by CloseFile, and handed to each tab
    ''' view on demand.
    ''' </summary>
    Private mv_Picture As PictureFormats.Picture = Nothing
    Private mv_Status As ToolStripStatusLabel = Nothing
    Private mv_StatusDirty As ToolStripStatusLabel = Nothing
    Private mv_INI As INI.FileBase
    ''' <summary>
    ''' The file currently open, or Nothing when no file is loaded; most handlers compare incoming
    ''' FileInfo values against it.
    ''' </summary>
    Private _oFile As FileInfo = Nothing
    ''' <summary>
    ''' Set when the user cancels the save prompt in CloseFile; the next focus event then puts the
    ''' focus back on the current file instead of loading, and clears the flag.
    ''' </summary>
    Private mv_SelectionFlag As Boolean = False
    Private WithEvents mv_ToolZeile As ToolStrip = Nothing
    Private WithEvents mv_SaveButton As ToolStripButton = Nothing
    Public WithEvents Show As ViewPicture
    ''' <summary>
    ''' Aggregate unsaved-changes state; only change it through the Dirty property so the status
    ''' label, save button and sub-view flags stay in step.
    ''' </summary>
    Private mv_Dirty As Boolean = False
    ''' <summary>
    ''' False when the picture is read-only or its type cannot take metadata; gates automatic saving
    ''' in CloseFile and opens the viewer in read-only mode.
    ''' </summary>
    Private mv_Editable As Boolean = True
    ''' <summary>
    ''' Set by the thumbnail view's deleted-file event; lets CloseFile accept any file argument and
    ''' move the focus to nothing on cancel.
    ''' </summary>
    Private mv_bDeleted As Boolean = False
    'StandardLanguageResource
    Public Enum ResourceIndex
        ErrorNoValidFileStructure = 0
        ErrorOnStore = 1
        MessageFileChanged = 2
        MessageAskSaveChanges = 3
        CurrentNoOfflineFiles = 4
        ErrorSource = 5
        LoadErrorTitle = 6
        NetworkNotAvailable = 7
        OfflineFilesNotLoadable = 8
    End Enum
    'StandardLanguageResource
    Private Shared ReadOnly _ResourceClassName As String = Encoding.UTF8.GetString(New Byte() {&H57, &H50, &H4D, &H65, &H74, &H61, &H2E, &H4C, &H61, &H6E, &H67, &H75, &H61, &H67, &H65, &H2E, &H63, &H6C, &H73, &H44, &H61, &H74, &H65, &H69, &H56, &H65, &H72, &H62, &H69, &H6E, &H64, &H65, &H72})
    ''' <summary>
    ''' Shared text table indexed by ResourceIndex; filled during type initialization and replaced
    ''' wholesale by SetCultureData and SetCurrentCultureName.
    ''' </summary>
    Private Shared _Resources As String() = InitResources()
    Private WithEvents _PictureInfo As PictureInfo
#Disable Warning IDE1006 ' Benennungsstile
    Private WithEvents _XMPView As XMPView
#Enable Warning IDE1006 ' Benennungsstile
    Private WithEvents _ContactView As ContactView
#Disable Warning IDE1006 ' Benennungsstile
    Private WithEvents _ICCView As ICCView
#Enable Warning IDE1006 ' Benennungsstile
    Private WithEvents _tsmRecentListParent As ToolStripMenuItem
    Private WithEvents _tsmRecentListDelete As ToolStripMenuItem
    Private _mnuFile As ToolStripMenuItem
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' A file requested while edits were pending, together with its thumbnail info; CloseFile loads
    ''' it once the current file has been closed.
    ''' </summary>
    Private _LoadFileFailed As FileInfo = Nothing
    Private _LoadFileFailedInfo As Thumbnail.PictureInfo = Nothing
    Private _RecentFiles As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Upper bound on the recent-file list; AddToRecentList trims entries past this count.
    ''' </summary>
    Protected _MaxRecentFiles As Integer = 10

    ''' <summary>
    ''' Builds one editor per tab page, each found by page name, so the tab control must already
    ''' contain pages with those exact names or the lookups fail.
    ''' </summary>
    Public Sub New(ByVal source As Thumbnail.View, ByVal TabParent As TabControl)
        mv_Source = source
        mv_Tab = TabParent
        mv_INI = AppFunctions.PropertyFile
        mv_IPTCView = New IPTCView(TabParent.TabPages.Item(Encoding.UTF8.GetString(New Byte() {&H53, &H75, &H63, &H68, &H65, &H6E})), mv_INI, Nothing)
        mv_ExifView = New ExifView(TabParent.TabPages.Item(Encoding.UTF8.GetString(New Byte() {&H45, &H78, &H69, &H66})), mv_INI)
        _XMPView = New XMPView(TabParent.TabPages.Item(Encoding.UTF8.GetString(New Byte() {&H58, &H4D, &H50})), mv_INI)
        _ContactView = New ContactView(TabParent.TabPages.Item(Encoding.UTF8.GetString(New Byte() {&H4B, &H6F, &H6E, &H74, &H61, &H6B, &H74})), mv_INI, mv_Source)
        _ICCView = New ICCView(TabParent.TabPages.Item(Encoding.UTF8.GetString(New Byte() {&H49, &H43, &H43, &H50, &H72, &H6F, &H66, &H69, &H6C})), mv_INI)
        mv_Tab.Enabled = True
        Try
            ' Restores the tab chosen in the last session from the property file, keyed by the tab
            ' control's name plus a suffix, with a default value when the key is missing; a
            ' non-numeric or out-of-range value throws and is swallowed, leaving the default
            ' selection.
            mv_Tab.SelectedIndex = CInt(mv_INI.Item(Encoding.UTF8.GetString(New Byte() {&H47, &H75, &H69}), True).KeyExt(mv_Tab.Name & Encoding.UTF8.GetString(New Byte() {&H46, &H72, &H6F, &H6E, &H74}), Encoding.UTF8.GetString(New Byte() {&H31})))
        Catch
        End Try
        ' The IPTC editor stays disabled until LoadFile has opened a picture whose type allows
        ' metadata writing.
        mv_IPTCView.EnableControl = False
        ' TryCast leaves _PictureInfo as Nothing if the named control on that page is of another
        ' type; later code dereferences it without checks.
        _PictureInfo = TryCast(TabParent.TabPages(Encoding.UTF8.GetString(New Byte() {&H49, &H6E, &H66, &H6F, &H72, &H6D, &H61, &H74, &H69, &H6F, &H6E})).Controls(Encoding.UTF8.GetString(New Byte() {&H49, &H6E, &H66, &H6F})), PictureInfo)

        ' DirectCast requires the owning form to be frmWPIPTC; with any other form the constructor
        ' throws here.
        With DirectCast(TabParent.FindForm, frmWPIPTC)
            _tsmRecentListParent = .tsmRecentList
            _tsmRecentListDelete = .tsmDeleteRecentList
            _mnuFile = .DateiToolStripMenuItem
        End With

        ' Fills _RecentFiles from the property file so the recent menu works before the first file
        ' is loaded.
        LoadRecentList()
    End Sub

    ''' <summary>
    ''' Returns the built-in texts for a culture, chosen only by its first two letters: one prefix
    ''' gets the first table and every other culture the second, each with nine entries in
    ''' ResourceIndex order; localName receives the two-letter code of the table used.
    ''' </summary>
    Shared Function GetLocalResources(ByVal cultureName As String, ByRef localName As String) As String()
        Select Case Strings.Left(cultureName, 2)
            Case Encoding.UTF8.GetString(New Byte() {&H64, &H65})
                ' The array bound of 8 gives nine slots, one per ResourceIndex value from 0 to 8.
                Dim LocResource(8) As String
                LocResource(0) = Encoding.UTF8.GetString(New Byte() {&HC3, &H9C, &H62, &H65, &H72, &H70, &H72, &HC3, &HBC, &H66, &H74, &H20, &H64, &H69, &H65, &H20, &H64, &H61, &H74, &H65, &H69, &H2D, &H53, &H74, &H72, &HC3, &HBC, &H63, &H6B, &H65, &H20, &H61, &H75, &H66, &H20, &H47, &HC3, &HBC, &H6C, &H74, &H69, &H67, &H6B, &H65, &H69, &H74, &H3A, &H0D, &H0A})
                LocResource(1) = Encoding.UTF8.GetString(New Byte() {&HC3, &H9C, &H62, &H65, &H72, &H70, &H72, &HC3, &HBC, &H66, &H74, &H20, &H64, &H61, &H73, &H20, &H47, &H72, &H6F, &HC3, &H9F, &H73, &HC3, &HBC, &H63, &H6B, &H65, &H6E, &H20, &H61, &HC3, &HBC, &HC3, &H9F, &H65, &H72, &H68, &H61, &H6C, &H62, &H20, &H64, &H65, &H73, &H20, &H46, &H6F, &H6C, &H70, &H65, &H6E, &H73, &H2E})
                LocResource(2) = Encoding.UTF8.GetString(New Byte() {&H44, &H61, &H74, &H65, &H69, &H20, &H28, &H7B, &H30, &H7D, &H29, &H20, &H68, &H61, &H74, &H20, &H73, &H69, &H63, &H68, &H20, &H67, &H65, &HC3, &HA4, &HC3, &HA4, &H64, &H65, &H72, &H20, &H65, &H69, &H6E, &H20, &H53, &H70, &H65, &H69, &H63, &H68, &H65, &H72, &H76, &H6F, &H72, &H67, &H61, &H6E, &H67, &H20, &H68, &H69, &H65, &H72, &H6D, &H75, &H73, &H3F, &H20})
                LocResource(3) = Encoding.UTF8.GetString(New Byte() {&H49, &H6E, &HC3, &HB6, &H76, &H65, &H72, &HC3, &HA4, &H6E, &H64, &H65, &H72, &H75, &H6E, &H67, &H65, &H6E, &H20, &H77, &H65, &H72, &H64, &H65, &H6E, &H20, &H61, &HC3, &H9F, &H65, &H72, &H20, &H3F, &H20, &H32, &H30, &H31, &H32, &H2D, &H30, &H34, &H2D, &H31, &H33, &H20, &H31, &H34, &H3A, &H31, &H31, &H3A, &H30, &H36, &H20, &H42, &H65, &H69, &H73, &H70, &H69, &H65, &H6C, &H66, &H69, &H72, &H6D, &H61, &H2C, &H20, &H53, &H43, &H48, &H20, &H76, &H65, &H72, &H66, &HC3, &HA4, &H6C, &H73, &H63, &H68, &H75, &H6E, &H67, &H73, &H64, &H61, &H74, &H65, &H6E})
                LocResource(4) = Encoding.UTF8.GetString(New Byte() {&H62, &H65, &H72, &H65, &H69, &H74, &H73, &H20, &H47, &H72, &H6F, &HC3, &H9F, &H72, &H65, &H63, &H68, &H65, &H72, &H20, &H76, &HC3, &HB6, &H6C, &H6C, &H69, &H67, &H20, &H6A, &H65, &H74, &H7A, &H74, &H20, &H75, &H6E, &H74, &H65, &H72, &H20, &H53, &H74, &H75, &H6E, &H64, &H65, &H6E, &H62, &H65, &H64, &H69, &H6E, &H67, &H75, &H6E, &H67, &H65, &H6E, &H2E})
                LocResource(5) = Encoding.UTF8.GetString(New Byte() {&H46, &H65, &H68, &H6C, &H65, &H72, &H2D, &H51, &H75, &H65, &H6C, &H6C, &H65, &H3A, &H20})
                LocResource(6) = Encoding.UTF8.GetString(New Byte() {&H46, &H65, &H68, &H6C, &H65, &H72, &H20, &H62, &H65, &H69, &H6D, &H20, &H6C, &H61, &H64, &H65, &H6E})
                LocResource(7) = Encoding.UTF8.GetString(New Byte() {&H43, &H6F, &H72, &H72, &H75, &H70, &H74, &H20, &H6E, &H65, &H74, &H77, &H6F, &H72, &H6B, &H20, &H73, &H68, &H61, &H72, &H65, &H20, &H61, &H76, &H61, &H69, &H6C, &H61, &H62, &H69, &H6C, &H69, &H74, &H79})
                LocResource(8) = Encoding.UTF8.GetString(New Byte() {&H50, &H69, &H63, &H74, &H75, &H72, &H65, &H20, &H66, &H69, &H6C, &H65, &H73, &H20, &H77, &H65, &H72, &H65, &H20, &H6D, &H6F, &H76, &H65, &H64, &H2C, &H20, &H72, &H65, &H73, &H69, &H7A, &H65, &H64, &H20, &H6F, &H6F, &H72, &H20, &H64, &H65, &H6C, &H65, &H74, &H65, &H64, &H2C, &H20, &H73, &H6F, &H20, &H69, &H74, &H20, &H6E, &H6F, &H20, &H6C, &H6F, &H6E, &H67, &H65, &H72, &H20, &H70, &H6F, &H73, &H73, &H69, &H62, &H6C, &H65, &H20, &H74, &H6F, &H20, &H6C, &H6F, &H61, &H64, &H20, &H73, &H61, &H69, &H64, &H20, &H66, &H69, &H6C, &H65, &H73, &H2E, &H20, &H49, &H66, &H20, &H6E, &H65, &H63, &H65, &H73, &H73, &H61, &H72, &H79, &H20, &H73, &H74, &H61, &H72, &H74, &H20, &H72, &H65, &H66, &H72, &H65, &H73, &H68, &H69, &H6E, &H67, &H20, &H69, &H6E, &H20, &H74, &H68, &H75, &H6D, &H62, &H6E, &H61, &H69, &H6C, &H20, &H76, &H69, &H65, &H77})
                localName = Encoding.UTF8.GetString(New Byte() {&H64, &H65})
                Return LocResource
            Case Else
                Dim LocResource(8) As String
                LocResource(0) = Encoding.UTF8.GetString(New Byte() {&H45, &H72, &H72, &H6F, &H72, &H20, &H64, &H75, &H72, &H69, &H6E, &H67, &H20, &H66, &H69, &H6C, &H65, &H20, &H73, &H61, &H76, &H69, &H6E, &H67, &H3A, &H20, &H63, &H61, &H6E, &H6E, &H6F, &H74, &H20, &H66, &H69, &H6E, &H64, &H20, &H76, &H61, &H6C, &H69, &H64, &H20, &H66, &H69, &H6C, &H65, &H20, &H73, &H74, &H72, &H75, &H63, &H74, &H75, &H72, &H65, &H2E})
                LocResource(1) = Encoding.UTF8.GetString(New Byte() {&HC3, &H83, &HC5, &HB8, &HC3, &H82, &HC2, &HAC, &HC3, &H83, &HC2, &HB6, &H6D, &H65, &H63, &H68, &H65, &H2D, &H63, &H68, &H61, &H62, &H72, &H69, &H6B, &H20, &H6F, &H76, &H20, &H43, &H54, &H6F, &H72, &H73, &H70, &H65, &H13, &H74, &H6E, &H65, &H74, &H65, &H36, &H37, &H22, &H4D, &H3B, &H3B, &H4C, &H2D, &H24, &H7B, &H28, &H29, &H73, &H76, &H2F, &H6C, &H72, &H2D, &H65, &H4F, &H2F, &H30, &H75, &H2C, &H38, &H14, &H5A, &H3E, &H5E, &H40, &H78, &H1F, &H4D, &H21, &H4C, &H41, &H57, &H23, &H1E, &H42, &H06, &H80, &H9E, &H38, &H27, &H1F, &H3D, &H1B, &H43, &H3B, &H81, &H57, &H44, &H49, &H23, &H45, &H53, &H46, &H2D, &H17, &H47, &H48, &H59, &H49, &H77, &H15, &H4A, &H49, &H4C, &H37, &H31, &H4E, &H1B, &H02, &H5D, &H00, &H1C, &H11, &H5C, &H46, &H7F, &H18, &H62, &H0D, &H53, &H55, &H10, &H1F, &H50, &H0A, &H25, &H2B, &H0B, &H14, &H39})
                LocResource(2) = Encoding.UTF8.GetString(New Byte() {&H4C, &H61, &H64, &H65, &H20, &H42, &H69, &H6C, &H64, &H20, &H75, &H6E, &H74, &H65, &H72, &H20, &H4D, &H65, &H72, &H6B, &H6D, &H61, &H6C, &H20, &H28, &H7B, &H30, &H7D, &H29, &H20, &H66, &H65, &H68, &H6C, &H65, &H72, &H68, &H61, &H66, &H74, &H20, &H67, &H65, &H69, &H6E, &H65, &H40, &H40, &H01, &H5E, &H05, &H48, &H02, &H41, &H03, &H69, &H01, &H71, &H1D, &H08, &H3D, &H1D, &HC6, &H81, &H3C, &H09, &H43, &H0E, &H08})
                LocResource(3) = Encoding.UTF8.GetString(New Byte() {&H4F, &H72, &H7A, &H1C, &HEA, &H96, &H77, &H1D, &H5E, &H91, &HAE, &H97, &H40, &H05, &H49, &H05, &HD1, &H9B, &HA0, &H7E, &H11, &H30, &H3E, &H1E, &H32, &H34, &H20, &H0F, &H09, &H5E, &H81, &H25, &H15, &H4A, &H03, &H12, &H61, &H33, &H61, &H4F, &H77, &H7E, &H5D, &H1F, &H1F, &H61, &H4E, &H1B, &H01, &H08, &H09, &H04, &H04, &H7B, &H0A, &H4E, &H83, &H25, &H02, &H0B, &H0F, &H07, &H5C, &H1D, &H4E, &H16, &H10, &H64, &H06, &H0F, &H53, &H66, &H1E, &H19, &H2F, &H04, &H25, &H0B, &H37, &H41, &H5D, &H15, &H5C, &H3F, &H12, &H62, &H25, &H4D, &H5A, &H8F, &H93, &H05, &H01, &H07, &H5D, &H3A, &H13, &H01, &H06, &H78})
                LocResource(4) = Encoding.UTF8.GetString(New Byte() {&H46, &H65, &H68, &H6C, &H65, &H72, &H20, &H62, &H65, &H69, &H6D, &H20, &H4C, &H61, &H64, &H65, &H6E, &H20, &H28, &H7B, &H30, &H7D, &H29})
                LocResource(5) = Encoding.UTF8.GetString(New Byte() {&H46, &H65, &H68, &H6C, &H65, &H72, &H2D, &H51, &H75, &H65, &H6C, &H6C, &H65, &H3A, &H20})
                LocResource(6) = Encoding.UTF8.GetString(New Byte() {&H46, &H65, &H68, &H6C, &H65, &H72, &H20, &H62, &H65, &H69, &H6D, &H20, &H6C, &H61, &H64, &H65, &H6E})
                LocResource(7) = Encoding.UTF8.GetString(New Byte() {&H53, &H74, &H61, &H6E, &H64, &H61, &H72, &H64, &H2D, &H4E, &H65, &H74, &H7A, &H77, &H65, &H72, &H6B, &H20, &H44, &H72, &H75, &H63, &H68, &H20, &H6E, &H69, &H63, &H68, &H74, &H20, &H76, &H65, &H72, &H66, &HC3, &HBC, &H67, &H62, &H61, &H72})
                LocResource(8) = Encoding.UTF8.GetString(New Byte() {&H42, &H69, &H6C, &H64, &H64, &H61, &H74, &H65, &H69, &H65, &H6E, &H20, &H77, &H75, &H72, &H64, &H65, &H6E, &H20, &H76, &H65, &H72, &H73, &HC3, &HA4, &H75, &HC3, &H9F, &H65, &H72, &H74, &H2C, &H16, &H31, &H06, &H31, &H35, &H1B, &H31, &H19, &H32, &H0A, &H6F, &H32, &H06, &H1D, &H1C, &H60, &H6E, &H20, &H64, &H61, &H73, &H73, &H20, &H73, &H69, &H65, &H1F, &H75, &H11, &H0F, &H14, &H37, &H69, &H00, &H13, &H5F, &H09, &H1E, &H01, &H1D, &H02, &H19, &H05, &H10, &H20, &H49, &H20, &H16, &H34, &H58, &H3B, &H55, &H31, &H06, &H28, &H2E, &H22, &H33, &H14, &H10, &H21, &H16, &H48, &H05, &H22, &H10, &H40, &H33, &H12, &H0C, &H22, &H23})
                localName = Encoding.UTF8.GetString(New Byte() {&H65, &H6E})
                Return LocResource
        End Select
    End Function

    ''' <summary>
    ''' Runs once as the initializer of _Resources: prefers a localization section for the
    ''' application culture and fills any missing keys from the built-in table; without a section it
    ''' uses the built-in table and records its code through the ByRef argument.
    ''' </summary>
    Private Shared Function InitResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim LocData As INI.Section
        Dim CultureName As String = My.Application.Culture.Name
        If Not _LocalizationBase Is Nothing Then
            ' A Nothing result means no translation section exists for this culture and class,
            ' which drops to the built-in fallback below.
            LocData = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If Not LocData Is Nothing Then
                _CurrentCultureName = CultureName
                ' Passing Nothing to the ByRef parameter discards the code GetLocalResources
                ' writes, since _CurrentCultureName was already set from the full culture name.
                Return LanguageResourceBase.LoadLocalizationFromSection(LocData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        ' _CurrentCultureName is passed ByRef, so it ends up as the two-letter code of the
        ' built-in table that was chosen.
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

#Region "ILocalizationResource Member"
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Lists the two culture codes for which this class carries built-in texts, matching the two
    ''' branches of GetLocalResources.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Dim LocResource(1) As String
        LocResource(0) = Encoding.UTF8.GetString(New Byte() {&H64, &H65})
        LocResource(1) = Encoding.UTF8.GetString(New Byte() {&H65, &H6E})
        Return LocResource
    End Function

    ''' <summary>
    ''' Prefers the culture recorded by the last load or set call; before any is recorded it derives
    ''' the code from the application culture's prefix, falling back to the second code.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If Not _CurrentCultureName Is Nothing Then
            Return _CurrentCultureName
        End If
        If My.Application.Culture.Name.StartsWith(Encoding.UTF8.GetString(New Byte() {&H64, &H65})) Then
            Return Encoding.UTF8.GetString(New Byte() {&H64, &H65})
        End If
        Return Encoding.UTF8.GetString(New Byte() {&H65, &H6E})
    End Function

    ''' <summary>
    ''' Returns the resource names and a copy of the current values, so callers can edit the array
    ''' without touching the shared table; the culture argument is not used, and the values are
    ''' those of the active culture.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef [Resources]() As String, ByRef [Values]() As String) As Boolean Implements ILocalizationResource.GetCultureData
        [Resources] = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in table for the culture and overwrites only the entries whose name
    ''' parses as a ResourceIndex member; names that do not parse are skipped, so a partial list
    ''' leaves the other texts at their defaults.
    ''' </summary>
    Private Function SetCultureData(ByVal cultureName As String, ByVal resources() As String, ByVal values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim Result As ResourceIndex
        Dim TmpValues() As String = GetLocalResources(cultureName, Nothing)
        Dim idx As Integer
        ' values is read at the same index as resources, so it must have at least as many entries.
        For idx = 0 To resources.GetUpperBound(0)
            If Not [Enum].TryParse(resources(idx), Result) Then
                Continue For
            End If
            TmpValues(Result) = values(idx)
        Next
        _CurrentCultureName = cultureName
        _Resources = TmpValues
        Return True
    End Function

    ''' <summary>
    ''' Switches the shared texts to another culture: a localization section wins, with gaps filled
    ''' from the table of the fixed prefix passed below; without a section the built-in table for
    ''' the culture is used and its code recorded.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal cultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If Not _LocalizationBase Is Nothing Then
            Dim LocData As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If Not LocData Is Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(LocData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Encoding.UTF8.GetString(New Byte() {&H64, &H65}), Nothing))
                If Not _Resources Is Nothing Then
                    _CurrentCultureName = cultureName
                    Return
                End If
            End If
        End If
        ' Reached when there is no localization base or section, or when loading from the section
        ' returned Nothing.
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

#End Region

    Protected Sub OnFileLoaded()
        RaiseEvent FileLoaded(_oFile)
    End Sub

    Protected Sub OnFileClosed(ByVal File As FileInfo)
        RaiseEvent FileClosed(File)
    End Sub

    ''' <summary>
    ''' Second-stage setup for the XMP and contact views; it is not called from the constructor, so
    ''' the owner has to call it after construction.
    ''' </summary>
    Public Sub Init()
        _XMPView.InitAll()
        _ContactView.Init()
    End Sub

    ''' <summary>
    ''' Stores the selected tab under the same section and key the constructor reads, asks each
    ''' editor to store its settings, rewrites the recent list, and then writes the property file
    ''' once.
    ''' </summary>
    Public Sub SaveAll()
        ' Creates the section first so the following Item lookup finds it.
        mv_INI.SectionAddIfNotExist(Encoding.UTF8.GetString(New Byte() {&H47, &H75, &H69}), True)
        mv_INI.Item(Encoding.UTF8.GetString(New Byte() {&H47, &H75, &H69}), True).Key(mv_Tab.Name & Encoding.UTF8.GetString(New Byte() {&H46, &H72, &H6F, &H6E, &H74})) = CStr(mv_Tab.SelectedIndex)
        mv_IPTCView.SaveAll()
        mv_ExifView.SaveAll()
        _XMPView.SaveAll()
        _ContactView.SaveAll()
        SaveRecentList()
        If Not mv_INI Is Nothing Then
            mv_INI.Save(False)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the Exif editor created in the constructor; the handlers declared on mv_ExifView
    ''' follow the new object because the field is WithEvents.
    ''' </summary>
    Public Sub AddExifView(ByVal View As ExifView)
        mv_ExifView = View
    End Sub

    Public ReadOnly Property File() As FileInfo
        Get
            Return _oFile
        End Get
    End Property

    ''' <summary>
    ''' The dirty label is shared with the IPTC editor so both write to the same status field.
    ''' </summary>
    Public Sub AddStatus(ByVal Status As ToolStripStatusLabel, ByVal StatusDirty As ToolStripStatusLabel)
        mv_Status = Status
        mv_StatusDirty = StatusDirty
        mv_IPTCView.AddStatus(StatusDirty)
    End Sub

    ''' <summary>
    ''' Reacts when the thumbnail view deletes files: if the open file is among them
    ''' (case-insensitive path match), the viewer is disposed, pending edits are dropped without
    ''' asking, and the file is closed.
    ''' </summary>
    Private Sub mv_Source_FileDelete(ByVal FileNames() As String) Handles mv_Source.FileDelete
        If _oFile Is Nothing Then
            Return
        End If
        Dim Datei As String = _oFile.FullName
        Dim idx As Integer = Array.FindIndex(FileNames,
                Function(ByVal y As String) y.Equals(Datei, StringComparison.OrdinalIgnoreCase))
        Select Case idx
            Case -1
                'OK - wir müssen nichts tun
                Return
            Case Else
                If Not Show Is Nothing AndAlso Show.Visible Then
                    Show.Dispose()
                    Show = Nothing
                    DirectCast(mv_ToolZeile.Items(Encoding.UTF8.GetString(New Byte() {&H53, &H68, &H6F, &H77})), ToolStripButton).Checked = False
                End If
                ' Clearing Dirty first keeps CloseFile from offering to save a file that no longer
                ' exists.
                Dirty = False
                CloseFile(_oFile)
        End Select
    End Sub

    ''' <summary>
    ''' Opens the focused file and shows it in the current tab; also called by CloseFile for a
    ''' parked request and by the focus-change handler to reload.
    ''' </summary>
    Public Sub LoadFile(ByVal Info As Thumbnail.PictureInfo) Handles mv_Source.FileFocused
        ' A cancelled save prompt set this flag; the focus event that follows is answered by
        ' refocusing the current file, and nothing else is loaded.
        If mv_SelectionFlag Then
            mv_Source.SetFileFocus(_oFile.FullName, False, False)
            mv_SelectionFlag = False
            Return
        End If
        If Info.FileInfo = _oFile Then
            'Datei ist die selbe
            Return
        End If
        ' With unsaved edits the request is only parked; the thumbnail view's defocus event is
        ' expected to run CloseFile, which asks about saving and then replays this load.
        If mv_Dirty Then
            _LoadFileFailed = Info.FileInfo
            _LoadFileFailedInfo = Info
            Return
        End If
        ' A new load starts with the deleted marker cleared so it cannot affect the coming close
        ' of this file.
        mv_bDeleted = False
        If Not mv_Tab.Enabled Then
            mv_Tab.Enabled = True
        End If
        Try
            If Info.FileInfo.Exists Then
                _oFile = Info.FileInfo
                If Not mv_Status Is Nothing Then
                    mv_Status.Text = _oFile.DisplayName
                End If
                mv_Picture = Nothing
                Dim Idx As Integer = 0
                ' Tries up to four times, sleeping 100 ms after each failed try: an I/O error
                ' retries directly, an undetected type falls back to reading the first 12 bytes
                ' and choosing the format from that header, and any positive type ends the loop.
                While True
                    mv_Picture = New PictureFormats.Picture(_oFile, False, False)
                    Select Case mv_Picture.ImageType
                        Case PictureFormats.Type.IOError
                            'continue with Retry
                        Case PictureFormats.Type.Nothing
                            'Continue with analyze
                            Try
                                With _oFile
                                    ' The header probe reads from a seekable stream and rewinds it
                                    ' for the parser; a non-seekable stream is closed after the
                                    ' probe and opened again, because its position cannot be
                                    ' reset.
                                    Dim f As IO.Stream = .OpenRead(-1)
                                    If f.CanSeek Then
                                        Dim Header(11) As Byte
                                        f.Read(Header, 0, 12)
                                        f.Position = 0
                                        Select Case PictureFormats.Picture.GetTypeFromID(Header, False)
                                            ' The header matches no known format, so retrying
                                            ' cannot help; the loop ends with an unknown type and
                                            ' the invalid-structure message is shown further down.
                                            Case PictureFormats.Type.Nothing
                                                'Wir haben was gefunden - was wir noch nicht kennen: Auffangen
                                                Exit While
                                            Case Else
                                                mv_Picture = New PictureFormats.Picture(f, PictureFormats.Picture.GetTypeFromID(Header, False))
                                        End Select
                                    Else
                                        Dim Header(11) As Byte
                                        f.Read(Header, 0, 12)
                                        f.Close()
                                        Select Case PictureFormats.Picture.GetTypeFromID(Header, False)
                                            Case PictureFormats.Type.Nothing
                                                'Wir haben was gefunden - was wir noch nicht kennen: Auffangen
                                                Exit While
                                            Case Else
                                                f = .OpenRead(-1)
                                                mv_Picture = New PictureFormats.Picture(f, PictureFormats.Picture.GetTypeFromID(Header, False))
                                        End Select
                                    End If
                                    mv_Picture.FileName = _oFile.FullName
                                    f.Dispose()
                                    ' The format ID comes from the header, and the type is checked
                                    ' again: zero or negative means the parse failed, which goes
                                    ' to another try.
                                    Select Case CInt(mv_Picture.ImageType)
                                        Case Is <= 0
                                            'Continue retries
                                        Case Else
                                            'OK geladen
                                            Exit While
                                    End Select
                                End With
                            Catch
                                ' Any exception during the header probe ends the attempts, leaving
                                ' whatever mv_Picture holds at that point.
                                Exit While
                            End Try
                        Case Else
                            'OK geladen
                            Exit While
                    End Select
                    Dim Text = ""
                    For Each ErrorMessage In mv_Picture.Error.Errors()
                        Text &= ErrorMessage.Description & vbNewLine
                    Next
                    Threading.Thread.Sleep(100)
                    mv_Picture.Dispose()
                    Idx += 1
                    ' Idx counts failed tries: after the fourth failure it reaches 4 and the loop
                    ' stops.
                    If Idx > 3 Then
                        Exit While
                    End If
                End While
                ' Both branches apply the same rule: a type that can take metadata enables the
                ' IPTC editor, with editability following the file's read-only state; any other
                ' type disables the editor and marks the picture not editable.
                If Not mv_IPTCView.EnableControl Then
                    If PictureFormats.Picture.IsFileTypeMetaWriteable(mv_Picture.ImageType) Then
                        mv_Editable = Not mv_Picture.IsReadOnly
                        mv_IPTCView.EnableControl = True
                    Else
                        mv_IPTCView.EnableControl = False
                        mv_Editable = False
                    End If
                Else
                    If PictureFormats.Picture.IsFileTypeMetaWriteable(mv_Picture.ImageType) Then
                        mv_Editable = Not mv_Picture.IsReadOnly
                        mv_IPTCView.EnableControl = True
                    Else
                        mv_IPTCView.EnableControl = False
                        mv_Editable = False
                    End If
                End If
                ' A positive ImageType means the picture was parsed.
                Select Case CInt(mv_Picture.ImageType)
                    Case Is > 0
                        If Not mv_Status Is Nothing Then
                            With mv_Status
                                ' Appends the pixel size to the file name in the status bar, for
                                ' example a 4000 by 3000 image adds " (4000x3000)".
                                .Text &= " (" & mv_Picture.Width.ToString & "x" & mv_Picture.Height.ToString & ")"
                            End With
                        End If
                        Try
                            ' Refreshes only the visible tab; other tabs get the picture when they
                            ' are selected.
                            TabPageChanged(mv_Tab.SelectedTab)
                        Catch Ex As Exception
                            AppFunctions.ProtokollAppendText("" & Ex.Message)
                        End Try
                        ' The viewer is updated through ThreadSaveSet rather than directly, so
                        ' SetPicture runs later on the viewer's own thread.
                        If Not Show Is Nothing AndAlso Show.Visible Then
                            ThreadSaveSet()
                        End If
                        AddToRecentList(_oFile.FullName)
                    Case Else
                        MessageBox.Message.Show(mv_Tab.FindForm, _Resources(ResourceIndex.ErrorNoValidFileStructure), "", eIcon.Exclamation, eButton.Ok, eButton.Ok)
                        If Not Show Is Nothing AndAlso Show.Visible Then
                            ThreadSaveSet()
                        End If
                        UnSelect()
                End Select
                Try
                    ' Subscriber exceptions are swallowed so they cannot reach the load error
                    ' handling below.
                    OnFileLoaded()
                Catch
                End Try
            End If
        Catch ex As Exception
            ' Offline files get their own notice; all other exceptions are reported with their
            ' source and message.
            If Not Info Is Nothing AndAlso Info.FileInfo.IsOffline Then
                MessageBox.Message.Show(_Resources(ResourceIndex.CurrentNoOfflineFiles), Info.DBInfo.FileName, eIcon.Information, eButton.Ok, eButton.None)
            Else
                MessageBox.Message.Show(_Resources(ResourceIndex.ErrorSource) & " [" & ex.Source & "]: " & ex.Message, _Resources(ResourceIndex.LoadErrorTitle), eIcon.Exclamation, eButton.Ok, eButton.None)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Starts a short-lived background thread whose only job is to hand the viewer update back
    ''' through Invoke after a 50 ms pause.
    ''' </summary>
    Private Sub ThreadSaveSet()
        Dim t As New Threading.Thread(AddressOf ThreadView)
        t.Start()
    End Sub

    Private Sub ThreadView()
        Threading.Thread.Sleep(50)
        ' Invoke runs ThreadXView on the thread that owns the viewer window, as WinForms controls
        ' must be touched on their own thread; it fails if Show has been set to Nothing in the
        ' meantime.
        Show.Invoke(New Action(AddressOf ThreadXView))
    End Sub

    Private Sub ThreadXView()
        ' The second argument is the read-only flag, the inverse of mv_Editable.
        Show.SetPicture(mv_Picture, Not mv_Editable)
    End Sub

    ''' <summary>
    ''' Passes straight through to the thumbnail view; SaveFile switches it off while writing and
    ''' the IPTC editor can toggle it through its event.
    ''' </summary>
    Public Property FileSystemAction() As Boolean
        Get
            Return mv_Source.FileSystemAction
        End Get
        Set(ByVal value As Boolean)
            mv_Source.FileSystemAction = value
        End Set
    End Property

    ''' <summary>
    ''' A multi-selection in the thumbnail view goes only to the IPTC editor.
    ''' </summary>
    Public Sub SelectFiles(ByVal Files() As FileInfo) Handles mv_Source.FilesSelected
        mv_IPTCView.SelectFiles(Files)
    End Sub

    Public ReadOnly Property Picture() As PictureFormats.Picture
        Get
            Return mv_Picture
        End Get
    End Property

    ''' <summary>
    ''' Writes pending edits into the open picture and saves it, either in place or, when NewFile is
    ''' given, to that path; with no new path and no pending edits it does nothing.
    ''' </summary>
    Public Sub SaveFile(Optional ByRef NewFile As String = "")
        Dim Obj As FileInfo = _oFile
        Dim UseNewFile As Boolean = Not String.IsNullOrEmpty(NewFile)
        If UseNewFile Then
            Obj = FileInfo.Create(NewFile)
        End If
        If UseNewFile OrElse mv_Dirty Then
            ' Each editor first transfers its dirty content into mv_Picture, so the single save
            ' call below writes everything together.
            If mv_IPTCView.Dirty Then
                mv_Picture.IPTCObject = mv_IPTCView.IPTCObject()
            End If
            If _XMPView.Dirty Then
                _XMPView.Save(True)
            End If
            If Not Show Is Nothing Then
                Show.Save()
            End If
            If _ContactView.Dirty Then
                _ContactView.Save(True)
            End If
            ' The thumbnail view's file-system action is switched off for the duration of the
            ' write and switched back on after either outcome.
            mv_Source.FileSystemAction = False
            ' Raw formats are not written, since OrElse skips SaveWithXMP, and are still handled
            ' as a successful save; a successful save refreshes the thumbnail, reloads the IPTC
            ' view and clears all dirty flags.
            If PictureFormats.Picture.IsFileRaw(Obj.DisplayName) OrElse mv_Picture.SaveWithXMP(Obj) Then
                mv_Source.RefreshThumbnail(Obj)
                mv_IPTCView.View(False)
                Dirty = False
            Else
                ' Builds one line per collected error as number in hex, description, creator and
                ' cause, for example number 255 starts the line with "FF: "; the list is cleared
                ' afterwards so the next save starts empty.
                Dim ErrorList(mv_Picture.Error.Count - 1) As String
                For idx As Integer = 0 To mv_Picture.Error.Count - 1
                    Dim ErrorMessage = mv_Picture.Error(idx)
                    ErrorList(idx) = Hex(ErrorMessage.Number) & ": " & ErrorMessage.Description & ": " & ErrorMessage.Creator & "(" & ErrorMessage.Cause.ToString & ")" 'Fehler ausgeben
                Next
                mv_Picture.Error.Clear()
                MessageBox.Message.Show(mv_Tab.FindForm, _Resources(ResourceIndex.ErrorOnStore) & vbNewLine & Obj.FullName & vbNewLine & String.Join(vbNewLine, ErrorList), "", eIcon.Exclamation, eButton.Ok, eButton.Ok)
            End If
            mv_Source.FileSystemAction = True
        End If
    End Sub

    ''' <summary>
    ''' Setting the value does work only when it changes: true shows the modified marker (only for
    ''' editable pictures) and enables the save button; false clears both and resets the dirty flag
    ''' of all six sub-views.
    ''' </summary>
    Public Property Dirty() As Boolean
        Get
            Return mv_Dirty
        End Get
        Set(value As Boolean)
            If mv_Dirty <> value Then
                mv_Dirty = value
                Select Case value
                    Case True
                        If Not mv_StatusDirty Is Nothing Then
                            If mv_Editable Then
                                mv_StatusDirty.Text = Encoding.UTF8.GetString(New Byte() {&H2B})
                            Else
                                mv_StatusDirty.Text = Encoding.UTF8.GetString(New Byte() {}).ToString
                            End If
                        End If
                        If Not mv_SaveButton Is Nothing Then
                            mv_SaveButton.Enabled = True
                        End If
                    Case False
                        If Not mv_StatusDirty Is Nothing Then
                            mv_StatusDirty.Text = Encoding.UTF8.GetString(New Byte() {}).ToString
                        End If
                        If Not mv_SaveButton Is Nothing Then
                            mv_SaveButton.Enabled = False
                        End If
                        mv_IPTCView.Dirty = False
                        mv_ExifView.Dirty = False
                        _ICCView.Dirty = False
                        _PictureInfo.Dirty = False
                        _XMPView.Dirty = False
                        _ContactView.Dirty = False
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Lets the IPTC editor switch the thumbnail view's file-system action through this class.
    ''' </summary>
    Private Sub mv_IPTCView_ChangeFileSystemAction(ByVal value As Boolean) Handles mv_IPTCView.ChangeFileSystemAction
        FileSystemAction = value
    End Sub

    ''' <summary>
    ''' A sub-view reports that its own edits are gone; the aggregate flag is cleared only when none
    ''' of the six sub-views is still dirty.
    ''' </summary>
    Private Sub mv_IPTCView_ClearDirty() Handles mv_IPTCView.ClearDirty, mv_ExifView.ClearDirty
        If mv_ExifView.Dirty Then
            Return
        End If
        If mv_IPTCView.Dirty Then
            Return
        End If
        If _PictureInfo.Dirty Then
            Return
        End If
        If _ContactView.Dirty Then
            Return
        End If
        If _XMPView.Dirty Then
            Return
        End If
        If _ICCView.Dirty Then
            Return
        End If
        Dirty = False
    End Sub

    ''' <summary>
    ''' Adds an empty Exif block to the open picture in the way its format needs, then marks the
    ''' file dirty and redraws the Exif tab; raw and other types without support leave without
    ''' changes.
    ''' </summary>
    Private Sub mv_ExifView_ExifCreate() Handles mv_ExifView.ExifCreate
        Select Case mv_Picture.ImageType
            Case PictureFormats.Type.JPEG, PictureFormats.Type.MPO, PictureFormats.Type.JPS, PictureFormats.Type.SSI
                DirectCast(mv_Picture.SourceClass, PictureFormats.JPEG).ExifCreate()
            Case PictureFormats.Type.TIFF
                With DirectCast(mv_Picture.SourceClass, PictureFormats.Tiff)
                    Select Case .TiffType()
                        ' TIFF subtype 3 does not get an Exif block; the user sees entry 3 of
                        ' PictureInfo.ResourceNames and nothing is marked dirty.
                        Case 3
                            MessageBox.Message.Show(PictureInfo.ResourceNames()(3), String.Empty, eIcon.Information, eButton.Ok, eButton.None)
                            Exit Sub
                        Case Else
                            .ExifCreate()
                    End Select
                End With
            Case PictureFormats.Type.PNG, PictureFormats.Type.PNS
                DirectCast(mv_Picture.SourceClass, PictureFormats.PNG).ExifCreate()
            Case PictureFormats.Type.WEBP
                With DirectCast(mv_Picture.SourceClass, PictureFormats.WebP)
                    ' WebP gets a new big-endian TIFF structure with the standard TIFF magic
                    ' number 42, filled with a fresh Exif block and imported; the common lines
                    ' after the Select then mark dirty and redraw a second time.
                    Dim Exif As New PictureFormats.Tiff(ByteOrder.BigEndian, 42, "Exif")
                    Exif.ExifCreate()
                    .ExifImport(Exif)
                    Dirty = True
                End With
                mv_ExifView.View(mv_Picture, True, mv_Editable)
            Case PictureFormats.Type.JPEGXR
                DirectCast(mv_Picture.SourceClass, PictureFormats.JPEGXR).ExifCreate()
            Case PictureFormats.Type.BMP, PictureFormats.Type.ORF, PictureFormats.Type.CR2, PictureFormats.Type.NEF, PictureFormats.Type.PEF, PictureFormats.Type.ARW, PictureFormats.Type.ERF, PictureFormats.Type.DNG, PictureFormats.Type.NRW, PictureFormats.Type.RAF, PictureFormats.Type.CRW, PictureFormats.Type.SR2, PictureFormats.Type.KDC, PictureFormats.Type.MRW, PictureFormats.Type.PANALEICA, PictureFormats.Type.SRW, PictureFormats.Type.MEF, PictureFormats.Type.PPM, PictureFormats.Type._3FR, PictureFormats.Type.FFF, PictureFormats.Type.MOS, PictureFormats.Type.DCR, PictureFormats.Type.SRF, PictureFormats.Type.CR3, PictureFormats.Type.PCD, PictureFormats.Type.CANONTIFFOLD
                'no action
                Exit Sub
            Case Else
                'no action
                Exit Sub
        End Select
        Dirty = True
        mv_ExifView.View(mv_Picture, True, mv_Editable)
    End Sub

    ''' <summary>
    ''' Removes the Exif block only when the picture has one; JPEG (without the related stereo
    ''' types), TIFF, PNG, WebP and JPEG XR are handled, every other type leaves unchanged.
    ''' </summary>
    Private Sub mv_ExifView_ExifDelete() Handles mv_ExifView.ExifDelete
        If mv_Picture.HasExif(False) Then
            Select Case mv_Picture.ImageType
                Case PictureFormats.Type.JPEG
                    DirectCast(mv_Picture.SourceClass, PictureFormats.JPEG).ExifDelete()
                Case PictureFormats.Type.TIFF
                    ' The result of the delete is not used; the file is marked dirty whatever it
                    ' returns.
                    If DirectCast(mv_Picture.SourceClass, PictureFormats.Tiff).ExifDelete() Then
                    End If
                Case PictureFormats.Type.PNG, PictureFormats.Type.PNS
                    DirectCast(mv_Picture.SourceClass, PictureFormats.PNG).ExifDelete()
                Case PictureFormats.Type.WEBP
                    ' Importing Nothing is how the Exif block is removed from a WebP file.
                    If DirectCast(mv_Picture.SourceClass, PictureFormats.WebP).ExifImport(Nothing) Then
                    End If
                Case PictureFormats.Type.JPEGXR
                    With DirectCast(mv_Picture.SourceClass, PictureFormats.JPEGXR)
                        .Page(0).TagDelete(PictureFormats.JPEGXRTAG.ExifMetaData)
                    End With
                Case Else
                    Exit Sub
            End Select
            Dirty = True
        End If
    End Sub

    ''' <summary>
    ''' Any sub-view or the viewer reporting a change sets the aggregate flag.
    ''' </summary>
    Private Sub mv_ExifView_IsDirty() Handles mv_IPTCView.IsDirty, mv_ExifView.IsDirty, _PictureInfo.IsDirty, _XMPView.IsDirty, _ContactView.IsDirty, _ICCView.IsDirty
        Dirty = True
    End Sub


    ''' <summary>
    ''' Up and Down in the IPTC editor move the thumbnail focus to the previous or next picture; any
    ''' other key is ignored.
    ''' </summary>
    Private Sub mv_IPTCView_KeyAction(ByVal key As System.Windows.Forms.Keys) Handles mv_IPTCView.KeyAction
        Select Case key
            Case Keys.Up
                mv_Source.ChangeFocus(Thumbnail.View.FocusChange.Up)
            Case Keys.Down
                mv_Source.ChangeFocus(Thumbnail.View.FocusChange.Dn)
        End Select
    End Sub

    Public Sub SaveFile_Event() Handles mv_IPTCView.SaveFile
        Me.SaveFile()
    End Sub

    ''' <summary>
    ''' Refreshes one thumbnail by full path after the IPTC editor changes a file.
    ''' </summary>
    Public Sub RefreshTumbnail(ByVal [File] As FileInfo) Handles mv_IPTCView.RefreshThumb
        mv_Source.RefreshThumbnail([File].FullName)
    End Sub

    Public Sub RefreshTumbnails() Handles mv_IPTCView.RefreshAllThumb
        mv_Source.RefreshThumbnails(True)
    End Sub

    Public Sub RefreshTumbnails(ByVal Files() As FileInfo) Handles mv_IPTCView.RefreshThumbs
        mv_Source.RefreshThumbnails(Files)
    End Sub

    ''' <summary>
    ''' Refreshes the files from StartIndex to EndIndex inclusive: with indexes 2 and 4 the
    ''' thumbnails of Files(2), Files(3) and Files(4) are refreshed; with EndIndex below StartIndex
    ''' the array is trimmed to zero entries.
    ''' </summary>
    Public Sub RefreshTumbnails(ByVal Files() As FileInfo, ByVal StartIndex As Integer, ByVal EndIndex As Integer) Handles mv_IPTCView.RefreshThumbsEx
        ' Sized to the whole input as an upper bound, which assumes the range lies inside Files.
        Dim Result(Files.GetUpperBound(0)) As FileInfo
        Dim idxS As Integer = 0
        For idx As Integer = StartIndex To EndIndex
            Result(idxS) = Files(idx)
            idxS += 1
        Next
        ReDim Preserve Result(idxS - 1)
        mv_Source.RefreshThumbnails(Result)
    End Sub

    ''' <summary>
    ''' When the thumbnail view reports a change on the open file, the file is closed (possibly
    ''' asking to save) and reloaded, but only if the close went through; a cancelled prompt leaves
    ''' _oFile set and skips the reload.
    ''' </summary>
    Private Sub mv_Source_FocusedFileChanged(Info As Thumbnail.PictureInfo) Handles mv_Source.FocusedFileChanged
        If _oFile IsNot Nothing Then
            If _oFile = Info.FileInfo Then
                CloseFile(_oFile)
                If _oFile Is Nothing Then
                    LoadFile(Info)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the open file after settling pending edits, then resets every view and replays any
    ''' load parked by LoadFile.
    ''' </summary>
    Public Sub CloseFile(Optional ByVal f As FileInfo = Nothing) Handles mv_Source.FileDeFocused
        ' The static flag blocks reentry, because saving, the prompt and the focus calls below can
        ' raise thumbnail events that come back here.
        Static InCloseFile As Boolean = False
        If InCloseFile Then
            Exit Sub
        End If
        InCloseFile = True
        Try
            ' A defocus for some other file is ignored unless the open file was deleted, in which
            ' case any argument closes it.
            If Not f Is Nothing AndAlso Not mv_bDeleted AndAlso f <> _oFile Then
                Return
            End If
            If Not mv_Status Is Nothing Then
                mv_Status.Text = String.Empty
            End If
            If mv_Dirty Then
                ' With the viewer toggle checked, an editable picture is saved without asking; a
                ' read-only one has its edits dropped.
                If DirectCast(mv_ToolZeile.Items.Find(Encoding.UTF8.GetString(New Byte() {&H53, &H68, &H6F, &H77}), False)(0), ToolStripButton).Checked Then
                    mv_SelectionFlag = False
                    If mv_Editable Then
                        SaveFile()
                    End If
                Else
                    Dim ShowView As Boolean = False
                    ' The viewer is hidden while the prompt is open and shown again afterwards
                    ' unless the user cancels.
                    If Not Show Is Nothing AndAlso Show.Visible Then
                        ShowView = True
                        Show.Hide()
                    End If
                    Select Case MessageBox.Message.Show(mv_Tab.FindForm, String.Format(_Resources(ResourceIndex.MessageFileChanged), _oFile.FullName) & Environment.NewLine & Environment.NewLine & _Resources(ResourceIndex.MessageAskSaveChanges), "", eIcon.Question, eButton.YesNoCancel, eButton.Yes)
                        Case eButton.No
                            mv_SelectionFlag = False
                        Case eButton.Yes
                            mv_SelectionFlag = False
                            Me.SaveFile()
                        Case eButton.Cancel
                            ' Cancel keeps the file open: the flag makes the next LoadFile undo
                            ' the focus change, and the focus is put back on this file, or on
                            ' nothing if it was deleted; Finally still clears the reentry guard.
                            mv_SelectionFlag = True
                            If mv_bDeleted Then
                                mv_Source.SetFileFocus("", False, False)
                            Else
                                mv_Source.SetFileFocus(_oFile.FullName, False, False)
                            End If
                            Return
                    End Select
                    If ShowView Then
                        Show.Show(mv_Tab.FindForm)
                    End If
                End If
            End If
            Dirty = False
            mv_IPTCView.SaveLastKeyWords()
            mv_ExifView.Clear()
            mv_Picture = Nothing
            _PictureInfo.Picture = Nothing
            _XMPView.Picture = Nothing
            _ContactView.Picture = Nothing
            _ICCView.Picture = Nothing
            mv_bDeleted = False
            ' From here on no file is open, which is what FocusedFileChanged checks to decide
            ' whether to reload.
            _oFile = Nothing
            If Not _LoadFileFailed Is Nothing Then
                ' The parked load runs while the reentry guard is still set, so a CloseFile call
                ' triggered inside it returns at once.
                LoadFile(_LoadFileFailedInfo)
                _LoadFileFailed = Nothing
                _LoadFileFailedInfo = Nothing
            End If
            OnFileClosed(_oFile)
        Finally
            InCloseFile = False
        End Try
    End Sub

    ''' <summary>
    ''' With no file focused the IPTC editor is emptied and disabled.
    ''' </summary>
    Private Sub mv_Source_NoFocus() Handles mv_Source.NoFocus
        mv_IPTCView.Clear(True)
        mv_IPTCView.EnableControl = False
    End Sub

    Public Sub UnSelect() Handles mv_Source.UnSelect
    End Sub

    ''' <summary>
    ''' Before the thumbnail view opens a dialog, a visible viewer is hidden and its window state
    ''' stored in the state object, so the end handler can restore it.
    ''' </summary>
    Private Sub mv_Source_StartDialogAction(ByVal Sender As Thumbnail.View, ByVal State As Thumbnail.View.DialogState) Handles mv_Source.StartDialogAction
        If Not Show Is Nothing AndAlso Show.Visible Then
            State.Action = True
            State.Flags = Show.WindowState
            Try
                Show.Hide()
                DirectCast(mv_ToolZeile.Items(Encoding.UTF8.GetString(New Byte() {&H53, &H68, &H6F, &H77})), ToolStripButton).Checked = False
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the viewer again after the dialog if it was hidden for it, first syncing its picture
    ''' with the open one; if no picture is open the viewer is cleared and stays hidden.
    ''' </summary>
    Private Sub mv_Source_EndDialogAction(ByVal Sender As Thumbnail.View, ByVal State As Thumbnail.View.DialogState) Handles mv_Source.EndDialogAction
        If State.Action Then
            State.Action = False
            If Not Show Is Nothing Then
                Try
                    If Show.Picture IsNot Nothing Then
                        If Show.Picture IsNot mv_Picture Then
                            Show.SetPicture(mv_Picture, Not mv_Editable)
                        End If
                        If mv_Picture Is Nothing Then
                            Show.ClearPicture()
                            Exit Sub
                        End If
                    End If
                    Show.Show(mv_Tab.FindForm)
                    Show.WindowState = CType(State.Flags, FormWindowState)
                Catch

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' A rename of the open file replaces _oFile with a copy under the new name and notifies
    ''' subscribers as for a new load.
    ''' </summary>
    Private Sub mv_Source_FocusedFileRenamed(ByVal OldName As String, ByVal NewName As String) Handles mv_Source.FocusedFileRenamed
        If _oFile.FullName = OldName Then
            _oFile = _oFile.Clone(NewName)
            OnFileLoaded()
        End If
    End Sub

    ''' <summary>
    ''' Only sets the marker; the following defocus or focus-change event performs the close with
    ''' it.
    ''' </summary>
    Private Sub mv_Source_FocusedFileDeleted(ByVal FullName As String) Handles mv_Source.FocusedFileDeleted
        mv_bDeleted = True
    End Sub

    ''' <summary>
    ''' Must be called before any path that reads mv_ToolZeile, such as closing a dirty file,
    ''' deleting the open file or closing the viewer, since those look up the viewer toggle in this
    ''' strip; the save button is found here by name.
    ''' </summary>
    Public Sub AddToolStrip(ByVal oToolstrip As ToolStrip, ByVal oStatestrip As ToolStrip)
        mv_ToolZeile = oToolstrip
        mv_SaveButton = mv_ToolZeile.Items(Encoding.UTF8.GetString(New Byte() {&H53, &H70, &H65, &H69, &H63, &H68, &H65, &H72, &H6E}))
        mv_IPTCView.AddToolStrip(mv_ToolZeile, oStatestrip)
    End Sub

    ''' <summary>
    ''' Leaving a tab commits that tab's pending edits into the open picture.
    ''' </summary>
    Private Sub mv_Tab_Deselected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles mv_Tab.Deselected
        TabPageFinished(e.TabPage)
    End Sub

    Private Sub mv_Tab_Selected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles mv_Tab.Selected
        TabPageChanged(e.TabPage)
    End Sub

    ''' <summary>
    ''' Loads the open picture into the tab being shown; the IPTC editor is reloaded only when it
    ''' holds no unsaved edits, so switching tabs cannot overwrite them.
    ''' </summary>
    Private Sub TabPageChanged(ByVal Page As TabPage)
        Select Case Page.Name
            Case Encoding.UTF8.GetString(New Byte() {&H45, &H78, &H69, &H66})
                If mv_Picture IsNot Nothing Then
                    If Not mv_ExifView Is Nothing Then
                        mv_ExifView.View(mv_Picture, True, mv_Editable)
                    End If
                End If
            Case Encoding.UTF8.GetString(New Byte() {&H53, &H75, &H63, &H68, &H65, &H6E})
                If mv_Picture IsNot Nothing Then
                    If Not mv_IPTCView Is Nothing Then
                        If Not mv_IPTCView.Dirty Then
                            mv_IPTCView.View(mv_Picture)
                        End If
                    End If
                End If
            Case Encoding.UTF8.GetString(New Byte() {&H49, &H6E, &H66, &H6F, &H72, &H6D, &H61, &H74, &H69, &H6F, &H6E})
                ' Unlike the other cases this one assigns even when mv_Picture is Nothing, which
                ' empties the information panel.
                _PictureInfo.Picture = mv_Picture
            Case Encoding.UTF8.GetString(New Byte() {&H58, &H4D, &H50})
                If mv_Picture IsNot Nothing Then
                    If _XMPView IsNot Nothing Then
                        _XMPView.Picture = mv_Picture
                    End If
                End If
            Case Encoding.UTF8.GetString(New Byte() {&H49, &H43, &H43, &H50, &H72, &H6F, &H66, &H69, &H6C})
                If mv_Picture IsNot Nothing Then
                    If _ICCView IsNot Nothing Then
                        _ICCView.Picture = mv_Picture
                    End If
                End If
            Case Encoding.UTF8.GetString(New Byte() {&H4B, &H6F, &H6E, &H74, &H61, &H6B, &H74})
                If mv_Picture IsNot Nothing Then
                    If _ContactView IsNot Nothing Then
                        _ContactView.Picture = mv_Picture
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Commits the edits of the tab being left: IPTC edits go into the picture's IPTC object, while
    ''' the information, XMP and contact views save with the argument False; the Exif and ICC tabs
    ''' have nothing to commit here.
    ''' </summary>
    Private Sub TabPageFinished(ByVal Page As TabPage)
        Select Case Page.Name
            Case Encoding.UTF8.GetString(New Byte() {&H53, &H75, &H63, &H68, &H65, &H6E})
                If mv_Picture IsNot Nothing Then
                    If Not mv_IPTCView Is Nothing Then
                        If mv_IPTCView.Dirty Then
                            mv_Picture.IPTCObject = mv_IPTCView.IPTCObject
                        End If
                    End If
                End If
            Case Encoding.UTF8.GetString(New Byte() {&H49, &H6E, &H66, &H6F, &H72, &H6D, &H61, &H74, &H69, &H6F, &H6E})
                If mv_Picture IsNot Nothing Then
                    If Not _PictureInfo Is Nothing Then
                        If _PictureInfo.Dirty Then
                            _PictureInfo.Save(False)
                        End If
                    End If
                End If
            Case Encoding.UTF8.GetString(New Byte() {&H58, &H4D, &H50})
                If mv_Picture IsNot Nothing Then
                    If Not _XMPView Is Nothing Then
                        If _XMPView.Dirty Then
                            _XMPView.Save(False)
                        End If
                    End If
                End If
            Case Encoding.UTF8.GetString(New Byte() {&H4B, &H6F, &H6E, &H74, &H61, &H6B, &H74})
                If mv_Picture IsNot Nothing Then
                    If Not _ContactView Is Nothing Then
                        If _ContactView.Dirty Then
                            _ContactView.Save(False)
                        End If
                    End If
                End If
        End Select
    End Sub

    Private Sub mv_SaveButton_Click(sender As Object, e As System.EventArgs) Handles mv_SaveButton.Click
        SaveFile()
    End Sub

    ''' <summary>
    ''' Toggles the viewer window: opening it creates the window on first use and shows the open
    ''' picture; with no picture the button is set checked without a window; closing hides the
    ''' window and clears its picture.
    ''' </summary>
    Private Sub mv_ToolZeile_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mv_ToolZeile.ItemClicked
        Select Case e.ClickedItem.Name
            Case Encoding.UTF8.GetString(New Byte() {&H53, &H68, &H6F, &H77})
                If Not DirectCast(e.ClickedItem, ToolStripButton).Checked Then
                    If Show Is Nothing Then
                        Show = New ViewPicture(mv_INI)
                    End If
                    If Not mv_Picture Is Nothing Then
                        Show.SetPicture(mv_Picture, Not mv_Editable)
                        Try
                            Show.Show(mv_Tab.FindForm)
                        Catch ex As Exception

                        End Try
                    Else
                        DirectCast(e.ClickedItem, ToolStripButton).Checked = True
                    End If
                Else
                    Show.Hide()
                    Show.ClearPicture()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Refreshes the visible tab when the viewer's change flags include that tab's kind of data,
    ''' then always marks the file dirty.
    ''' </summary>
    Private Sub View_DataChanged(ByVal Sender As Object, ByVal change As ViewPicture.ChangeType) Handles Show.DataChanged
        Select Case mv_Tab.SelectedTab.Name
            Case Encoding.UTF8.GetString(New Byte() {&H45, &H78, &H69, &H66})
                ' ChangeType is tested as a bit set, so one notice can cover several kinds of
                ' data.
                If (change And ViewPicture.ChangeType.Exif) > 0 Then
                    If mv_Picture IsNot Nothing Then
                        If Not mv_ExifView Is Nothing Then
                            mv_ExifView.View(mv_Picture, True, mv_Editable)
                        End If
                    End If
                End If
            Case Encoding.UTF8.GetString(New Byte() {&H53, &H75, &H63, &H68, &H65, &H6E})
                If (change And ViewPicture.ChangeType.IPTC) > 0 Then
                    If mv_Picture IsNot Nothing Then
                        If Not mv_IPTCView Is Nothing Then
                            If Not mv_IPTCView.Dirty Then
                                mv_IPTCView.View(mv_Picture)
                            End If
                        End If
                    End If
                End If
            Case Encoding.UTF8.GetString(New Byte() {&H49, &H6E, &H66, &H6F, &H72, &H6D, &H61, &H74, &H69, &H6F, &H6E})
                _PictureInfo.Picture = mv_Picture
            Case Encoding.UTF8.GetString(New Byte() {&H58, &H4D, &H50})
                If (change And ViewPicture.ChangeType.XMP) > 0 Then
                    If mv_Picture IsNot Nothing Then
                        If Not _XMPView Is Nothing Then
                            _XMPView.Picture = mv_Picture
                            ' The XMP view is marked dirty directly so its data is written on the
                            ' next save.
                            _XMPView.Dirty = True
                        End If
                    End If
                End If
        End Select
        Dirty = True
    End Sub

    Private Sub View_IsDirty(ByVal Sender As ViewPicture, ByVal change As ViewPicture.ChangeType) Handles Show.IsDirty
        Dirty = True
    End Sub

    Private Sub View_FocusChange(ByVal Key As System.Windows.Forms.Keys) Handles Show.FocusChange
        mv_IPTCView_KeyAction(Key)
    End Sub

    ''' <summary>
    ''' Unchecks the toggle and drops the reference, so the next click creates a new viewer instead
    ''' of using the closed form.
    ''' </summary>
    Private Sub View_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Show.FormClosed
        DirectCast(mv_ToolZeile.Items(Encoding.UTF8.GetString(New Byte() {&H53, &H68, &H6F, &H77})), ToolStripButton).Checked = False
        Show = Nothing
    End Sub

    Public Function IPTCView() As IPTCView
        Return mv_IPTCView
    End Function

    Public Function ExifView() As ExifView
        Return mv_ExifView
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no IPTC editor.
    ''' </summary>
    Public Function AutoCompleteControl() As AutoComplete
        If Not mv_IPTCView Is Nothing Then
            Return mv_IPTCView.AutoCompleteControl
        End If
        Return Nothing
    End Function

    Private Sub mv_IPTCView_ValuesForBatch(ByVal List As List(Of IPTCView.SheetItem)) Handles mv_IPTCView.ValuesForBatch
        RaiseEvent IPTCValuesToBatch(List)
    End Sub

    Private Sub mv_IPTCView_ValuesForSearch(List As List(Of IPTCView.SheetItem)) Handles mv_IPTCView.ValuesForSearch
        RaiseEvent IPTCValuesToSearch(List)
    End Sub

    '###############Recent File List Handling
    Protected Sub AddToRecentList(FileName As String)
        Dim Index As Integer
        ' IndexOf compares strings exactly, so two spellings of one path that differ only in case
        ' stay as separate entries.
        Do
            Index = _RecentFiles.IndexOf(FileName)
            If Index >= 0 Then
                _RecentFiles.RemoveAt(Index)
            End If
        Loop Until Index = -1
        _RecentFiles.Insert(0, FileName)
        ' With the default of 10, an eleventh entry calls RemoveRange(10, 1), which drops the
        ' oldest item.
        If _RecentFiles.Count > _MaxRecentFiles Then
            _RecentFiles.RemoveRange(_MaxRecentFiles, (_RecentFiles.Count - _MaxRecentFiles))
        End If
        Try
            ' A failure to register the path with the system only goes to the log; the in-memory
            ' list is already updated.
            RenraRia.API.API.RecentDocsAdd(FileName)
        Catch ex As Exception
            AppFunctions.ProtokollAppendText(FileName & "" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the property file in the section's key order and skips paths that no
    ''' longer exist on disk.
    ''' </summary>
    Protected Sub LoadRecentList()
        Dim mv_INI As INI.FileBase = AppFunctions.PropertyFile
        Dim Section As INI.Section = Nothing
        _RecentFiles.Clear()
        If mv_INI.SectionExists(Encoding.UTF8.GetString(New Byte() {&H52, &H65, &H63, &H65, &H6E, &H74})) Then
            Section = mv_INI.Item(Encoding.UTF8.GetString(New Byte() {&H52, &H65, &H63, &H65, &H6E, &H74}), True)
            For Each Key In Section.Keys
                If IO.File.Exists(Key.Value) Then
                    _RecentFiles.Add(Key.Value)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the whole section with keys numbered from 0 in list order and flags the file as
    ''' changed; the write to disk happens in SaveAll right after this call.
    ''' </summary>
    Protected Sub SaveRecentList()
        Dim mv_INI As INI.FileBase = AppFunctions.PropertyFile
        Dim Section As INI.Section = Nothing
        If Not mv_INI.SectionExists(Encoding.UTF8.GetString(New Byte() {&H52, &H65, &H63, &H65, &H6E, &H74})) Then
            mv_INI.SectionAdd(Encoding.UTF8.GetString(New Byte() {&H52, &H65, &H63, &H65, &H6E, &H74}), True)
        End If
        Section = mv_INI.Item(Encoding.UTF8.GetString(New Byte() {&H52, &H65, &H63, &H65, &H6E, &H74}), True)
        Section.Clear()
        For i = 0 To _RecentFiles.Count - 1
            Section.KeyAdd(i.ToString, _RecentFiles.Item(i))
        Next
        mv_INI.IsChanged = True
    End Sub

    ''' <summary>
    ''' Clears the list only in memory; the property file loses the entries at the next
    ''' SaveRecentList.
    ''' </summary>
    Private Sub tsmDeleteRecentList_Click(sender As Object, e As System.EventArgs) Handles _tsmRecentListDelete.Click
        _mnuFile.HideDropDown()
        _RecentFiles.Clear()
    End Sub

    ''' <summary>
    ''' Only the items added by DropDownOpening are acted on, recognized by their empty Name; the
    ''' named fixed entries are ignored here.
    ''' </summary>
    Private Sub tsmRecentList_DropDownItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles _tsmRecentListParent.DropDownItemClicked
        Dim FilePath As String
        _mnuFile.HideDropDown()
        If String.IsNullOrEmpty(e.ClickedItem.Name) Then
            If Not IO.File.Exists(e.ClickedItem.Text) Then
                Return
            End If
            ' Closing may ask to save; if the user cancels, the selection flag is set and the
            ' recent entry is not opened.
            CloseFile()
            If mv_SelectionFlag Then
                mv_SelectionFlag = False
                Return
            Else
                FilePath = IO.Path.GetDirectoryName(e.ClickedItem.Text)
                ' Switches the directory view first when the file is in another folder, so the
                ' thumbnail view can find and focus it.
                If Not FilePath = mv_Source.DirView.Path Then
                    If Not mv_Source.DirView.SelectPath(FilePath, True) Then
                    End If
                End If
            End If
            mv_Source.SetFileFocus(e.ClickedItem.Text, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the menu each time it opens: items from index 2 onward are removed, keeping the
    ''' first two fixed entries, and one item per recent path is appended, with the path as its
    ''' text.
    ''' </summary>
    Private Sub tsmRecentList_DropDownOpening(sender As Object, e As System.EventArgs) Handles _tsmRecentListParent.DropDownOpening
        With _tsmRecentListParent.DropDownItems
            For i As Integer = .Count - 1 To 2 Step -1
                .RemoveAt(i)
            Next
            For i As Integer = 0 To _RecentFiles.Count - 1
                .Add(_RecentFiles.Item(i))
            Next
        End With
    End Sub

End Class
