<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class HTMLShow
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HTMLShow))
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.Browser = New System.Windows.Forms.WebBrowser()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnSaveAs = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.TableLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel
        '
        resources.ApplyResources(Me.TableLayoutPanel, "TableLayoutPanel")
        Me.TableLayoutPanel.Controls.Add(Me.Browser, 0, 0)
        Me.TableLayoutPanel.Controls.Add(Me.btnPrint, 1, 1)
        Me.TableLayoutPanel.Controls.Add(Me.btnSaveAs, 2, 1)
        Me.TableLayoutPanel.Controls.Add(Me.btnClose, 3, 1)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        '
        'Browser
        '
        resources.ApplyResources(Me.Browser, "Browser")
        Me.TableLayoutPanel.SetColumnSpan(Me.Browser, 4)
        Me.Browser.Name = "Browser"
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnSaveAs
        '
        resources.ApplyResources(Me.btnSaveAs, "btnSaveAs")
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'HTMLShow
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.Name = "HTMLShow"
        Me.TableLayoutPanel.ResumeLayout(False)
        Me.TableLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel As TableLayoutPanel
    Friend WithEvents Browser As WebBrowser
    Friend WithEvents btnPrint As Button
    Friend WithEvents btnSaveAs As Button
    Friend WithEvents btnClose As Button
End Class
