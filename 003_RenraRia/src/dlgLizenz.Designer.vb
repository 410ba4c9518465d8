<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgLizenz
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
    '"Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    '"Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgLizenz))
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.btnLicense = New ColorButton()
        Me.labHinweisText = New System.Windows.Forms.Label()
        Me.labName = New System.Windows.Forms.Label()
        Me.txtRegName = New System.Windows.Forms.TextBox()
        Me.labKey = New System.Windows.Forms.Label()
        Me.txtKey = New System.Windows.Forms.TextBox()
        Me.txtEMail = New System.Windows.Forms.TextBox()
        Me.labEmail = New System.Windows.Forms.Label()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel
        '
        resources.ApplyResources(Me.TableLayoutPanel, "TableLayoutPanel")
        Me.TableLayoutPanel.Controls.Add(Me.OK_Button, 2, 0)
        Me.TableLayoutPanel.Controls.Add(Me.Cancel_Button, 3, 0)
        Me.TableLayoutPanel.Controls.Add(Me.btnLicense, 0, 0)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        Me.HelpProvider.SetShowHelp(Me.TableLayoutPanel, CType(resources.GetObject("TableLayoutPanel.ShowHelp"), Boolean))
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
        'btnLicense
        '
        resources.ApplyResources(Me.btnLicense, "btnLicense")
        Me.btnLicense.BackColor = System.Drawing.Color.Yellow
        Me.btnLicense.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnLicense, resources.GetString("btnLicense.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnLicense, CType(resources.GetObject("btnLicense.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnLicense.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnLicense.Name = "btnLicense"
        Me.btnLicense.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnLicense, CType(resources.GetObject("btnLicense.ShowHelp"), Boolean))
        Me.btnLicense.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnLicense.UserResize = New System.Drawing.Size(0, 0)
        Me.btnLicense.UseVisualStyleBackColor = False
        '
        'labHinweisText
        '
        resources.ApplyResources(Me.labHinweisText, "labHinweisText")
        Me.labHinweisText.Name = "labHinweisText"
        Me.HelpProvider.SetShowHelp(Me.labHinweisText, CType(resources.GetObject("labHinweisText.ShowHelp"), Boolean))
        '
        'labName
        '
        resources.ApplyResources(Me.labName, "labName")
        Me.labName.Name = "labName"
        Me.HelpProvider.SetShowHelp(Me.labName, CType(resources.GetObject("labName.ShowHelp"), Boolean))
        '
        'txtRegName
        '
        Me.HelpProvider.SetHelpKeyword(Me.txtRegName, resources.GetString("txtRegName.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtRegName, CType(resources.GetObject("txtRegName.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.txtRegName, "txtRegName")
        Me.txtRegName.Name = "txtRegName"
        Me.HelpProvider.SetShowHelp(Me.txtRegName, CType(resources.GetObject("txtRegName.ShowHelp"), Boolean))
        Me.txtRegName.Tag = ""
        Me.ToolTip.SetToolTip(Me.txtRegName, resources.GetString("txtRegName.ToolTip"))
        '
        'labKey
        '
        resources.ApplyResources(Me.labKey, "labKey")
        Me.labKey.Name = "labKey"
        Me.HelpProvider.SetShowHelp(Me.labKey, CType(resources.GetObject("labKey.ShowHelp"), Boolean))
        '
        'txtKey
        '
        Me.HelpProvider.SetHelpKeyword(Me.txtKey, resources.GetString("txtKey.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtKey, CType(resources.GetObject("txtKey.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.txtKey, "txtKey")
        Me.txtKey.Name = "txtKey"
        Me.HelpProvider.SetShowHelp(Me.txtKey, CType(resources.GetObject("txtKey.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtKey, resources.GetString("txtKey.ToolTip"))
        '
        'txtEMail
        '
        Me.HelpProvider.SetHelpKeyword(Me.txtEMail, resources.GetString("txtEMail.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtEMail, CType(resources.GetObject("txtEMail.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.txtEMail, "txtEMail")
        Me.txtEMail.Name = "txtEMail"
        Me.HelpProvider.SetShowHelp(Me.txtEMail, CType(resources.GetObject("txtEMail.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtEMail, resources.GetString("txtEMail.ToolTip"))
        '
        'labEmail
        '
        resources.ApplyResources(Me.labEmail, "labEmail")
        Me.labEmail.Name = "labEmail"
        Me.HelpProvider.SetShowHelp(Me.labEmail, CType(resources.GetObject("labEmail.ShowHelp"), Boolean))
        '
        'dlgLizenz
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.txtEMail)
        Me.Controls.Add(Me.labEmail)
        Me.Controls.Add(Me.txtKey)
        Me.Controls.Add(Me.labKey)
        Me.Controls.Add(Me.txtRegName)
        Me.Controls.Add(Me.labName)
        Me.Controls.Add(Me.labHinweisText)
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgLizenz"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents labHinweisText As System.Windows.Forms.Label
    Friend WithEvents labName As System.Windows.Forms.Label
    Friend WithEvents txtRegName As System.Windows.Forms.TextBox
    Friend WithEvents labKey As System.Windows.Forms.Label
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents txtEMail As System.Windows.Forms.TextBox
    Friend WithEvents labEmail As System.Windows.Forms.Label
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents btnLicense As ColorButton
End Class
