Partial Public Class clsProgramStart

    ''' <summary>
    ''' Schaltfläche eines Programms der Werkzeugleiste: startet das Programm (seine Parameter
    ''' stehen im Tag der Schaltfläche) in einem eigenen Thread mit den gewählten Dateien.
    ''' </summary>
    Private Sub _ToolStrip_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim Button As ToolStripItem = TryCast(sender, ToolStripItem)
        If Button Is Nothing OrElse Not TypeOf Button.Tag Is ProgramParameters Then Exit Sub
        _Threads.Add(New NamedThread(DirectCast(Button.Tag, ProgramParameters), _FileView, AddressOf NamedThreadReady))
    End Sub

End Class
