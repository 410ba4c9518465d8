Imports System.Drawing.Imaging

Namespace RenraRia.Picture
    Partial Public Class BMP

        ''' <summary>Commands of the run-length encoding (a zero count followed by one of these).</summary>
        Protected Enum RLECommand As Byte
            EndOfLine = 0
            EndOfBitmap = 1
            Delta = 2
        End Enum

        ''' <summary>
        ''' Takes a picture as uncompressed BMP data (headers, palette and pixel rows).
        ''' </summary>
        Protected Function EncodeUncompressed(ByVal Value As Bitmap) As Boolean
            Dim full As Binary = EncodeUncompressedFull(Value)
            If full Is Nothing Then Return False
            Return Parse(full)
        End Function

        Protected Function EncodeUncompressed(ByVal Value As Windows.Media.Imaging.BitmapSource) As Boolean
            Using bmp As Bitmap = ToBitmap(Value)
                Return EncodeUncompressed(bmp)
            End Using
        End Function

        ''' <summary>
        ''' Takes a 4 or 8 bit indexed picture as run-length encoded BMP data.
        ''' </summary>
        Protected Function EncodeCompressed(ByVal Value As Bitmap) As Boolean
            Return Encode(Value)
        End Function

        Protected Function EncodeCompressed(ByVal Value As Windows.Media.Imaging.BitmapSource) As Boolean
            Using bmp As Bitmap = ToBitmap(Value)
                Return Encode(bmp)
            End Using
        End Function

        Private Shared Function ToBitmap(ByVal Value As Windows.Media.Imaging.BitmapSource) As Bitmap
            Dim enc As New Windows.Media.Imaging.BmpBitmapEncoder()
            enc.Frames.Add(Windows.Media.Imaging.BitmapFrame.Create(Value))
            Using ms As New IO.MemoryStream()
                enc.Save(ms)
                ms.Position = 0
                Using loaded As New Bitmap(ms)
                    Return New Bitmap(loaded)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Spreads a line of packed 4-bit pixels to one pixel (nibble) per byte, high nibble first, in place.
        ''' </summary>
        Private Shared Sub RLE4Encode(ByVal Source() As Byte)
            Dim packed As Integer = (Source.Length - 2) \ 2
            For i As Integer = packed - 1 To 0 Step -1
                Dim b As Byte = Source(i)
                Source(2 * i + 1) = CByte(b And &HF)
                Source(2 * i) = CByte(b >> 4)
            Next
        End Sub

        ''' <summary>
        ''' Gives an indexed picture the palette of the BMP file; one without a palette gets a grey ramp.
        ''' </summary>
        Private Sub _SetGraysPalette8bppp(ByVal Bmp As Bitmap)
            Dim pal As ColorPalette = Bmp.Palette
            Dim n As Integer = pal.Entries.Length
            For i As Integer = 0 To n - 1
                If _Palette IsNot Nothing AndAlso i < _Palette.Length Then
                    pal.Entries(i) = Color.FromArgb(255, Color.FromArgb(_Palette(i)))
                Else
                    Dim g As Integer = If(n > 1, i * 255 \ (n - 1), 0)
                    pal.Entries(i) = Color.FromArgb(255, g, g, g)
                End If
            Next
            Bmp.Palette = pal
        End Sub

        ''' <summary>
        ''' The palette of the BMP file for a WPF picture, Nothing where the file has none.
        ''' </summary>
        Private Function GetWPFPalette() As Windows.Media.Imaging.BitmapPalette
            If _Palette Is Nothing OrElse _Palette.Length = 0 Then Return Nothing
            Dim colors As New List(Of Windows.Media.Color)
            For Each p As Integer In _Palette
                Dim c As Color = Color.FromArgb(p)
                colors.Add(Windows.Media.Color.FromRgb(c.R, c.G, c.B))
            Next
            Return New Windows.Media.Imaging.BitmapPalette(colors)
        End Function

    End Class
End Namespace
