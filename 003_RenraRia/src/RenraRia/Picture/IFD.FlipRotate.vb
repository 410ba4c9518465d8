#If Not UNITY Then
Imports System.DirectoryServices
Imports System.Drawing.Imaging
#End If
Imports RenraRia.Tools
Imports RenraRia.Tools.Szudzik
Imports RenraRia.Localization

Namespace RenraRia.Picture
    Partial Public Class IFD
        Implements UNI_IFD, ILocalizationResource

#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Container this IFD belongs to; its ByteOrder is given to every Binary buffer that Flip,
        ''' Rotate, SetStrips and GetStripData create, so that new strips match the file's byte
        ''' order.
        ''' </summary>
        Public Root As TiffContainer
#End If

#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Strip buffers in file order. Flip, Rotate and GetStripData join them end to end into one
        ''' pixel buffer, and each SetStrips overload replaces the whole array.
        ''' </summary>
        Private mv_Strips() As Binary 'This should contain the data for the pixel rows for this IFD.
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Kept between SetStrips calls: a call whose RowsPerStrip argument is 0 or less leaves
        ''' this value as it is and writes it back to the RowsPerStrip tag.
        ''' </summary>
        Private mv_RowsPerStrip As Int32
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Tile buffers in the order GetTileData reads them: left to right within a band of tiles,
        ''' then band by band from the top.
        ''' </summary>
        Private mv_Tiles() As Binary
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Embedded thumbnail that Flip and Rotate turn instead when the strips are not plain
        ''' uncompressed pixel data.
        ''' </summary>
        Private mv_JPEGThumbnail As Binary
#End If

        ''' <summary>
        ''' Returns True only if the pixel strips or the thumbnail were changed. Compression 1
        ''' strips are flipped in memory, compression 5 stops at once with False, and any other
        ''' value, or no Compression tag, goes on to the thumbnail.
        ''' </summary>
        Public Function Flip(flipType As Flip) As Boolean
            Select Case flipType
                Case RenraRia.Picture.Flip.None
                    Return False
            End Select

            Dim rdone As Boolean = False
            ' An empty strip array skips straight to the thumbnail branch.
            If mv_Strips.Length > 0 Then
                Dim photo As IFDTag = Me.Tag(ExifTag.Compression)
                If TypeOf photo Is IFDTag Then
                    Select Case CInt(photo.Value)
                        Case 5
                            Return False
                        Case 1
                            Dim _StripCount As Int32 = 0
                            For i As Int32 = 0 To mv_Strips.GetUpperBound(0)
                                _StripCount += mv_Strips(i).Count
                            Next
                            Dim stripdata As New Binary(Nothing, Root.ByteOrder, 0, BinaryCharSet.Default, -1)
                            stripdata.Resize(_StripCount)
                            For i As Int32 = 0 To mv_Strips.GetUpperBound(0)
                                stripdata.setByteArrayByCursor(mv_Strips(i).getByteArray(-1, -1), -1)
                            Next
                            ' The strips are merged into a single strip with RowsPerStrip equal to
                            ' the image height before any check below. A later Return False still
                            ' leaves the IFD holding that one merged strip.
                            Me.SetStrips(stripdata, CInt(Me.Tag(ExifTag.ImageLength).Value))
                            Dim bitsperpixel As Int32 = 0
                            Try
                                ' Holds a byte count per pixel despite its name. With no usable
                                ' BitsPerSample, one byte per sample is assumed; if
                                ' SamplesPerPixel also cannot be read, it is 1.
                                bitsperpixel = CInt(Me.Tag(ExifTag.SamplesPerPixel).Value)
                            Catch
                                bitsperpixel = 1
                            End Try
                            Dim bitspersample() As UInt16 = New UInt16() {}
                            Try
                                bitspersample = CType(Me.Tag(ExifTag.BitsPerSample).Value, UInt16())
                            Catch
                            End Try
                            ' Adds the bits of all samples and rounds up to whole bytes: {8,8,8}
                            ' gives 24, then (24+7)\8 = 3, and {1} gives (1+7)\8 = 1 byte.
                            If bitspersample.Length <> 0 Then
                                bitsperpixel = 0
                                For i As Int32 = 0 To bitspersample.GetUpperBound(0)
                                    bitsperpixel += bitspersample(i)
                                Next
                                bitsperpixel += 7 'Round up
                                bitsperpixel \= 8 'Convert totals to bytes per pixel
                            End If
                            Dim s() As Byte = stripdata.getByteArray(-1, -1)
                            Dim w As Int32 = CInt(Me.Tag(ExifTag.ImageWidth).Value)
                            Dim height As Int32 = CInt(Me.Tag(ExifTag.ImageLength).Value)
                            ' Stops before any copy would index past the buffer, using the width,
                            ' height and bytes per pixel just derived.
                            If Not IsPixelLayoutValid(w, height, bitsperpixel, s.Length) Then Return False
                            Dim rowwidth As Int32 = w * bitsperpixel 'Byte count of a row
                            Select Case flipType
                                Case RenraRia.Picture.Flip.Horizontal 'Flips each row
                                    Dim d(s.GetUpperBound(0)) As Byte
                                    'This needs to copy the pixels for each row and flip them
                                    Dim sidx As Int32 = _StripCount - rowwidth
                                    Dim didx As Int32 = 0
                                    Dim rowstart As Int32 = 0
                                    ' Each row is reversed within itself. With w=4 and 3 bytes per
                                    ' pixel, rowwidth is 12, so the pixel at offset 0 goes to 9
                                    ' and the one at 9 goes to 0. Bytes inside one pixel keep
                                    ' their order.
                                    For j As Int32 = 0 To height - 1
                                        didx = rowstart
                                        sidx = didx + rowwidth - bitsperpixel
                                        For i As Int32 = 0 To w - 1
                                            Array.Copy(s, didx, d, sidx, bitsperpixel)
                                            didx += bitsperpixel
                                            sidx -= bitsperpixel
                                        Next
                                        rowstart += rowwidth
                                    Next
                                    ' The flipped buffer becomes the only strip. Width and height
                                    ' are unchanged, so the same RowsPerStrip stays valid.
                                    Me.SetStrips(d, height)
                                    s = Nothing 'So it gets released
                                    Return True
                                Case RenraRia.Picture.Flip.Vertical  'Flips the rows
                                    Dim d(s.GetUpperBound(0)) As Byte
                                    'This needs to swap all the rows
                                    If _StripCount <> s.Length OrElse _StripCount Mod rowwidth <> 0 Then Return False
                                    Dim sidx As Int32 = _StripCount - rowwidth
                                    ' The row at offset i lands at total - rowwidth - i: with 3
                                    ' rows of 12 bytes, the row at 0 goes to 24 and the row at 24
                                    ' goes to 0.
                                    For i As Int32 = 0 To _StripCount - 1 Step rowwidth
                                        Array.Copy(s, i, d, sidx, rowwidth)
                                        sidx -= rowwidth
                                    Next
                                    Me.SetStrips(d, height)
                                    s = Nothing 'So it gets released
                                    Return True
                            End Select
                            ' Reached only for Flip values other than None, Horizontal and
                            ' Vertical; the thumbnail is not tried in that case.
                            Return False
                        ' Compression values 2, 3 and 4 do nothing here and fall through to the
                        ' thumbnail branch.
                        Case 2, 3, 4
                    End Select
                End If
            End If
            ' Flips the thumbnail through a JPEG wrapper. ConvertToThumbnail runs whatever Flip
            ' returned, but the stored thumbnail is replaced only when the flip succeeded.
            If TypeOf mv_JPEGThumbnail Is Binary Then
                Dim j As New JPEG(mv_JPEGThumbnail)
                j.Type = JPEGType.Thumbnail
                rdone = j.Flip(flipType)
                j.ConvertToThumbnail()
                If rdone = True Then
                    mv_JPEGThumbnail = j.Data
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Same flow as Flip: uncompressed strips are rotated in memory, and other compression
        ''' values fall back to the thumbnail. Only _90 and _270 swap the ImageWidth and ImageLength
        ''' tags; any other non-zero value reverses the pixel order, turning the image half way.
        ''' </summary>
        Public Function Rotate(Degrees As JPEG.RotateDegrees) As Boolean
            Select Case Degrees
                Case JPEG.RotateDegrees._0
                    Return False
            End Select

            Dim rdone As Boolean = False
            ' The strip join, byte-per-pixel sum and layout check below work exactly as in Flip,
            ' including the merge into one strip before validation.
            If mv_Strips.Length > 0 Then
                Dim photo As IFDTag = Me.Tag(ExifTag.Compression)
                If TypeOf photo Is IFDTag Then
                    Select Case CInt(photo.Value)
                        Case 5
                            Return False
                        Case 1
                            Dim _StripCount As Int32 = 0
                            For i As Int32 = 0 To mv_Strips.GetUpperBound(0)
                                _StripCount += mv_Strips(i).Count
                            Next
                            Dim stripdata As New Binary(Nothing, Root.ByteOrder, 0, BinaryCharSet.Default, -1)
                            stripdata.Resize(_StripCount)
                            For i As Int32 = 0 To mv_Strips.GetUpperBound(0)
                                stripdata.setByteArrayByCursor(mv_Strips(i).getByteArray(-1, -1), -1)
                            Next
                            Me.SetStrips(stripdata, CInt(Me.Tag(ExifTag.ImageLength).Value))
                            Dim bitsperpixel As Int32 = 0
                            Try
                                bitsperpixel = CInt(Me.Tag(ExifTag.SamplesPerPixel).Value)
                            Catch
                                bitsperpixel = 1
                            End Try
                            Dim bitspersample() As UInt16 = New UInt16() {}
                            Try
                                bitspersample = CType(Me.Tag(ExifTag.BitsPerSample).Value, UInt16())
                            Catch
                            End Try
                            If bitspersample.Length <> 0 Then
                                bitsperpixel = 0
                                For i As Int32 = 0 To bitspersample.GetUpperBound(0)
                                    bitsperpixel += bitspersample(i)
                                Next
                                bitsperpixel += 7 'Round up
                                bitsperpixel \= 8 'Convert totals to bytes per pixel
                            End If
                            Dim s() As Byte = stripdata.getByteArray(-1, -1)
                            Dim w As Int32 = CInt(Me.Tag(ExifTag.ImageWidth).Value)
                            Dim height As Int32 = CInt(Me.Tag(ExifTag.ImageLength).Value)
                            If Not IsPixelLayoutValid(w, height, bitsperpixel, s.Length) Then Return False
                            Dim rowwidth As Int32 = w * bitsperpixel 'Byte count of a row
                            Select Case Degrees
                                Case JPEG.RotateDegrees._90
                                    Dim d(s.GetUpperBound(0)) As Byte
                                    'This needs to copy the pixels for each row and put them in a new row
                                    Dim hh As Int32 = height
                                    Dim ww As Int32 = w
                                    ' After a quarter turn a row is as many pixels long as the old
                                    ' image was high, so the new row length is height * bytes per
                                    ' pixel.
                                    Dim newrowwidth As Int32 = hh * bitsperpixel
                                    Dim sidx As Int32 = 0
                                    Dim didx As Int32 = 0
                                    For j As Int32 = 0 To height - 1
                                        ' Source row j becomes column hh-1-j, walked downward one
                                        ' new row per pixel. For w=3, h=2 and 1 byte per pixel,
                                        ' row 0 goes to offsets 1, 3, 5 and row 1 to 0, 2, 4, so
                                        ' the top row ends up as the right column.
                                        didx = (hh - 1 - j) * bitsperpixel
                                        For i As Int32 = 0 To w - 1
                                            Array.Copy(s, sidx, d, didx, bitsperpixel)
                                            didx += newrowwidth
                                            sidx += bitsperpixel
                                        Next
                                    Next
                                    ' The width and length tags are swapped because the old height
                                    ' is now the width.
                                    Me.Tag(ExifTag.ImageWidth).Value = hh
                                    Me.Tag(ExifTag.ImageLength).Value = ww
                                    ' The old width is now the height, so it is passed as
                                    ' RowsPerStrip for the single new strip.
                                    Me.SetStrips(d, ww)
                                    s = Nothing
                                    d = Nothing
                                    Return True
                                Case JPEG.RotateDegrees._270
                                    Dim d(s.GetUpperBound(0)) As Byte
                                    'This needs to copy the pixels for each row and put them in a new row
                                    Dim hh As Int32 = height
                                    Dim ww As Int32 = w
                                    Dim newrowwidth As Int32 = hh * bitsperpixel
                                    Dim sidx As Int32 = 0
                                    Dim didx As Int32 = 0
                                    For j As Int32 = 0 To height - 1
                                        ' Source row j becomes column j, written from the bottom
                                        ' row upward. For w=3, h=2 and 1 byte per pixel, row 0
                                        ' goes to offsets 4, 2, 0 and row 1 to 5, 3, 1, so the top
                                        ' row ends up as the left column read bottom to top.
                                        didx = (ww - 1) * newrowwidth + (j * bitsperpixel)
                                        For i As Int32 = 0 To w - 1
                                            Array.Copy(s, sidx, d, didx, bitsperpixel)
                                            didx -= newrowwidth
                                            sidx += bitsperpixel
                                        Next
                                    Next
                                    Me.Tag(ExifTag.ImageWidth).Value = hh
                                    Me.Tag(ExifTag.ImageLength).Value = ww
                                    Me.SetStrips(d, ww)
                                    s = Nothing
                                    d = Nothing
                                    Return True
                                    'Generic flips the whole image)
                                Case Else
                                    ' Reversing every pixel of the whole buffer swaps both rows
                                    ' and columns at once. The dimensions stay the same, so no
                                    ' tags change.
                                    Dim d(s.GetUpperBound(0)) As Byte
                                    'This needs to swap all the rows
                                    If _StripCount <> s.Length OrElse _StripCount Mod bitsperpixel <> 0 Then Return False
                                    Dim sidx As Int32 = _StripCount - bitsperpixel
                                    Dim didx As Int32 = 0
                                    For i As Int32 = 0 To _StripCount - 1 Step bitsperpixel
                                        Array.Copy(s, didx, d, sidx, bitsperpixel)
                                        sidx -= bitsperpixel
                                        didx += bitsperpixel
                                    Next
                                    Me.SetStrips(d, CInt(Me.Tag(ExifTag.ImageLength).Value))
                                    s = Nothing
                                    Return True
                            End Select
                        ' As in Flip, compression 2, 3 and 4 fall through to rotating the
                        ' thumbnail.
                        Case 2, 3, 4
                    End Select
                End If
            End If
            ' The thumbnail is rotated through a JPEG wrapper and stored back only if JPEG.Rotate
            ' reported success.
            If TypeOf mv_JPEGThumbnail Is Binary Then
                Dim j As New JPEG(mv_JPEGThumbnail)
                j.Type = JPEGType.Thumbnail
                rdone = j.Rotate(Degrees)
                j.ConvertToThumbnail()
                If rdone = True Then
                    mv_JPEGThumbnail = j.Data
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Checks that width, height and bytes per pixel are positive and that height full rows fit
        ''' in length bytes. The math uses Int64 so that a large width times bytes per pixel cannot
        ''' overflow: 1000 × 3 = 3000 bytes per row, and 100 rows need 300000 ≤ length.
        ''' </summary>
        Private Shared Function IsPixelLayoutValid(width As Int32, height As Int32, bytesPerPixel As Int32, length As Int32) As Boolean
            If width <= 0 OrElse height <= 0 OrElse bytesPerPixel <= 0 Then Return False
            Dim rowbytes As Int64 = CLng(width) * bytesPerPixel
            If rowbytes > length Then Return False
            Return rowbytes * height <= length
        End Function

        ''' <summary>
        ''' Copies the references from Strips into a new array, so later changes to the caller's
        ''' array slots do not reach this IFD.
        ''' </summary>
        Public Sub SetStrips(Strips() As Binary, Optional RowsPerStrip As Int32 = 0)
            mv_Strips = Nothing
            ReDim mv_Strips(Strips.GetUpperBound(0))
            For i As Int32 = 0 To Strips.GetUpperBound(0)
                mv_Strips(i) = Strips(i)
            Next
            ' StripOffsets and StripByteCounts are reset to zero-filled Int32 arrays with one
            ' entry per strip, so both tags always have as many entries as mv_Strips.
            Me.TagAdd(ExifTag.StripOffsets, Nothing, Nothing).Value = CType(Array.CreateInstance(GetType(Int32), mv_Strips.GetUpperBound(0) + 1), Int32())
            Me.TagAdd(ExifTag.StripByteCounts, Nothing, Nothing).Value = CType(Array.CreateInstance(GetType(Int32), mv_Strips.GetUpperBound(0) + 1), Int32())
            ' A positive argument replaces the stored rows per strip. The tag is then written only
            ' if the stored value is positive, so passing 0 keeps and rewrites the earlier value.
            If RowsPerStrip > 0 Then mv_RowsPerStrip = RowsPerStrip
            If mv_RowsPerStrip > 0 Then Me.TagAdd(ExifTag.RowsPerStrip, mv_RowsPerStrip, Nothing)
        End Sub
        ''' <summary>
        ''' Wraps the raw bytes in a single Binary with the container's byte order and makes it the
        ''' only strip; the tags are handled as in the other overloads.
        ''' </summary>
        Public Sub SetStrips(StripData() As Byte, Optional RowsPerStrip As Int32 = 0)
            mv_Strips = Nothing
            ReDim mv_Strips(0)
            mv_Strips(0) = New Binary(StripData, Root.ByteOrder, 0, BinaryCharSet.Default, -1)
            Me.TagAdd(ExifTag.StripOffsets, Nothing, Nothing).Value = CType(Array.CreateInstance(GetType(Int32), mv_Strips.GetUpperBound(0) + 1), Int32())
            Me.TagAdd(ExifTag.StripByteCounts, Nothing, Nothing).Value = CType(Array.CreateInstance(GetType(Int32), mv_Strips.GetUpperBound(0) + 1), Int32())
            If RowsPerStrip > 0 Then mv_RowsPerStrip = RowsPerStrip
            If mv_RowsPerStrip > 0 Then Me.TagAdd(ExifTag.RowsPerStrip, mv_RowsPerStrip, Nothing)
        End Sub
        ''' <summary>
        ''' Makes the given Binary the only strip, as Flip and Rotate need after merging the strips.
        ''' </summary>
        Public Sub SetStrips(Strip As Binary, Optional RowsPerStrip As Int32 = 0)
            mv_Strips = Nothing
            ReDim mv_Strips(0)
            mv_Strips(0) = Strip
            Me.TagAdd(ExifTag.StripOffsets, Nothing, Nothing).Value = CType(Array.CreateInstance(GetType(Int32), mv_Strips.GetUpperBound(0) + 1), Int32())
            Me.TagAdd(ExifTag.StripByteCounts, Nothing, Nothing).Value = CType(Array.CreateInstance(GetType(Int32), mv_Strips.GetUpperBound(0) + 1), Int32())
            If RowsPerStrip > 0 Then mv_RowsPerStrip = RowsPerStrip
            If mv_RowsPerStrip > 0 Then Me.TagAdd(ExifTag.RowsPerStrip, mv_RowsPerStrip, Nothing)
        End Sub
        ''' <summary>
        ''' Joins all strips into a new buffer in strip order, leaving mv_Strips unchanged. Each
        ''' setByteArrayByCursor call writes right after the previous one. With no bytes at all, an
        ''' empty Binary is returned.
        ''' </summary>
        Public Function GetStripData() As Binary
            Dim _StripCount As Int32 = 0
            For i As Int32 = 0 To mv_Strips.GetUpperBound(0)
                _StripCount += mv_Strips(i).Count
            Next
            Dim stripdata As New Binary(Nothing, Root.ByteOrder, 0, BinaryCharSet.Default, -1)
            stripdata.Resize(_StripCount)
            If _StripCount <> 0 Then
                For j As Int32 = 0 To mv_Strips.GetUpperBound(0)
                    stripdata.setByteArrayByCursor(mv_Strips(j).getByteArray(-1, -1), -1)
                Next
            End If
            Return stripdata
        End Function

        ''' <summary>
        ''' A negative index is treated as 0; an index past the last tile, or having no tiles,
        ''' yields Nothing.
        ''' </summary>
        Public Function GetTileData(Index As Int32) As Binary
            If Index < 0 Then Index = 0
            If mv_Tiles.Length = 0 Then Return Nothing
            If Index >= mv_Tiles.Length Then Return Nothing
            Return mv_Tiles(Index)
        End Function
        ''' <summary>
        ''' A single tile is returned as is. Several tiles are joined into one row-major pixel
        ''' buffer only when Compression is 1; otherwise the result is Nothing.
        ''' </summary>
        Public Function GetTileData() As Binary
            Dim params As Int32
            If mv_Tiles.Length = 0 Then Return Nothing
            If mv_Tiles.Length = 1 Then Return mv_Tiles(0)
            If CInt(Me.Tag(ExifTag.Compression).Value) <> 1 Then Return Nothing
            Dim tilewidth As Int32 = CInt(Me.Tag(ExifTag.TileWidth).Value)
            Dim tilehieght As Int32 = CInt(Me.Tag(ExifTag.TileLength).Value)
            Dim bitsperpixel As Int32 = GetBytesPerPixel(params)
            Dim w As Int32 = CInt(Me.Tag(ExifTag.ImageWidth).Value)
            Dim h As Int32 = CInt(Me.Tag(ExifTag.ImageLength).Value)
            Dim xcount As Int32 = CInt(Me.Tag(ExifTag.TileWidth).Value)
            Dim ycount As Int32 = CInt(Me.Tag(ExifTag.TileLength).Value)
            Dim index, cindex, pindex, incX, incY, total, tpos As Int32
            ' incY is the byte length of a full image row and incX of one tile row, both taken
            ' from GetRowByteCount with the same bytes-per-pixel value.
            incY = GetRowByteCount(w, bitsperpixel)
            incX = GetRowByteCount(xcount, bitsperpixel)
            ' The number of tile columns and tile rows by integer division: a 256-pixel width with
            ' 64-pixel tiles gives 4 tile columns.
            Dim blockwidth As Int32 = w \ xcount
            Dim blockheight As Int32 = h \ ycount
            cindex = 0
            index = incY
            total = 0
            Dim data As Binary = New Binary(Nothing, Root.ByteOrder, 0, BinaryCharSet.Default, -1)
            data.Resize(incY * h)
            For j As Int32 = 0 To blockheight - 1
                ' Byte offset where band j of tiles starts: each band covers ycount full image
                ' rows.
                tpos = j * incY * ycount
                For i As Int32 = 0 To blockwidth - 1
                    cindex = tpos + (i * incX)
                    pindex = 0
                    With mv_Tiles(total)
                        For z As Int32 = 0 To tilehieght - 1
                            ' Copies one tile row into place. The destination moves down one image
                            ' row (incY bytes, held in index) while the source moves on one tile
                            ' row (incX bytes).
                            data.setByteArray(cindex, .getByteArray(pindex, incX), incX)
                            cindex += index
                            pindex += incX
                        Next
                    End With
                    ' Tiles are read in sequence, so their order in mv_Tiles must match this
                    ' left-to-right, top-to-bottom walk.
                    total += 1
                Next
            Next
            Return data
        End Function

        ''' <summary>
        ''' Checks if the image is using Alpha pixels or not
        ''' </summary>
        ''' <param name="Format">A PixelFormat enumerationmember.</param>
        ''' <returns>True if Format has Alpha pixels, false otherwise.</returns>
        Public Shared Function IsAlphaFormat(Format As PixelFormat) As Boolean
            Select Case Format
                ' Only these four formats, premultiplied ones included, count as alpha; every
                ' other PixelFormat, including any other format with an alpha channel, gives
                ' False.
                Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb, PixelFormat.Format64bppArgb, PixelFormat.Format64bppPArgb
                    Return True
                Case Else
                    Return False
            End Select
        End Function
    End Class
End Namespace
