<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class IPTCByLineGrid
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IPTCByLineGrid))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btnEdit = New ColorButton()
        Me.Grid = New System.Windows.Forms.DataGridView()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.btnExif = New ColorButton()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColorButtonColumn1 = New RenraRia.Grid.ColorButtonColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ByLineTitle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ByLineTitleAdd = New RenraRia.Grid.ColorButtonColumn()
        Me.ByLine = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BylineAdd = New RenraRia.Grid.ColorButtonColumn()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel1.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(TableLayoutPanel1, "TableLayoutPanel1")
        TableLayoutPanel1.Controls.Add(Me.btnEdit, 1, 0)
        TableLayoutPanel1.Controls.Add(Me.Grid, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.btnDelete, 1, 2)
        TableLayoutPanel1.Controls.Add(Me.btnUp, 1, 3)
        TableLayoutPanel1.Controls.Add(Me.btnDown, 1, 4)
        TableLayoutPanel1.Controls.Add(Me.btnExif, 1, 1)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'btnEdit
        '
        resources.ApplyResources(Me.btnEdit, "btnEdit")
        Me.btnEdit.BackColor = System.Drawing.SystemColors.Control
        Me.btnEdit.CheckOnClick = True
        Me.btnEdit.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnEdit.Image = Global.My.Resources.Resources.write
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnEdit.TabStop = False
        Me.btnEdit.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnEdit.UserResize = New System.Drawing.Size(0, 0)
        Me.btnEdit.UseVisualStyleBackColor = False
        Me.btnEdit.Wrap = False
        '
        'Grid
        '
        resources.ApplyResources(Me.Grid, "Grid")
        Me.Grid.AllowUserToResizeRows = False
        Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ByLineTitle, Me.ByLineTitleAdd, Me.ByLine, Me.BylineAdd})
        Me.Grid.Name = "Grid"
        Me.Grid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        TableLayoutPanel1.SetRowSpan(Me.Grid, 6)
        Me.Grid.RowTemplate.Height = 18
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.TabStop = False
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnUp
        '
        resources.ApplyResources(Me.btnUp, "btnUp")
        Me.btnUp.Name = "btnUp"
        Me.btnUp.TabStop = False
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'btnDown
        '
        resources.ApplyResources(Me.btnDown, "btnDown")
        Me.btnDown.Name = "btnDown"
        Me.btnDown.TabStop = False
        Me.btnDown.UseVisualStyleBackColor = True
        '
        'btnExif
        '
        resources.ApplyResources(Me.btnExif, "btnExif")
        Me.btnExif.BackColor = System.Drawing.Color.Yellow
        Me.btnExif.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExif.Image = Global.My.Resources.Resources.ImportLeft
        Me.btnExif.Name = "btnExif"
        Me.btnExif.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnExif.TabStop = False
        Me.btnExif.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnExif.UserResize = New System.Drawing.Size(0, 0)
        Me.btnExif.UseVisualStyleBackColor = False
        Me.btnExif.Wrap = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.DataGridViewTextBoxColumn1, "DataGridViewTextBoxColumn1")
        Me.DataGridViewTextBoxColumn1.MaxInputLength = 32
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'ColorButtonColumn1
        '
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.Transparent
        Me.ColorButtonColumn1.DefaultCellStyle = DataGridViewCellStyle1
        Me.ColorButtonColumn1.Format = ColorButton.ColorButtonStyle.Standard
        resources.ApplyResources(Me.ColorButtonColumn1, "ColorButtonColumn1")
        Me.ColorButtonColumn1.Name = "ColorButtonColumn1"
        Me.ColorButtonColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.DataGridViewTextBoxColumn2, "DataGridViewTextBoxColumn2")
        Me.DataGridViewTextBoxColumn2.MaxInputLength = 32
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'ByLineTitle
        '
        Me.ByLineTitle.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.ByLineTitle, "ByLineTitle")
        Me.ByLineTitle.MaxInputLength = 32
        Me.ByLineTitle.Name = "ByLineTitle"
        '
        'ByLineTitleAdd
        '
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Transparent
        Me.ByLineTitleAdd.DefaultCellStyle = DataGridViewCellStyle2
        Me.ByLineTitleAdd.Format = ColorButton.ColorButtonStyle.Standard
        resources.ApplyResources(Me.ByLineTitleAdd, "ByLineTitleAdd")
        Me.ByLineTitleAdd.Name = "ByLineTitleAdd"
        Me.ByLineTitleAdd.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'ByLine
        '
        Me.ByLine.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.ByLine, "ByLine")
        Me.ByLine.MaxInputLength = 32
        Me.ByLine.Name = "ByLine"
        '
        'BylineAdd
        '
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.Transparent
        Me.BylineAdd.DefaultCellStyle = DataGridViewCellStyle3
        Me.BylineAdd.Format = ColorButton.ColorButtonStyle.Standard
        resources.ApplyResources(Me.BylineAdd, "BylineAdd")
        Me.BylineAdd.Name = "BylineAdd"
        Me.BylineAdd.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'IPTCByLineGrid
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        MyBase.Name = "IPTCByLineGrid"
        TableLayoutPanel1.ResumeLayout(False)
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected WithEvents btnDelete As System.Windows.Forms.Button
    Protected WithEvents Grid As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Protected WithEvents btnExif As ColorButton
    Protected WithEvents btnEdit As ColorButton
    Friend WithEvents ColorButtonColumn1 As RenraRia.Grid.ColorButtonColumn
    Friend WithEvents ByLineTitle As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ByLineTitleAdd As RenraRia.Grid.ColorButtonColumn
    Friend WithEvents ByLine As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BylineAdd As RenraRia.Grid.ColorButtonColumn
End Class
