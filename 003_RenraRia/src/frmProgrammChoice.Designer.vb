Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgrammChoice
    Inherits System.Windows.Forms.Form

    'Windows Form-Designer benötigt Komponente(n).
    Private components As IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmProgrammChoice))
        Me.cmdIxteRioStart = New ColorButton()
        Me.cmdWindowsExplorer = New ColorButton()
        Me.Cancel = New ColorButton()
        Me.Hinweis = New System.Windows.Forms.Label()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMaster.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdIxteRioStart
        '
        resources.ApplyResources(Me.cmdIxteRioStart, "cmdIxteRioStart")
        Me.cmdIxteRioStart.BackColor = System.Drawing.Color.ForestGreen
        Me.cmdIxteRioStart.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdIxteRioStart.ForeColor = System.Drawing.Color.White
        Me.cmdIxteRioStart.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdIxteRioStart.Name = "cmdIxteRioStart"
        Me.cmdIxteRioStart.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdIxteRioStart.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.cmdIxteRioStart.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdIxteRioStart.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdIxteRioStart.UseVisualStyleBackColor = False
        '
        'cmdWindowsExplorer
        '
        resources.ApplyResources(Me.cmdWindowsExplorer, "cmdWindowsExplorer")
        Me.cmdWindowsExplorer.BackColor = System.Drawing.Color.Yellow
        Me.cmdWindowsExplorer.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdWindowsExplorer.ForeColor = System.Drawing.Color.Black
        Me.cmdWindowsExplorer.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdWindowsExplorer.Name = "cmdWindowsExplorer"
        Me.cmdWindowsExplorer.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdWindowsExplorer.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdWindowsExplorer.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdWindowsExplorer.UseVisualStyleBackColor = False
        '
        'Cancel
        '
        resources.ApplyResources(Me.Cancel, "Cancel")
        Me.Cancel.BackColor = System.Drawing.Color.Maroon
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.ForeColor = System.Drawing.Color.White
        Me.Cancel.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Cancel.Name = "Cancel"
        Me.Cancel.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Cancel.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.Cancel.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel.UseVisualStyleBackColor = False
        '
        'Hinweis
        '
        resources.ApplyResources(Me.Hinweis, "Hinweis")
        Me.Hinweis.Name = "Hinweis"
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.Hinweis, 0, 0)
        Me.tlpMaster.Controls.Add(Me.Cancel, 0, 3)
        Me.tlpMaster.Controls.Add(Me.cmdIxteRioStart, 0, 1)
        Me.tlpMaster.Controls.Add(Me.cmdWindowsExplorer, 0, 2)
        Me.tlpMaster.Name = "tlpMaster"
        '
        'frmProgrammChoice
        '
        Me.AcceptButton = Me.cmdIxteRioStart
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.Controls.Add(Me.tlpMaster)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgrammChoice"
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdIxteRioStart As ColorButton
    Friend WithEvents cmdWindowsExplorer As ColorButton
    Friend WithEvents Cancel As ColorButton
    Friend WithEvents Hinweis As Label
    Friend WithEvents tlpMaster As TableLayoutPanel
End Class
