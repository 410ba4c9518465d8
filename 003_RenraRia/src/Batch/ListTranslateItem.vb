' Holds an item name and a separate display text, both set when the object is built and open to
' change afterwards.
Namespace Batch
Public Class ListTranslateItem
    Public Name As String
    Private _Display As String
    Public Property Display() As String
        Get
            Return _Display
        End Get
        Set(ByVal value As String)
            _Display = value
        End Set
    End Property
    Sub New()
        Name = qi.gdo("")
        _Display = qi.gdo("")
    End Sub
    Sub New(ItemName As String, DisplayText As String)
        Name = ItemName
        _Display = DisplayText
    End Sub
    ''' <summary>
    ''' Returns Name rather than Display, so converting an item to a string yields its name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
End Namespace
