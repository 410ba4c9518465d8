' Optional list-item features: separate colours for normal and selected drawing, and a value shown
' bold or with an image.
Imports System.Drawing

Namespace RenraRia.Dialog.Routinen.ListBasics
  Public Interface ColorListItem
    Property ForeColor As Color
    Property BackColor As Color
    Property SelectedForeColor As Color
    Property SelectedBackColor As Color
  End Interface

  Public Interface ExtendedListItem
    Property Value As String
    Property Bold As Boolean
    Property Image As Image
  End Interface
End Namespace
