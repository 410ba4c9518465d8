Imports System.IO

#If _MyType <> "Empty" Then

Namespace RenraRia.Picture.ColorProfile
    ''' <summary>
    ''' Provides methods and properties to use a <see cref="CMS"/> Object for most operations
    ''' </summary>
    Partial Public Class CMS

        ''' <summary>
        ''' Provides the bitmap data contained in an image.
        ''' </summary>
        ''' <remarks>This data should only be modified by <see cref="CMS"/> methods.</remarks>
        Partial Public Class CMSBitmapData
            Implements IDisposable, ICloneable

            Partial Public Class BitmapReadDataStream
                Inherits Stream

                ''' <summary>
                ''' Takes in a TIFF byte stream one write at a time and decides what to do from the
                ''' current position alone: header bytes first, then the first IFD, then tag values
                ''' stored outside the IFD, then strip pixel bytes. Each case copies the incoming
                ''' bytes, advances _Position, and may set ProcessData flags in _ProcessProgress so
                ''' that later calls skip work already done. Because Seek leaves the position
                ''' unchanged, each write lands at _Position as advanced by earlier writes or as set
                ''' through Position.
                ''' </summary>
                Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
                    ' Once the tag-value case has set _Ready, only bytes inside the strip range
                    ' are kept. The start is inclusive and the end exclusive, so a write starting
                    ' exactly at _StripOffsetPosition(1) is skipped. Skipped writes still move the
                    ' position, and they refresh _LastWritePos here because Exit Sub bypasses the
                    ' update at the end.
                    If _Ready AndAlso (_Position < _StripOffsetPosition(0) OrElse _Position >= _StripOffsetPosition(1)) Then
                        _Position += count
                        _LastWritePos = Math.Max(_Position, _LastWritePos)
                        Exit Sub
                    End If
                    Dim StartPosition As Long = _Position
                    ' Select Case tests each Case in order and takes the first match, so
                    ' overlapping ranges resolve to the earlier one. Until the IFD pointer is
                    ' read, every bound is still 0, which is why the header case must come first.
                    Select Case StartPosition
                        Case Is < 8
#Region " Header Data "
                            ' The buffer grows to offset + count bytes only when that exceeds its
                            ' current length; Preserve keeps the bytes already copied.
                            Dim RequiredDataLength As Integer = offset + count
                            If RequiredDataLength > _HeaderData.Length Then ReDim Preserve _HeaderData(offset + count - 1)
                            ' Header bytes are stored at their own file position, so the
                            ' byte-order mark sits at index 0 and the IFD pointer at index 4.
                            Array.Copy(buffer, offset, _HeaderData, CInt(_Position), count)
                            _Position += count
                            ' The byte order is decided once, from the first two bytes, and every
                            ' later multi-byte read in Write goes through the chosen _Convert. Any
                            ' other pair leaves the flag clear, so the check repeats on the next
                            ' header write.
                            If (_ProcessProgress And ProcessData.ByteOrder) = 0 Then
                                Dim BO As String = Text.Encoding.Default.GetString(_HeaderData, 0, 2)
                                If BO = "II" Then
                                    ' Single branch jumps using Flags.
                                    _Convert = New IConvert()
                                    _ProcessProgress = _ProcessProgress Or ProcessData.ByteOrder
                                ElseIf BO = "MM" Then
                                    _Convert = New MConvert()
                                    _ProcessProgress = _ProcessProgress Or ProcessData.ByteOrder
                                End If
                            End If
                            If (_ProcessProgress And ProcessData.IFD0Delta) = 0 Then
                                ' The 4-byte IFD offset is read in file byte order only once at
                                ' least 8 header bytes are buffered. IFD0Delta is not set in this
                                ' method, so the pointer is read again on each header write past
                                ' that point.
                                If _Position >= 8 Then
                                    ' IFD Pointer
                                    _IFDBoundPosition(0) = _Convert.getUInteger(_HeaderData, 4)
                                End If
                            End If
#End Region
#Region " IFD Data "
                        ' Matches only a write that begins exactly at the IFD offset. The 2-byte
                        ' tag count must arrive in this same write, because it is read straight
                        ' away.
                        Case _IFDBoundPosition(0)
                            ' Correct non zero start of data.
                            _IFDDelta = _IFDBoundPosition(0) - 8
                            ' _IFDDelta maps file positions onto _HeaderData. With the IFD at 1000
                            ' the delta is 992, so file byte 1000 is stored at index 8, right
                            ' after the header bytes. Every later copy into _HeaderData subtracts
                            ' this same delta.
                            Array.Copy(buffer, offset, _HeaderData, CInt(_Position - _IFDDelta), count)
                            _Position += count
                            ' Guarded by the IFDCount flag, so the tag count and the bounds
                            ' derived from it are set only once.
                            If (_ProcessProgress And ProcessData.IFDCount) = 0 Then
                                ' Total number of tags.
                                _TagCount = _Convert.getUShort(_HeaderData, CInt(_IFDBoundPosition(0) - _IFDDelta))
                                ' With 10 tags at offset 1000, the IFD ends at 1000 + 2 + 120 + 4
                                ' = 1126, and out-of-line tag data is taken to start at 1127.
                                _ProcessProgress = _ProcessProgress Or ProcessData.IFDCount
                                ' Tag list origin.
                                ' Each entry is 12 bytes and then the IFD Offset.
                                _IFDBoundPosition(1) = _IFDBoundPosition(0) + (2I + _TagCount * 12I + 4I)
                                ' Tag data origin is after tag list (IFD bound)
                                _DataPosition(0) = _IFDBoundPosition(1) + 1
                            End If
                        ' Later writes inside the IFD, with both bounds inclusive, are copied at
                        ' the same delta so that the entries stay contiguous after the count.
                        Case _IFDBoundPosition(0) To _IFDBoundPosition(1)
                            Array.Copy(buffer, offset, _HeaderData, CInt(_Position - _IFDDelta), count)
                            _Position += count
                            ' Entries are parsed once the position reaches the start of the 4-byte
                            ' next-IFD pointer (1122 in the example above). By then every 12-byte
                            ' entry is buffered; the pointer itself is never read.
                            If _Position >= _IFDBoundPosition(1) - 4 Then
                                Dim EntriesCount As Integer = _Tags.Count
                                ' _Tags grows by _TagCount during parsing, so this check keeps
                                ' later writes in the range from parsing the list a second time.
                                If EntriesCount < _TagCount Then
                                    Dim index As Integer
                                    ' Index 10 in _HeaderData is the IFD start, mapped to index 8,
                                    ' plus the 2-byte tag count.
                                    Dim _DataPos As Integer = CInt(_IFDBoundPosition(0) + 2 - _IFDDelta)
                                    For index = 0 To CInt(_TagCount) - 1
                                        ' Indices are always loaded after the data pointed to because IFD data (Tags) come before Strip / Pixel data.
                                        Dim Entry As New TiffStreamHeader.IFDEntry()
                                        ' The entry is added before Read fills it; since IFDEntry
                                        ' is a class, the list holds the same object that Read
                                        ' then fills.
                                        _Tags.Add(Entry)
                                        Entry.Read(_HeaderData, _DataPos, _Convert)
                                        _DataPos += 12
                                        ' Tags whose values fit inside the entry are taken now.
                                        ' Tags whose values lie elsewhere in the file only widen
                                        ' _DataPosition(1), the end of the range the next case
                                        ' buffers, and are resolved once that range has arrived.
                                        Select Case Entry.Tag
                                            Case ExifTag.NewSubfileType
                                                _ProcessProgress = _ProcessProgress Or ProcessData.ImageType
                                            Case ExifTag.ImageWidth
                                                _ProcessProgress = _ProcessProgress Or ProcessData.Width
                                                Select Case Entry.Type
                                                    ' Read and set the bitmaps width data.
                                                    Case TIFF_IFDType.SHORT
                                                        ' Width and Height go straight to the bitmap's
                                                        ' backing fields; any entry type other than SHORT or
                                                        ' LONG leaves them unchanged.
                                                        _BitmapdData._Width = Entry.SHORTValue(0)
                                                    Case TIFF_IFDType.LONG
                                                        _BitmapdData._Width = CInt(Entry.LONGValue)
                                                End Select
                                            Case ExifTag.ImageLength
                                                _ProcessProgress = _ProcessProgress Or ProcessData.Height
                                                Select Case Entry.Type
                                                    ' Read and set the bitmaps height data.
                                                    Case TIFF_IFDType.SHORT
                                                        _BitmapdData._Height = Entry.SHORTValue(0)
                                                    Case TIFF_IFDType.LONG
                                                        _BitmapdData._Height = CInt(Entry.LONGValue)
                                                End Select
                                            Case ExifTag.PhotometricInterpretation
                                                _ProcessProgress = _ProcessProgress Or ProcessData.PhotometricInterpretation
                                                Select Case Entry.Type
                                                    ' Read and set the bitmaps colour map information.
                                                    Case TIFF_IFDType.SHORT
                                                        ' The value is kept for choosing the pixel format
                                                        ' once BitsPerSample is resolved. Under the TIFF
                                                        ' standard, 2 means RGB and 5 means separated
                                                        ' (CMYK).
                                                        _PhotometricInterpretation = Entry.SHORTValue(0)
                                                    Case TIFF_IFDType.LONG
                                                        _PhotometricInterpretation = CInt(Entry.LONGValue)
                                                End Select
                                            Case ExifTag.StripOffsets
                                                ' A single strip offset is stored inline, so it is
                                                ' saved at once and its flag set. Several offsets
                                                ' form an array elsewhere in the file: zero
                                                ' placeholders reserve one slot per strip, and the
                                                ' flag stays clear so that the tag-value case fills
                                                ' them later.
                                                Select Case Entry.Length
                                                    ' Set a value (LONG uint [4 bytes]) because bitmap data is bound in the IFD count.
                                                    Case 1
                                                        _ProcessProgress = _ProcessProgress Or ProcessData.StripOffsets
                                                        _StripsOffsets.Add(Entry.LONGValue)
                                                    Case Else
                                                        Dim count2 As Integer = CInt(Entry.Length)
                                                        Dim NewOffsets(count2 - 1) As Long
                                                        _StripsOffsets.AddRange(NewOffsets)
                                                        ' Address of LONG array.
                                                        _DataPosition(1) = Math.Max(_DataPosition(1), Entry.Offset + (count2) * 4I)
                                                        ' For now the strip range points at the offset array
                                                        ' itself. It is overwritten with the pixel data
                                                        ' range when StripByteCounts is resolved as an array
                                                        ' in the tag-value case.
                                                        _StripOffsetPosition(0) = Entry.Offset
                                                        _StripOffsetPosition(1) = Entry.Offset + count2 * 4I
                                                End Select
                                            Case ExifTag.SamplesPerPixel
                                                Select Case Entry.Length
                                                    ' Set a value (BYTE uint [1 byte]) because bitmap data is bound in the IFD count.
                                                    Case 1
                                                        ' With one or two samples only the flag is set. With
                                                        ' more, count × 2 bytes past the offset are added to
                                                        ' the data range.
                                                        _ProcessProgress = _ProcessProgress Or ProcessData.SamplesPerPixel
                                                    Case 2
                                                        _ProcessProgress = _ProcessProgress Or ProcessData.SamplesPerPixel
                                                    Case Else
                                                        ' Address of BYTE array.
                                                        Dim count2 As Integer = CInt(Entry.Length)
                                                        _DataPosition(1) = Math.Max(_DataPosition(1), Entry.Offset + count2 * 2I)
                                                End Select
                                            ' Only the flag is set; the rows-per-strip value
                                            ' itself is not stored.
                                            Case ExifTag.RowsPerStrip
                                                ' Set a value (LONG uint [4 bytes]) because bitmap data is bound in the IFD count.
                                                _ProcessProgress = _ProcessProgress Or ProcessData.RowsPerStrip
                                            Case ExifTag.StripByteCounts
                                                ' Mirrors StripOffsets. A single count is stored
                                                ' inline. Several counts are reserved as zeros, and
                                                ' their array location is recorded in
                                                ' _StripValuePosition to be read once the data range
                                                ' is complete.
                                                Select Case Entry.Length
                                                    ' Set a value (LONG uint [4 bytes]) because bitmap data is bound in the IFD count.
                                                    Case 1
                                                        _ProcessProgress = _ProcessProgress Or ProcessData.StripByteCounts
                                                        _StripLength.Add(Entry.LONGValue)
                                                    Case Else
                                                        ' Address of LONG array.
                                                        Dim count2 As Integer = CInt(Entry.Length)
                                                        Dim NewLengths(count2 - 1) As UInteger
                                                        _StripLength.AddRange(NewLengths)
                                                        _StripValuePosition(0) = Entry.Offset
                                                        _StripValuePosition(1) = _StripValuePosition(0) + (count2) * 4I
                                                        _DataPosition(1) = Math.Max(_DataPosition(1), Entry.Offset + count2 * 4I)
                                                End Select
                                            Case ExifTag.XResolution
                                                ' Address of Unsigned Fractional value - Doesn't really have a use.
                                                _ProcessProgress = _ProcessProgress Or ProcessData.XResolution
                                                ' A RATIONAL is two 4-byte numbers, so its value
                                                ' occupies 8 bytes at the offset.
                                                _DataPosition(1) = Math.Max(_DataPosition(1), Entry.Offset + 8I)
                                            Case ExifTag.YResolution
                                                ' Address of Unsigned Fractional value - Doesn't really have a use.
                                                _ProcessProgress = _ProcessProgress Or ProcessData.YResolution
                                                _DataPosition(1) = Math.Max(_DataPosition(1), Entry.Offset + 8I)
                                            Case ExifTag.PlanarConfiguration
                                                ' Should not come into play
                                                _ProcessProgress = _ProcessProgress Or ProcessData.PlanarConfiguration
                                            Case ExifTag.ResolutionUnit
                                                ' Probably doesn't matter.
                                                _ProcessProgress = _ProcessProgress Or ProcessData.ResolutionUnit
                                            Case ExifTag.DateTime
                                                ' Image information
                                                _ProcessProgress = _ProcessProgress Or ProcessData.DateTime
                                                ' Only 8 bytes past the offset are added to the data
                                                ' range for this tag.
                                                _DataPosition(1) = Math.Max(_DataPosition(1), Entry.Offset + 8I)
                                            ' Only the first SHORT in the entry is checked.
                                            Case ExifTag.ExtraSamples
                                                ' This seems to give errors in some TIFFS, where this has more uses.
                                                Select Case Entry.SHORTValue(0)
                                                    Case 2 'Unassociated alpha (RGBA)
                                                        _Transparency = True
                                                End Select
                                            ' These tags set nothing and end up like the Case Else
                                            ' below, though each one is still kept in _Tags.
                                            Case ExifTag.SubfileType,
                                                ExifTag.BitsPerSample,
                                                ExifTag.Compression,
                                                ExifTag.Predictor,
                                                ExifTag.XPosition,
                                                ExifTag.YPosition,
                                                ExifTag.TileWidth,
                                                ExifTag.TileLength,
                                                ExifTag.PrimaryChromaticities,
                                                ExifTag.SubIFDS,
                                                ExifTag.InkSet,
                                                ExifTag.InkNames,
                                                ExifTag.NumberOfInks,
                                                ExifTag.DotRange,
                                                ExifTag.TargetPrinter,
                                                ExifTag.Thresholding,
                                                ExifTag.CellWidth,
                                                ExifTag.CellLength,
                                                ExifTag.FillOrder,
                                                ExifTag.DocumentName,
                                                ExifTag.ImageDescription,
                                                ExifTag.Make,
                                                ExifTag.Model,
                                                ExifTag.Orientation,
                                                ExifTag.MinSampleValue,
                                                ExifTag.MaxSampleValue,
                                                ExifTag.PageName,
                                                ExifTag.FreeOffsets,
                                                ExifTag.FreeByteCounts,
                                                ExifTag.GrayResponseUnit,
                                                ExifTag.GrayResponseCurve,
                                                ExifTag.T4Options,
                                                ExifTag.T6Options,
                                                ExifTag.PageNumber,
                                                ExifTag.TransferFunction,
                                                ExifTag.Artist,
                                                ExifTag.HostComputer,
                                                ExifTag.WhitePoint,
                                                ExifTag.ColorMap,
                                                ExifTag.HalfToneHints,
                                                ExifTag.TileOffsets,
                                                ExifTag.TileByteCounts,
                                                ExifTag.Software
                                                ' To be dealt with with a LINQ query for the tags originator.
                                            Case Else
                                                ' Tags that should be ignored and don't full under the "Reserved" category.
                                        End Select
                                    Next
                                End If
                            End If
                        ' This case buffers the out-of-line tag values, from just past the IFD to
                        ' the furthest value end recorded above. If no tag recorded an end,
                        ' _DataPosition(1) stays 0 and the range is empty, because a Case range
                        ' whose start exceeds its end never matches; _Ready is then not set here.
                        Case _DataPosition(0) To _DataPosition(1)
                            Array.Copy(buffer, offset, _HeaderData, CInt(_Position - _IFDDelta), count)
                            _Position += count
                            ' Arrays are decoded only once the whole range is buffered, since any
                            ' of them may lie near its end.
                            If _Position >= _DataPosition(1) Then
                                ' Tags are visited in list order, which is file order. TIFF sorts
                                ' tags in ascending order, so StripOffsets (273) is filled before
                                ' StripByteCounts (279) reads _StripsOffsets below.
                                For TagIndex = 0 To _Tags.Count - 1
                                    Dim Entries As TiffStreamHeader.IFDEntry = _Tags(TagIndex)
                                    Select Case Entries.Tag
                                        ' Set all of these as they are contained in the stream.
                                        Case ExifTag.BitsPerSample
                                            If (_ProcessProgress And ProcessData.BitsPerPixel) = 0 Then
                                                _ProcessProgress = _ProcessProgress Or ProcessData.BitsPerPixel
                                                ' One or two samples are summed from the inline
                                                ' SHORT pair. Three or more are read from the
                                                ' buffered array and summed, so 8,8,8 gives 24 and
                                                ' 8,8,8,8 gives 32. Only this last path sets the
                                                ' stride, allocates the pixel array and picks a
                                                ' pixel format.
                                                Select Case Entries.Length
                                                    Case 1
                                                        _BitmapdData._BitsPerPixel = Entries.SHORTValue(0)
                                                    Case 2
                                                        _BitmapdData._BitsPerPixel = Entries.SHORTValue(0) + Entries.SHORTValue(1)
                                                    Case Else
                                                        Dim BitsTotal As Integer
                                                        Dim Samples As UShort() = _Convert.getUShortArray(_HeaderData, CInt(Entries.Offset - _IFDDelta), CInt(Entries.Length))
                                                        For SampleIndex = 0 To Samples.Length - 1
                                                            BitsTotal += Samples(SampleIndex)
                                                        Next
                                                        _BitmapdData._BitsPerPixel = BitsTotal
                                                        _BitmapdData._StrideType = StrideType.TIFF
                                                        _BitmapdData._Stride = _BitmapdData.CalcStride(_BitmapdData._BitsPerPixel, StrideType.TIFF)
                                                        ' Skipped if the fallback case has already allocated
                                                        ' the pixel array from a whole-image write.
                                                        If (_ProcessProgress And ProcessData.PixelData) = 0 Then
                                                            ' The size is stride times height plus the TIFF
                                                            ' padding from CalcPadding; New Byte(n - 1) holds
                                                            ' exactly n bytes.
                                                            _BitmapdData._PixelArray = New Byte(_BitmapdData._Stride * _BitmapdData._Height + _BitmapdData.CalcPadding(_BitmapdData._BitsPerPixel, StrideType.TIFF) - 1) {}
                                                        End If
                                                        ' Only the listed bit depths set a format; any other
                                                        ' depth leaves _Pixelformat as it was.
                                                        Select Case _PhotometricInterpretation
                                                            Case 5
                                                                Select Case _BitmapdData._BitsPerPixel
                                                                    Case 32
                                                                        _BitmapdData._Pixelformat = CMSEnum.LCMSPixelFormat.CMYK_8_REV
                                                                    Case 64
                                                                        _BitmapdData._Pixelformat = CMSEnum.LCMSPixelFormat.CMYK_16_REV
                                                                End Select
                                                            Case 2
                                                                Select Case _BitmapdData._BitsPerPixel
                                                                    Case 24
                                                                        _BitmapdData._Pixelformat = CMSEnum.LCMSPixelFormat.RGB_8
                                                                    Case 32
                                                                        _BitmapdData._Pixelformat = CType(262297, CMSEnum.LCMSPixelFormat)
                                                                    Case 48
                                                                        _BitmapdData._Pixelformat = CMSEnum.LCMSPixelFormat.RGB_16
                                                                    Case 64
                                                                        _BitmapdData._Pixelformat = CMSEnum.LCMSPixelFormat.RGBA_16
                                                                End Select
                                                        End Select
                                                End Select
                                            End If
                                        Case ExifTag.StripOffsets
                                            ' The flag is clear only when the offsets came as an
                                            ' array. Each LONG is then read from the buffered data
                                            ' at its file offset minus _IFDDelta.
                                            If (_ProcessProgress And ProcessData.StripOffsets) = 0 Then
                                                ' Data should already have been written to array below if int or load here.
                                                ' This is here as a check should always enter if the data was not loaded first.
                                                _ProcessProgress = _ProcessProgress Or ProcessData.StripOffsets
                                                Dim Position As Integer = Entries.Offset
                                                For index = 0 To _StripsOffsets.Count - 1
                                                    _StripsOffsets(index) = _Convert.getUInteger(_HeaderData, CInt(Position - _IFDDelta))
                                                    ' uint is 4 bytes
                                                    Position += 4
                                                Next
                                            End If
                                        Case ExifTag.StripByteCounts
                                            If (_ProcessProgress And ProcessData.StripByteCounts) = 0 Then
                                                _ProcessProgress = _ProcessProgress Or ProcessData.StripByteCounts
                                                Dim Position As Integer = Entries.Offset
                                                ' The loop runs over the offset count, so counts and
                                                ' offsets are paired index by index.
                                                For index = 0 To _StripsOffsets.Count - 1
                                                    _StripLength(index) = _Convert.getUInteger(_HeaderData, CInt(Position - _IFDDelta))
                                                    ' uint is 4 bytes
                                                    Position += 4
                                                Next
                                                ' From here on the strip range covers the pixel
                                                ' data, from the first strip start to the last strip
                                                ' start plus its length. Strips at 2000 and 3000
                                                ' with lengths 1000 and 800 give 2000 to 3800, and
                                                ' _DataDelta makes file byte 2000 land at pixel
                                                ' index 0.
                                                _StripOffsetPosition(0) = _StripsOffsets(0)
                                                _StripOffsetPosition(1) = _StripsOffsets(_StripsOffsets.Count - 1) + _StripLength((_StripLength.Count) - 1)
                                                _DataDelta = _StripsOffsets(0)
                                            End If
                                        Case Else
                                            'Ignore other Tags.
                                    End Select
                                Next
                                ' From now on, the filter at the top of Write drops every write
                                ' outside the strip range.
                                _Ready = True
                            End If
#End Region
                        ' Pixel bytes are copied at _Position - _DataDelta, so with strips
                        ' starting at 2000 a write at 2500 goes to index 500. The range end is
                        ' inclusive here, though once _Ready is set the filter at the top of Write
                        ' excludes it.
                        Case _StripOffsetPosition(0) To _StripOffsetPosition(1)
                            ' In any case, ignore data in the middle of all this. Waste of bandwidth and time
                            Array.Copy(buffer, offset, _BitmapdData._PixelArray, CInt(_Position - _DataDelta), count)
                            _Position += count
                        ' Any write that no region claims is compared with the expected raw image
                        ' size, and it is taken as a whole bitmap only if its length matches.
                        Case Else
                            ' Unable to tell if this data is actually read as I'm simply estimating the
                            ' Byte count for a given set of parameters.
                            Dim ImageSize As Integer = _BitmapdData.Width * _BitmapdData.Height * (_BitmapdData._BitsPerPixel >> 3)
                            If count = ImageSize Then
                                _BitmapdData._PixelArray = New Byte(ImageSize - 1I) {}
                                Array.Copy(buffer, offset, _BitmapdData._PixelArray, 0, count)
                                ' Records the position just past this block as the IFD start, so a
                                ' write beginning exactly there takes the IFD case. The PixelData
                                ' flag keeps the BitsPerSample step from reallocating this array.
                                _IFDBoundPosition(0) = _Position + _BitmapdData._PixelArray.Length
                                _ProcessProgress = _ProcessProgress Or ProcessData.PixelData 'to signify it has passed this stage.
                            ElseIf count = ImageSize >> 1 Then
                                ' Since the returned bitmap is being read directly into CMYK_8, RGBA_8 always.
                                ImageSize >>= 1
                                With _BitmapdData
                                    ' A write of exactly half the expected size, such as 7500
                                    ' bytes in the example above, is taken as the same image at
                                    ' half the bits per pixel. The four listed format codes are
                                    ' swapped for the named 8-bit formats; any other format is
                                    ' left as it was.
                                    Select Case ._Pixelformat
                                        Case 262170 : ._Pixelformat = CMSEnum.LCMSPixelFormat.RGB_8 : ._BitsPerPixel = 24
                                        Case 262298 : ._Pixelformat = CMSEnum.LCMSPixelFormat.RGBA_8 : ._BitsPerPixel = 32
                                        Case 263194 : ._Pixelformat = CMSEnum.LCMSPixelFormat.BGR_8 : ._BitsPerPixel = 24
                                        Case 279706 : ._Pixelformat = CMSEnum.LCMSPixelFormat.BGRA_8 : ._BitsPerPixel = 32
                                    End Select
                                End With
                                ' The array is sized to the halved size, which equals count.
                                _BitmapdData._PixelArray = New Byte(ImageSize - 1I) {}
                                Array.Copy(buffer, offset, _BitmapdData._PixelArray, 0, count)
                                _IFDBoundPosition(0) = _Position + _BitmapdData._PixelArray.Length
                                _ProcessProgress = _ProcessProgress Or ProcessData.PixelData 'to signify it has passed this stage.
                            End If
                            ' The position advances by count whether or not either size matched,
                            ' so a write of any other size is dropped.
                            _Position += count
                    End Select
                    ' Length reports the furthest position reached across all writes, including
                    ' writes that were skipped.
                    _LastWritePos = Math.Max(_Position, _LastWritePos)
                End Sub

            End Class

        End Class

    End Class
End Namespace

#End If
