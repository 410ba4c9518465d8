<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmColorUtilities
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmColorUtilities))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.imgHistogramm = New System.Windows.Forms.Panel()
        Me.grpBrightness = New WPGroupControl()
        Me.tlpBrightness = New System.Windows.Forms.TableLayoutPanel()
        Me.chkBrightness = New System.Windows.Forms.CheckBox()
        Me.grpRGB = New WPGroupControl()
        Me.chkgrpRGB = New System.Windows.Forms.CheckBox()
        Me.tlpRGB = New System.Windows.Forms.TableLayoutPanel()
        Me.chkRed = New System.Windows.Forms.CheckBox()
        Me.chkBlue = New System.Windows.Forms.CheckBox()
        Me.chkGreen = New System.Windows.Forms.CheckBox()
        Me.grpCMYK = New WPGroupControl()
        Me.chkgrpCMYK = New System.Windows.Forms.CheckBox()
        Me.tlpCMYK = New System.Windows.Forms.TableLayoutPanel()
        Me.chkCyan = New System.Windows.Forms.CheckBox()
        Me.chkBlack = New System.Windows.Forms.CheckBox()
        Me.chkYellow = New System.Windows.Forms.CheckBox()
        Me.chkMagenta = New System.Windows.Forms.CheckBox()
        Me.numMinValue = New System.Windows.Forms.NumericUpDown()
        Me.numMaxValue = New System.Windows.Forms.NumericUpDown()
        Me.txtLabel = New System.Windows.Forms.Label()
        Me.tlpMaster.SuspendLayout()
        Me.grpBrightness.SuspendLayout()
        Me.tlpBrightness.SuspendLayout()
        Me.grpRGB.SuspendLayout()
        Me.tlpRGB.SuspendLayout()
        Me.grpCMYK.SuspendLayout()
        Me.tlpCMYK.SuspendLayout()
        CType(Me.numMinValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMaxValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.imgHistogramm, 0, 0)
        Me.tlpMaster.Controls.Add(Me.grpBrightness, 0, 2)
        Me.tlpMaster.Controls.Add(Me.grpRGB, 0, 3)
        Me.tlpMaster.Controls.Add(Me.grpCMYK, 0, 4)
        Me.tlpMaster.Controls.Add(Me.numMinValue, 0, 1)
        Me.tlpMaster.Controls.Add(Me.numMaxValue, 2, 1)
        Me.tlpMaster.Controls.Add(Me.txtLabel, 1, 1)
        Me.tlpMaster.Name = "tlpMaster"
        '
        'imgHistogramm
        '
        resources.ApplyResources(Me.imgHistogramm, "imgHistogramm")
        Me.tlpMaster.SetColumnSpan(Me.imgHistogramm, 3)
        Me.imgHistogramm.Name = "imgHistogramm"
        '
        'grpBrightness
        '
        resources.ApplyResources(Me.grpBrightness, "grpBrightness")
        Me.grpBrightness.BorderColor = System.Drawing.Color.Gainsboro
        Me.grpBrightness.BorderWidth = 4
        Me.grpBrightness.Collapsed = True
        Me.tlpMaster.SetColumnSpan(Me.grpBrightness, 3)
        Me.grpBrightness.Controls.Add(Me.tlpBrightness)
        Me.grpBrightness.DoInit = False
        Me.grpBrightness.DoInitNow = False
        Me.grpBrightness.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpBrightness.Name = "grpBrightness"
        Me.grpBrightness.TabStop = False
        Me.grpBrightness.Text3D = WPGroupControl.Text3DDirection.LowerRight
        '
        'tlpBrightness
        '
        resources.ApplyResources(Me.tlpBrightness, "tlpBrightness")
        Me.tlpBrightness.Controls.Add(Me.chkBrightness, 0, 0)
        Me.tlpBrightness.Name = "tlpBrightness"
        '
        'chkBrightness
        '
        resources.ApplyResources(Me.chkBrightness, "chkBrightness")
        Me.chkBrightness.Checked = True
        Me.chkBrightness.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBrightness.Name = "chkBrightness"
        Me.chkBrightness.UseVisualStyleBackColor = True
        '
        'grpRGB
        '
        resources.ApplyResources(Me.grpRGB, "grpRGB")
        Me.grpRGB.BorderColor = System.Drawing.Color.Maroon
        Me.grpRGB.BorderWidth = 4
        Me.grpRGB.Collapsed = True
        Me.tlpMaster.SetColumnSpan(Me.grpRGB, 3)
        Me.grpRGB.Controls.Add(Me.chkgrpRGB)
        Me.grpRGB.Controls.Add(Me.tlpRGB)
        Me.grpRGB.DoInit = False
        Me.grpRGB.DoInitNow = False
        Me.grpRGB.HeaderTextColor = System.Drawing.Color.White
        Me.grpRGB.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpRGB.Name = "grpRGB"
        Me.grpRGB.TabStop = False
        Me.grpRGB.Text3D = WPGroupControl.Text3DDirection.UpperLeft
        '
        'chkgrpRGB
        '
        resources.ApplyResources(Me.chkgrpRGB, "chkgrpRGB")
        Me.chkgrpRGB.BackColor = System.Drawing.Color.Transparent
        Me.chkgrpRGB.Name = "chkgrpRGB"
        Me.chkgrpRGB.UseVisualStyleBackColor = False
        '
        'tlpRGB
        '
        resources.ApplyResources(Me.tlpRGB, "tlpRGB")
        Me.tlpRGB.Controls.Add(Me.chkRed, 0, 0)
        Me.tlpRGB.Controls.Add(Me.chkBlue, 0, 2)
        Me.tlpRGB.Controls.Add(Me.chkGreen, 0, 1)
        Me.tlpRGB.Name = "tlpRGB"
        '
        'chkRed
        '
        resources.ApplyResources(Me.chkRed, "chkRed")
        Me.chkRed.Checked = True
        Me.chkRed.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRed.Name = "chkRed"
        Me.chkRed.UseVisualStyleBackColor = True
        '
        'chkBlue
        '
        resources.ApplyResources(Me.chkBlue, "chkBlue")
        Me.chkBlue.Checked = True
        Me.chkBlue.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBlue.Name = "chkBlue"
        Me.chkBlue.UseVisualStyleBackColor = True
        '
        'chkGreen
        '
        resources.ApplyResources(Me.chkGreen, "chkGreen")
        Me.chkGreen.Checked = True
        Me.chkGreen.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGreen.Name = "chkGreen"
        Me.chkGreen.UseVisualStyleBackColor = True
        '
        'grpCMYK
        '
        resources.ApplyResources(Me.grpCMYK, "grpCMYK")
        Me.grpCMYK.BorderColor = System.Drawing.Color.Cyan
        Me.grpCMYK.BorderWidth = 4
        Me.grpCMYK.Collapsed = True
        Me.tlpMaster.SetColumnSpan(Me.grpCMYK, 3)
        Me.grpCMYK.Controls.Add(Me.chkgrpCMYK)
        Me.grpCMYK.Controls.Add(Me.tlpCMYK)
        Me.grpCMYK.DoInit = False
        Me.grpCMYK.DoInitNow = False
        Me.grpCMYK.ManagerMinimumSize = New System.Drawing.Size(0, 0)
        Me.grpCMYK.Name = "grpCMYK"
        Me.grpCMYK.TabStop = False
        Me.grpCMYK.Text3D = WPGroupControl.Text3DDirection.LowerRight
        '
        'chkgrpCMYK
        '
        resources.ApplyResources(Me.chkgrpCMYK, "chkgrpCMYK")
        Me.chkgrpCMYK.BackColor = System.Drawing.Color.Transparent
        Me.chkgrpCMYK.Name = "chkgrpCMYK"
        Me.chkgrpCMYK.UseVisualStyleBackColor = False
        '
        'tlpCMYK
        '
        resources.ApplyResources(Me.tlpCMYK, "tlpCMYK")
        Me.tlpCMYK.Controls.Add(Me.chkCyan, 0, 0)
        Me.tlpCMYK.Controls.Add(Me.chkBlack, 0, 3)
        Me.tlpCMYK.Controls.Add(Me.chkYellow, 0, 2)
        Me.tlpCMYK.Controls.Add(Me.chkMagenta, 0, 1)
        Me.tlpCMYK.Name = "tlpCMYK"
        '
        'chkCyan
        '
        resources.ApplyResources(Me.chkCyan, "chkCyan")
        Me.chkCyan.Checked = True
        Me.chkCyan.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCyan.Name = "chkCyan"
        Me.chkCyan.UseVisualStyleBackColor = True
        '
        'chkBlack
        '
        resources.ApplyResources(Me.chkBlack, "chkBlack")
        Me.chkBlack.Name = "chkBlack"
        Me.chkBlack.UseVisualStyleBackColor = True
        '
        'chkYellow
        '
        resources.ApplyResources(Me.chkYellow, "chkYellow")
        Me.chkYellow.Checked = True
        Me.chkYellow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkYellow.Name = "chkYellow"
        Me.chkYellow.UseVisualStyleBackColor = True
        '
        'chkMagenta
        '
        resources.ApplyResources(Me.chkMagenta, "chkMagenta")
        Me.chkMagenta.Checked = True
        Me.chkMagenta.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMagenta.Name = "chkMagenta"
        Me.chkMagenta.UseVisualStyleBackColor = True
        '
        'numMinValue
        '
        resources.ApplyResources(Me.numMinValue, "numMinValue")
        Me.numMinValue.Maximum = New Decimal(New Integer() {254, 0, 0, 0})
        Me.numMinValue.Name = "numMinValue"
        '
        'numMaxValue
        '
        resources.ApplyResources(Me.numMaxValue, "numMaxValue")
        Me.numMaxValue.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numMaxValue.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numMaxValue.Name = "numMaxValue"
        Me.numMaxValue.Value = New Decimal(New Integer() {255, 0, 0, 0})
        '
        'txtLabel
        '
        resources.ApplyResources(Me.txtLabel, "txtLabel")
        Me.txtLabel.Name = "txtLabel"
        '
        'frmColorUtilities
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.tlpMaster)
        Me.DoubleBuffered = True
        Me.Name = "frmColorUtilities"
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.grpBrightness.ResumeLayout(False)
        Me.grpBrightness.PerformLayout()
        Me.tlpBrightness.ResumeLayout(False)
        Me.tlpBrightness.PerformLayout()
        Me.grpRGB.ResumeLayout(False)
        Me.grpRGB.PerformLayout()
        Me.tlpRGB.ResumeLayout(False)
        Me.tlpRGB.PerformLayout()
        Me.grpCMYK.ResumeLayout(False)
        Me.grpCMYK.PerformLayout()
        Me.tlpCMYK.ResumeLayout(False)
        Me.tlpCMYK.PerformLayout()
        CType(Me.numMinValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMaxValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlpMaster As TableLayoutPanel
    Friend WithEvents imgHistogramm As Panel
    Friend WithEvents chkBrightness As CheckBox
    Friend WithEvents chkRed As CheckBox
    Friend WithEvents chkGreen As CheckBox
    Friend WithEvents chkBlue As CheckBox
    Friend WithEvents chkCyan As CheckBox
    Friend WithEvents chkMagenta As CheckBox
    Friend WithEvents chkYellow As CheckBox
    Friend WithEvents chkBlack As CheckBox
    Friend WithEvents grpBrightness As WPGroupControl
    Friend WithEvents tlpBrightness As TableLayoutPanel
    Friend WithEvents grpRGB As WPGroupControl
    Friend WithEvents tlpRGB As TableLayoutPanel
    Friend WithEvents grpCMYK As WPGroupControl
    Friend WithEvents tlpCMYK As TableLayoutPanel
    Friend WithEvents chkgrpRGB As CheckBox
    Friend WithEvents chkgrpCMYK As CheckBox
    Friend WithEvents numMinValue As NumericUpDown
    Friend WithEvents numMaxValue As NumericUpDown
    Friend WithEvents txtLabel As Label
End Class
