Imports System.ComponentModel
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgFaceSearchProperties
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgFaceSearchProperties))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.staSize = New System.Windows.Forms.Label()
        Me.chkFilter = New System.Windows.Forms.CheckBox()
        Me.btnClose = New ColorButton()
        Me.cmbFaceParamerters = New System.Windows.Forms.ComboBox()
        Me.btnFavoriteAdd = New System.Windows.Forms.Button()
        Me.btnFavoritesDel = New System.Windows.Forms.Button()
        Me.labSearchmode = New System.Windows.Forms.Label()
        Me.labSearchType = New System.Windows.Forms.Label()
        Me.cmbSearchType = New System.Windows.Forms.ComboBox()
        Me.labDirection = New System.Windows.Forms.Label()
        Me.cmbSearchDirection = New System.Windows.Forms.ComboBox()
        Me.chkMultiProcessor = New System.Windows.Forms.CheckBox()
        Me.labSearchSize = New System.Windows.Forms.Label()
        Me.cmbImageSize = New System.Windows.Forms.ComboBox()
        Me.labMinSearchDivisor = New System.Windows.Forms.Label()
        Me.numMinFaceDivisor = New System.Windows.Forms.NumericUpDown()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMaster.SuspendLayout()
        CType(Me.numMinFaceDivisor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.ColumnCount = 4
        Me.tlpMaster.RowCount = 8
        Me.tlpMaster.Controls.Add(Me.staSize, 2, 5)
        Me.tlpMaster.Controls.Add(Me.chkFilter, 0, 6)
        Me.tlpMaster.Controls.Add(Me.btnClose, 0, 7)
        Me.tlpMaster.Controls.Add(Me.cmbFaceParamerters, 1, 0)
        Me.tlpMaster.Controls.Add(Me.btnFavoriteAdd, 2, 0)
        Me.tlpMaster.Controls.Add(Me.btnFavoritesDel, 3, 0)
        Me.tlpMaster.Controls.Add(Me.labSearchmode, 0, 0)
        Me.tlpMaster.Controls.Add(Me.labSearchType, 0, 1)
        Me.tlpMaster.Controls.Add(Me.cmbSearchType, 1, 1)
        Me.tlpMaster.Controls.Add(Me.labDirection, 0, 2)
        Me.tlpMaster.Controls.Add(Me.cmbSearchDirection, 1, 2)
        Me.tlpMaster.Controls.Add(Me.chkMultiProcessor, 0, 3)
        Me.tlpMaster.Controls.Add(Me.labSearchSize, 0, 4)
        Me.tlpMaster.Controls.Add(Me.cmbImageSize, 1, 4)
        Me.tlpMaster.Controls.Add(Me.labMinSearchDivisor, 0, 5)
        Me.tlpMaster.Controls.Add(Me.numMinFaceDivisor, 1, 5)
        Me.tlpMaster.Name = "tlpMaster"
        Me.ToolTip.SetToolTip(Me.tlpMaster, resources.GetString("tlpMaster.ToolTip"))
        '
        'staSize
        '
        resources.ApplyResources(Me.staSize, "staSize")
        Me.staSize.BackColor = System.Drawing.SystemColors.Control
        Me.staSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpMaster.SetColumnSpan(Me.staSize, 2)
        Me.staSize.Name = "staSize"
        Me.ToolTip.SetToolTip(Me.staSize, resources.GetString("staSize.ToolTip"))
        '
        'chkFilter
        '
        resources.ApplyResources(Me.chkFilter, "chkFilter")
        Me.tlpMaster.SetColumnSpan(Me.chkFilter, 4)
        Me.chkFilter.Name = "chkFilter"
        Me.ToolTip.SetToolTip(Me.chkFilter, resources.GetString("chkFilter.ToolTip"))
        Me.chkFilter.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.tlpMaster.SetColumnSpan(Me.btnClose, 4)
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnClose.Name = "btnClose"
        Me.btnClose.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnClose.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnClose, resources.GetString("btnClose.ToolTip"))
        Me.btnClose.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnClose.UserResize = New System.Drawing.Size(0, 0)
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'cmbFaceParamerters
        '
        resources.ApplyResources(Me.cmbFaceParamerters, "cmbFaceParamerters")
        Me.cmbFaceParamerters.DisplayMember = "Obj"
        Me.cmbFaceParamerters.FormattingEnabled = True
        Me.cmbFaceParamerters.Name = "cmbFaceParamerters"
        Me.ToolTip.SetToolTip(Me.cmbFaceParamerters, resources.GetString("cmbFaceParamerters.ToolTip"))
        Me.cmbFaceParamerters.ValueMember = "Value"
        '
        'btnFavoriteAdd
        '
        resources.ApplyResources(Me.btnFavoriteAdd, "btnFavoriteAdd")
        Me.btnFavoriteAdd.Image = Global.My.Resources.Resources.ArrowGreenRight
        Me.btnFavoriteAdd.Name = "btnFavoriteAdd"
        Me.btnFavoriteAdd.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnFavoriteAdd, resources.GetString("btnFavoriteAdd.ToolTip"))
        Me.btnFavoriteAdd.UseVisualStyleBackColor = True
        '
        'btnFavoritesDel
        '
        resources.ApplyResources(Me.btnFavoritesDel, "btnFavoritesDel")
        Me.btnFavoritesDel.Name = "btnFavoritesDel"
        Me.btnFavoritesDel.TabStop = False
        Me.ToolTip.SetToolTip(Me.btnFavoritesDel, resources.GetString("btnFavoritesDel.ToolTip"))
        Me.btnFavoritesDel.UseVisualStyleBackColor = True
        '
        'labSearchmode
        '
        resources.ApplyResources(Me.labSearchmode, "labSearchmode")
        Me.labSearchmode.Name = "labSearchmode"
        Me.ToolTip.SetToolTip(Me.labSearchmode, resources.GetString("labSearchmode.ToolTip"))
        '
        'labSearchType
        '
        resources.ApplyResources(Me.labSearchType, "labSearchType")
        Me.labSearchType.Name = "labSearchType"
        Me.ToolTip.SetToolTip(Me.labSearchType, resources.GetString("labSearchType.ToolTip"))
        '
        'cmbSearchType
        '
        resources.ApplyResources(Me.cmbSearchType, "cmbSearchType")
        Me.tlpMaster.SetColumnSpan(Me.cmbSearchType, 3)
        Me.cmbSearchType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSearchType.FormattingEnabled = True
        Me.cmbSearchType.Name = "cmbSearchType"
        Me.ToolTip.SetToolTip(Me.cmbSearchType, resources.GetString("cmbSearchType.ToolTip"))
        '
        'labDirection
        '
        resources.ApplyResources(Me.labDirection, "labDirection")
        Me.labDirection.Name = "labDirection"
        Me.ToolTip.SetToolTip(Me.labDirection, resources.GetString("labDirection.ToolTip"))
        '
        'cmbSearchDirection
        '
        resources.ApplyResources(Me.cmbSearchDirection, "cmbSearchDirection")
        Me.tlpMaster.SetColumnSpan(Me.cmbSearchDirection, 3)
        Me.cmbSearchDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSearchDirection.FormattingEnabled = True
        Me.cmbSearchDirection.Name = "cmbSearchDirection"
        Me.ToolTip.SetToolTip(Me.cmbSearchDirection, resources.GetString("cmbSearchDirection.ToolTip"))
        '
        'chkMultiProcessor
        '
        resources.ApplyResources(Me.chkMultiProcessor, "chkMultiProcessor")
        Me.chkMultiProcessor.Checked = True
        Me.chkMultiProcessor.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tlpMaster.SetColumnSpan(Me.chkMultiProcessor, 4)
        Me.chkMultiProcessor.Name = "chkMultiProcessor"
        Me.ToolTip.SetToolTip(Me.chkMultiProcessor, resources.GetString("chkMultiProcessor.ToolTip"))
        Me.chkMultiProcessor.UseVisualStyleBackColor = True
        '
        'labSearchSize
        '
        resources.ApplyResources(Me.labSearchSize, "labSearchSize")
        Me.labSearchSize.Name = "labSearchSize"
        Me.ToolTip.SetToolTip(Me.labSearchSize, resources.GetString("labSearchSize.ToolTip"))
        '
        'cmbImageSize
        '
        resources.ApplyResources(Me.cmbImageSize, "cmbImageSize")
        Me.tlpMaster.SetColumnSpan(Me.cmbImageSize, 3)
        Me.cmbImageSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbImageSize.FormattingEnabled = True
        Me.cmbImageSize.Items.AddRange(New Object() {resources.GetString("cmbImageSize.Items"), resources.GetString("cmbImageSize.Items1"), resources.GetString("cmbImageSize.Items2"), resources.GetString("cmbImageSize.Items3"), resources.GetString("cmbImageSize.Items4"), resources.GetString("cmbImageSize.Items5"), resources.GetString("cmbImageSize.Items6"), resources.GetString("cmbImageSize.Items7"), resources.GetString("cmbImageSize.Items8")})
        Me.cmbImageSize.Name = "cmbImageSize"
        Me.ToolTip.SetToolTip(Me.cmbImageSize, resources.GetString("cmbImageSize.ToolTip"))
        '
        'labMinSearchDivisor
        '
        resources.ApplyResources(Me.labMinSearchDivisor, "labMinSearchDivisor")
        Me.labMinSearchDivisor.Name = "labMinSearchDivisor"
        Me.ToolTip.SetToolTip(Me.labMinSearchDivisor, resources.GetString("labMinSearchDivisor.ToolTip"))
        '
        'numMinFaceDivisor
        '
        resources.ApplyResources(Me.numMinFaceDivisor, "numMinFaceDivisor")
        Me.numMinFaceDivisor.Maximum = New Decimal(New Integer() {512, 0, 0, 0})
        Me.numMinFaceDivisor.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.numMinFaceDivisor.Name = "numMinFaceDivisor"
        Me.ToolTip.SetToolTip(Me.numMinFaceDivisor, resources.GetString("numMinFaceDivisor.ToolTip"))
        Me.numMinFaceDivisor.Value = New Decimal(New Integer() {16, 0, 0, 0})
        '
        'dlgFaceSearchProperties
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpMaster)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgFaceSearchProperties"
        Me.ShowInTaskbar = False
        Me.ToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        CType(Me.numMinFaceDivisor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labSearchmode As System.Windows.Forms.Label
    Friend WithEvents btnFavoriteAdd As System.Windows.Forms.Button
    Friend WithEvents btnFavoritesDel As System.Windows.Forms.Button
    Friend WithEvents cmbFaceParamerters As System.Windows.Forms.ComboBox
    Friend WithEvents labSearchType As System.Windows.Forms.Label
    Friend WithEvents cmbSearchType As System.Windows.Forms.ComboBox
    Friend WithEvents labDirection As System.Windows.Forms.Label
    Friend WithEvents cmbSearchDirection As System.Windows.Forms.ComboBox
    Friend WithEvents chkMultiProcessor As System.Windows.Forms.CheckBox
    Friend WithEvents labSearchSize As System.Windows.Forms.Label
    Friend WithEvents cmbImageSize As System.Windows.Forms.ComboBox
    Friend WithEvents labMinSearchDivisor As System.Windows.Forms.Label
    Friend WithEvents numMinFaceDivisor As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnClose As ColorButton
    Friend WithEvents chkFilter As System.Windows.Forms.CheckBox
    Friend WithEvents staSize As System.Windows.Forms.Label
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
End Class
