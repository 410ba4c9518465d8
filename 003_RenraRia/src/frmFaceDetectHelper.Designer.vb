Option Explicit On
Option Infer Off

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmFaceDetectHelper
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFaceDetectHelper))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpHead = New System.Windows.Forms.TableLayoutPanel()
        Me.labX = New System.Windows.Forms.Label()
        Me.txtX = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtY = New System.Windows.Forms.TextBox()
        Me.labWidth = New System.Windows.Forms.Label()
        Me.txtWidth = New System.Windows.Forms.TextBox()
        Me.labHeight = New System.Windows.Forms.Label()
        Me.txtHeight = New System.Windows.Forms.TextBox()
        Me.labScanValue = New System.Windows.Forms.Label()
        Me.txtScanValue = New System.Windows.Forms.TextBox()
        Me.imgHistogram = New System.Windows.Forms.PictureBox()
        Me.MainImage = New WPImage()
        Me.DetectImage = New WPImage()
        Me.FoundImage = New WPImage()
        Me.tlpMaster.SuspendLayout()
        Me.tlpHead.SuspendLayout()
        CType(Me.imgHistogram, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        Me.tlpMaster.ColumnCount = 2
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMaster.Controls.Add(Me.MainImage, 0, 0)
        Me.tlpMaster.Controls.Add(Me.DetectImage, 1, 0)
        Me.tlpMaster.Controls.Add(Me.tlpHead, 1, 1)
        Me.tlpMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMaster.Location = New System.Drawing.Point(6, 6)
        Me.tlpMaster.Name = "tlpMaster"
        Me.tlpMaster.RowCount = 2
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.Size = New System.Drawing.Size(752, 545)
        Me.tlpMaster.TabIndex = 0
        '
        'tlpHead
        '
        Me.tlpHead.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tlpHead.ColumnCount = 3
        Me.tlpHead.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHead.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHead.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHead.Controls.Add(Me.FoundImage, 0, 1)
        Me.tlpHead.Controls.Add(Me.labX, 1, 1)
        Me.tlpHead.Controls.Add(Me.txtX, 2, 1)
        Me.tlpHead.Controls.Add(Me.Label1, 1, 2)
        Me.tlpHead.Controls.Add(Me.txtY, 2, 2)
        Me.tlpHead.Controls.Add(Me.labWidth, 1, 3)
        Me.tlpHead.Controls.Add(Me.txtWidth, 2, 3)
        Me.tlpHead.Controls.Add(Me.labHeight, 1, 4)
        Me.tlpHead.Controls.Add(Me.txtHeight, 2, 4)
        Me.tlpHead.Controls.Add(Me.labScanValue, 1, 5)
        Me.tlpHead.Controls.Add(Me.txtScanValue, 2, 5)
        Me.tlpHead.Controls.Add(Me.imgHistogram, 0, 0)
        Me.tlpHead.Location = New System.Drawing.Point(426, 246)
        Me.tlpHead.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpHead.Name = "tlpHead"
        Me.tlpHead.RowCount = 7
        Me.tlpHead.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tlpHead.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHead.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHead.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHead.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHead.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHead.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHead.Size = New System.Drawing.Size(326, 299)
        Me.tlpHead.TabIndex = 3
        '
        'labX
        '
        Me.labX.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labX.AutoSize = True
        Me.labX.Location = New System.Drawing.Point(109, 103)
        Me.labX.Name = "labX"
        Me.labX.Size = New System.Drawing.Size(17, 13)
        Me.labX.TabIndex = 3
        Me.labX.Text = "X:"
        '
        'txtX
        '
        Me.txtX.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtX.BackColor = System.Drawing.SystemColors.Control
        Me.txtX.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtX.Location = New System.Drawing.Point(170, 103)
        Me.txtX.Name = "txtX"
        Me.txtX.Size = New System.Drawing.Size(153, 13)
        Me.txtX.TabIndex = 4
        Me.txtX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(109, 122)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Y:"
        '
        'txtY
        '
        Me.txtY.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtY.BackColor = System.Drawing.SystemColors.Control
        Me.txtY.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtY.Location = New System.Drawing.Point(170, 122)
        Me.txtY.Name = "txtY"
        Me.txtY.Size = New System.Drawing.Size(153, 13)
        Me.txtY.TabIndex = 4
        Me.txtY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labWidth
        '
        Me.labWidth.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labWidth.AutoSize = True
        Me.labWidth.Location = New System.Drawing.Point(109, 141)
        Me.labWidth.Name = "labWidth"
        Me.labWidth.Size = New System.Drawing.Size(37, 13)
        Me.labWidth.TabIndex = 3
        Me.labWidth.Text = "Width:"
        '
        'txtWidth
        '
        Me.txtWidth.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWidth.BackColor = System.Drawing.SystemColors.Control
        Me.txtWidth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtWidth.Location = New System.Drawing.Point(170, 141)
        Me.txtWidth.Name = "txtWidth"
        Me.txtWidth.Size = New System.Drawing.Size(153, 13)
        Me.txtWidth.TabIndex = 4
        Me.txtWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labHeight
        '
        Me.labHeight.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labHeight.AutoSize = True
        Me.labHeight.Location = New System.Drawing.Point(109, 160)
        Me.labHeight.Name = "labHeight"
        Me.labHeight.Size = New System.Drawing.Size(36, 13)
        Me.labHeight.TabIndex = 3
        Me.labHeight.Text = "Height"
        '
        'txtHeight
        '
        Me.txtHeight.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHeight.BackColor = System.Drawing.SystemColors.Control
        Me.txtHeight.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtHeight.Location = New System.Drawing.Point(170, 160)
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.Size = New System.Drawing.Size(153, 13)
        Me.txtHeight.TabIndex = 4
        Me.txtHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labScanValue
        '
        Me.labScanValue.AutoSize = True
        Me.labScanValue.Location = New System.Drawing.Point(109, 179)
        Me.labScanValue.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.labScanValue.Name = "labScanValue"
        Me.labScanValue.Size = New System.Drawing.Size(55, 13)
        Me.labScanValue.TabIndex = 3
        Me.labScanValue.Text = "ScanValue"
        '
        'txtScanValue
        '
        Me.txtScanValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtScanValue.BackColor = System.Drawing.SystemColors.Control
        Me.txtScanValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtScanValue.Location = New System.Drawing.Point(170, 179)
        Me.txtScanValue.Multiline = True
        Me.txtScanValue.Name = "txtScanValue"
        Me.txtScanValue.Size = New System.Drawing.Size(153, 54)
        Me.txtScanValue.TabIndex = 4
        '
        'imgHistogram
        '
        Me.imgHistogram.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgHistogram.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tlpHead.SetColumnSpan(Me.imgHistogram, 3)
        Me.imgHistogram.Location = New System.Drawing.Point(3, 3)
        Me.imgHistogram.Name = "imgHistogram"
        Me.imgHistogram.Size = New System.Drawing.Size(320, 94)
        Me.imgHistogram.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgHistogram.TabIndex = 5
        Me.imgHistogram.TabStop = False
        '
        'MainImage
        '
        Me.MainImage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainImage.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.MainImage.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MainImage.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.MainImage.Location = New System.Drawing.Point(3, 3)
        Me.MainImage.Name = "MainImage"
        Me.tlpMaster.SetRowSpan(Me.MainImage, 2)
        Me.MainImage.ShowFigures = True
        Me.MainImage.Size = New System.Drawing.Size(420, 539)
        Me.MainImage.TabIndex = 0
        Me.MainImage.WorkFigures = True
        Me.MainImage.ZoomFactor = -1.0R
        '
        'DetectImage
        '
        Me.DetectImage.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.DetectImage.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DetectImage.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DetectImage.Location = New System.Drawing.Point(429, 3)
        Me.DetectImage.Name = "DetectImage"
        Me.DetectImage.ShowFigures = True
        Me.DetectImage.Size = New System.Drawing.Size(320, 240)
        Me.DetectImage.TabIndex = 1
        Me.DetectImage.WorkFigures = True
        Me.DetectImage.ZoomFactor = -1.0R
        '
        'FoundImage
        '
        Me.FoundImage.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.FoundImage.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.FoundImage.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.FoundImage.Location = New System.Drawing.Point(3, 103)
        Me.FoundImage.Name = "FoundImage"
        Me.tlpHead.SetRowSpan(Me.FoundImage, 6)
        Me.FoundImage.ShowFigures = True
        Me.FoundImage.Size = New System.Drawing.Size(100, 100)
        Me.FoundImage.TabIndex = 2
        Me.FoundImage.WorkFigures = True
        Me.FoundImage.ZoomFactor = -1.0R
        '
        'frmFaceDetectHelper
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(764, 557)
        Me.Controls.Add(Me.tlpMaster)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmFaceDetectHelper"
        Me.Padding = New System.Windows.Forms.Padding(6)
        Me.Text = "Face Detecion"
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpHead.ResumeLayout(False)
        Me.tlpHead.PerformLayout()
        CType(Me.imgHistogram, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMaster As Windows.Forms.TableLayoutPanel
    Friend WithEvents MainImage As WPImage
    Friend WithEvents DetectImage As WPImage
    Friend WithEvents tlpHead As Windows.Forms.TableLayoutPanel
    Friend WithEvents FoundImage As WPImage
    Friend WithEvents labX As Windows.Forms.Label
    Friend WithEvents txtX As Windows.Forms.TextBox
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents txtY As Windows.Forms.TextBox
    Friend WithEvents labWidth As Windows.Forms.Label
    Friend WithEvents txtWidth As Windows.Forms.TextBox
    Friend WithEvents labHeight As Windows.Forms.Label
    Friend WithEvents txtHeight As Windows.Forms.TextBox
    Friend WithEvents labScanValue As Windows.Forms.Label
    Friend WithEvents txtScanValue As Windows.Forms.TextBox
    Friend WithEvents imgHistogram As Windows.Forms.PictureBox
End Class
