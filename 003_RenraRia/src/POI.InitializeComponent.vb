Imports RenraRia.Localization

Partial Public Class POI
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Designer"

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(POI))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.btnSectionAdd = New System.Windows.Forms.Button()
        Me.btnPOIAdd = New System.Windows.Forms.Button()
        Me.labPOIList = New System.Windows.Forms.Label()
        Me.grdPOIList = New WPSectionGrid()
        Me.colPOI = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GeoLatitudeColumn = New RenraRia.Grid.GeoLatitudeColumn()
        Me.GeoLongitudeColumn = New RenraRia.Grid.GeoLongitudeColumn()
        Me.colAltitude = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRadius = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPriority = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grdContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmPriority = New System.Windows.Forms.ToolStripMenuItem()
        Me.KeineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.labPOI = New System.Windows.Forms.Label()
        Me.txtPOI = New System.Windows.Forms.TextBox()
        Me.labLatitude = New System.Windows.Forms.Label()
        Me.labLongitude = New System.Windows.Forms.Label()
        Me.geoLatitude = New GeoField()
        Me.geoLongitude = New GeoField()
        Me.labHeight = New System.Windows.Forms.Label()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.labRadius = New System.Windows.Forms.Label()
        Me.numRadius = New System.Windows.Forms.NumericUpDown()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnApply = New ColorButton()
        Me.btnOK = New ColorButton()
        Me.btnCancel = New ColorButton()
        Me.chkAddWithDistance = New System.Windows.Forms.CheckBox()
        Me.btnPOIDn = New System.Windows.Forms.Button()
        Me.btnPOIUp = New System.Windows.Forms.Button()
        Me.btnPoiDelete = New System.Windows.Forms.Button()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsbProgressAbort = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tlpActionButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnSearchSet = New ColorButton()
        Me.btnImport = New ColorButton()
        Me.btnIPTCCity = New ColorButton()
        Me.btnIPTCKeyWords = New ColorButton()
        Me.btnFindGPS = New ColorButton()
        Me.btnSetGPS = New ColorButton()
        Me.btnExport = New ColorButton()
        Me.btnReadGPS = New ColorButton()
        Me.btnSerialSet = New ColorButton()
        Me.labPriority = New System.Windows.Forms.Label()
        Me.cmbPriority = New System.Windows.Forms.ComboBox()
        Me.btnPOIEdit = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.tlpMaster.SuspendLayout()
        CType(Me.grdPOIList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grdContextMenu.SuspendLayout()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRadius, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpButtons.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.tlpActionButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.btnSectionAdd, 6, 5)
        Me.tlpMaster.Controls.Add(Me.btnPOIAdd, 6, 0)
        Me.tlpMaster.Controls.Add(Me.labPOIList, 0, 4)
        Me.tlpMaster.Controls.Add(Me.grdPOIList, 0, 5)
        Me.tlpMaster.Controls.Add(Me.labPOI, 0, 0)
        Me.tlpMaster.Controls.Add(Me.txtPOI, 1, 0)
        Me.tlpMaster.Controls.Add(Me.labLatitude, 0, 1)
        Me.tlpMaster.Controls.Add(Me.labLongitude, 0, 2)
        Me.tlpMaster.Controls.Add(Me.geoLatitude, 1, 1)
        Me.tlpMaster.Controls.Add(Me.geoLongitude, 1, 2)
        Me.tlpMaster.Controls.Add(Me.labHeight, 0, 3)
        Me.tlpMaster.Controls.Add(Me.numHeight, 1, 3)
        Me.tlpMaster.Controls.Add(Me.labRadius, 2, 3)
        Me.tlpMaster.Controls.Add(Me.numRadius, 3, 3)
        Me.tlpMaster.Controls.Add(Me.tlpButtons, 0, 11)
        Me.tlpMaster.Controls.Add(Me.btnPOIDn, 6, 8)
        Me.tlpMaster.Controls.Add(Me.btnPOIUp, 6, 7)
        Me.tlpMaster.Controls.Add(Me.btnPoiDelete, 6, 6)
        Me.tlpMaster.Controls.Add(Me.StatusStrip, 0, 12)
        Me.tlpMaster.Controls.Add(Me.tlpActionButtons, 7, 0)
        Me.tlpMaster.Controls.Add(Me.labPriority, 4, 3)
        Me.tlpMaster.Controls.Add(Me.cmbPriority, 5, 3)
        Me.tlpMaster.Controls.Add(Me.btnPOIEdit, 6, 1)
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        '
        'btnSectionAdd
        '
        resources.ApplyResources(Me.btnSectionAdd, "btnSectionAdd")
        Me.btnSectionAdd.ForeColor = System.Drawing.Color.ForestGreen
        Me.HelpProvider.SetHelpKeyword(Me.btnSectionAdd, resources.GetString("btnSectionAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnSectionAdd, CType(resources.GetObject("btnSectionAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnSectionAdd.Image = Global.My.Resources.Resources.AddYellow
        Me.btnSectionAdd.Name = "btnSectionAdd"
        Me.HelpProvider.SetShowHelp(Me.btnSectionAdd, CType(resources.GetObject("btnSectionAdd.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnSectionAdd, resources.GetString("btnSectionAdd.ToolTip"))
        Me.btnSectionAdd.UseVisualStyleBackColor = True
        '
        'btnPOIAdd
        '
        resources.ApplyResources(Me.btnPOIAdd, "btnPOIAdd")
        Me.btnPOIAdd.ForeColor = System.Drawing.Color.ForestGreen
        Me.HelpProvider.SetHelpKeyword(Me.btnPOIAdd, resources.GetString("btnPOIAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnPOIAdd, CType(resources.GetObject("btnPOIAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnPOIAdd.Image = Global.My.Resources.Resources.Add
        Me.btnPOIAdd.Name = "btnPOIAdd"
        Me.HelpProvider.SetShowHelp(Me.btnPOIAdd, CType(resources.GetObject("btnPOIAdd.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnPOIAdd, resources.GetString("btnPOIAdd.ToolTip"))
        Me.btnPOIAdd.UseVisualStyleBackColor = True
        '
        'labPOIList
        '
        resources.ApplyResources(Me.labPOIList, "labPOIList")
        Me.labPOIList.Name = "labPOIList"
        Me.HelpProvider.SetShowHelp(Me.labPOIList, CType(resources.GetObject("labPOIList.ShowHelp"), Boolean))
        '
        'grdPOIList
        '
        Me.grdPOIList.AllowUserToAddRows = False
        Me.grdPOIList.AllowUserToDeleteRows = False
        Me.grdPOIList.AllowUserToResizeRows = False
        resources.ApplyResources(Me.grdPOIList, "grdPOIList")
        Me.grdPOIList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdPOIList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPOI, Me.GeoLatitudeColumn, Me.GeoLongitudeColumn, Me.colAltitude, Me.colRadius, Me.colPriority})
        Me.tlpMaster.SetColumnSpan(Me.grdPOIList, 6)
        Me.grdPOIList.DoInit = False
        Me.grdPOIList.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnF2
        Me.HelpProvider.SetHelpKeyword(Me.grdPOIList, resources.GetString("grdPOIList.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grdPOIList, CType(resources.GetObject("grdPOIList.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grdPOIList.Name = "grdPOIList"
        Me.tlpMaster.SetRowSpan(Me.grdPOIList, 5)
        Me.HelpProvider.SetShowHelp(Me.grdPOIList, CType(resources.GetObject("grdPOIList.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.grdPOIList, resources.GetString("grdPOIList.ToolTip"))
        Me.grdPOIList.UseMouseEvents4Programming = True
        '
        'colPOI
        '
        Me.colPOI.DividerWidth = 1
        resources.ApplyResources(Me.colPOI, "colPOI")
        Me.colPOI.Name = "colPOI"
        Me.colPOI.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GeoLatitudeColumn
        '
        Me.GeoLatitudeColumn.DividerWidth = 1
        Me.GeoLatitudeColumn.Format = RenraRia.Types.GeoCoordinate.ViewFormat.German
        resources.ApplyResources(Me.GeoLatitudeColumn, "GeoLatitudeColumn")
        Me.GeoLatitudeColumn.Name = "GeoLatitudeColumn"
        '
        'GeoLongitudeColumn
        '
        Me.GeoLongitudeColumn.DividerWidth = 1
        Me.GeoLongitudeColumn.Format = RenraRia.Types.GeoCoordinate.ViewFormat.German
        resources.ApplyResources(Me.GeoLongitudeColumn, "GeoLongitudeColumn")
        Me.GeoLongitudeColumn.Name = "GeoLongitudeColumn"
        '
        'colAltitude
        '
        Me.colAltitude.DividerWidth = 1
        resources.ApplyResources(Me.colAltitude, "colAltitude")
        Me.colAltitude.Name = "colAltitude"
        Me.colAltitude.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colAltitude.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colRadius
        '
        resources.ApplyResources(Me.colRadius, "colRadius")
        Me.colRadius.Name = "colRadius"
        Me.colRadius.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colPriority
        '
        Me.colPriority.ContextMenuStrip = Me.grdContextMenu
        resources.ApplyResources(Me.colPriority, "colPriority")
        Me.colPriority.MaxInputLength = 4
        Me.colPriority.Name = "colPriority"
        Me.colPriority.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'grdContextMenu
        '
        Me.grdContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmPriority})
        Me.grdContextMenu.Name = "grdContextMenu"
        Me.HelpProvider.SetShowHelp(Me.grdContextMenu, CType(resources.GetObject("grdContextMenu.ShowHelp"), Boolean))
        resources.ApplyResources(Me.grdContextMenu, "grdContextMenu")
        '
        'tsmPriority
        '
        Me.tsmPriority.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KeineToolStripMenuItem, Me.Sep1})
        Me.tsmPriority.Name = "FileIDNum"
        resources.ApplyResources(Me.tsmPriority, "tsmPriority")
        '
        'KeineToolStripMenuItem
        '
        Me.KeineToolStripMenuItem.Name = "KeineToolStripMenuItem"
        resources.ApplyResources(Me.KeineToolStripMenuItem, "KeineToolStripMenuItem")
        '
        'Sep1
        '
        Me.Sep1.Name = "Sep1"
        resources.ApplyResources(Me.Sep1, "Sep1")
        '
        'labPOI
        '
        resources.ApplyResources(Me.labPOI, "labPOI")
        Me.HelpProvider.SetHelpKeyword(Me.labPOI, resources.GetString("labPOI.HelpKeyword"))
        Me.labPOI.Name = "labPOI"
        Me.HelpProvider.SetShowHelp(Me.labPOI, CType(resources.GetObject("labPOI.ShowHelp"), Boolean))
        '
        'txtPOI
        '
        resources.ApplyResources(Me.txtPOI, "txtPOI")
        Me.tlpMaster.SetColumnSpan(Me.txtPOI, 5)
        Me.HelpProvider.SetHelpKeyword(Me.txtPOI, resources.GetString("txtPOI.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtPOI, CType(resources.GetObject("txtPOI.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtPOI.Name = "txtPOI"
        Me.HelpProvider.SetShowHelp(Me.txtPOI, CType(resources.GetObject("txtPOI.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtPOI, resources.GetString("txtPOI.ToolTip"))
        '
        'labLatitude
        '
        resources.ApplyResources(Me.labLatitude, "labLatitude")
        Me.labLatitude.Name = "labLatitude"
        Me.HelpProvider.SetShowHelp(Me.labLatitude, CType(resources.GetObject("labLatitude.ShowHelp"), Boolean))
        '
        'labLongitude
        '
        resources.ApplyResources(Me.labLongitude, "labLongitude")
        Me.labLongitude.Name = "labLongitude"
        Me.HelpProvider.SetShowHelp(Me.labLongitude, CType(resources.GetObject("labLongitude.ShowHelp"), Boolean))
        '
        'geoLatitude
        '
        resources.ApplyResources(Me.geoLatitude, "geoLatitude")
        Me.geoLatitude.BackColor = System.Drawing.Color.White
        Me.geoLatitude.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpMaster.SetColumnSpan(Me.geoLatitude, 5)
        Me.geoLatitude.Dirty = False
        Me.geoLatitude.ExifInfo = Nothing
        Me.geoLatitude.GPSTag = RenraRia.Picture.GPSTag.Latitude
        Me.HelpProvider.SetHelpKeyword(Me.geoLatitude, resources.GetString("geoLatitude.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.geoLatitude, CType(resources.GetObject("geoLatitude.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.geoLatitude.Name = "geoLatitude"
        Me.geoLatitude.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.geoLatitude, CType(resources.GetObject("geoLatitude.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.geoLatitude, resources.GetString("geoLatitude.ToolTip"))
        Me.geoLatitude.Value = Nothing
        '
        'geoLongitude
        '
        resources.ApplyResources(Me.geoLongitude, "geoLongitude")
        Me.geoLongitude.BackColor = System.Drawing.Color.White
        Me.geoLongitude.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpMaster.SetColumnSpan(Me.geoLongitude, 5)
        Me.geoLongitude.Dirty = False
        Me.geoLongitude.ExifInfo = Nothing
        Me.geoLongitude.GPSTag = RenraRia.Picture.GPSTag.Longitude
        Me.HelpProvider.SetHelpKeyword(Me.geoLongitude, resources.GetString("geoLongitude.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.geoLongitude, CType(resources.GetObject("geoLongitude.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.geoLongitude.Name = "geoLongitude"
        Me.geoLongitude.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.geoLongitude, CType(resources.GetObject("geoLongitude.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.geoLongitude, resources.GetString("geoLongitude.ToolTip"))
        Me.geoLongitude.Value = Nothing
        '
        'labHeight
        '
        resources.ApplyResources(Me.labHeight, "labHeight")
        Me.labHeight.Name = "labHeight"
        Me.HelpProvider.SetShowHelp(Me.labHeight, CType(resources.GetObject("labHeight.ShowHelp"), Boolean))
        '
        'numHeight
        '
        resources.ApplyResources(Me.numHeight, "numHeight")
        Me.numHeight.DecimalPlaces = 6
        Me.HelpProvider.SetHelpKeyword(Me.numHeight, resources.GetString("numHeight.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numHeight, CType(resources.GetObject("numHeight.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numHeight.Maximum = New Decimal(New Integer() {9000, 0, 0, 0})
        Me.numHeight.Minimum = New Decimal(New Integer() {12000, 0, 0, -2147483648})
        Me.numHeight.Name = "numHeight"
        Me.HelpProvider.SetShowHelp(Me.numHeight, CType(resources.GetObject("numHeight.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numHeight, resources.GetString("numHeight.ToolTip"))
        '
        'labRadius
        '
        resources.ApplyResources(Me.labRadius, "labRadius")
        Me.labRadius.Name = "labRadius"
        Me.HelpProvider.SetShowHelp(Me.labRadius, CType(resources.GetObject("labRadius.ShowHelp"), Boolean))
        '
        'numRadius
        '
        resources.ApplyResources(Me.numRadius, "numRadius")
        Me.numRadius.DecimalPlaces = 3
        Me.HelpProvider.SetHelpKeyword(Me.numRadius, resources.GetString("numRadius.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numRadius, CType(resources.GetObject("numRadius.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numRadius.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numRadius.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.numRadius.Name = "numRadius"
        Me.HelpProvider.SetShowHelp(Me.numRadius, CType(resources.GetObject("numRadius.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numRadius, resources.GetString("numRadius.ToolTip"))
        '
        'tlpButtons
        '
        resources.ApplyResources(Me.tlpButtons, "tlpButtons")
        Me.tlpMaster.SetColumnSpan(Me.tlpButtons, 8)
        Me.tlpButtons.Controls.Add(Me.btnApply, 3, 0)
        Me.tlpButtons.Controls.Add(Me.btnOK, 1, 0)
        Me.tlpButtons.Controls.Add(Me.btnCancel, 2, 0)
        Me.tlpButtons.Controls.Add(Me.chkAddWithDistance, 0, 0)
        Me.tlpButtons.Name = "tlpButtons"
        Me.HelpProvider.SetShowHelp(Me.tlpButtons, CType(resources.GetObject("tlpButtons.ShowHelp"), Boolean))
        '
        'btnApply
        '
        Me.btnApply.BackColor = System.Drawing.Color.DeepSkyBlue
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnApply, resources.GetString("btnApply.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnApply, CType(resources.GetObject("btnApply.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnApply.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnApply.Name = "btnApply"
        Me.btnApply.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnApply, CType(resources.GetObject("btnApply.ShowHelp"), Boolean))
        Me.btnApply.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnApply.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnApply.UserResize = New System.Drawing.Size(0, 0)
        Me.btnApply.UseVisualStyleBackColor = False
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.ForestGreen
        Me.btnOK.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnOK, resources.GetString("btnOK.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnOK, CType(resources.GetObject("btnOK.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnOK.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnOK, CType(resources.GetObject("btnOK.ShowHelp"), Boolean))
        Me.btnOK.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnOK.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnOK.UserResize = New System.Drawing.Size(0, 0)
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.Maroon
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnCancel, resources.GetString("btnCancel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnCancel, CType(resources.GetObject("btnCancel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnCancel.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnCancel, CType(resources.GetObject("btnCancel.ShowHelp"), Boolean))
        Me.btnCancel.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnCancel.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCancel.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'chkAddWithDistance
        '
        resources.ApplyResources(Me.chkAddWithDistance, "chkAddWithDistance")
        Me.HelpProvider.SetHelpKeyword(Me.chkAddWithDistance, resources.GetString("chkAddWithDistance.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkAddWithDistance, CType(resources.GetObject("chkAddWithDistance.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.chkAddWithDistance.Name = "chkAddWithDistance"
        Me.HelpProvider.SetShowHelp(Me.chkAddWithDistance, CType(resources.GetObject("chkAddWithDistance.ShowHelp"), Boolean))
        Me.chkAddWithDistance.UseVisualStyleBackColor = True
        '
        'btnPOIDn
        '
        resources.ApplyResources(Me.btnPOIDn, "btnPOIDn")
        Me.HelpProvider.SetHelpKeyword(Me.btnPOIDn, resources.GetString("btnPOIDn.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnPOIDn, CType(resources.GetObject("btnPOIDn.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnPOIDn.Name = "btnPOIDn"
        Me.HelpProvider.SetShowHelp(Me.btnPOIDn, CType(resources.GetObject("btnPOIDn.ShowHelp"), Boolean))
        Me.btnPOIDn.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnPOIDn, resources.GetString("btnPOIDn.ToolTip"))
        Me.btnPOIDn.UseVisualStyleBackColor = True
        '
        'btnPOIUp
        '
        resources.ApplyResources(Me.btnPOIUp, "btnPOIUp")
        Me.HelpProvider.SetHelpKeyword(Me.btnPOIUp, resources.GetString("btnPOIUp.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnPOIUp, CType(resources.GetObject("btnPOIUp.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnPOIUp.Name = "btnPOIUp"
        Me.HelpProvider.SetShowHelp(Me.btnPOIUp, CType(resources.GetObject("btnPOIUp.ShowHelp"), Boolean))
        Me.btnPOIUp.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnPOIUp, resources.GetString("btnPOIUp.ToolTip"))
        Me.btnPOIUp.UseVisualStyleBackColor = True
        '
        'btnPoiDelete
        '
        resources.ApplyResources(Me.btnPoiDelete, "btnPoiDelete")
        Me.HelpProvider.SetHelpKeyword(Me.btnPoiDelete, resources.GetString("btnPoiDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnPoiDelete, CType(resources.GetObject("btnPoiDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnPoiDelete.Name = "btnPoiDelete"
        Me.HelpProvider.SetShowHelp(Me.btnPoiDelete, CType(resources.GetObject("btnPoiDelete.ShowHelp"), Boolean))
        Me.btnPoiDelete.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnPoiDelete, resources.GetString("btnPoiDelete.ToolTip"))
        Me.btnPoiDelete.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.tlpMaster.SetColumnSpan(Me.StatusStrip, 8)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Status, Me.staProgress, Me.tsbProgressAbort})
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.HelpProvider.SetShowHelp(Me.StatusStrip, CType(resources.GetObject("StatusStrip.ShowHelp"), Boolean))
        Me.StatusStrip.ShowItemToolTips = True
        Me.StatusStrip.SizingGrip = False
        '
        'Status
        '
        Me.Status.Name = "Status"
        resources.ApplyResources(Me.Status, "Status")
        Me.Status.Spring = True
        '
        'staProgress
        '
        Me.staProgress.Name = "staProgress"
        resources.ApplyResources(Me.staProgress, "staProgress")
        '
        'tsbProgressAbort
        '
        Me.tsbProgressAbort.BackColor = System.Drawing.Color.Maroon
        Me.tsbProgressAbort.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbProgressAbort.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.tsbProgressAbort, "tsbProgressAbort")
        Me.tsbProgressAbort.Name = "tsbProgressAbort"
        Me.tsbProgressAbort.ShowDropDownArrow = False
        '
        'tlpActionButtons
        '
        resources.ApplyResources(Me.tlpActionButtons, "tlpActionButtons")
        Me.tlpActionButtons.Controls.Add(Me.btnSearchSet, 0, 8)
        Me.tlpActionButtons.Controls.Add(Me.btnImport, 0, 0)
        Me.tlpActionButtons.Controls.Add(Me.btnIPTCCity, 0, 2)
        Me.tlpActionButtons.Controls.Add(Me.btnIPTCKeyWords, 0, 3)
        Me.tlpActionButtons.Controls.Add(Me.btnFindGPS, 0, 5)
        Me.tlpActionButtons.Controls.Add(Me.btnSetGPS, 0, 4)
        Me.tlpActionButtons.Controls.Add(Me.btnExport, 0, 1)
        Me.tlpActionButtons.Controls.Add(Me.btnReadGPS, 0, 6)
        Me.tlpActionButtons.Controls.Add(Me.btnSerialSet, 0, 7)
        Me.tlpActionButtons.Name = "tlpActionButtons"
        Me.tlpMaster.SetRowSpan(Me.tlpActionButtons, 10)
        Me.HelpProvider.SetShowHelp(Me.tlpActionButtons, CType(resources.GetObject("tlpActionButtons.ShowHelp"), Boolean))
        '
        'btnSearchSet
        '
        resources.ApplyResources(Me.btnSearchSet, "btnSearchSet")
        Me.btnSearchSet.BackColor = System.Drawing.Color.DarkOrange
        Me.btnSearchSet.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnSearchSet, resources.GetString("btnSearchSet.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnSearchSet, CType(resources.GetObject("btnSearchSet.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnSearchSet.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnSearchSet.Image = Global.My.Resources.Resources.SearchAdd
        Me.btnSearchSet.Name = "btnSearchSet"
        Me.btnSearchSet.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnSearchSet, CType(resources.GetObject("btnSearchSet.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnSearchSet, resources.GetString("btnSearchSet.ToolTip"))
        Me.btnSearchSet.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnSearchSet.UserResize = New System.Drawing.Size(0, 0)
        Me.btnSearchSet.UseVisualStyleBackColor = False
        '
        'btnImport
        '
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.BackColor = System.Drawing.Color.Yellow
        Me.btnImport.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnImport, resources.GetString("btnImport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnImport, CType(resources.GetObject("btnImport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnImport.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnImport.Image = Global.My.Resources.Resources.Import2
        Me.btnImport.Name = "btnImport"
        Me.btnImport.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnImport, CType(resources.GetObject("btnImport.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnImport, resources.GetString("btnImport.ToolTip"))
        Me.btnImport.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnImport.UserResize = New System.Drawing.Size(0, 0)
        Me.btnImport.UseVisualStyleBackColor = False
        '
        'btnIPTCCity
        '
        resources.ApplyResources(Me.btnIPTCCity, "btnIPTCCity")
        Me.btnIPTCCity.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnIPTCCity.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnIPTCCity, resources.GetString("btnIPTCCity.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnIPTCCity, CType(resources.GetObject("btnIPTCCity.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnIPTCCity.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnIPTCCity.Name = "btnIPTCCity"
        Me.btnIPTCCity.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnIPTCCity, CType(resources.GetObject("btnIPTCCity.ShowHelp"), Boolean))
        Me.btnIPTCCity.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnIPTCCity, resources.GetString("btnIPTCCity.ToolTip"))
        Me.btnIPTCCity.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnIPTCCity.UserResize = New System.Drawing.Size(0, 0)
        Me.btnIPTCCity.UseVisualStyleBackColor = False
        '
        'btnIPTCKeyWords
        '
        resources.ApplyResources(Me.btnIPTCKeyWords, "btnIPTCKeyWords")
        Me.btnIPTCKeyWords.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnIPTCKeyWords.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnIPTCKeyWords, resources.GetString("btnIPTCKeyWords.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnIPTCKeyWords, CType(resources.GetObject("btnIPTCKeyWords.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnIPTCKeyWords.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnIPTCKeyWords.Name = "btnIPTCKeyWords"
        Me.btnIPTCKeyWords.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnIPTCKeyWords, CType(resources.GetObject("btnIPTCKeyWords.ShowHelp"), Boolean))
        Me.btnIPTCKeyWords.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnIPTCKeyWords, resources.GetString("btnIPTCKeyWords.ToolTip"))
        Me.btnIPTCKeyWords.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnIPTCKeyWords.UserResize = New System.Drawing.Size(0, 0)
        Me.btnIPTCKeyWords.UseVisualStyleBackColor = False
        '
        'btnFindGPS
        '
        resources.ApplyResources(Me.btnFindGPS, "btnFindGPS")
        Me.btnFindGPS.BackColor = System.Drawing.Color.Cyan
        Me.btnFindGPS.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnFindGPS, resources.GetString("btnFindGPS.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFindGPS, CType(resources.GetObject("btnFindGPS.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnFindGPS.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFindGPS.Name = "btnFindGPS"
        Me.btnFindGPS.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFindGPS, CType(resources.GetObject("btnFindGPS.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnFindGPS, resources.GetString("btnFindGPS.ToolTip"))
        Me.btnFindGPS.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFindGPS.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFindGPS.UseVisualStyleBackColor = False
        '
        'btnSetGPS
        '
        resources.ApplyResources(Me.btnSetGPS, "btnSetGPS")
        Me.btnSetGPS.BackColor = System.Drawing.Color.Cyan
        Me.btnSetGPS.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnSetGPS, resources.GetString("btnSetGPS.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnSetGPS, CType(resources.GetObject("btnSetGPS.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnSetGPS.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnSetGPS.Name = "btnSetGPS"
        Me.btnSetGPS.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnSetGPS, CType(resources.GetObject("btnSetGPS.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnSetGPS, resources.GetString("btnSetGPS.ToolTip"))
        Me.btnSetGPS.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnSetGPS.UserResize = New System.Drawing.Size(0, 0)
        Me.btnSetGPS.UseVisualStyleBackColor = False
        '
        'btnExport
        '
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.BackColor = System.Drawing.Color.Yellow
        Me.btnExport.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnExport, resources.GetString("btnExport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExport, CType(resources.GetObject("btnExport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnExport.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExport.Image = Global.My.Resources.Resources.Export
        Me.btnExport.Name = "btnExport"
        Me.btnExport.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnExport, CType(resources.GetObject("btnExport.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnExport, resources.GetString("btnExport.ToolTip"))
        Me.btnExport.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnExport.UserResize = New System.Drawing.Size(0, 0)
        Me.btnExport.UseVisualStyleBackColor = False
        '
        'btnReadGPS
        '
        resources.ApplyResources(Me.btnReadGPS, "btnReadGPS")
        Me.btnReadGPS.BackColor = System.Drawing.Color.Cyan
        Me.btnReadGPS.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnReadGPS, resources.GetString("btnReadGPS.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnReadGPS, CType(resources.GetObject("btnReadGPS.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnReadGPS.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnReadGPS.Name = "btnReadGPS"
        Me.btnReadGPS.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnReadGPS, CType(resources.GetObject("btnReadGPS.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnReadGPS, resources.GetString("btnReadGPS.ToolTip"))
        Me.btnReadGPS.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnReadGPS.UserResize = New System.Drawing.Size(0, 0)
        Me.btnReadGPS.UseVisualStyleBackColor = False
        '
        'btnSerialSet
        '
        resources.ApplyResources(Me.btnSerialSet, "btnSerialSet")
        Me.btnSerialSet.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.btnSerialSet.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnSerialSet, resources.GetString("btnSerialSet.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnSerialSet, CType(resources.GetObject("btnSerialSet.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnSerialSet.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnSerialSet.Image = Global.My.Resources.Resources.BatchAdd
        Me.btnSerialSet.Name = "btnSerialSet"
        Me.btnSerialSet.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnSerialSet, CType(resources.GetObject("btnSerialSet.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnSerialSet, resources.GetString("btnSerialSet.ToolTip"))
        Me.btnSerialSet.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnSerialSet.UserResize = New System.Drawing.Size(0, 0)
        Me.btnSerialSet.UseVisualStyleBackColor = False
        '
        'labPriority
        '
        resources.ApplyResources(Me.labPriority, "labPriority")
        Me.labPriority.Name = "labPriority"
        Me.HelpProvider.SetShowHelp(Me.labPriority, CType(resources.GetObject("labPriority.ShowHelp"), Boolean))
        '
        'cmbPriority
        '
        resources.ApplyResources(Me.cmbPriority, "cmbPriority")
        Me.cmbPriority.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbPriority, resources.GetString("cmbPriority.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbPriority, CType(resources.GetObject("cmbPriority.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbPriority.Name = "cmbPriority"
        Me.HelpProvider.SetShowHelp(Me.cmbPriority, CType(resources.GetObject("cmbPriority.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbPriority, resources.GetString("cmbPriority.ToolTip"))
        '
        'btnPOIEdit
        '
        resources.ApplyResources(Me.btnPOIEdit, "btnPOIEdit")
        Me.btnPOIEdit.ForeColor = System.Drawing.Color.ForestGreen
        Me.HelpProvider.SetHelpKeyword(Me.btnPOIEdit, resources.GetString("btnPOIEdit.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnPOIEdit, CType(resources.GetObject("btnPOIEdit.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnPOIEdit.Image = Global.My.Resources.Resources.write
        Me.btnPOIEdit.Name = "btnPOIEdit"
        Me.HelpProvider.SetShowHelp(Me.btnPOIEdit, CType(resources.GetObject("btnPOIEdit.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnPOIEdit, resources.GetString("btnPOIEdit.ToolTip"))
        Me.btnPOIEdit.UseVisualStyleBackColor = True
        '
        'POI
        '
        Me.AcceptButton = Me.btnApply
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.tlpMaster)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.Name = "POI"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        CType(Me.grdPOIList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grdContextMenu.ResumeLayout(False)
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRadius, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpButtons.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.tlpActionButtons.ResumeLayout(False)
        Me.tlpActionButtons.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
