Imports System.ComponentModel
Imports RenraRia.Dialog.Routinen.Graphics

Partial Class CopyCard
    Inherits Form

    'Hinweis: Die folgenden Prozeduren sind für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CopyCard))
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.TabControl = New AlleTro()
        Me.TabPageStart = New WPTabPage()
        Me.tlpLw = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdLoadFromFolder = New ColorButton()
        Me.cmdRefreshDrive = New System.Windows.Forms.Button()
        Me.labDrives = New System.Windows.Forms.Label()
        Me.lstDrives = New System.Windows.Forms.ListBox()
        Me.cmdBatchUp = New System.Windows.Forms.Button()
        Me.cmdBatchDown = New System.Windows.Forms.Button()
        Me.labMerge = New System.Windows.Forms.Label()
        Me.tlpOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.radSort = New System.Windows.Forms.RadioButton()
        Me.radPriorCopy = New System.Windows.Forms.RadioButton()
        Me.radOwnPath = New System.Windows.Forms.RadioButton()
        Me.labDestination = New System.Windows.Forms.Label()
        Me.txtDestPath = New System.Windows.Forms.TextBox()
        Me.txtBackupPath = New System.Windows.Forms.TextBox()
        Me.chkBackup = New System.Windows.Forms.CheckBox()
        Me.chkCacheAndWait = New System.Windows.Forms.CheckBox()
        Me.cmdDirectoryBrowse = New ColorButton()
        Me.cmbRenameList = New System.Windows.Forms.ComboBox()
        Me.btnFavoriteAdd = New System.Windows.Forms.Button()
        Me.btnFavoritesDel = New System.Windows.Forms.Button()
        Me.chkDoEject = New System.Windows.Forms.CheckBox()
        Me.TabPageWork = New WPTabPage()
        Me.tlpDownload = New System.Windows.Forms.TableLayoutPanel()
        Me.picThumbnail = New System.Windows.Forms.PictureBox()
        Me.tsStatus = New System.Windows.Forms.ToolStrip()
        Me.infoSourcePath = New System.Windows.Forms.ToolStripLabel()
        Me.infoSourceFile = New System.Windows.Forms.ToolStripLabel()
        Me.infoDestPath = New System.Windows.Forms.ToolStripLabel()
        Me.infoDestFile = New System.Windows.Forms.ToolStripLabel()
        Me.infoSize = New System.Windows.Forms.ToolStripLabel()
        Me.infoChangeTime = New System.Windows.Forms.ToolStripLabel()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.TabPageOptionen = New WPTabPage()
        Me.tlpOption = New System.Windows.Forms.TableLayoutPanel()
        Me.grpFilter = New System.Windows.Forms.GroupBox()
        Me.tlpFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.chkDelAlsoReadOnly = New System.Windows.Forms.CheckBox()
        Me.chkCopyOnlyArchiv = New System.Windows.Forms.CheckBox()
        Me.chkSetFileAttribute = New System.Windows.Forms.CheckBox()
        Me.grpSourcePathDefinition = New System.Windows.Forms.GroupBox()
        Me.tlpSourcePath = New System.Windows.Forms.TableLayoutPanel()
        Me.labSourcePathExplain = New System.Windows.Forms.Label()
        Me.labSourcePath = New System.Windows.Forms.Label()
        Me.txtSourcePathDCF = New System.Windows.Forms.TextBox()
        Me.grpSort = New System.Windows.Forms.GroupBox()
        Me.tlpSort = New System.Windows.Forms.TableLayoutPanel()
        Me.labSort = New System.Windows.Forms.Label()
        Me.cmbSort = New System.Windows.Forms.ComboBox()
        Me.grpPostProcessing = New System.Windows.Forms.GroupBox()
        Me.tlpPostProcessing = New System.Windows.Forms.TableLayoutPanel()
        Me.chkXMPImport = New System.Windows.Forms.CheckBox()
        Me.cmbIPTCCharset = New System.Windows.Forms.ComboBox()
        Me.labIPTCCharSet = New System.Windows.Forms.Label()
        Me.cmbBatch = New System.Windows.Forms.ComboBox()
        Me.chkBatch = New System.Windows.Forms.CheckBox()
        Me.chkRepair = New System.Windows.Forms.CheckBox()
        Me.chkThumbnailCreate = New System.Windows.Forms.CheckBox()
        Me.grpIndex = New System.Windows.Forms.GroupBox()
        Me.tlpIndex = New System.Windows.Forms.TableLayoutPanel()
        Me.labIndexNr = New System.Windows.Forms.Label()
        Me.labIndex = New System.Windows.Forms.Label()
        Me.cmbIndex = New System.Windows.Forms.ComboBox()
        Me.tlpYear = New System.Windows.Forms.TableLayoutPanel()
        Me.numIndex = New System.Windows.Forms.NumericUpDown()
        Me.cmbYear = New System.Windows.Forms.ComboBox()
        Me.grpEndQuestion = New System.Windows.Forms.GroupBox()
        Me.tlpQuestion = New System.Windows.Forms.TableLayoutPanel()
        Me.labQuestion = New System.Windows.Forms.Label()
        Me.cmbQuestion = New System.Windows.Forms.ComboBox()
        Me.grpThumb = New System.Windows.Forms.GroupBox()
        Me.tlpThumbnail = New System.Windows.Forms.TableLayoutPanel()
        Me.chkThumbShow = New System.Windows.Forms.CheckBox()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.tlpButtons.SuspendLayout()
        Me.tlpMaster.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPageStart.SuspendLayout()
        Me.tlpLw.SuspendLayout()
        Me.tlpOptions.SuspendLayout()
        Me.TabPageWork.SuspendLayout()
        Me.tlpDownload.SuspendLayout()
        CType(Me.picThumbnail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsStatus.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.TabPageOptionen.SuspendLayout()
        Me.tlpOption.SuspendLayout()
        Me.grpFilter.SuspendLayout()
        Me.tlpFilter.SuspendLayout()
        Me.grpSourcePathDefinition.SuspendLayout()
        Me.tlpSourcePath.SuspendLayout()
        Me.grpSort.SuspendLayout()
        Me.tlpSort.SuspendLayout()
        Me.grpPostProcessing.SuspendLayout()
        Me.tlpPostProcessing.SuspendLayout()
        Me.grpIndex.SuspendLayout()
        Me.tlpIndex.SuspendLayout()
        Me.tlpYear.SuspendLayout()
        CType(Me.numIndex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpEndQuestion.SuspendLayout()
        Me.tlpQuestion.SuspendLayout()
        Me.grpThumb.SuspendLayout()
        Me.tlpThumbnail.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpButtons
        '
        resources.ApplyResources(Me.tlpButtons, "tlpButtons")
        Me.tlpButtons.Controls.Add(Me.OK_Button, 0, 0)
        Me.tlpButtons.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.tlpButtons.Name = "tlpButtons"
        Me.HelpProvider.SetShowHelp(Me.tlpButtons, CType(resources.GetObject("tlpButtons.ShowHelp"), Boolean))
        '
        'OK_Button
        '
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.OK_Button, resources.GetString("OK_Button.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.OK_Button, CType(resources.GetObject("OK_Button.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.OK_Button, CType(resources.GetObject("OK_Button.ShowHelp"), Boolean))
        Me.OK_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.OK_Button, resources.GetString("OK_Button.ToolTip"))
        Me.OK_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.OK_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'Cancel_Button
        '
        Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.ForeColor = System.Drawing.Color.White
        Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.Cancel_Button, CType(resources.GetObject("Cancel_Button.ShowHelp"), Boolean))
        Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.Cancel_Button, resources.GetString("Cancel_Button.ToolTip"))
        Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.tlpButtons, 0, 1)
        Me.tlpMaster.Controls.Add(Me.TabControl, 0, 0)
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        '
        'TabControl
        '
        Me.TabControl.ContentDrawing.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl.ContentDrawing.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabControl.Controls.Add(Me.TabPageStart)
        Me.TabControl.Controls.Add(Me.TabPageWork)
        Me.TabControl.Controls.Add(Me.TabPageOptionen)
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.TabControl.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.HelpProvider.SetShowHelp(Me.TabControl, CType(resources.GetObject("TabControl.ShowHelp"), Boolean))
        Me.TabControl.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'TabPageStart
        '
        Me.TabPageStart.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageStart.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TabPageStart.Controls.Add(Me.tlpLw)
        resources.ApplyResources(Me.TabPageStart, "TabPageStart")
        Me.TabPageStart.Name = "TabPageStart"
        Me.HelpProvider.SetShowHelp(Me.TabPageStart, CType(resources.GetObject("TabPageStart.ShowHelp"), Boolean))
        Me.TabPageStart.TabColor = System.Drawing.Color.White
        Me.TabPageStart.TabFont = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageStart.TabForeColor = System.Drawing.Color.Black
        Me.TabPageStart.Tag = "Empty"
        Me.TabPageStart.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabPageStart.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tlpLw
        '
        resources.ApplyResources(Me.tlpLw, "tlpLw")
        Me.tlpLw.Controls.Add(Me.cmdLoadFromFolder, 5, 3)
        Me.tlpLw.Controls.Add(Me.cmdRefreshDrive, 5, 2)
        Me.tlpLw.Controls.Add(Me.labDrives, 0, 0)
        Me.tlpLw.Controls.Add(Me.lstDrives, 1, 0)
        Me.tlpLw.Controls.Add(Me.cmdBatchUp, 5, 0)
        Me.tlpLw.Controls.Add(Me.cmdBatchDown, 5, 1)
        Me.tlpLw.Controls.Add(Me.labMerge, 0, 4)
        Me.tlpLw.Controls.Add(Me.tlpOptions, 1, 4)
        Me.tlpLw.Controls.Add(Me.labDestination, 0, 6)
        Me.tlpLw.Controls.Add(Me.txtDestPath, 1, 6)
        Me.tlpLw.Controls.Add(Me.txtBackupPath, 1, 7)
        Me.tlpLw.Controls.Add(Me.chkBackup, 0, 7)
        Me.tlpLw.Controls.Add(Me.chkCacheAndWait, 0, 5)
        Me.tlpLw.Controls.Add(Me.cmdDirectoryBrowse, 2, 6)
        Me.tlpLw.Controls.Add(Me.cmbRenameList, 3, 6)
        Me.tlpLw.Controls.Add(Me.btnFavoriteAdd, 4, 6)
        Me.tlpLw.Controls.Add(Me.btnFavoritesDel, 5, 6)
        Me.tlpLw.Controls.Add(Me.chkDoEject, 2, 5)
        Me.tlpLw.Name = "tlpLw"
        Me.HelpProvider.SetShowHelp(Me.tlpLw, CType(resources.GetObject("tlpLw.ShowHelp"), Boolean))
        '
        'cmdLoadFromFolder
        '
        resources.ApplyResources(Me.cmdLoadFromFolder, "cmdLoadFromFolder")
        Me.HelpProvider.SetHelpKeyword(Me.cmdLoadFromFolder, resources.GetString("cmdLoadFromFolder.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdLoadFromFolder, CType(resources.GetObject("cmdLoadFromFolder.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmdLoadFromFolder.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdLoadFromFolder.Image = Global.My.Resources.Resources.Import1
        Me.cmdLoadFromFolder.Name = "cmdLoadFromFolder"
        Me.cmdLoadFromFolder.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmdLoadFromFolder, CType(resources.GetObject("cmdLoadFromFolder.ShowHelp"), Boolean))
        Me.cmdLoadFromFolder.StretchImage = True
        Me.cmdLoadFromFolder.TabStop = False
        Me.ToolTip.SetToolTip(Me.cmdLoadFromFolder, resources.GetString("cmdLoadFromFolder.ToolTip"))
        Me.cmdLoadFromFolder.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdLoadFromFolder.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdLoadFromFolder.UseVisualStyleBackColor = True
        '
        'cmdRefreshDrive
        '
        resources.ApplyResources(Me.cmdRefreshDrive, "cmdRefreshDrive")
        Me.HelpProvider.SetHelpKeyword(Me.cmdRefreshDrive, resources.GetString("cmdRefreshDrive.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdRefreshDrive, CType(resources.GetObject("cmdRefreshDrive.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmdRefreshDrive.Name = "cmdRefreshDrive"
        Me.HelpProvider.SetShowHelp(Me.cmdRefreshDrive, CType(resources.GetObject("cmdRefreshDrive.ShowHelp"), Boolean))
        Me.cmdRefreshDrive.TabStop = False
        Me.ToolTip.SetToolTip(Me.cmdRefreshDrive, resources.GetString("cmdRefreshDrive.ToolTip"))
        Me.cmdRefreshDrive.UseVisualStyleBackColor = True
        '
        'labDrives
        '
        resources.ApplyResources(Me.labDrives, "labDrives")
        Me.labDrives.Name = "labDrives"
        Me.HelpProvider.SetShowHelp(Me.labDrives, CType(resources.GetObject("labDrives.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labDrives, resources.GetString("labDrives.ToolTip"))
        '
        'lstDrives
        '
        Me.tlpLw.SetColumnSpan(Me.lstDrives, 4)
        resources.ApplyResources(Me.lstDrives, "lstDrives")
        Me.lstDrives.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstDrives, resources.GetString("lstDrives.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstDrives, CType(resources.GetObject("lstDrives.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lstDrives.Name = "lstDrives"
        Me.tlpLw.SetRowSpan(Me.lstDrives, 4)
        Me.lstDrives.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.HelpProvider.SetShowHelp(Me.lstDrives, CType(resources.GetObject("lstDrives.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.lstDrives, resources.GetString("lstDrives.ToolTip"))
        '
        'cmdBatchUp
        '
        resources.ApplyResources(Me.cmdBatchUp, "cmdBatchUp")
        Me.HelpProvider.SetHelpKeyword(Me.cmdBatchUp, resources.GetString("cmdBatchUp.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdBatchUp, CType(resources.GetObject("cmdBatchUp.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmdBatchUp.Name = "cmdBatchUp"
        Me.HelpProvider.SetShowHelp(Me.cmdBatchUp, CType(resources.GetObject("cmdBatchUp.ShowHelp"), Boolean))
        Me.cmdBatchUp.TabStop = False
        Me.ToolTip.SetToolTip(Me.cmdBatchUp, resources.GetString("cmdBatchUp.ToolTip"))
        Me.cmdBatchUp.UseVisualStyleBackColor = True
        '
        'cmdBatchDown
        '
        resources.ApplyResources(Me.cmdBatchDown, "cmdBatchDown")
        Me.HelpProvider.SetHelpKeyword(Me.cmdBatchDown, resources.GetString("cmdBatchDown.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdBatchDown, CType(resources.GetObject("cmdBatchDown.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmdBatchDown.Name = "cmdBatchDown"
        Me.HelpProvider.SetShowHelp(Me.cmdBatchDown, CType(resources.GetObject("cmdBatchDown.ShowHelp"), Boolean))
        Me.cmdBatchDown.TabStop = False
        Me.ToolTip.SetToolTip(Me.cmdBatchDown, resources.GetString("cmdBatchDown.ToolTip"))
        Me.cmdBatchDown.UseVisualStyleBackColor = True
        '
        'labMerge
        '
        resources.ApplyResources(Me.labMerge, "labMerge")
        Me.labMerge.Name = "labMerge"
        Me.HelpProvider.SetShowHelp(Me.labMerge, CType(resources.GetObject("labMerge.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labMerge, resources.GetString("labMerge.ToolTip"))
        '
        'tlpOptions
        '
        resources.ApplyResources(Me.tlpOptions, "tlpOptions")
        Me.tlpLw.SetColumnSpan(Me.tlpOptions, 5)
        Me.tlpOptions.Controls.Add(Me.radSort, 0, 0)
        Me.tlpOptions.Controls.Add(Me.radPriorCopy, 1, 0)
        Me.tlpOptions.Controls.Add(Me.radOwnPath, 2, 0)
        Me.tlpOptions.Name = "tlpOptions"
        Me.HelpProvider.SetShowHelp(Me.tlpOptions, CType(resources.GetObject("tlpOptions.ShowHelp"), Boolean))
        '
        'radSort
        '
        resources.ApplyResources(Me.radSort, "radSort")
        Me.radSort.Checked = True
        Me.HelpProvider.SetHelpKeyword(Me.radSort, resources.GetString("radSort.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radSort, CType(resources.GetObject("radSort.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radSort.Name = "radSort"
        Me.HelpProvider.SetShowHelp(Me.radSort, CType(resources.GetObject("radSort.ShowHelp"), Boolean))
        Me.radSort.TabStop = True
        Me.ToolTip.SetToolTip(Me.radSort, resources.GetString("radSort.ToolTip"))
        Me.radSort.UseVisualStyleBackColor = True
        '
        'radPriorCopy
        '
        resources.ApplyResources(Me.radPriorCopy, "radPriorCopy")
        Me.HelpProvider.SetHelpKeyword(Me.radPriorCopy, resources.GetString("radPriorCopy.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radPriorCopy, CType(resources.GetObject("radPriorCopy.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radPriorCopy.Name = "radPriorCopy"
        Me.HelpProvider.SetShowHelp(Me.radPriorCopy, CType(resources.GetObject("radPriorCopy.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.radPriorCopy, resources.GetString("radPriorCopy.ToolTip"))
        Me.radPriorCopy.UseVisualStyleBackColor = True
        '
        'radOwnPath
        '
        resources.ApplyResources(Me.radOwnPath, "radOwnPath")
        Me.HelpProvider.SetHelpKeyword(Me.radOwnPath, resources.GetString("radOwnPath.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radOwnPath, CType(resources.GetObject("radOwnPath.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.radOwnPath.Name = "radOwnPath"
        Me.HelpProvider.SetShowHelp(Me.radOwnPath, CType(resources.GetObject("radOwnPath.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.radOwnPath, resources.GetString("radOwnPath.ToolTip"))
        Me.radOwnPath.UseVisualStyleBackColor = True
        '
        'labDestination
        '
        resources.ApplyResources(Me.labDestination, "labDestination")
        Me.labDestination.Name = "labDestination"
        Me.HelpProvider.SetShowHelp(Me.labDestination, CType(resources.GetObject("labDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labDestination, resources.GetString("labDestination.ToolTip"))
        '
        'txtDestPath
        '
        resources.ApplyResources(Me.txtDestPath, "txtDestPath")
        Me.HelpProvider.SetHelpKeyword(Me.txtDestPath, resources.GetString("txtDestPath.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtDestPath, CType(resources.GetObject("txtDestPath.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtDestPath.Name = "txtDestPath"
        Me.HelpProvider.SetShowHelp(Me.txtDestPath, CType(resources.GetObject("txtDestPath.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtDestPath, resources.GetString("txtDestPath.ToolTip"))
        '
        'txtBackupPath
        '
        Me.tlpLw.SetColumnSpan(Me.txtBackupPath, 5)
        resources.ApplyResources(Me.txtBackupPath, "txtBackupPath")
        Me.HelpProvider.SetHelpKeyword(Me.txtBackupPath, resources.GetString("txtBackupPath.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtBackupPath, CType(resources.GetObject("txtBackupPath.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtBackupPath.Name = "txtBackupPath"
        Me.HelpProvider.SetShowHelp(Me.txtBackupPath, CType(resources.GetObject("txtBackupPath.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtBackupPath, resources.GetString("txtBackupPath.ToolTip"))
        '
        'chkBackup
        '
        resources.ApplyResources(Me.chkBackup, "chkBackup")
        Me.chkBackup.Checked = True
        Me.chkBackup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBackup.Name = "chkBackup"
        Me.HelpProvider.SetShowHelp(Me.chkBackup, CType(resources.GetObject("chkBackup.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkBackup, resources.GetString("chkBackup.ToolTip"))
        Me.chkBackup.UseVisualStyleBackColor = True
        '
        'chkCacheAndWait
        '
        resources.ApplyResources(Me.chkCacheAndWait, "chkCacheAndWait")
        Me.tlpLw.SetColumnSpan(Me.chkCacheAndWait, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkCacheAndWait, resources.GetString("chkCacheAndWait.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkCacheAndWait, CType(resources.GetObject("chkCacheAndWait.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkCacheAndWait.Name = "chkCacheAndWait"
        Me.HelpProvider.SetShowHelp(Me.chkCacheAndWait, CType(resources.GetObject("chkCacheAndWait.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkCacheAndWait, resources.GetString("chkCacheAndWait.ToolTip"))
        Me.chkCacheAndWait.UseVisualStyleBackColor = True
        '
        'cmdDirectoryBrowse
        '
        resources.ApplyResources(Me.cmdDirectoryBrowse, "cmdDirectoryBrowse")
        Me.cmdDirectoryBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.cmdDirectoryBrowse, resources.GetString("cmdDirectoryBrowse.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdDirectoryBrowse, CType(resources.GetObject("cmdDirectoryBrowse.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmdDirectoryBrowse.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdDirectoryBrowse.Image = Global.My.Resources.Resources.Properties
        Me.cmdDirectoryBrowse.Name = "cmdDirectoryBrowse"
        Me.cmdDirectoryBrowse.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmdDirectoryBrowse, CType(resources.GetObject("cmdDirectoryBrowse.ShowHelp"), Boolean))
        Me.cmdDirectoryBrowse.StretchImage = True
        Me.cmdDirectoryBrowse.TabStop = False
        Me.ToolTip.SetToolTip(Me.cmdDirectoryBrowse, resources.GetString("cmdDirectoryBrowse.ToolTip"))
        Me.cmdDirectoryBrowse.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdDirectoryBrowse.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdDirectoryBrowse.UseVisualStyleBackColor = False
        '
        'cmbRenameList
        '
        Me.cmbRenameList.DisplayMember = "Name"
        resources.ApplyResources(Me.cmbRenameList, "cmbRenameList")
        Me.cmbRenameList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbRenameList.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbRenameList, resources.GetString("cmbRenameList.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbRenameList, CType(resources.GetObject("cmbRenameList.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbRenameList.Name = "cmbRenameList"
        Me.HelpProvider.SetShowHelp(Me.cmbRenameList, CType(resources.GetObject("cmbRenameList.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbRenameList, resources.GetString("cmbRenameList.ToolTip"))
        '
        'btnFavoriteAdd
        '
        resources.ApplyResources(Me.btnFavoriteAdd, "btnFavoriteAdd")
        Me.HelpProvider.SetHelpKeyword(Me.btnFavoriteAdd, resources.GetString("btnFavoriteAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFavoriteAdd, CType(resources.GetObject("btnFavoriteAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnFavoriteAdd.Image = Global.My.Resources.Resources.ArrowGreenRight
        Me.btnFavoriteAdd.Name = "btnFavoriteAdd"
        Me.HelpProvider.SetShowHelp(Me.btnFavoriteAdd, CType(resources.GetObject("btnFavoriteAdd.ShowHelp"), Boolean))
        Me.btnFavoriteAdd.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnFavoriteAdd, resources.GetString("btnFavoriteAdd.ToolTip"))
        Me.btnFavoriteAdd.UseVisualStyleBackColor = True
        '
        'btnFavoritesDel
        '
        resources.ApplyResources(Me.btnFavoritesDel, "btnFavoritesDel")
        Me.HelpProvider.SetHelpKeyword(Me.btnFavoritesDel, resources.GetString("btnFavoritesDel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFavoritesDel, CType(resources.GetObject("btnFavoritesDel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnFavoritesDel.Name = "btnFavoritesDel"
        Me.HelpProvider.SetShowHelp(Me.btnFavoritesDel, CType(resources.GetObject("btnFavoritesDel.ShowHelp"), Boolean))
        Me.btnFavoritesDel.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnFavoritesDel, resources.GetString("btnFavoritesDel.ToolTip"))
        Me.btnFavoritesDel.UseVisualStyleBackColor = True
        '
        'chkDoEject
        '
        resources.ApplyResources(Me.chkDoEject, "chkDoEject")
        Me.tlpLw.SetColumnSpan(Me.chkDoEject, 4)
        Me.HelpProvider.SetHelpKeyword(Me.chkDoEject, resources.GetString("chkDoEject.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkDoEject, CType(resources.GetObject("chkDoEject.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkDoEject.Name = "chkDoEject"
        Me.HelpProvider.SetShowHelp(Me.chkDoEject, CType(resources.GetObject("chkDoEject.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkDoEject, resources.GetString("chkDoEject.ToolTip"))
        Me.chkDoEject.UseVisualStyleBackColor = True
        '
        'TabPageWork
        '
        Me.TabPageWork.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageWork.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TabPageWork.Controls.Add(Me.tlpDownload)
        resources.ApplyResources(Me.TabPageWork, "TabPageWork")
        Me.TabPageWork.Name = "TabPageWork"
        Me.HelpProvider.SetShowHelp(Me.TabPageWork, CType(resources.GetObject("TabPageWork.ShowHelp"), Boolean))
        Me.TabPageWork.TabColor = System.Drawing.Color.White
        Me.TabPageWork.TabFont = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageWork.TabForeColor = System.Drawing.Color.Black
        Me.TabPageWork.Tag = "Empty"
        Me.TabPageWork.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabPageWork.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tlpDownload
        '
        resources.ApplyResources(Me.tlpDownload, "tlpDownload")
        Me.tlpDownload.Controls.Add(Me.picThumbnail, 0, 0)
        Me.tlpDownload.Controls.Add(Me.tsStatus, 1, 0)
        Me.tlpDownload.Controls.Add(Me.StatusStrip, 1, 1)
        Me.tlpDownload.Controls.Add(Me.ProgressBar, 0, 2)
        Me.tlpDownload.Name = "tlpDownload"
        Me.HelpProvider.SetShowHelp(Me.tlpDownload, CType(resources.GetObject("tlpDownload.ShowHelp"), Boolean))
        '
        'picThumbnail
        '
        resources.ApplyResources(Me.picThumbnail, "picThumbnail")
        Me.picThumbnail.BackColor = System.Drawing.SystemColors.ControlDark
        Me.picThumbnail.Name = "picThumbnail"
        Me.tlpDownload.SetRowSpan(Me.picThumbnail, 2)
        Me.HelpProvider.SetShowHelp(Me.picThumbnail, CType(resources.GetObject("picThumbnail.ShowHelp"), Boolean))
        Me.picThumbnail.TabStop = False
        Me.ToolTip.SetToolTip(Me.picThumbnail, resources.GetString("picThumbnail.ToolTip"))
        '
        'tsStatus
        '
        resources.ApplyResources(Me.tsStatus, "tsStatus")
        Me.tsStatus.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.infoSourcePath, Me.infoSourceFile, Me.infoDestPath, Me.infoDestFile, Me.infoSize, Me.infoChangeTime})
        Me.tsStatus.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.tsStatus.Name = "tsStatus"
        Me.tsStatus.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.HelpProvider.SetShowHelp(Me.tsStatus, CType(resources.GetObject("tsStatus.ShowHelp"), Boolean))
        '
        'infoSourcePath
        '
        Me.infoSourcePath.Name = "infoSourcePath"
        resources.ApplyResources(Me.infoSourcePath, "infoSourcePath")
        '
        'infoSourceFile
        '
        Me.infoSourceFile.Name = "infoSourceFile"
        resources.ApplyResources(Me.infoSourceFile, "infoSourceFile")
        '
        'infoDestPath
        '
        Me.infoDestPath.Name = "infoDestPath"
        resources.ApplyResources(Me.infoDestPath, "infoDestPath")
        '
        'infoDestFile
        '
        Me.infoDestFile.Name = "infoDestFile"
        resources.ApplyResources(Me.infoDestFile, "infoDestFile")
        '
        'infoSize
        '
        Me.infoSize.Name = "infoSize"
        resources.ApplyResources(Me.infoSize, "infoSize")
        '
        'infoChangeTime
        '
        Me.infoChangeTime.Name = "infoChangeTime"
        resources.ApplyResources(Me.infoChangeTime, "infoChangeTime")
        '
        'StatusStrip
        '
        Me.StatusStrip.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Status})
        Me.StatusStrip.Name = "StatusStrip"
        Me.HelpProvider.SetShowHelp(Me.StatusStrip, CType(resources.GetObject("StatusStrip.ShowHelp"), Boolean))
        Me.StatusStrip.SizingGrip = False
        '
        'Status
        '
        Me.Status.Name = "Status"
        resources.ApplyResources(Me.Status, "Status")
        Me.Status.Spring = True
        '
        'ProgressBar
        '
        Me.tlpDownload.SetColumnSpan(Me.ProgressBar, 2)
        resources.ApplyResources(Me.ProgressBar, "ProgressBar")
        Me.ProgressBar.Name = "ProgressBar"
        Me.HelpProvider.SetShowHelp(Me.ProgressBar, CType(resources.GetObject("ProgressBar.ShowHelp"), Boolean))
        Me.ProgressBar.Step = 1
        Me.ToolTip.SetToolTip(Me.ProgressBar, resources.GetString("ProgressBar.ToolTip"))
        '
        'TabPageOptionen
        '
        Me.TabPageOptionen.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageOptionen.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TabPageOptionen.Controls.Add(Me.tlpOption)
        Me.HelpProvider.SetHelpKeyword(Me.TabPageOptionen, resources.GetString("TabPageOptionen.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.TabPageOptionen, CType(resources.GetObject("TabPageOptionen.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.TabPageOptionen, "TabPageOptionen")
        Me.TabPageOptionen.Name = "TabPageOptionen"
        Me.HelpProvider.SetShowHelp(Me.TabPageOptionen, CType(resources.GetObject("TabPageOptionen.ShowHelp"), Boolean))
        Me.TabPageOptionen.TabColor = System.Drawing.Color.Gold
        Me.TabPageOptionen.TabFont = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageOptionen.TabForeColor = System.Drawing.Color.Black
        Me.TabPageOptionen.Tag = "Empty"
        Me.TabPageOptionen.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabPageOptionen.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tlpOption
        '
        resources.ApplyResources(Me.tlpOption, "tlpOption")
        Me.tlpOption.Controls.Add(Me.grpFilter, 0, 3)
        Me.tlpOption.Controls.Add(Me.grpSourcePathDefinition, 0, 0)
        Me.tlpOption.Controls.Add(Me.grpSort, 0, 1)
        Me.tlpOption.Controls.Add(Me.grpPostProcessing, 1, 1)
        Me.tlpOption.Controls.Add(Me.grpIndex, 1, 0)
        Me.tlpOption.Controls.Add(Me.grpEndQuestion, 0, 2)
        Me.tlpOption.Controls.Add(Me.grpThumb, 1, 4)
        Me.tlpOption.Name = "tlpOption"
        Me.HelpProvider.SetShowHelp(Me.tlpOption, CType(resources.GetObject("tlpOption.ShowHelp"), Boolean))
        '
        'grpFilter
        '
        resources.ApplyResources(Me.grpFilter, "grpFilter")
        Me.grpFilter.Controls.Add(Me.tlpFilter)
        Me.HelpProvider.SetHelpKeyword(Me.grpFilter, resources.GetString("grpFilter.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpFilter, CType(resources.GetObject("grpFilter.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpFilter.Name = "grpFilter"
        Me.tlpOption.SetRowSpan(Me.grpFilter, 2)
        Me.HelpProvider.SetShowHelp(Me.grpFilter, CType(resources.GetObject("grpFilter.ShowHelp"), Boolean))
        Me.grpFilter.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpFilter, resources.GetString("grpFilter.ToolTip"))
        '
        'tlpFilter
        '
        resources.ApplyResources(Me.tlpFilter, "tlpFilter")
        Me.tlpFilter.Controls.Add(Me.chkDelAlsoReadOnly, 0, 2)
        Me.tlpFilter.Controls.Add(Me.chkCopyOnlyArchiv, 0, 1)
        Me.tlpFilter.Controls.Add(Me.chkSetFileAttribute, 0, 0)
        Me.tlpFilter.Name = "tlpFilter"
        Me.HelpProvider.SetShowHelp(Me.tlpFilter, CType(resources.GetObject("tlpFilter.ShowHelp"), Boolean))
        '
        'chkDelAlsoReadOnly
        '
        resources.ApplyResources(Me.chkDelAlsoReadOnly, "chkDelAlsoReadOnly")
        Me.chkDelAlsoReadOnly.Checked = True
        Me.chkDelAlsoReadOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tlpFilter.SetColumnSpan(Me.chkDelAlsoReadOnly, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkDelAlsoReadOnly, resources.GetString("chkDelAlsoReadOnly.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkDelAlsoReadOnly, CType(resources.GetObject("chkDelAlsoReadOnly.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkDelAlsoReadOnly.Name = "chkDelAlsoReadOnly"
        Me.HelpProvider.SetShowHelp(Me.chkDelAlsoReadOnly, CType(resources.GetObject("chkDelAlsoReadOnly.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkDelAlsoReadOnly, resources.GetString("chkDelAlsoReadOnly.ToolTip"))
        Me.chkDelAlsoReadOnly.UseVisualStyleBackColor = True
        '
        'chkCopyOnlyArchiv
        '
        resources.ApplyResources(Me.chkCopyOnlyArchiv, "chkCopyOnlyArchiv")
        Me.tlpFilter.SetColumnSpan(Me.chkCopyOnlyArchiv, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkCopyOnlyArchiv, resources.GetString("chkCopyOnlyArchiv.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkCopyOnlyArchiv, CType(resources.GetObject("chkCopyOnlyArchiv.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkCopyOnlyArchiv.Name = "chkCopyOnlyArchiv"
        Me.HelpProvider.SetShowHelp(Me.chkCopyOnlyArchiv, CType(resources.GetObject("chkCopyOnlyArchiv.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkCopyOnlyArchiv, resources.GetString("chkCopyOnlyArchiv.ToolTip"))
        Me.chkCopyOnlyArchiv.UseVisualStyleBackColor = True
        '
        'chkSetFileAttribute
        '
        resources.ApplyResources(Me.chkSetFileAttribute, "chkSetFileAttribute")
        Me.tlpFilter.SetColumnSpan(Me.chkSetFileAttribute, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkSetFileAttribute, resources.GetString("chkSetFileAttribute.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkSetFileAttribute, CType(resources.GetObject("chkSetFileAttribute.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkSetFileAttribute.Name = "chkSetFileAttribute"
        Me.HelpProvider.SetShowHelp(Me.chkSetFileAttribute, CType(resources.GetObject("chkSetFileAttribute.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkSetFileAttribute, resources.GetString("chkSetFileAttribute.ToolTip"))
        Me.chkSetFileAttribute.UseVisualStyleBackColor = True
        '
        'grpSourcePathDefinition
        '
        resources.ApplyResources(Me.grpSourcePathDefinition, "grpSourcePathDefinition")
        Me.grpSourcePathDefinition.Controls.Add(Me.tlpSourcePath)
        Me.grpSourcePathDefinition.Name = "grpSourcePathDefinition"
        Me.HelpProvider.SetShowHelp(Me.grpSourcePathDefinition, CType(resources.GetObject("grpSourcePathDefinition.ShowHelp"), Boolean))
        Me.grpSourcePathDefinition.TabStop = False
        '
        'tlpSourcePath
        '
        resources.ApplyResources(Me.tlpSourcePath, "tlpSourcePath")
        Me.tlpSourcePath.Controls.Add(Me.labSourcePathExplain, 0, 0)
        Me.tlpSourcePath.Controls.Add(Me.labSourcePath, 0, 1)
        Me.tlpSourcePath.Controls.Add(Me.txtSourcePathDCF, 1, 1)
        Me.tlpSourcePath.Name = "tlpSourcePath"
        Me.HelpProvider.SetShowHelp(Me.tlpSourcePath, CType(resources.GetObject("tlpSourcePath.ShowHelp"), Boolean))
        '
        'labSourcePathExplain
        '
        resources.ApplyResources(Me.labSourcePathExplain, "labSourcePathExplain")
        Me.tlpSourcePath.SetColumnSpan(Me.labSourcePathExplain, 2)
        Me.labSourcePathExplain.ForeColor = System.Drawing.Color.Red
        Me.labSourcePathExplain.Name = "labSourcePathExplain"
        Me.HelpProvider.SetShowHelp(Me.labSourcePathExplain, CType(resources.GetObject("labSourcePathExplain.ShowHelp"), Boolean))
        '
        'labSourcePath
        '
        resources.ApplyResources(Me.labSourcePath, "labSourcePath")
        Me.labSourcePath.Name = "labSourcePath"
        Me.HelpProvider.SetShowHelp(Me.labSourcePath, CType(resources.GetObject("labSourcePath.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labSourcePath, resources.GetString("labSourcePath.ToolTip"))
        '
        'txtSourcePathDCF
        '
        resources.ApplyResources(Me.txtSourcePathDCF, "txtSourcePathDCF")
        Me.HelpProvider.SetHelpKeyword(Me.txtSourcePathDCF, resources.GetString("txtSourcePathDCF.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtSourcePathDCF, CType(resources.GetObject("txtSourcePathDCF.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtSourcePathDCF.Name = "txtSourcePathDCF"
        Me.HelpProvider.SetShowHelp(Me.txtSourcePathDCF, CType(resources.GetObject("txtSourcePathDCF.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtSourcePathDCF, resources.GetString("txtSourcePathDCF.ToolTip"))
        '
        'grpSort
        '
        resources.ApplyResources(Me.grpSort, "grpSort")
        Me.grpSort.Controls.Add(Me.tlpSort)
        Me.grpSort.Name = "grpSort"
        Me.HelpProvider.SetShowHelp(Me.grpSort, CType(resources.GetObject("grpSort.ShowHelp"), Boolean))
        Me.grpSort.TabStop = False
        '
        'tlpSort
        '
        resources.ApplyResources(Me.tlpSort, "tlpSort")
        Me.tlpSort.Controls.Add(Me.labSort, 0, 0)
        Me.tlpSort.Controls.Add(Me.cmbSort, 1, 0)
        Me.tlpSort.Name = "tlpSort"
        Me.HelpProvider.SetShowHelp(Me.tlpSort, CType(resources.GetObject("tlpSort.ShowHelp"), Boolean))
        '
        'labSort
        '
        resources.ApplyResources(Me.labSort, "labSort")
        Me.labSort.Name = "labSort"
        Me.HelpProvider.SetShowHelp(Me.labSort, CType(resources.GetObject("labSort.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labSort, resources.GetString("labSort.ToolTip"))
        '
        'cmbSort
        '
        resources.ApplyResources(Me.cmbSort, "cmbSort")
        Me.cmbSort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSort.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbSort, resources.GetString("cmbSort.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbSort, CType(resources.GetObject("cmbSort.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbSort.Items.AddRange(New Object() {resources.GetString("cmbSort.Items"), resources.GetString("cmbSort.Items1"), resources.GetString("cmbSort.Items2"), resources.GetString("cmbSort.Items3")})
        Me.cmbSort.Name = "cmbSort"
        Me.HelpProvider.SetShowHelp(Me.cmbSort, CType(resources.GetObject("cmbSort.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbSort, resources.GetString("cmbSort.ToolTip"))
        '
        'grpPostProcessing
        '
        resources.ApplyResources(Me.grpPostProcessing, "grpPostProcessing")
        Me.grpPostProcessing.Controls.Add(Me.tlpPostProcessing)
        Me.HelpProvider.SetHelpKeyword(Me.grpPostProcessing, resources.GetString("grpPostProcessing.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpPostProcessing, CType(resources.GetObject("grpPostProcessing.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpPostProcessing.Name = "grpPostProcessing"
        Me.tlpOption.SetRowSpan(Me.grpPostProcessing, 3)
        Me.HelpProvider.SetShowHelp(Me.grpPostProcessing, CType(resources.GetObject("grpPostProcessing.ShowHelp"), Boolean))
        Me.grpPostProcessing.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpPostProcessing, resources.GetString("grpPostProcessing.ToolTip"))
        '
        'tlpPostProcessing
        '
        resources.ApplyResources(Me.tlpPostProcessing, "tlpPostProcessing")
        Me.tlpPostProcessing.Controls.Add(Me.chkXMPImport, 0, 2)
        Me.tlpPostProcessing.Controls.Add(Me.cmbIPTCCharset, 1, 4)
        Me.tlpPostProcessing.Controls.Add(Me.labIPTCCharSet, 0, 4)
        Me.tlpPostProcessing.Controls.Add(Me.cmbBatch, 1, 3)
        Me.tlpPostProcessing.Controls.Add(Me.chkBatch, 0, 3)
        Me.tlpPostProcessing.Controls.Add(Me.chkRepair, 0, 1)
        Me.tlpPostProcessing.Controls.Add(Me.chkThumbnailCreate, 0, 0)
        Me.tlpPostProcessing.Name = "tlpPostProcessing"
        Me.HelpProvider.SetShowHelp(Me.tlpPostProcessing, CType(resources.GetObject("tlpPostProcessing.ShowHelp"), Boolean))
        '
        'chkXMPImport
        '
        resources.ApplyResources(Me.chkXMPImport, "chkXMPImport")
        Me.tlpPostProcessing.SetColumnSpan(Me.chkXMPImport, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkXMPImport, resources.GetString("chkXMPImport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkXMPImport, CType(resources.GetObject("chkXMPImport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkXMPImport.Name = "chkXMPImport"
        Me.HelpProvider.SetShowHelp(Me.chkXMPImport, CType(resources.GetObject("chkXMPImport.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkXMPImport, resources.GetString("chkXMPImport.ToolTip"))
        Me.chkXMPImport.UseVisualStyleBackColor = True
        '
        'cmbIPTCCharset
        '
        resources.ApplyResources(Me.cmbIPTCCharset, "cmbIPTCCharset")
        Me.cmbIPTCCharset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIPTCCharset.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbIPTCCharset, resources.GetString("cmbIPTCCharset.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbIPTCCharset, CType(resources.GetObject("cmbIPTCCharset.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbIPTCCharset.Items.AddRange(New Object() {resources.GetString("cmbIPTCCharset.Items")})
        Me.cmbIPTCCharset.Name = "cmbIPTCCharset"
        Me.HelpProvider.SetShowHelp(Me.cmbIPTCCharset, CType(resources.GetObject("cmbIPTCCharset.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbIPTCCharset, resources.GetString("cmbIPTCCharset.ToolTip"))
        '
        'labIPTCCharSet
        '
        resources.ApplyResources(Me.labIPTCCharSet, "labIPTCCharSet")
        Me.labIPTCCharSet.Name = "labIPTCCharSet"
        Me.HelpProvider.SetShowHelp(Me.labIPTCCharSet, CType(resources.GetObject("labIPTCCharSet.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labIPTCCharSet, resources.GetString("labIPTCCharSet.ToolTip"))
        '
        'cmbBatch
        '
        resources.ApplyResources(Me.cmbBatch, "cmbBatch")
        Me.cmbBatch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBatch.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbBatch, resources.GetString("cmbBatch.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbBatch, CType(resources.GetObject("cmbBatch.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbBatch.Name = "cmbBatch"
        Me.HelpProvider.SetShowHelp(Me.cmbBatch, CType(resources.GetObject("cmbBatch.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbBatch, resources.GetString("cmbBatch.ToolTip"))
        '
        'chkBatch
        '
        resources.ApplyResources(Me.chkBatch, "chkBatch")
        Me.HelpProvider.SetHelpKeyword(Me.chkBatch, resources.GetString("chkBatch.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkBatch, CType(resources.GetObject("chkBatch.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkBatch.Name = "chkBatch"
        Me.HelpProvider.SetShowHelp(Me.chkBatch, CType(resources.GetObject("chkBatch.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkBatch, resources.GetString("chkBatch.ToolTip"))
        Me.chkBatch.UseVisualStyleBackColor = True
        '
        'chkRepair
        '
        resources.ApplyResources(Me.chkRepair, "chkRepair")
        Me.tlpPostProcessing.SetColumnSpan(Me.chkRepair, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkRepair, resources.GetString("chkRepair.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkRepair, CType(resources.GetObject("chkRepair.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkRepair.Name = "chkRepair"
        Me.HelpProvider.SetShowHelp(Me.chkRepair, CType(resources.GetObject("chkRepair.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkRepair, resources.GetString("chkRepair.ToolTip"))
        Me.chkRepair.UseVisualStyleBackColor = True
        '
        'chkThumbnailCreate
        '
        resources.ApplyResources(Me.chkThumbnailCreate, "chkThumbnailCreate")
        Me.chkThumbnailCreate.Checked = True
        Me.chkThumbnailCreate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tlpPostProcessing.SetColumnSpan(Me.chkThumbnailCreate, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkThumbnailCreate, resources.GetString("chkThumbnailCreate.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkThumbnailCreate, CType(resources.GetObject("chkThumbnailCreate.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkThumbnailCreate.Name = "chkThumbnailCreate"
        Me.HelpProvider.SetShowHelp(Me.chkThumbnailCreate, CType(resources.GetObject("chkThumbnailCreate.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkThumbnailCreate, resources.GetString("chkThumbnailCreate.ToolTip"))
        Me.chkThumbnailCreate.UseVisualStyleBackColor = True
        '
        'grpIndex
        '
        resources.ApplyResources(Me.grpIndex, "grpIndex")
        Me.grpIndex.Controls.Add(Me.tlpIndex)
        Me.grpIndex.Name = "grpIndex"
        Me.HelpProvider.SetShowHelp(Me.grpIndex, CType(resources.GetObject("grpIndex.ShowHelp"), Boolean))
        Me.grpIndex.TabStop = False
        '
        'tlpIndex
        '
        resources.ApplyResources(Me.tlpIndex, "tlpIndex")
        Me.tlpIndex.Controls.Add(Me.labIndexNr, 0, 1)
        Me.tlpIndex.Controls.Add(Me.labIndex, 0, 0)
        Me.tlpIndex.Controls.Add(Me.cmbIndex, 1, 0)
        Me.tlpIndex.Controls.Add(Me.tlpYear, 1, 1)
        Me.tlpIndex.Name = "tlpIndex"
        Me.HelpProvider.SetShowHelp(Me.tlpIndex, CType(resources.GetObject("tlpIndex.ShowHelp"), Boolean))
        '
        'labIndexNr
        '
        resources.ApplyResources(Me.labIndexNr, "labIndexNr")
        Me.labIndexNr.Name = "labIndexNr"
        Me.HelpProvider.SetShowHelp(Me.labIndexNr, CType(resources.GetObject("labIndexNr.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labIndexNr, resources.GetString("labIndexNr.ToolTip"))
        '
        'labIndex
        '
        resources.ApplyResources(Me.labIndex, "labIndex")
        Me.labIndex.Name = "labIndex"
        Me.HelpProvider.SetShowHelp(Me.labIndex, CType(resources.GetObject("labIndex.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labIndex, resources.GetString("labIndex.ToolTip"))
        '
        'cmbIndex
        '
        resources.ApplyResources(Me.cmbIndex, "cmbIndex")
        Me.cmbIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIndex.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbIndex, resources.GetString("cmbIndex.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbIndex, CType(resources.GetObject("cmbIndex.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbIndex.Items.AddRange(New Object() {resources.GetString("cmbIndex.Items"), resources.GetString("cmbIndex.Items1"), resources.GetString("cmbIndex.Items2")})
        Me.cmbIndex.Name = "cmbIndex"
        Me.HelpProvider.SetShowHelp(Me.cmbIndex, CType(resources.GetObject("cmbIndex.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbIndex, resources.GetString("cmbIndex.ToolTip"))
        '
        'tlpYear
        '
        resources.ApplyResources(Me.tlpYear, "tlpYear")
        Me.tlpYear.Controls.Add(Me.numIndex, 1, 0)
        Me.tlpYear.Controls.Add(Me.cmbYear, 0, 0)
        Me.tlpYear.Name = "tlpYear"
        Me.HelpProvider.SetShowHelp(Me.tlpYear, CType(resources.GetObject("tlpYear.ShowHelp"), Boolean))
        '
        'numIndex
        '
        resources.ApplyResources(Me.numIndex, "numIndex")
        Me.HelpProvider.SetHelpKeyword(Me.numIndex, resources.GetString("numIndex.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numIndex, CType(resources.GetObject("numIndex.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numIndex.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
        Me.numIndex.Name = "numIndex"
        Me.HelpProvider.SetShowHelp(Me.numIndex, CType(resources.GetObject("numIndex.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numIndex, resources.GetString("numIndex.ToolTip"))
        '
        'cmbYear
        '
        resources.ApplyResources(Me.cmbYear, "cmbYear")
        Me.cmbYear.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbYear, resources.GetString("cmbYear.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbYear, CType(resources.GetObject("cmbYear.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbYear.Name = "cmbYear"
        Me.HelpProvider.SetShowHelp(Me.cmbYear, CType(resources.GetObject("cmbYear.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbYear, resources.GetString("cmbYear.ToolTip"))
        '
        'grpEndQuestion
        '
        resources.ApplyResources(Me.grpEndQuestion, "grpEndQuestion")
        Me.grpEndQuestion.Controls.Add(Me.tlpQuestion)
        Me.grpEndQuestion.Name = "grpEndQuestion"
        Me.HelpProvider.SetShowHelp(Me.grpEndQuestion, CType(resources.GetObject("grpEndQuestion.ShowHelp"), Boolean))
        Me.grpEndQuestion.TabStop = False
        '
        'tlpQuestion
        '
        resources.ApplyResources(Me.tlpQuestion, "tlpQuestion")
        Me.tlpQuestion.Controls.Add(Me.labQuestion, 0, 0)
        Me.tlpQuestion.Controls.Add(Me.cmbQuestion, 1, 0)
        Me.tlpQuestion.Name = "tlpQuestion"
        Me.HelpProvider.SetShowHelp(Me.tlpQuestion, CType(resources.GetObject("tlpQuestion.ShowHelp"), Boolean))
        '
        'labQuestion
        '
        resources.ApplyResources(Me.labQuestion, "labQuestion")
        Me.labQuestion.Name = "labQuestion"
        Me.HelpProvider.SetShowHelp(Me.labQuestion, CType(resources.GetObject("labQuestion.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labQuestion, resources.GetString("labQuestion.ToolTip"))
        '
        'cmbQuestion
        '
        resources.ApplyResources(Me.cmbQuestion, "cmbQuestion")
        Me.cmbQuestion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbQuestion.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbQuestion, resources.GetString("cmbQuestion.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbQuestion, CType(resources.GetObject("cmbQuestion.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbQuestion.Items.AddRange(New Object() {resources.GetString("cmbQuestion.Items"), resources.GetString("cmbQuestion.Items1"), resources.GetString("cmbQuestion.Items2"), resources.GetString("cmbQuestion.Items3")})
        Me.cmbQuestion.Name = "cmbQuestion"
        Me.HelpProvider.SetShowHelp(Me.cmbQuestion, CType(resources.GetObject("cmbQuestion.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbQuestion, resources.GetString("cmbQuestion.ToolTip"))
        '
        'grpThumb
        '
        resources.ApplyResources(Me.grpThumb, "grpThumb")
        Me.grpThumb.Controls.Add(Me.tlpThumbnail)
        Me.HelpProvider.SetHelpKeyword(Me.grpThumb, resources.GetString("grpThumb.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpThumb, CType(resources.GetObject("grpThumb.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpThumb.Name = "grpThumb"
        Me.HelpProvider.SetShowHelp(Me.grpThumb, CType(resources.GetObject("grpThumb.ShowHelp"), Boolean))
        Me.grpThumb.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpThumb, resources.GetString("grpThumb.ToolTip"))
        '
        'tlpThumbnail
        '
        resources.ApplyResources(Me.tlpThumbnail, "tlpThumbnail")
        Me.tlpThumbnail.Controls.Add(Me.chkThumbShow, 0, 0)
        Me.tlpThumbnail.Name = "tlpThumbnail"
        Me.HelpProvider.SetShowHelp(Me.tlpThumbnail, CType(resources.GetObject("tlpThumbnail.ShowHelp"), Boolean))
        '
        'chkThumbShow
        '
        resources.ApplyResources(Me.chkThumbShow, "chkThumbShow")
        Me.chkThumbShow.Checked = True
        Me.chkThumbShow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tlpThumbnail.SetColumnSpan(Me.chkThumbShow, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkThumbShow, resources.GetString("chkThumbShow.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkThumbShow, CType(resources.GetObject("chkThumbShow.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkThumbShow.Name = "chkThumbShow"
        Me.HelpProvider.SetShowHelp(Me.chkThumbShow, CType(resources.GetObject("chkThumbShow.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkThumbShow, resources.GetString("chkThumbShow.ToolTip"))
        Me.chkThumbShow.UseVisualStyleBackColor = True
        '
        'HelpProvider
        '
        resources.ApplyResources(Me.HelpProvider, "HelpProvider")
        '
        'CopyCard
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.tlpMaster)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CopyCard"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.TopMost = True
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpMaster.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.TabPageStart.ResumeLayout(False)
        Me.tlpLw.ResumeLayout(False)
        Me.tlpLw.PerformLayout()
        Me.tlpOptions.ResumeLayout(False)
        Me.tlpOptions.PerformLayout()
        Me.TabPageWork.ResumeLayout(False)
        Me.tlpDownload.ResumeLayout(False)
        Me.tlpDownload.PerformLayout()
        CType(Me.picThumbnail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsStatus.ResumeLayout(False)
        Me.tsStatus.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.TabPageOptionen.ResumeLayout(False)
        Me.tlpOption.ResumeLayout(False)
        Me.tlpOption.PerformLayout()
        Me.grpFilter.ResumeLayout(False)
        Me.grpFilter.PerformLayout()
        Me.tlpFilter.ResumeLayout(False)
        Me.tlpFilter.PerformLayout()
        Me.grpSourcePathDefinition.ResumeLayout(False)
        Me.grpSourcePathDefinition.PerformLayout()
        Me.tlpSourcePath.ResumeLayout(False)
        Me.tlpSourcePath.PerformLayout()
        Me.grpSort.ResumeLayout(False)
        Me.grpSort.PerformLayout()
        Me.tlpSort.ResumeLayout(False)
        Me.tlpSort.PerformLayout()
        Me.grpPostProcessing.ResumeLayout(False)
        Me.grpPostProcessing.PerformLayout()
        Me.tlpPostProcessing.ResumeLayout(False)
        Me.tlpPostProcessing.PerformLayout()
        Me.grpIndex.ResumeLayout(False)
        Me.grpIndex.PerformLayout()
        Me.tlpIndex.ResumeLayout(False)
        Me.tlpIndex.PerformLayout()
        Me.tlpYear.ResumeLayout(False)
        CType(Me.numIndex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpEndQuestion.ResumeLayout(False)
        Me.grpEndQuestion.PerformLayout()
        Me.tlpQuestion.ResumeLayout(False)
        Me.tlpQuestion.PerformLayout()
        Me.grpThumb.ResumeLayout(False)
        Me.grpThumb.PerformLayout()
        Me.tlpThumbnail.ResumeLayout(False)
        Me.tlpThumbnail.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
