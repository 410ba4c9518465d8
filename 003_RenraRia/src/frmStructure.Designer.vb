Imports RenraRia.Localization.Language

Partial Class frmStructure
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStructure))
        Me.StrucView = New WPStructure
        Me.SuspendLayout()
        '
        'StrucView
        '
        Me.StrucView.Dock = DockStyle.Fill
        Me.StrucView.IndentText = ChrW(8)
        Me.StrucView.LineSeparator = Environment.NewLine
        Me.StrucView.Location = New System.Drawing.Point(0, 0)
        Me.StrucView.Name = ""
        Me.StrucView.Padding = New Padding(1)
        Me.StrucView.Size = New System.Drawing.Size(284, 261)
        Me.StrucView.TabIndex = 0
        Me.StrucView.ValueSeparator = ChrW(8)
        '
        'frmStructure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.Controls.Add(Me.StrucView)
        Me.Icon = CType(resources.GetObject(""), System.Drawing.Icon)
        Me.Name = "frmStructure" ' the settings section of the window (InitClasses) is named after it
        Me.Text = ""
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents StrucView As WPStructure
End Class
