Imports System.ComponentModel
Imports RenraRia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgGridSectionHeaderEdit

    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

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

    'Required by the Windows Form Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(DlgGridSectionHeaderEdit))
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.txtSectionName = New System.Windows.Forms.TextBox()
        Me.ccmbForeColor = New WPColorComboBox()
        Me.ccmbBackColor = New WPColorComboBox()
        Dim lblLabelForeColor As System.Windows.Forms.Label
        lblLabelForeColor = New System.Windows.Forms.Label()
        Dim lblSectionName As System.Windows.Forms.Label
        lblSectionName = New System.Windows.Forms.Label()
        Dim lblLabelBackColor As System.Windows.Forms.Label
        lblLabelBackColor = New System.Windows.Forms.Label()
        Me.tlpMaster.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLabelForeColor
        '
        resources.ApplyResources(lblLabelForeColor, "lblLabelForeColor")
        lblLabelForeColor.Name = "lblLabelForeColor"
        '
        'lblSectionName
        '
        resources.ApplyResources(lblSectionName, "lblSectionName")
        lblSectionName.Name = "lblSectionName"
        '
        'lblLabelBackColor
        '
        resources.ApplyResources(lblLabelBackColor, "lblLabelBackColor")
        lblLabelBackColor.Name = "lblLabelBackColor"
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.OK_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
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
        Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(lblLabelForeColor, 0, 1)
        Me.tlpMaster.Controls.Add(lblSectionName, 0, 0)
        Me.tlpMaster.Controls.Add(Me.txtSectionName, 1, 0)
        Me.tlpMaster.Controls.Add(Me.Cancel_Button, 3, 4)
        Me.tlpMaster.Controls.Add(Me.OK_Button, 2, 4)
        Me.tlpMaster.Controls.Add(lblLabelBackColor, 0, 2)
        Me.tlpMaster.Controls.Add(Me.ccmbForeColor, 1, 1)
        Me.tlpMaster.Controls.Add(Me.ccmbBackColor, 1, 2)
        Me.tlpMaster.Name = "tlpMaster"
        '
        'txtSectionName
        '
        Me.tlpMaster.SetColumnSpan(Me.txtSectionName, 3)
        resources.ApplyResources(Me.txtSectionName, "txtSectionName")
        Me.txtSectionName.Name = "txtSectionName"
        '
        'ccmbForeColor
        '
        Me.ccmbForeColor.BackColor = System.Drawing.SystemColors.Control
        Me.tlpMaster.SetColumnSpan(Me.ccmbForeColor, 3)
        Me.ccmbForeColor.CurrentColor = System.Drawing.Color.Empty
        Me.ccmbForeColor.DisplayMember = "Name"
        resources.ApplyResources(Me.ccmbForeColor, "ccmbForeColor")
        Me.ccmbForeColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.ccmbForeColor.FormattingEnabled = True
        Me.ccmbForeColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.ccmbForeColor.ImagePlaceWidth = 25
        Me.ccmbForeColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.ccmbForeColor.Name = "ccmbForeColor"
        Me.ccmbForeColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.ccmbForeColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ccmbForeColor.ViewboxAsBar = False
        '
        'ccmbBackColor
        '
        Me.ccmbBackColor.BackColor = System.Drawing.SystemColors.Control
        Me.tlpMaster.SetColumnSpan(Me.ccmbBackColor, 3)
        Me.ccmbBackColor.CurrentColor = System.Drawing.Color.Empty
        Me.ccmbBackColor.DisplayMember = "Name"
        resources.ApplyResources(Me.ccmbBackColor, "ccmbBackColor")
        Me.ccmbBackColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.ccmbBackColor.FormattingEnabled = True
        Me.ccmbBackColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.ccmbBackColor.ImagePlaceWidth = 25
        Me.ccmbBackColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.ccmbBackColor.Name = "ccmbBackColor"
        Me.ccmbBackColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.ccmbBackColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ccmbBackColor.ViewboxAsBar = False
        '
        'DlgGridSectionHeaderEdit
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.tlpMaster)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgGridSectionHeaderEdit"
        Me.ShowInTaskbar = False
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMaster As TableLayoutPanel
    Private WithEvents OK_Button As ColorButton
    Private WithEvents Cancel_Button As ColorButton
    Private WithEvents txtSectionName As TextBox
    Private WithEvents ccmbForeColor As WPColorComboBox
    Private WithEvents ccmbBackColor As WPColorComboBox

#End Region

End Class
