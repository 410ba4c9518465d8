<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AutoComplete
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            DetachMouseWheelRedirector(disposing)
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ListAutoComplete = New System.Windows.Forms.ListBox()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'ListAutoComplete
        '
        Me.ListAutoComplete.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListAutoComplete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListAutoComplete.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.ListAutoComplete, gdo(""))
        Me.HelpProvider.SetHelpNavigator(Me.ListAutoComplete, System.Windows.Forms.HelpNavigator.Topic)
        Me.ListAutoComplete.Location = New System.Drawing.Point(0, 0)
        Me.ListAutoComplete.Name = gdo("")
        Me.HelpProvider.SetShowHelp(Me.ListAutoComplete, True)
        Me.ListAutoComplete.Size = New System.Drawing.Size(284, 52)
        Me.ListAutoComplete.Sorted = True
        Me.ListAutoComplete.TabIndex = 0
        Me.ListAutoComplete.Tag = gdo("")
        '
        'AutoComplete
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(284, 52)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListAutoComplete)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.HelpProvider.SetHelpKeyword(Me, gdo(""))
        Me.HelpProvider.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = gdo("")
        Me.HelpProvider.SetShowHelp(Me, True)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ListAutoComplete As System.Windows.Forms.ListBox
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider

End Class
