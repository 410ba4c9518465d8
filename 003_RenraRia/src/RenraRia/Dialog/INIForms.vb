' Shows a modal dialog that compares an INI key's current value and comment with proposed ones,
' and lets the user accept them. KeyCompare fills the dialog from two Key objects, waits for the
' result, and writes the edited text into targetKey only when the result is OK. The dialog size is
' passed in and handed back by reference, so a caller can reuse the last size on the next call.
Imports INI

Namespace RenraRia.Dialog
Public Class INIForms
    ''' <summary>
    ''' Bearbeitet die INI Keys
    ''' </summary>
    ''' <returns>DialolgResult mit OK wenn die Keys akzeptiert werden, ansonsten wurde der Dialog abgebrochen und nichts wurde übernommen.</returns>
    Public Shared Function KeyCompare(ByVal targetKey As Key, ByVal keyToEdit As Key,
                                      Optional ByVal DialogHeader As String = "Schlüssel übernehmen",
                                      Optional ByVal owner As System.Windows.Forms.Form = Nothing,
                                      Optional ByRef FormWidth As Integer = -1, Optional ByRef FormHeight As Integer = -1,
                                      Optional ByVal HelpKeyword As String = Nothing) As DialogResult
        ' Using disposes the dialog on every exit path, including the Return inside the block.
        Using Dialog As dlgCompareEditINIKey = New dlgCompareEditINIKey
            With Dialog
                ' With no help keyword the provider is removed. Otherwise it points at the
                ' application help file and binds the keyword to the form itself.
                If String.IsNullOrEmpty(HelpKeyword) Then
                    Dialog.HelpProvider = Nothing
                Else
                    Dialog.HelpProvider.HelpNamespace = AppFunctions.HelpProvider
                    Dialog.HelpProvider.SetHelpKeyword(Dialog, HelpKeyword)
                End If
                ' Zero or negative sizes, such as the default -1, keep the designer size.
                If FormWidth > 0 Then
                    .Width = FormWidth
                End If
                If FormHeight > 0 Then
                    .Height = FormHeight
                End If
                .Text = DialogHeader
                ' The "old" boxes show targetKey and the "new" boxes show keyToEdit, but the name
                ' box takes only keyToEdit's name.
                .txtKeyName.Text = keyToEdit.Name
                .txtOldValue.Text = targetKey.Value
                .txtOldComment.Text = targetKey.Comment
                .txtNewValue.Text = keyToEdit.Value
                .txtNewComment.Text = keyToEdit.Comment

                Dim res As System.Windows.Forms.DialogResult
                If owner Is Nothing Then
                    res = .ShowDialog()
                Else
                    res = .ShowDialog(owner)
                End If
                Select Case res
                    Case Windows.Forms.DialogResult.OK
                        ' Only OK changes targetKey, and it copies name, value and comment from
                        ' the boxes. Cancel and Abort leave it untouched.
                        targetKey.Name = .txtKeyName.Text
                        targetKey.Value = .txtNewValue.Text
                        targetKey.Comment = .txtNewComment.Text
                    Case Windows.Forms.DialogResult.Cancel
                    Case Windows.Forms.DialogResult.Abort
                End Select
                ' The size is read back after the dialog closes, whatever the result, so the ByRef
                ' arguments carry any resize back to the caller.
                FormWidth = .Width
                FormHeight = .Height
                Return res
            End With
        End Using
    End Function
End Class
End Namespace
