Partial Class PictureInfo
    Inherits System.Windows.Forms.UserControl

    'Hinweis: Die folgende Prozedur ist für den Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PictureInfo))
        Dim ListItemString1 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString2 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString3 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString4 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString5 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString6 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString7 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString8 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString9 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString10 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim ListItemString11 As ExifComboBox.ListItemString = New ExifComboBox.ListItemString()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tlpInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.staFileName = New System.Windows.Forms.TextBox()
        Me.staFocalLength = New ExifTextBox()
        Me.staISO = New ExifTextBox()
        Me.staEV = New ExifTextBox()
        Me.staDPI = New System.Windows.Forms.TextBox()
        Me.staFlash = New System.Windows.Forms.TextBox()
        Me.staProgram = New ExifComboBox()
        Me.staFNumber = New ExifTextBox()
        Me.staExposure = New ExifTextBox()
        Me.staMake = New ExifTextBox()
        Me.staDateTime = New System.Windows.Forms.TextBox()
        Me.staModel = New ExifTextBox()
        Me.staDateTimeOriginal = New System.Windows.Forms.TextBox()
        Me.staPrintSize = New System.Windows.Forms.TextBox()
        Me.staSize = New System.Windows.Forms.TextBox()
        Me.staFileTime = New System.Windows.Forms.TextBox()
        Me.staFileSize = New System.Windows.Forms.TextBox()
        Me.pbThumbnail = New System.Windows.Forms.PictureBox()
        Me.labDPI = New System.Windows.Forms.Label()
        Me.staFilePath = New System.Windows.Forms.TextBox()
        Me.staExif = New System.Windows.Forms.Label()
        Me.staIPTC = New System.Windows.Forms.Label()
        Me.Rating = New Rating()
        Me.btnAFShow = New ColorButton()
        Me.scInfo = New WPSplitContainer()
        Me.tlpLeftInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolStripLeft = New System.Windows.Forms.ToolStrip()
        Me.btnLeftEdit = New System.Windows.Forms.ToolStripButton()
        Me.tsbExif = New System.Windows.Forms.ToolStripButton()
        Me.SplitLeft = New System.Windows.Forms.SplitContainer()
        Me.grdLeft = New System.Windows.Forms.DataGridView()
        Me.colDescriptionLeft = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDataLeft = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grdExif = New System.Windows.Forms.DataGridView()
        Me.colDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colData = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStripRight = New System.Windows.Forms.ToolStrip()
        Me.btnRightEdit = New System.Windows.Forms.ToolStripButton()
        Me.tsbIPTC = New System.Windows.Forms.ToolStripButton()
        Me.SplitRight = New System.Windows.Forms.SplitContainer()
        Me.grdRight = New System.Windows.Forms.DataGridView()
        Me.colDescriptionRight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDataRight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grdIPTC = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim GroupBox1 As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox()
        Dim lab3 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab4 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab25 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab31 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab5 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab27 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab38 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab35 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab26 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab1 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab42 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab39 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab37 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab29 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab30 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim lab36 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim btnSort1 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Dim btnSort2 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Dim btnSort3 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Dim btnSort4 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Dim btnSort5 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Dim TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim btnSort6 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Dim btnSort7 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Dim btnSort8 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Dim btnSort9 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Dim btnSort10 As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton()
        TableLayoutPanel1.SuspendLayout()
        GroupBox1.SuspendLayout()
        Me.tlpInfo.SuspendLayout()
        CType(Me.pbThumbnail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.scInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scInfo.Panel1.SuspendLayout()
        Me.scInfo.Panel2.SuspendLayout()
        Me.scInfo.SuspendLayout()
        Me.tlpLeftInfo.SuspendLayout()
        Me.ToolStripLeft.SuspendLayout()
        CType(Me.SplitLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitLeft.Panel1.SuspendLayout()
        Me.SplitLeft.Panel2.SuspendLayout()
        Me.SplitLeft.SuspendLayout()
        CType(Me.grdLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdExif, System.ComponentModel.ISupportInitialize).BeginInit()
        TableLayoutPanel2.SuspendLayout()
        Me.ToolStripRight.SuspendLayout()
        CType(Me.SplitRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitRight.Panel1.SuspendLayout()
        Me.SplitRight.Panel2.SuspendLayout()
        Me.SplitRight.SuspendLayout()
        CType(Me.grdRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdIPTC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(TableLayoutPanel1, "TableLayoutPanel1")
        TableLayoutPanel1.Controls.Add(GroupBox1, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.scInfo, 0, 1)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.HelpProvider.SetShowHelp(TableLayoutPanel1, CType(resources.GetObject("TableLayoutPanel1.ShowHelp"), Boolean))
        '
        'GroupBox1
        '
        resources.ApplyResources(GroupBox1, "GroupBox1")
        GroupBox1.Controls.Add(Me.tlpInfo)
        Me.HelpProvider.SetHelpKeyword(GroupBox1, resources.GetString("GroupBox1.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(GroupBox1, CType(resources.GetObject("GroupBox1.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        GroupBox1.Name = "GroupBox1"
        Me.HelpProvider.SetShowHelp(GroupBox1, CType(resources.GetObject("GroupBox1.ShowHelp"), Boolean))
        GroupBox1.TabStop = False
        '
        'tlpInfo
        '
        resources.ApplyResources(Me.tlpInfo, "tlpInfo")
        Me.tlpInfo.Controls.Add(Me.staFileName, 2, 0)
        Me.tlpInfo.Controls.Add(Me.staFocalLength, 4, 7)
        Me.tlpInfo.Controls.Add(lab3, 3, 7)
        Me.tlpInfo.Controls.Add(Me.staISO, 8, 8)
        Me.tlpInfo.Controls.Add(Me.staEV, 8, 7)
        Me.tlpInfo.Controls.Add(Me.staDPI, 8, 4)
        Me.tlpInfo.Controls.Add(Me.staFlash, 4, 8)
        Me.tlpInfo.Controls.Add(Me.staProgram, 2, 8)
        Me.tlpInfo.Controls.Add(Me.staFNumber, 6, 7)
        Me.tlpInfo.Controls.Add(Me.staExposure, 2, 7)
        Me.tlpInfo.Controls.Add(Me.staMake, 6, 6)
        Me.tlpInfo.Controls.Add(Me.staDateTime, 6, 5)
        Me.tlpInfo.Controls.Add(Me.staModel, 2, 6)
        Me.tlpInfo.Controls.Add(Me.staDateTimeOriginal, 2, 5)
        Me.tlpInfo.Controls.Add(Me.staPrintSize, 2, 4)
        Me.tlpInfo.Controls.Add(Me.staSize, 2, 3)
        Me.tlpInfo.Controls.Add(Me.staFileTime, 6, 1)
        Me.tlpInfo.Controls.Add(Me.staFileSize, 2, 1)
        Me.tlpInfo.Controls.Add(lab2, 1, 0)
        Me.tlpInfo.Controls.Add(lab4, 1, 1)
        Me.tlpInfo.Controls.Add(Me.pbThumbnail, 0, 0)
        Me.tlpInfo.Controls.Add(lab25, 1, 5)
        Me.tlpInfo.Controls.Add(lab31, 1, 3)
        Me.tlpInfo.Controls.Add(lab5, 1, 4)
        Me.tlpInfo.Controls.Add(Me.labDPI, 7, 4)
        Me.tlpInfo.Controls.Add(lab27, 5, 5)
        Me.tlpInfo.Controls.Add(lab38, 5, 1)
        Me.tlpInfo.Controls.Add(lab35, 5, 0)
        Me.tlpInfo.Controls.Add(lab26, 1, 6)
        Me.tlpInfo.Controls.Add(lab1, 5, 6)
        Me.tlpInfo.Controls.Add(lab42, 1, 7)
        Me.tlpInfo.Controls.Add(lab39, 5, 7)
        Me.tlpInfo.Controls.Add(lab37, 7, 8)
        Me.tlpInfo.Controls.Add(lab29, 3, 8)
        Me.tlpInfo.Controls.Add(lab30, 1, 8)
        Me.tlpInfo.Controls.Add(lab36, 7, 7)
        Me.tlpInfo.Controls.Add(Me.staFilePath, 6, 0)
        Me.tlpInfo.Controls.Add(Me.staExif, 7, 3)
        Me.tlpInfo.Controls.Add(Me.staIPTC, 8, 3)
        Me.tlpInfo.Controls.Add(Me.Rating, 5, 3)
        Me.tlpInfo.Controls.Add(Me.btnAFShow, 6, 8)
        Me.HelpProvider.SetHelpKeyword(Me.tlpInfo, resources.GetString("tlpInfo.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpInfo, CType(resources.GetObject("tlpInfo.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tlpInfo.Name = "tlpInfo"
        Me.HelpProvider.SetShowHelp(Me.tlpInfo, CType(resources.GetObject("tlpInfo.ShowHelp"), Boolean))
        '
        'staFileName
        '
        resources.ApplyResources(Me.staFileName, "staFileName")
        Me.staFileName.BackColor = System.Drawing.Color.White
        Me.staFileName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staFileName, 3)
        Me.HelpProvider.SetHelpKeyword(Me.staFileName, resources.GetString("staFileName.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staFileName, CType(resources.GetObject("staFileName.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staFileName.Name = "staFileName"
        Me.staFileName.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staFileName, CType(resources.GetObject("staFileName.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staFileName, resources.GetString("staFileName.ToolTip"))
        '
        'staFocalLength
        '
        resources.ApplyResources(Me.staFocalLength, "staFocalLength")
        Me.staFocalLength.ArrayIndex = 0
        Me.staFocalLength.BackColor = System.Drawing.Color.White
        Me.staFocalLength.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.staFocalLength.Convert = ExifTextBox.ConvertionType.[Double]
        Me.staFocalLength.Dirty = False
        Me.staFocalLength.ExifInfo = Nothing
        Me.staFocalLength.ExifTag = RenraRia.Picture.ExifTag.FocalLength
        Me.staFocalLength.ForeColor = System.Drawing.SystemColors.WindowText
        Me.staFocalLength.ForeColorByTagDoesNotExist = System.Drawing.Color.Red
        Me.staFocalLength.ForeColorByTagExists = System.Drawing.Color.Green
        Me.HelpProvider.SetHelpKeyword(Me.staFocalLength, resources.GetString("staFocalLength.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staFocalLength, CType(resources.GetObject("staFocalLength.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staFocalLength.Name = "staFocalLength"
        Me.staFocalLength.PostFix = Nothing
        Me.staFocalLength.PreFix = Nothing
        Me.staFocalLength.ReadOnly = True
        Me.staFocalLength.RoundDecimals = 2
        Me.HelpProvider.SetShowHelp(Me.staFocalLength, CType(resources.GetObject("staFocalLength.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staFocalLength, resources.GetString("staFocalLength.ToolTip"))
        '
        'lab3
        '
        resources.ApplyResources(lab3, "lab3")
        lab3.AutoEllipsis = True
        lab3.Name = "lab3"
        Me.HelpProvider.SetShowHelp(lab3, CType(resources.GetObject("lab3.ShowHelp"), Boolean))
        '
        'staISO
        '
        resources.ApplyResources(Me.staISO, "staISO")
        Me.staISO.ArrayIndex = 0
        Me.staISO.BackColor = System.Drawing.Color.White
        Me.staISO.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.staISO.Convert = ExifTextBox.ConvertionType.Normal
        Me.staISO.Dirty = False
        Me.staISO.ExifInfo = Nothing
        Me.staISO.ExifTag = RenraRia.Picture.ExifTag.ISOSpeedRatings
        Me.staISO.ForeColor = System.Drawing.SystemColors.WindowText
        Me.staISO.ForeColorByTagDoesNotExist = System.Drawing.Color.Red
        Me.staISO.ForeColorByTagExists = System.Drawing.Color.Green
        Me.HelpProvider.SetHelpKeyword(Me.staISO, resources.GetString("staISO.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staISO, CType(resources.GetObject("staISO.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staISO.Name = "staISO"
        Me.staISO.PostFix = Nothing
        Me.staISO.PreFix = Nothing
        Me.staISO.ReadOnly = True
        Me.staISO.RoundDecimals = -1
        Me.HelpProvider.SetShowHelp(Me.staISO, CType(resources.GetObject("staISO.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staISO, resources.GetString("staISO.ToolTip"))
        '
        'staEV
        '
        resources.ApplyResources(Me.staEV, "staEV")
        Me.staEV.ArrayIndex = 0
        Me.staEV.BackColor = System.Drawing.Color.White
        Me.staEV.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.staEV.Convert = ExifTextBox.ConvertionType.[Double]
        Me.staEV.Dirty = False
        Me.staEV.ExifInfo = Nothing
        Me.staEV.ExifTag = RenraRia.Picture.ExifTag.ExposureBiasValue
        Me.staEV.ForeColor = System.Drawing.SystemColors.WindowText
        Me.staEV.ForeColorByTagDoesNotExist = System.Drawing.Color.Red
        Me.staEV.ForeColorByTagExists = System.Drawing.Color.Green
        Me.HelpProvider.SetHelpKeyword(Me.staEV, resources.GetString("staEV.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staEV, CType(resources.GetObject("staEV.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staEV.Name = "staEV"
        Me.staEV.PostFix = Nothing
        Me.staEV.PreFix = Nothing
        Me.staEV.ReadOnly = True
        Me.staEV.RoundDecimals = 2
        Me.HelpProvider.SetShowHelp(Me.staEV, CType(resources.GetObject("staEV.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staEV, resources.GetString("staEV.ToolTip"))
        '
        'staDPI
        '
        resources.ApplyResources(Me.staDPI, "staDPI")
        Me.staDPI.BackColor = System.Drawing.Color.White
        Me.staDPI.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.HelpProvider.SetHelpKeyword(Me.staDPI, resources.GetString("staDPI.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staDPI, CType(resources.GetObject("staDPI.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staDPI.Name = "staDPI"
        Me.staDPI.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staDPI, CType(resources.GetObject("staDPI.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staDPI, resources.GetString("staDPI.ToolTip"))
        '
        'staFlash
        '
        resources.ApplyResources(Me.staFlash, "staFlash")
        Me.staFlash.BackColor = System.Drawing.Color.White
        Me.staFlash.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staFlash, 2)
        Me.HelpProvider.SetHelpKeyword(Me.staFlash, resources.GetString("staFlash.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staFlash, CType(resources.GetObject("staFlash.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staFlash.Name = "staFlash"
        Me.staFlash.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staFlash, CType(resources.GetObject("staFlash.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staFlash, resources.GetString("staFlash.ToolTip"))
        '
        'staProgram
        '
        resources.ApplyResources(Me.staProgram, "staProgram")
        Me.staProgram.ArrayIndex = -1
        Me.staProgram.BackColor = System.Drawing.Color.White
        Me.staProgram.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.UserControl
        Me.staProgram.Delimiter = Nothing
        Me.staProgram.DisplayMember = Nothing
        Me.staProgram.DrawFocus = False
        Me.staProgram.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.staProgram.ExifInfo = Nothing
        Me.staProgram.ExifTag = RenraRia.Picture.ExifTag.ExposureProgram
        Me.staProgram.ForeColor = System.Drawing.SystemColors.WindowText
        Me.staProgram.ForeColorByTagDoesNotExist = System.Drawing.Color.Red
        Me.staProgram.ForeColorByTagExists = System.Drawing.Color.Green
        Me.staProgram.HideText = False
        Me.staProgram.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.staProgram.ImageSize = New System.Drawing.Size(0, 0)
        ListItemString1.Data = Nothing
        ListItemString1.Display = Nothing
        ListItemString2.Data = Nothing
        ListItemString2.Display = Nothing
        ListItemString3.Data = Nothing
        ListItemString3.Display = Nothing
        ListItemString4.Data = Nothing
        ListItemString4.Display = Nothing
        ListItemString5.Data = Nothing
        ListItemString5.Display = Nothing
        ListItemString6.Data = Nothing
        ListItemString6.Display = Nothing
        ListItemString7.Data = Nothing
        ListItemString7.Display = Nothing
        ListItemString8.Data = Nothing
        ListItemString8.Display = Nothing
        ListItemString9.Data = Nothing
        ListItemString9.Display = Nothing
        ListItemString10.Data = Nothing
        ListItemString10.Display = Nothing
        ListItemString11.Data = Nothing
        ListItemString11.Display = Nothing
        Me.staProgram.Items.AddRange(New Object() {ListItemString1, ListItemString2, ListItemString3, ListItemString4, ListItemString5, ListItemString6, ListItemString7, ListItemString8, ListItemString9, ListItemString10, ListItemString11})
        Me.staProgram.Name = "staProgram"
        Me.staProgram.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.staProgram.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staProgram, CType(resources.GetObject("staProgram.ShowHelp"), Boolean))
        Me.staProgram.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.None
        Me.ToolTip.SetToolTip(Me.staProgram, resources.GetString("staProgram.ToolTip"))
        Me.staProgram.Values = Nothing
        '
        'staFNumber
        '
        resources.ApplyResources(Me.staFNumber, "staFNumber")
        Me.staFNumber.ArrayIndex = 0
        Me.staFNumber.BackColor = System.Drawing.Color.White
        Me.staFNumber.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.staFNumber.Convert = ExifTextBox.ConvertionType.[Double]
        Me.staFNumber.Dirty = False
        Me.staFNumber.ExifInfo = Nothing
        Me.staFNumber.ExifTag = RenraRia.Picture.ExifTag.FNumber
        Me.staFNumber.ForeColor = System.Drawing.SystemColors.WindowText
        Me.staFNumber.ForeColorByTagDoesNotExist = System.Drawing.Color.Red
        Me.staFNumber.ForeColorByTagExists = System.Drawing.Color.Green
        Me.HelpProvider.SetHelpKeyword(Me.staFNumber, resources.GetString("staFNumber.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staFNumber, CType(resources.GetObject("staFNumber.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staFNumber.Name = "staFNumber"
        Me.staFNumber.PostFix = Nothing
        Me.staFNumber.PreFix = Nothing
        Me.staFNumber.ReadOnly = True
        Me.staFNumber.RoundDecimals = 1
        Me.HelpProvider.SetShowHelp(Me.staFNumber, CType(resources.GetObject("staFNumber.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staFNumber, resources.GetString("staFNumber.ToolTip"))
        '
        'staExposure
        '
        resources.ApplyResources(Me.staExposure, "staExposure")
        Me.staExposure.ArrayIndex = 0
        Me.staExposure.BackColor = System.Drawing.Color.White
        Me.staExposure.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.staExposure.Convert = ExifTextBox.ConvertionType.Exposure
        Me.staExposure.Dirty = False
        Me.staExposure.ExifInfo = Nothing
        Me.staExposure.ExifTag = RenraRia.Picture.ExifTag.ExposureTime
        Me.staExposure.ForeColor = System.Drawing.SystemColors.WindowText
        Me.staExposure.ForeColorByTagDoesNotExist = System.Drawing.Color.Red
        Me.staExposure.ForeColorByTagExists = System.Drawing.Color.Green
        Me.HelpProvider.SetHelpKeyword(Me.staExposure, resources.GetString("staExposure.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staExposure, CType(resources.GetObject("staExposure.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staExposure.Name = "staExposure"
        Me.staExposure.PostFix = Nothing
        Me.staExposure.PreFix = Nothing
        Me.staExposure.ReadOnly = True
        Me.staExposure.RoundDecimals = 2
        Me.HelpProvider.SetShowHelp(Me.staExposure, CType(resources.GetObject("staExposure.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExposure, resources.GetString("staExposure.ToolTip"))
        '
        'staMake
        '
        resources.ApplyResources(Me.staMake, "staMake")
        Me.staMake.ArrayIndex = -1
        Me.staMake.BackColor = System.Drawing.Color.White
        Me.staMake.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staMake, 3)
        Me.staMake.Convert = ExifTextBox.ConvertionType.Normal
        Me.staMake.Dirty = False
        Me.staMake.ExifInfo = Nothing
        Me.staMake.ExifTag = RenraRia.Picture.ExifTag.Make
        Me.staMake.ForeColor = System.Drawing.SystemColors.WindowText
        Me.staMake.ForeColorByTagDoesNotExist = System.Drawing.Color.Red
        Me.staMake.ForeColorByTagExists = System.Drawing.Color.Green
        Me.HelpProvider.SetHelpKeyword(Me.staMake, resources.GetString("staMake.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staMake, CType(resources.GetObject("staMake.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staMake.Name = "staMake"
        Me.staMake.PostFix = Nothing
        Me.staMake.PreFix = Nothing
        Me.staMake.ReadOnly = True
        Me.staMake.RoundDecimals = -1
        Me.HelpProvider.SetShowHelp(Me.staMake, CType(resources.GetObject("staMake.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staMake, resources.GetString("staMake.ToolTip"))
        '
        'staDateTime
        '
        resources.ApplyResources(Me.staDateTime, "staDateTime")
        Me.staDateTime.BackColor = System.Drawing.Color.White
        Me.staDateTime.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staDateTime, 3)
        Me.HelpProvider.SetHelpKeyword(Me.staDateTime, resources.GetString("staDateTime.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staDateTime, CType(resources.GetObject("staDateTime.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staDateTime.Name = "staDateTime"
        Me.staDateTime.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staDateTime, CType(resources.GetObject("staDateTime.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staDateTime, resources.GetString("staDateTime.ToolTip"))
        '
        'staModel
        '
        resources.ApplyResources(Me.staModel, "staModel")
        Me.staModel.ArrayIndex = -1
        Me.staModel.BackColor = System.Drawing.Color.White
        Me.staModel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staModel, 3)
        Me.staModel.Convert = ExifTextBox.ConvertionType.Normal
        Me.staModel.Dirty = False
        Me.staModel.ExifInfo = Nothing
        Me.staModel.ExifTag = RenraRia.Picture.ExifTag.Model
        Me.staModel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.staModel.ForeColorByTagDoesNotExist = System.Drawing.Color.Red
        Me.staModel.ForeColorByTagExists = System.Drawing.Color.Green
        Me.HelpProvider.SetHelpKeyword(Me.staModel, resources.GetString("staModel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staModel, CType(resources.GetObject("staModel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staModel.Name = "staModel"
        Me.staModel.PostFix = Nothing
        Me.staModel.PreFix = Nothing
        Me.staModel.ReadOnly = True
        Me.staModel.RoundDecimals = -1
        Me.HelpProvider.SetShowHelp(Me.staModel, CType(resources.GetObject("staModel.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staModel, resources.GetString("staModel.ToolTip"))
        '
        'staDateTimeOriginal
        '
        resources.ApplyResources(Me.staDateTimeOriginal, "staDateTimeOriginal")
        Me.staDateTimeOriginal.BackColor = System.Drawing.Color.White
        Me.staDateTimeOriginal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staDateTimeOriginal, 3)
        Me.HelpProvider.SetHelpKeyword(Me.staDateTimeOriginal, resources.GetString("staDateTimeOriginal.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staDateTimeOriginal, CType(resources.GetObject("staDateTimeOriginal.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staDateTimeOriginal.Name = "staDateTimeOriginal"
        Me.staDateTimeOriginal.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staDateTimeOriginal, CType(resources.GetObject("staDateTimeOriginal.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staDateTimeOriginal, resources.GetString("staDateTimeOriginal.ToolTip"))
        '
        'staPrintSize
        '
        resources.ApplyResources(Me.staPrintSize, "staPrintSize")
        Me.staPrintSize.BackColor = System.Drawing.Color.White
        Me.staPrintSize.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staPrintSize, 3)
        Me.HelpProvider.SetHelpKeyword(Me.staPrintSize, resources.GetString("staPrintSize.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staPrintSize, CType(resources.GetObject("staPrintSize.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staPrintSize.Name = "staPrintSize"
        Me.staPrintSize.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staPrintSize, CType(resources.GetObject("staPrintSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staPrintSize, resources.GetString("staPrintSize.ToolTip"))
        '
        'staSize
        '
        resources.ApplyResources(Me.staSize, "staSize")
        Me.staSize.BackColor = System.Drawing.Color.White
        Me.staSize.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staSize, 3)
        Me.HelpProvider.SetHelpKeyword(Me.staSize, resources.GetString("staSize.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staSize, CType(resources.GetObject("staSize.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staSize.Name = "staSize"
        Me.staSize.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staSize, CType(resources.GetObject("staSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staSize, resources.GetString("staSize.ToolTip"))
        '
        'staFileTime
        '
        resources.ApplyResources(Me.staFileTime, "staFileTime")
        Me.staFileTime.BackColor = System.Drawing.Color.White
        Me.staFileTime.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staFileTime, 3)
        Me.HelpProvider.SetHelpKeyword(Me.staFileTime, resources.GetString("staFileTime.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staFileTime, CType(resources.GetObject("staFileTime.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staFileTime.Name = "staFileTime"
        Me.staFileTime.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staFileTime, CType(resources.GetObject("staFileTime.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staFileTime, resources.GetString("staFileTime.ToolTip"))
        '
        'staFileSize
        '
        resources.ApplyResources(Me.staFileSize, "staFileSize")
        Me.staFileSize.BackColor = System.Drawing.Color.White
        Me.staFileSize.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staFileSize, 3)
        Me.HelpProvider.SetHelpKeyword(Me.staFileSize, resources.GetString("staFileSize.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staFileSize, CType(resources.GetObject("staFileSize.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staFileSize.Name = "staFileSize"
        Me.staFileSize.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staFileSize, CType(resources.GetObject("staFileSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staFileSize, resources.GetString("staFileSize.ToolTip"))
        '
        'lab2
        '
        resources.ApplyResources(lab2, "lab2")
        lab2.AutoEllipsis = True
        lab2.Name = "lab2"
        Me.HelpProvider.SetShowHelp(lab2, CType(resources.GetObject("lab2.ShowHelp"), Boolean))
        '
        'lab4
        '
        resources.ApplyResources(lab4, "lab4")
        lab4.AutoEllipsis = True
        lab4.Name = "lab4"
        Me.HelpProvider.SetShowHelp(lab4, CType(resources.GetObject("lab4.ShowHelp"), Boolean))
        '
        'pbThumbnail
        '
        resources.ApplyResources(Me.pbThumbnail, "pbThumbnail")
        Me.pbThumbnail.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.pbThumbnail.Name = "pbThumbnail"
        Me.tlpInfo.SetRowSpan(Me.pbThumbnail, 9)
        Me.HelpProvider.SetShowHelp(Me.pbThumbnail, CType(resources.GetObject("pbThumbnail.ShowHelp"), Boolean))
        Me.pbThumbnail.TabStop = False
        '
        'lab25
        '
        resources.ApplyResources(lab25, "lab25")
        lab25.AutoEllipsis = True
        lab25.Name = "lab25"
        Me.HelpProvider.SetShowHelp(lab25, CType(resources.GetObject("lab25.ShowHelp"), Boolean))
        '
        'lab31
        '
        resources.ApplyResources(lab31, "lab31")
        lab31.AutoEllipsis = True
        lab31.Name = "lab31"
        Me.HelpProvider.SetShowHelp(lab31, CType(resources.GetObject("lab31.ShowHelp"), Boolean))
        '
        'lab5
        '
        resources.ApplyResources(lab5, "lab5")
        lab5.AutoEllipsis = True
        lab5.Name = "lab5"
        Me.HelpProvider.SetShowHelp(lab5, CType(resources.GetObject("lab5.ShowHelp"), Boolean))
        '
        'labDPI
        '
        resources.ApplyResources(Me.labDPI, "labDPI")
        Me.labDPI.AutoEllipsis = True
        Me.labDPI.Name = "labDPI"
        Me.HelpProvider.SetShowHelp(Me.labDPI, CType(resources.GetObject("labDPI.ShowHelp"), Boolean))
        '
        'lab27
        '
        resources.ApplyResources(lab27, "lab27")
        lab27.AutoEllipsis = True
        lab27.Name = "lab27"
        Me.HelpProvider.SetShowHelp(lab27, CType(resources.GetObject("lab27.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(lab27, resources.GetString("lab27.ToolTip"))
        '
        'lab38
        '
        resources.ApplyResources(lab38, "lab38")
        lab38.AutoEllipsis = True
        lab38.Name = "lab38"
        Me.HelpProvider.SetShowHelp(lab38, CType(resources.GetObject("lab38.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(lab38, resources.GetString("lab38.ToolTip"))
        '
        'lab35
        '
        resources.ApplyResources(lab35, "lab35")
        lab35.AutoEllipsis = True
        lab35.Name = "lab35"
        Me.HelpProvider.SetShowHelp(lab35, CType(resources.GetObject("lab35.ShowHelp"), Boolean))
        '
        'lab26
        '
        resources.ApplyResources(lab26, "lab26")
        lab26.AutoEllipsis = True
        lab26.Name = "lab26"
        Me.HelpProvider.SetShowHelp(lab26, CType(resources.GetObject("lab26.ShowHelp"), Boolean))
        '
        'lab1
        '
        resources.ApplyResources(lab1, "lab1")
        lab1.AutoEllipsis = True
        lab1.Name = "lab1"
        Me.HelpProvider.SetShowHelp(lab1, CType(resources.GetObject("lab1.ShowHelp"), Boolean))
        '
        'lab42
        '
        resources.ApplyResources(lab42, "lab42")
        lab42.AutoEllipsis = True
        lab42.Name = "lab42"
        Me.HelpProvider.SetShowHelp(lab42, CType(resources.GetObject("lab42.ShowHelp"), Boolean))
        '
        'lab39
        '
        resources.ApplyResources(lab39, "lab39")
        lab39.AutoEllipsis = True
        lab39.Name = "lab39"
        Me.HelpProvider.SetShowHelp(lab39, CType(resources.GetObject("lab39.ShowHelp"), Boolean))
        '
        'lab37
        '
        resources.ApplyResources(lab37, "lab37")
        lab37.AutoEllipsis = True
        lab37.Name = "lab37"
        Me.HelpProvider.SetShowHelp(lab37, CType(resources.GetObject("lab37.ShowHelp"), Boolean))
        '
        'lab29
        '
        resources.ApplyResources(lab29, "lab29")
        lab29.AutoEllipsis = True
        lab29.Name = "lab29"
        Me.HelpProvider.SetShowHelp(lab29, CType(resources.GetObject("lab29.ShowHelp"), Boolean))
        '
        'lab30
        '
        resources.ApplyResources(lab30, "lab30")
        lab30.AutoEllipsis = True
        lab30.Name = "lab30"
        Me.HelpProvider.SetShowHelp(lab30, CType(resources.GetObject("lab30.ShowHelp"), Boolean))
        '
        'lab36
        '
        resources.ApplyResources(lab36, "lab36")
        lab36.AutoEllipsis = True
        lab36.Name = "lab36"
        Me.HelpProvider.SetShowHelp(lab36, CType(resources.GetObject("lab36.ShowHelp"), Boolean))
        '
        'staFilePath
        '
        resources.ApplyResources(Me.staFilePath, "staFilePath")
        Me.staFilePath.BackColor = System.Drawing.Color.White
        Me.staFilePath.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpInfo.SetColumnSpan(Me.staFilePath, 3)
        Me.HelpProvider.SetHelpKeyword(Me.staFilePath, resources.GetString("staFilePath.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staFilePath, CType(resources.GetObject("staFilePath.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.staFilePath.Name = "staFilePath"
        Me.staFilePath.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.staFilePath, CType(resources.GetObject("staFilePath.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staFilePath, resources.GetString("staFilePath.ToolTip"))
        '
        'staExif
        '
        resources.ApplyResources(Me.staExif, "staExif")
        Me.staExif.Name = "staExif"
        Me.HelpProvider.SetShowHelp(Me.staExif, CType(resources.GetObject("staExif.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExif, resources.GetString("staExif.ToolTip"))
        '
        'staIPTC
        '
        resources.ApplyResources(Me.staIPTC, "staIPTC")
        Me.staIPTC.Name = "staIPTC"
        Me.HelpProvider.SetShowHelp(Me.staIPTC, CType(resources.GetObject("staIPTC.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staIPTC, resources.GetString("staIPTC.ToolTip"))
        '
        'Rating
        '
        Me.Rating.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        resources.ApplyResources(Me.Rating, "Rating")
        Me.Rating.BackColor = System.Drawing.Color.Transparent
        Me.Rating.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Rating.ButtonBackground = True
        Me.tlpInfo.SetColumnSpan(Me.Rating, 2)
        Me.Rating.Dirty = False
        Me.Rating.ForeColor = System.Drawing.Color.DarkGoldenrod
        Me.Rating.InnerPointsDivisor = 2.5R
        Me.Rating.Name = "Rating"
        Me.Rating.Rating = 0
        Me.Rating.RatingPercent = 0R
        Me.HelpProvider.SetShowHelp(Me.Rating, CType(resources.GetObject("Rating.ShowHelp"), Boolean))
        Me.Rating.StarColor = System.Drawing.Color.Gold
        Me.Rating.StarEdgesCount = 5
        Me.Rating.StarsCount = 5
        Me.Rating.ToolStripBorderColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolTip.SetToolTip(Me.Rating, resources.GetString("Rating.ToolTip"))
        '
        'btnAFShow
        '
        resources.ApplyResources(Me.btnAFShow, "btnAFShow")
        Me.btnAFShow.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnAFShow.Checked = True
        Me.btnAFShow.CheckedColor = System.Drawing.Color.Lime
        Me.btnAFShow.CheckOnClick = True
        Me.btnAFShow.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnAFShow.Name = "btnAFShow"
        Me.btnAFShow.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnAFShow, CType(resources.GetObject("btnAFShow.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnAFShow, resources.GetString("btnAFShow.ToolTip"))
        Me.btnAFShow.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnAFShow.UserResize = New System.Drawing.Size(0, 0)
        Me.btnAFShow.UseVisualStyleBackColor = False
        '
        'scInfo
        '
        Me.scInfo.CanChangeOrientationByMouse = True
        Me.scInfo.CanCollapseByMouse = True
        Me.scInfo.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.scInfo, "scInfo")
        Me.scInfo.DoInit = False
        Me.scInfo.HotColor = System.Drawing.Color.Gold
        Me.scInfo.Name = "scInfo"
        '
        'scInfo.Panel1
        '
        Me.scInfo.Panel1.Controls.Add(Me.tlpLeftInfo)
        Me.HelpProvider.SetShowHelp(Me.scInfo.Panel1, CType(resources.GetObject("scInfo.Panel1.ShowHelp"), Boolean))
        '
        'scInfo.Panel2
        '
        Me.scInfo.Panel2.Controls.Add(TableLayoutPanel2)
        Me.HelpProvider.SetShowHelp(Me.scInfo.Panel2, CType(resources.GetObject("scInfo.Panel2.ShowHelp"), Boolean))
        Me.HelpProvider.SetShowHelp(Me.scInfo, CType(resources.GetObject("scInfo.ShowHelp"), Boolean))
        '
        'tlpLeftInfo
        '
        resources.ApplyResources(Me.tlpLeftInfo, "tlpLeftInfo")
        Me.tlpLeftInfo.Controls.Add(Me.ToolStripLeft, 0, 0)
        Me.tlpLeftInfo.Controls.Add(Me.SplitLeft, 0, 1)
        Me.tlpLeftInfo.Name = "tlpLeftInfo"
        Me.HelpProvider.SetShowHelp(Me.tlpLeftInfo, CType(resources.GetObject("tlpLeftInfo.ShowHelp"), Boolean))
        '
        'ToolStripLeft
        '
        resources.ApplyResources(Me.ToolStripLeft, "ToolStripLeft")
        Me.ToolStripLeft.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripLeft.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnLeftEdit, btnSort1, btnSort2, btnSort3, btnSort4, btnSort5, Me.tsbExif})
        Me.ToolStripLeft.Name = "ToolStripLeft"
        Me.HelpProvider.SetShowHelp(Me.ToolStripLeft, CType(resources.GetObject("ToolStripLeft.ShowHelp"), Boolean))
        '
        'btnLeftEdit
        '
        Me.btnLeftEdit.CheckOnClick = True
        Me.btnLeftEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.btnLeftEdit, "btnLeftEdit")
        Me.btnLeftEdit.Name = "btnLeftEdit"
        '
        'btnSort1
        '
        btnSort1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort1, "btnSort1")
        btnSort1.Name = "btnSort1"
        '
        'btnSort2
        '
        btnSort2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort2, "btnSort2")
        btnSort2.Name = "btnSort2"
        '
        'btnSort3
        '
        btnSort3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort3, "btnSort3")
        btnSort3.Name = "btnSort3"
        '
        'btnSort4
        '
        btnSort4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort4, "btnSort4")
        btnSort4.Name = "btnSort4"
        '
        'btnSort5
        '
        btnSort5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort5, "btnSort5")
        btnSort5.Name = "btnSort5"
        '
        'tsbExif
        '
        resources.ApplyResources(Me.tsbExif, "tsbExif")
        Me.tsbExif.BackColor = System.Drawing.Color.Yellow
        Me.tsbExif.CheckOnClick = True
        Me.tsbExif.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbExif.Name = "tsbExif"
        '
        'SplitLeft
        '
        resources.ApplyResources(Me.SplitLeft, "SplitLeft")
        Me.SplitLeft.Name = "SplitLeft"
        '
        'SplitLeft.Panel1
        '
        Me.SplitLeft.Panel1.Controls.Add(Me.grdLeft)
        Me.HelpProvider.SetShowHelp(Me.SplitLeft.Panel1, CType(resources.GetObject("SplitLeft.Panel1.ShowHelp"), Boolean))
        '
        'SplitLeft.Panel2
        '
        Me.SplitLeft.Panel2.Controls.Add(Me.grdExif)
        Me.HelpProvider.SetShowHelp(Me.SplitLeft.Panel2, CType(resources.GetObject("SplitLeft.Panel2.ShowHelp"), Boolean))
        Me.SplitLeft.Panel2Collapsed = True
        Me.HelpProvider.SetShowHelp(Me.SplitLeft, CType(resources.GetObject("SplitLeft.ShowHelp"), Boolean))
        '
        'grdLeft
        '
        Me.grdLeft.AllowUserToAddRows = False
        Me.grdLeft.AllowUserToDeleteRows = False
        Me.grdLeft.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.grdLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdLeft.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdLeft.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdLeft.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDescriptionLeft, Me.colDataLeft})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdLeft.DefaultCellStyle = DataGridViewCellStyle2
        resources.ApplyResources(Me.grdLeft, "grdLeft")
        Me.HelpProvider.SetHelpKeyword(Me.grdLeft, resources.GetString("grdLeft.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grdLeft, CType(resources.GetObject("grdLeft.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grdLeft.Name = "grdLeft"
        Me.grdLeft.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdLeft.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.grdLeft.RowHeadersVisible = False
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdLeft.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.grdLeft.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdLeft.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.HelpProvider.SetShowHelp(Me.grdLeft, CType(resources.GetObject("grdLeft.ShowHelp"), Boolean))
        Me.grdLeft.StandardTab = True
        '
        'colDescriptionLeft
        '
        resources.ApplyResources(Me.colDescriptionLeft, "colDescriptionLeft")
        Me.colDescriptionLeft.Name = "colDescriptionLeft"
        Me.colDescriptionLeft.ReadOnly = True
        Me.colDescriptionLeft.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colDataLeft
        '
        Me.colDataLeft.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.colDataLeft, "colDataLeft")
        Me.colDataLeft.Name = "colDataLeft"
        Me.colDataLeft.ReadOnly = True
        Me.colDataLeft.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'grdExif
        '
        Me.grdExif.AllowUserToAddRows = False
        Me.grdExif.AllowUserToDeleteRows = False
        Me.grdExif.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.grdExif.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdExif.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.grdExif.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdExif.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDescription, Me.colData})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdExif.DefaultCellStyle = DataGridViewCellStyle6
        resources.ApplyResources(Me.grdExif, "grdExif")
        Me.HelpProvider.SetHelpKeyword(Me.grdExif, resources.GetString("grdExif.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grdExif, CType(resources.GetObject("grdExif.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grdExif.Name = "grdExif"
        Me.grdExif.ReadOnly = True
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdExif.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.grdExif.RowHeadersVisible = False
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdExif.RowsDefaultCellStyle = DataGridViewCellStyle8
        Me.grdExif.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdExif.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.HelpProvider.SetShowHelp(Me.grdExif, CType(resources.GetObject("grdExif.ShowHelp"), Boolean))
        '
        'colDescription
        '
        resources.ApplyResources(Me.colDescription, "colDescription")
        Me.colDescription.Name = "colDescription"
        Me.colDescription.ReadOnly = True
        Me.colDescription.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colData
        '
        Me.colData.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.colData, "colData")
        Me.colData.Name = "colData"
        Me.colData.ReadOnly = True
        Me.colData.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(TableLayoutPanel2, "TableLayoutPanel2")
        TableLayoutPanel2.Controls.Add(Me.ToolStripRight, 0, 0)
        TableLayoutPanel2.Controls.Add(Me.SplitRight, 0, 1)
        TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.HelpProvider.SetShowHelp(TableLayoutPanel2, CType(resources.GetObject("TableLayoutPanel2.ShowHelp"), Boolean))
        '
        'ToolStripRight
        '
        resources.ApplyResources(Me.ToolStripRight, "ToolStripRight")
        Me.ToolStripRight.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripRight.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRightEdit, btnSort6, btnSort7, btnSort8, btnSort9, btnSort10, Me.tsbIPTC})
        Me.ToolStripRight.Name = "ToolStripRight"
        Me.HelpProvider.SetShowHelp(Me.ToolStripRight, CType(resources.GetObject("ToolStripRight.ShowHelp"), Boolean))
        '
        'btnRightEdit
        '
        Me.btnRightEdit.CheckOnClick = True
        Me.btnRightEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.btnRightEdit, "btnRightEdit")
        Me.btnRightEdit.Name = "btnRightEdit"
        '
        'btnSort6
        '
        btnSort6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort6, "btnSort6")
        btnSort6.Name = "btnSort6"
        '
        'btnSort7
        '
        btnSort7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort7, "btnSort7")
        btnSort7.Name = "btnSort7"
        '
        'btnSort8
        '
        btnSort8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort8, "btnSort8")
        btnSort8.Name = "btnSort8"
        '
        'btnSort9
        '
        btnSort9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort9, "btnSort9")
        btnSort9.Name = "btnSort9"
        '
        'btnSort10
        '
        btnSort10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(btnSort10, "btnSort10")
        btnSort10.Name = "btnSort10"
        '
        'tsbIPTC
        '
        resources.ApplyResources(Me.tsbIPTC, "tsbIPTC")
        Me.tsbIPTC.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.tsbIPTC.CheckOnClick = True
        Me.tsbIPTC.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbIPTC.Name = "tsbIPTC"
        '
        'SplitRight
        '
        resources.ApplyResources(Me.SplitRight, "SplitRight")
        Me.SplitRight.Name = "SplitRight"
        '
        'SplitRight.Panel1
        '
        Me.SplitRight.Panel1.Controls.Add(Me.grdRight)
        Me.HelpProvider.SetShowHelp(Me.SplitRight.Panel1, CType(resources.GetObject("SplitRight.Panel1.ShowHelp"), Boolean))
        '
        'SplitRight.Panel2
        '
        Me.SplitRight.Panel2.Controls.Add(Me.grdIPTC)
        Me.HelpProvider.SetShowHelp(Me.SplitRight.Panel2, CType(resources.GetObject("SplitRight.Panel2.ShowHelp"), Boolean))
        Me.SplitRight.Panel2Collapsed = True
        Me.HelpProvider.SetShowHelp(Me.SplitRight, CType(resources.GetObject("SplitRight.ShowHelp"), Boolean))
        '
        'grdRight
        '
        Me.grdRight.AllowUserToAddRows = False
        Me.grdRight.AllowUserToDeleteRows = False
        Me.grdRight.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.grdRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdRight.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.grdRight.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRight.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDescriptionRight, Me.ColDataRight})
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdRight.DefaultCellStyle = DataGridViewCellStyle10
        resources.ApplyResources(Me.grdRight, "grdRight")
        Me.HelpProvider.SetHelpKeyword(Me.grdRight, resources.GetString("grdRight.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grdRight, CType(resources.GetObject("grdRight.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grdRight.Name = "grdRight"
        Me.grdRight.ReadOnly = True
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdRight.RowHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.grdRight.RowHeadersVisible = False
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdRight.RowsDefaultCellStyle = DataGridViewCellStyle12
        Me.grdRight.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdRight.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.HelpProvider.SetShowHelp(Me.grdRight, CType(resources.GetObject("grdRight.ShowHelp"), Boolean))
        Me.grdRight.StandardTab = True
        '
        'colDescriptionRight
        '
        resources.ApplyResources(Me.colDescriptionRight, "colDescriptionRight")
        Me.colDescriptionRight.Name = "colDescriptionRight"
        Me.colDescriptionRight.ReadOnly = True
        Me.colDescriptionRight.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ColDataRight
        '
        Me.ColDataRight.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.ColDataRight, "ColDataRight")
        Me.ColDataRight.Name = "ColDataRight"
        Me.ColDataRight.ReadOnly = True
        Me.ColDataRight.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'grdIPTC
        '
        Me.grdIPTC.AllowUserToAddRows = False
        Me.grdIPTC.AllowUserToDeleteRows = False
        Me.grdIPTC.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.grdIPTC.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdIPTC.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.grdIPTC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdIPTC.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6})
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdIPTC.DefaultCellStyle = DataGridViewCellStyle14
        resources.ApplyResources(Me.grdIPTC, "grdIPTC")
        Me.HelpProvider.SetHelpKeyword(Me.grdIPTC, resources.GetString("grdIPTC.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grdIPTC, CType(resources.GetObject("grdIPTC.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grdIPTC.Name = "grdIPTC"
        Me.grdIPTC.ReadOnly = True
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdIPTC.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.grdIPTC.RowHeadersVisible = False
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdIPTC.RowsDefaultCellStyle = DataGridViewCellStyle16
        Me.grdIPTC.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdIPTC.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.HelpProvider.SetShowHelp(Me.grdIPTC, CType(resources.GetObject("grdIPTC.ShowHelp"), Boolean))
        '
        'DataGridViewTextBoxColumn5
        '
        resources.ApplyResources(Me.DataGridViewTextBoxColumn5, "DataGridViewTextBoxColumn5")
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.DataGridViewTextBoxColumn6, "DataGridViewTextBoxColumn6")
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ToolTip
        '
        '
        'HelpProvider
        '
        '
        'DataGridViewTextBoxColumn1
        '
        resources.ApplyResources(Me.DataGridViewTextBoxColumn1, "DataGridViewTextBoxColumn1")
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.DataGridViewTextBoxColumn2, "DataGridViewTextBoxColumn2")
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn3
        '
        resources.ApplyResources(Me.DataGridViewTextBoxColumn3, "DataGridViewTextBoxColumn3")
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.DataGridViewTextBoxColumn4, "DataGridViewTextBoxColumn4")
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn7
        '
        resources.ApplyResources(Me.DataGridViewTextBoxColumn7, "DataGridViewTextBoxColumn7")
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.DataGridViewTextBoxColumn8, "DataGridViewTextBoxColumn8")
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'PictureInfo
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        MyBase.Name = "PictureInfo"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        Me.tlpInfo.ResumeLayout(False)
        Me.tlpInfo.PerformLayout()
        CType(Me.pbThumbnail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scInfo.Panel1.ResumeLayout(False)
        Me.scInfo.Panel2.ResumeLayout(False)
        CType(Me.scInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scInfo.ResumeLayout(False)
        Me.tlpLeftInfo.ResumeLayout(False)
        Me.tlpLeftInfo.PerformLayout()
        Me.ToolStripLeft.ResumeLayout(False)
        Me.ToolStripLeft.PerformLayout()
        Me.SplitLeft.Panel1.ResumeLayout(False)
        Me.SplitLeft.Panel2.ResumeLayout(False)
        CType(Me.SplitLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitLeft.ResumeLayout(False)
        CType(Me.grdLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdExif, System.ComponentModel.ISupportInitialize).EndInit()
        TableLayoutPanel2.ResumeLayout(False)
        TableLayoutPanel2.PerformLayout()
        Me.ToolStripRight.ResumeLayout(False)
        Me.ToolStripRight.PerformLayout()
        Me.SplitRight.Panel1.ResumeLayout(False)
        Me.SplitRight.Panel2.ResumeLayout(False)
        CType(Me.SplitRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitRight.ResumeLayout(False)
        CType(Me.grdRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdIPTC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
