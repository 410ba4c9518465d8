' Encodes a 4-bit or 8-bit indexed WPF BitmapSource as a run-length-compressed BMP image, then
' stores the resulting file header, info header, palette and pixel bytes in the class's fields.
' Build picks a V5 info header when ICC profile data is held and fills in the size, resolution and
' palette. It then walks the source rows from bottom to top, copying one row at a time with
' CopyPixels. Each row goes through two passes: the first splits it into a list of run lengths,
' and the second turns that list into encoded and absolute runs. Each row ends with an end-of-line
' pair and the image with an end-of-bitmap pair, after which offsets, sizes and the ICC position
' are fixed up and the fields replaced together.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports RenraRia.Picture
Imports ZLibNet

Namespace RenraRia.Picture
Partial Public Class BMP
    Implements MetaPicture
#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Build sets this to None as its last assignment, after the headers, palette and pixel data
    ''' have all been replaced.
    ''' </summary>
    Protected _Dirty As DirtyFlags
#End If
    ''' <summary>
    ''' File header built by Build; its Offset is the byte position of the pixel data and its
    ''' FileSize is the total, including any ICC profile.
    ''' </summary>
    Protected _FileHeader As FileHeader
    ''' <summary>
    ''' Info header from Build: a V5 header when ICC data is present, otherwise the header type
    ''' created for the indexed format.
    ''' </summary>
    Protected _InfoHeader As BitmapInfoHeaderCore
    ''' <summary>
    ''' Compressed RLE4 or RLE8 pixel stream, trimmed to exactly the bytes written, including the
    ''' final end-of-bitmap pair.
    ''' </summary>
    Protected _ImageData As Binary
    ''' <summary>
    ''' Palette entries as 32-bit values with blue in the low byte and a zero top byte: 16 entries
    ''' for 4-bit images and 256 for 8-bit ones.
    ''' </summary>
    Protected _Palette As Int32()
#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' When set, Build takes the resolution from here rather than from the source bitmap's DpiX and
    ''' DpiY.
    ''' </summary>
    Protected _DPI As DPI
#End If
#If False Then ' repeat: declared in another file of this class
    Public [Error] As ErrorContainer
#End If

#Region ""

    ''' <summary>
    ''' Returns False without changing any field when the source is not Indexed4 or Indexed8;
    ''' otherwise it encodes the image, replaces the fields and returns True. Problems found while
    ''' writing a row are reported through [Error].Raise, after which the code stops writing that
    ''' row's remaining segments.
    ''' </summary>
    Private Function Build(ByVal Value As System.Windows.Media.Imaging.BitmapSource) As Boolean
        Dim ImageInfoHeader As BitmapInfoHeader = Nothing
        Dim iFileHeader As New FileHeader
        Dim ImageSize As Integer
        Dim bmPalette() As Int32
        Dim lBit As Boolean = False

        ' A V5 header is needed only to carry the ICC profile size and offset; without ICC data,
        ' the Select Case creates the plain header.
        If (_ICCData Is Nothing) Then
        Else
            ImageInfoHeader = New BitmapInfoHeaderV5
        End If

        ' Only 4-bit and 8-bit indexed sources can be run-length compressed here; any other format
        ' returns before any field is changed.
        Select Case Value.Format
            Case System.Windows.Media.PixelFormats.Indexed4
                If (ImageInfoHeader Is Nothing) Then ImageInfoHeader = New BitmapInfoHeader
                ImageInfoHeader.BitsPerPixel = 4
                ' The palette size is the full table for the bit depth, 2^4 = 16 here and 2^8 =
                ' 256 below, and every entry is marked important.
                ImageInfoHeader.PaletteColorCount = 16
                ImageInfoHeader.PaletteColorImportant = 16
            Case System.Windows.Media.PixelFormats.Indexed8
                If (ImageInfoHeader Is Nothing) Then ImageInfoHeader = New BitmapInfoHeader
                ImageInfoHeader.BitsPerPixel = 8
                ImageInfoHeader.PaletteColorCount = 256
                ImageInfoHeader.PaletteColorImportant = 256
            Case Else
                Return False
        End Select
        ImageInfoHeader.Width = Value.PixelWidth
        ImageInfoHeader.Height = Value.PixelHeight

        If _DPI Is Nothing Then
            ' Converts dots per inch to pixels per metre: 96 dpi / 0.0254 = 3779.5..., which CInt
            ' rounds to 3780.
            ImageInfoHeader.XPixelPerMeter = CInt(Value.DpiX / 0.0254)
            ImageInfoHeader.YPixelPerMeter = CInt(Value.DpiY / 0.0254)
        Else
            ' The stored resolution is first converted to dots per centimetre, so multiplying by
            ' 100 gives pixels per metre, for example 37.8 × 100 = 3780.
            _DPI.ConvertTo(DPIUnit.DPCM)
            ImageInfoHeader.XPixelPerMeter = CInt(_DPI.XResolution.ToDouble * 100)
            ImageInfoHeader.YPixelPerMeter = CInt(_DPI.YResolution.ToDouble * 100)
        End If
        ImageInfoHeader.Planes = 1 'Must be 1

        ' The palette always has the full 16 or 256 slots; any slot the source palette does not
        ' fill stays zero, which is black.
        ReDim bmPalette(ImageInfoHeader.PaletteColorCount - 1)

        Dim index = 0
        ' A source without a palette leaves every entry zero.
        If Not Value.Palette Is Nothing Then
            With Value.Palette
                For index = 0 To System.Math.Min(ImageInfoHeader.PaletteColorCount - 1, .Colors.Count - 1)
                    Dim c = .Colors(index)
                    ' Alpha is forced to 0, so ToArgb packs the colour as 0x00RRGGBB, which,
                    ' stored little-endian, is the blue, green, red, reserved byte order of a BMP
                    ' palette entry.
                    Dim cD = System.Drawing.Color.FromArgb(0, CInt(c.R), CInt(c.G), CInt(c.B))
                    bmPalette(index) = cD.ToArgb
                Next
            End With
        End If

        Dim iOffset As Integer
        Dim pos As Integer

        ' Offset of the pixel data: the file header, the info header's DefaultSize, then four
        ' bytes per palette entry; with 16 entries the palette adds 64 bytes.
        ImageSize = Marshal.SizeOf(iFileHeader) + CInt(ImageInfoHeader.DefaultSize) + bmPalette.Length * 4

        iFileHeader.Offset = ImageSize

        Dim abBuffer() As Byte = Nothing

        ' In the RLE4 branch, rows are encoded into abBuffer, which is sized to the uncompressed
        ' image; the encoded stream is trimmed once all rows are written.
        If Value.Format = PixelFormats.Indexed4 Then

            ImageInfoHeader.Compression = BitmapCompressionMode.RLE4
            Dim iStride As Int32 = GDI.CalcStride(Value.PixelWidth, Value.Format.BitsPerPixel)
            Dim iBufferSize As Int32 = Math.Abs(iStride * Value.PixelHeight)

            Dim ibBuffer((iStride << 1) + 1) As Byte 'using length of 2 lines
            ReDim abBuffer(iBufferSize - 1)
            iOffset = 0
            Dim minFound As Integer = iBufferSize - iStride
            Dim minY As Integer = iBufferSize - iStride

            ' cBuffer collects the run lengths of one row in the first pass; it is indexed by cbp
            ' and read back by the second pass.
            Dim cBuffer(ibBuffer.Length - 1) As Byte

            Dim pRect As New System.Windows.Int32Rect(0, 0, Value.PixelWidth, 1)
            ' BMP rows with a positive height are stored bottom-up, so rY starts at the last
            ' source row and counts down while cY counts the rows written.
            Dim rY = Value.PixelHeight - 1
            Dim rX = Value.PixelWidth - 1
            For cY = 0 To (Value.PixelHeight - 1)
                pRect.Y = rY : rY -= 1
                ' Copies a single row, since the rectangle is one pixel high, into the start of
                ' ibBuffer.
                Value.CopyPixels(pRect, ibBuffer, iStride, 0)

                RLE4Encode(ibBuffer)

                ' The first pass looks for runs of a repeating two-index pattern, the form an RLE4
                ' encoded run repeats, with b0 and b1 holding the pattern's current pair. Each
                ' ibBuffer byte is handled as one index, as the packing of pos and pos + 1 into
                ' one byte further down shows.
                Dim b0 As Integer = ibBuffer(0)
                Dim b1 As Integer = ibBuffer(1)
                Dim reserveCount As Integer = 0
                Dim cbp As Integer = 0
                ' cX is also advanced inside the loop, so when a pair is consumed, the For step
                ' then moves past both pixels.
                For cX = 0 To rX
                    Dim bX = ibBuffer(cX)
                    Dim bX1 As Byte

                    ' A read past the end of ibBuffer is ignored here rather than stopping the
                    ' row.
                    Try
                        bX1 = ibBuffer(cX + 1)
                    Catch : End Try

                    ' Both pixels continue the pattern, so the run grows by two, or by one on the
                    ' last pixel of the row.
                    If (bX = b0 AndAlso bX1 = b1) Then
                        If (cX = rX) Then
                            reserveCount += 1
                        Else
                            reserveCount += 2
                        End If
                        cX += 1
                        ' A run length must fit in one byte, so 254 is emitted as a segment and
                        ' the rest is carried; 254 is even, which keeps the two-index pattern in
                        ' step.
                        If reserveCount >= 255 Then
                            cBuffer(cbp) = &HFE : cbp += 1 : reserveCount -= &HFE
                        End If
                    ElseIf (bX = b0) Then
                        ' Only the first pixel matches, so the pattern breaks after it: a run
                        ' longer than one is closed, and a new pattern starts from bX1 and the
                        ' pixel after it.
                        reserveCount += 1
                        If reserveCount >= 255 Then
                            cBuffer(cbp) = &HFE : cbp += 1 : reserveCount -= &HFE
                        ElseIf reserveCount > 1 Then
                            cBuffer(cbp) = CByte(reserveCount) : cbp += 1 : reserveCount = 0
                        Else
                            ' A run of one is extended to two by taking the next pixel too, so no
                            ' one-pixel segment is produced here.
                            reserveCount += 1
                            cX += 1
                        End If
                        b0 = bX1
                        ' Near the end of the buffer, the current pixel stands in for the second
                        ' index of the new pattern.
                        If (cX + 2) < ibBuffer.Length Then
                            b1 = ibBuffer(cX + 2)
                        Else
                            b1 = bX
                        End If
                    Else
                        ' Neither pixel matches, so the pending count is closed as a segment and a
                        ' new two-pixel pattern starts at this pixel. Example: row 3,5,3,5 gives
                        ' one segment of 4, and row 3,5,3,5,1,1 gives 4, then 2.
                        cBuffer(cbp) = CByte(reserveCount) : cbp += 1
                        b0 = bX
                        b1 = bX1
                        If cX = rX Then
                            reserveCount = 1
                        Else
                            reserveCount = 2
                        End If
                        cX += 1
                    End If
                Next

                'write line to bmp buffer

                If reserveCount >= 1 Then
                    ' A non-zero count is written as the last segment without moving cbp, so cbp
                    ' ends as the index of the last segment; otherwise cbp is stepped back to it.
                    cBuffer(cbp) = CByte(reserveCount)
                Else
                    cbp -= 1
                End If

                ' Second pass: pos tracks the row pixel where the next output run starts, and
                ' reserveCount now accumulates short segments.
                pos = 0
                reserveCount = 0

                Dim iCompare As Integer
                For iCompare = 0 To cbp

                    ' A segment of four or more becomes an encoded run: a count byte, then one
                    ' byte holding the first two indices, high nibble first, which the decoder
                    ' alternates for the whole count. For the 3,5,3,5 row this writes 04 35.
                    If cBuffer(iCompare) >= 4 Then

                        reserveCount = cBuffer(iCompare)

                        ' The run must lie inside ibBuffer; otherwise error 5 is raised and the
                        ' rest of this row's segments are dropped.
                        If (pos + reserveCount) >= ibBuffer.Length Then
                            [Error].Raise(5, String.Format("{0}{1}({2} + {3}) > ibBuffer.Length ({4})", "(pos", " + reserveCount", pos, reserveCount, ibBuffer.Length), "BMP", "Build")
                            reserveCount = 0 'just to break
                            Exit For
                        End If

                        abBuffer(iOffset) = CByte(reserveCount) : iOffset += 1

                        abBuffer(iOffset) = CByte(CByte(ibBuffer(pos) << 4) Or ibBuffer(pos + 1)) : iOffset += 1

                        pos += reserveCount
                        reserveCount = 0

                    Else

                        ' Segments shorter than four are grouped by scanning ahead until a long
                        ' segment or the row's last segment is reached.
                        For s = iCompare To cbp

                            If cBuffer(s) >= 4 Then

                                ' Exactly one short segment comes before the long one, so it is
                                ' written as its own encoded run, and the outer loop moves on to
                                ' the long segment.
                                If s - iCompare = 1 Then
                                    reserveCount = cBuffer(iCompare)
                                    abBuffer(iOffset) = CByte(reserveCount) : iOffset += 1
                                    abBuffer(iOffset) = CByte(CByte(ibBuffer(pos) << 4) Or ibBuffer(pos + 1)) : iOffset += 1
                                    pos += reserveCount
                                    reserveCount = 0
                                    Exit For

                                ElseIf reserveCount < 3 Then

                                    ' Short segments totalling under three pixels are written as
                                    ' one encoded run each, since an absolute run needs at least
                                    ' three; iCompare is set to s - 1 so the outer loop's step
                                    ' resumes at the long segment.
                                    For n = iCompare To s - 1
                                        abBuffer(iOffset) = cBuffer(n) : iOffset += 1
                                        abBuffer(iOffset) = CByte(CByte(ibBuffer(pos) << 4) Or ibBuffer(pos + 1)) : iOffset += 1
                                        pos += cBuffer(n)
                                    Next

                                    reserveCount = 0 'just to break or concat
                                    iCompare = s - 1
                                    Exit For

                                Else

                                    If pos + reserveCount >= ibBuffer.Length Then
                                        [Error].Raise(5, String.Format("{0}{1}({2} + {3}) > ibBuffer.Length ({4})", "(pos", " + reserveCount", pos, reserveCount, ibBuffer.Length), "BMP", "Build")
                                        reserveCount = 0
                                        Exit For
                                    End If

                                    ' Absolute run: a zero byte, the pixel count, then the indices
                                    ' packed two per byte, giving count / 2 rounded up bytes.
                                    abBuffer(iOffset) = 0 : iOffset += 1
                                    abBuffer(iOffset) = CByte(reserveCount) : iOffset += 1

                                    For p = 0 To reserveCount - 1 Step 2
                                        abBuffer(iOffset) = CByte(CByte(ibBuffer(pos + p) << 4) Or ibBuffer(pos + p + 1)) : iOffset += 1
                                    Next

                                    pos += reserveCount
                                    iCompare = s - 1

                                    ' Absolute runs must take an even number of bytes: for count
                                    ' 5, the three data bytes are padded with one skipped byte,
                                    ' which stays zero from ReDim, while count 4 gives two bytes
                                    ' and no pad.
                                    If (reserveCount + 1) >> 1 And 1 Then iOffset += 1
                                    reserveCount = 0
                                    Exit For
                                End If

                            ElseIf s = cbp Then

                                ' The row's last segment ends the group, so everything pending is
                                ' written now, and iCompare is set past cbp to end the outer loop.
                                reserveCount += cBuffer(s)

                                If pos + reserveCount > ibBuffer.Length Then
                                    [Error].Raise(5, String.Format("{0}{1}({2} + {3}) > ibBuffer.Length ({4})", "(pos", " + reserveCount", pos, reserveCount, ibBuffer.Length), "BMP", "Build")
                                    reserveCount = 0
                                    Exit For
                                End If

                                If reserveCount <> 0 Then
                                    If reserveCount < 3 Then

                                        For n = iCompare To s
                                            abBuffer(iOffset) = cBuffer(n) : iOffset += 1
                                            abBuffer(iOffset) = CByte(CByte(ibBuffer(pos) << 4) Or ibBuffer(pos + 1)) : iOffset += 1
                                            pos += cBuffer(n)
                                        Next

                                        reserveCount = 0 'just to break or concat
                                        iCompare = cbp + 1
                                        Exit For

                                    Else

                                        abBuffer(iOffset) = 0 : iOffset += 1
                                        abBuffer(iOffset) = CByte(reserveCount) : iOffset += 1

                                        For p = 0 To reserveCount - 1 Step 2
                                            abBuffer(iOffset) = CByte(CByte(ibBuffer(pos + p) << 4) Or ibBuffer(pos + p + 1)) : iOffset += 1
                                        Next

                                        pos += reserveCount
                                        If (reserveCount + 1) >> 1 And 1 Then iOffset += 1
                                        iCompare = cbp + 1
                                        reserveCount = 0 'just to break
                                        Exit For

                                    End If
                                End If

                            Else

                                ' A short segment that is not last joins the pending group; if the
                                ' total would reach 255, the group without this segment is flushed
                                ' as an absolute run and this segment starts the next group.
                                Dim bSegment As Byte = cBuffer(s)
                                reserveCount += bSegment
                                If reserveCount >= 255 Then

                                    reserveCount -= bSegment 'just to undo the additions

                                    abBuffer(iOffset) = 0 : iOffset += 1
                                    abBuffer(iOffset) = CByte(reserveCount) : iOffset += 1

                                    For i = 0 To reserveCount - 1 Step 2
                                        abBuffer(iOffset) = CByte(CByte(ibBuffer(pos + i) << 4) Or ibBuffer(pos + i + 1)) : iOffset += 1
                                    Next

                                    pos += reserveCount
                                    iCompare = s
                                    If (reserveCount + 1) >> 1 And 1 Then iOffset += 1
                                    reserveCount = bSegment

                                End If

                            End If

                        Next

                    End If
                Next

                ' End-of-line escape 0,0 after every row.
                abBuffer(iOffset) = 0 : iOffset += 1
                abBuffer(iOffset) = 0 : iOffset += 1
                pos = 0
            Next

            ' Written after the final row's end-of-line pair.
            abBuffer(iOffset) = 0 : iOffset += 1
            abBuffer(iOffset) = 1 'End of file marker

            ' Trims the buffer to the bytes used: iOffset indexes the last byte, so the new length
            ' is iOffset + 1, matched by the increment below.
            ReDim Preserve abBuffer(iOffset)
            iOffset += 1

        ElseIf Value.Format = PixelFormats.Indexed8 Then

            ' In the RLE8 branch each row byte is one pixel index, so encoded runs repeat a single
            ' byte and absolute runs copy bytes directly.
            ImageInfoHeader.Compression = BitmapCompressionMode.RLE8

            ' BeginCriticalRegion tells the host that an abort or unhandled exception before
            ' EndCriticalRegion may affect other work in the application domain. The row is copied
            ' into abLine and its run lengths are collected in abTmpBuff, both one stride long,
            ' with rows again read from the bottom up through cY.
            Thread.BeginCriticalRegion() : Dim iStride As Integer = GDI.CalcStride(Value.PixelWidth, Value.Format.BitsPerPixel) : Dim iBufferSize As Integer = iStride * Value.PixelHeight : Dim abLine() As Byte = New Byte(iStride - 1) {} : ReDim abBuffer(iBufferSize - 1) : iOffset = 0 : Dim abTmpBuff() As Byte = New Byte(abLine.Length - 1) {} : Dim cY As Integer = Value.PixelHeight - 1 : Dim pRect As New System.Windows.Int32Rect(0, 0, Value.PixelWidth, 1) : Dim uX As Integer = Value.PixelWidth - 1 : For rY As Integer = 0 To (Value.PixelHeight - 1)

                ' First pass: b0 is the current byte value and iLength its run so far; at n = 0
                ' the first pixel already matches b0, so every segment is at least one.
                pRect.Y = cY : cY -= 1 : Value.CopyPixels(pRect, abLine, iStride, 0) : Dim b0 As Integer = abLine(0) : Dim iLength As Integer = 0 : Dim cbp As Integer = 0 : For n = 0 To uX

                    Dim b2 = abLine(n)

                    If b2 = b0 Then

                        iLength += 1

                        ' At 256 equal bytes, a full segment of 255 is emitted and the current
                        ' byte starts the next one, keeping every segment within a byte.
                        If iLength = 256 Then
                            abTmpBuff(cbp) = &HFF
                            cbp += 1
                            iLength = 1
                        End If

                    Else

                        'write segment byte

                        abTmpBuff(cbp) = CByte(iLength)
                        cbp += 1
                        b0 = b2
                        iLength = 1

                    End If

                Next n

                ' As in the RLE4 branch, cbp is left indexing the last segment. Example: row
                ' 7,7,7,7,7,2 yields segments 5 and 1.
                If iLength >= 1 Then
                    'write end byte
                    abTmpBuff(cbp) = CByte(iLength)
                Else
                    cbp -= 1
                End If

                'write line to bmp buffer
                pos = 0
                iLength = 0
                ' The second pass follows the same grouping rules as RLE4: segments of four or
                ' more become a count byte and the pixel value, while shorter ones are grouped
                ' into encoded or absolute runs. For 7,7,7,7,7,2 the output is 05 07 01 02,
                ' followed by the 00 00 line end.
                For o = 0 To cbp

                    If abTmpBuff(o) >= 4 Then

                        iLength = abTmpBuff(o)

                        If pos + iLength > abLine.Length Then
                            [Error].Raise(6, String.Format("{0}{1}({2} + {3}) > abLine.Length ({4})", "(pos", " + iLength", pos, iLength, abLine.Length), "BMP", "Build")
                            iLength = 0
                            Exit For
                        End If

                        abBuffer(iOffset) = CByte(iLength) : iOffset += 1
                        abBuffer(iOffset) = abLine(pos) : iOffset += 1

                        pos += iLength
                        iLength = 0

                    Else

                        For s = o To cbp

                            If abTmpBuff(s) >= 4 Then

                                If s - o = 1 Then

                                    iLength = abTmpBuff(o)
                                    abBuffer(iOffset) = CByte(iLength) : iOffset += 1
                                    abBuffer(iOffset) = abLine(pos) : iOffset += 1
                                    pos += iLength
                                    iLength = 0
                                    Exit For

                                ElseIf iLength < 3 Then

                                    Dim HD As Integer = pos
                                    For n = o To s - 1
                                        abBuffer(iOffset) = abTmpBuff(n) : iOffset += 1
                                        abBuffer(iOffset) = abLine(pos) : iOffset += 1
                                        pos += abTmpBuff(n)
                                    Next

                                    ' Checks that the written runs advanced pos by exactly the
                                    ' grouped length; a mismatch raises error 6, but the bytes
                                    ' already written are kept.
                                    If (HD + iLength) <> pos Then
                                        [Error].Raise(6, String.Format("{0} <> {1} (pos {2}, iLength {3}, abLine.Length {4})", "bHD", "bHS", pos, iLength, abLine.Length), "BMP", "Build")
                                    End If

                                    iLength = 0 'just to break or concat
                                    o = s - 1
                                    Exit For

                                Else 'absolute mode start

                                    If pos + iLength >= abLine.Length Then
                                        [Error].Raise(6, String.Format("{0}{1}({2} + {3}) > abLine.Length ({4})", "(pos", " + iLength", pos, iLength, abLine.Length), "BMP", "Build")
                                        iLength = 0
                                        Exit For
                                    End If

                                    abBuffer(iOffset) = 0 : iOffset += 1
                                    abBuffer(iOffset) = CByte(iLength) : iOffset += 1

                                    ' In absolute mode the pixel bytes are copied unchanged, then
                                    ' one byte is skipped when the count is odd, keeping the run
                                    ' an even number of bytes.
                                    Array.Copy(abLine, pos, abBuffer, iOffset, iLength) : pos = pos + iLength
                                    iOffset += iLength
                                    o = s - 1

                                    If iLength Mod 2 Then iOffset += 1
                                    iLength = 0
                                    Exit For

                                End If

                            ElseIf s = cbp Then

                                iLength += abTmpBuff(s)

                                If pos + iLength > abLine.Length Then
                                    [Error].Raise(6, String.Format("{0}{1}({2} + {3}) > abLine.Length ({4})", "(pos", " + iLength", pos, iLength, abLine.Length), "BMP", "Build")
                                    iLength = 0
                                    Exit For
                                End If

                                If iLength <> 0 Then
                                    If iLength < 3 Then

                                        Dim HD As Integer = pos
                                        For n = o To s
                                            abBuffer(iOffset) = abTmpBuff(n) : iOffset += 1
                                            abBuffer(iOffset) = abLine(pos) : iOffset += 1
                                            pos += abTmpBuff(n)
                                        Next

                                        If (HD + iLength) <> pos Then
                                            [Error].Raise(6, String.Format("{0} <> {1} (pos {2}, iLength {3}, abLine.Length {4})", "bHD", "bHS", pos, iLength, abLine.Length), "BMP", "Build")
                                        End If

                                        iLength = 0 'just to break or concat
                                        o = cbp + 1
                                        Exit For

                                    Else 'absolute mode

                                        abBuffer(iOffset) = 0 : iOffset += 1
                                        abBuffer(iOffset) = CByte(iLength) : iOffset += 1

                                        Array.Copy(abLine, pos, abBuffer, iOffset, iLength) : pos = pos + iLength
                                        iOffset += iLength

                                        If iLength Mod 2 Then iOffset += 1
                                        o = cbp + 1
                                        iLength = 0 'just to break
                                        Exit For

                                    End If
                                End If

                            Else

                                'read segment byte
                                Dim iHDelta As Byte = abTmpBuff(s)
                                ' Groups are capped below 255 so the absolute count fits in a
                                ' byte; on overflow, the earlier part is flushed and iLength
                                ' restarts at this segment.
                                iLength += iHDelta
                                If iLength >= 255 Then
                                    iLength -= iHDelta

                                    abBuffer(iOffset) = 0 : iOffset += 1
                                    abBuffer(iOffset) = CByte(iLength) : iOffset += 1

                                    Array.Copy(abLine, pos, abBuffer, iOffset, iLength) : pos = pos + iLength : iOffset += iLength
                                    o = s
                                    If iLength Mod 2 Then iOffset += 1
                                    iLength = iHDelta
                                End If

                            End If

                        Next

                    End If

                Next

                ' A count still pending after the row means segments were left unwritten;
                ' Debugger.Break signals this to a debugger.
                If iLength > 0 Then Debugger.Break()

                abBuffer(iOffset) = 0 : iOffset += 1
                abBuffer(iOffset) = 0 : iOffset += 1

                pos = 0

            Next

            abBuffer(iOffset) = 0 : iOffset += 1
            abBuffer(iOffset) = 1 'End of file marker

            ReDim Preserve abBuffer(iOffset)
            iOffset += 1

            Thread.EndCriticalRegion()

        Else
            Return False
        End If

        ' ImageSize in the info header is the compressed byte count; adding it to the pixel-data
        ' offset gives the file size before any ICC profile.
        ImageInfoHeader.ImageSize = abBuffer.Length
        ImageSize += abBuffer.Length

        If Not _ICCData Is Nothing Then
            ' The cast holds because a V5 header is created whenever _ICCData is set. The profile
            ' is placed right after the pixel data, and subtracting 14, the size of a standard BMP
            ' file header, makes its offset relative to the start of the info header, as the V5
            ' header expects.
            With DirectCast(ImageInfoHeader, BitmapInfoHeaderV5)
                .ICCProfileSize = _ICCData.Count
                .ICCProfileOffset = ImageSize - 14
            End With
            ImageSize += _ICCData.Count
        End If

        iFileHeader.FileSize = ImageSize

        ' The fields are assigned together only after both passes finish, and clearing _Dirty
        ' marks them as matching each other.
        _Palette = bmPalette
        _FileHeader = iFileHeader
        _InfoHeader = ImageInfoHeader
        _ImageData = New Binary(abBuffer, "", "", BinaryCharSet.Default, -1)
        _Dirty = DirtyFlags.None

        Return True
    End Function

#End Region

End Class
End Namespace
