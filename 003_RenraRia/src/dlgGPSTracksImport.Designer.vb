<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgGPSTracksImport
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgGPSTracksImport))
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Me.btnAddImport = New ColorButton
        Me.grpModelGroups = New System.Windows.Forms.GroupBox
        Me.tlpCamera = New System.Windows.Forms.TableLayoutPanel
        Me.lstCameraFavorites = New VelmeLix
        Me.btnCameraFavoriteAdd = New ColorButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.lstAssociatedCameras = New VelmeLix
        Me.btnCameraChange = New ColorButton
        Me.txtCameraFavorite = New WPTextBox
        Me.btnCameraFavoriteDelete = New ColorButton
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel
        Me.btnClose = New ColorButton
        Me.grpFile = New System.Windows.Forms.GroupBox
        Me.tlpImport = New System.Windows.Forms.TableLayoutPanel
        Me.labImportFile = New System.Windows.Forms.Label
        Me.txtImportFile = New WPTextBox
        Me.btnOpenImport = New ColorButton
        Me.txtZeitraum = New System.Windows.Forms.Label
        Me.datStartImport = New WPDateTimePicker
        Me.datEndImport = New WPDateTimePicker
        Me.staImportFile = New System.Windows.Forms.Label
        Me.grpData = New System.Windows.Forms.GroupBox
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.labYear = New System.Windows.Forms.Label
        Me.btnYearDelete = New ColorButton
        Me.grdData = New WPSectionGrid
        Me.colGroup = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colTime = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colLatitude = New RenraRia.Grid.GeoLatitudeColumn
        Me.colLongitude = New RenraRia.Grid.GeoLongitudeColumn
        Me.colAltitude = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        TableLayoutPanel1.SuspendLayout()
        Me.grpModelGroups.SuspendLayout()
        Me.tlpCamera.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.grpFile.SuspendLayout()
        Me.tlpImport.SuspendLayout()
        Me.grpData.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.grdData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(TableLayoutPanel1, "TableLayoutPanel1")
        TableLayoutPanel1.Controls.Add(Me.btnAddImport, 0, 2)
        TableLayoutPanel1.Controls.Add(Me.grpModelGroups, 0, 1)
        TableLayoutPanel1.Controls.Add(Me.tlpButtons, 0, 4)
        TableLayoutPanel1.Controls.Add(Me.grpFile, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.grpData, 0, 3)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.HelpProvider.SetShowHelp(TableLayoutPanel1, CType(resources.GetObject("TableLayoutPanel1.ShowHelp"), Boolean))
        '
        'btnAddImport
        '
        resources.ApplyResources(Me.btnAddImport, "btnAddImport")
        Me.btnAddImport.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnAddImport.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnAddImport, resources.GetString("btnAddImport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnAddImport, CType(resources.GetObject("btnAddImport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnAddImport.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnAddImport.Image = Global.My.Resources.Resources.Add
        Me.btnAddImport.Name = "btnAddImport"
        Me.btnAddImport.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnAddImport, CType(resources.GetObject("btnAddImport.ShowHelp"), Boolean))
        Me.btnAddImport.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnAddImport, resources.GetString("btnAddImport.ToolTip"))
        Me.btnAddImport.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnAddImport.UserResize = New System.Drawing.Size(0, 0)
        Me.btnAddImport.UseVisualStyleBackColor = False
        '
        'grpModelGroups
        '
        resources.ApplyResources(Me.grpModelGroups, "grpModelGroups")
        Me.grpModelGroups.Controls.Add(Me.tlpCamera)
        Me.grpModelGroups.Name = "grpModelGroups"
        Me.HelpProvider.SetShowHelp(Me.grpModelGroups, CType(resources.GetObject("grpModelGroups.ShowHelp"), Boolean))
        Me.grpModelGroups.TabStop = False
        '
        'tlpCamera
        '
        resources.ApplyResources(Me.tlpCamera, "tlpCamera")
        Me.tlpCamera.Controls.Add(Me.lstCameraFavorites, 1, 1)
        Me.tlpCamera.Controls.Add(Me.btnCameraFavoriteAdd, 2, 0)
        Me.tlpCamera.Controls.Add(Me.Label1, 0, 0)
        Me.tlpCamera.Controls.Add(Me.lstAssociatedCameras, 3, 0)
        Me.tlpCamera.Controls.Add(Me.btnCameraChange, 4, 0)
        Me.tlpCamera.Controls.Add(Me.txtCameraFavorite, 1, 0)
        Me.tlpCamera.Controls.Add(Me.btnCameraFavoriteDelete, 2, 1)
        Me.tlpCamera.Name = "tlpCamera"
        Me.HelpProvider.SetShowHelp(Me.tlpCamera, CType(resources.GetObject("tlpCamera.ShowHelp"), Boolean))
        '
        'lstCameraFavorites
        '
        resources.ApplyResources(Me.lstCameraFavorites, "lstCameraFavorites")
        Me.lstCameraFavorites.ChangeEditedItemToPreferred = False
        Me.lstCameraFavorites.Dirty = False
        Me.lstCameraFavorites.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstCameraFavorites.DrawSelectedSeparateLines = True
        Me.lstCameraFavorites.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstCameraFavorites, resources.GetString("lstCameraFavorites.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstCameraFavorites, CType(resources.GetObject("lstCameraFavorites.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lstCameraFavorites.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstCameraFavorites.Name = "lstCameraFavorites"
        Me.lstCameraFavorites.OwnerDrawFocus = False
        Me.lstCameraFavorites.SelectedItemTogglePreferredOnDoubleClick = False
        Me.lstCameraFavorites.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.HelpProvider.SetShowHelp(Me.lstCameraFavorites, CType(resources.GetObject("lstCameraFavorites.ShowHelp"), Boolean))
        Me.lstCameraFavorites.Sorted = True
        Me.ToolTip.SetToolTip(Me.lstCameraFavorites, resources.GetString("lstCameraFavorites.ToolTip"))
        Me.lstCameraFavorites.UseNoteText = True
        '
        'btnCameraFavoriteAdd
        '
        resources.ApplyResources(Me.btnCameraFavoriteAdd, "btnCameraFavoriteAdd")
        Me.btnCameraFavoriteAdd.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnCameraFavoriteAdd, resources.GetString("btnCameraFavoriteAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnCameraFavoriteAdd, CType(resources.GetObject("btnCameraFavoriteAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnCameraFavoriteAdd.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCameraFavoriteAdd.Image = Global.My.Resources.Resources.Add
        Me.btnCameraFavoriteAdd.Name = "btnCameraFavoriteAdd"
        Me.btnCameraFavoriteAdd.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnCameraFavoriteAdd, CType(resources.GetObject("btnCameraFavoriteAdd.ShowHelp"), Boolean))
        Me.btnCameraFavoriteAdd.Text3D = ColorButton.Text3DDirection.None
        Me.ToolTip.SetToolTip(Me.btnCameraFavoriteAdd, resources.GetString("btnCameraFavoriteAdd.ToolTip"))
        Me.btnCameraFavoriteAdd.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCameraFavoriteAdd.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCameraFavoriteAdd.UseVisualStyleBackColor = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.HelpProvider.SetShowHelp(Me.Label1, CType(resources.GetObject("Label1.ShowHelp"), Boolean))
        '
        'lstAssociatedCameras
        '
        resources.ApplyResources(Me.lstAssociatedCameras, "lstAssociatedCameras")
        Me.lstAssociatedCameras.ChangeEditedItemToPreferred = False
        Me.lstAssociatedCameras.Dirty = False
        Me.lstAssociatedCameras.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstAssociatedCameras.DrawSelectedSeparateLines = True
        Me.lstAssociatedCameras.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstAssociatedCameras, resources.GetString("lstAssociatedCameras.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstAssociatedCameras, CType(resources.GetObject("lstAssociatedCameras.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lstAssociatedCameras.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstAssociatedCameras.Name = "lstAssociatedCameras"
        Me.lstAssociatedCameras.OwnerDrawFocus = False
        Me.tlpCamera.SetRowSpan(Me.lstAssociatedCameras, 2)
        Me.lstAssociatedCameras.SelectedItemTogglePreferredOnDoubleClick = False
        Me.lstAssociatedCameras.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.HelpProvider.SetShowHelp(Me.lstAssociatedCameras, CType(resources.GetObject("lstAssociatedCameras.ShowHelp"), Boolean))
        Me.lstAssociatedCameras.Sorted = True
        Me.ToolTip.SetToolTip(Me.lstAssociatedCameras, resources.GetString("lstAssociatedCameras.ToolTip"))
        Me.lstAssociatedCameras.UseNoteText = True
        '
        'btnCameraChange
        '
        resources.ApplyResources(Me.btnCameraChange, "btnCameraChange")
        Me.btnCameraChange.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.HelpProvider.SetHelpKeyword(Me.btnCameraChange, resources.GetString("btnCameraChange.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnCameraChange, CType(resources.GetObject("btnCameraChange.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnCameraChange.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCameraChange.Name = "btnCameraChange"
        Me.btnCameraChange.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnCameraChange, CType(resources.GetObject("btnCameraChange.ShowHelp"), Boolean))
        Me.btnCameraChange.StretchImage = True
        Me.btnCameraChange.Text3D = ColorButton.Text3DDirection.None
        Me.ToolTip.SetToolTip(Me.btnCameraChange, resources.GetString("btnCameraChange.ToolTip"))
        Me.btnCameraChange.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCameraChange.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCameraChange.UseVisualStyleBackColor = False
        '
        'txtCameraFavorite
        '
        resources.ApplyResources(Me.txtCameraFavorite, "txtCameraFavorite")
        Me.txtCameraFavorite.ChangedColor = System.Drawing.SystemColors.WindowText
        Me.txtCameraFavorite.Dirty = True
        Me.txtCameraFavorite.ForeColor = System.Drawing.SystemColors.WindowText
        Me.HelpProvider.SetHelpKeyword(Me.txtCameraFavorite, resources.GetString("txtCameraFavorite.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtCameraFavorite, CType(resources.GetObject("txtCameraFavorite.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtCameraFavorite.Name = "txtCameraFavorite"
        Me.HelpProvider.SetShowHelp(Me.txtCameraFavorite, CType(resources.GetObject("txtCameraFavorite.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtCameraFavorite, resources.GetString("txtCameraFavorite.ToolTip"))
        Me.txtCameraFavorite.UseNoteText = True
        '
        'btnCameraFavoriteDelete
        '
        Me.btnCameraFavoriteDelete.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnCameraFavoriteDelete, resources.GetString("btnCameraFavoriteDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnCameraFavoriteDelete, CType(resources.GetObject("btnCameraFavoriteDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnCameraFavoriteDelete.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCameraFavoriteDelete.Image = Global.My.Resources.Resources.del
        resources.ApplyResources(Me.btnCameraFavoriteDelete, "btnCameraFavoriteDelete")
        Me.btnCameraFavoriteDelete.Name = "btnCameraFavoriteDelete"
        Me.btnCameraFavoriteDelete.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnCameraFavoriteDelete, CType(resources.GetObject("btnCameraFavoriteDelete.ShowHelp"), Boolean))
        Me.btnCameraFavoriteDelete.Text3D = ColorButton.Text3DDirection.None
        Me.ToolTip.SetToolTip(Me.btnCameraFavoriteDelete, resources.GetString("btnCameraFavoriteDelete.ToolTip"))
        Me.btnCameraFavoriteDelete.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCameraFavoriteDelete.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCameraFavoriteDelete.UseVisualStyleBackColor = False
        '
        'tlpButtons
        '
        resources.ApplyResources(Me.tlpButtons, "tlpButtons")
        Me.tlpButtons.Controls.Add(Me.btnClose, 0, 0)
        Me.tlpButtons.Name = "tlpButtons"
        Me.HelpProvider.SetShowHelp(Me.tlpButtons, CType(resources.GetObject("tlpButtons.ShowHelp"), Boolean))
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.BackColor = System.Drawing.Color.DeepSkyBlue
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
        'grpFile
        '
        resources.ApplyResources(Me.grpFile, "grpFile")
        Me.grpFile.Controls.Add(Me.tlpImport)
        Me.grpFile.Name = "grpFile"
        Me.HelpProvider.SetShowHelp(Me.grpFile, CType(resources.GetObject("grpFile.ShowHelp"), Boolean))
        Me.grpFile.TabStop = False
        '
        'tlpImport
        '
        resources.ApplyResources(Me.tlpImport, "tlpImport")
        Me.tlpImport.Controls.Add(Me.labImportFile, 0, 0)
        Me.tlpImport.Controls.Add(Me.txtImportFile, 1, 0)
        Me.tlpImport.Controls.Add(Me.btnOpenImport, 3, 0)
        Me.tlpImport.Controls.Add(Me.txtZeitraum, 0, 2)
        Me.tlpImport.Controls.Add(Me.datStartImport, 1, 2)
        Me.tlpImport.Controls.Add(Me.datEndImport, 2, 2)
        Me.tlpImport.Controls.Add(Me.staImportFile, 1, 1)
        Me.tlpImport.Name = "tlpImport"
        Me.HelpProvider.SetShowHelp(Me.tlpImport, CType(resources.GetObject("tlpImport.ShowHelp"), Boolean))
        '
        'labImportFile
        '
        resources.ApplyResources(Me.labImportFile, "labImportFile")
        Me.labImportFile.Name = "labImportFile"
        Me.HelpProvider.SetShowHelp(Me.labImportFile, CType(resources.GetObject("labImportFile.ShowHelp"), Boolean))
        '
        'txtImportFile
        '
        resources.ApplyResources(Me.txtImportFile, "txtImportFile")
        Me.txtImportFile.BackColor = System.Drawing.SystemColors.Window
        Me.txtImportFile.ChangedColor = System.Drawing.SystemColors.WindowText
        Me.tlpImport.SetColumnSpan(Me.txtImportFile, 2)
        Me.txtImportFile.Dirty = True
        Me.txtImportFile.ForeColor = System.Drawing.SystemColors.WindowText
        Me.HelpProvider.SetHelpKeyword(Me.txtImportFile, resources.GetString("txtImportFile.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtImportFile, CType(resources.GetObject("txtImportFile.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtImportFile.Name = "txtImportFile"
        Me.txtImportFile.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.txtImportFile, CType(resources.GetObject("txtImportFile.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtImportFile, resources.GetString("txtImportFile.ToolTip"))
        Me.txtImportFile.UseNoteText = True
        '
        'btnOpenImport
        '
        resources.ApplyResources(Me.btnOpenImport, "btnOpenImport")
        Me.btnOpenImport.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnOpenImport, resources.GetString("btnOpenImport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnOpenImport, CType(resources.GetObject("btnOpenImport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnOpenImport.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnOpenImport.Image = Global.My.Resources.Resources.OpenFile12
        Me.btnOpenImport.Name = "btnOpenImport"
        Me.btnOpenImport.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnOpenImport, CType(resources.GetObject("btnOpenImport.ShowHelp"), Boolean))
        Me.btnOpenImport.Text3D = ColorButton.Text3DDirection.None
        Me.ToolTip.SetToolTip(Me.btnOpenImport, resources.GetString("btnOpenImport.ToolTip"))
        Me.btnOpenImport.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnOpenImport.UserResize = New System.Drawing.Size(0, 0)
        Me.btnOpenImport.UseVisualStyleBackColor = False
        '
        'txtZeitraum
        '
        resources.ApplyResources(Me.txtZeitraum, "txtZeitraum")
        Me.txtZeitraum.Name = "txtZeitraum"
        Me.HelpProvider.SetShowHelp(Me.txtZeitraum, CType(resources.GetObject("txtZeitraum.ShowHelp"), Boolean))
        '
        'datStartImport
        '
        resources.ApplyResources(Me.datStartImport, "datStartImport")
        Me.datStartImport.BackColor = System.Drawing.SystemColors.Window
        Me.datStartImport.BaseColor = System.Drawing.SystemColors.ControlText
        Me.datStartImport.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.datStartImport.Dirty = False
        Me.HelpProvider.SetHelpKeyword(Me.datStartImport, resources.GetString("datStartImport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.datStartImport, CType(resources.GetObject("datStartImport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.datStartImport.MaxDate = New Date(9999, 12, 31, 23, 59, 59, 999)
        Me.datStartImport.Name = "datStartImport"
        Me.datStartImport.ShowGMTComboBox = False
        Me.HelpProvider.SetShowHelp(Me.datStartImport, CType(resources.GetObject("datStartImport.ShowHelp"), Boolean))
        Me.datStartImport.TimeZone = System.TimeSpan.Parse(resources.GetString("datStartImport.TimeZone"))
        Me.ToolTip.SetToolTip(Me.datStartImport, resources.GetString("datStartImport.ToolTip"))
        '
        'datEndImport
        '
        resources.ApplyResources(Me.datEndImport, "datEndImport")
        Me.datEndImport.BackColor = System.Drawing.SystemColors.Window
        Me.datEndImport.BaseColor = System.Drawing.SystemColors.ControlText
        Me.datEndImport.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.datEndImport.Dirty = False
        Me.HelpProvider.SetHelpKeyword(Me.datEndImport, resources.GetString("datEndImport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.datEndImport, CType(resources.GetObject("datEndImport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.datEndImport.MaxDate = New Date(9999, 12, 31, 23, 59, 59, 999)
        Me.datEndImport.MinDate = New Date(CType(0, Long))
        Me.datEndImport.Name = "datEndImport"
        Me.datEndImport.ShowGMTComboBox = False
        Me.HelpProvider.SetShowHelp(Me.datEndImport, CType(resources.GetObject("datEndImport.ShowHelp"), Boolean))
        Me.datEndImport.TimeZone = System.TimeSpan.Parse(resources.GetString("datEndImport.TimeZone"))
        Me.ToolTip.SetToolTip(Me.datEndImport, resources.GetString("datEndImport.ToolTip"))
        '
        'staImportFile
        '
        resources.ApplyResources(Me.staImportFile, "staImportFile")
        Me.tlpImport.SetColumnSpan(Me.staImportFile, 2)
        Me.staImportFile.Name = "staImportFile"
        Me.HelpProvider.SetShowHelp(Me.staImportFile, CType(resources.GetObject("staImportFile.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staImportFile, resources.GetString("staImportFile.ToolTip"))
        '
        'grpData
        '
        resources.ApplyResources(Me.grpData, "grpData")
        Me.grpData.Controls.Add(Me.TableLayoutPanel2)
        Me.grpData.Name = "grpData"
        Me.HelpProvider.SetShowHelp(Me.grpData, CType(resources.GetObject("grpData.ShowHelp"), Boolean))
        Me.grpData.TabStop = False
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.labYear, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnYearDelete, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.grdData, 1, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.HelpProvider.SetShowHelp(Me.TableLayoutPanel2, CType(resources.GetObject("TableLayoutPanel2.ShowHelp"), Boolean))
        '
        'labYear
        '
        resources.ApplyResources(Me.labYear, "labYear")
        Me.labYear.Name = "labYear"
        Me.HelpProvider.SetShowHelp(Me.labYear, CType(resources.GetObject("labYear.ShowHelp"), Boolean))
        '
        'btnYearDelete
        '
        resources.ApplyResources(Me.btnYearDelete, "btnYearDelete")
        Me.btnYearDelete.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnYearDelete, resources.GetString("btnYearDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnYearDelete, CType(resources.GetObject("btnYearDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnYearDelete.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnYearDelete.Image = Global.My.Resources.Resources.del
        Me.btnYearDelete.Name = "btnYearDelete"
        Me.btnYearDelete.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnYearDelete, CType(resources.GetObject("btnYearDelete.ShowHelp"), Boolean))
        Me.btnYearDelete.Text3D = ColorButton.Text3DDirection.None
        Me.ToolTip.SetToolTip(Me.btnYearDelete, resources.GetString("btnYearDelete.ToolTip"))
        Me.btnYearDelete.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnYearDelete.UserResize = New System.Drawing.Size(0, 0)
        Me.btnYearDelete.UseVisualStyleBackColor = False
        '
        'grdData
        '
        Me.grdData.AllowUserToAddRows = False
        Me.grdData.AllowUserToDeleteRows = False
        Me.grdData.AllowUserToResizeRows = False
        resources.ApplyResources(Me.grdData, "grdData")
        Me.grdData.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.grdData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colGroup, Me.colTime, Me.colLatitude, Me.colLongitude, Me.colAltitude})
        Me.grdData.DoInit = False
        Me.HelpProvider.SetHelpKeyword(Me.grdData, resources.GetString("grdData.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grdData, CType(resources.GetObject("grdData.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grdData.Name = "grdData"
        Me.grdData.RowHeadersVisible = False
        Me.TableLayoutPanel2.SetRowSpan(Me.grdData, 2)
        Me.grdData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.HelpProvider.SetShowHelp(Me.grdData, CType(resources.GetObject("grdData.ShowHelp"), Boolean))
        Me.grdData.ToggleFullRowClick = True
        Me.ToolTip.SetToolTip(Me.grdData, resources.GetString("grdData.ToolTip"))
        Me.grdData.UseMouseEvents4Programming = True
        '
        'colGroup
        '
        Me.colGroup.Frozen = True
        resources.ApplyResources(Me.colGroup, "colGroup")
        Me.colGroup.MaxInputLength = 20
        Me.colGroup.Name = "colGroup"
        Me.colGroup.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colTime
        '
        Me.colTime.Frozen = True
        resources.ApplyResources(Me.colTime, "colTime")
        Me.colTime.Name = "colTime"
        Me.colTime.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colLatitude
        '
        Me.colLatitude.Format = RenraRia.Types.GeoCoordinate.ViewFormat.German
        Me.colLatitude.Frozen = True
        resources.ApplyResources(Me.colLatitude, "colLatitude")
        Me.colLatitude.Name = "colLatitude"
        '
        'colLongitude
        '
        Me.colLongitude.Format = RenraRia.Types.GeoCoordinate.ViewFormat.German
        resources.ApplyResources(Me.colLongitude, "colLongitude")
        Me.colLongitude.Name = "colLongitude"
        '
        'colAltitude
        '
        resources.ApplyResources(Me.colAltitude, "colAltitude")
        Me.colAltitude.MaxInputLength = 6
        Me.colAltitude.Name = "colAltitude"
        '
        'dlgGPSTracksImport
        '
        Me.AcceptButton = Me.btnClose
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgGPSTracksImport"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.grpModelGroups.ResumeLayout(False)
        Me.grpModelGroups.PerformLayout()
        Me.tlpCamera.ResumeLayout(False)
        Me.tlpCamera.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.grpFile.ResumeLayout(False)
        Me.grpFile.PerformLayout()
        Me.tlpImport.ResumeLayout(False)
        Me.tlpImport.PerformLayout()
        Me.grpData.ResumeLayout(False)
        Me.grpData.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.grdData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnClose As ColorButton
    Friend WithEvents grpFile As System.Windows.Forms.GroupBox
    Friend WithEvents tlpImport As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labImportFile As System.Windows.Forms.Label
    Friend WithEvents txtImportFile As WPTextBox
    Friend WithEvents grpModelGroups As System.Windows.Forms.GroupBox
    Friend WithEvents tlpCamera As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnCameraFavoriteAdd As ColorButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCameraFavoriteDelete As ColorButton
    Friend WithEvents lstAssociatedCameras As VelmeLix
    Friend WithEvents btnCameraChange As ColorButton
    Friend WithEvents btnOpenImport As ColorButton
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents txtZeitraum As System.Windows.Forms.Label
    Friend WithEvents datStartImport As WPDateTimePicker
    Friend WithEvents datEndImport As WPDateTimePicker
    Friend WithEvents grpData As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labYear As System.Windows.Forms.Label
    Friend WithEvents btnYearDelete As ColorButton
    Friend WithEvents grdData As WPSectionGrid
    Friend WithEvents btnAddImport As ColorButton
    Friend WithEvents lstCameraFavorites As VelmeLix
    Friend WithEvents txtCameraFavorite As WPTextBox
    Friend WithEvents staImportFile As System.Windows.Forms.Label
    Friend WithEvents colGroup As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLatitude As RenraRia.Grid.GeoLatitudeColumn
    Friend WithEvents colLongitude As RenraRia.Grid.GeoLongitudeColumn
    Friend WithEvents colAltitude As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
