Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports RenraRia.Picture

Namespace RenraRia.Picture

Partial Public Class BMP
    Implements MetaPicture

#Region "Private Variables"
#End Region


#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Error sink that Encode reports through: the 4-bit path raises code 5 and the 8-bit path
    ''' raises code 6 when a run would reach or pass the end of the line buffer, or when emitted
    ''' counts disagree with the accumulated total.
    ''' </summary>
    Public [Error] As ErrorContainer
#End If

#Region "Private Encode"
    ''' <summary>
    ''' Builds the BMP file header, info header, palette and RLE-compressed pixel data for a 4-bit
    ''' or 8-bit indexed bitmap, then stores them in the class fields. It returns False for any
    ''' other pixel format before touching any field. On success the headers, palette and data are
    ''' all replaced together. Each pixel row is compressed in two passes. The first pass writes run
    ''' lengths into Temp. The second pass turns those lengths into encoded pairs or absolute blocks
    ''' in Data.
    ''' </summary>
    Private Function Encode(ByVal Bitmap As Bitmap) As Boolean
        Dim FileHeader As New FileHeader
        Dim InfoHeader As BitmapInfoHeader = Nothing
        Dim Colour As System.Drawing.Color
        Dim CursorPos As Integer
        Dim FullImageSize As Integer
        Dim Palette() As Integer
        Dim PaletteCount As Integer
        Dim Data() As Byte
        Dim BMPData As Imaging.BitmapData
        Dim Dispose As Boolean
        ' The lock rectangle covers the whole image, so LockBits exposes every row.
        Dim Bounds As Rectangle = New Rectangle(0, 0, Bitmap.Width, Bitmap.Height)

        Dispose = False
        ' Only the V5 header has ICC profile size and offset fields, so a profile forces that
        ' header type. The cast near the end relies on this choice.
        If _ICCData IsNot Nothing Then
            InfoHeader = New BitmapInfoHeaderV5
        End If

        ' Both indexed formats use a full palette. Sixteen entries for 4 bits and 256 for 8 bits
        ' mark every entry as used and important.
        Select Case Bitmap.PixelFormat
            Case Imaging.PixelFormat.Format4bppIndexed
                If InfoHeader Is Nothing Then
                    InfoHeader = New BitmapInfoHeader
                End If
                InfoHeader.BitsPerPixel = 4
                InfoHeader.PaletteColorCount = 16
                InfoHeader.PaletteColorImportant = 16
            Case Imaging.PixelFormat.Format8bppIndexed
                If InfoHeader Is Nothing Then
                    InfoHeader = New BitmapInfoHeader
                End If
                InfoHeader.BitsPerPixel = 8
                InfoHeader.PaletteColorCount = 256
                InfoHeader.PaletteColorImportant = 256
            Case Else
                ' Returning here leaves _FileHeader, _InfoHeader, _Palette and _ImageData
                ' unchanged.
                Return False ' Shouldn't happen
        End Select

        InfoHeader.Width = Bitmap.Width
        InfoHeader.Height = Bitmap.Height

        ' The comparison evaluates as (_DPI Is Nothing) = False, so this branch runs when a
        ' resolution object is set. Its values are read after conversion to per-centimetre units,
        ' so multiplying by 100 gives pixels per metre: 38 per cm gives 3800.
        If _DPI Is Nothing = False Then
            _DPI.ConvertTo(DPIUnit.DPCM)
            InfoHeader.XPixelPerMeter = CInt(_DPI.XResolution.ToDouble * 100)
            InfoHeader.YPixelPerMeter = CInt(_DPI.YResolution.ToDouble * 100)
        Else
            ' Bitmap resolution is in dots per inch, and one inch is 0.0254 m. For example, 96 /
            ' 0.0254 = 3779.53, which CInt rounds to 3780 pixels per metre.
            InfoHeader.XPixelPerMeter = CInt(Bitmap.HorizontalResolution / 0.0254)
            InfoHeader.YPixelPerMeter = CInt(Bitmap.VerticalResolution / 0.0254)
        End If

        ' The BMP format requires a plane count of 1.
        InfoHeader.Planes = 1

        ' The palette always has the full 16 or 256 slots, even when the image uses fewer colours.
        ' The pixel-data offset below counts every slot.
        ReDim Palette(InfoHeader.PaletteColorCount - 1)
        PaletteCount = 0
        If Bitmap.Palette Is Nothing = False Then
            With Bitmap.Palette
                For ColourPos As Integer = 0 To InfoHeader.PaletteColorCount - 1
                    ' Forcing alpha to 0 makes ToArgb yield only the red, green and blue bytes.
                    ' The fourth byte of each palette entry is therefore zero.
                    Colour = System.Drawing.Color.FromArgb(0, .Entries(ColourPos))
                    Palette(ColourPos) = Colour.ToArgb
                Next
            End With
        End If

        ' The pixel data starts after the file header, the info header and 4 bytes per palette
        ' entry. For example, a 14-byte file header, a 40-byte info header and 256 entries give
        ' 1078. CursorPos keeps growing later to locate the ICC profile and the file end.
        CursorPos = System.Runtime.InteropServices.Marshal.SizeOf(FileHeader) + CInt(InfoHeader.DefaultSize) + Palette.Length * 4

        FileHeader.Offset = CursorPos

        Data = Nothing
        BMPData = Nothing

        Select Case Bitmap.PixelFormat
            Case Imaging.PixelFormat.Format4bppIndexed
                ' From here on, each element of Source is read as one 4-bit pixel, and two
                ' elements are combined into one output byte with Source(i) << 4 Or Source(i + 1).
                InfoHeader.Compression = BitmapCompressionMode.RLE4   ' 4 bpp RLE
                Try
                    ' The locked section is marked as a critical region for the host. The Finally
                    ' block ends the region and unlocks the bits on every exit path, including the
                    ' error exits.
                    System.Threading.Thread.BeginCriticalRegion()
                    BMPData = Bitmap.LockBits(Bounds, Imaging.ImageLockMode.ReadOnly, Bitmap.PixelFormat)

                    ' The output buffer starts at the raw image size. It is trimmed after the
                    ' end-of-bitmap marker is written, and any padding bytes skipped with Pos += 1
                    ' stay zero because the array is new.
                    FullImageSize = Math.Abs(BMPData.Stride * Bitmap.Height)

                    Dim Source() As Byte = New Byte((Math.Abs(BMPData.Stride) << 1) + 1) {} ' Two lines plus two bytes for "force another line" detection logic
                    ReDim Data(FullImageSize - 1)
                    Dim Pos As Integer = 0
                    Dim ActualLineWidth As Integer = Math.Abs(BMPData.Stride)
                    ' Rows are read from the last scan line upward, because BMP data is stored
                    ' bottom-up.
                    Dim lScan0 As IntPtr = BMPData.Scan0 + FullImageSize - BMPData.Stride   ' Start from last line for fast copy
                    Dim Remaining As Integer = FullImageSize - ActualLineWidth
                    ' Temp holds the run lengths of one row from the first pass. No row can
                    ' produce more runs than Source has elements.
                    Dim Temp(Source.Length - 1) As Byte
                    Dim ThisByte As Byte
                    Dim NextByte As Byte
                    Dim RepeatCount As Integer
                    Dim OutPos As Integer
                    Dim LastFirstByte As Integer
                    Dim LastSecondByte As Integer
                    Dim PartialRepeat As Byte

                    For Line As Integer = 0 To Bitmap.Height - 1

                        ' Each iteration copies one stride of packed bytes into the start of
                        ' Source and then moves the pointer up one row.
                        Runtime.InteropServices.Marshal.Copy(lScan0, Source, 0, ActualLineWidth)
                        lScan0 -= BMPData.Stride

                        RLE4Encode(Source)

                        ' Seeding the last pair with the first two pixels makes the first pair
                        ' count as a match, so the first run starts at 2.
                        LastFirstByte = Source(0)
                        LastSecondByte = Source(1)
                        RepeatCount = 0
                        OutPos = 0
                        ' The first pass counts runs of a repeating two-pixel pattern, which is
                        ' what an RLE4 encoded pair draws. For pixels 3 4 3 4 3 4 5 6, Temp
                        ' becomes 6, 2.
                        For SourcePos As Integer = 0 To Bitmap.Width - 1

                            ThisByte = Source(SourcePos)
                            ' If this read fails, NextByte keeps its value from the previous
                            ' pixel.
                            Try
                                NextByte = Source(SourcePos + 1) ' May be out of bounds check condition below for this reason
                            Catch
                            End Try

                            ' Both pixels continue the pattern. The SourcePos += 1 below, together
                            ' with the loop step, consumes the whole pair.
                            If ThisByte = LastFirstByte AndAlso NextByte = LastSecondByte Then
                                ' On the last pixel of the row only one pixel remains, so the run
                                ' grows by 1 instead of 2.
                                If SourcePos = Bitmap.Width - 1 Then
                                    RepeatCount += 1
                                Else
                                    RepeatCount += 2
                                End If
                                SourcePos += 1

                                ' Splitting at 254, an even count, keeps the two-pixel alternation
                                ' in phase, so the remainder still starts with the first pixel of
                                ' the pair. For a count of 256, 254 is written and 2 carries on.
                                If RepeatCount >= 255 Then
                                    Temp(OutPos) = 254
                                    OutPos += 1
                                    RepeatCount -= 254
                                End If
                            Else
                                ' Only the first pixel fits. The run gains that pixel, and the
                                ' tracked pair is rebuilt from the pixels that follow it.
                                If ThisByte = LastFirstByte Then    ' We have a pair of matching nibbles but not the second nibble from the last pair
                                    RepeatCount += 1
                                    If RepeatCount >= 255 Then
                                        Temp(OutPos) = 254
                                        OutPos += 1
                                        RepeatCount -= 254
                                    Else
                                        If RepeatCount > 1 Then ' Encode a single pair of matched nibbles (we are changing both nibbles or haven't had a repeat of two or more - more efficient)
                                            Temp(OutPos) = CByte(RepeatCount)
                                            OutPos += 1
                                            RepeatCount = 0
                                        Else
                                            RepeatCount += 1
                                            SourcePos += 1
                                        End If
                                    End If

                                    LastFirstByte = NextByte
                                    ' Near the end of Source there is no third pixel to read, so
                                    ' the current pixel is reused as the second half of the new
                                    ' pair.
                                    If SourcePos + 2 >= Source.Length Then
                                        LastSecondByte = ThisByte
                                    Else
                                        LastSecondByte = Source(SourcePos + 2)
                                    End If
                                Else
                                    ' The pattern is broken: the finished run length is stored,
                                    ' and a new run starts with the current pair.
                                    Temp(OutPos) = CByte(RepeatCount)
                                    OutPos += 1
                                    LastFirstByte = ThisByte
                                    LastSecondByte = NextByte
                                    If SourcePos = Bitmap.Width - 1 Then ' Do we have a change of only one
                                        RepeatCount = 1
                                    Else
                                        RepeatCount = 2
                                    End If

                                    SourcePos += 1
                                End If
                            End If
                        Next
                        ' A pending run is stored as the final entry. Otherwise OutPos steps back
                        ' so it indexes the last written entry, which the second pass uses as its
                        ' inclusive end.
                        If RepeatCount >= 1 Then
                            Temp(OutPos) = CByte(RepeatCount)
                        Else
                            OutPos -= 1
                        End If

                        '  Add next line
                        RepeatCount = 0
                        ' CopyPos follows the pixel position in Source that matches the Temp entry
                        ' being emitted. Each emitted count advances it by that many pixels.
                        Dim CopyPos As Integer = 0
                        For TempPos As Integer = 0 To OutPos
                            ' A run of 4 or more pixels becomes an encoded pair: a count byte
                            ' followed by one byte holding the two alternating pixels.
                            If Temp(TempPos) >= 4 Then
                                RepeatCount = Temp(TempPos)
                                If CopyPos + RepeatCount >= Source.Length Then
                                    [Error].Raise(5, String.Format("", "SourcePos", "", CopyPos, RepeatCount, Source.Length), "", "")
                                    RepeatCount = 0
                                    Exit For
                                End If

                                Data(Pos) = CByte(RepeatCount)
                                Pos += 1
                                Data(Pos) = CByte(Source(CopyPos) << 4 Or Source(CopyPos + 1)) ' Fastest way to copy data
                                Pos += 1
                                CopyPos += RepeatCount
                                RepeatCount = 0
                            Else
                                ' Short runs are gathered forward until a long run or the end of
                                ' the row. RepeatCount sums their pixels so the group can be
                                ' written as one absolute block.
                                For EndPos As Integer = TempPos To OutPos
                                    If Temp(EndPos) >= 4 Then
                                        ' One short run directly before a long run is written as
                                        ' its own small encoded pair.
                                        If EndPos - TempPos = 1 Then
                                            RepeatCount = Temp(TempPos)
                                            Data(Pos) = CByte(RepeatCount)
                                            Pos += 1
                                            Data(Pos) = CByte(Source(CopyPos) << 4 Or Source(CopyPos + 1)) ' Fastest way to copy data
                                            Pos += 1
                                            CopyPos += RepeatCount
                                            RepeatCount = 0
                                            Exit For
                                        Else
                                            ' In absolute mode the count byte follows a zero, and
                                            ' second bytes 0, 1 and 2 are escape codes. A group
                                            ' totalling under 3 pixels is therefore written as
                                            ' separate encoded pairs.
                                            If RepeatCount < 3 Then
                                                For GroupPos As Integer = TempPos To EndPos - 1
                                                    Dim GroupRepeat As Byte = Temp(GroupPos)
                                                    Data(Pos) = GroupRepeat
                                                    Pos += 1
                                                    Data(Pos) = CByte(Source(CopyPos) << 4 Or Source(CopyPos + 1)) ' Fastest way to copy data
                                                    Pos += 1
                                                    CopyPos += GroupRepeat
                                                Next
                                                RepeatCount = 0
                                                ' Setting TempPos one before the long run makes the
                                                ' outer loop's Next land on it.
                                                TempPos = EndPos - 1
                                                Exit For
                                            Else
                                                ' Need to do singles expansion
                                                If CopyPos + RepeatCount >= Source.Length Then
                                                    [Error].Raise(5, String.Format("", "SourcePos", "", CopyPos, RepeatCount, Source.Length), "", "")
                                                    RepeatCount = 0
                                                    Exit For
                                                End If

                                                ' Absolute block: a zero, the pixel count, then the
                                                ' pixels packed two per byte.
                                                Data(Pos) = 0
                                                Pos += 1
                                                Data(Pos) = CByte(RepeatCount)
                                                Pos += 1
                                                For RepeatPos As Integer = 0 To RepeatCount - 1 Step 2
                                                    Data(Pos) = CByte(Source(CopyPos + RepeatPos) << 4 Or Source(CopyPos + RepeatPos + 1)) ' Fastest way to copy data
                                                    Pos += 1
                                                Next
                                                CopyPos += RepeatCount

                                                TempPos = EndPos - 1

                                                ' Is next line an odd
                                                If (((RepeatCount + 1) >> 1) And 1) = 1 Then
                                                    Pos += 1
                                                End If
                                                RepeatCount = 0
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        ' The group reaches the end of the row, so the last short
                                        ' run joins it and the whole group is written now.
                                        If EndPos = OutPos Then
                                            RepeatCount += Temp(EndPos)
                                            If CopyPos + RepeatCount > Source.Length Then
                                                [Error].Raise(5, String.Format("", "SourcePos", "", CopyPos, RepeatCount, Source.Length), "", "")
                                                RepeatCount = 0
                                                Exit For
                                            End If

                                            If RepeatCount <> 0 Then
                                                If RepeatCount < 3 Then
                                                    For GroupPos As Integer = TempPos To EndPos
                                                        Dim GroupRepeat As Byte = Temp(GroupPos)
                                                        Data(Pos) = GroupRepeat
                                                        Pos += 1
                                                        Data(Pos) = CByte(Source(CopyPos) << 4 Or Source(CopyPos + 1)) ' Fastest way to copy data
                                                        Pos += 1
                                                        CopyPos += GroupRepeat
                                                    Next
                                                    RepeatCount = 0
                                                    ' Moving TempPos past OutPos ends the outer loop
                                                    ' once this group is done.
                                                    TempPos = OutPos + 1
                                                    Exit For
                                                Else
                                                    Data(Pos) = 0
                                                    Pos += 1
                                                    Data(Pos) = CByte(RepeatCount)
                                                    Pos += 1
                                                    For RepeatPos As Integer = 0 To RepeatCount - 1 Step 2
                                                        Data(Pos) = CByte(Source(CopyPos + RepeatPos) << 4 Or Source(CopyPos + RepeatPos + 1)) ' Fastest way to copy data
                                                        Pos += 1
                                                    Next
                                                    CopyPos += RepeatCount

                                                    ' Is next line an odd
                                                    If (((RepeatCount + 1) >> 1) And 1) = 1 Then
                                                        Pos += 1
                                                    End If
                                                    TempPos = OutPos + 1
                                                    RepeatCount = 0
                                                    Exit For
                                                End If
                                            End If
                                        Else
                                            ' A group may not exceed 255 pixels. When adding this
                                            ' run would reach that limit, the group so far is
                                            ' written as an absolute block, and a new group starts
                                            ' at this run with its length as the count.
                                            PartialRepeat = Temp(EndPos)
                                            RepeatCount += PartialRepeat
                                            If RepeatCount >= 255 Then
                                                RepeatCount -= PartialRepeat
                                                Data(Pos) = 0
                                                Pos += 1
                                                Data(Pos) = CByte(RepeatCount)
                                                Pos += 1
                                                For RepeatPos As Integer = 0 To RepeatCount - 1 Step 2
                                                    Data(Pos) = CByte(Source(CopyPos + RepeatPos) << 4 Or Source(CopyPos + RepeatPos + 1)) ' Fastest way to copy data
                                                    Pos += 1
                                                Next
                                                CopyPos += RepeatCount
                                                ' Later EndPos - TempPos = 1 checks now measure from
                                                ' this run, the start of the new group.
                                                TempPos = EndPos

                                                ' Is next line an odd
                                                If (((RepeatCount + 1) >> 1) And 1) = 1 Then
                                                    Pos += 1
                                                End If
                                                RepeatCount = PartialRepeat
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next

                        '  Add end of line
                        Data(Pos) = 0
                        Pos += 1
                        Data(Pos) = 0
                        Pos += 1
                        CopyPos = 0
                    Next

                    '  Add end of data block
                    Data(Pos) = 0
                    Pos += 1
                    Data(Pos) = 1
                    ReDim Preserve Data(Pos)
                    Pos += 1

                Finally
                    Bitmap.UnlockBits(BMPData)
                    System.Threading.Thread.EndCriticalRegion()

                    ' Dispose is set False at the start and never changed in this method, so the
                    ' caller's bitmap is left open.
                    If Dispose Then
                        Bitmap.Dispose()
                    End If
                End Try

            ' The 8-bit path uses the same two passes, but each Source byte is one pixel and an
            ' encoded pair repeats a single byte.
            Case Imaging.PixelFormat.Format8bppIndexed
                InfoHeader.Compression = BitmapCompressionMode.RLE8   ' 8 bpp RLE
                Try
                    System.Threading.Thread.BeginCriticalRegion()
                    BMPData = Bitmap.LockBits(Bounds, Imaging.ImageLockMode.ReadOnly, Bitmap.PixelFormat)

                    FullImageSize = BMPData.Stride * Bitmap.Height

                    ' Source holds exactly one row. Temp is sized to match.
                    Dim Source(Math.Abs(BMPData.Stride) - 1) As Byte
                    ReDim Data(FullImageSize - 1)
                    Dim Pos As Integer = 0
                    Dim ActualLineWidth As Integer = BMPData.Stride
                    Dim lScan0 As IntPtr = BMPData.Scan0 + FullImageSize - ActualLineWidth ' Start from last line for fast copy
                    Dim Remaining As Integer = FullImageSize - ActualLineWidth
                    Dim Temp(Source.Length - 1) As Byte
                    Dim LastByte As Integer
                    Dim ThisByte As Byte
                    Dim RepeatCount As Integer
                    Dim OutPos As Integer
                    Dim PartialRepeat As Byte

                    For Line As Integer = 0 To Bitmap.Height - 1

                        Runtime.InteropServices.Marshal.Copy(lScan0, Source, 0, ActualLineWidth)
                        lScan0 -= ActualLineWidth

                        ' Seeding LastByte with the first pixel makes that pixel start a run of 1.
                        LastByte = Source(0)
                        RepeatCount = 0
                        OutPos = 0

                        ' This coded could probably be simplified but will do for now
                        For SourcePos As Integer = 0 To Bitmap.Width - 1

                            ThisByte = Source(SourcePos)

                            If ThisByte = LastByte Then   ' We have a pair of matching bytes 
                                RepeatCount += 1
                                ' A count byte can hold at most 255. The 256th equal pixel closes
                                ' a run of 255 and starts a new run of 1, so 300 equal bytes give
                                ' 255 and 45.
                                If RepeatCount = 256 Then   ' Not 255 so we don't need to handle 0
                                    Temp(OutPos) = 255
                                    OutPos += 1
                                    RepeatCount = 1
                                End If
                            Else
                                Temp(OutPos) = CByte(RepeatCount)
                                OutPos += 1
                                LastByte = ThisByte
                                RepeatCount = 1
                            End If
                        Next
                        If RepeatCount >= 1 Then
                            Temp(OutPos) = CByte(RepeatCount)
                        Else
                            OutPos -= 1
                        End If

                        '  Add next line
                        RepeatCount = 0
                        ' Traced with Temp 5, 1, 1, 1: the 5 gives 05 05. The three single pixels
                        ' reach the row end as one group of 3 and give 00 03 07 08 09 plus one
                        ' padding byte. The row then closes with 00 00.
                        Dim CopyPos As Integer = 0
                        For TempPos As Integer = 0 To OutPos
                            ' A run of at least 4 bytes is written as a count and the repeated
                            ' byte.
                            If Temp(TempPos) >= 4 Then
                                RepeatCount = Temp(TempPos)
                                ' A run that reaches the end of Source raises error 6 and abandons
                                ' the rest of the row.
                                If CopyPos + RepeatCount >= Source.Length Then
                                    [Error].Raise(6, String.Format("", "SourcePos", "", CopyPos, RepeatCount, Source.Length), "", "")
                                    RepeatCount = 0
                                    Exit For
                                End If
                                Data(Pos) = CByte(RepeatCount)
                                Pos += 1
                                Data(Pos) = Source(CopyPos)
                                Pos += 1
                                CopyPos += RepeatCount
                                RepeatCount = 0
                            Else
                                For EndPos As Integer = TempPos To OutPos
                                    If Temp(EndPos) >= 4 Then
                                        If EndPos - TempPos = 1 Then
                                            RepeatCount = Temp(TempPos)
                                            Data(Pos) = CByte(RepeatCount)
                                            Pos += 1
                                            Data(Pos) = Source(CopyPos)
                                            Pos += 1
                                            CopyPos += RepeatCount
                                            RepeatCount = 0
                                            Exit For
                                        Else
                                            If RepeatCount < 3 Then
                                                Dim ActualPart As Integer = CopyPos
                                                For GroupPos As Integer = TempPos To EndPos - 1
                                                    Dim GroupRepeat As Byte = Temp(GroupPos)
                                                    Data(Pos) = GroupRepeat
                                                    Pos += 1
                                                    Data(Pos) = Source(CopyPos)
                                                    Pos += 1
                                                    CopyPos += GroupRepeat
                                                Next
                                                ' The group counts just written must add up to the
                                                ' accumulated total. Otherwise error 6 is raised.
                                                If ActualPart + RepeatCount <> CopyPos Then [Error].Raise(6, String.Format("", "ActualPart + RepeatCount", "", CopyPos, RepeatCount, Source.Length), "", "")
                                                RepeatCount = 0
                                                TempPos = EndPos - 1
                                                ' Singles don't need to be containered to lines
                                                Exit For
                                            Else
                                                ' Need to do singles expansion
                                                If CopyPos + RepeatCount >= Source.Length Then
                                                    [Error].Raise(6, String.Format("", "SourcePos", "", CopyPos, RepeatCount, Source.Length), "", "")
                                                    RepeatCount = 0
                                                    Exit For
                                                End If

                                                Data(Pos) = 0
                                                Pos += 1
                                                Data(Pos) = CByte(RepeatCount)
                                                Pos += 1
                                                ' Absolute mode copies the raw bytes unchanged after
                                                ' the zero and count bytes.
                                                Array.Copy(Source, CopyPos, Data, Pos, RepeatCount)
                                                CopyPos += RepeatCount
                                                Pos += RepeatCount
                                                TempPos = EndPos - 1
                                                ' An odd byte count skips one zero byte to keep the
                                                ' next code word-aligned. For 3 bytes, 4 bytes of
                                                ' data are used.
                                                If (RepeatCount And 1) = 1 Then
                                                    Pos += 1
                                                End If
                                                RepeatCount = 0
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        ' The group reaches the end of the row, so the last run
                                        ' joins it and the group is written as separate pairs or
                                        ' as one absolute block.
                                        If EndPos = OutPos Then
                                            RepeatCount += Temp(EndPos)
                                            If CopyPos + RepeatCount > Source.Length Then
                                                [Error].Raise(6, String.Format("", "SourcePos", "", CopyPos, RepeatCount, Source.Length), "", "")
                                                RepeatCount = 0
                                                Exit For
                                            End If

                                            If RepeatCount < 3 Then
                                                Dim ActualPart As Integer = CopyPos
                                                For GroupPos As Integer = TempPos To EndPos
                                                    Dim GroupRepeat As Byte = Temp(GroupPos)
                                                    Data(Pos) = GroupRepeat
                                                    Pos += 1
                                                    Data(Pos) = Source(CopyPos)
                                                    Pos += 1
                                                    CopyPos += GroupRepeat
                                                Next
                                                If ActualPart + RepeatCount <> CopyPos Then [Error].Raise(6, String.Format("", "ActualPart + RepeatCount", "", CopyPos, RepeatCount, Source.Length), "", "")
                                                RepeatCount = 0
                                                TempPos = OutPos + 1
                                                Exit For
                                            Else
                                                Data(Pos) = 0
                                                Pos += 1
                                                Data(Pos) = CByte(RepeatCount)
                                                Pos += 1
                                                Array.Copy(Source, CopyPos, Data, Pos, RepeatCount)
                                                CopyPos += RepeatCount
                                                Pos += RepeatCount
                                                If (RepeatCount And 1) = 1 Then
                                                    Pos += 1
                                                End If
                                                TempPos = OutPos + 1
                                                RepeatCount = 0
                                                Exit For
                                            End If
                                        Else
                                            ' A group may not exceed 255 bytes. When adding this
                                            ' run would reach that limit, the bytes gathered so
                                            ' far are flushed as an absolute block, and a new
                                            ' group starts at this run.
                                            PartialRepeat = Temp(EndPos)
                                            RepeatCount += PartialRepeat
                                            If RepeatCount >= 255 Then
                                                RepeatCount -= PartialRepeat
                                                Data(Pos) = 0
                                                Pos += 1
                                                Data(Pos) = CByte(RepeatCount)
                                                Pos += 1
                                                Array.Copy(Source, CopyPos, Data, Pos, RepeatCount)
                                                CopyPos += RepeatCount
                                                Pos += RepeatCount
                                                TempPos = EndPos
                                                If (RepeatCount And 1) = 1 Then
                                                    Pos += 1
                                                End If
                                                RepeatCount = PartialRepeat
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next

                        ' A count left over here would mean some gathered runs of the row were not
                        ' written. Execution stops in the debugger.
                        If RepeatCount > 0 Then
                            Debugger.Break()
                        End If

                        '  Add end of line
                        Data(Pos) = 0
                        Pos += 1
                        Data(Pos) = 0
                        Pos += 1
                        CopyPos = 0
                    Next

                    '  Add end of data block
                    Data(Pos) = 0
                    Pos += 1
                    Data(Pos) = 1
                    ReDim Preserve Data(Pos)
                    Pos += 1

                Finally
                    Bitmap.UnlockBits(BMPData)
                    System.Threading.Thread.EndCriticalRegion()

                    If Dispose Then
                        Bitmap.Dispose()
                    End If
                End Try

            Case Else
                Return False
        End Select

        ' The image size is the trimmed RLE stream, including the end-of-bitmap marker.
        InfoHeader.ImageSize = Data.Length ' Stop error in previous version
        ' CursorPos now points just past the pixel data, which is where the ICC profile goes.
        CursorPos += Data.Length

        If _ICCData Is Nothing = False Then
            ' InfoHeader was created as BitmapInfoHeaderV5 at the start whenever _ICCData is set,
            ' so this cast holds.
            With CType(InfoHeader, BitmapInfoHeaderV5)
                .ICCProfileSize = _ICCData.Count
                ' The V5 header counts the profile offset from its own start, so the 14-byte file
                ' header is subtracted from the file position.
                .ICCProfileOffset = CursorPos - 14
            End With
            CursorPos += _ICCData.Count
        End If

        ' The file size covers the headers, palette, pixel data and the optional profile.
        FileHeader.FileSize = CursorPos

        ' All results are stored only after both passes succeed, so a False return leaves the
        ' previous state in place. Clearing _Dirty marks the stored parts as matching this encode.
        _Palette = Palette
        _FileHeader = FileHeader
        _InfoHeader = InfoHeader
        _ImageData = New Binary(Data, "", "", BinaryCharSet.Default, -1)
        _Dirty = DirtyFlags.None

        Return True

    End Function
#End Region

End Class

End Namespace
