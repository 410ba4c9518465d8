<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgCombinedValues
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgCombinedValues))
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.labCombinedValues = New System.Windows.Forms.Label()
        Me.grdValues = New WPSectionGrid()
        Me.Variable = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Value = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.tlpButtons.SuspendLayout()
        Me.tlpMaster.SuspendLayout()
        CType(Me.grdValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpButtons
        '
        resources.ApplyResources(Me.tlpButtons, "tlpButtons")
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
        Me.tlpMaster.Controls.Add(Me.tlpButtons, 0, 2)
        Me.tlpMaster.Controls.Add(Me.labCombinedValues, 0, 0)
        Me.tlpMaster.Controls.Add(Me.grdValues, 0, 1)
        Me.tlpMaster.Name = "tlpMaster"
        '
        'labCombinedValues
        '
        resources.ApplyResources(Me.labCombinedValues, "labCombinedValues")
        Me.labCombinedValues.Name = "labCombinedValues"
        '
        'grdValues
        '
        resources.ApplyResources(Me.grdValues, "grdValues")
        Me.grdValues.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdValues.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Variable, Me.Value})
        Me.tlpMaster.SetColumnSpan(Me.grdValues, 2)
        Me.grdValues.DoInit = False
        Me.grdValues.Name = "grdValues"
        Me.grdValues.UseMouseEvents4Programming = False
        '
        'Variable
        '
        resources.ApplyResources(Me.Variable, "Variable")
        Me.Variable.Name = "Variable"
        Me.Variable.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Variable.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'Value
        '
        Me.Value.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.Value, "Value")
        Me.Value.Name = "Value"
        Me.Value.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Value.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dlgCombinedValues
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.tlpMaster)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgCombinedValues"
        Me.ShowInTaskbar = False
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        CType(Me.grdValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpButtons As TableLayoutPanel
    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents tlpMaster As TableLayoutPanel
    Friend WithEvents labCombinedValues As Label
    Friend WithEvents grdValues As WPSectionGrid
    Friend WithEvents Variable As DataGridViewComboBoxColumn
    Friend WithEvents Value As DataGridViewComboBoxColumn
End Class
