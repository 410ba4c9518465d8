' InitializeComponent des Hauptfensters: legt jedes Steuerelement an, das die Designer-Teile
' deklarieren, und setzt es dorthin, wo der Code es erwartet (Menüpunkte in ihre Menüs, Schaltflächen
' in ihre Werkzeugleisten, Werkzeugleisten in ihre Container, Registerkarten in das TabControl, die
' geteilten Bereiche mit Verzeichnisbaum und Dateiliste). Keine Gestaltung darüber hinaus.
Partial Class frmWPIPTC

    ''' <summary>
    ''' Assigned at the end of InitializeComponent; File_Window holds TabPageIPTC and IPTC_Window
    ''' holds TabPageExif.
    ''' </summary>
    Private File_Window As TabPage
    Private IPTC_Window As TabPage
    Private XMP_Window As TabPage
    Private VCard_Window As TabPage
    Private ICCProfile_Window As TabPage
    Private Batch_Window As TabPage
    Private Search_Window As TabPage
    Private FTP_Window As TabPage

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.staPath = New ToolStripStatusLabel()
        Me.Menuzeile = New MenuStrip()
        Me.ImageListSmallFiles = New ImageList(Me.components)
        Me.ImageListLargeFiles = New ImageList(Me.components)
        Me.staExif = New ToolStripStatusLabel()
        Me.staFile = New ToolStripStatusLabel()
        Me.staDirty = New ToolStripStatusLabel()
        Me.DateiToolStripMenuItem = New ToolStripMenuItem()
        Me.SpeichernToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripEnd = New ToolStripSeparator()
        Me.BeendenToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripContainer = New ToolStripContainer()
        Me.Toolzeile = New ToolStrip()
        Me.SpeichernToolStripButton = New ToolStripButton()
        Me.SplitMaster = New WPSplitContainer()
        Me.SplitFile = New WPSplitContainer()
        Me.CaptionFileView = New ToolStrip()
        Me.staFileView = New ToolStripLabel()
        Me.ToolFileAnsicht = New ToolStripDropDownButton()
        Me.MenuListe = New ToolStripMenuItem()
        Me.MenuDetails = New ToolStripMenuItem()
        Me.ViewList = New ListView()
        Me.DetailName = New ColumnHeader()
        Me.DetailExifDateTimeOriginal = New ColumnHeader()
        Me.TabControl = New AlleTro()
        Me.TabPageIPTC = New WPTabPage()
        Me.TabPageExif = New WPTabPage()
        Me.TreeExif = New TreeView()
        Me.ToolIPTC = New ToolStrip()
        Me.ToolStripIPTCCharSet = New ToolStripWPComboBox()
        Me.DurchschreibenToolStripButton = New ToolStripButton()
        Me.Statuszeile = New StatusStrip()
        Me.ToolStripProgress = New ToolStripProgressBar()
        Me.cmdSaveWithOutAsk = New ToolStripButton()
        Me.IPTCSheetNewToolStripButton = New ToolStripButton()
        Me.toolStripSeparatorIPTCDataSet = New ToolStripSeparator()
        Me.IPTCSheetCutToolStripButton = New ToolStripButton()
        Me.IPTCSheetCopyToolStripButton = New ToolStripButton()
        Me.IPTCSheetPasteToolStripButton = New ToolStripButton()
        Me.toolStripSeparatorIPTCAutoReplace = New ToolStripSeparator()
        Me.ToolStripShowPicture = New ToolStripButton()
        Me.ToolStripReplaceSection = New ToolStripWPComboBox()
        Me.ToolStripMemorySet = New ToolStripWPComboBox()
        Me.SpeichernUnterToolStripMenuItem = New ToolStripMenuItem()
        Me.AutomatischesSpeichernToolStripMenuItem = New ToolStripMenuItem()
        Me.ViewToolStripMenuItem = New ToolStripMenuItem()
        Me.ResetDialogdarstellungToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripMemoryAdd = New ToolStripButton()
        Me.ToolStripMemoryDelete = New ToolStripButton()
        Me.IPTCToolStripContainer = New ToolStripContainer()
        Me.ExifToolStripContainer = New ToolStripContainer()
        Me.ExifTreeSplitContainer = New WPSplitContainer()
        Me.ExifGrid = New DataGridView()
        Me.ExifSplitContainer = New WPSplitContainer()
        Me.ExifMainGrid = New WPSectionGrid()
        Me.ToolStripExifView = New ToolStrip()
        Me.cmdExifMainView = New ToolStripButton()
        Me.cmdExifTreeView = New ToolStripButton()
        Me.cmdExifDetailView = New ToolStripButton()
        Me.ExtrasToolStripMenuItem = New ToolStripMenuItem()
        Me.ImportierenToolStripMenuItem1 = New ToolStripMenuItem()
        Me.ExifDefinitionenToolStripMenuItem = New ToolStripMenuItem()
        Me.cmdExplore = New ToolStripButton()
        Me.ContextMenuExifTree = New ContextMenuStrip(Me.components)
        Me.InfoToolStripMenuItem = New ToolStripMenuItem()
        Me.ExifDetailSplitContainer = New WPSplitContainer()
        Me.ToolStripMenuItem5 = New ToolStripSeparator()
        Me.ExifTagWorkToolStripMenuItem = New ToolStripMenuItem()
        Me.ExifTagAddToolStripMenuItem = New ToolStripMenuItem()
        Me.ExifTagDeleteToolStripMenuItem = New ToolStripMenuItem()
        Me.ZwischenablageToolStripMenuItem = New ToolStripMenuItem()
        Me.TagKopierenToolStripMenuItem = New ToolStripMenuItem()
        Me.TagEinfügenToolStripMenuItem = New ToolStripMenuItem()
        Me.AblageLeerenToolStripMenuItem = New ToolStripMenuItem()
        Me.AlleEinfügenToolStripMenuItem = New ToolStripMenuItem()
        Me.tsmSepExifCopyItems = New ToolStripSeparator()
        Me.tssExif1 = New ToolStripSeparator()
        Me.ExifTextBaumKopierenToolStripButton = New ToolStripButton()
        Me.tssExif3 = New ToolStripSeparator()
        Me.TabPageBatch = New WPTabPage()
        Me.TabPageSearch = New WPTabPage()
        Me.BatchToolStripContainer = New ToolStripContainer()
        Me.SearchToolStripContainer = New ToolStripContainer()
        Me.TableBatchLayoutPanel = New TableLayoutPanel()
        Me.lstBatchIPTC = New VelmeLix()
        Me.lstBatchExif = New VelmeLix()
        Me.cmbBatchDirection = New ComboBox()
        Me.cmdBatchDelete = New Button()
        Me.cmdBatchAdd = New Button()
        Me.lstBatchWork = New VelmeLix()
        Me.cmdBatchUp = New Button()
        Me.cmdBatchDown = New Button()
        Me.ToolStripBatchWork = New ToolStrip()
        Me.tssBatch1 = New ToolStripSeparator()
        Me.BatchWorkStripButton = New ToolStripButton()
        Me.TabBatch = New AlleTro()
        Me.TabPageBatchTransfer = New WPTabPage()
        Me.TableLayoutBatchTransfer = New TableLayoutPanel()
        Me.TabPageBatchErsetzen = New WPTabPage()
        Me.ToolStripListBatchSection = New ToolStripWPComboBox()
        Me.ToolStripAddBatchSection = New ToolStripButton()
        Me.ToolStripDeleteBatchSection = New ToolStripButton()
        Me.cmdAbort = New ToolStripDropDownButton()
        Me.TabPageBatchXMP = New WPTabPage()
        Me.TabPageBatchValueSet = New WPTabPage()
        Me.TableLayoutBatchValueSet = New TableLayoutPanel()
        Me.labBatchSetVariable = New Label()
        Me.labBatchSetSource = New Label()
        Me.lstBatchValueSetMetaType = New VelmeLix()
        Me.lstBatchValueSetVariable = New VelmeLix()
        Me.labBatchSetValue = New Label()
        Me.txtBatchValueSetValue = New TextBox()
        Me.cmdBatchValueSetAdd = New Button()
        Me.cmdBatchValueSetEdit = New Button()
        Me.DialogdarstellungWiederherstellenToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripButtonIPTCDialogReset = New ToolStripButton()
        Me.TableLayoutFileView = New TableLayoutPanel()
        Me.TableLayoutBatchReplace = New TableLayoutPanel()
        Me.labBatchReplaceSearchValue = New Label()
        Me.labBatchReplaceVariable = New Label()
        Me.labBatchReplaceSource = New Label()
        Me.lstBatchReplaceMetaType = New VelmeLix()
        Me.lstBatchReplaceVariable = New VelmeLix()
        Me.cmdBatchReplaceAdd = New Button()
        Me.cmdBatchReplaceEdit = New Button()
        Me.labBatchReplaceNewValue = New Label()
        Me.txtBatchReplaceNewValue = New TextBox()
        Me.txtBatchReplaceSearchValue = New TextBox()
        Me.cmdBatchReplaceSearchValueAdd = New Button()
        Me.lstBatchReplaceSearchValue = New VelmeLix()
        Me.cmdBatchReplaceSearchValueDel = New Button()
        Me.SeekMaster = New WPSplitContainer()
        Me.grpSearchItems = New GroupBox()
        Me.TableLayoutSearchWorks = New TableLayoutPanel()
        Me.cmdSearchUp = New Button()
        Me.cmdSearchDown = New Button()
        Me.lstSearch = New VelmeLix()
        Me.cmdSearchDelete = New Button()
        Me.ToolStripSearchWork = New ToolStrip()
        Me.tsbSearchWorkRun = New ToolStripButton()
        Me.tssSearch1 = New ToolStripSeparator()
        Me.tscmbSearchSection = New ToolStripWPComboBox()
        Me.tsbSearchSectionAdd = New ToolStripButton()
        Me.tsbSearchSectionDel = New ToolStripButton()
        Me.ToolTip = New ToolTip(Me.components)
        Me.HilfeToolStripMenuItem = New ToolStripMenuItem()
        Me.LizenzschlüsselEingebenToolStripMenuItem = New ToolStripMenuItem()
        Me.mnuSeperatorExtraLast = New ToolStripSeparator()
        Me.mnuOptions = New ToolStripMenuItem()
        Me.tsbOptionen = New ToolStripButton()
        Me.tssToolZeile2 = New ToolStripSeparator()
        Me.ExifTextMainGridKopierenToolStripButton = New ToolStripButton()
        Me.ExifTextDetailGridKopierenToolStripButton = New ToolStripButton()
        Me.InhaltToolStripMenuItem = New ToolStripMenuItem()
        Me.mnuSepInfo1 = New ToolStripSeparator()
        Me.HelpProvider = New HelpProvider()
        Me.AutotextEinrichtenToolStripMenuItem = New ToolStripMenuItem()
        Me.tsbPicList = New ToolStripButton()
        Me.AutotextDefinitionenToolStripMenuItem = New ToolStripMenuItem()
        Me.btnNewExif = New ToolStripButton()
        Me.mnuAbout = New ToolStripMenuItem()
        Me.mnuSepInfo2 = New ToolStripSeparator()
        Me.tsmFileView_File = New ToolStripSeparator()
        Me.tsbMail = New ToolStripButton()
        Me.tsbClearPicList = New ToolStripButton()
        Me.tsmFileView_View = New ToolStripMenuItem()
        Me.tsmDirView_File = New ToolStripSeparator()
        Me.TabPageFTP = New WPTabPage()
        Me.tsbExifCollapseGrid = New ToolStripButton()
        Me.tsbExifExpandGrid = New ToolStripButton()
        Me.tssExif2 = New ToolStripSeparator()
        Me.tsmCopyMemoryCard = New ToolStripMenuItem()
        Me.tssCopyMemoryCard = New ToolStripSeparator()
        Me.MenuSmallIcon = New ToolStripMenuItem()
        Me.tsbIPTCBatchAdd = New ToolStripButton()
        Me.tsbIPTCSearchAdd = New ToolStripButton()
        Me.tssWorkAdd = New ToolStripSeparator()
        Me.cmdVariable = New Button()
        Me.btnReplaceVariable = New Button()
        Me.tssBatch2 = New ToolStripSeparator()
        Me.tsbSaveBatch = New ToolStripButton()
        Me.tsbLoadBatch = New ToolStripButton()
        Me.TabPageInfo = New WPTabPage()
        Me.PictureInfo = New PictureInfo()
        Me.tssToolZeile1 = New ToolStripSeparator()
        Me.btnBatchValueSetValueCopyright = New Button()
        Me.btnBatchReplaceValueCopyright = New Button()
        Me.btnBatchReplaceSearchCopyright = New Button()
        Me.numIPTCArrayPos = New NumericUpDown()
        Me.numEXIFArrayPos = New NumericUpDown()
        Me.TabPageXMP = New WPTabPage()
        Me.XMPToolStripContainer = New ToolStripContainer()
        Me.XMPSplitContainerMaster = New WPSplitContainer()
        Me.txtXMP = New TextBox()
        Me.XMPSubSplitContainer = New WPSplitContainer()
        Me.GridXMP = New XMPGrid()
        Me.TreeViewXMP = New TreeView()
        Me.ToolStripXMPView = New ToolStrip()
        Me.tsbXMPTextView = New ToolStripButton()
        Me.tsbXMPGridView = New ToolStripButton()
        Me.tsbXMPTreeView = New ToolStripButton()
        Me.tssXMP2 = New ToolStripSeparator()
        Me.tsbXMPExport = New ToolStripButton()
        Me.tsbXMPImport = New ToolStripButton()
        Me.tssXMP1 = New ToolStripSeparator()
        Me.tscXMPStyle = New ToolStripWPComboBox()
        Me.tscXMPOptimize = New ToolStripWPComboBox()
        Me.tsbXMPCollapse = New ToolStripButton()
        Me.tsbXMPExpand = New ToolStripButton()
        Me.tssXMP3 = New ToolStripSeparator()
        Me.tssXMP4 = New ToolStripSeparator()
        Me.tsbXMPImportExif = New ToolStripButton()
        Me.tsbXMPImportIPTC = New ToolStripButton()
        Me.tsbXMPDelete = New ToolStripButton()
        Me.tsbXMPImportAddress = New ToolStripButton()
        Me.TabPageContact = New WPTabPage()
        Me.ContactToolStripContainer = New ToolStripContainer()
        Me.ToolStripContactView = New ToolStrip()
        Me.tsbContactAdd = New ToolStripButton()
        Me.tscContactChoice = New ToolStripWPComboBox()
        Me.tssContact1 = New ToolStripSeparator()
        Me.tsbContactExport = New ToolStripButton()
        Me.tsbContactApply = New ToolStripButton()
        Me.tsbContactDefaultApply = New ToolStripButton()
        Me.tsbContactRemove = New ToolStripButton()
        Me.tssContact2 = New ToolStripSeparator()
        Me.btnContactStandardWriteThrough = New ToolStripButton()
        Me.btnContactWriteThrough = New ToolStripButton()
        Me.SplitBatch = New WPSplitContainer()
        Me.tsmViewMenuAppendStart = New ToolStripSeparator()
        Me.tssToolZeile3 = New ToolStripSeparator()
        Me.tsbPicListLoad = New ToolStripButton()
        Me.tsbPicListSave = New ToolStripButton()
        Me.tsmFile_PictureListLoad = New ToolStripMenuItem()
        Me.tsmFile_PictureListSave = New ToolStripMenuItem()
        Me.TableLayoutBatchXMPAction = New TableLayoutPanel()
        Me.lstBatchXMPActionType = New VelmeLix()
        Me.labBatchXMPActionVariable = New Label()
        Me.lstBatchXMPActionVariable = New VelmeLix()
        Me.labBatchXMPActionType = New Label()
        Me.cmdBatchXMPActionAdd = New Button()
        Me.cmdBatchXMPActionEdit = New Button()
        Me.TabPageBatchMisc = New WPTabPage()
        Me.TableLayoutBatchMisc = New TableLayoutPanel()
        Me.labBatchMiscAction = New Label()
        Me.lstBatchMiscAction = New VelmeLix()
        Me.labBatchMiscValue = New Label()
        Me.btnBatchMiscAdd = New Button()
        Me.btnBatchMiscEdit = New Button()
        Me.txtBatchMiscValue = New TextBox()
        Me.tsmFile_PictureListWork = New ToolStripMenuItem()
        Me.tsbPicListWork = New ToolStripButton()
        Me.btnUTF8 = New ToolStripButton()
        Me.TabPageICC = New WPTabPage()
        Me.tsContainerICC = New ToolStripContainer()
        Me.IPTCMaster = New WPSplitContainer()
        Me.tlpIPTCLeft = New TableLayoutPanel4Groups()
        Me.grpHerkunft = New WPGroupControl()
        Me.labProvinceState = New Label()
        Me.labCountryPrimaryLocationName = New Label()
        Me.chkCountryPrimaryLocationName = New CheckBox()
        Me.cmbCountryPrimaryLocationName = New ComboBox()
        Me.labSubLocation = New Label()
        Me.chkSubLocation = New CheckBox()
        Me.txtcmbSubLocation = New ComboBox()
        Me.chkTimeCreated = New CheckBox()
        Me.labTimeCreated = New Label()
        Me.labObjectName = New Label()
        Me.chkObjectName = New CheckBox()
        Me.txtObjectName = New TextBox()
        Me.labCity = New Label()
        Me.labDateCreated = New Label()
        Me.chkCity = New CheckBox()
        Me.chkDateCreated = New CheckBox()
        Me.btnCityAdd = New Button()
        Me.btnCityDel = New Button()
        Me.txtcmbCity = New ComboBox()
        Me.datDateCreated = New WPDateTimePicker()
        Me.btnDateCreatedExif = New ColorButton()
        Me.btnTimeCreatedExif = New ColorButton()
        Me.chkProvinceState = New CheckBox()
        Me.txtcmbProvinceState = New ComboBox()
        Me.btnProvinceStateAdd = New Button()
        Me.btnProvinceStateDel = New Button()
        Me.txtCountryPrimaryLocationCode = New TextBox()
        Me.btnSubLocationAdd = New Button()
        Me.btnSubLocationDel = New Button()
        Me.datTimeCreated = New WPDateTimePicker()
        Me.grpObject = New WPGroupControl()
        Me.chkByLineEx = New CheckBox()
        Me.labByLineEx = New Label()
        Me.txtSpecialInstructions = New TextBox()
        Me.chkSpecialInstructions = New CheckBox()
        Me.labSpecialInstructions = New Label()
        Me.labHeadline = New Label()
        Me.chkHeadline = New CheckBox()
        Me.txtHeadline = New TextBox()
        Me.btnHeadLineExif = New ColorButton()
        Me.btnSpecialInstructionsAdd = New Button()
        Me.labCaptionAbstract = New Label()
        Me.chkCaptionAbstract = New CheckBox()
        Me.btnSpecialInstructionsDel = New Button()
        Me.txtCaptionAbstract = New TextBox()
        Me.btnCaptionAbstractExif = New ColorButton()
        Me.btnCaptionAbstractDel = New Button()
        Me.grdByLineEx = New IPTCByLineGrid()
        Me.btnCaptionAbstractSave = New Button()
        Me.cmbSpecialInstructions = New ComboBox()
        Me.cmbCaptionAbstractFavorit = New ComboBox()
        Me.btnCaptionAbstractEdit = New Button()
        Me.btnSpecialInstructionsEdit = New Button()
        Me.tlpIPTCRight = New TableLayoutPanel4Groups()
        Me.grpRights = New WPGroupControl()
        Me.btnOriginalTransmissionReferenceDel = New Button()
        Me.chkSource = New CheckBox()
        Me.btnOriginalTransmissionReferenceAdd = New Button()
        Me.labSource = New Label()
        Me.txtcmbOriginalTransmissionReference = New ComboBox()
        Me.labOriginalTransmissionReference = New Label()
        Me.btnCreditsAdd = New Button()
        Me.btnCreditsDel = New Button()
        Me.btnSourceDel = New Button()
        Me.labCredit = New Label()
        Me.labWriterEditor = New Label()
        Me.chkWriterEditor = New CheckBox()
        Me.chkCopyrightNotice = New CheckBox()
        Me.txtcmbCopyrightNotice = New ComboBox()
        Me.btnWriterEditorExif = New ColorButton()
        Me.labCopyrightNotice = New Label()
        Me.chkCredit = New CheckBox()
        Me.txtcmbSource = New ComboBox()
        Me.txtcmbCredit = New ComboBox()
        Me.btnCopyrightNoticeAdd = New Button()
        Me.btnWriterEditorAdd = New Button()
        Me.btnCopyrightNoticeDel = New Button()
        Me.btnSourceAdd = New Button()
        Me.btnCopyrightNoticeC = New Button()
        Me.btnCreditsCopyChar = New Button()
        Me.txtcmbWriterEditor = New ComboBox()
        Me.btnWriterEditorDel = New Button()
        Me.chkOriginalTransmissionReference = New CheckBox()
        Me.grpCategory = New WPGroupControl()
        Me.labFavoritesCategory = New Label()
        Me.labCategory = New Label()
        Me.chkCategory = New CheckBox()
        Me.txtcmbCategory = New ComboBox()
        Me.cmbUrgency = New ComboBox()
        Me.labSupplementalCategories = New Label()
        Me.txtSupplementalCategories = New TextBox()
        Me.btnSupplementCategoryAdd = New Button()
        Me.btnSupplementCategoryDel = New Button()
        Me.btnSupplementCategoryEnter = New Button()
        Me.lstSupplementalCategories = New VelmeLix()
        Me.btnFavoritesCategoryDel = New Button()
        Me.chkUrgency = New CheckBox()
        Me.labUrgency = New Label()
        Me.chkSupplementalCategories = New CheckBox()
        Me.lstFavoritesCategory = New CheckedListBox()
        Me.btnSearchAddSCategories = New ColorButton()
        Me.grpSeek = New WPGroupControl()
        Me.labKeywords = New Label()
        Me.chkKeywords = New CheckBox()
        Me.grpSubjectCode = New WPGroupControl()
        Me.chkSubjectCode = New CheckBox()
        Me._grpSubjectCodePanel = New Panel()
        Me.lstSubjectReference = New VelmeLix()
        Me.treeSubjectCode = New WPCheckTreeView()
        Me.btnSubjectCodeDel = New Button()
        Me.btnSearchSubjectCode = New ColorButton()
        Me.chkgrpSource = New CheckBox()
        Me.chkgrpObject = New CheckBox()
        Me.chkgrpRights = New CheckBox()
        Me.chkgrpCategory = New CheckBox()
        Me.tsmImportIPTCSubjectCode = New ToolStripMenuItem()
        Me.uscKeywords = New VelmeLixWithCategorizedFavorites()
        Me.gridICCData = New WPSectionGrid()
        Me.ToolStripICCProfile = New ToolStrip()
        Me.tsbICCExport = New ToolStripButton()
        Me.tsbICCImport = New ToolStripButton()
        Me.tsbICCDelete = New ToolStripButton()
        Me.tssImageContainer = New ToolStripSeparator()
        Me.tsm3DImageCreate = New ToolStripMenuItem()
        Me.tsmMultiPictureWork = New ToolStripMenuItem()
        Me.tssExif4 = New ToolStripSeparator()
        Me.tsbFocalLength35mmAdd = New ToolStripButton()
        Me.tsmPictureImport = New ToolStripMenuItem()
        Me.tsmPictureRegister = New ToolStripMenuItem()
        Me.tsmPictureDeRegister = New ToolStripMenuItem()
        Me.tssToolZeile4 = New ToolStripSeparator()
        Me.tsbTimeSet = New ToolStripButton()
        Me.tsbPOI = New ToolStripButton()
        Me.tsmCameraProfiles = New ToolStripMenuItem()
        Me.tsbXMPImportFragment = New ToolStripButton()
        Me.GPSTracksToolStripMenuItem = New ToolStripMenuItem()
        Me.txtExifName = New DataGridViewTextBoxColumn()
        Me.txtExifValue = New DataGridViewTextBoxColumn()
        Me.colDescription = New DataGridViewTextBoxColumn()
        Me.colData = New DataGridViewTextBoxColumn()
        Me.gcolICCFeld = New DataGridViewTextBoxColumn()
        Me.gcolValues = New DataGridViewTextBoxColumn()
        Me.tsmOrderLicense = New ToolStripMenuItem()
        Me.tsmCountryStrings = New ToolStripMenuItem()
        Me.tsmRecentList = New ToolStripMenuItem()
        Me.tsmDeleteRecentList = New ToolStripMenuItem()
        Me.tssRecentList = New ToolStripSeparator()
        Me.tsbGPSImport = New ToolStripButton()
        Me.tsbGPXImport = New ToolStripButton()
        Me.tsbSaveAs = New ToolStripButton()
        Me.tssPrint = New ToolStripSeparator()
        Me.tsmPrint = New ToolStripMenuItem()
        Me.tsbPatchExif = New ToolStripButton()
        Me.tsmFaceDetect = New ToolStripMenuItem()
        Me.ViewFolder = New DirView()
        Me.tsmTest = New ToolStripMenuItem()
        Me.mnuCodeNotes = New ToolStripMenuItem()
        Me.tsbConvert = New ToolStripSplitButton()
        Me.tsmConvert = New ToolStripMenuItem()
        Me.tsmConvertTo = New ToolStripMenuItem()
        Me.tsmConvertToHierarchical = New ToolStripMenuItem()
        Me.tsbPrintEx = New ToolStripSplitButton()
        Me.tsbPrintSimple = New ToolStripMenuItem()
        Me.tsmPrintFavoriteTemplate = New ToolStripMenuItem()
        Me.tsmPrintTemplate = New ToolStripMenuItem()
        Me.mnuExpertMode = New ToolStripMenuItem()
        Me.tsmImageInfoDump = New ToolStripMenuItem()
        Me.sepImageInfo = New ToolStripSeparator()
        Me.tsmHistogram = New ToolStripMenuItem()
        Me.tsmWorkImage = New ToolStripMenuItem()
        Me.tsbWorkPicture = New ToolStripButton()
        Me.SuspendLayout()
        '
        'staPath
        '
        Me.staPath.Name = "staPath"
        Me.staPath.Text = ""
        '
        'Menuzeile
        '
        Me.Menuzeile.Name = "Menuzeile"
        Me.Menuzeile.Location = New System.Drawing.Point(0, 0)
        Me.Menuzeile.Stretch = False
        '
        'ImageListSmallFiles
        '
        '
        'ImageListLargeFiles
        '
        '
        'staExif
        '
        Me.staExif.Name = "staExif"
        Me.staExif.Text = ""
        '
        'staFile
        '
        Me.staFile.Name = "staFile"
        Me.staFile.Text = ""
        '
        'staDirty
        '
        Me.staDirty.Name = "staDirty"
        Me.staDirty.Text = ""
        '
        'DateiToolStripMenuItem
        '
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        Me.DateiToolStripMenuItem.Text = "&Datei"
        '
        'SpeichernToolStripMenuItem
        '
        Me.SpeichernToolStripMenuItem.Name = "SpeichernToolStripMenuItem"
        Me.SpeichernToolStripMenuItem.Text = "Speichern"
        '
        'ToolStripEnd
        '
        Me.ToolStripEnd.Name = "ToolStripEnd"
        '
        'BeendenToolStripMenuItem
        '
        Me.BeendenToolStripMenuItem.Name = "BeendenToolStripMenuItem"
        Me.BeendenToolStripMenuItem.Text = "Beenden"
        '
        'ToolStripContainer
        '
        Me.ToolStripContainer.Name = "ToolStripContainer"
        Me.ToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'Toolzeile
        '
        Me.Toolzeile.Name = "Toolzeile"
        Me.Toolzeile.Location = New System.Drawing.Point(3, 24)
        Me.Toolzeile.Stretch = True
        '
        'SpeichernToolStripButton
        '
        Me.SpeichernToolStripButton.Name = "Speichern"
        Me.SpeichernToolStripButton.Text = "Speichern"
        '
        'SplitMaster
        '
        DirectCast(Me.SplitMaster, System.Windows.Forms.Control).Name = "SplitMaster"
        Me.SplitMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitMaster.Size = New System.Drawing.Size(1200, 688)
        Me.SplitMaster.SplitterDistance = 470
        '
        'SplitFile
        '
        DirectCast(Me.SplitFile, System.Windows.Forms.Control).Name = "SplitFile"
        Me.SplitFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitFile.Size = New System.Drawing.Size(470, 688)
        Me.SplitFile.SplitterDistance = 230
        '
        'CaptionFileView
        '
        Me.CaptionFileView.Name = "CaptionFileView"
        '
        'staFileView
        '
        Me.staFileView.Name = "staFileView"
        Me.staFileView.Text = ""
        '
        'ToolFileAnsicht
        '
        Me.ToolFileAnsicht.Name = "ToolFileAnsicht"
        Me.ToolFileAnsicht.Text = "Tool File Ansicht"
        '
        'MenuListe
        '
        Me.MenuListe.Name = "MenuListe"
        Me.MenuListe.Text = "Liste"
        '
        'MenuDetails
        '
        Me.MenuDetails.Name = "MenuDetails"
        Me.MenuDetails.Text = "Details"
        '
        'ViewList
        '
        Me.ViewList.Name = "ViewList"
        Me.ViewList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ViewList.SmallImageList = Me.ImageListSmallFiles
        Me.ViewList.LargeImageList = Me.ImageListLargeFiles
        Me.ViewList.View = System.Windows.Forms.View.Details
        Me.ViewList.VirtualMode = True
        '
        'DetailName
        '
        Me.DetailName.Name = "DetailName"
        Me.DetailName.Text = "Name"
        Me.DetailName.Width = 150
        '
        'DetailExifDateTimeOriginal
        '
        Me.DetailExifDateTimeOriginal.Name = "DetailExifDateTimeOriginal"
        Me.DetailExifDateTimeOriginal.Text = "Aufnahmedatum"
        Me.DetailExifDateTimeOriginal.Width = 120
        '
        'TabControl
        '
        DirectCast(Me.TabControl, System.Windows.Forms.Control).Name = "TabControl"
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        '
        'TabPageIPTC
        '
        DirectCast(Me.TabPageIPTC, System.Windows.Forms.Control).Name = "Suchen"
        Me.TabPageIPTC.Text = "IPTC"
        Me.TabPageIPTC.Size = New System.Drawing.Size(717, 660)
        '
        'TabPageExif
        '
        DirectCast(Me.TabPageExif, System.Windows.Forms.Control).Name = "Exif"
        Me.TabPageExif.Text = "Exif"
        Me.TabPageExif.Size = New System.Drawing.Size(717, 660)
        '
        'TreeExif
        '
        Me.TreeExif.Name = "TreeExif"
        Me.TreeExif.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeExif.ContextMenuStrip = Me.ContextMenuExifTree
        '
        'ToolIPTC
        '
        Me.ToolIPTC.Name = "ToolIPTC"
        Me.ToolIPTC.Stretch = True
        '
        'ToolStripIPTCCharSet
        '
        Me.ToolStripIPTCCharSet.Name = "ToolStripIPTCCharSet"
        '
        'DurchschreibenToolStripButton
        '
        Me.DurchschreibenToolStripButton.Name = "DurchschreibenToolStripButton"
        Me.DurchschreibenToolStripButton.Text = "Durchschreiben"
        '
        'Statuszeile
        '
        Me.Statuszeile.Name = "Statuszeile"
        '
        'ToolStripProgress
        '
        Me.ToolStripProgress.Name = "ToolStripProgress"
        '
        'cmdSaveWithOutAsk
        '
        Me.cmdSaveWithOutAsk.Name = "cmdSaveWithOutAsk"
        Me.cmdSaveWithOutAsk.Text = "Save With Out Ask"
        Me.cmdSaveWithOutAsk.CheckOnClick = True
        '
        'IPTCSheetNewToolStripButton
        '
        Me.IPTCSheetNewToolStripButton.Name = "IPTCSheetNewToolStripButton"
        Me.IPTCSheetNewToolStripButton.Text = "IPTCSheet New"
        '
        'toolStripSeparatorIPTCDataSet
        '
        Me.toolStripSeparatorIPTCDataSet.Name = "toolStripSeparatorIPTCDataSet"
        '
        'IPTCSheetCutToolStripButton
        '
        Me.IPTCSheetCutToolStripButton.Name = "IPTCSheetCutToolStripButton"
        Me.IPTCSheetCutToolStripButton.Text = "IPTCSheet Cut"
        '
        'IPTCSheetCopyToolStripButton
        '
        Me.IPTCSheetCopyToolStripButton.Name = "IPTCSheetCopyToolStripButton"
        Me.IPTCSheetCopyToolStripButton.Text = "IPTCSheet Copy"
        '
        'IPTCSheetPasteToolStripButton
        '
        Me.IPTCSheetPasteToolStripButton.Name = "IPTCSheetPasteToolStripButton"
        Me.IPTCSheetPasteToolStripButton.Text = "IPTCSheet Paste"
        '
        'toolStripSeparatorIPTCAutoReplace
        '
        Me.toolStripSeparatorIPTCAutoReplace.Name = "toolStripSeparatorIPTCAutoReplace"
        '
        'ToolStripShowPicture
        '
        Me.ToolStripShowPicture.Name = "Show"
        Me.ToolStripShowPicture.Text = "Show Picture"
        Me.ToolStripShowPicture.CheckOnClick = True
        '
        'ToolStripReplaceSection
        '
        Me.ToolStripReplaceSection.Name = "ToolStripReplaceSection"
        '
        'ToolStripMemorySet
        '
        Me.ToolStripMemorySet.Name = "ToolStripMemorySet"
        '
        'SpeichernUnterToolStripMenuItem
        '
        Me.SpeichernUnterToolStripMenuItem.Name = "SpeichernUnterToolStripMenuItem"
        Me.SpeichernUnterToolStripMenuItem.Text = "Speichern Unter"
        '
        'AutomatischesSpeichernToolStripMenuItem
        '
        Me.AutomatischesSpeichernToolStripMenuItem.Name = "AutomatischesSpeichernToolStripMenuItem"
        Me.AutomatischesSpeichernToolStripMenuItem.Text = "Automatisches Speichern"
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Text = "&Ansicht"
        '
        'ResetDialogdarstellungToolStripMenuItem
        '
        Me.ResetDialogdarstellungToolStripMenuItem.Name = "ResetDialogdarstellungToolStripMenuItem"
        Me.ResetDialogdarstellungToolStripMenuItem.Text = "Reset Dialogdarstellung"
        '
        'ToolStripMemoryAdd
        '
        Me.ToolStripMemoryAdd.Name = "ToolStripMemoryAdd"
        Me.ToolStripMemoryAdd.Text = "Memory Add"
        '
        'ToolStripMemoryDelete
        '
        Me.ToolStripMemoryDelete.Name = "ToolStripMemoryDelete"
        Me.ToolStripMemoryDelete.Text = "Memory Delete"
        '
        'IPTCToolStripContainer
        '
        Me.IPTCToolStripContainer.Name = "IPTCToolStripContainer"
        Me.IPTCToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ExifToolStripContainer
        '
        Me.ExifToolStripContainer.Name = "ExifToolStripContainer"
        Me.ExifToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ExifTreeSplitContainer
        '
        DirectCast(Me.ExifTreeSplitContainer, System.Windows.Forms.Control).Name = "ExifTreeSplitContainer"
        Me.ExifTreeSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ExifGrid
        '
        Me.ExifGrid.Name = "ExifGrid"
        Me.ExifGrid.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ExifSplitContainer
        '
        DirectCast(Me.ExifSplitContainer, System.Windows.Forms.Control).Name = "ExifSplitContainer"
        Me.ExifSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ExifMainGrid
        '
        DirectCast(Me.ExifMainGrid, System.Windows.Forms.Control).Name = "ExifMainGrid"
        Me.ExifMainGrid.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ToolStripExifView
        '
        Me.ToolStripExifView.Name = "ToolStripExifView"
        Me.ToolStripExifView.Stretch = True
        '
        'cmdExifMainView
        '
        Me.cmdExifMainView.Name = "cmdExifMainView"
        Me.cmdExifMainView.Text = "Exif Main View"
        '
        'cmdExifTreeView
        '
        Me.cmdExifTreeView.Name = "cmdExifTreeView"
        Me.cmdExifTreeView.Text = "Exif Tree View"
        '
        'cmdExifDetailView
        '
        Me.cmdExifDetailView.Name = "cmdExifDetailView"
        Me.cmdExifDetailView.Text = "Exif Detail View"
        '
        'ExtrasToolStripMenuItem
        '
        Me.ExtrasToolStripMenuItem.Name = "ExtrasToolStripMenuItem"
        Me.ExtrasToolStripMenuItem.Text = "E&xtras"
        '
        'ImportierenToolStripMenuItem1
        '
        Me.ImportierenToolStripMenuItem1.Name = "ImportierenToolStripMenuItem1"
        Me.ImportierenToolStripMenuItem1.Text = "Importieren"
        '
        'ExifDefinitionenToolStripMenuItem
        '
        Me.ExifDefinitionenToolStripMenuItem.Name = "ExifDefinitionenToolStripMenuItem"
        Me.ExifDefinitionenToolStripMenuItem.Text = "Exif Definitionen"
        '
        'cmdExplore
        '
        Me.cmdExplore.Name = "cmdExplore"
        Me.cmdExplore.Text = "Explore"
        Me.cmdExplore.CheckOnClick = True
        Me.cmdExplore.Checked = True
        '
        'ContextMenuExifTree
        '
        Me.ContextMenuExifTree.Name = "ContextMenuExifTree"
        '
        'InfoToolStripMenuItem
        '
        Me.InfoToolStripMenuItem.Name = "InfoToolStripMenuItem"
        Me.InfoToolStripMenuItem.Text = "Info"
        '
        'ExifDetailSplitContainer
        '
        DirectCast(Me.ExifDetailSplitContainer, System.Windows.Forms.Control).Name = "ExifDetailSplitContainer"
        Me.ExifDetailSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        '
        'ExifTagWorkToolStripMenuItem
        '
        Me.ExifTagWorkToolStripMenuItem.Name = "cmiEditTag"
        Me.ExifTagWorkToolStripMenuItem.Text = "Exif Tag Work"
        '
        'ExifTagAddToolStripMenuItem
        '
        Me.ExifTagAddToolStripMenuItem.Name = "cmiNewTag"
        Me.ExifTagAddToolStripMenuItem.Text = "Exif Tag Add"
        '
        'ExifTagDeleteToolStripMenuItem
        '
        Me.ExifTagDeleteToolStripMenuItem.Name = "cmiDeleteTags"
        Me.ExifTagDeleteToolStripMenuItem.Text = "Exif Tag Delete"
        '
        'ZwischenablageToolStripMenuItem
        '
        Me.ZwischenablageToolStripMenuItem.Name = ExifTranslateTags.ClipboardMenuKey
        Me.ZwischenablageToolStripMenuItem.Text = "Zwischenablage"
        '
        'TagKopierenToolStripMenuItem
        '
        Me.TagKopierenToolStripMenuItem.Name = "TagKopierenToolStripMenuItem"
        Me.TagKopierenToolStripMenuItem.Text = "Tag Kopieren"
        '
        'TagEinfügenToolStripMenuItem
        '
        Me.TagEinfügenToolStripMenuItem.Name = ExifTranslateTags.ClpBrdInsertMenuKey
        Me.TagEinfügenToolStripMenuItem.Text = "Tag Einfügen"
        '
        'AblageLeerenToolStripMenuItem
        '
        Me.AblageLeerenToolStripMenuItem.Name = "AblageLeerenToolStripMenuItem"
        Me.AblageLeerenToolStripMenuItem.Text = "Ablage Leeren"
        '
        'AlleEinfügenToolStripMenuItem
        '
        Me.AlleEinfügenToolStripMenuItem.Name = "AlleEinfügenToolStripMenuItem"
        Me.AlleEinfügenToolStripMenuItem.Text = "Alle Einfügen"
        '
        'tsmSepExifCopyItems
        '
        Me.tsmSepExifCopyItems.Name = "tsmSepExifCopyItems"
        '
        'tssExif1
        '
        Me.tssExif1.Name = "tssExif1"
        '
        'ExifTextBaumKopierenToolStripButton
        '
        Me.ExifTextBaumKopierenToolStripButton.Name = "ExifTextBaumKopierenToolStripButton"
        Me.ExifTextBaumKopierenToolStripButton.Text = "Exif Text Baum Kopieren"
        '
        'tssExif3
        '
        Me.tssExif3.Name = "tssExif3"
        '
        'TabPageBatch
        '
        DirectCast(Me.TabPageBatch, System.Windows.Forms.Control).Name = "tabBatch"
        Me.TabPageBatch.Text = "Stapel"
        Me.TabPageBatch.Size = New System.Drawing.Size(717, 660)
        '
        'TabPageSearch
        '
        DirectCast(Me.TabPageSearch, System.Windows.Forms.Control).Name = "tabSearch"
        Me.TabPageSearch.Text = "Suche"
        Me.TabPageSearch.Size = New System.Drawing.Size(717, 660)
        '
        'BatchToolStripContainer
        '
        Me.BatchToolStripContainer.Name = "BatchToolStripContainer"
        Me.BatchToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'SearchToolStripContainer
        '
        Me.SearchToolStripContainer.Name = "SearchToolStripContainer"
        Me.SearchToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TableBatchLayoutPanel
        '
        Me.TableBatchLayoutPanel.Name = "TableBatchLayoutPanel"
        Me.TableBatchLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableBatchLayoutPanel.ColumnCount = 2
        Me.TableBatchLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableBatchLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableBatchLayoutPanel.RowCount = 4
        Me.TableBatchLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableBatchLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableBatchLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableBatchLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'lstBatchIPTC
        '
        DirectCast(Me.lstBatchIPTC, System.Windows.Forms.Control).Name = "lstBatchIPTC"
        Me.lstBatchIPTC.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'lstBatchExif
        '
        DirectCast(Me.lstBatchExif, System.Windows.Forms.Control).Name = "lstBatchExif"
        Me.lstBatchExif.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'cmbBatchDirection
        '
        Me.cmbBatchDirection.Name = "cmbBatchDirection"
        Me.cmbBatchDirection.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbBatchDirection.Items.AddRange(New Object() {"IPTC -> Exif", "Exif -> IPTC"}) 'Batch.Direction: ToExif, ToIPTC
        Me.cmbBatchDirection.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdBatchDelete
        '
        Me.cmdBatchDelete.Name = "cmdBatchDelete"
        Me.cmdBatchDelete.Text = "Batch Delete"
        Me.cmdBatchDelete.AutoSize = True
        Me.cmdBatchDelete.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdBatchAdd
        '
        Me.cmdBatchAdd.Name = "cmdBatchAdd"
        Me.cmdBatchAdd.Text = "Batch Add"
        Me.cmdBatchAdd.AutoSize = True
        Me.cmdBatchAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'lstBatchWork
        '
        DirectCast(Me.lstBatchWork, System.Windows.Forms.Control).Name = "lstBatchWork"
        Me.lstBatchWork.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'cmdBatchUp
        '
        Me.cmdBatchUp.Name = "cmdBatchUp"
        Me.cmdBatchUp.Text = "Batch Up"
        Me.cmdBatchUp.AutoSize = True
        Me.cmdBatchUp.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdBatchDown
        '
        Me.cmdBatchDown.Name = "cmdBatchDown"
        Me.cmdBatchDown.Text = "Batch Down"
        Me.cmdBatchDown.AutoSize = True
        Me.cmdBatchDown.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'ToolStripBatchWork
        '
        Me.ToolStripBatchWork.Name = "ToolStripBatchWork"
        Me.ToolStripBatchWork.Stretch = True
        '
        'tssBatch1
        '
        Me.tssBatch1.Name = "tssBatch1"
        '
        'BatchWorkStripButton
        '
        Me.BatchWorkStripButton.Name = "BatchWorkStripButton"
        Me.BatchWorkStripButton.Text = "Batch Work"
        '
        'TabBatch
        '
        DirectCast(Me.TabBatch, System.Windows.Forms.Control).Name = "TabBatch"
        Me.TabBatch.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TabPageBatchTransfer
        '
        DirectCast(Me.TabPageBatchTransfer, System.Windows.Forms.Control).Name = "TabPageBatchTransfer"
        Me.TabPageBatchTransfer.Text = "Übertragen"
        '
        'TableLayoutBatchTransfer
        '
        Me.TableLayoutBatchTransfer.Name = "TableLayoutBatchTransfer"
        Me.TableLayoutBatchTransfer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBatchTransfer.ColumnCount = 2
        Me.TableLayoutBatchTransfer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.TableLayoutBatchTransfer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.TableLayoutBatchTransfer.RowCount = 3
        Me.TableLayoutBatchTransfer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutBatchTransfer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchTransfer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'TabPageBatchErsetzen
        '
        DirectCast(Me.TabPageBatchErsetzen, System.Windows.Forms.Control).Name = "TabPageBatchErsetzen"
        Me.TabPageBatchErsetzen.Text = "Ersetzen"
        '
        'ToolStripListBatchSection
        '
        Me.ToolStripListBatchSection.Name = "ToolStripListBatchSection"
        '
        'ToolStripAddBatchSection
        '
        Me.ToolStripAddBatchSection.Name = "ToolStripAddBatchSection"
        Me.ToolStripAddBatchSection.Text = "Add Batch Section"
        '
        'ToolStripDeleteBatchSection
        '
        Me.ToolStripDeleteBatchSection.Name = "ToolStripDeleteBatchSection"
        Me.ToolStripDeleteBatchSection.Text = "Delete Batch Section"
        '
        'cmdAbort
        '
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.Text = "Abort"
        Me.cmdAbort.Visible = False
        '
        'TabPageBatchXMP
        '
        DirectCast(Me.TabPageBatchXMP, System.Windows.Forms.Control).Name = "TabPageBatchXMP"
        Me.TabPageBatchXMP.Text = "XMP"
        '
        'TabPageBatchValueSet
        '
        DirectCast(Me.TabPageBatchValueSet, System.Windows.Forms.Control).Name = "TabPageBatchValueSet"
        Me.TabPageBatchValueSet.Text = "Setzen"
        '
        'TableLayoutBatchValueSet
        '
        Me.TableLayoutBatchValueSet.Name = "TableLayoutBatchValueSet"
        Me.TableLayoutBatchValueSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBatchValueSet.ColumnCount = 2
        Me.TableLayoutBatchValueSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchValueSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutBatchValueSet.RowCount = 5
        Me.TableLayoutBatchValueSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.TableLayoutBatchValueSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.TableLayoutBatchValueSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchValueSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchValueSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'labBatchSetVariable
        '
        Me.labBatchSetVariable.Name = "labBatchSetVariable"
        Me.labBatchSetVariable.Text = "Batch Set Variable"
        Me.labBatchSetVariable.AutoSize = True
        Me.labBatchSetVariable.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'labBatchSetSource
        '
        Me.labBatchSetSource.Name = "labBatchSetSource"
        Me.labBatchSetSource.Text = "Batch Set Source"
        Me.labBatchSetSource.AutoSize = True
        Me.labBatchSetSource.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'lstBatchValueSetMetaType
        '
        DirectCast(Me.lstBatchValueSetMetaType, System.Windows.Forms.Control).Name = "lstBatchValueSetMetaType"
        Me.lstBatchValueSetMetaType.Items.AddRange(New Object() {"Exif", "IPTC", "XMP", "GPS"}) 'Batch.MetaType: EXIF, IPTC, XMP, GPS
        Me.lstBatchValueSetMetaType.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'lstBatchValueSetVariable
        '
        DirectCast(Me.lstBatchValueSetVariable, System.Windows.Forms.Control).Name = "lstBatchValueSetVariable"
        Me.lstBatchValueSetVariable.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'labBatchSetValue
        '
        Me.labBatchSetValue.Name = "labBatchSetValue"
        Me.labBatchSetValue.Text = "Batch Set Value"
        Me.labBatchSetValue.AutoSize = True
        Me.labBatchSetValue.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtBatchValueSetValue
        '
        Me.txtBatchValueSetValue.Name = "txtBatchValueSetValue"
        Me.txtBatchValueSetValue.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdBatchValueSetAdd
        '
        Me.cmdBatchValueSetAdd.Name = "cmdBatchValueSetAdd"
        Me.cmdBatchValueSetAdd.Text = "Batch Value Set Add"
        Me.cmdBatchValueSetAdd.AutoSize = True
        Me.cmdBatchValueSetAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdBatchValueSetEdit
        '
        Me.cmdBatchValueSetEdit.Name = "cmdBatchValueSetEdit"
        Me.cmdBatchValueSetEdit.Text = "Batch Value Set Edit"
        Me.cmdBatchValueSetEdit.AutoSize = True
        Me.cmdBatchValueSetEdit.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'DialogdarstellungWiederherstellenToolStripMenuItem
        '
        Me.DialogdarstellungWiederherstellenToolStripMenuItem.Name = "DialogdarstellungWiederherstellenToolStripMenuItem"
        Me.DialogdarstellungWiederherstellenToolStripMenuItem.Text = "Dialogdarstellung Wiederherstellen"
        '
        'ToolStripButtonIPTCDialogReset
        '
        Me.ToolStripButtonIPTCDialogReset.Name = "ToolStripButtonIPTCDialogReset"
        Me.ToolStripButtonIPTCDialogReset.Text = "Button IPTCDialog Reset"
        '
        'TableLayoutFileView
        '
        Me.TableLayoutFileView.Name = "TableLayoutFileView"
        Me.TableLayoutFileView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutFileView.ColumnCount = 1
        Me.TableLayoutFileView.RowCount = 2
        Me.TableLayoutFileView.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutFileView.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'TableLayoutBatchReplace
        '
        Me.TableLayoutBatchReplace.Name = "TableLayoutBatchReplace"
        Me.TableLayoutBatchReplace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBatchReplace.ColumnCount = 2
        Me.TableLayoutBatchReplace.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchReplace.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutBatchReplace.RowCount = 8
        Me.TableLayoutBatchReplace.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 34.0F))
        Me.TableLayoutBatchReplace.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.0F))
        Me.TableLayoutBatchReplace.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchReplace.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchReplace.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.0F))
        Me.TableLayoutBatchReplace.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchReplace.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchReplace.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'labBatchReplaceSearchValue
        '
        Me.labBatchReplaceSearchValue.Name = "labBatchReplaceSearchValue"
        Me.labBatchReplaceSearchValue.Text = "Batch Replace Search Value"
        Me.labBatchReplaceSearchValue.AutoSize = True
        Me.labBatchReplaceSearchValue.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'labBatchReplaceVariable
        '
        Me.labBatchReplaceVariable.Name = "labBatchReplaceVariable"
        Me.labBatchReplaceVariable.Text = "Batch Replace Variable"
        Me.labBatchReplaceVariable.AutoSize = True
        Me.labBatchReplaceVariable.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'labBatchReplaceSource
        '
        Me.labBatchReplaceSource.Name = "labBatchReplaceSource"
        Me.labBatchReplaceSource.Text = "Batch Replace Source"
        Me.labBatchReplaceSource.AutoSize = True
        Me.labBatchReplaceSource.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'lstBatchReplaceMetaType
        '
        DirectCast(Me.lstBatchReplaceMetaType, System.Windows.Forms.Control).Name = "lstBatchReplaceMetaType"
        Me.lstBatchReplaceMetaType.Items.AddRange(New Object() {"Exif", "IPTC", "XMP", "GPS"}) 'Batch.MetaType: EXIF, IPTC, XMP, GPS
        Me.lstBatchReplaceMetaType.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'lstBatchReplaceVariable
        '
        DirectCast(Me.lstBatchReplaceVariable, System.Windows.Forms.Control).Name = "lstBatchReplaceVariable"
        Me.lstBatchReplaceVariable.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'cmdBatchReplaceAdd
        '
        Me.cmdBatchReplaceAdd.Name = "cmdBatchReplaceAdd"
        Me.cmdBatchReplaceAdd.Text = "Batch Replace Add"
        Me.cmdBatchReplaceAdd.AutoSize = True
        Me.cmdBatchReplaceAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdBatchReplaceEdit
        '
        Me.cmdBatchReplaceEdit.Name = "cmdBatchReplaceEdit"
        Me.cmdBatchReplaceEdit.Text = "Batch Replace Edit"
        Me.cmdBatchReplaceEdit.AutoSize = True
        Me.cmdBatchReplaceEdit.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'labBatchReplaceNewValue
        '
        Me.labBatchReplaceNewValue.Name = "labBatchReplaceNewValue"
        Me.labBatchReplaceNewValue.Text = "Batch Replace New Value"
        Me.labBatchReplaceNewValue.AutoSize = True
        Me.labBatchReplaceNewValue.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtBatchReplaceNewValue
        '
        Me.txtBatchReplaceNewValue.Name = "txtBatchReplaceNewValue"
        Me.txtBatchReplaceNewValue.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtBatchReplaceSearchValue
        '
        Me.txtBatchReplaceSearchValue.Name = "txtBatchReplaceSearchValue"
        Me.txtBatchReplaceSearchValue.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdBatchReplaceSearchValueAdd
        '
        Me.cmdBatchReplaceSearchValueAdd.Name = "cmdBatchReplaceSearchValueAdd"
        Me.cmdBatchReplaceSearchValueAdd.Text = "Batch Replace Search Value Add"
        Me.cmdBatchReplaceSearchValueAdd.AutoSize = True
        Me.cmdBatchReplaceSearchValueAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'lstBatchReplaceSearchValue
        '
        DirectCast(Me.lstBatchReplaceSearchValue, System.Windows.Forms.Control).Name = "lstBatchReplaceSearchValue"
        Me.lstBatchReplaceSearchValue.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'cmdBatchReplaceSearchValueDel
        '
        Me.cmdBatchReplaceSearchValueDel.Name = "cmdBatchReplaceSearchValueDel"
        Me.cmdBatchReplaceSearchValueDel.Text = "Batch Replace Search Value Del"
        Me.cmdBatchReplaceSearchValueDel.AutoSize = True
        Me.cmdBatchReplaceSearchValueDel.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'SeekMaster
        '
        DirectCast(Me.SeekMaster, System.Windows.Forms.Control).Name = "SeekMaster"
        Me.SeekMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SeekMaster.Size = New System.Drawing.Size(718, 580)
        Me.SeekMaster.SplitterDistance = 400
        '
        'grpSearchItems
        '
        Me.grpSearchItems.Name = "grpSearchItems"
        Me.grpSearchItems.Text = "Search Items"
        Me.grpSearchItems.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TableLayoutSearchWorks
        '
        Me.TableLayoutSearchWorks.Name = "TableLayoutSearchWorks"
        Me.TableLayoutSearchWorks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutSearchWorks.ColumnCount = 2
        Me.TableLayoutSearchWorks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutSearchWorks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutSearchWorks.RowCount = 4
        Me.TableLayoutSearchWorks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutSearchWorks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutSearchWorks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutSearchWorks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'cmdSearchUp
        '
        Me.cmdSearchUp.Name = "cmdSearchUp"
        Me.cmdSearchUp.Text = "Search Up"
        Me.cmdSearchUp.AutoSize = True
        Me.cmdSearchUp.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdSearchDown
        '
        Me.cmdSearchDown.Name = "cmdSearchDown"
        Me.cmdSearchDown.Text = "Search Down"
        Me.cmdSearchDown.AutoSize = True
        Me.cmdSearchDown.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'lstSearch
        '
        DirectCast(Me.lstSearch, System.Windows.Forms.Control).Name = "lstSearch"
        Me.lstSearch.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'cmdSearchDelete
        '
        Me.cmdSearchDelete.Name = "cmdSearchDelete"
        Me.cmdSearchDelete.Text = "Search Delete"
        Me.cmdSearchDelete.AutoSize = True
        Me.cmdSearchDelete.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'ToolStripSearchWork
        '
        Me.ToolStripSearchWork.Name = "ToolStripSearchWork"
        Me.ToolStripSearchWork.Stretch = True
        '
        'tsbSearchWorkRun
        '
        Me.tsbSearchWorkRun.Name = "tsbSearchWorkRun"
        Me.tsbSearchWorkRun.Text = "Search Work Run"
        '
        'tssSearch1
        '
        Me.tssSearch1.Name = "tssSearch1"
        '
        'tscmbSearchSection
        '
        Me.tscmbSearchSection.Name = "tscmbSearchSection"
        '
        'tsbSearchSectionAdd
        '
        Me.tsbSearchSectionAdd.Name = "tsbSearchSectionAdd"
        Me.tsbSearchSectionAdd.Text = "Search Section Add"
        '
        'tsbSearchSectionDel
        '
        Me.tsbSearchSectionDel.Name = "tsbSearchSectionDel"
        Me.tsbSearchSectionDel.Text = "Search Section Del"
        '
        'ToolTip
        '
        '
        'HilfeToolStripMenuItem
        '
        Me.HilfeToolStripMenuItem.Name = "HilfeToolStripMenuItem"
        Me.HilfeToolStripMenuItem.Text = "&Hilfe"
        '
        'LizenzschlüsselEingebenToolStripMenuItem
        '
        Me.LizenzschlüsselEingebenToolStripMenuItem.Name = "LizenzschlüsselEingebenToolStripMenuItem"
        Me.LizenzschlüsselEingebenToolStripMenuItem.Text = "Lizenzschlüssel Eingeben"
        '
        'mnuSeperatorExtraLast
        '
        Me.mnuSeperatorExtraLast.Name = "mnuSeperatorExtraLast"
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Text = "Options"
        '
        'tsbOptionen
        '
        Me.tsbOptionen.Name = "tsbOptionen"
        Me.tsbOptionen.Text = "Optionen"
        '
        'tssToolZeile2
        '
        Me.tssToolZeile2.Name = "tssToolZeile2"
        '
        'ExifTextMainGridKopierenToolStripButton
        '
        Me.ExifTextMainGridKopierenToolStripButton.Name = "ExifTextMainGridKopierenToolStripButton"
        Me.ExifTextMainGridKopierenToolStripButton.Text = "Exif Text Main Grid Kopieren"
        '
        'ExifTextDetailGridKopierenToolStripButton
        '
        Me.ExifTextDetailGridKopierenToolStripButton.Name = "ExifTextDetailGridKopierenToolStripButton"
        Me.ExifTextDetailGridKopierenToolStripButton.Text = "Exif Text Detail Grid Kopieren"
        '
        'InhaltToolStripMenuItem
        '
        Me.InhaltToolStripMenuItem.Name = "InhaltToolStripMenuItem"
        Me.InhaltToolStripMenuItem.Text = "Inhalt"
        '
        'mnuSepInfo1
        '
        Me.mnuSepInfo1.Name = "mnuSepInfo1"
        '
        'HelpProvider
        '
        '
        'AutotextEinrichtenToolStripMenuItem
        '
        Me.AutotextEinrichtenToolStripMenuItem.Name = "AutotextEinrichtenToolStripMenuItem"
        Me.AutotextEinrichtenToolStripMenuItem.Text = "Autotext Einrichten"
        '
        'tsbPicList
        '
        Me.tsbPicList.Name = "tsbPicList"
        Me.tsbPicList.Text = "Pic List"
        Me.tsbPicList.CheckOnClick = True
        '
        'AutotextDefinitionenToolStripMenuItem
        '
        Me.AutotextDefinitionenToolStripMenuItem.Name = "AutotextDefinitionenToolStripMenuItem"
        Me.AutotextDefinitionenToolStripMenuItem.Text = "Autotext Definitionen"
        '
        'btnNewExif
        '
        Me.btnNewExif.Name = "cmdExifCreate"
        Me.btnNewExif.Text = "New Exif"
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Text = "About"
        '
        'mnuSepInfo2
        '
        Me.mnuSepInfo2.Name = "mnuSepInfo2"
        '
        'tsmFileView_File
        '
        Me.tsmFileView_File.Name = "tsmFileView_File"
        '
        'tsbMail
        '
        Me.tsbMail.Name = "tsbMail"
        Me.tsbMail.Text = "Mail"
        '
        'tsbClearPicList
        '
        Me.tsbClearPicList.Name = "tsbClearPicList"
        Me.tsbClearPicList.Text = "Clear Pic List"
        '
        'tsmFileView_View
        '
        Me.tsmFileView_View.Name = "tsmFileView_View"
        Me.tsmFileView_View.Text = "File View View"
        '
        'tsmDirView_File
        '
        Me.tsmDirView_File.Name = "tsmDirView_File"
        '
        'TabPageFTP
        '
        DirectCast(Me.TabPageFTP, System.Windows.Forms.Control).Name = "tabExport"
        Me.TabPageFTP.Text = "FTP"
        Me.TabPageFTP.Size = New System.Drawing.Size(717, 660)
        '
        'tsbExifCollapseGrid
        '
        Me.tsbExifCollapseGrid.Name = "tsbExifCollapseGrid"
        Me.tsbExifCollapseGrid.Text = "Exif Collapse Grid"
        '
        'tsbExifExpandGrid
        '
        Me.tsbExifExpandGrid.Name = "tsbExifExpandGrid"
        Me.tsbExifExpandGrid.Text = "Exif Expand Grid"
        '
        'tssExif2
        '
        Me.tssExif2.Name = "tssExif2"
        '
        'tsmCopyMemoryCard
        '
        Me.tsmCopyMemoryCard.Name = "tsmCopyMemoryCard"
        Me.tsmCopyMemoryCard.Text = "Copy Memory Card"
        '
        'tssCopyMemoryCard
        '
        Me.tssCopyMemoryCard.Name = "tssCopyMemoryCard"
        '
        'MenuSmallIcon
        '
        Me.MenuSmallIcon.Name = "MenuSmallIcon"
        Me.MenuSmallIcon.Text = "Small Icon"
        '
        'tsbIPTCBatchAdd
        '
        Me.tsbIPTCBatchAdd.Name = "tsbIPTCBatchAdd"
        Me.tsbIPTCBatchAdd.Text = "IPTCBatch Add"
        '
        'tsbIPTCSearchAdd
        '
        Me.tsbIPTCSearchAdd.Name = "tsbIPTCSearchAdd"
        Me.tsbIPTCSearchAdd.Text = "IPTCSearch Add"
        '
        'tssWorkAdd
        '
        Me.tssWorkAdd.Name = "tssWorkAdd"
        '
        'cmdVariable
        '
        Me.cmdVariable.Name = "cmdVariable"
        Me.cmdVariable.Text = "Variable"
        Me.cmdVariable.AutoSize = True
        Me.cmdVariable.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnReplaceVariable
        '
        Me.btnReplaceVariable.Name = "btnReplaceVariable"
        Me.btnReplaceVariable.Text = "Replace Variable"
        Me.btnReplaceVariable.AutoSize = True
        Me.btnReplaceVariable.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'tssBatch2
        '
        Me.tssBatch2.Name = "tssBatch2"
        '
        'tsbSaveBatch
        '
        Me.tsbSaveBatch.Name = "tsbSaveBatch"
        Me.tsbSaveBatch.Text = "Save Batch"
        '
        'tsbLoadBatch
        '
        Me.tsbLoadBatch.Name = "tsbLoadBatch"
        Me.tsbLoadBatch.Text = "Load Batch"
        '
        'TabPageInfo
        '
        DirectCast(Me.TabPageInfo, System.Windows.Forms.Control).Name = "Information"
        Me.TabPageInfo.Text = "Info"
        Me.TabPageInfo.Size = New System.Drawing.Size(717, 660)
        '
        'PictureInfo
        '
        DirectCast(Me.PictureInfo, System.Windows.Forms.Control).Name = "Info"
        Me.PictureInfo.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'tssToolZeile1
        '
        Me.tssToolZeile1.Name = "tssToolZeile1"
        '
        'btnBatchValueSetValueCopyright
        '
        Me.btnBatchValueSetValueCopyright.Name = "btnBatchValueSetValueCopyright"
        Me.btnBatchValueSetValueCopyright.Text = "Batch Value Set Value Copyright"
        Me.btnBatchValueSetValueCopyright.AutoSize = True
        Me.btnBatchValueSetValueCopyright.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnBatchReplaceValueCopyright
        '
        Me.btnBatchReplaceValueCopyright.Name = "btnBatchReplaceValueCopyright"
        Me.btnBatchReplaceValueCopyright.Text = "Batch Replace Value Copyright"
        Me.btnBatchReplaceValueCopyright.AutoSize = True
        Me.btnBatchReplaceValueCopyright.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnBatchReplaceSearchCopyright
        '
        Me.btnBatchReplaceSearchCopyright.Name = "btnBatchReplaceSearchCopyright"
        Me.btnBatchReplaceSearchCopyright.Text = "Batch Replace Search Copyright"
        Me.btnBatchReplaceSearchCopyright.AutoSize = True
        Me.btnBatchReplaceSearchCopyright.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'numIPTCArrayPos
        '
        Me.numIPTCArrayPos.Name = "numIPTCArrayPos"
        Me.numIPTCArrayPos.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'numEXIFArrayPos
        '
        Me.numEXIFArrayPos.Name = "numEXIFArrayPos"
        Me.numEXIFArrayPos.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'TabPageXMP
        '
        DirectCast(Me.TabPageXMP, System.Windows.Forms.Control).Name = "XMP"
        Me.TabPageXMP.Text = "XMP"
        Me.TabPageXMP.Size = New System.Drawing.Size(717, 660)
        '
        'XMPToolStripContainer
        '
        Me.XMPToolStripContainer.Name = "XMPToolStripContainer"
        Me.XMPToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'XMPSplitContainerMaster
        '
        DirectCast(Me.XMPSplitContainerMaster, System.Windows.Forms.Control).Name = "XMPSplitContainerMaster"
        Me.XMPSplitContainerMaster.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'txtXMP
        '
        Me.txtXMP.Name = "txtXMP"
        Me.txtXMP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtXMP.Multiline = True
        Me.txtXMP.ScrollBars = System.Windows.Forms.ScrollBars.Both
        '
        'XMPSubSplitContainer
        '
        DirectCast(Me.XMPSubSplitContainer, System.Windows.Forms.Control).Name = "XMPSubSplitContainer"
        Me.XMPSubSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'GridXMP
        '
        DirectCast(Me.GridXMP, System.Windows.Forms.Control).Name = "GridXMP"
        Me.GridXMP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridXMP.AllowUserToAddRows = False
        '
        'TreeViewXMP
        '
        Me.TreeViewXMP.Name = "TreeViewXMP"
        Me.TreeViewXMP.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ToolStripXMPView
        '
        Me.ToolStripXMPView.Name = "ToolStripXMPView"
        Me.ToolStripXMPView.Stretch = True
        '
        'tsbXMPTextView
        '
        Me.tsbXMPTextView.Name = "btnShowPanelXMP"
        Me.tsbXMPTextView.Text = "XMPText View"
        '
        'tsbXMPGridView
        '
        Me.tsbXMPGridView.Name = "btnShowPanelXMPGrid"
        Me.tsbXMPGridView.Text = "XMPGrid View"
        '
        'tsbXMPTreeView
        '
        Me.tsbXMPTreeView.Name = "btnShowPanelXMPTreeView"
        Me.tsbXMPTreeView.Text = "XMPTree View"
        '
        'tssXMP2
        '
        Me.tssXMP2.Name = "tssXMP2"
        '
        'tsbXMPExport
        '
        Me.tsbXMPExport.Name = "btnSaveXMPSidecar"
        Me.tsbXMPExport.Text = "XMPExport"
        '
        'tsbXMPImport
        '
        Me.tsbXMPImport.Name = "btnReadSideCar"
        Me.tsbXMPImport.Text = "XMPImport"
        '
        'tssXMP1
        '
        Me.tssXMP1.Name = "tssXMP1"
        '
        'tscXMPStyle
        '
        Me.tscXMPStyle.Name = "btnXMPStyle"
        '
        'tscXMPOptimize
        '
        Me.tscXMPOptimize.Name = "btnXMPOptimize"
        '
        'tsbXMPCollapse
        '
        Me.tsbXMPCollapse.Name = "btnXMPCollapseAll"
        Me.tsbXMPCollapse.Text = "XMPCollapse"
        '
        'tsbXMPExpand
        '
        Me.tsbXMPExpand.Name = "btnXMPExpandAll"
        Me.tsbXMPExpand.Text = "XMPExpand"
        '
        'tssXMP3
        '
        Me.tssXMP3.Name = "tssXMP3"
        '
        'tssXMP4
        '
        Me.tssXMP4.Name = "tssXMP4"
        '
        'tsbXMPImportExif
        '
        Me.tsbXMPImportExif.Name = "btnImportExif"
        Me.tsbXMPImportExif.Text = "XMPImport Exif"
        Me.tsbXMPImportExif.CheckOnClick = True
        '
        'tsbXMPImportIPTC
        '
        Me.tsbXMPImportIPTC.Name = "btnImportIPTC"
        Me.tsbXMPImportIPTC.Text = "XMPImport IPTC"
        Me.tsbXMPImportIPTC.CheckOnClick = True
        '
        'tsbXMPDelete
        '
        Me.tsbXMPDelete.Name = "btnXMPDelete"
        Me.tsbXMPDelete.Text = "XMPDelete"
        '
        'tsbXMPImportAddress
        '
        Me.tsbXMPImportAddress.Name = "btnImportAddress"
        Me.tsbXMPImportAddress.Text = "XMPImport Address"
        Me.tsbXMPImportAddress.CheckOnClick = True
        '
        'TabPageContact
        '
        DirectCast(Me.TabPageContact, System.Windows.Forms.Control).Name = "Kontakt"
        Me.TabPageContact.Text = "Kontakt"
        Me.TabPageContact.Size = New System.Drawing.Size(717, 660)
        '
        'ContactToolStripContainer
        '
        Me.ContactToolStripContainer.Name = "ContactToolStripContainer"
        Me.ContactToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ToolStripContactView
        '
        Me.ToolStripContactView.Name = "ToolStripContactView"
        Me.ToolStripContactView.Stretch = True
        '
        'tsbContactAdd
        '
        Me.tsbContactAdd.Name = "tsbContactAdd"
        Me.tsbContactAdd.Text = "Contact Add"
        '
        'tscContactChoice
        '
        Me.tscContactChoice.Name = "tscContactChoice"
        '
        'tssContact1
        '
        Me.tssContact1.Name = "tssContact1"
        '
        'tsbContactExport
        '
        Me.tsbContactExport.Name = "tsbContactExport"
        Me.tsbContactExport.Text = "Contact Export"
        '
        'tsbContactApply
        '
        Me.tsbContactApply.Name = "tsbContactApply"
        Me.tsbContactApply.Text = "Contact Apply"
        '
        'tsbContactDefaultApply
        '
        Me.tsbContactDefaultApply.Name = "tsbContactDefaultApply"
        Me.tsbContactDefaultApply.Text = "Contact Default Apply"
        '
        'tsbContactRemove
        '
        Me.tsbContactRemove.Name = "tsbContactRemove"
        Me.tsbContactRemove.Text = "Contact Remove"
        '
        'tssContact2
        '
        Me.tssContact2.Name = "tssContact2"
        '
        'btnContactStandardWriteThrough
        '
        Me.btnContactStandardWriteThrough.Name = "btnContactStandardWriteThrough"
        Me.btnContactStandardWriteThrough.Text = "Contact Standard Write Through"
        '
        'btnContactWriteThrough
        '
        Me.btnContactWriteThrough.Name = "btnContactWriteThrough"
        Me.btnContactWriteThrough.Text = "Contact Write Through"
        '
        'SplitBatch
        '
        DirectCast(Me.SplitBatch, System.Windows.Forms.Control).Name = "SplitBatch"
        Me.SplitBatch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitBatch.Size = New System.Drawing.Size(718, 580)
        Me.SplitBatch.SplitterDistance = 400
        '
        'tsmViewMenuAppendStart
        '
        Me.tsmViewMenuAppendStart.Name = "tsmViewMenuAppendStart"
        '
        'tssToolZeile3
        '
        Me.tssToolZeile3.Name = "tssToolZeile3"
        '
        'tsbPicListLoad
        '
        Me.tsbPicListLoad.Name = "tsbPicListLoad"
        Me.tsbPicListLoad.Text = "Pic List Load"
        '
        'tsbPicListSave
        '
        Me.tsbPicListSave.Name = "tsbPicListSave"
        Me.tsbPicListSave.Text = "Pic List Save"
        '
        'tsmFile_PictureListLoad
        '
        Me.tsmFile_PictureListLoad.Name = "tsmFile_PictureListLoad"
        Me.tsmFile_PictureListLoad.Text = "File Picture List Load"
        '
        'tsmFile_PictureListSave
        '
        Me.tsmFile_PictureListSave.Name = "tsmFile_PictureListSave"
        Me.tsmFile_PictureListSave.Text = "File Picture List Save"
        '
        'TableLayoutBatchXMPAction
        '
        Me.TableLayoutBatchXMPAction.Name = "TableLayoutBatchXMPAction"
        Me.TableLayoutBatchXMPAction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBatchXMPAction.ColumnCount = 2
        Me.TableLayoutBatchXMPAction.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchXMPAction.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutBatchXMPAction.RowCount = 3
        Me.TableLayoutBatchXMPAction.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.TableLayoutBatchXMPAction.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.TableLayoutBatchXMPAction.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'lstBatchXMPActionType
        '
        DirectCast(Me.lstBatchXMPActionType, System.Windows.Forms.Control).Name = "lstBatchXMPActionType"
        Me.lstBatchXMPActionType.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'labBatchXMPActionVariable
        '
        Me.labBatchXMPActionVariable.Name = "labBatchXMPActionVariable"
        Me.labBatchXMPActionVariable.Text = "Batch XMPAction Variable"
        Me.labBatchXMPActionVariable.AutoSize = True
        Me.labBatchXMPActionVariable.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'lstBatchXMPActionVariable
        '
        DirectCast(Me.lstBatchXMPActionVariable, System.Windows.Forms.Control).Name = "lstBatchXMPActionVariable"
        Me.lstBatchXMPActionVariable.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'labBatchXMPActionType
        '
        Me.labBatchXMPActionType.Name = "labBatchXMPActionType"
        Me.labBatchXMPActionType.Text = "Batch XMPAction Type"
        Me.labBatchXMPActionType.AutoSize = True
        Me.labBatchXMPActionType.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'cmdBatchXMPActionAdd
        '
        Me.cmdBatchXMPActionAdd.Name = "cmdBatchXMPActionAdd"
        Me.cmdBatchXMPActionAdd.Text = "Batch XMPAction Add"
        Me.cmdBatchXMPActionAdd.AutoSize = True
        Me.cmdBatchXMPActionAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdBatchXMPActionEdit
        '
        Me.cmdBatchXMPActionEdit.Name = "cmdBatchXMPActionEdit"
        Me.cmdBatchXMPActionEdit.Text = "Batch XMPAction Edit"
        Me.cmdBatchXMPActionEdit.AutoSize = True
        Me.cmdBatchXMPActionEdit.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'TabPageBatchMisc
        '
        DirectCast(Me.TabPageBatchMisc, System.Windows.Forms.Control).Name = "TabPageBatchMisc"
        Me.TabPageBatchMisc.Text = "Sonstiges"
        '
        'TableLayoutBatchMisc
        '
        Me.TableLayoutBatchMisc.Name = "TableLayoutBatchMisc"
        Me.TableLayoutBatchMisc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBatchMisc.ColumnCount = 2
        Me.TableLayoutBatchMisc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchMisc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutBatchMisc.RowCount = 3
        Me.TableLayoutBatchMisc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutBatchMisc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBatchMisc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'labBatchMiscAction
        '
        Me.labBatchMiscAction.Name = "labBatchMiscAction"
        Me.labBatchMiscAction.Text = "Batch Misc Action"
        Me.labBatchMiscAction.AutoSize = True
        Me.labBatchMiscAction.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'lstBatchMiscAction
        '
        DirectCast(Me.lstBatchMiscAction, System.Windows.Forms.Control).Name = "lstBatchMiscAction"
        Me.lstBatchMiscAction.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'labBatchMiscValue
        '
        Me.labBatchMiscValue.Name = "labBatchMiscValue"
        Me.labBatchMiscValue.Text = "Batch Misc Value"
        Me.labBatchMiscValue.AutoSize = True
        Me.labBatchMiscValue.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'btnBatchMiscAdd
        '
        Me.btnBatchMiscAdd.Name = "btnBatchMiscAdd"
        Me.btnBatchMiscAdd.Text = "Batch Misc Add"
        Me.btnBatchMiscAdd.AutoSize = True
        Me.btnBatchMiscAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnBatchMiscEdit
        '
        Me.btnBatchMiscEdit.Name = "btnBatchMiscEdit"
        Me.btnBatchMiscEdit.Text = "Batch Misc Edit"
        Me.btnBatchMiscEdit.AutoSize = True
        Me.btnBatchMiscEdit.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtBatchMiscValue
        '
        Me.txtBatchMiscValue.Name = "txtBatchMiscValue"
        Me.txtBatchMiscValue.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'tsmFile_PictureListWork
        '
        Me.tsmFile_PictureListWork.Name = "tsmFile_PictureListWork"
        Me.tsmFile_PictureListWork.Text = "File Picture List Work"
        '
        'tsbPicListWork
        '
        Me.tsbPicListWork.Name = "tsbPicListWork"
        Me.tsbPicListWork.Text = "Pic List Work"
        '
        'btnUTF8
        '
        Me.btnUTF8.Name = "btnUTF8"
        Me.btnUTF8.Text = "UTF8"
        Me.btnUTF8.CheckOnClick = True
        '
        'TabPageICC
        '
        DirectCast(Me.TabPageICC, System.Windows.Forms.Control).Name = "ICCProfil"
        Me.TabPageICC.Text = "ICC-Profil"
        Me.TabPageICC.Size = New System.Drawing.Size(717, 660)
        '
        'tsContainerICC
        '
        Me.tsContainerICC.Name = "tsContainerICC"
        Me.tsContainerICC.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'IPTCMaster
        '
        DirectCast(Me.IPTCMaster, System.Windows.Forms.Control).Name = "IPTCMaster"
        Me.IPTCMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IPTCMaster.Size = New System.Drawing.Size(718, 610)
        Me.IPTCMaster.SplitterDistance = 357
        '
        'tlpIPTCLeft
        '
        DirectCast(Me.tlpIPTCLeft, System.Windows.Forms.Control).Name = "tlpIPTCLeft"
        Me.tlpIPTCLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpIPTCLeft.AutoScroll = True
        Me.tlpIPTCLeft.ColumnCount = 1
        Me.tlpIPTCLeft.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.tlpIPTCLeft.RowCount = 2
        Me.tlpIPTCLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpIPTCLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'grpHerkunft
        '
        DirectCast(Me.grpHerkunft, System.Windows.Forms.Control).Name = "grpHerkunft"
        Me.grpHerkunft.Text = "Herkunft"
        Me.grpHerkunft.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpHerkunft.AutoSize = True
        Me.grpHerkunft.HeaderHeight = 20
        Me.grpHerkunft.BorderWidth = 1
        Me.grpHerkunft.BorderColor = System.Drawing.SystemColors.Window
        Me.grpHerkunft.HeaderTextColor = System.Drawing.SystemColors.WindowText
        '
        'labProvinceState
        '
        Me.labProvinceState.Name = "labProvinceState"
        Me.labProvinceState.Text = "Province State"
        Me.labProvinceState.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labCountryPrimaryLocationName
        '
        Me.labCountryPrimaryLocationName.Name = "labCountryPrimaryLocationName"
        Me.labCountryPrimaryLocationName.Text = "Country Primary Location Name"
        Me.labCountryPrimaryLocationName.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkCountryPrimaryLocationName
        '
        Me.chkCountryPrimaryLocationName.Name = "chkCountryPrimaryLocationName"
        Me.chkCountryPrimaryLocationName.Text = "Country Primary Location Name"
        Me.chkCountryPrimaryLocationName.Dock = System.Windows.Forms.DockStyle.Top
        '
        'cmbCountryPrimaryLocationName
        '
        Me.cmbCountryPrimaryLocationName.Name = "cmbCountryPrimaryLocationName"
        Me.cmbCountryPrimaryLocationName.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labSubLocation
        '
        Me.labSubLocation.Name = "labSubLocation"
        Me.labSubLocation.Text = "Sub Location"
        Me.labSubLocation.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkSubLocation
        '
        Me.chkSubLocation.Name = "chkSubLocation"
        Me.chkSubLocation.Text = "Sub Location"
        Me.chkSubLocation.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtcmbSubLocation
        '
        Me.txtcmbSubLocation.Name = "txtcmbSubLocation"
        Me.txtcmbSubLocation.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkTimeCreated
        '
        Me.chkTimeCreated.Name = "chkTimeCreated"
        Me.chkTimeCreated.Text = "Time Created"
        Me.chkTimeCreated.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labTimeCreated
        '
        Me.labTimeCreated.Name = "labTimeCreated"
        Me.labTimeCreated.Text = "Time Created"
        Me.labTimeCreated.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labObjectName
        '
        Me.labObjectName.Name = "labObjectName"
        Me.labObjectName.Text = "Object Name"
        Me.labObjectName.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkObjectName
        '
        Me.chkObjectName.Name = "chkObjectName"
        Me.chkObjectName.Text = "Object Name"
        Me.chkObjectName.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtObjectName
        '
        Me.txtObjectName.Name = "txtObjectName"
        Me.txtObjectName.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labCity
        '
        Me.labCity.Name = "labCity"
        Me.labCity.Text = "City"
        Me.labCity.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labDateCreated
        '
        Me.labDateCreated.Name = "labDateCreated"
        Me.labDateCreated.Text = "Date Created"
        Me.labDateCreated.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkCity
        '
        Me.chkCity.Name = "chkCity"
        Me.chkCity.Text = "City"
        Me.chkCity.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkDateCreated
        '
        Me.chkDateCreated.Name = "chkDateCreated"
        Me.chkDateCreated.Text = "Date Created"
        Me.chkDateCreated.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCityAdd
        '
        Me.btnCityAdd.Name = "btnCityAdd"
        Me.btnCityAdd.Text = "City Add"
        Me.btnCityAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCityDel
        '
        Me.btnCityDel.Name = "btnCityDel"
        Me.btnCityDel.Text = "City Del"
        Me.btnCityDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtcmbCity
        '
        Me.txtcmbCity.Name = "txtcmbCity"
        Me.txtcmbCity.Dock = System.Windows.Forms.DockStyle.Top
        '
        'datDateCreated
        '
        DirectCast(Me.datDateCreated, System.Windows.Forms.Control).Name = "datDateCreated"
        Me.datDateCreated.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnDateCreatedExif
        '
        DirectCast(Me.btnDateCreatedExif, System.Windows.Forms.Control).Name = "btnDateCreatedExif"
        Me.btnDateCreatedExif.Text = "Date Created Exif"
        Me.btnDateCreatedExif.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnTimeCreatedExif
        '
        DirectCast(Me.btnTimeCreatedExif, System.Windows.Forms.Control).Name = "btnTimeCreatedExif"
        Me.btnTimeCreatedExif.Text = "Time Created Exif"
        Me.btnTimeCreatedExif.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkProvinceState
        '
        Me.chkProvinceState.Name = "chkProvinceState"
        Me.chkProvinceState.Text = "Province State"
        Me.chkProvinceState.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtcmbProvinceState
        '
        Me.txtcmbProvinceState.Name = "txtcmbProvinceState"
        Me.txtcmbProvinceState.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnProvinceStateAdd
        '
        Me.btnProvinceStateAdd.Name = "btnProvinceStateAdd"
        Me.btnProvinceStateAdd.Text = "Province State Add"
        Me.btnProvinceStateAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnProvinceStateDel
        '
        Me.btnProvinceStateDel.Name = "btnProvinceStateDel"
        Me.btnProvinceStateDel.Text = "Province State Del"
        Me.btnProvinceStateDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtCountryPrimaryLocationCode
        '
        Me.txtCountryPrimaryLocationCode.Name = "txtCountryPrimaryLocationCode"
        Me.txtCountryPrimaryLocationCode.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSubLocationAdd
        '
        Me.btnSubLocationAdd.Name = "btnSubLocationAdd"
        Me.btnSubLocationAdd.Text = "Sub Location Add"
        Me.btnSubLocationAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSubLocationDel
        '
        Me.btnSubLocationDel.Name = "btnSubLocationDel"
        Me.btnSubLocationDel.Text = "Sub Location Del"
        Me.btnSubLocationDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'datTimeCreated
        '
        DirectCast(Me.datTimeCreated, System.Windows.Forms.Control).Name = "datTimeCreated"
        Me.datTimeCreated.Dock = System.Windows.Forms.DockStyle.Top
        '
        'grpObject
        '
        DirectCast(Me.grpObject, System.Windows.Forms.Control).Name = "grpObject"
        Me.grpObject.Text = "Object"
        Me.grpObject.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpObject.AutoSize = True
        Me.grpObject.HeaderHeight = 20
        Me.grpObject.BorderWidth = 1
        Me.grpObject.BorderColor = System.Drawing.SystemColors.Window
        Me.grpObject.HeaderTextColor = System.Drawing.SystemColors.WindowText
        '
        'chkByLineEx
        '
        Me.chkByLineEx.Name = "chkByLineEx"
        Me.chkByLineEx.Text = "By Line Ex"
        Me.chkByLineEx.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labByLineEx
        '
        Me.labByLineEx.Name = "labByLineEx"
        Me.labByLineEx.Text = "By Line Ex"
        Me.labByLineEx.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtSpecialInstructions
        '
        Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
        Me.txtSpecialInstructions.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkSpecialInstructions
        '
        Me.chkSpecialInstructions.Name = "chkSpecialInstructions"
        Me.chkSpecialInstructions.Text = "Special Instructions"
        Me.chkSpecialInstructions.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labSpecialInstructions
        '
        Me.labSpecialInstructions.Name = "labSpecialInstructions"
        Me.labSpecialInstructions.Text = "Special Instructions"
        Me.labSpecialInstructions.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labHeadline
        '
        Me.labHeadline.Name = "labHeadline"
        Me.labHeadline.Text = "Headline"
        Me.labHeadline.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkHeadline
        '
        Me.chkHeadline.Name = "chkHeadline"
        Me.chkHeadline.Text = "Headline"
        Me.chkHeadline.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtHeadline
        '
        Me.txtHeadline.Name = "txtHeadline"
        Me.txtHeadline.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnHeadLineExif
        '
        DirectCast(Me.btnHeadLineExif, System.Windows.Forms.Control).Name = "btnHeadLineExif"
        Me.btnHeadLineExif.Text = "Head Line Exif"
        Me.btnHeadLineExif.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSpecialInstructionsAdd
        '
        Me.btnSpecialInstructionsAdd.Name = "btnSpecialInstructionsAdd"
        Me.btnSpecialInstructionsAdd.Text = "Special Instructions Add"
        Me.btnSpecialInstructionsAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labCaptionAbstract
        '
        Me.labCaptionAbstract.Name = "labCaptionAbstract"
        Me.labCaptionAbstract.Text = "Caption Abstract"
        Me.labCaptionAbstract.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkCaptionAbstract
        '
        Me.chkCaptionAbstract.Name = "chkCaptionAbstract"
        Me.chkCaptionAbstract.Text = "Caption Abstract"
        Me.chkCaptionAbstract.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSpecialInstructionsDel
        '
        Me.btnSpecialInstructionsDel.Name = "btnSpecialInstructionsDel"
        Me.btnSpecialInstructionsDel.Text = "Special Instructions Del"
        Me.btnSpecialInstructionsDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtCaptionAbstract
        '
        Me.txtCaptionAbstract.Name = "txtCaptionAbstract"
        Me.txtCaptionAbstract.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtCaptionAbstract.Multiline = True
        Me.txtCaptionAbstract.Size = New System.Drawing.Size(394, 60)
        '
        'btnCaptionAbstractExif
        '
        DirectCast(Me.btnCaptionAbstractExif, System.Windows.Forms.Control).Name = "btnCaptionAbstractExif"
        Me.btnCaptionAbstractExif.Text = "Caption Abstract Exif"
        Me.btnCaptionAbstractExif.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCaptionAbstractDel
        '
        Me.btnCaptionAbstractDel.Name = "btnCaptionAbstractDel"
        Me.btnCaptionAbstractDel.Text = "Caption Abstract Del"
        Me.btnCaptionAbstractDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'grdByLineEx
        '
        DirectCast(Me.grdByLineEx, System.Windows.Forms.Control).Name = "grdByLineEx"
        Me.grdByLineEx.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCaptionAbstractSave
        '
        Me.btnCaptionAbstractSave.Name = "btnCaptionAbstractSave"
        Me.btnCaptionAbstractSave.Text = "Caption Abstract Save"
        Me.btnCaptionAbstractSave.Dock = System.Windows.Forms.DockStyle.Top
        '
        'cmbSpecialInstructions
        '
        Me.cmbSpecialInstructions.Name = "cmbSpecialInstructions"
        Me.cmbSpecialInstructions.Dock = System.Windows.Forms.DockStyle.Top
        '
        'cmbCaptionAbstractFavorit
        '
        Me.cmbCaptionAbstractFavorit.Name = "cmbCaptionAbstractFavorit"
        Me.cmbCaptionAbstractFavorit.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCaptionAbstractEdit
        '
        Me.btnCaptionAbstractEdit.Name = "btnCaptionAbstractEdit"
        Me.btnCaptionAbstractEdit.Text = "Caption Abstract Edit"
        Me.btnCaptionAbstractEdit.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSpecialInstructionsEdit
        '
        Me.btnSpecialInstructionsEdit.Name = "btnSpecialInstructionsEdit"
        Me.btnSpecialInstructionsEdit.Text = "Special Instructions Edit"
        Me.btnSpecialInstructionsEdit.Dock = System.Windows.Forms.DockStyle.Top
        '
        'tlpIPTCRight
        '
        DirectCast(Me.tlpIPTCRight, System.Windows.Forms.Control).Name = "tlpIPTCRight"
        Me.tlpIPTCRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpIPTCRight.AutoScroll = True
        Me.tlpIPTCRight.ColumnCount = 1
        Me.tlpIPTCRight.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.tlpIPTCRight.RowCount = 4
        Me.tlpIPTCRight.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpIPTCRight.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpIPTCRight.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpIPTCRight.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'grpRights
        '
        DirectCast(Me.grpRights, System.Windows.Forms.Control).Name = "grpRights"
        Me.grpRights.Text = "Rights"
        Me.grpRights.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpRights.AutoSize = True
        Me.grpRights.HeaderHeight = 20
        Me.grpRights.BorderWidth = 1
        Me.grpRights.BorderColor = System.Drawing.SystemColors.Window
        Me.grpRights.HeaderTextColor = System.Drawing.SystemColors.WindowText
        '
        'btnOriginalTransmissionReferenceDel
        '
        Me.btnOriginalTransmissionReferenceDel.Name = "btnOriginalTransmissionReferenceDel"
        Me.btnOriginalTransmissionReferenceDel.Text = "Original Transmission Reference Del"
        Me.btnOriginalTransmissionReferenceDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkSource
        '
        Me.chkSource.Name = "chkSource"
        Me.chkSource.Text = "Source"
        Me.chkSource.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnOriginalTransmissionReferenceAdd
        '
        Me.btnOriginalTransmissionReferenceAdd.Name = "btnOriginalTransmissionReferenceAdd"
        Me.btnOriginalTransmissionReferenceAdd.Text = "Original Transmission Reference Add"
        Me.btnOriginalTransmissionReferenceAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labSource
        '
        Me.labSource.Name = "labSource"
        Me.labSource.Text = "Source"
        Me.labSource.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtcmbOriginalTransmissionReference
        '
        Me.txtcmbOriginalTransmissionReference.Name = "txtcmbOriginalTransmissionReference"
        Me.txtcmbOriginalTransmissionReference.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labOriginalTransmissionReference
        '
        Me.labOriginalTransmissionReference.Name = "labOriginalTransmissionReference"
        Me.labOriginalTransmissionReference.Text = "Original Transmission Reference"
        Me.labOriginalTransmissionReference.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCreditsAdd
        '
        Me.btnCreditsAdd.Name = "btnCreditsAdd"
        Me.btnCreditsAdd.Text = "Credits Add"
        Me.btnCreditsAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCreditsDel
        '
        Me.btnCreditsDel.Name = "btnCreditsDel"
        Me.btnCreditsDel.Text = "Credits Del"
        Me.btnCreditsDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSourceDel
        '
        Me.btnSourceDel.Name = "btnSourceDel"
        Me.btnSourceDel.Text = "Source Del"
        Me.btnSourceDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labCredit
        '
        Me.labCredit.Name = "labCredit"
        Me.labCredit.Text = "Credit"
        Me.labCredit.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labWriterEditor
        '
        Me.labWriterEditor.Name = "labWriterEditor"
        Me.labWriterEditor.Text = "Writer Editor"
        Me.labWriterEditor.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkWriterEditor
        '
        Me.chkWriterEditor.Name = "chkWriterEditor"
        Me.chkWriterEditor.Text = "Writer Editor"
        Me.chkWriterEditor.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkCopyrightNotice
        '
        Me.chkCopyrightNotice.Name = "chkCopyrightNotice"
        Me.chkCopyrightNotice.Text = "Copyright Notice"
        Me.chkCopyrightNotice.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtcmbCopyrightNotice
        '
        Me.txtcmbCopyrightNotice.Name = "txtcmbCopyrightNotice"
        Me.txtcmbCopyrightNotice.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnWriterEditorExif
        '
        DirectCast(Me.btnWriterEditorExif, System.Windows.Forms.Control).Name = "btnWriterEditorExif"
        Me.btnWriterEditorExif.Text = "Writer Editor Exif"
        Me.btnWriterEditorExif.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labCopyrightNotice
        '
        Me.labCopyrightNotice.Name = "labCopyrightNotice"
        Me.labCopyrightNotice.Text = "Copyright Notice"
        Me.labCopyrightNotice.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkCredit
        '
        Me.chkCredit.Name = "chkCredit"
        Me.chkCredit.Text = "Credit"
        Me.chkCredit.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtcmbSource
        '
        Me.txtcmbSource.Name = "txtcmbSource"
        Me.txtcmbSource.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtcmbCredit
        '
        Me.txtcmbCredit.Name = "txtcmbCredit"
        Me.txtcmbCredit.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCopyrightNoticeAdd
        '
        Me.btnCopyrightNoticeAdd.Name = "btnCopyrightNoticeAdd"
        Me.btnCopyrightNoticeAdd.Text = "Copyright Notice Add"
        Me.btnCopyrightNoticeAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnWriterEditorAdd
        '
        Me.btnWriterEditorAdd.Name = "btnWriterEditorAdd"
        Me.btnWriterEditorAdd.Text = "Writer Editor Add"
        Me.btnWriterEditorAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCopyrightNoticeDel
        '
        Me.btnCopyrightNoticeDel.Name = "btnCopyrightNoticeDel"
        Me.btnCopyrightNoticeDel.Text = "Copyright Notice Del"
        Me.btnCopyrightNoticeDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSourceAdd
        '
        Me.btnSourceAdd.Name = "btnSourceAdd"
        Me.btnSourceAdd.Text = "Source Add"
        Me.btnSourceAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCopyrightNoticeC
        '
        Me.btnCopyrightNoticeC.Name = "btnCopyrightNoticeC"
        Me.btnCopyrightNoticeC.Text = "Copyright Notice C"
        Me.btnCopyrightNoticeC.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnCreditsCopyChar
        '
        Me.btnCreditsCopyChar.Name = "btnCreditsCopyChar"
        Me.btnCreditsCopyChar.Text = "Credits Copy Char"
        Me.btnCreditsCopyChar.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtcmbWriterEditor
        '
        Me.txtcmbWriterEditor.Name = "txtcmbWriterEditor"
        Me.txtcmbWriterEditor.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnWriterEditorDel
        '
        Me.btnWriterEditorDel.Name = "btnWriterEditorDel"
        Me.btnWriterEditorDel.Text = "Writer Editor Del"
        Me.btnWriterEditorDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkOriginalTransmissionReference
        '
        Me.chkOriginalTransmissionReference.Name = "chkOriginalTransmissionReference"
        Me.chkOriginalTransmissionReference.Text = "Original Transmission Reference"
        Me.chkOriginalTransmissionReference.Dock = System.Windows.Forms.DockStyle.Top
        '
        'grpCategory
        '
        DirectCast(Me.grpCategory, System.Windows.Forms.Control).Name = "grpCategory"
        Me.grpCategory.Text = "Category"
        Me.grpCategory.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpCategory.AutoSize = True
        Me.grpCategory.HeaderHeight = 20
        Me.grpCategory.BorderWidth = 1
        Me.grpCategory.BorderColor = System.Drawing.SystemColors.Window
        Me.grpCategory.HeaderTextColor = System.Drawing.SystemColors.WindowText
        '
        'labFavoritesCategory
        '
        Me.labFavoritesCategory.Name = "labFavoritesCategory"
        Me.labFavoritesCategory.Text = "Favorites Category"
        Me.labFavoritesCategory.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labCategory
        '
        Me.labCategory.Name = "labCategory"
        Me.labCategory.Text = "Category"
        Me.labCategory.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkCategory
        '
        Me.chkCategory.Name = "chkCategory"
        Me.chkCategory.Text = "Category"
        Me.chkCategory.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtcmbCategory
        '
        Me.txtcmbCategory.Name = "txtcmbCategory"
        Me.txtcmbCategory.Dock = System.Windows.Forms.DockStyle.Top
        '
        'cmbUrgency
        '
        Me.cmbUrgency.Name = "cmbUrgency"
        Me.cmbUrgency.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labSupplementalCategories
        '
        Me.labSupplementalCategories.Name = "labSupplementalCategories"
        Me.labSupplementalCategories.Text = "Supplemental Categories"
        Me.labSupplementalCategories.Dock = System.Windows.Forms.DockStyle.Top
        '
        'txtSupplementalCategories
        '
        Me.txtSupplementalCategories.Name = "txtSupplementalCategories"
        Me.txtSupplementalCategories.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtSupplementalCategories.Multiline = True
        Me.txtSupplementalCategories.Size = New System.Drawing.Size(395, 22)
        '
        'btnSupplementCategoryAdd
        '
        Me.btnSupplementCategoryAdd.Name = "btnSupplementCategoryAdd"
        Me.btnSupplementCategoryAdd.Text = "Supplement Category Add"
        Me.btnSupplementCategoryAdd.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSupplementCategoryDel
        '
        Me.btnSupplementCategoryDel.Name = "btnSupplementCategoryDel"
        Me.btnSupplementCategoryDel.Text = "Supplement Category Del"
        Me.btnSupplementCategoryDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSupplementCategoryEnter
        '
        Me.btnSupplementCategoryEnter.Name = "btnSupplementCategoryEnter"
        Me.btnSupplementCategoryEnter.Text = "Supplement Category Enter"
        Me.btnSupplementCategoryEnter.Dock = System.Windows.Forms.DockStyle.Top
        '
        'lstSupplementalCategories
        '
        DirectCast(Me.lstSupplementalCategories, System.Windows.Forms.Control).Name = "lstSupplementalCategories"
        Me.lstSupplementalCategories.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnFavoritesCategoryDel
        '
        Me.btnFavoritesCategoryDel.Name = "btnFavoritesCategoryDel"
        Me.btnFavoritesCategoryDel.Text = "Favorites Category Del"
        Me.btnFavoritesCategoryDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkUrgency
        '
        Me.chkUrgency.Name = "chkUrgency"
        Me.chkUrgency.Text = "Urgency"
        Me.chkUrgency.Dock = System.Windows.Forms.DockStyle.Top
        '
        'labUrgency
        '
        Me.labUrgency.Name = "labUrgency"
        Me.labUrgency.Text = "Urgency"
        Me.labUrgency.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkSupplementalCategories
        '
        Me.chkSupplementalCategories.Name = "chkSupplementalCategories"
        Me.chkSupplementalCategories.Text = "Supplemental Categories"
        Me.chkSupplementalCategories.Dock = System.Windows.Forms.DockStyle.Top
        '
        'lstFavoritesCategory
        '
        Me.lstFavoritesCategory.Name = "lstFavoritesCategory"
        Me.lstFavoritesCategory.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSearchAddSCategories
        '
        DirectCast(Me.btnSearchAddSCategories, System.Windows.Forms.Control).Name = "btnSearchAddSCategories"
        Me.btnSearchAddSCategories.Text = "Search Add SCategories"
        Me.btnSearchAddSCategories.Dock = System.Windows.Forms.DockStyle.Top
        '
        'grpSeek
        '
        DirectCast(Me.grpSeek, System.Windows.Forms.Control).Name = "grpSeek"
        Me.grpSeek.Text = "Seek"
        Me.grpSeek.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpSeek.AutoSize = True
        Me.grpSeek.HeaderHeight = 20
        Me.grpSeek.BorderWidth = 1
        Me.grpSeek.BorderColor = System.Drawing.SystemColors.Window
        Me.grpSeek.HeaderTextColor = System.Drawing.SystemColors.WindowText
        '
        'labKeywords
        '
        Me.labKeywords.Name = "labKeywords"
        Me.labKeywords.Text = "Keywords"
        Me.labKeywords.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkKeywords
        '
        Me.chkKeywords.Name = "chkKeywords"
        Me.chkKeywords.Text = "Keywords"
        Me.chkKeywords.Dock = System.Windows.Forms.DockStyle.Top
        '
        'grpSubjectCode
        '
        DirectCast(Me.grpSubjectCode, System.Windows.Forms.Control).Name = "grpSubjectCode"
        Me.grpSubjectCode.Text = "Subject Code"
        Me.grpSubjectCode.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpSubjectCode.AutoSize = True
        Me.grpSubjectCode.HeaderHeight = 20
        Me.grpSubjectCode.BorderWidth = 1
        Me.grpSubjectCode.BorderColor = System.Drawing.SystemColors.Window
        Me.grpSubjectCode.HeaderTextColor = System.Drawing.SystemColors.WindowText
        '
        'chkSubjectCode
        '
        Me.chkSubjectCode.Name = "chkSubjectCode"
        Me.chkSubjectCode.Text = "Subject Code"
        Me.chkSubjectCode.Dock = System.Windows.Forms.DockStyle.Top
        '
        '_grpSubjectCodePanel
        '
        Me._grpSubjectCodePanel.Name = "_grpSubjectCodePanel"
        Me._grpSubjectCodePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me._grpSubjectCodePanel.AutoSize = True
        '
        'lstSubjectReference
        '
        DirectCast(Me.lstSubjectReference, System.Windows.Forms.Control).Name = "lstSubjectReference"
        Me.lstSubjectReference.Dock = System.Windows.Forms.DockStyle.Top
        '
        'treeSubjectCode
        '
        DirectCast(Me.treeSubjectCode, System.Windows.Forms.Control).Name = "treeSubjectCode"
        Me.treeSubjectCode.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSubjectCodeDel
        '
        Me.btnSubjectCodeDel.Name = "btnSubjectCodeDel"
        Me.btnSubjectCodeDel.Text = "Subject Code Del"
        Me.btnSubjectCodeDel.Dock = System.Windows.Forms.DockStyle.Top
        '
        'btnSearchSubjectCode
        '
        DirectCast(Me.btnSearchSubjectCode, System.Windows.Forms.Control).Name = "btnSearchSubjectCode"
        Me.btnSearchSubjectCode.Text = "Search Subject Code"
        Me.btnSearchSubjectCode.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkgrpSource
        '
        Me.chkgrpSource.Name = "chkgrpSource"
        Me.chkgrpSource.Text = "chkgrp Source"
        Me.chkgrpSource.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkgrpObject
        '
        Me.chkgrpObject.Name = "chkgrpObject"
        Me.chkgrpObject.Text = "chkgrp Object"
        Me.chkgrpObject.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkgrpRights
        '
        Me.chkgrpRights.Name = "chkgrpRights"
        Me.chkgrpRights.Text = "chkgrp Rights"
        Me.chkgrpRights.Dock = System.Windows.Forms.DockStyle.Top
        '
        'chkgrpCategory
        '
        Me.chkgrpCategory.Name = "chkgrpCategory"
        Me.chkgrpCategory.Text = "chkgrp Category"
        Me.chkgrpCategory.Dock = System.Windows.Forms.DockStyle.Top
        '
        'tsmImportIPTCSubjectCode
        '
        Me.tsmImportIPTCSubjectCode.Name = "tsmImportIPTCSubjectCode"
        Me.tsmImportIPTCSubjectCode.Text = "Import IPTCSubject Code"
        '
        'uscKeywords
        '
        DirectCast(Me.uscKeywords, System.Windows.Forms.Control).Name = "uscKeywords"
        Me.uscKeywords.Dock = System.Windows.Forms.DockStyle.Top
        '
        'gridICCData
        '
        DirectCast(Me.gridICCData, System.Windows.Forms.Control).Name = "gridICCData"
        Me.gridICCData.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ToolStripICCProfile
        '
        Me.ToolStripICCProfile.Name = "ToolStripICCProfile"
        Me.ToolStripICCProfile.Stretch = True
        '
        'tsbICCExport
        '
        Me.tsbICCExport.Name = "tsbICCExport"
        Me.tsbICCExport.Text = "ICCExport"
        '
        'tsbICCImport
        '
        Me.tsbICCImport.Name = "tsbICCImport"
        Me.tsbICCImport.Text = "ICCImport"
        '
        'tsbICCDelete
        '
        Me.tsbICCDelete.Name = "tsbICCDelete"
        Me.tsbICCDelete.Text = "ICCDelete"
        '
        'tssImageContainer
        '
        Me.tssImageContainer.Name = "tssImageContainer"
        '
        'tsm3DImageCreate
        '
        Me.tsm3DImageCreate.Name = "tsm3DImageCreate"
        Me.tsm3DImageCreate.Text = "tsm3DImage Create"
        '
        'tsmMultiPictureWork
        '
        Me.tsmMultiPictureWork.Name = "tsmMultiPictureWork"
        Me.tsmMultiPictureWork.Text = "Multi Picture Work"
        '
        'tssExif4
        '
        Me.tssExif4.Name = "tssExif4"
        '
        'tsbFocalLength35mmAdd
        '
        Me.tsbFocalLength35mmAdd.Name = "tsbFocalLength35mmAdd"
        Me.tsbFocalLength35mmAdd.Text = "Focal Length35mm Add"
        '
        'tsmPictureImport
        '
        Me.tsmPictureImport.Name = "tsmPictureImport"
        Me.tsmPictureImport.Text = "Picture Import"
        '
        'tsmPictureRegister
        '
        Me.tsmPictureRegister.Name = "tsmPictureRegister"
        Me.tsmPictureRegister.Text = "Picture Register"
        '
        'tsmPictureDeRegister
        '
        Me.tsmPictureDeRegister.Name = "tsmPictureDeRegister"
        Me.tsmPictureDeRegister.Text = "Picture De Register"
        '
        'tssToolZeile4
        '
        Me.tssToolZeile4.Name = "tssToolZeile4"
        '
        'tsbTimeSet
        '
        Me.tsbTimeSet.Name = "tsbTimeSet"
        Me.tsbTimeSet.Text = "Time Set"
        Me.tsbTimeSet.CheckOnClick = True
        '
        'tsbPOI
        '
        Me.tsbPOI.Name = "tsbPOI"
        Me.tsbPOI.Text = "POI"
        '
        'tsmCameraProfiles
        '
        Me.tsmCameraProfiles.Name = "tsmCameraProfiles"
        Me.tsmCameraProfiles.Text = "Camera Profiles"
        '
        'tsbXMPImportFragment
        '
        Me.tsbXMPImportFragment.Name = "tsbXMPImportFragment"
        Me.tsbXMPImportFragment.Text = "XMPImport Fragment"
        '
        'GPSTracksToolStripMenuItem
        '
        Me.GPSTracksToolStripMenuItem.Name = "GPSTracksToolStripMenuItem"
        Me.GPSTracksToolStripMenuItem.Text = "GPSTracks"
        '
        'txtExifName
        '
        Me.txtExifName.Name = "txtExifName"
        Me.txtExifName.HeaderText = "Name"
        '
        'txtExifValue
        '
        Me.txtExifValue.Name = "txtExifValue"
        Me.txtExifValue.HeaderText = "Wert"
        '
        'colDescription
        '
        Me.colDescription.Name = "colDescription"
        Me.colDescription.HeaderText = "Beschreibung"
        '
        'colData
        '
        Me.colData.Name = "colData"
        Me.colData.HeaderText = "Wert"
        '
        'gcolICCFeld
        '
        Me.gcolICCFeld.Name = "gcolICCFeld"
        Me.gcolICCFeld.HeaderText = "Feld"
        '
        'gcolValues
        '
        Me.gcolValues.Name = "gcolValues"
        Me.gcolValues.HeaderText = "Wert"
        '
        'tsmOrderLicense
        '
        Me.tsmOrderLicense.Name = "tsmOrderLicense"
        Me.tsmOrderLicense.Text = "Order License"
        '
        'tsmCountryStrings
        '
        Me.tsmCountryStrings.Name = "tsmCountryStrings"
        Me.tsmCountryStrings.Text = "Country Strings"
        '
        'tsmRecentList
        '
        Me.tsmRecentList.Name = "tsmRecentList"
        Me.tsmRecentList.Text = "Recent List"
        '
        'tsmDeleteRecentList
        '
        Me.tsmDeleteRecentList.Name = "tsmDeleteRecentList"
        Me.tsmDeleteRecentList.Text = "Delete Recent List"
        '
        'tssRecentList
        '
        Me.tssRecentList.Name = "tssRecentList"
        '
        'tsbGPSImport
        '
        Me.tsbGPSImport.Name = "tsbGPSImport"
        Me.tsbGPSImport.Text = "GPSImport"
        '
        'tsbGPXImport
        '
        Me.tsbGPXImport.Name = "tsbGPXImport"
        Me.tsbGPXImport.Text = "GPXImport"
        '
        'tsbSaveAs
        '
        Me.tsbSaveAs.Name = "tsbSaveAs"
        Me.tsbSaveAs.Text = "Save As"
        '
        'tssPrint
        '
        Me.tssPrint.Name = "tssPrint"
        '
        'tsmPrint
        '
        Me.tsmPrint.Name = "tsmPrint"
        Me.tsmPrint.Text = "Print"
        '
        'tsbPatchExif
        '
        Me.tsbPatchExif.Name = "tsbPatchExif"
        Me.tsbPatchExif.Text = "Patch Exif"
        '
        'tsmFaceDetect
        '
        Me.tsmFaceDetect.Name = "tsmFaceDetect"
        Me.tsmFaceDetect.Text = "Face Detect"
        '
        'ViewFolder
        '
        DirectCast(Me.ViewFolder, System.Windows.Forms.Control).Name = "ViewFolder"
        Me.ViewFolder.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'tsmTest
        '
        Me.tsmTest.Name = "tsmTest"
        Me.tsmTest.Text = "Test"
        '
        'mnuCodeNotes
        '
        Me.mnuCodeNotes.Name = "mnuCodeNotes"
        Me.mnuCodeNotes.Text = "Code Notes"
        '
        'tsbConvert
        '
        Me.tsbConvert.Name = "tsbConvert"
        Me.tsbConvert.Text = "Convert"
        '
        'tsmConvert
        '
        Me.tsmConvert.Name = "tsmConvert"
        Me.tsmConvert.Text = "Convert"
        '
        'tsmConvertTo
        '
        Me.tsmConvertTo.Name = "tsmConvertTo"
        Me.tsmConvertTo.Text = "Convert To"
        '
        'tsmConvertToHierarchical
        '
        Me.tsmConvertToHierarchical.Name = "tsmConvertToHierarchical"
        Me.tsmConvertToHierarchical.Text = "Convert To Hierarchical"
        '
        'tsbPrintEx
        '
        Me.tsbPrintEx.Name = "tsbPrintEx"
        Me.tsbPrintEx.Text = "Print Ex"
        '
        'tsbPrintSimple
        '
        Me.tsbPrintSimple.Name = "tsbPrintSimple"
        Me.tsbPrintSimple.Text = "Print Simple"
        '
        'tsmPrintFavoriteTemplate
        '
        Me.tsmPrintFavoriteTemplate.Name = "tsmPrintFavoriteTemplate"
        Me.tsmPrintFavoriteTemplate.Text = "Print Favorite Template"
        '
        'tsmPrintTemplate
        '
        Me.tsmPrintTemplate.Name = "tsmPrintTemplate"
        Me.tsmPrintTemplate.Text = "Print Template"
        '
        'mnuExpertMode
        '
        Me.mnuExpertMode.Name = "mnuExpertMode"
        Me.mnuExpertMode.Text = "Expert Mode"
        Me.mnuExpertMode.CheckOnClick = True
        '
        'tsmImageInfoDump
        '
        Me.tsmImageInfoDump.Name = "tsmImageInfoDump"
        Me.tsmImageInfoDump.Text = "Image Info Dump"
        '
        'sepImageInfo
        '
        Me.sepImageInfo.Name = "sepImageInfo"
        '
        'tsmHistogram
        '
        Me.tsmHistogram.Name = "tsmHistogram"
        Me.tsmHistogram.Text = "Histogram"
        '
        'tsmWorkImage
        '
        Me.tsmWorkImage.Name = "tsmWorkImage"
        Me.tsmWorkImage.Text = "Work Image"
        '
        'tsbWorkPicture
        '
        Me.tsbWorkPicture.Name = "tsbWorkPicture"
        Me.tsbWorkPicture.Text = "Work Picture"
        '
        ' Zusammensetzen
        '
        Me.Controls.Add(Me.ToolStripContainer)
        Me.ToolStripContainer.TopToolStripPanel.Controls.Add(Me.Menuzeile)
        Me.ToolStripContainer.TopToolStripPanel.Controls.Add(Me.Toolzeile)
        Me.ToolStripContainer.BottomToolStripPanel.Controls.Add(Me.Statuszeile)
        Me.ToolStripContainer.ContentPanel.Controls.Add(Me.SplitMaster)
        Me.Menuzeile.Items.Add(Me.DateiToolStripMenuItem)
        Me.Menuzeile.Items.Add(Me.ViewToolStripMenuItem)
        Me.Menuzeile.Items.Add(Me.ExtrasToolStripMenuItem)
        Me.Menuzeile.Items.Add(Me.HilfeToolStripMenuItem)
        Me.Menuzeile.Items.Add(Me.mnuExpertMode)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.SpeichernToolStripMenuItem)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.SpeichernUnterToolStripMenuItem)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.AutomatischesSpeichernToolStripMenuItem)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.tsmRecentList)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.tsmFileView_File)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.tsmFile_PictureListLoad)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.tsmFile_PictureListSave)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.tsmFile_PictureListWork)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.tssPrint)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.tsmPrint)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.ToolStripEnd)
        Me.DateiToolStripMenuItem.DropDownItems.Add(Me.BeendenToolStripMenuItem)
        Me.tsmRecentList.DropDownItems.Add(Me.tsmDeleteRecentList)
        Me.tsmRecentList.DropDownItems.Add(Me.tssRecentList)
        Me.ViewToolStripMenuItem.DropDownItems.Add(Me.ResetDialogdarstellungToolStripMenuItem)
        Me.ViewToolStripMenuItem.DropDownItems.Add(Me.DialogdarstellungWiederherstellenToolStripMenuItem)
        Me.ViewToolStripMenuItem.DropDownItems.Add(Me.tsmDirView_File)
        Me.ViewToolStripMenuItem.DropDownItems.Add(Me.tsmFileView_View)
        Me.ViewToolStripMenuItem.DropDownItems.Add(Me.tsmViewMenuAppendStart)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.ImportierenToolStripMenuItem1)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.AutotextEinrichtenToolStripMenuItem)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.AutotextDefinitionenToolStripMenuItem)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tssCopyMemoryCard)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmCopyMemoryCard)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tssImageContainer)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsm3DImageCreate)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmMultiPictureWork)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmPictureImport)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmPictureRegister)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmPictureDeRegister)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmCameraProfiles)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.GPSTracksToolStripMenuItem)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmFaceDetect)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmWorkImage)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmImageInfoDump)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.sepImageInfo)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmHistogram)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.tsmTest)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.mnuSeperatorExtraLast)
        Me.ExtrasToolStripMenuItem.DropDownItems.Add(Me.mnuOptions)
        Me.ImportierenToolStripMenuItem1.DropDownItems.Add(Me.ExifDefinitionenToolStripMenuItem)
        Me.ImportierenToolStripMenuItem1.DropDownItems.Add(Me.tsmImportIPTCSubjectCode)
        Me.HilfeToolStripMenuItem.DropDownItems.Add(Me.InhaltToolStripMenuItem)
        Me.HilfeToolStripMenuItem.DropDownItems.Add(Me.mnuSepInfo1)
        Me.HilfeToolStripMenuItem.DropDownItems.Add(Me.LizenzschlüsselEingebenToolStripMenuItem)
        Me.HilfeToolStripMenuItem.DropDownItems.Add(Me.tsmOrderLicense)
        Me.HilfeToolStripMenuItem.DropDownItems.Add(Me.tsmCountryStrings)
        Me.HilfeToolStripMenuItem.DropDownItems.Add(Me.mnuCodeNotes)
        Me.HilfeToolStripMenuItem.DropDownItems.Add(Me.mnuSepInfo2)
        Me.HilfeToolStripMenuItem.DropDownItems.Add(Me.mnuAbout)
        Me.Toolzeile.Items.Add(Me.SpeichernToolStripButton)
        Me.Toolzeile.Items.Add(Me.tsbSaveAs)
        Me.Toolzeile.Items.Add(Me.cmdSaveWithOutAsk)
        Me.Toolzeile.Items.Add(Me.ToolStripShowPicture)
        Me.Toolzeile.Items.Add(Me.tssToolZeile1)
        Me.Toolzeile.Items.Add(Me.cmdExplore)
        Me.Toolzeile.Items.Add(Me.tsbPicList)
        Me.Toolzeile.Items.Add(Me.tsbClearPicList)
        Me.Toolzeile.Items.Add(Me.tsbPicListLoad)
        Me.Toolzeile.Items.Add(Me.tsbPicListSave)
        Me.Toolzeile.Items.Add(Me.tsbPicListWork)
        Me.Toolzeile.Items.Add(Me.tssToolZeile2)
        Me.Toolzeile.Items.Add(Me.tsbPrintEx)
        Me.Toolzeile.Items.Add(Me.tsbConvert)
        Me.Toolzeile.Items.Add(Me.tsbMail)
        Me.Toolzeile.Items.Add(Me.tsbWorkPicture)
        Me.Toolzeile.Items.Add(Me.tssToolZeile3)
        Me.Toolzeile.Items.Add(Me.tsbTimeSet)
        Me.Toolzeile.Items.Add(Me.tsbPOI)
        Me.Toolzeile.Items.Add(Me.tssToolZeile4)
        Me.Toolzeile.Items.Add(Me.tsbOptionen)
        Me.Toolzeile.Items.Add(Me.cmdAbort)
        Me.tsbPrintEx.DropDownItems.Add(Me.tsbPrintSimple)
        Me.tsbPrintEx.DropDownItems.Add(Me.tsmPrintFavoriteTemplate)
        Me.tsbPrintEx.DropDownItems.Add(Me.tsmPrintTemplate)
        Me.tsbConvert.DropDownItems.Add(Me.tsmConvert)
        Me.tsbConvert.DropDownItems.Add(Me.tsmConvertTo)
        Me.tsbConvert.DropDownItems.Add(Me.tsmConvertToHierarchical)
        Me.Statuszeile.Items.Add(Me.staPath)
        Me.Statuszeile.Items.Add(Me.staFile)
        Me.Statuszeile.Items.Add(Me.staExif)
        Me.Statuszeile.Items.Add(Me.staDirty)
        Me.Statuszeile.Items.Add(Me.ToolStripProgress)
        Me.SplitMaster.Panel1.Controls.Add(Me.SplitFile)
        Me.SplitMaster.Panel2.Controls.Add(Me.TabControl)
        Me.SplitFile.Panel1.Controls.Add(Me.ViewFolder)
        Me.SplitFile.Panel2.Controls.Add(Me.TableLayoutFileView)
        Me.TableLayoutFileView.Controls.Add(Me.CaptionFileView)
        Me.TableLayoutFileView.Controls.Add(Me.ViewList)
        Me.CaptionFileView.Items.Add(Me.staFileView)
        Me.CaptionFileView.Items.Add(Me.ToolFileAnsicht)
        Me.ToolFileAnsicht.DropDownItems.Add(Me.MenuListe)
        Me.ToolFileAnsicht.DropDownItems.Add(Me.MenuDetails)
        Me.ToolFileAnsicht.DropDownItems.Add(Me.MenuSmallIcon)
        Me.ViewList.Columns.Add(Me.DetailName)
        Me.ViewList.Columns.Add(Me.DetailExifDateTimeOriginal)
        Me.TabControl.TabPages.Add(Me.TabPageIPTC)
        Me.TabControl.TabPages.Add(Me.TabPageExif)
        Me.TabControl.TabPages.Add(Me.TabPageXMP)
        Me.TabControl.TabPages.Add(Me.TabPageContact)
        Me.TabControl.TabPages.Add(Me.TabPageICC)
        Me.TabControl.TabPages.Add(Me.TabPageInfo)
        Me.TabControl.TabPages.Add(Me.TabPageBatch)
        Me.TabControl.TabPages.Add(Me.TabPageSearch)
        Me.TabControl.TabPages.Add(Me.TabPageFTP)
        Me.TabPageIPTC.Controls.Add(Me.IPTCToolStripContainer)
        Me.IPTCToolStripContainer.TopToolStripPanel.Controls.Add(Me.ToolIPTC)
        Me.IPTCToolStripContainer.ContentPanel.Controls.Add(Me.IPTCMaster)
        Me.ToolIPTC.Items.Add(Me.ToolStripIPTCCharSet)
        Me.ToolIPTC.Items.Add(Me.DurchschreibenToolStripButton)
        Me.ToolIPTC.Items.Add(Me.toolStripSeparatorIPTCDataSet)
        Me.ToolIPTC.Items.Add(Me.IPTCSheetNewToolStripButton)
        Me.ToolIPTC.Items.Add(Me.IPTCSheetCutToolStripButton)
        Me.ToolIPTC.Items.Add(Me.IPTCSheetCopyToolStripButton)
        Me.ToolIPTC.Items.Add(Me.IPTCSheetPasteToolStripButton)
        Me.ToolIPTC.Items.Add(Me.toolStripSeparatorIPTCAutoReplace)
        Me.ToolIPTC.Items.Add(Me.ToolStripReplaceSection)
        Me.ToolIPTC.Items.Add(Me.ToolStripMemorySet)
        Me.ToolIPTC.Items.Add(Me.ToolStripMemoryAdd)
        Me.ToolIPTC.Items.Add(Me.ToolStripMemoryDelete)
        Me.ToolIPTC.Items.Add(Me.ToolStripButtonIPTCDialogReset)
        Me.ToolIPTC.Items.Add(Me.tssWorkAdd)
        Me.ToolIPTC.Items.Add(Me.tsbIPTCBatchAdd)
        Me.ToolIPTC.Items.Add(Me.tsbIPTCSearchAdd)
        Me.IPTCMaster.Panel1.Controls.Add(Me.tlpIPTCLeft)
        Me.IPTCMaster.Panel2.Controls.Add(Me.tlpIPTCRight)
        Me.tlpIPTCLeft.Controls.Add(Me.grpHerkunft)
        Me.tlpIPTCLeft.Controls.Add(Me.grpObject)
        Me.tlpIPTCRight.Controls.Add(Me.grpRights)
        Me.tlpIPTCRight.Controls.Add(Me.grpCategory)
        Me.tlpIPTCRight.Controls.Add(Me.grpSeek)
        Me.tlpIPTCRight.Controls.Add(Me.grpSubjectCode)
        Me.grpHerkunft.Controls.Add(Me.txtCountryPrimaryLocationCode)
        Me.grpHerkunft.Controls.Add(Me.cmbCountryPrimaryLocationName)
        Me.grpHerkunft.Controls.Add(Me.chkCountryPrimaryLocationName)
        Me.grpHerkunft.Controls.Add(Me.labCountryPrimaryLocationName)
        Me.grpHerkunft.Controls.Add(Me.btnProvinceStateDel)
        Me.grpHerkunft.Controls.Add(Me.btnProvinceStateAdd)
        Me.grpHerkunft.Controls.Add(Me.txtcmbProvinceState)
        Me.grpHerkunft.Controls.Add(Me.chkProvinceState)
        Me.grpHerkunft.Controls.Add(Me.labProvinceState)
        Me.grpHerkunft.Controls.Add(Me.btnSubLocationDel)
        Me.grpHerkunft.Controls.Add(Me.btnSubLocationAdd)
        Me.grpHerkunft.Controls.Add(Me.txtcmbSubLocation)
        Me.grpHerkunft.Controls.Add(Me.chkSubLocation)
        Me.grpHerkunft.Controls.Add(Me.labSubLocation)
        Me.grpHerkunft.Controls.Add(Me.btnCityDel)
        Me.grpHerkunft.Controls.Add(Me.btnCityAdd)
        Me.grpHerkunft.Controls.Add(Me.txtcmbCity)
        Me.grpHerkunft.Controls.Add(Me.chkCity)
        Me.grpHerkunft.Controls.Add(Me.labCity)
        Me.grpHerkunft.Controls.Add(Me.btnTimeCreatedExif)
        Me.grpHerkunft.Controls.Add(Me.datTimeCreated)
        Me.grpHerkunft.Controls.Add(Me.chkTimeCreated)
        Me.grpHerkunft.Controls.Add(Me.labTimeCreated)
        Me.grpHerkunft.Controls.Add(Me.btnDateCreatedExif)
        Me.grpHerkunft.Controls.Add(Me.datDateCreated)
        Me.grpHerkunft.Controls.Add(Me.chkDateCreated)
        Me.grpHerkunft.Controls.Add(Me.labDateCreated)
        Me.grpHerkunft.Controls.Add(Me.txtObjectName)
        Me.grpHerkunft.Controls.Add(Me.chkObjectName)
        Me.grpHerkunft.Controls.Add(Me.labObjectName)
        Me.grpHerkunft.Controls.Add(Me.chkgrpSource)
        Me.grpObject.Controls.Add(Me.grdByLineEx)
        Me.grpObject.Controls.Add(Me.chkByLineEx)
        Me.grpObject.Controls.Add(Me.labByLineEx)
        Me.grpObject.Controls.Add(Me.btnSpecialInstructionsDel)
        Me.grpObject.Controls.Add(Me.btnSpecialInstructionsEdit)
        Me.grpObject.Controls.Add(Me.btnSpecialInstructionsAdd)
        Me.grpObject.Controls.Add(Me.cmbSpecialInstructions)
        Me.grpObject.Controls.Add(Me.txtSpecialInstructions)
        Me.grpObject.Controls.Add(Me.chkSpecialInstructions)
        Me.grpObject.Controls.Add(Me.labSpecialInstructions)
        Me.grpObject.Controls.Add(Me.btnCaptionAbstractDel)
        Me.grpObject.Controls.Add(Me.btnCaptionAbstractEdit)
        Me.grpObject.Controls.Add(Me.btnCaptionAbstractSave)
        Me.grpObject.Controls.Add(Me.btnCaptionAbstractExif)
        Me.grpObject.Controls.Add(Me.cmbCaptionAbstractFavorit)
        Me.grpObject.Controls.Add(Me.txtCaptionAbstract)
        Me.grpObject.Controls.Add(Me.chkCaptionAbstract)
        Me.grpObject.Controls.Add(Me.labCaptionAbstract)
        Me.grpObject.Controls.Add(Me.btnHeadLineExif)
        Me.grpObject.Controls.Add(Me.txtHeadline)
        Me.grpObject.Controls.Add(Me.chkHeadline)
        Me.grpObject.Controls.Add(Me.labHeadline)
        Me.grpObject.Controls.Add(Me.chkgrpObject)
        Me.grpRights.Controls.Add(Me.btnOriginalTransmissionReferenceDel)
        Me.grpRights.Controls.Add(Me.btnOriginalTransmissionReferenceAdd)
        Me.grpRights.Controls.Add(Me.txtcmbOriginalTransmissionReference)
        Me.grpRights.Controls.Add(Me.chkOriginalTransmissionReference)
        Me.grpRights.Controls.Add(Me.labOriginalTransmissionReference)
        Me.grpRights.Controls.Add(Me.btnSourceDel)
        Me.grpRights.Controls.Add(Me.btnSourceAdd)
        Me.grpRights.Controls.Add(Me.txtcmbSource)
        Me.grpRights.Controls.Add(Me.chkSource)
        Me.grpRights.Controls.Add(Me.labSource)
        Me.grpRights.Controls.Add(Me.btnCreditsDel)
        Me.grpRights.Controls.Add(Me.btnCreditsAdd)
        Me.grpRights.Controls.Add(Me.btnCreditsCopyChar)
        Me.grpRights.Controls.Add(Me.txtcmbCredit)
        Me.grpRights.Controls.Add(Me.chkCredit)
        Me.grpRights.Controls.Add(Me.labCredit)
        Me.grpRights.Controls.Add(Me.btnCopyrightNoticeDel)
        Me.grpRights.Controls.Add(Me.btnCopyrightNoticeAdd)
        Me.grpRights.Controls.Add(Me.btnCopyrightNoticeC)
        Me.grpRights.Controls.Add(Me.txtcmbCopyrightNotice)
        Me.grpRights.Controls.Add(Me.chkCopyrightNotice)
        Me.grpRights.Controls.Add(Me.labCopyrightNotice)
        Me.grpRights.Controls.Add(Me.btnWriterEditorDel)
        Me.grpRights.Controls.Add(Me.btnWriterEditorAdd)
        Me.grpRights.Controls.Add(Me.btnWriterEditorExif)
        Me.grpRights.Controls.Add(Me.txtcmbWriterEditor)
        Me.grpRights.Controls.Add(Me.chkWriterEditor)
        Me.grpRights.Controls.Add(Me.labWriterEditor)
        Me.grpRights.Controls.Add(Me.chkgrpRights)
        Me.grpCategory.Controls.Add(Me.cmbUrgency)
        Me.grpCategory.Controls.Add(Me.chkUrgency)
        Me.grpCategory.Controls.Add(Me.labUrgency)
        Me.grpCategory.Controls.Add(Me.btnSearchAddSCategories)
        Me.grpCategory.Controls.Add(Me.lstSupplementalCategories)
        Me.grpCategory.Controls.Add(Me.btnSupplementCategoryEnter)
        Me.grpCategory.Controls.Add(Me.btnSupplementCategoryDel)
        Me.grpCategory.Controls.Add(Me.btnSupplementCategoryAdd)
        Me.grpCategory.Controls.Add(Me.txtSupplementalCategories)
        Me.grpCategory.Controls.Add(Me.chkSupplementalCategories)
        Me.grpCategory.Controls.Add(Me.labSupplementalCategories)
        Me.grpCategory.Controls.Add(Me.btnFavoritesCategoryDel)
        Me.grpCategory.Controls.Add(Me.lstFavoritesCategory)
        Me.grpCategory.Controls.Add(Me.labFavoritesCategory)
        Me.grpCategory.Controls.Add(Me.txtcmbCategory)
        Me.grpCategory.Controls.Add(Me.chkCategory)
        Me.grpCategory.Controls.Add(Me.labCategory)
        Me.grpCategory.Controls.Add(Me.chkgrpCategory)
        Me.grpSeek.Controls.Add(Me.uscKeywords)
        Me.grpSeek.Controls.Add(Me.chkKeywords)
        Me.grpSeek.Controls.Add(Me.labKeywords)
        Me.grpSubjectCode.Controls.Add(Me._grpSubjectCodePanel)
        Me.grpSubjectCode.Controls.Add(Me.chkSubjectCode)
        Me._grpSubjectCodePanel.Controls.Add(Me.btnSearchSubjectCode)
        Me._grpSubjectCodePanel.Controls.Add(Me.btnSubjectCodeDel)
        Me._grpSubjectCodePanel.Controls.Add(Me.treeSubjectCode)
        Me._grpSubjectCodePanel.Controls.Add(Me.lstSubjectReference)
        Me.TabPageExif.Controls.Add(Me.ExifToolStripContainer)
        Me.ExifToolStripContainer.TopToolStripPanel.Controls.Add(Me.ToolStripExifView)
        Me.ExifToolStripContainer.ContentPanel.Controls.Add(Me.ExifSplitContainer)
        Me.ToolStripExifView.Items.Add(Me.cmdExifMainView)
        Me.ToolStripExifView.Items.Add(Me.cmdExifTreeView)
        Me.ToolStripExifView.Items.Add(Me.cmdExifDetailView)
        Me.ToolStripExifView.Items.Add(Me.tssExif1)
        Me.ToolStripExifView.Items.Add(Me.ExifTextBaumKopierenToolStripButton)
        Me.ToolStripExifView.Items.Add(Me.ExifTextMainGridKopierenToolStripButton)
        Me.ToolStripExifView.Items.Add(Me.ExifTextDetailGridKopierenToolStripButton)
        Me.ToolStripExifView.Items.Add(Me.tssExif2)
        Me.ToolStripExifView.Items.Add(Me.tsbExifCollapseGrid)
        Me.ToolStripExifView.Items.Add(Me.tsbExifExpandGrid)
        Me.ToolStripExifView.Items.Add(Me.tssExif3)
        Me.ToolStripExifView.Items.Add(Me.btnNewExif)
        Me.ToolStripExifView.Items.Add(Me.btnUTF8)
        Me.ToolStripExifView.Items.Add(Me.tssExif4)
        Me.ToolStripExifView.Items.Add(Me.tsbFocalLength35mmAdd)
        Me.ToolStripExifView.Items.Add(Me.tsbGPSImport)
        Me.ToolStripExifView.Items.Add(Me.tsbGPXImport)
        Me.ToolStripExifView.Items.Add(Me.tsbPatchExif)
        Me.ExifSplitContainer.Panel1.Controls.Add(Me.ExifDetailSplitContainer)
        Me.ExifSplitContainer.Panel2.Controls.Add(Me.ExifTreeSplitContainer)
        Me.ExifDetailSplitContainer.Panel1.Controls.Add(Me.ExifMainGrid)
        Me.ExifDetailSplitContainer.Panel2.Controls.Add(Me.ExifGrid)
        Me.ExifTreeSplitContainer.Panel2.Controls.Add(Me.TreeExif)
        Me.ExifMainGrid.Columns.Add(Me.colDescription)
        Me.ExifMainGrid.Columns.Add(Me.colData)
        Me.ExifGrid.Columns.Add(Me.txtExifName)
        Me.ExifGrid.Columns.Add(Me.txtExifValue)
        Me.ContextMenuExifTree.Items.Add(Me.InfoToolStripMenuItem)
        Me.ContextMenuExifTree.Items.Add(Me.ToolStripMenuItem5)
        Me.ContextMenuExifTree.Items.Add(Me.ExifTagWorkToolStripMenuItem)
        Me.ContextMenuExifTree.Items.Add(Me.ExifTagAddToolStripMenuItem)
        Me.ContextMenuExifTree.Items.Add(Me.ExifTagDeleteToolStripMenuItem)
        Me.ContextMenuExifTree.Items.Add(Me.ZwischenablageToolStripMenuItem)
        Me.ZwischenablageToolStripMenuItem.DropDownItems.Add(Me.TagKopierenToolStripMenuItem)
        Me.ZwischenablageToolStripMenuItem.DropDownItems.Add(Me.TagEinfügenToolStripMenuItem)
        Me.ZwischenablageToolStripMenuItem.DropDownItems.Add(Me.tsmSepExifCopyItems)
        Me.ZwischenablageToolStripMenuItem.DropDownItems.Add(Me.AlleEinfügenToolStripMenuItem)
        Me.ZwischenablageToolStripMenuItem.DropDownItems.Add(Me.AblageLeerenToolStripMenuItem)
        Me.TabPageXMP.Controls.Add(Me.XMPToolStripContainer)
        Me.XMPToolStripContainer.TopToolStripPanel.Controls.Add(Me.ToolStripXMPView)
        Me.XMPToolStripContainer.ContentPanel.Controls.Add(Me.XMPSplitContainerMaster)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPTextView)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPGridView)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPTreeView)
        Me.ToolStripXMPView.Items.Add(Me.tssXMP1)
        Me.ToolStripXMPView.Items.Add(Me.tscXMPStyle)
        Me.ToolStripXMPView.Items.Add(Me.tscXMPOptimize)
        Me.ToolStripXMPView.Items.Add(Me.tssXMP2)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPExport)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPImport)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPImportFragment)
        Me.ToolStripXMPView.Items.Add(Me.tssXMP3)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPCollapse)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPExpand)
        Me.ToolStripXMPView.Items.Add(Me.tssXMP4)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPImportExif)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPImportIPTC)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPImportAddress)
        Me.ToolStripXMPView.Items.Add(Me.tsbXMPDelete)
        Me.XMPSplitContainerMaster.Panel1.Controls.Add(Me.txtXMP)
        Me.XMPSplitContainerMaster.Panel2.Controls.Add(Me.XMPSubSplitContainer)
        Me.XMPSubSplitContainer.Panel1.Controls.Add(Me.GridXMP)
        Me.XMPSubSplitContainer.Panel2.Controls.Add(Me.TreeViewXMP)
        Me.TabPageContact.Controls.Add(Me.ContactToolStripContainer)
        Me.ContactToolStripContainer.TopToolStripPanel.Controls.Add(Me.ToolStripContactView)
        Me.ToolStripContactView.Items.Add(Me.tsbContactAdd)
        Me.ToolStripContactView.Items.Add(Me.tscContactChoice)
        Me.ToolStripContactView.Items.Add(Me.tssContact1)
        Me.ToolStripContactView.Items.Add(Me.tsbContactApply)
        Me.ToolStripContactView.Items.Add(Me.tsbContactDefaultApply)
        Me.ToolStripContactView.Items.Add(Me.tsbContactRemove)
        Me.ToolStripContactView.Items.Add(Me.tsbContactExport)
        Me.ToolStripContactView.Items.Add(Me.tssContact2)
        Me.ToolStripContactView.Items.Add(Me.btnContactStandardWriteThrough)
        Me.ToolStripContactView.Items.Add(Me.btnContactWriteThrough)
        Me.TabPageICC.Controls.Add(Me.tsContainerICC)
        Me.tsContainerICC.TopToolStripPanel.Controls.Add(Me.ToolStripICCProfile)
        Me.tsContainerICC.ContentPanel.Controls.Add(Me.gridICCData)
        Me.ToolStripICCProfile.Items.Add(Me.tsbICCExport)
        Me.ToolStripICCProfile.Items.Add(Me.tsbICCImport)
        Me.ToolStripICCProfile.Items.Add(Me.tsbICCDelete)
        Me.gridICCData.Columns.Add(Me.gcolICCFeld)
        Me.gridICCData.Columns.Add(Me.gcolValues)
        Me.TabPageInfo.Controls.Add(Me.PictureInfo)
        Me.TabPageBatch.Controls.Add(Me.BatchToolStripContainer)
        Me.BatchToolStripContainer.TopToolStripPanel.Controls.Add(Me.ToolStripBatchWork)
        Me.BatchToolStripContainer.ContentPanel.Controls.Add(Me.SplitBatch)
        Me.ToolStripBatchWork.Items.Add(Me.BatchWorkStripButton)
        Me.ToolStripBatchWork.Items.Add(Me.tssBatch1)
        Me.ToolStripBatchWork.Items.Add(Me.ToolStripListBatchSection)
        Me.ToolStripBatchWork.Items.Add(Me.ToolStripAddBatchSection)
        Me.ToolStripBatchWork.Items.Add(Me.ToolStripDeleteBatchSection)
        Me.ToolStripBatchWork.Items.Add(Me.tssBatch2)
        Me.ToolStripBatchWork.Items.Add(Me.tsbSaveBatch)
        Me.ToolStripBatchWork.Items.Add(Me.tsbLoadBatch)
        Me.SplitBatch.Panel1.Controls.Add(Me.TabBatch)
        Me.SplitBatch.Panel2.Controls.Add(Me.TableBatchLayoutPanel)
        Me.TabBatch.TabPages.Add(Me.TabPageBatchTransfer)
        Me.TabBatch.TabPages.Add(Me.TabPageBatchValueSet)
        Me.TabBatch.TabPages.Add(Me.TabPageBatchErsetzen)
        Me.TabBatch.TabPages.Add(Me.TabPageBatchXMP)
        Me.TabBatch.TabPages.Add(Me.TabPageBatchMisc)
        Me.TableBatchLayoutPanel.Controls.Add(Me.lstBatchWork)
        Me.TableBatchLayoutPanel.Controls.Add(Me.cmdBatchDelete)
        Me.TableBatchLayoutPanel.Controls.Add(Me.cmdBatchUp)
        Me.TableBatchLayoutPanel.Controls.Add(Me.cmdBatchDown)
        Me.TabPageBatchTransfer.Controls.Add(Me.TableLayoutBatchTransfer)
        Me.TableLayoutBatchTransfer.Controls.Add(Me.lstBatchIPTC)
        Me.TableLayoutBatchTransfer.Controls.Add(Me.lstBatchExif)
        Me.TableLayoutBatchTransfer.Controls.Add(Me.numIPTCArrayPos)
        Me.TableLayoutBatchTransfer.Controls.Add(Me.numEXIFArrayPos)
        Me.TableLayoutBatchTransfer.Controls.Add(Me.cmbBatchDirection)
        Me.TableLayoutBatchTransfer.Controls.Add(Me.cmdBatchAdd)
        Me.TabPageBatchValueSet.Controls.Add(Me.TableLayoutBatchValueSet)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.labBatchSetSource)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.lstBatchValueSetMetaType)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.labBatchSetVariable)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.lstBatchValueSetVariable)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.labBatchSetValue)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.txtBatchValueSetValue)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.cmdVariable)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.btnBatchValueSetValueCopyright)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.cmdBatchValueSetAdd)
        Me.TableLayoutBatchValueSet.Controls.Add(Me.cmdBatchValueSetEdit)
        Me.TabPageBatchErsetzen.Controls.Add(Me.TableLayoutBatchReplace)
        Me.TableLayoutBatchReplace.Controls.Add(Me.labBatchReplaceSource)
        Me.TableLayoutBatchReplace.Controls.Add(Me.lstBatchReplaceMetaType)
        Me.TableLayoutBatchReplace.Controls.Add(Me.labBatchReplaceVariable)
        Me.TableLayoutBatchReplace.Controls.Add(Me.lstBatchReplaceVariable)
        Me.TableLayoutBatchReplace.Controls.Add(Me.labBatchReplaceSearchValue)
        Me.TableLayoutBatchReplace.Controls.Add(Me.txtBatchReplaceSearchValue)
        Me.TableLayoutBatchReplace.Controls.Add(Me.btnBatchReplaceSearchCopyright)
        Me.TableLayoutBatchReplace.Controls.Add(Me.cmdBatchReplaceSearchValueAdd)
        Me.TableLayoutBatchReplace.Controls.Add(Me.lstBatchReplaceSearchValue)
        Me.TableLayoutBatchReplace.Controls.Add(Me.cmdBatchReplaceSearchValueDel)
        Me.TableLayoutBatchReplace.Controls.Add(Me.labBatchReplaceNewValue)
        Me.TableLayoutBatchReplace.Controls.Add(Me.txtBatchReplaceNewValue)
        Me.TableLayoutBatchReplace.Controls.Add(Me.btnBatchReplaceValueCopyright)
        Me.TableLayoutBatchReplace.Controls.Add(Me.btnReplaceVariable)
        Me.TableLayoutBatchReplace.Controls.Add(Me.cmdBatchReplaceAdd)
        Me.TableLayoutBatchReplace.Controls.Add(Me.cmdBatchReplaceEdit)
        Me.TabPageBatchXMP.Controls.Add(Me.TableLayoutBatchXMPAction)
        Me.TableLayoutBatchXMPAction.Controls.Add(Me.labBatchXMPActionType)
        Me.TableLayoutBatchXMPAction.Controls.Add(Me.lstBatchXMPActionType)
        Me.TableLayoutBatchXMPAction.Controls.Add(Me.labBatchXMPActionVariable)
        Me.TableLayoutBatchXMPAction.Controls.Add(Me.lstBatchXMPActionVariable)
        Me.TableLayoutBatchXMPAction.Controls.Add(Me.cmdBatchXMPActionAdd)
        Me.TableLayoutBatchXMPAction.Controls.Add(Me.cmdBatchXMPActionEdit)
        Me.TabPageBatchMisc.Controls.Add(Me.TableLayoutBatchMisc)
        Me.TableLayoutBatchMisc.Controls.Add(Me.labBatchMiscAction)
        Me.TableLayoutBatchMisc.Controls.Add(Me.lstBatchMiscAction)
        Me.TableLayoutBatchMisc.Controls.Add(Me.labBatchMiscValue)
        Me.TableLayoutBatchMisc.Controls.Add(Me.txtBatchMiscValue)
        Me.TableLayoutBatchMisc.Controls.Add(Me.btnBatchMiscAdd)
        Me.TableLayoutBatchMisc.Controls.Add(Me.btnBatchMiscEdit)
        Me.TabPageSearch.Controls.Add(Me.SearchToolStripContainer)
        Me.SearchToolStripContainer.TopToolStripPanel.Controls.Add(Me.ToolStripSearchWork)
        Me.SearchToolStripContainer.ContentPanel.Controls.Add(Me.SeekMaster)
        Me.ToolStripSearchWork.Items.Add(Me.tsbSearchWorkRun)
        Me.ToolStripSearchWork.Items.Add(Me.tssSearch1)
        Me.ToolStripSearchWork.Items.Add(Me.tscmbSearchSection)
        Me.ToolStripSearchWork.Items.Add(Me.tsbSearchSectionAdd)
        Me.ToolStripSearchWork.Items.Add(Me.tsbSearchSectionDel)
        Me.SeekMaster.Panel2.Controls.Add(Me.grpSearchItems)
        Me.grpSearchItems.Controls.Add(Me.TableLayoutSearchWorks)
        Me.TableLayoutSearchWorks.Controls.Add(Me.lstSearch)
        Me.TableLayoutSearchWorks.Controls.Add(Me.cmdSearchUp)
        Me.TableLayoutSearchWorks.Controls.Add(Me.cmdSearchDown)
        Me.TableLayoutSearchWorks.Controls.Add(Me.cmdSearchDelete)
        ' Die Zellen der Tabellen
        Me.TableBatchLayoutPanel.SetCellPosition(Me.lstBatchWork, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableBatchLayoutPanel.SetRowSpan(Me.lstBatchWork, 4)
        Me.TableBatchLayoutPanel.SetCellPosition(Me.cmdBatchDelete, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.TableBatchLayoutPanel.SetCellPosition(Me.cmdBatchUp, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.TableBatchLayoutPanel.SetCellPosition(Me.cmdBatchDown, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 2))
        Me.TableLayoutSearchWorks.SetCellPosition(Me.lstSearch, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutSearchWorks.SetRowSpan(Me.lstSearch, 4)
        Me.TableLayoutSearchWorks.SetCellPosition(Me.cmdSearchUp, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.TableLayoutSearchWorks.SetCellPosition(Me.cmdSearchDown, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.TableLayoutSearchWorks.SetCellPosition(Me.cmdSearchDelete, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 2))
        Me.Name = "frmWPIPTC"
        Me.Text = "frmWPIPTC"
        Me.ClientSize = New System.Drawing.Size(1200, 760)
        ' Die Registerkarten unter den Namen, mit denen die Ereignisse des TabControl sie vergleichen
        Me.File_Window = Me.TabPageIPTC
        Me.IPTC_Window = Me.TabPageExif
        Me.XMP_Window = Me.TabPageXMP
        Me.VCard_Window = Me.TabPageContact
        Me.ICCProfile_Window = Me.TabPageICC
        Me.Batch_Window = Me.TabPageBatch
        Me.Search_Window = Me.TabPageSearch
        Me.FTP_Window = Me.TabPageFTP
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
