<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgCompareEditINIKey
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Private components As System.ComponentModel.IContainer

    Private WithEvents btnNoApply As ColorButton
    Public WithEvents Cancel_Button As ColorButton
    Private WithEvents btnApply As ColorButton
    Public WithEvents txtOldValue As TextBox
    Public WithEvents txtNewValue As TextBox
    Public WithEvents txtOldComment As TextBox
    Public WithEvents txtNewComment As TextBox
    Public WithEvents txtKeyName As TextBox
    Friend WithEvents cmdCopy As ColorButton
    Public WithEvents HelpProvider As HelpProvider

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Dim GroupBox1 As System.Windows.Forms.GroupBox
        Dim TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
        Dim Label4 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label1 As System.Windows.Forms.Label
        Dim Label7 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgCompareEditINIKey))
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.btnNoApply = New ColorButton
        Me.Cancel_Button = New ColorButton
        GroupBox1 = New System.Windows.Forms.GroupBox
        TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Label4 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        Me.txtOldValue = New System.Windows.Forms.TextBox
        Me.txtNewValue = New System.Windows.Forms.TextBox
        Me.txtOldComment = New System.Windows.Forms.TextBox
        Label3 = New System.Windows.Forms.Label
        Label1 = New System.Windows.Forms.Label
        Me.txtNewComment = New System.Windows.Forms.TextBox
        Label7 = New System.Windows.Forms.Label
        Me.txtKeyName = New System.Windows.Forms.TextBox
        Me.btnApply = New ColorButton
        Me.cmdCopy = New ColorButton
        Me.HelpProvider = New System.Windows.Forms.HelpProvider
        TableLayoutPanel1.SuspendLayout()
        GroupBox1.SuspendLayout()
        TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(TableLayoutPanel1, "TableLayoutPanel1")
        TableLayoutPanel1.Controls.Add(Me.btnNoApply, 3, 3)
        TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 4, 3)
        TableLayoutPanel1.Controls.Add(GroupBox1, 0, 2)
        TableLayoutPanel1.Controls.Add(Me.btnApply, 2, 3)
        TableLayoutPanel1.Controls.Add(Me.cmdCopy, 0, 3)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'btnNoApply
        '
        resources.ApplyResources(Me.btnNoApply, "btnNoApply")
        Me.btnNoApply.BackColor = System.Drawing.Color.Black
        Me.btnNoApply.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnNoApply.ForeColor = System.Drawing.Color.White
        Me.btnNoApply.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnNoApply.Name = "btnNoApply"
        Me.btnNoApply.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnNoApply.Text3D = ColorButton.Text3DDirection.None
        Me.btnNoApply.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnNoApply.UserResize = New System.Drawing.Size(0, 0)
        Me.btnNoApply.UseVisualStyleBackColor = False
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
        'GroupBox1
        '
        TableLayoutPanel1.SetColumnSpan(GroupBox1, 5)
        GroupBox1.Controls.Add(TableLayoutPanel2)
        resources.ApplyResources(GroupBox1, "GroupBox1")
        GroupBox1.Name = "GroupBox1"
        GroupBox1.TabStop = False
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(TableLayoutPanel2, "TableLayoutPanel2")
        TableLayoutPanel2.Controls.Add(Label4, 0, 2)
        TableLayoutPanel2.Controls.Add(Label2, 0, 1)
        TableLayoutPanel2.Controls.Add(Me.txtOldValue, 1, 2)
        TableLayoutPanel2.Controls.Add(Me.txtNewValue, 2, 2)
        TableLayoutPanel2.Controls.Add(Me.txtOldComment, 1, 3)
        TableLayoutPanel2.Controls.Add(Label3, 1, 0)
        TableLayoutPanel2.Controls.Add(Label1, 2, 0)
        TableLayoutPanel2.Controls.Add(Me.txtNewComment, 2, 3)
        TableLayoutPanel2.Controls.Add(Label7, 0, 3)
        TableLayoutPanel2.Controls.Add(Me.txtKeyName, 1, 1)
        TableLayoutPanel2.Name = "TableLayoutPanel2"
        '
        'Label4
        '
        resources.ApplyResources(Label4, "Label4")
        Label4.Name = "Label4"
        '
        'Label2
        '
        resources.ApplyResources(Label2, "Label2")
        Label2.Name = "Label2"
        '
        'txtOldValue
        '
        resources.ApplyResources(Me.txtOldValue, "txtOldValue")
        Me.txtOldValue.BackColor = System.Drawing.SystemColors.Window
        Me.txtOldValue.ForeColor = System.Drawing.Color.Black
        Me.txtOldValue.Name = "txtOldValue"
        Me.txtOldValue.ReadOnly = True
        '
        'txtNewValue
        '
        resources.ApplyResources(Me.txtNewValue, "txtNewValue")
        Me.txtNewValue.BackColor = System.Drawing.Color.White
        Me.txtNewValue.ForeColor = System.Drawing.Color.Black
        Me.txtNewValue.Name = "txtNewValue"
        '
        'txtOldComment
        '
        Me.txtOldComment.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtOldComment, "txtOldComment")
        Me.txtOldComment.ForeColor = System.Drawing.Color.Black
        Me.txtOldComment.Name = "txtOldComment"
        Me.txtOldComment.ReadOnly = True
        '
        'Label3
        '
        resources.ApplyResources(Label3, "Label3")
        Label3.Name = "Label3"
        '
        'Label1
        '
        resources.ApplyResources(Label1, "Label1")
        Label1.Name = "Label1"
        '
        'txtNewComment
        '
        Me.txtNewComment.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.txtNewComment, "txtNewComment")
        Me.txtNewComment.ForeColor = System.Drawing.Color.Black
        Me.txtNewComment.Name = "txtNewComment"
        '
        'Label7
        '
        resources.ApplyResources(Label7, "Label7")
        Label7.Name = "Label7"
        '
        'txtKeyName
        '
        resources.ApplyResources(Me.txtKeyName, "txtKeyName")
        Me.txtKeyName.BackColor = System.Drawing.Color.White
        TableLayoutPanel2.SetColumnSpan(Me.txtKeyName, 2)
        Me.txtKeyName.ForeColor = System.Drawing.Color.Black
        Me.txtKeyName.Name = "txtKeyName"
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnApply.ForeColor = System.Drawing.Color.White
        Me.btnApply.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnApply.Name = "btnApply"
        Me.btnApply.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnApply.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnApply.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnApply.UserResize = New System.Drawing.Size(0, 0)
        Me.btnApply.UseVisualStyleBackColor = False
        '
        'cmdCopy
        '
        resources.ApplyResources(Me.cmdCopy, "cmdCopy")
        Me.cmdCopy.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCopy.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdCopy.Image = Global.My.Resources.ResEN.Copy
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdCopy.StretchImage = True
        Me.cmdCopy.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdCopy.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdCopy.UseVisualStyleBackColor = False
        '
        'dlgCompareEditINIKey
        '
        Me.AcceptButton = Me.btnApply
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(TableLayoutPanel1)
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject(""), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgCompareEditINIKey"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject(""), Boolean))
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        TableLayoutPanel1.ResumeLayout(False)
        GroupBox1.ResumeLayout(False)
        TableLayoutPanel2.ResumeLayout(False)
        TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
