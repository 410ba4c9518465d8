Namespace RenraRia.Picture
    Partial Public Class JPEGXR
        ''' <summary>
        ''' Pixel format of a JPEG XR image: the last byte of its pixel format GUID (tag PixelFormat).
        ''' </summary>
        Public Enum JXRPixelFormatFlags As Byte
            DontCare = &H0
            BlackWhite = &H5
            Gray8 = &H8
            Gray16 = &HB
            BGR24 = &HC
            RGB24 = &HD
            BGR32 = &HE
            BGRA32 = &HF
            PBGRA32 = &H10
            RGB48 = &H15
            RGBA64 = &H16
            RGBA128Float = &H1B
            CMYK32 = &H1C
        End Enum

        ''' <summary>
        ''' The IFDs of every page and their tags as text.
        ''' </summary>
        Public Function [Structure](Optional Level As Integer = 0, Optional IndentText As String = vbTab, Optional Separator As Char = " "c) As String Implements MetaPicture.Structure
            Dim s As New System.Text.StringBuilder
            For i As Integer = 0 To Pages - 1
                Dim p As IFD = Page(i)
                If p IsNot Nothing Then s.Append(Tiff.IFDStructure(p, Level, IndentText, Separator))
            Next
            Return s.ToString
        End Function
    End Class
End Namespace
