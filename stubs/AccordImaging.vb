' Small working replacement for the colour reduction of Accord.NET (Accord.Imaging.ColorReduction), which no package
' source here serves. Only what RenraRia.Picture.BitmapConverterAccord calls: a median-cut palette (ColorImageQuantizer
' with MedianCutQuantizer) and dithering of a picture onto a colour table (ordered and the error-diffusion filters
' Floyd-Steinberg, Burkes, Jarvis-Judice-Ninke, Sierra, Stucki). The result is an indexed bitmap: 1 bit for up to
' 2 colours, 4 bit for up to 16, else 8 bit.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Accord.Imaging

    ''' <summary>Pixels in memory that are not owned (e.g. the back buffer of a WPF bitmap).</summary>
    Public Class UnmanagedImage
        Public ReadOnly ImageData As IntPtr
        Public ReadOnly Width As Integer
        Public ReadOnly Height As Integer
        Public ReadOnly Stride As Integer
        Public ReadOnly PixelFormat As PixelFormat

        Public Sub New(ByVal imageData As IntPtr, ByVal width As Integer, ByVal height As Integer, ByVal stride As Integer, ByVal pixelFormat As PixelFormat)
            Me.ImageData = imageData
            Me.Width = width
            Me.Height = height
            Me.Stride = stride
            Me.PixelFormat = pixelFormat
        End Sub

        ''' <summary>A 32-bit copy of the pixels.</summary>
        Friend Function ToBitmap() As Bitmap
            Using view As New Bitmap(Width, Height, Stride, PixelFormat, ImageData)
                Return ColorReduction.Pixels.Copy32(view)
            End Using
        End Function
    End Class

End Namespace

Namespace Accord.Imaging.ColorReduction

    Friend Module Pixels
        ''' <summary>The picture as 32-bit ARGB.</summary>
        Friend Function Copy32(ByVal Source As Image) As Bitmap
            Dim b As New Bitmap(Source.Width, Source.Height, PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.DrawImage(Source, New Rectangle(0, 0, b.Width, b.Height))
            End Using
            Return b
        End Function

        ''' <summary>The pixels of a 32-bit bitmap as ARGB integers, row by row.</summary>
        Friend Function Read(ByVal b As Bitmap) As Integer()
            Dim d As BitmapData = b.LockBits(New Rectangle(0, 0, b.Width, b.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            Try
                Dim p(b.Width * b.Height - 1) As Integer
                For y As Integer = 0 To b.Height - 1
                    Marshal.Copy(IntPtr.Add(d.Scan0, y * d.Stride), p, y * b.Width, b.Width)
                Next
                Return p
            Finally
                b.UnlockBits(d)
            End Try
        End Function

        Friend Function ToArgb(ByVal Source As Object) As Integer()
            If TypeOf Source Is UnmanagedImage Then
                Using b As Bitmap = CType(Source, UnmanagedImage).ToBitmap()
                    Return Read(b)
                End Using
            End If
            Using b As Bitmap = Copy32(CType(Source, Image))
                Return Read(b)
            End Using
        End Function

        Friend Function SizeOf(ByVal Source As Object) As Size
            If TypeOf Source Is UnmanagedImage Then Return New Size(CType(Source, UnmanagedImage).Width, CType(Source, UnmanagedImage).Height)
            Return CType(Source, Image).Size
        End Function

        ''' <summary>An indexed bitmap from palette indices (one per pixel) and the palette.</summary>
        Friend Function Indexed(ByVal w As Integer, ByVal h As Integer, ByVal Index As Byte(), ByVal Table As Color()) As Bitmap
            ' Accord makes a 4 bpp image for tables of up to 16 colours and an 8 bpp image above
            ' that. This stub also drops to 1 bpp for a table of at most 2 colours, such as the
            ' default black and white, so such a table gives a 1 bpp result here.
            Dim bits As Integer = If(Table.Length <= 2, 1, If(Table.Length <= 16, 4, 8))
            Dim fmt As PixelFormat = If(bits = 1, PixelFormat.Format1bppIndexed, If(bits = 4, PixelFormat.Format4bppIndexed, PixelFormat.Format8bppIndexed))
            Dim b As New Bitmap(w, h, fmt)
            Dim pal As ColorPalette = b.Palette
            For i As Integer = 0 To Math.Min(Table.Length, pal.Entries.Length) - 1
                pal.Entries(i) = Table(i)
            Next
            b.Palette = pal
            Dim d As BitmapData = b.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, fmt)
            Try
                Dim row(d.Stride - 1) As Byte
                For y As Integer = 0 To h - 1
                    Array.Clear(row, 0, row.Length)
                    For x As Integer = 0 To w - 1
                        Dim v As Integer = Index(y * w + x)
                        Select Case bits
                            Case 8 : row(x) = CByte(v)
                            Case 4 : row(x \ 2) = CByte(row(x \ 2) Or (v << If(x Mod 2 = 0, 4, 0)))
                            Case Else : If v <> 0 Then row(x \ 8) = CByte(row(x \ 8) Or (&H80 >> (x Mod 8)))
                        End Select
                    Next
                    Marshal.Copy(row, 0, IntPtr.Add(d.Scan0, y * d.Stride), d.Stride)
                Next
            Finally
                b.UnlockBits(d)
            End Try
            Return b
        End Function

        ''' <summary>Index of the nearest colour of the table.</summary>
        Friend Function Nearest(ByVal Table As Color(), ByVal r As Integer, ByVal g As Integer, ByVal b As Integer) As Integer
            Dim best As Integer = 0, bestDist As Integer = Integer.MaxValue
            For i As Integer = 0 To Table.Length - 1
                Dim dr As Integer = Table(i).R - r, dg As Integer = Table(i).G - g, db As Integer = Table(i).B - b
                Dim dist As Integer = dr * dr + dg * dg + db * db
                If dist < bestDist Then bestDist = dist : best = i
            Next
            Return best
        End Function
    End Module

    ''' <summary>Palette by median cut: the colour box is split at the median of its widest channel.</summary>
    Public Class MedianCutQuantizer
        Friend Function Palette(ByVal Argb As Integer(), ByVal Count As Integer) As Color()
            Dim boxes As New List(Of List(Of Integer)) From {New List(Of Integer)(Argb)}
            While boxes.Count < Count
                ' the box with the widest channel range that can still be split
                Dim pick As Integer = -1, pickRange As Integer = 0, pickShift As Integer = 0
                For i As Integer = 0 To boxes.Count - 1
                    If boxes(i).Count < 2 Then Continue For
                    For Each shift As Integer In {16, 8, 0}
                        Dim lo As Integer = 255, hi As Integer = 0
                        For Each c As Integer In boxes(i)
                            Dim v As Integer = (c >> shift) And 255
                            If v < lo Then lo = v
                            If v > hi Then hi = v
                        Next
                        If hi - lo > pickRange Then pickRange = hi - lo : pick = i : pickShift = shift
                    Next
                Next
                If pick < 0 Then Exit While
                Dim s As Integer = pickShift
                Dim sorted As List(Of Integer) = boxes(pick).OrderBy(Function(c) (c >> s) And 255).ToList
                Dim half As Integer = sorted.Count \ 2
                boxes(pick) = sorted.GetRange(0, half)
                boxes.Add(sorted.GetRange(half, sorted.Count - half))
            End While
            Return (From box In boxes Where box.Count > 0
                    Select Color.FromArgb(CInt(box.Average(Function(c) (c >> 16) And 255)), CInt(box.Average(Function(c) (c >> 8) And 255)), CInt(box.Average(Function(c) c And 255)))).ToArray
        End Function
    End Class

    ''' <summary>Reduces the colours of a picture to a palette found by its quantizer.</summary>
    Public Class ColorImageQuantizer
        Private ReadOnly _Quantizer As MedianCutQuantizer

        ''' <summary>
        ''' Takes only the MedianCutQuantizer of this file, whereas Accord's ColorImageQuantizer
        ''' accepts any IColorQuantizer.
        ''' </summary>
        Public Sub New(ByVal quantizer As MedianCutQuantizer)
            _Quantizer = quantizer
        End Sub

        Public Function CalculatePalette(ByVal image As Bitmap, ByVal paletteSize As Integer) As Color()
            Return Fill(_Quantizer.Palette(Pixels.ToArgb(image), paletteSize), paletteSize)
        End Function

        Public Function CalculatePalette(ByVal image As UnmanagedImage, ByVal paletteSize As Integer) As Color()
            Return Fill(_Quantizer.Palette(Pixels.ToArgb(image), paletteSize), paletteSize)
        End Function

        ' the palette has paletteSize entries (black where the picture has fewer colours)
        Private Shared Function Fill(ByVal p As Color(), ByVal n As Integer) As Color()
            If p.Length >= n Then Return p
            Dim r(n - 1) As Color
            Array.Copy(p, r, p.Length)
            For i As Integer = p.Length To n - 1
                r(i) = Color.Black
            Next
            Return r
        End Function

        ''' <summary>The picture with its colours reduced to the palette (nearest colour, no dithering).</summary>
        Public Function ReduceColors(ByVal image As Bitmap, ByVal paletteSize As Integer) As Bitmap
            Return Reduce(image, paletteSize)
        End Function

        Public Function ReduceColors(ByVal image As UnmanagedImage, ByVal paletteSize As Integer) As Bitmap
            Return Reduce(image, paletteSize)
        End Function

        ''' <summary>
        ''' Accord throws ArgumentException when paletteSize lies outside 2 to 256, but neither this
        ''' method nor CalculatePalette checks it. A size of 0 or 1 still gives a one-colour
        ''' palette: the median-cut loop never runs, because the single starting box already meets
        ''' Count, and Fill returns that palette as it is. With a size above 256, a pixel can be
        ''' nearest to an entry past index 255, and CByte then throws OverflowException.
        ''' </summary>
        Private Function Reduce(ByVal image As Object, ByVal paletteSize As Integer) As Bitmap
            Dim argb As Integer() = Pixels.ToArgb(image)
            Dim table As Color() = Fill(_Quantizer.Palette(argb, paletteSize), paletteSize)
            Dim idx(argb.Length - 1) As Byte
            For i As Integer = 0 To argb.Length - 1
                idx(i) = CByte(Pixels.Nearest(table, (argb(i) >> 16) And 255, (argb(i) >> 8) And 255, argb(i) And 255))
            Next
            Dim sz As Size = Pixels.SizeOf(image)
            Return Pixels.Indexed(sz.Width, sz.Height, idx, table)
        End Function
    End Class

    ''' <summary>Dithering onto a colour table by error diffusion with a weight matrix (rows below the pixel).</summary>
    Public MustInherit Class ColorErrorDiffusionDithering
        ''' <summary>
        ''' Defaults to black and white only, where Accord starts from a 16-colour table. The setter
        ''' also takes a table of any length, which Accord limits to 2 to 256 entries. Here an empty
        ''' table makes Work fail on ColorTable(0), and a table above 256 colours makes CByte throw
        ''' once a pixel maps past index 255.
        ''' </summary>
        Public Property ColorTable As Color() = {Color.Black, Color.White}

        ' weights: row 0 = current row (right of the pixel), the others below; column 0 is the pixel's own column
        Protected MustOverride ReadOnly Property Matrix As Integer()()
        Protected MustOverride ReadOnly Property Divisor As Integer

        Public Function Apply(ByVal image As Bitmap) As Bitmap
            Return Work(image)
        End Function

        Public Function Apply(ByVal image As UnmanagedImage) As Bitmap
            Return Work(image)
        End Function

        Private Function Work(ByVal image As Object) As Bitmap
            Dim sz As Size = Pixels.SizeOf(image)
            Dim w As Integer = sz.Width, h As Integer = sz.Height
            Dim argb As Integer() = Pixels.ToArgb(image)
            Dim err(argb.Length * 3 - 1) As Integer
            For i As Integer = 0 To argb.Length - 1
                err(i * 3) = (argb(i) >> 16) And 255 : err(i * 3 + 1) = (argb(i) >> 8) And 255 : err(i * 3 + 2) = argb(i) And 255
            Next
            Dim idx(argb.Length - 1) As Byte
            Dim m As Integer()() = Matrix
            Dim half As Integer = (m(m.Length - 1).Length - 1) \ 2
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim p As Integer = (y * w + x) * 3
                    Dim r As Integer = Clamp(err(p)), g As Integer = Clamp(err(p + 1)), b As Integer = Clamp(err(p + 2))
                    Dim n As Integer = Pixels.Nearest(ColorTable, r, g, b)
                    idx(y * w + x) = CByte(n)
                    Dim er As Integer = r - ColorTable(n).R, eg As Integer = g - ColorTable(n).G, eb As Integer = b - ColorTable(n).B
                    For row As Integer = 0 To m.Length - 1
                        Dim yy As Integer = y + row
                        If yy >= h Then Exit For
                        For col As Integer = 0 To m(row).Length - 1
                            Dim wt As Integer = m(row)(col)
                            If wt = 0 Then Continue For
                            Dim xx As Integer = If(row = 0, x + 1 + col, x - half + col)
                            If xx < 0 OrElse xx >= w Then Continue For
                            Dim q As Integer = (yy * w + xx) * 3
                            err(q) += er * wt \ Divisor : err(q + 1) += eg * wt \ Divisor : err(q + 2) += eb * wt \ Divisor
                        Next
                    Next
                Next
            Next
            Return Pixels.Indexed(w, h, idx, ColorTable)
        End Function

        Private Shared Function Clamp(ByVal v As Integer) As Integer
            Return Math.Max(0, Math.Min(255, v))
        End Function
    End Class

    Public Class FloydSteinbergColorDithering
        Inherits ColorErrorDiffusionDithering
        Protected Overrides ReadOnly Property Matrix As Integer()() = {New Integer() {7}, New Integer() {3, 5, 1}}
        Protected Overrides ReadOnly Property Divisor As Integer = 16
    End Class

    Public Class BurkesColorDithering
        Inherits ColorErrorDiffusionDithering
        Protected Overrides ReadOnly Property Matrix As Integer()() = {New Integer() {8, 4}, New Integer() {2, 4, 8, 4, 2}}
        Protected Overrides ReadOnly Property Divisor As Integer = 32
    End Class

    Public Class JarvisJudiceNinkeColorDithering
        Inherits ColorErrorDiffusionDithering
        Protected Overrides ReadOnly Property Matrix As Integer()() = {New Integer() {7, 5}, New Integer() {3, 5, 7, 5, 3}, New Integer() {1, 3, 5, 3, 1}}
        Protected Overrides ReadOnly Property Divisor As Integer = 48
    End Class

    Public Class SierraColorDithering
        Inherits ColorErrorDiffusionDithering
        Protected Overrides ReadOnly Property Matrix As Integer()() = {New Integer() {5, 3}, New Integer() {2, 4, 5, 4, 2}, New Integer() {0, 2, 3, 2, 0}}
        Protected Overrides ReadOnly Property Divisor As Integer = 32
    End Class

    Public Class StuckiColorDithering
        Inherits ColorErrorDiffusionDithering
        Protected Overrides ReadOnly Property Matrix As Integer()() = {New Integer() {8, 4}, New Integer() {2, 4, 8, 4, 2}, New Integer() {1, 2, 4, 2, 1}}
        Protected Overrides ReadOnly Property Divisor As Integer = 42
    End Class

    ''' <summary>Ordered dithering onto a colour table with a 4x4 Bayer matrix.</summary>
    Public Class OrderedColorDithering
        Public Property ColorTable As Color() = {Color.Black, Color.White}

        Private Shared ReadOnly Bayer As Integer(,) = {{0, 8, 2, 10}, {12, 4, 14, 6}, {3, 11, 1, 9}, {15, 7, 13, 5}}

        Public Function Apply(ByVal image As Bitmap) As Bitmap
            Return Work(image)
        End Function

        Public Function Apply(ByVal image As UnmanagedImage) As Bitmap
            Return Work(image)
        End Function

        Private Function Work(ByVal image As Object) As Bitmap
            Dim sz As Size = Pixels.SizeOf(image)
            Dim argb As Integer() = Pixels.ToArgb(image)
            Dim idx(argb.Length - 1) As Byte
            For y As Integer = 0 To sz.Height - 1
                For x As Integer = 0 To sz.Width - 1
                    Dim c As Integer = argb(y * sz.Width + x)
                    Dim t As Integer = Bayer(y Mod 4, x Mod 4) * 2 - 15   ' -15 .. +15
                    Dim r As Integer = Math.Max(0, Math.Min(255, ((c >> 16) And 255) + t))
                    Dim g As Integer = Math.Max(0, Math.Min(255, ((c >> 8) And 255) + t))
                    Dim b As Integer = Math.Max(0, Math.Min(255, (c And 255) + t))
                    idx(y * sz.Width + x) = CByte(Pixels.Nearest(ColorTable, r, g, b))
                Next
            Next
            Return Pixels.Indexed(sz.Width, sz.Height, idx, ColorTable)
        End Function
    End Class

End Namespace
