' Drives the mouse, focus and painting behavior of the two grids grdLeft and grdRight. A row whose
' first cell's Tag holds a HeaderItems is a section header, and the rows after it up to the next
' header belong to that section; value rows carry a ValueItems there instead. On an editable grid,
' clicks edit value cells in place or open a dialog for a header; on a read-only grid, clicks open
' or close a section. The handlers keep shared per-grid state (_MouseLeftRow/_MouseRightRow for
' the row under the pointer, _CurrentLeftRow/_CurrentRightRow for the current row,
' _FocusLeftGrid/_FocusRightGrid for focus) and invalidate the affected rows. The CellPainting
' handlers then redraw those rows through PaintGridCell from that state.
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports RenraRia.Widgets

Partial Public Class PictureInfo
	Inherits System.Windows.Forms.UserControl

	''' <summary>
	''' Header rows must not be edited in place, so the edit is cancelled and the row is repainted
	''' in its header colors; index -1 means a column or row header cell and is skipped.
	''' </summary>
	Private Sub GridCellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
		If e.RowIndex <> -1 Then
			If e.ColumnIndex <> -1 Then
				Dim grid As System.Windows.Forms.DataGridView
				Dim row As System.Windows.Forms.DataGridViewRow
				Dim header As HeaderItems

				grid = DirectCast(sender, System.Windows.Forms.DataGridView)
				row = grid.Rows.Item(e.RowIndex)
				header = TryCast(row.Cells(0).Tag, HeaderItems)
				If header IsNot Nothing Then
					e.Cancel = True
					grid.InvalidateRow(e.RowIndex)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Writes an edited value back into the row's ValueItems: column 0 goes to Name and column 1 to
	''' Variable. Edits in other columns, or on rows without a ValueItems tag, are not stored
	''' anywhere.
	''' </summary>
	Private Sub GridCellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdLeft.CellEndEdit, grdRight.CellEndEdit
		Dim grid As System.Windows.Forms.DataGridView
		Dim row As System.Windows.Forms.DataGridViewRow
		Dim item As ValueItems

		grid = DirectCast(sender, System.Windows.Forms.DataGridView)
		row = grid.Rows.Item(e.RowIndex)
		item = TryCast(row.Cells(0).Tag, ValueItems)
		If item IsNot Nothing Then
			With DirectCast(row.Cells(0).Tag, ValueItems)
				Select Case e.ColumnIndex
					Case 0
						.Name = CStr(row.Cells(e.ColumnIndex).Value)
					Case 1
						.Variable = CStr(row.Cells(e.ColumnIndex).Value)
				End Select
			End With
		End If
	End Sub

	Private Sub GridCellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdLeft.CellClick, grdRight.CellClick
		' Always True, so "Open Xor toggle" below simply inverts Open.
		Dim toggle As Boolean = True
		Dim editGrid As System.Windows.Forms.DataGridView
		Dim row As System.Windows.Forms.DataGridViewRow
		Dim header As HeaderItems
		Dim cursorPoint As System.Drawing.Point
		Dim rowRect As System.Drawing.Rectangle
		Dim visible As Boolean
		Dim valueItem As ValueItems
		Dim rowIndex As Integer

		If e.RowIndex = -1 Then
			Return
		End If
		If e.ColumnIndex = -1 Then
			Return
		End If
		' A Ctrl-click is left entirely to the grid's own multi-selection and never edits or
		' toggles.
		If My.Computer.Keyboard.CtrlKeyDown Then
			Return
		End If

		With DirectCast(sender, System.Windows.Forms.DataGridView)
			.InvalidateRow(e.RowIndex)
			' On an editable grid, a value row goes straight into edit mode (selecting all cell
			' text). A header row instead opens DlgGridSectionHeaderEdit with its text and colors.
			If Not .ReadOnly Then
				If TryCast(.Rows.Item(e.RowIndex).Cells(0).Tag, HeaderItems) Is Nothing Then
					.BeginEdit(True)
					Return
				End If
				editGrid = DirectCast(sender, System.Windows.Forms.DataGridView)
				row = editGrid.Rows.Item(e.RowIndex)
				header = DirectCast(row.Cells(0).Tag, HeaderItems)
				Using dialog As New DlgGridSectionHeaderEdit(editGrid, editGrid.Rows.Item(e.RowIndex), CStr(row.Cells(0).Value), header.ForeColor, header.BackColor)
					Try
						' The result handler is attached only while the modal dialog is shown and
						' is detached in Finally even if ShowDialog throws. The row is repainted
						' afterwards to show any new colors.
						AddHandler dialog.Result, AddressOf SectionHeaderEdit_Result
						dialog.ShowDialog(Me)
					Finally
						RemoveHandler dialog.Result, AddressOf SectionHeaderEdit_Result
					End Try
				End Using
				editGrid.InvalidateRow(e.RowIndex)
				Return
			End If

			' Read-only grid: a click on a header opens or closes its section, but only when the
			' pointer lies in the toggle area.
			If TypeOf .Rows.Item(e.RowIndex).Cells(0).Tag Is HeaderItems Then
				cursorPoint = .PointToClient(System.Windows.Forms.Control.MousePosition)
				rowRect = .GetRowDisplayRectangle(e.RowIndex, True)
				' Without full-row toggling, the hit area shrinks to a square at the row's left
				' edge. For example, a 20-pixel-high row reacts only within its first 20 pixels.
				If Not _ToggleFullRowClick Then
					rowRect.Width = rowRect.Height
				End If
				If rowRect.Contains(cursorPoint) Then
					With DirectCast(.Rows.Item(e.RowIndex).Cells(0).Tag, HeaderItems)
						.Open = .Open Xor toggle
						visible = .Open
					End With
					' Walks the section's rows until the next header. When opening with the grid's
					' filter active, Filter() is called for each row of the section instead of
					' setting visibility here. When closing, or with no active filter, each value
					' row's visibility is set directly.
					For rowIndex = e.RowIndex + 1 To .Rows.Count - 1
						If TryCast(.Rows.Item(rowIndex).Cells(0).Tag, HeaderItems) IsNot Nothing Then
							Exit For
						End If
						If visible AndAlso sender Is grdLeft AndAlso _LeftFilter.Active Then
							_LeftFilter.Filter()
						ElseIf visible AndAlso sender Is grdRight AndAlso _RightFilter.Active Then
							_RightFilter.Filter()
						Else
							valueItem = TryCast(.Rows.Item(rowIndex).Cells(0).Tag, ValueItems)
							If valueItem IsNot Nothing Then
								' A row is shown only if the section is open and its item is
								' visible itself: open with valueItem.Visible False keeps it
								' hidden, and closing hides every value row. Rows without a
								' ValueItems tag are left as they are.
								.Rows.Item(rowIndex).Visible = visible And valueItem.Visible
							End If
						End If
					Next rowIndex
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Removes the hot-track highlight when the pointer leaves the grid and restores the cursor
	''' that mouse-move may have set to Hand. The bounds check guards against rows removed since the
	''' index was stored.
	''' </summary>
	Private Sub LeftGridMouseLeave(sender As Object, e As System.EventArgs) Handles grdLeft.MouseLeave
		Dim grid As System.Windows.Forms.DataGridView

		grid = DirectCast(sender, System.Windows.Forms.DataGridView)
		If _MouseLeftRow > -1 AndAlso _MouseLeftRow < grid.RowCount Then
			grid.InvalidateRow(_MouseLeftRow)
		End If
		_MouseLeftRow = -1
		If grid.Cursor <> System.Windows.Forms.Cursors.Default Then
			grid.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub

	Private Sub RightGridMouseLeave(sender As Object, e As System.EventArgs) Handles grdRight.MouseLeave
		Dim grid As System.Windows.Forms.DataGridView

		grid = DirectCast(sender, System.Windows.Forms.DataGridView)
		If _MouseRightRow > -1 AndAlso _MouseRightRow < grid.RowCount Then
			grid.InvalidateRow(_MouseRightRow)
		End If
		_MouseRightRow = -1
		If grid.Cursor <> System.Windows.Forms.Cursors.Default Then
			grid.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub

	''' <summary>
	''' Maps a client point to a row index, or -1. It scans from the first displayed scrolling row
	''' and returns the first row whose display rectangle, including any partly shown row, contains
	''' the point. It stops after more visible rows than DisplayedRowCount(True) have been checked.
	''' Example: with 10 rows displayed from row 5, the scan returns -1 once the 11th visible row is
	''' tested without a hit.
	''' </summary>
	Protected Function GetRowAtPoint(grid As System.Windows.Forms.DataGridView, location As System.Drawing.Point) As Integer
		Dim displayedCount As Integer
		Dim countedRows As Integer
		Dim rowIndex As Integer

		displayedCount = grid.DisplayedRowCount(True)
		countedRows = 0
		For rowIndex = grid.FirstDisplayedScrollingRowIndex To grid.RowCount - 1
			' FirstDisplayedScrollingRowIndex is -1 when no row is displayed; that index is
			' skipped and the scan continues from row 0.
			If rowIndex <> -1 Then
				If grid.GetRowDisplayRectangle(rowIndex, True).Contains(location) Then
					Return rowIndex
				End If
				If grid.Rows.Item(rowIndex).Visible Then
					countedRows = countedRows + 1
				End If
				If countedRows > displayedCount Then
					Return -1
				End If
			End If
		Next rowIndex
		Return -1
	End Function

	''' <summary>
	''' With hot tracking on, the row under the pointer is repainted on button press so its
	''' highlight is redrawn over the grid's own handling.
	''' </summary>
	Private Sub GridMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles grdLeft.MouseDown, grdRight.MouseDown
		If _HotTracking Then
			Dim grid As System.Windows.Forms.DataGridView
			Dim rowIndex As Integer

			grid = DirectCast(sender, System.Windows.Forms.DataGridView)
			rowIndex = Me.GetRowAtPoint(DirectCast(sender, System.Windows.Forms.DataGridView), e.Location)
			If rowIndex > -1 AndAlso rowIndex < grid.RowCount Then
				grid.InvalidateRow(rowIndex)
			End If
		End If
	End Sub

	''' <summary>
	''' Same repaint as GridMouseDown, on button release.
	''' </summary>
	Private Sub GridMouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles grdLeft.MouseUp, grdRight.MouseUp
		If _HotTracking Then
			Dim grid As System.Windows.Forms.DataGridView
			Dim rowIndex As Integer

			grid = DirectCast(sender, System.Windows.Forms.DataGridView)
			rowIndex = Me.GetRowAtPoint(DirectCast(sender, System.Windows.Forms.DataGridView), e.Location)
			If rowIndex > -1 AndAlso rowIndex < grid.RowCount Then
				grid.InvalidateRow(rowIndex)
			End If
		End If
	End Sub

	''' <summary>
	''' Double-clicking a header runs the single-click logic again (edit dialog or section toggle).
	''' Double-clicks on value rows are left to the grid.
	''' </summary>
	Private Sub GridCellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdLeft.CellDoubleClick, grdRight.CellDoubleClick
		Dim grid As System.Windows.Forms.DataGridView
		Dim header As HeaderItems

		If e.RowIndex <> -1 Then
			grid = DirectCast(sender, System.Windows.Forms.DataGridView)
			header = TryCast(grid.Rows.Item(e.RowIndex).Cells(0).Tag, HeaderItems)
			If header IsNot Nothing Then
				Me.GridCellClick(sender, e)
			End If
		End If
	End Sub

	''' <summary>
	''' Runs only when the hot row changes. It repaints the nearest visible row above the old hot
	''' row, the old hot row and the new one, then calls Update so the highlight moves at once. With
	''' _MouseLeftRow = -1 the loop starts at -2 and does nothing. With an old hot row 7 and row 6
	''' hidden, rows 5 and 7 and the new row are repainted.
	''' </summary>
	Private Sub LeftGridMouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles grdLeft.MouseMove
		Dim rowIndex As Integer
		Dim previousRow As Integer
		Dim rowRect As System.Drawing.Rectangle

		rowIndex = Me.GetRowAtPoint(DirectCast(sender, System.Windows.Forms.DataGridView), e.Location)
		With DirectCast(sender, System.Windows.Forms.DataGridView)
			If _HotTracking AndAlso rowIndex <> _MouseLeftRow Then
				For previousRow = Math.Min(_MouseLeftRow, .RowCount) - 1 To 0 Step -1
					If .Rows.Item(previousRow).Visible Then
						.InvalidateRow(previousRow)
						Exit For
					End If
				Next previousRow
				If _MouseLeftRow > -1 AndAlso _MouseLeftRow < .RowCount Then
					.InvalidateRow(_MouseLeftRow)
				End If
				_MouseLeftRow = rowIndex
				If _MouseLeftRow > -1 AndAlso _MouseLeftRow < .RowCount Then
					.InvalidateRow(_MouseLeftRow)
				End If
				Me.Update()
			End If
			' On a read-only grid, the Hand cursor marks a header's toggle area, the same
			' rectangle GridCellClick tests. Everywhere else the cursor returns to Default.
			If .ReadOnly AndAlso rowIndex > -1 Then
				If TryCast(.Rows.Item(rowIndex).Cells(0).Tag, HeaderItems) IsNot Nothing Then
					rowRect = .GetRowDisplayRectangle(rowIndex, True)
					If Not _ToggleFullRowClick Then
						rowRect.Width = rowRect.Height
					End If
					If rowRect.Contains(e.Location) Then
						If .Cursor IsNot System.Windows.Forms.Cursors.Hand Then
							.Cursor = System.Windows.Forms.Cursors.Hand
						End If
						Return
					End If
				End If
			End If
			If .Cursor IsNot System.Windows.Forms.Cursors.Default Then
				.Cursor = System.Windows.Forms.Cursors.Default
			End If
		End With
	End Sub

	''' <summary>
	''' Mirror of LeftGridMouseMove for the right grid using _MouseRightRow; here the toggle-width
	''' check reads ToggleFullRowClick.
	''' </summary>
	Private Sub RightGridMouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles grdRight.MouseMove
		Dim rowIndex As Integer
		Dim previousRow As Integer
		Dim rowRect As System.Drawing.Rectangle

		rowIndex = Me.GetRowAtPoint(DirectCast(sender, System.Windows.Forms.DataGridView), e.Location)
		With DirectCast(sender, System.Windows.Forms.DataGridView)
			If _HotTracking AndAlso rowIndex <> _MouseRightRow Then
				For previousRow = Math.Min(_MouseRightRow, .RowCount) - 1 To 0 Step -1
					If .Rows.Item(previousRow).Visible Then
						.InvalidateRow(previousRow)
						Exit For
					End If
				Next previousRow
				If _MouseRightRow > -1 AndAlso _MouseRightRow < .RowCount Then
					.InvalidateRow(_MouseRightRow)
				End If
				_MouseRightRow = rowIndex
				If _MouseRightRow > -1 AndAlso _MouseRightRow < .RowCount Then
					.InvalidateRow(_MouseRightRow)
				End If
				Me.Update()
			End If
			If .ReadOnly AndAlso rowIndex > -1 Then
				If TryCast(.Rows.Item(rowIndex).Cells(0).Tag, HeaderItems) IsNot Nothing Then
					rowRect = .GetRowDisplayRectangle(rowIndex, True)
					If Not ToggleFullRowClick Then
						rowRect.Width = rowRect.Height
					End If
					If rowRect.Contains(e.Location) Then
						If .Cursor IsNot System.Windows.Forms.Cursors.Hand Then
							.Cursor = System.Windows.Forms.Cursors.Hand
						End If
						Return
					End If
				End If
			End If
			If .Cursor IsNot System.Windows.Forms.Cursors.Default Then
				.Cursor = System.Windows.Forms.Cursors.Default
			End If
		End With
	End Sub

	''' <summary>
	''' Records the new current row for PaintGridCell and repaints it so its highlight appears.
	''' </summary>
	Private Sub LeftGridRowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdLeft.RowEnter
		_CurrentLeftRow = e.RowIndex
		If e.RowIndex > -1 Then
			DirectCast(sender, System.Windows.Forms.DataGridView).InvalidateRow(e.RowIndex)
		End If
	End Sub

	''' <summary>
	''' Repaints the row being left so its current-row highlight is removed.
	''' </summary>
	Private Sub GridRowLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdLeft.RowLeave, grdRight.RowLeave
		If e.RowIndex > -1 Then
			DirectCast(sender, System.Windows.Forms.DataGridView).InvalidateRow(e.RowIndex)
		End If
	End Sub

	Private Sub RightGridRowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdRight.RowEnter
		_CurrentRightRow = e.RowIndex
		If e.RowIndex > -1 Then
			DirectCast(sender, System.Windows.Forms.DataGridView).InvalidateRow(e.RowIndex)
		End If
	End Sub

	''' <summary>
	''' Supplies the left grid's own current row, hot row and focus flag, so both grids share one
	''' painting routine.
	''' </summary>
	Private Sub LeftGridCellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdLeft.CellPainting
		PaintGridCell(DirectCast(sender, System.Windows.Forms.DataGridView), e, _CurrentLeftRow, _MouseLeftRow, _FocusLeftGrid)
	End Sub

	Private Sub RightGridCellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdRight.CellPainting
		PaintGridCell(DirectCast(sender, System.Windows.Forms.DataGridView), e, _CurrentRightRow, _MouseRightRow, _FocusRightGrid)
	End Sub

	' Kopfzeilen (HeaderItems) werden über die ganze Zeile in ihren Farben gezeichnet, die Zeile unter
	' der Maus und die aktuelle Zeile des fokussierten Grids hervorgehoben; alles andere zeichnet das Grid.
	Private Sub PaintGridCell(grid As System.Windows.Forms.DataGridView, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs, currentRow As Integer, mouseRow As Integer, focus As Boolean)
		If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
		Dim header As HeaderItems = TryCast(grid.Rows(e.RowIndex).Cells(0).Tag, HeaderItems)
		If header IsNot Nothing Then
			' Each header cell fills only its own bounds. The title is drawn across the whole row
			' rectangle, but only while column 0 paints, so a long title can extend over later
			' columns.
			Dim rowRect As Rectangle = grid.GetRowDisplayRectangle(e.RowIndex, False)
			Using back As New SolidBrush(header.BackColor)
				e.Graphics.FillRectangle(back, e.CellBounds)
			End Using
			If e.ColumnIndex = 0 Then
				TextRenderer.DrawText(e.Graphics, CStr(grid.Rows(e.RowIndex).Cells(0).FormattedValue), grid.Font, rowRect, header.ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
			End If
			e.Handled = True
		ElseIf (_HotTracking AndAlso e.RowIndex = mouseRow) OrElse (focus AndAlso e.RowIndex = currentRow) Then
			e.PaintBackground(e.CellBounds, False)
			' A translucent overlay (alpha 64 of 255) over the normal background. The hot-track
			' color wins over gold when the hot row is also the current row.
			Using highlight As New SolidBrush(Color.FromArgb(64, If(e.RowIndex = mouseRow, SystemColors.HotTrack, Color.Gold)))
				e.Graphics.FillRectangle(highlight, e.CellBounds)
			End Using
			e.PaintContent(e.CellBounds)
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Sets the grid's focus flag, stores the current row index in the grid's Tag, and repaints
	''' that row so its focus highlight appears. An empty grid or one without a current cell only
	''' gets the flag.
	''' </summary>
	Private Sub GridEnter(sender As Object, e As System.EventArgs) Handles grdLeft.Enter, grdRight.Enter
		If sender Is grdLeft Then
			_FocusLeftGrid = True
		Else
			_FocusRightGrid = True
		End If
		With DirectCast(sender, System.Windows.Forms.DataGridView)
			If .RowCount = 0 Then
				Return
			End If
			If .CurrentCell Is Nothing Then
				Return
			End If
			.Tag = .CurrentCell.RowIndex
			.InvalidateRow(CInt(.Tag))
		End With
	End Sub

	' Leaving a grid ends the highlight of its current row that GridEnter started.
	Private Sub GridLeave(sender As Object, e As System.EventArgs) Handles grdLeft.Leave, grdRight.Leave
		If sender Is grdLeft Then
			_FocusLeftGrid = False
		Else
			_FocusRightGrid = False
		End If
		With DirectCast(sender, System.Windows.Forms.DataGridView)
			If .RowCount > 0 AndAlso .CurrentCell IsNot Nothing Then .InvalidateRow(.CurrentCell.RowIndex)
		End With
	End Sub

	''' <summary>
	''' Records form activation in _FocusForm and repaints the current row of whichever grid has
	''' focus, storing that row in the grid's Tag. FormDeactivate does the same on deactivation.
	''' </summary>
	Private Sub FormActivated(sender As Object, e As System.EventArgs) Handles _Form.Activated, _Form.Enter
		_FocusForm = True
		With grdLeft
			If .Focused AndAlso .RowCount > 0 AndAlso .CurrentCell IsNot Nothing Then
				.Tag = _CurrentLeftRow
				.InvalidateRow(_CurrentLeftRow)
			End If
		End With
		With grdRight
			If .Focused AndAlso .RowCount > 0 AndAlso .CurrentCell IsNot Nothing Then
				.Tag = _CurrentRightRow
				.InvalidateRow(_CurrentRightRow)
			End If
		End With
	End Sub

	Private Sub FormDeactivate(sender As Object, e As System.EventArgs) Handles _Form.Deactivate, _Form.Leave
		_FocusForm = False
		With grdLeft
			If .Focused AndAlso .RowCount > 0 AndAlso .CurrentCell IsNot Nothing Then
				.Tag = _CurrentLeftRow
				.InvalidateRow(_CurrentLeftRow)
			End If
		End With
		With grdRight
			If .Focused AndAlso .RowCount > 0 AndAlso .CurrentCell IsNot Nothing Then
				.Tag = _CurrentRightRow
				.InvalidateRow(_CurrentRightRow)
			End If
		End With
	End Sub

	''' <summary>
	''' Caches the containing form (Nothing when there is none) in _Form. The form's Activated,
	''' Enter, Deactivate and Leave events are handled through this field.
	''' </summary>
	Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
		_Form = Me.FindForm()
		MyBase.OnParentChanged(e)
	End Sub

	''' <summary>
	''' Selects a row, both of its first two cells, scrolls it into view and makes cell 0 current.
	''' It returns False for an empty grid or a hidden row. Unless addToSelection is set, the
	''' existing selection is cleared first, even when the row then turns out to be hidden. Layout
	''' is resumed in Finally on every exit, including an out-of-range index.
	''' </summary>
	Private Function SelectGridRow(grid As System.Windows.Forms.DataGridView, rowIndex As Integer, Optional addToSelection As Boolean = False) As Boolean
		With grid
			If .RowCount = 0 Then
				Return False
			End If
			Try
				.SuspendLayout()
				If Not addToSelection Then
					.ClearSelection()
				End If
				With .Rows.Item(rowIndex)
					If .Visible Then
						.Selected = True
						.Cells(1).Selected = True
						.Cells(0).Selected = True
					Else
						Return False
					End If
				End With
				' Example: with row 10 first displayed and 15 rows shown, row 30 scrolls so row 15
				' is first. Row 25 causes no scroll, because the test is strictly greater.
				Select Case True
					Case rowIndex < .FirstDisplayedScrollingRowIndex
						.FirstDisplayedScrollingRowIndex = rowIndex
					Case rowIndex > .FirstDisplayedScrollingRowIndex + .DisplayedRowCount(False)
						Try
							' An InvalidOperationException from setting the scroll position is
							' ignored so the row still becomes current.
							.FirstDisplayedScrollingRowIndex = rowIndex - .DisplayedRowCount(False)
						Catch ex As InvalidOperationException
						End Try
				End Select
				.CurrentCell = .Rows.Item(rowIndex).Cells(0)
				Return True
			Finally
				.ResumeLayout()
			End Try
		End With
	End Function

End Class
