' List entry carrying the ExtendedListItem properties Value, Bold and Image, whose ToString
' returns Value so list controls display that text.
Namespace RenraRia.Dialog.Routinen.ListBasics
Public Class WPListItem
    Implements ExtendedListItem
    Public Overridable Property Bold As Boolean = False Implements ExtendedListItem.Bold
    Public Overridable Property Value As String = "" Implements ExtendedListItem.Value
    Overrides Function ToString() As String
        Return Me.Value
    End Function
    Public Overridable Property Image As System.Drawing.Image = Nothing Implements ExtendedListItem.Image
End Class
End Namespace
