<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgFlash
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgFlash))
        Me.btnCancel = New ColorButton()
        Me.btnOk = New ColorButton()
        Me.btnDelete = New ColorButton()
        Me.grpMaster = New System.Windows.Forms.GroupBox()
        Me.labRedEye = New System.Windows.Forms.Label()
        Me.labMode = New System.Windows.Forms.Label()
        Me.cmbMeasureFlash = New System.Windows.Forms.ComboBox()
        Me.labResult = New System.Windows.Forms.Label()
        Me.labBlitz = New System.Windows.Forms.Label()
        Me.cmbFlash = New System.Windows.Forms.ComboBox()
        Me.cmbMode = New System.Windows.Forms.ComboBox()
        Me.labReady = New System.Windows.Forms.Label()
        Me.cmbReady = New System.Windows.Forms.ComboBox()
        Me.cmbRedEye = New System.Windows.Forms.ComboBox()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Dim tbl As System.Windows.Forms.TableLayoutPanel
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        tbl = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel1.SuspendLayout()
        Me.grpMaster.SuspendLayout()
        tbl.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(TableLayoutPanel1, "TableLayoutPanel1")
        TableLayoutPanel1.Controls.Add(Me.btnCancel, 3, 1)
        TableLayoutPanel1.Controls.Add(Me.btnOk, 2, 1)
        TableLayoutPanel1.Controls.Add(Me.btnDelete, 1, 1)
        TableLayoutPanel1.Controls.Add(Me.grpMaster, 0, 0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.HelpProvider.SetShowHelp(TableLayoutPanel1, CType(resources.GetObject("TableLayoutPanel1.ShowHelp"), Boolean))
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackColor = System.Drawing.Color.Maroon
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnCancel, resources.GetString("btnCancel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnCancel, CType(resources.GetObject("btnCancel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnCancel.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnCancel, CType(resources.GetObject("btnCancel.ShowHelp"), Boolean))
        Me.btnCancel.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnCancel.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCancel.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.BackColor = System.Drawing.Color.ForestGreen
        Me.btnOk.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnOk, resources.GetString("btnOk.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnOk, CType(resources.GetObject("btnOk.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnOk.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnOk.Name = "btnOk"
        Me.btnOk.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnOk, CType(resources.GetObject("btnOk.ShowHelp"), Boolean))
        Me.btnOk.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnOk.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnOk.UserResize = New System.Drawing.Size(0, 0)
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.BackColor = System.Drawing.Color.Yellow
        Me.HelpProvider.SetHelpKeyword(Me.btnDelete, resources.GetString("btnDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnDelete, CType(resources.GetObject("btnDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnDelete.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnDelete, CType(resources.GetObject("btnDelete.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnDelete, resources.GetString("btnDelete.ToolTip"))
        Me.btnDelete.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnDelete.UserResize = New System.Drawing.Size(0, 0)
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'grpMaster
        '
        TableLayoutPanel1.SetColumnSpan(Me.grpMaster, 4)
        Me.grpMaster.Controls.Add(tbl)
        resources.ApplyResources(Me.grpMaster, "grpMaster")
        Me.grpMaster.Name = "grpMaster"
        Me.HelpProvider.SetShowHelp(Me.grpMaster, CType(resources.GetObject("grpMaster.ShowHelp"), Boolean))
        Me.grpMaster.TabStop = False
        '
        'tbl
        '
        resources.ApplyResources(tbl, "tbl")
        tbl.Controls.Add(Me.labRedEye, 0, 4)
        tbl.Controls.Add(Me.labMode, 0, 2)
        tbl.Controls.Add(Me.cmbMeasureFlash, 1, 1)
        tbl.Controls.Add(Me.labResult, 0, 1)
        tbl.Controls.Add(Me.labBlitz, 0, 0)
        tbl.Controls.Add(Me.cmbFlash, 1, 0)
        tbl.Controls.Add(Me.cmbMode, 1, 2)
        tbl.Controls.Add(Me.labReady, 0, 3)
        tbl.Controls.Add(Me.cmbReady, 1, 3)
        tbl.Controls.Add(Me.cmbRedEye, 1, 4)
        tbl.Name = "tbl"
        Me.HelpProvider.SetShowHelp(tbl, CType(resources.GetObject("tbl.ShowHelp"), Boolean))
        '
        'labRedEye
        '
        resources.ApplyResources(Me.labRedEye, "labRedEye")
        Me.HelpProvider.SetHelpKeyword(Me.labRedEye, resources.GetString("labRedEye.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labRedEye, CType(resources.GetObject("labRedEye.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labRedEye.Name = "labRedEye"
        Me.HelpProvider.SetShowHelp(Me.labRedEye, CType(resources.GetObject("labRedEye.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labRedEye, resources.GetString("labRedEye.ToolTip"))
        '
        'labMode
        '
        resources.ApplyResources(Me.labMode, "labMode")
        Me.HelpProvider.SetHelpKeyword(Me.labMode, resources.GetString("labMode.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labMode, CType(resources.GetObject("labMode.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labMode.Name = "labMode"
        Me.HelpProvider.SetShowHelp(Me.labMode, CType(resources.GetObject("labMode.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labMode, resources.GetString("labMode.ToolTip"))
        '
        'cmbMeasureFlash
        '
        resources.ApplyResources(Me.cmbMeasureFlash, "cmbMeasureFlash")
        Me.cmbMeasureFlash.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMeasureFlash.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbMeasureFlash, resources.GetString("cmbMeasureFlash.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbMeasureFlash, CType(resources.GetObject("cmbMeasureFlash.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbMeasureFlash.Items.AddRange(New Object() {resources.GetString("cmbMeasureFlash.Items"), resources.GetString("cmbMeasureFlash.Items1"), resources.GetString("cmbMeasureFlash.Items2")})
        Me.cmbMeasureFlash.Name = "cmbMeasureFlash"
        Me.HelpProvider.SetShowHelp(Me.cmbMeasureFlash, CType(resources.GetObject("cmbMeasureFlash.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbMeasureFlash, resources.GetString("cmbMeasureFlash.ToolTip"))
        '
        'labResult
        '
        resources.ApplyResources(Me.labResult, "labResult")
        Me.HelpProvider.SetHelpKeyword(Me.labResult, resources.GetString("labResult.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labResult, CType(resources.GetObject("labResult.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labResult.Name = "labResult"
        Me.HelpProvider.SetShowHelp(Me.labResult, CType(resources.GetObject("labResult.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labResult, resources.GetString("labResult.ToolTip"))
        '
        'labBlitz
        '
        resources.ApplyResources(Me.labBlitz, "labBlitz")
        Me.HelpProvider.SetHelpKeyword(Me.labBlitz, resources.GetString("labBlitz.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labBlitz, CType(resources.GetObject("labBlitz.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labBlitz.Name = "labBlitz"
        Me.HelpProvider.SetShowHelp(Me.labBlitz, CType(resources.GetObject("labBlitz.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labBlitz, resources.GetString("labBlitz.ToolTip"))
        '
        'cmbFlash
        '
        resources.ApplyResources(Me.cmbFlash, "cmbFlash")
        Me.cmbFlash.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFlash.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbFlash, resources.GetString("cmbFlash.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbFlash, CType(resources.GetObject("cmbFlash.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbFlash.Items.AddRange(New Object() {resources.GetString("cmbFlash.Items"), resources.GetString("cmbFlash.Items1")})
        Me.cmbFlash.Name = "cmbFlash"
        Me.HelpProvider.SetShowHelp(Me.cmbFlash, CType(resources.GetObject("cmbFlash.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbFlash, resources.GetString("cmbFlash.ToolTip"))
        '
        'cmbMode
        '
        resources.ApplyResources(Me.cmbMode, "cmbMode")
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbMode, resources.GetString("cmbMode.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbMode, CType(resources.GetObject("cmbMode.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbMode.Items.AddRange(New Object() {resources.GetString("cmbMode.Items"), resources.GetString("cmbMode.Items1"), resources.GetString("cmbMode.Items2"), resources.GetString("cmbMode.Items3")})
        Me.cmbMode.Name = "cmbMode"
        Me.HelpProvider.SetShowHelp(Me.cmbMode, CType(resources.GetObject("cmbMode.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbMode, resources.GetString("cmbMode.ToolTip"))
        '
        'labReady
        '
        resources.ApplyResources(Me.labReady, "labReady")
        Me.HelpProvider.SetHelpKeyword(Me.labReady, resources.GetString("labReady.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labReady, CType(resources.GetObject("labReady.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.labReady.Name = "labReady"
        Me.HelpProvider.SetShowHelp(Me.labReady, CType(resources.GetObject("labReady.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labReady, resources.GetString("labReady.ToolTip"))
        '
        'cmbReady
        '
        resources.ApplyResources(Me.cmbReady, "cmbReady")
        Me.cmbReady.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReady.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbReady, resources.GetString("cmbReady.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbReady, CType(resources.GetObject("cmbReady.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbReady.Items.AddRange(New Object() {resources.GetString("cmbReady.Items"), resources.GetString("cmbReady.Items1")})
        Me.cmbReady.Name = "cmbReady"
        Me.HelpProvider.SetShowHelp(Me.cmbReady, CType(resources.GetObject("cmbReady.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbReady, resources.GetString("cmbReady.ToolTip"))
        '
        'cmbRedEye
        '
        resources.ApplyResources(Me.cmbRedEye, "cmbRedEye")
        Me.cmbRedEye.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRedEye.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbRedEye, resources.GetString("cmbRedEye.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbRedEye, CType(resources.GetObject("cmbRedEye.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbRedEye.Items.AddRange(New Object() {resources.GetString("cmbRedEye.Items"), resources.GetString("cmbRedEye.Items1")})
        Me.cmbRedEye.Name = "cmbRedEye"
        Me.HelpProvider.SetShowHelp(Me.cmbRedEye, CType(resources.GetObject("cmbRedEye.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbRedEye, resources.GetString("cmbRedEye.ToolTip"))
        '
        'dlgFlash
        '
        Me.AcceptButton = Me.btnOk
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgFlash"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        TableLayoutPanel1.ResumeLayout(False)
        Me.grpMaster.ResumeLayout(False)
        tbl.ResumeLayout(False)
        tbl.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOk As ColorButton
    Friend WithEvents btnCancel As ColorButton
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents btnDelete As ColorButton
    Private WithEvents grpMaster As System.Windows.Forms.GroupBox
    Friend WithEvents labResult As System.Windows.Forms.Label
    Friend WithEvents labBlitz As System.Windows.Forms.Label
    Friend WithEvents labMode As System.Windows.Forms.Label
    Private WithEvents cmbMeasureFlash As System.Windows.Forms.ComboBox
    Private WithEvents cmbFlash As System.Windows.Forms.ComboBox
    Private WithEvents cmbMode As System.Windows.Forms.ComboBox
    Friend WithEvents labRedEye As System.Windows.Forms.Label
    Friend WithEvents labReady As System.Windows.Forms.Label
    Private WithEvents cmbReady As System.Windows.Forms.ComboBox
    Private WithEvents cmbRedEye As System.Windows.Forms.ComboBox
End Class
