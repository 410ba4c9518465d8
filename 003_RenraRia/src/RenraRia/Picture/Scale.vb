' Resizes a CMSBitmapData pixel buffer to a new Size, either by copying the nearest source pixel
' or by blending four neighbours (bilinear), and returns a new CMSBitmapData in the same pixel
' format. The constructor must run first: it reads the bits per pixel and works out whether
' channels are one byte or two, and most members depend on the _BytesPerSample, _SampleCount and
' _SampleWidth values it sets. ResizeLinear chooses a path from the width and height ratios. The
' bilinear paths build byte-offset tables for columns and rows once, then pass them to a per-pixel
' sampler. Destination rows advance by Stride, so any row padding is skipped.
Imports RenraRia.Picture.ColorProfile.CMS

Namespace RenraRia.Picture
    Partial Public Class Scale
        ''' <summary>
        ''' Source image that all resize and sampling methods read from; the methods only read it
        ''' and always write into a newly created bitmap.
        ''' </summary>
        Protected _BitmapData As CMSBitmapData
        ''' <summary>
        ''' Number of channels per pixel, for example 4 for 32 bpp or 3 for 48 bpp.
        ''' </summary>
        Protected _SampleCount As Integer
        ''' <summary>
        ''' Bytes per channel: 1 by default, and 2 once a pixel is wider than 4 bytes.
        ''' </summary>
        Protected _SampleWidth As Integer = 1
        ''' <summary>
        ''' Despite its name, this holds the byte size of a whole pixel (BitsPerPixel &gt;&gt; 3),
        ''' and it is used as the horizontal step in the pixel array.
        ''' </summary>
        Protected _BytesPerSample As Integer

        ''' <summary>
        ''' Pixels of up to 4 bytes are read as byte channels, and wider pixels as 16-bit channels.
        ''' Example: 24 bpp gives 3 bytes and 3 byte channels, while 64 bpp gives 8 bytes,
        ''' _SampleWidth 2 and 4 ushort channels.
        ''' </summary>
        Public Sub New(ByVal Bitmap As CMSBitmapData)
            _BitmapData = Bitmap
            _BytesPerSample = Bitmap.BitsPerPixel >> 3
            Select Case _BytesPerSample
                Case Is <= 4
                    _SampleCount = _BytesPerSample \ _SampleWidth
                    Exit Select
                Case Else
                    _SampleWidth = 2
                    _SampleCount = _BytesPerSample \ _SampleWidth
                    Exit Select
            End Select
        End Sub

        Public Function ResizeBicubic(ByVal Size As Size) As CMSBitmapData
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns Nothing for an empty Size and a clone when both ratios are exactly 1. If either
        ''' axis keeps more than half its size, the bilinear path for the channel width is used;
        ''' otherwise _ResizeLinear_Simple is used. Example: 1000x800 to 600x300 gives ratios 0.6
        ''' and 0.375, so bilinear is used, while 400x300 gives 0.4 and 0.375, so
        ''' _ResizeLinear_Simple is used.
        ''' </summary>
        Public Function ResizeLinear(ByVal Size As Size) As CMSBitmapData
            If Size.IsEmpty Then
                Return Nothing
            End If
            Dim width As Double = CDbl(Size.Width) / CDbl(Me._BitmapData.Width)
            Dim height As Double = CDbl(Size.Height) / CDbl(Me._BitmapData.Height)
            If (width = 1) AndAlso (height = 1) Then
                Return Me._BitmapData.Clone
            End If
            If (width > 0.5) OrElse (height > 0.5) Then
                If Me._SampleWidth = 1 Then
                    Return Me._ResizeLinear_Byte(Size)
                End If
                Return Me._ResizeLinear_Ushort(Size)
            End If
            Return Me._ResizeLinear_Simple(Size)
        End Function

        ''' <summary>
        ''' Writes one pixel's _SampleCount values as single bytes at consecutive offsets. CByte
        ''' throws an OverflowException for any value above 255, so the values must already be in
        ''' byte range.
        ''' </summary>
        Private Sub _BitmapSetOffset8(ByVal Bitmap As CMSBitmapData, ByVal Offset As Integer, ByVal Sample() As UShort)
            Dim Array As Byte() = Bitmap.PixelArray
            For i As Integer = 0 To (Me._SampleCount - 1)
                Array(Offset) = CByte(Sample(i))
                Offset += 1
            Next
        End Sub

        ''' <summary>
        ''' Copies the raw memory of the first _BytesPerSample bytes of Sample, which is
        ''' _SampleCount ushorts in machine byte order, into the pixel array at Offset.
        ''' </summary>
        Private Sub _BitmapSetOffset16(ByVal Bitmap As CMSBitmapData, ByVal Offset As Integer, ByVal Sample() As UShort)
            Buffer.BlockCopy(Sample, 0, Bitmap.PixelArray, Offset, Me._BytesPerSample)
        End Sub

        ''' <summary>
        ''' Adds up each channel over consecutive pixels whose first byte lies between Offset and
        ''' Length inclusive. Accumulate is cleared on every call, but Totals is only increased, so
        ''' the caller must reset it. Example: with Offset 0, Length 8 and 4 channels, pixels start
        ''' at 0, 4 and 8, Count is 3 and bytes 0 to 11 are read.
        ''' </summary>
        Private Sub _BitmapSumOffset8(ByVal Offset As Integer, ByVal Length As Integer, ByVal Accumulate() As Long, ByRef Totals As Integer)
            Dim Count As Integer = 0
            Array.Clear(Accumulate, 0, Accumulate.Length)
            Do While (Offset <= Length)
                For j As Integer = 0 To (Me._SampleCount - 1)
                    Accumulate(j) += Me._BitmapData.PixelArray()(Offset)
                    Offset += 1
                Next
                Count += 1
            Loop
            Totals = (Totals + Count)
        End Sub

        ''' <summary>
        ''' Sums 16-bit channels with the same inclusive Length rule, copying the span into a ushort
        ''' array first. Example: with Offset 0, Length 12 and 6 bytes per pixel, the array has (12
        ''' + 6) &gt;&gt; 1 = 9 ushorts, i steps 0, 3, 6, and Count is 3.
        ''' </summary>
        Private Sub _BitmapSumOffset16(ByVal Offset As Integer, ByVal Length As Integer, ByVal Accumulate() As Long, ByRef Totals As Integer)
            Dim ValueArray((((Length - Offset) + Me._BytesPerSample) >> 1) - 1) As UShort
            Array.Clear(Accumulate, 0, Accumulate.Length)
            Buffer.BlockCopy(Me._BitmapData.PixelArray, Offset, ValueArray, 0, ValueArray.Length << 1)
            Offset = 0
            Dim Count As Integer = 0
            For i As Integer = 0 To (ValueArray.Length - 1) Step Me._SampleCount
                For j As Integer = 0 To (Me._SampleCount - 1)
                    Accumulate(j) += ValueArray(Offset)
                    Offset += 1
                Next
                Count += 1
            Next
            Totals = (Totals + Count)
        End Sub

        Private Function _ResizeLinear_Byte(ByVal Size As Size) As CMSBitmapData
            Dim Position As Integer

            Dim Bicubic As New Stopwatch
            Dim NewBitmapData As New CMSBitmapData(Size.Width, Size.Height, -1, Me._BitmapData.PixelFormat)
            Bicubic.Start()

            Dim Offset As Integer = 0

            Dim x As Double
            Dim fX As Double

            ' yA maps a source column to its byte offset within a row and yB maps a source row to
            ' its starting byte offset. Each table has two extra entries that repeat the last real
            ' offset, so a sampler reading LocationX+1 or LocationY+1 at the right or bottom edge
            ' reads the edge pixel again.
            Dim yA As Integer() = New Integer(Me._BitmapData.Width + 1) {}
            Dim yB As Integer() = New Integer(Me._BitmapData.Height + 1) {}
            For i As Integer = 0 To (Me._BitmapData.Height - 1)
                yB(i) = Position
                Position += Me._BitmapData.Stride
            Next
            For z As Integer = Me._BitmapData.Height To (Me._BitmapData.Height + 1)
                yB(z) = yB(z - 1)
            Next
            Position = 0
            For j As Integer = 0 To (Me._BitmapData.Width - 1)
                yA(j) = Position
                Position += Me._BytesPerSample
            Next
            For z As Integer = Me._BitmapData.Width To (Me._BitmapData.Width + 1)
                yA(z) = yA(z - 1)
            Next

            ' Here fX carries the vertical fraction y/Height and x the horizontal one, and both
            ' stay in [0, 1). They are passed to the sampler as (x, fX), so inside the sampler fX
            ' is horizontal.
            For y As Integer = 0 To (NewBitmapData.Height - 1)
                Position = Offset
                fX = (y / NewBitmapData.Height)
                For z As Integer = 0 To (NewBitmapData.Width - 1)
                    x = (z / NewBitmapData.Width)
                    Me._BitmapSample8(x, fX, NewBitmapData, Position, yA, yB)
                    Position += Me._BytesPerSample
                Next z
                Offset += NewBitmapData.Stride
            Next y
            Bicubic.Stop()

            Return NewBitmapData
        End Function

        ''' <summary>
        ''' Works the same way as _ResizeLinear_Byte, including the same edge-padded offset tables,
        ''' but samples through _BitmapSample16 for 2-byte channels.
        ''' </summary>
        Private Function _ResizeLinear_Ushort(ByVal Size As Size) As CMSBitmapData
            Dim Bicubic As New Stopwatch
            Dim NewBitmapData As New CMSBitmapData(Size.Width, Size.Height, -1, Me._BitmapData.PixelFormat)
            Bicubic.Start()

            Dim Offset As Integer = 0
            Dim Position As Integer = 0
            Dim x As Double
            Dim fX As Double

            Dim yA As Integer() = New Integer(Me._BitmapData.Width + 1) {}
            Dim yB As Integer() = New Integer(Me._BitmapData.Height + 1) {}
            For i As Integer = 0 To (Me._BitmapData.Height - 1)
                yB(i) = Position
                Position += Me._BitmapData.Stride
            Next
            For z As Integer = Me._BitmapData.Height To (Me._BitmapData.Height + 1)
                yB(z) = yB(z - 1)
            Next
            Position = 0
            For j As Integer = 0 To (Me._BitmapData.Width - 1)
                yA(j) = Position
                Position += Me._BytesPerSample
            Next
            For z As Integer = Me._BitmapData.Width To (Me._BitmapData.Width + 1)
                yA(z) = yA(z - 1)
            Next

            For y As Integer = 0 To (NewBitmapData.Height - 1)
                Position = Offset
                fX = (y / NewBitmapData.Height)
                For z As Integer = 0 To (NewBitmapData.Width - 1)
                    x = (z / NewBitmapData.Width)
                    Me._BitmapSample16(x, fX, NewBitmapData, Position, yA, yB)
                    Position += Me._BytesPerSample
                Next z
                Offset += NewBitmapData.Stride
            Next y
            Bicubic.Stop()

            Return NewBitmapData
        End Function

        ''' <summary>
        ''' Fractions are divided by size minus 1, so the last destination row and column land
        ''' exactly on 1.0. CInt(1.0 * Height) is Height, which the clamp pulls back to Height-1.
        ''' Example: source height 4 to 3 rows gives 0, 2 and 4, clamped to 3. CInt rounds halves to
        ''' even. Each copy moves a whole pixel of _BytesPerSample bytes.
        ''' </summary>
        Public Function ResizeNearestNeighbor(ByVal Size As Size) As CMSBitmapData
            Dim Bicubic As New Stopwatch
            Dim NewBitmapData As New CMSBitmapData(Size.Width, Size.Height, -1, Me._BitmapData.PixelFormat)
            Bicubic.Start()

            Dim Offset As Integer = 0
            Dim Position As Integer
            Dim x As Double
            Dim fX As Double

            For y As Integer = 0 To (NewBitmapData.Height - 1)
                Position = Offset
                fX = (y / System.Math.Max(NewBitmapData.Height - 1, 1))
                For z As Integer = 0 To (NewBitmapData.Width - 1)
                    x = (z / System.Math.Max(NewBitmapData.Width - 1, 1))
                    Array.Copy(Me._BitmapData.PixelArray, System.Math.Min(System.Math.Max(CInt(fX * Me._BitmapData.Height), 0), (Me._BitmapData.Height - 1)) * Me._BitmapData.Stride + System.Math.Min(System.Math.Max(CInt(x * Me._BitmapData.Width), 0), (Me._BitmapData.Width - 1)) * Me._BytesPerSample, NewBitmapData.PixelArray, Position, Me._BytesPerSample)
                    Position += Me._BytesPerSample
                Next z
                Offset += NewBitmapData.Stride
            Next y
            Bicubic.Stop()

            Return NewBitmapData
        End Function

        ''' <summary>
        ''' Copies the single pixel nearest to the fractional position into Sample, rounding the
        ''' scaled coordinates with CInt.
        ''' </summary>
        Private Sub _BitmapSample8(ByVal fX As Double, ByVal fY As Double, ByVal Sample() As Byte)
            Dim Key As Integer
            Dim X As Integer = CInt(fX * Me._BitmapData.Width)
            Dim Y As Integer = CInt(fY * Me._BitmapData.Height)
            X = System.Math.Min(System.Math.Max(X, 0), Me._BitmapData.Width)
            Y = System.Math.Min(System.Math.Max(Y, 0), Me._BitmapData.Height)
            Key = ((Y * Me._BitmapData.Stride) + (X * Me._BytesPerSample))
            Array.Copy(Me._BitmapData.PixelArray, Key, Sample, 0, Me._BytesPerSample)
        End Sub

        ''' <summary>
        ''' Blends the four pixels around the sample point, weighting by DeltaX and DeltaY, and
        ''' writes _BytesPerSample bytes at Offset in Destination. Each byte is one channel, because
        ''' this path only runs when _SampleWidth is 1.
        ''' </summary>
        Private Sub _BitmapSample8(ByVal fX As Double, ByVal fY As Double, ByVal Destination As CMSBitmapData, ByVal Offset As Integer, ByVal IndexX() As Integer, ByVal IndexY() As Integer)
            Dim Key As Integer
            Dim Sample00(Me._BytesPerSample - 1) As Byte
            Dim Sample01(Me._BytesPerSample - 1) As Byte
            Dim Sample10(Me._BytesPerSample - 1) As Byte
            Dim Sample11(Me._BytesPerSample - 1) As Byte

            ' The -0.5 puts the sample point on pixel centres. OffsetX is held at 0 or more, so
            ' the first column takes the edge pixel and LocationX is at 0 or more; since fX
            ' stays below 1, LocationX is at most Width-1. Example: width 1000 to 600, z=599 gives
            ' OffsetX of about 997.83, LocationX 997, DeltaX of about 0.83.
            Dim OffsetX As Double = System.Math.Max((fX * Me._BitmapData.Width) - 0.5, 0)
            Dim LocationX As Integer = CInt(Math.Truncate(OffsetX))
            Dim DeltaX As Double = OffsetX - LocationX

            Dim OffsetY As Double = System.Math.Max((fY * Me._BitmapData.Height) - 0.5, 0)
            Dim LocationY As Integer = CInt(Math.Truncate(OffsetY))
            Dim DeltaY As Double = OffsetY - LocationY

            Key = ((LocationY * Me._BitmapData.Stride) + (LocationX * Me._BytesPerSample))

            ' The source bytes are read through the IndexX and IndexY tables rather than Key, so
            ' that the +1 neighbours at the last column or row reuse the padded edge entries.
            Array.Copy(Me._BitmapData.PixelArray, IndexX(LocationX) + IndexY(LocationY), Sample00, 0, Me._BytesPerSample)
            Array.Copy(Me._BitmapData.PixelArray, IndexX(LocationX + 1) + IndexY(LocationY), Sample01, 0, Me._BytesPerSample)
            Array.Copy(Me._BitmapData.PixelArray, IndexX(LocationX) + IndexY(LocationY + 1), Sample10, 0, Me._BytesPerSample)
            Array.Copy(Me._BitmapData.PixelArray, IndexX(LocationX + 1) + IndexY(LocationY + 1), Sample11, 0, Me._BytesPerSample)

            For i As Integer = 0 To (Me._BytesPerSample - 1)
                ' Example: DeltaX 0.25, DeltaY 0.5, with samples 100 and 200 in both the top and
                ' bottom pairs, gives 0.75 * 100 + 0.25 * 200 = 125 for each pair, so the result
                ' is 125. The value is clamped to 0..255 before CByte.
                Destination.PixelArray()(Offset + i) = CByte(System.Math.Min(System.Math.Max(((1 - DeltaY) * (((1 - DeltaX) * Sample00(i)) + (DeltaX * Sample01(i)))) + (DeltaY * (((1 - DeltaX) * Sample10(i)) + (DeltaX * Sample11(i)))), 0), 255))
            Next i
        End Sub

        ''' <summary>
        ''' Same bilinear blend for 16-bit channels. Each of the four neighbours is block-copied
        ''' into _SampleCount ushorts in machine byte order, and each blended channel goes to
        ''' IConvert.setUShort, with Offset advancing 2 bytes per channel.
        ''' </summary>
        Private Sub _BitmapSample16(ByVal fX As Double, ByVal fY As Double, ByVal Destination As CMSBitmapData, ByVal Offset As Integer, ByVal IndexX() As Integer, ByVal IndexY() As Integer)
            Dim Key As Integer
            Dim Sample00(Me._SampleCount - 1) As UShort
            Dim Sample01(Me._SampleCount - 1) As UShort
            Dim Sample10(Me._SampleCount - 1) As UShort
            Dim Sample11(Me._SampleCount - 1) As UShort

            Dim OffsetX As Double = System.Math.Max((fX * Me._BitmapData.Width) - 0.5, 0)
            Dim LocationX As Integer = CInt(Math.Truncate(OffsetX))
            Dim DeltaX As Double = OffsetX - LocationX

            Dim OffsetY As Double = System.Math.Max((fY * Me._BitmapData.Height) - 0.5, 0)
            Dim LocationY As Integer = CInt(Math.Truncate(OffsetY))
            Dim DeltaY As Double = OffsetY - LocationY

            Key = ((LocationY * Me._BitmapData.Stride) + (LocationX * Me._BytesPerSample))

            Buffer.BlockCopy(Me._BitmapData.PixelArray, IndexX(LocationX) + IndexY(LocationY), Sample00, 0, Me._BytesPerSample)
            Buffer.BlockCopy(Me._BitmapData.PixelArray, IndexX(LocationX + 1) + IndexY(LocationY), Sample01, 0, Me._BytesPerSample)
            Buffer.BlockCopy(Me._BitmapData.PixelArray, IndexX(LocationX) + IndexY(LocationY + 1), Sample10, 0, Me._BytesPerSample)
            Buffer.BlockCopy(Me._BitmapData.PixelArray, IndexX(LocationX + 1) + IndexY(LocationY + 1), Sample11, 0, Me._BytesPerSample)
            For i As Integer = 0 To (Me._SampleCount - 1)
                ' The result is clamped to 0..65535 before CUShort, so the conversion cannot
                ' overflow.
                IConvert.setUShort(Destination.PixelArray, Offset, CUShort(System.Math.Min(System.Math.Max(((1 - DeltaY) * (((1 - DeltaX) * Sample00(i)) + (DeltaX * Sample01(i)))) + (DeltaY * (((1 - DeltaX) * Sample10(i)) + (DeltaX * Sample11(i)))), 0), UShort.MaxValue)))
                Offset += 2
            Next i
        End Sub

        ''' <summary>
        ''' Its signature matches both _BitmapSetOffset8 and _BitmapSetOffset16, so either channel
        ''' width can be bound to it.
        ''' </summary>
        Private Delegate Sub BitmapSetOffsetHandler(ByVal Bitmap As CMSBitmapData, ByVal Offset As Integer, ByVal Sample() As UShort)
        ''' <summary>
        ''' Its signature matches both _BitmapSumOffset8 and _BitmapSumOffset16, including the ByRef
        ''' running Totals.
        ''' </summary>
        Private Delegate Sub BitmapSumOffsetHandler(ByVal Offset As Integer, ByVal Length As Integer, ByVal Accumulate() As Long, ByRef Totals As Integer)

        ''' <summary>
        ''' Shared by every Scale instance, and used by _BitmapSample16 to store 16-bit channel
        ''' values.
        ''' </summary>
        Protected Shared IConvert As New IConvert
    End Class
End Namespace
