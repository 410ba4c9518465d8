' Pulls single colour or alpha channels out of GDI+ bitmaps into new 8 bpp indexed images, splits
' one image into red, green and blue images, and copies chosen channels from a region of one
' bitmap into a region of another. Every routine follows the same path: lock the bitmaps with
' LockBits, copy one scan line at a time into managed byte arrays with Marshal.Copy, move bytes
' between pixel offsets, copy the row back, and unlock in a Finally block. The Shared functions
' keep no state between calls, and none of them reads the instance field. LayerType picks which
' channels InCopy handles, and PixelLink picks how InCopy merges them into the target.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture
    ''' <summary>
    ''' Holds a bitmap reference for instances, while all of the channel work is done by Shared
    ''' functions that take their bitmaps as arguments.
    ''' </summary>
    Public Class Layer
        ''' <summary>
        ''' Bit flags that callers combine with Or to choose channels for InCopy, which tests only
        ''' the Transparency, Red, Green and Blue bits.
        ''' </summary>
        <Flags>
        Enum LayerType As Integer
            None = 0
            Transparency = 1
            Red = 2
            Green = 4
            Blue = 8
            Cyan = 16
            Magenta = 32
            Yellow = 64
            Black = 128
        End Enum

        ''' <summary>
        ''' Chooses how InCopy merges source channel values into the target. SET replaces the bits,
        ''' and OR, XOR and AND combine them bitwise. InCopy matches these values exactly, so a
        ''' combined value such as 3 matches no case, and the target row is written back just as it
        ''' was read.
        ''' </summary>
        Enum PixelLink As Integer
            [SET] = 0
            [OR] = &H1
            [XOR] = &H2
            [AND] = &H4
        End Enum

        ''' <summary>
        ''' Set only by the constructor, and open to derived classes.
        ''' </summary>
        Protected _Bitmap As Bitmap
        ''' <summary>
        ''' Stores the reference it is given; the bitmap itself is not cloned, so the caller and
        ''' this instance share one object.
        ''' </summary>
        Sub New(Source As Bitmap)
            _Bitmap = Source
        End Sub

        ''' <summary>
        ''' Returns a new 8 bpp indexed image with Source's size and resolution, in which each byte is
        ''' the red value of the source pixel. Returns Nothing when Source is Nothing. Source is locked
        ''' ReadOnly, and formats other than 32 bpp are read as 24 bpp RGB. The caller owns the returned bitmap.
        ''' </summary>
        Public Shared Function RedLayer(Source As Bitmap) As Bitmap
            ' Returns before any bitmap is created, so nothing has to be cleaned up.
            If Source Is Nothing Then Return Nothing

            ' Has the same width and height as Source, so output row y and column x line up with
            ' source row y and column x.
            Dim temp As New Bitmap(Source.Width, Source.Height, PixelFormat.Format8bppIndexed)
            Dim pal As ColorPalette = temp.Palette
            ' An 8 bpp palette has 256 entries, so entry i is red intensity i and every stored
            ' byte displays as its own red value.
            For i As Integer = 0 To pal.Entries.Count - 1
                pal.Entries(i) = Color.FromArgb(i, 0, 0)
            Next
            ' The Palette getter hands back a copy, so the edited palette takes effect only once
            ' it is assigned back.
            temp.Palette = pal
            ' Copies the DPI so that the new image prints and scales at the same physical size as
            ' Source.
            temp.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)

            ' Both start as Nothing so the Finally block unlocks only the locks that actually
            ' succeeded.
            Dim hData As BitmapData = Nothing
            Dim tempData As BitmapData = Nothing
            Try
                ' A 32 bpp Source is locked in its own format, so its bytes are read as stored; any
                ' other format is converted to 24 bpp RGB.
                hData = Source.LockBits(New Rectangle(Point.Empty, Source.Size), ImageLockMode.[ReadOnly], If(Image.GetPixelFormatSize(Source.PixelFormat) = 32, Source.PixelFormat, PixelFormat.Format24bppRgb))
                ' Locked ReadWrite because every row of the new image is overwritten below.
                tempData = temp.LockBits(New Rectangle(Point.Empty, temp.Size), ImageLockMode.ReadWrite, temp.PixelFormat)

                ' Each buffer holds one full scan line including padding. Stride can be negative
                ' for bottom-up bitmaps, hence Math.Abs.
                Dim bytesi(Math.Abs(hData.Stride) - 1) As Byte
                Dim bytesj(Math.Abs(tempData.Stride) - 1) As Byte

                ' The pointers move by the signed stride once per row, so a negative stride walks
                ' the rows in the right order.
                Dim scani As IntPtr = hData.Scan0
                Dim scanj As IntPtr = tempData.Scan0
                Dim stridei As Integer = hData.Stride
                Dim stridej As Integer = tempData.Stride

                ' Bytes per pixel in the locked data. It is 3 for the 24 bpp conversion and 4 for
                ' the listed 32 bpp formats, so pixel x has red at byte 2 + 3x or 2 + 4x.
                Dim colorsPerPixels As Integer = 3
                If Source.PixelFormat = PixelFormat.Format32bppArgb OrElse
                        Source.PixelFormat = PixelFormat.Format32bppPArgb OrElse
                        Source.PixelFormat = PixelFormat.Format32bppRgb OrElse
                        Source.PixelFormat = PixelFormat.Canonical Then colorsPerPixels = 4

                ' Handles one scan line per pass: copy in, pick the bytes, copy out.
                For y As Integer = 0 To hData.Height - 1
                    ' Brings the whole source row, padding included, into managed memory so the
                    ' bytes can be indexed.
                    Marshal.Copy(scani, bytesi, 0, bytesi.Length)
                    scani += stridei

                    ' GDI+ stores the bytes as blue, green, red (and alpha), so red sits at offset
                    ' 2. With 4 bytes per pixel and width 3, the bytes read are 2, 6 and 10.
                    Dim ii As Integer = 2 ' Red
                    Dim j As Integer = 0
                    For x As Integer = 0 To hData.Width - 1
                        ' One output byte per pixel. The padding bytes of bytesj past the width
                        ' are never written, so they stay zero on every row.
                        bytesj(j) = bytesi(ii)
                        ii += colorsPerPixels
                        j += 1
                    Next
                    ' Writes the full output stride, padding included, at the current output row.
                    Marshal.Copy(bytesj, 0, scanj, bytesj.Length)
                    scanj += stridej
                Next

            Finally
                ' Runs even when LockBits or a copy throws, so neither bitmap is left locked.
                If hData IsNot Nothing Then Source.UnlockBits(hData)
                If tempData IsNot Nothing Then temp.UnlockBits(tempData)
            End Try

            Return temp
        End Function

        ''' <summary>
        ''' Works like RedLayer but keeps the green byte at offset 1 and uses the palette (0, i, 0).
        ''' It returns Nothing for a Nothing Source and a new 8 bpp bitmap owned by the caller
        ''' otherwise.
        ''' </summary>
        Public Shared Function GreenLayer(Source As Bitmap) As Bitmap
            If Source Is Nothing Then Return Nothing

            Dim temp As New Bitmap(Source.Width, Source.Height, PixelFormat.Format8bppIndexed)
            Dim pal As ColorPalette = temp.Palette
            For i As Integer = 0 To pal.Entries.Count - 1
                pal.Entries(i) = Color.FromArgb(0, i, 0)
            Next
            temp.Palette = pal
            temp.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)

            Dim hData As BitmapData = Nothing
            Dim tempData As BitmapData = Nothing
            Try
                ' A 32 bpp Source is read as stored and any other format is converted to 24 bpp
                ' RGB, which is why colorsPerPixels is only ever 3 or 4.
                hData = Source.LockBits(New Rectangle(Point.Empty, Source.Size), ImageLockMode.[ReadOnly], If(Image.GetPixelFormatSize(Source.PixelFormat) = 32, Source.PixelFormat, PixelFormat.Format24bppRgb))
                tempData = temp.LockBits(New Rectangle(Point.Empty, temp.Size), ImageLockMode.ReadWrite, temp.PixelFormat)

                Dim bytesi(Math.Abs(hData.Stride) - 1) As Byte
                Dim bytesj(Math.Abs(tempData.Stride) - 1) As Byte

                Dim scani As IntPtr = hData.Scan0
                Dim scanj As IntPtr = tempData.Scan0
                Dim stridei As Integer = hData.Stride
                Dim stridej As Integer = tempData.Stride

                Dim colorsPerPixels As Integer = 3
                If Source.PixelFormat = PixelFormat.Format32bppArgb OrElse
                        Source.PixelFormat = PixelFormat.Format32bppPArgb OrElse
                        Source.PixelFormat = PixelFormat.Format32bppRgb OrElse
                        Source.PixelFormat = PixelFormat.Canonical Then colorsPerPixels = 4

                For y As Integer = 0 To hData.Height - 1
                    Marshal.Copy(scani, bytesi, 0, bytesi.Length)
                    scani += stridei

                    ' With 3 bytes per pixel the green bytes are read at 1, 4, 7 and so on; with 4
                    ' they are read at 1, 5, 9.
                    Dim ii As Integer = 1 ' Green
                    Dim j As Integer = 0
                    For x As Integer = 0 To hData.Width - 1
                        bytesj(j) = bytesi(ii)
                        ii += colorsPerPixels
                        j += 1
                    Next
                    Marshal.Copy(bytesj, 0, scanj, bytesj.Length)
                    scanj += stridej
                Next

            Finally
                If hData IsNot Nothing Then Source.UnlockBits(hData)
                If tempData IsNot Nothing Then temp.UnlockBits(tempData)
            End Try

            Return temp
        End Function

        ''' <summary>
        ''' Works like RedLayer but keeps the blue byte at offset 0 and uses the palette (0, 0, i).
        ''' It returns Nothing for a Nothing Source and a new 8 bpp bitmap owned by the caller
        ''' otherwise.
        ''' </summary>
        Public Shared Function BlueLayer(Source As Bitmap) As Bitmap
            If Source Is Nothing Then Return Nothing

            Dim temp As New Bitmap(Source.Width, Source.Height, PixelFormat.Format8bppIndexed)
            Dim pal As ColorPalette = temp.Palette
            For i As Integer = 0 To pal.Entries.Count - 1
                pal.Entries(i) = Color.FromArgb(0, 0, i)
            Next
            temp.Palette = pal
            temp.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)

            Dim hData As BitmapData = Nothing
            Dim tempData As BitmapData = Nothing
            Try
                hData = Source.LockBits(New Rectangle(Point.Empty, Source.Size), ImageLockMode.[ReadOnly], If(Image.GetPixelFormatSize(Source.PixelFormat) = 32, Source.PixelFormat, PixelFormat.Format24bppRgb))
                tempData = temp.LockBits(New Rectangle(Point.Empty, temp.Size), ImageLockMode.ReadWrite, temp.PixelFormat)

                Dim bytesi(Math.Abs(hData.Stride) - 1) As Byte
                Dim bytesj(Math.Abs(tempData.Stride) - 1) As Byte

                Dim scani As IntPtr = hData.Scan0
                Dim scanj As IntPtr = tempData.Scan0
                Dim stridei As Integer = hData.Stride
                Dim stridej As Integer = tempData.Stride

                Dim colorsPerPixels As Integer = 3
                If Source.PixelFormat = PixelFormat.Format32bppArgb OrElse
                        Source.PixelFormat = PixelFormat.Format32bppPArgb OrElse
                        Source.PixelFormat = PixelFormat.Format32bppRgb OrElse
                        Source.PixelFormat = PixelFormat.Canonical Then colorsPerPixels = 4

                For y As Integer = 0 To hData.Height - 1
                    Marshal.Copy(scani, bytesi, 0, bytesi.Length)
                    scani += stridei

                    ' Blue is the first byte of each pixel, so with 4 bytes per pixel the bytes
                    ' read are 0, 4, 8 and so on.
                    Dim ii As Integer = 0 ' Blue
                    Dim j As Integer = 0
                    For x As Integer = 0 To hData.Width - 1
                        bytesj(j) = bytesi(ii)
                        ii += colorsPerPixels
                        j += 1
                    Next
                    Marshal.Copy(bytesj, 0, scanj, bytesj.Length)
                    scanj += stridej
                Next

            Finally
                If hData IsNot Nothing Then Source.UnlockBits(hData)
                If tempData IsNot Nothing Then temp.UnlockBits(tempData)
            End Try

            Return temp
        End Function

        ''' <summary>
        ''' Returns the alpha of Source as an 8 bpp grey image. Palette entry i is (i, i, i), so opaque
        ''' shows white and clear shows black. Only 16 bpp ARGB 1555 and 32 bpp ARGB or PARGB are
        ''' handled. Any other format, a PixelFormat of 0, or Nothing returns Nothing.
        ''' </summary>
        Public Shared Function TransparencyLayer(Source As Bitmap) As Bitmap
            ' The Select below would also reach Return Nothing for these cases; this test only
            ' returns earlier.
            If Source Is Nothing OrElse Source.PixelFormat = 0 Then Return Nothing

            ' Matches the exact format, so formats of the same size without alpha, such as 32 bpp
            ' RGB or 16 bpp 555, fall through to Nothing.
            Select Case Source.PixelFormat
                Case PixelFormat.Format16bppArgb1555
                    Dim temp As New Bitmap(Source.Width, Source.Height, PixelFormat.Format8bppIndexed)
                    Dim pal As ColorPalette = temp.Palette
                    For i As Integer = 0 To pal.Entries.Count - 1
                        pal.Entries(i) = Color.FromArgb(i, i, i)
                    Next
                    temp.Palette = pal
                    temp.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)

                    Dim hData As BitmapData = Nothing
                    Dim tempData As BitmapData = Nothing
                    Try
                        ' Locked in its own format, so the bytes are the raw 1555 words with no
                        ' conversion.
                        hData = Source.LockBits(New Rectangle(Point.Empty, Source.Size), ImageLockMode.ReadWrite, Source.PixelFormat)
                        tempData = temp.LockBits(New Rectangle(Point.Empty, temp.Size), ImageLockMode.ReadWrite, temp.PixelFormat)

                        Dim bytesi(Math.Abs(hData.Stride) - 1) As Byte
                        Dim bytesj(Math.Abs(tempData.Stride) - 1) As Byte

                        Dim scani As IntPtr = hData.Scan0
                        Dim scanj As IntPtr = tempData.Scan0
                        Dim stridei As Integer = hData.Stride
                        Dim stridej As Integer = tempData.Stride

                        For y As Integer = 0 To hData.Height - 1
                            Marshal.Copy(scani, bytesi, 0, bytesi.Length)
                            scani += stridei

                            ' Each pixel is a little-endian 16-bit word, so the second byte holds
                            ' bit 15, the one-bit alpha, as its 0x80 bit.
                            Dim i As Integer = 1
                            Dim j As Integer = 0
                            For x As Integer = 0 To hData.Width - 1
                                ' Masking leaves 0 or 0x80, and shifting left gives 0 or 256.
                                ' Math.Min then limits 256 to 255, so a high byte of 0x83 gives
                                ' 255 and 0x03 gives 0.
                                bytesj(j) = Math.Min((bytesi(i) And &H80) << 1, 255)
                                ' Steps over the 2 bytes of one pixel to the high byte of the
                                ' next.
                                i += 2
                                j += 1
                            Next
                            Marshal.Copy(bytesj, 0, scanj, bytesj.Length)
                            scanj += stridej
                        Next

                    Finally
                        If hData IsNot Nothing Then Source.UnlockBits(hData)
                        If tempData IsNot Nothing Then temp.UnlockBits(tempData)
                    End Try

                    Return temp

                ' Both formats store alpha as the fourth byte of each pixel, so premultiplied
                ' images give their alpha unchanged.
                Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb
                    Dim temp As New Bitmap(Source.Width, Source.Height, PixelFormat.Format8bppIndexed)
                    Dim pal As ColorPalette = temp.Palette
                    For i As Integer = 0 To pal.Entries.Count - 1
                        pal.Entries(i) = Color.FromArgb(i, i, i)
                    Next
                    temp.Palette = pal
                    temp.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)

                    Dim hData As BitmapData = Nothing
                    Dim tempData As BitmapData = Nothing
                    Try
                        hData = Source.LockBits(New Rectangle(Point.Empty, Source.Size), ImageLockMode.ReadWrite, Source.PixelFormat)
                        tempData = temp.LockBits(New Rectangle(Point.Empty, temp.Size), ImageLockMode.ReadWrite, temp.PixelFormat)

                        Dim bytesi(Math.Abs(hData.Stride) - 1) As Byte
                        Dim bytesj(Math.Abs(tempData.Stride) - 1) As Byte

                        Dim scani As IntPtr = hData.Scan0
                        Dim scanj As IntPtr = tempData.Scan0
                        Dim stridei As Integer = hData.Stride
                        Dim stridej As Integer = tempData.Stride

                        For y As Integer = 0 To hData.Height - 1
                            Marshal.Copy(scani, bytesi, 0, bytesi.Length)
                            scani += stridei

                            ' Alpha follows blue, green and red, so the bytes read are 3, 7, 11
                            ' and so on.
                            Dim i As Integer = 3 ' Transparency
                            Dim j As Integer = 0
                            For x As Integer = 0 To hData.Width - 1
                                bytesj(j) = bytesi(i)
                                i += 4
                                j += 1
                            Next
                            Marshal.Copy(bytesj, 0, scanj, bytesj.Length)
                            scanj += stridej
                        Next

                    Finally
                        If hData IsNot Nothing Then Source.UnlockBits(hData)
                        If tempData IsNot Nothing Then temp.UnlockBits(tempData)
                    End Try

                    Return temp
            End Select

            ' Reached for every other format, for example 24 bpp RGB or 8 bpp indexed.
            Return Nothing
        End Function

        ''' <summary>
        ''' Copies the channels chosen in type from region bCrop of b into h, starting at hCrop's
        ''' top-left, and merges them with link. It returns False when h is Nothing, when a crop
        ''' misses its image, or when Transparency alone is asked of a format without alpha. It
        ''' returns True when b is Nothing or when every row has been processed. Both bitmaps are
        ''' locked in their own formats, and 8 bpp indexed sources are resolved through b's palette.
        ''' </summary>
        Public Shared Function InCopy(h As Bitmap, hCrop As Rectangle, b As Bitmap, bCrop As Rectangle, type As LayerType, link As PixelLink) As Boolean
            ' Without a target nothing can be written, so this counts as failure.
            If h Is Nothing Then Return False
            ' A missing source is treated as nothing to copy, and h is left untouched.
            If b Is Nothing Then Return True

            ' Rectangle.IsEmpty is true only when all four values are zero, so only
            ' Rectangle.Empty selects the whole image.
            If hCrop.IsEmpty Then hCrop = New Rectangle(Point.Empty, h.Size)
            ' Clamps the crop to the image. For example, (-10, -10, 50, 50) on a 100x100 image
            ' becomes (0, 0, 40, 40).
            hCrop = Rectangle.Intersect(hCrop, New Rectangle(Point.Empty, h.Size))
            If bCrop.IsEmpty Then bCrop = New Rectangle(Point.Empty, b.Size)
            bCrop = Rectangle.Intersect(bCrop, New Rectangle(Point.Empty, b.Size))

            ' Intersect returns Rectangle.Empty when there is no overlap. For example, hCrop (200,
            ' 200, 10, 10) on a 100x100 image gives False here.
            If hCrop.IsEmpty OrElse bCrop.IsEmpty Then Return False
            ' hHitHolder is calculated here so that it can be used as the lock rectangle below.
            Dim hHitHolder As Rectangle = Rectangle.Intersect(New Rectangle(hCrop.Location, bCrop.Size), hCrop)
            ' The target area starts at hCrop's corner and is at most bCrop's size. With hCrop (90,
            ' 90, 10, 10) and bCrop 50x50 it stays (90, 90, 10, 10); with bCrop 4x4 it shrinks to (90, 90,
            ' 4, 4).
            If hHitHolder.IsEmpty Then Return False
            ' To simplify things ensure bCrop is the same size as hHitHolder.
            ' Intersect also won't help in this case as it would just return hHitHolder or bCrop making them the same size.
            bCrop.Size = hHitHolder.Size
            ' Assign the bitmap data to byte arrays.
            Dim palRed As Byte() = New Byte() {}
            ' palRed, palGreen and palBlue stay empty unless b is 8 bpp indexed, in which case
            ' they become 256-entry lookup tables from palette index to channel value.
            Dim palGreen As Byte() = New Byte() {}
            Dim palBlue As Byte() = New Byte() {}
            ' Filled with {0, 255} the first time a 1555 or 555 source needs it. It maps the
            ' single alpha bit to a full byte.
            Dim transTable As Byte() = New Byte() {}
            ' 16-bit views of one row of b and h. Each is allocated on first use as half the row's
            ' byte count and reused for every later row.
            Dim bPixels() As UInt16 = New UInt16() {}
            Dim hPixels() As UInt16 = New UInt16() {}
            ' Bytes per pixel of h, used as the step in the byte-wise merge. Formats the Select
            ' does not list keep 3.
            Dim blockSize As Integer = 3
            Select Case h.PixelFormat
                Case PixelFormat.Format24bppRgb
                    ' Asking only for alpha from a format without alpha fails. When other channels
                    ' are asked for as well, the alpha bit is just dropped, so Red Or Transparency
                    ' (3) becomes Red (2).
                    If type = LayerType.Transparency Then Return False
                    type = type And Not LayerType.Transparency
                ' Formats with alpha keep the Transparency bit, so alpha can be merged into h.
                Case PixelFormat.Format32bppArgb
                    blockSize = 4
                Case PixelFormat.Format32bppPArgb
                    blockSize = 4
                Case PixelFormat.Format32bppRgb
                    If type = LayerType.Transparency Then Return False
                    type = type And Not LayerType.Transparency
                    blockSize = 4
                ' This format has a one-bit alpha, so Transparency is kept.
                Case PixelFormat.Format16bppArgb1555
                    blockSize = 2
                Case PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565
                    If type = LayerType.Transparency Then Return False
                    type = type And Not LayerType.Transparency
                    blockSize = 2
            End Select
            ' Bytes per pixel of b, used as the step when reading b's bytes. Formats the Select
            ' does not list keep 3.
            Dim indexOfIndex1 As Integer = 3
            Select Case b.PixelFormat
                Case PixelFormat.Format24bppRgb
                    If type = LayerType.Transparency Then Return False
                    type = type And Not LayerType.Transparency
                Case PixelFormat.Format32bppArgb
                    indexOfIndex1 = 4
                Case PixelFormat.Format32bppPArgb
                    indexOfIndex1 = 4
                Case PixelFormat.Format32bppRgb
                    If type = LayerType.Transparency Then Return False
                    type = type And Not LayerType.Transparency
                    indexOfIndex1 = 4
                Case PixelFormat.Format16bppArgb1555
                    indexOfIndex1 = 2
                Case PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565
                    If type = LayerType.Transparency Then Return False
                    type = type And Not LayerType.Transparency
                    indexOfIndex1 = 2
                ' Each byte of an indexed pixel is a palette index, so a step of 1 and lookup
                ' tables replace byte offsets.
                Case PixelFormat.Format8bppIndexed
                    If type = LayerType.Transparency Then Return False
                    type = type And Not LayerType.Transparency
                    indexOfIndex1 = 1
                    ' With all 256 entries present, any index byte can be looked up. Entries past
                    ' the palette's length stay 0, so with a 16-colour palette, indices 16 to 255
                    ' read as black.
                    palRed = New Byte(255) {}
                    palGreen = New Byte(255) {}
                    palBlue = New Byte(255) {}
                    Dim pal As ColorPalette = b.Palette
                    ' Math.Min stops the loop at whichever comes first, the table size or the
                    ' palette length.
                    For r As Integer = 0 To Math.Min(255, pal.Entries.Length - 1)
                        Dim colors As Color() = pal.Entries
                        palRed(r) = colors(r).R
                        palGreen(r) = colors(r).G
                        palBlue(r) = colors(r).B
                    Next
            End Select
            ' Both start as Nothing so the Finally block unlocks only what was locked.
            Dim bData As BitmapData = Nothing
            Dim hData As BitmapData = Nothing
            Try
            ' Only the crop is locked, read-only. bCrop was resized to hHitHolder's size, so row y
            ' of b corresponds to row y of h.
            bData = b.LockBits(bCrop, ImageLockMode.[ReadOnly], b.PixelFormat)
            ' Locked ReadWrite on the target area alone, so the rows written back land at hCrop's
            ' position.
            hData = h.LockBits(hHitHolder, ImageLockMode.ReadWrite, h.PixelFormat)
            ' One row buffer for each bitmap, sized from the stride of its lock.
            Dim bBytes(Math.Abs(bData.Stride) - 1) As Byte, hBytes(Math.Abs(hData.Stride) - 1) As Byte
            ' Per-pixel channel values for the current row, carried from the decode stage to the
            ' merge stage. A channel not in type keeps stale values, but the same type bits guard
            ' both stages, so those values are never read.
            Dim hRed(hHitHolder.Width - 1) As Byte
            Dim hGreen(hHitHolder.Width - 1) As Byte
            Dim hBlue(hHitHolder.Width - 1) As Byte
            Dim hAlpha(hHitHolder.Width - 1) As Byte
            Dim scan0b As IntPtr = bData.Scan0
            Dim scan0h As IntPtr = hData.Scan0
                ' Each row goes through two stages: decode b's pixels into hRed, hGreen, hBlue and
                ' hAlpha, then merge them into hBytes according to link before writing the row
                ' back.
                For y As Integer = 0 To hHitHolder.Height - 1
                    ' Both rows are read in full, because the merge stage changes only some bits
                    ' of h and must keep the rest.
                    Marshal.Copy(scan0b, bBytes, 0, bBytes.Length)
                    Marshal.Copy(scan0h, hBytes, 0, hBytes.Length)

                    Select Case b.PixelFormat
                        ' The palette lookups turn index bytes into true channel values.
                        Case PixelFormat.Format8bppIndexed
                            If (type And LayerType.Red) Then
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    hRed(x) = palRed(bBytes(x))
                                Next
                            End If
                            If (type And LayerType.Green) Then
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    hGreen(x) = palGreen(bBytes(x))
                                Next
                            End If
                            If (type And LayerType.Blue) Then
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    hBlue(x) = palBlue(bBytes(x))
                                Next
                            End If

                        ' Decodes 565 words into 8-bit values with the low bits zero. 0xF800 gives
                        ' red 0xF8 (248), 0x07E0 gives green 0xFC (252), and 0x001F gives blue
                        ' 0xF8.
                        Case PixelFormat.Format16bppRgb565
                            ' Allocated once, on the first row, as half the byte row because each
                            ' pixel is two bytes.
                            If bPixels.Length = 0 Then
                                ReDim bPixels((bBytes.Length >> 1) - 1)
                            End If
                            ' Reinterprets the row's little-endian byte pairs as 16-bit pixels;
                            ' the count is in bytes.
                            Buffer.BlockCopy(bBytes, 0, bPixels, 0, bBytes.Count)
                            If (type And LayerType.Red) Then
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    ' Moves the top 5 bits (15 to 11) down to bits 7 to 3 of a
                                    ' byte.
                                    hRed(x) = (bPixels(x) And &HF800) >> 8
                                Next
                            End If
                            If (type And LayerType.Green) Then
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    ' Moves the 6 green bits (10 to 5) to bits 7 to 2, so full
                                    ' green 0x07E0 becomes 252.
                                    hGreen(x) = (bPixels(x) And &H7E0) >> 3
                                Next
                            End If
                            If (type And LayerType.Blue) Then
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    ' Moves the 5 blue bits to the top of the byte, so 31 becomes
                                    ' 248 rather than 255.
                                    hBlue(x) = (bPixels(x) And &H1F) << 3
                                Next
                            End If

                        ' Both formats lay red, green and blue out as 5 bits each at bits 14 to
                        ' 10, 9 to 5 and 4 to 0, so they share one decoder.
                        Case PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppRgb555
                            If bPixels.Length = 0 Then
                                ReDim bPixels((bBytes.Length >> 1) - 1)
                            End If
                            Buffer.BlockCopy(bBytes, 0, bPixels, 0, bBytes.Count)
                            If (type And LayerType.Red) Then
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    ' 0x7C00 shifted right 7 gives 0xF8, and green 0x03E0 shifted
                                    ' right 2 also gives 0xF8.
                                    hRed(x) = (bPixels(x) And &H7C00) >> 7
                                Next
                            End If
                            If (type And LayerType.Green) Then
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    hGreen(x) = (bPixels(x) And &H3E0) >> 2
                                Next
                            End If
                            If (type And LayerType.Blue) Then
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    hBlue(x) = (bPixels(x) And &H1F) << 3
                                Next
                            End If
                            ' Only 1555 sources keep the Transparency bit at this point, because
                            ' 555 cleared it earlier.
                            If (type And LayerType.Transparency) Then
                                If transTable.Length = 0 Then
                                    transTable = New Byte() {0, 255}
                                End If
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    ' Bit 15 becomes index 0 or 1, so a set bit gives alpha 255
                                    ' and a clear bit gives 0.
                                    hAlpha(x) = transTable((bPixels(x) And &H8000) >> 15)
                                Next
                            End If

                        ' Byte-per-channel layouts: blue at offset 0, green at 1, red at 2 and
                        ' alpha at 3, each stepping by b's pixel size.
                        Case Else
                            If (type And LayerType.Red) Then
                                Dim i As Integer = 2
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    hRed(x) = bBytes(i)
                                    i += indexOfIndex1
                                Next
                            End If
                            If (type And LayerType.Green) Then
                                Dim i As Integer = 1
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    hGreen(x) = bBytes(i)
                                    i += indexOfIndex1
                                Next
                            End If
                            If (type And LayerType.Blue) Then
                                Dim i As Integer = 0
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    hBlue(x) = bBytes(i)
                                    i += indexOfIndex1
                                Next
                            End If
                            ' The Transparency bit survives for b in 32 bpp ARGB or PARGB, 1555,
                            ' or formats the earlier Select does not list; in the 32 bpp cases,
                            ' offset 3 is the alpha byte.
                            If (type And LayerType.Transparency) Then
                                Dim i As Integer = 3
                                For x As Integer = 0 To hHitHolder.Width - 1
                                    hAlpha(x) = bBytes(i)
                                    i += indexOfIndex1
                                Next
                            End If
                    End Select

                    ' Merges the decoded values into hBytes for the target's format. The 16-bit
                    ' formats pack each value into its bit field, and the other formats write
                    ' whole bytes.
                    Select Case link

                        ' Replaces only the chosen channel fields and leaves the other bits of
                        ' each target pixel as they were.
                        Case PixelLink.[SET]
                            Select Case h.PixelFormat
                                ' 16-bit 565 targets are edited as words, so a field can be
                                ' cleared and refilled without touching its neighbours.
                                Case PixelFormat.Format16bppRgb565
                                    ' Create a ushort array and assign the h byte data to it.
                                    If hPixels.Length = 0 Then
                                        ReDim hPixels((hBytes.Length >> 1) - 1)
                                    End If
                                    Buffer.BlockCopy(hBytes, 0, hPixels, 0, hBytes.Count)
                                    ' Then just set the bits wanted for each pixel.
                                    If (type And LayerType.Red) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            ' Clears the red field, then inserts the value's top 5
                                            ' bits. Red 200 (0xC8) becomes 0xC800.
                                            hPixels(x) = (hPixels(x) And Not &HF800) Or ((CUShort(hRed(x)) << 8) And &HF800)
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            ' Green keeps its top 6 bits. 200 shifted left 3 is
                                            ' 0x640, which the mask keeps whole.
                                            hPixels(x) = (hPixels(x) And Not &H7E0) Or ((CUShort(hGreen(x)) << 3) And &H7E0)
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            ' Blue keeps its top 5 bits at the bottom of the word,
                                            ' so 200 becomes 25.
                                            hPixels(x) = (hPixels(x) And Not &H1F) Or ((hBlue(x) >> 3) And &H1F)
                                        Next
                                    End If
                                    ' Writes the edited words back into hBytes, which is copied to
                                    ' the bitmap at the end of the row.
                                    Buffer.BlockCopy(hPixels, 0, hBytes, 0, hBytes.Count)

                                ' Fields are 5 bits each at 14 to 10, 9 to 5 and 4 to 0, with bit
                                ' 15 as alpha in 1555.
                                Case PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppRgb555
                                    ' Create a ushort array and assign the h byte data to it.
                                    If hPixels.Length = 0 Then
                                        ReDim hPixels((hBytes.Length >> 1) - 1)
                                    End If
                                    Buffer.BlockCopy(hBytes, 0, hPixels, 0, hBytes.Count)
                                    ' Then just set the bits wanted for each pixel.
                                    If (type And LayerType.Red) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            ' Red 200 shifted left 7 is 0x6400, which lies wholly
                                            ' inside the 0x7C00 field.
                                            hPixels(x) = (hPixels(x) And Not &H7C00) Or ((CUShort(hRed(x)) << 7) And &H7C00)
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = (hPixels(x) And Not &H3E0) Or ((CUShort(hGreen(x)) << 2) And &H3E0)
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = (hPixels(x) And Not &H1F) Or ((hBlue(x) >> 3) And &H1F)
                                        Next
                                    End If
                                    If (type And LayerType.Transparency) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            ' Only alpha's top bit is kept, so alpha 200 (0xC8)
                                            ' sets bit 15 and alpha 100 (0x64) clears it. Only
                                            ' 1555 targets get here, since 555 dropped
                                            ' Transparency earlier.
                                            hPixels(x) = (hPixels(x) And Not &H8000) Or ((CUShort(hAlpha(x)) << 8) And &H8000)
                                        Next
                                    End If
                                    Buffer.BlockCopy(hPixels, 0, hBytes, 0, hBytes.Count)

                                ' Byte layouts of 24 bpp, 32 bpp and any format the earlier Select
                                ' does not list, with blue, green, red and alpha at offsets 0 to 3
                                ' in steps of blockSize.
                                Case Else
                                    If (type And LayerType.Red) Then
                                        Dim i As Integer = 2
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hRed(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        Dim i As Integer = 1
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hGreen(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        Dim i As Integer = 0
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBlue(x)
                                            i += blockSize
                                        Next
                                    End If
                                    ' Reached only when h kept the Transparency bit, that is for
                                    ' 32 bpp ARGB, PARGB or formats the earlier Select does not
                                    ' list.
                                    If (type And LayerType.Transparency) Then
                                        Dim i As Integer = 3
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hAlpha(x)
                                            i += blockSize
                                        Next
                                    End If
                            End Select

                        ' OR can only turn bits on, so a channel never gets darker. A byte 0x0F
                        ' with source 0xF0 becomes 0xFF.
                        Case PixelLink.[OR]
                            Select Case h.PixelFormat
                                Case PixelFormat.Format16bppRgb565
                                    If hPixels.Length = 0 Then
                                        ReDim hPixels((hBytes.Length >> 1) - 1)
                                    End If
                                    Buffer.BlockCopy(hBytes, 0, hPixels, 0, hBytes.Count)
                                    If (type And LayerType.Red) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            ' The value is masked to the red field before Or, so
                                            ' the other fields of the pixel are unchanged.
                                            hPixels(x) = hPixels(x) Or ((CUShort(hRed(x)) << 8) And &HF800)
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Or ((CUShort(hGreen(x)) << 3) And &H7E0)
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Or ((hBlue(x) >> 3) And &H1F)
                                        Next
                                    End If
                                    Buffer.BlockCopy(hPixels, 0, hBytes, 0, hBytes.Count)

                                ' Same field packing as the SET case for 1555 and 555, with Or in
                                ' place of replacement.
                                Case PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppRgb555
                                    If hPixels.Length = 0 Then
                                        ReDim hPixels((hBytes.Length >> 1) - 1)
                                    End If
                                    Buffer.BlockCopy(hBytes, 0, hPixels, 0, hBytes.Count)
                                    If (type And LayerType.Red) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Or ((CUShort(hRed(x)) << 7) And &H7C00)
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Or ((CUShort(hGreen(x)) << 2) And &H3E0)
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Or ((hBlue(x) >> 3) And &H1F)
                                        Next
                                    End If
                                    If (type And LayerType.Transparency) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            ' Only alpha values of 128 or more can turn bit 15 on.
                                            hPixels(x) = hPixels(x) Or ((CUShort(hAlpha(x)) << 8) And &H8000)
                                        Next
                                    End If
                                    Buffer.BlockCopy(hPixels, 0, hBytes, 0, hBytes.Count)

                                ' Byte-wise OR at the channel offsets, stepping by blockSize.
                                Case Else
                                    If (type And LayerType.Red) Then
                                        Dim i As Integer = 2
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) Or hRed(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        Dim i As Integer = 1
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) Or hGreen(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        Dim i As Integer = 0
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) Or hBlue(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Transparency) Then
                                        Dim i As Integer = 3
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) Or hAlpha(x)
                                            i += blockSize
                                        Next
                                    End If
                            End Select

                        ' XOR flips the target bits wherever the source has ones, so merging the
                        ' same source twice restores the target. 0xC8 Xor 0xC8 gives 0.
                        Case PixelLink.[XOR]
                            Select Case h.PixelFormat
                                Case PixelFormat.Format16bppRgb565
                                    If hPixels.Length = 0 Then
                                        ReDim hPixels((hBytes.Length >> 1) - 1)
                                    End If
                                    Buffer.BlockCopy(hBytes, 0, hPixels, 0, hBytes.Count)
                                    If (type And LayerType.Red) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Xor ((CUShort(hRed(x)) << 8) And &HF800)
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Xor ((CUShort(hGreen(x)) << 3) And &H7E0)
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Xor ((hBlue(x) >> 3) And &H1F)
                                        Next
                                    End If
                                    Buffer.BlockCopy(hPixels, 0, hBytes, 0, hBytes.Count)

                                Case PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppRgb555
                                    If hPixels.Length = 0 Then
                                        ReDim hPixels((hBytes.Length >> 1) - 1)
                                    End If
                                    Buffer.BlockCopy(hBytes, 0, hPixels, 0, hBytes.Count)
                                    If (type And LayerType.Red) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Xor ((CUShort(hRed(x)) << 7) And &H7C00)
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Xor ((CUShort(hGreen(x)) << 2) And &H3E0)
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Xor ((hBlue(x) >> 3) And &H1F)
                                        Next
                                    End If
                                    If (type And LayerType.Transparency) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) Xor ((CUShort(hAlpha(x)) << 8) And &H8000)
                                        Next
                                    End If
                                    Buffer.BlockCopy(hPixels, 0, hBytes, 0, hBytes.Count)

                                Case Else
                                    If (type And LayerType.Red) Then
                                        Dim i As Integer = 2
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) Xor hRed(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        Dim i As Integer = 1
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) Xor hGreen(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        Dim i As Integer = 0
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) Xor hBlue(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Transparency) Then
                                        Dim i As Integer = 3
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) Xor hAlpha(x)
                                            i += blockSize
                                        Next
                                    End If
                            End Select

                        ' AND clears target bits wherever the source has zeros. Inside the 16-bit
                        ' formats, each mask sets every bit outside the field, so only the chosen
                        ' field is affected.
                        Case PixelLink.[AND]
                            Select Case h.PixelFormat
                                Case PixelFormat.Format16bppRgb565
                                    If hPixels.Length = 0 Then
                                        ReDim hPixels((hBytes.Length >> 1) - 1)
                                    End If
                                    Buffer.BlockCopy(hBytes, 0, hPixels, 0, hBytes.Count)
                                    If (type And LayerType.Red) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            ' The mask is the red value in its field and ones
                                            ' elsewhere. An existing 0xF800 with red 0x80 keeps
                                            ' only 0x8000 in the red field.
                                            hPixels(x) = hPixels(x) And (((CUShort(hRed(x)) << 8) And &HF800) Or Not &HF800)
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) And (((CUShort(hGreen(x)) << 3) And &H7E0) Or Not &H7E0)
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) And (((hBlue(x) >> 3) And &H1F) Or Not &H1F)
                                        Next
                                    End If
                                    Buffer.BlockCopy(hPixels, 0, hBytes, 0, hBytes.Count)

                                Case PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppRgb555
                                    If hPixels.Length = 0 Then
                                        ReDim hPixels((hBytes.Length >> 1) - 1)
                                    End If
                                    Buffer.BlockCopy(hBytes, 0, hPixels, 0, hBytes.Count)
                                    If (type And LayerType.Red) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) And (((CUShort(hRed(x)) << 7) And &H7C00) Or Not &H7C00)
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) And (((CUShort(hGreen(x)) << 2) And &H3E0) Or Not &H3E0)
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hPixels(x) = hPixels(x) And (((hBlue(x) >> 3) And &H1F) Or Not &H1F)
                                        Next
                                    End If
                                    If (type And LayerType.Transparency) Then
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            ' Bit 15 survives only when alpha is 128 or more; all
                                            ' other bits are kept.
                                            hPixels(x) = hPixels(x) And (((CUShort(hAlpha(x)) << 8) And &H8000) Or Not &H8000)
                                        Next
                                    End If
                                    Buffer.BlockCopy(hPixels, 0, hBytes, 0, hBytes.Count)

                                ' Byte-wise AND, so a source of 0 clears the channel and 255
                                ' leaves it as it was.
                                Case Else
                                    If (type And LayerType.Red) Then
                                        Dim i As Integer = 2
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) And hRed(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Green) Then
                                        Dim i As Integer = 1
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) And hGreen(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Blue) Then
                                        Dim i As Integer = 0
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) And hBlue(x)
                                            i += blockSize
                                        Next
                                    End If
                                    If (type And LayerType.Transparency) Then
                                        Dim i As Integer = 3
                                        For x As Integer = 0 To hHitHolder.Width - 1
                                            hBytes(i) = hBytes(i) And hAlpha(x)
                                            i += blockSize
                                        Next
                                    End If
                            End Select

                    End Select

                    ' Writes the full row, including bytes not in type, back into h's locked area.
                    Marshal.Copy(hBytes, 0, scan0h, hBytes.Length)

                    ' Each pointer advances by its own bitmap's stride, because b and h can differ
                    ' in format and width.
                    scan0b += bData.Stride
                    scan0h += hData.Stride
                Next
            Finally
                ' Unlocking in Finally leaves both bitmaps usable even when a row throws.
                If bData IsNot Nothing Then b.UnlockBits(bData)
                If hData IsNot Nothing Then h.UnlockBits(hData)
            End Try

            ' Every row of the overlap has been processed.
            Return True
        End Function

        ''' <summary>
        ''' Splits a 24 or 32 bpp image into three new 8 bpp images, one per channel, returned
        ''' through red, green and blue. Each has a single-colour palette and Source's resolution. For
        ''' Nothing, a PixelFormat of 0 or any other format, it returns False and does not assign
        ''' them. The caller owns the three new bitmaps.
        ''' </summary>
        Public Shared Function Split(Source As Bitmap, ByRef red As Bitmap, ByRef green As Bitmap, ByRef blue As Bitmap) As Boolean
            ' These rejections happen before any bitmap is created, so red, green and blue keep
            ' whatever the caller passed.
            If Source Is Nothing OrElse Source.PixelFormat = 0 OrElse Source.PixelFormat = CType(8207, PixelFormat) Then Return False

            Dim blockSize As Integer = 3
            ' The chosen case sets the pixel step for the loop. 24 bpp keeps 3 and the 32 bpp
            ' formats use 4, with the fourth byte ignored.
            Select Case Source.PixelFormat
                Case PixelFormat.Format24bppRgb
                Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb,
                        PixelFormat.Format32bppRgb
                    blockSize = 4
                Case Else
                    Return False
            End Select

            ' Created at Source's size, so each output row has one byte per source pixel.
            red = New Bitmap(Source.Width, Source.Height, PixelFormat.Format8bppIndexed)
            red.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)
            Dim pal As ColorPalette = red.Palette
            ' An 8 bpp palette holds 256 entries, so a fixed 0 to 255 loop covers it.
            For i As Integer = 0 To 255
                pal.Entries(i) = Color.FromArgb(i, 0, 0)
            Next
            ' The palette must be assigned back because the getter returned a copy. The green and
            ' blue bitmaps follow the same steps.
            red.Palette = pal

            green = New Bitmap(Source.Width, Source.Height, PixelFormat.Format8bppIndexed)
            green.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)
            pal = green.Palette
            For i As Integer = 0 To 255
                pal.Entries(i) = Color.FromArgb(0, i, 0)
            Next
            green.Palette = pal

            blue = New Bitmap(Source.Width, Source.Height, PixelFormat.Format8bppIndexed)
            blue.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)
            pal = blue.Palette
            For i As Integer = 0 To 255
                pal.Entries(i) = Color.FromArgb(0, 0, i)
            Next
            blue.Palette = pal

            Dim hData As BitmapData = Nothing
            Dim redData As BitmapData = Nothing
            Dim greenData As BitmapData = Nothing
            Dim blueData As BitmapData = Nothing
            ' A lock rectangle one row high at full width, moved down one row per pass by changing
            ' its Y.
            Dim rect As New Rectangle(0, 0, Source.Width, 1)
            Try
                ' Locks row 0 of all four bitmaps so their strides are known for sizing the
                ' buffers below.
                hData = Source.LockBits(rect, ImageLockMode.ReadWrite, Source.PixelFormat)
                redData = red.LockBits(rect, ImageLockMode.ReadWrite, red.PixelFormat)
                greenData = green.LockBits(rect, ImageLockMode.ReadWrite, green.PixelFormat)
                blueData = blue.LockBits(rect, ImageLockMode.ReadWrite, blue.PixelFormat)

                ' Each buffer holds one scan line of its bitmap.
                Dim bytesi(Math.Abs(hData.Stride) - 1) As Byte
                Dim bytesr(Math.Abs(redData.Stride) - 1) As Byte
                Dim bytesg(Math.Abs(greenData.Stride) - 1) As Byte
                Dim bytesb(Math.Abs(blueData.Stride) - 1) As Byte

                ' Byte index into the current source row, reset to 0 at the start of each row.
                Dim ii As Integer = 0
                For y As Integer = 0 To Source.Height - 1
                    ii = 0
                    rect.Y = y
                    ' Each row releases the previous lock and sets the handle to Nothing before
                    ' locking again. If the new LockBits throws, Finally does not unlock the same
                    ' data a second time.
                    Source.UnlockBits(hData)
                    hData = Nothing
                    ' The new lock's Scan0 points at row y, so the copy below always starts at
                    ' offset 0.
                    hData = Source.LockBits(rect, ImageLockMode.ReadWrite, Source.PixelFormat)
                    red.UnlockBits(redData)
                    redData = Nothing
                    redData = red.LockBits(rect, ImageLockMode.ReadWrite, red.PixelFormat)
                    green.UnlockBits(greenData)
                    greenData = Nothing
                    greenData = green.LockBits(rect, ImageLockMode.ReadWrite, green.PixelFormat)
                    blue.UnlockBits(blueData)
                    blueData = Nothing
                    blueData = blue.LockBits(rect, ImageLockMode.ReadWrite, blue.PixelFormat)
                    ' Reads the whole locked row into managed memory.
                    Marshal.Copy(hData.Scan0, bytesi, 0, bytesi.Length)
                    For x As Integer = 0 To Source.Width - 1
                        ' Blue, green and red are the first three bytes of each pixel. With 4
                        ' bytes per pixel, pixel 2 reads bytes 8, 9 and 10.
                        bytesb(x) = bytesi(ii)
                        bytesg(x) = bytesi(ii + 1)
                        bytesr(x) = bytesi(ii + 2)
                        ii += blockSize
                    Next
                    ' Each channel row goes to the row y lock of its own bitmap.
                    Marshal.Copy(bytesr, 0, redData.Scan0, bytesr.Length)
                    Marshal.Copy(bytesg, 0, greenData.Scan0, bytesg.Length)
                    Marshal.Copy(bytesb, 0, blueData.Scan0, bytesb.Length)
                Next

            Finally
                ' Unlocks whichever row locks are still held, whether the loop finished or threw.
                If hData IsNot Nothing Then Source.UnlockBits(hData)
                If redData IsNot Nothing Then red.UnlockBits(redData)
                If greenData IsNot Nothing Then green.UnlockBits(greenData)
                If blueData IsNot Nothing Then blue.UnlockBits(blueData)
            End Try

            ' All rows have been split into the three new bitmaps.
            Return True
        End Function

    End Class
End Namespace
