Partial Class frmStereo
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStereo))
        Me.SplitArea = New WPSplitContainer()
        Me.tlpUpper = New System.Windows.Forms.TableLayoutPanel()
        Me.imgLeft = New WPImage()
        Me.labRightImage = New System.Windows.Forms.Label()
        Me.labLeftImage = New System.Windows.Forms.Label()
        Me.imgRight = New WPImage()
        Me.tlpLeftPicture = New System.Windows.Forms.TableLayoutPanel()
        Me.btnLeftDelete = New ColorButton()
        Me.btnLeftZoom = New ColorButton()
        Me.btnLeftOpen = New ColorButton()
        Me.btnLeftSave = New ColorButton()
        Me.txtLeftStatus = New System.Windows.Forms.Label()
        Me.btnSideBySide = New ColorButton()
        Me.btnHalfSide = New ColorButton()
        Me.tlpRightPicture = New System.Windows.Forms.TableLayoutPanel()
        Me.btnRightDelete = New ColorButton()
        Me.btnRightZoom = New ColorButton()
        Me.btnRightOpen = New ColorButton()
        Me.btnRightSave = New ColorButton()
        Me.txtRightStatus = New System.Windows.Forms.Label()
        Me.btnImageSwap = New ColorButton()
        Me.tlpLower = New System.Windows.Forms.TableLayoutPanel()
        Me.lab3DView = New System.Windows.Forms.Label()
        Me.cmb3DView = New WPComboBox()
        Me.img3DView = New WPImage()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.btnSave3D = New ColorButton()
        Me.tlpGrpProperties = New TableLayoutPanel4Groups()
        Me.grpStereoProperties = New WPGroupControl()
        Me.tlpMPOProperties = New System.Windows.Forms.TableLayoutPanel()
        Me.labLeftAngle = New System.Windows.Forms.Label()
        Me.numLeftAngle = New System.Windows.Forms.NumericUpDown()
        Me.labDistance = New System.Windows.Forms.Label()
        Me.numDistance = New System.Windows.Forms.NumericUpDown()
        Me.labAngleRight = New System.Windows.Forms.Label()
        Me.numRightAngle = New System.Windows.Forms.NumericUpDown()
        Me.grpJPS = New WPGroupControl()
        Me.tlpJPSProperties = New System.Windows.Forms.TableLayoutPanel()
        Me.labArrangement = New System.Windows.Forms.Label()
        Me.chkHalfSize = New System.Windows.Forms.CheckBox()
        Me.labSeparation = New System.Windows.Forms.Label()
        Me.numSeparation = New System.Windows.Forms.NumericUpDown()
        Me.cmbOrientation = New WPComboBox()
        Me.grpAll = New WPGroupControl()
        Me.tlpProperties = New System.Windows.Forms.TableLayoutPanel()
        Me.labQualität = New System.Windows.Forms.Label()
        Me.numQuality = New System.Windows.Forms.NumericUpDown()
        Me.chkJPEGNewCompress = New System.Windows.Forms.CheckBox()
        Me.grpAdjust = New WPGroupControl()
        Me.tlpAdjust = New System.Windows.Forms.TableLayoutPanel()
        Me.labAspect = New System.Windows.Forms.Label()
        Me.labAdjustX = New System.Windows.Forms.Label()
        Me.numAdjustX = New System.Windows.Forms.NumericUpDown()
        Me.labAdjustY = New System.Windows.Forms.Label()
        Me.cmbCropFormat = New WPComboBox()
        Me.numAdjustY = New System.Windows.Forms.NumericUpDown()
        Me.numCropX = New System.Windows.Forms.NumericUpDown()
        Me.labCropY = New System.Windows.Forms.Label()
        Me.numCropY = New System.Windows.Forms.NumericUpDown()
        Me.labCropX = New System.Windows.Forms.Label()
        Me.labCropWidth = New System.Windows.Forms.Label()
        Me.numCropWidth = New System.Windows.Forms.NumericUpDown()
        Me.labCropHeight = New System.Windows.Forms.Label()
        Me.numCropHeight = New System.Windows.Forms.NumericUpDown()
        Me.btnCrop = New ColorButton()
        Me.btnCropEntry = New ColorButton()
        Me.btnClose = New ColorButton()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        CType(Me.SplitArea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitArea.Panel1.SuspendLayout()
        Me.SplitArea.Panel2.SuspendLayout()
        Me.SplitArea.SuspendLayout()
        Me.tlpUpper.SuspendLayout()
        Me.tlpLeftPicture.SuspendLayout()
        Me.tlpRightPicture.SuspendLayout()
        Me.tlpLower.SuspendLayout()
        Me.tlpMaster.SuspendLayout()
        Me.tlpGrpProperties.SuspendLayout()
        Me.grpStereoProperties.SuspendLayout()
        Me.tlpMPOProperties.SuspendLayout()
        CType(Me.numLeftAngle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDistance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRightAngle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpJPS.SuspendLayout()
        Me.tlpJPSProperties.SuspendLayout()
        CType(Me.numSeparation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpAll.SuspendLayout()
        Me.tlpProperties.SuspendLayout()
        CType(Me.numQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpAdjust.SuspendLayout()
        Me.tlpAdjust.SuspendLayout()
        CType(Me.numAdjustX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numAdjustY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCropX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCropY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCropWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCropHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitArea
        '
        resources.ApplyResources(Me.SplitArea, "SplitArea")
        Me.SplitArea.CanCollapseByMouse = True
        Me.SplitArea.Cursor = System.Windows.Forms.Cursors.Default
        Me.SplitArea.DoInit = False
#If False Then ' WPSplitContainer.Name is read-only
        Me.SplitArea.Name = "SplitArea"
#End If
        '
        'SplitArea.Panel1
        '
        Me.SplitArea.Panel1.Controls.Add(Me.tlpUpper)
        Me.HelpProvider.SetShowHelp(Me.SplitArea.Panel1, CType(resources.GetObject("SplitArea.Panel1.ShowHelp"), Boolean))
        '
        'SplitArea.Panel2
        '
        Me.SplitArea.Panel2.Controls.Add(Me.tlpLower)
        Me.HelpProvider.SetShowHelp(Me.SplitArea.Panel2, CType(resources.GetObject("SplitArea.Panel2.ShowHelp"), Boolean))
        Me.tlpMaster.SetRowSpan(Me.SplitArea, 2)
        Me.HelpProvider.SetShowHelp(Me.SplitArea, CType(resources.GetObject("SplitArea.ShowHelp"), Boolean))
        '
        'tlpUpper
        '
        resources.ApplyResources(Me.tlpUpper, "tlpUpper")
        Me.tlpUpper.Controls.Add(Me.imgLeft, 0, 2)
        Me.tlpUpper.Controls.Add(Me.labRightImage, 2, 0)
        Me.tlpUpper.Controls.Add(Me.labLeftImage, 0, 0)
        Me.tlpUpper.Controls.Add(Me.imgRight, 2, 2)
        Me.tlpUpper.Controls.Add(Me.tlpLeftPicture, 0, 1)
        Me.tlpUpper.Controls.Add(Me.tlpRightPicture, 2, 1)
        Me.tlpUpper.Controls.Add(Me.btnImageSwap, 1, 2)
        Me.tlpUpper.Name = "tlpUpper"
        Me.HelpProvider.SetShowHelp(Me.tlpUpper, CType(resources.GetObject("tlpUpper.ShowHelp"), Boolean))
        '
        'imgLeft
        '
        resources.ApplyResources(Me.imgLeft, "imgLeft")
        Me.imgLeft.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.imgLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.imgLeft.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.imgLeft.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.HelpProvider.SetHelpKeyword(Me.imgLeft, resources.GetString("imgLeft.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.imgLeft, CType(resources.GetObject("imgLeft.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.imgLeft.Inverse = False
        Me.imgLeft.Name = "imgLeft"
        Me.imgLeft.ScaleQuality = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        Me.imgLeft.ShowFigures = True
        Me.HelpProvider.SetShowHelp(Me.imgLeft, CType(resources.GetObject("imgLeft.ShowHelp"), Boolean))
        Me.imgLeft.WorkFigures = True
        Me.imgLeft.ZoomFactor = -1.0R
        '
        'labRightImage
        '
        resources.ApplyResources(Me.labRightImage, "labRightImage")
        Me.labRightImage.Name = "labRightImage"
        Me.HelpProvider.SetShowHelp(Me.labRightImage, CType(resources.GetObject("labRightImage.ShowHelp"), Boolean))
        '
        'labLeftImage
        '
        resources.ApplyResources(Me.labLeftImage, "labLeftImage")
        Me.labLeftImage.Name = "labLeftImage"
        Me.HelpProvider.SetShowHelp(Me.labLeftImage, CType(resources.GetObject("labLeftImage.ShowHelp"), Boolean))
        '
        'imgRight
        '
        resources.ApplyResources(Me.imgRight, "imgRight")
        Me.imgRight.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.imgRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.imgRight.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.imgRight.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.HelpProvider.SetHelpKeyword(Me.imgRight, resources.GetString("imgRight.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.imgRight, CType(resources.GetObject("imgRight.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.imgRight.Inverse = False
        Me.imgRight.Name = "imgRight"
        Me.imgRight.ScaleQuality = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        Me.imgRight.ShowFigures = True
        Me.HelpProvider.SetShowHelp(Me.imgRight, CType(resources.GetObject("imgRight.ShowHelp"), Boolean))
        Me.imgRight.WorkFigures = True
        Me.imgRight.ZoomFactor = -1.0R
        '
        'tlpLeftPicture
        '
        resources.ApplyResources(Me.tlpLeftPicture, "tlpLeftPicture")
        Me.tlpLeftPicture.Controls.Add(Me.btnLeftDelete, 0, 0)
        Me.tlpLeftPicture.Controls.Add(Me.btnLeftZoom, 0, 0)
        Me.tlpLeftPicture.Controls.Add(Me.btnLeftOpen, 0, 0)
        Me.tlpLeftPicture.Controls.Add(Me.btnLeftSave, 0, 0)
        Me.tlpLeftPicture.Controls.Add(Me.txtLeftStatus, 6, 0)
        Me.tlpLeftPicture.Controls.Add(Me.btnSideBySide, 4, 0)
        Me.tlpLeftPicture.Controls.Add(Me.btnHalfSide, 5, 0)
        Me.tlpLeftPicture.Name = "tlpLeftPicture"
        Me.HelpProvider.SetShowHelp(Me.tlpLeftPicture, CType(resources.GetObject("tlpLeftPicture.ShowHelp"), Boolean))
        '
        'btnLeftDelete
        '
        Me.btnLeftDelete.BackColor = System.Drawing.Color.White
        Me.btnLeftDelete.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.HelpProvider.SetHelpKeyword(Me.btnLeftDelete, resources.GetString("btnLeftDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnLeftDelete, CType(resources.GetObject("btnLeftDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnLeftDelete.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnLeftDelete.Image = Global.My.Resources.Resources.del
        resources.ApplyResources(Me.btnLeftDelete, "btnLeftDelete")
        Me.btnLeftDelete.Name = "btnLeftDelete"
        Me.btnLeftDelete.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnLeftDelete, CType(resources.GetObject("btnLeftDelete.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnLeftDelete, resources.GetString("btnLeftDelete.ToolTip"))
        Me.btnLeftDelete.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnLeftDelete.UserResize = New System.Drawing.Size(0, 0)
        Me.btnLeftDelete.UseVisualStyleBackColor = False
        '
        'btnLeftZoom
        '
        Me.btnLeftZoom.BackColor = System.Drawing.Color.White
        Me.btnLeftZoom.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnLeftZoom.CheckOnClick = True
        Me.HelpProvider.SetHelpKeyword(Me.btnLeftZoom, resources.GetString("btnLeftZoom.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnLeftZoom, CType(resources.GetObject("btnLeftZoom.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnLeftZoom.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnLeftZoom.Image = Global.My.Resources.Resources.Zoom
        resources.ApplyResources(Me.btnLeftZoom, "btnLeftZoom")
        Me.btnLeftZoom.Name = "btnLeftZoom"
        Me.btnLeftZoom.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnLeftZoom, CType(resources.GetObject("btnLeftZoom.ShowHelp"), Boolean))
        Me.btnLeftZoom.StretchImage = True
        Me.ToolTip.SetToolTip(Me.btnLeftZoom, resources.GetString("btnLeftZoom.ToolTip"))
        Me.btnLeftZoom.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnLeftZoom.UserResize = New System.Drawing.Size(0, 0)
        Me.btnLeftZoom.UseVisualStyleBackColor = False
        '
        'btnLeftOpen
        '
        Me.btnLeftOpen.BackColor = System.Drawing.Color.White
        Me.btnLeftOpen.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.HelpProvider.SetHelpKeyword(Me.btnLeftOpen, resources.GetString("btnLeftOpen.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnLeftOpen, CType(resources.GetObject("btnLeftOpen.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnLeftOpen.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnLeftOpen.Image = Global.My.Resources.Resources.Open_file
        resources.ApplyResources(Me.btnLeftOpen, "btnLeftOpen")
        Me.btnLeftOpen.Name = "btnLeftOpen"
        Me.btnLeftOpen.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnLeftOpen, CType(resources.GetObject("btnLeftOpen.ShowHelp"), Boolean))
        Me.btnLeftOpen.StretchImage = True
        Me.ToolTip.SetToolTip(Me.btnLeftOpen, resources.GetString("btnLeftOpen.ToolTip"))
        Me.btnLeftOpen.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnLeftOpen.UserResize = New System.Drawing.Size(0, 0)
        Me.btnLeftOpen.UseVisualStyleBackColor = False
        '
        'btnLeftSave
        '
        Me.btnLeftSave.BackColor = System.Drawing.Color.White
        Me.btnLeftSave.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.HelpProvider.SetHelpKeyword(Me.btnLeftSave, resources.GetString("btnLeftSave.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnLeftSave, CType(resources.GetObject("btnLeftSave.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnLeftSave.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnLeftSave.Image = Global.My.Resources.Resources.Save16
        resources.ApplyResources(Me.btnLeftSave, "btnLeftSave")
        Me.btnLeftSave.Name = "btnLeftSave"
        Me.btnLeftSave.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnLeftSave, CType(resources.GetObject("btnLeftSave.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnLeftSave, resources.GetString("btnLeftSave.ToolTip"))
        Me.btnLeftSave.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnLeftSave.UserResize = New System.Drawing.Size(0, 0)
        Me.btnLeftSave.UseVisualStyleBackColor = False
        '
        'txtLeftStatus
        '
        resources.ApplyResources(Me.txtLeftStatus, "txtLeftStatus")
        Me.txtLeftStatus.Name = "txtLeftStatus"
        Me.HelpProvider.SetShowHelp(Me.txtLeftStatus, CType(resources.GetObject("txtLeftStatus.ShowHelp"), Boolean))
        '
        'btnSideBySide
        '
        Me.btnSideBySide.BackColor = System.Drawing.Color.White
        Me.btnSideBySide.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnSideBySide.CheckOnClick = True
        Me.HelpProvider.SetHelpKeyword(Me.btnSideBySide, resources.GetString("btnSideBySide.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnSideBySide, CType(resources.GetObject("btnSideBySide.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnSideBySide.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnSideBySide, "btnSideBySide")
        Me.btnSideBySide.Name = "btnSideBySide"
        Me.btnSideBySide.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnSideBySide, CType(resources.GetObject("btnSideBySide.ShowHelp"), Boolean))
        Me.btnSideBySide.StretchImage = True
        Me.ToolTip.SetToolTip(Me.btnSideBySide, resources.GetString("btnSideBySide.ToolTip"))
        Me.btnSideBySide.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnSideBySide.UserResize = New System.Drawing.Size(0, 0)
        Me.btnSideBySide.UseVisualStyleBackColor = False
        '
        'btnHalfSide
        '
        Me.btnHalfSide.BackColor = System.Drawing.Color.White
        Me.btnHalfSide.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnHalfSide.CheckOnClick = True
        Me.HelpProvider.SetHelpKeyword(Me.btnHalfSide, resources.GetString("btnHalfSide.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnHalfSide, CType(resources.GetObject("btnHalfSide.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnHalfSide.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnHalfSide, "btnHalfSide")
        Me.btnHalfSide.Name = "btnHalfSide"
        Me.btnHalfSide.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnHalfSide, CType(resources.GetObject("btnHalfSide.ShowHelp"), Boolean))
        Me.btnHalfSide.StretchImage = True
        Me.ToolTip.SetToolTip(Me.btnHalfSide, resources.GetString("btnHalfSide.ToolTip"))
        Me.btnHalfSide.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnHalfSide.UserResize = New System.Drawing.Size(0, 0)
        Me.btnHalfSide.UseVisualStyleBackColor = False
        '
        'tlpRightPicture
        '
        resources.ApplyResources(Me.tlpRightPicture, "tlpRightPicture")
        Me.tlpRightPicture.Controls.Add(Me.btnRightDelete, 0, 0)
        Me.tlpRightPicture.Controls.Add(Me.btnRightZoom, 0, 0)
        Me.tlpRightPicture.Controls.Add(Me.btnRightOpen, 0, 0)
        Me.tlpRightPicture.Controls.Add(Me.btnRightSave, 0, 0)
        Me.tlpRightPicture.Controls.Add(Me.txtRightStatus, 4, 0)
        Me.tlpRightPicture.Name = "tlpRightPicture"
        Me.HelpProvider.SetShowHelp(Me.tlpRightPicture, CType(resources.GetObject("tlpRightPicture.ShowHelp"), Boolean))
        '
        'btnRightDelete
        '
        Me.btnRightDelete.BackColor = System.Drawing.Color.White
        Me.btnRightDelete.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.HelpProvider.SetHelpKeyword(Me.btnRightDelete, resources.GetString("btnRightDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnRightDelete, CType(resources.GetObject("btnRightDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnRightDelete.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnRightDelete.Image = Global.My.Resources.Resources.del
        resources.ApplyResources(Me.btnRightDelete, "btnRightDelete")
        Me.btnRightDelete.Name = "btnRightDelete"
        Me.btnRightDelete.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnRightDelete, CType(resources.GetObject("btnRightDelete.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnRightDelete, resources.GetString("btnRightDelete.ToolTip"))
        Me.btnRightDelete.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnRightDelete.UserResize = New System.Drawing.Size(0, 0)
        Me.btnRightDelete.UseVisualStyleBackColor = False
        '
        'btnRightZoom
        '
        Me.btnRightZoom.BackColor = System.Drawing.Color.White
        Me.btnRightZoom.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnRightZoom.CheckOnClick = True
        Me.HelpProvider.SetHelpKeyword(Me.btnRightZoom, resources.GetString("btnRightZoom.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnRightZoom, CType(resources.GetObject("btnRightZoom.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnRightZoom.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnRightZoom.Image = Global.My.Resources.Resources.Zoom
        resources.ApplyResources(Me.btnRightZoom, "btnRightZoom")
        Me.btnRightZoom.Name = "btnRightZoom"
        Me.btnRightZoom.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnRightZoom, CType(resources.GetObject("btnRightZoom.ShowHelp"), Boolean))
        Me.btnRightZoom.StretchImage = True
        Me.ToolTip.SetToolTip(Me.btnRightZoom, resources.GetString("btnRightZoom.ToolTip"))
        Me.btnRightZoom.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnRightZoom.UserResize = New System.Drawing.Size(0, 0)
        Me.btnRightZoom.UseVisualStyleBackColor = False
        '
        'btnRightOpen
        '
        Me.btnRightOpen.BackColor = System.Drawing.Color.White
        Me.btnRightOpen.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.HelpProvider.SetHelpKeyword(Me.btnRightOpen, resources.GetString("btnRightOpen.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnRightOpen, CType(resources.GetObject("btnRightOpen.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnRightOpen.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnRightOpen.Image = Global.My.Resources.Resources.Open_file
        resources.ApplyResources(Me.btnRightOpen, "btnRightOpen")
        Me.btnRightOpen.Name = "btnRightOpen"
        Me.btnRightOpen.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnRightOpen, CType(resources.GetObject("btnRightOpen.ShowHelp"), Boolean))
        Me.btnRightOpen.StretchImage = True
        Me.ToolTip.SetToolTip(Me.btnRightOpen, resources.GetString("btnRightOpen.ToolTip"))
        Me.btnRightOpen.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnRightOpen.UserResize = New System.Drawing.Size(0, 0)
        Me.btnRightOpen.UseVisualStyleBackColor = False
        '
        'btnRightSave
        '
        Me.btnRightSave.BackColor = System.Drawing.Color.White
        Me.btnRightSave.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.HelpProvider.SetHelpKeyword(Me.btnRightSave, resources.GetString("btnRightSave.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnRightSave, CType(resources.GetObject("btnRightSave.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnRightSave.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnRightSave.Image = Global.My.Resources.Resources.Save16
        resources.ApplyResources(Me.btnRightSave, "btnRightSave")
        Me.btnRightSave.Name = "btnRightSave"
        Me.btnRightSave.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnRightSave, CType(resources.GetObject("btnRightSave.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnRightSave, resources.GetString("btnRightSave.ToolTip"))
        Me.btnRightSave.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnRightSave.UserResize = New System.Drawing.Size(0, 0)
        Me.btnRightSave.UseVisualStyleBackColor = False
        '
        'txtRightStatus
        '
        resources.ApplyResources(Me.txtRightStatus, "txtRightStatus")
        Me.txtRightStatus.Name = "txtRightStatus"
        Me.HelpProvider.SetShowHelp(Me.txtRightStatus, CType(resources.GetObject("txtRightStatus.ShowHelp"), Boolean))
        '
        'btnImageSwap
        '
        resources.ApplyResources(Me.btnImageSwap, "btnImageSwap")
        Me.btnImageSwap.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnImageSwap, resources.GetString("btnImageSwap.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnImageSwap, CType(resources.GetObject("btnImageSwap.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnImageSwap.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnImageSwap.Name = "btnImageSwap"
        Me.btnImageSwap.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnImageSwap, CType(resources.GetObject("btnImageSwap.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnImageSwap, resources.GetString("btnImageSwap.ToolTip"))
        Me.btnImageSwap.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnImageSwap.UserResize = New System.Drawing.Size(0, 0)
        Me.btnImageSwap.UseVisualStyleBackColor = False
        '
        'tlpLower
        '
        resources.ApplyResources(Me.tlpLower, "tlpLower")
        Me.tlpLower.Controls.Add(Me.lab3DView, 0, 0)
        Me.tlpLower.Controls.Add(Me.cmb3DView, 0, 1)
        Me.tlpLower.Controls.Add(Me.img3DView, 0, 2)
        Me.tlpLower.Name = "tlpLower"
        Me.HelpProvider.SetShowHelp(Me.tlpLower, CType(resources.GetObject("tlpLower.ShowHelp"), Boolean))
        '
        'lab3DView
        '
        resources.ApplyResources(Me.lab3DView, "lab3DView")
        Me.lab3DView.Name = "lab3DView"
        Me.HelpProvider.SetShowHelp(Me.lab3DView, CType(resources.GetObject("lab3DView.ShowHelp"), Boolean))
        '
        'cmb3DView
        '
        resources.ApplyResources(Me.cmb3DView, "cmb3DView")
        Me.cmb3DView.BackColor = System.Drawing.Color.White
        Me.cmb3DView.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.UserControl
        Me.cmb3DView.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmb3DView.ForeColor = System.Drawing.Color.Black
        Me.cmb3DView.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmb3DView, resources.GetString("cmb3DView.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmb3DView, CType(resources.GetObject("cmb3DView.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmb3DView.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmb3DView.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmb3DView.Items.AddRange(New Object() {resources.GetString("cmb3DView.Items"), resources.GetString("cmb3DView.Items1"), resources.GetString("cmb3DView.Items2"), resources.GetString("cmb3DView.Items3"), resources.GetString("cmb3DView.Items4"), resources.GetString("cmb3DView.Items5"), resources.GetString("cmb3DView.Items6"), resources.GetString("cmb3DView.Items7"), resources.GetString("cmb3DView.Items8"), resources.GetString("cmb3DView.Items9"), resources.GetString("cmb3DView.Items10"), resources.GetString("cmb3DView.Items11"), resources.GetString("cmb3DView.Items12")})
        Me.cmb3DView.Name = "cmb3DView"
        Me.cmb3DView.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmb3DView, CType(resources.GetObject("cmb3DView.ShowHelp"), Boolean))
        Me.cmb3DView.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'img3DView
        '
        resources.ApplyResources(Me.img3DView, "img3DView")
        Me.img3DView.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.img3DView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.img3DView.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.img3DView.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.HelpProvider.SetHelpKeyword(Me.img3DView, resources.GetString("img3DView.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.img3DView, CType(resources.GetObject("img3DView.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.img3DView.Inverse = False
        Me.img3DView.Name = "img3DView"
        Me.img3DView.ScaleQuality = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        Me.img3DView.ShowFigures = True
        Me.HelpProvider.SetShowHelp(Me.img3DView, CType(resources.GetObject("img3DView.ShowHelp"), Boolean))
        Me.img3DView.WorkFigures = True
        Me.img3DView.ZoomFactor = -1.0R
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.btnSave3D, 1, 1)
        Me.tlpMaster.Controls.Add(Me.tlpGrpProperties, 1, 0)
        Me.tlpMaster.Controls.Add(Me.btnClose, 1, 2)
        Me.tlpMaster.Controls.Add(Me.SplitArea, 0, 0)
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        '
        'btnSave3D
        '
        resources.ApplyResources(Me.btnSave3D, "btnSave3D")
        Me.btnSave3D.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnSave3D, resources.GetString("btnSave3D.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnSave3D, CType(resources.GetObject("btnSave3D.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnSave3D.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnSave3D.Image = Global.My.Resources.Resources.SaveAs16
        Me.btnSave3D.Name = "btnSave3D"
        Me.btnSave3D.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnSave3D, CType(resources.GetObject("btnSave3D.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnSave3D, resources.GetString("btnSave3D.ToolTip"))
        Me.btnSave3D.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnSave3D.UserResize = New System.Drawing.Size(0, 0)
        Me.btnSave3D.UseVisualStyleBackColor = False
        '
        'tlpGrpProperties
        '
        resources.ApplyResources(Me.tlpGrpProperties, "tlpGrpProperties")
        Me.tlpGrpProperties.CanDragDrop = True
        Me.tlpGrpProperties.Controls.Add(Me.grpStereoProperties, 0, 1)
        Me.tlpGrpProperties.Controls.Add(Me.grpJPS, 0, 2)
        Me.tlpGrpProperties.Controls.Add(Me.grpAll, 0, 0)
        Me.tlpGrpProperties.Controls.Add(Me.grpAdjust, 0, 3)
        Me.tlpGrpProperties.DoInit = False
#If False Then ' TableLayoutPanel4Groups.Name is read-only
        Me.tlpGrpProperties.Name = "tlpGrpProperties"
#End If
        Me.HelpProvider.SetShowHelp(Me.tlpGrpProperties, CType(resources.GetObject("tlpGrpProperties.ShowHelp"), Boolean))
        '
        'grpStereoProperties
        '
        resources.ApplyResources(Me.grpStereoProperties, "grpStereoProperties")
        Me.grpStereoProperties.BorderColor = System.Drawing.Color.Gold
        Me.grpStereoProperties.BorderWidth = 3
        Me.grpStereoProperties.Collapsed = True
        Me.grpStereoProperties.Controls.Add(Me.tlpMPOProperties)
        Me.grpStereoProperties.DoInit = False
        Me.grpStereoProperties.DoInitNow = False
        Me.grpStereoProperties.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpStereoProperties.Name = "grpStereoProperties"
        Me.HelpProvider.SetShowHelp(Me.grpStereoProperties, CType(resources.GetObject("grpStereoProperties.ShowHelp"), Boolean))
        Me.grpStereoProperties.TabStop = False
        Me.grpStereoProperties.Text3D = WPGroupControl.Text3DDirection.LowerRight
        '
        'tlpMPOProperties
        '
        resources.ApplyResources(Me.tlpMPOProperties, "tlpMPOProperties")
        Me.tlpMPOProperties.Controls.Add(Me.labLeftAngle, 0, 0)
        Me.tlpMPOProperties.Controls.Add(Me.numLeftAngle, 1, 0)
        Me.tlpMPOProperties.Controls.Add(Me.labDistance, 0, 1)
        Me.tlpMPOProperties.Controls.Add(Me.numDistance, 1, 1)
        Me.tlpMPOProperties.Controls.Add(Me.labAngleRight, 0, 2)
        Me.tlpMPOProperties.Controls.Add(Me.numRightAngle, 1, 2)
        Me.tlpMPOProperties.Name = "tlpMPOProperties"
        Me.HelpProvider.SetShowHelp(Me.tlpMPOProperties, CType(resources.GetObject("tlpMPOProperties.ShowHelp"), Boolean))
        '
        'labLeftAngle
        '
        resources.ApplyResources(Me.labLeftAngle, "labLeftAngle")
        Me.labLeftAngle.Name = "labLeftAngle"
        Me.HelpProvider.SetShowHelp(Me.labLeftAngle, CType(resources.GetObject("labLeftAngle.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labLeftAngle, resources.GetString("labLeftAngle.ToolTip"))
        '
        'numLeftAngle
        '
        resources.ApplyResources(Me.numLeftAngle, "numLeftAngle")
        Me.numLeftAngle.DecimalPlaces = 1
        Me.HelpProvider.SetHelpKeyword(Me.numLeftAngle, resources.GetString("numLeftAngle.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numLeftAngle, CType(resources.GetObject("numLeftAngle.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numLeftAngle.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.numLeftAngle.Minimum = New Decimal(New Integer() {180, 0, 0, -2147483648})
        Me.numLeftAngle.Name = "numLeftAngle"
        Me.HelpProvider.SetShowHelp(Me.numLeftAngle, CType(resources.GetObject("numLeftAngle.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numLeftAngle, resources.GetString("numLeftAngle.ToolTip"))
        '
        'labDistance
        '
        resources.ApplyResources(Me.labDistance, "labDistance")
        Me.labDistance.Name = "labDistance"
        Me.HelpProvider.SetShowHelp(Me.labDistance, CType(resources.GetObject("labDistance.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labDistance, resources.GetString("labDistance.ToolTip"))
        '
        'numDistance
        '
        resources.ApplyResources(Me.numDistance, "numDistance")
        Me.numDistance.DecimalPlaces = 3
        Me.HelpProvider.SetHelpKeyword(Me.numDistance, resources.GetString("numDistance.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numDistance, CType(resources.GetObject("numDistance.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numDistance.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numDistance.Name = "numDistance"
        Me.HelpProvider.SetShowHelp(Me.numDistance, CType(resources.GetObject("numDistance.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numDistance, resources.GetString("numDistance.ToolTip"))
        '
        'labAngleRight
        '
        resources.ApplyResources(Me.labAngleRight, "labAngleRight")
        Me.labAngleRight.Name = "labAngleRight"
        Me.HelpProvider.SetShowHelp(Me.labAngleRight, CType(resources.GetObject("labAngleRight.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labAngleRight, resources.GetString("labAngleRight.ToolTip"))
        '
        'numRightAngle
        '
        resources.ApplyResources(Me.numRightAngle, "numRightAngle")
        Me.numRightAngle.DecimalPlaces = 1
        Me.HelpProvider.SetHelpKeyword(Me.numRightAngle, resources.GetString("numRightAngle.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numRightAngle, CType(resources.GetObject("numRightAngle.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numRightAngle.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.numRightAngle.Minimum = New Decimal(New Integer() {180, 0, 0, -2147483648})
        Me.numRightAngle.Name = "numRightAngle"
        Me.HelpProvider.SetShowHelp(Me.numRightAngle, CType(resources.GetObject("numRightAngle.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numRightAngle, resources.GetString("numRightAngle.ToolTip"))
        '
        'grpJPS
        '
        resources.ApplyResources(Me.grpJPS, "grpJPS")
        Me.grpJPS.BorderColor = System.Drawing.Color.Khaki
        Me.grpJPS.BorderWidth = 3
        Me.grpJPS.Collapsed = True
        Me.grpJPS.Controls.Add(Me.tlpJPSProperties)
        Me.grpJPS.DoInit = False
        Me.grpJPS.DoInitNow = False
        Me.grpJPS.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpJPS.Name = "grpJPS"
        Me.HelpProvider.SetShowHelp(Me.grpJPS, CType(resources.GetObject("grpJPS.ShowHelp"), Boolean))
        Me.grpJPS.TabStop = False
        Me.grpJPS.Text3D = WPGroupControl.Text3DDirection.LowerRight
        '
        'tlpJPSProperties
        '
        resources.ApplyResources(Me.tlpJPSProperties, "tlpJPSProperties")
        Me.tlpJPSProperties.Controls.Add(Me.labArrangement, 0, 0)
        Me.tlpJPSProperties.Controls.Add(Me.chkHalfSize, 0, 2)
        Me.tlpJPSProperties.Controls.Add(Me.labSeparation, 0, 3)
        Me.tlpJPSProperties.Controls.Add(Me.numSeparation, 1, 3)
        Me.tlpJPSProperties.Controls.Add(Me.cmbOrientation, 0, 1)
        Me.tlpJPSProperties.Name = "tlpJPSProperties"
        Me.HelpProvider.SetShowHelp(Me.tlpJPSProperties, CType(resources.GetObject("tlpJPSProperties.ShowHelp"), Boolean))
        '
        'labArrangement
        '
        resources.ApplyResources(Me.labArrangement, "labArrangement")
        Me.labArrangement.Name = "labArrangement"
        Me.HelpProvider.SetShowHelp(Me.labArrangement, CType(resources.GetObject("labArrangement.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labArrangement, resources.GetString("labArrangement.ToolTip"))
        '
        'chkHalfSize
        '
        resources.ApplyResources(Me.chkHalfSize, "chkHalfSize")
        Me.tlpJPSProperties.SetColumnSpan(Me.chkHalfSize, 2)
        Me.chkHalfSize.Name = "chkHalfSize"
        Me.HelpProvider.SetShowHelp(Me.chkHalfSize, CType(resources.GetObject("chkHalfSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkHalfSize, resources.GetString("chkHalfSize.ToolTip"))
        Me.chkHalfSize.UseVisualStyleBackColor = True
        '
        'labSeparation
        '
        resources.ApplyResources(Me.labSeparation, "labSeparation")
        Me.labSeparation.Name = "labSeparation"
        Me.HelpProvider.SetShowHelp(Me.labSeparation, CType(resources.GetObject("labSeparation.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labSeparation, resources.GetString("labSeparation.ToolTip"))
        '
        'numSeparation
        '
        resources.ApplyResources(Me.numSeparation, "numSeparation")
        Me.HelpProvider.SetHelpKeyword(Me.numSeparation, resources.GetString("numSeparation.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numSeparation, CType(resources.GetObject("numSeparation.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numSeparation.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numSeparation.Name = "numSeparation"
        Me.HelpProvider.SetShowHelp(Me.numSeparation, CType(resources.GetObject("numSeparation.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numSeparation, resources.GetString("numSeparation.ToolTip"))
        '
        'cmbOrientation
        '
        resources.ApplyResources(Me.cmbOrientation, "cmbOrientation")
        Me.cmbOrientation.BackColor = System.Drawing.Color.White
        Me.cmbOrientation.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.cmbOrientation.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.UserControl
        Me.tlpJPSProperties.SetColumnSpan(Me.cmbOrientation, 2)
        Me.cmbOrientation.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbOrientation.FormattingEnabled = True
        Me.cmbOrientation.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbOrientation.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbOrientation.Items.AddRange(New Object() {resources.GetString("cmbOrientation.Items"), resources.GetString("cmbOrientation.Items1"), resources.GetString("cmbOrientation.Items2"), resources.GetString("cmbOrientation.Items3")})
        Me.cmbOrientation.Name = "cmbOrientation"
        Me.cmbOrientation.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbOrientation, CType(resources.GetObject("cmbOrientation.ShowHelp"), Boolean))
        Me.cmbOrientation.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbOrientation, resources.GetString("cmbOrientation.ToolTip"))
        '
        'grpAll
        '
        resources.ApplyResources(Me.grpAll, "grpAll")
        Me.grpAll.BorderColor = System.Drawing.Color.Maroon
        Me.grpAll.BorderWidth = 3
        Me.grpAll.Controls.Add(Me.tlpProperties)
        Me.grpAll.DoInit = False
        Me.grpAll.DoInitNow = False
        Me.grpAll.HeaderTextColor = System.Drawing.Color.White
        Me.grpAll.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpAll.Name = "grpAll"
        Me.HelpProvider.SetShowHelp(Me.grpAll, CType(resources.GetObject("grpAll.ShowHelp"), Boolean))
        Me.grpAll.TabStop = False
        Me.grpAll.Text3D = WPGroupControl.Text3DDirection.UpperLeft
        '
        'tlpProperties
        '
        resources.ApplyResources(Me.tlpProperties, "tlpProperties")
        Me.tlpProperties.Controls.Add(Me.labQualität, 0, 1)
        Me.tlpProperties.Controls.Add(Me.numQuality, 1, 1)
        Me.tlpProperties.Controls.Add(Me.chkJPEGNewCompress, 0, 0)
        Me.tlpProperties.Name = "tlpProperties"
        Me.HelpProvider.SetShowHelp(Me.tlpProperties, CType(resources.GetObject("tlpProperties.ShowHelp"), Boolean))
        '
        'labQualität
        '
        resources.ApplyResources(Me.labQualität, "labQualität")
        Me.labQualität.Name = "labQualität"
        Me.HelpProvider.SetShowHelp(Me.labQualität, CType(resources.GetObject("labQualität.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labQualität, resources.GetString("labQualität.ToolTip"))
        '
        'numQuality
        '
        resources.ApplyResources(Me.numQuality, "numQuality")
        Me.HelpProvider.SetHelpKeyword(Me.numQuality, resources.GetString("numQuality.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numQuality, CType(resources.GetObject("numQuality.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numQuality.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numQuality.Name = "numQuality"
        Me.HelpProvider.SetShowHelp(Me.numQuality, CType(resources.GetObject("numQuality.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numQuality, resources.GetString("numQuality.ToolTip"))
        Me.numQuality.Value = New Decimal(New Integer() {97, 0, 0, 0})
        '
        'chkJPEGNewCompress
        '
        resources.ApplyResources(Me.chkJPEGNewCompress, "chkJPEGNewCompress")
        Me.tlpProperties.SetColumnSpan(Me.chkJPEGNewCompress, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkJPEGNewCompress, resources.GetString("chkJPEGNewCompress.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkJPEGNewCompress, CType(resources.GetObject("chkJPEGNewCompress.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkJPEGNewCompress.Name = "chkJPEGNewCompress"
        Me.HelpProvider.SetShowHelp(Me.chkJPEGNewCompress, CType(resources.GetObject("chkJPEGNewCompress.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkJPEGNewCompress, resources.GetString("chkJPEGNewCompress.ToolTip"))
        Me.chkJPEGNewCompress.UseVisualStyleBackColor = False
        '
        'grpAdjust
        '
        resources.ApplyResources(Me.grpAdjust, "grpAdjust")
        Me.grpAdjust.BorderColor = System.Drawing.Color.DeepSkyBlue
        Me.grpAdjust.BorderWidth = 3
        Me.grpAdjust.Controls.Add(Me.tlpAdjust)
        Me.grpAdjust.DoInit = False
        Me.grpAdjust.DoInitNow = False
        Me.grpAdjust.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpAdjust.Name = "grpAdjust"
        Me.HelpProvider.SetShowHelp(Me.grpAdjust, CType(resources.GetObject("grpAdjust.ShowHelp"), Boolean))
        Me.grpAdjust.TabStop = False
        Me.grpAdjust.Text3D = WPGroupControl.Text3DDirection.LowerRight
        '
        'tlpAdjust
        '
        resources.ApplyResources(Me.tlpAdjust, "tlpAdjust")
        Me.tlpAdjust.Controls.Add(Me.labAspect, 0, 7)
        Me.tlpAdjust.Controls.Add(Me.labAdjustX, 0, 0)
        Me.tlpAdjust.Controls.Add(Me.numAdjustX, 1, 0)
        Me.tlpAdjust.Controls.Add(Me.labAdjustY, 0, 1)
        Me.tlpAdjust.Controls.Add(Me.cmbCropFormat, 0, 8)
        Me.tlpAdjust.Controls.Add(Me.numAdjustY, 1, 1)
        Me.tlpAdjust.Controls.Add(Me.numCropX, 1, 3)
        Me.tlpAdjust.Controls.Add(Me.labCropY, 0, 4)
        Me.tlpAdjust.Controls.Add(Me.numCropY, 1, 4)
        Me.tlpAdjust.Controls.Add(Me.labCropX, 0, 3)
        Me.tlpAdjust.Controls.Add(Me.labCropWidth, 0, 5)
        Me.tlpAdjust.Controls.Add(Me.numCropWidth, 1, 5)
        Me.tlpAdjust.Controls.Add(Me.labCropHeight, 0, 6)
        Me.tlpAdjust.Controls.Add(Me.numCropHeight, 1, 6)
        Me.tlpAdjust.Controls.Add(Me.btnCrop, 1, 2)
        Me.tlpAdjust.Controls.Add(Me.btnCropEntry, 0, 2)
        Me.tlpAdjust.Name = "tlpAdjust"
        Me.HelpProvider.SetShowHelp(Me.tlpAdjust, CType(resources.GetObject("tlpAdjust.ShowHelp"), Boolean))
        '
        'labAspect
        '
        resources.ApplyResources(Me.labAspect, "labAspect")
        Me.tlpAdjust.SetColumnSpan(Me.labAspect, 2)
        Me.labAspect.Name = "labAspect"
        Me.HelpProvider.SetShowHelp(Me.labAspect, CType(resources.GetObject("labAspect.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labAspect, resources.GetString("labAspect.ToolTip"))
        '
        'labAdjustX
        '
        resources.ApplyResources(Me.labAdjustX, "labAdjustX")
        Me.labAdjustX.Name = "labAdjustX"
        Me.HelpProvider.SetShowHelp(Me.labAdjustX, CType(resources.GetObject("labAdjustX.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labAdjustX, resources.GetString("labAdjustX.ToolTip"))
        '
        'numAdjustX
        '
        resources.ApplyResources(Me.numAdjustX, "numAdjustX")
        Me.HelpProvider.SetHelpKeyword(Me.numAdjustX, resources.GetString("numAdjustX.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numAdjustX, CType(resources.GetObject("numAdjustX.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numAdjustX.Maximum = New Decimal(New Integer() {256000, 0, 0, 0})
        Me.numAdjustX.Minimum = New Decimal(New Integer() {256000, 0, 0, -2147483648})
        Me.numAdjustX.Name = "numAdjustX"
        Me.HelpProvider.SetShowHelp(Me.numAdjustX, CType(resources.GetObject("numAdjustX.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numAdjustX, resources.GetString("numAdjustX.ToolTip"))
        '
        'labAdjustY
        '
        resources.ApplyResources(Me.labAdjustY, "labAdjustY")
        Me.labAdjustY.Name = "labAdjustY"
        Me.HelpProvider.SetShowHelp(Me.labAdjustY, CType(resources.GetObject("labAdjustY.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labAdjustY, resources.GetString("labAdjustY.ToolTip"))
        '
        'cmbCropFormat
        '
        resources.ApplyResources(Me.cmbCropFormat, "cmbCropFormat")
        Me.cmbCropFormat.BackColor = System.Drawing.Color.White
        Me.cmbCropFormat.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.cmbCropFormat.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.UserControl
        Me.tlpAdjust.SetColumnSpan(Me.cmbCropFormat, 2)
        Me.cmbCropFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbCropFormat.FormattingEnabled = True
        Me.cmbCropFormat.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbCropFormat.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbCropFormat.Items.AddRange(New Object() {resources.GetString("cmbCropFormat.Items"), resources.GetString("cmbCropFormat.Items1"), resources.GetString("cmbCropFormat.Items2"), resources.GetString("cmbCropFormat.Items3"), resources.GetString("cmbCropFormat.Items4"), resources.GetString("cmbCropFormat.Items5"), resources.GetString("cmbCropFormat.Items6"), resources.GetString("cmbCropFormat.Items7"), resources.GetString("cmbCropFormat.Items8")})
        Me.cmbCropFormat.Name = "cmbCropFormat"
        Me.cmbCropFormat.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbCropFormat, CType(resources.GetObject("cmbCropFormat.ShowHelp"), Boolean))
        Me.cmbCropFormat.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbCropFormat, resources.GetString("cmbCropFormat.ToolTip"))
        '
        'numAdjustY
        '
        resources.ApplyResources(Me.numAdjustY, "numAdjustY")
        Me.HelpProvider.SetHelpKeyword(Me.numAdjustY, resources.GetString("numAdjustY.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numAdjustY, CType(resources.GetObject("numAdjustY.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numAdjustY.Maximum = New Decimal(New Integer() {256000, 0, 0, 0})
        Me.numAdjustY.Minimum = New Decimal(New Integer() {256000, 0, 0, -2147483648})
        Me.numAdjustY.Name = "numAdjustY"
        Me.HelpProvider.SetShowHelp(Me.numAdjustY, CType(resources.GetObject("numAdjustY.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numAdjustY, resources.GetString("numAdjustY.ToolTip"))
        '
        'numCropX
        '
        resources.ApplyResources(Me.numCropX, "numCropX")
        Me.HelpProvider.SetHelpKeyword(Me.numCropX, resources.GetString("numCropX.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numCropX, CType(resources.GetObject("numCropX.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numCropX.Maximum = New Decimal(New Integer() {256000, 0, 0, 0})
        Me.numCropX.Minimum = New Decimal(New Integer() {256000, 0, 0, -2147483648})
        Me.numCropX.Name = "numCropX"
        Me.HelpProvider.SetShowHelp(Me.numCropX, CType(resources.GetObject("numCropX.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numCropX, resources.GetString("numCropX.ToolTip"))
        '
        'labCropY
        '
        resources.ApplyResources(Me.labCropY, "labCropY")
        Me.labCropY.Name = "labCropY"
        Me.HelpProvider.SetShowHelp(Me.labCropY, CType(resources.GetObject("labCropY.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labCropY, resources.GetString("labCropY.ToolTip"))
        '
        'numCropY
        '
        resources.ApplyResources(Me.numCropY, "numCropY")
        Me.HelpProvider.SetHelpKeyword(Me.numCropY, resources.GetString("numCropY.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numCropY, CType(resources.GetObject("numCropY.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numCropY.Maximum = New Decimal(New Integer() {256000, 0, 0, 0})
        Me.numCropY.Minimum = New Decimal(New Integer() {256000, 0, 0, -2147483648})
        Me.numCropY.Name = "numCropY"
        Me.HelpProvider.SetShowHelp(Me.numCropY, CType(resources.GetObject("numCropY.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numCropY, resources.GetString("numCropY.ToolTip"))
        '
        'labCropX
        '
        resources.ApplyResources(Me.labCropX, "labCropX")
        Me.labCropX.Name = "labCropX"
        Me.HelpProvider.SetShowHelp(Me.labCropX, CType(resources.GetObject("labCropX.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labCropX, resources.GetString("labCropX.ToolTip"))
        '
        'labCropWidth
        '
        resources.ApplyResources(Me.labCropWidth, "labCropWidth")
        Me.labCropWidth.Name = "labCropWidth"
        Me.HelpProvider.SetShowHelp(Me.labCropWidth, CType(resources.GetObject("labCropWidth.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labCropWidth, resources.GetString("labCropWidth.ToolTip"))
        '
        'numCropWidth
        '
        resources.ApplyResources(Me.numCropWidth, "numCropWidth")
        Me.HelpProvider.SetHelpKeyword(Me.numCropWidth, resources.GetString("numCropWidth.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numCropWidth, CType(resources.GetObject("numCropWidth.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numCropWidth.Maximum = New Decimal(New Integer() {256000, 0, 0, 0})
        Me.numCropWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCropWidth.Name = "numCropWidth"
        Me.HelpProvider.SetShowHelp(Me.numCropWidth, CType(resources.GetObject("numCropWidth.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numCropWidth, resources.GetString("numCropWidth.ToolTip"))
        Me.numCropWidth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'labCropHeight
        '
        resources.ApplyResources(Me.labCropHeight, "labCropHeight")
        Me.labCropHeight.Name = "labCropHeight"
        Me.HelpProvider.SetShowHelp(Me.labCropHeight, CType(resources.GetObject("labCropHeight.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labCropHeight, resources.GetString("labCropHeight.ToolTip"))
        '
        'numCropHeight
        '
        resources.ApplyResources(Me.numCropHeight, "numCropHeight")
        Me.HelpProvider.SetHelpKeyword(Me.numCropHeight, resources.GetString("numCropHeight.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numCropHeight, CType(resources.GetObject("numCropHeight.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numCropHeight.Maximum = New Decimal(New Integer() {256000, 0, 0, 0})
        Me.numCropHeight.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCropHeight.Name = "numCropHeight"
        Me.HelpProvider.SetShowHelp(Me.numCropHeight, CType(resources.GetObject("numCropHeight.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numCropHeight, resources.GetString("numCropHeight.ToolTip"))
        Me.numCropHeight.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnCrop
        '
        resources.ApplyResources(Me.btnCrop, "btnCrop")
        Me.btnCrop.BackColor = System.Drawing.Color.DodgerBlue
        Me.btnCrop.ForeColor = System.Drawing.Color.White
        Me.btnCrop.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCrop.Name = "btnCrop"
        Me.btnCrop.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnCrop, CType(resources.GetObject("btnCrop.ShowHelp"), Boolean))
        Me.btnCrop.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnCrop.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCrop.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCrop.UseVisualStyleBackColor = False
        '
        'btnCropEntry
        '
        resources.ApplyResources(Me.btnCropEntry, "btnCropEntry")
        Me.btnCropEntry.BackColor = System.Drawing.SystemColors.Control
        Me.btnCropEntry.CheckOnClick = True
        Me.btnCropEntry.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCropEntry.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCropEntry.Name = "btnCropEntry"
        Me.btnCropEntry.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnCropEntry, CType(resources.GetObject("btnCropEntry.ShowHelp"), Boolean))
        Me.btnCropEntry.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCropEntry.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCropEntry.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnClose, resources.GetString("btnClose.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnClose, CType(resources.GetObject("btnClose.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnClose.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnClose.Name = "btnClose"
        Me.btnClose.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnClose, CType(resources.GetObject("btnClose.ShowHelp"), Boolean))
        Me.btnClose.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnClose, resources.GetString("btnClose.ToolTip"))
        Me.btnClose.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnClose.UserResize = New System.Drawing.Size(0, 0)
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'frmStereo
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.Controls.Add(Me.tlpMaster)
        Me.DoubleBuffered = True
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.Name = "frmStereo"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.SplitArea.Panel1.ResumeLayout(False)
        Me.SplitArea.Panel2.ResumeLayout(False)
        CType(Me.SplitArea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitArea.ResumeLayout(False)
        Me.tlpUpper.ResumeLayout(False)
        Me.tlpUpper.PerformLayout()
        Me.tlpLeftPicture.ResumeLayout(False)
        Me.tlpLeftPicture.PerformLayout()
        Me.tlpRightPicture.ResumeLayout(False)
        Me.tlpRightPicture.PerformLayout()
        Me.tlpLower.ResumeLayout(False)
        Me.tlpLower.PerformLayout()
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpGrpProperties.ResumeLayout(False)
        Me.tlpGrpProperties.PerformLayout()
        Me.grpStereoProperties.ResumeLayout(False)
        Me.grpStereoProperties.PerformLayout()
        Me.tlpMPOProperties.ResumeLayout(False)
        Me.tlpMPOProperties.PerformLayout()
        CType(Me.numLeftAngle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDistance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRightAngle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpJPS.ResumeLayout(False)
        Me.grpJPS.PerformLayout()
        Me.tlpJPSProperties.ResumeLayout(False)
        Me.tlpJPSProperties.PerformLayout()
        CType(Me.numSeparation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpAll.ResumeLayout(False)
        Me.grpAll.PerformLayout()
        Me.tlpProperties.ResumeLayout(False)
        Me.tlpProperties.PerformLayout()
        CType(Me.numQuality, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpAdjust.ResumeLayout(False)
        Me.grpAdjust.PerformLayout()
        Me.tlpAdjust.ResumeLayout(False)
        Me.tlpAdjust.PerformLayout()
        CType(Me.numAdjustX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numAdjustY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCropX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCropY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCropWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCropHeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
