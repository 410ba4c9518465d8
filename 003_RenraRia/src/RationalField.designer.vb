<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RationalField
    Inherits System.Windows.Forms.UserControl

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
        Me.Numerator = New System.Windows.Forms.NumericUpDown()
        Me.Denominator = New System.Windows.Forms.NumericUpDown()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.Split = New System.Windows.Forms.SplitContainer()
        Me.DoubleValue = New System.Windows.Forms.NumericUpDown()
        Me.btnUmschalten = New ColorButton()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel1.SuspendLayout()
        CType(Me.Numerator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Denominator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpMaster.SuspendLayout()
        Me.Split.Panel1.SuspendLayout()
        Me.Split.Panel2.SuspendLayout()
        Me.Split.SuspendLayout()
        CType(Me.DoubleValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.AutoSize = True
        TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel1.Controls.Add(Me.Numerator, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.Denominator, 1, 0)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel1.Name = "tlpFraction"
        TableLayoutPanel1.RowCount = 1
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel1.Size = New System.Drawing.Size(48, 16)
        TableLayoutPanel1.TabIndex = 2
        '
        'Numerator
        '
        Me.Numerator.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Numerator.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Numerator.Location = New System.Drawing.Point(0, 0)
        Me.Numerator.Margin = New System.Windows.Forms.Padding(0)
        Me.Numerator.Maximum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.Numerator.Name = "Numerator"
        Me.Numerator.Size = New System.Drawing.Size(24, 16)
        Me.Numerator.TabIndex = 1
        Me.Numerator.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Denominator
        '
        Me.Denominator.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Denominator.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Denominator.Location = New System.Drawing.Point(24, 0)
        Me.Denominator.Margin = New System.Windows.Forms.Padding(0)
        Me.Denominator.Maximum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.Denominator.Name = "Denominator"
        Me.Denominator.Size = New System.Drawing.Size(24, 16)
        Me.Denominator.TabIndex = 2
        Me.Denominator.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tlpMaster
        '
        Me.tlpMaster.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpMaster.ColumnCount = 2
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.tlpMaster.Controls.Add(Me.Split, 0, 0)
        Me.tlpMaster.Controls.Add(Me.btnUmschalten, 1, 0)
        Me.tlpMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMaster.Location = New System.Drawing.Point(0, 0)
        Me.tlpMaster.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMaster.Name = "tlpMaster"
        Me.tlpMaster.RowCount = 1
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.Size = New System.Drawing.Size(132, 16)
        Me.tlpMaster.TabIndex = 4
        '
        'Split
        '
        Me.Split.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Split.IsSplitterFixed = True
        Me.Split.Location = New System.Drawing.Point(0, 0)
        Me.Split.Margin = New System.Windows.Forms.Padding(0)
        Me.Split.MinimumSize = New System.Drawing.Size(100, 16)
        Me.Split.Name = "Split"
        '
        'Split.Panel1
        '
        Me.Split.Panel1.Controls.Add(TableLayoutPanel1)
        '
        'Split.Panel2
        '
        Me.Split.Panel2.Controls.Add(Me.DoubleValue)
        Me.Split.Size = New System.Drawing.Size(101, 16)
        Me.Split.SplitterDistance = 48
        Me.Split.TabIndex = 0
        '
        'DoubleValue
        '
        Me.DoubleValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DoubleValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DoubleValue.DecimalPlaces = 10
        Me.DoubleValue.Location = New System.Drawing.Point(0, 0)
        Me.DoubleValue.Margin = New System.Windows.Forms.Padding(0)
        Me.DoubleValue.Maximum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.DoubleValue.Name = "DoubleValue"
        Me.DoubleValue.Size = New System.Drawing.Size(49, 16)
        Me.DoubleValue.TabIndex = 3
        Me.DoubleValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnUmschalten
        '
        Me.btnUmschalten.BackColor = System.Drawing.SystemColors.Control
        Me.btnUmschalten.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnUmschalten.CheckOnClick = True
        Me.btnUmschalten.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnUmschalten.HotColor = System.Drawing.Color.LightCyan
        Me.btnUmschalten.Image = Nothing
        Me.btnUmschalten.Location = New System.Drawing.Point(102, 0)
        Me.btnUmschalten.Margin = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.btnUmschalten.Name = "btnUmschalten"
        Me.btnUmschalten.PressedColor = System.Drawing.Color.LightSkyBlue
        Me.btnUmschalten.Size = New System.Drawing.Size(30, 16)
        Me.btnUmschalten.TabIndex = 4
        Me.btnUmschalten.Text = "2⎊"
        Me.btnUmschalten.Text3D = ColorButton.Text3DDirection.LowerRight
        Me.btnUmschalten.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnUmschalten.UserResize = New System.Drawing.Size(0, 0)
        Me.btnUmschalten.UseVisualStyleBackColor = False
        Me.btnUmschalten.Wrap = False
        '
        'RationalField
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.tlpMaster)
        Me.MinimumSize = New System.Drawing.Size(132, 16)
        Me.Name = "RationalField"
        Me.Size = New System.Drawing.Size(132, 16)
        TableLayoutPanel1.ResumeLayout(False)
        CType(Me.Numerator, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Denominator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpMaster.ResumeLayout(False)
        Me.Split.Panel1.ResumeLayout(False)
        Me.Split.Panel1.PerformLayout()
        Me.Split.Panel2.ResumeLayout(False)
        Me.Split.ResumeLayout(False)
        CType(Me.DoubleValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents Denominator As NumericUpDown
    Public WithEvents Numerator As NumericUpDown
    Friend WithEvents Split As SplitContainer
    Public WithEvents DoubleValue As NumericUpDown
    Public WithEvents btnUmschalten As ColorButton
    Friend WithEvents tlpMaster As TableLayoutPanel
End Class
