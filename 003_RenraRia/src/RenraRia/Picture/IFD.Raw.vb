' Builds a decoded raw image from this IFD's strip or tile bytes, in one of four output forms:
' full or thumbnail, as a WPF BitmapSource or a System.Drawing Bitmap. Each of the four raw
' methods repeats the same steps in order: read the whole data block, derive the bytes per row
' from the raw height, choose a RawRoutines decoder type and sample width from the root TIFF's ID
' name, the Make tag and a signature at the head of the data, apply white-balance factors, then
' ask the decoder for its output. The strip helpers treat all strips as one run of bytes addressed
' by a global byte index.
Namespace RenraRia.Picture
Partial Public Class IFD
    Implements UNI_IFD, Localization.ILocalizationResource

#Region "Raw routines"

#Region "Raw picture"

    ''' <summary>
    ''' Returns the full-size decoded image as a BitmapSource, or Nothing when the ID name and Make
    ''' pair has no decoder here or the raw height is zero.
    ''' </summary>
    Public Function RawBitmapSource() As System.Windows.Media.Imaging.BitmapSource
        Dim deqArray As Byte() = {} ' Unconverted or RAW Huffman or some other packed data array.
        Dim oRaw As RawRoutines
        ' RawWidth and RawHeight come from the root TIFF and drive the row-length maths below,
        ' while Root.Width is what the decoder receives as its width.
        Dim sz As Size = New Size(CType(Root, Tiff).RawWidth, CType(Root, Tiff).RawHeight)

        ' The ID name picks the data source: strips for the first and last cases, tiles for the
        ' second.
        Select Case CType(Root, Tiff).IDName
            Case qi.gdo("QŃɖ")
                deqArray = GetStripData().getByteArray(0, -1)
                ' Returns before the division below, which would throw DivideByZeroException on a
                ' zero height.
                If sz.Height = 0 Then Return Nothing
                ' Bytes per row, found by spreading the whole block evenly over the rows;
                ' 12,000,000 bytes over 3000 rows gives 4000. Any remainder is dropped by the
                ' integer division.
                Dim rawltu As Integer = deqArray.Length \ sz.Height

                ' Within this ID name only two Make values are decoded; any other Make returns
                ' Nothing.
                Select Case CType(Tag(ExifTag.Make).Value, String)
                    Case qi.gdo("IŁɊ́р")
                        ' A block that starts with the bytes 10 00 10 00 10 00 (hex) selects the
                        ' Leica decoder; otherwise the Panasonic one is used. Both take a width of
                        ' 16.
                        If deqArray(0) = &H10 AndAlso deqArray(1) = 0 AndAlso deqArray(2) = &H10 AndAlso deqArray(3) = 0 AndAlso deqArray(4) = &H10 AndAlso deqArray(5) = 0 Then
                            ' The root byte order is parsed by name into RawRoutines.ByteOrder, so
                            ' a name with no matching member makes Enum.Parse throw.
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leica)
                        Else
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        End If
                    Case qi.gdo("")
                        ' The Leica decoder is chosen either when the first byte of
                        ' NoiseReductionParams is 5 or when the same six-byte signature is
                        ' present. Because AndAlso binds tighter than OrElse, a missing
                        ' NoiseReductionParams tag falls through to the signature test.
                        If TagExists(ExifTag.NoiseReductionParams) AndAlso CType(Tag(ExifTag.NoiseReductionParams).Value, Byte())(0) = 5 _
                            OrElse (deqArray(0) = &H10 AndAlso deqArray(1) = 0 AndAlso deqArray(2) = &H10 AndAlso deqArray(3) = 0 AndAlso deqArray(4) = &H10 AndAlso deqArray(5) = 0) Then
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leica)
                        ElseIf sz.Width * 2 > rawltu Then
                            ' When a row holds fewer than two bytes per pixel, the samples are
                            ' taken as 12 bits wide. For example, width 4000 with 6000 bytes per
                            ' row gives 8000 > 6000, and 6000 × 8 / 4000 = 12 bits.
                            oRaw = New RawRoutines(deqArray, &HC, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        Else
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        End If
                    Case Else
                        Return Nothing
                End Select

                ' The three multiplier tags are tried first. Any missing tag or failed cast throws
                ' and drops to the next attempt.
                Try
                    oRaw.WhiteAdjustment(CType(Tag(ExifTag.WhiteBalanceRedMultiplier).Value, UInt16),
                                            CType(Tag(ExifTag.WhiteBalanceGreenMultiplier).Value, UInt16),
                                            CType(Tag(ExifTag.WhiteBalanceBlueMultiplier).Value, UInt16), CType(Tag(ExifTag.RawCompression).Value, UInt16))
                Catch
                    Try
                        ' The second attempt uses the red and blue balance tags with a fixed green
                        ' factor of 256 (&H100). RawCompression is still read here, so its absence
                        ' also forces the last fallback.
                        oRaw.WhiteAdjustment(CType(Tag(ExifTag.RedBalance).Value, UInt16), &H100,
                                                CType(Tag(ExifTag.BlueBalance).Value, UInt16), CType(Tag(ExifTag.RawCompression).Value, UInt16))
                    Catch
                        ' Last fallback: unit factors for all three channels and a compression
                        ' value of 0.
                        oRaw.WhiteAdjustment(1, 1, 1, 0)
                    End Try
                End Try

            Case qi.gdo("Nōɒ") ' Tiled
                ' Tiled data is read as one block from the tiles rather than the strips.
                deqArray = GetTileData().getByteArray(0, -1)
                ' Unlike the strip branch, this case has no zero-height guard before the division.
                Dim rawltu As Integer = deqArray.Length \ sz.Height

                ' Tiled data always goes to the Leaf decoder with a width of 16, and gets unit
                ' white-balance factors with no tag lookup.
                oRaw = New RawRoutines(deqArray, 16, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leaf)
                oRaw.WhiteAdjustment(1, 1, 1, 0)
            Case Else
                deqArray = GetStripData().getByteArray(0, -1)
                Dim rawltu As Integer = deqArray.Length \ sz.Height

                ' For other ID names the sample width is derived as row bits over raw width. For
                ' example, 4000 bytes per row × 8 = 32000 bits, and 32000 / 2000 pixels = 16. This
                ' branch applies no white adjustment.
                oRaw = New RawRoutines(deqArray, (rawltu << 3) \ sz.Width, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.[Nothing])
        End Select

        ' Every path that reaches this line has assigned oRaw, because each unhandled Make case
        ' returns early.
        Return oRaw.GetFastRawBitmapSource()
    End Function

    ''' <summary>
    ''' Same selection and white-balance steps as RawBitmapSource, but returns a BitmapSource scaled
    ''' to sz. The image size is named imageSize so that it does not collide with the sz parameter.
    ''' </summary>
    Public Function RawThumbnailBitmapSource(sz As Size) As System.Windows.Media.Imaging.BitmapSource
        Dim deqArray As Byte() = {} ' Unconverted or RAW Huffman or some other packed data array.
        Dim rawltu As Integer ' Row to row difference. (length of each row in Huffman Compressed Data)
        Dim oRaw As RawRoutines
        Dim imageSize As Size = New Size(CType(Root, Tiff).RawWidth, CType(Root, Tiff).RawHeight)

        Select Case CType(Root, Tiff).IDName
            Case qi.gdo("QŃɖ")
                deqArray = GetStripData().getByteArray(0, -1)
                ' Unlike RawBitmapSource, this method divides without first testing for a zero raw
                ' height.
                rawltu = deqArray.Length \ imageSize.Height

                Select Case CType(Tag(ExifTag.Make).Value, String)
                    Case qi.gdo("IŁɊ́р")
                        If deqArray(0) = &H10 AndAlso deqArray(1) = 0 AndAlso deqArray(2) = &H10 AndAlso deqArray(3) = 0 AndAlso deqArray(4) = &H10 AndAlso deqArray(5) = 0 Then
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leica)
                        Else
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        End If
                        Exit Select
                    Case qi.gdo("")
                        If TagExists(ExifTag.NoiseReductionParams) AndAlso CType(Tag(ExifTag.NoiseReductionParams).Value, Byte())(0) = 5 _
                            OrElse (deqArray(0) = &H10 AndAlso deqArray(1) = 0 AndAlso deqArray(2) = &H10 AndAlso deqArray(3) = 0 AndAlso deqArray(4) = &H10 AndAlso deqArray(5) = 0) Then
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leica)
                        ElseIf imageSize.Width * 2 > rawltu Then
                            oRaw = New RawRoutines(deqArray, &HC, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        Else
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        End If
                        Exit Select
                    Case Else
                        Return Nothing
                End Select

                ' White-balance fallbacks run in the same order as in RawBitmapSource:
                ' multipliers, then red and blue balance with green fixed at 256, then unit
                ' factors.
                Try
                    oRaw.WhiteAdjustment(CType(Tag(ExifTag.WhiteBalanceRedMultiplier).Value, UInt16),
                                            CType(Tag(ExifTag.WhiteBalanceGreenMultiplier).Value, UInt16),
                                            CType(Tag(ExifTag.WhiteBalanceBlueMultiplier).Value, UInt16), CType(Tag(ExifTag.RawCompression).Value, UInt16))
                Catch
                    Try
                        oRaw.WhiteAdjustment(CType(Tag(ExifTag.RedBalance).Value, UInt16), &H100,
                                                CType(Tag(ExifTag.BlueBalance).Value, UInt16), CType(Tag(ExifTag.RawCompression).Value, UInt16))
                    Catch
                        oRaw.WhiteAdjustment(1, 1, 1, 0)
                    End Try
                End Try

            Case qi.gdo("Nōɒ") ' Tiled
                deqArray = GetTileData().getByteArray(0, -1)
                rawltu = deqArray.Length \ imageSize.Height
                oRaw = New RawRoutines(deqArray, 16, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leaf)
                oRaw.WhiteAdjustment(1, 1, 1, 0)
            Case Else
                deqArray = GetStripData().getByteArray(0, -1)
                rawltu = deqArray.Length \ imageSize.Height
                ' The sample width is derived from imageSize, the raw dimensions, not from the
                ' requested thumbnail size.
                oRaw = New RawRoutines(deqArray, (rawltu << 3) \ imageSize.Width, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.[Nothing])
        End Select

        ' The decoder scales to the caller's size; the raw dimensions above only shape how the
        ' data is parsed.
        Return oRaw.ReadThumbnailBitmapSource(sz)
    End Function

    ''' <summary>
    ''' Same decoder selection as RawBitmapSource, but returns a System.Drawing Bitmap, including
    ''' the zero-height early return in the first ID name case.
    ''' </summary>
    Public Function RawPicture() As Drawing.Bitmap
        Dim deqArray As Byte() = {} ' Unconverted or RAW Huffman or some other packed data array.
        Dim rawltu As Integer ' Row to row difference. (length of each row in Huffman Compressed Data)
        Dim oRaw As RawRoutines
        Dim sz As Size = New Size(CType(Root, Tiff).RawWidth, CType(Root, Tiff).RawHeight)

        Select Case CType(Root, Tiff).IDName
            Case qi.gdo("QŃɖ")
                deqArray = GetStripData().getByteArray(0, -1)
                If sz.Height = 0 Then Return Nothing
                rawltu = deqArray.Length \ sz.Height

                Select Case CType(Tag(ExifTag.Make).Value, String)
                    Case qi.gdo("IŁɊ́р")
                        If deqArray(0) = &H10 AndAlso deqArray(1) = 0 AndAlso deqArray(2) = &H10 AndAlso deqArray(3) = 0 AndAlso deqArray(4) = &H10 AndAlso deqArray(5) = 0 Then
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leica)
                        Else
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        End If
                        Exit Select
                    Case qi.gdo("")
                        If TagExists(ExifTag.NoiseReductionParams) AndAlso CType(Tag(ExifTag.NoiseReductionParams).Value, Byte())(0) = 5 _
                            OrElse (deqArray(0) = &H10 AndAlso deqArray(1) = 0 AndAlso deqArray(2) = &H10 AndAlso deqArray(3) = 0 AndAlso deqArray(4) = &H10 AndAlso deqArray(5) = 0) Then
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leica)
                        ElseIf sz.Width * 2 > rawltu Then
                            oRaw = New RawRoutines(deqArray, &HC, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        Else
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        End If
                        Exit Select
                    Case Else
                        Return Nothing
                End Select

                Try
                    oRaw.WhiteAdjustment(CType(Tag(ExifTag.WhiteBalanceRedMultiplier).Value, UInt16),
                                            CType(Tag(ExifTag.WhiteBalanceGreenMultiplier).Value, UInt16),
                                            CType(Tag(ExifTag.WhiteBalanceBlueMultiplier).Value, UInt16), CType(Tag(ExifTag.RawCompression).Value, UInt16))
                Catch
                    Try
                        oRaw.WhiteAdjustment(CType(Tag(ExifTag.RedBalance).Value, UInt16), &H100,
                                                CType(Tag(ExifTag.BlueBalance).Value, UInt16), CType(Tag(ExifTag.RawCompression).Value, UInt16))
                    Catch
                        oRaw.WhiteAdjustment(1, 1, 1, 0)
                    End Try
                End Try

            Case qi.gdo("Nōɒ") ' Tiled
                deqArray = GetTileData().getByteArray(0, -1)
                rawltu = deqArray.Length \ sz.Height
                oRaw = New RawRoutines(deqArray, 16, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leaf)
                oRaw.WhiteAdjustment(1, 1, 1, 0)
            Case Else
                deqArray = GetStripData().getByteArray(0, -1)
                rawltu = deqArray.Length \ sz.Height
                oRaw = New RawRoutines(deqArray, (rawltu << 3) \ sz.Width, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.[Nothing])
        End Select

        ' The returned Bitmap is created by the decoder; the caller owns and disposes it.
        Return oRaw.GetFastRawPicture()
    End Function

    ''' <summary>
    ''' Drawing-based counterpart of RawThumbnailBitmapSource; sz is the output size, and imageSize
    ''' holds the raw dimensions used for parsing.
    ''' </summary>
    Public Function RawThumbnail(sz As Size) As Drawing.Bitmap
        Dim deqArray As Byte() = {} ' Unconverted or RAW Huffman or some other packed data array.
        Dim rawltu As Integer ' Row to row difference. (length of each row in Huffman Compressed Data)
        Dim oRaw As RawRoutines
        Dim imageSize As Size = New Size(CType(Root, Tiff).RawWidth, CType(Root, Tiff).RawHeight)

        Select Case CType(Root, Tiff).IDName
            Case qi.gdo("QŃɖ")
                deqArray = GetStripData().getByteArray(0, -1)
                rawltu = deqArray.Length \ imageSize.Height

                Select Case CType(Tag(ExifTag.Make).Value, String)
                    Case qi.gdo("IŁɊ́р")
                        If deqArray(0) = &H10 AndAlso deqArray(1) = 0 AndAlso deqArray(2) = &H10 AndAlso deqArray(3) = 0 AndAlso deqArray(4) = &H10 AndAlso deqArray(5) = 0 Then
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leica)
                        Else
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        End If
                        Exit Select
                    Case qi.gdo("")
                        If TagExists(ExifTag.NoiseReductionParams) AndAlso CType(Tag(ExifTag.NoiseReductionParams).Value, Byte())(0) = 5 _
                            OrElse (deqArray(0) = &H10 AndAlso deqArray(1) = 0 AndAlso deqArray(2) = &H10 AndAlso deqArray(3) = 0 AndAlso deqArray(4) = &H10 AndAlso deqArray(5) = 0) Then
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leica)
                        ElseIf imageSize.Width * 2 > rawltu Then
                            oRaw = New RawRoutines(deqArray, &HC, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        Else
                            oRaw = New RawRoutines(deqArray, &H10, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Panasonic)
                        End If
                        Exit Select
                    Case Else
                        Return Nothing
                End Select

                Try
                    oRaw.WhiteAdjustment(CType(Tag(ExifTag.WhiteBalanceRedMultiplier).Value, UInt16),
                                            CType(Tag(ExifTag.WhiteBalanceGreenMultiplier).Value, UInt16),
                                            CType(Tag(ExifTag.WhiteBalanceBlueMultiplier).Value, UInt16), CType(Tag(ExifTag.RawCompression).Value, UInt16))
                Catch
                    Try
                        oRaw.WhiteAdjustment(CType(Tag(ExifTag.RedBalance).Value, UInt16), &H100,
                                                CType(Tag(ExifTag.BlueBalance).Value, UInt16), CType(Tag(ExifTag.RawCompression).Value, UInt16))
                    Catch
                        oRaw.WhiteAdjustment(1, 1, 1, 0)
                    End Try
                End Try

            Case qi.gdo("Nōɒ") ' Tiled
                deqArray = GetTileData().getByteArray(0, -1)
                rawltu = deqArray.Length \ imageSize.Height
                oRaw = New RawRoutines(deqArray, 16, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.Leaf)
                oRaw.WhiteAdjustment(1, 1, 1, 0)
            Case Else
                deqArray = GetStripData().getByteArray(0, -1)
                rawltu = deqArray.Length \ imageSize.Height
                oRaw = New RawRoutines(deqArray, (rawltu << 3) \ imageSize.Width, Root.Width, rawltu, CType([Enum].Parse(GetType(RawRoutines.ByteOrder), Root.ByteOrder), RawRoutines.ByteOrder), RawRoutines.RawType.[Nothing])
        End Select

        ' As in the other three methods, an unsupported Make in the first ID name case returns
        ' Nothing before this call.
        Return oRaw.ReadThumbnail(sz)
    End Function

#End Region ' Raw picture

#End Region

#Region "Strips"

    ''' <summary>
    ''' Copies strip parts at the given index to a specified size array.
    ''' </summary>
    ''' <param name="index">The index of the strip part to start copying at.</param>
    ''' <param name="bArray">The destination array, which should be sized before being passed in.</param>
    ''' <param name="offset">The destination offset to start from.</param>
    ''' <param name="asize">The number of bytes to add to destination array.</param>
    ''' <param name="elsize">The element size of the data type to be written back to the array.</param>
    ''' <param name="skipBytes">Bytes to skip over.</param>
    Private Sub addStripPart(ByVal index As Integer, ByRef bArray As Byte(), offset As Integer, asize As Integer, elsize As Integer, skipBytes As Integer)
        ' Running count of bytes in the strips already passed, used to turn the global index into
        ' one local to a strip.
        Dim byteOffset As Integer = 0

        ' Strips are scanned in order until the one containing the global index is found. If the
        ' index lies past the last strip, nothing is copied.
        For i As Integer = 0 To mv_Strips.GetUpperBound(0)

            Dim sz As Integer = mv_Strips(i).Count

            ' For example, with strips of 100 and 50 bytes, index 120 fails the first test (120 <
            ' 100 is false), then passes on the second (120 < 150) and becomes local index 20.
            If index < byteOffset + sz Then
                index -= byteOffset
                ' Only the strip holding the start index is read; skipBytes bytes are requested
                ' from that local position.
                Dim readBArray() As Byte = mv_Strips(i).getByteArray(index, skipBytes)
                ' Steps through the read bytes one element at a time, copying the first asize
                ' bytes of each element into the destination. With skipBytes 6, elsize 2 and asize
                ' 1, j takes 0, 2 and 4, and three bytes are packed into bArray.
                For j As Integer = 0 To skipBytes - elsize Step elsize
                    Array.Copy(readBArray, j, bArray, offset, asize)
                    ' offset is passed ByVal, so the advance stays local and the caller's offset
                    ' is unchanged; only bArray's contents are returned.
                    offset += asize
                Next
                Return
            End If

            byteOffset += sz
        Next

    End Sub

    ''' <summary>
    ''' Returns the total byte count across all strips, the same per-strip Count that addStripPart
    ''' uses to place a global index. It is 0 when there are no strips.
    ''' </summary>
    Protected Function CountStrips() As Integer
        Dim byteIndex As Integer = 0
        For i As Integer = 0 To mv_Strips.Count - 1

            byteIndex += mv_Strips(i).Count()
        Next
        Return byteIndex
    End Function

#End Region ' Raw Strips

End Class
End Namespace
