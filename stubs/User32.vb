' Stand-in: the Windows user32 calls that a job needs and that have no library under Mono. Edit (the text
' editing of WPComboBox and the other edit controls) reads the caret blink time when it is created; here it
' is what Windows Forms reports for this desktop. (The print screen's SendMessage: User32.frmPrint.vb.)

Partial Public Class Edit

    Public Shared Function GetCaretBlinkTime() As Integer
        Return SystemInformation.CaretBlinkTime
    End Function

End Class
