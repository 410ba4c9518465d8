<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmInfo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInfo))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Info = New System.Windows.Forms.TextBox()
        Me.ClipBoard = New ColorButton()
        Me.btnOK = New ColorButton()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.ClipBoard, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Info, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnOK, 2, 1)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'Info
        '
        resources.ApplyResources(Me.Info, "Info")
        Me.Info.BackColor = System.Drawing.Color.White
        Me.TableLayoutPanel1.SetColumnSpan(Me.Info, 3)
        Me.Info.ForeColor = System.Drawing.Color.Black
        Me.Info.Name = "Info"
        Me.Info.ReadOnly = True
        '
        'ClipBoard
        '
        resources.ApplyResources(Me.ClipBoard, "ClipBoard")
        Me.ClipBoard.BackColor = System.Drawing.Color.Yellow
        Me.ClipBoard.ForeColor = System.Drawing.Color.Black
        Me.ClipBoard.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.ClipBoard.Name = "ClipBoard"
        Me.ClipBoard.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.ClipBoard.UserOffset = New System.Drawing.Size(0, 0)
        Me.ClipBoard.UserResize = New System.Drawing.Size(0, 0)
        Me.ClipBoard.UseVisualStyleBackColor = False
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnOK.ForeColor = System.Drawing.Color.White
        Me.btnOK.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnOK.Name = "btnOK"
        Me.btnOK.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnOK.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnOK.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnOK.UserResize = New System.Drawing.Size(0, 0)
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'frmInfo
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "frmInfo"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Public WithEvents Info As TextBox
    Private WithEvents btnOK As ColorButton
    Public WithEvents ClipBoard As ColorButton
End Class
