Imports System.Linq
Imports RenraRia.Dialog.Routinen
Imports RenraRia.MessageBox

Namespace Batch
Partial Public Class View
    Implements IDisposable
    Implements RenraRia.Localization.ILocalizationResource

#Region "Private Member"

#End Region

    ''' <summary>
    ''' The work-list editor uses this. When exactly one item is selected, it switches to the tab
    ''' for that item's type (0 transfer, 1 value set, 2 replace, 3 XMP, 4 misc) and loads the item
    ''' into that tab's controls. With zero or several selected, the editors are left as they were.
    ''' The tab indexes must match the page order that the constructor relies on.
    ''' </summary>
    Private Sub mv_lstBatchWork_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles mv_lstBatchWork.SelectedIndexChanged
        Dim lb As System.Windows.Forms.ListBox
        ' The flag is read before the tab switch and the control updates, so focus can be given
        ' back to the work list at 701 if the flag was set on entry.
        Dim oldEnterListBox As Boolean = _EnterListBox

        lb = DirectCast(sender, System.Windows.Forms.ListBox)
        Select Case lb.SelectedIndices.Count
            Case 1
                If TypeOf lb.SelectedItem Is Transfer Then
                    Dim tempTrans As Transfer
                    tempTrans = DirectCast(lb.SelectedItem, Transfer)
                    mv_BatchTabView.SelectTab(mv_BatchTabView.TabPages(0))
                    ' Setting these indexes raises the IPTC, Exif and direction handlers. Those
                    ' handlers change work items only while Ctrl is held, so a plain click only
                    ' fills the editors.
                    mv_lstTransferBatchIPTC.SelectedIndex = GetIndexOfListTranslateItem(mv_lstTransferBatchIPTC, tempTrans.IPTC)
                    mv_lstTransferBatchExif.SelectedIndex = GetIndexOfListTranslateItem(mv_lstTransferBatchExif, tempTrans.EXIF)
                    ' The Direction value is used as the combo index directly, so the combo's item
                    ' order must follow the Direction numbering; 666 and 673 rely on the same rule
                    ' for MetaType.
                    mv_cmbTransferBatchDirection.SelectedIndex = CInt(tempTrans.Direction)
                    ' NumericUpDown.Value throws ArgumentOutOfRangeException if the stored array
                    ' position is outside the control's Minimum and Maximum.
                    mv_numIPTCArrayPos.Value = CDec(tempTrans.IPTCArrayPos)
                    mv_numEXIFArrayPos.Value = CDec(tempTrans.ExifArrayPos)
                ElseIf TypeOf lb.SelectedItem Is ValueSet Then
                    Dim tempVal As ValueSet
                    tempVal = DirectCast(lb.SelectedItem, ValueSet)
                    mv_BatchTabView.SelectTab(mv_BatchTabView.TabPages(1))
                    mv_lstValueSetBatchMetaType.SelectedIndex = CInt(tempVal.MetaType)
                    mv_lstValueSetBatchVariable.SelectedIndex = GetIndexOfListTranslateItem(mv_lstValueSetBatchVariable, tempVal.Variable)
                    mv_txtValueSetBatchValue.Text = tempVal.Value
                ElseIf TypeOf lb.SelectedItem Is ValueReplace Then
                    Dim tempReplace As ValueReplace
                    tempReplace = DirectCast(lb.SelectedItem, ValueReplace)
                    mv_BatchTabView.SelectTab(mv_BatchTabView.TabPages(2))
                    mv_lstBatchReplaceMetaType.SelectedIndex = CInt(tempReplace.MetaType)
                    mv_lstBatchReplaceVariable.SelectedIndex = GetIndexOfListTranslateItem(mv_lstBatchReplaceVariable, tempReplace.Variable)
                    mv_txtBatchReplaceSearchValue.Text = ""
                    mv_lstBatchReplaceSearchValue.Items.Clear()
                    mv_lstBatchReplaceSearchValue.Items.AddRange(tempReplace.SearchValue)
                    ' Setting index 0 raises mv_lstBatchReplaceSearchValue_SelectedIndexChanged,
                    ' which copies the first search value into the search text box and so replaces
                    ' the empty text set at 675.
                    If tempReplace.SearchValue.Length >= 0 Then mv_lstBatchReplaceSearchValue.SelectedIndex = 0
                    mv_txtBatchReplaceNewValue.Text = tempReplace.ReplaceValue
                ElseIf TypeOf lb.SelectedItem Is TransferXMP Then
                    Dim tempXMP As TransferXMP
                    tempXMP = DirectCast(lb.SelectedItem, TransferXMP)
                    mv_BatchTabView.SelectTab(mv_BatchTabView.TabPages(3))
                    Try
                        mv_lstBatchXMPActionVariable.SuspendLayout()
                        ' The XMP variable list allows several selections (the Add button loops
                        ' over SelectedIndices), so the selection is cleared first to leave only
                        ' the stored variable marked. An index of -1 from the lookup leaves
                        ' nothing selected.
                        mv_lstBatchXMPActionVariable.SelectedIndices.Clear()
                        mv_lstBatchXMPActionVariable.SelectedIndex = GetIndexOfListTranslateItem(mv_lstBatchXMPActionVariable, tempXMP.XMP)
                    Finally
                        mv_lstBatchXMPActionVariable.ResumeLayout()
                    End Try
                    mv_lstBatchXMPActionType.SelectedIndex = tempXMP.Action
                ElseIf TypeOf lb.SelectedItem Is Misc Then
                    Dim tempMisc As Misc
                    tempMisc = DirectCast(lb.SelectedItem, Misc)
                    mv_BatchTabView.SelectTab(mv_BatchTabView.TabPages(4))
                    ' The Misc action is matched by its enum name, the same Name that
                    ' MiscItemFromControls parses back.
                    mv_lstBatchMiscAction.SelectedIndex = GetIndexOfListTranslateItem(mv_lstBatchMiscAction, tempMisc.Action.ToString)
                    mv_txtBatchMiscValue.Text = tempMisc.Value
                End If
        End Select

        If oldEnterListBox Then lb.Select()
        lb = Nothing
    End Sub

    ''' <summary>
    ''' This is a linear search that returns the index of the first item whose Name equals the given
    ''' name, or -1 when the list is empty or nothing matches. Each item is cast with DirectCast, so
    ''' a list holding anything but ListTranslateItem throws InvalidCastException.
    ''' </summary>
    Public Shared Function GetIndexOfListTranslateItem(lb As System.Windows.Forms.ListBox, Name As String) As Integer
        If lb.Items.Count = 0 Then Return -1

        With lb.Items
            For runInner = 0 To lb.Items.Count - 1
                If DirectCast(.Item(runInner), ListTranslateItem).Name = Name Then Return runInner
            Next runInner
        End With

        Return -1
    End Function

    ''' <summary>
    ''' The move is done by the VelmeLix list itself; this handler does not call Dirty.
    ''' </summary>
    Private Sub mv_cmdBatchUp_Click(sender As Object, e As System.EventArgs) Handles mv_cmdBatchUp.Click
        mv_lstBatchWork.SelectedItemsMoveUp()
    End Sub

    Private Sub mv_cmdBatchDown_Click(sender As Object, e As System.EventArgs) Handles mv_cmdBatchDown.Click
        mv_lstBatchWork.SelectedItemsMoveDown()
    End Sub

    ''' <summary>
    ''' This runs only while Ctrl is held; without Ctrl a new Exif choice only changes the editor.
    ''' It writes the chosen Exif name into the selected work items. The indexes are copied first
    ''' because writing Items(i) back can disturb the selection, which is rebuilt afterwards. The
    ''' TryCast tests lstView.SelectedItem, so items are changed only when that item is a Transfer.
    ''' </summary>
    Private Sub mv_lstTransferBatchExif_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles mv_lstTransferBatchExif.SelectedIndexChanged
        Dim i As Integer
        Dim SelectedIndices() As Integer
        Dim tempTrans As Transfer
        Dim lstView As VelmeLix

        If My.Computer.Keyboard.CtrlKeyDown = False Then Exit Sub
        lstView = mv_lstBatchWork

        lstView.SuspendLayout()
        lstView.BeginUpdate()
        ' With no selection, ReDim to -1 gives an empty array, so every loop below runs zero
        ' times.
        ReDim SelectedIndices(lstView.SelectedIndices.Count - 1)
        For run As Integer = 0 To lstView.SelectedIndices.Count - 1
            SelectedIndices(run) = lstView.SelectedIndices.Item(run)
        Next run
        For runInner As Integer = 0 To lstView.SelectedIndices.Count - 1
            tempTrans = TryCast(lstView.SelectedItem, Transfer)
            If tempTrans IsNot Nothing Then
                i = SelectedIndices(runInner)
                tempTrans = DirectCast(lstView.Items(i), Transfer)
                tempTrans.EXIF = mv_lstTransferBatchExif.SelectedItem.ToString
                ' Writing the item back makes the list take the changed item and redraw its text.
                lstView.Items(i) = tempTrans
            End If
        Next runInner
        ' Redraw selected items
        lstView.SelectedIndices.Clear()
        For run As Integer = 0 To SelectedIndices.GetUpperBound(0)
            lstView.SelectedIndices.Add(SelectedIndices(run))
        Next run

        lstView.EndUpdate()
        lstView.ResumeLayout()
        lstView = Nothing
    End Sub

    ''' <summary>
    ''' This works the same way as the Exif handler above, but writes the chosen IPTC name into the
    ''' selected transfers.
    ''' </summary>
    Private Sub mv_lstTransferBatchIPTC_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles mv_lstTransferBatchIPTC.SelectedIndexChanged
        Dim i As Integer
        Dim SelectedIndices() As Integer
        Dim tempTrans As Transfer
        Dim lstView As VelmeLix

        If My.Computer.Keyboard.CtrlKeyDown = False Then Exit Sub
        lstView = mv_lstBatchWork

        lstView.SuspendLayout()
        lstView.BeginUpdate()
        ReDim SelectedIndices(lstView.SelectedIndices.Count - 1)
        For run As Integer = 0 To lstView.SelectedIndices.Count - 1
            SelectedIndices(run) = lstView.SelectedIndices.Item(run)
        Next run
        For runInner As Integer = 0 To lstView.SelectedIndices.Count - 1
            tempTrans = TryCast(lstView.SelectedItem, Transfer)
            If tempTrans IsNot Nothing Then
                i = SelectedIndices(runInner)
                tempTrans = DirectCast(lstView.Items(i), Transfer)
                tempTrans.IPTC = mv_lstTransferBatchIPTC.SelectedItem.ToString
                lstView.Items(i) = tempTrans
            End If
        Next runInner
        ' Redraw selected items
        lstView.SelectedIndices.Clear()
        For run As Integer = 0 To SelectedIndices.GetUpperBound(0)
            lstView.SelectedIndices.Add(SelectedIndices(run))
        Next run

        lstView.EndUpdate()
        lstView.ResumeLayout()
        lstView = Nothing
    End Sub

    ''' <summary>
    ''' With Ctrl held, the chosen direction is written into the selected transfers and the list is
    ''' marked dirty. In every case the array-position boxes then follow the direction: index 0
    ''' enables only the IPTC position, index 1 only the Exif position, and -1 disables both. Any
    ''' other index leaves them as they are.
    ''' </summary>
    Private Sub mv_cmbTransferBatchDirection_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles mv_cmbTransferBatchDirection.SelectedIndexChanged
        Dim i As Integer
        Dim SelectedIndices() As Integer
        Dim tempTrans As Transfer
        Dim lstView As VelmeLix

        If My.Computer.Keyboard.CtrlKeyDown Then
            lstView = mv_lstBatchWork

            lstView.SuspendLayout()
            lstView.BeginUpdate()
            ReDim SelectedIndices(lstView.SelectedIndices.Count - 1)
            For run As Integer = 0 To lstView.SelectedIndices.Count - 1
                SelectedIndices(run) = lstView.SelectedIndices.Item(run)
            Next run
            For runInner As Integer = 0 To lstView.SelectedIndices.Count - 1
                tempTrans = TryCast(lstView.SelectedItem, Transfer)
                If tempTrans IsNot Nothing Then
                    i = SelectedIndices(runInner)
                    tempTrans = DirectCast(lstView.Items(i), Transfer)
                    tempTrans.Direction = CType(mv_cmbTransferBatchDirection.SelectedIndex, Direction)
                    lstView.Items(i) = tempTrans
                End If
            Next runInner
            ' Redraw selected items
            lstView.SelectedIndices.Clear()
            For run As Integer = 0 To SelectedIndices.GetUpperBound(0)
                lstView.SelectedIndices.Add(SelectedIndices(run))
            Next run

            lstView.EndUpdate()
            lstView.ResumeLayout()
            Dirty()
            lstView = Nothing
        End If

        Select Case mv_cmbTransferBatchDirection.SelectedIndex
            Case -1
                mv_numIPTCArrayPos.Enabled = False
                mv_numEXIFArrayPos.Enabled = False
            Case 0
                mv_numIPTCArrayPos.Enabled = True
                mv_numEXIFArrayPos.Enabled = False
            Case 1
                mv_numIPTCArrayPos.Enabled = False
                mv_numEXIFArrayPos.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' A new Transfer is built from the current editor state. Both the IPTC and the Exif list need
    ''' a selection; otherwise a message is shown and nothing is added.
    ''' </summary>
    Private Sub mv_cmdTransferBatchAdd_Click(sender As Object, e As System.EventArgs) Handles mv_cmdTransferBatchAdd.Click
        Dim pos As Integer, lb As VelmeLix

        pos = mv_lstTransferBatchExif.SelectedIndex
        If pos > -1 AndAlso mv_lstTransferBatchIPTC.SelectedIndex > -1 Then
            lb = mv_lstBatchWork
            lb.SuspendLayout()
            lb.BeginUpdate()
            With lb.Items
                Dim NewItem As New Transfer
                NewItem.IPTC = mv_lstTransferBatchIPTC.SelectedItem.ToString
                NewItem.EXIF = mv_lstTransferBatchExif.SelectedItem.ToString
                NewItem.Direction = CType(mv_cmbTransferBatchDirection.SelectedIndex, Direction)
                NewItem.IPTCArrayPos = CInt(mv_numIPTCArrayPos.Value)
                NewItem.ExifArrayPos = CInt(mv_numEXIFArrayPos.Value)
                .Add(NewItem)
            End With
            lb.EndUpdate()
            lb.ResumeLayout()

            Dirty()
            lb = Nothing
        Else
            RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.ExifAndIPTCOneFieldMustSelected), "",
                                    eIcon.Exclamation, eButton.Ok, eButton.None, "")
        End If
    End Sub

    ''' <summary>
    ''' This adds a transfer without going through the controls. Unlike the button handler, it does
    ''' not call Dirty.
    ''' </summary>
    Public Sub AddValueTransfer(Direction As Direction, EXIF As String, IPTCVariable As String, ExifArrayPos As Integer, IPTCArrayPos As Integer)
        Dim lb As VelmeLix

        lb = mv_lstBatchWork
        lb.SuspendLayout()
        lb.BeginUpdate()
        With lb.Items
            Dim NewItem As New Transfer
            NewItem.IPTC = IPTCVariable
            NewItem.EXIF = EXIF
            NewItem.Direction = Direction
            NewItem.IPTCArrayPos = IPTCArrayPos
            NewItem.ExifArrayPos = ExifArrayPos
            .Add(NewItem)
        End With
        lb.EndUpdate()
        lb.ResumeLayout()
        lb = Nothing
    End Sub

    ''' <summary>
    ''' A value set needs both a meta type and a variable; the value text may be empty. Dirty is
    ''' called inside the Try, before EndUpdate, and the MetaType comes straight from the list
    ''' index.
    ''' </summary>
    Private Sub mv_cmdValueSetBatchAdd_Click(sender As Object, e As System.EventArgs) Handles mv_cmdValueSetBatchAdd.Click
        Dim lb As VelmeLix

        If mv_lstValueSetBatchMetaType.SelectedIndex > -1 Then
            If mv_lstValueSetBatchVariable.SelectedIndex > -1 Then
                lb = mv_lstBatchWork
                Try
                    lb.SuspendLayout()
                    lb.BeginUpdate()
                    With lb.Items
                        Dim NewItem As New ValueSet
                        NewItem.MetaType = CType(mv_lstValueSetBatchMetaType.SelectedIndex, MetaType)
                        NewItem.Variable = mv_lstValueSetBatchVariable.SelectedItem.ToString
                        NewItem.Value = mv_txtValueSetBatchValue.Text
                        .Add(NewItem)
                    End With
                    Dirty()
                Finally
                    lb.EndUpdate()
                    lb.ResumeLayout()
                End Try
                lb = Nothing
            Else
                RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            End If
        Else
            RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
        End If
    End Sub

    ''' <summary>
    ''' This adds a value set without going through the controls, and it does not call Dirty.
    ''' </summary>
    Public Sub AddValueSet(MetaType As MetaType, Variable As String, Value As String)
        Dim lb As VelmeLix

        lb = mv_lstBatchWork
        lb.SuspendLayout()
        lb.BeginUpdate()
        With lb.Items
            Dim NewItem As New ValueSet
            NewItem.MetaType = MetaType
            NewItem.Variable = Variable
            NewItem.Value = Value
            .Add(NewItem)
        End With
        lb.EndUpdate()
        lb.ResumeLayout()
        lb = Nothing
    End Sub

    ''' <summary>
    ''' The variable list is refilled from the Exif or IPTC transfer list with the same
    ''' ListTranslateItem objects, so GetIndexOfListTranslateItem can find names in it. Clearing
    ''' drops the previous variable selection, and any other index leaves the list empty.
    ''' </summary>
    Private Sub mv_lstValueSetBatchMetaType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles mv_lstValueSetBatchMetaType.SelectedIndexChanged
        With mv_lstValueSetBatchVariable
            .Items.Clear()
            Select Case mv_lstValueSetBatchMetaType.SelectedIndex
                Case Batch.MetaType.EXIF
                    .Items.AddRange(mv_lstTransferBatchExif.Items)
                Case Batch.MetaType.IPTC
                    .Items.AddRange(mv_lstTransferBatchIPTC.Items)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Ctrl+Space runs the auto text unless the helper is already active. Handled and
    ''' SuppressKeyPress keep the space out of the text box.
    ''' </summary>
    Private Sub mv_txtValueSetBatchValue_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_txtValueSetBatchValue.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.Space
                If mv_AutoCompleteExifVars IsNot Nothing AndAlso mv_AutoCompleteExifVars.Active = False Then
                    mv_AutoCompleteExifVars.AutoText(mv_txtValueSetBatchValue)
                End If
                e.Handled = True
                e.SuppressKeyPress = True
        End Select
    End Sub

    ''' <summary>
    ''' Character 1 is the Ctrl+A key press and selects all text. Character 37 is the percent sign;
    ''' it opens the variable list but is not marked handled, so it is still typed into the box.
    ''' </summary>
    Private Sub mv_txtValueSetBatchValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mv_txtValueSetBatchValue.KeyPress
        Select Case Asc(e.KeyChar)
            Case 1
                mv_txtValueSetBatchValue.SelectAll()
                e.Handled = True
            Case 37
                If mv_AutoCompleteExifVars IsNot Nothing AndAlso mv_AutoCompleteExifVars.Active = False Then
                    mv_AutoCompleteExifVars.Start(mv_txtValueSetBatchValue.FindForm, mv_txtValueSetBatchValue, True)
                End If
        End Select
    End Sub

    Private Sub mv_btnBatchValueSetValueCopyright_Click(sender As Object, e As EventArgs) Handles mv_btnBatchValueSetValueCopyright.Click
        ' This inserts entry 236 of the message-box strings at the caret and gives focus back to
        ' the box.
        RenraRia.Dialog.Routinen.Textbox.InsertValue(mv_txtValueSetBatchValue, My.Resources.Strings_MessageBox(236))
        mv_txtValueSetBatchValue.Focus()
    End Sub

    ''' <summary>
    ''' If the search list has entries, they become the search values and the search text box is
    ''' ignored; for example, a list {"a","b"} plus the text "c" gives {"a","b"}. With an empty
    ''' list, the text box must not be empty and becomes the only search value.
    ''' </summary>
    Private Sub mv_cmdBatchReplaceAdd_Click(sender As Object, e As System.EventArgs) Handles mv_cmdBatchReplaceAdd.Click
        Dim temp As String(), lbBatchWork As VelmeLix

        If mv_lstBatchReplaceMetaType.SelectedIndex > -1 Then
            If mv_lstBatchReplaceVariable.SelectedIndex > -1 Then
                lbBatchWork = DirectCast(mv_lstBatchWork, VelmeLix)
                If mv_lstBatchReplaceSearchValue.Items.Count = 0 Then
                    If mv_txtBatchReplaceSearchValue.Text.Length = 0 Then
                        RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
                        Exit Sub
                    End If
                    ReDim temp(0)
                    temp(0) = mv_txtBatchReplaceSearchValue.Text
                Else
                    ReDim temp(mv_lstBatchReplaceSearchValue.Items.Count - 1)
                    For run As Integer = 0 To temp.GetUpperBound(0)
                        temp(run) = CStr(mv_lstBatchReplaceSearchValue.Items.Item(run))
                    Next run
                End If
                With lbBatchWork
                    .SuspendLayout()
                    .BeginUpdate()
                    With .Items
                        Dim NewItem As New ValueReplace
                        NewItem.MetaType = CType(mv_lstBatchReplaceMetaType.SelectedIndex, MetaType)
                        NewItem.Variable = mv_lstBatchReplaceVariable.SelectedItem.ToString
                        NewItem.SearchValue = temp
                        NewItem.ReplaceValue = mv_txtBatchReplaceNewValue.Text
                        .Add(NewItem)
                    End With
                    .EndUpdate()
                    .ResumeLayout()
                    Dirty()
                End With
                lbBatchWork = Nothing
            Else
                RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            End If
        Else
            RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
        End If
    End Sub

    ''' <summary>
    ''' A meta type of -1 leaves the variable list empty without a message; any index other than
    ''' EXIF, IPTC or -1 shows a message box.
    ''' </summary>
    Private Sub mv_lstBatchReplaceMetaType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles mv_lstBatchReplaceMetaType.SelectedIndexChanged
        With mv_lstBatchReplaceVariable
            .Items.Clear()
            Select Case mv_lstBatchReplaceMetaType.SelectedIndex
                Case Batch.MetaType.EXIF
                    .Items.AddRange(mv_lstTransferBatchExif.Items)
                Case Batch.MetaType.IPTC
                    .Items.AddRange(mv_lstTransferBatchIPTC.Items)
                Case -1
                Case Else
                    RenraRia.MessageBox.Message.Show(mv_Form, CType(mv_lstValueSetBatchMetaType.SelectedIndex, MetaType).ToString,
                                            "", eIcon.Information, eButton.Ok, eButton.None, "")
            End Select
        End With
    End Sub

    Private Sub mv_txtBatchReplaceSearchValue_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_txtBatchReplaceSearchValue.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.Space
                If mv_AutoCompleteExifVars IsNot Nothing AndAlso mv_AutoCompleteExifVars.Active = False Then
                    mv_AutoCompleteExifVars.AutoText(mv_txtBatchReplaceSearchValue)
                End If
                e.Handled = True
                e.SuppressKeyPress = True
        End Select
    End Sub

    Private Sub mv_txtBatchReplaceSearchValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mv_txtBatchReplaceSearchValue.KeyPress
        Select Case Asc(e.KeyChar)
            Case 1
                mv_txtBatchReplaceSearchValue.SelectAll()
                e.Handled = True
            Case 37
                If mv_AutoCompleteExifVars IsNot Nothing AndAlso mv_AutoCompleteExifVars.Active = False Then
                    mv_AutoCompleteExifVars.Start(mv_txtBatchReplaceSearchValue.FindForm, mv_txtBatchReplaceSearchValue, True)
                End If
        End Select
    End Sub

    Private Sub mv_cmdBatchReplaceSearchValueAdd_Click(sender As Object, e As System.EventArgs) Handles mv_cmdBatchReplaceSearchValueAdd.Click
        ' The text is added as it stands, so empty and duplicate entries are accepted.
        mv_lstBatchReplaceSearchValue.Items.Add(mv_txtBatchReplaceSearchValue.Text)
    End Sub

    ''' <summary>
    ''' After removing a value, the same row stays selected, or the new last row when the removed
    ''' one was last. For example, deleting index 2 of three items selects index 1, and deleting the
    ''' only item selects nothing. Each new selection copies its text into the search box through
    ''' the SelectedIndexChanged handler.
    ''' </summary>
    Private Sub mv_cmdBatchReplaceSearchValueDel_Click(sender As Object, e As System.EventArgs) Handles mv_cmdBatchReplaceSearchValueDel.Click
        Dim iRow As Integer

        With mv_lstBatchReplaceSearchValue
            iRow = .SelectedIndex
            If iRow > -1 Then
                .Items.RemoveAt(iRow)
                If iRow >= .Items.Count Then iRow = .Items.Count - 1
                If iRow > -1 Then .SelectedIndex = iRow
            End If
        End With
    End Sub

    Private Sub mv_lstBatchReplaceSearchValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mv_lstBatchReplaceSearchValue.KeyPress

        Select Case e.KeyChar
            Case ChrW(Keys.Escape)
                ' The flag tells mv_lstBatchReplaceSearchValue_SelectedIndexChanged to leave the
                ' search text box alone, so Escape only clears the selection and keeps the typed
                ' text. It is reset right after.
                mv_bIntern_lstBatchReplaceSearchValue = True

                Me.mv_lstBatchReplaceSearchValue.SelectedIndex = -1

                mv_bIntern_lstBatchReplaceSearchValue = False
        End Select
    End Sub

    ''' <summary>
    ''' Any other change of selection writes the item's text into the search box; a cleared
    ''' selection not caused by Escape also empties the box.
    ''' </summary>
    Private Sub mv_lstBatchReplaceSearchValue_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles mv_lstBatchReplaceSearchValue.SelectedIndexChanged
        With mv_lstBatchReplaceSearchValue
            Select Case .SelectedIndex
                Case -1
                    If mv_bIntern_lstBatchReplaceSearchValue = True Then
                        Exit Sub
                    Else
                        mv_txtBatchReplaceSearchValue.Text = ""
                    End If
                Case Else
                    mv_txtBatchReplaceSearchValue.Text = CStr(.SelectedItem)
            End Select
        End With
    End Sub

#Region "Batch Replace Ctrl + Space"
    ''' <summary>
    ''' This behaves the same as the value-set text box: Ctrl+Space runs the auto text and the key
    ''' is suppressed.
    ''' </summary>
    Private Sub mv_txtBatchReplaceNewValue_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_txtBatchReplaceNewValue.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.Space
                If mv_AutoCompleteExifVars IsNot Nothing AndAlso mv_AutoCompleteExifVars.Active = False Then
                    mv_AutoCompleteExifVars.AutoText(mv_txtBatchReplaceNewValue)
                End If
                e.Handled = True
                e.SuppressKeyPress = True
        End Select
    End Sub

    ''' <summary>
    ''' Ctrl+A selects all text and the percent sign opens the variable list, as in the other text
    ''' boxes.
    ''' </summary>
    Private Sub mv_txtBatchReplaceNewValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mv_txtBatchReplaceNewValue.KeyPress
        Select Case Asc(e.KeyChar)
            Case 1
                mv_txtBatchReplaceNewValue.SelectAll()
                e.Handled = True
            Case 37
                If mv_AutoCompleteExifVars IsNot Nothing AndAlso mv_AutoCompleteExifVars.Active = False Then
                    mv_AutoCompleteExifVars.Start(mv_txtBatchReplaceNewValue.FindForm, mv_txtBatchReplaceNewValue, True)
                End If
        End Select
    End Sub

#End Region

#Region "Variables, copyright and edit of the work list"
    Private Sub mv_btnBatchReplaceSearchCopyright_Click(sender As Object, e As EventArgs) Handles mv_btnBatchReplaceSearchCopyright.Click
        ' This inserts the same message-box string 236 as the value-set button, here into the
        ' search box.
        RenraRia.Dialog.Routinen.Textbox.InsertValue(mv_txtBatchReplaceSearchValue, My.Resources.Strings_MessageBox(236))
        mv_txtBatchReplaceSearchValue.Focus()
    End Sub

    Private Sub mv_btnBatchReplaceValueCopyright_Click(sender As Object, e As EventArgs) Handles mv_btnBatchReplaceValueCopyright.Click
        RenraRia.Dialog.Routinen.Textbox.InsertValue(mv_txtBatchReplaceNewValue, My.Resources.Strings_MessageBox(236))
        mv_txtBatchReplaceNewValue.Focus()
    End Sub

    ''' <summary>
    ''' Die Liste der Exif-Variablen für das Wertfeld öffnen (wie die Eingabe von %)
    ''' </summary>
    Private Sub mv_cmdValueSetVariable_Click(sender As Object, e As EventArgs) Handles mv_cmdValueSetVariable.Click
        ' This opens the same variable list as typing a percent sign in the value box.
        If mv_AutoCompleteExifVars IsNot Nothing AndAlso mv_AutoCompleteExifVars.Active = False Then
            mv_AutoCompleteExifVars.Start(mv_txtValueSetBatchValue.FindForm, mv_txtValueSetBatchValue, True)
        End If
    End Sub

    Private Sub mv_cmdBatchReplaceVariable_Click(sender As Object, e As EventArgs) Handles mv_cmdBatchReplaceVariable.Click
        ' This button targets the new-value box, not the search box.
        If mv_AutoCompleteExifVars IsNot Nothing AndAlso mv_AutoCompleteExifVars.Active = False Then
            mv_AutoCompleteExifVars.Start(mv_txtBatchReplaceNewValue.FindForm, mv_txtBatchReplaceNewValue, True)
        End If
    End Sub

    Private Sub mv_lstValueSetBatchVariable_Click(sender As Object, e As EventArgs) Handles mv_lstValueSetBatchVariable.Click
        ' After a variable is picked, focus moves to the text box where the value is typed.
        If mv_lstValueSetBatchVariable.SelectedIndex > -1 Then mv_txtValueSetBatchValue.Focus()
    End Sub

    Private Sub mv_lstBatchReplaceVariable_Click(sender As Object, e As EventArgs) Handles mv_lstBatchReplaceVariable.Click
        If mv_lstBatchReplaceVariable.SelectedIndex > -1 Then mv_txtBatchReplaceSearchValue.Focus()
    End Sub

    ''' <summary>
    ''' Den einen gewählten Eintrag der Arbeitsliste ersetzen, wenn er von der angegebenen Art ist
    ''' </summary>
    Private Function ReplaceSelectedWork(ByVal NewItem As BatchListItem) As Boolean
        With mv_lstBatchWork
            ' An edit replaces exactly one selected item, and only with an item of the same
            ' runtime type. The type check is exact, so a value set can never replace a replace
            ' entry or a transfer. In every other case a message is shown and False is returned.
            If .SelectedIndices.Count <> 1 OrElse .SelectedItem Is Nothing OrElse .SelectedItem.GetType IsNot NewItem.GetType Then
                RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
                Return False
            End If
            Dim Index As Integer = .SelectedIndex
            .BeginUpdate()
            .Items(Index) = NewItem
            .EndUpdate()
        End With
        ' Dirty is called here, so the edit handlers that call this method do not call it
        ' themselves.
        Dirty()
        Return True
    End Function

    ''' <summary>
    ''' The fields are checked first, then a new ValueSet is built from the controls and passed to
    ''' ReplaceSelectedWork, which enforces the one-selection and same-type rules.
    ''' </summary>
    Private Sub mv_cmdValueSetBatchEdit_Click(sender As Object, e As EventArgs) Handles mv_cmdValueSetBatchEdit.Click
        If mv_lstValueSetBatchMetaType.SelectedIndex < 0 OrElse mv_lstValueSetBatchVariable.SelectedIndex < 0 Then
            RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Exit Sub
        End If
        Dim NewItem As New ValueSet
        NewItem.MetaType = CType(mv_lstValueSetBatchMetaType.SelectedIndex, MetaType)
        NewItem.Variable = mv_lstValueSetBatchVariable.SelectedItem.ToString
        NewItem.Value = mv_txtValueSetBatchValue.Text
        ReplaceSelectedWork(NewItem)
    End Sub

    Private Sub mv_cmdBatchReplaceEdit_Click(sender As Object, e As EventArgs) Handles mv_cmdBatchReplaceEdit.Click
        If mv_lstBatchReplaceMetaType.SelectedIndex < 0 OrElse mv_lstBatchReplaceVariable.SelectedIndex < 0 Then
            RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Exit Sub
        End If
        Dim Search As String()
        ' Unlike the Add button, an empty text box with an empty list is accepted here and gives
        ' the single search value "".
        If mv_lstBatchReplaceSearchValue.Items.Count = 0 Then
            Search = New String() {mv_txtBatchReplaceSearchValue.Text}
        Else
            Search = mv_lstBatchReplaceSearchValue.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray
        End If
        Dim NewItem As New ValueReplace
        NewItem.MetaType = CType(mv_lstBatchReplaceMetaType.SelectedIndex, MetaType)
        NewItem.Variable = mv_lstBatchReplaceVariable.SelectedItem.ToString
        NewItem.SearchValue = Search
        NewItem.ReplaceValue = mv_txtBatchReplaceNewValue.Text
        ReplaceSelectedWork(NewItem)
    End Sub

    Private Function XMPItemFromControls(ByVal Index As Integer) As TransferXMP
        Dim NewItem As New TransferXMP
        NewItem.XMP = DirectCast(mv_lstBatchXMPActionVariable.Items(Index), ListTranslateItem).Name
        ' Math.Max turns -1 into 0, the first action entry. Both callers already reject -1, so the
        ' clamp only matters for other callers.
        NewItem.Action = CType(Math.Max(0, mv_lstBatchXMPActionType.SelectedIndex), XMPAction)
        Return NewItem
    End Function

    ''' <summary>
    ''' One TransferXMP is added for each selected XMP variable, all with the same action; for
    ''' example, three variables with Delete give three work items.
    ''' </summary>
    Private Sub mv_cmdBatchXMPActionAdd_Click(sender As Object, e As EventArgs) Handles mv_cmdBatchXMPActionAdd.Click
        If mv_lstBatchXMPActionVariable.SelectedIndices.Count = 0 OrElse mv_lstBatchXMPActionType.SelectedIndex < 0 Then
            RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Exit Sub
        End If
        With mv_lstBatchWork
            .BeginUpdate()
            ' The loop reads the XMP list's selection while adding to the work list, so the
            ' collection being walked does not change.
            For Each Index As Integer In mv_lstBatchXMPActionVariable.SelectedIndices
                .Items.Add(XMPItemFromControls(Index))
            Next
            .EndUpdate()
        End With
        Dirty()
    End Sub

    Private Sub mv_cmdBatchXMPActionEdit_Click(sender As Object, e As EventArgs) Handles mv_cmdBatchXMPActionEdit.Click
        If mv_lstBatchXMPActionVariable.SelectedIndex < 0 OrElse mv_lstBatchXMPActionType.SelectedIndex < 0 Then
            RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Exit Sub
        End If
        ' In a multi-select list SelectedIndex is the first selected index, so only that variable
        ' is used for the edit.
        ReplaceSelectedWork(XMPItemFromControls(mv_lstBatchXMPActionVariable.SelectedIndex))
    End Sub

    Private Function MiscItemFromControls() As Misc
        Dim NewItem As New Misc
        ' Enum.Parse is case-sensitive and throws ArgumentException if the item's Name is not a
        ' MiscAction member; a missing selection throws on the DirectCast, which is why both
        ' callers check the index first.
        NewItem.Action = CType([Enum].Parse(GetType(MiscAction), DirectCast(mv_lstBatchMiscAction.SelectedItem, ListTranslateItem).Name), MiscAction)
        NewItem.Value = mv_txtBatchMiscValue.Text
        Return NewItem
    End Function

    Private Sub mv_btnBatchMiscAdd_Click(sender As Object, e As EventArgs) Handles mv_btnBatchMiscAdd.Click
        If mv_lstBatchMiscAction.SelectedIndex < 0 Then
            RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Exit Sub
        End If
        ' This adds without BeginUpdate, unlike the other add handlers, and then marks the list
        ' dirty.
        mv_lstBatchWork.Items.Add(MiscItemFromControls())
        Dirty()
    End Sub

    Private Sub mv_btnBatchMiscEdit_Click(sender As Object, e As EventArgs) Handles mv_btnBatchMiscEdit.Click
        If mv_lstBatchMiscAction.SelectedIndex < 0 Then
            RenraRia.MessageBox.Message.Show(DirectCast(mv_Form, IWin32Window), _Resources(ResourceIndex.MetaDataOneFieldMustSelected), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Exit Sub
        End If
        ReplaceSelectedWork(MiscItemFromControls())
    End Sub

    ''' <summary>
    ''' Die Arbeitsliste auf die gewählten Bilder anwenden
    ''' </summary>
    Private Sub mv_cmdAction_Click(sender As Object, e As EventArgs) Handles mv_cmdAction.Click
        Run()
    End Sub
#End Region

#Region "Settings of the batch INI follow the property file"
    Private Sub _PropertyFile_AutoLoadModified(sender As INI.FileBase, e As INI.INIEventArgs) Handles _PropertyFile.AutoLoadModified
        ' After the constructor copies the starting values, these three handlers keep the batch
        ' INI's load and save settings in step with the property file. The Nothing test skips the
        ' update when there is no batch INI object.
        If mv_INI IsNot Nothing Then mv_INI.AutoLoad = sender.AutoLoad
    End Sub

    Private Sub _PropertyFile_AutoSaveModified(sender As INI.FileBase, e As INI.INIEventArgs) Handles _PropertyFile.AutoSaveModified
        If mv_INI IsNot Nothing Then mv_INI.AutoSave = sender.AutoSave
    End Sub

    Private Sub _PropertyFile_AutoSaveIntervalModified(sender As INI.FileBase, e As INI.INIEventArgs) Handles _PropertyFile.AutoSaveIntervalModified
        If mv_INI IsNot Nothing Then mv_INI.SaveInterval = sender.SaveInterval
    End Sub

    ''' <summary>
    ''' Die Batch-Datei wurde neu eingelesen: die Liste der Profile neu füllen
    ''' </summary>
    Private Sub mv_INI_AutoLoaded(sender As INI.FileBase, e As INI.INIEventArgs) Handles mv_INI.AutoLoaded
        ' The profile combo box is rebuilt from the reloaded file's sections, dropping the first
        ' entry as the constructor does. Here the removal is guarded, so an empty result leaves an
        ' empty list.
        With mv_lstBatchSectionList
            .Items.Clear()
            .Items.AddRange(CType(sender.Sections(VariantType.Array Or VariantType.String), String()))
            If .Items.Count > 0 Then .Items.RemoveAt(0)
        End With
    End Sub
#End Region

#Region "Resources"

#End Region
End Class
End Namespace
