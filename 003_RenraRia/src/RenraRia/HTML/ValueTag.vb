' Wraps a plain text value in the tag tree, keeping it in one field that Content and Value share.
' The constructor and the Content setter store text as given, while the Value setter stores
' ClearValue's result. Both getters return the stored string, FormatContent emits it unchanged,
' and the lookup overrides return new empty lists.
Imports RenraRia.HTML

Namespace RenraRia.HTML
	<DebuggerDisplay("HTML.ValueTag: {_Content}")>
	Public Class ValueTag
		Inherits BaseTag

		Private _Content As String

		Public Sub New(ByVal Value As String)

			_Content = Value
		End Sub

		Public Overrides Property Content As String
			Get
				Return _Content
			End Get
			Set(value As String)
				_Content = value
			End Set
		End Property

		Public Overridable Property Value As String
			Get
				Return _Content
			End Get
			Set(value As String)
				' Unlike Content, this setter stores the ClearValue result, so the same input may
				' read back differently depending on which setter stored it.
				_Content = ClearValue(value)
			End Set
		End Property

		Public Overrides Function FormatContent(ByVal CharInLine As Integer, ByVal Tab As String) As String

			Return _Content
		End Function

		Public Overrides Function GetTagsByName(Name As String, Optional SearchInChildren As Boolean = False) As List(Of BaseTag)

			Return New List(Of BaseTag)
		End Function

		Public Overrides Function GetTagsByID(ID As String, Optional SearchInChildren As Boolean = False) As List(Of BaseTag)

			Return New List(Of BaseTag)
		End Function

		Public Overrides Function GetTagsByPropertyName(PropertyName As String, Optional SearchInChildren As Boolean = False) As List(Of BaseTag)

			Return New List(Of BaseTag)
		End Function
	End Class
End Namespace
