Namespace RenraRia.Picture
    Partial Public Class JPEGXR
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
