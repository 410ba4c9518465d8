<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgImport2INI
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgImport2INI))
        Me.tlpOKCancel = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.tcImportType = New AlleTro()
        Me.tpINI = New WPTabPage()
        Me.tlpINI = New System.Windows.Forms.TableLayoutPanel()
        Me.labBereich = New System.Windows.Forms.Label()
        Me.lstBereiche = New System.Windows.Forms.ListBox()
        Me.lstReplace = New System.Windows.Forms.ListBox()
        Me.btnAdd = New ColorButton()
        Me.btnReplace = New ColorButton()
        Me.btnReset = New ColorButton()
        Me.btnIntegrate = New ColorButton()
        Me.btnDeleteINISection = New ColorButton()
        Me.btnRenINISection = New ColorButton()
        Me.tpText = New WPTabPage()
        Me.tlpText = New System.Windows.Forms.TableLayoutPanel()
        Me.grpTextImport = New System.Windows.Forms.GroupBox()
        Me.tlpTextDef = New System.Windows.Forms.TableLayoutPanel()
        Me.grpVariableDefinition = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtVorschau = New System.Windows.Forms.TextBox()
        Me.labVorschau = New System.Windows.Forms.Label()
        Me.labKeyVariable = New System.Windows.Forms.Label()
        Me.txtKeyDef = New System.Windows.Forms.TextBox()
        Me.cmbVariables = New System.Windows.Forms.ComboBox()
        Me.lstTextImport = New System.Windows.Forms.ListBox()
        Me.grpBereich = New System.Windows.Forms.GroupBox()
        Me.TableLayoutBereich = New System.Windows.Forms.TableLayoutPanel()
        Me.txtBereich = New System.Windows.Forms.TextBox()
        Me.labSection = New System.Windows.Forms.Label()
        Me.tpCSV = New WPTabPage()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.tlpOKCancel.SuspendLayout()
        Me.tlpMaster.SuspendLayout()
        Me.tcImportType.SuspendLayout()
        Me.tpINI.SuspendLayout()
        Me.tlpINI.SuspendLayout()
        Me.tpText.SuspendLayout()
        Me.tlpText.SuspendLayout()
        Me.grpTextImport.SuspendLayout()
        Me.tlpTextDef.SuspendLayout()
        Me.grpVariableDefinition.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.grpBereich.SuspendLayout()
        Me.TableLayoutBereich.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpOKCancel
        '
        resources.ApplyResources(Me.tlpOKCancel, "tlpOKCancel")
        Me.tlpOKCancel.Controls.Add(Me.OK_Button, 0, 0)
        Me.tlpOKCancel.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.HelpProvider.SetHelpKeyword(Me.tlpOKCancel, resources.GetString("tlpOKCancel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpOKCancel, CType(resources.GetObject("tlpOKCancel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpOKCancel, resources.GetString("tlpOKCancel.HelpString"))
        Me.tlpOKCancel.Name = "tlpOKCancel"
        Me.HelpProvider.SetShowHelp(Me.tlpOKCancel, CType(resources.GetObject("tlpOKCancel.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpOKCancel, resources.GetString("tlpOKCancel.ToolTip"))
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.OK_Button, resources.GetString("OK_Button.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.OK_Button, CType(resources.GetObject("OK_Button.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.OK_Button, resources.GetString("OK_Button.HelpString"))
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
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.Cancel_Button, resources.GetString("Cancel_Button.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.Cancel_Button, CType(resources.GetObject("Cancel_Button.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.Cancel_Button, resources.GetString("Cancel_Button.HelpString"))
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
        Me.tlpMaster.Controls.Add(Me.tlpOKCancel, 0, 1)
        Me.tlpMaster.Controls.Add(Me.tcImportType, 0, 0)
        Me.HelpProvider.SetHelpKeyword(Me.tlpMaster, resources.GetString("tlpMaster.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpMaster, CType(resources.GetObject("tlpMaster.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpMaster, resources.GetString("tlpMaster.HelpString"))
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpMaster, resources.GetString("tlpMaster.ToolTip"))
        '
        'tcImportType
        '
        resources.ApplyResources(Me.tcImportType, "tcImportType")
        Me.tcImportType.ContentDrawing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tcImportType.ContentDrawing.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tcImportType.Controls.Add(Me.tpINI)
        Me.tcImportType.Controls.Add(Me.tpText)
        Me.tcImportType.Controls.Add(Me.tpCSV)
        Me.tcImportType.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.HelpProvider.SetHelpKeyword(Me.tcImportType, resources.GetString("tcImportType.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tcImportType, CType(resources.GetObject("tcImportType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tcImportType, resources.GetString("tcImportType.HelpString"))
        Me.tcImportType.Name = "tcImportType"
        Me.tcImportType.SelectedIndex = 0
        Me.HelpProvider.SetShowHelp(Me.tcImportType, CType(resources.GetObject("tcImportType.ShowHelp"), Boolean))
        Me.tcImportType.TabColorStandard = System.Drawing.Color.White
        Me.tcImportType.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.tcImportType, resources.GetString("tcImportType.ToolTip"))
        '
        'tpINI
        '
        resources.ApplyResources(Me.tpINI, "tpINI")
        Me.tpINI.BackColor = System.Drawing.SystemColors.Control
        Me.tpINI.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tpINI.Controls.Add(Me.tlpINI)
        Me.HelpProvider.SetHelpKeyword(Me.tpINI, resources.GetString("tpINI.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tpINI, CType(resources.GetObject("tpINI.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tpINI, resources.GetString("tpINI.HelpString"))
        Me.tpINI.Name = "tpINI"
        Me.HelpProvider.SetShowHelp(Me.tpINI, CType(resources.GetObject("tpINI.ShowHelp"), Boolean))
        Me.tpINI.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpINI.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tpINI.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.tpINI, resources.GetString("tpINI.ToolTip"))
        '
        'tlpINI
        '
        resources.ApplyResources(Me.tlpINI, "tlpINI")
        Me.tlpINI.Controls.Add(Me.labBereich, 0, 0)
        Me.tlpINI.Controls.Add(Me.lstBereiche, 0, 1)
        Me.tlpINI.Controls.Add(Me.lstReplace, 2, 1)
        Me.tlpINI.Controls.Add(Me.btnAdd, 1, 1)
        Me.tlpINI.Controls.Add(Me.btnReplace, 1, 2)
        Me.tlpINI.Controls.Add(Me.btnReset, 1, 4)
        Me.tlpINI.Controls.Add(Me.btnIntegrate, 1, 3)
        Me.tlpINI.Controls.Add(Me.btnDeleteINISection, 3, 1)
        Me.tlpINI.Controls.Add(Me.btnRenINISection, 3, 2)
        Me.HelpProvider.SetHelpKeyword(Me.tlpINI, resources.GetString("tlpINI.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpINI, CType(resources.GetObject("tlpINI.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpINI, resources.GetString("tlpINI.HelpString"))
        Me.tlpINI.Name = "tlpINI"
        Me.HelpProvider.SetShowHelp(Me.tlpINI, CType(resources.GetObject("tlpINI.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpINI, resources.GetString("tlpINI.ToolTip"))
        '
        'labBereich
        '
        resources.ApplyResources(Me.labBereich, "labBereich")
        Me.HelpProvider.SetHelpKeyword(Me.labBereich, resources.GetString("labBereich.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labBereich, CType(resources.GetObject("labBereich.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labBereich, resources.GetString("labBereich.HelpString"))
        Me.labBereich.Name = "labBereich"
        Me.HelpProvider.SetShowHelp(Me.labBereich, CType(resources.GetObject("labBereich.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labBereich, resources.GetString("labBereich.ToolTip"))
        '
        'lstBereiche
        '
        resources.ApplyResources(Me.lstBereiche, "lstBereiche")
        Me.lstBereiche.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstBereiche, resources.GetString("lstBereiche.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstBereiche, CType(resources.GetObject("lstBereiche.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.lstBereiche, resources.GetString("lstBereiche.HelpString"))
        Me.lstBereiche.Name = "lstBereiche"
        Me.tlpINI.SetRowSpan(Me.lstBereiche, 5)
        Me.HelpProvider.SetShowHelp(Me.lstBereiche, CType(resources.GetObject("lstBereiche.ShowHelp"), Boolean))
        Me.lstBereiche.Sorted = True
        Me.ToolTip.SetToolTip(Me.lstBereiche, resources.GetString("lstBereiche.ToolTip"))
        '
        'lstReplace
        '
        resources.ApplyResources(Me.lstReplace, "lstReplace")
        Me.lstReplace.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstReplace, resources.GetString("lstReplace.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstReplace, CType(resources.GetObject("lstReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.lstReplace, resources.GetString("lstReplace.HelpString"))
        Me.lstReplace.Name = "lstReplace"
        Me.tlpINI.SetRowSpan(Me.lstReplace, 5)
        Me.HelpProvider.SetShowHelp(Me.lstReplace, CType(resources.GetObject("lstReplace.ShowHelp"), Boolean))
        Me.lstReplace.Tag = ""
        Me.ToolTip.SetToolTip(Me.lstReplace, resources.GetString("lstReplace.ToolTip"))
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.BackColor = System.Drawing.Color.GreenYellow
        Me.btnAdd.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnAdd, resources.GetString("btnAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnAdd, CType(resources.GetObject("btnAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnAdd, resources.GetString("btnAdd.HelpString"))
        Me.btnAdd.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnAdd.Image = Global.My.Resources.Resources.ArrowGreenRight
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnAdd, CType(resources.GetObject("btnAdd.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnAdd, resources.GetString("btnAdd.ToolTip"))
        Me.btnAdd.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnAdd.UserResize = New System.Drawing.Size(0, 0)
        Me.btnAdd.UseVisualStyleBackColor = False
        '
        'btnReplace
        '
        resources.ApplyResources(Me.btnReplace, "btnReplace")
        Me.btnReplace.BackColor = System.Drawing.Color.DarkOrange
        Me.btnReplace.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnReplace, resources.GetString("btnReplace.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnReplace, CType(resources.GetObject("btnReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnReplace, resources.GetString("btnReplace.HelpString"))
        Me.btnReplace.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnReplace.Image = Global.My.Resources.Resources.ArrowYellow
        Me.btnReplace.Name = "btnReplace"
        Me.btnReplace.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnReplace, CType(resources.GetObject("btnReplace.ShowHelp"), Boolean))
        Me.btnReplace.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnReplace, resources.GetString("btnReplace.ToolTip"))
        Me.btnReplace.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnReplace.UserResize = New System.Drawing.Size(0, 0)
        Me.btnReplace.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        resources.ApplyResources(Me.btnReset, "btnReset")
        Me.btnReset.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnReset, resources.GetString("btnReset.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnReset, CType(resources.GetObject("btnReset.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnReset, resources.GetString("btnReset.HelpString"))
        Me.btnReset.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnReset.Name = "btnReset"
        Me.btnReset.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnReset, CType(resources.GetObject("btnReset.ShowHelp"), Boolean))
        Me.btnReset.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnReset, resources.GetString("btnReset.ToolTip"))
        Me.btnReset.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnReset.UserResize = New System.Drawing.Size(0, 0)
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnIntegrate
        '
        resources.ApplyResources(Me.btnIntegrate, "btnIntegrate")
        Me.btnIntegrate.BackColor = System.Drawing.Color.LimeGreen
        Me.btnIntegrate.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnIntegrate, resources.GetString("btnIntegrate.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnIntegrate, CType(resources.GetObject("btnIntegrate.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnIntegrate, resources.GetString("btnIntegrate.HelpString"))
        Me.btnIntegrate.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnIntegrate.Image = Global.My.Resources.Resources.ArrowGreenRight
        Me.btnIntegrate.Name = "btnIntegrate"
        Me.btnIntegrate.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnIntegrate, CType(resources.GetObject("btnIntegrate.ShowHelp"), Boolean))
        Me.btnIntegrate.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnIntegrate, resources.GetString("btnIntegrate.ToolTip"))
        Me.btnIntegrate.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnIntegrate.UserResize = New System.Drawing.Size(0, 0)
        Me.btnIntegrate.UseVisualStyleBackColor = False
        '
        'btnDeleteINISection
        '
        resources.ApplyResources(Me.btnDeleteINISection, "btnDeleteINISection")
        Me.btnDeleteINISection.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnDeleteINISection, resources.GetString("btnDeleteINISection.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnDeleteINISection, CType(resources.GetObject("btnDeleteINISection.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnDeleteINISection, resources.GetString("btnDeleteINISection.HelpString"))
        Me.btnDeleteINISection.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnDeleteINISection.Name = "btnDeleteINISection"
        Me.btnDeleteINISection.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnDeleteINISection, CType(resources.GetObject("btnDeleteINISection.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnDeleteINISection, resources.GetString("btnDeleteINISection.ToolTip"))
        Me.btnDeleteINISection.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnDeleteINISection.UserResize = New System.Drawing.Size(0, 0)
        Me.btnDeleteINISection.UseVisualStyleBackColor = False
        '
        'btnRenINISection
        '
        resources.ApplyResources(Me.btnRenINISection, "btnRenINISection")
        Me.btnRenINISection.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnRenINISection, resources.GetString("btnRenINISection.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnRenINISection, CType(resources.GetObject("btnRenINISection.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnRenINISection, resources.GetString("btnRenINISection.HelpString"))
        Me.btnRenINISection.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnRenINISection.Name = "btnRenINISection"
        Me.btnRenINISection.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnRenINISection, CType(resources.GetObject("btnRenINISection.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnRenINISection, resources.GetString("btnRenINISection.ToolTip"))
        Me.btnRenINISection.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnRenINISection.UserResize = New System.Drawing.Size(0, 0)
        Me.btnRenINISection.UseVisualStyleBackColor = False
        '
        'tpText
        '
        resources.ApplyResources(Me.tpText, "tpText")
        Me.tpText.BackColor = System.Drawing.SystemColors.Control
        Me.tpText.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tpText.Controls.Add(Me.tlpText)
        Me.HelpProvider.SetHelpKeyword(Me.tpText, resources.GetString("tpText.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tpText, CType(resources.GetObject("tpText.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tpText, resources.GetString("tpText.HelpString"))
        Me.tpText.Name = "tpText"
        Me.HelpProvider.SetShowHelp(Me.tpText, CType(resources.GetObject("tpText.ShowHelp"), Boolean))
        Me.tpText.TabColor = System.Drawing.Color.White
        Me.tpText.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpText.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tpText.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.tpText, resources.GetString("tpText.ToolTip"))
        '
        'tlpText
        '
        resources.ApplyResources(Me.tlpText, "tlpText")
        Me.tlpText.Controls.Add(Me.grpTextImport, 0, 1)
        Me.tlpText.Controls.Add(Me.grpBereich, 0, 0)
        Me.HelpProvider.SetHelpKeyword(Me.tlpText, resources.GetString("tlpText.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpText, CType(resources.GetObject("tlpText.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpText, resources.GetString("tlpText.HelpString"))
        Me.tlpText.Name = "tlpText"
        Me.HelpProvider.SetShowHelp(Me.tlpText, CType(resources.GetObject("tlpText.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpText, resources.GetString("tlpText.ToolTip"))
        '
        'grpTextImport
        '
        resources.ApplyResources(Me.grpTextImport, "grpTextImport")
        Me.grpTextImport.Controls.Add(Me.tlpTextDef)
        Me.HelpProvider.SetHelpKeyword(Me.grpTextImport, resources.GetString("grpTextImport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpTextImport, CType(resources.GetObject("grpTextImport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.grpTextImport, resources.GetString("grpTextImport.HelpString"))
        Me.grpTextImport.Name = "grpTextImport"
        Me.HelpProvider.SetShowHelp(Me.grpTextImport, CType(resources.GetObject("grpTextImport.ShowHelp"), Boolean))
        Me.grpTextImport.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpTextImport, resources.GetString("grpTextImport.ToolTip"))
        '
        'tlpTextDef
        '
        resources.ApplyResources(Me.tlpTextDef, "tlpTextDef")
        Me.tlpTextDef.Controls.Add(Me.grpVariableDefinition, 0, 1)
        Me.tlpTextDef.Controls.Add(Me.lstTextImport, 0, 0)
        Me.HelpProvider.SetHelpKeyword(Me.tlpTextDef, resources.GetString("tlpTextDef.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpTextDef, CType(resources.GetObject("tlpTextDef.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpTextDef, resources.GetString("tlpTextDef.HelpString"))
        Me.tlpTextDef.Name = "tlpTextDef"
        Me.HelpProvider.SetShowHelp(Me.tlpTextDef, CType(resources.GetObject("tlpTextDef.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpTextDef, resources.GetString("tlpTextDef.ToolTip"))
        '
        'grpVariableDefinition
        '
        resources.ApplyResources(Me.grpVariableDefinition, "grpVariableDefinition")
        Me.grpVariableDefinition.Controls.Add(Me.TableLayoutPanel3)
        Me.HelpProvider.SetHelpKeyword(Me.grpVariableDefinition, resources.GetString("grpVariableDefinition.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpVariableDefinition, CType(resources.GetObject("grpVariableDefinition.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.grpVariableDefinition, resources.GetString("grpVariableDefinition.HelpString"))
        Me.grpVariableDefinition.Name = "grpVariableDefinition"
        Me.HelpProvider.SetShowHelp(Me.grpVariableDefinition, CType(resources.GetObject("grpVariableDefinition.ShowHelp"), Boolean))
        Me.grpVariableDefinition.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpVariableDefinition, resources.GetString("grpVariableDefinition.ToolTip"))
        '
        'TableLayoutPanel3
        '
        resources.ApplyResources(Me.TableLayoutPanel3, "TableLayoutPanel3")
        Me.TableLayoutPanel3.Controls.Add(Me.txtVorschau, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.labVorschau, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.labKeyVariable, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.txtKeyDef, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cmbVariables, 2, 0)
        Me.HelpProvider.SetHelpKeyword(Me.TableLayoutPanel3, resources.GetString("TableLayoutPanel3.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.TableLayoutPanel3, CType(resources.GetObject("TableLayoutPanel3.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.TableLayoutPanel3, resources.GetString("TableLayoutPanel3.HelpString"))
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.HelpProvider.SetShowHelp(Me.TableLayoutPanel3, CType(resources.GetObject("TableLayoutPanel3.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.TableLayoutPanel3, resources.GetString("TableLayoutPanel3.ToolTip"))
        '
        'txtVorschau
        '
        resources.ApplyResources(Me.txtVorschau, "txtVorschau")
        Me.TableLayoutPanel3.SetColumnSpan(Me.txtVorschau, 2)
        Me.HelpProvider.SetHelpKeyword(Me.txtVorschau, resources.GetString("txtVorschau.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtVorschau, CType(resources.GetObject("txtVorschau.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.txtVorschau, resources.GetString("txtVorschau.HelpString"))
        Me.txtVorschau.Name = "txtVorschau"
        Me.txtVorschau.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.txtVorschau, CType(resources.GetObject("txtVorschau.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtVorschau, resources.GetString("txtVorschau.ToolTip"))
        '
        'labVorschau
        '
        resources.ApplyResources(Me.labVorschau, "labVorschau")
        Me.HelpProvider.SetHelpKeyword(Me.labVorschau, resources.GetString("labVorschau.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labVorschau, CType(resources.GetObject("labVorschau.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labVorschau, resources.GetString("labVorschau.HelpString"))
        Me.labVorschau.Name = "labVorschau"
        Me.HelpProvider.SetShowHelp(Me.labVorschau, CType(resources.GetObject("labVorschau.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labVorschau, resources.GetString("labVorschau.ToolTip"))
        '
        'labKeyVariable
        '
        resources.ApplyResources(Me.labKeyVariable, "labKeyVariable")
        Me.HelpProvider.SetHelpKeyword(Me.labKeyVariable, resources.GetString("labKeyVariable.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labKeyVariable, CType(resources.GetObject("labKeyVariable.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labKeyVariable, resources.GetString("labKeyVariable.HelpString"))
        Me.labKeyVariable.Name = "labKeyVariable"
        Me.HelpProvider.SetShowHelp(Me.labKeyVariable, CType(resources.GetObject("labKeyVariable.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labKeyVariable, resources.GetString("labKeyVariable.ToolTip"))
        '
        'txtKeyDef
        '
        resources.ApplyResources(Me.txtKeyDef, "txtKeyDef")
        Me.HelpProvider.SetHelpKeyword(Me.txtKeyDef, resources.GetString("txtKeyDef.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtKeyDef, CType(resources.GetObject("txtKeyDef.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.txtKeyDef, resources.GetString("txtKeyDef.HelpString"))
        Me.txtKeyDef.Name = "txtKeyDef"
        Me.HelpProvider.SetShowHelp(Me.txtKeyDef, CType(resources.GetObject("txtKeyDef.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtKeyDef, resources.GetString("txtKeyDef.ToolTip"))
        '
        'cmbVariables
        '
        resources.ApplyResources(Me.cmbVariables, "cmbVariables")
        Me.cmbVariables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVariables.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbVariables, resources.GetString("cmbVariables.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbVariables, CType(resources.GetObject("cmbVariables.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbVariables, resources.GetString("cmbVariables.HelpString"))
        Me.cmbVariables.Items.AddRange(New Object() {resources.GetString("cmbVariables.Items"), resources.GetString("cmbVariables.Items1"), resources.GetString("cmbVariables.Items2"), resources.GetString("cmbVariables.Items3"), resources.GetString("cmbVariables.Items4"), resources.GetString("cmbVariables.Items5"), resources.GetString("cmbVariables.Items6"), resources.GetString("cmbVariables.Items7"), resources.GetString("cmbVariables.Items8"), resources.GetString("cmbVariables.Items9"), resources.GetString("cmbVariables.Items10"), resources.GetString("cmbVariables.Items11"), resources.GetString("cmbVariables.Items12"), resources.GetString("cmbVariables.Items13"), resources.GetString("cmbVariables.Items14"), resources.GetString("cmbVariables.Items15"), resources.GetString("cmbVariables.Items16")})
        Me.cmbVariables.Name = "cmbVariables"
        Me.HelpProvider.SetShowHelp(Me.cmbVariables, CType(resources.GetObject("cmbVariables.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbVariables, resources.GetString("cmbVariables.ToolTip"))
        '
        'lstTextImport
        '
        resources.ApplyResources(Me.lstTextImport, "lstTextImport")
        Me.lstTextImport.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstTextImport, resources.GetString("lstTextImport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstTextImport, CType(resources.GetObject("lstTextImport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.lstTextImport, resources.GetString("lstTextImport.HelpString"))
        Me.lstTextImport.Name = "lstTextImport"
        Me.HelpProvider.SetShowHelp(Me.lstTextImport, CType(resources.GetObject("lstTextImport.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.lstTextImport, resources.GetString("lstTextImport.ToolTip"))
        '
        'grpBereich
        '
        resources.ApplyResources(Me.grpBereich, "grpBereich")
        Me.grpBereich.Controls.Add(Me.TableLayoutBereich)
        Me.HelpProvider.SetHelpKeyword(Me.grpBereich, resources.GetString("grpBereich.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpBereich, CType(resources.GetObject("grpBereich.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.grpBereich, resources.GetString("grpBereich.HelpString"))
        Me.grpBereich.Name = "grpBereich"
        Me.HelpProvider.SetShowHelp(Me.grpBereich, CType(resources.GetObject("grpBereich.ShowHelp"), Boolean))
        Me.grpBereich.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpBereich, resources.GetString("grpBereich.ToolTip"))
        '
        'TableLayoutBereich
        '
        resources.ApplyResources(Me.TableLayoutBereich, "TableLayoutBereich")
        Me.TableLayoutBereich.Controls.Add(Me.txtBereich, 1, 0)
        Me.TableLayoutBereich.Controls.Add(Me.labSection, 0, 0)
        Me.HelpProvider.SetHelpKeyword(Me.TableLayoutBereich, resources.GetString("TableLayoutBereich.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.TableLayoutBereich, CType(resources.GetObject("TableLayoutBereich.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.TableLayoutBereich, resources.GetString("TableLayoutBereich.HelpString"))
        Me.TableLayoutBereich.Name = "TableLayoutBereich"
        Me.HelpProvider.SetShowHelp(Me.TableLayoutBereich, CType(resources.GetObject("TableLayoutBereich.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.TableLayoutBereich, resources.GetString("TableLayoutBereich.ToolTip"))
        '
        'txtBereich
        '
        resources.ApplyResources(Me.txtBereich, "txtBereich")
        Me.txtBereich.BackColor = System.Drawing.Color.DarkRed
        Me.txtBereich.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.txtBereich, resources.GetString("txtBereich.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtBereich, CType(resources.GetObject("txtBereich.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.txtBereich, resources.GetString("txtBereich.HelpString"))
        Me.txtBereich.Name = "txtBereich"
        Me.HelpProvider.SetShowHelp(Me.txtBereich, CType(resources.GetObject("txtBereich.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtBereich, resources.GetString("txtBereich.ToolTip"))
        '
        'labSection
        '
        resources.ApplyResources(Me.labSection, "labSection")
        Me.HelpProvider.SetHelpKeyword(Me.labSection, resources.GetString("labSection.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labSection, CType(resources.GetObject("labSection.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labSection, resources.GetString("labSection.HelpString"))
        Me.labSection.Name = "labSection"
        Me.HelpProvider.SetShowHelp(Me.labSection, CType(resources.GetObject("labSection.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labSection, resources.GetString("labSection.ToolTip"))
        '
        'tpCSV
        '
        resources.ApplyResources(Me.tpCSV, "tpCSV")
        Me.tpCSV.BackColor = System.Drawing.SystemColors.Control
        Me.tpCSV.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.tpCSV, resources.GetString("tpCSV.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tpCSV, CType(resources.GetObject("tpCSV.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tpCSV, resources.GetString("tpCSV.HelpString"))
        Me.tpCSV.Name = "tpCSV"
        Me.HelpProvider.SetShowHelp(Me.tpCSV, CType(resources.GetObject("tpCSV.ShowHelp"), Boolean))
        Me.tpCSV.TabColor = System.Drawing.Color.White
        Me.tpCSV.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpCSV.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tpCSV.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.tpCSV, resources.GetString("tpCSV.ToolTip"))
        '
        'ToolTip
        '
        Me.ToolTip.ShowAlways = True
        '
        'HelpProvider
        '
        resources.ApplyResources(Me.HelpProvider, "HelpProvider")
        '
        'dlgImport2INI
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.tlpMaster)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me, resources.GetString("$this.HelpString"))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgImport2INI"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        Me.ToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.tlpOKCancel.ResumeLayout(False)
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.tcImportType.ResumeLayout(False)
        Me.tpINI.ResumeLayout(False)
        Me.tlpINI.ResumeLayout(False)
        Me.tlpINI.PerformLayout()
        Me.tpText.ResumeLayout(False)
        Me.tlpText.ResumeLayout(False)
        Me.grpTextImport.ResumeLayout(False)
        Me.grpTextImport.PerformLayout()
        Me.tlpTextDef.ResumeLayout(False)
        Me.grpVariableDefinition.ResumeLayout(False)
        Me.grpVariableDefinition.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.grpBereich.ResumeLayout(False)
        Me.grpBereich.PerformLayout()
        Me.TableLayoutBereich.ResumeLayout(False)
        Me.TableLayoutBereich.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpOKCancel As TableLayoutPanel
    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents tlpMaster As TableLayoutPanel
    Friend WithEvents tcImportType As AlleTro
    Friend WithEvents tpINI As WPTabPage
    Friend WithEvents tlpINI As TableLayoutPanel
    Friend WithEvents tpText As WPTabPage
    Friend WithEvents tpCSV As WPTabPage
    Friend WithEvents labBereich As Label
    Friend WithEvents lstBereiche As ListBox
    Friend WithEvents lstReplace As ListBox
    Friend WithEvents tlpText As TableLayoutPanel
    Friend WithEvents grpBereich As GroupBox
    Friend WithEvents TableLayoutBereich As TableLayoutPanel
    Friend WithEvents labSection As Label
    Friend WithEvents grpTextImport As GroupBox
    Friend WithEvents tlpTextDef As TableLayoutPanel
    Friend WithEvents grpVariableDefinition As GroupBox
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents labKeyVariable As Label
    Friend WithEvents txtVorschau As TextBox
    Friend WithEvents labVorschau As Label
    Friend WithEvents txtKeyDef As TextBox
    Friend WithEvents cmbVariables As ComboBox
    Friend WithEvents lstTextImport As ListBox
    Friend WithEvents txtBereich As TextBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents btnAdd As ColorButton
    Friend WithEvents btnReplace As ColorButton
    Friend WithEvents btnReset As ColorButton
    Friend WithEvents btnIntegrate As ColorButton
    Friend WithEvents btnDeleteINISection As ColorButton
    Friend WithEvents btnRenINISection As ColorButton
End Class
