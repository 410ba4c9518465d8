<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dlgTolerance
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgTolerance))
        Me.timeToleranz = New WPTimeUpDown()
        Me.tlpButton = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim Label1 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        TableLayoutPanel1.SuspendLayout()
        Me.tlpButton.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(TableLayoutPanel1, "TableLayoutPanel1")
        TableLayoutPanel1.Controls.Add(Label1, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.timeToleranz, 1, 0)
        TableLayoutPanel1.Controls.Add(Me.tlpButton, 0, 1)
        Me.HelpProvider.SetHelpKeyword(TableLayoutPanel1, resources.GetString("TableLayoutPanel1.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(TableLayoutPanel1, CType(resources.GetObject("TableLayoutPanel1.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(TableLayoutPanel1, resources.GetString("TableLayoutPanel1.HelpString"))
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'Label1
        '
        resources.ApplyResources(Label1, "Label1")
        Me.HelpProvider.SetHelpKeyword(Label1, resources.GetString("Label1.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Label1, CType(resources.GetObject("Label1.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Label1, resources.GetString("Label1.HelpString"))
        Label1.Name = "Label1"
        '
        'timeToleranz
        '
        resources.ApplyResources(Me.timeToleranz, "timeToleranz")
        Me.timeToleranz.Dirty = True
        Me.timeToleranz.ForeColor = System.Drawing.SystemColors.WindowText
        Me.HelpProvider.SetHelpKeyword(Me.timeToleranz, resources.GetString("timeToleranz.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.timeToleranz, CType(resources.GetObject("timeToleranz.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.timeToleranz, resources.GetString("timeToleranz.HelpString"))
        Me.timeToleranz.MaxDate = New Date(0L)
        Me.timeToleranz.Name = "timeToleranz"
        Me.timeToleranz.ViewType = WPTimeUpDown.View.HHMMSS
        '
        'tlpButton
        '
        resources.ApplyResources(Me.tlpButton, "tlpButton")
        Me.tlpButton.ColumnCount = 2 ' the table's layout (LayoutSettings) stands in no resource
        Me.tlpButton.RowCount = 1
        TableLayoutPanel1.SetColumnSpan(Me.tlpButton, 2)
        Me.tlpButton.Controls.Add(Me.OK_Button, 0, 0)
        Me.tlpButton.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.HelpProvider.SetHelpKeyword(Me.tlpButton, resources.GetString("tlpButton.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpButton, CType(resources.GetObject("tlpButton.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpButton, resources.GetString("tlpButton.HelpString"))
        Me.tlpButton.Name = "tlpButton"
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.OK_Button, resources.GetString("OK_Button.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.OK_Button, CType(resources.GetObject("OK_Button.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.OK_Button, resources.GetString("OK_Button.HelpString"))
        Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.OK_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.OK_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.OK_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.OK_Button.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.Cancel_Button, resources.GetString("Cancel_Button.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.Cancel_Button, CType(resources.GetObject("Cancel_Button.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.Cancel_Button, resources.GetString("Cancel_Button.HelpString"))
        Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'HelpProvider
        '
        resources.ApplyResources(Me.HelpProvider, "HelpProvider")
        '
        'dlgTolerance
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me, resources.GetString("$this.HelpString"))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgTolerance"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.tlpButton.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpButton As TableLayoutPanel
    Private WithEvents OK_Button As ColorButton
    Private WithEvents Cancel_Button As ColorButton
    Public WithEvents timeToleranz As WPTimeUpDown
    Friend WithEvents HelpProvider As HelpProvider
End Class
