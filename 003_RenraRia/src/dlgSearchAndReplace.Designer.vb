<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgSearchAndReplace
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
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim TableLayoutPanel2 As TableLayoutPanel
        Dim GroupBox5 As GroupBox
        Dim GroupBox1 As GroupBox
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSearchAndReplace))
        Me.chkSearchHideSections = New System.Windows.Forms.CheckBox()
        Me.chkSpelling = New System.Windows.Forms.CheckBox()
        Me.chkOnlyWords = New System.Windows.Forms.CheckBox()
        Me.txtcmbReplace = New WPComboBox()
        Me.labReplace = New System.Windows.Forms.Label()
        Me.labSearch = New System.Windows.Forms.Label()
        Me.txtcmbSearch = New WPComboBox()
        Me.btnSearch = New ColorButton()
        Me.btnReplace = New ColorButton()
        Me.btnReplaceAll = New ColorButton()
        Me.btnReplaceAllSelected = New ColorButton()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.staSearchLeft = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staSearchText = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staSearchRight = New System.Windows.Forms.ToolStripStatusLabel()
        Me.btnClose = New ColorButton()
        Dim TableLayoutPanel3 As TableLayoutPanel
        Dim TableLayoutPanel1 As TableLayoutPanel
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Dim TableLayoutPanel4 As TableLayoutPanel
        GroupBox5 = New System.Windows.Forms.GroupBox()
        TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        GroupBox1 = New System.Windows.Forms.GroupBox()
        TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel1.SuspendLayout()
        TableLayoutPanel2.SuspendLayout()
        GroupBox5.SuspendLayout()
        TableLayoutPanel4.SuspendLayout()
        GroupBox1.SuspendLayout()
        TableLayoutPanel3.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(TableLayoutPanel1, "TableLayoutPanel1")
        TableLayoutPanel1.Controls.Add(TableLayoutPanel2, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.btnSearch, 1, 0)
        TableLayoutPanel1.Controls.Add(Me.btnReplace, 1, 1)
        TableLayoutPanel1.Controls.Add(Me.btnReplaceAll, 1, 2)
        TableLayoutPanel1.Controls.Add(Me.btnReplaceAllSelected, 1, 3)
        TableLayoutPanel1.Controls.Add(Me.StatusStrip, 0, 6)
        TableLayoutPanel1.Controls.Add(Me.btnClose, 1, 5)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(TableLayoutPanel2, "TableLayoutPanel2")
        TableLayoutPanel2.Controls.Add(GroupBox5, 0, 1)
        TableLayoutPanel2.Controls.Add(GroupBox1, 0, 0)
        TableLayoutPanel2.Name = "TableLayoutPanel2"
        TableLayoutPanel1.SetRowSpan(TableLayoutPanel2, 6)
        '
        'GroupBox5
        '
        GroupBox5.Controls.Add(TableLayoutPanel4)
        resources.ApplyResources(GroupBox5, "GroupBox5")
        GroupBox5.Name = "GroupBox5"
        GroupBox5.TabStop = False
        '
        'TableLayoutPanel4
        '
        resources.ApplyResources(TableLayoutPanel4, "TableLayoutPanel4")
        TableLayoutPanel4.Controls.Add(Me.chkSearchHideSections, 0, 2)
        TableLayoutPanel4.Controls.Add(Me.chkSpelling, 0, 1)
        TableLayoutPanel4.Controls.Add(Me.chkOnlyWords, 0, 0)
        TableLayoutPanel4.Name = "TableLayoutPanel4"
        '
        'chkSearchHideSections
        '
        resources.ApplyResources(Me.chkSearchHideSections, "chkSearchHideSections")
        Me.chkSearchHideSections.Name = "chkSearchHideSections"
        Me.chkSearchHideSections.UseVisualStyleBackColor = True
        '
        'chkSpelling
        '
        resources.ApplyResources(Me.chkSpelling, "chkSpelling")
        Me.chkSpelling.Name = "chkSpelling"
        Me.chkSpelling.UseVisualStyleBackColor = True
        '
        'chkOnlyWords
        '
        resources.ApplyResources(Me.chkOnlyWords, "chkOnlyWords")
        Me.chkOnlyWords.Name = "chkOnlyWords"
        Me.chkOnlyWords.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(GroupBox1, "GroupBox1")
        GroupBox1.Controls.Add(TableLayoutPanel3)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.TabStop = False
        '
        'TableLayoutPanel3
        '
        resources.ApplyResources(TableLayoutPanel3, "TableLayoutPanel3")
        TableLayoutPanel3.Controls.Add(Me.txtcmbReplace, 1, 1)
        TableLayoutPanel3.Controls.Add(Me.labReplace, 0, 1)
        TableLayoutPanel3.Controls.Add(Me.labSearch, 0, 0)
        TableLayoutPanel3.Controls.Add(Me.txtcmbSearch, 1, 0)
        TableLayoutPanel3.Name = "TableLayoutPanel3"
        '
        'txtcmbReplace
        '
        resources.ApplyResources(Me.txtcmbReplace, "txtcmbReplace")
        Me.txtcmbReplace.BackColor = System.Drawing.SystemColors.Window
        Me.txtcmbReplace.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.txtcmbReplace.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.txtcmbReplace.FormattingEnabled = True
        Me.txtcmbReplace.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.txtcmbReplace.ImageSize = New System.Drawing.Size(0, 0)
        Me.txtcmbReplace.Name = "txtcmbReplace"
        Me.txtcmbReplace.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.txtcmbReplace.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'labReplace
        '
        resources.ApplyResources(Me.labReplace, "labReplace")
        Me.labReplace.Name = "labReplace"
        '
        'labSearch
        '
        resources.ApplyResources(Me.labSearch, "labSearch")
        Me.labSearch.Name = "labSearch"
        '
        'txtcmbSearch
        '
        resources.ApplyResources(Me.txtcmbSearch, "txtcmbSearch")
        Me.txtcmbSearch.BackColor = System.Drawing.SystemColors.Window
        Me.txtcmbSearch.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.txtcmbSearch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.txtcmbSearch.FormattingEnabled = True
        Me.txtcmbSearch.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.txtcmbSearch.ImageSize = New System.Drawing.Size(0, 0)
        Me.txtcmbSearch.Name = "txtcmbSearch"
        Me.txtcmbSearch.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.txtcmbSearch.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'btnSearch
        '
        Me.btnSearch.BackColor = System.Drawing.Color.ForestGreen
        Me.btnSearch.ForeColor = System.Drawing.Color.White
        Me.btnSearch.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnSearch, "btnSearch")
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnSearch.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnSearch.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnSearch.UserResize = New System.Drawing.Size(0, 0)
        Me.btnSearch.UseVisualStyleBackColor = False
        '
        'btnReplace
        '
        Me.btnReplace.BackColor = System.Drawing.Color.DarkOrange
        Me.btnReplace.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnReplace, "btnReplace")
        Me.btnReplace.Name = "btnReplace"
        Me.btnReplace.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnReplace.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnReplace.UserResize = New System.Drawing.Size(0, 0)
        Me.btnReplace.UseVisualStyleBackColor = False
        '
        'btnReplaceAll
        '
        Me.btnReplaceAll.BackColor = System.Drawing.Color.Maroon
        Me.btnReplaceAll.ForeColor = System.Drawing.Color.White
        Me.btnReplaceAll.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnReplaceAll, "btnReplaceAll")
        Me.btnReplaceAll.Name = "btnReplaceAll"
        Me.btnReplaceAll.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnReplaceAll.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnReplaceAll.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnReplaceAll.UserResize = New System.Drawing.Size(0, 0)
        Me.btnReplaceAll.UseVisualStyleBackColor = False
        '
        'btnReplaceAllSelected
        '
        Me.btnReplaceAllSelected.BackColor = System.Drawing.Color.Yellow
        Me.btnReplaceAllSelected.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnReplaceAllSelected, "btnReplaceAllSelected")
        Me.btnReplaceAllSelected.Name = "btnReplaceAllSelected"
        Me.btnReplaceAllSelected.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnReplaceAllSelected.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnReplaceAllSelected.UserResize = New System.Drawing.Size(0, 0)
        Me.btnReplaceAllSelected.UseVisualStyleBackColor = False
        '
        'StatusStrip
        '
        TableLayoutPanel1.SetColumnSpan(Me.StatusStrip, 2)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.staSearchLeft, Me.staSearchText, Me.staSearchRight})
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Name = "StatusStrip"
        '
        'staSearchLeft
        '
        Me.staSearchLeft.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.staSearchLeft.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter
        Me.staSearchLeft.Name = "staSearchLeft"
        resources.ApplyResources(Me.staSearchLeft, "staSearchLeft")
        Me.staSearchLeft.Spring = True
        '
        'staSearchText
        '
        Me.staSearchText.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staSearchText.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter
        Me.staSearchText.ForeColor = System.Drawing.Color.Red
        Me.staSearchText.Name = "staSearchText"
        resources.ApplyResources(Me.staSearchText, "staSearchText")
        '
        'staSearchRight
        '
        Me.staSearchRight.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.staSearchRight.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter
        Me.staSearchRight.Name = "staSearchRight"
        resources.ApplyResources(Me.staSearchRight, "staSearchRight")
        Me.staSearchRight.Spring = True
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnClose.Name = "btnClose"
        Me.btnClose.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnClose.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnClose.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnClose.UserResize = New System.Drawing.Size(0, 0)
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'dlgSearchAndReplace
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.Name = "dlgSearchAndReplace"
        Me.ShowInTaskbar = False
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        TableLayoutPanel2.ResumeLayout(False)
        TableLayoutPanel2.PerformLayout()
        GroupBox5.ResumeLayout(False)
        TableLayoutPanel4.ResumeLayout(False)
        TableLayoutPanel4.PerformLayout()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        TableLayoutPanel3.ResumeLayout(False)
        TableLayoutPanel3.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkSpelling As System.Windows.Forms.CheckBox
    Friend WithEvents chkOnlyWords As System.Windows.Forms.CheckBox
    Friend WithEvents txtcmbReplace As WPComboBox
    Friend WithEvents labReplace As System.Windows.Forms.Label
    Friend WithEvents labSearch As System.Windows.Forms.Label
    Friend WithEvents txtcmbSearch As WPComboBox
    Friend WithEvents btnSearch As ColorButton
    Friend WithEvents btnReplace As ColorButton
    Friend WithEvents btnReplaceAll As ColorButton
    Friend WithEvents btnReplaceAllSelected As ColorButton
    Friend WithEvents btnClose As ColorButton
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents staSearchLeft As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents staSearchText As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents staSearchRight As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents chkSearchHideSections As System.Windows.Forms.CheckBox
End Class
