Namespace RenraRia.Dialog.Routinen.TimeBasics
Partial Friend Module TimeEdit
    ''' <summary>
    ''' The progress parameter of a time correction: a thread on RunTimeEdit and the position of the dialog below the parent form.
    ''' </summary>
    Private Function PrepareProgress(Param As EditParam, ByRef X As Integer, ByRef Y As Integer) As Dialoge.Progress.ProgressBar.ProgressBarParameter
        Dim oThread As New System.Threading.Thread(AddressOf RunTimeEdit)
        oThread.CurrentCulture = My.Application.Culture
        Param.Count = Param.Files.Length
        X = -1
        Y = -1
        If Param.Parent IsNot Nothing AndAlso Param.Parent.WindowState = FormWindowState.Normal AndAlso
            Param.Parent.Top + Param.Parent.Height + 64 < My.Computer.Screen.WorkingArea.Height Then
            X = Param.Parent.Left
            Y = Param.Parent.Top + Param.Parent.Height
        End If
        Return New Dialoge.Progress.ProgressBar.ProgressBarParameter With {.Parameter = Param, .Thread = oThread, .Count = Param.Count}
    End Function
End Module
End Namespace
