' Shows text in a box that other threads can add to: ThreadSaveAppend and ThreadSaveAppendLine
' marshal the text onto the UI thread with Invoke when needed, and DelegateTextAppend appends it
' under a lock. Ctrl+A selects all of it and the clipboard button copies it.
Partial Public Class frmInfo

    Private Delegate Sub TextAppendDelegateHandler(ByVal sText As String)
    Private _DelegateTextAppend As New TextAppendDelegateHandler(AddressOf DelegateTextAppend)
    Private oSync As New Object

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Close()
        ' Dispose after Close releases the form even when it was shown modally.
        Dispose()
    End Sub

    Public Sub ThreadSaveAppend(ByVal sText As String)
        If Me.InvokeRequired Then
            Invoke(_DelegateTextAppend, New Object() {sText})
        Else
            DelegateTextAppend(sText)
        End If
    End Sub
    ''' <summary>
    ''' Same as ThreadSaveAppend with a line break added, except that any exception from Invoke or
    ''' the append is swallowed.
    ''' </summary>
    Public Sub ThreadSaveAppendLine(ByVal sText As String)
        Try
            If Me.InvokeRequired Then
                Invoke(_DelegateTextAppend, New Object() {sText & Environment.NewLine})
            Else
                DelegateTextAppend(sText & Environment.NewLine)
            End If
        Catch
        End Try
    End Sub

    ' This method is executed on the GUI thread and appends text
    ' Should not be called directly from the many threads because the 
    ' textbox control is not thread safe.
    Private Sub DelegateTextAppend(ByVal sText As String)
        SyncLock oSync
            Info.AppendText(sText)
        End SyncLock
    End Sub

    Private Sub Info_KeyDown(sender As Object, e As KeyEventArgs) Handles Info.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.A
                Info.SelectAll()
        End Select
    End Sub

    Private Sub ClipBoard_Click(sender As Object, e As EventArgs) Handles ClipBoard.Click
        System.Windows.Forms.Clipboard.SetText(Info.Text)
    End Sub
End Class
