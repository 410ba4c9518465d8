Namespace RenraRia.Picture
    Partial Public Class SmartTIFF
        Protected _Root As SmartIFD                        ' first IFD (IFD0)
        Protected _Type As Tiff.Type = Tiff.Type.Unknown   ' kind of TIFF, found by TiffType

        Partial Public Class SmartIFD
            Protected _Parent As SmartTIFFElement          ' the TIFF or the IFD this IFD hangs on
            Protected _Root As SmartTIFF                   ' the TIFF that holds the data
            Protected _StartOffset As Integer              ' offset of the IFD (tag count)
            Protected _ReadOffset As Integer               ' offset of the TIFF header in the data
        End Class
    End Class

    ''' <summary>
    ''' Texts of the exceptions that SmartTIFF throws.
    ''' </summary>
    Friend Module MTPhrases
        Friend Const WrongTagCount As String = "Wrong tag count value: "
        Friend Const OffsetOutOfIndex As String = "Access on Offset is out of Index."
        Friend Const UnsupportedTagType As String = "Unsupported Tag type detected: "
    End Module
End Namespace
