' Keeps a section's own list of rows and mirrors adds, inserts and removals into the section's
' grid just below its header row. In virtual mode a collapsed section holds rows only in the list,
' so grid rows are touched only when that mode is off or the section is expanded. Adding and
' inserting raise the section's adding event, which may cancel, before any change and the added
' event after it.
Namespace RenraRia.Dialog.Routinen.Controls.Grid
Public Class RowCollection
	Implements ICollection(Of DataGridViewRow)

	Protected _Section As Section
	Protected _Rows As List(Of DataGridViewRow)


	ReadOnly Property List As List(Of DataGridViewRow)
		Get
			Return _Rows
		End Get
	End Property


	Public Sub New(Section As Section)
		_Rows = New List(Of DataGridViewRow)()
		_Section = Section
	End Sub


#Region "Listenelemente"
	Default Public ReadOnly Property Item(index As Integer) As DataGridViewRow
		Get
			Return _Rows(index)
		End Get
	End Property
#End Region ' Listenelemente


#Region "Listenmethoden"
	Public Sub Add(item As DataGridViewRow) Implements ICollection(Of DataGridViewRow).Add
		' Unlike the value overload, the events fire and the list grows even when the section has
		' no header row; only the grid insert is skipped then.
		Dim e As DataGridSectionEventArgs = New DataGridSectionEventArgs(_Section, item, Action.AddItem)
		_Section.OnAddingItem(e)

		If e.Cancel Then Return

		_Rows.Add(item)
		Dim hidx As SectionRow = _Section.HeaderRow

		If hidx IsNot Nothing Then
			' Count is read after the add, so with the header at grid index 5 and two rows already
			' listed, the new row goes to 5 + 3 = 8, right after the previous last row.
			Dim idx As Integer = hidx.Index + _Rows.Count

			' A collapsed virtual section leaves the row out of the grid and only marks it
			' visible; otherwise the row always enters the grid and is hidden while the section is
			' collapsed.
			If _Section.UseVirtualMode Then
				If _Section.IsExpanded Then _Section.Grid.Rows.Insert(idx, item)
				item.Visible = True
			Else
				_Section.Grid.Rows.Insert(idx, item)
				item.Visible = _Section.IsExpanded
			End If
		End If

		_Section.OnAddedItem(e)
	End Sub


	Public Function Add(ParamArray values() As Object) As DataGridViewRow
		Dim hidx As SectionRow = _Section.HeaderRow

		' Without a header row nothing is added, no event fires and Nothing is returned.
		If hidx IsNot Nothing Then
			Dim e As DataGridSectionEventArgs = New DataGridSectionEventArgs(_Section, Action.AddItem, values)
			_Section.OnAddingItem(e)

			If e.Cancel Then Return Nothing

			' Count is read before the add here, hence the + 1: header at 5 with two rows gives 5
			' + 2 + 1 = 8.
			Dim idx As Integer = _Section.HeaderRow.Index + _Rows.Count + 1

			If (_Section.UseVirtualMode AndAlso Not _Section.IsExpanded) Then
				' The row is built detached from the grid, one cell cloned from each column's
				' template in order, so value i lands under column i.
				Dim r As DataGridViewRow = New DataGridViewRow() : Dim cell As DataGridViewCell

				For i As Integer = 0 To values.GetUpperBound(0)
					cell = _Section.Grid.Columns(i).CellTemplate.Clone()
					cell.Value = values.GetValue(i)

					r.Cells.Add(cell)
				Next

				r.Visible = True
				_Rows.Add(r)

				_Section.OnAddedItem(e)

				Return r
			Else
				With _Section.Grid.Rows
					.Insert(idx, values)
					' The grid builds the row from the values, and the list keeps that same grid
					' row, so Remove later finds it attached to the grid.
					_Rows.Add(.Item(idx))
					.Item(idx).Visible = _Section.IsExpanded
				End With

				_Section.OnAddedItem(e)

				Return _Section.Grid.Rows(idx)
			End If
		End If

		Return Nothing
	End Function


	Public Sub Insert(index As Integer, row As DataGridViewRow)
		Dim e As DataGridSectionEventArgs = New DataGridSectionEventArgs(_Section, row, Action.AddItem)
		_Section.OnAddingItem(e)

		If e.Cancel Then Return

		_Rows.Insert(index, row)
		Dim hidx As SectionRow = _Section.HeaderRow

		If hidx IsNot Nothing Then
			' index counts from the first row below the header: index = 0 inserts directly under it.
			Dim idx As Integer = _Section.HeaderRow.Index + index + 1

			If _Section.UseVirtualMode Then
				If _Section.IsExpanded Then _Section.Grid.Rows.Insert(idx, row)
				row.Visible = True
			Else
				_Section.Grid.Rows.Insert(idx, row)
				row.Visible = _Section.IsExpanded
			End If
		End If

		_Section.OnAddedItem(e)
	End Sub


	Public Sub Insert(index As Integer, ParamArray values() As Object)
		Dim hidx As SectionRow = _Section.HeaderRow

		If hidx IsNot Nothing Then
			Dim e As DataGridSectionEventArgs = New DataGridSectionEventArgs(_Section, Action.AddItem, values)
			_Section.OnAddingItem(e)

			If e.Cancel Then Exit Sub

			Dim idx As Integer = _Section.HeaderRow.Index + index + 1

			If (_Section.UseVirtualMode AndAlso Not _Section.IsExpanded) Then
				Dim r As DataGridViewRow = New DataGridViewRow() : Dim cell As DataGridViewCell

				For i As Integer = 0 To values.GetUpperBound(0)
					cell = _Section.Grid.Columns(i).CellTemplate.Clone()
					cell.Value = values.GetValue(i)

					r.Cells.Add(cell)
				Next

				r.Visible = True
				_Rows.Insert(index, r)
			Else
				Dim gridRows As DataGridViewRowCollection = _Section.Grid.Rows
				gridRows.Insert(idx, values)
				_Rows.Insert(index, gridRows(idx))
				gridRows(idx).Visible = _Section.IsExpanded
				gridRows = Nothing
			End If

			_Section.OnAddedItem(e)
		End If
	End Sub


	Public Function IndexOf(item As DataGridViewRow) As Integer
		Return _Rows.IndexOf(item)
	End Function


	Public Sub Clear() Implements ICollection(Of DataGridViewRow).Clear
		' Rows sit in the grid only when not virtual or when expanded; otherwise only the list is
		' emptied.
		If (Not _Section.UseVirtualMode OrElse _Section.IsExpanded) Then
			With _Section.Grid.Rows
				For i As Integer = _Rows.Count - 1 To 0 Step -1
					' Walking backwards and skipping rows with Index -1 removes only rows still
					' attached to a grid.
					If _Rows.Item(i).Index > -1 Then .Remove(_Rows(i))
				Next
			End With
		End If

		_Rows.Clear()
	End Sub


	Public Function Contains(item As DataGridViewRow) As Boolean Implements ICollection(Of DataGridViewRow).Contains
		Return _Rows.Contains(item)
	End Function


	Public Sub CopyTo(array() As DataGridViewRow, arrayIndex As Integer) Implements ICollection(Of DataGridViewRow).CopyTo
		_Rows.CopyTo(array, arrayIndex)
	End Sub


	ReadOnly Property Count As Integer Implements ICollection(Of DataGridViewRow).Count
		Get
			Return _Rows.Count
		End Get
	End Property


	ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of DataGridViewRow).IsReadOnly
		Get
			Return False
		End Get
	End Property


	Public Function Remove(item As DataGridViewRow) As Boolean Implements ICollection(Of DataGridViewRow).Remove
		' Detached rows and rows of another grid skip the grid removal; the list removal alone
		' decides the result.
		If (Not _Section.UseVirtualMode OrElse _Section.IsExpanded) AndAlso item.DataGridView Is _Section.Grid AndAlso item.Index > -1 Then _Section.Grid.Rows.Remove(item)

		Return _Rows.Remove(item)
	End Function


	Public Function GetEnumerator() As IEnumerator(Of DataGridViewRow) Implements IEnumerable(Of DataGridViewRow).GetEnumerator
		Return _Rows.GetEnumerator()
	End Function


	Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
		Return _Rows.GetEnumerator()
	End Function
#End Region ' Listenmethoden
End Class
End Namespace
