<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class WPStructure
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.btnCopy = New ColorButton()
        Me.View = New System.Windows.Forms.TreeView()
        Me.btnCollapse = New ColorButton()
        Me.btnExpand = New ColorButton()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        TableLayoutPanel1.ColumnCount = 4
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel1.Controls.Add(Me.btnCopy, 2, 0)
        TableLayoutPanel1.Controls.Add(Me.View, 0, 1)
        TableLayoutPanel1.Controls.Add(Me.btnCollapse, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.btnExpand, 1, 0)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.Location = New System.Drawing.Point(1, 1)
        TableLayoutPanel1.Name = ""
        TableLayoutPanel1.RowCount = 2
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel1.Size = New System.Drawing.Size(148, 148)
        TableLayoutPanel1.TabIndex = 0
        '
        'btnCopy
        '
        Me.btnCopy.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnCopy.BackColor = System.Drawing.Color.White
        Me.btnCopy.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnCopy.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCopy.Image = Global.My.Resources.Resources.Copy
        Me.btnCopy.Location = New System.Drawing.Point(51, 1)
        Me.btnCopy.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCopy.Name = ""
        Me.btnCopy.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnCopy.Size = New System.Drawing.Size(24, 24)
        Me.btnCopy.StretchImage = True
        Me.btnCopy.TabIndex = 101
        Me.btnCopy.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCopy.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCopy.UseVisualStyleBackColor = False
        '
        'View
        '
        Me.View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.View.BorderStyle = System.Windows.Forms.BorderStyle.None
        TableLayoutPanel1.SetColumnSpan(Me.View, 4)
        Me.View.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.View.Font = New System.Drawing.Font("", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.View.FullRowSelect = True
        Me.View.HideSelection = False
        Me.View.HotTracking = True
        Me.View.Location = New System.Drawing.Point(1, 27)
        Me.View.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.View.Name = "View"
        Me.View.PathSeparator = "/"
        Me.View.ShowLines = False
        Me.View.ShowNodeToolTips = True
        Me.View.Size = New System.Drawing.Size(146, 120)
        Me.View.TabIndex = 100
        '
        'btnCollapse
        '
        Me.btnCollapse.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnCollapse.BackColor = System.Drawing.Color.White
        Me.btnCollapse.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnCollapse.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCollapse.Image = Global.My.Resources.Resources.Collapse
        Me.btnCollapse.Location = New System.Drawing.Point(1, 1)
        Me.btnCollapse.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCollapse.Name = ""
        Me.btnCollapse.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnCollapse.Size = New System.Drawing.Size(24, 24)
        Me.btnCollapse.StretchImage = True
        Me.btnCollapse.TabIndex = 1
        Me.btnCollapse.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCollapse.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCollapse.UseVisualStyleBackColor = False
        '
        'btnExpand
        '
        Me.btnExpand.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnExpand.BackColor = System.Drawing.Color.White
        Me.btnExpand.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnExpand.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExpand.Image = Global.My.Resources.Resources.Expand
        Me.btnExpand.Location = New System.Drawing.Point(26, 1)
        Me.btnExpand.Margin = New System.Windows.Forms.Padding(0)
        Me.btnExpand.Name = ""
        Me.btnExpand.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnExpand.Size = New System.Drawing.Size(24, 24)
        Me.btnExpand.StretchImage = True
        Me.btnExpand.TabIndex = 2
        Me.btnExpand.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnExpand.UserResize = New System.Drawing.Size(0, 0)
        Me.btnExpand.UseVisualStyleBackColor = False
        '
        'WPStructure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        Me.Name = ""
        Me.Padding = New System.Windows.Forms.Padding(1)
        TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents View As System.Windows.Forms.TreeView
    Friend WithEvents btnCollapse As ColorButton
    Friend WithEvents btnExpand As ColorButton
    Friend WithEvents btnCopy As ColorButton
End Class
