<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgMessage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgMessage))
        Me.TableLayoutButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdHelp = New ColorButton()
        Me.cmdAbort = New ColorButton()
        Me.cmdIgnore = New ColorButton()
        Me.cmdYes = New ColorButton()
        Me.cmdNo = New ColorButton()
        Me.cmdAll = New ColorButton()
        Me.cmdCancel = New ColorButton()
        Me.cmdOk = New ColorButton()
        Me.cmdRetry = New ColorButton()
        Me.TableLayoutDialog = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutText = New System.Windows.Forms.TableLayoutPanel()
        Me.txtMessage = New System.Windows.Forms.Label()
        Me.Symbol = New System.Windows.Forms.PictureBox()
        Me.TableLayoutButtons.SuspendLayout()
        Me.TableLayoutDialog.SuspendLayout()
        Me.TableLayoutText.SuspendLayout()
        CType(Me.Symbol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutButtons
        '
        resources.ApplyResources(Me.TableLayoutButtons, "TableLayoutButtons")
        Me.TableLayoutButtons.Controls.Add(Me.cmdHelp, 8, 0)
        Me.TableLayoutButtons.Controls.Add(Me.cmdAbort, 5, 0)
        Me.TableLayoutButtons.Controls.Add(Me.cmdIgnore, 7, 0)
        Me.TableLayoutButtons.Controls.Add(Me.cmdYes, 0, 0)
        Me.TableLayoutButtons.Controls.Add(Me.cmdNo, 1, 0)
        Me.TableLayoutButtons.Controls.Add(Me.cmdAll, 2, 0)
        Me.TableLayoutButtons.Controls.Add(Me.cmdCancel, 4, 0)
        Me.TableLayoutButtons.Controls.Add(Me.cmdOk, 3, 0)
        Me.TableLayoutButtons.Controls.Add(Me.cmdRetry, 6, 0)
        Me.TableLayoutButtons.Name = "TableLayoutButtons"
        '
        'cmdHelp
        '
        resources.ApplyResources(Me.cmdHelp, "cmdHelp")
        Me.cmdHelp.BackColor = System.Drawing.Color.White
        Me.cmdHelp.ForeColor = System.Drawing.Color.Black
        Me.cmdHelp.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdHelp.Tag = "256"
        Me.cmdHelp.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdHelp.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdHelp.UseVisualStyleBackColor = False
        '
        'cmdAbort
        '
        resources.ApplyResources(Me.cmdAbort, "cmdAbort")
        Me.cmdAbort.BackColor = System.Drawing.Color.Maroon
        Me.cmdAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAbort.ForeColor = System.Drawing.Color.White
        Me.cmdAbort.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdAbort.Tag = "32"
        Me.cmdAbort.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.cmdAbort.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdAbort.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdAbort.UseVisualStyleBackColor = False
        '
        'cmdIgnore
        '
        resources.ApplyResources(Me.cmdIgnore, "cmdIgnore")
        Me.cmdIgnore.BackColor = System.Drawing.SystemColors.Control
        Me.cmdIgnore.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdIgnore.Name = "cmdIgnore"
        Me.cmdIgnore.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdIgnore.Tag = "128"
        Me.cmdIgnore.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdIgnore.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdIgnore.UseVisualStyleBackColor = False
        '
        'cmdYes
        '
        resources.ApplyResources(Me.cmdYes, "cmdYes")
        Me.cmdYes.BackColor = System.Drawing.Color.ForestGreen
        Me.cmdYes.ForeColor = System.Drawing.Color.White
        Me.cmdYes.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdYes.Tag = "4"
        Me.cmdYes.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.cmdYes.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdYes.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdYes.UseVisualStyleBackColor = False
        '
        'cmdNo
        '
        resources.ApplyResources(Me.cmdNo, "cmdNo")
        Me.cmdNo.BackColor = System.Drawing.Color.Maroon
        Me.cmdNo.ForeColor = System.Drawing.Color.White
        Me.cmdNo.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdNo.Tag = "8"
        Me.cmdNo.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.cmdNo.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdNo.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdNo.UseVisualStyleBackColor = False
        '
        'cmdAll
        '
        resources.ApplyResources(Me.cmdAll, "cmdAll")
        Me.cmdAll.BackColor = System.Drawing.Color.Yellow
        Me.cmdAll.ForeColor = System.Drawing.Color.Black
        Me.cmdAll.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdAll.Tag = "16"
        Me.cmdAll.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdAll.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdAll.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.BackColor = System.Drawing.Color.Maroon
        Me.cmdCancel.ForeColor = System.Drawing.Color.White
        Me.cmdCancel.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdCancel.Tag = "2"
        Me.cmdCancel.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.cmdCancel.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdCancel.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOk
        '
        resources.ApplyResources(Me.cmdOk, "cmdOk")
        Me.cmdOk.BackColor = System.Drawing.Color.ForestGreen
        Me.cmdOk.ForeColor = System.Drawing.Color.White
        Me.cmdOk.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdOk.Tag = "1"
        Me.cmdOk.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.cmdOk.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdOk.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'cmdRetry
        '
        resources.ApplyResources(Me.cmdRetry, "cmdRetry")
        Me.cmdRetry.BackColor = System.Drawing.Color.Yellow
        Me.cmdRetry.ForeColor = System.Drawing.Color.Black
        Me.cmdRetry.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmdRetry.Name = "cmdRetry"
        Me.cmdRetry.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmdRetry.Tag = "64"
        Me.cmdRetry.UserOffset = New System.Drawing.Size(0, 0)
        Me.cmdRetry.UserResize = New System.Drawing.Size(0, 0)
        Me.cmdRetry.UseVisualStyleBackColor = False
        '
        'TableLayoutDialog
        '
        resources.ApplyResources(Me.TableLayoutDialog, "TableLayoutDialog")
        Me.TableLayoutDialog.Controls.Add(Me.TableLayoutButtons, 0, 1)
        Me.TableLayoutDialog.Controls.Add(Me.TableLayoutText, 0, 0)
        Me.TableLayoutDialog.Name = "TableLayoutDialog"
        '
        'TableLayoutText
        '
        resources.ApplyResources(Me.TableLayoutText, "TableLayoutText")
        Me.TableLayoutText.BackColor = System.Drawing.SystemColors.Window
        Me.TableLayoutText.Controls.Add(Me.txtMessage, 1, 0)
        Me.TableLayoutText.Controls.Add(Me.Symbol, 0, 0)
        Me.TableLayoutText.Name = "TableLayoutText"
        '
        'txtMessage
        '
        resources.ApplyResources(Me.txtMessage, "txtMessage")
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.UseMnemonic = False
        '
        'Symbol
        '
        resources.ApplyResources(Me.Symbol, "Symbol")
        Me.Symbol.Name = "Symbol"
        Me.Symbol.TabStop = False
        Me.Symbol.Tag = ""
        '
        'dlgMessage
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.TableLayoutDialog)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgMessage"
        Me.TableLayoutButtons.ResumeLayout(False)
        Me.TableLayoutDialog.ResumeLayout(False)
        Me.TableLayoutDialog.PerformLayout()
        Me.TableLayoutText.ResumeLayout(False)
        Me.TableLayoutText.PerformLayout()
        CType(Me.Symbol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutButtons As TableLayoutPanel
    Friend WithEvents TableLayoutDialog As TableLayoutPanel
    Friend WithEvents Symbol As PictureBox
    Friend WithEvents txtMessage As Label
    Friend WithEvents TableLayoutText As TableLayoutPanel
    Friend WithEvents cmdOk As ColorButton
    Friend WithEvents cmdAbort As ColorButton
    Friend WithEvents cmdYes As ColorButton
    Friend WithEvents cmdNo As ColorButton
    Friend WithEvents cmdAll As ColorButton
    Friend WithEvents cmdHelp As ColorButton
    Friend WithEvents cmdCancel As ColorButton
    Friend WithEvents cmdRetry As ColorButton
    Friend WithEvents cmdIgnore As ColorButton
End Class
