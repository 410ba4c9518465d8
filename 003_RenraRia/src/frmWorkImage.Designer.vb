Partial Class frmWorkImage
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWorkImage))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.mnuStrip = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staDirty = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staFigureState = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.txtZoom = New WPToolstripTextBox()
        Me.tsbSaveAs = New System.Windows.Forms.ToolStripButton()
        Me.tsbCrop = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsmCropFree = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCrop11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssCropQuer = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmCropOrigLandscape = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCrop43 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCrop32 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCrop169 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCropDINLandscape = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssCropHoch = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmCropOrigPortrait = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCrop34 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCrop23 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCropDINPortrait = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbFilter = New System.Windows.Forms.ToolStripSplitButton()
        Me.Image = New WPImage()
        Me.tlpGroup = New TableLayoutPanel4Groups()
        Me.grpCommand = New WPGroupControl()
        Me.tlpCommand = New System.Windows.Forms.TableLayoutPanel()
        Me.btnDeleteWorkList = New ColorButton()
        Me.lstWork = New System.Windows.Forms.CheckedListBox()
        Me.tlpWorkFavorite = New System.Windows.Forms.TableLayoutPanel()
        Me.btnDeleteWorkFavorite = New ColorButton()
        Me.btnAddWorkFavorite = New ColorButton()
        Me.cmbWorkFavorites = New WPComboBox()
        Me.grpView = New WPGroupControl()
        Me.tlpGrpView = New System.Windows.Forms.TableLayoutPanel()
        Me.labChangeFactorBK = New System.Windows.Forms.Label()
        Me.labKelvinIn = New System.Windows.Forms.Label()
        Me.labKelvinOut = New System.Windows.Forms.Label()
        Me.numSrcTemperature = New System.Windows.Forms.NumericUpDown()
        Me.numDestTemperature = New System.Windows.Forms.NumericUpDown()
        Me.labBrightness = New System.Windows.Forms.Label()
        Me.numBrightness = New System.Windows.Forms.NumericUpDown()
        Me.labContrast = New System.Windows.Forms.Label()
        Me.numContrast = New System.Windows.Forms.NumericUpDown()
        Me.labSaturation = New System.Windows.Forms.Label()
        Me.numSaturation = New System.Windows.Forms.NumericUpDown()
        Me.labHue = New System.Windows.Forms.Label()
        Me.numHue = New System.Windows.Forms.NumericUpDown()
        Me.numFactorBrightnessContrast = New System.Windows.Forms.NumericUpDown()
        Me.tlpFavorites = New System.Windows.Forms.TableLayoutPanel()
        Me.btnColorFavoritesDel = New ColorButton()
        Me.btnColorFavoriteAdd = New ColorButton()
        Me.cmbColorFavorites = New WPComboBox()
        Me.labSrcGamma = New System.Windows.Forms.Label()
        Me.numSrcGamma = New System.Windows.Forms.NumericUpDown()
        Me.labDestGamma = New System.Windows.Forms.Label()
        Me.numDestGamma = New System.Windows.Forms.NumericUpDown()
        Me.grpHistogramm = New WPGroupControl()
        Me.tlpHistogramm = New System.Windows.Forms.TableLayoutPanel()
        Me.imgHistogramm = New System.Windows.Forms.Panel()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.OK = New ColorButton()
        Me.CANCEL = New ColorButton()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmStripRectangle = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmCrop = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCopy2Clipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmSizeCropFrame = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlpMaster.SuspendLayout()
        Me.mnuStrip.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.tlpGroup.SuspendLayout()
        Me.grpCommand.SuspendLayout()
        Me.tlpCommand.SuspendLayout()
        Me.tlpWorkFavorite.SuspendLayout()
        Me.grpView.SuspendLayout()
        Me.tlpGrpView.SuspendLayout()
        CType(Me.numSrcTemperature, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDestTemperature, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numBrightness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numContrast, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numFactorBrightnessContrast, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpFavorites.SuspendLayout()
        CType(Me.numSrcGamma, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDestGamma, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpHistogramm.SuspendLayout()
        Me.tlpHistogramm.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.cmStripRectangle.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        Me.tlpMaster.ColumnCount = 2
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMaster.Controls.Add(Me.mnuStrip, 0, 0)
        Me.tlpMaster.Controls.Add(Me.StatusStrip, 0, 4)
        Me.tlpMaster.Controls.Add(Me.ToolStrip, 0, 1)
        Me.tlpMaster.Controls.Add(Me.Image, 0, 2)
        Me.tlpMaster.Controls.Add(Me.tlpGroup, 1, 2)
        Me.tlpMaster.Controls.Add(Me.tlpButtons, 0, 3)
        Me.tlpMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMaster.Location = New System.Drawing.Point(0, 0)
        Me.tlpMaster.Name = "tlpMaster"
        Me.tlpMaster.RowCount = 5
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMaster.Size = New System.Drawing.Size(584, 541)
        Me.tlpMaster.TabIndex = 0
        '
        'mnuStrip
        '
        Me.tlpMaster.SetColumnSpan(Me.mnuStrip, 2)
        Me.mnuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile})
        Me.mnuStrip.Location = New System.Drawing.Point(0, 0)
        Me.mnuStrip.Name = "mnuStrip"
        Me.mnuStrip.Size = New System.Drawing.Size(584, 24)
        Me.mnuStrip.TabIndex = 1
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmSaveAs})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(46, 20)
        Me.mnuFile.Text = "mnuFile"
        '
        'tsmSaveAs
        '
        Me.tsmSaveAs.Name = "tsmSaveAs"
        Me.tsmSaveAs.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.tsmSaveAs.Size = New System.Drawing.Size(291, 22)
        Me.tsmSaveAs.Text = "tsmSaveAs"
        '
        'StatusStrip
        '
        Me.tlpMaster.SetColumnSpan(Me.StatusStrip, 2)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Status, Me.staDirty, Me.staFigureState})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 519)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(584, 22)
        Me.StatusStrip.TabIndex = 0
        '
        'Status
        '
        Me.Status.Name = "Status"
        Me.Status.Size = New System.Drawing.Size(16, 17)
        Me.Status.Text = "..."
        '
        'staDirty
        '
        Me.staDirty.Name = "staDirty"
        Me.staDirty.Size = New System.Drawing.Size(16, 17)
        Me.staDirty.Text = "..."
        '
        'staFigureState
        '
        Me.staFigureState.Name = "staFigureState"
        Me.staFigureState.Size = New System.Drawing.Size(16, 17)
        Me.staFigureState.Text = "..."
        '
        'ToolStrip
        '
        Me.tlpMaster.SetColumnSpan(Me.ToolStrip, 2)
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.txtZoom, Me.tsbSaveAs, Me.tsbCrop, Me.tsbFilter})
        Me.ToolStrip.Location = New System.Drawing.Point(1, 24)
        Me.ToolStrip.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Padding = New System.Windows.Forms.Padding(6, 0, 1, 0)
        Me.ToolStrip.Size = New System.Drawing.Size(582, 33)
        Me.ToolStrip.TabIndex = 2
        '
        'txtZoom
        '
        Me.txtZoom.BackColor = System.Drawing.SystemColors.Window
        Me.txtZoom.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtZoom.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZoom.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.txtZoom.Name = "txtZoom"
        Me.txtZoom.Size = New System.Drawing.Size(60, 28)
        '
        'tsbSaveAs
        '
        Me.tsbSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSaveAs.Enabled = False
        Me.tsbSaveAs.Image = My.Resources.Resources.SaveAs
        Me.tsbSaveAs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSaveAs.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbSaveAs.Name = "tsbSaveAs"
        Me.tsbSaveAs.Size = New System.Drawing.Size(28, 28)
        Me.tsbSaveAs.Text = "..."
        '
        'tsbCrop
        '
        Me.tsbCrop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCrop.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmCropFree, Me.tsmCrop11, Me.tssCropQuer, Me.tsmCropOrigLandscape, Me.tsmCrop43, Me.tsmCrop32, Me.tsmCrop169, Me.tsmCropDINLandscape, Me.tssCropHoch, Me.tsmCropOrigPortrait, Me.tsmCrop34, Me.tsmCrop23, Me.tsmCropDINPortrait})
        Me.tsbCrop.Image = CType(resources.GetObject("tsbCrop.Image"), System.Drawing.Image)
        Me.tsbCrop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCrop.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbCrop.Name = "tsbCrop"
        Me.tsbCrop.Size = New System.Drawing.Size(40, 28)
        '
        'tsmCropFree
        '
        Me.tsmCropFree.Image = CType(resources.GetObject("tsmCropFree.Image"), System.Drawing.Image)
        Me.tsmCropFree.Name = "tsmCropFree"
        Me.tsmCropFree.Size = New System.Drawing.Size(213, 22)
        Me.tsmCropFree.Tag = "0"
        Me.tsmCropFree.Text = "Free"
        '
        'tsmCrop11
        '
        Me.tsmCrop11.Image = CType(resources.GetObject("tsmCrop11.Image"), System.Drawing.Image)
        Me.tsmCrop11.Name = "tsmCrop11"
        Me.tsmCrop11.Size = New System.Drawing.Size(213, 22)
        Me.tsmCrop11.Tag = "1"
        Me.tsmCrop11.Text = "1:1"
        '
        'tssCropQuer
        '
        Me.tssCropQuer.Name = "tssCropQuer"
        Me.tssCropQuer.Size = New System.Drawing.Size(210, 6)
        '
        'tsmCropOrigLandscape
        '
        Me.tsmCropOrigLandscape.Image = CType(resources.GetObject("tsmCropOrigLandscape.Image"), System.Drawing.Image)
        Me.tsmCropOrigLandscape.Name = "tsmCropOrigLandscape"
        Me.tsmCropOrigLandscape.Size = New System.Drawing.Size(213, 22)
        Me.tsmCropOrigLandscape.Tag = "0"
        Me.tsmCropOrigLandscape.Text = "Image Original"
        '
        'tsmCrop43
        '
        Me.tsmCrop43.Image = CType(resources.GetObject("tsmCrop43.Image"), System.Drawing.Image)
        Me.tsmCrop43.Name = "tsmCrop43"
        Me.tsmCrop43.Size = New System.Drawing.Size(213, 22)
        Me.tsmCrop43.Tag = "0"
        Me.tsmCrop43.Text = "4:3"
        '
        'tsmCrop32
        '
        Me.tsmCrop32.Image = CType(resources.GetObject("tsmCrop32.Image"), System.Drawing.Image)
        Me.tsmCrop32.Name = "tsmCrop32"
        Me.tsmCrop32.Size = New System.Drawing.Size(213, 22)
        Me.tsmCrop32.Tag = "0"
        Me.tsmCrop32.Text = "3:2"
        '
        'tsmCrop169
        '
        Me.tsmCrop169.Image = CType(resources.GetObject("tsmCrop169.Image"), System.Drawing.Image)
        Me.tsmCrop169.Name = "tsmCrop169"
        Me.tsmCrop169.Size = New System.Drawing.Size(213, 22)
        Me.tsmCrop169.Tag = "0"
        Me.tsmCrop169.Text = "16:9"
        '
        'tsmCropDINLandscape
        '
        Me.tsmCropDINLandscape.Image = CType(resources.GetObject("tsmCropDINLandscape.Image"), System.Drawing.Image)
        Me.tsmCropDINLandscape.Name = "tsmCropDINLandscape"
        Me.tsmCropDINLandscape.Size = New System.Drawing.Size(213, 22)
        Me.tsmCropDINLandscape.Tag = "0"
        Me.tsmCropDINLandscape.Text = "DIN-A4"
        '
        'tssCropHoch
        '
        Me.tssCropHoch.Name = "tssCropHoch"
        Me.tssCropHoch.Size = New System.Drawing.Size(210, 6)
        '
        'tsmCropOrigPortrait
        '
        Me.tsmCropOrigPortrait.Image = CType(resources.GetObject("tsmCropOrigPortrait.Image"), System.Drawing.Image)
        Me.tsmCropOrigPortrait.Name = "tsmCropOrigPortrait"
        Me.tsmCropOrigPortrait.Size = New System.Drawing.Size(213, 22)
        Me.tsmCropOrigPortrait.Tag = "0"
        Me.tsmCropOrigPortrait.Text = "Image Original"
        '
        'tsmCrop34
        '
        Me.tsmCrop34.Image = CType(resources.GetObject("tsmCrop34.Image"), System.Drawing.Image)
        Me.tsmCrop34.Name = "tsmCrop34"
        Me.tsmCrop34.Size = New System.Drawing.Size(213, 22)
        Me.tsmCrop34.Tag = "0"
        Me.tsmCrop34.Text = "3:4"
        '
        'tsmCrop23
        '
        Me.tsmCrop23.Image = CType(resources.GetObject("tsmCrop23.Image"), System.Drawing.Image)
        Me.tsmCrop23.Name = "tsmCrop23"
        Me.tsmCrop23.Size = New System.Drawing.Size(213, 22)
        Me.tsmCrop23.Tag = "0"
        Me.tsmCrop23.Text = "2:3"
        '
        'tsmCropDINPortrait
        '
        Me.tsmCropDINPortrait.Image = CType(resources.GetObject("tsmCropDINPortrait.Image"), System.Drawing.Image)
        Me.tsmCropDINPortrait.Name = "tsmCropDINPortrait"
        Me.tsmCropDINPortrait.Size = New System.Drawing.Size(213, 22)
        Me.tsmCropDINPortrait.Tag = "0"
        Me.tsmCropDINPortrait.Text = "DIN-A4"
        '
        'tsbFilter
        '
        Me.tsbFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilter.Image = CType(resources.GetObject("tsbFilter.Image"), System.Drawing.Image)
        Me.tsbFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilter.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbFilter.Name = "tsbFilter"
        Me.tsbFilter.Size = New System.Drawing.Size(40, 28)
        '
        'Image
        '
        Me.Image.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Image.AttachMouseWheelRedirector = True
        Me.Image.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.Image.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Image.HighLightingSelectedFigure = True
        Me.Image.Inverse = False
        Me.Image.Location = New System.Drawing.Point(3, 60)
        Me.Image.Name = "Image"
        Me.Image.ScaleQuality = System.Drawing.Drawing2D.InterpolationMode.Bicubic
        Me.Image.ShowFigures = True
        Me.Image.Size = New System.Drawing.Size(385, 406)
        Me.Image.TabIndex = 3
        Me.Image.WorkFigures = True
        Me.Image.ZoomFactor = -1.0R
        '
        'tlpGroup
        '
        Me.tlpGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpGroup.AutoSize = True
        Me.tlpGroup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpGroup.CanDragDrop = True
        Me.tlpGroup.ColumnCount = 1
        Me.tlpGroup.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpGroup.Controls.Add(Me.grpCommand, 0, 2)
        Me.tlpGroup.Controls.Add(Me.grpView, 0, 1)
        Me.tlpGroup.Controls.Add(Me.grpHistogramm, 0, 0)
        Me.tlpGroup.DoInit = False
        Me.tlpGroup.Location = New System.Drawing.Point(394, 60)
#If False Then ' TableLayoutPanel4Groups.Name is read-only
        Me.tlpGroup.Name = "tlpGroup"
#End If
        Me.tlpGroup.RowCount = 4
        Me.tlpGroup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGroup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGroup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGroup.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpGroup.Size = New System.Drawing.Size(187, 406)
        Me.tlpGroup.TabIndex = 4
        '
        'grpCommand
        '
        Me.grpCommand.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpCommand.AutoSize = True
        Me.grpCommand.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpCommand.BorderColor = System.Drawing.Color.SteelBlue
        Me.grpCommand.BorderWidth = 3
        Me.grpCommand.Controls.Add(Me.tlpCommand)
        Me.grpCommand.DoInit = False
        Me.grpCommand.DoInitNow = False
        Me.grpCommand.HeaderTextColor = System.Drawing.Color.White
        Me.grpCommand.Location = New System.Drawing.Point(3, 144)
        Me.grpCommand.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpCommand.Name = "grpCommand"
        Me.grpCommand.Padding = New System.Windows.Forms.Padding(3)
        Me.grpCommand.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpCommand.Size = New System.Drawing.Size(181, 169)
        Me.grpCommand.TabIndex = 2
        Me.grpCommand.TabStop = False
        Me.grpCommand.Text = "grpCommand"
        Me.grpCommand.Text3D = WPGroupControl.Text3DDirection.UpperLeft
        '
        'tlpCommand
        '
        Me.tlpCommand.AutoSize = True
        Me.tlpCommand.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpCommand.ColumnCount = 2
        Me.tlpCommand.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCommand.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCommand.Controls.Add(Me.btnDeleteWorkList, 1, 1)
        Me.tlpCommand.Controls.Add(Me.lstWork, 0, 1)
        Me.tlpCommand.Controls.Add(Me.tlpWorkFavorite, 0, 0)
        Me.tlpCommand.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpCommand.Location = New System.Drawing.Point(6, 26)
        Me.tlpCommand.Name = "tlpCommand"
        Me.tlpCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tlpCommand.RowCount = 2
        Me.tlpCommand.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCommand.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCommand.Size = New System.Drawing.Size(169, 137)
        Me.tlpCommand.TabIndex = 1
        '
        'btnDeleteWorkList
        '
        Me.btnDeleteWorkList.BackColor = System.Drawing.Color.White
        Me.btnDeleteWorkList.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnDeleteWorkList.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnDeleteWorkList.Image = CType(resources.GetObject("btnDeleteWorkList.Image"), System.Drawing.Image)
        Me.btnDeleteWorkList.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDeleteWorkList.Location = New System.Drawing.Point(146, 27)
        Me.btnDeleteWorkList.Margin = New System.Windows.Forms.Padding(1, 2, 1, 1)
        Me.btnDeleteWorkList.Name = "btnDeleteWorkList"
        Me.btnDeleteWorkList.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnDeleteWorkList.Size = New System.Drawing.Size(22, 22)
        Me.btnDeleteWorkList.TabIndex = 6
        Me.btnDeleteWorkList.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnDeleteWorkList, "Remove bearbeiten")
        Me.btnDeleteWorkList.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnDeleteWorkList.UserResize = New System.Drawing.Size(0, 0)
        Me.btnDeleteWorkList.UseVisualStyleBackColor = False
        '
        'lstWork
        '
        Me.lstWork.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstWork.FormattingEnabled = True
        Me.lstWork.Location = New System.Drawing.Point(1, 27)
        Me.lstWork.Margin = New System.Windows.Forms.Padding(1, 2, 1, 1)
        Me.lstWork.Name = "lstWork"
        Me.lstWork.Size = New System.Drawing.Size(143, 109)
        Me.lstWork.TabIndex = 0
        '
        'tlpWorkFavorite
        '
        Me.tlpWorkFavorite.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpWorkFavorite.AutoSize = True
        Me.tlpWorkFavorite.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpWorkFavorite.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.tlpWorkFavorite.ColumnCount = 3
        Me.tlpCommand.SetColumnSpan(Me.tlpWorkFavorite, 2)
        Me.tlpWorkFavorite.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpWorkFavorite.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWorkFavorite.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWorkFavorite.Controls.Add(Me.btnDeleteWorkFavorite, 2, 0)
        Me.tlpWorkFavorite.Controls.Add(Me.btnAddWorkFavorite, 1, 0)
        Me.tlpWorkFavorite.Controls.Add(Me.cmbWorkFavorites, 0, 0)
        Me.tlpWorkFavorite.Location = New System.Drawing.Point(0, 0)
        Me.tlpWorkFavorite.Margin = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.tlpWorkFavorite.Name = "tlpWorkFavorite"
        Me.tlpWorkFavorite.RowCount = 1
        Me.tlpWorkFavorite.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpWorkFavorite.Size = New System.Drawing.Size(169, 24)
        Me.tlpWorkFavorite.TabIndex = 5
        '
        'btnDeleteWorkFavorite
        '
        Me.btnDeleteWorkFavorite.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnDeleteWorkFavorite.BackColor = System.Drawing.Color.White
        Me.btnDeleteWorkFavorite.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnDeleteWorkFavorite.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnDeleteWorkFavorite.Image = CType(resources.GetObject("btnDeleteWorkFavorite.Image"), System.Drawing.Image)
        Me.btnDeleteWorkFavorite.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDeleteWorkFavorite.Location = New System.Drawing.Point(146, 1)
        Me.btnDeleteWorkFavorite.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDeleteWorkFavorite.Name = "btnDeleteWorkFavorite"
        Me.btnDeleteWorkFavorite.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnDeleteWorkFavorite.Size = New System.Drawing.Size(22, 22)
        Me.btnDeleteWorkFavorite.TabIndex = 2
        Me.btnDeleteWorkFavorite.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnDeleteWorkFavorite, "Removed markiertes Favorite")
        Me.btnDeleteWorkFavorite.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnDeleteWorkFavorite.UserResize = New System.Drawing.Size(0, 0)
        Me.btnDeleteWorkFavorite.UseVisualStyleBackColor = False
        '
        'btnAddWorkFavorite
        '
        Me.btnAddWorkFavorite.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnAddWorkFavorite.BackColor = System.Drawing.Color.White
        Me.btnAddWorkFavorite.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnAddWorkFavorite.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnAddWorkFavorite.Image = My.Resources.Resources.ArrowGreenRight
        Me.btnAddWorkFavorite.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnAddWorkFavorite.Location = New System.Drawing.Point(123, 1)
        Me.btnAddWorkFavorite.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAddWorkFavorite.Name = "btnAddWorkFavorite"
        Me.btnAddWorkFavorite.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnAddWorkFavorite.Size = New System.Drawing.Size(22, 22)
        Me.btnAddWorkFavorite.TabIndex = 1
        Me.btnAddWorkFavorite.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnAddWorkFavorite, "Aktuelle Filter als Favorite hinzufügen")
        Me.btnAddWorkFavorite.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnAddWorkFavorite.UserResize = New System.Drawing.Size(0, 0)
        Me.btnAddWorkFavorite.UseVisualStyleBackColor = False
        '
        'cmbWorkFavorites
        '
        Me.cmbWorkFavorites.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbWorkFavorites.BackColor = System.Drawing.Color.White
        Me.cmbWorkFavorites.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.UserControl
        Me.cmbWorkFavorites.DrawBorder = WPComboBox.BorderDraw.DrawNoBorder
        Me.cmbWorkFavorites.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbWorkFavorites.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cmbWorkFavorites.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbWorkFavorites.FormattingEnabled = True
        Me.cmbWorkFavorites.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbWorkFavorites.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbWorkFavorites.ItemHeight = 14
        Me.cmbWorkFavorites.Location = New System.Drawing.Point(1, 1)
        Me.cmbWorkFavorites.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbWorkFavorites.Name = "cmbWorkFavorites"
        Me.cmbWorkFavorites.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmbWorkFavorites.Size = New System.Drawing.Size(121, 22)
        Me.cmbWorkFavorites.TabIndex = 0
        Me.cmbWorkFavorites.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'grpView
        '
        Me.grpView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpView.AutoSize = True
        Me.grpView.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpView.BorderColor = System.Drawing.Color.Gold
        Me.grpView.BorderWidth = 3
        Me.grpView.Collapsed = True
        Me.grpView.Controls.Add(Me.tlpGrpView)
        Me.grpView.DoInit = False
        Me.grpView.DoInitNow = False
        Me.grpView.Location = New System.Drawing.Point(3, 118)
        Me.grpView.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpView.Name = "grpView"
        Me.grpView.Padding = New System.Windows.Forms.Padding(3)
        Me.grpView.Size = New System.Drawing.Size(181, 261)
        Me.grpView.TabIndex = 0
        Me.grpView.TabStop = False
        Me.grpView.Text = "grpView"
        Me.grpView.Text3D = WPGroupControl.Text3DDirection.LowerRight
        '
        'tlpGrpView
        '
        Me.tlpGrpView.AutoSize = True
        Me.tlpGrpView.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpGrpView.ColumnCount = 2
        Me.tlpGrpView.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpGrpView.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpGrpView.Controls.Add(Me.labChangeFactorBK, 0, 9)
        Me.tlpGrpView.Controls.Add(Me.labKelvinIn, 0, 1)
        Me.tlpGrpView.Controls.Add(Me.labKelvinOut, 0, 2)
        Me.tlpGrpView.Controls.Add(Me.numSrcTemperature, 1, 1)
        Me.tlpGrpView.Controls.Add(Me.numDestTemperature, 1, 2)
        Me.tlpGrpView.Controls.Add(Me.labBrightness, 0, 3)
        Me.tlpGrpView.Controls.Add(Me.numBrightness, 1, 3)
        Me.tlpGrpView.Controls.Add(Me.labContrast, 0, 4)
        Me.tlpGrpView.Controls.Add(Me.numContrast, 1, 4)
        Me.tlpGrpView.Controls.Add(Me.labSaturation, 0, 5)
        Me.tlpGrpView.Controls.Add(Me.numSaturation, 1, 5)
        Me.tlpGrpView.Controls.Add(Me.labHue, 0, 6)
        Me.tlpGrpView.Controls.Add(Me.numHue, 1, 6)
        Me.tlpGrpView.Controls.Add(Me.numFactorBrightnessContrast, 1, 9)
        Me.tlpGrpView.Controls.Add(Me.tlpFavorites, 0, 0)
        Me.tlpGrpView.Controls.Add(Me.labSrcGamma, 0, 7)
        Me.tlpGrpView.Controls.Add(Me.numSrcGamma, 1, 7)
        Me.tlpGrpView.Controls.Add(Me.labDestGamma, 0, 8)
        Me.tlpGrpView.Controls.Add(Me.numDestGamma, 1, 8)
        Me.tlpGrpView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpGrpView.Location = New System.Drawing.Point(6, 26)
        Me.tlpGrpView.Name = "tlpGrpView"
        Me.tlpGrpView.RowCount = 10
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpGrpView.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.tlpGrpView.Size = New System.Drawing.Size(169, 0)
        Me.tlpGrpView.TabIndex = 0
        '
        'labChangeFactorBK
        '
        Me.labChangeFactorBK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labChangeFactorBK.AutoSize = True
        Me.labChangeFactorBK.Location = New System.Drawing.Point(3, 211)
        Me.labChangeFactorBK.Margin = New System.Windows.Forms.Padding(3, 1, 3, 5)
        Me.labChangeFactorBK.Name = "labChangeFactorBK"
        Me.labChangeFactorBK.Size = New System.Drawing.Size(103, 13)
        Me.labChangeFactorBK.TabIndex = 19
        Me.labChangeFactorBK.Text = "labChangeFactorBK"
        Me.ToolTip.SetToolTip(Me.labChangeFactorBK, "Required contrast and umbrella ratio")
        '
        'labKelvinIn
        '
        Me.labKelvinIn.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labKelvinIn.AutoSize = True
        Me.labKelvinIn.Location = New System.Drawing.Point(3, 28)
        Me.labKelvinIn.Name = "labKelvinIn"
        Me.labKelvinIn.Size = New System.Drawing.Size(102, 13)
        Me.labKelvinIn.TabIndex = 3
        Me.labKelvinIn.Text = "labKelvin source"
        Me.ToolTip.SetToolTip(Me.labKelvinIn, "Manually adjust the color temperature with two values.")
        '
        'labKelvinOut
        '
        Me.labKelvinOut.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labKelvinOut.AutoSize = True
        Me.labKelvinOut.Location = New System.Drawing.Point(3, 50)
        Me.labKelvinOut.Name = "labKelvinOut"
        Me.labKelvinOut.Size = New System.Drawing.Size(95, 13)
        Me.labKelvinOut.TabIndex = 5
        Me.labKelvinOut.Text = "labKelvin goal"
        Me.ToolTip.SetToolTip(Me.labKelvinOut, "Manually adjust the color temperature with two values.")
        '
        'numSrcTemperature
        '
        Me.numSrcTemperature.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numSrcTemperature.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numSrcTemperature.Location = New System.Drawing.Point(112, 25)
        Me.numSrcTemperature.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.numSrcTemperature.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numSrcTemperature.Minimum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.numSrcTemperature.Name = "numSrcTemperature"
        Me.numSrcTemperature.Size = New System.Drawing.Size(54, 20)
        Me.numSrcTemperature.TabIndex = 4
        Me.numSrcTemperature.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip.SetToolTip(Me.numSrcTemperature, "Original color temperature")
        Me.numSrcTemperature.Value = New Decimal(New Integer() {6000, 0, 0, 0})
        '
        'numDestTemperature
        '
        Me.numDestTemperature.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numDestTemperature.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numDestTemperature.Location = New System.Drawing.Point(112, 47)
        Me.numDestTemperature.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.numDestTemperature.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numDestTemperature.Minimum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.numDestTemperature.Name = "numDestTemperature"
        Me.numDestTemperature.Size = New System.Drawing.Size(54, 20)
        Me.numDestTemperature.TabIndex = 6
        Me.numDestTemperature.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip.SetToolTip(Me.numDestTemperature, "Target color temperature")
        Me.numDestTemperature.Value = New Decimal(New Integer() {6000, 0, 0, 0})
        '
        'labBrightness
        '
        Me.labBrightness.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labBrightness.AutoSize = True
        Me.labBrightness.Location = New System.Drawing.Point(3, 72)
        Me.labBrightness.Name = "labBrightness"
        Me.labBrightness.Size = New System.Drawing.Size(53, 13)
        Me.labBrightness.TabIndex = 7
        Me.labBrightness.Text = "Helligkeit"
        Me.ToolTip.SetToolTip(Me.labBrightness, "Manually adjust the brightness values")
        '
        'numBrightness
        '
        Me.numBrightness.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numBrightness.DecimalPlaces = 1
        Me.numBrightness.Location = New System.Drawing.Point(112, 69)
        Me.numBrightness.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.numBrightness.Maximum = New Decimal(New Integer() {7000, 0, 0, 0})
        Me.numBrightness.Minimum = New Decimal(New Integer() {7000, 0, 0, -2147483648})
        Me.numBrightness.Name = "numBrightness"
        Me.numBrightness.Size = New System.Drawing.Size(54, 20)
        Me.numBrightness.TabIndex = 8
        Me.numBrightness.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip.SetToolTip(Me.numBrightness, "Manually adjust the brightness values")
        '
        'labContrast
        '
        Me.labContrast.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labContrast.AutoSize = True
        Me.labContrast.Location = New System.Drawing.Point(3, 94)
        Me.labContrast.Name = "labContrast"
        Me.labContrast.Size = New System.Drawing.Size(49, 13)
        Me.labContrast.TabIndex = 9
        Me.labContrast.Text = "Kontrast"
        Me.ToolTip.SetToolTip(Me.labContrast, "Manually adjust the brightness values")
        '
        'numContrast
        '
        Me.numContrast.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numContrast.DecimalPlaces = 3
        Me.numContrast.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numContrast.Location = New System.Drawing.Point(112, 91)
        Me.numContrast.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.numContrast.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.numContrast.Name = "numContrast"
        Me.numContrast.Size = New System.Drawing.Size(54, 20)
        Me.numContrast.TabIndex = 10
        Me.numContrast.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip.SetToolTip(Me.numContrast, "Manually adjust the contrast")
        Me.numContrast.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'labSaturation
        '
        Me.labSaturation.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labSaturation.AutoSize = True
        Me.labSaturation.Location = New System.Drawing.Point(3, 116)
        Me.labSaturation.Name = "labSaturation"
        Me.labSaturation.Size = New System.Drawing.Size(55, 13)
        Me.labSaturation.TabIndex = 11
        Me.labSaturation.Text = "Sättigung"
        Me.ToolTip.SetToolTip(Me.labSaturation, "Manually adjust the saturation values")
        '
        'numSaturation
        '
        Me.numSaturation.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numSaturation.DecimalPlaces = 1
        Me.numSaturation.Location = New System.Drawing.Point(112, 113)
        Me.numSaturation.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.numSaturation.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numSaturation.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.numSaturation.Name = "numSaturation"
        Me.numSaturation.Size = New System.Drawing.Size(54, 20)
        Me.numSaturation.TabIndex = 12
        Me.numSaturation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip.SetToolTip(Me.numSaturation, "Manually adjust the saturation values")
        '
        'labHue
        '
        Me.labHue.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labHue.AutoSize = True
        Me.labHue.Location = New System.Drawing.Point(3, 138)
        Me.labHue.Name = "labHue"
        Me.labHue.Size = New System.Drawing.Size(46, 13)
        Me.labHue.TabIndex = 13
        Me.labHue.Text = "Farbton"
        Me.ToolTip.SetToolTip(Me.labHue, "Manually adjust the hue")
        '
        'numHue
        '
        Me.numHue.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numHue.DecimalPlaces = 1
        Me.numHue.Location = New System.Drawing.Point(112, 135)
        Me.numHue.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.numHue.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.numHue.Name = "numHue"
        Me.numHue.Size = New System.Drawing.Size(54, 20)
        Me.numHue.TabIndex = 14
        Me.numHue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip.SetToolTip(Me.numHue, "Manually adjust the hue")
        '
        'numFactorBrightnessContrast
        '
        Me.numFactorBrightnessContrast.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numFactorBrightnessContrast.Location = New System.Drawing.Point(112, 208)
        Me.numFactorBrightnessContrast.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.numFactorBrightnessContrast.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.numFactorBrightnessContrast.Name = "numFactorBrightnessContrast"
        Me.numFactorBrightnessContrast.Size = New System.Drawing.Size(54, 20)
        Me.numFactorBrightnessContrast.TabIndex = 20
        Me.numFactorBrightnessContrast.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip.SetToolTip(Me.numFactorBrightnessContrast, "Determines the contrast value, which is reset when changing the brightness and si" & _
        "ce to stay in color scale.")
        '
        'tlpFavorites
        '
        Me.tlpFavorites.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpFavorites.AutoSize = True
        Me.tlpFavorites.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpFavorites.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.tlpFavorites.ColumnCount = 3
        Me.tlpGrpView.SetColumnSpan(Me.tlpFavorites, 2)
        Me.tlpFavorites.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFavorites.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFavorites.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpFavorites.Controls.Add(Me.btnColorFavoritesDel, 2, 0)
        Me.tlpFavorites.Controls.Add(Me.btnColorFavoriteAdd, 1, 0)
        Me.tlpFavorites.Controls.Add(Me.cmbColorFavorites, 0, 0)
        Me.tlpFavorites.Location = New System.Drawing.Point(0, 0)
        Me.tlpFavorites.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpFavorites.Name = "tlpFavorites"
        Me.tlpFavorites.RowCount = 1
        Me.tlpFavorites.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFavorites.Size = New System.Drawing.Size(169, 24)
        Me.tlpFavorites.TabIndex = 4
        '
        'btnColorFavoritesDel
        '
        Me.btnColorFavoritesDel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnColorFavoritesDel.BackColor = System.Drawing.Color.White
        Me.btnColorFavoritesDel.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnColorFavoritesDel.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnColorFavoritesDel.Image = CType(resources.GetObject("btnColorFavoritesDel.Image"), System.Drawing.Image)
        Me.btnColorFavoritesDel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnColorFavoritesDel.Location = New System.Drawing.Point(146, 1)
        Me.btnColorFavoritesDel.Margin = New System.Windows.Forms.Padding(0)
        Me.btnColorFavoritesDel.Name = "btnColorFavoritesDel"
        Me.btnColorFavoritesDel.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnColorFavoritesDel.Size = New System.Drawing.Size(22, 22)
        Me.btnColorFavoritesDel.TabIndex = 2
        Me.btnColorFavoritesDel.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnColorFavoritesDel, "Deletes the marked favorite")
        Me.btnColorFavoritesDel.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnColorFavoritesDel.UserResize = New System.Drawing.Size(0, 0)
        Me.btnColorFavoritesDel.UseVisualStyleBackColor = False
        '
        'btnColorFavoriteAdd
        '
        Me.btnColorFavoriteAdd.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnColorFavoriteAdd.BackColor = System.Drawing.Color.White
        Me.btnColorFavoriteAdd.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnColorFavoriteAdd.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnColorFavoriteAdd.Image = My.Resources.Resources.ArrowGreenRight
        Me.btnColorFavoriteAdd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnColorFavoriteAdd.Location = New System.Drawing.Point(123, 1)
        Me.btnColorFavoriteAdd.Margin = New System.Windows.Forms.Padding(0)
        Me.btnColorFavoriteAdd.Name = "btnColorFavoriteAdd"
        Me.btnColorFavoriteAdd.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnColorFavoriteAdd.Size = New System.Drawing.Size(22, 22)
        Me.btnColorFavoriteAdd.TabIndex = 1
        Me.btnColorFavoriteAdd.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnColorFavoriteAdd, "Adds current filters as a favorite")
        Me.btnColorFavoriteAdd.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnColorFavoriteAdd.UserResize = New System.Drawing.Size(0, 0)
        Me.btnColorFavoriteAdd.UseVisualStyleBackColor = False
        '
        'cmbColorFavorites
        '
        Me.cmbColorFavorites.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbColorFavorites.BackColor = System.Drawing.Color.White
        Me.cmbColorFavorites.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.UserControl
        Me.cmbColorFavorites.DrawBorder = WPComboBox.BorderDraw.DrawNoBorder
        Me.cmbColorFavorites.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbColorFavorites.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cmbColorFavorites.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbColorFavorites.FormattingEnabled = True
        Me.cmbColorFavorites.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbColorFavorites.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbColorFavorites.ItemHeight = 14
        Me.cmbColorFavorites.Location = New System.Drawing.Point(1, 1)
        Me.cmbColorFavorites.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbColorFavorites.Name = "cmbColorFavorites"
        Me.cmbColorFavorites.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmbColorFavorites.Size = New System.Drawing.Size(121, 22)
        Me.cmbColorFavorites.TabIndex = 0
        Me.cmbColorFavorites.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'labSrcGamma
        '
        Me.labSrcGamma.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labSrcGamma.AutoSize = True
        Me.labSrcGamma.Location = New System.Drawing.Point(3, 160)
        Me.labSrcGamma.Name = "labSrcGamma"
        Me.labSrcGamma.Size = New System.Drawing.Size(73, 13)
        Me.labSrcGamma.TabIndex = 15
        Me.labSrcGamma.Text = "Gamma Quell"
        '
        'numSrcGamma
        '
        Me.numSrcGamma.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numSrcGamma.DecimalPlaces = 1
        Me.numSrcGamma.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numSrcGamma.Location = New System.Drawing.Point(112, 157)
        Me.numSrcGamma.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.numSrcGamma.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numSrcGamma.Name = "numSrcGamma"
        Me.numSrcGamma.Size = New System.Drawing.Size(54, 20)
        Me.numSrcGamma.TabIndex = 16
        Me.numSrcGamma.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numSrcGamma.Value = New Decimal(New Integer() {22, 0, 0, 65536})
        '
        'labDestGamma
        '
        Me.labDestGamma.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labDestGamma.AutoSize = True
        Me.labDestGamma.Location = New System.Drawing.Point(3, 182)
        Me.labDestGamma.Name = "labDestGamma"
        Me.labDestGamma.Size = New System.Drawing.Size(66, 13)
        Me.labDestGamma.TabIndex = 17
        Me.labDestGamma.Text = "Gamma Ziel"
        '
        'numDestGamma
        '
        Me.numDestGamma.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numDestGamma.DecimalPlaces = 1
        Me.numDestGamma.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numDestGamma.Location = New System.Drawing.Point(112, 179)
        Me.numDestGamma.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.numDestGamma.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numDestGamma.Name = "numDestGamma"
        Me.numDestGamma.Size = New System.Drawing.Size(54, 20)
        Me.numDestGamma.TabIndex = 18
        Me.numDestGamma.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numDestGamma.Value = New Decimal(New Integer() {22, 0, 0, 65536})
        '
        'grpHistogramm
        '
        Me.grpHistogramm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpHistogramm.AutoSize = True
        Me.grpHistogramm.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpHistogramm.BorderColor = System.Drawing.Color.Silver
        Me.grpHistogramm.BorderWidth = 3
        Me.grpHistogramm.Controls.Add(Me.tlpHistogramm)
        Me.grpHistogramm.DoInit = False
        Me.grpHistogramm.DoInitNow = False
        Me.grpHistogramm.Location = New System.Drawing.Point(3, 3)
        Me.grpHistogramm.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpHistogramm.Name = "grpHistogramm"
        Me.grpHistogramm.Padding = New System.Windows.Forms.Padding(3)
        Me.grpHistogramm.Size = New System.Drawing.Size(181, 109)
        Me.grpHistogramm.TabIndex = 1
        Me.grpHistogramm.TabStop = False
        Me.grpHistogramm.Text = "grpHistogramm"
        Me.grpHistogramm.Text3D = WPGroupControl.Text3DDirection.LowerRight
        '
        'tlpHistogramm
        '
        Me.tlpHistogramm.AutoSize = True
        Me.tlpHistogramm.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpHistogramm.ColumnCount = 1
        Me.tlpHistogramm.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHistogramm.Controls.Add(Me.imgHistogramm, 0, 0)
        Me.tlpHistogramm.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpHistogramm.Location = New System.Drawing.Point(6, 26)
        Me.tlpHistogramm.Name = "tlpHistogramm"
        Me.tlpHistogramm.RowCount = 1
        Me.tlpHistogramm.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHistogramm.Size = New System.Drawing.Size(169, 77)
        Me.tlpHistogramm.TabIndex = 1
        '
        'imgHistogramm
        '
        Me.imgHistogramm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgHistogramm.Location = New System.Drawing.Point(1, 1)
        Me.imgHistogramm.Margin = New System.Windows.Forms.Padding(1)
        Me.imgHistogramm.Name = "imgHistogramm"
        Me.imgHistogramm.Size = New System.Drawing.Size(167, 75)
        Me.imgHistogramm.TabIndex = 0
        '
        'tlpButtons
        '
        Me.tlpButtons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpButtons.ColumnCount = 3
        Me.tlpMaster.SetColumnSpan(Me.tlpButtons, 2)
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.Controls.Add(Me.OK, 1, 0)
        Me.tlpButtons.Controls.Add(Me.CANCEL, 2, 0)
        Me.tlpButtons.Location = New System.Drawing.Point(3, 472)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.Size = New System.Drawing.Size(578, 44)
        Me.tlpButtons.TabIndex = 5
        '
        'OK
        '
        Me.OK.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.OK.BackColor = System.Drawing.Color.ForestGreen
        Me.OK.ForeColor = System.Drawing.Color.White
        Me.OK.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.OK.Image = Nothing
        Me.OK.Location = New System.Drawing.Point(425, 10)
        Me.OK.Margin = New System.Windows.Forms.Padding(1)
        Me.OK.Name = "OK"
        Me.OK.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.OK.Size = New System.Drawing.Size(75, 23)
        Me.OK.TabIndex = 0
        Me.OK.Text = "OK"
        Me.OK.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.OK.UserOffset = New System.Drawing.Size(0, 0)
        Me.OK.UserResize = New System.Drawing.Size(0, 0)
        Me.OK.UseVisualStyleBackColor = False
        '
        'CANCEL
        '
        Me.CANCEL.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.CANCEL.BackColor = System.Drawing.Color.Maroon
        Me.CANCEL.ForeColor = System.Drawing.Color.White
        Me.CANCEL.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.CANCEL.Image = Nothing
        Me.CANCEL.Location = New System.Drawing.Point(502, 10)
        Me.CANCEL.Margin = New System.Windows.Forms.Padding(1)
        Me.CANCEL.Name = "CANCEL"
        Me.CANCEL.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.CANCEL.Size = New System.Drawing.Size(75, 23)
        Me.CANCEL.TabIndex = 0
        Me.CANCEL.Text = "Cancel"
        Me.CANCEL.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.CANCEL.UserOffset = New System.Drawing.Size(0, 0)
        Me.CANCEL.UserResize = New System.Drawing.Size(0, 0)
        Me.CANCEL.UseVisualStyleBackColor = False
        '
        'cmStripRectangle
        '
        Me.cmStripRectangle.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmCrop, Me.tsmCopy2Clipboard, Me.tsmSizeCropFrame})
        Me.cmStripRectangle.Name = "cmStripRectangle"
        Me.cmStripRectangle.Size = New System.Drawing.Size(262, 70)
        '
        'tsmCrop
        '
        Me.tsmCrop.Name = "tsmCrop"
        Me.tsmCrop.Size = New System.Drawing.Size(261, 22)
        Me.tsmCrop.Text = "tsmCrop"
        '
        'tsmCopy2Clipboard
        '
        Me.tsmCopy2Clipboard.Name = "tsmCopy2Clipboard"
        Me.tsmCopy2Clipboard.Size = New System.Drawing.Size(261, 22)
        Me.tsmCopy2Clipboard.Text = "tsmCopy2Clipboard"
        '
        'tsmSizeCropFrame
        '
        Me.tsmSizeCropFrame.Name = "tsmSizeCropFrame"
        Me.tsmSizeCropFrame.Size = New System.Drawing.Size(261, 22)
        Me.tsmSizeCropFrame.Text = "tsmSizeCropFrame"
        '
        'frmWorkImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 541)
        Me.Controls.Add(Me.tlpMaster)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mnuStrip
        Me.Name = "frmWorkImage"
        Me.Text = "frmWorkImage"
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.mnuStrip.ResumeLayout(False)
        Me.mnuStrip.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.tlpGroup.ResumeLayout(False)
        Me.tlpGroup.PerformLayout()
        Me.grpCommand.ResumeLayout(False)
        Me.grpCommand.PerformLayout()
        Me.tlpCommand.ResumeLayout(False)
        Me.tlpCommand.PerformLayout()
        Me.tlpWorkFavorite.ResumeLayout(False)
        Me.grpView.ResumeLayout(False)
        Me.grpView.PerformLayout()
        Me.tlpGrpView.ResumeLayout(False)
        Me.tlpGrpView.PerformLayout()
        CType(Me.numSrcTemperature, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDestTemperature, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numBrightness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numContrast, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSaturation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numFactorBrightnessContrast, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpFavorites.ResumeLayout(False)
        CType(Me.numSrcGamma, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDestGamma, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpHistogramm.ResumeLayout(False)
        Me.grpHistogramm.PerformLayout()
        Me.tlpHistogramm.ResumeLayout(False)
        Me.tlpButtons.ResumeLayout(False)
        Me.cmStripRectangle.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
