' Dialog behaviour behind KeyCompare: three buttons close the form with OK, Abort or Cancel, and
' TextChanged handlers colour the old and new boxes to show how they differ. Values are compared
' only for exact equality. Comments also get a prefix check, so an extension or a truncation shows
' a different colour from an unrelated change. The copy button puts all shown fields on the
' clipboard as plain text.
Imports System.Text

Public Class dlgCompareEditINIKey

    Private Sub Apply_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel_Button returns Abort, while btnNoApply (next handler) returns Cancel. The caller
    ''' treats both as "nothing applied".
    ''' </summary>
    Private Sub No_Apply_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNoApply.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txtValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtNewValue.TextChanged, txtOldValue.TextChanged
        ' String.Equals is ordinal and case-sensitive, so "A" and "a" count as different and turn
        ' both boxes salmon.
        If txtNewValue.Text.Equals(txtOldValue.Text) Then
            With Me
                .txtNewValue.BackColor = Color.GreenYellow
                .txtOldValue.BackColor = Color.GreenYellow
            End With
        Else
            With Me
                .txtNewValue.BackColor = Color.LightSalmon
                .txtOldValue.BackColor = Color.LightSalmon
            End With
        End If
    End Sub

    Private Sub pTxtBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtNewComment.KeyDown, txtOldComment.KeyDown
        Select Case e.KeyData
            ' KeyData holds the key plus modifiers, so this matches Ctrl+A only. Suppressing the
            ' key press keeps the text box from acting on the keystroke after the selection.
            Case Keys.Control + Keys.A
                With CType(sender, TextBox)
                    .SelectAll()
                End With
                e.SuppressKeyPress = True
        End Select
    End Sub

    Private Sub txtComment_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtNewComment.TextChanged, txtOldComment.TextChanged
        ' pEqualTxt is always True, so each "pEqualTxt = expr" test is just the Boolean expr.
        Dim pEqualTxt As Boolean = True
        If pEqualTxt = txtNewComment.Text.Equals(txtOldComment.Text) Then
            'Dann sind Kommentare auch gleich
            With Me
                .txtNewComment.BackColor = Color.GreenYellow
                .txtOldComment.BackColor = Color.GreenYellow
            End With
        Else
            ' The length check comes first so Substring never runs past the end. Example: old
            ' "abc", new "abcd" gives new green-yellow and old yellow. An empty old comment counts
            ' as a prefix of any longer new one.
            If pEqualTxt = (txtNewComment.TextLength > txtOldComment.TextLength) Then
                If txtNewComment.Text.Substring(0, txtOldComment.TextLength).Equals(txtOldComment.Text) Then
                    Me.txtNewComment.BackColor = Color.GreenYellow
                    Me.txtOldComment.BackColor = Color.Yellow
                    Exit Sub
                End If
            ElseIf pEqualTxt = (txtOldComment.TextLength > txtNewComment.TextLength) Then
                If txtOldComment.Text.Substring(0, txtNewComment.TextLength).Equals(txtNewComment.Text) Then
                    Me.txtNewComment.BackColor = Color.Yellow
                    Me.txtOldComment.BackColor = Color.LightSalmon
                    Exit Sub
                End If
            End If
            ' Reached when the lengths are equal but the text differs, or when neither comment is
            ' a prefix of the other.
            Me.txtNewComment.BackColor = Color.LightSalmon
            Me.txtOldComment.BackColor = Color.LightSalmon
        End If
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Dim ClipB As New StringBuilder()
        ClipB.AppendLine(txtKeyName.Text)
        ' The same "Old" and "New" resource prefixes label both the value lines and the comment
        ' lines. AppendLine ends every line with a newline, so the text passed to SetText is never
        ' empty.
        ClipB.AppendLine(My.Resources.ResEN.INIFiles_Dialog_Compare_INIOptions_Version_Old & txtOldValue.Text)
        ClipB.AppendLine(My.Resources.ResEN.INIFiles_Dialog_Compare_INIOptions_Version_New & txtNewValue.Text)
        ClipB.AppendLine(My.Resources.ResEN.INIFiles_Dialog_Compare_INIOptions_Version_Old & txtOldComment.Text)
        ClipB.AppendLine(My.Resources.ResEN.INIFiles_Dialog_Compare_INIOptions_Version_New & txtNewComment.Text)
        Clipboard.SetText(ClipB.ToString)
    End Sub
End Class
