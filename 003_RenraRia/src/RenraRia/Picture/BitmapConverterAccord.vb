' Converts images, either System.Drawing bitmaps or WPF bitmap sources, to 1-, 4- or 8-bit indexed
' pixel formats by building a colour palette and running one of six Accord.NET dithering filters
' against it. The two TranslatePixelFormat overloads map pixel formats between WPF and GDI+ in
' each direction. The WPF conversion path uses them to describe the locked back buffer to Accord
' and to describe the dithered GDI+ result back to WPF. For 4- and 8-bit targets the palette comes
' from a median-cut quantizer; for 1-bit it is a fixed white and black pair. Each conversion
' returns Nothing when the target format or dithering choice has no matching case.
Option Explicit On
Imports System.Drawing
Imports Accord.Imaging

Namespace RenraRia.Picture
    Public Class BitmapConverterAccord

        ''' <summary>
        ''' Selects which Accord filter ConvertBitmapToSpecified applies; each member maps to
        ''' exactly one ordered or error-diffusion dithering class.
        ''' </summary>
        Enum Dithering
            Ordered
            FloydSteinberg
            Burkes
            JarvisJudiceNinke
            Sierra
            Stucki
        End Enum

        ''' <summary>
        ''' Maps a WPF pixel format to the GDI+ format with the same bit depth and layout. Both
        ''' Bgr24 and Rgb24 map to Format24bppRgb, so a round trip through the other overload turns
        ''' Rgb24 into Bgr24. Formats not listed, such as Gray8, return DontCare.
        ''' </summary>
        Public Shared Function TranslatePixelFormat(ByVal format As Windows.Media.PixelFormat) As Imaging.PixelFormat
            Select Case format
                Case Windows.Media.PixelFormats.Bgr24, Windows.Media.PixelFormats.Rgb24
                    Return Imaging.PixelFormat.Format24bppRgb
                Case Windows.Media.PixelFormats.Bgr32
                    Return Imaging.PixelFormat.Format32bppRgb
                Case Windows.Media.PixelFormats.Bgr555
                    Return Imaging.PixelFormat.Format16bppRgb555
                Case Windows.Media.PixelFormats.Bgr565
                    Return Imaging.PixelFormat.Format16bppRgb565
                Case Windows.Media.PixelFormats.Bgra32
                    Return Imaging.PixelFormat.Format32bppArgb
                Case Windows.Media.PixelFormats.Pbgra32
                    Return Imaging.PixelFormat.Format32bppPArgb
                Case Windows.Media.PixelFormats.Rgb48
                    Return Imaging.PixelFormat.Format48bppRgb
                Case Windows.Media.PixelFormats.Rgba64
                    Return Imaging.PixelFormat.Format64bppArgb
                Case Windows.Media.PixelFormats.Prgba64
                    Return Imaging.PixelFormat.Format64bppPArgb
                Case Windows.Media.PixelFormats.Indexed1
                    Return Imaging.PixelFormat.Format1bppIndexed
                Case Windows.Media.PixelFormats.Indexed4
                    Return Imaging.PixelFormat.Format4bppIndexed
                Case Windows.Media.PixelFormats.Indexed8
                    Return Imaging.PixelFormat.Format8bppIndexed
                Case Windows.Media.PixelFormats.Cmyk32
                    Return CType(&H200F, Imaging.PixelFormat) ' GDI+ PixelFormat32bppCMYK (System.Drawing's enum has no name for it)
                Case Else
                    Return Imaging.PixelFormat.DontCare
            End Select
        End Function

        ''' <summary>
        ''' Inverse mapping of the overload above; formats without a WPF counterpart return Nothing,
        ''' which for this structure type is its default value.
        ''' </summary>
        Public Shared Function TranslatePixelFormat(ByVal format As Imaging.PixelFormat) As Windows.Media.PixelFormat
            Select Case format
                Case Imaging.PixelFormat.Format24bppRgb
                    Return Windows.Media.PixelFormats.Bgr24
                Case Imaging.PixelFormat.Format32bppRgb
                    Return Windows.Media.PixelFormats.Bgr32
                Case Imaging.PixelFormat.Format16bppRgb555
                    Return Windows.Media.PixelFormats.Bgr555
                Case Imaging.PixelFormat.Format16bppRgb565
                    Return Windows.Media.PixelFormats.Bgr565
                Case Imaging.PixelFormat.Format32bppArgb
                    Return Windows.Media.PixelFormats.Bgra32
                Case Imaging.PixelFormat.Format32bppPArgb
                    Return Windows.Media.PixelFormats.Pbgra32
                Case Imaging.PixelFormat.Format48bppRgb
                    Return Windows.Media.PixelFormats.Rgb48
                Case Imaging.PixelFormat.Format64bppArgb
                    Return Windows.Media.PixelFormats.Rgba64
                Case Imaging.PixelFormat.Format64bppPArgb
                    Return Windows.Media.PixelFormats.Prgba64
                Case Imaging.PixelFormat.Format1bppIndexed
                    Return Windows.Media.PixelFormats.Indexed1
                Case Imaging.PixelFormat.Format4bppIndexed
                    Return Windows.Media.PixelFormats.Indexed4
                Case Imaging.PixelFormat.Format8bppIndexed
                    Return Windows.Media.PixelFormats.Indexed8
                Case CType(&H200F, Imaging.PixelFormat) ' GDI+ PixelFormat32bppCMYK
                    Return Windows.Media.PixelFormats.Cmyk32
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Dithers a GDI+ bitmap to an indexed format in two steps: it picks a palette from the
        ''' target format, then applies the chosen filter with that palette as its colour table. The
        ''' result is the new bitmap the filter returns; src is not disposed here.
        ''' </summary>
        Public Shared Function ConvertBitmapToSpecified(ByVal src As Bitmap, ByVal newPixelFormat As Imaging.PixelFormat, ByVal ditheringMethod As Dithering) As Bitmap
            ' Only the 4- and 8-bit cases use the median-cut quantizer; the 1-bit case ignores it.
            Dim quantizer = New Accord.Imaging.ColorReduction.ColorImageQuantizer(New Accord.Imaging.ColorReduction.MedianCutQuantizer)
            Dim cp() As Color = Nothing
            Dim paletteSize As Integer
            Select Case newPixelFormat
                Case Imaging.PixelFormat.Format1bppIndexed
                    paletteSize = 2
                    ' A fixed two-colour table, so 1-bit output uses only white and black whatever
                    ' colours src holds.
                    cp = {Color.White, Color.Black}
                Case Imaging.PixelFormat.Format4bppIndexed
                    paletteSize = 16
                    quantizer.ReduceColors(src, paletteSize)
                    ' CalculatePalette chooses at most paletteSize colours by median cut over
                    ' src's pixels, for example no more than 16 for a 4-bit target.
                    cp = quantizer.CalculatePalette(src, paletteSize)
                Case Imaging.PixelFormat.Format8bppIndexed
                    paletteSize = 256
                    quantizer.ReduceColors(src, paletteSize)
                    cp = quantizer.CalculatePalette(src, paletteSize)
                ' Any other target, including every non-indexed format, returns Nothing before any
                ' filtering.
                Case Else
                    Return Nothing
            End Select
            Select Case ditheringMethod
                Case Dithering.Ordered
                    Dim dither = New Accord.Imaging.ColorReduction.OrderedColorDithering
                    dither.ColorTable = cp
                    Return dither.Apply(src)
                Case Dithering.FloydSteinberg
                    Dim dither = New Accord.Imaging.ColorReduction.FloydSteinbergColorDithering
                    dither.ColorTable = cp
                    Return dither.Apply(src)
                Case Dithering.Burkes
                    Dim dither = New Accord.Imaging.ColorReduction.BurkesColorDithering
                    dither.ColorTable = cp
                    Return dither.Apply(src)
                Case Dithering.JarvisJudiceNinke
                    Dim dither = New Accord.Imaging.ColorReduction.JarvisJudiceNinkeColorDithering
                    dither.ColorTable = cp
                    Return dither.Apply(src)
                Case Dithering.Sierra
                    Dim dither = New Accord.Imaging.ColorReduction.SierraColorDithering
                    dither.ColorTable = cp
                    Return dither.Apply(src)
                Case Dithering.Stucki
                    Dim dither = New Accord.Imaging.ColorReduction.StuckiColorDithering
                    dither.ColorTable = cp
                    Return dither.Apply(src)
                ' Reached only for an integer cast to Dithering outside the six declared members.
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Runs the same pipeline for WPF images. src is copied into a WriteableBitmap, and its
        ''' back buffer is wrapped as an UnmanagedImage. The palette and filter are then chosen as
        ''' in the GDI+ overload. The dithered GDI+ bitmap is copied into a new BitmapSource that
        ''' carries src's DPI and the palette.
        ''' </summary>
        Public Shared Function ConvertBitmapToSpecified(ByVal src As Windows.Media.Imaging.BitmapSource, ByVal newPixelFormat As Windows.Media.PixelFormat, ByVal ditheringMethod As Dithering) As Windows.Media.Imaging.BitmapSource
            Dim quantizer = New Accord.Imaging.ColorReduction.ColorImageQuantizer(New Accord.Imaging.ColorReduction.MedianCutQuantizer)
            ' Sources already in one of the four BGR formats are copied directly; any other format
            ' first passes through a FormatConvertedBitmap to Bgra32, so an Rgb24 or Gray8 source
            ' becomes 32-bit Bgra.
            Dim wbmp = New Windows.Media.Imaging.WriteableBitmap(If(src.Format = Windows.Media.PixelFormats.Bgr24 OrElse src.Format = Windows.Media.PixelFormats.Bgr32 OrElse src.Format = Windows.Media.PixelFormats.Bgra32 OrElse src.Format = Windows.Media.PixelFormats.Pbgra32, src, New Windows.Media.Imaging.FormatConvertedBitmap(src, Windows.Media.PixelFormats.Bgra32, Nothing, 0)))
            Dim uimage As UnmanagedImage
            Dim cp() As Color = Nothing
            Dim paletteSize As Integer
            Try
                ' The back buffer pointer is read while the bitmap is locked. uimage keeps using
                ' that pointer after Unlock, so wbmp must remain reachable until the filters
                ' finish.
                wbmp.Lock()
                ' Formats other than the 24- and 32-bit BGR ones are first converted to Bgra32,
                ' so TranslatePixelFormat always finds a mapping.
                uimage = New Accord.Imaging.UnmanagedImage(wbmp.BackBuffer, wbmp.PixelWidth, wbmp.PixelHeight, wbmp.BackBufferStride, TranslatePixelFormat(wbmp.Format))
            Finally
                ' Unlocking in Finally releases the lock even if the UnmanagedImage constructor
                ' throws.
                wbmp.Unlock()
            End Try
            ' Palette selection mirrors the GDI+ overload, reading pixels through uimage instead
            ' of a Bitmap.
            Select Case newPixelFormat
                Case Windows.Media.PixelFormats.Indexed1
                    paletteSize = 2
                    cp = {Color.White, Color.Black}
                Case Windows.Media.PixelFormats.Indexed4
                    paletteSize = 16
                    quantizer.ReduceColors(uimage, paletteSize)
                    cp = quantizer.CalculatePalette(uimage, paletteSize)
                Case Windows.Media.PixelFormats.Indexed8
                    paletteSize = 256
                    quantizer.ReduceColors(uimage, paletteSize)
                    cp = quantizer.CalculatePalette(uimage, paletteSize)
                Case Else
                    Return Nothing
            End Select
            ' bmp stays Nothing if no dithering case matches, which skips the copy-back and falls
            ' through to the final Return Nothing.
            Dim bmp As Bitmap = Nothing
            Select Case ditheringMethod
                Case Dithering.Ordered
                    Dim dither = New Accord.Imaging.ColorReduction.OrderedColorDithering
                    dither.ColorTable = cp
                    bmp = dither.Apply(uimage)
                Case Dithering.FloydSteinberg
                    Dim dither = New Accord.Imaging.ColorReduction.FloydSteinbergColorDithering
                    dither.ColorTable = cp
                    bmp = dither.Apply(uimage)
                Case Dithering.Burkes
                    Dim dither = New Accord.Imaging.ColorReduction.BurkesColorDithering
                    dither.ColorTable = cp
                    bmp = dither.Apply(uimage)
                Case Dithering.JarvisJudiceNinke
                    Dim dither = New Accord.Imaging.ColorReduction.JarvisJudiceNinkeColorDithering
                    dither.ColorTable = cp
                    bmp = dither.Apply(uimage)
                Case Dithering.Sierra
                    Dim dither = New Accord.Imaging.ColorReduction.SierraColorDithering
                    dither.ColorTable = cp
                    bmp = dither.Apply(uimage)
                Case Dithering.Stucki
                    Dim dither = New Accord.Imaging.ColorReduction.StuckiColorDithering
                    dither.ColorTable = cp
                    bmp = dither.Apply(uimage)
            End Select
            ' Holds wbmp, and so the buffer uimage points into, reachable until every filter above
            ' has read it.
            GC.KeepAlive(wbmp)
            If bmp IsNot Nothing Then
                ' The array is sized to paletteSize. When median cut returns fewer colours, the
                ' unfilled slots keep the default Color value.
                Dim newPalette(paletteSize - 1) As Windows.Media.Color
                For i = 0 To cp.Length - 1
                    ' FromRgb sets alpha to 255, so every palette entry is opaque whatever alpha
                    ' cp holds.
                    newPalette(i) = Windows.Media.Color.FromRgb(cp(i).R, cp(i).G, cp(i).B)
                Next
                ' The bitmap is locked read-only in its own format, so Scan0 and Stride describe
                ' the filter's native layout.
                Dim bmpData As Imaging.BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
                Dim cbmp As Windows.Media.Imaging.BitmapSource
                Try
                    ' The buffer size is the row count times the absolute stride; for example, 50
                    ' rows at stride 100 give 5000 bytes. BitmapSource.Create copies these pixels,
                    ' which is why bmp can be unlocked and disposed in Finally after the return.
                    cbmp = Windows.Media.Imaging.BitmapSource.Create(bmp.Width, bmp.Height, src.DpiX, src.DpiY, TranslatePixelFormat(bmp.PixelFormat), New Windows.Media.Imaging.BitmapPalette(newPalette), bmpData.Scan0, bmpData.Height * Math.Abs(bmpData.Stride), bmpData.Stride)
                    ' If the filter output already has the requested WPF format it is returned as
                    ' is. Otherwise a FormatConvertedBitmap converts it to newPixelFormat using
                    ' the same palette.
                    If cbmp.Format = newPixelFormat Then
                        Return cbmp
                    Else
                        Return New Windows.Media.Imaging.FormatConvertedBitmap(cbmp, newPixelFormat, New Windows.Media.Imaging.BitmapPalette(newPalette), 0)
                    End If
                Finally
                    ' Guards the unlock in case LockBits returned no data.
                    If bmpData IsNot Nothing Then
                        bmp.UnlockBits(bmpData)
                    End If
                    ' The filter output is no longer needed once its pixels have been copied into
                    ' cbmp.
                    bmp.Dispose()
                End Try
            End If
            ' Reached only when bmp is Nothing, that is, when no dithering case matched.
            Return Nothing
        End Function

    End Class

End Namespace
