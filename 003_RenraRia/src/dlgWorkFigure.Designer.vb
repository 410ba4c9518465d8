<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgWorkFigure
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgWorkFigure))
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.labFrameThickness = New System.Windows.Forms.Label()
        Me.numFrameThickness = New System.Windows.Forms.NumericUpDown()
        Me.labFontSize = New System.Windows.Forms.Label()
        Me.numFontSize = New System.Windows.Forms.NumericUpDown()
        Me.labFont = New System.Windows.Forms.Label()
        Me.cmbFont = New WPComboBox()
        Me.tlpButtons.SuspendLayout()
        Me.tlpMaster.SuspendLayout()
        CType(Me.numFrameThickness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpButtons
        '
        resources.ApplyResources(Me.tlpButtons, "tlpButtons")
        Me.tlpButtons.ColumnCount = 2 ' the table's layout (LayoutSettings) stands in no resource
        Me.tlpButtons.RowCount = 1
        Me.tlpMaster.SetColumnSpan(Me.tlpButtons, 2)
        Me.tlpButtons.Controls.Add(Me.OK_Button, 0, 0)
        Me.tlpButtons.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.tlpButtons.Name = "tlpButtons"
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
        Me.tlpMaster.ColumnCount = 2 ' the table's layout (LayoutSettings) stands in no resource
        Me.tlpMaster.RowCount = 5
        Me.tlpMaster.Controls.Add(Me.tlpButtons, 0, 4)
        Me.tlpMaster.Controls.Add(Me.labFrameThickness, 0, 0)
        Me.tlpMaster.Controls.Add(Me.numFrameThickness, 1, 0)
        Me.tlpMaster.Controls.Add(Me.labFontSize, 0, 2)
        Me.tlpMaster.Controls.Add(Me.numFontSize, 1, 2)
        Me.tlpMaster.Controls.Add(Me.labFont, 0, 1)
        Me.tlpMaster.Controls.Add(Me.cmbFont, 1, 1)
        Me.tlpMaster.Name = "tlpMaster"
        '
        'labFrameThickness
        '
        resources.ApplyResources(Me.labFrameThickness, "labFrameThickness")
        Me.labFrameThickness.Name = "labFrameThickness"
        '
        'numFrameThickness
        '
        resources.ApplyResources(Me.numFrameThickness, "numFrameThickness")
        Me.numFrameThickness.DecimalPlaces = 1
        Me.numFrameThickness.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numFrameThickness.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numFrameThickness.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numFrameThickness.Name = "numFrameThickness"
        Me.numFrameThickness.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'labFontSize
        '
        resources.ApplyResources(Me.labFontSize, "labFontSize")
        Me.labFontSize.Name = "labFontSize"
        '
        'numFontSize
        '
        resources.ApplyResources(Me.numFontSize, "numFontSize")
        Me.numFontSize.DecimalPlaces = 1
        Me.numFontSize.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numFontSize.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numFontSize.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.numFontSize.Name = "numFontSize"
        Me.numFontSize.Value = New Decimal(New Integer() {80, 0, 0, 0})
        '
        'labFont
        '
        resources.ApplyResources(Me.labFont, "labFont")
        Me.labFont.Name = "labFont"
        '
        'cmbFont
        '
        resources.ApplyResources(Me.cmbFont, "cmbFont")
        Me.cmbFont.BackColor = System.Drawing.Color.White
        Me.cmbFont.DisplayMember = "Name"
        Me.cmbFont.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbFont.ForeColor = System.Drawing.Color.Black
        Me.cmbFont.FormattingEnabled = True
        Me.cmbFont.HideText = False
        Me.cmbFont.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbFont.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbFont.Name = "cmbFont"
        Me.cmbFont.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmbFont.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'dlgWorkFigure
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.tlpMaster)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgWorkFigure"
        Me.ShowInTaskbar = False
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        CType(Me.numFrameThickness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpButtons As TableLayoutPanel
    Friend WithEvents tlpMaster As TableLayoutPanel
    Friend WithEvents labFrameThickness As Label
    Friend WithEvents numFrameThickness As NumericUpDown
    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents labFontSize As Label
    Friend WithEvents numFontSize As NumericUpDown
    Friend WithEvents labFont As Label
    Friend WithEvents cmbFont As WPComboBox
End Class
