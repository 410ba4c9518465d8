' Hosts a WPDateTimePicker inside a DataGridView cell by implementing the grid's editing-control
' contract. The grid assigns the row index and owning grid, applies the cell style, and reads and
' writes the value through EditingControlFormattedValue, which goes through the picker's indexer
' keyed by the current Format. The change flag is the picker's own Dirty, and InternDirty forwards
' each change to the grid so it marks the current cell dirty.
Imports RenraRia.Dialog.Routinen.TimeBasics

Namespace RenraRia.Grid
	Friend Class WPDateTimePickerEditingControl
		Inherits WPDateTimePicker
		Implements System.Windows.Forms.IDataGridViewEditingControl

		Public Sub New()
			Try
				' The Try keeps a failure here from stopping construction; the cell sets the
				' border again each time it initializes the control.
				Me.BorderStyle = Windows.Forms.BorderStyle.None
			Catch
			End Try
		End Sub

		Public Sub New(ByVal Format As DateTimeType)
			Try
				Me.BorderStyle = Windows.Forms.BorderStyle.None
			Catch
			End Try
			_Format = Format
		End Sub

		''' <summary>
		''' Chooses the key for the indexer; the cell overwrites it in InitializeEditingControl
		''' before each edit.
		''' </summary>
		Private _Format As DateTimeType = DateTimeType.Standard

		Public Property Format As DateTimeType
			Get
				Return _Format
			End Get
			Set(value As DateTimeType)
				_Format = value
			End Set
		End Property

	#Region "IDataGridViewEditingControl"


		Public Property EditingControlFormattedValue As Object Implements Windows.Forms.IDataGridViewEditingControl.EditingControlFormattedValue
			Get
				Return Me(_Format)
			End Get
			Set(value As Object)
				' Strings go through the format-keyed indexer, DateTime sets Value directly, and
				' UTCDateTime also carries its zone into TimeZone; any other type, including
				' Nothing, leaves the control unchanged.
				Select Case True
					Case TypeOf value Is String
						Me(_Format) = CStr(value)
					Case TypeOf value Is DateTime
						Me.Value = CDate(value)
					Case TypeOf value Is Types.UTCDateTime
						With DirectCast(value, Types.UTCDateTime)
							Me.Value = .DateTime
							Me.TimeZone = .UTC
						End With
				End Select
			End Set
		End Property

		Public Function GetEditingControlFormattedValue(context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object Implements Windows.Forms.IDataGridViewEditingControl.GetEditingControlFormattedValue
			Return Me(_Format)
		End Function

		Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl
			Font = dataGridViewCellStyle.Font
			ForeColor = dataGridViewCellStyle.ForeColor
			BackColor = dataGridViewCellStyle.BackColor
		End Sub

		Dim rowIndexNum As Integer
		Public Property EditingControlRowIndex As Integer Implements Windows.Forms.IDataGridViewEditingControl.EditingControlRowIndex
			Get
				Return rowIndexNum
			End Get
			Set(value As Integer)
				rowIndexNum = value
			End Set
		End Property

		Public Function EditingControlWantsInputKey(keyData As System.Windows.Forms.Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey
			' Masking with KeyCode drops modifier bits, so Shift+Left still matches Left and stays
			' in the picker.
			Select Case keyData And Keys.KeyCode
				Case Keys.Left, Keys.Up, Keys.Right, Keys.Down, Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp, Keys.Tab
					Return True
				Case Else
					' For all other keys the picker takes the key only when the grid does not want
					' it.
					Return Not dataGridViewWantsInputKey
			End Select
		End Function

		Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit
		End Sub

		Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements Windows.Forms.IDataGridViewEditingControl.RepositionEditingControlOnValueChange
			Get
				Return False
			End Get
		End Property

		Dim dataGridViewControl As DataGridView
		Public Property EditingControlDataGridView As Windows.Forms.DataGridView Implements Windows.Forms.IDataGridViewEditingControl.EditingControlDataGridView
			Get
				Return dataGridViewControl
			End Get
			Set(value As DataGridView)
				dataGridViewControl = value
			End Set
		End Property

		Public Property EditingControlValueChanged As Boolean Implements Windows.Forms.IDataGridViewEditingControl.EditingControlValueChanged
			Get
				' Backed by the picker's Dirty flag, so the grid and the picker share one change
				' state.
				Return Me.Dirty
			End Get
			Set(value As Boolean)
				Me.Dirty = value
			End Set
		End Property

		Public ReadOnly Property EditingPanelCursor As Windows.Forms.Cursor Implements Windows.Forms.IDataGridViewEditingControl.EditingPanelCursor
			Get
				Return MyBase.Cursor
			End Get
		End Property
	#End Region

		Protected Overrides Sub InternDirty()
			Try
				' Marks the current cell as having unsaved edits; the empty Catch absorbs the
				' NullReferenceException raised while no grid is attached.
				EditingControlDataGridView.NotifyCurrentCellDirty(True)
			Catch : End Try
			MyBase.InternDirty()
		End Sub
	End Class
End Namespace
