''' <summary>
''' Listenansicht, Listeninhalte können gemischt, nach oben/unten, hinzugefügt/gelöscht werden.
''' </summary>
Public Class dlgListworks
    ''' <summary>
    ''' Listenansicht, Listeninhalte können gemischt, nach oben/unten, hinzugefügt/gelöscht werden.
    ''' </summary>
    ''' <param name="ListboxInhalt">Zu übernehmende Einträge</param>
    ''' <param name="HeadText">Optionale Titelleiste</param>
    Public Sub New(ByVal ListboxInhalt As String(),
                   Optional ByVal HeadText As String = Nothing)
        ' The designer must build the controls first, because every following line touches them.
        Call InitializeComponent()

        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

        ' The given entries are appended in array order after any items the designer already put
        ' in the list.
        lstListBox.Items.AddRange(ListboxInhalt)
        If Not String.IsNullOrEmpty(HeadText) Then Me.Text = HeadText
        ' The sort menu is only added when the designer has not assigned a context menu to the
        ' list.
        If lstListBox.ContextMenuStrip Is Nothing Then
            With lstListBox
                .ContextMenuStrip = New ContextMenuStrip
                .ContextMenuStrip.Items.Add(My.Resources.ListBoxAlphaSort_Text, Nothing, AddressOf ListBoxAlphaSort_Click)
            End With
        End If
    End Sub

#Region "Buttonclick"

    Private Sub ListBoxAlphaSort_Click(sender As Object, e As EventArgs)
        ' Switching Sorted on sorts the current items once. Switching it off straight away lets
        ' later inserts and up/down moves keep their positions instead of being re-sorted.
        lstListBox.Sorted = True : lstListBox.Sorted = False
    End Sub
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        lstListBox.SelectedItemsDelete()
    End Sub
    Private Sub cmdUp_Click(sender As Object, e As EventArgs) Handles cmdUp.Click
        lstListBox.SelectedItemsMoveUp()
    End Sub
    Private Sub cmdDown_Click(sender As Object, e As EventArgs) Handles cmdDown.Click
        lstListBox.SelectedItemsMoveDown()
    End Sub
    Private Sub LstDefaultValues_DoubleClick(sender As Object, e As EventArgs) Handles lstDefaultValues.DoubleClick
        ' A double-click adds one default value through the same routine and arguments that cmdAdd
        ' uses for each selected entry.
        Call RenraRia.Dialog.Routinen.ListBox.AddSingleItem(lstListBox, lstDefaultValues.SelectedItem, -2, CompareMethod.Text)
    End Sub
    Private Sub lstDefaultValues_KeyDown(sender As Object, e As KeyEventArgs) Handles lstDefaultValues.KeyDown
        Dim LB As ListBox = DirectCast(sender, ListBox)
        Select Case e.KeyData
            ' Ctrl+Enter acts like the add button. Suppressing the key press keeps the list box
            ' from handling Enter as well.
            Case (Keys.Control Or Keys.Enter)
                Call cmdAdd.PerformClick()
                e.SuppressKeyPress = True
        End Select
        LB = Nothing
    End Sub
    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Dim i As Integer
        ' Selected default values are added one by one, in ascending index order.
        For i = 0 To lstDefaultValues.SelectedIndices.Count - 1
            Call RenraRia.Dialog.Routinen.ListBox.AddSingleItem(lstListBox, lstDefaultValues.Items(lstDefaultValues.SelectedIndices(i)), -2, CompareMethod.Text)
        Next
    End Sub
    Private Sub TxtTextItem_Enter(sender As Object, e As EventArgs) Handles txtTextItem.Enter
        ' While the text box has focus, Enter must add the typed entry rather than fire OK and
        ' close the dialog.
        Me.AcceptButton = Nothing
    End Sub
    Private Sub TxtTextItem_Leave(sender As Object, e As EventArgs) Handles txtTextItem.Leave
        ' Once the text box loses focus, Enter confirms the dialog again.
        Me.AcceptButton = OK_Button
    End Sub
    Private Sub TxtTextItem_KeyDown(sender As Object, e As KeyEventArgs) Handles txtTextItem.KeyDown
        Select Case CType(e.KeyData, Keys)
            Case Keys.Enter, System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Enter
                Call RenraRia.Dialog.Routinen.ListBox.AddSingleItem(lstListBox, txtTextItem.Text, -3, CompareMethod.Text)
                ' Marking the key as handled and suppressed stops Enter from reaching the form or
                ' producing a beep.
                e.Handled = True : e.SuppressKeyPress = True
                ' Selecting the text lets the next typed entry replace it at once.
                Call txtTextItem.SelectAll()
        End Select
    End Sub
    Private Sub btnItemEnter_Click(sender As Object, e As EventArgs) Handles btnItemEnter.Click
        Call RenraRia.Dialog.Routinen.ListBox.AddSingleItem(lstListBox, txtTextItem.Text, -3, CompareMethod.Text)
        ' Focus goes back to the text box so the user can keep typing entries after clicking the
        ' button.
        Call txtTextItem.Focus()
        Call txtTextItem.SelectAll()
    End Sub
    Private Sub dlgListworks_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Shown fires after the form is displayed, so focus set here is not overridden by the
        ' initial layout.
        If txtTextItem.Visible = True Then
            txtTextItem.Focus()
        Else
            lstListBox.Focus()
        End If
    End Sub
    Private Sub btnClipBoard_Click(sender As Object, e As EventArgs) Handles btnClipBoard.Click
        ' With an empty list the bound is -1, which gives an empty array, and the loop does not
        ' run.
        Dim s(lstListBox.Items.Count - 1) As String
        For i = 0 To lstListBox.Items.Count - 1
            s(i) = lstListBox.GetItemText(lstListBox.Items(i))
        Next
        Dim clipText As String = String.Join(vbNewLine, s)
        ' Clipboard.SetText rejects an empty string, so an empty list leaves the clipboard
        ' unchanged.
        If clipText.Length > 0 Then Call Clipboard.SetText(clipText)
        Erase s
    End Sub
    Private Sub lstListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstListBox.SelectedIndexChanged
        Select Case lstListBox.SelectedIndex
            ' With nothing selected, the text box is cleared. Otherwise it shows the selected
            ' item's display text, which can then be edited and added again.
            Case Is = -1 : txtTextItem.Text = String.Empty
            Case Else
                txtTextItem.Text = lstListBox.GetItemText(lstListBox.Items(lstListBox.SelectedIndex))
        End Select
    End Sub
#End Region
End Class
