Namespace RenraRia.Picture
    Partial Public Class CIFF
        ''' <summary>Byte orders a CIFF (Canon RAW) header begins with.</summary>
        Private Const Intel As String = "II"
        Private Const Motorola As String = "MM"
    End Class
End Namespace

Namespace RenraRia.Picture.ISO
    ''' <summary>Labels of the chunk offset boxes' debug listing.</summary>
    Friend Module ChunkOffsetTexts
        Friend Const ISO_Count As String = "Entries:"
        Friend Const ISO_Offset As String = ". Offset:"
    End Module
End Namespace
