Namespace RenraRia.Types
    ''' <summary>
    ''' Byte orders as Binary.ByteOrder takes them (the letters of a TIFF header).
    ''' </summary>
    Public NotInheritable Class ByteOrder
        Public Const LittleEndian As String = "II"
        Public Const BigEndian As String = "MM"
        Private Sub New()
        End Sub
    End Class
End Namespace
