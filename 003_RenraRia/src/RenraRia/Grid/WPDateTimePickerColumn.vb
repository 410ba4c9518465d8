' Defines a DataGridView column whose cells store and display strings but are edited with
' WPDateTimePickerEditingControl. The column constructor builds its cell template with the given
' DateTimeType, and Clone copies that format into each cell the grid creates from the template.
' When editing starts, InitializeEditingControl pushes the format and the cell's value into the
' editing control; on commit ParseFormattedValue returns the control's string unchanged, and
' GetFormattedValue turns stored values back into display text.
Imports RenraRia.Dialog.Routinen.TimeBasics

Namespace RenraRia.Grid
	Public Class WPDateTimePickerColumn
		Inherits System.Windows.Forms.DataGridViewColumn

		Protected _Format As DateTimeType = DateTimeType.Standard

		Public Property Format As DateTimeType
			Get
				Return _Format
			End Get
			Set(value As DateTimeType)
				_Format = value
			End Set
		End Property

		'Constructor for the Column class.
		Public Sub New(ByVal Format As DateTimeType)
			' Format reaches the cells only through this template; cells cloned from it take the
			' template's value.
			MyBase.New(New WPDateTimePickerCell(Format))
		End Sub

		Public Overrides Property CellTemplate() As System.Windows.Forms.DataGridViewCell
			Get
				Return MyBase.CellTemplate
			End Get
			Set
				' A template whose type fails this assignability test is rejected with
				' InvalidCastException; Nothing is accepted.
				If Value IsNot Nothing AndAlso Not Value.GetType().IsAssignableFrom(GetType(WPDateTimePickerCell)) Then
					Throw New InvalidCastException("")
				End If
				MyBase.CellTemplate = Value
			End Set
		End Property
	End Class

	Public Class WPDateTimePickerCell
		Inherits System.Windows.Forms.DataGridViewTextBoxCell

		Private _Format As DateTimeType = DateTimeType.Standard

		Public Property Format As DateTimeType
			Get
				Return _Format
			End Get
			Set(value As DateTimeType)
				_Format = value
			End Set
		End Property

		Public Sub New()
		End Sub

		Public Sub New(ByVal Format As DateTimeType)
			_Format = Format
		End Sub

		Public Overrides Function Clone() As Object
			' MyBase.Clone creates an instance of the runtime type through the parameterless
			' constructor, so the cast holds; the private field is copied by hand because the base
			' clone does not know it.
			Dim c As WPDateTimePickerCell = DirectCast(MyBase.Clone(), WPDateTimePickerCell)
			c._Format = _Format
			Return c
		End Function

		Public Overrides Sub InitializeEditingControl(
				ByVal rowIndex As Integer, ByVal initialFormattedValue As Object,
				ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)
			MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
			' The grid creates one control of EditType and reuses it across cells, so format and
			' value must be reset here on every edit.
			Dim ctl As WPDateTimePickerEditingControl = CType(DataGridView.EditingControl, WPDateTimePickerEditingControl)
			ctl.BorderStyle = Windows.Forms.BorderStyle.None

			ctl.Format = _Format

			Select Case True
				' A null value clears the control through the indexer instead of leaving the
				' previous cell's value in it.
				Case Me.Value Is Nothing
					ctl(_Format) = ""
				Case TypeOf Me.Value Is String
					ctl(_Format) = CStr(Me.Value)
				Case TypeOf Me.Value Is DateTime
					ctl.Value = DirectCast(Me.Value, DateTime)
				Case TypeOf Me.Value Is Types.UTCDateTime
					With DirectCast(Me.Value, Types.UTCDateTime)
						ctl.Value = .DateTime
						ctl.TimeZone = .UTC
					End With
			End Select

		End Sub

		Public Overrides ReadOnly Property FormattedValueType As System.Type
			Get
				Return GetType(String)
			End Get
		End Property

		Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As System.Windows.Forms.DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
			' FormattedValueType and ValueType are both String, so the edited text is stored as is
			' without conversion.
			Return formattedValue
		End Function

		Public Overrides ReadOnly Property EditType As System.Type
			Get
				Return GetType(WPDateTimePickerEditingControl)
			End Get
		End Property

		Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
			Select Case True
				Case TypeOf value Is String
					' Stored strings are reformatted for display by the picker's shared routine
					' using this cell's format.
					Return WPDateTimePicker.DisplayFormattedValue(CStr(value), _Format)
				Case TypeOf value Is DateTime
					Return CDate(value).ToString("")
				Case TypeOf value Is Types.UTCDateTime
					Return DirectCast(value, Types.UTCDateTime).ToString()
				Case value Is Nothing
					Return ""
				Case Else
					Return "" & value.ToString & "("
			End Select
		End Function

		Public Overrides ReadOnly Property ValueType As System.Type
			Get
				Return GetType(String)
			End Get
		End Property

		Public Overrides ReadOnly Property DefaultNewRowValue As Object
			Get
				Return Nothing
			End Get
		End Property
	End Class
End Namespace
