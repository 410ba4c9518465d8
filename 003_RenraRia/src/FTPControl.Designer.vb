Imports RenraRia
Imports System.ComponentModel

Partial Class FTPControl
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Localization.ILocalizationResource
    Implements RenraRia.DragAndDrop.DragAndDropInterface
    Implements RenraRia.Initialization.Initable

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FTPControl))
        Me.ToolStripContainer = New System.Windows.Forms.ToolStripContainer()
        Me.MasterSplit = New WPSplitContainer()
        Me.tlpFTP = New System.Windows.Forms.TableLayoutPanel()
        Me.SplitFTP = New WPSplitContainer()
        Me.tvFTP = New System.Windows.Forms.TreeView()
        Me.ImageListFolder = New System.Windows.Forms.ImageList(Me.components)
        Me.SplitDetail = New WPSplitContainer()
        Me.lvFTP = New System.Windows.Forms.ListView()
        Me.colFTPFile = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colFTPSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colFTPType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colFTPLastModified = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colFTPAttribute = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colUser = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colFTPGroup = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FileContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmFilesDownload = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssFiles1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmFilesRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFilesDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssFiles2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmFilePathCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFilePathCopyHTTP = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageListFilesLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListFilesSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.tblPreview = New System.Windows.Forms.TableLayoutPanel()
        Me.PreView = New WPImage()
        Me.lstPreviewInfos = New VelmeLix()
        Me.StatusStrip = New System.Windows.Forms.ToolStrip()
        Me.tssPath = New System.Windows.Forms.ToolStripSeparator()
        Me.staPath = New System.Windows.Forms.ToolStripLabel()
        Me.tssStatus = New System.Windows.Forms.ToolStripSeparator()
        Me.Status = New System.Windows.Forms.ToolStripLabel()
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.tssProgress = New System.Windows.Forms.ToolStripSeparator()
        Me.lvTransAction = New System.Windows.Forms.ListView()
        Me.colFileLocal = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDirection = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colServer = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colState = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSpeed = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TransferContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmTransferPause = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmTransferContinue = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmTransferStop = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssTransfer = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmTransferDeleteItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.tsbConnect = New System.Windows.Forms.ToolStripButton()
        Me.tscProfileList = New ToolStripWPComboBox()
        Me.tsbAddProfile = New System.Windows.Forms.ToolStripButton()
        Me.tsbDelProfile = New System.Windows.Forms.ToolStripButton()
        Me.tssSep = New System.Windows.Forms.ToolStripSeparator()
        Me.tstServer = New WPToolstripTextBox()
        Me.tsbSSL = New System.Windows.Forms.ToolStripButton()
        Me.tstUser = New WPToolstripTextBox()
        Me.tstPassword = New WPToolstripTextBox()
        Me.tsbAllActionContinue = New System.Windows.Forms.ToolStripButton()
        Me.tsbAllActionPause = New System.Windows.Forms.ToolStripButton()
        Me.tsbAllActionStop = New System.Windows.Forms.ToolStripButton()
        Me.tscAbortWorks = New ToolStripWPComboBox()
        Me.tsbAbortWorksNow = New System.Windows.Forms.ToolStripButton()
        Me.tsbAbortWorksDelete = New System.Windows.Forms.ToolStripButton()
        Me.DirectoryContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmFolderDownload = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssFolder1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmFolderNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFolderDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFolderRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssFolder2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmFolderPathCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExternContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmFTP = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFTPUpLoad = New System.Windows.Forms.ToolStripMenuItem()
        Me.InternMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FTPMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFTPConnectWith = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFTPDisconnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssFTPFolder = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmFTPFolderDownload = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFTPFolderNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFTPFolderRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFTPFolderDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssFTPFiles = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmFTPFilesDownload = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFTPFilesRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFTPFilesDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripContainer.ContentPanel.SuspendLayout
        Me.ToolStripContainer.TopToolStripPanel.SuspendLayout
        Me.ToolStripContainer.SuspendLayout
        CType(Me.MasterSplit,System.ComponentModel.ISupportInitialize).BeginInit
        Me.MasterSplit.Panel1.SuspendLayout
        Me.MasterSplit.Panel2.SuspendLayout
        Me.MasterSplit.SuspendLayout
        Me.tlpFTP.SuspendLayout
        CType(Me.SplitFTP,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SplitFTP.Panel1.SuspendLayout
        Me.SplitFTP.Panel2.SuspendLayout
        Me.SplitFTP.SuspendLayout
        CType(Me.SplitDetail,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SplitDetail.Panel1.SuspendLayout
        Me.SplitDetail.Panel2.SuspendLayout
        Me.SplitDetail.SuspendLayout
        Me.FileContextMenu.SuspendLayout
        Me.tblPreview.SuspendLayout
        Me.StatusStrip.SuspendLayout
        Me.TransferContextMenu.SuspendLayout
        Me.ToolStrip.SuspendLayout
        Me.DirectoryContextMenu.SuspendLayout
        Me.ExternContextMenu.SuspendLayout
        Me.InternMenu.SuspendLayout
        Me.SuspendLayout
        '
        'ToolStripContainer.ContentPanel
        '
        Me.ToolStripContainer.ContentPanel.Controls.Add(Me.MasterSplit)
        resources.ApplyResources(Me.ToolStripContainer.ContentPanel, "")
        resources.ApplyResources(Me.ToolStripContainer, "")
        Me.ToolStripContainer.Name = ""
        '
        'ToolStripContainer.TopToolStripPanel
        '
        Me.ToolStripContainer.TopToolStripPanel.Controls.Add(Me.ToolStrip)
        '
        'MasterSplit
        '
        Me.MasterSplit.CanCollapseByMouse = true
        Me.MasterSplit.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.MasterSplit, "")
        Me.MasterSplit.DoInit = false
        Me.MasterSplit.Name = ""
        '
        'MasterSplit.Panel1
        '
        Me.MasterSplit.Panel1.Controls.Add(Me.tlpFTP)
        '
        'MasterSplit.Panel2
        '
        Me.MasterSplit.Panel2.Controls.Add(Me.lvTransAction)
        '
        'tlpFTP
        '
        resources.ApplyResources(Me.tlpFTP, "")
        Me.tlpFTP.Controls.Add(Me.SplitFTP, 0, 0)
        Me.tlpFTP.Controls.Add(Me.StatusStrip, 0, 1)
        Me.tlpFTP.Name = ""
        '
        'SplitFTP
        '
        Me.SplitFTP.CanCollapseByMouse = true
        Me.SplitFTP.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.SplitFTP, "")
        Me.SplitFTP.DoInit = false
        Me.SplitFTP.Name = ""
        '
        'SplitFTP.Panel1
        '
        Me.SplitFTP.Panel1.Controls.Add(Me.tvFTP)
        '
        'SplitFTP.Panel2
        '
        Me.SplitFTP.Panel2.Controls.Add(Me.SplitDetail)
        '
        'tvFTP
        '
        resources.ApplyResources(Me.tvFTP, "")
        Me.tvFTP.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.tvFTP.FullRowSelect = true
        Me.tvFTP.HideSelection = false
        Me.tvFTP.HotTracking = true
        Me.tvFTP.ImageList = Me.ImageListFolder
        Me.tvFTP.ItemHeight = 18
        Me.tvFTP.LabelEdit = true
        Me.tvFTP.Name = ""
        Me.tvFTP.PathSeparator = "/"
        '
        'ImageListFolder
        '
        Me.ImageListFolder.ImageStream = CType(resources.GetObject(""),System.Windows.Forms.ImageListStreamer)
        Me.ImageListFolder.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListFolder.Images.SetKeyName(0, "")
        Me.ImageListFolder.Images.SetKeyName(1, "")
        '
        'SplitDetail
        '
        Me.SplitDetail.CanChangeOrientationByMouse = true
        Me.SplitDetail.CanCollapseByMouse = true
        Me.SplitDetail.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.SplitDetail, "")
        Me.SplitDetail.DoInit = false
        Me.SplitDetail.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitDetail.FixedPanelHeight = 162
        Me.SplitDetail.FixedPanelWidth = 162
        Me.SplitDetail.Name = ""
        '
        'SplitDetail.Panel1
        '
        Me.SplitDetail.Panel1.Controls.Add(Me.lvFTP)
        resources.ApplyResources(Me.SplitDetail.Panel1, "")
        '
        'SplitDetail.Panel2
        '
        Me.SplitDetail.Panel2.Controls.Add(Me.tblPreview)
        Me.SplitDetail.Panel2Collapsed = true
        '
        'lvFTP
        '
        Me.lvFTP.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFTPFile, Me.colFTPSize, Me.colFTPType, Me.colFTPLastModified, Me.colFTPAttribute, Me.colUser, Me.colFTPGroup})
        Me.lvFTP.ContextMenuStrip = Me.FileContextMenu
        resources.ApplyResources(Me.lvFTP, "")
        Me.lvFTP.FullRowSelect = true
        Me.lvFTP.HideSelection = false
        Me.lvFTP.LabelEdit = true
        Me.lvFTP.LargeImageList = Me.ImageListFilesLarge
        Me.lvFTP.Name = ""
        Me.lvFTP.SmallImageList = Me.ImageListFilesSmall
        Me.lvFTP.UseCompatibleStateImageBehavior = false
        Me.lvFTP.View = System.Windows.Forms.View.Details
        '
        'colFTPFile
        '
        resources.ApplyResources(Me.colFTPFile, "")
        '
        'colFTPSize
        '
        resources.ApplyResources(Me.colFTPSize, "")
        '
        'colFTPType
        '
        resources.ApplyResources(Me.colFTPType, "")
        '
        'colFTPLastModified
        '
        resources.ApplyResources(Me.colFTPLastModified, "")
        '
        'colFTPAttribute
        '
        resources.ApplyResources(Me.colFTPAttribute, "")
        '
        'colUser
        '
        resources.ApplyResources(Me.colUser, "")
        '
        'colFTPGroup
        '
        resources.ApplyResources(Me.colFTPGroup, "")
        '
        'FileContextMenu
        '
        Me.FileContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFilesDownload, Me.tssFiles1, Me.tsmFilesRename, Me.tsmFilesDelete, Me.tssFiles2, Me.tsmFilePathCopy, Me.tsmFilePathCopyHTTP})
        Me.FileContextMenu.Name = ""
        resources.ApplyResources(Me.FileContextMenu, "")
        '
        'tsmFilesDownload
        '
        resources.ApplyResources(Me.tsmFilesDownload, "")
        Me.tsmFilesDownload.Name = ""
        '
        'tssFiles1
        '
        Me.tssFiles1.Name = ""
        resources.ApplyResources(Me.tssFiles1, "")
        '
        'tsmFilesRename
        '
        resources.ApplyResources(Me.tsmFilesRename, "")
        Me.tsmFilesRename.Name = ""
        '
        'tsmFilesDelete
        '
        resources.ApplyResources(Me.tsmFilesDelete, "")
        Me.tsmFilesDelete.Name = ""
        '
        'tssFiles2
        '
        Me.tssFiles2.Name = ""
        resources.ApplyResources(Me.tssFiles2, "")
        '
        'tsmFilePathCopy
        '
        Me.tsmFilePathCopy.Name = ""
        resources.ApplyResources(Me.tsmFilePathCopy, "")
        '
        'tsmFilePathCopyHTTP
        '
        Me.tsmFilePathCopyHTTP.Name = ""
        resources.ApplyResources(Me.tsmFilePathCopyHTTP, "")
        '
        'ImageListFilesLarge
        '
        Me.ImageListFilesLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ImageListFilesLarge, "")
        Me.ImageListFilesLarge.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageListFilesSmall
        '
        Me.ImageListFilesSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ImageListFilesSmall, "")
        Me.ImageListFilesSmall.TransparentColor = System.Drawing.Color.Transparent
        '
        'tblPreview
        '
        resources.ApplyResources(Me.tblPreview, "")
        Me.tblPreview.Controls.Add(Me.PreView, 0, 0)
        Me.tblPreview.Controls.Add(Me.lstPreviewInfos, 0, 1)
        Me.tblPreview.Name = ""
        '
        'PreView
        '
        Me.PreView.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.PreView.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.PreView.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.PreView.Inverse = false
        resources.ApplyResources(Me.PreView, "")
        Me.PreView.Name = ""
        Me.PreView.ShowFigures = true
        Me.PreView.WorkFigures = true
        Me.PreView.WorkFont = ""
        Me.PreView.WorkFontSize = 80!
        Me.PreView.WorkPenWidth = 10!
        Me.PreView.ZoomFactor = -1.0R
        '
        'lstPreviewInfos
        '
        resources.ApplyResources(Me.lstPreviewInfos, "")
        Me.lstPreviewInfos.ChangeEditedItemToPreferred = false
        Me.lstPreviewInfos.Dirty = false
        Me.lstPreviewInfos.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstPreviewInfos.FormattingEnabled = true
        Me.lstPreviewInfos.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstPreviewInfos.Name = ""
        Me.lstPreviewInfos.OwnerDrawFocus = false
        Me.lstPreviewInfos.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'StatusStrip
        '
        resources.ApplyResources(Me.StatusStrip, "")
        Me.StatusStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.StatusStrip.ImageScalingSize = New System.Drawing.Size(12, 12)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tssPath, Me.staPath, Me.tssStatus, Me.Status, Me.ProgressBar, Me.tssProgress})
        Me.StatusStrip.Name = ""
        '
        'tssPath
        '
        Me.tssPath.Name = ""
        resources.ApplyResources(Me.tssPath, "")
        '
        'staPath
        '
        Me.staPath.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.staPath.Name = ""
        Me.staPath.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        resources.ApplyResources(Me.staPath, "")
        '
        'tssStatus
        '
        Me.tssStatus.Name = ""
        resources.ApplyResources(Me.tssStatus, "")
        '
        'Status
        '
        Me.Status.Name = ""
        Me.Status.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        resources.ApplyResources(Me.Status, "")
        '
        'ProgressBar
        '
        Me.ProgressBar.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.ProgressBar, "")
        Me.ProgressBar.Name = ""
        Me.ProgressBar.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ProgressBar.Step = 1
        '
        'tssProgress
        '
        Me.tssProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tssProgress.Name = ""
        resources.ApplyResources(Me.tssProgress, "")
        '
        'lvTransAction
        '
        Me.lvTransAction.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFileLocal, Me.colDirection, Me.colServer, Me.colSize, Me.colState, Me.colSpeed})
        Me.lvTransAction.ContextMenuStrip = Me.TransferContextMenu
        resources.ApplyResources(Me.lvTransAction, "")
        Me.lvTransAction.Name = ""
        Me.lvTransAction.OwnerDraw = true
        Me.lvTransAction.UseCompatibleStateImageBehavior = false
        Me.lvTransAction.View = System.Windows.Forms.View.Details
        '
        'colFileLocal
        '
        resources.ApplyResources(Me.colFileLocal, "")
        '
        'colDirection
        '
        resources.ApplyResources(Me.colDirection, "")
        '
        'colServer
        '
        resources.ApplyResources(Me.colServer, "")
        '
        'colSize
        '
        resources.ApplyResources(Me.colSize, "")
        '
        'colState
        '
        resources.ApplyResources(Me.colState, "")
        '
        'colSpeed
        '
        resources.ApplyResources(Me.colSpeed, "")
        '
        'TransferContextMenu
        '
        Me.TransferContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmTransferPause, Me.tsmTransferContinue, Me.tsmTransferStop, Me.tssTransfer, Me.tsmTransferDeleteItem})
        Me.TransferContextMenu.Name = ""
        resources.ApplyResources(Me.TransferContextMenu, "")
        '
        'tsmTransferPause
        '
        resources.ApplyResources(Me.tsmTransferPause, "")
        Me.tsmTransferPause.Name = ""
        '
        'tsmTransferContinue
        '
        resources.ApplyResources(Me.tsmTransferContinue, "")
        Me.tsmTransferContinue.Name = ""
        '
        'tsmTransferStop
        '
        resources.ApplyResources(Me.tsmTransferStop, "")
        Me.tsmTransferStop.Name = ""
        '
        'tssTransfer
        '
        Me.tssTransfer.Name = ""
        resources.ApplyResources(Me.tssTransfer, "")
        '
        'tsmTransferDeleteItem
        '
        resources.ApplyResources(Me.tsmTransferDeleteItem, "")
        Me.tsmTransferDeleteItem.Name = ""
        '
        'ToolStrip
        '
        resources.ApplyResources(Me.ToolStrip, "")
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbConnect, Me.tscProfileList, Me.tsbAddProfile, Me.tsbDelProfile, Me.tssSep, Me.tstServer, Me.tsbSSL, Me.tstUser, Me.tstPassword, Me.tsbAllActionContinue, Me.tsbAllActionPause, Me.tsbAllActionStop, Me.tscAbortWorks, Me.tsbAbortWorksNow, Me.tsbAbortWorksDelete})
        Me.ToolStrip.Name = ""
        Me.ToolStrip.Tag = ""
        '
        'tsbConnect
        '
        resources.ApplyResources(Me.tsbConnect, "")
        Me.tsbConnect.Image = Global.My.Resources.Pics.FTP24Connect
        Me.tsbConnect.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbConnect.Name = ""
        '
        'tscProfileList
        '
        Me.tscProfileList.BackColor = System.Drawing.Color.White
        Me.tscProfileList.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.Standard
        Me.tscProfileList.DefaultHeight = 28
        Me.tscProfileList.DrawSelectedSeparateLines = true
        Me.tscProfileList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        resources.ApplyResources(Me.tscProfileList, "")
        Me.tscProfileList.ForeColor = System.Drawing.Color.Black
        Me.tscProfileList.HotColor = System.Drawing.Color.LightSkyBlue
        Me.tscProfileList.ImageSize = New System.Drawing.Size(0, 0)
        Me.tscProfileList.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tscProfileList.Name = ""
        Me.tscProfileList.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152,Byte),Integer), CType(CType(209,Byte),Integer), CType(CType(239,Byte),Integer))
        Me.tscProfileList.StringItems = New String(-1) {}
        Me.tscProfileList.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tsbAddProfile
        '
        Me.tsbAddProfile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbAddProfile, "")
        Me.tsbAddProfile.Image = Global.My.Resources.Pics.rechtsgruen
        Me.tsbAddProfile.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbAddProfile.Name = ""
        '
        'tsbDelProfile
        '
        Me.tsbDelProfile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbDelProfile, "")
        Me.tsbDelProfile.Image = Global.My.Resources.Pics.Delete
        Me.tsbDelProfile.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbDelProfile.Name = ""
        '
        'tssSep
        '
        Me.tssSep.Margin = New System.Windows.Forms.Padding(0, 0, 1, 0)
        Me.tssSep.Name = ""
        resources.ApplyResources(Me.tssSep, "")
        '
        'tstServer
        '
        Me.tstServer.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.tstServer, "")
        Me.tstServer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tstServer.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tstServer.Name = ""
        '
        'tsbSSL
        '
        Me.tsbSSL.CheckOnClick = true
        Me.tsbSSL.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbSSL, "")
        Me.tsbSSL.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbSSL.Name = ""
        '
        'tstUser
        '
        Me.tstUser.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.tstUser, "")
        Me.tstUser.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tstUser.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tstUser.Name = ""
        '
        'tstPassword
        '
        Me.tstPassword.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.tstPassword, "")
        Me.tstPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tstPassword.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tstPassword.Name = ""
        '
        'tsbAllActionContinue
        '
        Me.tsbAllActionContinue.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbAllActionContinue, "")
        Me.tsbAllActionContinue.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbAllActionContinue.Name = ""
        '
        'tsbAllActionPause
        '
        Me.tsbAllActionPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbAllActionPause, "")
        Me.tsbAllActionPause.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbAllActionPause.Name = ""
        '
        'tsbAllActionStop
        '
        Me.tsbAllActionStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbAllActionStop, "")
        Me.tsbAllActionStop.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbAllActionStop.Name = ""
        '
        'tscAbortWorks
        '
        Me.tscAbortWorks.BackColor = System.Drawing.Color.White
        Me.tscAbortWorks.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.Standard
        Me.tscAbortWorks.DefaultHeight = 28
        Me.tscAbortWorks.DrawSelectedSeparateLines = true
        resources.ApplyResources(Me.tscAbortWorks, "")
        Me.tscAbortWorks.ForeColor = System.Drawing.Color.Black
        Me.tscAbortWorks.HotColor = System.Drawing.Color.LightSkyBlue
        Me.tscAbortWorks.ImageSize = New System.Drawing.Size(0, 0)
        Me.tscAbortWorks.IntegralHeight = false
        Me.tscAbortWorks.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tscAbortWorks.Name = ""
        Me.tscAbortWorks.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152,Byte),Integer), CType(CType(209,Byte),Integer), CType(CType(239,Byte),Integer))
        Me.tscAbortWorks.StringItems = New String(-1) {}
        Me.tscAbortWorks.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tsbAbortWorksNow
        '
        Me.tsbAbortWorksNow.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbAbortWorksNow, "")
        Me.tsbAbortWorksNow.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbAbortWorksNow.Name = ""
        '
        'tsbAbortWorksDelete
        '
        Me.tsbAbortWorksDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbAbortWorksDelete, "")
        Me.tsbAbortWorksDelete.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbAbortWorksDelete.Name = ""
        '
        'DirectoryContextMenu
        '
        Me.DirectoryContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFolderDownload, Me.tssFolder1, Me.tsmFolderNew, Me.tsmFolderDelete, Me.tsmFolderRename, Me.tssFolder2, Me.tsmFolderPathCopy})
        Me.DirectoryContextMenu.Name = ""
        resources.ApplyResources(Me.DirectoryContextMenu, "")
        '
        'tsmFolderDownload
        '
        resources.ApplyResources(Me.tsmFolderDownload, "")
        Me.tsmFolderDownload.Name = ""
        '
        'tssFolder1
        '
        Me.tssFolder1.Name = ""
        resources.ApplyResources(Me.tssFolder1, "")
        '
        'tsmFolderNew
        '
        resources.ApplyResources(Me.tsmFolderNew, "")
        Me.tsmFolderNew.Name = ""
        '
        'tsmFolderDelete
        '
        resources.ApplyResources(Me.tsmFolderDelete, "")
        Me.tsmFolderDelete.Name = ""
        '
        'tsmFolderRename
        '
        resources.ApplyResources(Me.tsmFolderRename, "")
        Me.tsmFolderRename.Name = ""
        '
        'tssFolder2
        '
        Me.tssFolder2.Name = ""
        resources.ApplyResources(Me.tssFolder2, "")
        '
        'tsmFolderPathCopy
        '
        Me.tsmFolderPathCopy.Name = ""
        resources.ApplyResources(Me.tsmFolderPathCopy, "")
        '
        'ExternContextMenu
        '
        Me.ExternContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFTP})
        Me.ExternContextMenu.Name = ""
        resources.ApplyResources(Me.ExternContextMenu, "")
        '
        'tsmFTP
        '
        Me.tsmFTP.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFTPUpLoad})
        resources.ApplyResources(Me.tsmFTP, "")
        Me.tsmFTP.Name = ""
        '
        'tsmFTPUpLoad
        '
        resources.ApplyResources(Me.tsmFTPUpLoad, "")
        Me.tsmFTPUpLoad.Name = ""
        '
        'InternMenu
        '
        Me.InternMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FTPMenuItem})
        Me.InternMenu.Name = ""
        resources.ApplyResources(Me.InternMenu, "")
        '
        'FTPMenuItem
        '
        Me.FTPMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.FTPMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFTPConnectWith, Me.tsmFTPDisconnect, Me.tssFTPFolder, Me.tsmFTPFolderDownload, Me.tsmFTPFolderNew, Me.tsmFTPFolderRename, Me.tsmFTPFolderDelete, Me.tssFTPFiles, Me.tsmFTPFilesDownload, Me.tsmFTPFilesRename, Me.tsmFTPFilesDelete})
        resources.ApplyResources(Me.FTPMenuItem, "")
        Me.FTPMenuItem.Name = ""
        '
        'tsmFTPConnectWith
        '
        resources.ApplyResources(Me.tsmFTPConnectWith, "")
        Me.tsmFTPConnectWith.Name = ""
        '
        'tsmFTPDisconnect
        '
        resources.ApplyResources(Me.tsmFTPDisconnect, "")
        Me.tsmFTPDisconnect.Name = ""
        '
        'tssFTPFolder
        '
        Me.tssFTPFolder.Name = ""
        resources.ApplyResources(Me.tssFTPFolder, "")
        '
        'tsmFTPFolderDownload
        '
        resources.ApplyResources(Me.tsmFTPFolderDownload, "")
        Me.tsmFTPFolderDownload.Name = ""
        '
        'tsmFTPFolderNew
        '
        resources.ApplyResources(Me.tsmFTPFolderNew, "")
        Me.tsmFTPFolderNew.Name = ""
        '
        'tsmFTPFolderRename
        '
        resources.ApplyResources(Me.tsmFTPFolderRename, "")
        Me.tsmFTPFolderRename.Name = ""
        '
        'tsmFTPFolderDelete
        '
        resources.ApplyResources(Me.tsmFTPFolderDelete, "")
        Me.tsmFTPFolderDelete.Name = ""
        '
        'tssFTPFiles
        '
        Me.tssFTPFiles.Name = ""
        resources.ApplyResources(Me.tssFTPFiles, "")
        '
        'tsmFTPFilesDownload
        '
        resources.ApplyResources(Me.tsmFTPFilesDownload, "")
        Me.tsmFTPFilesDownload.Name = ""
        '
        'tsmFTPFilesRename
        '
        resources.ApplyResources(Me.tsmFTPFilesRename, "")
        Me.tsmFTPFilesRename.Name = ""
        '
        'tsmFTPFilesDelete
        '
        resources.ApplyResources(Me.tsmFTPFilesDelete, "")
        Me.tsmFTPFilesDelete.Name = ""
        '
        'FTPControl
        '
        resources.ApplyResources(Me, "")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ToolStripContainer)
        Me.Name = ""
        Me.ToolStripContainer.ContentPanel.ResumeLayout(false)
        Me.ToolStripContainer.TopToolStripPanel.ResumeLayout(false)
        Me.ToolStripContainer.TopToolStripPanel.PerformLayout
        Me.ToolStripContainer.ResumeLayout(false)
        Me.ToolStripContainer.PerformLayout
        Me.MasterSplit.Panel1.ResumeLayout(false)
        Me.MasterSplit.Panel2.ResumeLayout(false)
        CType(Me.MasterSplit,System.ComponentModel.ISupportInitialize).EndInit
        Me.MasterSplit.ResumeLayout(false)
        Me.tlpFTP.ResumeLayout(false)
        Me.tlpFTP.PerformLayout
        Me.SplitFTP.Panel1.ResumeLayout(false)
        Me.SplitFTP.Panel2.ResumeLayout(false)
        CType(Me.SplitFTP,System.ComponentModel.ISupportInitialize).EndInit
        Me.SplitFTP.ResumeLayout(false)
        Me.SplitDetail.Panel1.ResumeLayout(false)
        Me.SplitDetail.Panel2.ResumeLayout(false)
        CType(Me.SplitDetail,System.ComponentModel.ISupportInitialize).EndInit
        Me.SplitDetail.ResumeLayout(false)
        Me.FileContextMenu.ResumeLayout(false)
        Me.tblPreview.ResumeLayout(false)
        Me.StatusStrip.ResumeLayout(false)
        Me.StatusStrip.PerformLayout
        Me.TransferContextMenu.ResumeLayout(false)
        Me.ToolStrip.ResumeLayout(false)
        Me.ToolStrip.PerformLayout
        Me.DirectoryContextMenu.ResumeLayout(false)
        Me.ExternContextMenu.ResumeLayout(false)
        Me.InternMenu.ResumeLayout(false)
        Me.ResumeLayout(false)

    End Sub
End Class
