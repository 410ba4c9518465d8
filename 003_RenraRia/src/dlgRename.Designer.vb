<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgRename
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgRename))
        Me.TableButton = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.TableMain = New System.Windows.Forms.TableLayoutPanel()
        Me.grpList = New System.Windows.Forms.GroupBox()
        Me.gridFileList = New System.Windows.Forms.DataGridView()
        Me.Original = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Renamed = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grpFile = New System.Windows.Forms.GroupBox()
        Me.TableFile = New System.Windows.Forms.TableLayoutPanel()
        Me.picImage = New System.Windows.Forms.PictureBox()
        Me.labPictureSize = New System.Windows.Forms.Label()
        Me.txtPictureSize = New System.Windows.Forms.TextBox()
        Me.labFileSize = New System.Windows.Forms.Label()
        Me.txtFileSize = New System.Windows.Forms.TextBox()
        Me.labChangeTime = New System.Windows.Forms.Label()
        Me.txtChangeTime = New System.Windows.Forms.TextBox()
        Me.TableMarker = New System.Windows.Forms.TableLayoutPanel()
        Me.staExif = New System.Windows.Forms.Label()
        Me.staIPTC = New System.Windows.Forms.Label()
        Me.grpParameter = New System.Windows.Forms.GroupBox()
        Me.TableParam = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbTextCaseSensitive = New System.Windows.Forms.ComboBox()
        Me.labCaseSensitive = New System.Windows.Forms.Label()
        Me.labRenameString = New System.Windows.Forms.Label()
        Me.txtRenameString = New System.Windows.Forms.TextBox()
        Me.chkDublettes = New System.Windows.Forms.CheckBox()
        Me.labExifDateTimeOriginal = New System.Windows.Forms.Label()
        Me.cmbExif = New System.Windows.Forms.ComboBox()
        Me.labNumbers = New System.Windows.Forms.Label()
        Me.cmbNumbers = New System.Windows.Forms.ComboBox()
        Me.labTextReplace = New System.Windows.Forms.Label()
        Me.cmbTextReplace = New System.Windows.Forms.ComboBox()
        Me.txtTextSource = New System.Windows.Forms.TextBox()
        Me.labLfdNr = New System.Windows.Forms.Label()
        Me.txtTextReplace = New System.Windows.Forms.TextBox()
        Me.numLfdNr = New System.Windows.Forms.NumericUpDown()
        Me.grpFavorite = New System.Windows.Forms.GroupBox()
        Me.TableFavorite = New System.Windows.Forms.TableLayoutPanel()
        Me.lstFavorite = New System.Windows.Forms.ListBox()
        Me.cmdBatchDown = New System.Windows.Forms.Button()
        Me.cmdBatchUp = New System.Windows.Forms.Button()
        Me.btnFavoritesDel = New System.Windows.Forms.Button()
        Me.btnFavoriteAdd = New System.Windows.Forms.Button()
        Me.txtFavorite = New System.Windows.Forms.TextBox()
        Me.StatusLine = New System.Windows.Forms.StatusStrip()
        Me.Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusFehler = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Progress = New System.Windows.Forms.ToolStripProgressBar()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableButton.SuspendLayout()
        Me.TableMain.SuspendLayout()
        Me.grpList.SuspendLayout()
        CType(Me.gridFileList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpFile.SuspendLayout()
        Me.TableFile.SuspendLayout()
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableMarker.SuspendLayout()
        Me.grpParameter.SuspendLayout()
        Me.TableParam.SuspendLayout()
        CType(Me.numLfdNr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpFavorite.SuspendLayout()
        Me.TableFavorite.SuspendLayout()
        Me.StatusLine.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableButton
        '
        resources.ApplyResources(Me.TableButton, "TableButton")
        Me.TableButton.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableButton.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableButton.Name = "TableButton"
        Me.HelpProvider.SetShowHelp(Me.TableButton, CType(resources.GetObject("TableButton.ShowHelp"), Boolean))
        '
        'OK_Button
        '
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.ForeColor = System.Drawing.Color.White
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
        'TableMain
        '
        resources.ApplyResources(Me.TableMain, "TableMain")
        Me.TableMain.Controls.Add(Me.TableButton, 1, 3)
        Me.TableMain.Controls.Add(Me.grpList, 0, 0)
        Me.TableMain.Controls.Add(Me.grpFile, 0, 1)
        Me.TableMain.Controls.Add(Me.grpParameter, 0, 2)
        Me.TableMain.Controls.Add(Me.grpFavorite, 1, 2)
        Me.TableMain.Controls.Add(Me.StatusLine, 0, 4)
        Me.TableMain.Name = "TableMain"
        Me.HelpProvider.SetShowHelp(Me.TableMain, CType(resources.GetObject("TableMain.ShowHelp"), Boolean))
        '
        'grpList
        '
        Me.TableMain.SetColumnSpan(Me.grpList, 2)
        Me.grpList.Controls.Add(Me.gridFileList)
        resources.ApplyResources(Me.grpList, "grpList")
        Me.grpList.Name = "grpList"
        Me.HelpProvider.SetShowHelp(Me.grpList, CType(resources.GetObject("grpList.ShowHelp"), Boolean))
        Me.grpList.TabStop = False
        '
        'gridFileList
        '
        Me.gridFileList.AllowUserToAddRows = False
        Me.gridFileList.AllowUserToDeleteRows = False
        Me.gridFileList.AllowUserToOrderColumns = True
        Me.gridFileList.AllowUserToResizeRows = False
        Me.gridFileList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridFileList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Original, Me.Renamed})
        resources.ApplyResources(Me.gridFileList, "gridFileList")
        Me.HelpProvider.SetHelpKeyword(Me.gridFileList, resources.GetString("gridFileList.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.gridFileList, CType(resources.GetObject("gridFileList.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.gridFileList.MultiSelect = False
        Me.gridFileList.Name = "gridFileList"
        Me.gridFileList.RowHeadersVisible = False
        Me.gridFileList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.HelpProvider.SetShowHelp(Me.gridFileList, CType(resources.GetObject("gridFileList.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.gridFileList, resources.GetString("gridFileList.ToolTip"))
        '
        'Original
        '
        Me.Original.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Original.FillWeight = 50.0!
        resources.ApplyResources(Me.Original, "Original")
        Me.Original.Name = "Original"
        Me.Original.ReadOnly = True
        '
        'Renamed
        '
        Me.Renamed.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Renamed.FillWeight = 50.0!
        resources.ApplyResources(Me.Renamed, "Renamed")
        Me.Renamed.Name = "Renamed"
        '
        'grpFile
        '
        Me.TableMain.SetColumnSpan(Me.grpFile, 2)
        Me.grpFile.Controls.Add(Me.TableFile)
        resources.ApplyResources(Me.grpFile, "grpFile")
        Me.HelpProvider.SetHelpKeyword(Me.grpFile, resources.GetString("grpFile.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpFile, CType(resources.GetObject("grpFile.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpFile.Name = "grpFile"
        Me.HelpProvider.SetShowHelp(Me.grpFile, CType(resources.GetObject("grpFile.ShowHelp"), Boolean))
        Me.grpFile.TabStop = False
        '
        'TableFile
        '
        resources.ApplyResources(Me.TableFile, "TableFile")
        Me.TableFile.Controls.Add(Me.picImage, 0, 0)
        Me.TableFile.Controls.Add(Me.labPictureSize, 1, 0)
        Me.TableFile.Controls.Add(Me.txtPictureSize, 2, 0)
        Me.TableFile.Controls.Add(Me.labFileSize, 1, 1)
        Me.TableFile.Controls.Add(Me.txtFileSize, 2, 1)
        Me.TableFile.Controls.Add(Me.labChangeTime, 1, 2)
        Me.TableFile.Controls.Add(Me.txtChangeTime, 2, 2)
        Me.TableFile.Controls.Add(Me.TableMarker, 1, 3)
        Me.TableFile.Name = "TableFile"
        Me.HelpProvider.SetShowHelp(Me.TableFile, CType(resources.GetObject("TableFile.ShowHelp"), Boolean))
        '
        'picImage
        '
        Me.picImage.BackColor = System.Drawing.SystemColors.AppWorkspace
        resources.ApplyResources(Me.picImage, "picImage")
        Me.picImage.Name = "picImage"
        Me.TableFile.SetRowSpan(Me.picImage, 4)
        Me.HelpProvider.SetShowHelp(Me.picImage, CType(resources.GetObject("picImage.ShowHelp"), Boolean))
        Me.picImage.TabStop = False
        Me.ToolTip.SetToolTip(Me.picImage, resources.GetString("picImage.ToolTip"))
        '
        'labPictureSize
        '
        resources.ApplyResources(Me.labPictureSize, "labPictureSize")
        Me.labPictureSize.Name = "labPictureSize"
        Me.HelpProvider.SetShowHelp(Me.labPictureSize, CType(resources.GetObject("labPictureSize.ShowHelp"), Boolean))
        '
        'txtPictureSize
        '
        resources.ApplyResources(Me.txtPictureSize, "txtPictureSize")
        Me.txtPictureSize.Name = "txtPictureSize"
        Me.txtPictureSize.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.txtPictureSize, CType(resources.GetObject("txtPictureSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtPictureSize, resources.GetString("txtPictureSize.ToolTip"))
        '
        'labFileSize
        '
        resources.ApplyResources(Me.labFileSize, "labFileSize")
        Me.labFileSize.Name = "labFileSize"
        Me.HelpProvider.SetShowHelp(Me.labFileSize, CType(resources.GetObject("labFileSize.ShowHelp"), Boolean))
        '
        'txtFileSize
        '
        resources.ApplyResources(Me.txtFileSize, "txtFileSize")
        Me.txtFileSize.Name = "txtFileSize"
        Me.txtFileSize.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.txtFileSize, CType(resources.GetObject("txtFileSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtFileSize, resources.GetString("txtFileSize.ToolTip"))
        '
        'labChangeTime
        '
        resources.ApplyResources(Me.labChangeTime, "labChangeTime")
        Me.labChangeTime.Name = "labChangeTime"
        Me.HelpProvider.SetShowHelp(Me.labChangeTime, CType(resources.GetObject("labChangeTime.ShowHelp"), Boolean))
        '
        'txtChangeTime
        '
        resources.ApplyResources(Me.txtChangeTime, "txtChangeTime")
        Me.txtChangeTime.Name = "txtChangeTime"
        Me.txtChangeTime.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.txtChangeTime, CType(resources.GetObject("txtChangeTime.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtChangeTime, resources.GetString("txtChangeTime.ToolTip"))
        '
        'TableMarker
        '
        resources.ApplyResources(Me.TableMarker, "TableMarker")
        Me.TableFile.SetColumnSpan(Me.TableMarker, 2)
        Me.TableMarker.Controls.Add(Me.staExif, 0, 0)
        Me.TableMarker.Controls.Add(Me.staIPTC, 1, 0)
        Me.TableMarker.Name = "TableMarker"
        Me.HelpProvider.SetShowHelp(Me.TableMarker, CType(resources.GetObject("TableMarker.ShowHelp"), Boolean))
        '
        'staExif
        '
        resources.ApplyResources(Me.staExif, "staExif")
        Me.staExif.BackColor = System.Drawing.Color.Yellow
        Me.staExif.Name = "staExif"
        Me.HelpProvider.SetShowHelp(Me.staExif, CType(resources.GetObject("staExif.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExif, resources.GetString("staExif.ToolTip"))
        '
        'staIPTC
        '
        resources.ApplyResources(Me.staIPTC, "staIPTC")
        Me.staIPTC.BackColor = System.Drawing.Color.DodgerBlue
        Me.staIPTC.Name = "staIPTC"
        Me.HelpProvider.SetShowHelp(Me.staIPTC, CType(resources.GetObject("staIPTC.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staIPTC, resources.GetString("staIPTC.ToolTip"))
        '
        'grpParameter
        '
        Me.grpParameter.Controls.Add(Me.TableParam)
        resources.ApplyResources(Me.grpParameter, "grpParameter")
        Me.HelpProvider.SetHelpKeyword(Me.grpParameter, resources.GetString("grpParameter.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpParameter, CType(resources.GetObject("grpParameter.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpParameter.Name = "grpParameter"
        Me.HelpProvider.SetShowHelp(Me.grpParameter, CType(resources.GetObject("grpParameter.ShowHelp"), Boolean))
        Me.grpParameter.TabStop = False
        '
        'TableParam
        '
        resources.ApplyResources(Me.TableParam, "TableParam")
        Me.TableParam.Controls.Add(Me.cmbTextCaseSensitive, 1, 4)
        Me.TableParam.Controls.Add(Me.labCaseSensitive, 0, 4)
        Me.TableParam.Controls.Add(Me.labRenameString, 0, 0)
        Me.TableParam.Controls.Add(Me.txtRenameString, 1, 0)
        Me.TableParam.Controls.Add(Me.chkDublettes, 2, 4)
        Me.TableParam.Controls.Add(Me.labExifDateTimeOriginal, 0, 1)
        Me.TableParam.Controls.Add(Me.cmbExif, 1, 1)
        Me.TableParam.Controls.Add(Me.labNumbers, 0, 2)
        Me.TableParam.Controls.Add(Me.cmbNumbers, 1, 2)
        Me.TableParam.Controls.Add(Me.labTextReplace, 0, 3)
        Me.TableParam.Controls.Add(Me.cmbTextReplace, 1, 3)
        Me.TableParam.Controls.Add(Me.txtTextSource, 2, 3)
        Me.TableParam.Controls.Add(Me.labLfdNr, 2, 2)
        Me.TableParam.Controls.Add(Me.txtTextReplace, 3, 3)
        Me.TableParam.Controls.Add(Me.numLfdNr, 3, 2)
        Me.TableParam.Name = "TableParam"
        Me.HelpProvider.SetShowHelp(Me.TableParam, CType(resources.GetObject("TableParam.ShowHelp"), Boolean))
        '
        'cmbTextCaseSensitive
        '
        resources.ApplyResources(Me.cmbTextCaseSensitive, "cmbTextCaseSensitive")
        Me.cmbTextCaseSensitive.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTextCaseSensitive.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbTextCaseSensitive, resources.GetString("cmbTextCaseSensitive.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbTextCaseSensitive, CType(resources.GetObject("cmbTextCaseSensitive.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbTextCaseSensitive.Items.AddRange(New Object() {resources.GetString("cmbTextCaseSensitive.Items"), resources.GetString("cmbTextCaseSensitive.Items1"), resources.GetString("cmbTextCaseSensitive.Items2"), resources.GetString("cmbTextCaseSensitive.Items3")})
        Me.cmbTextCaseSensitive.Name = "cmbTextCaseSensitive"
        Me.HelpProvider.SetShowHelp(Me.cmbTextCaseSensitive, CType(resources.GetObject("cmbTextCaseSensitive.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbTextCaseSensitive, resources.GetString("cmbTextCaseSensitive.ToolTip"))
        '
        'labCaseSensitive
        '
        resources.ApplyResources(Me.labCaseSensitive, "labCaseSensitive")
        Me.HelpProvider.SetHelpKeyword(Me.labCaseSensitive, resources.GetString("labCaseSensitive.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labCaseSensitive, CType(resources.GetObject("labCaseSensitive.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labCaseSensitive.Name = "labCaseSensitive"
        Me.HelpProvider.SetShowHelp(Me.labCaseSensitive, CType(resources.GetObject("labCaseSensitive.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labCaseSensitive, resources.GetString("labCaseSensitive.ToolTip"))
        '
        'labRenameString
        '
        resources.ApplyResources(Me.labRenameString, "labRenameString")
        Me.labRenameString.Name = "labRenameString"
        Me.HelpProvider.SetShowHelp(Me.labRenameString, CType(resources.GetObject("labRenameString.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labRenameString, resources.GetString("labRenameString.ToolTip"))
        '
        'txtRenameString
        '
        Me.TableParam.SetColumnSpan(Me.txtRenameString, 3)
        resources.ApplyResources(Me.txtRenameString, "txtRenameString")
        Me.HelpProvider.SetHelpKeyword(Me.txtRenameString, resources.GetString("txtRenameString.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtRenameString, CType(resources.GetObject("txtRenameString.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtRenameString.Name = "txtRenameString"
        Me.HelpProvider.SetShowHelp(Me.txtRenameString, CType(resources.GetObject("txtRenameString.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtRenameString, resources.GetString("txtRenameString.ToolTip"))
        '
        'chkDublettes
        '
        resources.ApplyResources(Me.chkDublettes, "chkDublettes")
        Me.chkDublettes.Checked = True
        Me.chkDublettes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TableParam.SetColumnSpan(Me.chkDublettes, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkDublettes, resources.GetString("chkDublettes.HelpKeyword"))
        Me.chkDublettes.Name = "chkDublettes"
        Me.HelpProvider.SetShowHelp(Me.chkDublettes, CType(resources.GetObject("chkDublettes.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkDublettes, resources.GetString("chkDublettes.ToolTip"))
        Me.chkDublettes.UseVisualStyleBackColor = True
        '
        'labExifDateTimeOriginal
        '
        resources.ApplyResources(Me.labExifDateTimeOriginal, "labExifDateTimeOriginal")
        Me.HelpProvider.SetHelpKeyword(Me.labExifDateTimeOriginal, resources.GetString("labExifDateTimeOriginal.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labExifDateTimeOriginal, CType(resources.GetObject("labExifDateTimeOriginal.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labExifDateTimeOriginal.Name = "labExifDateTimeOriginal"
        Me.HelpProvider.SetShowHelp(Me.labExifDateTimeOriginal, CType(resources.GetObject("labExifDateTimeOriginal.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labExifDateTimeOriginal, resources.GetString("labExifDateTimeOriginal.ToolTip"))
        '
        'cmbExif
        '
        resources.ApplyResources(Me.cmbExif, "cmbExif")
        Me.cmbExif.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExif.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbExif, resources.GetString("cmbExif.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbExif, CType(resources.GetObject("cmbExif.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbExif.Items.AddRange(New Object() {resources.GetString("cmbExif.Items"), resources.GetString("cmbExif.Items1"), resources.GetString("cmbExif.Items2"), resources.GetString("cmbExif.Items3"), resources.GetString("cmbExif.Items4"), resources.GetString("cmbExif.Items5"), resources.GetString("cmbExif.Items6"), resources.GetString("cmbExif.Items7"), resources.GetString("cmbExif.Items8"), resources.GetString("cmbExif.Items9"), resources.GetString("cmbExif.Items10"), resources.GetString("cmbExif.Items11"), resources.GetString("cmbExif.Items12"), resources.GetString("cmbExif.Items13"), resources.GetString("cmbExif.Items14"), resources.GetString("cmbExif.Items15"), resources.GetString("cmbExif.Items16"), resources.GetString("cmbExif.Items17"), resources.GetString("cmbExif.Items18"), resources.GetString("cmbExif.Items19"), resources.GetString("cmbExif.Items20"), resources.GetString("cmbExif.Items21"), resources.GetString("cmbExif.Items22"), resources.GetString("cmbExif.Items23"), resources.GetString("cmbExif.Items24"), resources.GetString("cmbExif.Items25"), resources.GetString("cmbExif.Items26"), resources.GetString("cmbExif.Items27"), resources.GetString("cmbExif.Items28"), resources.GetString("cmbExif.Items29"), resources.GetString("cmbExif.Items30"), resources.GetString("cmbExif.Items31"), resources.GetString("cmbExif.Items32"), resources.GetString("cmbExif.Items33"), resources.GetString("cmbExif.Items34")})
        Me.cmbExif.Name = "cmbExif"
        Me.HelpProvider.SetShowHelp(Me.cmbExif, CType(resources.GetObject("cmbExif.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbExif, resources.GetString("cmbExif.ToolTip"))
        '
        'labNumbers
        '
        resources.ApplyResources(Me.labNumbers, "labNumbers")
        Me.HelpProvider.SetHelpKeyword(Me.labNumbers, resources.GetString("labNumbers.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labNumbers, CType(resources.GetObject("labNumbers.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labNumbers.Name = "labNumbers"
        Me.HelpProvider.SetShowHelp(Me.labNumbers, CType(resources.GetObject("labNumbers.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labNumbers, resources.GetString("labNumbers.ToolTip"))
        '
        'cmbNumbers
        '
        resources.ApplyResources(Me.cmbNumbers, "cmbNumbers")
        Me.cmbNumbers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNumbers.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbNumbers, resources.GetString("cmbNumbers.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbNumbers, CType(resources.GetObject("cmbNumbers.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbNumbers.Items.AddRange(New Object() {resources.GetString("cmbNumbers.Items"), resources.GetString("cmbNumbers.Items1"), resources.GetString("cmbNumbers.Items2"), resources.GetString("cmbNumbers.Items3"), resources.GetString("cmbNumbers.Items4"), resources.GetString("cmbNumbers.Items5")})
        Me.cmbNumbers.Name = "cmbNumbers"
        Me.HelpProvider.SetShowHelp(Me.cmbNumbers, CType(resources.GetObject("cmbNumbers.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbNumbers, resources.GetString("cmbNumbers.ToolTip"))
        '
        'labTextReplace
        '
        resources.ApplyResources(Me.labTextReplace, "labTextReplace")
        Me.HelpProvider.SetHelpKeyword(Me.labTextReplace, resources.GetString("labTextReplace.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labTextReplace, CType(resources.GetObject("labTextReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labTextReplace.Name = "labTextReplace"
        Me.HelpProvider.SetShowHelp(Me.labTextReplace, CType(resources.GetObject("labTextReplace.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labTextReplace, resources.GetString("labTextReplace.ToolTip"))
        '
        'cmbTextReplace
        '
        resources.ApplyResources(Me.cmbTextReplace, "cmbTextReplace")
        Me.cmbTextReplace.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTextReplace.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbTextReplace, resources.GetString("cmbTextReplace.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbTextReplace, CType(resources.GetObject("cmbTextReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbTextReplace.Items.AddRange(New Object() {resources.GetString("cmbTextReplace.Items"), resources.GetString("cmbTextReplace.Items1"), resources.GetString("cmbTextReplace.Items2")})
        Me.cmbTextReplace.Name = "cmbTextReplace"
        Me.HelpProvider.SetShowHelp(Me.cmbTextReplace, CType(resources.GetObject("cmbTextReplace.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbTextReplace, resources.GetString("cmbTextReplace.ToolTip"))
        '
        'txtTextSource
        '
        resources.ApplyResources(Me.txtTextSource, "txtTextSource")
        Me.HelpProvider.SetHelpKeyword(Me.txtTextSource, resources.GetString("txtTextSource.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtTextSource, CType(resources.GetObject("txtTextSource.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtTextSource.Name = "txtTextSource"
        Me.HelpProvider.SetShowHelp(Me.txtTextSource, CType(resources.GetObject("txtTextSource.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtTextSource, resources.GetString("txtTextSource.ToolTip"))
        '
        'labLfdNr
        '
        resources.ApplyResources(Me.labLfdNr, "labLfdNr")
        Me.HelpProvider.SetHelpKeyword(Me.labLfdNr, resources.GetString("labLfdNr.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labLfdNr, CType(resources.GetObject("labLfdNr.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labLfdNr.Name = "labLfdNr"
        Me.HelpProvider.SetShowHelp(Me.labLfdNr, CType(resources.GetObject("labLfdNr.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labLfdNr, resources.GetString("labLfdNr.ToolTip"))
        '
        'txtTextReplace
        '
        resources.ApplyResources(Me.txtTextReplace, "txtTextReplace")
        Me.HelpProvider.SetHelpKeyword(Me.txtTextReplace, resources.GetString("txtTextReplace.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtTextReplace, CType(resources.GetObject("txtTextReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtTextReplace.Name = "txtTextReplace"
        Me.HelpProvider.SetShowHelp(Me.txtTextReplace, CType(resources.GetObject("txtTextReplace.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtTextReplace, resources.GetString("txtTextReplace.ToolTip"))
        '
        'numLfdNr
        '
        resources.ApplyResources(Me.numLfdNr, "numLfdNr")
        Me.HelpProvider.SetHelpKeyword(Me.numLfdNr, resources.GetString("numLfdNr.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numLfdNr, CType(resources.GetObject("numLfdNr.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numLfdNr.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.numLfdNr.Name = "numLfdNr"
        Me.HelpProvider.SetShowHelp(Me.numLfdNr, CType(resources.GetObject("numLfdNr.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numLfdNr, resources.GetString("numLfdNr.ToolTip"))
        Me.numLfdNr.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'grpFavorite
        '
        Me.grpFavorite.Controls.Add(Me.TableFavorite)
        resources.ApplyResources(Me.grpFavorite, "grpFavorite")
        Me.HelpProvider.SetHelpKeyword(Me.grpFavorite, resources.GetString("grpFavorite.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpFavorite, CType(resources.GetObject("grpFavorite.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpFavorite.Name = "grpFavorite"
        Me.HelpProvider.SetShowHelp(Me.grpFavorite, CType(resources.GetObject("grpFavorite.ShowHelp"), Boolean))
        Me.grpFavorite.TabStop = False
        '
        'TableFavorite
        '
        resources.ApplyResources(Me.TableFavorite, "TableFavorite")
        Me.TableFavorite.Controls.Add(Me.lstFavorite, 0, 1)
        Me.TableFavorite.Controls.Add(Me.cmdBatchDown, 4, 0)
        Me.TableFavorite.Controls.Add(Me.cmdBatchUp, 3, 0)
        Me.TableFavorite.Controls.Add(Me.btnFavoritesDel, 2, 0)
        Me.TableFavorite.Controls.Add(Me.btnFavoriteAdd, 1, 0)
        Me.TableFavorite.Controls.Add(Me.txtFavorite, 0, 0)
        Me.TableFavorite.Name = "TableFavorite"
        Me.HelpProvider.SetShowHelp(Me.TableFavorite, CType(resources.GetObject("TableFavorite.ShowHelp"), Boolean))
        '
        'lstFavorite
        '
        Me.TableFavorite.SetColumnSpan(Me.lstFavorite, 5)
        Me.lstFavorite.DisplayMember = "TEXT"
        resources.ApplyResources(Me.lstFavorite, "lstFavorite")
        Me.lstFavorite.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstFavorite.FormattingEnabled = True
        Me.lstFavorite.Name = "lstFavorite"
        Me.lstFavorite.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.HelpProvider.SetShowHelp(Me.lstFavorite, CType(resources.GetObject("lstFavorite.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.lstFavorite, resources.GetString("lstFavorite.ToolTip"))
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
        'txtFavorite
        '
        resources.ApplyResources(Me.txtFavorite, "txtFavorite")
        Me.HelpProvider.SetHelpKeyword(Me.txtFavorite, resources.GetString("txtFavorite.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtFavorite, CType(resources.GetObject("txtFavorite.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtFavorite.Name = "txtFavorite"
        Me.HelpProvider.SetShowHelp(Me.txtFavorite, CType(resources.GetObject("txtFavorite.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtFavorite, resources.GetString("txtFavorite.ToolTip"))
        '
        'StatusLine
        '
        Me.TableMain.SetColumnSpan(Me.StatusLine, 2)
        resources.ApplyResources(Me.StatusLine, "StatusLine")
        Me.StatusLine.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Status, Me.StatusFehler, Me.Progress})
        Me.StatusLine.Name = "StatusLine"
        Me.HelpProvider.SetShowHelp(Me.StatusLine, CType(resources.GetObject("StatusLine.ShowHelp"), Boolean))
        Me.StatusLine.ShowItemToolTips = True
        '
        'Status
        '
        resources.ApplyResources(Me.Status, "Status")
        Me.Status.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.Status.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.Status.Margin = New System.Windows.Forms.Padding(1, 2, 1, 1)
        Me.Status.Name = "Status"
        '
        'StatusFehler
        '
        Me.StatusFehler.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusFehler.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.StatusFehler.Margin = New System.Windows.Forms.Padding(1, 2, 1, 1)
        Me.StatusFehler.Name = "StatusFehler"
        resources.ApplyResources(Me.StatusFehler, "StatusFehler")
        Me.StatusFehler.Spring = True
        '
        'Progress
        '
        Me.Progress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.Progress, "Progress")
        Me.Progress.AutoToolTip = True
        Me.Progress.Name = "Progress"
        '
        'Timer
        '
        Me.Timer.Interval = 2000
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.FillWeight = 50.0!
        resources.ApplyResources(Me.DataGridViewTextBoxColumn1, "DataGridViewTextBoxColumn1")
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.FillWeight = 50.0!
        resources.ApplyResources(Me.DataGridViewTextBoxColumn2, "DataGridViewTextBoxColumn2")
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'dlgRename
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.TableMain)
        Me.MinimizeBox = False
        Me.Name = "dlgRename"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.TableButton.ResumeLayout(False)
        Me.TableMain.ResumeLayout(False)
        Me.TableMain.PerformLayout()
        Me.grpList.ResumeLayout(False)
        CType(Me.gridFileList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpFile.ResumeLayout(False)
        Me.grpFile.PerformLayout()
        Me.TableFile.ResumeLayout(False)
        Me.TableFile.PerformLayout()
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableMarker.ResumeLayout(False)
        Me.TableMarker.PerformLayout()
        Me.grpParameter.ResumeLayout(False)
        Me.grpParameter.PerformLayout()
        Me.TableParam.ResumeLayout(False)
        Me.TableParam.PerformLayout()
        CType(Me.numLfdNr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpFavorite.ResumeLayout(False)
        Me.TableFavorite.ResumeLayout(False)
        Me.TableFavorite.PerformLayout()
        Me.StatusLine.ResumeLayout(False)
        Me.StatusLine.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableButton As TableLayoutPanel
    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents TableMain As TableLayoutPanel
    Friend WithEvents grpList As GroupBox
    Friend WithEvents gridFileList As DataGridView
    Friend WithEvents grpFile As GroupBox
    Friend WithEvents TableFile As TableLayoutPanel
    Friend WithEvents picImage As PictureBox
    Friend WithEvents labPictureSize As Label
    Friend WithEvents txtPictureSize As TextBox
    Friend WithEvents labFileSize As Label
    Friend WithEvents txtFileSize As TextBox
    Friend WithEvents labChangeTime As Label
    Friend WithEvents txtChangeTime As TextBox
    Friend WithEvents TableMarker As TableLayoutPanel
    Friend WithEvents staExif As Label
    Friend WithEvents staIPTC As Label
    Friend WithEvents grpParameter As GroupBox
    Friend WithEvents TableParam As TableLayoutPanel
    Friend WithEvents labRenameString As Label
    Friend WithEvents txtRenameString As TextBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents labExifDateTimeOriginal As Label
    Friend WithEvents txtTextReplace As TextBox
    Friend WithEvents labTextReplace As Label
    Friend WithEvents cmbTextReplace As ComboBox
    Friend WithEvents txtTextSource As TextBox
    Friend WithEvents cmbTextCaseSensitive As ComboBox
    Friend WithEvents labCaseSensitive As Label
    Friend WithEvents cmbNumbers As ComboBox
    Friend WithEvents cmbExif As ComboBox
    Friend WithEvents labNumbers As Label
    Friend WithEvents labLfdNr As Label
    Friend WithEvents numLfdNr As NumericUpDown
    Friend WithEvents chkDublettes As CheckBox
    Friend WithEvents grpFavorite As GroupBox
    Friend WithEvents TableFavorite As TableLayoutPanel
    Friend WithEvents lstFavorite As ListBox
    Friend WithEvents btnFavoriteAdd As Button
    Friend WithEvents btnFavoritesDel As Button
    Friend WithEvents cmdBatchUp As Button
    Friend WithEvents cmdBatchDown As Button
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents txtFavorite As TextBox
    Friend WithEvents StatusLine As StatusStrip
    Friend WithEvents StatusFehler As ToolStripStatusLabel
    Friend WithEvents Status As ToolStripStatusLabel
    Friend WithEvents Progress As ToolStripProgressBar
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents Original As DataGridViewTextBoxColumn
    Friend WithEvents Renamed As DataGridViewTextBoxColumn
End Class
