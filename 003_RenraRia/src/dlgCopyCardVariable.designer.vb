<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgCopyCardVariable
    Inherits System.Windows.Forms.Form

#Region "Windows-Formularprojektionscode"
    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgCopyCardVariable))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.grpParameter = New System.Windows.Forms.GroupBox()
        Me.TableParam = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbDirectories = New System.Windows.Forms.ComboBox()
        Me.labDirectory = New System.Windows.Forms.Label()
        Me.txtFileExt = New System.Windows.Forms.TextBox()
        Me.labRenameString = New System.Windows.Forms.Label()
        Me.txtRenameString = New System.Windows.Forms.TextBox()
        Me.labParam = New System.Windows.Forms.Label()
        Me.btnDirectory = New System.Windows.Forms.Button()
        Me.cmbParam = New System.Windows.Forms.ComboBox()
        Me.cmbExt = New System.Windows.Forms.ComboBox()
        Me.cmbExif = New System.Windows.Forms.ComboBox()
        Me.labExifDateTimeOriginal = New System.Windows.Forms.Label()
        Me.labNumbers = New System.Windows.Forms.Label()
        Me.labTextReplace = New System.Windows.Forms.Label()
        Me.cmbTextReplace = New System.Windows.Forms.ComboBox()
        Me.cmbNumbers = New System.Windows.Forms.ComboBox()
        Me.txtTextSource = New System.Windows.Forms.TextBox()
        Me.labCaseSensitive = New System.Windows.Forms.Label()
        Me.txtTextReplace = New System.Windows.Forms.TextBox()
        Me.cmbTextCaseSensitive = New System.Windows.Forms.ComboBox()
        Me.grpFavorite = New System.Windows.Forms.GroupBox()
        Me.TableFavorite = New System.Windows.Forms.TableLayoutPanel()
        Me.lstFavorite = New System.Windows.Forms.ListBox()
        Me.cmdFavoriteDown = New System.Windows.Forms.Button()
        Me.cmdFavoriteUp = New System.Windows.Forms.Button()
        Me.btnFavoritesDel = New System.Windows.Forms.Button()
        Me.btnFavoriteAdd = New System.Windows.Forms.Button()
        Me.txtFavorite = New System.Windows.Forms.TextBox()
        Me.grpFileExample = New System.Windows.Forms.GroupBox()
        Me.tlpExample = New System.Windows.Forms.TableLayoutPanel()
        Me.btnExampleExplore = New System.Windows.Forms.Button()
        Me.lstExample = New System.Windows.Forms.ListBox()
        Me.txtExample = New System.Windows.Forms.TextBox()
        Me.btnExampleAdd = New System.Windows.Forms.Button()
        Me.btnExampleDelete = New System.Windows.Forms.Button()
        Me.grpResult = New System.Windows.Forms.GroupBox()
        Me.tlpResult = New System.Windows.Forms.TableLayoutPanel()
        Me.numIndex = New System.Windows.Forms.NumericUpDown()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Cancel_Button = New ColorButton()
        Me.OK_Button = New ColorButton()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMaster.SuspendLayout()
        Me.grpParameter.SuspendLayout()
        Me.TableParam.SuspendLayout()
        Me.grpFavorite.SuspendLayout()
        Me.TableFavorite.SuspendLayout()
        Me.grpFileExample.SuspendLayout()
        Me.tlpExample.SuspendLayout()
        Me.grpResult.SuspendLayout()
        Me.tlpResult.SuspendLayout()
        CType(Me.numIndex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.grpParameter, 0, 2)
        Me.tlpMaster.Controls.Add(Me.grpFavorite, 1, 0)
        Me.tlpMaster.Controls.Add(Me.grpFileExample, 0, 0)
        Me.tlpMaster.Controls.Add(Me.grpResult, 0, 1)
        Me.tlpMaster.Controls.Add(Me.TableLayoutPanel1, 0, 3)
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        '
        'grpParameter
        '
        resources.ApplyResources(Me.grpParameter, "grpParameter")
        Me.tlpMaster.SetColumnSpan(Me.grpParameter, 3)
        Me.grpParameter.Controls.Add(Me.TableParam)
        Me.grpParameter.Name = "grpParameter"
        Me.HelpProvider.SetShowHelp(Me.grpParameter, CType(resources.GetObject("grpParameter.ShowHelp"), Boolean))
        Me.grpParameter.TabStop = False
        '
        'TableParam
        '
        resources.ApplyResources(Me.TableParam, "TableParam")
        Me.TableParam.Controls.Add(Me.cmbDirectories, 1, 2)
        Me.TableParam.Controls.Add(Me.labDirectory, 0, 2)
        Me.TableParam.Controls.Add(Me.txtFileExt, 2, 1)
        Me.TableParam.Controls.Add(Me.labRenameString, 0, 0)
        Me.TableParam.Controls.Add(Me.txtRenameString, 1, 0)
        Me.TableParam.Controls.Add(Me.labParam, 0, 1)
        Me.TableParam.Controls.Add(Me.btnDirectory, 3, 2)
        Me.TableParam.Controls.Add(Me.cmbParam, 3, 1)
        Me.TableParam.Controls.Add(Me.cmbExt, 1, 1)
        Me.TableParam.Controls.Add(Me.cmbExif, 1, 3)
        Me.TableParam.Controls.Add(Me.labExifDateTimeOriginal, 0, 3)
        Me.TableParam.Controls.Add(Me.labNumbers, 0, 4)
        Me.TableParam.Controls.Add(Me.labTextReplace, 0, 5)
        Me.TableParam.Controls.Add(Me.cmbTextReplace, 1, 5)
        Me.TableParam.Controls.Add(Me.cmbNumbers, 1, 4)
        Me.TableParam.Controls.Add(Me.txtTextSource, 2, 5)
        Me.TableParam.Controls.Add(Me.labCaseSensitive, 2, 4)
        Me.TableParam.Controls.Add(Me.txtTextReplace, 3, 5)
        Me.TableParam.Controls.Add(Me.cmbTextCaseSensitive, 3, 4)
        Me.TableParam.Name = "TableParam"
        Me.HelpProvider.SetShowHelp(Me.TableParam, CType(resources.GetObject("TableParam.ShowHelp"), Boolean))
        '
        'cmbDirectories
        '
        resources.ApplyResources(Me.cmbDirectories, "cmbDirectories")
        Me.TableParam.SetColumnSpan(Me.cmbDirectories, 2)
        Me.cmbDirectories.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDirectories.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbDirectories, resources.GetString("cmbDirectories.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbDirectories, CType(resources.GetObject("cmbDirectories.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbDirectories.Items.AddRange(New Object() {resources.GetString("cmbDirectories.Items"), resources.GetString("cmbDirectories.Items1"), resources.GetString("cmbDirectories.Items2")})
        Me.cmbDirectories.Name = "cmbDirectories"
        Me.HelpProvider.SetShowHelp(Me.cmbDirectories, CType(resources.GetObject("cmbDirectories.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbDirectories, resources.GetString("cmbDirectories.ToolTip"))
        '
        'labDirectory
        '
        resources.ApplyResources(Me.labDirectory, "labDirectory")
        Me.labDirectory.Name = "labDirectory"
        Me.HelpProvider.SetShowHelp(Me.labDirectory, CType(resources.GetObject("labDirectory.ShowHelp"), Boolean))
        '
        'txtFileExt
        '
        resources.ApplyResources(Me.txtFileExt, "txtFileExt")
        Me.HelpProvider.SetHelpKeyword(Me.txtFileExt, resources.GetString("txtFileExt.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtFileExt, CType(resources.GetObject("txtFileExt.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtFileExt.Name = "txtFileExt"
        Me.HelpProvider.SetShowHelp(Me.txtFileExt, CType(resources.GetObject("txtFileExt.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtFileExt, resources.GetString("txtFileExt.ToolTip"))
        '
        'labRenameString
        '
        resources.ApplyResources(Me.labRenameString, "labRenameString")
        Me.labRenameString.Name = "labRenameString"
        Me.HelpProvider.SetShowHelp(Me.labRenameString, CType(resources.GetObject("labRenameString.ShowHelp"), Boolean))
        '
        'txtRenameString
        '
        Me.TableParam.SetColumnSpan(Me.txtRenameString, 3)
        resources.ApplyResources(Me.txtRenameString, "txtRenameString")
        Me.HelpProvider.SetHelpKeyword(Me.txtRenameString, resources.GetString("txtRenameString.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtRenameString, CType(resources.GetObject("txtRenameString.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtRenameString.HideSelection = False
        Me.txtRenameString.Name = "txtRenameString"
        Me.HelpProvider.SetShowHelp(Me.txtRenameString, CType(resources.GetObject("txtRenameString.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtRenameString, resources.GetString("txtRenameString.ToolTip"))
        '
        'labParam
        '
        resources.ApplyResources(Me.labParam, "labParam")
        Me.labParam.Name = "labParam"
        Me.HelpProvider.SetShowHelp(Me.labParam, CType(resources.GetObject("labParam.ShowHelp"), Boolean))
        '
        'btnDirectory
        '
        resources.ApplyResources(Me.btnDirectory, "btnDirectory")
        Me.btnDirectory.AutoEllipsis = True
        Me.HelpProvider.SetHelpKeyword(Me.btnDirectory, resources.GetString("btnDirectory.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnDirectory, CType(resources.GetObject("btnDirectory.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnDirectory.Image = Global.My.Resources.GraphicFiles.Folder
        Me.btnDirectory.Name = "btnDirectory"
        Me.HelpProvider.SetShowHelp(Me.btnDirectory, CType(resources.GetObject("btnDirectory.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnDirectory, resources.GetString("btnDirectory.ToolTip"))
        Me.btnDirectory.UseVisualStyleBackColor = True
        '
        'cmbParam
        '
        resources.ApplyResources(Me.cmbParam, "cmbParam")
        Me.cmbParam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbParam.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbParam, resources.GetString("cmbParam.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbParam, CType(resources.GetObject("cmbParam.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbParam.Items.AddRange(New Object() {resources.GetString("cmbParam.Items"), resources.GetString("cmbParam.Items1")})
        Me.cmbParam.Name = "cmbParam"
        Me.HelpProvider.SetShowHelp(Me.cmbParam, CType(resources.GetObject("cmbParam.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbParam, resources.GetString("cmbParam.ToolTip"))
        '
        'cmbExt
        '
        resources.ApplyResources(Me.cmbExt, "cmbExt")
        Me.cmbExt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExt.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbExt, resources.GetString("cmbExt.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbExt, CType(resources.GetObject("cmbExt.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbExt.Name = "cmbExt"
        Me.HelpProvider.SetShowHelp(Me.cmbExt, CType(resources.GetObject("cmbExt.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbExt, resources.GetString("cmbExt.ToolTip"))
        '
        'cmbExif
        '
        resources.ApplyResources(Me.cmbExif, "cmbExif")
        Me.TableParam.SetColumnSpan(Me.cmbExif, 3)
        Me.cmbExif.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExif.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbExif, resources.GetString("cmbExif.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbExif, CType(resources.GetObject("cmbExif.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbExif.Items.AddRange(New Object() {resources.GetString("cmbExif.Items"), resources.GetString("cmbExif.Items1"), resources.GetString("cmbExif.Items2"), resources.GetString("cmbExif.Items3"), resources.GetString("cmbExif.Items4"), resources.GetString("cmbExif.Items5"), resources.GetString("cmbExif.Items6"), resources.GetString("cmbExif.Items7"), resources.GetString("cmbExif.Items8"), resources.GetString("cmbExif.Items9"), resources.GetString("cmbExif.Items10"), resources.GetString("cmbExif.Items11"), resources.GetString("cmbExif.Items12"), resources.GetString("cmbExif.Items13"), resources.GetString("cmbExif.Items14"), resources.GetString("cmbExif.Items15"), resources.GetString("cmbExif.Items16"), resources.GetString("cmbExif.Items17"), resources.GetString("cmbExif.Items18"), resources.GetString("cmbExif.Items19"), resources.GetString("cmbExif.Items20"), resources.GetString("cmbExif.Items21"), resources.GetString("cmbExif.Items22"), resources.GetString("cmbExif.Items23"), resources.GetString("cmbExif.Items24"), resources.GetString("cmbExif.Items25"), resources.GetString("cmbExif.Items26"), resources.GetString("cmbExif.Items27"), resources.GetString("cmbExif.Items28"), resources.GetString("cmbExif.Items29")})
        Me.cmbExif.Name = "cmbExif"
        Me.HelpProvider.SetShowHelp(Me.cmbExif, CType(resources.GetObject("cmbExif.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbExif, resources.GetString("cmbExif.ToolTip"))
        '
        'labExifDateTimeOriginal
        '
        resources.ApplyResources(Me.labExifDateTimeOriginal, "labExifDateTimeOriginal")
        Me.labExifDateTimeOriginal.Name = "labExifDateTimeOriginal"
        Me.HelpProvider.SetShowHelp(Me.labExifDateTimeOriginal, CType(resources.GetObject("labExifDateTimeOriginal.ShowHelp"), Boolean))
        '
        'labNumbers
        '
        resources.ApplyResources(Me.labNumbers, "labNumbers")
        Me.labNumbers.Name = "labNumbers"
        Me.HelpProvider.SetShowHelp(Me.labNumbers, CType(resources.GetObject("labNumbers.ShowHelp"), Boolean))
        '
        'labTextReplace
        '
        resources.ApplyResources(Me.labTextReplace, "labTextReplace")
        Me.labTextReplace.Name = "labTextReplace"
        Me.HelpProvider.SetShowHelp(Me.labTextReplace, CType(resources.GetObject("labTextReplace.ShowHelp"), Boolean))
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
        'txtTextSource
        '
        resources.ApplyResources(Me.txtTextSource, "txtTextSource")
        Me.HelpProvider.SetHelpKeyword(Me.txtTextSource, resources.GetString("txtTextSource.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtTextSource, CType(resources.GetObject("txtTextSource.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtTextSource.HideSelection = False
        Me.txtTextSource.Name = "txtTextSource"
        Me.HelpProvider.SetShowHelp(Me.txtTextSource, CType(resources.GetObject("txtTextSource.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtTextSource, resources.GetString("txtTextSource.ToolTip"))
        '
        'labCaseSensitive
        '
        resources.ApplyResources(Me.labCaseSensitive, "labCaseSensitive")
        Me.labCaseSensitive.Name = "labCaseSensitive"
        Me.HelpProvider.SetShowHelp(Me.labCaseSensitive, CType(resources.GetObject("labCaseSensitive.ShowHelp"), Boolean))
        '
        'txtTextReplace
        '
        resources.ApplyResources(Me.txtTextReplace, "txtTextReplace")
        Me.HelpProvider.SetHelpKeyword(Me.txtTextReplace, resources.GetString("txtTextReplace.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtTextReplace, CType(resources.GetObject("txtTextReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtTextReplace.HideSelection = False
        Me.txtTextReplace.Name = "txtTextReplace"
        Me.HelpProvider.SetShowHelp(Me.txtTextReplace, CType(resources.GetObject("txtTextReplace.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtTextReplace, resources.GetString("txtTextReplace.ToolTip"))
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
        'grpFavorite
        '
        resources.ApplyResources(Me.grpFavorite, "grpFavorite")
        Me.tlpMaster.SetColumnSpan(Me.grpFavorite, 2)
        Me.grpFavorite.Controls.Add(Me.TableFavorite)
        Me.grpFavorite.Name = "grpFavorite"
        Me.HelpProvider.SetShowHelp(Me.grpFavorite, CType(resources.GetObject("grpFavorite.ShowHelp"), Boolean))
        Me.grpFavorite.TabStop = False
        '
        'TableFavorite
        '
        resources.ApplyResources(Me.TableFavorite, "TableFavorite")
        Me.TableFavorite.Controls.Add(Me.lstFavorite, 0, 1)
        Me.TableFavorite.Controls.Add(Me.cmdFavoriteDown, 4, 0)
        Me.TableFavorite.Controls.Add(Me.cmdFavoriteUp, 3, 0)
        Me.TableFavorite.Controls.Add(Me.btnFavoritesDel, 2, 0)
        Me.TableFavorite.Controls.Add(Me.btnFavoriteAdd, 1, 0)
        Me.TableFavorite.Controls.Add(Me.txtFavorite, 0, 0)
        Me.TableFavorite.Name = "TableFavorite"
        Me.HelpProvider.SetShowHelp(Me.TableFavorite, CType(resources.GetObject("TableFavorite.ShowHelp"), Boolean))
        '
        'lstFavorite
        '
        resources.ApplyResources(Me.lstFavorite, "lstFavorite")
        Me.TableFavorite.SetColumnSpan(Me.lstFavorite, 5)
        Me.lstFavorite.DisplayMember = "Value"
        Me.lstFavorite.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstFavorite.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstFavorite, resources.GetString("lstFavorite.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstFavorite, CType(resources.GetObject("lstFavorite.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lstFavorite.Name = "lstFavorite"
        Me.lstFavorite.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.HelpProvider.SetShowHelp(Me.lstFavorite, CType(resources.GetObject("lstFavorite.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.lstFavorite, resources.GetString("lstFavorite.ToolTip"))
        '
        'cmdFavoriteDown
        '
        resources.ApplyResources(Me.cmdFavoriteDown, "cmdFavoriteDown")
        Me.HelpProvider.SetHelpKeyword(Me.cmdFavoriteDown, resources.GetString("cmdFavoriteDown.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdFavoriteDown, CType(resources.GetObject("cmdFavoriteDown.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmdFavoriteDown.Name = "cmdFavoriteDown"
        Me.HelpProvider.SetShowHelp(Me.cmdFavoriteDown, CType(resources.GetObject("cmdFavoriteDown.ShowHelp"), Boolean))
        Me.cmdFavoriteDown.TabStop = False
        Me.ToolTip.SetToolTip(Me.cmdFavoriteDown, resources.GetString("cmdFavoriteDown.ToolTip"))
        Me.cmdFavoriteDown.UseVisualStyleBackColor = True
        '
        'cmdFavoriteUp
        '
        resources.ApplyResources(Me.cmdFavoriteUp, "cmdFavoriteUp")
        Me.HelpProvider.SetHelpKeyword(Me.cmdFavoriteUp, resources.GetString("cmdFavoriteUp.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdFavoriteUp, CType(resources.GetObject("cmdFavoriteUp.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmdFavoriteUp.Name = "cmdFavoriteUp"
        Me.HelpProvider.SetShowHelp(Me.cmdFavoriteUp, CType(resources.GetObject("cmdFavoriteUp.ShowHelp"), Boolean))
        Me.cmdFavoriteUp.TabStop = False
        Me.ToolTip.SetToolTip(Me.cmdFavoriteUp, resources.GetString("cmdFavoriteUp.ToolTip"))
        Me.cmdFavoriteUp.UseVisualStyleBackColor = True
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
        Me.btnFavoriteAdd.Image = Global.My.Resources.GraphicFiles.ArrowGreenRight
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
        'grpFileExample
        '
        resources.ApplyResources(Me.grpFileExample, "grpFileExample")
        Me.grpFileExample.Controls.Add(Me.tlpExample)
        Me.grpFileExample.Name = "grpFileExample"
        Me.HelpProvider.SetShowHelp(Me.grpFileExample, CType(resources.GetObject("grpFileExample.ShowHelp"), Boolean))
        Me.grpFileExample.TabStop = False
        '
        'tlpExample
        '
        resources.ApplyResources(Me.tlpExample, "tlpExample")
        Me.tlpExample.Controls.Add(Me.btnExampleExplore, 1, 0)
        Me.tlpExample.Controls.Add(Me.lstExample, 0, 1)
        Me.tlpExample.Controls.Add(Me.txtExample, 0, 0)
        Me.tlpExample.Controls.Add(Me.btnExampleAdd, 2, 0)
        Me.tlpExample.Controls.Add(Me.btnExampleDelete, 2, 1)
        Me.tlpExample.Name = "tlpExample"
        Me.HelpProvider.SetShowHelp(Me.tlpExample, CType(resources.GetObject("tlpExample.ShowHelp"), Boolean))
        '
        'btnExampleExplore
        '
        resources.ApplyResources(Me.btnExampleExplore, "btnExampleExplore")
        Me.HelpProvider.SetHelpKeyword(Me.btnExampleExplore, resources.GetString("btnExampleExplore.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExampleExplore, CType(resources.GetObject("btnExampleExplore.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnExampleExplore.Image = Global.My.Resources.GraphicFiles.OpenFile12
        Me.btnExampleExplore.Name = "btnExampleExplore"
        Me.HelpProvider.SetShowHelp(Me.btnExampleExplore, CType(resources.GetObject("btnExampleExplore.ShowHelp"), Boolean))
        Me.btnExampleExplore.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnExampleExplore, resources.GetString("btnExampleExplore.ToolTip"))
        Me.btnExampleExplore.UseVisualStyleBackColor = True
        '
        'lstExample
        '
        resources.ApplyResources(Me.lstExample, "lstExample")
        Me.tlpExample.SetColumnSpan(Me.lstExample, 2)
        Me.lstExample.DisplayMember = "Value"
        Me.lstExample.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstExample, resources.GetString("lstExample.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstExample, CType(resources.GetObject("lstExample.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lstExample.Name = "lstExample"
        Me.lstExample.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.HelpProvider.SetShowHelp(Me.lstExample, CType(resources.GetObject("lstExample.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.lstExample, resources.GetString("lstExample.ToolTip"))
        '
        'txtExample
        '
        Me.txtExample.AcceptsReturn = True
        resources.ApplyResources(Me.txtExample, "txtExample")
        Me.HelpProvider.SetHelpKeyword(Me.txtExample, resources.GetString("txtExample.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtExample, CType(resources.GetObject("txtExample.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtExample.Name = "txtExample"
        Me.HelpProvider.SetShowHelp(Me.txtExample, CType(resources.GetObject("txtExample.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtExample, resources.GetString("txtExample.ToolTip"))
        '
        'btnExampleAdd
        '
        resources.ApplyResources(Me.btnExampleAdd, "btnExampleAdd")
        Me.HelpProvider.SetHelpKeyword(Me.btnExampleAdd, resources.GetString("btnExampleAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExampleAdd, CType(resources.GetObject("btnExampleAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnExampleAdd.Image = Global.My.Resources.GraphicFiles.ArrowGreenRight
        Me.btnExampleAdd.Name = "btnExampleAdd"
        Me.HelpProvider.SetShowHelp(Me.btnExampleAdd, CType(resources.GetObject("btnExampleAdd.ShowHelp"), Boolean))
        Me.btnExampleAdd.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnExampleAdd, resources.GetString("btnExampleAdd.ToolTip"))
        Me.btnExampleAdd.UseVisualStyleBackColor = True
        '
        'btnExampleDelete
        '
        Me.HelpProvider.SetHelpKeyword(Me.btnExampleDelete, resources.GetString("btnExampleDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExampleDelete, CType(resources.GetObject("btnExampleDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.btnExampleDelete, "btnExampleDelete")
        Me.btnExampleDelete.Name = "btnExampleDelete"
        Me.HelpProvider.SetShowHelp(Me.btnExampleDelete, CType(resources.GetObject("btnExampleDelete.ShowHelp"), Boolean))
        Me.btnExampleDelete.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnExampleDelete, resources.GetString("btnExampleDelete.ToolTip"))
        Me.btnExampleDelete.UseVisualStyleBackColor = True
        '
        'grpResult
        '
        resources.ApplyResources(Me.grpResult, "grpResult")
        Me.tlpMaster.SetColumnSpan(Me.grpResult, 3)
        Me.grpResult.Controls.Add(Me.tlpResult)
        Me.grpResult.Name = "grpResult"
        Me.HelpProvider.SetShowHelp(Me.grpResult, CType(resources.GetObject("grpResult.ShowHelp"), Boolean))
        Me.grpResult.TabStop = False
        '
        'tlpResult
        '
        resources.ApplyResources(Me.tlpResult, "tlpResult")
        Me.tlpResult.BackColor = System.Drawing.Color.Transparent
        Me.tlpResult.Controls.Add(Me.numIndex, 1, 0)
        Me.tlpResult.Controls.Add(Me.txtResult, 0, 0)
        Me.tlpResult.Name = "tlpResult"
        Me.HelpProvider.SetShowHelp(Me.tlpResult, CType(resources.GetObject("tlpResult.ShowHelp"), Boolean))
        '
        'numIndex
        '
        resources.ApplyResources(Me.numIndex, "numIndex")
        Me.HelpProvider.SetHelpKeyword(Me.numIndex, resources.GetString("numIndex.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numIndex, CType(resources.GetObject("numIndex.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numIndex.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.numIndex.Name = "numIndex"
        Me.HelpProvider.SetShowHelp(Me.numIndex, CType(resources.GetObject("numIndex.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numIndex, resources.GetString("numIndex.ToolTip"))
        Me.numIndex.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtResult
        '
        resources.ApplyResources(Me.txtResult, "txtResult")
        Me.txtResult.BackColor = System.Drawing.Color.AliceBlue
        Me.txtResult.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.txtResult, resources.GetString("txtResult.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtResult, CType(resources.GetObject("txtResult.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtResult.Name = "txtResult"
        Me.txtResult.ReadOnly = True
        Me.txtResult.ShortcutsEnabled = False
        Me.HelpProvider.SetShowHelp(Me.txtResult, CType(resources.GetObject("txtResult.ShowHelp"), Boolean))
        Me.txtResult.TabStop = False
        Me.ToolTip.SetToolTip(Me.txtResult, resources.GetString("txtResult.ToolTip"))
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.tlpMaster.SetColumnSpan(Me.TableLayoutPanel1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.HelpProvider.SetShowHelp(Me.TableLayoutPanel1, CType(resources.GetObject("TableLayoutPanel1.ShowHelp"), Boolean))
        '
        'Cancel_Button
        '
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.Cancel_Button, resources.GetString("Cancel_Button.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.Cancel_Button, CType(resources.GetObject("Cancel_Button.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.Cancel_Button, CType(resources.GetObject("Cancel_Button.ShowHelp"), Boolean))
        Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.OK_Button, resources.GetString("OK_Button.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.OK_Button, CType(resources.GetObject("OK_Button.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.OK_Button, CType(resources.GetObject("OK_Button.ShowHelp"), Boolean))
        Me.OK_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.OK_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.OK_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'dlgCopyCardVariable
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.tlpMaster)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgCopyCardVariable"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.grpParameter.ResumeLayout(False)
        Me.grpParameter.PerformLayout()
        Me.TableParam.ResumeLayout(False)
        Me.TableParam.PerformLayout()
        Me.grpFavorite.ResumeLayout(False)
        Me.TableFavorite.ResumeLayout(False)
        Me.TableFavorite.PerformLayout()
        Me.grpFileExample.ResumeLayout(False)
        Me.tlpExample.ResumeLayout(False)
        Me.tlpExample.PerformLayout()
        Me.grpResult.ResumeLayout(False)
        Me.grpResult.PerformLayout()
        Me.tlpResult.ResumeLayout(False)
        Me.tlpResult.PerformLayout()
        CType(Me.numIndex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMaster As TableLayoutPanel
    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents grpFileExample As GroupBox
    Friend WithEvents grpParameter As GroupBox
    Friend WithEvents TableParam As TableLayoutPanel
    Friend WithEvents cmbTextCaseSensitive As ComboBox
    Friend WithEvents labCaseSensitive As Label
    Friend WithEvents cmbNumbers As ComboBox
    Friend WithEvents cmbExif As ComboBox
    Friend WithEvents labExifDateTimeOriginal As Label
    Friend WithEvents txtTextReplace As TextBox
    Friend WithEvents labTextReplace As Label
    Friend WithEvents labRenameString As Label
    Friend WithEvents txtRenameString As TextBox
    Friend WithEvents cmbTextReplace As ComboBox
    Friend WithEvents txtTextSource As TextBox
    Friend WithEvents labNumbers As Label
    Friend WithEvents grpFavorite As GroupBox
    Friend WithEvents TableFavorite As TableLayoutPanel
    Friend WithEvents lstFavorite As ListBox
    Friend WithEvents cmdFavoriteDown As Button
    Friend WithEvents cmdFavoriteUp As Button
    Friend WithEvents btnFavoritesDel As Button
    Friend WithEvents btnFavoriteAdd As Button
    Friend WithEvents txtFavorite As TextBox
    Friend WithEvents tlpExample As TableLayoutPanel
    Friend WithEvents grpResult As GroupBox
    Friend WithEvents txtResult As TextBox
    Friend WithEvents labParam As Label
    Friend WithEvents cmbParam As ComboBox
    Friend WithEvents lstExample As ListBox
    Friend WithEvents txtExample As TextBox
    Friend WithEvents btnExampleAdd As Button
    Friend WithEvents btnExampleDelete As Button
    Friend WithEvents cmbExt As ComboBox
    Friend WithEvents txtFileExt As TextBox
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents cmbDirectories As ComboBox
    Friend WithEvents labDirectory As Label
    Friend WithEvents btnDirectory As Button
    Friend WithEvents btnExampleExplore As Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents tlpResult As TableLayoutPanel
    Friend WithEvents numIndex As NumericUpDown
#End Region

End Class
