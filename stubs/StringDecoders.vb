' Stand-in: the project's own string-hiding helpers, which no file of the first commit holds.
' Each gives back the string it is given and decodes nothing; the hidden strings stay as they are.

Public NotInheritable Class StringDecoder
    Public Shared Function DecodeString(ByVal value As String) As String
        Return value
    End Function

    Public Shared Function Decode(ByVal value As String) As String
        Return value
    End Function
End Class

Public NotInheritable Class StringCodec
    Public Shared Function Decode(ByVal value As String) As String
        Return value
    End Function
End Class

Public NotInheritable Class StringCrypt
    Public Shared Function Decode(ByVal value As String) As String
        Return value
    End Function
End Class

Public NotInheritable Class StringCipher
    Public Shared Function Decode(ByVal value As String) As String
        Return value
    End Function
End Class

Public NotInheritable Class Decoder
    Public Shared Function d(ByVal value As String) As String
        Return value
    End Function
End Class

Public Module qi
    Public Function gdo(ByVal value As String) As String
        Return value
    End Function

    ' Hidden resource text by its number: gives the number back as text.
    Public Function ResStr(ByVal id As Integer) As String
        Return CStr(id)
    End Function
End Module

Public Module nlsDecoder
    Public Function nls(ByVal value As String) As String
        Return value
    End Function
End Module

Public Module lgDecoder
    Public Function lg(ByVal value As String) As String
        Return value
    End Function
End Module

' PHS and gd take the index of a hidden string: they give back an empty string and decode nothing.
Public Module PHSDecoder
    Public Function PHS(ByVal index As Integer) As String
        Return String.Empty
    End Function
End Module

Public Module gdDecoder
    Public Function gd(ByVal index As Integer) As String
        Return String.Empty
    End Function
End Module

Public NotInheritable Class MaskLite
    Public Shared Function Decrypt(ByVal value As String) As String
        Return value
    End Function
End Class

Public NotInheritable Class Cleanup
    Public Shared Function xEnt(ByVal value As String) As String
        Return value
    End Function
End Class

Public NotInheritable Class StringResource
    Public Shared Function Decode(ByVal value As String) As String
        Return value
    End Function
End Class

' CPQ (the BASIC evaluator's hidden operator and path texts): gives back what it is given.
Public Module CPQDecoder
    Public Function CPQ(ByVal value As String) As String
        Return value
    End Function
End Module
