' Carries a worker thread, its argument and step count to the progress dialog.
Namespace RenraRia.Dialoge.Progress
Public Module ProgressBar
    Public Class ProgressBarParameter
        Public ProgressDialog As dlgProgress
        Public Thread As System.Threading.Thread
        Public Parameter As Object
        ''' <summary>
        ''' Becomes the progress bar maximum when the dialog is shown.
        ''' </summary>
        Public Count As Integer
    End Class
End Module
End Namespace
