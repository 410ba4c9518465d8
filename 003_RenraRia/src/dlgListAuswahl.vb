''' <summary>
''' Modal pick dialog: OK closes it only after its input passes the checks, and choosing a list item
''' copies that item's text into the text box for editing.
''' </summary>
Public Class dlgListAuswahl
  Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
    With lstListe
      If txtNew.Visible Then
        If String.IsNullOrEmpty(txtNew.Text) AndAlso .SelectedIndex = -1 Then Exit Sub
        ' A rejected text keeps the dialog open; with CheckFunction left as Nothing, any text is
        ' accepted.
        If _CheckFunction IsNot Nothing AndAlso Not _CheckFunction.Invoke(txtNew.Text) Then Exit Sub
      Else
        If .SelectedIndex = -1 Then Exit Sub
      End If
    End With

    Me.DialogResult = Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub lstListe_DoubleClick(sender As Object, e As EventArgs) Handles lstListe.DoubleClick
    With DirectCast(sender, ListBox)
      ' A double-click accepts the selection without running the text checks of the OK button.
      If .SelectedIndex > -1 Then
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
      End If
    End With
  End Sub

  Private Sub lstListe_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstListe.SelectedIndexChanged
    Select Case lstListe.SelectedIndex
      ' An index of -1 means nothing is selected, so the text box is emptied.
      Case -1
        txtNew.Text = ""
      Case Else
        txtNew.Text = lstListe.Items.Item(lstListe.SelectedIndex).ToString
    End Select
  End Sub

  Public Property CheckFunction As Func(Of String, Boolean)
End Class
