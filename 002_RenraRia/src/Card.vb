''' <summary>
''' An empty class with no members, fields or behaviour.
''' </summary>
Public Class Card

End Class
