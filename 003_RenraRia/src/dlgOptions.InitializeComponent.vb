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
        Me.TableLayoutSchaltflächen.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutSchaltflächen.Size = New System.Drawing.Size(214, 32)
        Me.TableLayoutSchaltflächen.ColumnCount = 2
        Me.TableLayoutSchaltflächen.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutSchaltflächen.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutSchaltflächen.RowCount = 1
        Me.TableLayoutSchaltflächen.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'OK_Button
        '
        DirectCast(Me.OK_Button, System.Windows.Forms.Control).Name = "OK_Button"
        Me.OK_Button.Text = "OK"
        Me.OK_Button.Size = New System.Drawing.Size(100, 26)
        '
        'Cancel_Button
        '
        DirectCast(Me.Cancel_Button, System.Windows.Forms.Control).Name = "Cancel_Button"
        Me.Cancel_Button.Text = "Abbrechen"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 26)
        '
        'TableLayoutMaster
        '
        Me.TableLayoutMaster.Name = "TableLayoutMaster"
        Me.TableLayoutMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutMaster.ColumnCount = 1
        Me.TableLayoutMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutMaster.RowCount = 2
        Me.TableLayoutMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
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
        Me.Description.Width = 220
        '
        'Data
        '
        Me.Data.Name = "Data"
        Me.Data.HeaderText = "Data"
        Me.Data.Width = 220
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
        Me.TableLayoutPathMaster.ColumnCount = 2
        Me.TableLayoutPathMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.TableLayoutPathMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.TableLayoutPathMaster.RowCount = 2
        Me.TableLayoutPathMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.0F))
        Me.TableLayoutPathMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0F))
        '
        'grpFavorites
        '
        Me.grpFavorites.Name = "grpFavorites"
        Me.grpFavorites.Text = "Favorites"
        Me.grpFavorites.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'grpHistory
        '
        Me.grpHistory.Name = "grpHistory"
        Me.grpHistory.Text = "History"
        Me.grpHistory.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TableLayoutFavorite
        '
        Me.TableLayoutFavorite.Name = "TableLayoutFavorite"
        Me.TableLayoutFavorite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutFavorite.ColumnCount = 2
        Me.TableLayoutFavorite.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutFavorite.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutFavorite.RowCount = 6
        Me.TableLayoutFavorite.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutFavorite.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutFavorite.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutFavorite.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutFavorite.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutFavorite.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'labFavoritePath
        '
        Me.labFavoritePath.Name = "labFavoritePath"
        Me.labFavoritePath.Text = "Favorite Path"
        Me.labFavoritePath.AutoSize = True
        Me.labFavoritePath.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtFavorite
        '
        Me.txtFavorite.Name = "txtFavorite"
        Me.txtFavorite.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'lstFavorite
        '
        Me.lstFavorite.Name = "lstFavorite"
        Me.lstFavorite.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnFavoriteAdd
        '
        Me.btnFavoriteAdd.Name = "btnFavoriteAdd"
        Me.btnFavoriteAdd.Text = "Favorite Add"
        Me.btnFavoriteAdd.AutoSize = True
        Me.btnFavoriteAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnFavoriteDel
        '
        Me.btnFavoriteDel.Name = "btnFavoriteDel"
        Me.btnFavoriteDel.Text = "Favorite Del"
        Me.btnFavoriteDel.AutoSize = True
        Me.btnFavoriteDel.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnFavoriteUp
        '
        Me.btnFavoriteUp.Name = "btnFavoriteUp"
        Me.btnFavoriteUp.Text = "Favorite Up"
        Me.btnFavoriteUp.AutoSize = True
        Me.btnFavoriteUp.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnFavoriteDown
        '
        Me.btnFavoriteDown.Name = "btnFavoriteDown"
        Me.btnFavoriteDown.Text = "Favorite Down"
        Me.btnFavoriteDown.AutoSize = True
        Me.btnFavoriteDown.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'TableLayoutHistory
        '
        Me.TableLayoutHistory.Name = "TableLayoutHistory"
        Me.TableLayoutHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutHistory.ColumnCount = 2
        Me.TableLayoutHistory.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutHistory.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutHistory.RowCount = 5
        Me.TableLayoutHistory.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutHistory.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutHistory.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutHistory.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutHistory.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'lstHistory
        '
        Me.lstHistory.Name = "lstHistory"
        Me.lstHistory.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnHistoryDel
        '
        Me.btnHistoryDel.Name = "btnHistoryDel"
        Me.btnHistoryDel.Text = "History Del"
        Me.btnHistoryDel.AutoSize = True
        Me.btnHistoryDel.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnHistoryUp
        '
        Me.btnHistoryUp.Name = "btnHistoryUp"
        Me.btnHistoryUp.Text = "History Up"
        Me.btnHistoryUp.AutoSize = True
        Me.btnHistoryUp.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnHistoryDn
        '
        Me.btnHistoryDn.Name = "btnHistoryDn"
        Me.btnHistoryDn.Text = "History Dn"
        Me.btnHistoryDn.AutoSize = True
        Me.btnHistoryDn.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnPathDialog
        '
        Me.btnPathDialog.Name = "btnPathDialog"
        Me.btnPathDialog.Text = "Path Dialog"
        Me.btnPathDialog.AutoSize = True
        Me.btnPathDialog.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'TableLayoutIPTCMaster
        '
        Me.TableLayoutIPTCMaster.Name = "TableLayoutIPTCMaster"
        Me.TableLayoutIPTCMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutIPTCMaster.ColumnCount = 1
        Me.TableLayoutIPTCMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutIPTCMaster.RowCount = 2
        Me.TableLayoutIPTCMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.TableLayoutIPTCMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        '
        'grpIPTCVariablen
        '
        Me.grpIPTCVariablen.Name = "grpIPTCVariablen"
        Me.grpIPTCVariablen.Text = "IPTCVariablen"
        Me.grpIPTCVariablen.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'tlpIPTCVariable
        '
        Me.tlpIPTCVariable.Name = "tlpIPTCVariable"
        Me.tlpIPTCVariable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpIPTCVariable.ColumnCount = 2
        Me.tlpIPTCVariable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.tlpIPTCVariable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpIPTCVariable.RowCount = 2
        Me.tlpIPTCVariable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpIPTCVariable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'labVariableDialog
        '
        Me.labVariableDialog.Name = "labVariableDialog"
        Me.labVariableDialog.Text = "Variable Dialog"
        Me.labVariableDialog.AutoSize = True
        Me.labVariableDialog.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'cmdIPTCReplaceDialog
        '
        Me.cmdIPTCReplaceDialog.Name = "cmdIPTCReplaceDialog"
        Me.cmdIPTCReplaceDialog.Text = "IPTCReplace Dialog"
        Me.cmdIPTCReplaceDialog.AutoSize = True
        Me.cmdIPTCReplaceDialog.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'dgvIPTCReplace
        '
        Me.dgvIPTCReplace.Name = "dgvIPTCReplace"
        Me.dgvIPTCReplace.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'grpCodeSet
        '
        Me.grpCodeSet.Name = "grpCodeSet"
        Me.grpCodeSet.Text = "Code Set"
        Me.grpCodeSet.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'dgvCodeSet
        '
        Me.dgvCodeSet.Name = "dgvCodeSet"
        Me.dgvCodeSet.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'tlpCodeSet
        '
        Me.tlpCodeSet.Name = "tlpCodeSet"
        Me.tlpCodeSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpCodeSet.ColumnCount = 2
        Me.tlpCodeSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.tlpCodeSet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpCodeSet.RowCount = 3
        Me.tlpCodeSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpCodeSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpCodeSet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'cmdDelCodeSet
        '
        Me.cmdDelCodeSet.Name = "cmdDelCodeSet"
        Me.cmdDelCodeSet.Text = "Del Code Set"
        Me.cmdDelCodeSet.AutoSize = True
        Me.cmdDelCodeSet.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdRestoreDefaultCodeSetValues
        '
        Me.cmdRestoreDefaultCodeSetValues.Name = "cmdRestoreDefaultCodeSetValues"
        Me.cmdRestoreDefaultCodeSetValues.Text = "Restore Default Code Set Values"
        Me.cmdRestoreDefaultCodeSetValues.AutoSize = True
        Me.cmdRestoreDefaultCodeSetValues.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnFavoriteAddFromHistory
        '
        Me.btnFavoriteAddFromHistory.Name = "btnFavoriteAddFromHistory"
        Me.btnFavoriteAddFromHistory.Text = "Favorite Add From History"
        Me.btnFavoriteAddFromHistory.AutoSize = True
        Me.btnFavoriteAddFromHistory.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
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
        Me.tlpPrograms.ColumnCount = 2
        Me.tlpPrograms.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.tlpPrograms.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPrograms.RowCount = 4
        Me.tlpPrograms.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPrograms.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPrograms.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPrograms.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'dgvPrograms
        '
        Me.dgvPrograms.Name = "dgvPrograms"
        Me.dgvPrograms.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnDelProgram
        '
        Me.btnDelProgram.Name = "btnDelProgram"
        Me.btnDelProgram.Text = "Del Program"
        Me.btnDelProgram.AutoSize = True
        Me.btnDelProgram.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'ofdPrograms
        '
        '
        'tlpXMPMaster
        '
        Me.tlpXMPMaster.Name = "tlpXMPMaster"
        Me.tlpXMPMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpXMPMaster.ColumnCount = 2
        Me.tlpXMPMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.tlpXMPMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.tlpXMPMaster.RowCount = 2
        Me.tlpXMPMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        Me.tlpXMPMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        '
        'grpXMPProperties
        '
        Me.grpXMPProperties.Name = "grpXMPProperties"
        Me.grpXMPProperties.Text = "XMPProperties"
        Me.grpXMPProperties.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'chkXMPExifImport
        '
        Me.chkXMPExifImport.Name = "chkXMPExifImport"
        Me.chkXMPExifImport.Text = "XMPExif Import"
        Me.chkXMPExifImport.AutoSize = True
        '
        'chkXMPIPTCImport
        '
        Me.chkXMPIPTCImport.Name = "chkXMPIPTCImport"
        Me.chkXMPIPTCImport.Text = "XMPIPTCImport"
        Me.chkXMPIPTCImport.AutoSize = True
        '
        'grpXMPTiff
        '
        Me.grpXMPTiff.Name = "grpXMPTiff"
        Me.grpXMPTiff.Text = "XMPTiff"
        Me.grpXMPTiff.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'btnXMPUsedExifTagsDel
        '
        Me.btnXMPUsedExifTagsDel.Name = "btnXMPUsedExifTagsDel"
        Me.btnXMPUsedExifTagsDel.Text = "XMPUsed Exif Tags Del"
        Me.btnXMPUsedExifTagsDel.AutoSize = True
        Me.btnXMPUsedExifTagsDel.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'lstXMPUsedExifTags
        '
        Me.lstXMPUsedExifTags.Name = "lstXMPUsedExifTags"
        Me.lstXMPUsedExifTags.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnXMPUsedExifTagsAdd
        '
        Me.btnXMPUsedExifTagsAdd.Name = "btnXMPUsedExifTagsAdd"
        Me.btnXMPUsedExifTagsAdd.Text = "XMPUsed Exif Tags Add"
        Me.btnXMPUsedExifTagsAdd.AutoSize = True
        Me.btnXMPUsedExifTagsAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'grpXMPGPS
        '
        Me.grpXMPGPS.Name = "grpXMPGPS"
        Me.grpXMPGPS.Text = "XMPGPS"
        Me.grpXMPGPS.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'btnXMPUsedGPSTagsDel
        '
        Me.btnXMPUsedGPSTagsDel.Name = "btnXMPUsedGPSTagsDel"
        Me.btnXMPUsedGPSTagsDel.Text = "XMPUsed GPSTags Del"
        Me.btnXMPUsedGPSTagsDel.AutoSize = True
        Me.btnXMPUsedGPSTagsDel.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'lstXMPUsedGPSTags
        '
        Me.lstXMPUsedGPSTags.Name = "lstXMPUsedGPSTags"
        Me.lstXMPUsedGPSTags.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnXMPUsedGPSTagsAdd
        '
        Me.btnXMPUsedGPSTagsAdd.Name = "btnXMPUsedGPSTagsAdd"
        Me.btnXMPUsedGPSTagsAdd.Text = "XMPUsed GPSTags Add"
        Me.btnXMPUsedGPSTagsAdd.AutoSize = True
        Me.btnXMPUsedGPSTagsAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'grpXMPIPTC
        '
        Me.grpXMPIPTC.Name = "grpXMPIPTC"
        Me.grpXMPIPTC.Text = "XMPIPTC"
        Me.grpXMPIPTC.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'btnXMPUsedIPTCTagsDel
        '
        Me.btnXMPUsedIPTCTagsDel.Name = "btnXMPUsedIPTCTagsDel"
        Me.btnXMPUsedIPTCTagsDel.Text = "XMPUsed IPTCTags Del"
        Me.btnXMPUsedIPTCTagsDel.AutoSize = True
        Me.btnXMPUsedIPTCTagsDel.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'lstXMPUsedIPTCTags
        '
        Me.lstXMPUsedIPTCTags.Name = "lstXMPUsedIPTCTags"
        Me.lstXMPUsedIPTCTags.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'btnXMPUsedIPTCTagsAdd
        '
        Me.btnXMPUsedIPTCTagsAdd.Name = "btnXMPUsedIPTCTagsAdd"
        Me.btnXMPUsedIPTCTagsAdd.Text = "XMPUsed IPTCTags Add"
        Me.btnXMPUsedIPTCTagsAdd.AutoSize = True
        Me.btnXMPUsedIPTCTagsAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'chkXMPAddressImport
        '
        Me.chkXMPAddressImport.Name = "chkXMPAddressImport"
        Me.chkXMPAddressImport.Text = "XMPAddress Import"
        Me.chkXMPAddressImport.AutoSize = True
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
        Me.tlpAddressMaster.ColumnCount = 1
        Me.tlpAddressMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.tlpAddressMaster.RowCount = 2
        Me.tlpAddressMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpAddressMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'tsAddress
        '
        Me.tsAddress.Name = "tsAddress"
        Me.tsAddress.Dock = System.Windows.Forms.DockStyle.Fill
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
        Me.VCardControl.Dock = System.Windows.Forms.DockStyle.Fill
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
        Me.grpPropertyPlaces.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'tlpPropertyPath
        '
        Me.tlpPropertyPath.Name = "tlpPropertyPath"
        Me.tlpPropertyPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpPropertyPath.ColumnCount = 3
        Me.tlpPropertyPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.tlpPropertyPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowCount = 12
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpPropertyPath.AutoScroll = True
        '
        'btnINIWPMetaPath
        '
        Me.btnINIWPMetaPath.Name = "btnINIWPMetaPath"
        Me.btnINIWPMetaPath.Text = "INIWPMeta Path"
        Me.btnINIWPMetaPath.AutoSize = True
        Me.btnINIWPMetaPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'labINIWPMetaPath
        '
        Me.labINIWPMetaPath.Name = "labINIWPMetaPath"
        Me.labINIWPMetaPath.Text = "INIWPMeta Path"
        Me.labINIWPMetaPath.AutoSize = True
        Me.labINIWPMetaPath.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtINIWPMetaPath
        '
        Me.txtINIWPMetaPath.Name = "txtINIWPMetaPath"
        Me.txtINIWPMetaPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtINIWPMetaResultPath
        '
        Me.txtINIWPMetaResultPath.Name = "txtINIWPMetaResultPath"
        Me.txtINIWPMetaResultPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'labINIReplacePath
        '
        Me.labINIReplacePath.Name = "labINIReplacePath"
        Me.labINIReplacePath.Text = "INIReplace Path"
        Me.labINIReplacePath.AutoSize = True
        Me.labINIReplacePath.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtINIReplacePath
        '
        Me.txtINIReplacePath.Name = "txtINIReplacePath"
        Me.txtINIReplacePath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnINIReplacePath
        '
        Me.btnINIReplacePath.Name = "btnINIReplacePath"
        Me.btnINIReplacePath.Text = "INIReplace Path"
        Me.btnINIReplacePath.AutoSize = True
        Me.btnINIReplacePath.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtINIReplaceResultPath
        '
        Me.txtINIReplaceResultPath.Name = "txtINIReplaceResultPath"
        Me.txtINIReplaceResultPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'labINIBatchPath
        '
        Me.labINIBatchPath.Name = "labINIBatchPath"
        Me.labINIBatchPath.Text = "INIBatch Path"
        Me.labINIBatchPath.AutoSize = True
        Me.labINIBatchPath.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtINIBatchPath
        '
        Me.txtINIBatchPath.Name = "txtINIBatchPath"
        Me.txtINIBatchPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnINIBatchPath
        '
        Me.btnINIBatchPath.Name = "btnINIBatchPath"
        Me.btnINIBatchPath.Text = "INIBatch Path"
        Me.btnINIBatchPath.AutoSize = True
        Me.btnINIBatchPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtINIBatchResultPath
        '
        Me.txtINIBatchResultPath.Name = "txtINIBatchResultPath"
        Me.txtINIBatchResultPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'labINISearchPath
        '
        Me.labINISearchPath.Name = "labINISearchPath"
        Me.labINISearchPath.Text = "INISearch Path"
        Me.labINISearchPath.AutoSize = True
        Me.labINISearchPath.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtINISearchPath
        '
        Me.txtINISearchPath.Name = "txtINISearchPath"
        Me.txtINISearchPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnINISearchPath
        '
        Me.btnINISearchPath.Name = "btnINISearchPath"
        Me.btnINISearchPath.Text = "INISearch Path"
        Me.btnINISearchPath.AutoSize = True
        Me.btnINISearchPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtINISearchResultPath
        '
        Me.txtINISearchResultPath.Name = "txtINISearchResultPath"
        Me.txtINISearchResultPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtINIRenameResultPath
        '
        Me.txtINIRenameResultPath.Name = "txtINIRenameResultPath"
        Me.txtINIRenameResultPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'labINIRenamePath
        '
        Me.labINIRenamePath.Name = "labINIRenamePath"
        Me.labINIRenamePath.Text = "INIRename Path"
        Me.labINIRenamePath.AutoSize = True
        Me.labINIRenamePath.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtINIRenamePath
        '
        Me.txtINIRenamePath.Name = "txtINIRenamePath"
        Me.txtINIRenamePath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnINIRenamePath
        '
        Me.btnINIRenamePath.Name = "btnINIRenamePath"
        Me.btnINIRenamePath.Text = "INIRename Path"
        Me.btnINIRenamePath.AutoSize = True
        Me.btnINIRenamePath.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'labVCardPath
        '
        Me.labVCardPath.Name = "labVCardPath"
        Me.labVCardPath.Text = "VCard Path"
        Me.labVCardPath.AutoSize = True
        Me.labVCardPath.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtVCardPath
        '
        Me.txtVCardPath.Name = "txtVCardPath"
        Me.txtVCardPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnVCardPath
        '
        Me.btnVCardPath.Name = "btnVCardPath"
        Me.btnVCardPath.Text = "VCard Path"
        Me.btnVCardPath.AutoSize = True
        Me.btnVCardPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtVCardResultPath
        '
        Me.txtVCardResultPath.Name = "txtVCardResultPath"
        Me.txtVCardResultPath.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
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
        Me.btnProgramUp.AutoSize = True
        Me.btnProgramUp.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'btnProgramDn
        '
        Me.btnProgramDn.Name = "btnProgramDn"
        Me.btnProgramDn.Text = "Program Dn"
        Me.btnProgramDn.AutoSize = True
        Me.btnProgramDn.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'IPTCDescription
        '
        Me.IPTCDescription.Name = "IPTCDescription"
        Me.IPTCDescription.HeaderText = "IPTCDescription"
        Me.IPTCDescription.Width = 220
        '
        'IPTCValues
        '
        Me.IPTCValues.Name = "IPTCValues"
        Me.IPTCValues.HeaderText = "IPTCValues"
        Me.IPTCValues.Width = 220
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
        Me.grpNet.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'tlpLayoutNetwork
        '
        Me.tlpLayoutNetwork.Name = "tlpLayoutNetwork"
        Me.tlpLayoutNetwork.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpLayoutNetwork.ColumnCount = 3
        Me.tlpLayoutNetwork.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpLayoutNetwork.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.tlpLayoutNetwork.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpLayoutNetwork.RowCount = 4
        Me.tlpLayoutNetwork.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpLayoutNetwork.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpLayoutNetwork.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpLayoutNetwork.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'labGroup
        '
        Me.labGroup.Name = "labGroup"
        Me.labGroup.Text = "Group"
        Me.labGroup.AutoSize = True
        Me.labGroup.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'txtServerDel
        '
        Me.txtServerDel.Name = "txtServerDel"
        Me.txtServerDel.Text = "Server Del"
        Me.txtServerDel.AutoSize = True
        Me.txtServerDel.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtDomain
        '
        DirectCast(Me.txtDomain, System.Windows.Forms.Control).Name = "txtDomain"
        Me.txtDomain.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'labServer
        '
        Me.labServer.Name = "labServer"
        Me.labServer.Text = "Server"
        Me.labServer.AutoSize = True
        Me.labServer.Anchor = System.Windows.Forms.AnchorStyles.Left
        '
        'btnServerAdd
        '
        Me.btnServerAdd.Name = "btnServerAdd"
        Me.btnServerAdd.Text = "Server Add"
        Me.btnServerAdd.AutoSize = True
        Me.btnServerAdd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'txtServer
        '
        DirectCast(Me.txtServer, System.Windows.Forms.Control).Name = "txtServer"
        Me.txtServer.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'treeServer
        '
        Me.treeServer.Name = "treeServer"
        Me.treeServer.Dock = System.Windows.Forms.DockStyle.Fill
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
        ' Die Zellen der Tabellen
        Me.TableLayoutMaster.SetCellPosition(Me.TabMaster, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutMaster.SetCellPosition(Me.TableLayoutSchaltflächen, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 1))
        Me.TableLayoutSchaltflächen.SetCellPosition(Me.OK_Button, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutSchaltflächen.SetCellPosition(Me.Cancel_Button, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.TableLayoutPathMaster.SetCellPosition(Me.grpFavorites, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutPathMaster.SetCellPosition(Me.grpHistory, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.TableLayoutPathMaster.SetCellPosition(Me.grpPropertyPlaces, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 1))
        Me.TableLayoutPathMaster.SetCellPosition(Me.grpNet, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.TableLayoutFavorite.SetCellPosition(Me.labFavoritePath, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutFavorite.SetColumnSpan(Me.labFavoritePath, 2)
        Me.TableLayoutFavorite.SetCellPosition(Me.txtFavorite, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 1))
        Me.TableLayoutFavorite.SetCellPosition(Me.btnPathDialog, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.TableLayoutFavorite.SetCellPosition(Me.lstFavorite, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 2))
        Me.TableLayoutFavorite.SetRowSpan(Me.lstFavorite, 4)
        Me.TableLayoutFavorite.SetCellPosition(Me.btnFavoriteAdd, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 2))
        Me.TableLayoutFavorite.SetCellPosition(Me.btnFavoriteDel, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 3))
        Me.TableLayoutFavorite.SetCellPosition(Me.btnFavoriteUp, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 4))
        Me.TableLayoutFavorite.SetCellPosition(Me.btnFavoriteDown, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 5))
        Me.TableLayoutHistory.SetCellPosition(Me.lstHistory, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutHistory.SetRowSpan(Me.lstHistory, 5)
        Me.TableLayoutHistory.SetCellPosition(Me.btnFavoriteAddFromHistory, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.TableLayoutHistory.SetCellPosition(Me.btnHistoryDel, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.TableLayoutHistory.SetCellPosition(Me.btnHistoryUp, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 2))
        Me.TableLayoutHistory.SetCellPosition(Me.btnHistoryDn, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 3))
        Me.tlpPropertyPath.SetCellPosition(Me.labINIWPMetaPath, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINIWPMetaPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.tlpPropertyPath.SetCellPosition(Me.btnINIWPMetaPath, New System.Windows.Forms.TableLayoutPanelCellPosition(2, 0))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINIWPMetaResultPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.tlpPropertyPath.SetColumnSpan(Me.txtINIWPMetaResultPath, 2)
        Me.tlpPropertyPath.SetCellPosition(Me.labINIReplacePath, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 2))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINIReplacePath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 2))
        Me.tlpPropertyPath.SetCellPosition(Me.btnINIReplacePath, New System.Windows.Forms.TableLayoutPanelCellPosition(2, 2))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINIReplaceResultPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 3))
        Me.tlpPropertyPath.SetColumnSpan(Me.txtINIReplaceResultPath, 2)
        Me.tlpPropertyPath.SetCellPosition(Me.labINIBatchPath, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 4))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINIBatchPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 4))
        Me.tlpPropertyPath.SetCellPosition(Me.btnINIBatchPath, New System.Windows.Forms.TableLayoutPanelCellPosition(2, 4))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINIBatchResultPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 5))
        Me.tlpPropertyPath.SetColumnSpan(Me.txtINIBatchResultPath, 2)
        Me.tlpPropertyPath.SetCellPosition(Me.labINISearchPath, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 6))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINISearchPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 6))
        Me.tlpPropertyPath.SetCellPosition(Me.btnINISearchPath, New System.Windows.Forms.TableLayoutPanelCellPosition(2, 6))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINISearchResultPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 7))
        Me.tlpPropertyPath.SetColumnSpan(Me.txtINISearchResultPath, 2)
        Me.tlpPropertyPath.SetCellPosition(Me.labINIRenamePath, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 8))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINIRenamePath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 8))
        Me.tlpPropertyPath.SetCellPosition(Me.btnINIRenamePath, New System.Windows.Forms.TableLayoutPanelCellPosition(2, 8))
        Me.tlpPropertyPath.SetCellPosition(Me.txtINIRenameResultPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 9))
        Me.tlpPropertyPath.SetColumnSpan(Me.txtINIRenameResultPath, 2)
        Me.tlpPropertyPath.SetCellPosition(Me.labVCardPath, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 10))
        Me.tlpPropertyPath.SetCellPosition(Me.txtVCardPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 10))
        Me.tlpPropertyPath.SetCellPosition(Me.btnVCardPath, New System.Windows.Forms.TableLayoutPanelCellPosition(2, 10))
        Me.tlpPropertyPath.SetCellPosition(Me.txtVCardResultPath, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 11))
        Me.tlpPropertyPath.SetColumnSpan(Me.txtVCardResultPath, 2)
        Me.tlpLayoutNetwork.SetCellPosition(Me.labGroup, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.tlpLayoutNetwork.SetCellPosition(Me.txtDomain, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.tlpLayoutNetwork.SetColumnSpan(Me.txtDomain, 2)
        Me.tlpLayoutNetwork.SetCellPosition(Me.labServer, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 1))
        Me.tlpLayoutNetwork.SetCellPosition(Me.txtServer, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.tlpLayoutNetwork.SetCellPosition(Me.btnServerAdd, New System.Windows.Forms.TableLayoutPanelCellPosition(2, 1))
        Me.tlpLayoutNetwork.SetCellPosition(Me.treeServer, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 2))
        Me.tlpLayoutNetwork.SetColumnSpan(Me.treeServer, 2)
        Me.tlpLayoutNetwork.SetRowSpan(Me.treeServer, 2)
        Me.tlpLayoutNetwork.SetCellPosition(Me.txtServerDel, New System.Windows.Forms.TableLayoutPanelCellPosition(2, 2))
        Me.TableLayoutIPTCMaster.SetCellPosition(Me.grpIPTCVariablen, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutIPTCMaster.SetCellPosition(Me.grpCodeSet, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 1))
        Me.tlpIPTCVariable.SetCellPosition(Me.labVariableDialog, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.tlpIPTCVariable.SetCellPosition(Me.cmdIPTCReplaceDialog, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.tlpIPTCVariable.SetCellPosition(Me.dgvIPTCReplace, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 1))
        Me.tlpIPTCVariable.SetColumnSpan(Me.dgvIPTCReplace, 2)
        Me.tlpCodeSet.SetCellPosition(Me.dgvCodeSet, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.tlpCodeSet.SetRowSpan(Me.dgvCodeSet, 3)
        Me.tlpCodeSet.SetCellPosition(Me.cmdDelCodeSet, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.tlpCodeSet.SetCellPosition(Me.cmdRestoreDefaultCodeSetValues, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.tlpXMPMaster.SetCellPosition(Me.grpXMPProperties, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.tlpXMPMaster.SetCellPosition(Me.grpXMPTiff, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.tlpXMPMaster.SetCellPosition(Me.grpXMPGPS, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 1))
        Me.tlpXMPMaster.SetCellPosition(Me.grpXMPIPTC, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.TableLayoutPanel1.SetCellPosition(Me.chkXMPExifImport, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutPanel1.SetCellPosition(Me.chkXMPIPTCImport, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 1))
        Me.TableLayoutPanel1.SetCellPosition(Me.chkXMPAddressImport, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 2))
        Me.TableLayoutPanel2.SetCellPosition(Me.lstXMPUsedExifTags, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutPanel2.SetRowSpan(Me.lstXMPUsedExifTags, 3)
        Me.TableLayoutPanel2.SetCellPosition(Me.btnXMPUsedExifTagsAdd, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.TableLayoutPanel2.SetCellPosition(Me.btnXMPUsedExifTagsDel, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.TableLayoutPanel3.SetCellPosition(Me.lstXMPUsedGPSTags, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutPanel3.SetRowSpan(Me.lstXMPUsedGPSTags, 3)
        Me.TableLayoutPanel3.SetCellPosition(Me.btnXMPUsedGPSTagsAdd, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.TableLayoutPanel3.SetCellPosition(Me.btnXMPUsedGPSTagsDel, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.TableLayoutPanel4.SetCellPosition(Me.lstXMPUsedIPTCTags, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.TableLayoutPanel4.SetRowSpan(Me.lstXMPUsedIPTCTags, 3)
        Me.TableLayoutPanel4.SetCellPosition(Me.btnXMPUsedIPTCTagsAdd, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.TableLayoutPanel4.SetCellPosition(Me.btnXMPUsedIPTCTagsDel, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.tlpAddressMaster.SetCellPosition(Me.tsAddress, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.tlpAddressMaster.SetCellPosition(Me.VCardControl, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 1))
        Me.tlpPrograms.SetCellPosition(Me.dgvPrograms, New System.Windows.Forms.TableLayoutPanelCellPosition(0, 0))
        Me.tlpPrograms.SetRowSpan(Me.dgvPrograms, 4)
        Me.tlpPrograms.SetCellPosition(Me.btnProgramUp, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 0))
        Me.tlpPrograms.SetCellPosition(Me.btnProgramDn, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 1))
        Me.tlpPrograms.SetCellPosition(Me.btnDelProgram, New System.Windows.Forms.TableLayoutPanelCellPosition(1, 2))
        Me.Name = "dlgOptions"
        Me.Text = "Optionen"
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(820, 600)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
