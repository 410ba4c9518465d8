' Holds a comment's text as one opaque string: the constructor stores it, and Content reads or
' replaces it. The three lookup overrides each return a new empty list, so searches never match
' this node and have no children to search.
Imports RenraRia.HTML

Namespace RenraRia.HTML
	<DebuggerDisplay("HTML.CommentTag")>
	Public Class CommentTag
		Inherits BaseTag

		Private _Content As String

		Public Sub New(ByVal Content As String)
			_Content = Content
		End Sub

		Public Overrides Property Content As String
			Get
				Return _Content
			End Get
			Set(value As String)
				_Content = value
			End Set
		End Property

		''' <summary>
		''' CharInLine and Tab go unused; the stored text is returned exactly as given, with no
		''' wrapping or indentation.
		''' </summary>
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
