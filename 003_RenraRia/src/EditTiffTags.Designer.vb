Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditTiffTags
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      DisposeInternal(disposing)
      If disposing Then
        If components IsNot Nothing Then
          components.Dispose()
        End If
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
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim TableExifValue As System.Windows.Forms.TableLayoutPanel
    Dim lblExifTag As System.Windows.Forms.Label
    Dim lblValueType As System.Windows.Forms.Label
    Dim lblValue As System.Windows.Forms.Label
    Dim GroupBox1 As System.Windows.Forms.GroupBox
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditTiffTags))
    Me.cmbExifTagNames = New System.Windows.Forms.ComboBox()
    Me.cmbValueType = New System.Windows.Forms.ComboBox()
    Me.cmdExifValueDelete = New System.Windows.Forms.Button()
    Me.txtExifEditValue = New System.Windows.Forms.TextBox()
    Me.cmdExifValueAdd = New System.Windows.Forms.Button()
    Me.lstValues = New System.Windows.Forms.ListBox()
    Me.TableExifWorkButtons = New System.Windows.Forms.TableLayoutPanel()
    Me.cmdExifWorkAccept = New ColorButton()
    Me.cmdExifWorkCancel = New ColorButton()
    Me.cmdExifWorkOk = New ColorButton()
    Me.cmbUndefValueType = New System.Windows.Forms.ComboBox()
    Me.txtExifTag = New System.Windows.Forms.NumericUpDown()
    TableExifValue = New System.Windows.Forms.TableLayoutPanel()
    lblExifTag = New System.Windows.Forms.Label()
    lblValueType = New System.Windows.Forms.Label()
    lblValue = New System.Windows.Forms.Label()
    GroupBox1 = New System.Windows.Forms.GroupBox()
    TableExifValue.SuspendLayout()
    Me.TableExifWorkButtons.SuspendLayout()
    CType(Me.txtExifTag, System.ComponentModel.ISupportInitialize).BeginInit()
    GroupBox1.SuspendLayout()
    Me.SuspendLayout()
    '
    'TableExifValue
    '
    resources.ApplyResources(TableExifValue, "TableExifValue")
    TableExifValue.Controls.Add(lblExifTag, 0, 0)
    TableExifValue.Controls.Add(Me.cmbExifTagNames, 2, 0)
    TableExifValue.Controls.Add(lblValueType, 0, 1)
    TableExifValue.Controls.Add(Me.cmbValueType, 1, 1)
    TableExifValue.Controls.Add(lblValue, 0, 2)
    TableExifValue.Controls.Add(Me.cmdExifValueDelete, 4, 3)
    TableExifValue.Controls.Add(Me.txtExifEditValue, 1, 2)
    TableExifValue.Controls.Add(Me.cmdExifValueAdd, 3, 2)
    TableExifValue.Controls.Add(Me.lstValues, 1, 3)
    TableExifValue.Controls.Add(Me.TableExifWorkButtons, 1, 4)
    TableExifValue.Controls.Add(Me.cmbUndefValueType, 2, 3)
    TableExifValue.Controls.Add(Me.txtExifTag, 1, 0)
    TableExifValue.Name = "TableExifValue"
    '
    'lblExifTag
    '
    resources.ApplyResources(lblExifTag, "lblExifTag")
    lblExifTag.Name = "lblExifTag"
    '
    'cmbExifTagNames
    '
    resources.ApplyResources(Me.cmbExifTagNames, "cmbExifTagNames")
    TableExifValue.SetColumnSpan(Me.cmbExifTagNames, 2)
    Me.cmbExifTagNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbExifTagNames.Name = "cmbExifTagNames"
    '
    'lblValueType
    '
    resources.ApplyResources(lblValueType, "lblValueType")
    lblValueType.Name = "lblValueType"
    '
    'cmbValueType
    '
    resources.ApplyResources(Me.cmbValueType, "cmbValueType")
    TableExifValue.SetColumnSpan(Me.cmbValueType, 3)
    Me.cmbValueType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbValueType.Name = "cmbValueType"
    '
    'lblValue
    '
    resources.ApplyResources(lblValue, "lblValue")
    lblValue.Name = "lblValue"
    '
    'cmdExifValueDelete
    '
    resources.ApplyResources(Me.cmdExifValueDelete, "cmdExifValueDelete")
    Me.cmdExifValueDelete.Name = "cmdExifValueDelete"
    Me.cmdExifValueDelete.UseVisualStyleBackColor = True
    '
    'txtExifEditValue
    '
    resources.ApplyResources(Me.txtExifEditValue, "txtExifEditValue")
    TableExifValue.SetColumnSpan(Me.txtExifEditValue, 2)
    Me.txtExifEditValue.Name = "txtExifEditValue"
    '
    'cmdExifValueAdd
    '
    resources.ApplyResources(Me.cmdExifValueAdd, "cmdExifValueAdd")
    Me.cmdExifValueAdd.Name = "cmdExifValueAdd"
    Me.cmdExifValueAdd.Tag = ""
    Me.cmdExifValueAdd.UseVisualStyleBackColor = True
    '
    'lstValues
    '
    resources.ApplyResources(Me.lstValues, "lstValues")
    Me.lstValues.Name = "lstValues"
    '
    'TableExifWorkButtons
    '
    resources.ApplyResources(Me.TableExifWorkButtons, "TableExifWorkButtons")
    TableExifValue.SetColumnSpan(Me.TableExifWorkButtons, 3)
    Me.TableExifWorkButtons.Controls.Add(Me.cmdExifWorkAccept, 2, 0)
    Me.TableExifWorkButtons.Controls.Add(Me.cmdExifWorkCancel, 1, 0)
    Me.TableExifWorkButtons.Controls.Add(Me.cmdExifWorkOk, 0, 0)
    Me.TableExifWorkButtons.Name = "TableExifWorkButtons"
    '
    'cmdExifWorkAccept
    '
    Me.cmdExifWorkAccept.BackColor = System.Drawing.Color.DeepSkyBlue
    Me.cmdExifWorkAccept.ForeColor = System.Drawing.Color.White
    Me.cmdExifWorkAccept.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
    resources.ApplyResources(Me.cmdExifWorkAccept, "cmdExifWorkAccept")
    Me.cmdExifWorkAccept.Name = "cmdExifWorkAccept"
    Me.cmdExifWorkAccept.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
    Me.cmdExifWorkAccept.Text3D = ColorButton.Text3DDirection.UpperLeft
    Me.cmdExifWorkAccept.UserOffset = New System.Drawing.Size(0, 0)
    Me.cmdExifWorkAccept.UserResize = New System.Drawing.Size(0, 0)
    Me.cmdExifWorkAccept.UseVisualStyleBackColor = False
    '
    'cmdExifWorkCancel
    '
    resources.ApplyResources(Me.cmdExifWorkCancel, "cmdExifWorkCancel")
    Me.cmdExifWorkCancel.BackColor = System.Drawing.Color.Maroon
    Me.cmdExifWorkCancel.ForeColor = System.Drawing.Color.White
    Me.cmdExifWorkCancel.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
    Me.cmdExifWorkCancel.Name = "cmdExifWorkCancel"
    Me.cmdExifWorkCancel.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
    Me.cmdExifWorkCancel.Text3D = ColorButton.Text3DDirection.UpperLeft
    Me.cmdExifWorkCancel.UserOffset = New System.Drawing.Size(0, 0)
    Me.cmdExifWorkCancel.UserResize = New System.Drawing.Size(0, 0)
    Me.cmdExifWorkCancel.UseVisualStyleBackColor = False
    '
    'cmdExifWorkOk
    '
    Me.cmdExifWorkOk.BackColor = System.Drawing.Color.ForestGreen
    Me.cmdExifWorkOk.ForeColor = System.Drawing.Color.White
    Me.cmdExifWorkOk.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
    resources.ApplyResources(Me.cmdExifWorkOk, "cmdExifWorkOk")
    Me.cmdExifWorkOk.Name = "cmdExifWorkOk"
    Me.cmdExifWorkOk.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
    Me.cmdExifWorkOk.Text3D = ColorButton.Text3DDirection.UpperLeft
    Me.cmdExifWorkOk.UserOffset = New System.Drawing.Size(0, 0)
    Me.cmdExifWorkOk.UserResize = New System.Drawing.Size(0, 0)
    Me.cmdExifWorkOk.UseVisualStyleBackColor = False
    '
    'cmbUndefValueType
    '
    resources.ApplyResources(Me.cmbUndefValueType, "cmbUndefValueType")
    Me.cmbUndefValueType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbUndefValueType.FormattingEnabled = True
    Me.cmbUndefValueType.Name = "cmbUndefValueType"
    '
    'txtExifTag
    '
    resources.ApplyResources(Me.txtExifTag, "txtExifTag")
    Me.txtExifTag.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
    Me.txtExifTag.Name = "txtExifTag"
    Me.txtExifTag.Tag = ""
    '
    'GroupBox1
    '
    GroupBox1.Controls.Add(TableExifValue)
    resources.ApplyResources(GroupBox1, "GroupBox1")
    GroupBox1.Name = "GroupBox1"
    GroupBox1.TabStop = False
    '
    'EditTiffTags
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(GroupBox1)
    Me.Name = "EditTiffTags"
    TableExifValue.ResumeLayout(False)
    TableExifValue.PerformLayout()
    Me.TableExifWorkButtons.ResumeLayout(False)
    Me.TableExifWorkButtons.PerformLayout()
    CType(Me.txtExifTag, System.ComponentModel.ISupportInitialize).EndInit()
    GroupBox1.ResumeLayout(False)
    GroupBox1.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents txtExifTag As System.Windows.Forms.NumericUpDown
  Friend WithEvents TableExifWorkButtons As System.Windows.Forms.TableLayoutPanel
  Public WithEvents cmbExifTagNames As System.Windows.Forms.ComboBox
  Public WithEvents cmbValueType As System.Windows.Forms.ComboBox
  Public WithEvents cmdExifValueDelete As System.Windows.Forms.Button
  Public WithEvents txtExifEditValue As System.Windows.Forms.TextBox
  Public WithEvents cmdExifValueAdd As System.Windows.Forms.Button
  Public WithEvents lstValues As System.Windows.Forms.ListBox
  Public WithEvents cmdExifWorkAccept As ColorButton
  Public WithEvents cmdExifWorkCancel As ColorButton
  Public WithEvents cmdExifWorkOk As ColorButton
  Public WithEvents cmbUndefValueType As System.Windows.Forms.ComboBox
End Class
