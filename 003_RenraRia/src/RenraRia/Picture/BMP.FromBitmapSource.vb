' Converts a WPF BitmapSource into the parts of a Windows bitmap kept by the BMP class: an info
' header picked by pixel format, a file header with pixel offset and file size, a palette, and a
' bottom-up pixel buffer. FromBitmapSource builds everything in locals and assigns _Palette,
' _FileHeader, _InfoHeader and _ImageData only after the pixels are copied. An unsupported format
' therefore leaves the object untouched. It reads the shared _ICCData and _DPI fields and clears
' _Dirty once the new parts are in place.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports RenraRia.Interop
Imports RenraRia.Interop.Standard.Structures.Windows
Imports RenraRia.InteropServices
Imports RenraRia.Picture

Namespace RenraRia.Picture

Partial Public Class BMP
    Implements MetaPicture
#Region "Private"
#If False Then ' repeat: declared in another file of this class
    Protected _Dirty As DirtyFlags
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _FileHeader As BMP.FileHeader
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _InfoHeader As BMP.BitmapInfoHeaderCore
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _ImageData As Binary
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _Palette As Int32()
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _DPI As RenraRia.Picture.DPI
#End If
#Region "Methods"
    ''' <summary>
    ''' Returns False for any pixel format missing from the Select Case, before any field is read or
    ''' changed; otherwise True.
    ''' </summary>
    Private Function FromBitmapSource(BitmapSource As BitmapSource) As Boolean
        Dim bih As BMP.BitmapInfoHeader = Nothing
        Dim fh As New BMP.FileHeader()
        Dim f As Integer
        Dim w As Integer
        Dim imageData As Byte()
        Dim face As Integer
        Dim palette As Int32()
        Dim cFaceOffset As Integer
        Dim cFace As System.Windows.Media.Color

        ' An ICC profile forces a V5 header before the format is examined; each Case creates its
        ' own header only when bih is still Nothing, so this choice survives.
        If _ICCData IsNot Nothing Then bih = New BMP.BitmapInfoHeaderV5()
        Select Case BitmapSource.Format
            Case PixelFormats.Bgr24
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 24
            Case PixelFormats.Bgra32, PixelFormats.Pbgra32
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeaderV4()
                bih.BitsPerPixel = 32
                bih.Compression = BMP.BitmapCompressionMode.AlphaBitFields
                ' The masks put alpha in the top byte, then red, green and blue, one byte each,
                ' matching BGRA byte order in a little-endian 32-bit pixel.
                CType(bih, BMP.BitmapInfoHeaderV4).AlphaChannelBitMask = 4278190080UI
                CType(bih, BMP.BitmapInfoHeaderV4).RedChannelBitMask = 16711680UI
                CType(bih, BMP.BitmapInfoHeaderV4).GreenChannelBitMask = 65280UI
                CType(bih, BMP.BitmapInfoHeaderV4).BlueChannelBitMask = 255UI
            Case PixelFormats.Bgr32, PixelFormats.Rgb24
                ' The source is replaced by a Bgr24 conversion, so the stride and bytes copied
                ' later match the 24-bit header.
                BitmapSource = New FormatConvertedBitmap(BitmapSource, PixelFormats.Bgr24, Nothing, 0)
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 24
            Case PixelFormats.Bgr555
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 16
                bih.Compression = BMP.BitmapCompressionMode.RGB
            Case PixelFormats.Bgr565
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeaderAdobe2() With {.CompatibilityMode = True}
                bih.BitsPerPixel = 16
                bih.Compression = BMP.BitmapCompressionMode.BitFields
                ' Masks split the 16 bits 5-6-5: red in the top five, green in the middle six,
                ' blue in the low five.
                CType(bih, BMP.BitmapInfoHeaderAdobe2).RedChannelBitMask = 63488UI
                CType(bih, BMP.BitmapInfoHeaderAdobe2).GreenChannelBitMask = 2016UI
                CType(bih, BMP.BitmapInfoHeaderAdobe2).BlueChannelBitMask = 31UI
            Case PixelFormats.Gray16
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 16
            Case PixelFormats.Indexed1
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 1
                bih.PaletteColorCount = 2
                bih.PaletteColorImportant = 2
            Case PixelFormats.Indexed4
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 4
                bih.PaletteColorCount = 16
                bih.PaletteColorImportant = 16
            Case PixelFormats.Indexed8
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 8
                bih.PaletteColorCount = 256
                bih.PaletteColorImportant = 256
            Case PixelFormats.Rgb48
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 48
            Case PixelFormats.Rgba64, PixelFormats.Prgba64
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 64
            Case PixelFormats.Cmyk32
                If bih Is Nothing Then bih = New BMP.BitmapInfoHeader()
                bih.BitsPerPixel = 32
                bih.Compression = BMP.BitmapCompressionMode.CMYK
            Case Else
                Return False
        End Select
        bih.Width = BitmapSource.PixelWidth
        bih.Height = BitmapSource.PixelHeight
        If _DPI IsNot Nothing Then
            ' ConvertTo changes the shared _DPI itself; dots per centimetre times 100 gives pixels
            ' per metre, e.g. 37.8 becomes 3780.
            _DPI.ConvertTo(DPIUnit.DPCM)
            bih.XPixelPerMeter = CInt(_DPI.XResolution.ToDouble * 100)
            bih.YPixelPerMeter = CInt(_DPI.YResolution.ToDouble * 100)
        Else
            ' WPF resolution is per inch, so dividing by 0.0254 metres gives per metre: 96 /
            ' 0.0254 = 3779.5, which CInt rounds to 3780.
            bih.XPixelPerMeter = CInt(BitmapSource.DpiX / 0.0254)
            bih.YPixelPerMeter = CInt(BitmapSource.DpiY / 0.0254)
        End If
        bih.Planes = 1
        ' When PaletteColorCount is zero this gives an empty array, adding no palette bytes to the
        ' offset below.
        ReDim palette(0 To bih.PaletteColorCount - 1)
        cFaceOffset = 0
        If BitmapSource.Palette IsNot Nothing Then
            With BitmapSource.Palette
                ' At most PaletteColorCount source colours are read; missing entries stay 0.
                For face = 0 To Math.Min(CInt(bih.PaletteColorCount), .Colors.Count) - 1
                    cFace = .Colors(face)
                    With cFace
                        ' Alpha is forced to 0; ToArgb's integer stores blue, green, red, alpha in
                        ' ascending byte order, the BMP palette entry layout.
                        palette(face) = System.Drawing.Color.FromArgb(0, .R, .G, .B).ToArgb()
                    End With
                Next face
            End With
        End If


        ' face now serves as a running byte count: file header, info header and palette give the
        ' pixel offset.
        face = Marshal.SizeOf(GetType(BMP.FileHeader)) + CType(bih.DefaultSize, Integer) + palette.Length * 4
        fh.Offset = face
        Try
            ' Marks the copy as a region where a failure may affect other work in the application
            ' domain.
            Thread.BeginCriticalRegion()
            ' Uses the source's format after any conversion above, and the same stride f sizes the
            ' buffer and every CopyPixels call.
            f = GDI.CalcStride(BitmapSource.PixelWidth, BitmapSource.Format.BitsPerPixel)
            w = f * BitmapSource.PixelHeight
            bih.ImageSize = w
            face += w
            If _ICCData IsNot Nothing Then
                With CType(bih, BMP.BitmapInfoHeaderV5)
                    .ICCProfileSize = _ICCData.Count
                    ' Subtracting the 14-byte file header makes the profile offset relative to the
                    ' info header, as BMP V5 requires.
                    .ICCProfileOffset = face - 14
                End With
                face += _ICCData.Count
            End If
            fh.FileSize = face
            ReDim imageData(0 To w - 1)
            Dim rect As New Int32Rect(0, 0, BitmapSource.PixelWidth, 1)
            ' Rows are read from the last to the first, giving the bottom-up order a BMP with
            ' positive height expects; with height 3, rows 2, 1 and 0 land at offsets 0, f and 2f.
            Dim y As Integer = BitmapSource.PixelHeight - 1
            For r As Integer = 0 To BitmapSource.PixelHeight - 1
                rect.Y = y
                y -= 1
                BitmapSource.CopyPixels(rect, imageData, f, cFaceOffset)
                cFaceOffset += f
            Next r
            ' Only Rgb48 and the 64-bit formats exceed 32 bits; their buffer goes through
            ' ValteVel.SwitchRGB with Stride set to f so it follows the copied row layout.
            If BitmapSource.Format.BitsPerPixel > 32 Then
                Dim bmpData As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(BitmapSource.PixelWidth, BitmapSource.PixelHeight, BitmapSource.Format, Nothing)
                bmpData.Stride = f
                ValteVel.SwitchRGB(imageData, bmpData)
            End If
        Finally
            Thread.EndCriticalRegion()
        End Try

        _Palette = palette
        _FileHeader = fh
        _InfoHeader = bih
        _ImageData = New Binary(imageData, qi.gdo("Kň"), qi.gdo("Aŏɑ"), BinaryCharSet.Default, -1)
        ' Headers, palette and data now agree, so no dirty flag stays set.
        _Dirty = DirtyFlags.None
        Return True
    End Function
#End Region
#End Region
End Class

End Namespace
