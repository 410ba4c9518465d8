Namespace RenraRia.Dialog.Routinen.DragDropBasics
    ''' <summary>
    ''' Fenster-Nachrichten, die WPDragDropBasics in WndProc auswertet.
    ''' </summary>
    Public Enum WindowsMessages As Integer
        WM_PAINT = &HF
        WM_LBUTTONDOWN = &H201
        WM_LBUTTONUP = &H202
        WM_LBUTTONDBLCLK = &H203
    End Enum
End Namespace
