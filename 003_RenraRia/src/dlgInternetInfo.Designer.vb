<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class dlgInternetInfo
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgInternetInfo))
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.btnNo = New ColorButton()
        Me.WebInfo = New System.Windows.Forms.WebBrowser()
        Me.btnYes = New ColorButton()
        Me.chkReady = New System.Windows.Forms.CheckBox()
        Me.labQuestion = New System.Windows.Forms.Label()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.TableLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel
        '
        resources.ApplyResources(Me.TableLayoutPanel, "TableLayoutPanel")
        Me.TableLayoutPanel.Controls.Add(Me.btnNo, 2, 3)
        Me.TableLayoutPanel.Controls.Add(Me.WebInfo, 0, 0)
        Me.TableLayoutPanel.Controls.Add(Me.btnYes, 1, 3)
        Me.TableLayoutPanel.Controls.Add(Me.chkReady, 0, 2)
        Me.TableLayoutPanel.Controls.Add(Me.labQuestion, 0, 3)
        Me.TableLayoutPanel.Controls.Add(Me.btnPrint, 0, 1)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        '
        'btnNo
        '
        resources.ApplyResources(Me.btnNo, "btnNo")
        Me.btnNo.BackColor = System.Drawing.Color.Maroon
        Me.btnNo.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnNo.ForeColor = System.Drawing.Color.White
        Me.btnNo.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnNo.Name = "btnNo"
        Me.btnNo.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnNo.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnNo.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnNo.UserResize = New System.Drawing.Size(0, 0)
        Me.btnNo.UseVisualStyleBackColor = False
        '
        'WebInfo
        '
        resources.ApplyResources(Me.WebInfo, "WebInfo")
        Me.WebInfo.AllowWebBrowserDrop = False
        Me.TableLayoutPanel.SetColumnSpan(Me.WebInfo, 3)
        Me.WebInfo.Name = "WebInfo"
        Me.WebInfo.Tag = ""
        Me.WebInfo.Url = New System.Uri("", System.UriKind.Relative)
        '
        'btnYes
        '
        resources.ApplyResources(Me.btnYes, "btnYes")
        Me.btnYes.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnYes.ForeColor = System.Drawing.Color.White
        Me.btnYes.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnYes.Name = "btnYes"
        Me.btnYes.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnYes.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnYes.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnYes.UserResize = New System.Drawing.Size(0, 0)
        Me.btnYes.UseVisualStyleBackColor = False
        '
        'chkReady
        '
        resources.ApplyResources(Me.chkReady, "chkReady")
        Me.TableLayoutPanel.SetColumnSpan(Me.chkReady, 3)
        Me.chkReady.Name = "chkReady"
        Me.chkReady.UseVisualStyleBackColor = True
        '
        'labQuestion
        '
        resources.ApplyResources(Me.labQuestion, "labQuestion")
        Me.labQuestion.Name = "labQuestion"
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.TableLayoutPanel.SetColumnSpan(Me.btnPrint, 3)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'dlgInternetInfo
        '
        Me.AcceptButton = Me.btnYes
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnNo
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgInternetInfo"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel.ResumeLayout(False)
        Me.TableLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel As TableLayoutPanel
    Friend WithEvents btnYes As ColorButton
    Friend WithEvents btnNo As ColorButton
    Friend WithEvents WebInfo As WebBrowser
    Friend WithEvents chkReady As CheckBox
    Friend WithEvents labQuestion As Label
    Friend WithEvents btnPrint As Button
End Class
