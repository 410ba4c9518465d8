<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public NotInheritable Class AboutBox
    Inherits Form

#Region "Windows Form Designer generated code "

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If _AreaBrush IsNot Nothing Then
                _AreaBrush.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(AboutBox))
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.btnLizenz = New ColorButton()
        Me.llabeMail = New LinkLabel()
        Me.LogoPictureBox = New PictureBox()
        Me.LabelProductName = New Label()
        Me.LabelVersion = New Label()
        Me.LabelCopyright = New Label()
        Me.LabelCompanyName = New Label()
        Me.TextBoxDescription = New TextBox()
        Me.OKButton = New ColorButton()
        Me.llabHomepage = New LinkLabel()
        Me.TableLayoutPanel.SuspendLayout()
        CType(Me.LogoPictureBox, ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel
        '
        Me.TableLayoutPanel.BackColor = Color.Transparent
        resources.ApplyResources(Me.TableLayoutPanel, "TableLayoutPanel")
        Me.TableLayoutPanel.Controls.Add(Me.btnLizenz, 0, 7)
        Me.TableLayoutPanel.Controls.Add(Me.llabeMail, 1, 6)
        Me.TableLayoutPanel.Controls.Add(Me.LogoPictureBox, 0, 0)
        Me.TableLayoutPanel.Controls.Add(Me.LabelProductName, 1, 0)
        Me.TableLayoutPanel.Controls.Add(Me.LabelVersion, 1, 1)
        Me.TableLayoutPanel.Controls.Add(Me.LabelCopyright, 1, 2)
        Me.TableLayoutPanel.Controls.Add(Me.LabelCompanyName, 1, 3)
        Me.TableLayoutPanel.Controls.Add(Me.TextBoxDescription, 1, 4)
        Me.TableLayoutPanel.Controls.Add(Me.OKButton, 2, 7)
        Me.TableLayoutPanel.Controls.Add(Me.llabHomepage, 1, 5)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        '
        'btnLizenz
        '
        resources.ApplyResources(Me.btnLizenz, "btnLizenz")
        Me.btnLizenz.BackColor = Color.GreenYellow
        Me.btnLizenz.DialogResult = DialogResult.Cancel
        Me.btnLizenz.HotColor = Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnLizenz.Name = "btnLizenz"
        Me.btnLizenz.PressedColor = Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnLizenz.UserOffset = New Size(0, 0)
        Me.btnLizenz.UserResize = New Size(0, 0)
        Me.btnLizenz.UseVisualStyleBackColor = False
        '
        'llabeMail
        '
        resources.ApplyResources(Me.llabeMail, "llabeMail")
        Me.TableLayoutPanel.SetColumnSpan(Me.llabeMail, 2)
        Me.llabeMail.Name = "llabeMail"
        Me.llabeMail.TabStop = True
        Me.llabeMail.UseCompatibleTextRendering = True
        '
        'LogoPictureBox
        '
        resources.ApplyResources(Me.LogoPictureBox, "LogoPictureBox")
        Me.LogoPictureBox.Image = Global.My.Resources.WPInfo
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.TableLayoutPanel.SetRowSpan(Me.LogoPictureBox, 7)
        Me.LogoPictureBox.TabStop = False
        '
        'LabelProductName
        '
        Me.TableLayoutPanel.SetColumnSpan(Me.LabelProductName, 2)
        resources.ApplyResources(Me.LabelProductName, "LabelProductName")
        Me.LabelProductName.Name = "LabelProductName"
        '
        'LabelVersion
        '
        Me.TableLayoutPanel.SetColumnSpan(Me.LabelVersion, 2)
        resources.ApplyResources(Me.LabelVersion, "LabelVersion")
        Me.LabelVersion.Name = "LabelVersion"
        '
        'LabelCopyright
        '
        Me.TableLayoutPanel.SetColumnSpan(Me.LabelCopyright, 2)
        resources.ApplyResources(Me.LabelCopyright, "LabelCopyright")
        Me.LabelCopyright.Name = "LabelCopyright"
        '
        'LabelCompanyName
        '
        Me.TableLayoutPanel.SetColumnSpan(Me.LabelCompanyName, 2)
        resources.ApplyResources(Me.LabelCompanyName, "LabelCompanyName")
        Me.LabelCompanyName.Name = "LabelCompanyName"
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.BackColor = SystemColors.ControlLightLight
        Me.TableLayoutPanel.SetColumnSpan(Me.TextBoxDescription, 2)
        resources.ApplyResources(Me.TextBoxDescription, "TextBoxDescription")
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.ReadOnly = True
        Me.TextBoxDescription.TabStop = False
        Me.TextBoxDescription.Tag = ""
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.BackColor = Color.ForestGreen
        Me.OKButton.DialogResult = DialogResult.Cancel
        Me.OKButton.ForeColor = Color.White
        Me.OKButton.HotColor = Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.OKButton.Name = "OKButton"
        Me.OKButton.PressedColor = Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.OKButton.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.OKButton.UserOffset = New Size(0, 0)
        Me.OKButton.UserResize = New Size(0, 0)
        Me.OKButton.UseVisualStyleBackColor = False
        '
        'llabHomepage
        '
        resources.ApplyResources(Me.llabHomepage, "llabHomepage")
        Me.TableLayoutPanel.SetColumnSpan(Me.llabHomepage, 2)
        Me.llabHomepage.Name = "llabHomepage"
        Me.llabHomepage.TabStop = True
        Me.llabHomepage.UseCompatibleTextRendering = True
        '
        'AboutBox
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.BackColor = SystemColors.ControlLightLight
        Me.CancelButton = Me.OKButton
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutBox"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel.ResumeLayout(False)
        Me.TableLayoutPanel.PerformLayout()
        CType(Me.LogoPictureBox, ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LogoPictureBox As PictureBox
    Friend WithEvents LabelProductName As Label
    Friend WithEvents LabelVersion As Label
    Friend WithEvents LabelCompanyName As Label
    Friend WithEvents TextBoxDescription As TextBox
    Friend WithEvents OKButton As ColorButton
    Friend WithEvents LabelCopyright As Label
    Friend WithEvents llabeMail As LinkLabel
    Friend WithEvents llabHomepage As LinkLabel
    Friend WithEvents btnLizenz As ColorButton

#End Region

End Class
