#Region "Imports"

Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Media.Imaging
Imports RenraRia.Picture

#End Region

Namespace RenraRia.Picture
Partial Public Class BMP

    Implements MetaPicture

#Region "Private variables"

#End Region

#Region "Properties"

#End Region

#Region "-- BitmapSource Image --"

    ''' <summary>
    ''' Produces a WPF BitmapSource. For 4 and 8 bpp it builds an indexed WriteableBitmap with the
    ''' file's palette and fills it row by row from the RLE stream in _ImageData. For any other
    ''' depth it decodes the raw stream returned by Data() through BitmapImage instead. Rows are
    ''' written from the last scanline upward because BMP pixel data runs bottom-up.
    ''' </summary>
    Public Function DecodeCompressedSource() As System.Windows.Media.Imaging.BitmapSource

        Dim bpp As Integer = _InfoHeader.BPP
        Dim mem_ptr As IntPtr
        Dim stride As Integer = 0
        Dim bit As WriteableBitmap = Nothing
        Dim comp As BitmapCompressionMode = _InfoHeader.CompressionType
        Dim pic_dpi As RenraRia.Picture.DPI = DPI
        Dim rect As System.Windows.Int32Rect

        Select Case bpp
            Case 4
                Dim colors(15) As System.Windows.Media.Color
                Dim c As Integer
                ' Only the overlap of the two arrays is copied. With a 2-entry _Palette, only
                ' colors(0) and colors(1) are set, and indices 2 to 15 keep the default Color
                ' value, whose channels are all zero.
                For i As Integer = 0 To Math.Min(colors.GetUpperBound(0), _Palette.GetUpperBound(0))
                    c = _Palette(i)
                    ' Each palette entry is a packed integer: bits 16 to 23 give red, bits 8 to 15
                    ' give green and bits 0 to 7 give blue. The top byte is dropped, and FromRgb
                    ' builds every color opaque.
                    colors(i) = System.Windows.Media.Color.FromRgb(CByte(c >> 16 And 255), CByte(c >> 8 And 255), CByte(c And 255))
                Next
                ' The bitmap takes its size from the info header and its resolution from the DPI
                ' object, so the RLE writes below must fit Width by Height at 4 bits per pixel.
                bit = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, pic_dpi.CalcDPIX(), pic_dpi.CalcDPIY(), System.Windows.Media.PixelFormats.Indexed4, New BitmapPalette(colors))
            Case 8
                Dim colors(255) As System.Windows.Media.Color
                Dim c As Integer
                For i As Integer = 0 To Math.Min(colors.GetUpperBound(0), _Palette.GetUpperBound(0))
                    c = _Palette(i)
                    colors(i) = System.Windows.Media.Color.FromRgb(CByte(c >> 16 And 255), CByte(c >> 8 And 255), CByte(c And 255))
                Next
                ' Same as the 4 bpp branch, but with 256 palette slots and one byte per pixel.
                bit = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, pic_dpi.CalcDPIX(), pic_dpi.CalcDPIY(), System.Windows.Media.PixelFormats.Indexed8, New BitmapPalette(colors))
        End Select

        ' Only the 4 and 8 bpp cases create a bitmap, so any other depth reaches this branch and
        ' is handed to the WPF decoders as a whole file.
        If bit Is Nothing Then

            ' Try to get the embedded image

            Using data_stream As Stream = Data().Stream()

                ' BitmapImage reads from the current position, so the stream is rewound to give it
                ' the whole file.
                data_stream.Position = 0

                Try

                    ' Load the bitmap

                    Dim src As New BitmapImage

                    src.BeginInit()
                    src.StreamSource = data_stream
                    ' OnLoad makes EndInit decode all pixels at once, which is what lets the
                    ' Finally block close the stream before the image is used.
                    src.CacheOption = BitmapCacheOption.OnLoad

                    If UseICCProfile Then
                        ' PreservePixelFormat keeps the stored pixel format, and IgnoreImageCache
                        ' forces a fresh decode instead of reusing a cached image. The embedded
                        ' color profile is honoured only when UseICCProfile is set.
                        src.CreateOptions = BitmapCreateOptions.PreservePixelFormat Or BitmapCreateOptions.IgnoreImageCache
                    Else
                        src.CreateOptions = BitmapCreateOptions.PreservePixelFormat Or BitmapCreateOptions.IgnoreColorProfile Or BitmapCreateOptions.IgnoreImageCache
                    End If

                    src.EndInit()
                    ' Freezing makes the image read-only, so it can be handed to other threads.
                    src.Freeze()

                    Return src

                Finally
                    data_stream.Close()
                End Try

            End Using

        Else

            ' rect spans the whole image and is marked dirty after decoding.
            rect = New System.Windows.Int32Rect(0, 0, _InfoHeader.Width, _InfoHeader.Height)

            Try
                ' Lock must come before any write to BackBuffer and is paired with Unlock in the
                ' Finally block. The critical region tells the host that a failure here may leave
                ' shared state inconsistent.
                Thread.BeginCriticalRegion() : bit.Lock()
                mem_ptr = bit.BackBuffer
                stride = Math.Abs(bit.BackBufferStride)
                ' mem_ptr is moved to the start of the last scanline. With a stride of 8 and a
                ' height of 10, it starts 72 bytes in, and each flushed row steps it back by one
                ' stride, so the first row in the data lands at the bottom.
                mem_ptr += (bit.BackBufferStride * (bit.PixelHeight - 1))

                Select Case _InfoHeader.CompressionType

                    Case BitmapCompressionMode.RLE4

                        ' In RLE4, each out_line byte holds a single 4-bit pixel, so the working
                        ' row is twice the stride. The two extra bytes leave room for the second
                        ' nibble written when a run ends on an odd count.
                        Dim temp_stride As Integer = stride << 1
                        Dim b As Byte

                        Dim data_pos As Integer = 0
                        Dim current_x As Integer = 0
                        Dim line_y As Integer = 0
                        Dim cmd As RLECommand
                        Dim pixels_pair As Byte
                        Dim runlength As Byte
                        Dim Pos As Integer
                        Dim out_line() As Byte = New Byte((temp_stride) + 1) {}
                        ' rows_left caps the flushed rows at the bitmap height, so an EndOfLine or
                        ' Delta after the last row is decoded but never copied past the buffer.
                        Dim rows_left As Integer = bit.PixelHeight

RLE4_Repeat:

                        ' The loop runs at least once and stops at EndOfBitmap or when data_pos
                        ' reaches the end of _ImageData, whichever comes first.
                        Do

                            ' Each step starts with a count byte. Zero introduces an escape whose
                            ' second byte selects the command, and any other value is the length
                            ' of a repeated run.
                            b = _ImageData.getByte(data_pos) : data_pos += 1

                            Select Case b

                                Case 0

                                    ' Special Commands : EndOfLine, EndOfBitmap or Delta.
                                    cmd = CType(_ImageData.getByte(data_pos), RLECommand) : data_pos += 1
                                    Select Case cmd
                                        Case RLECommand.EndOfLine
                                            ' The nibbles are packed into the first half of
                                            ' out_line before copying, so each of the stride bytes
                                            ' written holds two pixels.
                                            Decode4bpp(out_line)
                                            If rows_left > 0 Then
                                                Marshal.Copy(out_line, 0, mem_ptr, stride)
                                                mem_ptr -= stride
                                                rows_left -= 1
                                            End If
                                            ' Clearing resets the row, so pixels skipped by a
                                            ' Delta or left unset come out as index 0.
                                            Array.Clear(out_line, 0, out_line.Length)
                                            current_x = 0
                                        Case RLECommand.EndOfBitmap
                                            Exit Do
                                        Case RLECommand.Delta
                                            ' The 2 next bytes describe a delta for the next position
                                            Pos = _ImageData.getByte(data_pos) : data_pos += 1
                                            ' Pos is a column offset in pixels, and line_y is the
                                            ' number of rows to move down.
                                            line_y = _ImageData.getByte(data_pos) : data_pos += 1
                                            current_x += Pos
                                            Decode4bpp(out_line)
                                            ' The first pass flushes the row decoded so far, and
                                            ' later passes write cleared rows. With line_y of 3,
                                            ' the current row and two empty rows are written, and
                                            ' current_x keeps the added offset for the next row.
                                            ' With line_y of 0, nothing is flushed and decoding
                                            ' stays on the same row.
                                            Do While line_y > 0
                                                If rows_left > 0 Then
                                                    Marshal.Copy(out_line, 0, mem_ptr, stride)
                                                    mem_ptr -= stride
                                                    rows_left -= 1
                                                End If
                                                Array.Clear(out_line, 0, out_line.Length)
                                                line_y -= 1
                                            Loop
                                        Case Else
                                            Try
                                                ' The next cmd bytes are literal RLE4 pairs.
                                                b = CByte(cmd)
                                                ' Each pass reads one byte and fills two pixels,
                                                ' with i stepped by 2 through the inner increment
                                                ' and Next. For a count of 5, the loop runs with i
                                                ' at 0, 2 and 4 and reads 3 bytes. It also writes a
                                                ' sixth nibble that the next run overwrites, since
                                                ' current_x only advances by 5.
                                                For i As Integer = 0 To b - 1
                                                    pixels_pair = _ImageData.getByte(data_pos) : data_pos += 1
                                                    out_line(current_x + i) = CByte(pixels_pair >> 4)
                                                    i += 1
                                                    out_line(current_x + i) = CByte(pixels_pair And &HF)
                                                Next
                                                ' Literal data is padded to an even length in the
                                                ' stream. With a count of 5, the escape, count and 3
                                                ' data bytes end on an odd offset, so one pad byte
                                                ' is skipped.
                                                If (data_pos And 1) = 1 Then
                                                    'Add padding
                                                    data_pos += 1
                                                End If
                                            Catch ex As Exception
                                                ' A column outside out_line throws on the array
                                                ' write. The failure goes to [Error].Raise with code
                                                ' 3 and the position as "data_pos:current_x".
                                                [Error].Raise(3, ex.Message, "", data_pos.ToString() & ":" & current_x.ToString())
                                            Finally
                                                ' Kept in Finally, so the column advances by the
                                                ' count even when the write failed.
                                                current_x += b
                                            End Try
                                    End Select

                                Case Else

                                    Try
                                        ' Data to repeat
                                        pixels_pair = _ImageData.getByte(data_pos) : data_pos += 1
                                        ' Despite its name, runlength holds the high nibble here.
                                        ' The run alternates the high and low nibbles, so a count
                                        ' of 3 with byte &H12 writes 1, 2, 1 and a trailing 2 that
                                        ' the next run overwrites.
                                        runlength = CByte(pixels_pair >> 4)
                                        pixels_pair = CByte(pixels_pair And &HF)
                                        For i As Integer = 0 To b - 1
                                            out_line(current_x + i) = runlength : i += 1
                                            out_line(current_x + i) = pixels_pair
                                        Next
                                        ' The count and value take two bytes, so this only moves
                                        ' the position when it was already odd before the run.
                                        If (data_pos And 1) = 1 Then
                                            'Add padding
                                            data_pos += 1
                                        End If
                                    Catch ex As Exception
                                        [Error].Raise(3, ex.Message, "", data_pos.ToString() & ":" & current_x.ToString())
                                    Finally
                                        current_x += b
                                    End Try

                            End Select

                            ' Wrapping the column keeps the next index inside out_line. The row is
                            ' not flushed by this, so later pixels overwrite the start of the same
                            ' row.
                            If current_x >= out_line.Length Then
                                current_x = 0
                            End If

                        Loop While data_pos < _ImageData.Count

                    Case BitmapCompressionMode.RLE8

                        Dim line_x As Integer = 0
                        Dim b As Byte
                        ' RLE8 keeps one byte per pixel, so the working row is exactly one stride
                        ' and needs no packing before the copy.
                        Dim out_line() As Byte = New Byte((stride) - 1) {}
                        Dim data_pos As Integer = 0
                        Dim current_x As Integer = 0
                        Dim line_y As Integer = 0
                        Dim cmd As RLECommand
                        Dim runlength As Byte
                        Dim Pos As Integer
                        Dim y As Integer
                        Dim rows_left As Integer = bit.PixelHeight

RLE8_Repeat:

                        Do

                            b = _ImageData.getByte(data_pos) : data_pos += 1

                            Select Case b

                                Case 0

                                    ' Special Commands : EndOfLine, EndOfBitmap or Delta.
                                    cmd = CType(_ImageData.getByte(data_pos), RLECommand) : data_pos += 1
                                    Select Case cmd
                                        Case RLECommand.EndOfLine
                                            ' Unlike RLE4, the row is copied as-is because its
                                            ' bytes already are the pixel indices.
                                            If rows_left > 0 Then
                                                Marshal.Copy(out_line, 0, mem_ptr, stride)
                                                mem_ptr -= stride
                                                rows_left -= 1
                                            End If
                                            Array.Clear(out_line, 0, out_line.Length)
                                            current_x = 0
                                            line_x += 1
                                        Case RLECommand.EndOfBitmap
                                            Exit Do
                                        Case RLECommand.Delta
                                            ' The 2 next bytes describe a delta for the next position
                                            Pos = _ImageData.getByte(data_pos) : data_pos += 1
                                            ' Pos and line_y have the same meaning as in RLE4, but
                                            ' Pos counts bytes here, which are also pixels at 8
                                            ' bpp.
                                            line_y = _ImageData.getByte(data_pos) : data_pos += 1
                                            current_x += Pos
                                            ' As in RLE4, the row decoded so far is flushed first,
                                            ' then line_y minus one cleared rows follow.
                                            Do While line_y > 0
                                                If rows_left > 0 Then
                                                    Marshal.Copy(out_line, 0, mem_ptr, stride)
                                                    mem_ptr -= stride
                                                    rows_left -= 1
                                                End If
                                                Array.Clear(out_line, 0, out_line.Length)
                                                line_y -= 1
                                                line_x += 1
                                            Loop
                                        Case Else
                                            ' The next cmd bytes are literal RLE8 bytes.
                                            b = CByte(cmd)
                                            ' The b bytes after the count are moved into the row
                                            ' at current_x by WriteToByteArray, and both positions
                                            ' then advance by b.
                                            _ImageData.WriteToByteArray(out_line, current_x, data_pos, CInt(b))
                                            data_pos += b
                                            current_x += b

                                            ' A literal block with an odd count leaves one pad
                                            ' byte. From an even start, the escape, a count of 3
                                            ' and three data bytes end at an odd offset, so the
                                            ' position is bumped by one.
                                            If (data_pos And 1) = 1 Then
                                                'Add padding
                                                data_pos += 1
                                            End If
                                    End Select

                                Case Else

                                    ' Data to repeat
                                    runlength = _ImageData.getByte(data_pos) : data_pos += 1
                                    Try
                                        ' This writes b copies of the value byte. A write past
                                        ' out_line throws and is reported with code 4, and
                                        ' current_x still advances below.
                                        For y = current_x To current_x + b - 1
                                            out_line(y) = runlength
                                        Next
                                    Catch ex As Exception
                                        [Error].Raise(4, ex.Message, "", data_pos.ToString() & ":" & current_x.ToString())
                                    End Try
                                    If (data_pos And 1) = 1 Then
                                        'Add padding
                                        data_pos += 1
                                    End If
                                    current_x += b

                            End Select

                            ' Same wrap as in RLE4: the column restarts at 0 without flushing the
                            ' row.
                            If current_x >= out_line.Length Then
                                current_x = 0
                            End If

                        Loop While data_pos < _ImageData.Count

                End Select

                ' Marking the full rectangle dirty before Unlock tells WPF the back buffer
                ' changed, so the displayed image is refreshed.
                bit.AddDirtyRect(rect)
            Finally
                bit.Unlock()
                Thread.EndCriticalRegion()
            End Try

            ' The WriteableBitmap is returned without being frozen, so callers can still write to
            ' it.
            Return bit

        End If

    End Function

#End Region

#Region "-- System.Drawing.Bitmap --"

    ''' <summary>
    ''' Performs the same decoding as DecodeCompressedSource, but into a System.Drawing Bitmap
    ''' reached through LockBits. It also sets the bitmap resolution from the header's
    ''' pixels-per-meter fields when the header type allows. Other depths are loaded from the raw
    ''' stream by GDI+.
    ''' </summary>
    Public Function DecodeCompressed() As Bitmap

        Dim bpp As Integer = _InfoHeader.BPP
        Dim bmp_out As Bitmap = Nothing
        Dim bd As BitmapData = Nothing
        Dim mem_ptr As IntPtr
        Dim comp As BitmapCompressionMode = _InfoHeader.CompressionType

        Select Case bpp
            Case 4
                bmp_out = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format4bppIndexed)
                ' The Palette getter returns a copy, so entries are edited on that copy and the
                ' whole palette is assigned back. Without the assignment, the bitmap keeps its
                ' default colors.
                Dim cp As ColorPalette = bmp_out.Palette
                For i As Integer = 0 To Math.Min(cp.Entries.Count, _Palette.Length) - 1
                    ' Alpha is forced to 255 because FromArgb would read the stored entry's top
                    ' byte as alpha and make the color transparent whenever that byte is zero.
                    cp.Entries(i) = Color.FromArgb(255, Color.FromArgb(_Palette(i)))
                Next
                bmp_out.Palette = cp
            Case 8
                bmp_out = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format8bppIndexed)
                Dim cp As ColorPalette = bmp_out.Palette
                For i As Integer = 0 To Math.Min(cp.Entries.Count, _Palette.Length) - 1
                    cp.Entries(i) = Color.FromArgb(255, Color.FromArgb(_Palette(i)))
                Next
                bmp_out.Palette = cp
        End Select

        ' As in the WPF path, only 4 and 8 bpp create a bitmap here, and every other depth is
        ' decoded from the file stream.
        If bmp_out Is Nothing Then

            ' Try to get the embedded image

            Using data_stream As Stream = Data().Stream()

                ' The stream is rewound so the copy below starts at the first byte of the file.
                data_stream.Position = 0

                Try
                    ' The bitmap reads from its stream as long as it lives: it gets a copy that stays open.
                    Dim copy As New MemoryStream()
                    data_stream.CopyTo(copy)
                    copy.Position = 0
                    ' The second argument tells GDI+ whether to apply embedded color management.
                    bmp_out = New Bitmap(copy, UseICCProfile)
                Finally
                    data_stream.Close()
                End Try

                Return bmp_out

            End Using

        Else

            Try

                ' Only header types above zero are read as a BitmapInfoHeader with resolution
                ' fields. A failed cast is reported with code 0, and decoding then continues
                ' without a resolution.
                Select Case _InfoHeader.Type()

                    Case Is > 0

                        With CType(_InfoHeader, BitmapInfoHeader)
                            If .XPixelPerMeter > 0 OrElse .YPixelPerMeter > 0 Then
                                ' Pixels per meter times 0.0254 gives dots per inch, so 3780
                                ' becomes 96.012. The resolution is changed only when at least one
                                ' field is positive.
                                bmp_out.SetResolution(CSng(.XPixelPerMeter * 0.0254), CSng(.YPixelPerMeter * 0.0254))
                            End If
                        End With

                End Select

            Catch ex As Exception
                [Error].Raise(0, "The BITMAPINFOHEADER must be set before calling DecompressTo method." & ex.Message, "", _InfoHeader.Type().ToString())
            End Try

            Dim r As New Rectangle(0, 0, _InfoHeader.Width, _InfoHeader.Height)
            Try
                ' A WriteOnly lock in the bitmap's own indexed format gives direct access to the
                ' pixel bytes. UnlockBits in the Finally block must run for them to be committed.
                Thread.BeginCriticalRegion() : bd = bmp_out.LockBits(r, ImageLockMode.WriteOnly, bmp_out.PixelFormat)
                mem_ptr = bd.Scan0
                Dim stride As Integer = Math.Abs(bd.Stride)
                ' As with the WPF back buffer, writing starts at the last scanline and moves up
                ' one stride per flushed row.
                mem_ptr += (bd.Stride * (bmp_out.Height - 1))
                Dim data_pos As Integer = 0
                Dim current_x As Integer = 0
                Dim line_y As Integer = 0
                Select Case _InfoHeader.CompressionType
                    Case BitmapCompressionMode.RLE4
                        Dim temp_stride As Integer = stride << 1
                        ' As in the WPF path, one nibble per byte, twice the stride plus two spare
                        ' bytes.
                        Dim out_line() As Byte = New Byte(temp_stride + 1) {}
                        Dim b As Byte
                        Dim cmd As RLECommand
                        Dim pixels_pair As Byte
                        Dim runlength As Byte
                        Dim Pos As Integer
                        ' Caps flushed rows at the bitmap height, so extra EndOfLine or Delta
                        ' commands cannot write above the first scanline.
                        Dim rows_left As Integer = bmp_out.Height

RLE4_Repeat:

                        Do

                            ' The escape, run and literal handling below matches
                            ' DecodeCompressedSource byte for byte, so a change to the format
                            ' rules must be made in both places.
                            b = _ImageData.getByte(data_pos) : data_pos += 1

                            Select Case b

                                Case 0

                                    ' Special Commands : EndOfLine, EndOfBitmap or Delta.
                                    cmd = CType(_ImageData.getByte(data_pos), RLECommand) : data_pos += 1
                                    Select Case cmd
                                        Case RLECommand.EndOfLine
                                            ' Nibbles are packed before the copy, so the stride
                                            ' bytes hold two pixels each.
                                            Decode4bpp(out_line)
                                            If rows_left > 0 Then
                                                Marshal.Copy(out_line, 0, mem_ptr, stride)
                                                mem_ptr -= stride
                                                rows_left -= 1
                                            End If
                                            Array.Clear(out_line, 0, out_line.Length)
                                            current_x = 0
                                        Case RLECommand.EndOfBitmap
                                            Exit Do
                                        Case RLECommand.Delta
                                            ' The 2 next bytes describe a delta for the next position
                                            Pos = _ImageData.getByte(data_pos) : data_pos += 1
                                            line_y = _ImageData.getByte(data_pos) : data_pos += 1
                                            current_x += Pos
                                            ' Packed once before the flush loop. After the first
                                            ' copy the row is cleared, so the remaining rows are
                                            ' all zero.
                                            Decode4bpp(out_line)
                                            Do While line_y > 0
                                                If rows_left > 0 Then
                                                    Marshal.Copy(out_line, 0, mem_ptr, stride)
                                                    mem_ptr -= stride
                                                    rows_left -= 1
                                                End If
                                                Array.Clear(out_line, 0, out_line.Length)
                                                line_y -= 1
                                            Loop
                                        Case Else
                                            Try
                                                ' The next cmd bytes are literal RLE4 pairs.
                                                b = CByte(cmd)
                                                ' Reads one byte per two pixels. An odd count writes
                                                ' one extra nibble beyond it, which the next run
                                                ' overwrites.
                                                For i As Integer = 0 To b - 1
                                                    pixels_pair = _ImageData.getByte(data_pos) : data_pos += 1
                                                    out_line(current_x + i) = CByte(pixels_pair >> 4)
                                                    i += 1
                                                    out_line(current_x + i) = CByte(pixels_pair And &HF)
                                                Next
                                                ' Skips the pad byte that keeps literal blocks at
                                                ' even length in the stream.
                                                If (data_pos And 1) = 1 Then
                                                    'Add padding
                                                    data_pos += 1
                                                End If
                                            Catch ex As Exception
                                                [Error].Raise(3, ex.Message, "", data_pos.ToString() & ":" & current_x.ToString())
                                            Finally
                                                current_x += b
                                            End Try
                                    End Select

                                Case Else

                                    Try
                                        ' Data to repeat
                                        pixels_pair = _ImageData.getByte(data_pos) : data_pos += 1
                                        runlength = CByte(pixels_pair >> 4)
                                        pixels_pair = CByte(pixels_pair And &HF)
                                        ' This alternates the high and low nibbles across b
                                        ' pixels, as in the WPF path.
                                        For i As Integer = 0 To b - 1
                                            out_line(current_x + i) = runlength : i += 1
                                            out_line(current_x + i) = pixels_pair
                                        Next
                                        If (data_pos And 1) = 1 Then
                                            'Add padding
                                            data_pos += 1
                                        End If
                                    Catch ex As Exception
                                        [Error].Raise(3, ex.Message, "", data_pos.ToString() & ":" & current_x.ToString())
                                    Finally
                                        current_x += b
                                    End Try

                            End Select

                            ' The column wraps to 0 without flushing the row.
                            If current_x >= out_line.Length Then
                                current_x = 0
                            End If

                        Loop While data_pos < _ImageData.Count

                    Case BitmapCompressionMode.RLE8

                        Dim line_x As Integer = 0
                        ' One byte per pixel, so the row is exactly one stride long.
                        Dim out_line() As Byte = New Byte((stride) - 1) {}
                        Dim b As Byte
                        Dim cmd As RLECommand
                        Dim runlength As Byte
                        Dim y As Integer
                        Dim Pos As Integer
                        ' Same cap on written rows as in the RLE4 branch.
                        Dim rows_left As Integer = bmp_out.Height

RLE8_Repeat:

                        Do

                            b = _ImageData.getByte(data_pos) : data_pos += 1

                            Select Case b

                                Case 0

                                    ' Special Commands : EndOfLine, EndOfBitmap or Delta.
                                    cmd = CType(_ImageData.getByte(data_pos), RLECommand) : data_pos += 1
                                    Select Case cmd
                                        Case RLECommand.EndOfLine
                                            If rows_left > 0 Then
                                                Marshal.Copy(out_line, 0, mem_ptr, stride)
                                                mem_ptr -= stride
                                                rows_left -= 1
                                            End If
                                            Array.Clear(out_line, 0, out_line.Length)
                                            current_x = 0
                                            line_x += 1
                                        Case RLECommand.EndOfBitmap
                                            Exit Do
                                        Case RLECommand.Delta
                                            ' The 2 next bytes describe a delta for the next position
                                            Pos = _ImageData.getByte(data_pos) : data_pos += 1
                                            line_y = _ImageData.getByte(data_pos) : data_pos += 1
                                            current_x += Pos
                                            Do While line_y > 0
                                                If rows_left > 0 Then
                                                    Marshal.Copy(out_line, 0, mem_ptr, stride)
                                                    mem_ptr -= stride
                                                    rows_left -= 1
                                                End If
                                                Array.Clear(out_line, 0, out_line.Length)
                                                line_y -= 1
                                                line_x += 1
                                            Loop
                                        Case Else
                                            ' The next cmd bytes are literal RLE8 bytes.
                                            b = CByte(cmd)
                                            ' The literal bytes are copied straight into the row,
                                            ' and both positions advance by the count.
                                            _ImageData.WriteToByteArray(out_line, current_x, data_pos, CInt(b))
                                            data_pos += b
                                            current_x += b

                                            ' An odd literal count leaves one pad byte in the
                                            ' stream, which is skipped here.
                                            If (data_pos And 1) = 1 Then
                                                'Add padding
                                                data_pos += 1
                                            End If
                                    End Select

                                Case Else

                                    ' Data to repeat
                                    runlength = _ImageData.getByte(data_pos) : data_pos += 1
                                    Try
                                        ' A run past the row end throws and is reported with code
                                        ' 4. The column still advances afterwards.
                                        For y = current_x To current_x + b - 1
                                            out_line(y) = runlength
                                        Next
                                    Catch ex As Exception
                                        [Error].Raise(4, ex.Message, "", data_pos.ToString() & ":" & current_x.ToString())
                                    End Try
                                    If (data_pos And 1) = 1 Then
                                        'Add padding
                                        data_pos += 1
                                    End If
                                    current_x += b

                            End Select

                            ' Same column wrap as in every other branch.
                            If current_x >= out_line.Length Then
                                current_x = 0
                            End If

                        Loop While data_pos < _ImageData.Count

                End Select
            Finally
                ' Unlocking commits the written pixels to the bitmap, and the critical region
                ' opened before LockBits is ended with it.
                bmp_out.UnlockBits(bd) : Thread.EndCriticalRegion()
            End Try

            Return bmp_out

        End If

    End Function

#End Region

#Region "-- Helpers --"

    ' Packs pairs of 4 bit values into single bytes
    Private Sub Decode4bpp(line() As Byte)
        ' Packs in place: output byte k takes the pixel at 2k as its high nibble and the pixel at
        ' 2k+1 as its low one, so a row 3, 10, 0, 7 becomes &H3A, &H07. Since dst never passes
        ' src, each pair is read before its slot is reused. The upper half keeps stale values,
        ' which callers ignore by copying only stride bytes and then clearing the row.
        Dim dst As Integer = 0
        For src As Integer = 0 To line.GetUpperBound(0) Step 2
            ' Inputs must be 0 to 15, because the low value is ORed in unmasked and anything
            ' larger would spill into the high nibble.
            line(dst) = CByte((line(src) << 4) Or line(src + 1))
            dst += 1
        Next
    End Sub

    ' Splits each byte into two 4 bit values, working from the end of the buffer
    Private Sub Expand4bpp(line() As Byte)
        ' Byte k is split so that its high nibble lands at 2k and its low nibble at 2k+1. For an
        ' 8-byte line, byte 3 fills 6 and 7, byte 2 fills 4 and 5, and so on down. Going from the
        ' end keeps the higher source bytes from being overwritten before they are read.
        Dim dst As Integer = line.Length - 2
        For src As Integer = line.GetUpperBound(0) >> 1 To 0 Step -1
            line(dst) = CByte(line(src) >> 4)
            line(dst + 1) = CByte(line(src) And 15)
            dst -= 2
        Next
    End Sub

    Private Sub ApplyPalette(target As Bitmap)
        ' A Nothing palette leaves the target's existing palette unchanged.
        If _Palette IsNot Nothing Then
            Dim cp As ColorPalette = target.Palette
            ' Only the overlap of the two palettes is written, with the same opaque alpha rule as
            ' in DecodeCompressed. The edited copy must be assigned back to take effect.
            For i As Integer = 0 To Math.Min(cp.Entries.Count, _Palette.Length) - 1
                cp.Entries(i) = Color.FromArgb(255, Color.FromArgb(_Palette(i)))
            Next
            target.Palette = cp
        End If
    End Sub

    Private Function CreateBitmapPalette() As BitmapPalette
        ' Returns Nothing for a missing or empty palette, so callers must handle the case with no
        ' palette.
        If _Palette IsNot Nothing AndAlso _Palette.Length <> 0 Then
            ' The array is sized to the palette itself, unlike the fixed 16 or 256 slots used in
            ' DecodeCompressedSource.
            Dim colors(_Palette.GetUpperBound(0)) As System.Windows.Media.Color
            Dim c As Integer
            For i As Integer = 0 To _Palette.GetUpperBound(0)
                c = _Palette(i)
                ' Red, green and blue come from bits 16 to 23, 8 to 15 and 0 to 7. The top byte is
                ' ignored, and every color is opaque.
                colors(i) = System.Windows.Media.Color.FromRgb(CByte(c >> 16 And 255), CByte(c >> 8 And 255), CByte(c And 255))
            Next
            Return New BitmapPalette(colors)
        End If
        Return Nothing
    End Function

#End Region

End Class
End Namespace
