Namespace RenraRia.Types
''' <summary>
''' Byte orders as the ByteOrder property of a <see cref="Binary"/> takes them: Intel (II, least
''' significant byte first) and Motorola (MM, most significant byte first).
''' </summary>
Public NotInheritable Class ByteOrder
    Public Const LittleEndian As String = "INTEL"
    Public Const BigEndian As String = "MOTOROLA"
End Class
End Namespace
