' A list entry that carries a bold flag, a display text and an optional image through
' ExtendedListItem. It starts with empty text and no image.
Imports System.Drawing

Namespace RenraRia.Dialog.Routinen.ListBasics
	Public Class WPListItem
		Implements ExtendedListItem

		Public Sub New()
			Bold = False
			Value = ""
			Image = Nothing
		End Sub

		Public Overridable Property Bold As Boolean Implements ExtendedListItem.Bold
		Public Overridable Property Value As String Implements ExtendedListItem.Value
			Get
				Return _Value
			End Get
			Set(ByVal value As String)
				_Value = value
			End Set
		End Property
		''' <summary>
		''' Lists that display items through ToString show Value.
		''' </summary>
		Public Overrides Function ToString() As String
			Return _Value
		End Function
		Private _Value As String
		Public Overridable Property Image As Image Implements ExtendedListItem.Image
			Get
				Return _Image
			End Get
			Set(ByVal value As Image)
				_Image = value
			End Set
		End Property
		Private _Image As Image
	End Class
End Namespace
