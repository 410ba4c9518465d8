''' <summary>
''' Shows the page at _InfoUrl in an embedded browser and asks a yes/no question about it; the
''' answer buttons set DialogResult and hide the form, so the caller reads the result afterward.
''' When that page finishes loading with an empty title, the checkbox, print button and question are
''' offered and _Ready is set; otherwise the page is blanked. Pressing F5 before then reloads it and
''' sets _F5, which the next Navigating event consumes to navigate once more.
''' </summary>
Public Class dlgInternetInfo

    Private _InfoUrl As String

    Private _Ready As Boolean

    Private _F5 As Boolean

    Private Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        Me.DialogResult = DialogResult.Yes
        Me.Hide()
    End Sub

    Private Sub btnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        Me.DialogResult = DialogResult.No
        Me.Hide()
    End Sub

    Private Sub chkReady_CheckedChanged(sender As Object, e As EventArgs) Handles chkReady.CheckedChanged
        btnYes.Enabled = True
    End Sub

    Private Sub WebInfo_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebInfo.DocumentCompleted
        ' Completions for any other address, such as the blank document set below, fall through
        ' and change nothing.
        Select Case e.Url.AbsoluteUri

            Case _InfoUrl
                If WebInfo.DocumentTitle = "" Then
                    chkReady.Enabled = True
                    btnPrint.Enabled = True
                    labQuestion.Visible = True
                    _Ready = True
                Else
                    WebInfo.DocumentText = ""
                    WebInfo.Update()
                    labQuestion.Visible = False
                    _Ready = False
                End If

        End Select

    End Sub

    Private Sub WebInfo_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles WebInfo.Navigating
        If _F5 Then
            WebInfo.Navigate(_InfoUrl)
            WebInfo.Update()
            ' Cleared so the navigation started here does not trigger yet another one.
            _F5 = False
        End If
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        WebInfo.ShowPrintPreviewDialog()
    End Sub

    Private Sub btnReload_Click(sender As Object, e As EventArgs)
        WebInfo.DocumentText = ""
        WebInfo.Update()
        WebInfo.Navigate(_InfoUrl)
    End Sub

    Private Sub WebInfo_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles WebInfo.PreviewKeyDown

        ' Update page (F5)
        If Not _Ready AndAlso e.KeyData = Keys.F5 Then
            WebInfo.Navigate(_InfoUrl)
            _F5 = True
        End If

    End Sub


End Class
