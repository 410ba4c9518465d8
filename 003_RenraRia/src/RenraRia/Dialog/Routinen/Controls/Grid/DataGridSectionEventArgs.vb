' Event data passed to a section's adding and added item handlers, holding the section and action
' plus either a row or a value array, with RowDataType telling which one was given. Grid and
' HeaderRow are read from the section on each access, and a handler can set Cancel to stop the
' add.
Namespace RenraRia.Dialog.Routinen.Controls.Grid
Public Class DataGridSectionEventArgs
	Inherits EventArgs

	Protected _Section As Section
	Protected _Action As Action
	Protected _Row As DataGridViewRow = Nothing
	Protected _Param() As Object
	''' <summary>
	''' Stays None for the section-and-action constructor; the other two constructors set it to Row
	''' or Parameter.
	''' </summary>
	Protected _Type As DataType = DataType.None


	Public Sub New(Section As Section, Action As Action)
		_Section = Section
		_Action = Action
	End Sub


	Public Sub New(Section As Section, Row As DataGridViewRow, Action As Action)
		_Section = Section
		_Action = Action
		_Row = Row
		_Type = DataType.Row
	End Sub


	Public Sub New(Section As Section, Action As Action, ParamArray Values() As Object)
		_Section = Section
		_Action = Action
		_Param = Values
		_Type = DataType.Parameter
	End Sub


	ReadOnly Property Grid As System.Windows.Forms.DataGridView
		Get
			Return _Section.Grid
		End Get
	End Property


	ReadOnly Property Section As Section
		Get
			Return _Section
		End Get
	End Property


	ReadOnly Property Action As Action
		Get
			Return _Action
		End Get
	End Property


	ReadOnly Property HeaderRow As DataGridViewRow
		Get
			Return _Section.HeaderRow
		End Get
	End Property


	ReadOnly Property Row As DataGridViewRow
		Get
			Return _Row
		End Get
	End Property


	Public Property Cancel As Boolean = False


	ReadOnly Property RowDataType As DataType
		Get
			Return _Type
		End Get
	End Property
End Class
End Namespace
