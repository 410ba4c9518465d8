Partial Class dlgPictureSaveFormat
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

        'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
        'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgPictureSaveFormat))
        Dim tlpMain As System.Windows.Forms.TableLayoutPanel
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Dim Label37 As System.Windows.Forms.Label
        Dim Label36 As System.Windows.Forms.Label
        Dim Label35 As System.Windows.Forms.Label
        Dim tabJPEG_TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Dim Label21 As System.Windows.Forms.Label
        Dim Label20 As System.Windows.Forms.Label
        Dim Label69 As System.Windows.Forms.Label
        Dim Label70 As System.Windows.Forms.Label
        Dim tabTiff_TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Dim Label34 As System.Windows.Forms.Label
        Dim Label33 As System.Windows.Forms.Label
        Dim Label32 As System.Windows.Forms.Label
        Dim tabPNG_TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Dim Label22 As System.Windows.Forms.Label
        Dim Label29 As System.Windows.Forms.Label
        Dim Label31 As System.Windows.Forms.Label
        Dim tabWebP_TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Dim Label71 As System.Windows.Forms.Label
        Dim Label72 As System.Windows.Forms.Label
        Dim Label73 As System.Windows.Forms.Label
        Dim tabJPEGXR_TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Dim Label78 As System.Windows.Forms.Label
        Dim Label79 As System.Windows.Forms.Label
        Dim Label80 As System.Windows.Forms.Label
        Dim tabBMP_TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Dim Label38 As System.Windows.Forms.Label
        Dim Label39 As System.Windows.Forms.Label
        Dim Label40 As System.Windows.Forms.Label
        Dim tabPCX_TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Dim Label25 As System.Windows.Forms.Label

        Me.chkICCCopy = New System.Windows.Forms.CheckBox()
        Me.grpScale = New System.Windows.Forms.GroupBox()
        Me.cmbPixelFormat = New WPComboBox()
        Me.numWidth = New System.Windows.Forms.NumericUpDown()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.trkScale = New System.Windows.Forms.TrackBar()
        Me.tbcParameter = New AlleTro()
        Me.tabJPEG = New WPTabPage()
        Me.cmbJPEGSubSampling = New WPComboBox()
        Me.chkJPEGExif = New System.Windows.Forms.CheckBox()
        Me.chkJPEGIPTC = New System.Windows.Forms.CheckBox()
        Me.chkJPEGXMP = New System.Windows.Forms.CheckBox()
        Me.chkJPEGEXIFThumbnail = New System.Windows.Forms.CheckBox()
        Me.chkJPEGThumbnail = New System.Windows.Forms.CheckBox()
        Me.chkJPEGMPOVGAThumbnail = New System.Windows.Forms.CheckBox()
        Me.chkJPEGMPOFullHDThumb = New System.Windows.Forms.CheckBox()
        Me.numJPEGQuality = New System.Windows.Forms.NumericUpDown()
        Me.labJPEGSubFormat = New System.Windows.Forms.Label()
        Me.cmbJPEGSubFormat = New WPComboBox()
        Me.tabTiff = New WPTabPage()
        Me.numTIFFQuality = New System.Windows.Forms.NumericUpDown()
        Me.labTIFFQuality = New System.Windows.Forms.Label()
        Me.chkTIFFExif = New System.Windows.Forms.CheckBox()
        Me.chkTIFFIPTC = New System.Windows.Forms.CheckBox()
        Me.chkTIFFXMP = New System.Windows.Forms.CheckBox()
        Me.chkTIFFEXIFThumb = New System.Windows.Forms.CheckBox()
        Me.chkTIFFTiffThumb = New System.Windows.Forms.CheckBox()
        Me.cmbTIFFCompression = New WPComboBox()
        Me.chkTIFFTransparency = New System.Windows.Forms.CheckBox()
        Me.tabPNG = New WPTabPage()
        Me.chkPNGExif = New System.Windows.Forms.CheckBox()
        Me.chkPNGIPTC = New System.Windows.Forms.CheckBox()
        Me.chkPNGXMP = New System.Windows.Forms.CheckBox()
        Me.chkPNGTransparency = New System.Windows.Forms.CheckBox()
        Me.cmbPNGFormatExif = New WPComboBox()
        Me.cmbPNGFormatIPTC = New WPComboBox()
        Me.labPNGSubFormat = New System.Windows.Forms.Label()
        Me.cmbPNGSubFormat = New WPComboBox()
        Me.tabWebP = New WPTabPage()
        Me.chkWebPDPI = New System.Windows.Forms.CheckBox()
        Me.numWebPQuality = New System.Windows.Forms.NumericUpDown()
        Me.labWebPQuality = New System.Windows.Forms.Label()
        Me.chkWebPExif = New System.Windows.Forms.CheckBox()
        Me.chkWebPIPTC = New System.Windows.Forms.CheckBox()
        Me.chkWebPXMP = New System.Windows.Forms.CheckBox()
        Me.chkWebPExifThumbnail = New System.Windows.Forms.CheckBox()
        Me.cmbWebPCompression = New WPComboBox()
        Me.chkWebPTransparency = New System.Windows.Forms.CheckBox()
        Me.tabJPEGXR = New WPTabPage()
        Me.numJXRQuality = New System.Windows.Forms.NumericUpDown()
        Me.labJXRQuality = New System.Windows.Forms.Label()
        Me.chkJXRExif = New System.Windows.Forms.CheckBox()
        Me.chkJXRIPTC = New System.Windows.Forms.CheckBox()
        Me.chkJXRXMP = New System.Windows.Forms.CheckBox()
        Me.chkJXRThumbnail = New System.Windows.Forms.CheckBox()
        Me.cmbJXRCompression = New WPComboBox()
        Me.chkJXRTransparency = New System.Windows.Forms.CheckBox()
        Me.labJXRSubFormat = New System.Windows.Forms.Label()
        Me.cmbJXRSubFormat = New WPComboBox()
        Me.tabBMP = New WPTabPage()
        Me.chkBMPTransparency = New System.Windows.Forms.CheckBox()
        Me.cmbBMPCompression = New WPComboBox()
        Me.labBMPInfo = New System.Windows.Forms.Label()
        Me.numBMPQuality = New System.Windows.Forms.NumericUpDown()
        Me.cmbBMPSubSampling = New WPComboBox()
        Me.tabPPM = New WPTabPage()
        Me.tabPCX = New WPTabPage()
        Me.chkPCXTransparency = New System.Windows.Forms.CheckBox()
        Me.cmbPCXCompression = New WPComboBox()
        Me.tlpDlgButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        tlpMain = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Label37 = New System.Windows.Forms.Label()
        Label36 = New System.Windows.Forms.Label()
        Label35 = New System.Windows.Forms.Label()
        tabJPEG_TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Label21 = New System.Windows.Forms.Label()
        Label20 = New System.Windows.Forms.Label()
        Label69 = New System.Windows.Forms.Label()
        Label70 = New System.Windows.Forms.Label()
        tabTiff_TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Label34 = New System.Windows.Forms.Label()
        Label33 = New System.Windows.Forms.Label()
        Label32 = New System.Windows.Forms.Label()
        tabPNG_TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Label22 = New System.Windows.Forms.Label()
        Label29 = New System.Windows.Forms.Label()
        Label31 = New System.Windows.Forms.Label()
        tabWebP_TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Label71 = New System.Windows.Forms.Label()
        Label72 = New System.Windows.Forms.Label()
        Label73 = New System.Windows.Forms.Label()
        tabJPEGXR_TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Label78 = New System.Windows.Forms.Label()
        Label79 = New System.Windows.Forms.Label()
        Label80 = New System.Windows.Forms.Label()
        tabBMP_TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Label38 = New System.Windows.Forms.Label()
        Label39 = New System.Windows.Forms.Label()
        Label40 = New System.Windows.Forms.Label()
        tabPCX_TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Label25 = New System.Windows.Forms.Label()
        tlpMain.SuspendLayout()
        grpScale.SuspendLayout()
        TableLayoutPanel1.SuspendLayout()
        CType(numWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(numHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(trkScale, System.ComponentModel.ISupportInitialize).BeginInit()
        tbcParameter.SuspendLayout()
        tabJPEG.SuspendLayout()
        tabJPEG_TableLayoutPanel.SuspendLayout()
        CType(numJPEGQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        tabTiff.SuspendLayout()
        tabTiff_TableLayoutPanel.SuspendLayout()
        CType(numTIFFQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        tabPNG.SuspendLayout()
        tabPNG_TableLayoutPanel.SuspendLayout()
        tabWebP.SuspendLayout()
        tabWebP_TableLayoutPanel.SuspendLayout()
        CType(numWebPQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        tabJPEGXR.SuspendLayout()
        tabJPEGXR_TableLayoutPanel.SuspendLayout()
        CType(numJXRQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        tabBMP.SuspendLayout()
        tabBMP_TableLayoutPanel.SuspendLayout()
        CType(numBMPQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        tabPCX.SuspendLayout()
        tabPCX_TableLayoutPanel.SuspendLayout()
        tlpDlgButtons.SuspendLayout()
        Me.SuspendLayout()
        'tlpMain
        resources.ApplyResources(tlpMain, "tlpMain")
        tlpMain.Controls.Add(chkICCCopy, 0, 3)
        tlpMain.Controls.Add(Me.grpScale, 0, 0)
        tlpMain.Controls.Add(Me.tbcParameter, 1, 1)
        tlpMain.Controls.Add(Me.tlpDlgButtons, 1, 3)
        tlpMain.Name = "tlpMain"
        HelpProvider.SetShowHelp(tlpMain, CType(resources.GetObject("tlpMain.ShowHelp"), Boolean))
        'chkICCCopy
        resources.ApplyResources(chkICCCopy, "chkICCCopy")
        HelpProvider.SetHelpKeyword(chkICCCopy, resources.GetString("chkICCCopy.HelpKeyword"))
        HelpProvider.SetHelpNavigator(chkICCCopy, CType(resources.GetObject("chkICCCopy.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        chkICCCopy.Name = "chkICCCopy"
        HelpProvider.SetShowHelp(chkICCCopy, CType(resources.GetObject("chkICCCopy.ShowHelp"), Boolean))
        ToolTip.SetToolTip(chkICCCopy, resources.GetString("chkICCCopy.ToolTip"))
        chkICCCopy.UseVisualStyleBackColor = True
        'grpScale
        resources.ApplyResources(grpScale, "grpScale")
        tlpMain.SetColumnSpan(grpScale, 2)
        grpScale.Controls.Add(TableLayoutPanel1)
        HelpProvider.SetHelpKeyword(grpScale, resources.GetString("grpScale.HelpKeyword"))
        HelpProvider.SetHelpNavigator(grpScale, CType(resources.GetObject("grpScale.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        grpScale.Name = "grpScale"
        HelpProvider.SetShowHelp(grpScale, CType(resources.GetObject("grpScale.ShowHelp"), Boolean))
        grpScale.TabStop = False
        'TableLayoutPanel1
        resources.ApplyResources(TableLayoutPanel1, "TableLayoutPanel1")
        TableLayoutPanel1.Controls.Add(cmbPixelFormat, 0, 2)
        TableLayoutPanel1.Controls.Add(Label37, 0, 0)
        TableLayoutPanel1.Controls.Add(numWidth, 1, 0)
        TableLayoutPanel1.Controls.Add(Label36, 2, 0)
        TableLayoutPanel1.Controls.Add(numHeight, 3, 0)
        TableLayoutPanel1.Controls.Add(trkScale, 0, 1)
        TableLayoutPanel1.Controls.Add(Label35, 0, 2)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        HelpProvider.SetShowHelp(TableLayoutPanel1, CType(resources.GetObject("TableLayoutPanel1.ShowHelp"), Boolean))
        'cmbPixelFormat
        resources.ApplyResources(cmbPixelFormat, "cmbPixelFormat")
        cmbPixelFormat.BackColor = System.Drawing.Color.White
        TableLayoutPanel1.SetColumnSpan(cmbPixelFormat, 3)
        cmbPixelFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        cmbPixelFormat.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(cmbPixelFormat, resources.GetString("cmbPixelFormat.HelpKeyword"))
        HelpProvider.SetHelpNavigator(cmbPixelFormat, CType(resources.GetObject("cmbPixelFormat.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        cmbPixelFormat.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        cmbPixelFormat.ImageSize = New System.Drawing.Size(0, 0)
        cmbPixelFormat.Name = "cmbPixelFormat"
        cmbPixelFormat.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(cmbPixelFormat, CType(resources.GetObject("cmbPixelFormat.ShowHelp"), Boolean))
        cmbPixelFormat.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(cmbPixelFormat, resources.GetString("cmbPixelFormat.ToolTip"))
        'Label37
        resources.ApplyResources(Label37, "Label37")
        Label37.Name = "Label37"
        HelpProvider.SetShowHelp(Label37, CType(resources.GetObject("Label37.ShowHelp"), Boolean))
        'numWidth
        resources.ApplyResources(numWidth, "numWidth")
        HelpProvider.SetHelpKeyword(numWidth, resources.GetString("numWidth.HelpKeyword"))
        HelpProvider.SetHelpNavigator(numWidth, CType(resources.GetObject("numWidth.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numWidth.Name = "numWidth"
        HelpProvider.SetShowHelp(numWidth, CType(resources.GetObject("numWidth.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.numWidth, resources.GetString("numWidth.ToolTip"))
        'Label36
        resources.ApplyResources(Label36, "Label36")
        Label36.Name = "Label36"
        HelpProvider.SetShowHelp(Label36, CType(resources.GetObject("Label36.ShowHelp"), Boolean))
        'numHeight
        resources.ApplyResources(numHeight, "numHeight")
        HelpProvider.SetHelpKeyword(numHeight, resources.GetString("numHeight.HelpKeyword"))
        HelpProvider.SetHelpNavigator(numHeight, CType(resources.GetObject("numHeight.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numHeight.Name = "numHeight"
        HelpProvider.SetShowHelp(numHeight, CType(resources.GetObject("numHeight.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.numHeight, resources.GetString("numHeight.ToolTip"))
        'trkScale
        resources.ApplyResources(trkScale, "trkScale")
        TableLayoutPanel1.SetColumnSpan(trkScale, 4)
        HelpProvider.SetHelpKeyword(trkScale, resources.GetString("trkScale.HelpKeyword"))
        HelpProvider.SetHelpNavigator(trkScale, CType(resources.GetObject("trkScale.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        trkScale.LargeChange = 128
        trkScale.Maximum = 2048
        Me.trkScale.Name = "trkScale"
        HelpProvider.SetShowHelp(trkScale, CType(resources.GetObject("trkScale.ShowHelp"), Boolean))
        trkScale.SmallChange = 16
        ToolTip.SetToolTip(Me.trkScale, resources.GetString("trkScale.ToolTip"))
        'Label35
        resources.ApplyResources(Label35, "Label35")
        Label35.Name = "Label35"
        HelpProvider.SetShowHelp(Label35, CType(resources.GetObject("Label35.ShowHelp"), Boolean))
        'tbcParameter
        resources.ApplyResources(tbcParameter, "tbcParameter")
        tlpMain.SetColumnSpan(Me.tbcParameter, 2)
        Me.tbcParameter.ContentDrawing.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tbcParameter.Controls.Add(Me.tabJPEG)
        Me.tbcParameter.Controls.Add(Me.tabTiff)
        Me.tbcParameter.Controls.Add(Me.tabPNG)
        Me.tbcParameter.Controls.Add(Me.tabWebP)
        Me.tbcParameter.Controls.Add(Me.tabJPEGXR)
        Me.tbcParameter.Controls.Add(Me.tabBMP)
        Me.tbcParameter.Controls.Add(Me.tabPPM)
        Me.tbcParameter.Controls.Add(Me.tabPCX)
        Me.tbcParameter.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        HelpProvider.SetHelpNavigator(Me.tbcParameter, CType(resources.GetObject("tbcParameter.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tbcParameter.Name = "tbcParameter"
        Me.tbcParameter.SelectedIndex = 0
        HelpProvider.SetShowHelp(Me.tbcParameter, CType(resources.GetObject("tbcParameter.ShowHelp"), Boolean))
        Me.tbcParameter.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        'tabJPEG
        Me.tabJPEG.BackColor = System.Drawing.SystemColors.Window
        Me.tabJPEG.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabJPEG.Controls.Add(tabJPEG_TableLayoutPanel)
        resources.ApplyResources(Me.tabJPEG, "tabJPEG")
        Me.tabJPEG.Name = "tabJPEG"
        HelpProvider.SetShowHelp(Me.tabJPEG, CType(resources.GetObject("tabJPEG.ShowHelp"), Boolean))
        Me.tabJPEG.TabColor = System.Drawing.Color.DarkRed
        Me.tabJPEG.TabColorSelected = System.Drawing.Color.DarkRed
        Me.tabJPEG.TabFont = New System.Drawing.Font("tabJPEG.TabFont", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabJPEG.TabForeColor = System.Drawing.Color.White
        Me.tabJPEG.TabForeColorSelected = System.Drawing.Color.White
        Me.tabJPEG.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        Me.tabJPEG.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        ToolTip.SetToolTip(Me.tabJPEG, resources.GetString("tabJPEG.ToolTip"))
        Me.tabJPEG.UseVisualStyleBackColor = True
        'tabJPEG_TableLayoutPanel
        resources.ApplyResources(tabJPEG_TableLayoutPanel, "tabJPEG_TableLayoutPanel")
        tabJPEG_TableLayoutPanel.Controls.Add(Label21, 0, 1)
        tabJPEG_TableLayoutPanel.Controls.Add(Label20, 2, 1)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.cmbJPEGSubSampling, 3, 1)
        tabJPEG_TableLayoutPanel.Controls.Add(Label69, 0, 2)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.chkJPEGExif, 0, 3)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.chkJPEGIPTC, 0, 4)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.chkJPEGXMP, 0, 5)
        tabJPEG_TableLayoutPanel.Controls.Add(Label70, 2, 2)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.chkJPEGEXIFThumbnail, 2, 3)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.chkJPEGThumbnail, 2, 4)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.chkJPEGMPOVGAThumbnail, 2, 5)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.chkJPEGMPOFullHDThumb, 2, 6)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.numJPEGQuality, 1, 1)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.labJPEGSubFormat, 0, 0)
        tabJPEG_TableLayoutPanel.Controls.Add(Me.cmbJPEGSubFormat, 1, 0)
        HelpProvider.SetHelpKeyword(tabJPEG_TableLayoutPanel, resources.GetString("tabJPEG_TableLayoutPanel.HelpKeyword"))
        HelpProvider.SetHelpNavigator(tabJPEG_TableLayoutPanel, CType(resources.GetObject("tabJPEG_TableLayoutPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        tabJPEG_TableLayoutPanel.Name = "tabJPEG_TableLayoutPanel"
        HelpProvider.SetShowHelp(tabJPEG_TableLayoutPanel, CType(resources.GetObject("tabJPEG_TableLayoutPanel.ShowHelp"), Boolean))
        'Label21
        resources.ApplyResources(Label21, "Label21")
        Label21.Name = "Label21"
        HelpProvider.SetShowHelp(Label21, CType(resources.GetObject("Label21.ShowHelp"), Boolean))
        'Label20
        resources.ApplyResources(Label20, "Label20")
        Label20.Name = "Label20"
        HelpProvider.SetShowHelp(Label20, CType(resources.GetObject("Label20.ShowHelp"), Boolean))
        'cmbJPEGSubSampling
        resources.ApplyResources(Me.cmbJPEGSubSampling, "cmbJPEGSubSampling")
        Me.cmbJPEGSubSampling.BackColor = System.Drawing.SystemColors.Window
        Me.cmbJPEGSubSampling.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbJPEGSubSampling.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbJPEGSubSampling, resources.GetString("cmbJPEGSubSampling.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbJPEGSubSampling, CType(resources.GetObject("cmbJPEGSubSampling.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbJPEGSubSampling.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbJPEGSubSampling.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbJPEGSubSampling.Items.AddRange(New Object() {resources.GetString("cmbJPEGSubSampling.Items"), resources.GetString("cmbJPEGSubSampling.Items1"), resources.GetString("cmbJPEGSubSampling.Items2"), resources.GetString("cmbJPEGSubSampling.Items3"), resources.GetString("cmbJPEGSubSampling.Items4")})
        Me.cmbJPEGSubSampling.Name = "cmbJPEGSubSampling"
        Me.cmbJPEGSubSampling.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbJPEGSubSampling, CType(resources.GetObject("cmbJPEGSubSampling.ShowHelp"), Boolean))
        Me.cmbJPEGSubSampling.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbJPEGSubSampling, resources.GetString("cmbJPEGSubSampling.ToolTip"))
        'Label69
        resources.ApplyResources(Label69, "Label69")
        Label69.BackColor = System.Drawing.Color.DeepSkyBlue
        tabJPEG_TableLayoutPanel.SetColumnSpan(Label69, 2)
        Label69.ForeColor = System.Drawing.Color.White
        Label69.Name = "Label69"
        HelpProvider.SetShowHelp(Label69, CType(resources.GetObject("Label69.ShowHelp"), Boolean))
        'chkJPEGExif
        resources.ApplyResources(Me.chkJPEGExif, "chkJPEGExif")
        tabJPEG_TableLayoutPanel.SetColumnSpan(Me.chkJPEGExif, 2)
        Me.chkJPEGExif.Name = "chkJPEGExif"
        HelpProvider.SetShowHelp(Me.chkJPEGExif, CType(resources.GetObject("chkJPEGExif.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJPEGExif, resources.GetString("chkJPEGExif.ToolTip"))
        Me.chkJPEGExif.UseVisualStyleBackColor = True
        'chkJPEGIPTC
        resources.ApplyResources(Me.chkJPEGIPTC, "chkJPEGIPTC")
        tabJPEG_TableLayoutPanel.SetColumnSpan(Me.chkJPEGIPTC, 2)
        HelpProvider.SetHelpKeyword(Me.chkJPEGIPTC, resources.GetString("chkJPEGIPTC.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJPEGIPTC, CType(resources.GetObject("chkJPEGIPTC.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJPEGIPTC.Name = "chkJPEGIPTC"
        HelpProvider.SetShowHelp(Me.chkJPEGIPTC, CType(resources.GetObject("chkJPEGIPTC.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJPEGIPTC, resources.GetString("chkJPEGIPTC.ToolTip"))
        Me.chkJPEGIPTC.UseVisualStyleBackColor = True
        'chkJPEGXMP
        resources.ApplyResources(Me.chkJPEGXMP, "chkJPEGXMP")
        tabJPEG_TableLayoutPanel.SetColumnSpan(Me.chkJPEGXMP, 2)
        HelpProvider.SetHelpKeyword(Me.chkJPEGXMP, resources.GetString("chkJPEGXMP.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJPEGXMP, CType(resources.GetObject("chkJPEGXMP.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJPEGXMP.Name = "chkJPEGXMP"
        HelpProvider.SetShowHelp(Me.chkJPEGXMP, CType(resources.GetObject("chkJPEGXMP.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJPEGXMP, resources.GetString("chkJPEGXMP.ToolTip"))
        Me.chkJPEGXMP.UseVisualStyleBackColor = True
        'Label70
        resources.ApplyResources(Label70, "Label70")
        Label70.BackColor = System.Drawing.Color.DeepSkyBlue
        tabJPEG_TableLayoutPanel.SetColumnSpan(Label70, 2)
        Label70.ForeColor = System.Drawing.Color.White
        Label70.Name = "Label70"
        HelpProvider.SetShowHelp(Label70, CType(resources.GetObject("Label70.ShowHelp"), Boolean))
        'chkJPEGEXIFThumbnail
        resources.ApplyResources(Me.chkJPEGEXIFThumbnail, "chkJPEGEXIFThumbnail")
        tabJPEG_TableLayoutPanel.SetColumnSpan(Me.chkJPEGEXIFThumbnail, 2)
        HelpProvider.SetHelpKeyword(Me.chkJPEGEXIFThumbnail, resources.GetString("chkJPEGEXIFThumbnail.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJPEGEXIFThumbnail, CType(resources.GetObject("chkJPEGEXIFThumbnail.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJPEGEXIFThumbnail.Name = "chkJPEGEXIFThumbnail"
        HelpProvider.SetShowHelp(Me.chkJPEGEXIFThumbnail, CType(resources.GetObject("chkJPEGEXIFThumbnail.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJPEGEXIFThumbnail, resources.GetString("chkJPEGEXIFThumbnail.ToolTip"))
        Me.chkJPEGEXIFThumbnail.UseVisualStyleBackColor = True
        'chkJPEGThumbnail
        resources.ApplyResources(Me.chkJPEGThumbnail, "chkJPEGThumbnail")
        tabJPEG_TableLayoutPanel.SetColumnSpan(Me.chkJPEGThumbnail, 2)
        HelpProvider.SetHelpKeyword(Me.chkJPEGThumbnail, resources.GetString("chkJPEGThumbnail.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJPEGThumbnail, CType(resources.GetObject("chkJPEGThumbnail.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJPEGThumbnail.Name = "chkJPEGThumbnail"
        HelpProvider.SetShowHelp(Me.chkJPEGThumbnail, CType(resources.GetObject("chkJPEGThumbnail.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJPEGThumbnail, resources.GetString("chkJPEGThumbnail.ToolTip"))
        Me.chkJPEGThumbnail.UseVisualStyleBackColor = True
        'chkJPEGMPOVGAThumbnail
        resources.ApplyResources(Me.chkJPEGMPOVGAThumbnail, "chkJPEGMPOVGAThumbnail")
        tabJPEG_TableLayoutPanel.SetColumnSpan(Me.chkJPEGMPOVGAThumbnail, 2)
        HelpProvider.SetHelpKeyword(Me.chkJPEGMPOVGAThumbnail, resources.GetString("chkJPEGMPOVGAThumbnail.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJPEGMPOVGAThumbnail, CType(resources.GetObject("chkJPEGMPOVGAThumbnail.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJPEGMPOVGAThumbnail.Name = "chkJPEGMPOVGAThumbnail"
        HelpProvider.SetShowHelp(Me.chkJPEGMPOVGAThumbnail, CType(resources.GetObject("chkJPEGMPOVGAThumbnail.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJPEGMPOVGAThumbnail, resources.GetString("chkJPEGMPOVGAThumbnail.ToolTip"))
        Me.chkJPEGMPOVGAThumbnail.UseVisualStyleBackColor = True
        'chkJPEGMPOFullHDThumb
        resources.ApplyResources(Me.chkJPEGMPOFullHDThumb, "chkJPEGMPOFullHDThumb")
        tabJPEG_TableLayoutPanel.SetColumnSpan(Me.chkJPEGMPOFullHDThumb, 2)
        HelpProvider.SetHelpKeyword(Me.chkJPEGMPOFullHDThumb, resources.GetString("chkJPEGMPOFullHDThumb.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJPEGMPOFullHDThumb, CType(resources.GetObject("chkJPEGMPOFullHDThumb.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJPEGMPOFullHDThumb.Name = "chkJPEGMPOFullHDThumb"
        HelpProvider.SetShowHelp(Me.chkJPEGMPOFullHDThumb, CType(resources.GetObject("chkJPEGMPOFullHDThumb.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJPEGMPOFullHDThumb, resources.GetString("chkJPEGMPOFullHDThumb.ToolTip"))
        Me.chkJPEGMPOFullHDThumb.UseVisualStyleBackColor = True
        'numJPEGQuality
        resources.ApplyResources(Me.numJPEGQuality, "numJPEGQuality")
        HelpProvider.SetHelpKeyword(Me.numJPEGQuality, resources.GetString("numJPEGQuality.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.numJPEGQuality, CType(resources.GetObject("numJPEGQuality.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numJPEGQuality.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numJPEGQuality.Name = "numJPEGQuality"
        HelpProvider.SetShowHelp(Me.numJPEGQuality, CType(resources.GetObject("numJPEGQuality.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.numJPEGQuality, resources.GetString("numJPEGQuality.ToolTip"))
        Me.numJPEGQuality.Value = New Decimal(New Integer() {97, 0, 0, 0})
        'labJPEGSubFormat
        resources.ApplyResources(Me.labJPEGSubFormat, "labJPEGSubFormat")
        Me.labJPEGSubFormat.Name = "labJPEGSubFormat"
        HelpProvider.SetShowHelp(Me.labJPEGSubFormat, CType(resources.GetObject("labJPEGSubFormat.ShowHelp"), Boolean))
        'cmbJPEGSubFormat
        resources.ApplyResources(Me.cmbJPEGSubFormat, "cmbJPEGSubFormat")
        Me.cmbJPEGSubFormat.BackColor = System.Drawing.SystemColors.Window
        tabJPEG_TableLayoutPanel.SetColumnSpan(Me.cmbJPEGSubFormat, 3)
        Me.cmbJPEGSubFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbJPEGSubFormat.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbJPEGSubFormat, resources.GetString("cmbJPEGSubFormat.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbJPEGSubFormat, CType(resources.GetObject("cmbJPEGSubFormat.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbJPEGSubFormat.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbJPEGSubFormat.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbJPEGSubFormat.Items.AddRange(New Object() {resources.GetString("cmbJPEGSubFormat.Items"), resources.GetString("cmbJPEGSubFormat.Items1"), resources.GetString("cmbJPEGSubFormat.Items2"), resources.GetString("cmbJPEGSubFormat.Items3")})
        Me.cmbJPEGSubFormat.Name = "cmbJPEGSubFormat"
        Me.cmbJPEGSubFormat.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbJPEGSubFormat, CType(resources.GetObject("cmbJPEGSubFormat.ShowHelp"), Boolean))
        Me.cmbJPEGSubFormat.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbJPEGSubFormat, resources.GetString("cmbJPEGSubFormat.ToolTip"))
        'tabTiff
        Me.tabTiff.BackColor = System.Drawing.SystemColors.Window
        Me.tabTiff.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabTiff.Controls.Add(tabTiff_TableLayoutPanel)
        resources.ApplyResources(Me.tabTiff, "tabTiff")
        Me.tabTiff.Name = "tabTiff"
        HelpProvider.SetShowHelp(Me.tabTiff, CType(resources.GetObject("tabTiff.ShowHelp"), Boolean))
        Me.tabTiff.TabColor = System.Drawing.Color.DarkGreen
        Me.tabTiff.TabColorSelected = System.Drawing.Color.DarkGreen
        Me.tabTiff.TabFont = New System.Drawing.Font("tabTiff.TabFont", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabTiff.TabForeColor = System.Drawing.Color.White
        Me.tabTiff.TabForeColorSelected = System.Drawing.Color.White
        Me.tabTiff.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        Me.tabTiff.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        ToolTip.SetToolTip(Me.tabTiff, resources.GetString("tabTiff.ToolTip"))
        'tabTiff_TableLayoutPanel
        resources.ApplyResources(tabTiff_TableLayoutPanel, "tabTiff_TableLayoutPanel")
        tabTiff_TableLayoutPanel.Controls.Add(Me.numTIFFQuality, 1, 0)
        tabTiff_TableLayoutPanel.Controls.Add(Me.labTIFFQuality, 0, 0)
        tabTiff_TableLayoutPanel.Controls.Add(Label34, 0, 2)
        tabTiff_TableLayoutPanel.Controls.Add(Me.chkTIFFExif, 0, 3)
        tabTiff_TableLayoutPanel.Controls.Add(Me.chkTIFFIPTC, 0, 4)
        tabTiff_TableLayoutPanel.Controls.Add(Me.chkTIFFXMP, 0, 5)
        tabTiff_TableLayoutPanel.Controls.Add(Label33, 2, 2)
        tabTiff_TableLayoutPanel.Controls.Add(Me.chkTIFFEXIFThumb, 2, 3)
        tabTiff_TableLayoutPanel.Controls.Add(Me.chkTIFFTiffThumb, 2, 4)
        tabTiff_TableLayoutPanel.Controls.Add(Me.cmbTIFFCompression, 3, 0)
        tabTiff_TableLayoutPanel.Controls.Add(Label32, 2, 0)
        tabTiff_TableLayoutPanel.Controls.Add(Me.chkTIFFTransparency, 0, 1)
        HelpProvider.SetHelpKeyword(tabTiff_TableLayoutPanel, resources.GetString("tabTiff_TableLayoutPanel.HelpKeyword"))
        HelpProvider.SetHelpNavigator(tabTiff_TableLayoutPanel, CType(resources.GetObject("tabTiff_TableLayoutPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        tabTiff_TableLayoutPanel.Name = "tabTiff_TableLayoutPanel"
        HelpProvider.SetShowHelp(tabTiff_TableLayoutPanel, CType(resources.GetObject("tabTiff_TableLayoutPanel.ShowHelp"), Boolean))
        'numTIFFQuality
        resources.ApplyResources(Me.numTIFFQuality, "numTIFFQuality")
        HelpProvider.SetHelpKeyword(Me.numTIFFQuality, resources.GetString("numTIFFQuality.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.numTIFFQuality, CType(resources.GetObject("numTIFFQuality.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numTIFFQuality.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTIFFQuality.Name = "numTIFFQuality"
        HelpProvider.SetShowHelp(Me.numTIFFQuality, CType(resources.GetObject("numTIFFQuality.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.numTIFFQuality, resources.GetString("numTIFFQuality.ToolTip"))
        Me.numTIFFQuality.Value = New Decimal(New Integer() {97, 0, 0, 0})
        'labTIFFQuality
        resources.ApplyResources(Me.labTIFFQuality, "labTIFFQuality")
        Me.labTIFFQuality.Name = "labTIFFQuality"
        HelpProvider.SetShowHelp(Me.labTIFFQuality, CType(resources.GetObject("labTIFFQuality.ShowHelp"), Boolean))
        'Label34
        resources.ApplyResources(Label34, "Label34")
        Label34.BackColor = System.Drawing.Color.DeepSkyBlue
        tabTiff_TableLayoutPanel.SetColumnSpan(Label34, 2)
        Label34.ForeColor = System.Drawing.Color.White
        Label34.Name = "Label34"
        HelpProvider.SetShowHelp(Label34, CType(resources.GetObject("Label34.ShowHelp"), Boolean))
        'chkTIFFExif
        resources.ApplyResources(Me.chkTIFFExif, "chkTIFFExif")
        tabTiff_TableLayoutPanel.SetColumnSpan(Me.chkTIFFExif, 2)
        HelpProvider.SetHelpKeyword(Me.chkTIFFExif, resources.GetString("chkTIFFExif.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkTIFFExif, CType(resources.GetObject("chkTIFFExif.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkTIFFExif.Name = "chkTIFFExif"
        HelpProvider.SetShowHelp(Me.chkTIFFExif, CType(resources.GetObject("chkTIFFExif.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkTIFFExif, resources.GetString("chkTIFFExif.ToolTip"))
        Me.chkTIFFExif.UseVisualStyleBackColor = True
        'chkTIFFIPTC
        resources.ApplyResources(Me.chkTIFFIPTC, "chkTIFFIPTC")
        tabTiff_TableLayoutPanel.SetColumnSpan(Me.chkTIFFIPTC, 2)
        HelpProvider.SetHelpKeyword(Me.chkTIFFIPTC, resources.GetString("chkTIFFIPTC.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkTIFFIPTC, CType(resources.GetObject("chkTIFFIPTC.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkTIFFIPTC.Name = "chkTIFFIPTC"
        HelpProvider.SetShowHelp(Me.chkTIFFIPTC, CType(resources.GetObject("chkTIFFIPTC.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkTIFFIPTC, resources.GetString("chkTIFFIPTC.ToolTip"))
        Me.chkTIFFIPTC.UseVisualStyleBackColor = True
        'chkTIFFXMP
        resources.ApplyResources(Me.chkTIFFXMP, "chkTIFFXMP")
        tabTiff_TableLayoutPanel.SetColumnSpan(Me.chkTIFFXMP, 2)
        HelpProvider.SetHelpKeyword(Me.chkTIFFXMP, resources.GetString("chkTIFFXMP.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkTIFFXMP, CType(resources.GetObject("chkTIFFXMP.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkTIFFXMP.Name = "chkTIFFXMP"
        HelpProvider.SetShowHelp(Me.chkTIFFXMP, CType(resources.GetObject("chkTIFFXMP.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkTIFFXMP, resources.GetString("chkTIFFXMP.ToolTip"))
        Me.chkTIFFXMP.UseVisualStyleBackColor = True
        'Label33
        resources.ApplyResources(Label33, "Label33")
        Label33.BackColor = System.Drawing.Color.DeepSkyBlue
        tabTiff_TableLayoutPanel.SetColumnSpan(Label33, 2)
        Label33.ForeColor = System.Drawing.Color.White
        Label33.Name = "Label33"
        HelpProvider.SetShowHelp(Label33, CType(resources.GetObject("Label33.ShowHelp"), Boolean))
        'chkTIFFEXIFThumb
        resources.ApplyResources(Me.chkTIFFEXIFThumb, "chkTIFFEXIFThumb")
        tabTiff_TableLayoutPanel.SetColumnSpan(Me.chkTIFFEXIFThumb, 2)
        HelpProvider.SetHelpKeyword(Me.chkTIFFEXIFThumb, resources.GetString("chkTIFFEXIFThumb.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkTIFFEXIFThumb, CType(resources.GetObject("chkTIFFEXIFThumb.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkTIFFEXIFThumb.Name = "chkTIFFEXIFThumb"
        HelpProvider.SetShowHelp(Me.chkTIFFEXIFThumb, CType(resources.GetObject("chkTIFFEXIFThumb.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkTIFFEXIFThumb, resources.GetString("chkTIFFEXIFThumb.ToolTip"))
        Me.chkTIFFEXIFThumb.UseVisualStyleBackColor = True
        'chkTIFFTiffThumb
        resources.ApplyResources(Me.chkTIFFTiffThumb, "chkTIFFTiffThumb")
        tabTiff_TableLayoutPanel.SetColumnSpan(Me.chkTIFFTiffThumb, 2)
        HelpProvider.SetHelpKeyword(Me.chkTIFFTiffThumb, resources.GetString("chkTIFFTiffThumb.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkTIFFTiffThumb, CType(resources.GetObject("chkTIFFTiffThumb.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkTIFFTiffThumb.Name = "chkTIFFTiffThumb"
        HelpProvider.SetShowHelp(Me.chkTIFFTiffThumb, CType(resources.GetObject("chkTIFFTiffThumb.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkTIFFTiffThumb, resources.GetString("chkTIFFTiffThumb.ToolTip"))
        Me.chkTIFFTiffThumb.UseVisualStyleBackColor = True
        'cmbTIFFCompression
        resources.ApplyResources(Me.cmbTIFFCompression, "cmbTIFFCompression")
        Me.cmbTIFFCompression.BackColor = System.Drawing.SystemColors.Window
        Me.cmbTIFFCompression.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbTIFFCompression.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbTIFFCompression, resources.GetString("cmbTIFFCompression.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbTIFFCompression, CType(resources.GetObject("cmbTIFFCompression.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbTIFFCompression.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbTIFFCompression.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbTIFFCompression.Items.AddRange(New Object() {resources.GetString("cmbTIFFCompression.Items"), resources.GetString("cmbTIFFCompression.Items1"), resources.GetString("cmbTIFFCompression.Items2"), resources.GetString("cmbTIFFCompression.Items3"), resources.GetString("cmbTIFFCompression.Items4")})
        Me.cmbTIFFCompression.Name = "cmbTIFFCompression"
        Me.cmbTIFFCompression.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbTIFFCompression, CType(resources.GetObject("cmbTIFFCompression.ShowHelp"), Boolean))
        Me.cmbTIFFCompression.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbTIFFCompression, resources.GetString("cmbTIFFCompression.ToolTip"))
        'Label32
        resources.ApplyResources(Label32, "Label32")
        Label32.Name = "Label32"
        HelpProvider.SetShowHelp(Label32, CType(resources.GetObject("Label32.ShowHelp"), Boolean))
        'chkTIFFTransparency
        resources.ApplyResources(Me.chkTIFFTransparency, "chkTIFFTransparency")
        tabTiff_TableLayoutPanel.SetColumnSpan(Me.chkTIFFTransparency, 2)
        HelpProvider.SetHelpKeyword(Me.chkTIFFTransparency, resources.GetString("chkTIFFTransparency.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkTIFFTransparency, CType(resources.GetObject("chkTIFFTransparency.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkTIFFTransparency.Name = "chkTIFFTransparency"
        HelpProvider.SetShowHelp(Me.chkTIFFTransparency, CType(resources.GetObject("chkTIFFTransparency.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkTIFFTransparency, resources.GetString("chkTIFFTransparency.ToolTip"))
        Me.chkTIFFTransparency.UseVisualStyleBackColor = True
        'tabPNG
        Me.tabPNG.BackColor = System.Drawing.SystemColors.Window
        Me.tabPNG.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabPNG.Controls.Add(tabPNG_TableLayoutPanel)
        resources.ApplyResources(Me.tabPNG, "tabPNG")
        Me.tabPNG.Name = "tabPNG"
        HelpProvider.SetShowHelp(Me.tabPNG, CType(resources.GetObject("tabPNG.ShowHelp"), Boolean))
        Me.tabPNG.TabColor = System.Drawing.Color.LimeGreen
        Me.tabPNG.TabColorSelected = System.Drawing.Color.LimeGreen
        Me.tabPNG.TabFont = New System.Drawing.Font("tabPNG.TabFont", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabPNG.TabForeColor = System.Drawing.Color.White
        Me.tabPNG.TabForeColorSelected = System.Drawing.Color.White
        Me.tabPNG.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        Me.tabPNG.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        ToolTip.SetToolTip(Me.tabPNG, resources.GetString("tabPNG.ToolTip"))
        'tabPNG_TableLayoutPanel
        resources.ApplyResources(tabPNG_TableLayoutPanel, "tabPNG_TableLayoutPanel")
        tabPNG_TableLayoutPanel.Controls.Add(Label22, 0, 3)
        tabPNG_TableLayoutPanel.Controls.Add(Me.chkPNGExif, 0, 4)
        tabPNG_TableLayoutPanel.Controls.Add(Me.chkPNGIPTC, 0, 5)
        tabPNG_TableLayoutPanel.Controls.Add(Me.chkPNGXMP, 0, 6)
        tabPNG_TableLayoutPanel.Controls.Add(Me.chkPNGTransparency, 0, 2)
        tabPNG_TableLayoutPanel.Controls.Add(Me.cmbPNGFormatExif, 3, 4)
        tabPNG_TableLayoutPanel.Controls.Add(Label29, 2, 4)
        tabPNG_TableLayoutPanel.Controls.Add(Label31, 2, 5)
        tabPNG_TableLayoutPanel.Controls.Add(Me.cmbPNGFormatIPTC, 3, 5)
        tabPNG_TableLayoutPanel.Controls.Add(Me.labPNGSubFormat, 0, 0)
        tabPNG_TableLayoutPanel.Controls.Add(Me.cmbPNGSubFormat, 1, 0)
        HelpProvider.SetHelpKeyword(tabPNG_TableLayoutPanel, resources.GetString("tabPNG_TableLayoutPanel.HelpKeyword"))
        HelpProvider.SetHelpNavigator(tabPNG_TableLayoutPanel, CType(resources.GetObject("tabPNG_TableLayoutPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        tabPNG_TableLayoutPanel.Name = "tabPNG_TableLayoutPanel"
        HelpProvider.SetShowHelp(tabPNG_TableLayoutPanel, CType(resources.GetObject("tabPNG_TableLayoutPanel.ShowHelp"), Boolean))
        'Label22
        resources.ApplyResources(Label22, "Label22")
        Label22.BackColor = System.Drawing.Color.DeepSkyBlue
        tabPNG_TableLayoutPanel.SetColumnSpan(Label22, 4)
        Label22.ForeColor = System.Drawing.Color.White
        Label22.Name = "Label22"
        HelpProvider.SetShowHelp(Label22, CType(resources.GetObject("Label22.ShowHelp"), Boolean))
        'chkPNGExif
        resources.ApplyResources(Me.chkPNGExif, "chkPNGExif")
        tabPNG_TableLayoutPanel.SetColumnSpan(Me.chkPNGExif, 2)
        HelpProvider.SetHelpKeyword(Me.chkPNGExif, resources.GetString("chkPNGExif.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkPNGExif, CType(resources.GetObject("chkPNGExif.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkPNGExif.Name = "chkPNGExif"
        HelpProvider.SetShowHelp(Me.chkPNGExif, CType(resources.GetObject("chkPNGExif.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkPNGExif, resources.GetString("chkPNGExif.ToolTip"))
        Me.chkPNGExif.UseVisualStyleBackColor = True
        'chkPNGIPTC
        resources.ApplyResources(Me.chkPNGIPTC, "chkPNGIPTC")
        tabPNG_TableLayoutPanel.SetColumnSpan(Me.chkPNGIPTC, 2)
        HelpProvider.SetHelpKeyword(Me.chkPNGIPTC, resources.GetString("chkPNGIPTC.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkPNGIPTC, CType(resources.GetObject("chkPNGIPTC.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkPNGIPTC.Name = "chkPNGIPTC"
        HelpProvider.SetShowHelp(Me.chkPNGIPTC, CType(resources.GetObject("chkPNGIPTC.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkPNGIPTC, resources.GetString("chkPNGIPTC.ToolTip"))
        Me.chkPNGIPTC.UseVisualStyleBackColor = True
        'chkPNGXMP
        resources.ApplyResources(Me.chkPNGXMP, "chkPNGXMP")
        tabPNG_TableLayoutPanel.SetColumnSpan(Me.chkPNGXMP, 2)
        HelpProvider.SetHelpKeyword(Me.chkPNGXMP, resources.GetString("chkPNGXMP.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkPNGXMP, CType(resources.GetObject("chkPNGXMP.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkPNGXMP.Name = "chkPNGXMP"
        HelpProvider.SetShowHelp(Me.chkPNGXMP, CType(resources.GetObject("chkPNGXMP.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkPNGXMP, resources.GetString("chkPNGXMP.ToolTip"))
        Me.chkPNGXMP.UseVisualStyleBackColor = True
        'chkPNGTransparency
        resources.ApplyResources(Me.chkPNGTransparency, "chkPNGTransparency")
        tabPNG_TableLayoutPanel.SetColumnSpan(Me.chkPNGTransparency, 2)
        HelpProvider.SetHelpKeyword(Me.chkPNGTransparency, resources.GetString("chkPNGTransparency.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkPNGTransparency, CType(resources.GetObject("chkPNGTransparency.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkPNGTransparency.Name = "chkPNGTransparency"
        HelpProvider.SetShowHelp(Me.chkPNGTransparency, CType(resources.GetObject("chkPNGTransparency.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkPNGTransparency, resources.GetString("chkPNGTransparency.ToolTip"))
        Me.chkPNGTransparency.UseVisualStyleBackColor = True
        'cmbPNGFormatExif
        resources.ApplyResources(Me.cmbPNGFormatExif, "cmbPNGFormatExif")
        Me.cmbPNGFormatExif.BackColor = System.Drawing.SystemColors.Window
        Me.cmbPNGFormatExif.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPNGFormatExif.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbPNGFormatExif, resources.GetString("cmbPNGFormatExif.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbPNGFormatExif, CType(resources.GetObject("cmbPNGFormatExif.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbPNGFormatExif.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbPNGFormatExif.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbPNGFormatExif.Items.AddRange(New Object() {resources.GetString("cmbPNGFormatExif.Items"), resources.GetString("cmbPNGFormatExif.Items1")})
        Me.cmbPNGFormatExif.Name = "cmbPNGFormatExif"
        Me.cmbPNGFormatExif.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbPNGFormatExif, CType(resources.GetObject("cmbPNGFormatExif.ShowHelp"), Boolean))
        Me.cmbPNGFormatExif.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbPNGFormatExif, resources.GetString("cmbPNGFormatExif.ToolTip"))
        'Label29
        resources.ApplyResources(Label29, "Label29")
        Label29.Name = "Label29"
        HelpProvider.SetShowHelp(Label29, CType(resources.GetObject("Label29.ShowHelp"), Boolean))
        'Label31
        resources.ApplyResources(Label31, "Label31")
        Label31.Name = "Label31"
        HelpProvider.SetShowHelp(Label31, CType(resources.GetObject("Label31.ShowHelp"), Boolean))
        'cmbPNGFormatIPTC
        resources.ApplyResources(Me.cmbPNGFormatIPTC, "cmbPNGFormatIPTC")
        Me.cmbPNGFormatIPTC.BackColor = System.Drawing.SystemColors.Window
        Me.cmbPNGFormatIPTC.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPNGFormatIPTC.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbPNGFormatIPTC, resources.GetString("cmbPNGFormatIPTC.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbPNGFormatIPTC, CType(resources.GetObject("cmbPNGFormatIPTC.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbPNGFormatIPTC.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbPNGFormatIPTC.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbPNGFormatIPTC.Items.AddRange(New Object() {resources.GetString("cmbPNGFormatIPTC.Items"), resources.GetString("cmbPNGFormatIPTC.Items1")})
        Me.cmbPNGFormatIPTC.Name = "cmbPNGFormatIPTC"
        Me.cmbPNGFormatIPTC.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbPNGFormatIPTC, CType(resources.GetObject("cmbPNGFormatIPTC.ShowHelp"), Boolean))
        Me.cmbPNGFormatIPTC.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbPNGFormatIPTC, resources.GetString("cmbPNGFormatIPTC.ToolTip"))
        'labPNGSubFormat
        resources.ApplyResources(Me.labPNGSubFormat, "labPNGSubFormat")
        Me.labPNGSubFormat.Name = "labPNGSubFormat"
        HelpProvider.SetShowHelp(Me.labPNGSubFormat, CType(resources.GetObject("labPNGSubFormat.ShowHelp"), Boolean))
        'cmbPNGSubFormat
        resources.ApplyResources(Me.cmbPNGSubFormat, "cmbPNGSubFormat")
        Me.cmbPNGSubFormat.BackColor = System.Drawing.SystemColors.Window
        tabPNG_TableLayoutPanel.SetColumnSpan(Me.cmbPNGSubFormat, 3)
        Me.cmbPNGSubFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPNGSubFormat.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbPNGSubFormat, resources.GetString("cmbPNGSubFormat.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbPNGSubFormat, CType(resources.GetObject("cmbPNGSubFormat.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbPNGSubFormat.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbPNGSubFormat.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbPNGSubFormat.Items.AddRange(New Object() {resources.GetString("cmbPNGSubFormat.Items"), resources.GetString("cmbPNGSubFormat.Items1")})
        Me.cmbPNGSubFormat.Name = "cmbPNGSubFormat"
        Me.cmbPNGSubFormat.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbPNGSubFormat, CType(resources.GetObject("cmbPNGSubFormat.ShowHelp"), Boolean))
        Me.cmbPNGSubFormat.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbPNGSubFormat, resources.GetString("cmbPNGSubFormat.ToolTip"))
        'tabWebP
        Me.tabWebP.Controls.Add(tabWebP_TableLayoutPanel)
        resources.ApplyResources(Me.tabWebP, "tabWebP")
        Me.tabWebP.Name = "tabWebP"
        HelpProvider.SetShowHelp(Me.tabWebP, CType(resources.GetObject("tabWebP.ShowHelp"), Boolean))
        Me.tabWebP.TabColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tabWebP.TabColorSelected = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tabWebP.TabFont = New System.Drawing.Font("tabWebP.TabFont", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabWebP.TabForeColor = System.Drawing.Color.White
        Me.tabWebP.TabForeColorSelected = System.Drawing.Color.White
        Me.tabWebP.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        Me.tabWebP.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        ToolTip.SetToolTip(Me.tabWebP, resources.GetString("tabWebP.ToolTip"))
        Me.tabWebP.UseVisualStyleBackColor = True
        'tabWebP_TableLayoutPanel
        resources.ApplyResources(tabWebP_TableLayoutPanel, "tabWebP_TableLayoutPanel")
        tabWebP_TableLayoutPanel.Controls.Add(Me.chkWebPDPI, 0, 6)
        tabWebP_TableLayoutPanel.Controls.Add(Me.numWebPQuality, 1, 0)
        tabWebP_TableLayoutPanel.Controls.Add(Me.labWebPQuality, 0, 0)
        tabWebP_TableLayoutPanel.Controls.Add(Label71, 0, 2)
        tabWebP_TableLayoutPanel.Controls.Add(Me.chkWebPExif, 0, 3)
        tabWebP_TableLayoutPanel.Controls.Add(Me.chkWebPIPTC, 0, 4)
        tabWebP_TableLayoutPanel.Controls.Add(Me.chkWebPXMP, 0, 5)
        tabWebP_TableLayoutPanel.Controls.Add(Label72, 2, 2)
        tabWebP_TableLayoutPanel.Controls.Add(Me.chkWebPExifThumbnail, 2, 3)
        tabWebP_TableLayoutPanel.Controls.Add(Me.cmbWebPCompression, 3, 0)
        tabWebP_TableLayoutPanel.Controls.Add(Label73, 2, 0)
        tabWebP_TableLayoutPanel.Controls.Add(Me.chkWebPTransparency, 0, 1)
        HelpProvider.SetHelpKeyword(tabWebP_TableLayoutPanel, resources.GetString("tabWebP_TableLayoutPanel.HelpKeyword"))
        HelpProvider.SetHelpNavigator(tabWebP_TableLayoutPanel, CType(resources.GetObject("tabWebP_TableLayoutPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        tabWebP_TableLayoutPanel.Name = "tabWebP_TableLayoutPanel"
        HelpProvider.SetShowHelp(tabWebP_TableLayoutPanel, CType(resources.GetObject("tabWebP_TableLayoutPanel.ShowHelp"), Boolean))
        'chkWebPDPI
        resources.ApplyResources(Me.chkWebPDPI, "chkWebPDPI")
        tabWebP_TableLayoutPanel.SetColumnSpan(Me.chkWebPDPI, 2)
        HelpProvider.SetHelpKeyword(Me.chkWebPDPI, resources.GetString("chkWebPDPI.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkWebPDPI, CType(resources.GetObject("chkWebPDPI.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkWebPDPI.Name = "chkWebPDPI"
        HelpProvider.SetShowHelp(Me.chkWebPDPI, CType(resources.GetObject("chkWebPDPI.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkWebPDPI, resources.GetString("chkWebPDPI.ToolTip"))
        Me.chkWebPDPI.UseVisualStyleBackColor = True
        'numWebPQuality
        resources.ApplyResources(Me.numWebPQuality, "numWebPQuality")
        HelpProvider.SetHelpKeyword(Me.numWebPQuality, resources.GetString("numWebPQuality.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.numWebPQuality, CType(resources.GetObject("numWebPQuality.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numWebPQuality.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numWebPQuality.Name = "numWebPQuality"
        HelpProvider.SetShowHelp(Me.numWebPQuality, CType(resources.GetObject("numWebPQuality.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.numWebPQuality, resources.GetString("numWebPQuality.ToolTip"))
        Me.numWebPQuality.Value = New Decimal(New Integer() {97, 0, 0, 0})
        'labWebPQuality
        resources.ApplyResources(Me.labWebPQuality, "labWebPQuality")
        Me.labWebPQuality.Name = "labWebPQuality"
        HelpProvider.SetShowHelp(Me.labWebPQuality, CType(resources.GetObject("labWebPQuality.ShowHelp"), Boolean))
        'Label71
        resources.ApplyResources(Label71, "Label71")
        Label71.BackColor = System.Drawing.Color.DeepSkyBlue
        tabWebP_TableLayoutPanel.SetColumnSpan(Label71, 2)
        Label71.ForeColor = System.Drawing.Color.White
        Label71.Name = "Label71"
        HelpProvider.SetShowHelp(Label71, CType(resources.GetObject("Label71.ShowHelp"), Boolean))
        'chkWebPExif
        resources.ApplyResources(Me.chkWebPExif, "chkWebPExif")
        tabWebP_TableLayoutPanel.SetColumnSpan(Me.chkWebPExif, 2)
        HelpProvider.SetHelpKeyword(Me.chkWebPExif, resources.GetString("chkWebPExif.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkWebPExif, CType(resources.GetObject("chkWebPExif.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkWebPExif.Name = "chkWebPExif"
        HelpProvider.SetShowHelp(Me.chkWebPExif, CType(resources.GetObject("chkWebPExif.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkWebPExif, resources.GetString("chkWebPExif.ToolTip"))
        Me.chkWebPExif.UseVisualStyleBackColor = True
        'chkWebPIPTC
        resources.ApplyResources(Me.chkWebPIPTC, "chkWebPIPTC")
        tabWebP_TableLayoutPanel.SetColumnSpan(Me.chkWebPIPTC, 2)
        HelpProvider.SetHelpKeyword(Me.chkWebPIPTC, resources.GetString("chkWebPIPTC.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkWebPIPTC, CType(resources.GetObject("chkWebPIPTC.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkWebPIPTC.Name = "chkWebPIPTC"
        HelpProvider.SetShowHelp(Me.chkWebPIPTC, CType(resources.GetObject("chkWebPIPTC.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkWebPIPTC, resources.GetString("chkWebPIPTC.ToolTip"))
        Me.chkWebPIPTC.UseVisualStyleBackColor = True
        'chkWebPXMP
        resources.ApplyResources(Me.chkWebPXMP, "chkWebPXMP")
        tabWebP_TableLayoutPanel.SetColumnSpan(Me.chkWebPXMP, 2)
        HelpProvider.SetHelpKeyword(Me.chkWebPXMP, resources.GetString("chkWebPXMP.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkWebPXMP, CType(resources.GetObject("chkWebPXMP.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkWebPXMP.Name = "chkWebPXMP"
        HelpProvider.SetShowHelp(Me.chkWebPXMP, CType(resources.GetObject("chkWebPXMP.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkWebPXMP, resources.GetString("chkWebPXMP.ToolTip"))
        Me.chkWebPXMP.UseVisualStyleBackColor = True
        'Label72
        resources.ApplyResources(Label72, "Label72")
        Label72.BackColor = System.Drawing.Color.DeepSkyBlue
        tabWebP_TableLayoutPanel.SetColumnSpan(Label72, 2)
        Label72.ForeColor = System.Drawing.Color.White
        Label72.Name = "Label72"
        HelpProvider.SetShowHelp(Label72, CType(resources.GetObject("Label72.ShowHelp"), Boolean))
        'chkWebPExifThumbnail
        resources.ApplyResources(Me.chkWebPExifThumbnail, "chkWebPExifThumbnail")
        tabWebP_TableLayoutPanel.SetColumnSpan(Me.chkWebPExifThumbnail, 2)
        HelpProvider.SetHelpKeyword(Me.chkWebPExifThumbnail, resources.GetString("chkWebPExifThumbnail.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkWebPExifThumbnail, CType(resources.GetObject("chkWebPExifThumbnail.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkWebPExifThumbnail.Name = "chkWebPExifThumbnail"
        HelpProvider.SetShowHelp(Me.chkWebPExifThumbnail, CType(resources.GetObject("chkWebPExifThumbnail.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkWebPExifThumbnail, resources.GetString("chkWebPExifThumbnail.ToolTip"))
        Me.chkWebPExifThumbnail.UseVisualStyleBackColor = True
        'cmbWebPCompression
        resources.ApplyResources(Me.cmbWebPCompression, "cmbWebPCompression")
        Me.cmbWebPCompression.BackColor = System.Drawing.SystemColors.Window
        Me.cmbWebPCompression.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbWebPCompression.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbWebPCompression, resources.GetString("cmbWebPCompression.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbWebPCompression, CType(resources.GetObject("cmbWebPCompression.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbWebPCompression.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbWebPCompression.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbWebPCompression.Items.AddRange(New Object() {resources.GetString("cmbWebPCompression.Items"), resources.GetString("cmbWebPCompression.Items1")})
        Me.cmbWebPCompression.Name = "cmbWebPCompression"
        Me.cmbWebPCompression.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbWebPCompression, CType(resources.GetObject("cmbWebPCompression.ShowHelp"), Boolean))
        Me.cmbWebPCompression.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbWebPCompression, resources.GetString("cmbWebPCompression.ToolTip"))
        'Label73
        resources.ApplyResources(Label73, "Label73")
        Label73.Name = "Label73"
        HelpProvider.SetShowHelp(Label73, CType(resources.GetObject("Label73.ShowHelp"), Boolean))
        'chkWebPTransparency
        resources.ApplyResources(Me.chkWebPTransparency, "chkWebPTransparency")
        tabWebP_TableLayoutPanel.SetColumnSpan(Me.chkWebPTransparency, 2)
        HelpProvider.SetHelpKeyword(Me.chkWebPTransparency, resources.GetString("chkWebPTransparency.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkWebPTransparency, CType(resources.GetObject("chkWebPTransparency.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkWebPTransparency.Name = "chkWebPTransparency"
        HelpProvider.SetShowHelp(Me.chkWebPTransparency, CType(resources.GetObject("chkWebPTransparency.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkWebPTransparency, resources.GetString("chkWebPTransparency.ToolTip"))
        Me.chkWebPTransparency.UseVisualStyleBackColor = True
        'tabJPEGXR
        Me.tabJPEGXR.Controls.Add(tabJPEGXR_TableLayoutPanel)
        resources.ApplyResources(Me.tabJPEGXR, "tabJPEGXR")
        Me.tabJPEGXR.Name = "tabJPEGXR"
        HelpProvider.SetShowHelp(Me.tabJPEGXR, CType(resources.GetObject("tabJPEGXR.ShowHelp"), Boolean))
        Me.tabJPEGXR.TabColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tabJPEGXR.TabColorSelected = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tabJPEGXR.TabFont = New System.Drawing.Font("tabJPEGXR.TabFont", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabJPEGXR.TabForeColor = System.Drawing.Color.White
        Me.tabJPEGXR.TabForeColorSelected = System.Drawing.Color.White
        Me.tabJPEGXR.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        Me.tabJPEGXR.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        ToolTip.SetToolTip(Me.tabJPEGXR, resources.GetString("tabJPEGXR.ToolTip"))
        Me.tabJPEGXR.UseVisualStyleBackColor = True
        'tabJPEGXR_TableLayoutPanel
        resources.ApplyResources(tabJPEGXR_TableLayoutPanel, "tabJPEGXR_TableLayoutPanel")
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.numJXRQuality, 1, 1)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.labJXRQuality, 0, 1)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Label78, 0, 3)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.chkJXRExif, 0, 4)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.chkJXRIPTC, 0, 5)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.chkJXRXMP, 0, 6)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Label79, 2, 3)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.chkJXRThumbnail, 2, 4)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.cmbJXRCompression, 3, 1)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Label80, 2, 1)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.chkJXRTransparency, 0, 2)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.labJXRSubFormat, 0, 0)
        tabJPEGXR_TableLayoutPanel.Controls.Add(Me.cmbJXRSubFormat, 1, 0)
        HelpProvider.SetHelpKeyword(tabJPEGXR_TableLayoutPanel, resources.GetString("tabJPEGXR_TableLayoutPanel.HelpKeyword"))
        HelpProvider.SetHelpNavigator(tabJPEGXR_TableLayoutPanel, CType(resources.GetObject("tabJPEGXR_TableLayoutPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        tabJPEGXR_TableLayoutPanel.Name = "tabJPEGXR_TableLayoutPanel"
        HelpProvider.SetShowHelp(tabJPEGXR_TableLayoutPanel, CType(resources.GetObject("tabJPEGXR_TableLayoutPanel.ShowHelp"), Boolean))
        'numJXRQuality
        resources.ApplyResources(Me.numJXRQuality, "numJXRQuality")
        HelpProvider.SetHelpKeyword(Me.numJXRQuality, resources.GetString("numJXRQuality.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.numJXRQuality, CType(resources.GetObject("numJXRQuality.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numJXRQuality.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numJXRQuality.Name = "numJXRQuality"
        HelpProvider.SetShowHelp(Me.numJXRQuality, CType(resources.GetObject("numJXRQuality.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.numJXRQuality, resources.GetString("numJXRQuality.ToolTip"))
        Me.numJXRQuality.Value = New Decimal(New Integer() {97, 0, 0, 0})
        'labJXRQuality
        resources.ApplyResources(Me.labJXRQuality, "labJXRQuality")
        Me.labJXRQuality.Name = "labJXRQuality"
        HelpProvider.SetShowHelp(Me.labJXRQuality, CType(resources.GetObject("labJXRQuality.ShowHelp"), Boolean))
        'Label78
        resources.ApplyResources(Label78, "Label78")
        Label78.BackColor = System.Drawing.Color.DeepSkyBlue
        tabJPEGXR_TableLayoutPanel.SetColumnSpan(Label78, 2)
        Label78.ForeColor = System.Drawing.Color.White
        Label78.Name = "Label78"
        HelpProvider.SetShowHelp(Label78, CType(resources.GetObject("Label78.ShowHelp"), Boolean))
        'chkJXRExif
        resources.ApplyResources(Me.chkJXRExif, "chkJXRExif")
        tabJPEGXR_TableLayoutPanel.SetColumnSpan(Me.chkJXRExif, 2)
        HelpProvider.SetHelpKeyword(Me.chkJXRExif, resources.GetString("chkJXRExif.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJXRExif, CType(resources.GetObject("chkJXRExif.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJXRExif.Name = "chkJXRExif"
        HelpProvider.SetShowHelp(Me.chkJXRExif, CType(resources.GetObject("chkJXRExif.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJXRExif, resources.GetString("chkJXRExif.ToolTip"))
        Me.chkJXRExif.UseVisualStyleBackColor = True
        'chkJXRIPTC
        resources.ApplyResources(Me.chkJXRIPTC, "chkJXRIPTC")
        tabJPEGXR_TableLayoutPanel.SetColumnSpan(Me.chkJXRIPTC, 2)
        HelpProvider.SetHelpKeyword(Me.chkJXRIPTC, resources.GetString("chkJXRIPTC.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJXRIPTC, CType(resources.GetObject("chkJXRIPTC.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJXRIPTC.Name = "chkJXRIPTC"
        HelpProvider.SetShowHelp(Me.chkJXRIPTC, CType(resources.GetObject("chkJXRIPTC.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJXRIPTC, resources.GetString("chkJXRIPTC.ToolTip"))
        Me.chkJXRIPTC.UseVisualStyleBackColor = True
        'chkJXRXMP
        resources.ApplyResources(Me.chkJXRXMP, "chkJXRXMP")
        tabJPEGXR_TableLayoutPanel.SetColumnSpan(Me.chkJXRXMP, 2)
        HelpProvider.SetHelpKeyword(Me.chkJXRXMP, resources.GetString("chkJXRXMP.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJXRXMP, CType(resources.GetObject("chkJXRXMP.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJXRXMP.Name = "chkJXRXMP"
        HelpProvider.SetShowHelp(Me.chkJXRXMP, CType(resources.GetObject("chkJXRXMP.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJXRXMP, resources.GetString("chkJXRXMP.ToolTip"))
        Me.chkJXRXMP.UseVisualStyleBackColor = True
        'Label79
        resources.ApplyResources(Label79, "Label79")
        Label79.BackColor = System.Drawing.Color.DeepSkyBlue
        tabJPEGXR_TableLayoutPanel.SetColumnSpan(Label79, 2)
        Label79.ForeColor = System.Drawing.Color.White
        Label79.Name = "Label79"
        HelpProvider.SetShowHelp(Label79, CType(resources.GetObject("Label79.ShowHelp"), Boolean))
        'chkJXRThumbnail
        resources.ApplyResources(Me.chkJXRThumbnail, "chkJXRThumbnail")
        tabJPEGXR_TableLayoutPanel.SetColumnSpan(Me.chkJXRThumbnail, 2)
        HelpProvider.SetHelpKeyword(Me.chkJXRThumbnail, resources.GetString("chkJXRThumbnail.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJXRThumbnail, CType(resources.GetObject("chkJXRThumbnail.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJXRThumbnail.Name = "chkJXRThumbnail"
        HelpProvider.SetShowHelp(Me.chkJXRThumbnail, CType(resources.GetObject("chkJXRThumbnail.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJXRThumbnail, resources.GetString("chkJXRThumbnail.ToolTip"))
        Me.chkJXRThumbnail.UseVisualStyleBackColor = True
        'cmbJXRCompression
        resources.ApplyResources(Me.cmbJXRCompression, "cmbJXRCompression")
        Me.cmbJXRCompression.BackColor = System.Drawing.SystemColors.Window
        Me.cmbJXRCompression.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbJXRCompression.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbJXRCompression, resources.GetString("cmbJXRCompression.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbJXRCompression, CType(resources.GetObject("cmbJXRCompression.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbJXRCompression.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbJXRCompression.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbJXRCompression.Items.AddRange(New Object() {resources.GetString("cmbJXRCompression.Items"), resources.GetString("cmbJXRCompression.Items1"), resources.GetString("cmbJXRCompression.Items2"), resources.GetString("cmbJXRCompression.Items3")})
        Me.cmbJXRCompression.Name = "cmbJXRCompression"
        Me.cmbJXRCompression.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbJXRCompression, CType(resources.GetObject("cmbJXRCompression.ShowHelp"), Boolean))
        Me.cmbJXRCompression.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbJXRCompression, resources.GetString("cmbJXRCompression.ToolTip"))
        'Label80
        resources.ApplyResources(Label80, "Label80")
        Label80.Name = "Label80"
        HelpProvider.SetShowHelp(Label80, CType(resources.GetObject("Label80.ShowHelp"), Boolean))
        'chkJXRTransparency
        resources.ApplyResources(Me.chkJXRTransparency, "chkJXRTransparency")
        tabJPEGXR_TableLayoutPanel.SetColumnSpan(Me.chkJXRTransparency, 2)
        HelpProvider.SetHelpKeyword(Me.chkJXRTransparency, resources.GetString("chkJXRTransparency.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkJXRTransparency, CType(resources.GetObject("chkJXRTransparency.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJXRTransparency.Name = "chkJXRTransparency"
        HelpProvider.SetShowHelp(Me.chkJXRTransparency, CType(resources.GetObject("chkJXRTransparency.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkJXRTransparency, resources.GetString("chkJXRTransparency.ToolTip"))
        Me.chkJXRTransparency.UseVisualStyleBackColor = True
        'labJXRSubFormat
        resources.ApplyResources(Me.labJXRSubFormat, "labJXRSubFormat")
        Me.labJXRSubFormat.Name = "labJXRSubFormat"
        HelpProvider.SetShowHelp(Me.labJXRSubFormat, CType(resources.GetObject("labJXRSubFormat.ShowHelp"), Boolean))
        'cmbJXRSubFormat
        resources.ApplyResources(Me.cmbJXRSubFormat, "cmbJXRSubFormat")
        Me.cmbJXRSubFormat.BackColor = System.Drawing.SystemColors.Window
        tabJPEGXR_TableLayoutPanel.SetColumnSpan(Me.cmbJXRSubFormat, 3)
        Me.cmbJXRSubFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbJXRSubFormat.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbJXRSubFormat, resources.GetString("cmbJXRSubFormat.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbJXRSubFormat, CType(resources.GetObject("cmbJXRSubFormat.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbJXRSubFormat.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbJXRSubFormat.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbJXRSubFormat.Items.AddRange(New Object() {resources.GetString("cmbJXRSubFormat.Items"), resources.GetString("cmbJXRSubFormat.Items1"), resources.GetString("cmbJXRSubFormat.Items2")})
        Me.cmbJXRSubFormat.Name = "cmbJXRSubFormat"
        Me.cmbJXRSubFormat.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbJXRSubFormat, CType(resources.GetObject("cmbJXRSubFormat.ShowHelp"), Boolean))
        Me.cmbJXRSubFormat.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbJXRSubFormat, resources.GetString("cmbJXRSubFormat.ToolTip"))
        'tabBMP
        Me.tabBMP.Controls.Add(tabBMP_TableLayoutPanel)
        HelpProvider.SetHelpKeyword(Me.tabBMP, resources.GetString("tabBMP.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.tabBMP, CType(resources.GetObject("tabBMP.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.tabBMP, "tabBMP")
        Me.tabBMP.Name = "tabBMP"
        HelpProvider.SetShowHelp(Me.tabBMP, CType(resources.GetObject("tabBMP.ShowHelp"), Boolean))
        Me.tabBMP.TabColor = System.Drawing.Color.ForestGreen
        Me.tabBMP.TabColorSelected = System.Drawing.Color.ForestGreen
        Me.tabBMP.TabFont = New System.Drawing.Font("tabBMP.TabFont", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabBMP.TabForeColor = System.Drawing.Color.White
        Me.tabBMP.TabForeColorSelected = System.Drawing.Color.White
        Me.tabBMP.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        Me.tabBMP.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        ToolTip.SetToolTip(Me.tabBMP, resources.GetString("tabBMP.ToolTip"))
        Me.tabBMP.UseVisualStyleBackColor = True
        'tabBMP_TableLayoutPanel
        resources.ApplyResources(tabBMP_TableLayoutPanel, "tabBMP_TableLayoutPanel")
        tabBMP_TableLayoutPanel.Controls.Add(Me.chkBMPTransparency, 0, 2)
        tabBMP_TableLayoutPanel.Controls.Add(Label38, 0, 0)
        tabBMP_TableLayoutPanel.Controls.Add(Me.cmbBMPCompression, 1, 0)
        tabBMP_TableLayoutPanel.Controls.Add(Me.labBMPInfo, 0, 3)
        tabBMP_TableLayoutPanel.Controls.Add(Label39, 0, 1)
        tabBMP_TableLayoutPanel.Controls.Add(Me.numBMPQuality, 1, 1)
        tabBMP_TableLayoutPanel.Controls.Add(Label40, 2, 1)
        tabBMP_TableLayoutPanel.Controls.Add(Me.cmbBMPSubSampling, 3, 1)
        HelpProvider.SetHelpKeyword(tabBMP_TableLayoutPanel, resources.GetString("tabBMP_TableLayoutPanel.HelpKeyword"))
        HelpProvider.SetHelpNavigator(tabBMP_TableLayoutPanel, CType(resources.GetObject("tabBMP_TableLayoutPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        tabBMP_TableLayoutPanel.Name = "tabBMP_TableLayoutPanel"
        HelpProvider.SetShowHelp(tabBMP_TableLayoutPanel, CType(resources.GetObject("tabBMP_TableLayoutPanel.ShowHelp"), Boolean))
        'chkBMPTransparency
        resources.ApplyResources(Me.chkBMPTransparency, "chkBMPTransparency")
        tabBMP_TableLayoutPanel.SetColumnSpan(Me.chkBMPTransparency, 4)
        HelpProvider.SetHelpKeyword(Me.chkBMPTransparency, resources.GetString("chkBMPTransparency.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkBMPTransparency, CType(resources.GetObject("chkBMPTransparency.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkBMPTransparency.Name = "chkBMPTransparency"
        HelpProvider.SetShowHelp(Me.chkBMPTransparency, CType(resources.GetObject("chkBMPTransparency.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkBMPTransparency, resources.GetString("chkBMPTransparency.ToolTip"))
        Me.chkBMPTransparency.UseVisualStyleBackColor = True
        'Label38
        resources.ApplyResources(Label38, "Label38")
        Label38.Name = "Label38"
        HelpProvider.SetShowHelp(Label38, CType(resources.GetObject("Label38.ShowHelp"), Boolean))
        'cmbBMPCompression
        resources.ApplyResources(Me.cmbBMPCompression, "cmbBMPCompression")
        Me.cmbBMPCompression.BackColor = System.Drawing.SystemColors.Window
        tabBMP_TableLayoutPanel.SetColumnSpan(Me.cmbBMPCompression, 3)
        Me.cmbBMPCompression.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbBMPCompression.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbBMPCompression, resources.GetString("cmbBMPCompression.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbBMPCompression, CType(resources.GetObject("cmbBMPCompression.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbBMPCompression.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbBMPCompression.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbBMPCompression.Items.AddRange(New Object() {resources.GetString("cmbBMPCompression.Items"), resources.GetString("cmbBMPCompression.Items1")})
        Me.cmbBMPCompression.Name = "cmbBMPCompression"
        Me.cmbBMPCompression.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbBMPCompression, CType(resources.GetObject("cmbBMPCompression.ShowHelp"), Boolean))
        Me.cmbBMPCompression.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbBMPCompression, resources.GetString("cmbBMPCompression.ToolTip"))
        'labBMPInfo
        resources.ApplyResources(Me.labBMPInfo, "labBMPInfo")
        tabBMP_TableLayoutPanel.SetColumnSpan(Me.labBMPInfo, 4)
        Me.labBMPInfo.ForeColor = System.Drawing.Color.Red
        Me.labBMPInfo.Name = "labBMPInfo"
        HelpProvider.SetShowHelp(Me.labBMPInfo, CType(resources.GetObject("labBMPInfo.ShowHelp"), Boolean))
        'Label39
        resources.ApplyResources(Label39, "Label39")
        Label39.Name = "Label39"
        HelpProvider.SetShowHelp(Label39, CType(resources.GetObject("Label39.ShowHelp"), Boolean))
        'numBMPQuality
        resources.ApplyResources(Me.numBMPQuality, "numBMPQuality")
        HelpProvider.SetHelpKeyword(Me.numBMPQuality, resources.GetString("numBMPQuality.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.numBMPQuality, CType(resources.GetObject("numBMPQuality.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numBMPQuality.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numBMPQuality.Name = "numBMPQuality"
        HelpProvider.SetShowHelp(Me.numBMPQuality, CType(resources.GetObject("numBMPQuality.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.numBMPQuality, resources.GetString("numBMPQuality.ToolTip"))
        Me.numBMPQuality.Value = New Decimal(New Integer() {97, 0, 0, 0})
        'Label40
        resources.ApplyResources(Label40, "Label40")
        Label40.Name = "Label40"
        HelpProvider.SetShowHelp(Label40, CType(resources.GetObject("Label40.ShowHelp"), Boolean))
        'cmbBMPSubSampling
        resources.ApplyResources(Me.cmbBMPSubSampling, "cmbBMPSubSampling")
        Me.cmbBMPSubSampling.BackColor = System.Drawing.SystemColors.Window
        Me.cmbBMPSubSampling.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbBMPSubSampling.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbBMPSubSampling, resources.GetString("cmbBMPSubSampling.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbBMPSubSampling, CType(resources.GetObject("cmbBMPSubSampling.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbBMPSubSampling.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbBMPSubSampling.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbBMPSubSampling.Items.AddRange(New Object() {resources.GetString("cmbBMPSubSampling.Items"), resources.GetString("cmbBMPSubSampling.Items1"), resources.GetString("cmbBMPSubSampling.Items2"), resources.GetString("cmbBMPSubSampling.Items3")})
        Me.cmbBMPSubSampling.Name = "cmbBMPSubSampling"
        Me.cmbBMPSubSampling.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbBMPSubSampling, CType(resources.GetObject("cmbBMPSubSampling.ShowHelp"), Boolean))
        Me.cmbBMPSubSampling.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbBMPSubSampling, resources.GetString("cmbBMPSubSampling.ToolTip"))
        'tabPPM
        HelpProvider.SetHelpKeyword(Me.tabPPM, resources.GetString("tabPPM.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.tabPPM, CType(resources.GetObject("tabPPM.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.tabPPM, "tabPPM")
        Me.tabPPM.Name = "tabPPM"
        HelpProvider.SetShowHelp(Me.tabPPM, CType(resources.GetObject("tabPPM.ShowHelp"), Boolean))
        Me.tabPPM.TabColor = System.Drawing.Color.DarkGray
        Me.tabPPM.TabColorSelected = System.Drawing.Color.DarkGray
        Me.tabPPM.TabFont = New System.Drawing.Font("tabPPM.TabFont", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabPPM.TabForeColor = System.Drawing.Color.Black
        Me.tabPPM.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabPPM.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.tabPPM, resources.GetString("tabPPM.ToolTip"))
        Me.tabPPM.UseVisualStyleBackColor = True
        'tabPCX
        Me.tabPCX.Controls.Add(tabPCX_TableLayoutPanel)
        resources.ApplyResources(Me.tabPCX, "tabPCX")
        Me.tabPCX.Name = "tabPCX"
        HelpProvider.SetShowHelp(Me.tabPCX, CType(resources.GetObject("tabPCX.ShowHelp"), Boolean))
        Me.tabPCX.TabColor = System.Drawing.Color.GreenYellow
        Me.tabPCX.TabColorSelected = System.Drawing.Color.GreenYellow
        Me.tabPCX.TabFont = New System.Drawing.Font("tabPCX.TabFont", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabPCX.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabPCX.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabPCX.UseVisualStyleBackColor = True
        'tabPCX_TableLayoutPanel
        resources.ApplyResources(tabPCX_TableLayoutPanel, "tabPCX_TableLayoutPanel")
        tabPCX_TableLayoutPanel.Controls.Add(Me.chkPCXTransparency, 0, 1)
        tabPCX_TableLayoutPanel.Controls.Add(Label25, 0, 0)
        tabPCX_TableLayoutPanel.Controls.Add(Me.cmbPCXCompression, 1, 0)
        HelpProvider.SetHelpKeyword(tabPCX_TableLayoutPanel, resources.GetString("tabPCX_TableLayoutPanel.HelpKeyword"))
        HelpProvider.SetHelpNavigator(tabPCX_TableLayoutPanel, CType(resources.GetObject("tabPCX_TableLayoutPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        tabPCX_TableLayoutPanel.Name = "tabPCX_TableLayoutPanel"
        HelpProvider.SetShowHelp(tabPCX_TableLayoutPanel, CType(resources.GetObject("tabPCX_TableLayoutPanel.ShowHelp"), Boolean))
        'chkPCXTransparency
        resources.ApplyResources(Me.chkPCXTransparency, "chkPCXTransparency")
        tabPCX_TableLayoutPanel.SetColumnSpan(Me.chkPCXTransparency, 4)
        HelpProvider.SetHelpKeyword(Me.chkPCXTransparency, resources.GetString("chkPCXTransparency.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.chkPCXTransparency, CType(resources.GetObject("chkPCXTransparency.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkPCXTransparency.Name = "chkPCXTransparency"
        HelpProvider.SetShowHelp(Me.chkPCXTransparency, CType(resources.GetObject("chkPCXTransparency.ShowHelp"), Boolean))
        ToolTip.SetToolTip(Me.chkPCXTransparency, resources.GetString("chkPCXTransparency.ToolTip"))
        Me.chkPCXTransparency.UseVisualStyleBackColor = True
        'Label25
        resources.ApplyResources(Label25, "Label25")
        Label25.Name = "Label25"
        HelpProvider.SetShowHelp(Label25, CType(resources.GetObject("Label25.ShowHelp"), Boolean))
        'cmbPCXCompression
        resources.ApplyResources(Me.cmbPCXCompression, "cmbPCXCompression")
        Me.cmbPCXCompression.BackColor = System.Drawing.SystemColors.Window
        tabPCX_TableLayoutPanel.SetColumnSpan(Me.cmbPCXCompression, 3)
        Me.cmbPCXCompression.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPCXCompression.FormattingEnabled = True
        HelpProvider.SetHelpKeyword(Me.cmbPCXCompression, resources.GetString("cmbPCXCompression.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me.cmbPCXCompression, CType(resources.GetObject("cmbPCXCompression.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbPCXCompression.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbPCXCompression.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbPCXCompression.Items.AddRange(New Object() {resources.GetString("cmbPCXCompression.Items"), resources.GetString("cmbPCXCompression.Items1")})
        Me.cmbPCXCompression.Name = "cmbPCXCompression"
        Me.cmbPCXCompression.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.cmbPCXCompression, CType(resources.GetObject("cmbPCXCompression.ShowHelp"), Boolean))
        Me.cmbPCXCompression.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        ToolTip.SetToolTip(Me.cmbPCXCompression, resources.GetString("cmbPCXCompression.ToolTip"))
        'tlpDlgButtons
        resources.ApplyResources(Me.tlpDlgButtons, "tlpDlgButtons")
        Me.tlpDlgButtons.Controls.Add(Me.OK_Button, 0, 0)
        Me.tlpDlgButtons.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.tlpDlgButtons.Name = "tlpDlgButtons"
        HelpProvider.SetShowHelp(Me.tlpDlgButtons, CType(resources.GetObject("tlpDlgButtons.ShowHelp"), Boolean))
        'OK_Button
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        HelpProvider.SetHelpKeyword(Me.OK_Button, resources.GetString("OK_Button.HelpKeyword"))
        Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.OK_Button, CType(resources.GetObject("OK_Button.ShowHelp"), Boolean))
        Me.OK_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        ToolTip.SetToolTip(Me.OK_Button, resources.GetString("OK_Button.ToolTip"))
        Me.OK_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.OK_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.OK_Button.UseVisualStyleBackColor = False
        'Cancel_Button
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.ForeColor = System.Drawing.Color.White
        HelpProvider.SetHelpKeyword(Me.Cancel_Button, resources.GetString("Cancel_Button.HelpKeyword"))
        Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        HelpProvider.SetShowHelp(Me.Cancel_Button, CType(resources.GetObject("Cancel_Button.ShowHelp"), Boolean))
        Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        ToolTip.SetToolTip(Me.Cancel_Button, resources.GetString("Cancel_Button.ToolTip"))
        Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UseVisualStyleBackColor = False
        'dlgPictureSaveFormat
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(tlpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgPictureSaveFormat"
        HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        tlpMain.ResumeLayout(False)
        tlpMain.PerformLayout()
        grpScale.ResumeLayout(False)
        grpScale.PerformLayout()
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        CType(numWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(numHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(trkScale, System.ComponentModel.ISupportInitialize).EndInit()
        tbcParameter.ResumeLayout(False)
        tabJPEG.ResumeLayout(False)
        tabJPEG_TableLayoutPanel.ResumeLayout(False)
        tabJPEG_TableLayoutPanel.PerformLayout()
        CType(numJPEGQuality, System.ComponentModel.ISupportInitialize).EndInit()
        tabTiff.ResumeLayout(False)
        tabTiff_TableLayoutPanel.ResumeLayout(False)
        tabTiff_TableLayoutPanel.PerformLayout()
        CType(numTIFFQuality, System.ComponentModel.ISupportInitialize).EndInit()
        tabPNG.ResumeLayout(False)
        tabPNG_TableLayoutPanel.ResumeLayout(False)
        tabPNG_TableLayoutPanel.PerformLayout()
        tabWebP.ResumeLayout(False)
        tabWebP_TableLayoutPanel.ResumeLayout(False)
        tabWebP_TableLayoutPanel.PerformLayout()
        CType(numWebPQuality, System.ComponentModel.ISupportInitialize).EndInit()
        tabJPEGXR.ResumeLayout(False)
        tabJPEGXR_TableLayoutPanel.ResumeLayout(False)
        tabJPEGXR_TableLayoutPanel.PerformLayout()
        CType(numJXRQuality, System.ComponentModel.ISupportInitialize).EndInit()
        tabBMP.ResumeLayout(False)
        tabBMP_TableLayoutPanel.ResumeLayout(False)
        tabBMP_TableLayoutPanel.PerformLayout()
        CType(numBMPQuality, System.ComponentModel.ISupportInitialize).EndInit()
        tabPCX.ResumeLayout(False)
        tabPCX_TableLayoutPanel.ResumeLayout(False)
        tabPCX_TableLayoutPanel.PerformLayout()
        tlpDlgButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
