''' <summary>
''' Textfeld für ToolStrips: beherbergt ein WPTextBoxPanel (Control), dessen Text, Farben und Tastatur-Ereignisse
''' über den ToolStripControlHost erreichbar sind.
''' </summary>
Public Class WPToolstripTextBox
    Inherits ToolStripControlHost

    Public Sub New()
        MyBase.New(New WPTextBoxPanel)
    End Sub

    ''' <summary>
    ''' Das beherbergte Textfeld.
    ''' </summary>
    Public ReadOnly Property TextBox As WPTextBoxPanel
        Get
            Return DirectCast(Control, WPTextBoxPanel)
        End Get
    End Property

End Class
