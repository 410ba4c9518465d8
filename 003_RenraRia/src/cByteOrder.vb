''' <summary>
''' Kennungen der Bytefolge einer Tiff-/Exif-Struktur, wie sie ByteOrder liefert.
''' </summary>
Public NotInheritable Class cByteOrder
    Public Const Intel As String = "II"
    Public Const Motorola As String = "MM"
End Class
