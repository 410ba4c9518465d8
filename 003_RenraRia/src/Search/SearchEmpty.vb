' Matches a value that is Nothing or a zero-length string, and gives an empty string both as its
' text and as its Value.
Namespace Search
Public Class SearchEmpty : Implements SearchDefinition
    Public Function Test(ByVal Value As Object) As Boolean Implements SearchDefinition.Test
        If Value Is Nothing Then Return True
        ' A whitespace-only string has nonzero length, so it does not match.
        If TypeOf Value Is String Then
            If CStr(Value).Length = 0 Then Return True
        End If
        Return False
    End Function
    Public Overloads Overrides Function ToString() As String
        Return ""
    End Function
    Public ReadOnly Property Value As String Implements SearchDefinition.Value
        Get
            Return ""
        End Get
    End Property
End Class
End Namespace
