' InitializeComponent des Optionen-Dialogs: legt jedes Steuerelement an, das die Designer-Teile
' deklarieren, und setzt es in seine Registerkarte, Gruppe oder Werkzeugleiste; die Spalten in ihre
' Tabellen. Keine Gestaltung darüber hinaus.
Partial Class dlgOptions

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutSchaltflächen = New TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.TableLayoutMaster = New TableLayoutPanel()
        Me.TabMaster = New AlleTro()
        Me.TabPageMisc = New WPTabPage()
        Me.TabPagePath = New WPTabPage()
        Me.TabPageIPTC = New WPTabPage()
        Me.TabPageXMP = New WPTabPage()
        Me.DataMisc = New WPSectionGrid()
        Me.Description = New DataGridViewTextBoxColumn()
        Me.Data = New DataGridViewTextBoxColumn()
        Me.Button = New DataGridViewButtonColumn()
        Me.TableLayoutPathMaster = New TableLayoutPanel()
        Me.grpFavorites = New GroupBox()
        Me.grpHistory = New GroupBox()
        Me.TableLayoutFavorite = New TableLayoutPanel()
        Me.labFavoritePath = New Label()
        Me.txtFavorite = New TextBox()
        Me.lstFavorite = New ListBox()
        Me.btnFavoriteAdd = New Button()
        Me.btnFavoriteDel = New Button()
        Me.btnFavoriteUp = New Button()
        Me.btnFavoriteDown = New Button()
        Me.TableLayoutHistory = New TableLayoutPanel()
        Me.lstHistory = New ListBox()
        Me.btnHistoryDel = New Button()
        Me.btnHistoryUp = New Button()
        Me.btnHistoryDn = New Button()
        Me.btnPathDialog = New Button()
        Me.TableLayoutIPTCMaster = New TableLayoutPanel()
        Me.grpIPTCVariablen = New GroupBox()
        Me.tlpIPTCVariable = New TableLayoutPanel()
        Me.labVariableDialog = New Label()
        Me.cmdIPTCReplaceDialog = New Button()
        Me.dgvIPTCReplace = New DataGridView()
        Me.grpCodeSet = New GroupBox()
        Me.dgvCodeSet = New DataGridView()
        Me.tlpCodeSet = New TableLayoutPanel()
        Me.cmdDelCodeSet = New Button()
        Me.cmdRestoreDefaultCodeSetValues = New Button()
        Me.btnFavoriteAddFromHistory = New Button()
        Me.HelpProvider = New HelpProvider()
        Me.ToolTip = New ToolTip(Me.components)
        Me.TabPagePrograms = New WPTabPage()
        Me.grpPrograms = New GroupBox()
        Me.tlpPrograms = New TableLayoutPanel()
        Me.dgvPrograms = New DataGridView()
        Me.btnDelProgram = New Button()
        Me.ofdPrograms = New OpenFileDialog()
        Me.tlpXMPMaster = New TableLayoutPanel()
        Me.grpXMPProperties = New GroupBox()
        Me.TableLayoutPanel1 = New TableLayoutPanel()
        Me.chkXMPExifImport = New CheckBox()
        Me.chkXMPIPTCImport = New CheckBox()
        Me.grpXMPTiff = New GroupBox()
        Me.TableLayoutPanel2 = New TableLayoutPanel()
        Me.btnXMPUsedExifTagsDel = New Button()
        Me.lstXMPUsedExifTags = New ListBox()
        Me.btnXMPUsedExifTagsAdd = New Button()
        Me.grpXMPGPS = New GroupBox()
        Me.TableLayoutPanel3 = New TableLayoutPanel()
        Me.btnXMPUsedGPSTagsDel = New Button()
        Me.lstXMPUsedGPSTags = New ListBox()
        Me.btnXMPUsedGPSTagsAdd = New Button()
        Me.grpXMPIPTC = New GroupBox()
        Me.TableLayoutPanel4 = New TableLayoutPanel()
        Me.btnXMPUsedIPTCTagsDel = New Button()
        Me.lstXMPUsedIPTCTags = New ListBox()
        Me.btnXMPUsedIPTCTagsAdd = New Button()
        Me.chkXMPAddressImport = New CheckBox()
        Me.TabPageXMPAddress = New WPTabPage()
        Me.tlpAddressMaster = New TableLayoutPanel()
        Me.tsAddress = New ToolStrip()
        Me.tsbVCardAdd = New ToolStripButton()
        Me.tsbVCardRemove = New ToolStripButton()
        Me.VCardControl = New VCardControl()
        Me.tscVCard = New ToolStripWPComboBox()
        Me.tssVCard1 = New ToolStripSeparator()
        Me.tsbVCardImport = New ToolStripButton()
        Me.tsbVCardExport = New ToolStripButton()
        Me.tsbVCardSort = New ToolStripButton()
        Me.tssVCard2 = New ToolStripSeparator()
        Me.tslDefault = New ToolStripLabel()
        Me.tsbMakeStandard = New ToolStripButton()
        Me.grpPropertyPlaces = New GroupBox()
        Me.tlpPropertyPath = New TableLayoutPanel()
        Me.btnINIWPMetaPath = New Button()
        Me.labINIWPMetaPath = New Label()
        Me.txtINIWPMetaPath = New TextBox()
        Me.txtINIWPMetaResultPath = New TextBox()
        Me.labINIReplacePath = New Label()
        Me.txtINIReplacePath = New TextBox()
        Me.btnINIReplacePath = New Button()
        Me.txtINIReplaceResultPath = New TextBox()
        Me.labINIBatchPath = New Label()
        Me.txtINIBatchPath = New TextBox()
        Me.btnINIBatchPath = New Button()
        Me.txtINIBatchResultPath = New TextBox()
        Me.labINISearchPath = New Label()
        Me.txtINISearchPath = New TextBox()
        Me.btnINISearchPath = New Button()
        Me.txtINISearchResultPath = New TextBox()
        Me.txtINIRenameResultPath = New TextBox()
        Me.labINIRenamePath = New Label()
        Me.txtINIRenamePath = New TextBox()
        Me.btnINIRenamePath = New Button()
        Me.labVCardPath = New Label()
        Me.txtVCardPath = New TextBox()
        Me.btnVCardPath = New Button()
        Me.txtVCardResultPath = New TextBox()
        Me.CodeSetName = New DataGridViewTextBoxColumn()
        Me.CodeSetShortName = New DataGridViewTextBoxColumn()
        Me.CodeSetCodePage = New DataGridViewTextBoxColumn()
        Me.CodeSetEscape = New DataGridViewTextBoxColumn()
        Me.btnProgramUp = New Button()
        Me.btnProgramDn = New Button()
        Me.IPTCDescription = New DataGridViewTextBoxColumn()
        Me.IPTCValues = New DataGridViewTextBoxColumn()
        Me.IPTCDefault = New DataGridViewButtonColumn()
        Me.colProgName = New DataGridViewTextBoxColumn()
        Me.colDescription = New DataGridViewTextBoxColumn()
        Me.colPath = New DataGridViewTextBoxColumn()
        Me.colPathButton = New DataGridViewButtonColumn()
        Me.colParam = New DataGridViewTextBoxColumn()
        Me.colClipboard = New DataGridViewTextBoxColumn()
        Me.colFileDelimiter = New DataGridViewComboBoxColumn()
        Me.colSaveMetaData = New DataGridViewCheckBoxColumn()
        Me.colWait = New DataGridViewCheckBoxColumn()
        Me.grpNet = New GroupBox()
        Me.tlpLayoutNetwork = New TableLayoutPanel()
        Me.labGroup = New Label()
        Me.txtServerDel = New Button()
        Me.txtDomain = New WPTextBox()
        Me.labServer = New Label()
        Me.btnServerAdd = New Button()
        Me.txtServer = New WPTextBox()
        Me.treeServer = New TreeView()
        Me.SuspendLayout()
        '
        'TableLayoutSchaltflächen
        '
        Me.TableLayoutSchaltflächen.Name = "TableLayoutSchaltflächen"
        '
        'OK_Button
        '
        DirectCast(Me.OK_Button, System.Windows.Forms.Control).Name = "OK_Button"
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        DirectCast(Me.Cancel_Button, System.Windows.Forms.Control).Name = "Cancel_Button"
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'TableLayoutMaster
        '
        Me.TableLayoutMaster.Name = "TableLayoutMaster"
        Me.TableLayoutMaster.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TabMaster
        '
        DirectCast(Me.TabMaster, System.Windows.Forms.Control).Name = "TabMaster"
        Me.TabMaster.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TabPageMisc
        '
        DirectCast(Me.TabPageMisc, System.Windows.Forms.Control).Name = "TabPageMisc"
        Me.TabPageMisc.Text = "Allgemein"
        '
        'TabPagePath
        '
        DirectCast(Me.TabPagePath, System.Windows.Forms.Control).Name = "TabPagePath"
        Me.TabPagePath.Text = "Pfade"
        '
        'TabPageIPTC
        '
        DirectCast(Me.TabPageIPTC, System.Windows.Forms.Control).Name = "TabPageIPTC"
        Me.TabPageIPTC.Text = "IPTC"
        '
        'TabPageXMP
        '
        DirectCast(Me.TabPageXMP, System.Windows.Forms.Control).Name = "TabPageXMP"
        Me.TabPageXMP.Text = "XMP"
        '
        'DataMisc
        '
        DirectCast(Me.DataMisc, System.Windows.Forms.Control).Name = "DataMisc"
        Me.DataMisc.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'Description
        '
        Me.Description.Name = "Description"
        Me.Description.HeaderText = "Description"
        '
        'Data
        '
        Me.Data.Name = "Data"
        Me.Data.HeaderText = "Data"
        '
        'Button
        '
        Me.Button.Name = "Button"
        Me.Button.HeaderText = "Button"
        '
        'TableLayoutPathMaster
        '
        Me.TableLayoutPathMaster.Name = "TableLayoutPathMaster"
        Me.TableLayoutPathMaster.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'grpFavorites
        '
        Me.grpFavorites.Name = "grpFavorites"
        Me.grpFavorites.Text = "Favorites"
        '
        'grpHistory
        '
        Me.grpHistory.Name = "grpHistory"
        Me.grpHistory.Text = "History"
        '
        'TableLayoutFavorite
        '
        Me.TableLayoutFavorite.Name = "TableLayoutFavorite"
        Me.TableLayoutFavorite.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'labFavoritePath
        '
        Me.labFavoritePath.Name = "labFavoritePath"
        Me.labFavoritePath.Text = "Favorite Path"
        '
        'txtFavorite
        '
        Me.txtFavorite.Name = "txtFavorite"
        '
        'lstFavorite
        '
        Me.lstFavorite.Name = "lstFavorite"
        '
        'btnFavoriteAdd
        '
        Me.btnFavoriteAdd.Name = "btnFavoriteAdd"
        Me.btnFavoriteAdd.Text = "Favorite Add"
        '
        'btnFavoriteDel
        '
        Me.btnFavoriteDel.Name = "btnFavoriteDel"
        Me.btnFavoriteDel.Text = "Favorite Del"
        '
        'btnFavoriteUp
        '
        Me.btnFavoriteUp.Name = "btnFavoriteUp"
        Me.btnFavoriteUp.Text = "Favorite Up"
        '
        'btnFavoriteDown
        '
        Me.btnFavoriteDown.Name = "btnFavoriteDown"
        Me.btnFavoriteDown.Text = "Favorite Down"
        '
        'TableLayoutHistory
        '
        Me.TableLayoutHistory.Name = "TableLayoutHistory"
        Me.TableLayoutHistory.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'lstHistory
        '
        Me.lstHistory.Name = "lstHistory"
        '
        'btnHistoryDel
        '
        Me.btnHistoryDel.Name = "btnHistoryDel"
        Me.btnHistoryDel.Text = "History Del"
        '
        'btnHistoryUp
        '
        Me.btnHistoryUp.Name = "btnHistoryUp"
        Me.btnHistoryUp.Text = "History Up"
        '
        'btnHistoryDn
        '
        Me.btnHistoryDn.Name = "btnHistoryDn"
        Me.btnHistoryDn.Text = "History Dn"
        '
        'btnPathDialog
        '
        Me.btnPathDialog.Name = "btnPathDialog"
        Me.btnPathDialog.Text = "Path Dialog"
        '
        'TableLayoutIPTCMaster
        '
        Me.TableLayoutIPTCMaster.Name = "TableLayoutIPTCMaster"
        Me.TableLayoutIPTCMaster.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'grpIPTCVariablen
        '
        Me.grpIPTCVariablen.Name = "grpIPTCVariablen"
        Me.grpIPTCVariablen.Text = "IPTCVariablen"
        '
        'tlpIPTCVariable
        '
        Me.tlpIPTCVariable.Name = "tlpIPTCVariable"
        Me.tlpIPTCVariable.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'labVariableDialog
        '
        Me.labVariableDialog.Name = "labVariableDialog"
        Me.labVariableDialog.Text = "Variable Dialog"
        '
        'cmdIPTCReplaceDialog
        '
        Me.cmdIPTCReplaceDialog.Name = "cmdIPTCReplaceDialog"
        Me.cmdIPTCReplaceDialog.Text = "IPTCReplace Dialog"
        '
        'dgvIPTCReplace
        '
        Me.dgvIPTCReplace.Name = "dgvIPTCReplace"
        '
        'grpCodeSet
        '
        Me.grpCodeSet.Name = "grpCodeSet"
        Me.grpCodeSet.Text = "Code Set"
        '
        'dgvCodeSet
        '
        Me.dgvCodeSet.Name = "dgvCodeSet"
        '
        'tlpCodeSet
        '
        Me.tlpCodeSet.Name = "tlpCodeSet"
        Me.tlpCodeSet.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'cmdDelCodeSet
        '
        Me.cmdDelCodeSet.Name = "cmdDelCodeSet"
        Me.cmdDelCodeSet.Text = "Del Code Set"
        '
        'cmdRestoreDefaultCodeSetValues
        '
        Me.cmdRestoreDefaultCodeSetValues.Name = "cmdRestoreDefaultCodeSetValues"
        Me.cmdRestoreDefaultCodeSetValues.Text = "Restore Default Code Set Values"
        '
        'btnFavoriteAddFromHistory
        '
        Me.btnFavoriteAddFromHistory.Name = "btnFavoriteAddFromHistory"
        Me.btnFavoriteAddFromHistory.Text = "Favorite Add From History"
        '
        'HelpProvider
        '
        '
        'ToolTip
        '
        '
        'TabPagePrograms
        '
        DirectCast(Me.TabPagePrograms, System.Windows.Forms.Control).Name = "TabPagePrograms"
        Me.TabPagePrograms.Text = "Programme"
        '
        'grpPrograms
        '
        Me.grpPrograms.Name = "grpPrograms"
        Me.grpPrograms.Text = "Programs"
        Me.grpPrograms.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'tlpPrograms
        '
        Me.tlpPrograms.Name = "tlpPrograms"
        Me.tlpPrograms.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'dgvPrograms
        '
        Me.dgvPrograms.Name = "dgvPrograms"
        '
        'btnDelProgram
        '
        Me.btnDelProgram.Name = "btnDelProgram"
        Me.btnDelProgram.Text = "Del Program"
        '
        'ofdPrograms
        '
        '
        'tlpXMPMaster
        '
        Me.tlpXMPMaster.Name = "tlpXMPMaster"
        Me.tlpXMPMaster.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'grpXMPProperties
        '
        Me.grpXMPProperties.Name = "grpXMPProperties"
        Me.grpXMPProperties.Text = "XMPProperties"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'chkXMPExifImport
        '
        Me.chkXMPExifImport.Name = "chkXMPExifImport"
        Me.chkXMPExifImport.Text = "XMPExif Import"
        '
        'chkXMPIPTCImport
        '
        Me.chkXMPIPTCImport.Name = "chkXMPIPTCImport"
        Me.chkXMPIPTCImport.Text = "XMPIPTCImport"
        '
        'grpXMPTiff
        '
        Me.grpXMPTiff.Name = "grpXMPTiff"
        Me.grpXMPTiff.Text = "XMPTiff"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnXMPUsedExifTagsDel
        '
        Me.btnXMPUsedExifTagsDel.Name = "btnXMPUsedExifTagsDel"
        Me.btnXMPUsedExifTagsDel.Text = "XMPUsed Exif Tags Del"
        '
        'lstXMPUsedExifTags
        '
        Me.lstXMPUsedExifTags.Name = "lstXMPUsedExifTags"
        '
        'btnXMPUsedExifTagsAdd
        '
        Me.btnXMPUsedExifTagsAdd.Name = "btnXMPUsedExifTagsAdd"
        Me.btnXMPUsedExifTagsAdd.Text = "XMPUsed Exif Tags Add"
        '
        'grpXMPGPS
        '
        Me.grpXMPGPS.Name = "grpXMPGPS"
        Me.grpXMPGPS.Text = "XMPGPS"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnXMPUsedGPSTagsDel
        '
        Me.btnXMPUsedGPSTagsDel.Name = "btnXMPUsedGPSTagsDel"
        Me.btnXMPUsedGPSTagsDel.Text = "XMPUsed GPSTags Del"
        '
        'lstXMPUsedGPSTags
        '
        Me.lstXMPUsedGPSTags.Name = "lstXMPUsedGPSTags"
        '
        'btnXMPUsedGPSTagsAdd
        '
        Me.btnXMPUsedGPSTagsAdd.Name = "btnXMPUsedGPSTagsAdd"
        Me.btnXMPUsedGPSTagsAdd.Text = "XMPUsed GPSTags Add"
        '
        'grpXMPIPTC
        '
        Me.grpXMPIPTC.Name = "grpXMPIPTC"
        Me.grpXMPIPTC.Text = "XMPIPTC"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnXMPUsedIPTCTagsDel
        '
        Me.btnXMPUsedIPTCTagsDel.Name = "btnXMPUsedIPTCTagsDel"
        Me.btnXMPUsedIPTCTagsDel.Text = "XMPUsed IPTCTags Del"
        '
        'lstXMPUsedIPTCTags
        '
        Me.lstXMPUsedIPTCTags.Name = "lstXMPUsedIPTCTags"
        '
        'btnXMPUsedIPTCTagsAdd
        '
        Me.btnXMPUsedIPTCTagsAdd.Name = "btnXMPUsedIPTCTagsAdd"
        Me.btnXMPUsedIPTCTagsAdd.Text = "XMPUsed IPTCTags Add"
        '
        'chkXMPAddressImport
        '
        Me.chkXMPAddressImport.Name = "chkXMPAddressImport"
        Me.chkXMPAddressImport.Text = "XMPAddress Import"
        '
        'TabPageXMPAddress
        '
        DirectCast(Me.TabPageXMPAddress, System.Windows.Forms.Control).Name = "TabPageXMPAddress"
        Me.TabPageXMPAddress.Text = "Adressen"
        '
        'tlpAddressMaster
        '
        Me.tlpAddressMaster.Name = "tlpAddressMaster"
        Me.tlpAddressMaster.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'tsAddress
        '
        Me.tsAddress.Name = "tsAddress"
        '
        'tsbVCardAdd
        '
        Me.tsbVCardAdd.Name = "tsbVCardAdd"
        Me.tsbVCardAdd.Text = "VCard Add"
        '
        'tsbVCardRemove
        '
        Me.tsbVCardRemove.Name = "tsbVCardRemove"
        Me.tsbVCardRemove.Text = "VCard Remove"
        '
        'VCardControl
        '
        DirectCast(Me.VCardControl, System.Windows.Forms.Control).Name = "VCardControl"
        '
        'tscVCard
        '
        Me.tscVCard.Name = "tscVCard"
        '
        'tssVCard1
        '
        Me.tssVCard1.Name = "tssVCard1"
        '
        'tsbVCardImport
        '
        Me.tsbVCardImport.Name = "tsbVCardImport"
        Me.tsbVCardImport.Text = "VCard Import"
        '
        'tsbVCardExport
        '
        Me.tsbVCardExport.Name = "tsbVCardExport"
        Me.tsbVCardExport.Text = "VCard Export"
        '
        'tsbVCardSort
        '
        Me.tsbVCardSort.Name = "tsbVCardSort"
        Me.tsbVCardSort.Text = "VCard Sort"
        '
        'tssVCard2
        '
        Me.tssVCard2.Name = "tssVCard2"
        '
        'tslDefault
        '
        Me.tslDefault.Name = "tslDefault"
        Me.tslDefault.Text = ""
        '
        'tsbMakeStandard
        '
        Me.tsbMakeStandard.Name = "tsbMakeStandard"
        Me.tsbMakeStandard.Text = "Make Standard"
        '
        'grpPropertyPlaces
        '
        Me.grpPropertyPlaces.Name = "grpPropertyPlaces"
        Me.grpPropertyPlaces.Text = "Property Places"
        '
        'tlpPropertyPath
        '
        Me.tlpPropertyPath.Name = "tlpPropertyPath"
        Me.tlpPropertyPath.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnINIWPMetaPath
        '
        Me.btnINIWPMetaPath.Name = "btnINIWPMetaPath"
        Me.btnINIWPMetaPath.Text = "INIWPMeta Path"
        '
        'labINIWPMetaPath
        '
        Me.labINIWPMetaPath.Name = "labINIWPMetaPath"
        Me.labINIWPMetaPath.Text = "INIWPMeta Path"
        '
        'txtINIWPMetaPath
        '
        Me.txtINIWPMetaPath.Name = "txtINIWPMetaPath"
        '
        'txtINIWPMetaResultPath
        '
        Me.txtINIWPMetaResultPath.Name = "txtINIWPMetaResultPath"
        '
        'labINIReplacePath
        '
        Me.labINIReplacePath.Name = "labINIReplacePath"
        Me.labINIReplacePath.Text = "INIReplace Path"
        '
        'txtINIReplacePath
        '
        Me.txtINIReplacePath.Name = "txtINIReplacePath"
        '
        'btnINIReplacePath
        '
        Me.btnINIReplacePath.Name = "btnINIReplacePath"
        Me.btnINIReplacePath.Text = "INIReplace Path"
        '
        'txtINIReplaceResultPath
        '
        Me.txtINIReplaceResultPath.Name = "txtINIReplaceResultPath"
        '
        'labINIBatchPath
        '
        Me.labINIBatchPath.Name = "labINIBatchPath"
        Me.labINIBatchPath.Text = "INIBatch Path"
        '
        'txtINIBatchPath
        '
        Me.txtINIBatchPath.Name = "txtINIBatchPath"
        '
        'btnINIBatchPath
        '
        Me.btnINIBatchPath.Name = "btnINIBatchPath"
        Me.btnINIBatchPath.Text = "INIBatch Path"
        '
        'txtINIBatchResultPath
        '
        Me.txtINIBatchResultPath.Name = "txtINIBatchResultPath"
        '
        'labINISearchPath
        '
        Me.labINISearchPath.Name = "labINISearchPath"
        Me.labINISearchPath.Text = "INISearch Path"
        '
        'txtINISearchPath
        '
        Me.txtINISearchPath.Name = "txtINISearchPath"
        '
        'btnINISearchPath
        '
        Me.btnINISearchPath.Name = "btnINISearchPath"
        Me.btnINISearchPath.Text = "INISearch Path"
        '
        'txtINISearchResultPath
        '
        Me.txtINISearchResultPath.Name = "txtINISearchResultPath"
        '
        'txtINIRenameResultPath
        '
        Me.txtINIRenameResultPath.Name = "txtINIRenameResultPath"
        '
        'labINIRenamePath
        '
        Me.labINIRenamePath.Name = "labINIRenamePath"
        Me.labINIRenamePath.Text = "INIRename Path"
        '
        'txtINIRenamePath
        '
        Me.txtINIRenamePath.Name = "txtINIRenamePath"
        '
        'btnINIRenamePath
        '
        Me.btnINIRenamePath.Name = "btnINIRenamePath"
        Me.btnINIRenamePath.Text = "INIRename Path"
        '
        'labVCardPath
        '
        Me.labVCardPath.Name = "labVCardPath"
        Me.labVCardPath.Text = "VCard Path"
        '
        'txtVCardPath
        '
        Me.txtVCardPath.Name = "txtVCardPath"
        '
        'btnVCardPath
        '
        Me.btnVCardPath.Name = "btnVCardPath"
        Me.btnVCardPath.Text = "VCard Path"
        '
        'txtVCardResultPath
        '
        Me.txtVCardResultPath.Name = "txtVCardResultPath"
        '
        'CodeSetName
        '
        Me.CodeSetName.Name = "CodeSetName"
        Me.CodeSetName.HeaderText = "Code Set Name"
        '
        'CodeSetShortName
        '
        Me.CodeSetShortName.Name = "CodeSetShortName"
        Me.CodeSetShortName.HeaderText = "Code Set Short Name"
        '
        'CodeSetCodePage
        '
        Me.CodeSetCodePage.Name = "CodeSetCodePage"
        Me.CodeSetCodePage.HeaderText = "Code Set Code Page"
        '
        'CodeSetEscape
        '
        Me.CodeSetEscape.Name = "CodeSetEscape"
        Me.CodeSetEscape.HeaderText = "Code Set Escape"
        '
        'btnProgramUp
        '
        Me.btnProgramUp.Name = "btnProgramUp"
        Me.btnProgramUp.Text = "Program Up"
        '
        'btnProgramDn
        '
        Me.btnProgramDn.Name = "btnProgramDn"
        Me.btnProgramDn.Text = "Program Dn"
        '
        'IPTCDescription
        '
        Me.IPTCDescription.Name = "IPTCDescription"
        Me.IPTCDescription.HeaderText = "IPTCDescription"
        '
        'IPTCValues
        '
        Me.IPTCValues.Name = "IPTCValues"
        Me.IPTCValues.HeaderText = "IPTCValues"
        '
        'IPTCDefault
        '
        Me.IPTCDefault.Name = "IPTCDefault"
        Me.IPTCDefault.HeaderText = "IPTCDefault"
        '
        'colProgName
        '
        Me.colProgName.Name = "colProgName"
        Me.colProgName.HeaderText = "Prog Name"
        '
        'colDescription
        '
        Me.colDescription.Name = "colDescription"
        Me.colDescription.HeaderText = "Description"
        '
        'colPath
        '
        Me.colPath.Name = "colPath"
        Me.colPath.HeaderText = "Path"
        '
        'colPathButton
        '
        Me.colPathButton.Name = "colPathButton"
        Me.colPathButton.HeaderText = "Path Button"
        '
        'colParam
        '
        Me.colParam.Name = "colParam"
        Me.colParam.HeaderText = "Param"
        '
        'colClipboard
        '
        Me.colClipboard.Name = "colClipboard"
        Me.colClipboard.HeaderText = "Clipboard"
        '
        'colFileDelimiter
        '
        Me.colFileDelimiter.Name = "colFileDelimiter"
        Me.colFileDelimiter.HeaderText = "File Delimiter"
        '
        'colSaveMetaData
        '
        Me.colSaveMetaData.Name = "colSaveMetaData"
        Me.colSaveMetaData.HeaderText = "Save Meta Data"
        '
        'colWait
        '
        Me.colWait.Name = "colWait"
        Me.colWait.HeaderText = "Wait"
        '
        'grpNet
        '
        Me.grpNet.Name = "grpNet"
        Me.grpNet.Text = "Net"
        '
        'tlpLayoutNetwork
        '
        Me.tlpLayoutNetwork.Name = "tlpLayoutNetwork"
        Me.tlpLayoutNetwork.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'labGroup
        '
        Me.labGroup.Name = "labGroup"
        Me.labGroup.Text = "Group"
        '
        'txtServerDel
        '
        Me.txtServerDel.Name = "txtServerDel"
        Me.txtServerDel.Text = "Server Del"
        '
        'txtDomain
        '
        DirectCast(Me.txtDomain, System.Windows.Forms.Control).Name = "txtDomain"
        '
        'labServer
        '
        Me.labServer.Name = "labServer"
        Me.labServer.Text = "Server"
        '
        'btnServerAdd
        '
        Me.btnServerAdd.Name = "btnServerAdd"
        Me.btnServerAdd.Text = "Server Add"
        '
        'txtServer
        '
        DirectCast(Me.txtServer, System.Windows.Forms.Control).Name = "txtServer"
        '
        'treeServer
        '
        Me.treeServer.Name = "treeServer"
        '
        ' Zusammensetzen
        '
        Me.Controls.Add(Me.TableLayoutMaster)
        Me.TableLayoutMaster.Controls.Add(Me.TabMaster)
        Me.TableLayoutMaster.Controls.Add(Me.TableLayoutSchaltflächen)
        Me.TableLayoutSchaltflächen.Controls.Add(Me.OK_Button)
        Me.TableLayoutSchaltflächen.Controls.Add(Me.Cancel_Button)
        Me.TabMaster.TabPages.Add(Me.TabPageMisc)
        Me.TabMaster.TabPages.Add(Me.TabPagePath)
        Me.TabMaster.TabPages.Add(Me.TabPageIPTC)
        Me.TabMaster.TabPages.Add(Me.TabPageXMP)
        Me.TabMaster.TabPages.Add(Me.TabPageXMPAddress)
        Me.TabMaster.TabPages.Add(Me.TabPagePrograms)
        Me.TabPageMisc.Controls.Add(Me.DataMisc)
        Me.DataMisc.Columns.Add(Me.Description)
        Me.DataMisc.Columns.Add(Me.Data)
        Me.DataMisc.Columns.Add(Me.Button)
        Me.TabPagePath.Controls.Add(Me.TableLayoutPathMaster)
        Me.TableLayoutPathMaster.Controls.Add(Me.grpFavorites)
        Me.TableLayoutPathMaster.Controls.Add(Me.grpHistory)
        Me.TableLayoutPathMaster.Controls.Add(Me.grpPropertyPlaces)
        Me.TableLayoutPathMaster.Controls.Add(Me.grpNet)
        Me.grpFavorites.Controls.Add(Me.TableLayoutFavorite)
        Me.TableLayoutFavorite.Controls.Add(Me.labFavoritePath)
        Me.TableLayoutFavorite.Controls.Add(Me.txtFavorite)
        Me.TableLayoutFavorite.Controls.Add(Me.btnPathDialog)
        Me.TableLayoutFavorite.Controls.Add(Me.btnFavoriteAdd)
        Me.TableLayoutFavorite.Controls.Add(Me.lstFavorite)
        Me.TableLayoutFavorite.Controls.Add(Me.btnFavoriteDel)
        Me.TableLayoutFavorite.Controls.Add(Me.btnFavoriteUp)
        Me.TableLayoutFavorite.Controls.Add(Me.btnFavoriteDown)
        Me.grpHistory.Controls.Add(Me.TableLayoutHistory)
        Me.TableLayoutHistory.Controls.Add(Me.lstHistory)
        Me.TableLayoutHistory.Controls.Add(Me.btnFavoriteAddFromHistory)
        Me.TableLayoutHistory.Controls.Add(Me.btnHistoryDel)
        Me.TableLayoutHistory.Controls.Add(Me.btnHistoryUp)
        Me.TableLayoutHistory.Controls.Add(Me.btnHistoryDn)
        Me.grpPropertyPlaces.Controls.Add(Me.tlpPropertyPath)
        Me.tlpPropertyPath.Controls.Add(Me.labINIWPMetaPath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINIWPMetaPath)
        Me.tlpPropertyPath.Controls.Add(Me.btnINIWPMetaPath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINIWPMetaResultPath)
        Me.tlpPropertyPath.Controls.Add(Me.labINIReplacePath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINIReplacePath)
        Me.tlpPropertyPath.Controls.Add(Me.btnINIReplacePath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINIReplaceResultPath)
        Me.tlpPropertyPath.Controls.Add(Me.labINIBatchPath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINIBatchPath)
        Me.tlpPropertyPath.Controls.Add(Me.btnINIBatchPath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINIBatchResultPath)
        Me.tlpPropertyPath.Controls.Add(Me.labINISearchPath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINISearchPath)
        Me.tlpPropertyPath.Controls.Add(Me.btnINISearchPath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINISearchResultPath)
        Me.tlpPropertyPath.Controls.Add(Me.labINIRenamePath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINIRenamePath)
        Me.tlpPropertyPath.Controls.Add(Me.btnINIRenamePath)
        Me.tlpPropertyPath.Controls.Add(Me.txtINIRenameResultPath)
        Me.tlpPropertyPath.Controls.Add(Me.labVCardPath)
        Me.tlpPropertyPath.Controls.Add(Me.txtVCardPath)
        Me.tlpPropertyPath.Controls.Add(Me.btnVCardPath)
        Me.tlpPropertyPath.Controls.Add(Me.txtVCardResultPath)
        Me.grpNet.Controls.Add(Me.tlpLayoutNetwork)
        Me.tlpLayoutNetwork.Controls.Add(Me.labGroup)
        Me.tlpLayoutNetwork.Controls.Add(Me.txtDomain)
        Me.tlpLayoutNetwork.Controls.Add(Me.labServer)
        Me.tlpLayoutNetwork.Controls.Add(Me.txtServer)
        Me.tlpLayoutNetwork.Controls.Add(Me.btnServerAdd)
        Me.tlpLayoutNetwork.Controls.Add(Me.txtServerDel)
        Me.tlpLayoutNetwork.Controls.Add(Me.treeServer)
        Me.TabPageIPTC.Controls.Add(Me.TableLayoutIPTCMaster)
        Me.TableLayoutIPTCMaster.Controls.Add(Me.grpIPTCVariablen)
        Me.TableLayoutIPTCMaster.Controls.Add(Me.grpCodeSet)
        Me.grpIPTCVariablen.Controls.Add(Me.tlpIPTCVariable)
        Me.tlpIPTCVariable.Controls.Add(Me.labVariableDialog)
        Me.tlpIPTCVariable.Controls.Add(Me.cmdIPTCReplaceDialog)
        Me.tlpIPTCVariable.Controls.Add(Me.dgvIPTCReplace)
        Me.dgvIPTCReplace.Columns.Add(Me.IPTCDescription)
        Me.dgvIPTCReplace.Columns.Add(Me.IPTCValues)
        Me.dgvIPTCReplace.Columns.Add(Me.IPTCDefault)
        Me.grpCodeSet.Controls.Add(Me.tlpCodeSet)
        Me.tlpCodeSet.Controls.Add(Me.dgvCodeSet)
        Me.tlpCodeSet.Controls.Add(Me.cmdDelCodeSet)
        Me.tlpCodeSet.Controls.Add(Me.cmdRestoreDefaultCodeSetValues)
        Me.dgvCodeSet.Columns.Add(Me.CodeSetName)
        Me.dgvCodeSet.Columns.Add(Me.CodeSetShortName)
        Me.dgvCodeSet.Columns.Add(Me.CodeSetCodePage)
        Me.dgvCodeSet.Columns.Add(Me.CodeSetEscape)
        Me.TabPageXMP.Controls.Add(Me.tlpXMPMaster)
        Me.tlpXMPMaster.Controls.Add(Me.grpXMPProperties)
        Me.tlpXMPMaster.Controls.Add(Me.grpXMPTiff)
        Me.tlpXMPMaster.Controls.Add(Me.grpXMPGPS)
        Me.tlpXMPMaster.Controls.Add(Me.grpXMPIPTC)
        Me.grpXMPProperties.Controls.Add(Me.TableLayoutPanel1)
        Me.TableLayoutPanel1.Controls.Add(Me.chkXMPExifImport)
        Me.TableLayoutPanel1.Controls.Add(Me.chkXMPIPTCImport)
        Me.TableLayoutPanel1.Controls.Add(Me.chkXMPAddressImport)
        Me.grpXMPTiff.Controls.Add(Me.TableLayoutPanel2)
        Me.TableLayoutPanel2.Controls.Add(Me.lstXMPUsedExifTags)
        Me.TableLayoutPanel2.Controls.Add(Me.btnXMPUsedExifTagsAdd)
        Me.TableLayoutPanel2.Controls.Add(Me.btnXMPUsedExifTagsDel)
        Me.grpXMPGPS.Controls.Add(Me.TableLayoutPanel3)
        Me.TableLayoutPanel3.Controls.Add(Me.lstXMPUsedGPSTags)
        Me.TableLayoutPanel3.Controls.Add(Me.btnXMPUsedGPSTagsAdd)
        Me.TableLayoutPanel3.Controls.Add(Me.btnXMPUsedGPSTagsDel)
        Me.grpXMPIPTC.Controls.Add(Me.TableLayoutPanel4)
        Me.TableLayoutPanel4.Controls.Add(Me.lstXMPUsedIPTCTags)
        Me.TableLayoutPanel4.Controls.Add(Me.btnXMPUsedIPTCTagsAdd)
        Me.TableLayoutPanel4.Controls.Add(Me.btnXMPUsedIPTCTagsDel)
        Me.TabPageXMPAddress.Controls.Add(Me.tlpAddressMaster)
        Me.tlpAddressMaster.Controls.Add(Me.tsAddress)
        Me.tlpAddressMaster.Controls.Add(Me.VCardControl)
        Me.tsAddress.Items.Add(Me.tscVCard)
        Me.tsAddress.Items.Add(Me.tsbVCardAdd)
        Me.tsAddress.Items.Add(Me.tsbVCardRemove)
        Me.tsAddress.Items.Add(Me.tssVCard1)
        Me.tsAddress.Items.Add(Me.tsbVCardImport)
        Me.tsAddress.Items.Add(Me.tsbVCardExport)
        Me.tsAddress.Items.Add(Me.tsbVCardSort)
        Me.tsAddress.Items.Add(Me.tssVCard2)
        Me.tsAddress.Items.Add(Me.tsbMakeStandard)
        Me.tsAddress.Items.Add(Me.tslDefault)
        Me.TabPagePrograms.Controls.Add(Me.grpPrograms)
        Me.grpPrograms.Controls.Add(Me.tlpPrograms)
        Me.tlpPrograms.Controls.Add(Me.dgvPrograms)
        Me.tlpPrograms.Controls.Add(Me.btnProgramUp)
        Me.tlpPrograms.Controls.Add(Me.btnProgramDn)
        Me.tlpPrograms.Controls.Add(Me.btnDelProgram)
        Me.dgvPrograms.Columns.Add(Me.colProgName)
        Me.dgvPrograms.Columns.Add(Me.colDescription)
        Me.dgvPrograms.Columns.Add(Me.colPath)
        Me.dgvPrograms.Columns.Add(Me.colPathButton)
        Me.dgvPrograms.Columns.Add(Me.colParam)
        Me.dgvPrograms.Columns.Add(Me.colClipboard)
        Me.dgvPrograms.Columns.Add(Me.colFileDelimiter)
        Me.dgvPrograms.Columns.Add(Me.colSaveMetaData)
        Me.dgvPrograms.Columns.Add(Me.colWait)
        Me.Name = "dlgOptions"
        Me.Text = "Optionen"
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
