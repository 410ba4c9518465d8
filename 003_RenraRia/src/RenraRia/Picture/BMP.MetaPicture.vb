Namespace RenraRia.Picture
Partial Public Class BMP

    ''' <summary>
    ''' The Page argument is ignored. The result is 0 until an info header has been read, and the
    ''' header's BPP after that.
    ''' </summary>
    Public Function BitsPerPixel(Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
        If _InfoHeader Is Nothing Then Return 0
        Return _InfoHeader.BPP
    End Function

    ''' <summary>
    ''' The fixed flag set is GDI+, BitmapSource, DPI, ICC and Structure, whatever image is loaded.
    ''' </summary>
    Public Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
        Return RenraRia.Picture.SupportedFeatures.GDIPlus Or RenraRia.Picture.SupportedFeatures.BitmapSource Or RenraRia.Picture.SupportedFeatures.DPI Or RenraRia.Picture.SupportedFeatures.ICC Or RenraRia.Picture.SupportedFeatures.Structure
    End Function

    ''' <summary>
    ''' GDI+ is the preferred form, so callers should prefer the System.Drawing bitmap from Picture.
    ''' </summary>
    Public Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
        Return RenraRia.Picture.SupportedFeatures.GDIPlus
    End Function

    ''' <summary>
    ''' The file and info header as text, one field to a line.
    ''' </summary>
    Public Function [Structure](Optional Level As Integer = 0, Optional IndentText As String = vbTab, Optional Separator As Char = " "c) As String Implements MetaPicture.Structure
        ' Each header adds its block only when it is present. With nothing loaded the result is an
        ' empty string.
        Dim s As New System.Text.StringBuilder
        ' Every line gets the same prefix, built by JPEG.Indent from Level and IndentText.
        Dim p As String = JPEG.Indent(Level, IndentText)
        If _FileHeader IsNot Nothing Then
            s.AppendLine(p & "FileSize:" & Separator & _FileHeader.FileSize)
            s.AppendLine(p & "Offset:" & Separator & _FileHeader.Offset)
        End If
        If _InfoHeader IsNot Nothing Then
            s.AppendLine(p & "InfoHeader:" & Separator & _InfoHeader.Type().ToString & " (" & _InfoHeader.InfoHeaderSize & ")")
            s.AppendLine(p & "Width:" & Separator & _InfoHeader.Width)
            s.AppendLine(p & "Height:" & Separator & _InfoHeader.Height)
            s.AppendLine(p & "BitsPerPixel:" & Separator & _InfoHeader.BPP)
            s.AppendLine(p & "Compression:" & Separator & _InfoHeader.CompressionType.ToString)
        End If
        ' The palette line reports the array length, not the palette's contents.
        If _Palette IsNot Nothing Then s.AppendLine(p & "Palette:" & Separator & _Palette.Length)
        Return s.ToString
    End Function

End Class
End Namespace
