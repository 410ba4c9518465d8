<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FileCompareOverrideDialog
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If _ListBoxLabel IsNot Nothing Then

                lstFiles.Controls.Remove(_ListBoxLabel)
                _ListBoxLabel.Dispose()
                _ListBoxLabel = Nothing

            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileCompareOverrideDialog))
        Me.btnCONTINUE = New ColorButton()
        Me.btnCANCEL = New ColorButton()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpSteuerung = New System.Windows.Forms.TableLayoutPanel()
        Me.chkIgnoreFilesWithEqualSize = New System.Windows.Forms.CheckBox()
        Me.labQuestion = New System.Windows.Forms.Label()
        Me.labInfo = New System.Windows.Forms.Label()
        Me.flowLeft = New System.Windows.Forms.FlowLayoutPanel()
        Me.chkFileSource = New System.Windows.Forms.CheckBox()
        Me.staSourceDir = New System.Windows.Forms.Label()
        Me.flowRight = New System.Windows.Forms.FlowLayoutPanel()
        Me.chkFileDest = New System.Windows.Forms.CheckBox()
        Me.staDestDir = New System.Windows.Forms.Label()
        Me.lstFiles = New System.Windows.Forms.ListBox()
        Me.tlpMaster.SuspendLayout()
        Me.tlpSteuerung.SuspendLayout()
        Me.flowLeft.SuspendLayout()
        Me.flowRight.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCONTINUE
        '
        resources.ApplyResources(Me.btnCONTINUE, "btnCONTINUE")
        Me.btnCONTINUE.BackColor = System.Drawing.Color.ForestGreen
        Me.btnCONTINUE.ForeColor = System.Drawing.Color.White
        Me.btnCONTINUE.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCONTINUE.Name = "btnCONTINUE"
        Me.btnCONTINUE.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnCONTINUE.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnCONTINUE.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCONTINUE.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCONTINUE.UseVisualStyleBackColor = False
        '
        'btnCANCEL
        '
        resources.ApplyResources(Me.btnCANCEL, "btnCANCEL")
        Me.btnCANCEL.BackColor = System.Drawing.Color.Maroon
        Me.btnCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCANCEL.ForeColor = System.Drawing.Color.White
        Me.btnCANCEL.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCANCEL.Name = "btnCANCEL"
        Me.btnCANCEL.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnCANCEL.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnCANCEL.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCANCEL.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCANCEL.UseVisualStyleBackColor = False
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.ColumnCount = 3 ' the table's layout (LayoutSettings) stands in no resource; InitList sets column 2's width
        Me.tlpMaster.RowCount = 5
        For Each columnWidth As Single In New Single() {50, 50, 0} : Me.tlpMaster.ColumnStyles.Add(New ColumnStyle(If(columnWidth = 0, SizeType.Absolute, SizeType.Percent), columnWidth)) : Next
        For Each rowHeight As Single In New Single() {0, 0, 0, 100, 0} : Me.tlpMaster.RowStyles.Add(New RowStyle(If(rowHeight = 0, SizeType.AutoSize, SizeType.Percent), rowHeight)) : Next
        Me.tlpMaster.Controls.Add(Me.tlpSteuerung, 0, 4)
        Me.tlpMaster.Controls.Add(Me.labQuestion, 0, 0)
        Me.tlpMaster.Controls.Add(Me.labInfo, 0, 1)
        Me.tlpMaster.Controls.Add(Me.flowLeft, 0, 2)
        Me.tlpMaster.Controls.Add(Me.flowRight, 1, 2)
        Me.tlpMaster.Controls.Add(Me.lstFiles, 0, 3)
        Me.tlpMaster.Name = "tlpMaster"
        '
        'tlpSteuerung
        '
        resources.ApplyResources(Me.tlpSteuerung, "tlpSteuerung")
        Me.tlpSteuerung.BackColor = System.Drawing.SystemColors.Control
        Me.tlpMaster.SetColumnSpan(Me.tlpSteuerung, 3)
        Me.tlpSteuerung.Controls.Add(Me.btnCONTINUE, 1, 0)
        Me.tlpSteuerung.Controls.Add(Me.btnCANCEL, 2, 0)
        Me.tlpSteuerung.Controls.Add(Me.chkIgnoreFilesWithEqualSize, 0, 0)
        Me.tlpSteuerung.Name = "tlpSteuerung"
        '
        'chkIgnoreFilesWithEqualSize
        '
        resources.ApplyResources(Me.chkIgnoreFilesWithEqualSize, "chkIgnoreFilesWithEqualSize")
        Me.chkIgnoreFilesWithEqualSize.Name = "chkIgnoreFilesWithEqualSize"
        Me.chkIgnoreFilesWithEqualSize.UseVisualStyleBackColor = True
        '
        'labQuestion
        '
        resources.ApplyResources(Me.labQuestion, "labQuestion")
        Me.tlpMaster.SetColumnSpan(Me.labQuestion, 3)
        Me.labQuestion.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.labQuestion.Name = "labQuestion"
        '
        'labInfo
        '
        resources.ApplyResources(Me.labInfo, "labInfo")
        Me.tlpMaster.SetColumnSpan(Me.labInfo, 3)
        Me.labInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.labInfo.Name = "labInfo"
        '
        'flowLeft
        '
        resources.ApplyResources(Me.flowLeft, "flowLeft")
        Me.flowLeft.Controls.Add(Me.chkFileSource)
        Me.flowLeft.Controls.Add(Me.staSourceDir)
        Me.flowLeft.Name = "flowLeft"
        '
        'chkFileSource
        '
        resources.ApplyResources(Me.chkFileSource, "chkFileSource")
        Me.chkFileSource.Name = "chkFileSource"
        Me.chkFileSource.UseVisualStyleBackColor = True
        '
        'staSourceDir
        '
        resources.ApplyResources(Me.staSourceDir, "staSourceDir")
        Me.staSourceDir.AutoEllipsis = True
        Me.staSourceDir.CausesValidation = False
        Me.staSourceDir.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.staSourceDir.Name = "staSourceDir"
        '
        'flowRight
        '
        resources.ApplyResources(Me.flowRight, "flowRight")
        Me.flowRight.BackColor = System.Drawing.SystemColors.Window
        Me.tlpMaster.SetColumnSpan(Me.flowRight, 2)
        Me.flowRight.Controls.Add(Me.chkFileDest)
        Me.flowRight.Controls.Add(Me.staDestDir)
        Me.flowRight.Name = "flowRight"
        '
        'chkFileDest
        '
        resources.ApplyResources(Me.chkFileDest, "chkFileDest")
        Me.chkFileDest.Name = "chkFileDest"
        Me.chkFileDest.UseVisualStyleBackColor = True
        '
        'staDestDir
        '
        resources.ApplyResources(Me.staDestDir, "staDestDir")
        Me.staDestDir.AutoEllipsis = True
        Me.staDestDir.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.staDestDir.Name = "staDestDir"
        '
        'lstFiles
        '
        resources.ApplyResources(Me.lstFiles, "lstFiles")
        Me.lstFiles.BackColor = System.Drawing.SystemColors.Window
        Me.lstFiles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpMaster.SetColumnSpan(Me.lstFiles, 3)
        Me.lstFiles.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstFiles.Name = "lstFiles"
        Me.lstFiles.SelectionMode = System.Windows.Forms.SelectionMode.None
        '
        'FileCompareOverrideDialog
        '
        Me.AcceptButton = Me.btnCONTINUE
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.CancelButton = Me.btnCANCEL
        Me.Controls.Add(Me.tlpMaster)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FileCompareOverrideDialog"
        Me.ShowInTaskbar = False
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.tlpSteuerung.ResumeLayout(False)
        Me.flowLeft.ResumeLayout(False)
        Me.flowLeft.PerformLayout()
        Me.flowRight.ResumeLayout(False)
        Me.flowRight.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnCONTINUE As ColorButton
    Friend WithEvents btnCANCEL As ColorButton
    Private WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpSteuerung As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkIgnoreFilesWithEqualSize As System.Windows.Forms.CheckBox
    Friend WithEvents labQuestion As System.Windows.Forms.Label
    Friend WithEvents labInfo As System.Windows.Forms.Label
    Friend WithEvents flowLeft As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents chkFileSource As System.Windows.Forms.CheckBox
    Friend WithEvents staSourceDir As System.Windows.Forms.Label
    Friend WithEvents flowRight As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents chkFileDest As System.Windows.Forms.CheckBox
    Friend WithEvents staDestDir As System.Windows.Forms.Label
    Friend WithEvents lstFiles As System.Windows.Forms.ListBox
End Class
