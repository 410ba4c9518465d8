' Shows a modal list-editing dialog filled with the given items, and returns the edited list, or
' the caller's original array when the dialog ends with anything but OK. Two public entry points
' share one worker. One calls the worker directly on the current thread. The other runs it on the
' owner form's UI thread through Invoke, using a private delegate whose signature matches the
' worker's. The worker sets control visibility and row layout before showing the dialog, then
' copies the list box contents into a new string array.
Option Strict On : Option Infer Off
Imports RenraRia.Dialog.dlgListworks

Namespace RenraRia.Dialog
Public Module EditDialog
    Private Delegate Function EditListDelegate(ByVal owner As Form, ByVal items As String(), ByVal caption As String, ByVal defaultValues As String(), ByVal hideTextEntry As Boolean, ByVal TextLength As Integer, ByVal showCancel As Boolean, ByVal showClipboard As Boolean) As String()
    Public Function EditListThreadSave(ByVal owner As Form, ByVal items As String(), ByVal caption As String,
                                   Optional ByVal defaultValues As String() = Nothing, Optional ByVal hideTextEntry As Boolean = False, Optional ByVal TextLength As Integer = -1, Optional ByVal showCancel As Boolean = True, Optional ByVal showClipboard As Boolean = False) As String()
        ' Invoke blocks until the worker finishes on the owner's thread. The object array must
        ' list the arguments in the delegate's parameter order, and the Object result is cast back
        ' to String().
        Return CType(owner.Invoke(CType(AddressOf _EditList, EditListDelegate), New Object() {owner, items, caption, defaultValues, hideTextEntry, TextLength, showCancel, showClipboard}), String())
    End Function
    Public Function EditList(ByVal owner As Form, ByVal items As String(), ByVal caption As String,
                                   Optional ByVal defaultValues As String() = Nothing, Optional ByVal hideTextEntry As Boolean = False, Optional ByVal TextLength As Integer = -1, Optional ByVal showCancel As Boolean = True, Optional ByVal showClipboard As Boolean = False) As String()
        Return _EditList(owner, items, caption, defaultValues, hideTextEntry, TextLength, showCancel, showClipboard)
    End Function
    Public Function _EditList(ByVal owner As Form, ByVal items As String(), ByVal caption As String,
                                   ByVal defaultValues As String(), ByVal hideTextEntry As Boolean, ByVal TextLength As Integer, ByVal showCancel As Boolean, ByVal showClipboard As Boolean) As String()
        Using dl As New dlgListworks(items, caption)
            dl.btnClipBoard.Visible = showClipboard
            dl.Cancel_Button.Visible = showCancel
            ' With no default values, the defaults list and its add button are hidden, and their
            ' table row is collapsed to zero absolute height. The list box row is then given
            ' height 100.
            If defaultValues Is Nothing Then
                dl.lstDefaultValues.Visible = False
                dl.cmdAdd.Visible = False
                With dl.TLPList.RowStyles.Item(dl.TLPList.GetRow(dl.lstDefaultValues))
                    .SizeType = Windows.Forms.SizeType.Absolute
                    .Height = 0
                End With
                With dl.TLPList.RowStyles.Item(dl.TLPList.GetRow(dl.lstListBox))
                    .Height = 100
                End With
            Else
                dl.lstDefaultValues.Items.AddRange(defaultValues)
            End If
            If Not hideTextEntry Then
                ' Only a positive length sets MaxLength, so the default of -1 leaves the text box
                ' limit unchanged.
                If TextLength > 0 Then dl.txtTextItem.MaxLength = TextLength
            Else
                dl.txtTextItem.Visible = False
                dl.btnItemEnter.Visible = False
            End If
            Select Case dl.ShowDialog(owner)
                Case System.Windows.Forms.DialogResult.OK
                    With dl.lstListBox.Items
                        ' The upper bound is Count - 1. With zero items that bound is -1, so an
                        ' empty array is returned.
                        Dim s(.Count - 1) As String
                        For i As Integer = 0 To .Count - 1
                            s(i) = CStr(.Item(i))
                        Next
                        Return s
                    End With
                Case Else
                    ' Cancel, or any result other than OK, returns the caller's own array object
                    ' rather than a copy.
                    Return items
            End Select
        End Using
    End Function
End Module
End Namespace
