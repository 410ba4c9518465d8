<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgListAuswahl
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgListAuswahl))
    Me.OK_Button = New ColorButton()
    Me.Cancel_Button = New ColorButton()
    Me.lstListe = New VelmeLix()
    Me.tlpDialog = New System.Windows.Forms.TableLayoutPanel()
    Me.txtNew = New System.Windows.Forms.TextBox()
    Me.tlpDialog.SuspendLayout()
    Me.SuspendLayout()
    '
    'OK_Button
    '
    resources.ApplyResources(Me.OK_Button, "OK_Button")
    Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
    Me.OK_Button.ForeColor = System.Drawing.Color.White
    Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
    Me.OK_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
    Me.OK_Button.UserOffset = New System.Drawing.Size(0, 0)
    Me.OK_Button.UserResize = New System.Drawing.Size(0, 0)
    Me.OK_Button.UseVisualStyleBackColor = False
    '
    'Cancel_Button
    '
    resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
    Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.ForeColor = System.Drawing.Color.White
    Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
    Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
    Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
    Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
    Me.Cancel_Button.UseVisualStyleBackColor = False
    '
    'lstListe
    '
    Me.lstListe.ChangeEditedItemToPreferred = False
    Me.tlpDialog.SetColumnSpan(Me.lstListe, 3)
    Me.lstListe.Dirty = False
    resources.ApplyResources(Me.lstListe, "lstListe")
    Me.lstListe.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
    Me.lstListe.DrawSelectedSeparateLines = True
    Me.lstListe.FormattingEnabled = True
    Me.lstListe.ImageSize = New System.Drawing.Size(0, 0)
    Me.lstListe.Name = "lstListe"
    Me.lstListe.OnlyOncePreferredItem = False
    Me.lstListe.OwnerDrawFocus = False
    Me.lstListe.SelectedItemTogglePreferredOnDoubleClick = False
    Me.lstListe.Tag = ""
    '
    'tlpDialog
    '
    resources.ApplyResources(Me.tlpDialog, "tlpDialog")
    Me.tlpDialog.Controls.Add(Me.Cancel_Button, 2, 2)
    Me.tlpDialog.Controls.Add(Me.lstListe, 0, 1)
    Me.tlpDialog.Controls.Add(Me.OK_Button, 1, 2)
    Me.tlpDialog.Controls.Add(Me.txtNew, 0, 0)
    Me.tlpDialog.Name = "tlpDialog"
    '
    'txtNew
    '
    Me.tlpDialog.SetColumnSpan(Me.txtNew, 3)
    resources.ApplyResources(Me.txtNew, "txtNew")
    Me.txtNew.Name = "txtNew"
    '
    'dlgListAuswahl
    '
    Me.AcceptButton = Me.OK_Button
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.Cancel_Button
    Me.Controls.Add(Me.tlpDialog)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "dlgListAuswahl"
    Me.ShowInTaskbar = False
    Me.tlpDialog.ResumeLayout(False)
    Me.tlpDialog.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents OK_Button As ColorButton
  Friend WithEvents Cancel_Button As ColorButton
  Friend WithEvents lstListe As VelmeLix
  Friend WithEvents tlpDialog As TableLayoutPanel
  Friend WithEvents txtNew As TextBox
End Class
