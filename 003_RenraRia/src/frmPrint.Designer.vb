Partial Class frmPrint
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrint))
        Me.tscMaster = New System.Windows.Forms.ToolStripContainer()
        Me.staStrip = New System.Windows.Forms.StatusStrip()
        Me.staMousePos = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staZoom = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staFigureSize = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staFigureName = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staPrinter = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tssbCompatibleText = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.splitData = New WPSplitContainer()
        Me.tlpElements = New System.Windows.Forms.TableLayoutPanel()
        Me.labElements = New System.Windows.Forms.Label()
        Me.btnFigureEdit = New ColorButton()
        Me.btnRemoveElement = New ColorButton()
        Me.btnFigureUp = New ColorButton()
        Me.treeElements = New WPCheckTreeView()
        Me.btnFigureDn = New ColorButton()
        Me.btnGroup = New ColorButton()
        Me.tableBasic = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbUnit = New WPComboBox()
        Me.labOrigin = New System.Windows.Forms.Label()
        Me.tblOrigin = New System.Windows.Forms.TableLayoutPanel()
        Me.radOL = New System.Windows.Forms.RadioButton()
        Me.radOM = New System.Windows.Forms.RadioButton()
        Me.radOR = New System.Windows.Forms.RadioButton()
        Me.radML = New System.Windows.Forms.RadioButton()
        Me.radMM = New System.Windows.Forms.RadioButton()
        Me.radMR = New System.Windows.Forms.RadioButton()
        Me.radUL = New System.Windows.Forms.RadioButton()
        Me.radUM = New System.Windows.Forms.RadioButton()
        Me.radUR = New System.Windows.Forms.RadioButton()
        Me.tblBoundRelevation = New System.Windows.Forms.TableLayoutPanel()
        Me.radBounds = New System.Windows.Forms.RadioButton()
        Me.radOrigin = New System.Windows.Forms.RadioButton()
        Me.radClientBounds = New System.Windows.Forms.RadioButton()
        Me.labUnit = New System.Windows.Forms.Label()
        Me.tableCoordinates = New System.Windows.Forms.TableLayoutPanel()
        Me.labPosY = New System.Windows.Forms.Label()
        Me.labWidth = New System.Windows.Forms.Label()
        Me.labHeight = New System.Windows.Forms.Label()
        Me.cmbFormat = New WPComboBox()
        Me.labPosX = New System.Windows.Forms.Label()
        Me.numPosY = New System.Windows.Forms.NumericUpDown()
        Me.numPosX = New System.Windows.Forms.NumericUpDown()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.numWidth = New System.Windows.Forms.NumericUpDown()
        Me.btnSizeLock = New ColorButton()
        Me.labFormat = New System.Windows.Forms.Label()
        Me.chkReadOnly = New System.Windows.Forms.CheckBox()
        Me.btnXCopy = New ColorButton()
        Me.btnXPaste = New ColorButton()
        Me.btnYCopy = New ColorButton()
        Me.btnYPaste = New ColorButton()
        Me.btnWidthCopy = New ColorButton()
        Me.btnWidthPaste = New ColorButton()
        Me.btnHeightCopy = New ColorButton()
        Me.btnHeightPaste = New ColorButton()
        Me.tlpOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.grpPicture = New WPGroupControl()
        Me.tablePicture = New System.Windows.Forms.TableLayoutPanel()
        Me.labImageViewStyle = New System.Windows.Forms.Label()
        Me.labSkaleFactor = New System.Windows.Forms.Label()
        Me.numPictureScale = New System.Windows.Forms.NumericUpDown()
        Me.cmbViewStyle = New WPComboBox()
        Me.labPictureRotate = New System.Windows.Forms.Label()
        Me.trkRotate = New System.Windows.Forms.TrackBar()
        Me.chkRectangleTemplate = New System.Windows.Forms.CheckBox()
        Me.btnPictureDelete = New ColorButton()
        Me.grpRectangle = New WPGroupControl()
        Me.tableRectangle = New System.Windows.Forms.TableLayoutPanel()
        Me.labFillColor = New System.Windows.Forms.Label()
        Me.cmbRectangleFrameType = New WPComboBox()
        Me.labRectanlgeThickness = New System.Windows.Forms.Label()
        Me.numRectanlgeThickness = New System.Windows.Forms.NumericUpDown()
        Me.labRectangleAngle = New System.Windows.Forms.Label()
        Me.trkRectangleRotate = New System.Windows.Forms.TrackBar()
        Me.labRectangleFrameType = New System.Windows.Forms.Label()
        Me.labVerlauf = New System.Windows.Forms.Label()
        Me.cmbGradientType = New WPComboBox()
        Me.labSchraffur = New System.Windows.Forms.Label()
        Me.cmbHatchType = New WPComboBox()
        Me.labForeColor = New System.Windows.Forms.Label()
        Me.cmbForeColor = New WPColorComboBox()
        Me.labBackColor = New System.Windows.Forms.Label()
        Me.cmbBackColor = New WPColorComboBox()
        Me.cmbFillColor = New WPColorComboBox()
        Me.grpText = New WPGroupControl()
        Me.tableText = New System.Windows.Forms.TableLayoutPanel()
        Me.labText = New System.Windows.Forms.Label()
        Me.labTextForeColor = New System.Windows.Forms.Label()
        Me.numTextFontSize = New System.Windows.Forms.NumericUpDown()
        Me.cmbTextTextColor = New WPColorComboBox()
        Me.trkTextTransparency = New System.Windows.Forms.TrackBar()
        Me.labFont = New System.Windows.Forms.Label()
        Me.cmbTextFont = New WPComboBox()
        Me.labTextPosition = New System.Windows.Forms.Label()
        Me.labFontSize = New System.Windows.Forms.Label()
        Me.tblTextPosition = New System.Windows.Forms.TableLayoutPanel()
        Me.radTextOL = New System.Windows.Forms.RadioButton()
        Me.radTextOM = New System.Windows.Forms.RadioButton()
        Me.radTextOR = New System.Windows.Forms.RadioButton()
        Me.radTextL = New System.Windows.Forms.RadioButton()
        Me.radTextM = New System.Windows.Forms.RadioButton()
        Me.radTextR = New System.Windows.Forms.RadioButton()
        Me.radTextUL = New System.Windows.Forms.RadioButton()
        Me.radTextUM = New System.Windows.Forms.RadioButton()
        Me.radTextUR = New System.Windows.Forms.RadioButton()
        Me.labTextTransparency = New System.Windows.Forms.Label()
        Me.labTextRotate = New System.Windows.Forms.Label()
        Me.trkTextAngle = New System.Windows.Forms.TrackBar()
        Me.labTextServer = New System.Windows.Forms.Label()
        Me.tlpTextServer = New System.Windows.Forms.TableLayoutPanel()
        Me.txtTextServerName = New System.Windows.Forms.Label()
        Me.btnTextServerObject = New ColorButton()
        Me.tlpTextField = New System.Windows.Forms.TableLayoutPanel()
        Me.txtTextText = New System.Windows.Forms.TextBox()
        Me.btnTextSetVariable = New ColorButton()
        Me.btnTextBold = New ColorButton()
        Me.btnTextItalic = New ColorButton()
        Me.btnTextUnderline = New ColorButton()
        Me.grpGroup = New WPGroupControl()
        Me.tableGroup = New System.Windows.Forms.TableLayoutPanel()
        Me.labPerform = New System.Windows.Forms.Label()
        Me.cmbPrimaryElement = New WPComboBox()
        Me.chkPrintByEmptyElement = New System.Windows.Forms.CheckBox()
        Me.PrintPreview = New WPImage()
        Me.tsTools = New System.Windows.Forms.ToolStrip()
        Me.tsbPrintGrid = New System.Windows.Forms.ToolStripButton()
        Me.tsbAssistance = New System.Windows.Forms.ToolStripButton()
        Me.tssPrint4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbDrawRectangle = New System.Windows.Forms.ToolStripButton()
        Me.tsbDrawText = New System.Windows.Forms.ToolStripButton()
        Me.tsbDrawPicture = New System.Windows.Forms.ToolStripButton()
        Me.tssPrint5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbEqualOrigin = New System.Windows.Forms.ToolStripButton()
        Me.tsbClone = New System.Windows.Forms.ToolStripButton()
        Me.tsbRotateLeft = New System.Windows.Forms.ToolStripButton()
        Me.tsbRotateRight = New System.Windows.Forms.ToolStripButton()
        Me.tsPrint = New System.Windows.Forms.ToolStrip()
        Me.tsbPrint = New System.Windows.Forms.ToolStripButton()
        Me.tssPrint1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbPrintLoad = New System.Windows.Forms.ToolStripButton()
        Me.tsbTemplateSave = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsmSaveTemplate = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmDefaultTemplateSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbPageSetup = New System.Windows.Forms.ToolStripButton()
        Me.tsbPrintProperties = New System.Windows.Forms.ToolStripButton()
        Me.tsbPreview = New System.Windows.Forms.ToolStripButton()
        Me.tssPrint2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbPrevPage = New System.Windows.Forms.ToolStripButton()
        Me.tscPage = New ToolStripWPComboBox()
        Me.tsbNextPage = New System.Windows.Forms.ToolStripButton()
        Me.tsbPageAdd = New System.Windows.Forms.ToolStripButton()
        Me.tsbPageDelete = New System.Windows.Forms.ToolStripButton()
        Me.tssPrint3 = New System.Windows.Forms.ToolStripSeparator()
        Me.imgElements = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.tscMaster.BottomToolStripPanel.SuspendLayout()
        Me.tscMaster.ContentPanel.SuspendLayout()
        Me.tscMaster.LeftToolStripPanel.SuspendLayout()
        Me.tscMaster.TopToolStripPanel.SuspendLayout()
        Me.tscMaster.SuspendLayout()
        Me.staStrip.SuspendLayout()
        Me.tlpMaster.SuspendLayout()
        CType(Me.splitData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitData.Panel1.SuspendLayout()
        Me.splitData.Panel2.SuspendLayout()
        Me.splitData.SuspendLayout()
        Me.tlpElements.SuspendLayout()
        Me.tableBasic.SuspendLayout()
        Me.tblOrigin.SuspendLayout()
        Me.tblBoundRelevation.SuspendLayout()
        Me.tableCoordinates.SuspendLayout()
        CType(Me.numPosY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPosX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpOptions.SuspendLayout()
        Me.grpPicture.SuspendLayout()
        Me.tablePicture.SuspendLayout()
        CType(Me.numPictureScale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkRotate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpRectangle.SuspendLayout()
        Me.tableRectangle.SuspendLayout()
        CType(Me.numRectanlgeThickness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkRectangleRotate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpText.SuspendLayout()
        Me.tableText.SuspendLayout()
        CType(Me.numTextFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkTextTransparency, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblTextPosition.SuspendLayout()
        CType(Me.trkTextAngle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpTextServer.SuspendLayout()
        Me.tlpTextField.SuspendLayout()
        Me.grpGroup.SuspendLayout()
        Me.tableGroup.SuspendLayout()
        Me.tsTools.SuspendLayout()
        Me.tsPrint.SuspendLayout()
        Me.SuspendLayout()
        'tscMaster.BottomToolStripPanel
        Me.tscMaster.BottomToolStripPanel.Controls.Add(Me.staStrip)
        Me.HelpProvider.SetShowHelp(Me.tscMaster.BottomToolStripPanel, CType(resources.GetObject("tscMaster.BottomToolStripPanel.NativeHelp"), Boolean))
        'tscMaster.ContentPanel
        Me.tscMaster.ContentPanel.Controls.Add(Me.tlpMaster)
        Me.HelpProvider.SetShowHelp(Me.tscMaster.ContentPanel, CType(resources.GetObject("tscMaster.ContentPanel.NativeHelp"), Boolean))
        resources.ApplyResources(Me.tscMaster.ContentPanel, "tscMaster.ContentPanel")
        resources.ApplyResources(Me.tscMaster, "tscMaster")
        Me.tscMaster.Dock = System.Windows.Forms.DockStyle.Fill ' the layout of the window's main parts stands in no resource
        'tscMaster.LeftToolStripPanel
        Me.tscMaster.LeftToolStripPanel.Controls.Add(Me.tsTools)
        Me.HelpProvider.SetShowHelp(Me.tscMaster.LeftToolStripPanel, CType(resources.GetObject("tscMaster.LeftToolStripPanel.NativeHelp"), Boolean))
        Me.tscMaster.Name = "tscMaster"
        Me.HelpProvider.SetShowHelp(Me.tscMaster.RightToolStripPanel, CType(resources.GetObject("tscMaster.RightToolStripPanel.NativeHelp"), Boolean))
        Me.HelpProvider.SetShowHelp(Me.tscMaster, CType(resources.GetObject("tscMaster.NativeHelp"), Boolean))
        'tscMaster.TopToolStripPanel
        Me.tscMaster.TopToolStripPanel.Controls.Add(Me.tsPrint)
        Me.HelpProvider.SetShowHelp(Me.tscMaster.TopToolStripPanel, CType(resources.GetObject("tscMaster.TopToolStripPanel.NativeHelp"), Boolean))
        'staStrip
        resources.ApplyResources(Me.staStrip, "staStrip")
        Me.staStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.staMousePos, Me.staZoom, Me.staFigureSize, Me.staFigureName, Me.staPrinter, Me.staProgress, Me.tssbCompatibleText})
        Me.staStrip.Name = "staStrip"
        Me.HelpProvider.SetShowHelp(Me.staStrip, CType(resources.GetObject("staStrip.NativeHelp"), Boolean))
        Me.staStrip.Tag = ""
        'staMousePos
        resources.ApplyResources(Me.staMousePos, "staMousePos")
        Me.staMousePos.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staMousePos.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.staMousePos.Name = ""
        'staZoom
        resources.ApplyResources(Me.staZoom, "staZoom")
        Me.staZoom.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staZoom.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.staZoom.Name = ""
        'staFigureSize
        Me.staFigureSize.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staFigureSize.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.staFigureSize.Name = ""
        resources.ApplyResources(Me.staFigureSize, "staFigureSize")
        'staFigureName
        Me.staFigureName.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staFigureName.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.staFigureName.Name = ""
        resources.ApplyResources(Me.staFigureName, "staFigureName")
        'staPrinter
        Me.staPrinter.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staPrinter.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.staPrinter.Name = ""
        resources.ApplyResources(Me.staPrinter, "staPrinter")
        'staProgress
        Me.staProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.staProgress.Name = ""
        Me.staProgress.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        resources.ApplyResources(Me.staProgress, "staProgress")
        'tssbCompatibleText
        Me.tssbCompatibleText.BackColor = System.Drawing.Color.ForestGreen
        Me.tssbCompatibleText.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tssbCompatibleText.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.tssbCompatibleText, "tssbCompatibleText")
        Me.tssbCompatibleText.Margin = New System.Windows.Forms.Padding(1)
        Me.tssbCompatibleText.Name = ""
        Me.tssbCompatibleText.ShowDropDownArrow = False
        'tlpMaster
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.ColumnCount = 2 ' the table's layout (LayoutSettings) stands in no resource
        Me.tlpMaster.RowCount = 1
        Me.tlpMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 300.0!))
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrintPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMaster.Controls.Add(Me.splitData, 1, 0)
        Me.tlpMaster.Controls.Add(Me.PrintPreview, 0, 0)
        Me.tlpMaster.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.NativeHelp"), Boolean))
        'splitData
        resources.ApplyResources(Me.splitData, "splitData")
        Me.splitData.CanCollapseByMouse = True
        Me.splitData.Cursor = System.Windows.Forms.Cursors.Default
        Me.splitData.DoInit = False
#If False Then ' WPSplitContainer.Name is read-only
        Me.splitData.Name = ""
#End If
        'splitData.Panel1
        resources.ApplyResources(Me.splitData.Panel1, "splitData.Panel1")
        Me.splitData.Panel1.Controls.Add(Me.tlpElements)
        Me.HelpProvider.SetShowHelp(Me.splitData.Panel1, CType(resources.GetObject("splitData.Panel1.NativeHelp"), Boolean))
        'splitData.Panel2
        resources.ApplyResources(Me.splitData.Panel2, "splitData.Panel2")
        Me.splitData.Panel2.Controls.Add(Me.tlpOptions)
        Me.HelpProvider.SetShowHelp(Me.splitData.Panel2, CType(resources.GetObject("splitData.Panel2.NativeHelp"), Boolean))
        Me.HelpProvider.SetShowHelp(Me.splitData, CType(resources.GetObject("splitData.NativeHelp"), Boolean))
        'tlpElements
        resources.ApplyResources(Me.tlpElements, "tlpElements")
        Me.tlpElements.ColumnCount = 2
        Me.tlpElements.RowCount = 8
        Me.tlpElements.Controls.Add(Me.labElements, 0, 2)
        Me.tlpElements.Controls.Add(Me.btnFigureEdit, 1, 4)
        Me.tlpElements.Controls.Add(Me.btnRemoveElement, 1, 3)
        Me.tlpElements.Controls.Add(Me.btnFigureUp, 1, 5)
        Me.tlpElements.Controls.Add(Me.treeElements, 0, 3)
        Me.tlpElements.Controls.Add(Me.btnFigureDn, 1, 6)
        Me.tlpElements.Controls.Add(Me.btnGroup, 1, 7)
        Me.tlpElements.Controls.Add(Me.tableBasic, 0, 0)
        Me.tlpElements.Controls.Add(Me.tableCoordinates, 0, 1)
        Me.tlpElements.Name = ""
        Me.tlpElements.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HelpProvider.SetShowHelp(Me.tlpElements, CType(resources.GetObject("tlpElements.NativeHelp"), Boolean))
        'labElements
        resources.ApplyResources(Me.labElements, "labElements")
        Me.labElements.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labElements, CType(resources.GetObject("labElements.NativeHelp"), Boolean))
        'btnFigureEdit
        Me.btnFigureEdit.BackColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnFigureEdit, resources.GetString("btnFigureEdit.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFigureEdit, CType(resources.GetObject("btnFigureEdit.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnFigureEdit.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFigureEdit.Image = Global.My.Resources.Icons_16x16.write
        resources.ApplyResources(Me.btnFigureEdit, "btnFigureEdit")
        Me.btnFigureEdit.Name = ""
        Me.btnFigureEdit.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFigureEdit, CType(resources.GetObject("btnFigureEdit.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnFigureEdit, resources.GetString("btnFigureEdit.ToolTip"))
        Me.btnFigureEdit.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFigureEdit.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFigureEdit.UseVisualStyleBackColor = False
        'btnRemoveElement
        Me.btnRemoveElement.BackColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnRemoveElement, resources.GetString("btnRemoveElement.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnRemoveElement, CType(resources.GetObject("btnRemoveElement.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnRemoveElement.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnRemoveElement.Image = Global.My.Resources.Icons_16x16.del
        resources.ApplyResources(Me.btnRemoveElement, "btnRemoveElement")
        Me.btnRemoveElement.Name = ""
        Me.btnRemoveElement.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnRemoveElement, CType(resources.GetObject("btnRemoveElement.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnRemoveElement, resources.GetString("btnRemoveElement.ToolTip"))
        Me.btnRemoveElement.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnRemoveElement.UserResize = New System.Drawing.Size(0, 0)
        Me.btnRemoveElement.UseVisualStyleBackColor = False
        'btnFigureUp
        Me.btnFigureUp.BackColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnFigureUp, resources.GetString("btnFigureUp.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFigureUp, CType(resources.GetObject("btnFigureUp.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnFigureUp.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFigureUp.Image = Global.My.Resources.Icons_16x16.BlackUp
        resources.ApplyResources(Me.btnFigureUp, "btnFigureUp")
        Me.btnFigureUp.Name = ""
        Me.btnFigureUp.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFigureUp, CType(resources.GetObject("btnFigureUp.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnFigureUp, resources.GetString("btnFigureUp.ToolTip"))
        Me.btnFigureUp.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFigureUp.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFigureUp.UseVisualStyleBackColor = False
        'treeElements
        resources.ApplyResources(Me.treeElements, "treeElements")
        Me.treeElements.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.treeElements.ExtendedSelection = True
        Me.treeElements.FullRowSelect = True
        Me.HelpProvider.SetHelpKeyword(Me.treeElements, resources.GetString("treeElements.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.treeElements, CType(resources.GetObject("treeElements.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.treeElements.HideSelection = False
        Me.treeElements.HotTracking = True
        Me.treeElements.LabelEdit = True
        Me.treeElements.Name = ""
        Me.tlpElements.SetRowSpan(Me.treeElements, 5)
        Me.HelpProvider.SetShowHelp(Me.treeElements, CType(resources.GetObject("treeElements.NativeHelp"), Boolean))
        Me.treeElements.ThreeState = False
        'btnFigureDn
        Me.btnFigureDn.BackColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnFigureDn, resources.GetString("btnFigureDn.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFigureDn, CType(resources.GetObject("btnFigureDn.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnFigureDn.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFigureDn.Image = Global.My.Resources.Icons_16x16.BlackDn
        resources.ApplyResources(Me.btnFigureDn, "btnFigureDn")
        Me.btnFigureDn.Name = ""
        Me.btnFigureDn.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFigureDn, CType(resources.GetObject("btnFigureDn.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnFigureDn, resources.GetString("btnFigureDn.ToolTip"))
        Me.btnFigureDn.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFigureDn.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFigureDn.UseVisualStyleBackColor = False
        'btnGroup
        Me.btnGroup.BackColor = System.Drawing.Color.White
        Me.btnGroup.CheckedColor = System.Drawing.Color.ForestGreen
        Me.HelpProvider.SetHelpKeyword(Me.btnGroup, resources.GetString("btnGroup.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnGroup, CType(resources.GetObject("btnGroup.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnGroup.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnGroup, "btnGroup")
        Me.btnGroup.Name = ""
        Me.btnGroup.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnGroup, CType(resources.GetObject("btnGroup.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnGroup, resources.GetString("btnGroup.ToolTip"))
        Me.btnGroup.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnGroup.UserResize = New System.Drawing.Size(0, 0)
        Me.btnGroup.UseVisualStyleBackColor = False
        'tableBasic
        resources.ApplyResources(Me.tableBasic, "tableBasic")
        Me.tableBasic.ColumnCount = 3
        Me.tableBasic.RowCount = 2
        Me.tlpElements.SetColumnSpan(Me.tableBasic, 2)
        Me.tableBasic.Controls.Add(Me.cmbUnit, 1, 0)
        Me.tableBasic.Controls.Add(Me.labOrigin, 0, 1)
        Me.tableBasic.Controls.Add(Me.tblOrigin, 1, 1)
        Me.tableBasic.Controls.Add(Me.tblBoundRelevation, 2, 1)
        Me.tableBasic.Controls.Add(Me.labUnit, 0, 0)
        Me.tableBasic.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tableBasic, CType(resources.GetObject("tableBasic.NativeHelp"), Boolean))
        'cmbUnit
        resources.ApplyResources(Me.cmbUnit, "cmbUnit")
        Me.cmbUnit.BackColor = System.Drawing.Color.White
        Me.tableBasic.SetColumnSpan(Me.cmbUnit, 2)
        Me.cmbUnit.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbUnit.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbUnit, resources.GetString("cmbUnit.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbUnit, CType(resources.GetObject("cmbUnit.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbUnit.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbUnit.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbUnit.Items.AddRange(New Object() {resources.GetString("cmbUnit.Items"), resources.GetString("cmbUnit.Items1"), resources.GetString("cmbUnit.Items2"), resources.GetString("cmbUnit.Items3")})
        Me.cmbUnit.Name = "cmbUnit"
        Me.cmbUnit.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbUnit, CType(resources.GetObject("cmbUnit.NativeHelp"), Boolean))
        Me.cmbUnit.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbUnit, resources.GetString("cmbUnit.ToolTip"))
        'labOrigin
        resources.ApplyResources(Me.labOrigin, "labOrigin")
        Me.labOrigin.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labOrigin, CType(resources.GetObject("labOrigin.NativeHelp"), Boolean))
        'tblOrigin
        resources.ApplyResources(Me.tblOrigin, "tblOrigin")
        Me.tblOrigin.ColumnCount = 3 ' the table's layout (LayoutSettings) stands in no resource
        Me.tblOrigin.RowCount = 3
        Me.tblOrigin.Controls.Add(Me.radOL, 0, 0)
        Me.tblOrigin.Controls.Add(Me.radOM, 1, 0)
        Me.tblOrigin.Controls.Add(Me.radOR, 2, 0)
        Me.tblOrigin.Controls.Add(Me.radML, 0, 1)
        Me.tblOrigin.Controls.Add(Me.radMM, 1, 1)
        Me.tblOrigin.Controls.Add(Me.radMR, 2, 1)
        Me.tblOrigin.Controls.Add(Me.radUL, 0, 2)
        Me.tblOrigin.Controls.Add(Me.radUM, 1, 2)
        Me.tblOrigin.Controls.Add(Me.radUR, 2, 2)
        Me.HelpProvider.SetHelpKeyword(Me.tblOrigin, resources.GetString("tblOrigin.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tblOrigin, CType(resources.GetObject("tblOrigin.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tblOrigin.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tblOrigin, CType(resources.GetObject("tblOrigin.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tblOrigin, resources.GetString("tblOrigin.ToolTip"))
        'radOL
        resources.ApplyResources(Me.radOL, "radOL")
        Me.radOL.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radOL, CType(resources.GetObject("radOL.NativeHelp"), Boolean))
        Me.radOL.UseVisualStyleBackColor = True
        'radOM
        resources.ApplyResources(Me.radOM, "radOM")
        Me.radOM.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radOM, CType(resources.GetObject("radOM.NativeHelp"), Boolean))
        Me.radOM.UseVisualStyleBackColor = True
        'radOR
        resources.ApplyResources(Me.radOR, "radOR")
        Me.radOR.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radOR, CType(resources.GetObject("radOR.NativeHelp"), Boolean))
        Me.radOR.UseVisualStyleBackColor = True
        'radML
        resources.ApplyResources(Me.radML, "radML")
        Me.radML.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radML, CType(resources.GetObject("radML.NativeHelp"), Boolean))
        Me.radML.UseVisualStyleBackColor = True
        'radMM
        resources.ApplyResources(Me.radMM, "radMM")
        Me.radMM.Checked = True
        Me.radMM.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radMM, CType(resources.GetObject("radMM.NativeHelp"), Boolean))
        Me.radMM.TabStop = True
        Me.radMM.UseVisualStyleBackColor = True
        'radMR
        resources.ApplyResources(Me.radMR, "radMR")
        Me.radMR.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radMR, CType(resources.GetObject("radMR.NativeHelp"), Boolean))
        Me.radMR.UseVisualStyleBackColor = True
        'radUL
        resources.ApplyResources(Me.radUL, "radUL")
        Me.radUL.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radUL, CType(resources.GetObject("radUL.NativeHelp"), Boolean))
        Me.radUL.UseVisualStyleBackColor = True
        'radUM
        resources.ApplyResources(Me.radUM, "radUM")
        Me.radUM.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radUM, CType(resources.GetObject("radUM.NativeHelp"), Boolean))
        Me.radUM.UseVisualStyleBackColor = True
        'radUR
        resources.ApplyResources(Me.radUR, "radUR")
        Me.radUR.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radUR, CType(resources.GetObject("radUR.NativeHelp"), Boolean))
        Me.radUR.UseVisualStyleBackColor = True
        'tblBoundRelevation
        resources.ApplyResources(Me.tblBoundRelevation, "tblBoundRelevation")
        Me.tblBoundRelevation.ColumnCount = 3 ' the table's layout (LayoutSettings) stands in no resource
        Me.tblBoundRelevation.RowCount = 3
        Me.tblBoundRelevation.Controls.Add(Me.radBounds, 2, 0)
        Me.tblBoundRelevation.Controls.Add(Me.radOrigin, 1, 1)
        Me.tblBoundRelevation.Controls.Add(Me.radClientBounds, 0, 2)
        Me.HelpProvider.SetHelpKeyword(Me.tblBoundRelevation, resources.GetString("tblBoundRelevation.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tblBoundRelevation, CType(resources.GetObject("tblBoundRelevation.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tblBoundRelevation.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tblBoundRelevation, CType(resources.GetObject("tblBoundRelevation.NativeHelp"), Boolean))
        'radBounds
        resources.ApplyResources(Me.radBounds, "radBounds")
        Me.radBounds.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radBounds, CType(resources.GetObject("radBounds.NativeHelp"), Boolean))
        Me.radBounds.UseVisualStyleBackColor = True
        'radOrigin
        resources.ApplyResources(Me.radOrigin, "radOrigin")
        Me.radOrigin.Checked = True
        Me.radOrigin.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radOrigin, CType(resources.GetObject("radOrigin.NativeHelp"), Boolean))
        Me.radOrigin.TabStop = True
        Me.radOrigin.UseVisualStyleBackColor = True
        'radClientBounds
        resources.ApplyResources(Me.radClientBounds, "radClientBounds")
        Me.radClientBounds.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radClientBounds, CType(resources.GetObject("radClientBounds.NativeHelp"), Boolean))
        Me.radClientBounds.UseVisualStyleBackColor = True
        'labUnit
        resources.ApplyResources(Me.labUnit, "labUnit")
        Me.labUnit.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labUnit, CType(resources.GetObject("labUnit.NativeHelp"), Boolean))
        'tableCoordinates
        resources.ApplyResources(Me.tableCoordinates, "tableCoordinates")
        Me.tableCoordinates.ColumnCount = 5
        Me.tableCoordinates.RowCount = 6
        Me.tlpElements.SetColumnSpan(Me.tableCoordinates, 2)
        Me.tableCoordinates.Controls.Add(Me.labPosY, 0, 1)
        Me.tableCoordinates.Controls.Add(Me.labWidth, 0, 2)
        Me.tableCoordinates.Controls.Add(Me.labHeight, 0, 3)
        Me.tableCoordinates.Controls.Add(Me.cmbFormat, 2, 4)
        Me.tableCoordinates.Controls.Add(Me.labPosX, 0, 0)
        Me.tableCoordinates.Controls.Add(Me.numPosY, 2, 1)
        Me.tableCoordinates.Controls.Add(Me.numPosX, 2, 0)
        Me.tableCoordinates.Controls.Add(Me.numHeight, 2, 3)
        Me.tableCoordinates.Controls.Add(Me.numWidth, 2, 2)
        Me.tableCoordinates.Controls.Add(Me.btnSizeLock, 1, 2)
        Me.tableCoordinates.Controls.Add(Me.labFormat, 0, 4)
        Me.tableCoordinates.Controls.Add(Me.chkReadOnly, 0, 5)
        Me.tableCoordinates.Controls.Add(Me.btnXCopy, 3, 0)
        Me.tableCoordinates.Controls.Add(Me.btnXPaste, 4, 0)
        Me.tableCoordinates.Controls.Add(Me.btnYCopy, 3, 1)
        Me.tableCoordinates.Controls.Add(Me.btnYPaste, 4, 1)
        Me.tableCoordinates.Controls.Add(Me.btnWidthCopy, 3, 2)
        Me.tableCoordinates.Controls.Add(Me.btnWidthPaste, 4, 2)
        Me.tableCoordinates.Controls.Add(Me.btnHeightCopy, 3, 3)
        Me.tableCoordinates.Controls.Add(Me.btnHeightPaste, 4, 3)
        Me.tableCoordinates.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tableCoordinates, CType(resources.GetObject("tableCoordinates.NativeHelp"), Boolean))
        'labPosY
        resources.ApplyResources(Me.labPosY, "labPosY")
        Me.tableCoordinates.SetColumnSpan(Me.labPosY, 2)
        Me.labPosY.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labPosY, CType(resources.GetObject("labPosY.NativeHelp"), Boolean))
        'labWidth
        resources.ApplyResources(Me.labWidth, "labWidth")
        Me.labWidth.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labWidth, CType(resources.GetObject("labWidth.NativeHelp"), Boolean))
        'labHeight
        resources.ApplyResources(Me.labHeight, "labHeight")
        Me.labHeight.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labHeight, CType(resources.GetObject("labHeight.NativeHelp"), Boolean))
        'cmbFormat
        resources.ApplyResources(Me.cmbFormat, "cmbFormat")
        Me.cmbFormat.BackColor = System.Drawing.Color.White
        Me.tableCoordinates.SetColumnSpan(Me.cmbFormat, 3)
        Me.cmbFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbFormat.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbFormat, resources.GetString("cmbFormat.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbFormat, CType(resources.GetObject("cmbFormat.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbFormat.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbFormat.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbFormat.Items.AddRange(New Object() {resources.GetString("cmbFormat.Items"), resources.GetString("cmbFormat.Items1"), resources.GetString("cmbFormat.Items2"), resources.GetString("cmbFormat.Items3"), resources.GetString("cmbFormat.Items4"), resources.GetString("cmbFormat.Items5"), resources.GetString("cmbFormat.Items6"), resources.GetString("cmbFormat.Items7"), resources.GetString("cmbFormat.Items8"), resources.GetString("cmbFormat.Items9"), resources.GetString("cmbFormat.Items10"), resources.GetString("cmbFormat.Items11"), resources.GetString("cmbFormat.Items12")})
        Me.cmbFormat.Name = ""
        Me.cmbFormat.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbFormat, CType(resources.GetObject("cmbFormat.NativeHelp"), Boolean))
        Me.cmbFormat.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        'labPosX
        resources.ApplyResources(Me.labPosX, "labPosX")
        Me.tableCoordinates.SetColumnSpan(Me.labPosX, 2)
        Me.labPosX.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labPosX.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labPosX, CType(resources.GetObject("labPosX.NativeHelp"), Boolean))
        'numPosY
        resources.ApplyResources(Me.numPosY, "numPosY")
        Me.numPosY.DecimalPlaces = 2
        Me.HelpProvider.SetHelpKeyword(Me.numPosY, resources.GetString("numPosY.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numPosY, CType(resources.GetObject("numPosY.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numPosY.Maximum = New Decimal(New Integer() {1215752192, 23, 0, 0})
        Me.numPosY.Minimum = New Decimal(New Integer() {1215752192, 23, 0, -2147483648})
        Me.numPosY.Name = ""
        Me.HelpProvider.SetShowHelp(Me.numPosY, CType(resources.GetObject("numPosY.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numPosY, resources.GetString("numPosY.ToolTip"))
        'numPosX
        resources.ApplyResources(Me.numPosX, "numPosX")
        Me.numPosX.DecimalPlaces = 2
        Me.HelpProvider.SetHelpKeyword(Me.numPosX, resources.GetString("numPosX.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numPosX, CType(resources.GetObject("numPosX.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numPosX.Maximum = New Decimal(New Integer() {1215752192, 23, 0, 0})
        Me.numPosX.Minimum = New Decimal(New Integer() {1215752192, 23, 0, -2147483648})
        Me.numPosX.Name = ""
        Me.HelpProvider.SetShowHelp(Me.numPosX, CType(resources.GetObject("numPosX.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numPosX, resources.GetString("numPosX.ToolTip"))
        'numHeight
        resources.ApplyResources(Me.numHeight, "numHeight")
        Me.numHeight.DecimalPlaces = 2
        Me.HelpProvider.SetHelpKeyword(Me.numHeight, resources.GetString("numHeight.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numHeight, CType(resources.GetObject("numHeight.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numHeight.Maximum = New Decimal(New Integer() {1215752192, 23, 0, 0})
        Me.numHeight.Name = ""
        Me.HelpProvider.SetShowHelp(Me.numHeight, CType(resources.GetObject("numHeight.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numHeight, resources.GetString("numHeight.ToolTip"))
        'numWidth
        resources.ApplyResources(Me.numWidth, "numWidth")
        Me.numWidth.DecimalPlaces = 2
        Me.HelpProvider.SetHelpKeyword(Me.numWidth, resources.GetString("numWidth.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numWidth, CType(resources.GetObject("numWidth.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numWidth.Maximum = New Decimal(New Integer() {1215752192, 23, 0, 0})
        Me.numWidth.Name = ""
        Me.HelpProvider.SetShowHelp(Me.numWidth, CType(resources.GetObject("numWidth.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numWidth, resources.GetString("numWidth.ToolTip"))
        'btnSizeLock
        resources.ApplyResources(Me.btnSizeLock, "btnSizeLock")
        Me.btnSizeLock.BackColor = System.Drawing.SystemColors.Control
        Me.btnSizeLock.Checked = True
        Me.btnSizeLock.CheckedColor = System.Drawing.Color.ForestGreen
        Me.btnSizeLock.CheckOnClick = True
        Me.btnSizeLock.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HelpProvider.SetHelpKeyword(Me.btnSizeLock, resources.GetString("btnSizeLock.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnSizeLock, CType(resources.GetObject("btnSizeLock.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnSizeLock.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnSizeLock.Image = Global.My.Resources.Icons_16x16.Lock12
        Me.btnSizeLock.Name = ""
        Me.btnSizeLock.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.tableCoordinates.SetRowSpan(Me.btnSizeLock, 2)
        Me.HelpProvider.SetShowHelp(Me.btnSizeLock, CType(resources.GetObject("btnSizeLock.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnSizeLock, resources.GetString("btnSizeLock.ToolTip"))
        Me.btnSizeLock.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnSizeLock.UserResize = New System.Drawing.Size(0, 0)
        Me.btnSizeLock.UseVisualStyleBackColor = False
        'labFormat
        resources.ApplyResources(Me.labFormat, "labFormat")
        Me.labFormat.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labFormat, CType(resources.GetObject("labFormat.NativeHelp"), Boolean))
        'chkReadOnly
        resources.ApplyResources(Me.chkReadOnly, "chkReadOnly")
        Me.tableCoordinates.SetColumnSpan(Me.chkReadOnly, 5)
        Me.HelpProvider.SetHelpKeyword(Me.chkReadOnly, resources.GetString("chkReadOnly.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkReadOnly, CType(resources.GetObject("chkReadOnly.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkReadOnly.Name = ""
        Me.HelpProvider.SetShowHelp(Me.chkReadOnly, CType(resources.GetObject("chkReadOnly.NativeHelp"), Boolean))
        Me.chkReadOnly.UseVisualStyleBackColor = True
        'btnXCopy
        resources.ApplyResources(Me.btnXCopy, "btnXCopy")
        Me.btnXCopy.BackColor = System.Drawing.Color.White
        Me.btnXCopy.CheckedColor = System.Drawing.Color.ForestGreen
        Me.btnXCopy.CheckOnClick = True
        Me.HelpProvider.SetHelpKeyword(Me.btnXCopy, resources.GetString("btnXCopy.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnXCopy, CType(resources.GetObject("btnXCopy.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnXCopy.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnXCopy.Name = ""
        Me.btnXCopy.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnXCopy, CType(resources.GetObject("btnXCopy.NativeHelp"), Boolean))
        Me.btnXCopy.StretchImage = True
        Me.btnXCopy.TabStop = False
        Me.btnXCopy.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnXCopy.UserResize = New System.Drawing.Size(0, 0)
        Me.btnXCopy.UseVisualStyleBackColor = False
        'btnXPaste
        resources.ApplyResources(Me.btnXPaste, "btnXPaste")
        Me.btnXPaste.BackColor = System.Drawing.Color.ForestGreen
        Me.HelpProvider.SetHelpKeyword(Me.btnXPaste, resources.GetString("btnXPaste.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnXPaste, CType(resources.GetObject("btnXPaste.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnXPaste.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnXPaste.Name = ""
        Me.btnXPaste.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnXPaste, CType(resources.GetObject("btnXPaste.NativeHelp"), Boolean))
        Me.btnXPaste.StretchImage = True
        Me.btnXPaste.TabStop = False
        Me.btnXPaste.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnXPaste.UserResize = New System.Drawing.Size(0, 0)
        Me.btnXPaste.UseVisualStyleBackColor = False
        'btnYCopy
        resources.ApplyResources(Me.btnYCopy, "btnYCopy")
        Me.btnYCopy.BackColor = System.Drawing.Color.White
        Me.btnYCopy.CheckedColor = System.Drawing.Color.ForestGreen
        Me.btnYCopy.CheckOnClick = True
        Me.HelpProvider.SetHelpKeyword(Me.btnYCopy, resources.GetString("btnYCopy.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnYCopy, CType(resources.GetObject("btnYCopy.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnYCopy.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnYCopy.Name = ""
        Me.btnYCopy.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnYCopy, CType(resources.GetObject("btnYCopy.NativeHelp"), Boolean))
        Me.btnYCopy.StretchImage = True
        Me.btnYCopy.TabStop = False
        Me.btnYCopy.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnYCopy.UserResize = New System.Drawing.Size(0, 0)
        Me.btnYCopy.UseVisualStyleBackColor = False
        'btnYPaste
        resources.ApplyResources(Me.btnYPaste, "btnYPaste")
        Me.btnYPaste.BackColor = System.Drawing.Color.ForestGreen
        Me.HelpProvider.SetHelpKeyword(Me.btnYPaste, resources.GetString("btnYPaste.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnYPaste, CType(resources.GetObject("btnYPaste.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnYPaste.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnYPaste.Name = ""
        Me.btnYPaste.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnYPaste, CType(resources.GetObject("btnYPaste.NativeHelp"), Boolean))
        Me.btnYPaste.StretchImage = True
        Me.btnYPaste.TabStop = False
        Me.btnYPaste.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnYPaste.UserResize = New System.Drawing.Size(0, 0)
        Me.btnYPaste.UseVisualStyleBackColor = False
        'btnWidthCopy
        resources.ApplyResources(Me.btnWidthCopy, "btnWidthCopy")
        Me.btnWidthCopy.BackColor = System.Drawing.Color.White
        Me.btnWidthCopy.CheckedColor = System.Drawing.Color.ForestGreen
        Me.btnWidthCopy.CheckOnClick = True
        Me.HelpProvider.SetHelpKeyword(Me.btnWidthCopy, resources.GetString("btnWidthCopy.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnWidthCopy, CType(resources.GetObject("btnWidthCopy.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnWidthCopy.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnWidthCopy.Name = ""
        Me.btnWidthCopy.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnWidthCopy, CType(resources.GetObject("btnWidthCopy.NativeHelp"), Boolean))
        Me.btnWidthCopy.StretchImage = True
        Me.btnWidthCopy.TabStop = False
        Me.btnWidthCopy.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnWidthCopy.UserResize = New System.Drawing.Size(0, 0)
        Me.btnWidthCopy.UseVisualStyleBackColor = False
        'btnWidthPaste
        resources.ApplyResources(Me.btnWidthPaste, "btnWidthPaste")
        Me.btnWidthPaste.BackColor = System.Drawing.Color.ForestGreen
        Me.HelpProvider.SetHelpKeyword(Me.btnWidthPaste, resources.GetString("btnWidthPaste.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnWidthPaste, CType(resources.GetObject("btnWidthPaste.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnWidthPaste.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnWidthPaste.Name = ""
        Me.btnWidthPaste.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnWidthPaste, CType(resources.GetObject("btnWidthPaste.NativeHelp"), Boolean))
        Me.btnWidthPaste.StretchImage = True
        Me.btnWidthPaste.TabStop = False
        Me.btnWidthPaste.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnWidthPaste.UserResize = New System.Drawing.Size(0, 0)
        Me.btnWidthPaste.UseVisualStyleBackColor = False
        'btnHeightCopy
        resources.ApplyResources(Me.btnHeightCopy, "btnHeightCopy")
        Me.btnHeightCopy.BackColor = System.Drawing.Color.White
        Me.btnHeightCopy.CheckedColor = System.Drawing.Color.ForestGreen
        Me.btnHeightCopy.CheckOnClick = True
        Me.HelpProvider.SetHelpKeyword(Me.btnHeightCopy, resources.GetString("btnHeightCopy.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnHeightCopy, CType(resources.GetObject("btnHeightCopy.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnHeightCopy.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnHeightCopy.Name = ""
        Me.btnHeightCopy.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnHeightCopy, CType(resources.GetObject("btnHeightCopy.NativeHelp"), Boolean))
        Me.btnHeightCopy.StretchImage = True
        Me.btnHeightCopy.TabStop = False
        Me.btnHeightCopy.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnHeightCopy.UserResize = New System.Drawing.Size(0, 0)
        Me.btnHeightCopy.UseVisualStyleBackColor = False
        'btnHeightPaste
        resources.ApplyResources(Me.btnHeightPaste, "btnHeightPaste")
        Me.btnHeightPaste.BackColor = System.Drawing.Color.ForestGreen
        Me.HelpProvider.SetHelpKeyword(Me.btnHeightPaste, resources.GetString("btnHeightPaste.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnHeightPaste, CType(resources.GetObject("btnHeightPaste.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnHeightPaste.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnHeightPaste.Name = ""
        Me.btnHeightPaste.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnHeightPaste, CType(resources.GetObject("btnHeightPaste.NativeHelp"), Boolean))
        Me.btnHeightPaste.StretchImage = True
        Me.btnHeightPaste.TabStop = False
        Me.btnHeightPaste.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnHeightPaste.UserResize = New System.Drawing.Size(0, 0)
        Me.btnHeightPaste.UseVisualStyleBackColor = False
        'tlpOptions
        resources.ApplyResources(Me.tlpOptions, "tlpOptions")
        Me.tlpOptions.ColumnCount = 1
        Me.tlpOptions.RowCount = 4
        Me.tlpOptions.Controls.Add(Me.grpPicture, 0, 2)
        Me.tlpOptions.Controls.Add(Me.grpRectangle, 0, 1)
        Me.tlpOptions.Controls.Add(Me.grpText, 0, 0)
        Me.tlpOptions.Controls.Add(Me.grpGroup, 0, 3)
        Me.tlpOptions.Name = ""
        Me.tlpOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HelpProvider.SetShowHelp(Me.tlpOptions, CType(resources.GetObject("tlpOptions.NativeHelp"), Boolean))
        'grpPicture
        resources.ApplyResources(Me.grpPicture, "grpPicture")
        Me.grpPicture.BorderColor = System.Drawing.Color.Gold
        Me.grpPicture.BorderWidth = 3
        Me.grpPicture.Controls.Add(Me.tablePicture)
        Me.grpPicture.DoInit = False
        Me.grpPicture.DoInitNow = False
        Me.HelpProvider.SetHelpKeyword(Me.grpPicture, resources.GetString("grpPicture.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpPicture, CType(resources.GetObject("grpPicture.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpPicture.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpPicture.Name = ""
        Me.HelpProvider.SetShowHelp(Me.grpPicture, CType(resources.GetObject("grpPicture.NativeHelp"), Boolean))
        Me.grpPicture.TabStop = False
        Me.grpPicture.Text3D = WPGroupControl.Text3DDirection.LowerRight
        'tablePicture
        resources.ApplyResources(Me.tablePicture, "tablePicture")
        Me.tablePicture.ColumnCount = 2
        Me.tablePicture.RowCount = 4
        Me.tablePicture.Controls.Add(Me.labImageViewStyle, 0, 0)
        Me.tablePicture.Controls.Add(Me.labSkaleFactor, 0, 1)
        Me.tablePicture.Controls.Add(Me.numPictureScale, 1, 1)
        Me.tablePicture.Controls.Add(Me.cmbViewStyle, 1, 0)
        Me.tablePicture.Controls.Add(Me.labPictureRotate, 0, 2)
        Me.tablePicture.Controls.Add(Me.trkRotate, 1, 2)
        Me.tablePicture.Controls.Add(Me.chkRectangleTemplate, 0, 3)
        Me.tablePicture.Controls.Add(Me.btnPictureDelete, 1, 3)
        Me.HelpProvider.SetHelpKeyword(Me.tablePicture, resources.GetString("tablePicture.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tablePicture, CType(resources.GetObject("tablePicture.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tablePicture.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tablePicture, CType(resources.GetObject("tablePicture.NativeHelp"), Boolean))
        'labImageViewStyle
        resources.ApplyResources(Me.labImageViewStyle, "labImageViewStyle")
        Me.labImageViewStyle.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labImageViewStyle, CType(resources.GetObject("labImageViewStyle.NativeHelp"), Boolean))
        'labSkaleFactor
        resources.ApplyResources(Me.labSkaleFactor, "labSkaleFactor")
        Me.labSkaleFactor.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labSkaleFactor, CType(resources.GetObject("labSkaleFactor.NativeHelp"), Boolean))
        'numPictureScale
        resources.ApplyResources(Me.numPictureScale, "numPictureScale")
        Me.numPictureScale.DecimalPlaces = 2
        Me.HelpProvider.SetHelpKeyword(Me.numPictureScale, resources.GetString("numPictureScale.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numPictureScale, CType(resources.GetObject("numPictureScale.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numPictureScale.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numPictureScale.Maximum = New Decimal(New Integer() {1410065408, 2, 0, 0})
        Me.numPictureScale.Minimum = New Decimal(New Integer() {1, 0, 0, 720896})
        Me.numPictureScale.Name = ""
        Me.HelpProvider.SetShowHelp(Me.numPictureScale, CType(resources.GetObject("numPictureScale.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numPictureScale, resources.GetString("numPictureScale.ToolTip"))
        Me.numPictureScale.Value = New Decimal(New Integer() {1, 0, 0, 0})
        'cmbViewStyle
        resources.ApplyResources(Me.cmbViewStyle, "cmbViewStyle")
        Me.cmbViewStyle.BackColor = System.Drawing.Color.White
        Me.cmbViewStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbViewStyle.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbViewStyle, resources.GetString("cmbViewStyle.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbViewStyle, CType(resources.GetObject("cmbViewStyle.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbViewStyle.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbViewStyle.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbViewStyle.Items.AddRange(New Object() {resources.GetString("cmbViewStyle.Items"), resources.GetString("cmbViewStyle.Items1"), resources.GetString("cmbViewStyle.Items2"), resources.GetString("cmbViewStyle.Items3")})
        Me.cmbViewStyle.Name = ""
        Me.cmbViewStyle.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbViewStyle, CType(resources.GetObject("cmbViewStyle.NativeHelp"), Boolean))
        Me.cmbViewStyle.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbViewStyle, resources.GetString("cmbViewStyle.ToolTip"))
        'labPictureRotate
        resources.ApplyResources(Me.labPictureRotate, "labPictureRotate")
        Me.labPictureRotate.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labPictureRotate, CType(resources.GetObject("labPictureRotate.NativeHelp"), Boolean))
        'trkRotate
        resources.ApplyResources(Me.trkRotate, "trkRotate")
        Me.HelpProvider.SetHelpKeyword(Me.trkRotate, resources.GetString("trkRotate.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.trkRotate, CType(resources.GetObject("trkRotate.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.trkRotate.LargeChange = 1
        Me.trkRotate.Maximum = 3
        Me.trkRotate.Name = ""
        Me.HelpProvider.SetShowHelp(Me.trkRotate, CType(resources.GetObject("trkRotate.NativeHelp"), Boolean))
        'chkRectangleTemplate
        resources.ApplyResources(Me.chkRectangleTemplate, "chkRectangleTemplate")
        Me.HelpProvider.SetHelpKeyword(Me.chkRectangleTemplate, resources.GetString("chkRectangleTemplate.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkRectangleTemplate, CType(resources.GetObject("chkRectangleTemplate.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkRectangleTemplate.Name = ""
        Me.HelpProvider.SetShowHelp(Me.chkRectangleTemplate, CType(resources.GetObject("chkRectangleTemplate.NativeHelp"), Boolean))
        Me.chkRectangleTemplate.UseVisualStyleBackColor = True
        'btnPictureDelete
        resources.ApplyResources(Me.btnPictureDelete, "btnPictureDelete")
        Me.btnPictureDelete.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnPictureDelete, resources.GetString("btnPictureDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnPictureDelete, CType(resources.GetObject("btnPictureDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnPictureDelete.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnPictureDelete.Name = ""
        Me.btnPictureDelete.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnPictureDelete, CType(resources.GetObject("btnPictureDelete.NativeHelp"), Boolean))
        Me.btnPictureDelete.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnPictureDelete.UserResize = New System.Drawing.Size(0, 0)
        Me.btnPictureDelete.UseVisualStyleBackColor = False
        'grpRectangle
        resources.ApplyResources(Me.grpRectangle, "grpRectangle")
        Me.grpRectangle.BorderColor = System.Drawing.Color.Maroon
        Me.grpRectangle.BorderWidth = 3
        Me.grpRectangle.Controls.Add(Me.tableRectangle)
        Me.grpRectangle.DoInit = False
        Me.grpRectangle.DoInitNow = False
        Me.grpRectangle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpRectangle.HeaderTextColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.grpRectangle, resources.GetString("grpRectangle.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpRectangle, CType(resources.GetObject("grpRectangle.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpRectangle.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpRectangle.Name = ""
        Me.HelpProvider.SetShowHelp(Me.grpRectangle, CType(resources.GetObject("grpRectangle.NativeHelp"), Boolean))
        Me.grpRectangle.TabStop = False
        Me.grpRectangle.Text3D = WPGroupControl.Text3DDirection.UpperLeft
        'tableRectangle
        resources.ApplyResources(Me.tableRectangle, "tableRectangle")
        Me.tableRectangle.ColumnCount = 2
        Me.tableRectangle.RowCount = 8
        Me.tableRectangle.Controls.Add(Me.labFillColor, 0, 0)
        Me.tableRectangle.Controls.Add(Me.cmbRectangleFrameType, 1, 3)
        Me.tableRectangle.Controls.Add(Me.labRectanlgeThickness, 0, 1)
        Me.tableRectangle.Controls.Add(Me.numRectanlgeThickness, 1, 1)
        Me.tableRectangle.Controls.Add(Me.labRectangleAngle, 0, 2)
        Me.tableRectangle.Controls.Add(Me.trkRectangleRotate, 1, 2)
        Me.tableRectangle.Controls.Add(Me.labRectangleFrameType, 0, 3)
        Me.tableRectangle.Controls.Add(Me.labVerlauf, 0, 4)
        Me.tableRectangle.Controls.Add(Me.cmbGradientType, 1, 4)
        Me.tableRectangle.Controls.Add(Me.labSchraffur, 0, 5)
        Me.tableRectangle.Controls.Add(Me.cmbHatchType, 1, 5)
        Me.tableRectangle.Controls.Add(Me.labForeColor, 0, 6)
        Me.tableRectangle.Controls.Add(Me.cmbForeColor, 1, 6)
        Me.tableRectangle.Controls.Add(Me.labBackColor, 0, 7)
        Me.tableRectangle.Controls.Add(Me.cmbBackColor, 1, 7)
        Me.tableRectangle.Controls.Add(Me.cmbFillColor, 1, 0)
        Me.tableRectangle.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tableRectangle, CType(resources.GetObject("tableRectangle.NativeHelp"), Boolean))
        'labFillColor
        resources.ApplyResources(Me.labFillColor, "labFillColor")
        Me.labFillColor.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labFillColor, CType(resources.GetObject("labFillColor.NativeHelp"), Boolean))
        'cmbRectangleFrameType
        resources.ApplyResources(Me.cmbRectangleFrameType, "cmbRectangleFrameType")
        Me.cmbRectangleFrameType.BackColor = System.Drawing.Color.White
        Me.cmbRectangleFrameType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbRectangleFrameType.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbRectangleFrameType, resources.GetString("cmbRectangleFrameType.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbRectangleFrameType, CType(resources.GetObject("cmbRectangleFrameType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbRectangleFrameType.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbRectangleFrameType.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbRectangleFrameType.Name = ""
        Me.cmbRectangleFrameType.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbRectangleFrameType, CType(resources.GetObject("cmbRectangleFrameType.NativeHelp"), Boolean))
        Me.cmbRectangleFrameType.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        'labRectanlgeThickness
        resources.ApplyResources(Me.labRectanlgeThickness, "labRectanlgeThickness")
        Me.labRectanlgeThickness.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labRectanlgeThickness, CType(resources.GetObject("labRectanlgeThickness.NativeHelp"), Boolean))
        'numRectanlgeThickness
        resources.ApplyResources(Me.numRectanlgeThickness, "numRectanlgeThickness")
        Me.numRectanlgeThickness.DecimalPlaces = 2
        Me.HelpProvider.SetHelpKeyword(Me.numRectanlgeThickness, resources.GetString("numRectanlgeThickness.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numRectanlgeThickness, CType(resources.GetObject("numRectanlgeThickness.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numRectanlgeThickness.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numRectanlgeThickness.Maximum = New Decimal(New Integer() {1215752192, 23, 0, 0})
        Me.numRectanlgeThickness.Name = ""
        Me.HelpProvider.SetShowHelp(Me.numRectanlgeThickness, CType(resources.GetObject("numRectanlgeThickness.NativeHelp"), Boolean))
        'labRectangleAngle
        resources.ApplyResources(Me.labRectangleAngle, "labRectangleAngle")
        Me.labRectangleAngle.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labRectangleAngle, CType(resources.GetObject("labRectangleAngle.NativeHelp"), Boolean))
        'trkRectangleRotate
        resources.ApplyResources(Me.trkRectangleRotate, "trkRectangleRotate")
        Me.HelpProvider.SetHelpKeyword(Me.trkRectangleRotate, resources.GetString("trkRectangleRotate.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.trkRectangleRotate, CType(resources.GetObject("trkRectangleRotate.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.trkRectangleRotate.LargeChange = 1
        Me.trkRectangleRotate.Maximum = 3
        Me.trkRectangleRotate.Name = ""
        Me.HelpProvider.SetShowHelp(Me.trkRectangleRotate, CType(resources.GetObject("trkRectangleRotate.NativeHelp"), Boolean))
        'labRectangleFrameType
        resources.ApplyResources(Me.labRectangleFrameType, "labRectangleFrameType")
        Me.labRectangleFrameType.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labRectangleFrameType, CType(resources.GetObject("labRectangleFrameType.NativeHelp"), Boolean))
        'labVerlauf
        resources.ApplyResources(Me.labVerlauf, "labVerlauf")
        Me.labVerlauf.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labVerlauf, CType(resources.GetObject("labVerlauf.NativeHelp"), Boolean))
        'cmbGradientType
        resources.ApplyResources(Me.cmbGradientType, "cmbGradientType")
        Me.cmbGradientType.BackColor = System.Drawing.Color.White
        Me.cmbGradientType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbGradientType.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbGradientType, resources.GetString("cmbGradientType.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbGradientType, CType(resources.GetObject("cmbGradientType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbGradientType.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbGradientType.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbGradientType.Name = ""
        Me.cmbGradientType.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbGradientType, CType(resources.GetObject("cmbGradientType.NativeHelp"), Boolean))
        Me.cmbGradientType.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        'labSchraffur
        resources.ApplyResources(Me.labSchraffur, "labSchraffur")
        Me.labSchraffur.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labSchraffur, CType(resources.GetObject("labSchraffur.NativeHelp"), Boolean))
        'cmbHatchType
        resources.ApplyResources(Me.cmbHatchType, "cmbHatchType")
        Me.cmbHatchType.BackColor = System.Drawing.Color.White
        Me.cmbHatchType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbHatchType.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbHatchType, resources.GetString("cmbHatchType.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbHatchType, CType(resources.GetObject("cmbHatchType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbHatchType.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbHatchType.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbHatchType.Name = ""
        Me.cmbHatchType.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbHatchType, CType(resources.GetObject("cmbHatchType.NativeHelp"), Boolean))
        Me.cmbHatchType.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        'labForeColor
        resources.ApplyResources(Me.labForeColor, "labForeColor")
        Me.labForeColor.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labForeColor, CType(resources.GetObject("labForeColor.NativeHelp"), Boolean))
        'cmbForeColor
        resources.ApplyResources(Me.cmbForeColor, "cmbForeColor")
        Me.cmbForeColor.BackColor = System.Drawing.Color.White
        Me.cmbForeColor.CurrentColor = System.Drawing.Color.Empty
        Me.cmbForeColor.DisplayMember = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cmbForeColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbForeColor.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbForeColor, resources.GetString("cmbForeColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbForeColor, CType(resources.GetObject("cmbForeColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbForeColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbForeColor.ImagePlaceWidth = 25
        Me.cmbForeColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbForeColor.Name = ""
        Me.cmbForeColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbForeColor, CType(resources.GetObject("cmbForeColor.NativeHelp"), Boolean))
        Me.cmbForeColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.cmbForeColor.ViewboxAsBar = False
        'labBackColor
        resources.ApplyResources(Me.labBackColor, "labBackColor")
        Me.labBackColor.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labBackColor, CType(resources.GetObject("labBackColor.NativeHelp"), Boolean))
        'cmbBackColor
        resources.ApplyResources(Me.cmbBackColor, "cmbBackColor")
        Me.cmbBackColor.BackColor = System.Drawing.Color.White
        Me.cmbBackColor.CurrentColor = System.Drawing.Color.Empty
        Me.cmbBackColor.DisplayMember = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cmbBackColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbBackColor.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbBackColor, resources.GetString("cmbBackColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbBackColor, CType(resources.GetObject("cmbBackColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbBackColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbBackColor.ImagePlaceWidth = 25
        Me.cmbBackColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbBackColor.Name = ""
        Me.cmbBackColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbBackColor, CType(resources.GetObject("cmbBackColor.NativeHelp"), Boolean))
        Me.cmbBackColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.cmbBackColor.ViewboxAsBar = False
        'cmbFillColor
        resources.ApplyResources(Me.cmbFillColor, "cmbFillColor")
        Me.cmbFillColor.BackColor = System.Drawing.Color.White
        Me.cmbFillColor.CurrentColor = System.Drawing.Color.Empty
        Me.cmbFillColor.DisplayMember = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cmbFillColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbFillColor.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbFillColor, resources.GetString("cmbFillColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbFillColor, CType(resources.GetObject("cmbFillColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbFillColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbFillColor.ImagePlaceWidth = 25
        Me.cmbFillColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbFillColor.Name = ""
        Me.cmbFillColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbFillColor, CType(resources.GetObject("cmbFillColor.NativeHelp"), Boolean))
        Me.cmbFillColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.cmbFillColor.ViewboxAsBar = False
        'grpText
        resources.ApplyResources(Me.grpText, "grpText")
        Me.grpText.BorderColor = System.Drawing.Color.Black
        Me.grpText.BorderWidth = 3
        Me.grpText.Controls.Add(Me.tableText)
        Me.grpText.DoInit = False
        Me.grpText.DoInitNow = False
        Me.grpText.HeaderTextColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.grpText, resources.GetString("grpText.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpText, CType(resources.GetObject("grpText.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpText.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpText.Name = ""
        Me.HelpProvider.SetShowHelp(Me.grpText, CType(resources.GetObject("grpText.NativeHelp"), Boolean))
        Me.grpText.TabStop = False
        Me.grpText.Text3D = WPGroupControl.Text3DDirection.UpperLeft
        'tableText
        resources.ApplyResources(Me.tableText, "tableText")
        Me.tableText.ColumnCount = 2
        Me.tableText.RowCount = 9
        Me.tableText.Controls.Add(Me.labText, 0, 0)
        Me.tableText.Controls.Add(Me.labTextForeColor, 0, 3)
        Me.tableText.Controls.Add(Me.numTextFontSize, 1, 7)
        Me.tableText.Controls.Add(Me.cmbTextTextColor, 1, 3)
        Me.tableText.Controls.Add(Me.trkTextTransparency, 1, 4)
        Me.tableText.Controls.Add(Me.labFont, 0, 6)
        Me.tableText.Controls.Add(Me.cmbTextFont, 1, 6)
        Me.tableText.Controls.Add(Me.labTextPosition, 0, 2)
        Me.tableText.Controls.Add(Me.labFontSize, 0, 7)
        Me.tableText.Controls.Add(Me.tblTextPosition, 1, 2)
        Me.tableText.Controls.Add(Me.labTextTransparency, 0, 4)
        Me.tableText.Controls.Add(Me.labTextRotate, 0, 5)
        Me.tableText.Controls.Add(Me.trkTextAngle, 1, 5)
        Me.tableText.Controls.Add(Me.labTextServer, 0, 8)
        Me.tableText.Controls.Add(Me.tlpTextServer, 1, 8)
        Me.tableText.Controls.Add(Me.tlpTextField, 0, 1)
        Me.tableText.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tableText, CType(resources.GetObject("tableText.NativeHelp"), Boolean))
        'labText
        resources.ApplyResources(Me.labText, "labText")
        Me.labText.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labText, CType(resources.GetObject("labText.NativeHelp"), Boolean))
        'labTextForeColor
        resources.ApplyResources(Me.labTextForeColor, "labTextForeColor")
        Me.labTextForeColor.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labTextForeColor, CType(resources.GetObject("labTextForeColor.NativeHelp"), Boolean))
        'numTextFontSize
        resources.ApplyResources(Me.numTextFontSize, "numTextFontSize")
        Me.numTextFontSize.DecimalPlaces = 2
        Me.HelpProvider.SetHelpKeyword(Me.numTextFontSize, resources.GetString("numTextFontSize.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numTextFontSize, CType(resources.GetObject("numTextFontSize.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numTextFontSize.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numTextFontSize.Maximum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.numTextFontSize.Name = ""
        Me.HelpProvider.SetShowHelp(Me.numTextFontSize, CType(resources.GetObject("numTextFontSize.NativeHelp"), Boolean))
        'cmbTextTextColor
        resources.ApplyResources(Me.cmbTextTextColor, "cmbTextTextColor")
        Me.cmbTextTextColor.BackColor = System.Drawing.Color.White
        Me.cmbTextTextColor.CurrentColor = System.Drawing.Color.Empty
        Me.cmbTextTextColor.DisplayMember = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cmbTextTextColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbTextTextColor.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbTextTextColor, resources.GetString("cmbTextTextColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbTextTextColor, CType(resources.GetObject("cmbTextTextColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbTextTextColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbTextTextColor.ImagePlaceWidth = 25
        Me.cmbTextTextColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbTextTextColor.Name = ""
        Me.cmbTextTextColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbTextTextColor, CType(resources.GetObject("cmbTextTextColor.NativeHelp"), Boolean))
        Me.cmbTextTextColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.cmbTextTextColor.ViewboxAsBar = False
        'trkTextTransparency
        resources.ApplyResources(Me.trkTextTransparency, "trkTextTransparency")
        Me.HelpProvider.SetHelpKeyword(Me.trkTextTransparency, resources.GetString("trkTextTransparency.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.trkTextTransparency, CType(resources.GetObject("trkTextTransparency.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.trkTextTransparency.LargeChange = 1
        Me.trkTextTransparency.Maximum = 255
        Me.trkTextTransparency.Name = ""
        Me.HelpProvider.SetShowHelp(Me.trkTextTransparency, CType(resources.GetObject("trkTextTransparency.NativeHelp"), Boolean))
        'labFont
        resources.ApplyResources(Me.labFont, "labFont")
        Me.labFont.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labFont, CType(resources.GetObject("labFont.NativeHelp"), Boolean))
        'cmbTextFont
        resources.ApplyResources(Me.cmbTextFont, "cmbTextFont")
        Me.cmbTextFont.BackColor = System.Drawing.Color.White
        Me.cmbTextFont.DisplayMember = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cmbTextFont.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbTextFont.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbTextFont, resources.GetString("cmbTextFont.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbTextFont, CType(resources.GetObject("cmbTextFont.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbTextFont.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbTextFont.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbTextFont.Name = ""
        Me.cmbTextFont.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbTextFont, CType(resources.GetObject("cmbTextFont.NativeHelp"), Boolean))
        Me.cmbTextFont.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        'labTextPosition
        resources.ApplyResources(Me.labTextPosition, "labTextPosition")
        Me.labTextPosition.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labTextPosition, CType(resources.GetObject("labTextPosition.NativeHelp"), Boolean))
        'labFontSize
        resources.ApplyResources(Me.labFontSize, "labFontSize")
        Me.labFontSize.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labFontSize, CType(resources.GetObject("labFontSize.NativeHelp"), Boolean))
        'tblTextPosition
        resources.ApplyResources(Me.tblTextPosition, "tblTextPosition")
        Me.tblTextPosition.ColumnCount = 3 ' the table's layout (LayoutSettings) stands in no resource
        Me.tblTextPosition.RowCount = 3
        Me.tblTextPosition.Controls.Add(Me.radTextOL, 0, 0)
        Me.tblTextPosition.Controls.Add(Me.radTextOM, 1, 0)
        Me.tblTextPosition.Controls.Add(Me.radTextOR, 2, 0)
        Me.tblTextPosition.Controls.Add(Me.radTextL, 0, 1)
        Me.tblTextPosition.Controls.Add(Me.radTextM, 1, 1)
        Me.tblTextPosition.Controls.Add(Me.radTextR, 2, 1)
        Me.tblTextPosition.Controls.Add(Me.radTextUL, 0, 2)
        Me.tblTextPosition.Controls.Add(Me.radTextUM, 1, 2)
        Me.tblTextPosition.Controls.Add(Me.radTextUR, 2, 2)
        Me.tblTextPosition.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tblTextPosition, CType(resources.GetObject("tblTextPosition.NativeHelp"), Boolean))
        'radTextOL
        resources.ApplyResources(Me.radTextOL, "radTextOL")
        Me.radTextOL.Checked = True
        Me.HelpProvider.SetHelpKeyword(Me.radTextOL, resources.GetString("radTextOL.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radTextOL, CType(resources.GetObject("radTextOL.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radTextOL.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radTextOL, CType(resources.GetObject("radTextOL.NativeHelp"), Boolean))
        Me.radTextOL.TabStop = True
        Me.radTextOL.UseVisualStyleBackColor = True
        'radTextOM
        resources.ApplyResources(Me.radTextOM, "radTextOM")
        Me.HelpProvider.SetHelpKeyword(Me.radTextOM, resources.GetString("radTextOM.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radTextOM, CType(resources.GetObject("radTextOM.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radTextOM.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radTextOM, CType(resources.GetObject("radTextOM.NativeHelp"), Boolean))
        Me.radTextOM.UseVisualStyleBackColor = True
        'radTextOR
        resources.ApplyResources(Me.radTextOR, "radTextOR")
        Me.HelpProvider.SetHelpKeyword(Me.radTextOR, resources.GetString("radTextOR.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radTextOR, CType(resources.GetObject("radTextOR.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radTextOR.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radTextOR, CType(resources.GetObject("radTextOR.NativeHelp"), Boolean))
        Me.radTextOR.UseVisualStyleBackColor = True
        'radTextL
        resources.ApplyResources(Me.radTextL, "radTextL")
        Me.HelpProvider.SetHelpKeyword(Me.radTextL, resources.GetString("radTextL.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radTextL, CType(resources.GetObject("radTextL.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radTextL.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radTextL, CType(resources.GetObject("radTextL.NativeHelp"), Boolean))
        Me.radTextL.UseVisualStyleBackColor = True
        'radTextM
        resources.ApplyResources(Me.radTextM, "radTextM")
        Me.HelpProvider.SetHelpKeyword(Me.radTextM, resources.GetString("radTextM.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radTextM, CType(resources.GetObject("radTextM.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radTextM.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radTextM, CType(resources.GetObject("radTextM.NativeHelp"), Boolean))
        Me.radTextM.UseVisualStyleBackColor = True
        'radTextR
        resources.ApplyResources(Me.radTextR, "radTextR")
        Me.HelpProvider.SetHelpKeyword(Me.radTextR, resources.GetString("radTextR.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radTextR, CType(resources.GetObject("radTextR.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radTextR.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radTextR, CType(resources.GetObject("radTextR.NativeHelp"), Boolean))
        Me.radTextR.UseVisualStyleBackColor = True
        'radTextUL
        resources.ApplyResources(Me.radTextUL, "radTextUL")
        Me.HelpProvider.SetHelpKeyword(Me.radTextUL, resources.GetString("radTextUL.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radTextUL, CType(resources.GetObject("radTextUL.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radTextUL.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radTextUL, CType(resources.GetObject("radTextUL.NativeHelp"), Boolean))
        Me.radTextUL.UseVisualStyleBackColor = True
        'radTextUM
        resources.ApplyResources(Me.radTextUM, "radTextUM")
        Me.HelpProvider.SetHelpKeyword(Me.radTextUM, resources.GetString("radTextUM.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radTextUM, CType(resources.GetObject("radTextUM.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radTextUM.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radTextUM, CType(resources.GetObject("radTextUM.NativeHelp"), Boolean))
        Me.radTextUM.UseVisualStyleBackColor = True
        'radTextUR
        resources.ApplyResources(Me.radTextUR, "radTextUR")
        Me.HelpProvider.SetHelpKeyword(Me.radTextUR, resources.GetString("radTextUR.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radTextUR, CType(resources.GetObject("radTextUR.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radTextUR.Name = ""
        Me.HelpProvider.SetShowHelp(Me.radTextUR, CType(resources.GetObject("radTextUR.NativeHelp"), Boolean))
        Me.radTextUR.UseVisualStyleBackColor = True
        'labTextTransparency
        resources.ApplyResources(Me.labTextTransparency, "labTextTransparency")
        Me.labTextTransparency.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labTextTransparency, CType(resources.GetObject("labTextTransparency.NativeHelp"), Boolean))
        'labTextRotate
        resources.ApplyResources(Me.labTextRotate, "labTextRotate")
        Me.labTextRotate.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labTextRotate, CType(resources.GetObject("labTextRotate.NativeHelp"), Boolean))
        'trkTextAngle
        resources.ApplyResources(Me.trkTextAngle, "trkTextAngle")
        Me.HelpProvider.SetHelpKeyword(Me.trkTextAngle, resources.GetString("trkTextAngle.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.trkTextAngle, CType(resources.GetObject("trkTextAngle.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.trkTextAngle.LargeChange = 10
        Me.trkTextAngle.Maximum = 3600
        Me.trkTextAngle.Name = ""
        Me.HelpProvider.SetShowHelp(Me.trkTextAngle, CType(resources.GetObject("trkTextAngle.NativeHelp"), Boolean))
        'labTextServer
        resources.ApplyResources(Me.labTextServer, "labTextServer")
        Me.labTextServer.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labTextServer, CType(resources.GetObject("labTextServer.NativeHelp"), Boolean))
        'tlpTextServer
        resources.ApplyResources(Me.tlpTextServer, "tlpTextServer")
        Me.tlpTextServer.ColumnCount = 2
        Me.tlpTextServer.RowCount = 1
        Me.tlpTextServer.Controls.Add(Me.txtTextServerName, 0, 0)
        Me.tlpTextServer.Controls.Add(Me.btnTextServerObject, 1, 0)
        Me.tlpTextServer.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tlpTextServer, CType(resources.GetObject("tlpTextServer.NativeHelp"), Boolean))
        'txtTextServerName
        resources.ApplyResources(Me.txtTextServerName, "txtTextServerName")
        Me.txtTextServerName.Name = ""
        Me.HelpProvider.SetShowHelp(Me.txtTextServerName, CType(resources.GetObject("txtTextServerName.NativeHelp"), Boolean))
        'btnTextServerObject
        Me.btnTextServerObject.BackColor = System.Drawing.Color.White
        Me.btnTextServerObject.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnTextServerObject, resources.GetString("btnTextServerObject.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnTextServerObject, CType(resources.GetObject("btnTextServerObject.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnTextServerObject.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnTextServerObject, "btnTextServerObject")
        Me.btnTextServerObject.Name = ""
        Me.btnTextServerObject.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnTextServerObject, CType(resources.GetObject("btnTextServerObject.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnTextServerObject, resources.GetString("btnTextServerObject.ToolTip"))
        Me.btnTextServerObject.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnTextServerObject.UserResize = New System.Drawing.Size(0, 0)
        Me.btnTextServerObject.UseVisualStyleBackColor = False
        'tlpTextField
        resources.ApplyResources(Me.tlpTextField, "tlpTextField")
        Me.tlpTextField.ColumnCount = 2
        Me.tlpTextField.RowCount = 4
        Me.tableText.SetColumnSpan(Me.tlpTextField, 2)
        Me.tlpTextField.Controls.Add(Me.txtTextText, 0, 0)
        Me.tlpTextField.Controls.Add(Me.btnTextSetVariable, 1, 0)
        Me.tlpTextField.Controls.Add(Me.btnTextBold, 1, 1)
        Me.tlpTextField.Controls.Add(Me.btnTextItalic, 1, 2)
        Me.tlpTextField.Controls.Add(Me.btnTextUnderline, 1, 3)
        Me.tlpTextField.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tlpTextField, CType(resources.GetObject("tlpTextField.NativeHelp"), Boolean))
        'txtTextText
        Me.txtTextText.AcceptsReturn = True
        Me.txtTextText.AcceptsTab = True
        resources.ApplyResources(Me.txtTextText, "txtTextText")
        Me.HelpProvider.SetHelpKeyword(Me.txtTextText, resources.GetString("txtTextText.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtTextText, CType(resources.GetObject("txtTextText.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtTextText.HideSelection = False
        Me.txtTextText.Name = ""
        Me.tlpTextField.SetRowSpan(Me.txtTextText, 4)
        Me.HelpProvider.SetShowHelp(Me.txtTextText, CType(resources.GetObject("txtTextText.NativeHelp"), Boolean))
        'btnTextSetVariable
        Me.btnTextSetVariable.BackColor = System.Drawing.Color.White
        Me.btnTextSetVariable.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnTextSetVariable, resources.GetString("btnTextSetVariable.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnTextSetVariable, CType(resources.GetObject("btnTextSetVariable.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnTextSetVariable.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnTextSetVariable.Image = Global.My.Resources.Icons_16x16.Variable
        resources.ApplyResources(Me.btnTextSetVariable, "btnTextSetVariable")
        Me.btnTextSetVariable.Name = ""
        Me.btnTextSetVariable.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnTextSetVariable, CType(resources.GetObject("btnTextSetVariable.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnTextSetVariable, resources.GetString("btnTextSetVariable.ToolTip"))
        Me.btnTextSetVariable.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnTextSetVariable.UserResize = New System.Drawing.Size(0, 0)
        Me.btnTextSetVariable.UseVisualStyleBackColor = False
        'btnTextBold
        Me.btnTextBold.BackColor = System.Drawing.Color.White
        Me.btnTextBold.CheckedColor = System.Drawing.Color.ForestGreen
        Me.btnTextBold.CheckOnClick = True
        resources.ApplyResources(Me.btnTextBold, "btnTextBold")
        Me.btnTextBold.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnTextBold, resources.GetString("btnTextBold.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnTextBold, CType(resources.GetObject("btnTextBold.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnTextBold.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnTextBold.Name = ""
        Me.btnTextBold.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnTextBold, CType(resources.GetObject("btnTextBold.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnTextBold, resources.GetString("btnTextBold.ToolTip"))
        Me.btnTextBold.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnTextBold.UserResize = New System.Drawing.Size(0, 0)
        Me.btnTextBold.UseVisualStyleBackColor = False
        'btnTextItalic
        Me.btnTextItalic.BackColor = System.Drawing.Color.White
        Me.btnTextItalic.CheckedColor = System.Drawing.Color.ForestGreen
        Me.btnTextItalic.CheckOnClick = True
        resources.ApplyResources(Me.btnTextItalic, "btnTextItalic")
        Me.btnTextItalic.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnTextItalic, resources.GetString("btnTextItalic.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnTextItalic, CType(resources.GetObject("btnTextItalic.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnTextItalic.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnTextItalic.Name = ""
        Me.btnTextItalic.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnTextItalic, CType(resources.GetObject("btnTextItalic.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnTextItalic, resources.GetString("btnTextItalic.ToolTip"))
        Me.btnTextItalic.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnTextItalic.UserResize = New System.Drawing.Size(0, 0)
        Me.btnTextItalic.UseVisualStyleBackColor = False
        'btnTextUnderline
        Me.btnTextUnderline.BackColor = System.Drawing.Color.White
        Me.btnTextUnderline.CheckedColor = System.Drawing.Color.ForestGreen
        Me.btnTextUnderline.CheckOnClick = True
        resources.ApplyResources(Me.btnTextUnderline, "btnTextUnderline")
        Me.btnTextUnderline.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnTextUnderline, resources.GetString("btnTextUnderline.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnTextUnderline, CType(resources.GetObject("btnTextUnderline.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnTextUnderline.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnTextUnderline.Name = ""
        Me.btnTextUnderline.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnTextUnderline, CType(resources.GetObject("btnTextUnderline.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnTextUnderline, resources.GetString("btnTextUnderline.ToolTip"))
        Me.btnTextUnderline.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnTextUnderline.UserResize = New System.Drawing.Size(0, 0)
        Me.btnTextUnderline.UseVisualStyleBackColor = False
        'grpGroup
        resources.ApplyResources(Me.grpGroup, "grpGroup")
        Me.grpGroup.BorderColor = System.Drawing.Color.ForestGreen
        Me.grpGroup.BorderWidth = 3
        Me.grpGroup.Controls.Add(Me.tableGroup)
        Me.grpGroup.DoInit = False
        Me.grpGroup.DoInitNow = False
        Me.grpGroup.HeaderTextColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.grpGroup, resources.GetString("grpGroup.HelpKeyword"))
        Me.grpGroup.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpGroup.Name = ""
        Me.HelpProvider.SetShowHelp(Me.grpGroup, CType(resources.GetObject("grpGroup.NativeHelp"), Boolean))
        Me.grpGroup.TabStop = False
        Me.grpGroup.Text3D = WPGroupControl.Text3DDirection.UpperLeft
        'tableGroup
        resources.ApplyResources(Me.tableGroup, "tableGroup")
        Me.tableGroup.ColumnCount = 2
        Me.tableGroup.RowCount = 2
        Me.tableGroup.Controls.Add(Me.labPerform, 0, 0)
        Me.tableGroup.Controls.Add(Me.cmbPrimaryElement, 1, 0)
        Me.tableGroup.Controls.Add(Me.chkPrintByEmptyElement, 0, 1)
        Me.HelpProvider.SetHelpKeyword(Me.tableGroup, resources.GetString("tableGroup.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tableGroup, CType(resources.GetObject("tableGroup.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tableGroup.Name = ""
        Me.HelpProvider.SetShowHelp(Me.tableGroup, CType(resources.GetObject("tableGroup.NativeHelp"), Boolean))
        'labPerform
        resources.ApplyResources(Me.labPerform, "labPerform")
        Me.labPerform.Name = ""
        Me.HelpProvider.SetShowHelp(Me.labPerform, CType(resources.GetObject("labPerform.NativeHelp"), Boolean))
        'cmbPrimaryElement
        resources.ApplyResources(Me.cmbPrimaryElement, "cmbPrimaryElement")
        Me.cmbPrimaryElement.BackColor = System.Drawing.Color.White
        Me.cmbPrimaryElement.DisplayMember = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cmbPrimaryElement.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPrimaryElement.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbPrimaryElement, resources.GetString("cmbPrimaryElement.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbPrimaryElement, CType(resources.GetObject("cmbPrimaryElement.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbPrimaryElement.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbPrimaryElement.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbPrimaryElement.Name = ""
        Me.cmbPrimaryElement.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbPrimaryElement, CType(resources.GetObject("cmbPrimaryElement.NativeHelp"), Boolean))
        Me.cmbPrimaryElement.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbPrimaryElement, resources.GetString("cmbPrimaryElement.ToolTip"))
        'chkPrintByEmptyElement
        resources.ApplyResources(Me.chkPrintByEmptyElement, "chkPrintByEmptyElement")
        Me.tableGroup.SetColumnSpan(Me.chkPrintByEmptyElement, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkPrintByEmptyElement, resources.GetString("chkPrintByEmptyElement.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkPrintByEmptyElement, CType(resources.GetObject("chkPrintByEmptyElement.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkPrintByEmptyElement.Name = ""
        Me.HelpProvider.SetShowHelp(Me.chkPrintByEmptyElement, CType(resources.GetObject("chkPrintByEmptyElement.NativeHelp"), Boolean))
        Me.chkPrintByEmptyElement.UseVisualStyleBackColor = True
        'PrintPreview
        Me.PrintPreview.AllowDrop = True
        resources.ApplyResources(Me.PrintPreview, "PrintPreview")
        Me.PrintPreview.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.PrintPreview.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PrintPreview.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.HelpProvider.SetHelpKeyword(Me.PrintPreview, resources.GetString("PrintPreview.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.PrintPreview, CType(resources.GetObject("PrintPreview.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.PrintPreview.Inverse = False
        Me.PrintPreview.Name = ""
        Me.PrintPreview.ShowFigures = True
        Me.HelpProvider.SetShowHelp(Me.PrintPreview, CType(resources.GetObject("PrintPreview.NativeHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.PrintPreview, resources.GetString("PrintPreview.ToolTip"))
        Me.PrintPreview.WorkFigures = True
        Me.PrintPreview.ZoomFactor = -1R
        'tsTools
        resources.ApplyResources(Me.tsTools, "tsTools")
        Me.HelpProvider.SetHelpKeyword(Me.tsTools, resources.GetString("tsTools.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tsTools, CType(resources.GetObject("tsTools.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tsTools.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbPrintGrid, Me.tsbAssistance, Me.tssPrint4, Me.tsbDrawRectangle, Me.tsbDrawText, Me.tsbDrawPicture, Me.tssPrint5, Me.tsbEqualOrigin, Me.tsbClone, Me.tsbRotateLeft, Me.tsbRotateRight})
        Me.tsTools.Name = "tsTools"
        Me.HelpProvider.SetShowHelp(Me.tsTools, CType(resources.GetObject("tsTools.NativeHelp"), Boolean))
        Me.tsTools.Tag = ""
        'tsbPrintGrid
        Me.tsbPrintGrid.CheckOnClick = True
        Me.tsbPrintGrid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrintGrid.Image = Global.My.Resources.Icons_16x16.Grid
        resources.ApplyResources(Me.tsbPrintGrid, "tsbPrintGrid")
        Me.tsbPrintGrid.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPrintGrid.Name = ""
        'tsbAssistance
        Me.tsbAssistance.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbAssistance, "tsbAssistance")
        Me.tsbAssistance.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbAssistance.Name = ""
        'tssPrint4
        Me.tssPrint4.Name = ""
        resources.ApplyResources(Me.tssPrint4, "tssPrint4")
        'tsbDrawRectangle
        Me.tsbDrawRectangle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbDrawRectangle, "tsbDrawRectangle")
        Me.tsbDrawRectangle.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbDrawRectangle.Name = ""
        'tsbDrawText
        Me.tsbDrawText.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDrawText.Image = Global.My.Resources.Icons_16x16.TextTool
        resources.ApplyResources(Me.tsbDrawText, "tsbDrawText")
        Me.tsbDrawText.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbDrawText.Name = ""
        'tsbDrawPicture
        Me.tsbDrawPicture.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDrawPicture.Image = Global.My.Resources.Icons_16x16.Bild
        resources.ApplyResources(Me.tsbDrawPicture, "tsbDrawPicture")
        Me.tsbDrawPicture.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbDrawPicture.Name = ""
        'tssPrint5
        Me.tssPrint5.Name = ""
        resources.ApplyResources(Me.tssPrint5, "tssPrint5")
        'tsbEqualOrigin
        Me.tsbEqualOrigin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbEqualOrigin, "tsbEqualOrigin")
        Me.tsbEqualOrigin.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbEqualOrigin.Name = ""
        'tsbClone
        Me.tsbClone.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbClone, "tsbClone")
        Me.tsbClone.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbClone.Name = ""
        'tsbRotateLeft
        Me.tsbRotateLeft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRotateLeft.Image = Global.My.Resources.Icons_16x16.RotateLeft
        resources.ApplyResources(Me.tsbRotateLeft, "tsbRotateLeft")
        Me.tsbRotateLeft.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbRotateLeft.Name = ""
        'tsbRotateRight
        Me.tsbRotateRight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRotateRight.Image = Global.My.Resources.Icons_16x16.RotateRight
        resources.ApplyResources(Me.tsbRotateRight, "tsbRotateRight")
        Me.tsbRotateRight.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbRotateRight.Name = ""
        'tsPrint
        resources.ApplyResources(Me.tsPrint, "tsPrint")
        Me.HelpProvider.SetHelpKeyword(Me.tsPrint, resources.GetString("tsPrint.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tsPrint, CType(resources.GetObject("tsPrint.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tsPrint.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsPrint.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbPrint, Me.tssPrint1, Me.tsbPrintLoad, Me.tsbTemplateSave, Me.tsbPageSetup, Me.tsbPrintProperties, Me.tsbPreview, Me.tssPrint2, Me.tsbPrevPage, Me.tscPage, Me.tsbNextPage, Me.tsbPageAdd, Me.tsbPageDelete, Me.tssPrint3})
        Me.tsPrint.Name = "tsPrint"
        Me.HelpProvider.SetShowHelp(Me.tsPrint, CType(resources.GetObject("tsPrint.NativeHelp"), Boolean))
        Me.tsPrint.Tag = ""
        'tsbPrint
        Me.tsbPrint.Image = Global.My.Resources.Icons_16x16.Print
        resources.ApplyResources(Me.tsbPrint, "tsbPrint")
        Me.tsbPrint.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPrint.Name = ""
        'tssPrint1
        Me.tssPrint1.Name = ""
        resources.ApplyResources(Me.tssPrint1, "tssPrint1")
        'tsbPrintLoad
        Me.tsbPrintLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrintLoad.Image = Global.My.Resources.Icons_16x16.Open_file
        resources.ApplyResources(Me.tsbPrintLoad, "tsbPrintLoad")
        Me.tsbPrintLoad.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPrintLoad.Name = ""
        'tsbTemplateSave
        Me.tsbTemplateSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbTemplateSave.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmSaveTemplate, Me.tsmDefaultTemplateSave})
        Me.tsbTemplateSave.Image = Global.My.Resources.Icons_16x16.Save
        resources.ApplyResources(Me.tsbTemplateSave, "tsbTemplateSave")
        Me.tsbTemplateSave.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbTemplateSave.Name = ""
        'tsmSaveTemplate
        Me.tsmSaveTemplate.Image = Global.My.Resources.Icons_16x16.Save
        Me.tsmSaveTemplate.Name = ""
        resources.ApplyResources(Me.tsmSaveTemplate, "tsmSaveTemplate")
        'tsmDefaultTemplateSave
        Me.tsmDefaultTemplateSave.Image = Global.My.Resources.Icons_16x16.SaveAsAll
        Me.tsmDefaultTemplateSave.Name = ""
        resources.ApplyResources(Me.tsmDefaultTemplateSave, "tsmDefaultTemplateSave")
        'tsbPageSetup
        Me.tsbPageSetup.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPageSetup.Image = Global.My.Resources.Icons_16x16.PageSetup
        resources.ApplyResources(Me.tsbPageSetup, "tsbPageSetup")
        Me.tsbPageSetup.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPageSetup.Name = ""
        'tsbPrintProperties
        Me.tsbPrintProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrintProperties.Image = Global.My.Resources.Icons_16x16.PrinterSetup
        resources.ApplyResources(Me.tsbPrintProperties, "tsbPrintProperties")
        Me.tsbPrintProperties.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPrintProperties.Name = ""
        Me.tsbPrintProperties.Tag = ""
        'tsbPreview
        Me.tsbPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPreview.Image = Global.My.Resources.Icons_16x16.Preview
        resources.ApplyResources(Me.tsbPreview, "tsbPreview")
        Me.tsbPreview.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPreview.Name = ""
        Me.tsbPreview.Tag = ""
        'tssPrint2
        Me.tssPrint2.Name = ""
        resources.ApplyResources(Me.tssPrint2, "tssPrint2")
        'tsbPrevPage
        Me.tsbPrevPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPrevPage.Image = Global.My.Resources.Icons_16x16.Back
        resources.ApplyResources(Me.tsbPrevPage, "tsbPrevPage")
        Me.tsbPrevPage.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPrevPage.Name = ""
        'tscPage
        Me.tscPage.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tscPage.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.Standard
        Me.tscPage.DefaultHeight = 28
        Me.tscPage.DrawSelectedSeparateLines = True
        Me.tscPage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        resources.ApplyResources(Me.tscPage, "tscPage")
        Me.tscPage.ForeColor = System.Drawing.Color.Black
        Me.tscPage.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.tscPage.ImageSize = New System.Drawing.Size(0, 0)
        Me.tscPage.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tscPage.Name = ""
        Me.tscPage.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.tscPage.StringItems = New String(-1) {}
        Me.tscPage.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        'tsbNextPage
        Me.tsbNextPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNextPage.Image = Global.My.Resources.Icons_16x16.Forward
        resources.ApplyResources(Me.tsbNextPage, "tsbNextPage")
        Me.tsbNextPage.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbNextPage.Name = ""
        'tsbPageAdd
        Me.tsbPageAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPageAdd.Image = Global.My.Resources.Icons_16x16.Add
        resources.ApplyResources(Me.tsbPageAdd, "tsbPageAdd")
        Me.tsbPageAdd.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPageAdd.Name = ""
        'tsbPageDelete
        Me.tsbPageDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPageDelete.Image = Global.My.Resources.Icons_16x16.Delete
        resources.ApplyResources(Me.tsbPageDelete, "tsbPageDelete")
        Me.tsbPageDelete.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPageDelete.Name = ""
        'tssPrint3
        Me.tssPrint3.Name = ""
        resources.ApplyResources(Me.tssPrint3, "tssPrint3")
        'imgElements
        Me.imgElements.ImageStream = CType(resources.GetObject("imgElements.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgElements.TransparentColor = System.Drawing.Color.Transparent
        Me.imgElements.Images.SetKeyName(0, "")
        Me.imgElements.Images.SetKeyName(1, "")
        Me.imgElements.Images.SetKeyName(2, "")
        Me.imgElements.Images.SetKeyName(3, "")
        Me.imgElements.Images.SetKeyName(4, "")
        'frmPrint
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tscMaster)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.Name = "frmPrint" ' the settings section of the window (InitClasses) is named after it
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.NativeHelp"), Boolean))
        Me.tscMaster.BottomToolStripPanel.ResumeLayout(False)
        Me.tscMaster.BottomToolStripPanel.PerformLayout()
        Me.tscMaster.ContentPanel.ResumeLayout(False)
        Me.tscMaster.LeftToolStripPanel.ResumeLayout(False)
        Me.tscMaster.LeftToolStripPanel.PerformLayout()
        Me.tscMaster.TopToolStripPanel.ResumeLayout(False)
        Me.tscMaster.TopToolStripPanel.PerformLayout()
        Me.tscMaster.ResumeLayout(False)
        Me.tscMaster.PerformLayout()
        Me.staStrip.ResumeLayout(False)
        Me.staStrip.PerformLayout()
        Me.tlpMaster.ResumeLayout(False)
        Me.splitData.Panel1.ResumeLayout(False)
        Me.splitData.Panel2.ResumeLayout(False)
        CType(Me.splitData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitData.ResumeLayout(False)
        Me.tlpElements.ResumeLayout(False)
        Me.tlpElements.PerformLayout()
        Me.tableBasic.ResumeLayout(False)
        Me.tableBasic.PerformLayout()
        Me.tblOrigin.ResumeLayout(False)
        Me.tblOrigin.PerformLayout()
        Me.tblBoundRelevation.ResumeLayout(False)
        Me.tblBoundRelevation.PerformLayout()
        Me.tableCoordinates.ResumeLayout(False)
        Me.tableCoordinates.PerformLayout()
        CType(Me.numPosY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPosX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpOptions.ResumeLayout(False)
        Me.tlpOptions.PerformLayout()
        Me.grpPicture.ResumeLayout(False)
        Me.grpPicture.PerformLayout()
        Me.tablePicture.ResumeLayout(False)
        Me.tablePicture.PerformLayout()
        CType(Me.numPictureScale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkRotate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpRectangle.ResumeLayout(False)
        Me.grpRectangle.PerformLayout()
        Me.tableRectangle.ResumeLayout(False)
        Me.tableRectangle.PerformLayout()
        CType(Me.numRectanlgeThickness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkRectangleRotate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpText.ResumeLayout(False)
        Me.grpText.PerformLayout()
        Me.tableText.ResumeLayout(False)
        Me.tableText.PerformLayout()
        CType(Me.numTextFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkTextTransparency, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblTextPosition.ResumeLayout(False)
        Me.tblTextPosition.PerformLayout()
        CType(Me.trkTextAngle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpTextServer.ResumeLayout(False)
        Me.tlpTextServer.PerformLayout()
        Me.tlpTextField.ResumeLayout(False)
        Me.tlpTextField.PerformLayout()
        Me.grpGroup.ResumeLayout(False)
        Me.grpGroup.PerformLayout()
        Me.tableGroup.ResumeLayout(False)
        Me.tableGroup.PerformLayout()
        Me.tsTools.ResumeLayout(False)
        Me.tsTools.PerformLayout()
        Me.tsPrint.ResumeLayout(False)
        Me.tsPrint.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
