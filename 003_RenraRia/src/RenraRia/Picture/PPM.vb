Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture
    ''' <summary>
    ''' A Portable Pixmap (binary PPM, "P6": RGB with 8 bits per sample); it holds only the pixels, no metadata.
    ''' </summary>
    Public Class PPM
        ''' <summary>
        ''' Set only by the byte-array constructor and the Picture setter, and each of them makes it
        ''' Format24bppRgb; it stays Nothing when reading fails, which is what Init reports.
        ''' </summary>
        Private _Bitmap As Bitmap

        Public Sub New()
        End Sub

        Public Sub New(ByVal Source As Image)
            ' The setter copies the source into a new 24-bit bitmap, so later changes to the
            ' source do not reach this object.
            Picture = Source
        End Sub

        ''' <summary>Reads a binary PPM (P6) or PGM (P5) with at most 255 levels.</summary>
        Public Sub New(ByVal Data As Byte())
            Dim pos As Integer = 0
            Dim magic As String = NextToken(Data, pos)
            ' Any other magic leaves _Bitmap Nothing, so Init returns False and Data returns
            ' Nothing.
            If magic <> "P6" AndAlso magic <> "P5" Then Exit Sub
            ' The tokens must be decimal numbers, because CInt converts them as text.
            Dim w As Integer = CInt(NextToken(Data, pos)), h As Integer = CInt(NextToken(Data, pos)), maxVal As Integer = CInt(NextToken(Data, pos))
            ' NextToken stops on the whitespace after maxVal without consuming it, so this skips
            ' exactly that one byte and pos points at the first sample.
            pos += 1 ' one white space ends the header
            If maxVal > 255 OrElse w <= 0 OrElse h <= 0 Then Exit Sub
            ' P6 has three samples per pixel (R, G, B) and P5 has a single gray sample.
            Dim channels As Integer = If(magic = "P6", 3, 1)
            Dim bmp As New Bitmap(w, h, PixelFormat.Format24bppRgb)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, bmp.PixelFormat)
            Try
                ' One row buffer is reused for every row, so it is never reallocated. Its length
                ' is the padded stride: for w=5 that is 16 bytes, since 15 bytes round up to a
                ' multiple of 4.
                Dim line(bd.Stride - 1) As Byte
                For y As Integer = 0 To h - 1
                    For x As Integer = 0 To w - 1
                        Dim p As Integer = pos + (y * w + x) * channels
                        ' When the data runs short, filling this row stops, and the row is still
                        ' copied below.
                        If p + channels > Data.Length Then Exit For
                        ' For P5 the gray sample is used for all three channels.
                        Dim r As Integer = Data(p), g As Integer = If(channels = 3, Data(p + 1), Data(p)), b As Integer = If(channels = 3, Data(p + 2), Data(p))
                        ' Format24bppRgb keeps its bytes in B, G, R order. Samples are scaled to
                        ' 0..255: with maxVal 15, a sample of 7 gives 7*255\15 = 119.
                        line(3 * x) = CByte(b * 255 \ maxVal) : line(3 * x + 1) = CByte(g * 255 \ maxVal) : line(3 * x + 2) = CByte(r * 255 \ maxVal)
                    Next
                    ' The whole stride is copied, padding included, into row y of the locked
                    ' bitmap.
                    Marshal.Copy(line, 0, bd.Scan0 + y * bd.Stride, bd.Stride)
                Next
            Finally
                ' Unlocking in Finally keeps the bitmap usable even when a conversion throws.
                bmp.UnlockBits(bd)
            End Try
            _Bitmap = bmp
        End Sub

        ''' <summary>
        ''' Returns the next whitespace-delimited token and skips '#' comments up to the line feed.
        ''' Pos is left on the whitespace that ends the token. At the end of data it returns an
        ''' empty string.
        ''' </summary>
        Private Shared Function NextToken(ByVal Data As Byte(), ByRef Pos As Integer) As String
            Dim sb As New System.Text.StringBuilder
            While Pos < Data.Length
                Dim c As Char = ChrW(Data(Pos))
                If c = "#"c Then
                    While Pos < Data.Length AndAlso Data(Pos) <> 10 : Pos += 1 : End While
                ElseIf Char.IsWhiteSpace(c) Then
                    If sb.Length > 0 Then Exit While
                    Pos += 1
                Else
                    sb.Append(c) : Pos += 1
                End If
            End While
            Return sb.ToString
        End Function

        Public Shared Function SupportedPixelFormats() As List(Of PixelFormat)
            Return New List(Of PixelFormat) From {PixelFormat.Format24bppRgb, PixelFormat.Format32bppRgb, PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb}
        End Function

        Public Function Init() As Boolean
            Return _Bitmap IsNot Nothing
        End Function

        ''' <summary>The pixels; a picture set here is taken as 24-bit RGB.</summary>
        Public Property Picture As Image
            Get
                Return _Bitmap
            End Get
            Set(ByVal value As Image)
                If value Is Nothing Then _Bitmap = Nothing : Exit Property
                _Bitmap = New Bitmap(value.Width, value.Height, PixelFormat.Format24bppRgb)
                Using g As Graphics = Graphics.FromImage(_Bitmap)
                    ' The target size is given explicitly, so DrawImage does not rescale by the
                    ' source's resolution.
                    g.DrawImage(value, 0, 0, value.Width, value.Height)
                End Using
            End Set
        End Property

        ''' <summary>PPM has no resolution; the value is kept for the caller only.</summary>
        Public Property DPI As DPI

        Public Function Width() As Integer
            Return If(_Bitmap Is Nothing, 0, _Bitmap.Width)
        End Function

        Public Function Height() As Integer
            Return If(_Bitmap Is Nothing, 0, _Bitmap.Height)
        End Function

        ''' <summary>The PPM file (P6).</summary>
        Public Function Data() As Binary
            If _Bitmap Is Nothing Then Return Nothing
            Dim w As Integer = _Bitmap.Width, h As Integer = _Bitmap.Height
            ' For a 2×1 picture the header is "P6\n2 1\n255\n", which is 11 bytes, so the result
            ' has 11 + 6 bytes.
            Dim header As Byte() = System.Text.Encoding.ASCII.GetBytes("P6" & vbLf & w & " " & h & vbLf & "255" & vbLf)
            Dim result(header.Length + w * h * 3 - 1) As Byte
            header.CopyTo(result, 0)
            ' Locking as Format24bppRgb matches the format _Bitmap always has, so each row is
            ' plain BGR triples.
            Dim bd As BitmapData = _Bitmap.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            Try
                Dim line(bd.Stride - 1) As Byte
                Dim p As Integer = header.Length
                For y As Integer = 0 To h - 1
                    Marshal.Copy(bd.Scan0 + y * bd.Stride, line, 0, bd.Stride)
                    For x As Integer = 0 To w - 1
                        ' The bytes are swapped from the bitmap's B, G, R order to the file's R,
                        ' G, B order, and the stride padding is dropped.
                        result(p) = line(3 * x + 2) : result(p + 1) = line(3 * x + 1) : result(p + 2) = line(3 * x)
                        p += 3
                    Next
                Next
            Finally
                _Bitmap.UnlockBits(bd)
            End Try
            Return New Binary(result, Nothing, "PPM", BinaryCharSet.Default, -1)
        End Function
    End Class
End Namespace
