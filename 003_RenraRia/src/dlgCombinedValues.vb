''' <summary>
''' A dialog whose grid of combo-box cells opens a cell's drop-down on a single click and flags
''' values that are not in the column's list. A click puts the clicked cell into edit mode. When the
''' combo editor appears, a 200 ms timer drops its list open. Validation stores an unlisted value as
''' the cell's error text, painting draws that text in red with the error icon, and ending the edit
''' clears it. OK and Cancel set the matching dialog result and close.
''' </summary>
Public Class dlgCombinedValues

#Region "Private Methods"
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub grdValues_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdValues.CellPainting
        ' Header cells (index -1) are skipped, and only data cells that carry error text get
        ' custom drawing; all others paint normally.
        If e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1 Then
            If String.IsNullOrEmpty(CStr(e.ErrorText)) Then
                Return
            End If
            ' The error text holds the rejected value, so it is drawn in red over the cell on a
            ' single vertically centred line, with ampersands shown as written.
            TextRenderer.DrawText(CType(e.Graphics, IDeviceContext), e.ErrorText, Me.grdValues.Font, e.CellBounds, Color.Red, Color.Transparent, TextFormatFlags.VerticalCenter Or TextFormatFlags.HidePrefix Or TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine)
            e.Paint(e.ClipBounds, DataGridViewPaintParts.ErrorIcon)
        End If
    End Sub

    Private Sub grdValues_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles grdValues.CellValidating
        If (e.RowIndex <> -1 AndAlso e.ColumnIndex <> -1) Then
            Dim grid As DataGridView = CType(sender, DataGridView)
            ' The placeholder new row is never validated.
            If grid.Rows(e.RowIndex).IsNewRow Then
                Return
            End If
            ' A choice whose text begins with "Add" is replaced in the cell by the "Asterisk"
            ' value.
            If CStr(e.FormattedValue).StartsWith("Add") = True Then
                e.Cancel = False
                grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "Asterisk"
                grid.Update()
            End If
            ' The cast assumes every grid column is a combo-box column.
            Dim newColumn As DataGridViewComboBoxColumn = CType(grid.Columns(e.ColumnIndex), DataGridViewComboBoxColumn)
            ' The edit is never cancelled. A value missing from the list is kept and recorded as
            ' error text so the painting handler shows it.
            If Not newColumn.Items.Contains(e.FormattedValue) Then
                With newColumn.DataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex)
                    .ErrorText = CStr(e.FormattedValue)
                    e.Cancel = False
                End With
            Else
                Dim cellError As DataGridViewCell = newColumn.DataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex)
                e.Cancel = False
                cellError = Nothing
            End If
            newColumn = Nothing
            grid = Nothing
        End If
    End Sub

    Private WithEvents _ComboBox As ComboBox

    Private WithEvents _DelayTimer As Timer

    Private Sub grdValues_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdValues.EditingControlShowing
        ' The editor is held in a field so the timer tick and the selection handler can reach it.
        _ComboBox = CType(e.Control, ComboBox)
        ' Each editor that is shown starts its own one-shot timer, which the tick stops and
        ' disposes.
        _DelayTimer = New Timer()
        _DelayTimer.Interval = 200
        _DelayTimer.Start()
    End Sub

    Private Sub DelayTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _DelayTimer.Tick
        _DelayTimer.Stop()
        _DelayTimer.Dispose()
        _DelayTimer = Nothing

        ' If editing ended before the tick, CellEndEdit has already cleared the editor, so nothing
        ' drops down.
        If _ComboBox IsNot Nothing Then
            _ComboBox.DroppedDown = True
        End If
    End Sub

    Private Sub grdValues_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdValues.CellEndEdit
        _ComboBox = Nothing
        ' Clearing the error text here removes the red marking once the edit finishes.
        grdValues.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = Nothing
    End Sub

    Private Sub _ComboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles _ComboBox.SelectionChangeCommitted
        ' Was the last value click 'Add....' - if so then reset the index highlight
        If CStr(Me._ComboBox.Items(Me._ComboBox.SelectedIndex)).StartsWith("Add") = True Then
            Me._ComboBox.SelectedIndex = -1
        End If
    End Sub

    Private Sub grdValues_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdValues.CellClick
        ' Check for valid row and col first
        If (e.ColumnIndex <> -1 AndAlso e.RowIndex <> -1) Then
            ' If we are already editing a cell then end the edit
            If Me.grdValues.IsCurrentCellInEditMode Then
                Me.grdValues.EndEdit()
            End If

            ' Making the clicked cell current and calling BeginEdit(True) shows the editor, which
            ' raises EditingControlShowing and starts the timed drop-down.
            grdValues.CurrentCell = grdValues.Rows(e.RowIndex).Cells(e.ColumnIndex)
            grdValues.BeginEdit(True)
        End If
    End Sub
#End Region

End Class
