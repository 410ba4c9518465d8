' Counts how often each 0–255 channel value and each weighted brightness level occurs in an image,
' taken from a GDI+ Bitmap, a WPF BitmapSource or a CMSBitmapData, and draws those counts as a
' chart bitmap. Each MeasureBitmap overload resets the max fields and Brightness and makes sure
' the shared square-weight tables exist. It then picks a branch by pixel format that re-creates
' the bins of its color model, counts pixels row by row (itself or through ValteVel.MeasureColors)
' and scans the bins for the max fields. Type records which color model the last measurement used.
' CreateBitmap reads the bins afterwards, so a measurement has to run first; it scales the curves
' by the largest count in the chosen index range and keeps the result in HistogramImage.
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging
Imports System.Runtime.InteropServices
Imports RenraRia.Picture.ColorProfile.CMS
Imports RenraRia.InteropServices

Namespace RenraRia.Picture

    Partial Public Class Histogram

        ''' <summary>
        ''' Bins indexed by the 8-bit channel value, each holding how many pixels had that value.
        ''' The RGB-style branches of MeasureBitmap re-create Red, Green and Blue with ReDim, which
        ''' also zeroes them. They stay Nothing until such a branch runs, and a later CMYK
        ''' measurement leaves them as they were.
        ''' </summary>
        Public Red() As Integer
        Public Green() As Integer
        Public Blue() As Integer
        ''' <summary>
        ''' Declared with 256 bins, so unlike the other channels it is never Nothing. Every
        ''' MeasureBitmap call clears it with Array.Clear instead of re-creating it, and every color
        ''' model counts into it.
        ''' </summary>
        Public Brightness(255) As Integer
        ''' <summary>
        ''' Filled only by the CMYK branches, which re-create Cyan, Magenta, Yellow and Black
        ''' together; RGB branches leave these four arrays untouched.
        ''' </summary>
        Public Cyan() As Integer
        Public Magenta() As Integer
        Public Yellow() As Integer
        Public Black() As Integer
        ''' <summary>
        ''' Largest single bin of each channel from the last measurement. Each MeasureBitmap call
        ''' sets all eight to 0 first, and only the channels of the branch taken are recomputed, so
        ''' the maxima of the other color model read 0 afterwards. GetMax(Type) combines them.
        ''' </summary>
        Public maxRed, maxGreen, maxBlue, maxBrightness, maxCyan, maxMagenta, maxYellow, maxBlack As Integer

        ''' <summary>
        ''' Lookup tables shared by all instances and built once by SetGray. The index is a channel
        ''' value from 0 to 255, and the entry is that value squared times the channel's weight.
        ''' </summary>
        Protected Shared dRedGray(), dGreenGray(), dBlueGray() As Single

        ''' <summary>
        ''' Builds the tables only while dRedGray is Nothing, so later calls cost one check. Every
        ''' MeasureBitmap overload calls it before counting, because the pixel loops index the
        ''' tables directly.
        ''' </summary>
        Protected Shared Sub SetGray()
            If dRedGray Is Nothing Then
                ReDim dRedGray(255),
                    dGreenGray(255),
                    dBlueGray(255)
                ' Each table entry is v² × weight, so brightness is the square root of the
                ' weighted sum of squares. Example (200, 100, 50): 11960 + 5870 + 285 = 18115,
                ' whose root ≈ 134.6, rounded to 135.
                Dim cPow As Single
                For cPext As Integer = 0 To 255
                    cPow = cPext * cPext
                    dRedGray(cPext) = cPow * 0.299F
                    dGreenGray(cPext) = cPow * 0.587F
                    dBlueGray(cPext) = cPow * 0.114F
                Next
            End If
        End Sub
        ''' <summary>
        ''' Takes channel values from 0 to 255; anything outside that range indexes past the tables
        ''' and throws. It yields the same value the measuring loops add to Brightness for one
        ''' pixel: the rounded square root of the summed table entries.
        ''' </summary>
        Protected Shared Function GetGray(cR As Integer, cG As Integer, cB As Integer) As Byte
            SetGray()
            ' The weights add up to 1.0, so white gives sqrt(65025) = 255; the result is still
            ' clamped to 255.
            Return Math.Min(Math.Round(Math.Sqrt(dRedGray(cR) + dGreenGray(cG) + dBlueGray(cB)), 0), 255)
        End Function

        ''' <summary>
        ''' Stop callback for the overloads that take none. It never asks to stop, so those
        ''' measurements always run over every row.
        ''' </summary>
        Private Function NoStop() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Measures a GDI+ bitmap with no way to cancel.
        ''' </summary>
        Public Function MeasureBitmap(cBmp As Bitmap) As Boolean
            Return MeasureBitmap(cBmp, AddressOf NoStop)
        End Function

        ''' <summary>
        ''' Returns True once the bins and max fields describe cBmp. It returns False for Nothing, a
        ''' 0×0 size, a pixel format without a branch, a stop request or any exception while reading
        ''' pixels. After a False raised inside a branch, the bins may hold counts for only part of
        ''' the rows. Where funStop is used, it is invoked once per row, so a caller can cancel a
        ''' long run between rows.
        ''' </summary>
        Public Function MeasureBitmap(cBmp As Bitmap, funStop As Func(Of Boolean)) As Boolean
            Dim BmpData As BitmapData = Nothing

            ' Me.Bitmap is replaced before the Nothing check, so a call with Nothing also clears
            ' the stored reference.
            Me.Bitmap = cBmp
            Me.maxBrightness = 0
            Me.maxRed = 0
            Me.maxGreen = 0
            Me.maxBlue = 0
            Me.maxCyan = 0
            Me.maxMagenta = 0
            Me.maxYellow = 0
            Me.maxBlack = 0
            ' Brightness keeps its array and is zeroed in place, whereas the channel arrays are
            ' replaced inside each branch.
            Array.Clear(Brightness, 0, Brightness.Length)
            SetGray()

            If cBmp Is Nothing Then Return False
            Dim cRect As New Rectangle(Point.Empty, cBmp.Size)
            ' Rectangle.IsEmpty is True only when X, Y, Width and Height are all 0, so this
            ' rejects only a 0×0 size.
            If cRect.IsEmpty Then Return False

            Select Case cBmp.PixelFormat
                ' In 1555 pixels, bit 15 is the alpha bit and the other 15 bits hold three 5-bit
                ' fields. Only pixels whose alpha bit is set are counted, so fully transparent
                ' pixels add nothing to any bin.
                Case PixelFormat.Format16bppArgb1555

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    Dim nStride As Integer
                    Dim TmpPointer As IntPtr = Nothing
                    Dim pixel, shR, shG, shB As Integer
                    Dim PixelWidth, PixelHeight, PixelX As Integer
                    Dim rgbValues() As Short
                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)
                        ' LockBits can report a negative Stride for bottom-up data. The absolute
                        ' value sizes the row buffer, halved because rgbValues holds 2-byte
                        ' Shorts, while the signed Stride moves TmpPointer to the next row in
                        ' memory. Row order does not matter for counts.
                        nStride = Math.Abs(BmpData.Stride) >> 1
                        ReDim rgbValues(nStride - 1)
                        TmpPointer = BmpData.Scan0
                        PixelWidth = cRect.Width - 1

                        For PixelHeight = 0 To cRect.Height - 1
                            ' Each row is copied into a managed array before decoding. The copy
                            ' includes any padding at the end of the row, which the pixel loop
                            ' skips by stopping at PixelWidth. In this branch funStop is asked
                            ' after the copy.
                            Marshal.Copy(TmpPointer, rgbValues, 0, nStride)
                            TmpPointer += BmpData.Stride
                            pixel = 0

                            If funStop.Invoke Then Return False

                            For PixelX = 0 To PixelWidth
                                ' rgbValues is Short, so a pixel with bit 15 set turns negative
                                ' once widened to Integer. The And 32768 test still sees bit 15,
                                ' and the masks below remove the sign-extended bits above it.
                                shR = rgbValues(pixel)
                                pixel += 1
                                If (shR And 32768) <> 0 Then
                                    ' Each 5-bit field is moved to the top of a byte, giving
                                    ' multiples of 8 from 0 to 248. Example: a field of 31 gives
                                    ' (31744 >> 7) = 248, (992 >> 2) = 248 and (31 << 3) = 248. So
                                    ' only 32 of the 256 bins ever fill, and the top field value
                                    ' lands in bin 248, not 255.
                                    shB = (shR And 31744) >> 7
                                    shG = (shR And 992) >> 2
                                    shR = (shR And 31) << 3

                                    ' The high field is weighted with the red table and counted in
                                    ' Red, and the low field with the blue table and counted in
                                    ' Blue, whatever the variable names suggest. Example: all
                                    ' three fields at 31 give 248 each, and a brightness of
                                    ' sqrt(248² × 1.0) = 248.
                                    Brightness(Math.Min(CInt(Math.Sqrt(dRedGray(shB) + dGreenGray(shG) + dBlueGray(shR))), 255)) += 1
                                    Red(shB) += 1
                                    Green(shG) += 1
                                    Blue(shR) += 1
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ' A Return inside Try still runs the Finally, so the bits are unlocked on
                        ' the error path and on the stop path.
                        Return False
                    Finally
                        ' BmpData stays Nothing when LockBits itself throws, and UnlockBits is
                        ' then skipped.
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    ' Maxima are taken only after every row was counted. A stop or an error
                    ' returns before this loop and leaves the max fields at 0.
                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Same decoding as the 1555 branch, but with no alpha bit to test, so every pixel
                ' is counted and bit 15 is dropped by the masks. funStop is asked before the row
                ' copy here.
                Case PixelFormat.Format16bppRgb555

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    Dim nStride As Integer
                    Dim TmpPointer As IntPtr = Nothing
                    Dim FastPixel, pixel, shR, shG, shB As Integer
                    Dim PixelWidth, PixelHeight, PixelX As Integer
                    Dim rgbValues() As Short
                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)
                        nStride = Math.Abs(BmpData.Stride) >> 1
                        ReDim rgbValues(nStride - 1)
                        TmpPointer = BmpData.Scan0
                        PixelWidth = cRect.Width - 1

                        For PixelHeight = 0 To cRect.Height - 1

                            If funStop.Invoke Then Return False

                            Marshal.Copy(TmpPointer, rgbValues, 0, nStride)
                            TmpPointer += BmpData.Stride
                            FastPixel = 0

                            For PixelX = 0 To PixelWidth
                                pixel = rgbValues(FastPixel)
                                FastPixel += 1
                                shB = (pixel And 31744) >> 7
                                shG = (pixel And 992) >> 2
                                shR = (pixel And 31) << 3

                                Brightness(Math.Min(CInt(Math.Sqrt(dRedGray(shB) + dGreenGray(shG) + dBlueGray(shR))), 255)) += 1
                                Red(shB) += 1
                                Green(shG) += 1
                                Blue(shR) += 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    Finally
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' In 565 pixels, a 5-bit top field, a 6-bit middle field and a 5-bit bottom field
                ' share 16 bits. The middle field has one bit more, so Green can fill 64 bins in
                ' steps of 4, while Red and Blue fill 32 bins in steps of 8.
                Case PixelFormat.Format16bppRgb565

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    Dim nStride As Integer
                    Dim TmpPointer As IntPtr = Nothing
                    Dim FastPixel, pixel, shR, shG, shB As Integer
                    Dim PixelWidth, PixelHeight, PixelX As Integer
                    Dim rgbValuesB() As Byte
                    Dim rgbValues() As UShort
                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)
                        nStride = Math.Abs(BmpData.Stride) >> 1
                        ' Rows are read as bytes and then block-copied into a UShort array,
                        ' because Marshal.Copy has no UShort overload; UShort keeps pixels with
                        ' the top bit set positive. rgbValuesB holds the full absolute stride in
                        ' bytes and rgbValues half as many 2-byte elements, so the BlockCopy byte
                        ' count fits both arrays.
                        ReDim rgbValuesB(Math.Abs(BmpData.Stride) - 1)
                        ReDim rgbValues(nStride - 1)
                        TmpPointer = BmpData.Scan0
                        PixelWidth = cRect.Width - 1

                        For PixelHeight = 0 To cRect.Height - 1

                            If funStop.Invoke Then Return False

                            Marshal.Copy(TmpPointer, rgbValuesB, 0, rgbValuesB.Length)
                            Buffer.BlockCopy(rgbValuesB, 0, rgbValues, 0, rgbValuesB.Length)
                            TmpPointer += BmpData.Stride
                            FastPixel = 0

                            For PixelX = 0 To PixelWidth
                                pixel = rgbValues(FastPixel)
                                FastPixel += 1
                                ' Example: a pixel with every bit set gives (63488 >> 8) = 248 for
                                ' Red, (2016 >> 3) = 252 for Green and (31 << 3) = 248 for Blue.
                                shB = (pixel And 63488) >> 8
                                shG = (pixel And 2016) >> 3
                                shR = (pixel And 31) << 3

                                Brightness(Math.Min(CInt(Math.Sqrt(dRedGray(shB) + dGreenGray(shG) + dBlueGray(shR))), 255)) += 1
                                Red(shB) += 1
                                Green(shG) += 1
                                Blue(shR) += 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    Finally
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' 16-bit grayscale has no counting code, so the call reports failure with every
                ' max field at 0 and Type unchanged.
                Case PixelFormat.Format16bppGrayScale
                    Return False

                ' Each palette entry's brightness is computed once into TmpPalette, so the pixel
                ' loop only looks up an index instead of taking a square root per pixel.
                Case PixelFormat.Format1bppIndexed

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.Palette

                    ' TmpPalette has one slot per palette entry. Pixel indexes 0 and 1 must both
                    ' exist in it, so the palette needs at least two entries.
                    Dim TmpPalette(cBmp.Palette.Entries.Count - 1) As Integer
                    For i As Integer = 0 To TmpPalette.Length - 1
                        With cBmp.Palette.Entries(i)
                            TmpPalette(i) = Math.Min(CInt(Math.Sqrt(dRedGray(.R) + dGreenGray(.G) + dBlueGray(.B))), 255)
                        End With
                    Next

                    Dim nStride As Integer
                    Dim TmpPointer As IntPtr = Nothing
                    Dim Tmp, cColor As Integer
                    Dim PixelWidth, PixelHeight, PixelX As Integer
                    Dim tmpIdx As Integer
                    Dim rgbValuesAP() As Byte
                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)
                        ' Here the stride is in bytes at one byte per eight pixels, plus padding.
                        ' Only its absolute value sizes the buffer.
                        nStride = Math.Abs(BmpData.Stride)
                        ReDim rgbValuesAP(nStride - 1)
                        TmpPointer = BmpData.Scan0
                        PixelWidth = cRect.Width - 1

                        For PixelHeight = 0 To cRect.Height - 1

                            If funStop.Invoke Then Return False

                            Marshal.Copy(TmpPointer, rgbValuesAP, 0, nStride)
                            TmpPointer += BmpData.Stride

                            tmpIdx = 0
                            ' Each pass of this loop handles one byte, that is up to eight pixels,
                            ' and advances PixelX inside. Example with width 10 (PixelWidth 9):
                            ' byte 0 covers pixels 0–7. Byte 1 covers pixels 8 and 9, then PixelX
                            ' reaches 10 and the inner loop exits, so the six padding bits are
                            ' never counted.
                            For PixelX = 0 To PixelWidth
                                Tmp = rgbValuesAP(tmpIdx)
                                tmpIdx += 1
                                For i As Integer = 7 To 0 Step -1
                                    If PixelX > PixelWidth Then Exit For
                                    ' Bits are read from the most significant down, so the
                                    ' leftmost pixel of each group of eight is bit 7. Shift binds
                                    ' tighter than And, so this reads as (Tmp >> i) And 1 and
                                    ' gives palette index 0 or 1.
                                    cColor = Tmp >> i And 1
                                    ' Red, Green and Blue receive the components of the palette
                                    ' color, so a two-color palette fills at most two bins per
                                    ' channel.
                                    With cBmp.Palette.Entries(cColor)
                                        Red(.R) += 1
                                        Green(.G) += 1
                                        Blue(.B) += 1
                                    End With
                                    Brightness(TmpPalette(cColor)) += 1
                                    PixelX += 1
                                Next
                                ' Undoes the last increment of the inner loop, because the outer
                                ' For adds 1 itself. Without this step, one pixel per byte would
                                ' be skipped.
                                PixelX -= 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    Finally
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Palette colors are copied into plain byte arrays and their brightness is
                ' precomputed, so the pixel loop never reads cBmp.Palette. The setup reads 16
                ' entries, so it expects a palette of at least 16 colors.
                Case PixelFormat.Format4bppIndexed
                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.Palette

                    Dim TmpPalette(15) As Integer
                    Dim br(15), bg(15), bl(15) As Byte
                    Dim r, g, b As Byte
                    For i As Integer = 0 To TmpPalette.Length - 1
                        With cBmp.Palette.Entries(i)
                            r = .R
                            g = .G
                            b = .B
                        End With
                        br(i) = r
                        bg(i) = g
                        bl(i) = b
                        TmpPalette(i) = Math.Min(CInt(Math.Sqrt(dRedGray(r) + dGreenGray(g) + dBlueGray(b))), 255)
                    Next

                    Dim nStride As Integer
                    Dim TmpPointer As IntPtr = Nothing
                    Dim Tmp, cIdx As Integer
                    Dim PixelWidth, PixelHeight, PixelX As Integer
                    Dim tmpIdx As Integer
                    Dim rgbValues() As Byte
                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)
                        nStride = Math.Abs(BmpData.Stride)
                        ReDim rgbValues(nStride - 1)
                        TmpPointer = BmpData.Scan0
                        PixelWidth = cRect.Width - 1

                        For PixelHeight = 0 To cRect.Height - 1

                            If funStop.Invoke Then Return False

                            Marshal.Copy(TmpPointer, rgbValues, 0, nStride)
                            TmpPointer += BmpData.Stride

                            tmpIdx = 0
                            For PixelX = 0 To PixelWidth
                                Tmp = rgbValues(tmpIdx)
                                tmpIdx += 1
                                ' The high nibble is the left pixel and the low nibble the right
                                ' one. Example with width 3 (PixelWidth 2): byte 0 gives pixels 0
                                ' and 1. Byte 1 gives pixel 2 from its high nibble, then PixelX
                                ' equals PixelWidth and the loop exits, so the unused low nibble
                                ' is never counted.
                                cIdx = Tmp >> 4
                                Red(br(cIdx)) += 1
                                Green(bg(cIdx)) += 1
                                Blue(bl(cIdx)) += 1
                                Brightness(TmpPalette(cIdx)) += 1
                                If PixelX = PixelWidth Then Exit For
                                ' Steps past the second pixel of the byte; together with the For
                                ' step, this moves two pixels per byte.
                                PixelX += 1
                                cIdx = Tmp And 15
                                Red(br(cIdx)) += 1
                                Green(bg(cIdx)) += 1
                                Blue(bl(cIdx)) += 1
                                Brightness(TmpPalette(cIdx)) += 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    Finally
                        ' Clearing the locals in Finally only drops references; the counts already
                        ' live in the fields.
                        br = Nothing
                        bg = Nothing
                        bl = Nothing
                        TmpPalette = Nothing
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' One byte is one palette index, so the pixel loop is a direct lookup into the
                ' copied palette. The setup reads all 256 entries, before the Try, so it expects a
                ' full 256-color palette.
                Case PixelFormat.Format8bppIndexed

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.Palette

                    Dim TmpPalette(255) As Integer
                    Dim br(255), bg(255), bl(255) As Byte
                    Dim r, g, b As Byte
                    For i As Integer = 0 To TmpPalette.Length - 1
                        With cBmp.Palette.Entries(i)
                            r = .R
                            g = .G
                            b = .B
                        End With
                        br(i) = r
                        bg(i) = g
                        bl(i) = b

                        TmpPalette(i) = Math.Min(CInt(Math.Sqrt(dRedGray(r) + dGreenGray(g) + dBlueGray(b))), 255)
                    Next

                    Dim nStride As Integer
                    Dim TmpPointer As IntPtr = Nothing
                    Dim Tmp As Integer
                    Dim PixelWidth, PixelHeight, PixelX As Integer
                    Dim tmpIdx As Integer
                    Dim rgbValues() As Byte
                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)
                        nStride = Math.Abs(BmpData.Stride)
                        ReDim rgbValues(nStride - 1)
                        TmpPointer = BmpData.Scan0
                        PixelWidth = cRect.Width - 1

                        For PixelHeight = 0 To cRect.Height - 1

                            If funStop.Invoke Then Return False

                            Marshal.Copy(TmpPointer, rgbValues, 0, nStride)
                            TmpPointer += BmpData.Stride

                            tmpIdx = 0
                            For PixelX = 0 To PixelWidth
                                Tmp = rgbValues(tmpIdx)
                                tmpIdx += 1
                                Red(br(Tmp)) += 1
                                Green(bg(Tmp)) += 1
                                Blue(bl(Tmp)) += 1
                                Brightness(TmpPalette(Tmp)) += 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    Finally
                        br = Nothing
                        bl = Nothing
                        bg = Nothing
                        TmpPalette = Nothing
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    ' This loop starts at 1, so bin 0 plays no part in the maxima here, unlike in
                    ' the other GDI+ branches.
                    For i As Integer = 1 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' For this format and the wider GDI+ formats below, ValteVel.MeasureColors does
                ' the counting. It is given a description from BMPDataFromPixelFormat whose stride
                ' and buffer are replaced by those of the locked bits. funStop is not consulted in
                ' these branches, so they run to the end once started.
                Case PixelFormat.Format24bppRgb
                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)

                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.Width, cBmp.Height, cBmp.PixelFormat, Nothing)
                        ' Stride and Scan0 come from the lock, so the buffer address is valid only
                        ' until UnlockBits in the Finally; MeasureColors has to finish before
                        ' that.
                        bmpInfo.Stride = BmpData.Stride
                        bmpInfo.ImageBuffer = BmpData.Scan0

                        ' The fourth array argument is Nothing because an RGB image has no fourth
                        ' channel; the CMYK branch passes Black in that place.
                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' 32-bit data with an unused fourth byte. It is recorded as RGBX so callers can
                ' tell it from the alpha formats, although the counting call is the same.
                Case PixelFormat.Format32bppRgb
                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGBX

                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)

                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.Width, cBmp.Height, cBmp.PixelFormat, Nothing)
                        bmpInfo.Stride = BmpData.Stride
                        bmpInfo.ImageBuffer = BmpData.Scan0

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Straight and premultiplied alpha share this code; only the Type recorded
                ' differs.
                Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb
                    ReDim Red(255), Blue(255), Green(255)
                    Select Case cBmp.PixelFormat
                        Case PixelFormat.Format32bppArgb
                            _Type = ColorType.RGBA
                        Case Else
                            _Type = ColorType.RGBP
                    End Select

                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)

                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.Width, cBmp.Height, cBmp.PixelFormat, Nothing)
                        bmpInfo.Stride = BmpData.Stride
                        bmpInfo.ImageBuffer = BmpData.Scan0

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' This format number has no named PixelFormat member. The branch treats it as
                ' four-channel CMYK, re-creating Cyan, Magenta, Yellow and Black and leaving Red,
                ' Green and Blue as they were.
                Case CType(8207, PixelFormat)
                    ReDim Cyan(255), Magenta(255), Yellow(255), Black(255)
                    _Type = ColorType.CMYK

                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)

                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.Width, cBmp.Height, cBmp.PixelFormat, Nothing)
                        bmpInfo.Stride = BmpData.Stride
                        bmpInfo.ImageBuffer = BmpData.Scan0

                        ValteVel.MeasureColors(bmpInfo, Cyan, Magenta, Yellow, Black, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    ' Red, Green and Blue maxima stay at 0 in this branch.
                    For i As Integer = 0 To 255
                        maxCyan = Math.Max(Cyan(i), maxCyan)
                        maxMagenta = Math.Max(Magenta(i), maxMagenta)
                        maxYellow = Math.Max(Yellow(i), maxYellow)
                        maxBlack = Math.Max(Black(i), maxBlack)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' 16 bits per channel, yet MeasureColors receives the same 256-entry arrays used
                ' for 8-bit data.
                Case PixelFormat.Format48bppRgb
                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)

                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.Width, cBmp.Height, cBmp.PixelFormat, Nothing)
                        bmpInfo.Stride = BmpData.Stride
                        bmpInfo.ImageBuffer = BmpData.Scan0

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' As in the 32-bit alpha case, Type starts as RGBA and switches to RGBP for the
                ' premultiplied format.
                Case PixelFormat.Format64bppArgb, PixelFormat.Format64bppPArgb
                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGBA
                    If cBmp.PixelFormat = PixelFormat.Format64bppPArgb Then _Type = ColorType.RGBP

                    Try
                        BmpData = cBmp.LockBits(cRect, ImageLockMode.ReadOnly, cBmp.PixelFormat)

                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.Width, cBmp.Height, cBmp.PixelFormat, Nothing)
                        bmpInfo.Stride = BmpData.Stride
                        bmpInfo.ImageBuffer = BmpData.Scan0

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        If BmpData IsNot Nothing Then cBmp.UnlockBits(BmpData)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Any other format gets no counting, and Type keeps its value from the previous
                ' measurement.
                Case Else
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Counts a WPF BitmapSource. The 16-bit and indexed formats read one row at a time with
        ''' CopyPixels into a buffer sized for that row. The 24-bit and wider formats go through a
        ''' WriteableBitmap back buffer and ValteVel.MeasureColors, and Cmyk32 spreads its rows over
        ''' Parallel.For. It returns False in the same situations as the GDI+ overload, and funStop
        ''' is checked only in the row-by-row and Cmyk32 branches.
        ''' </summary>
        Public Function MeasureBitmap(cBmp As BitmapSource, funStop As Func(Of Boolean)) As Boolean
            Me.BitmapSource = cBmp
            Me.maxBrightness = 0
            Me.maxRed = 0
            Me.maxGreen = 0
            Me.maxBlue = 0
            Me.maxCyan = 0
            Me.maxMagenta = 0
            Me.maxYellow = 0
            Me.maxBlack = 0
            Array.Clear(Brightness, 0, Brightness.Length)
            SetGray()

            If cBmp Is Nothing Then Return False
            ' The System.Drawing Rectangle serves only for the size and the IsEmpty check; the
            ' reads themselves use Int32Rect.
            Dim cRect As New Rectangle(0, 0, cBmp.PixelWidth, cBmp.PixelHeight)
            If cRect.IsEmpty Then Return False

            Select Case cBmp.Format
                Case System.Windows.Media.PixelFormats.Bgr555

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    ' A one-row rectangle reused for every row by changing only Y, so CopyPixels
                    ' fills rgbValues with exactly that row.
                    Dim rect As New System.Windows.Int32Rect(0, 0, cBmp.PixelWidth, 1)
                    Dim shR, shG, shB As Integer
                    Dim rgbValues() As Short
                    Dim nStride, pixel As Integer
                    Try
                        ' Stride in bytes for one row of 2-byte pixels with no padding, since the
                        ' target buffer holds just this row. Example: width 100 gives 200 bytes,
                        ' matching 100 Shorts.
                        nStride = cBmp.PixelWidth << 1
                        ReDim rgbValues(cBmp.PixelWidth - 1)

                        pixel = cRect.Width - 1
                        For PixelHeight As Integer = 0 To cRect.Height - 1
                            If funStop.Invoke Then Return False
                            rect.Y = PixelHeight
                            cBmp.CopyPixels(rect, rgbValues, nStride, 0)
                            Dim i As Integer = 0

                            For PixelWidth As Integer = 0 To pixel
                                shR = rgbValues(i)
                                i += 1
                                ' Same bit layout and bin mapping as the GDI+ 555 branch, with no
                                ' alpha test, so every pixel counts.
                                shB = (shR And 31744) >> 7
                                shG = (shR And 992) >> 2
                                shR = (shR And 31) << 3

                                Brightness(Math.Min(CInt(Math.Sqrt(dRedGray(shB) + dGreenGray(shG) + dBlueGray(shR))), 255)) += 1
                                Red(shB) += 1
                                Green(shG) += 1
                                Blue(shR) += 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Mirrors the GDI+ 565 decoding. CopyPixels accepts any Array, so the UInt16
                ' buffer is filled directly, with no detour through bytes.
                Case System.Windows.Media.PixelFormats.Bgr565

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    Dim nStride, FastPixel, pixel, PixelWidth As Integer
                    Dim shR, shG, shB As Integer
                    Dim rgbValues() As UInt16
                    Try
                        nStride = cBmp.PixelWidth << 1
                        ReDim rgbValues(cBmp.PixelWidth - 1)
                        PixelWidth = cRect.Width - 1
                        Dim rect As New System.Windows.Int32Rect(0, 0, cBmp.PixelWidth, 1)

                        For PixelHeight As Integer = 0 To cRect.Height - 1

                            If funStop.Invoke Then Return False

                            rect.Y = PixelHeight
                            cBmp.CopyPixels(rect, rgbValues, nStride, 0)
                            FastPixel = 0

                            For PixelX As Integer = 0 To PixelWidth
                                pixel = rgbValues(FastPixel)
                                FastPixel += 1
                                shB = (pixel And 63488) >> 8
                                shG = (pixel And 2016) >> 3
                                shR = (pixel And 31) << 3

                                Brightness(Math.Min(CInt(Math.Sqrt(dRedGray(shB) + dGreenGray(shG) + dBlueGray(shR))), 255)) += 1
                                Red(shB) += 1
                                Green(shG) += 1
                                Blue(shR) += 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    Finally
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' 16-bit gray is not counted in this overload either.
                Case System.Windows.Media.PixelFormats.Gray16
                    Return False

                ' BlackWhite is read with no palette, so pixel value 0 counts as black and 1 as
                ' white, with brightness 0 and 255. Indexed1 uses its first two palette colors
                ' instead.
                Case System.Windows.Media.PixelFormats.Indexed1, System.Windows.Media.PixelFormats.BlackWhite

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.Palette

                    Dim TmpPalette(1) As Integer
                    If cBmp.Palette IsNot Nothing Then
                        For i As Integer = 0 To TmpPalette.Length - 1
                            With cBmp.Palette.Colors(i)
                                TmpPalette(i) = Math.Min(CInt(Math.Sqrt(dRedGray(.R) + dGreenGray(.G) + dBlueGray(.B))), 255)
                            End With
                        Next
                    Else
                        ' Index 0 keeps its default of 0, so without a palette the two brightness
                        ' bins are 0 and 255.
                        TmpPalette(1) = 255
                    End If

                    Dim nStride, Tmp, FastPixel, PixelWidth, PixelX, cColor As Integer
                    Dim rgbValues() As Byte
                    Try
                        ' Rounds the row's bit count up to whole 32-bit words and converts that to
                        ' bytes. Example: 10 pixels at 1 bit give (10 + 31) >> 5 = 1 word, and <<
                        ' 2 makes 4 bytes.
                        nStride = (((cBmp.PixelWidth * cBmp.Format.BitsPerPixel) + 31) >> 5) << 2
                        ReDim rgbValues(nStride - 1)
                        PixelWidth = cRect.Width - 1
                        Dim rect As New System.Windows.Int32Rect(0, 0, cBmp.PixelWidth, 1)

                        For PixelHeight As Integer = 0 To cRect.Height - 1

                            If funStop.Invoke Then Return False

                            rect.Y = PixelHeight
                            cBmp.CopyPixels(rect, rgbValues, nStride, 0)
                            FastPixel = 0

                            For PixelX = 0 To PixelWidth
                                Tmp = rgbValues(FastPixel)
                                FastPixel += 1
                                ' Same eight-pixels-per-byte walk as the GDI+ 1bpp branch: PixelX
                                ' is advanced inside this loop and stepped back after it.
                                For i As Integer = 7 To 0 Step -1
                                    If PixelX > PixelWidth Then Exit For
                                    cColor = Tmp >> i And 1
                                    ' Palette is tested for each pixel. Without a palette, index 1
                                    ' goes straight to the top bins instead of to a palette color.
                                    If cBmp.Palette Is Nothing Then
                                        Select Case cColor
                                            Case 0
                                                Red(0) += 1
                                                Green(0) += 1
                                                Blue(0) += 1
                                            Case 1
                                                Red(255) += 1
                                                Green(255) += 1
                                                Blue(255) += 1
                                        End Select
                                    Else
                                        With cBmp.Palette.Colors(cColor)
                                            Red(.R) += 1
                                            Green(.G) += 1
                                            Blue(.B) += 1
                                        End With
                                    End If
                                    Brightness(TmpPalette(cColor)) += 1
                                    PixelX += 1
                                Next
                                PixelX -= 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Copies the 16 palette colors into byte arrays, with the blue components going
                ' into cA. It expects at least 16 palette colors.
                Case System.Windows.Media.PixelFormats.Indexed4

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.Palette

                    Dim TmpPalette(15) As Integer
                    Dim cR(15), cG(15), cA(15) As Byte
                    For i As Integer = 0 To TmpPalette.Length - 1
                        Dim r, g, b As Byte
                        With cBmp.Palette.Colors(i)
                            r = .R
                            g = .G
                            b = .B
                        End With
                        cR(i) = r
                        cG(i) = g
                        cA(i) = b

                        TmpPalette(i) = Math.Min(CInt(Math.Sqrt(dRedGray(r) + dGreenGray(g) + dBlueGray(b))), 255)
                    Next

                    Dim nStride, Tmp, FastPixel, PixelWidth, PixelX As Integer
                    Dim _r As Integer
                    Dim rgbValues() As Byte
                    Try
                        ' Example: width 10 at 4 bits gives (40 + 31) >> 5 = 2 words, or 8 bytes,
                        ' of which the first 5 hold pixels.
                        nStride = (((cBmp.PixelWidth * cBmp.Format.BitsPerPixel) + 31) >> 5) << 2
                        ReDim rgbValues(nStride - 1)
                        PixelWidth = cRect.Width - 1
                        Dim rect As New System.Windows.Int32Rect(0, 0, cBmp.PixelWidth, 1)

                        For PixelHeight As Integer = 0 To cRect.Height - 1

                            If funStop.Invoke Then Return False

                            rect.Y = PixelHeight
                            cBmp.CopyPixels(rect, rgbValues, nStride, 0)
                            FastPixel = 0

                            For PixelX = 0 To PixelWidth
                                Tmp = rgbValues(FastPixel)
                                FastPixel += 1
                                ' High nibble first, then the low nibble unless the row ended on
                                ' the high one, as in the GDI+ 4bpp branch.
                                _r = Tmp >> 4
                                Red(cR(_r)) += 1
                                Green(cG(_r)) += 1
                                Blue(cA(_r)) += 1
                                Brightness(TmpPalette(_r)) += 1
                                If PixelX = PixelWidth Then Exit For
                                PixelX += 1
                                _r = Tmp And 15
                                Red(cR(_r)) += 1
                                Green(cG(_r)) += 1
                                Blue(cA(_r)) += 1
                                Brightness(TmpPalette(_r)) += 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    Finally
                        cR = Nothing
                        cG = Nothing
                        cA = Nothing
                        TmpPalette = Nothing
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' As in the GDI+ overload, each byte indexes the copied palette, and the max loop
                ' below again starts at bin 1.
                Case System.Windows.Media.PixelFormats.Indexed8

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.Palette

                    Dim TmpPalette(255) As Integer
                    Dim br(255), bg(255), bl(255) As Byte
                    For i As Integer = 0 To TmpPalette.Length - 1
                        Dim r, g, b As Byte
                        With cBmp.Palette.Colors(i)
                            r = .R
                            g = .G
                            b = .B
                        End With
                        br(i) = r
                        bg(i) = g
                        bl(i) = b

                        TmpPalette(i) = Math.Min(CInt(Math.Sqrt(dRedGray(r) + dGreenGray(g) + dBlueGray(b))), 255)
                    Next

                    Dim nStride, Tmp, FastPixel, PixelWidth As Integer
                    Dim rgbValues() As Byte
                    Try
                        nStride = (((cBmp.PixelWidth * cBmp.Format.BitsPerPixel) + 31) >> 5) << 2
                        ReDim rgbValues(nStride - 1)
                        PixelWidth = cRect.Width - 1
                        Dim rect As New System.Windows.Int32Rect(0, 0, cBmp.PixelWidth, 1)

                        For PixelHeight As Integer = 0 To cRect.Height - 1

                            If funStop.Invoke Then Return False

                            rect.Y = PixelHeight
                            cBmp.CopyPixels(rect, rgbValues, nStride, 0)

                            FastPixel = 0
                            For PixelX As Integer = 0 To PixelWidth
                                Tmp = rgbValues(FastPixel)
                                FastPixel += 1
                                Red(br(Tmp)) += 1
                                Green(bg(Tmp)) += 1
                                Blue(bl(Tmp)) += 1
                                Brightness(TmpPalette(Tmp)) += 1
                            Next
                        Next
                    Catch ex As Exception
                        Return False
                    Finally
                        br = Nothing
                        bl = Nothing
                        bg = Nothing
                        TmpPalette = Nothing
                    End Try

                    For i As Integer = 1 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Bgr24 and Rgb24 are both passed on with cBmp.Format, so the channel order is
                ' left to the description built by BMPDataFromPixelFormat.
                Case System.Windows.Media.PixelFormats.Bgr24, System.Windows.Media.PixelFormats.Rgb24

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    Dim tmpBmp As WriteableBitmap
                    ' A WriteableBitmap is used as it is. Any other source is copied into a new
                    ' WriteableBitmap, so that its pixels sit in a back buffer that can be locked
                    ' and read through a pointer; the copy takes memory for the whole image.
                    If TypeOf cBmp Is WriteableBitmap Then
                        tmpBmp = cBmp
                    Else
                        tmpBmp = New WriteableBitmap(cBmp)
                    End If

                    Try
                        ' Lock keeps the back buffer fixed while MeasureColors reads BackBuffer,
                        ' and the Finally unlocks it even when counting throws.
                        tmpBmp.Lock()
                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.PixelWidth, cBmp.PixelHeight, cBmp.Format, Nothing)
                        ' BackBufferStride is taken rather than a computed stride, so any row
                        ' padding of the back buffer is respected.
                        bmpInfo.Stride = tmpBmp.BackBufferStride
                        bmpInfo.ImageBuffer = tmpBmp.BackBuffer

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        tmpBmp.Unlock()
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Bgr32 has an unused fourth byte and is recorded as RGBX.
                Case System.Windows.Media.PixelFormats.Bgr32
                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGBX

                    Dim tmpBmp As WriteableBitmap
                    If TypeOf cBmp Is WriteableBitmap Then
                        tmpBmp = cBmp
                    Else
                        tmpBmp = New WriteableBitmap(cBmp)
                    End If

                    Try
                        tmpBmp.Lock()
                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.PixelWidth, cBmp.PixelHeight, cBmp.Format, Nothing)
                        bmpInfo.Stride = tmpBmp.BackBufferStride
                        bmpInfo.ImageBuffer = tmpBmp.BackBuffer

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        tmpBmp.Unlock()
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Bgra32 is recorded as RGBA and Pbgra32 as RGBP; the counting call is the same
                ' for both.
                Case System.Windows.Media.PixelFormats.Bgra32, System.Windows.Media.PixelFormats.Pbgra32
                    ReDim Red(255), Blue(255), Green(255)
                    If cBmp.Format = System.Windows.Media.PixelFormats.Bgra32 Then _Type = ColorType.RGBA Else _Type = ColorType.RGBP

                    Dim tmpBmp As WriteableBitmap
                    If TypeOf cBmp Is WriteableBitmap Then
                        tmpBmp = cBmp
                    Else
                        tmpBmp = New WriteableBitmap(cBmp)
                    End If

                    Try
                        tmpBmp.Lock()
                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.PixelWidth, cBmp.PixelHeight, cBmp.Format, Nothing)
                        bmpInfo.Stride = tmpBmp.BackBufferStride
                        bmpInfo.ImageBuffer = tmpBmp.BackBuffer

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        tmpBmp.Unlock()
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' 16 bits per channel, still counted into 256 bins per channel.
                Case System.Windows.Media.PixelFormats.Rgb48
                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    Dim tmpBmp As WriteableBitmap
                    If TypeOf cBmp Is WriteableBitmap Then
                        tmpBmp = cBmp
                    Else
                        tmpBmp = New WriteableBitmap(cBmp)
                    End If

                    Try
                        tmpBmp.Lock()
                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.PixelWidth, cBmp.PixelHeight, cBmp.Format, Nothing)
                        bmpInfo.Stride = tmpBmp.BackBufferStride
                        bmpInfo.ImageBuffer = tmpBmp.BackBuffer

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        tmpBmp.Unlock()
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Rgba64 is recorded as RGBA and Prgba64 as RGBP.
                Case System.Windows.Media.PixelFormats.Rgba64, System.Windows.Media.PixelFormats.Prgba64
                    ReDim Red(255), Blue(255), Green(255)
                    If cBmp.Format = System.Windows.Media.PixelFormats.Rgba64 Then _Type = ColorType.RGBA Else _Type = ColorType.RGBP

                    Dim tmpBmp As WriteableBitmap
                    If TypeOf cBmp Is WriteableBitmap Then
                        tmpBmp = cBmp
                    Else
                        tmpBmp = New WriteableBitmap(cBmp)
                    End If

                    Try
                        tmpBmp.Lock()
                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.PixelWidth, cBmp.PixelHeight, cBmp.Format, Nothing)
                        bmpInfo.Stride = tmpBmp.BackBufferStride
                        bmpInfo.ImageBuffer = tmpBmp.BackBuffer

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        tmpBmp.Unlock()
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Rows are spread over Parallel.For. Each row is counted into its own arrays and
                ' merged afterwards, and each task copies its row from cBmp.
                Case System.Windows.Media.PixelFormats.Cmyk32
                    ReDim Cyan(255), Magenta(255), Yellow(255), Black(255)
                    _Type = ColorType.CMYK

                    Dim tmpBmp As WriteableBitmap
                    If TypeOf cBmp Is WriteableBitmap Then
                        tmpBmp = cBmp
                    Else
                        tmpBmp = New WriteableBitmap(cBmp)
                    End If

                    ' Example: width 100 at 32 bits gives (3200 + 31) >> 5 = 100 words, a row
                    ' buffer of 400 bytes.
                    Dim nStride As Integer = (((cBmp.PixelWidth * cBmp.Format.BitsPerPixel) + 31) >> 5) << 2
                    Dim objLock As New Object
                    Dim rowFailed As Boolean = False
                    ' Runs once per row on pool threads. Each row gets its own buffer and local
                    ' counts, which are merged into the shared arrays under objLock, because
                    ' several threads adding to the same bins without the lock would lose counts.
                    ' A row that throws is left out, and the method then returns False. CopyPixels
                    ' runs off the owning thread here, so cBmp has to be usable from other
                    ' threads, for example frozen.
                    Dim fun As Action(Of Integer) = Sub(i)
                                                        ' After a stop request, every row that starts
                                                        ' returns at once; rows already running finish and
                                                        ' are merged.
                                                        If funStop.Invoke Then Exit Sub
                                                        Dim rgbValues(nStride - 1) As Byte
                                                        ' Height 1, so each task describes only its own row
                                                        ' to MeasureColors.
                                                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.PixelWidth, 1, cBmp.Format, Nothing)
                                                        ' The array is pinned so its address stays fixed
                                                        ' while MeasureColors reads it through ImageBuffer.
                                                        ' Free in the Finally releases the pin on every
                                                        ' path.
                                                        Dim hndl As GCHandle = GCHandle.Alloc(rgbValues, GCHandleType.Pinned)
                                                        Dim rect As New System.Windows.Int32Rect(0, i, cBmp.PixelWidth, 1)
                                                        Dim _Cyan(255) As Integer, _Magenta(255) As Integer, _Yellow(255) As Integer, _Black(255) As Integer, _Brightness(255) As Integer
                                                        Try
                                                            Dim PtrInt As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(rgbValues, 0)
                                                            bmpInfo.Stride = nStride
                                                            bmpInfo.ImageBuffer = PtrInt
                                                            rect.Y = i
                                                            cBmp.CopyPixels(rect, rgbValues, nStride, 0)

                                                            ValteVel.MeasureColors(bmpInfo, _Cyan, _Magenta, _Yellow, _Black, _Brightness)

                                                            SyncLock objLock
                                                                For ia As Integer = 0 To 255
                                                                    Cyan(ia) += _Cyan(ia)
                                                                    Magenta(ia) += _Magenta(ia)
                                                                    Yellow(ia) += _Yellow(ia)
                                                                    Black(ia) += _Black(ia)
                                                                    Brightness(ia) += _Brightness(ia)
                                                                Next
                                                            End SyncLock
                                                        Catch ex As Exception
                                                            rowFailed = True
                                                            Exit Sub
                                                        Finally
                                                            hndl.Free()
                                                        End Try
                                                    End Sub

                    ' Parallel.For returns only after every row's task has ended, so the checks
                    ' and the max loop below see all merged counts.
                    System.Threading.Tasks.Parallel.For(0, cBmp.PixelHeight, fun)
                    ' funStop is asked again because rows that saw a stop request returned without
                    ' failing; a stop during the run therefore also gives False.
                    If rowFailed OrElse funStop.Invoke Then Return False

                    For i As Integer = 0 To 255
                        maxCyan = Math.Max(Cyan(i), maxCyan)
                        maxMagenta = Math.Max(Magenta(i), maxMagenta)
                        maxYellow = Math.Max(Yellow(i), maxYellow)
                        maxBlack = Math.Max(Black(i), maxBlack)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                Case Else
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Measures a CMSBitmapData with no way to cancel.
        ''' </summary>
        Public Function MeasureBitmap(cBmp As CMSBitmapData) As Boolean
            Return MeasureBitmap(cBmp, AddressOf NoStop)
        End Function

        ''' <summary>
        ''' Counts a CMSBitmapData. Its PixelFormat is a plain number matched against three groups
        ''' of four codes: the first group is counted as RGB, the second as RGBA and the third as
        ''' CMYK. Only the CMYK group checks funStop, once per row; the other two count in a single
        ''' MeasureColors call.
        ''' </summary>
        Public Function MeasureBitmap(cBmp As CMSBitmapData, funStop As Func(Of Boolean)) As Boolean
            ' From here on, Me.BitmapData is the same object as cBmp, which is why the RGB and
            ' RGBA branches can lock through the field.
            Me.BitmapData = cBmp
            Me.maxBrightness = 0
            Me.maxRed = 0
            Me.maxGreen = 0
            Me.maxBlue = 0
            Me.maxCyan = 0
            Me.maxMagenta = 0
            Me.maxYellow = 0
            Me.maxBlack = 0
            Array.Clear(Brightness, 0, Brightness.Length)
            SetGray()

            If cBmp Is Nothing Then Return False

            Select Case cBmp.PixelFormat
                ' These four codes are counted as RGB without alpha.
                Case 263193, 262169, 263194, 262170

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGB

                    Dim hndl As GCHandle
                    Try
                        ' Lock returns a GCHandle that must be handed back to Unlock; the buffer
                        ' at Scan0 is read only between the two calls.
                        hndl = BitmapData.Lock()
                        ' This overload of BMPDataFromPixelFormat takes the numeric format without
                        ' the extra argument used on the GDI+ and WPF paths.
                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.Width, cBmp.Height, cBmp.PixelFormat)
                        bmpInfo.Stride = cBmp.Stride
                        bmpInfo.ImageBuffer = cBmp.Scan0

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        BitmapData.Unlock(hndl)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Four codes counted as RGBA. Type is RGBA for every one of them, and no
                ' premultiplied variant is set here.
                Case 279705, 262297, 279706, 262298

                    ReDim Red(255), Blue(255), Green(255)
                    _Type = ColorType.RGBA

                    Dim hndl As GCHandle
                    Try
                        hndl = BitmapData.Lock()
                        Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.Width, cBmp.Height, cBmp.PixelFormat)
                        bmpInfo.Stride = cBmp.Stride
                        bmpInfo.ImageBuffer = cBmp.Scan0

                        ValteVel.MeasureColors(bmpInfo, Red, Green, Blue, Nothing, Brightness)
                    Catch ex As Exception
                        Return False
                    Finally
                        BitmapData.Unlock(hndl)
                    End Try

                    For i As Integer = 0 To 255
                        maxRed = Math.Max(Red(i), maxRed)
                        maxGreen = Math.Max(Green(i), maxGreen)
                        maxBlue = Math.Max(Blue(i), maxBlue)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                ' Four codes counted as CMYK, in parallel by row and straight from the locked
                ' buffer, with no per-row copy such as the WPF Cmyk32 branch makes.
                Case 393249, 393250, 401441, 401442

                    ReDim Cyan(255), Magenta(255), Yellow(255), Black(255)
                    _Type = ColorType.CMYK

                    Dim nStride As Integer = cBmp.Stride
                    Dim objLock As New Object
                    Dim rowFailed As Boolean = False
                    Dim hndl As GCHandle
                    Try
                        ' The lock is held across the whole Parallel.For and released in the
                        ' Finally after every row is done, so all tasks read a fixed buffer.
                        hndl = cBmp.Lock()
                        Dim fun As Action(Of Integer) = Sub(i)
                                                            If funStop.Invoke Then Exit Sub
                                                            Dim bmpInfo As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(cBmp.Width, 1, cBmp.PixelFormat)
                                                            Dim _cyan(255) As Integer, _magenta(255) As Integer, _yellow(255) As Integer, _black(255) As Integer, _brightness(255) As Integer
                                                            Try
                                                                bmpInfo.Stride = nStride
                                                                ' cBmp.Scan0(i) supplies the address for row i, so
                                                                ' with height 1 and the shared stride, each task
                                                                ' reads only its own row.
                                                                bmpInfo.ImageBuffer = cBmp.Scan0(i)
                                                                ValteVel.MeasureColors(bmpInfo, _cyan, _magenta, _yellow, _black, _brightness)

                                                                ' Each bin of the shared arrays is read and written
                                                                ' by several tasks, so the merge runs under the
                                                                ' lock.
                                                                SyncLock objLock
                                                                    For ip As Integer = 0 To 255
                                                                        Cyan(ip) += _cyan(ip)
                                                                        Magenta(ip) += _magenta(ip)
                                                                        Yellow(ip) += _yellow(ip)
                                                                        Black(ip) += _black(ip)
                                                                        Brightness(ip) += _brightness(ip)
                                                                    Next
                                                                End SyncLock
                                                            Catch ex As Exception
                                                                ' A failing row is dropped. The other rows still
                                                                ' count, and the method then returns False.
                                                                rowFailed = True
                                                                Exit Sub
                                                            End Try
                                                        End Sub

                        ' Blocks until every row has ended; only then does the Finally unlock.
                        System.Threading.Tasks.Parallel.For(0, cBmp.Height, fun)
                    Finally
                        cBmp.Unlock(hndl)
                    End Try
                    ' False when any row threw or the caller asked to stop; the counts gathered so
                    ' far stay in the arrays.
                    If rowFailed OrElse funStop.Invoke Then Return False

                    For i As Integer = 0 To 255
                        maxCyan = Math.Max(Cyan(i), maxCyan)
                        maxMagenta = Math.Max(Magenta(i), maxMagenta)
                        maxYellow = Math.Max(Yellow(i), maxYellow)
                        maxBlack = Math.Max(Black(i), maxBlack)
                        maxBrightness = Math.Max(Brightness(i), maxBrightness)
                    Next

                    Return True

                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' R comes from cyan, B from magenta and G from yellow, each as 255 × (1 − ink) × (1 −
        ''' black), truncated. With every input 0, all three outputs are 255.
        ''' </summary>
        Private Sub ConvertCMYK2RGB(ByVal cyan As Byte, _
                              ByVal magenta As Byte, _
                              ByVal yellow As Byte, _
                              ByVal black As Byte, _
                              ByRef R As Byte, _
                              ByRef G As Byte, _
                              ByRef B As Byte)

            R = System.Convert.ToByte(Math.Truncate(255 * (1 - cyan) * (1 - (black))))
            B = System.Convert.ToByte(Math.Truncate(255 * (1 - magenta) * (1 - (black))))
            G = System.Convert.ToByte(Math.Truncate(255 * (1 - yellow) * (1 - (black))))

        End Sub

        ''' <summary>
        ''' Turns 0–255 ink values into RGB with 255 × (1 − ink/255) × (1 − K/255), truncates each
        ''' to a byte and applies the same weighted root as the RGB GetGray. Example: C = 255 and M
        ''' = Y = K = 0 give R = 0 and G = B = 255, so sqrt(65025 × 0.701) ≈ 213.5, returned as 214.
        ''' Full black ink, K = 255, makes every component 0 and the result 0.
        ''' </summary>
        Protected Shared Function GetGray(cR As Integer, cG As Integer, cB As Integer, cK As Integer) As Byte
            SetGray()
            Return Math.Min(Math.Round(Math.Sqrt( _
                             dRedGray(CByte(Math.Truncate(255.0F * (1 - cR / 255.0F) * (1 - (cK / 255.0F))))) +
                             dGreenGray(CByte(Math.Truncate(255.0F * (1 - cG / 255.0F) * (1 - (cK / 255.0F))))) +
                             dBlueGray(CByte(Math.Truncate(255.0F * (1 - cB / 255.0F) * (1 - (cK / 255.0F)))))) _
                            , 0), 255)
        End Function

        ''' <summary>
        ''' Channel selection for drawing, combinable as flags. Each single channel has its own bit,
        ''' and the named combinations are unions of those bits. All sets every one of the low 16
        ''' bits, so it selects every channel.
        ''' </summary>
        <Flags>
        Public Enum HistogrammType
            Brightness = 1
            Red = 2
            Green = 4
            Blue = 8
            Cyan = 16
            Magenta = 32
            Yellow = 64
            Black = 128
            ''' <summary>
            ''' Selects nothing: GetMax then returns 0, and the plain drawing path draws no curve.
            ''' </summary>
            None = 0
            RGB = Red Or Green Or Blue
            RGBI = RGB Or Brightness
            CMY = Cyan Or Magenta Or Yellow '112
            CMYI = CMY Or Brightness '113
            CMYK = CMY Or Black '240
            CMYKI = CMYK Or Brightness '241
            All = 65535
        End Enum

        ''' <summary>
        ''' Color model of the last measurement, set by each MeasureBitmap branch before counting. A
        ''' call that returns before reaching a branch leaves it unchanged.
        ''' </summary>
        Public Enum ColorType
            RGB
            RGBA
            RGBP
            RGBX
            CMYK
            Gray
            Palette
        End Enum

        ''' <summary>
        ''' Source of the last GDI+ measurement. It is set at the start of that MeasureBitmap
        ''' overload, even when the call then fails.
        ''' </summary>
        Public Bitmap As Bitmap
        ' Object, not BitmapSource: a field of a WPF type keeps the class from loading where WPF is missing (Mono).
        Public BitmapSource As Object
        ''' <summary>
        ''' Source of the last CMSBitmapData measurement; the RGB and RGBA branches lock and unlock
        ''' through this field.
        ''' </summary>
        Public BitmapData As CMSBitmapData
        ''' <summary>
        ''' Result of the last CreateBitmap call, the same object that call returned.
        ''' </summary>
        Public HistogramImage As Bitmap

        ''' <summary>
        ''' Starts as RGB, so Type reads RGB before any measurement.
        ''' </summary>
        Protected _Type As ColorType = ColorType.RGB
        Public ReadOnly Property Type As ColorType
            Get
                Return _Type
            End Get
        End Property

        ''' <summary>
        ''' Largest of the stored max fields of the selected channels. Example: Red Or Brightness
        ''' with maxRed 500 and maxBrightness 800 gives 800. These are whole-range maxima from the
        ''' last measurement; CreateBitmap uses the range overload instead.
        ''' </summary>
        Private Function GetMax(Type As HistogrammType) As Integer
            Dim AMax As Integer
            If (Type And HistogrammType.Brightness) <> 0 Then
                AMax = Math.Max(AMax, maxBrightness)
            End If
            If (Type And HistogrammType.Red) <> 0 Then
                AMax = Math.Max(AMax, maxRed)
            End If
            If (Type And HistogrammType.Green) <> 0 Then
                AMax = Math.Max(AMax, maxGreen)
            End If
            If (Type And HistogrammType.Blue) <> 0 Then
                AMax = Math.Max(AMax, maxBlue)
            End If
            If (Type And HistogrammType.Cyan) <> 0 Then
                AMax = Math.Max(AMax, maxCyan)
            End If
            If (Type And HistogrammType.Magenta) <> 0 Then
                AMax = Math.Max(AMax, maxMagenta)
            End If
            If (Type And HistogrammType.Yellow) <> 0 Then
                AMax = Math.Max(AMax, maxYellow)
            End If
            If (Type And HistogrammType.Black) <> 0 Then
                AMax = Math.Max(AMax, maxBlack)
            End If
            Return AMax
        End Function

        ''' <summary>
        ''' Scans the bins from startIdx to endIdx inclusive for each selected channel that has an
        ''' array, and returns the single largest count. The indexes must lie in 0..255; if startIdx
        ''' is greater than endIdx, no loop runs and the result is 0. CreateBitmap uses the result
        ''' as the scale maximum for every curve it draws.
        ''' </summary>
        Private Function GetMax(Type As HistogrammType, startIdx As Integer, endIdx As Integer) As Integer
            Dim AMax As Integer
            If (Type And HistogrammType.Brightness) <> 0 AndAlso Brightness IsNot Nothing Then
                For i As Integer = startIdx To endIdx
                    AMax = Math.Max(AMax, Brightness(i))
                Next
            End If
            If (Type And HistogrammType.Red) <> 0 AndAlso Red IsNot Nothing Then
                For i As Integer = startIdx To endIdx
                    AMax = Math.Max(AMax, Red(i))
                Next
            End If
            If (Type And HistogrammType.Green) <> 0 AndAlso Green IsNot Nothing Then
                For i As Integer = startIdx To endIdx
                    AMax = Math.Max(AMax, Green(i))
                Next
            End If
            If (Type And HistogrammType.Blue) <> 0 AndAlso Blue IsNot Nothing Then
                For i As Integer = startIdx To endIdx
                    AMax = Math.Max(AMax, Blue(i))
                Next
            End If
            If (Type And HistogrammType.Cyan) <> 0 AndAlso Cyan IsNot Nothing Then
                For i As Integer = startIdx To endIdx
                    AMax = Math.Max(AMax, Cyan(i))
                Next
            End If
            If (Type And HistogrammType.Magenta) <> 0 AndAlso Magenta IsNot Nothing Then
                For i As Integer = startIdx To endIdx
                    AMax = Math.Max(AMax, Magenta(i))
                Next
            End If
            If (Type And HistogrammType.Yellow) <> 0 AndAlso Yellow IsNot Nothing Then
                For i As Integer = startIdx To endIdx
                    AMax = Math.Max(AMax, Yellow(i))
                Next
            End If
            If (Type And HistogrammType.Black) <> 0 AndAlso Black IsNot Nothing Then
                For i As Integer = startIdx To endIdx
                    AMax = Math.Max(AMax, Black(i))
                Next
            End If
            Return AMax
        End Function

        ''' <summary>
        ''' Counts how many selected channels have a non-empty bin array. Example: RGB with all
        ''' three arrays present gives 3, and Brightness alone gives 1, since Brightness always
        ''' exists. CreateBitmap only checks whether the count is exactly 1.
        ''' </summary>
        Private Function GetRealDivider(Type As HistogrammType) As Integer
            Dim TmpValue As Integer = 0
            If (Type And HistogrammType.Brightness) <> 0 Then
                If Brightness IsNot Nothing AndAlso Brightness.Length > 0 Then
                    TmpValue += 1
                End If
            End If
            If (Type And HistogrammType.Red) <> 0 Then
                If Red IsNot Nothing AndAlso Red.Length > 0 Then
                    TmpValue += 1
                End If
            End If
            If (Type And HistogrammType.Green) <> 0 Then
                If Green IsNot Nothing AndAlso Green.Length > 0 Then
                    TmpValue += 1
                End If
            End If
            If (Type And HistogrammType.Blue) <> 0 Then
                If Blue IsNot Nothing AndAlso Blue.Length > 0 Then
                    TmpValue += 1
                End If
            End If
            If (Type And HistogrammType.Cyan) <> 0 Then
                If Cyan IsNot Nothing AndAlso Cyan.Length > 0 Then
                    TmpValue += 1
                End If
            End If
            If (Type And HistogrammType.Magenta) <> 0 Then
                If Magenta IsNot Nothing AndAlso Magenta.Length > 0 Then
                    TmpValue += 1
                End If
            End If
            If (Type And HistogrammType.Yellow) <> 0 Then
                If Yellow IsNot Nothing AndAlso Yellow.Length > 0 Then
                    TmpValue += 1
                End If
            End If
            If (Type And HistogrammType.Black) <> 0 Then
                If Black IsNot Nothing AndAlso Black.Length > 0 Then
                    TmpValue += 1
                End If
            End If

            Return TmpValue
        End Function

        Private Sub DrawGraphic(ByVal e As Graphics, aClr As Color, ByVal DrawArray() As PointF, Fill As Boolean)
            If DrawArray Is Nothing Then Exit Sub
            If Fill Then
                Dim hatchBrush As Brush = Nothing
                Try
                    hatchBrush = New SolidBrush(aClr)
                    e.FillClosedCurve(hatchBrush, DrawArray)
                Catch
                Finally
                    hatchBrush.Dispose()
                End Try
            Else
                Dim aPen As Pen = Nothing
                Try
                    aPen = New System.Drawing.Pen(aClr, 1.5F)
                    e.DrawCurve(aPen, DrawArray)
                Catch
                Finally
                    aPen.Dispose()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Draws the selected channels from bin startIdx to endIdx into a Width × Height image over
        ''' backColor, in one of three layouts. Red, Green and Blue without Brightness are merged by
        ''' color layers. All four CMYK channels without Brightness get the CMYK layering. Any other
        ''' selection draws each channel on its own, filled when only one channel is selected and
        ''' outlined otherwise.
        ''' </summary>
        Public Function CreateBitmap(Width As Integer, Height As Integer, backColor As Color, Type As HistogrammType, startIdx As Integer, endIdx As Integer) As Bitmap
            Dim TmpBmp As New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
            Dim amax As Integer = GetMax(Type, startIdx, endIdx)
            ' isM is True only when a single channel is selected, for example Red alone. With Red
            ' Or Green it is False, so the colored channels are outlined and overlapping curves
            ' both remain visible; Brightness is filled in any case.
            Dim isM As Boolean = GetRealDivider(Type) = 1

            ' Type And 15 keeps the Brightness, Red, Green and Blue bits, and 14 means Red, Green
            ' and Blue set with Brightness clear; the CMYK bits do not affect this test. Red must
            ' exist, so an RGB measurement has to have run.
            If (Type And 15) = 14 AndAlso Red IsNot Nothing Then
                Using g As Graphics = Graphics.FromImage(TmpBmp)
                    g.Clear(Color.Black)
                End Using

                ' Each channel is filled alone on this black scratch bitmap and then merged into
                ' one color layer of TmpBmp through ValteVel.InCopy with an OR link, so the three
                ' fills share one image instead of painting over each other.
                Using TmpBmp2 As New Bitmap(Width, Height, PixelFormat.Format24bppRgb)
                    Dim cRect As New Rectangle(Point.Empty, TmpBmp.Size)
                    Using g2 As Graphics = Graphics.FromImage(TmpBmp2)
                        DrawGraphic(g2, Color.Red, CreateChartArray(Width, Height, Red, amax, True, startIdx, endIdx), True)
                        g2.Flush()
                        ValteVel.InCopy(TmpBmp, cRect, TmpBmp2, cRect, ValteVel.LayerType.Red, ValteVel.PixelLink.OR)

                        ' The scratch is cleared between channels, so each merge sees only the
                        ' channel just drawn.
                        g2.Clear(Color.Black)
                        DrawGraphic(g2, Color.FromArgb(0, 255, 0), CreateChartArray(Width, Height, Green, amax, True, startIdx, endIdx), True)
                        g2.Flush()
                        ValteVel.InCopy(TmpBmp, cRect, TmpBmp2, cRect, ValteVel.LayerType.Green, ValteVel.PixelLink.OR)

                        g2.Clear(Color.Black)
                        DrawGraphic(g2, Color.Blue, CreateChartArray(Width, Height, Blue, amax, True, startIdx, endIdx), True)
                        g2.Flush()
                        ValteVel.InCopy(TmpBmp, cRect, TmpBmp2, cRect, ValteVel.LayerType.Blue, ValteVel.PixelLink.OR)
                    End Using
                End Using

                ' The black background becomes transparent, which lets backColor show through in
                ' the final image.
                TmpBmp.MakeTransparent(Color.Black)

            ElseIf (Type And 241) = 240 AndAlso Cyan IsNot Nothing Then
                ' Reached when Type And 241 is 240: Cyan, Magenta, Yellow and Black set with
                ' Brightness clear. Cyan, Magenta and Yellow are filled in red, green and blue and
                ' merged into those layers. The scratch is not cleared between them, so each merge
                ' also carries the earlier fills.
                Using g As Graphics = Graphics.FromImage(TmpBmp)
                    g.Clear(Color.Black)
                    Using TmpBmp2 As New Bitmap(Width, Height, PixelFormat.Format24bppRgb)
                        Dim cRect As New Rectangle(Point.Empty, TmpBmp.Size)
                        Using g2 As Graphics = Graphics.FromImage(TmpBmp2)
                            DrawGraphic(g2, Color.Red, CreateChartArray(Width, Height, Cyan, amax, True, startIdx, endIdx), True)
                            g2.Flush()
                            ValteVel.InCopy(TmpBmp, cRect, TmpBmp2, cRect, ValteVel.LayerType.Red, ValteVel.PixelLink.OR)

                            DrawGraphic(g2, Color.Green, CreateChartArray(Width, Height, Magenta, amax, True, startIdx, endIdx), True)
                            g2.Flush()
                            ValteVel.InCopy(TmpBmp, cRect, TmpBmp2, cRect, ValteVel.LayerType.Green, ValteVel.PixelLink.OR)

                            DrawGraphic(g2, Color.Blue, CreateChartArray(Width, Height, Yellow, amax, True, startIdx, endIdx), True)
                            g2.Flush()
                            ValteVel.InCopy(TmpBmp, cRect, TmpBmp2, cRect, ValteVel.LayerType.Blue, ValteVel.PixelLink.OR)

                            ' The scratch is then made white and XOR-merged into all three layers
                            ' of TmpBmp. After this step, white rather than black is treated as
                            ' the background color.
                            g2.Clear(Color.White)
                            g2.Flush()
                            ValteVel.InCopy(TmpBmp, cRect, TmpBmp2, cRect, ValteVel.LayerType.Red Or ValteVel.LayerType.Green Or ValteVel.LayerType.Blue, ValteVel.PixelLink.XOR)

                            ' Black is drawn straight onto TmpBmp in half-transparent black after
                            ' the XOR step, so that step does not touch it.
                            DrawGraphic(g, Color.FromArgb(128, Color.Black), CreateChartArray(Width, Height, Black, amax, True, startIdx, endIdx), True)
                            g.Flush()
                        End Using
                    End Using

                End Using

                ' The white background becomes transparent, so backColor shows in the final image.
                TmpBmp.MakeTransparent(Color.White)

            Else
                ' Each selected channel is drawn onto a transparent bitmap in a fixed order.
                Using g As Graphics = Graphics.FromImage(TmpBmp)
                    g.Clear(Color.Transparent)

                    ' Brightness comes first and is always filled, in light gray, so the colored
                    ' channels drawn later lie on top of it.
                    If (Type And HistogrammType.Brightness) <> 0 Then
                        DrawGraphic(g, Color.LightGray, CreateChartArray(Width, Height, Brightness, amax, True, startIdx, endIdx), True)
                    End If
                    If (Type And HistogrammType.Red) <> 0 Then
                        DrawGraphic(g, Color.Red, CreateChartArray(Width, Height, Red, amax, isM, startIdx, endIdx), isM)
                    End If
                    If (Type And HistogrammType.Green) <> 0 Then
                        DrawGraphic(g, Color.LimeGreen, CreateChartArray(Width, Height, Green, amax, isM, startIdx, endIdx), isM)
                    End If
                    If (Type And HistogrammType.Blue) <> 0 Then
                        DrawGraphic(g, Color.DodgerBlue, CreateChartArray(Width, Height, Blue, amax, isM, startIdx, endIdx), isM)
                    End If

                    If (Type And HistogrammType.Cyan) <> 0 Then
                        DrawGraphic(g, Color.Cyan, CreateChartArray(Width, Height, Cyan, amax, isM, startIdx, endIdx), isM)
                    End If
                    If (Type And HistogrammType.Magenta) <> 0 Then
                        DrawGraphic(g, Color.Magenta, CreateChartArray(Width, Height, Magenta, amax, isM, startIdx, endIdx), isM)
                    End If
                    If (Type And HistogrammType.Yellow) <> 0 Then
                        DrawGraphic(g, Color.Yellow, CreateChartArray(Width, Height, Yellow, amax, isM, startIdx, endIdx), isM)
                    End If
                    If (Type And HistogrammType.Black) <> 0 Then
                        DrawGraphic(g, Color.Black, CreateChartArray(Width, Height, Black, amax, isM, startIdx, endIdx), isM)
                    End If

                    g.Flush()
                End Using
            End If

            ' The final image is 24-bit, so the transparency in TmpBmp is resolved here against
            ' backColor. The previous HistogramImage is replaced by a new bitmap.
            Me.HistogramImage = New Bitmap(Width, Height, PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(Me.HistogramImage)
                g.Clear(backColor)
                g.DrawImageUnscaled(TmpBmp, 0, 0)
            End Using

            ' TmpBmp is only a working surface; the image that is kept and returned is the one in
            ' HistogramImage.
            TmpBmp.Dispose()
            Return Me.HistogramImage
        End Function

    End Class

End Namespace
