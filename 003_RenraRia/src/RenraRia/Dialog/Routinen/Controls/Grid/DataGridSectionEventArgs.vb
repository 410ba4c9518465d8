Namespace RenraRia.Dialog.Routinen.Controls.Grid
''' <summary>
''' Describes a change to a section. Handlers of the adding event set Cancel to stop it.
''' </summary>
Public Class DataGridSectionEventArgs
	Inherits EventArgs

	Protected _Section As Section
	Protected _Action As Action
	Protected _Row As DataGridViewRow = Nothing
	Protected _Param() As Object
	''' <summary>
	''' Tells which payload is filled. Row means Row holds a ready row, Parameter means cell values
	''' were passed, and None means neither.
	''' </summary>
	Protected _Type As DataType = DataType.None


	Public Sub New(h As Section, m As Action)
		_Section = h
		_Action = m
	End Sub


	Public Sub New(h As Section, m As DataGridViewRow, q As Action)
		_Section = h
		_Action = q
		_Row = m
		_Type = DataType.Row
	End Sub


	Public Sub New(h As Section, m As Action, ParamArray q() As Object)
		_Section = h
		_Action = m
		_Param = q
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
