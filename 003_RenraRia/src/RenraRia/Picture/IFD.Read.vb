Imports RenraRia.Localization

Namespace RenraRia.Picture

    Partial Public Class IFD
        Implements UNI_IFD, ILocalizationResource

#Region "Fields - Properties"

        ''' <summary>
        ''' Starts as an empty array, so a directory with zero entries, or one that the constructor
        ''' abandons early, still exposes a valid tag list. The constructor replaces it with one
        ''' slot per entry.
        ''' </summary>
        Friend mv_Tags As IFDTag() = New IFDTag() {}
        Friend mv_Name As String = qi.gdo("")

        ''' <summary>
        ''' The strip and tile arrays are filled only for directories whose name passes the prefix
        ''' and number check near the end of the constructor. Otherwise they stay empty arrays.
        ''' </summary>
        Friend mv_Strips As Binary() = New Binary() {}

        Friend mv_Tiles As Binary() = New Binary() {}

        ''' <summary>
        ''' The default ID has no content, so its Count is zero and the constructor keeps the byte
        ''' order it was given. A caller passes idData to give a nested directory its own byte
        ''' order.
        ''' </summary>
        Friend mv_ID As Binary = New Binary(Nothing, Nothing, qi.gdo(""))

#End Region

#Region "Create IFD Parameter"

        ''' <summary>
        ''' Parses one directory at startOffset. It reads a 2-byte entry count, then 12-byte entries
        ''' (tag, type, count, value or offset), and builds an IFDTag for each entry, recursing into
        ''' nested IFD, Tiff and MakerNotes objects. It then follows the 4-byte next-directory
        ''' pointer and, for image directories, loads strips, tiles and thumbnails. headerTags must
        ''' be sorted ascending for the binary search, and headerSizes must run parallel to it.
        ''' tiffData.ByteOrder is shared with every nested reader, so any temporary switch is undone
        ''' before returning.
        ''' </summary>
        Public Sub New(container As TiffContainer, parentObject As Object, tiffData As TiffStruct, startOffset As UInteger, Optional absoluteAddress As Boolean = True, Optional ByRef ifdName As String = "",
                       Optional headerTags As ExifTag() = Nothing, Optional headerSizes As UInteger() = Nothing, Optional idData As Binary = Nothing,
                       Optional relativeStart As Integer = 0I, Optional pageNumber As Integer = -1I)
            ' The property is set first and the backing field is then overwritten with pageNumber.
            ' The final page number is therefore whatever the caller passed, with -1 by default.
            PageNr = -1I
            ' Empty arrays instead of Nothing let the binary search and index lookups below run
            ' without null checks. An empty headerTags never matches.
            If headerTags Is Nothing Then ReDim headerTags(-1I)
            If headerSizes Is Nothing Then ReDim headerSizes(-1I)
            If idData IsNot Nothing Then mv_ID = idData
            _PageNr = pageNumber
            Dim savedByteOrder As String = Nothing
            Dim isDng As Boolean = False
            _bAbsoluteAddress = absoluteAddress
            Root = container
            mv_Name = ifdName
            mv_IFDStart = startOffset
            'localbyteorder//
            Select Case mv_ID.Count
                ' Only an ID with content can choose a byte order. Its first string is compared
                ' with two fixed markers.
                Case Is > 0I
                    Select Case mv_ID.getString(0I)
                        Case qi.gdo("Kň")
                            ' If the marker equals the current order, nothing changes and
                            ' savedByteOrder stays Nothing. Otherwise the old order is saved, and
                            ' each exit path restores it whenever savedByteOrder is set.
                            If tiffData.ByteOrder = qi.gdo("Kň") Then Exit Select
                            savedByteOrder = tiffData.ByteOrder
                            mv_LocalByteOrder = qi.gdo("Kň")
                            tiffData.ByteOrder = mv_LocalByteOrder
                        Case qi.gdo("OŌ")
                            If tiffData.ByteOrder = qi.gdo("OŌ") Then Exit Select
                            savedByteOrder = tiffData.ByteOrder
                            mv_LocalByteOrder = qi.gdo("OŌ")
                            tiffData.ByteOrder = mv_LocalByteOrder
                    End Select
            End Select
            'Header-Exist//
            If TypeOf parentObject Is Tiff Then
            ElseIf TypeOf parentObject Is IFD Then
            ElseIf TypeOf parentObject Is IFDTag Then
            ElseIf TypeOf parentObject Is MakerNotes Then
            Else
                ' Only Tiff, IFD, IFDTag and MakerNotes parents pass this check. Any other type is
                ' reported, with the directory name and the parent's type name as detail.
                Root.Error.Raise(-2147221404I, _Resources(0I), qi.gdo(""), ifdName & qi.gdo(";") & TypeName(parentObject))
            End If
            Parent = parentObject
            '----------//
            tiffData.Error.InstallErrhandler(AddressOf ErrorHandler)
            ReadAddress = startOffset
            'offset
            Dim readOffset As UInteger = startOffset
            ' The first 2 bytes of a directory hold its entry count. readOffset stays on the count
            ' until the entries are reached.
            Dim fieldCount As UShort = tiffData.ReadSHORT(readOffset) 'number of fields
            Dim valueCount As UInteger = 0UI 'field count
            Dim valueOffset As UInteger = 0UI      'field content offset
            'Scan-TiffHeader//
            If mv_Name = qi.gdo("") OrElse mv_Name.Contains(qi.gdo("VōɅ͆С")) AndAlso (TypeOf parentObject Is IFD AndAlso CType(parentObject, IFD).Name = qi.gdo("")) OrElse TypeOf parentObject Is Tiff AndAlso CType(parentObject, Tiff).IDName = qi.gdo("") Then
                ' A maker-note directory skips the special handling of nested-structure tags
                ' below, so all its entries are read as plain values.
                mv_IsMakerNotes = True
                ' More than 1024 entries is taken as a sign of the wrong byte order, so the order
                ' is flipped and the count reread. Example: a count of 5 read in the other order
                ' comes out as 1280, and the flip gives 5 again.
                If fieldCount > 1024I Then
                    If tiffData.ByteOrder = qi.gdo("Kň") Then tiffData.ByteOrder = qi.gdo("OŌ") Else tiffData.ByteOrder = qi.gdo("Kň")
                    fieldCount = tiffData.ReadSHORT(readOffset)
                    ' A plausible count keeps the flipped order and pushes it to a MakerNotes or
                    ' Tiff parent, so that later reads through that parent use the same order.
                    If fieldCount <= 1024I Then
                        Select Case True
                            Case TypeOf parentObject Is MakerNotes
                                DirectCast(parentObject, MakerNotes).ByteOrder = tiffData.ByteOrder
                            Case TypeOf parentObject Is Tiff
                                DirectCast(parentObject, Tiff).ByteOrder = tiffData.ByteOrder
                        End Select
                    Else
                        ' The count is still implausible, so the original order is restored and
                        ' the count reread. The check that follows then rejects the directory.
                        If tiffData.ByteOrder = qi.gdo("Kň") Then tiffData.ByteOrder = qi.gdo("OŌ") Else tiffData.ByteOrder = qi.gdo("Kň")
                        fieldCount = tiffData.ReadSHORT(readOffset)
                    End If
                End If
            End If
            If Not fieldCount <= 1024I Then
                If TypeOf parentObject Is IFD Then
                    Try
                        With CType(parentObject, IFD)
                            ' No error is raised for a parent whose tag 259 is 6 and whose tag 271
                            ' text contains a fixed string, compared case-insensitively. Any
                            ' failure while looking these up is swallowed, and the error below is
                            ' raised as usual.
                            If .TagExists(259I) AndAlso CInt(.Tag(259I).Value) = 6I AndAlso .TagExists(271I) AndAlso InStr(1I, CStr(.Tag(271I).Value), qi.gdo(""), CompareMethod.Text) > 0I Then
                                If savedByteOrder IsNot Nothing Then tiffData.ByteOrder = savedByteOrder
                                Exit Sub
                            End If
                        End With
                    Catch
                    End Try
                End If
                ' The directory is abandoned with no tags. The rejected count is passed as the
                ' error's detail value.
                container.Error.Raise(-2147221497I, qi.gdo("MŅɆ̩") & mv_Name & qi.gdo("*ĸȡ") & _Resources(1I) & qi.gdo("!") & _Resources(2I), Me.GetType().Name & qi.gdo("?ľɍͧѶ"), fieldCount)
                If savedByteOrder IsNot Nothing Then tiffData.ByteOrder = savedByteOrder
                Exit Sub
            End If
            ' A positive mv_ErrCount means an error was recorded while the count was read. It is
            ' wrapped with this directory's name and raised on the container. The counter and
            ' tiffData's error state are then reset and the directory is abandoned.
            If mv_ErrCount <= 0I Then
            Else
                mv_oErr.Description = qi.gdo("MŅɆ̩") & mv_Name & qi.gdo("*ĸȡ") & _Resources(3I) : mv_oErr.Number = -2147221495I : mv_oErr.Creator = Me.GetType().Name & qi.gdo("?ľɍͧѶ") : container.Error.Raise(mv_oErr) : mv_oErr = Nothing : mv_ErrCount = Nothing : tiffData.Error.Clear()
                If savedByteOrder IsNot Nothing Then tiffData.ByteOrder = savedByteOrder
                Exit Sub
            End If
            If fieldCount > 0US Then
                Dim hasMakerNotes As Boolean = False
                Dim makerNotesStart As Integer = 0I
                Dim makerNotesLength As UInteger = 0UI
                Dim makerNotesIndex As UInteger = 0UI
                ' fieldCount becomes the upper bound, so 12 entries give mv_Tags indexes 0 to 11.
                ' The count is known to be positive here, so the unsigned decrement cannot wrap.
                fieldCount -= 1US
                ReDim mv_Tags(fieldCount)
                ' Skips the 2-byte count to reach the first entry.
                readOffset += 2UI
                For i As Integer = 0I To fieldCount
                    '                               Start-ReadTagData//
                    mv_Tags(i) = New IFDTag
                    With mv_Tags(i)
                        .Root = container
                        .Parent = Me
                        .Tag = tiffData.ReadSHORT(readOffset) : readOffset += 2UI 'read-tagnumber

                        .ValueType = tiffData.ReadSHORT(readOffset) : readOffset += 2UI 'read-tagtype
                        valueCount = tiffData.ReadLONG(readOffset) : readOffset += 4UI 'get number of values
                        ' The value field is read, but readOffset is left on it. Values of 4 bytes
                        ' or fewer can then be read in place from readOffset, and the offset moves
                        ' past the field only after the entry is finished.
                        valueOffset = tiffData.ReadLONG(readOffset) : .ValueOffset = valueOffset 'get contens address
                        ' A value count larger than the whole data can never be valid. Such
                        ' entries are reported and flagged dirty instead of being read.
                        If valueCount <= tiffData.Size Then
                            ' An entry with a type outside TIFF_IFDType gets no value here, but it
                            ' still reaches the type check after tagDone.
                            If [Enum].IsDefined(GetType(TIFF_IFDType), .ValueType) Then
                                '                                                          start-makernotes
                                If mv_IsMakerNotes Then
                                Else
                                    ' In ordinary directories some tags open nested structures
                                    ' instead of holding plain values. Each such case jumps to
                                    ' tagDone, so the generic read is skipped.
                                    Select Case .Tag
                                        Case 330I 'subifds
                                            ' With relative addressing, offsets stored in an entry
                                            ' count from this directory's start.
                                            If Not absoluteAddress Then valueOffset += startOffset
                                            Select Case valueCount
                                                ' With several sub-directories, the value field
                                                ' points to an array of 4-byte offsets, one per
                                                ' sub-directory. Each offset is shifted by
                                                ' relativeStart, and each directory is named with
                                                ' its index. With a single sub-directory, the value
                                                ' field is the offset itself.
                                                Case Is > 1UI
                                                    Dim subIfds(valueCount - 1I) As IFD
                                                    For subIndex As Integer = 0I To valueCount - 1I
                                                        subIfds(subIndex) = New IFD(Root, Me, tiffData, tiffData.ReadLONG(valueOffset + subIndex * 4I) + relativeStart, absoluteAddress, qi.gdo("VōɅ͆С") & subIndex.ToString)
                                                    Next
                                                    .InternValue = subIfds 'get directory offsets of subifd
                                                Case Else
                                                    .InternValue = New IFD(Root, Me, tiffData, valueOffset + relativeStart, absoluteAddress, qi.gdo("")) 'get directory offset of subifd
                                            End Select
                                            GoTo tagDone
                                        Case 34665I 'exif-ifd
                                            ' Only a directory whose first four name characters
                                            ' match a fixed prefix opens the nested directory.
                                            ' Elsewhere the tag is read as a plain value.
                                            If Left(mv_Name, 4I) = qi.gdo("TŢɥͤ") Then
                                                If Not absoluteAddress Then valueOffset += startOffset
                                                .InternValue = New IFD(Root, Me, tiffData, valueOffset, absoluteAddress, qi.gdo(""))
                                                GoTo tagDone
                                            End If
                                            GoTo readValue
                                        Case 40965I 'interop-ifd
                                            If Not mv_Name = qi.gdo("") Then
                                                Dim ancestor As IFD = Me
                                                ' Walks up the IFD parents. If one already starts at
                                                ' valueOffset, the loop ends and the tag falls
                                                ' through to the generic read, which avoids
                                                ' recursing into a directory on the current path.
                                                ' The comparison uses the raw stored offset, before
                                                ' any relative adjustment.
                                                Do Until ancestor.mv_IFDStart = valueOffset
                                                    If TypeOf ancestor.Parent Is IFD Then
                                                        ancestor = CType(ancestor.Parent, IFD)
                                                    Else
                                                        If Not absoluteAddress Then valueOffset += startOffset
                                                        .InternValue = New IFD(Root, Me, tiffData, valueOffset, absoluteAddress, qi.gdo(""))
                                                        GoTo tagDone
                                                    End If
                                                Loop
                                            End If
                                        Case 34853I 'gps-ifd
                                            ' The nested directory is always parsed, with no name
                                            ' or ancestor check.
                                            If Not absoluteAddress Then valueOffset += startOffset
                                            .InternValue = New IFD(Root, Me, tiffData, valueOffset, absoluteAddress, qi.gdo(""))
                                            GoTo tagDone
                                        Case 37500I 'makernotes
                                            ' Maker notes are only located here, not parsed. Their
                                            ' start, length and entry index are kept until every
                                            ' entry is read, so that tag 59933, which may come
                                            ' later, can be passed to MakerNotes. A length of 4
                                            ' bytes or fewer is stored inline, so the start is
                                            ' then the value field itself.
                                            If mv_Name = qi.gdo("") Then
                                                hasMakerNotes = True : makerNotesLength = valueCount : makerNotesIndex = i
                                                If valueCount > 4UI Then
                                                    mv_MakerNotesAbsolutOffset = valueOffset : makerNotesStart = valueOffset
                                                Else
                                                    mv_MakerNotesAbsolutOffset = readOffset : makerNotesStart = readOffset
                                                End If
                                            End If
                                            GoTo tagDone
                                        Case 33723I   'iptc-ifd
                                            ' The data is kept as a raw byte block in a fixed byte
                                            ' order. For four-byte element types the length is
                                            ' count × 4, so 10 elements give 40 bytes. A zero
                                            ' count leaves the tag without a value.
                                            If .ValueType = TIFF_IFDType.BYTE Or .ValueType = TIFF_IFDType.UNDEFINED Then
                                                If valueCount > 0UI Then .InternValue = New Binary(tiffData.Read(TIFF_IFDType.BYTE, valueOffset, valueCount), qi.gdo("OŌ"))
                                            Else
                                                Select Case .ValueType
                                                    Case 4US
                                                        Dim byteCount As UInteger = valueCount * 4UI
                                                        If byteCount > 0UI Then .InternValue = New Binary(tiffData.Read(TIFF_IFDType.BYTE, valueOffset, byteCount), qi.gdo("OŌ"))
                                                End Select
                                            End If
                                            GoTo tagDone
                                        Case 50740I  'makernotes dng
                                            ' Uses the same deferral as the other maker-note tag,
                                            ' but only for a directory with a fixed name under a
                                            ' root with a fixed IDName. isDng tells MakerNotes
                                            ' which tag supplied the data.
                                            If mv_Name = qi.gdo("") AndAlso CType(Root, Tiff).IDName = qi.gdo("GŌɆ") Then
                                                isDng = True : hasMakerNotes = True : makerNotesLength = valueCount : makerNotesIndex = i
                                                If valueCount > 4UI Then
                                                    mv_MakerNotesAbsolutOffset = valueOffset : makerNotesStart = valueOffset
                                                Else
                                                    mv_MakerNotesAbsolutOffset = readOffset : makerNotesStart = readOffset
                                                End If
                                                GoTo tagDone
                                            End If
                                    End Select
                                End If
                                '                                                          stop-makernotes
                                Dim searchIndex As Integer = Array.BinarySearch(headerTags, .Tag)
                                ' BinarySearch returns a non-negative index only on a match. That
                                ' index also selects the header size from headerSizes.
                                If 0I <= searchIndex Then
                                    ' A zero offset cannot point to a nested structure, so the
                                    ' entry is left without a value.
                                    If valueOffset <= 0UI Then GoTo tagDone 'tag-fault..
                                    If Not absoluteAddress Then valueOffset += startOffset 'relative
                                    '                              getTagValue//
                                    Select Case headerSizes(searchIndex)
                                        Case 0UI
                                            ' The order that was in effect before this directory's
                                            ' own order is restored for the nested read. The local
                                            ' order is set again afterwards.
                                            If String.IsNullOrEmpty(savedByteOrder) = False Then tiffData.ByteOrder = savedByteOrder
                                            ' With header size 0, the first 4 bytes are checked
                                            ' against two signatures. A match opens a separate
                                            ' Tiff, which is dropped if Init fails. Any other
                                            ' content is parsed directly as a directory named
                                            ' after the tag.
                                            Select Case tiffData.ReadSTRING(valueOffset + relativeStart, 4I)
                                                Case qi.gdo("MŊȨ́"), qi.gdo("IŎȂ̫") 'IFD or TIFF
                                                    .InternValue = New Tiff(tiffData, valueOffset + relativeStart, qi.gdo("Qŭɥͤл") & CInt(.Tag).ToString, True, New ErrorContainer.ErrHandler(AddressOf ErrorHandler))
                                                    If CType(.InternValue, Tiff).Init = False Then .InternValue = Nothing 'delete tiff-data
                                                Case Else
                                                    .InternValue = New IFD(Root, Me, tiffData, valueOffset + relativeStart, absoluteAddress, qi.gdo("VōɅ͆С") & CType(.Tag, ExifTag).ToString(), Nothing, Nothing, Nothing, relativeStart)
                                                    If String.IsNullOrEmpty(savedByteOrder) = False Then tiffData.ByteOrder = mv_LocalByteOrder
                                            End Select
                                        Case Else
                                            If String.IsNullOrEmpty(savedByteOrder) = False Then tiffData.ByteOrder = savedByteOrder
                                            ' With a nonzero size, that many bytes form a header
                                            ' that becomes the nested directory's ID, so its first
                                            ' string can switch the byte order. The directory
                                            ' starts right after the header. Example: a size of 8
                                            ' at offset 100 gives an ID of bytes 100–107 and a
                                            ' directory at 108, plus relativeStart.
                                            Dim headerData As New Binary(tiffData.Read(TIFF_IFDType.BYTE, valueOffset + relativeStart, headerSizes(searchIndex)), tiffData.ByteOrder, mv_Name & qi.gdo(")") & CUInt(.Tag) & qi.gdo("("))
                                            .InternValue = New IFD(Root, Me, tiffData, valueOffset + headerSizes(searchIndex) + relativeStart, absoluteAddress, qi.gdo("VōɅ͆С") & CType(.Tag, ExifTag).ToString(), Nothing, Nothing, headerData, relativeStart)
                                            If String.IsNullOrEmpty(savedByteOrder) = False Then tiffData.ByteOrder = mv_LocalByteOrder
                                    End Select
                                    GoTo tagDone
                                End If
' Width times count gives the value's size in bytes. Zero marks the tag dirty, up to 4 bytes is
' read in place from the value field, and anything larger is read at the stored offset. Example:
' two 2-byte values (4 bytes) are inline, while three (6 bytes) are not.
readValue:
                                Select Case .Width * valueCount
                                    Case 0UI 'exception
                                        .InternValue = Nothing : .DirtyTag = True
                                    Case Is <= 4UI
                                        .InternValue = tiffData.Read(.ValueType, readOffset, valueCount)
                                    Case Else 'exception
                                        Try
                                            If Not absoluteAddress Then valueOffset += startOffset
                                            .InternValue = tiffData.Read(.ValueType, valueOffset + relativeStart, valueCount)
                                        Catch
                                            ' A failed read at the offset marks only this tag
                                            ' dirty and does not abort the directory.
                                            .DirtyTag = True
                                        End Try
                                End Select
                            End If
' Every entry with an acceptable count reaches this check, including those that jumped here. Type
' 13 entries are always parsed as a nested directory, with absolute addressing and a name built
' from the tag number, replacing any value set above.
tagDone:
                            Select Case .ValueType
                                Case 13US
                                    If Not absoluteAddress Then valueOffset += startOffset
                                    .InternValue = New IFD(Root, Me, tiffData, valueOffset + relativeStart, True, qi.gdo("VőɁ̢С") & CInt(.Tag).ToString)
                            End Select
                        Else
                            ' The count is passed as detail. The entry is flagged dirty, and the
                            ' loop goes on to the next entry.
                            container.Error.Raise(-2147221496I, qi.gdo("MŅɆ̩") & mv_Name & qi.gdo("/īɐ͢ѥԩ") & .Tag & qi.gdo("*ĸȡ") & _Resources(4I), Me.GetType().Name & qi.gdo("?ľɍͧѶ"), valueCount) : .DirtyTag = True
                        End If
                    End With
                    ' Moves past the 4-byte value field to the next 12-byte entry. After the last
                    ' entry it lands on the next-directory pointer.
                    readOffset += 4UI
                    ' An error recorded while reading this entry is re-raised with the tag number
                    ' added. The counters are then reset and the entry is flagged dirty.
                    If mv_ErrCount <= 0I Then Else mv_oErr.Description = qi.gdo("MŅɆ̩") & mv_Name & qi.gdo("/īɐ͢ѥԩ") & mv_Tags(i).Tag & qi.gdo("*ĸȡ") & mv_oErr.Description : mv_oErr.Number = -2147221494I : mv_oErr.Creator = Me.GetType().Name & qi.gdo("?ľɍͧѶ") : container.Error.Raise(mv_oErr) : mv_oErr = Nothing : mv_ErrCount = Nothing : tiffData.Error.Clear() : mv_Tags(i).DirtyTag = True
                Next
                If hasMakerNotes = True Then
                    ' If tag 59933 exists, its value is passed to MakerNotes as an offset.
                    ' Afterwards ClearMSOffset decides whether that tag is removed or, when it is
                    ' absent, added with value 0.
                    If TagExists(59933I) Then mv_MakerNotesOffset = CInt(Tag(59933I).Value)
                    With mv_Tags(makerNotesIndex)
                        .InternValue = New MakerNotes(Root, Me, tiffData, makerNotesStart, makerNotesLength, absoluteAddress, mv_MakerNotesOffset, isDng)
                        If CType(.Value, MakerNotes).ClearMSOffset Then
                            If TagExists(59933I) Then TagDelete(59933I)
                        Else
                            If Not TagExists(59933I) Then TagAdd(59933I, 0I, 0US)
                        End If
                        If mv_ErrCount <= 0I Then
                        Else
                            mv_oErr.Description = qi.gdo("MŅɆ̩") & mv_Name & qi.gdo("/īɐ͢ѥԩ") & .Tag & qi.gdo("*ĸȡ") & mv_oErr.Description : mv_oErr.Number = -2147221494I : mv_oErr.Creator = Me.GetType().Name & qi.gdo("?ľɍͧѶ") : container.Error.Raise(mv_oErr) : mv_oErr = Nothing : mv_ErrCount = Nothing : tiffData.Error.Clear() : .DirtyTag = True
                        End If
                    End With
                End If
                ' Runs after the maker-note block, which still addresses its entry through the
                ' index recorded in the loop.
                TagDeleteDirties()
                ' The 4-byte pointer after the last entry gives the next directory's offset. A
                ' read error there is reported and the pointer is reset.
                _ChildIFDStart = tiffData.ReadLONG(readOffset)
                If mv_ErrCount <= 0I Then
                Else
                    mv_oErr.Description = qi.gdo("MŅɆ̩") & mv_Name & qi.gdo("*ĸȡ") & _Resources(5I) : mv_oErr.Number = -2147221493I : mv_oErr.Creator = Me.GetType().Name & qi.gdo("?ľɍͧѶ") : container.Error.Raise(mv_oErr) : mv_oErr = Nothing : mv_ErrCount = Nothing : tiffData.Error.Clear() : _ChildIFDStart = Nothing
                End If
                ' The handler installed before the entries is removed here, after the last read
                ' that is checked through mv_ErrCount.
                tiffData.Error.ClearErrhandler()
                If mv_Name = qi.gdo("") Then
                    ' For a directory with the fixed name, the next directory is followed only if
                    ' it starts after this directory's entries and within the data. This rules out
                    ' pointers back into data already read.
                    If _ChildIFDStart > readOffset AndAlso _ChildIFDStart <= tiffData.Size Then
                        If savedByteOrder IsNot Nothing Then tiffData.ByteOrder = savedByteOrder
                        Child = New IFD(Root, Me, tiffData, _ChildIFDStart + relativeStart, absoluteAddress, Left(mv_Name, 4I) & qi.gdo("""ı"), Nothing, Nothing, Nothing, relativeStart)
                        If savedByteOrder IsNot Nothing Then tiffData.ByteOrder = mv_LocalByteOrder
                    End If
                ElseIf mv_Name = qi.gdo("") Then
                ElseIf _ChildIFDStart > 0UI AndAlso _ChildIFDStart <= tiffData.Size AndAlso Not IsAncestorStart(_ChildIFDStart) Then
                    If savedByteOrder IsNot Nothing Then tiffData.ByteOrder = savedByteOrder
                    ' The child's name keeps the 4-character prefix and takes the number found
                    ' from position 6 of this name plus one, so that part must parse as an
                    ' integer. PageNr also advances by one when it is set.
                    Child = New IFD(Root, Me, tiffData, _ChildIFDStart, absoluteAddress, Left(mv_Name, 4I) & qi.gdo("!") & (CInt(Mid(mv_Name, 6I)) + 1I).ToString)
                    If _PageNr >= 0I Then
                        Child.PageNr = _PageNr + 1I
                    End If
                    If savedByteOrder IsNot Nothing Then tiffData.ByteOrder = mv_LocalByteOrder
                End If
                ' Image data is loaded only for names with one of two fixed prefixes and a number
                ' below 50 from position 5 onward.
                Select Case Left(mv_Name, 4I)
                    Case qi.gdo("TŢɥͤ"), qi.gdo("WŊɄͅ")
                        Select Case CInt(Mid(mv_Name, 5I).Trim)
                            Case Is < 50I
                                Dim byteCounts() As UInteger = New UInteger() {}
                                If TagExists(273I) Then
                                    Dim currentTag As IFDTag = Tag(273I), offsets() As UInteger, stripCount As Integer, remaining, bytesPerStrip As UInteger, bytesPerRow, countIndex As Integer
                                    ' A single offset is wrapped in a one-element array, so the
                                    ' strips are handled the same way in both cases.
                                    If currentTag.IsArray Then offsets = currentTag.InternValue Else ReDim offsets(0I) : offsets(0I) = CUInt(currentTag.InternValue)
                                    currentTag = Tag(279I)
                                    ' Missing byte counts are derived, but only when tag 259 is 1.
                                    ' They are computed from the width in tag 256, the bits per
                                    ' pixel and the rows in tag 257. In any other case, or on any
                                    ' exception, every count stays 0.
                                    If currentTag Is Nothing Then
                                        stripCount = CInt(Tag(273I).Length)
                                        ReDim byteCounts(stripCount - 1I)
                                        Try
                                            If CInt(Tag(259I).Value) = 1I Then
                                                bytesPerRow = UncompressedRowBytes(CInt(Tag(256I).Value), PictureBitsPerPixel(0I))
                                                remaining = bytesPerRow * CLng(Tag(257I).Value)
                                                ' The division rounds up, so the earlier strips
                                                ' carry the extra bytes and the last strip takes
                                                ' what remains. Example: 30-byte rows × 100 rows =
                                                ' 3000 bytes in 4 strips give 750 each, while 3001
                                                ' bytes give 751, 751, 751 and 748.
                                                bytesPerStrip = (remaining + stripCount - 1I) \ stripCount
                                                For countIndex = 0I To byteCounts.Length - 2I
                                                    byteCounts(countIndex) = bytesPerStrip
                                                    remaining -= bytesPerStrip
                                                Next
                                                byteCounts(byteCounts.GetUpperBound(0I)) = remaining
                                            End If
                                        Catch ex As Exception
                                        End Try
                                        ' The derived counts are held in a standalone IFDTag, so
                                        ' that its Length can limit the number of strips below.
                                        currentTag = New IFDTag(CType(279US, ExifTag), Nothing, Nothing, Nothing, 0US)
                                        currentTag.InternValue = byteCounts
                                    ElseIf Not currentTag.IsArray Then
                                        ReDim byteCounts(0I) : byteCounts(0I) = CUInt(currentTag.InternValue)
                                    Else
                                        byteCounts = DirectCast(currentTag.InternValue, UInteger())
                                    End If
                                    If TagExists(278I) Then
                                        Try
                                            ' A tag 278 value that overflows mv_RowsPerStrip
                                            ' raises OverflowException. UInteger.MaxValue is
                                            ' mapped to 0, and any other overflowing value is
                                            ' rethrown.
                                            mv_RowsPerStrip = Tag(278I).InternValue
                                        Catch ex As OverflowException
                                            Dim rowsValue As UInteger = Tag(278I).InternValue
                                            Select Case rowsValue
                                                Case UInteger.MaxValue
                                                    mv_RowsPerStrip = 0I
                                                Case Else
                                                    Throw ex
                                            End Select
                                        End Try
                                    End If
                                    ' The number of strips read is the smallest of the byte-count
                                    ' tag's length, the offsets and the byte counts, so mismatched
                                    ' arrays never index past an end. Example: 10 offsets and 8
                                    ' byte counts read 8 strips.
                                    Dim stripTotal As Integer = CInt(Math.Min(CLng(currentTag.Length), CLng(Math.Min(offsets.Length, byteCounts.Length))))
                                    ReDim mv_Strips(stripTotal - 1I)
                                    For stripIndex As Integer = 0I To stripTotal - 1I
                                        ' If the copy fails for lack of memory, the strip is taken
                                        ' from tiffData.Data through getSubBinary instead.
                                        Try : mv_Strips(stripIndex) = New Binary(tiffData.Read(TIFF_IFDType.BYTE, offsets(stripIndex), byteCounts(stripIndex)), tiffData.ByteOrder, qi.gdo("UűɶͪѲԡ") & stripIndex.ToString)
                                        Catch ex As OutOfMemoryException : mv_Strips(stripIndex) = tiffData.Data.getSubBinary(offsets(stripIndex), byteCounts(stripIndex), tiffData.ByteOrder, qi.gdo("UűɶͪѲԡ") & stripIndex.ToString) : End Try
                                    Next
                                End If
                                If TagExists(324I) Then
                                    Dim currentTag As IFDTag = Tag(324I), offsets() As UInteger
                                    ' Tile offsets (324) and byte counts (325) are wrapped the
                                    ' same way as strips. Tile dimensions come from tags 322 and
                                    ' 323 only when both exist.
                                    If currentTag.IsArray Then offsets = currentTag.InternValue Else ReDim offsets(0I) : offsets(0I) = CUInt(currentTag.InternValue)
                                    currentTag = Tag(325I)
                                    If currentTag.IsArray Then byteCounts = currentTag.InternValue Else ReDim byteCounts(0I) : byteCounts(0I) = CUInt(currentTag.InternValue)
                                    If TagExists(323I) And TagExists(322I) Then mv_RowsPerTile = Tag(323I).InternValue : mv_ColsPerTile = Tag(322I).InternValue
                                    ' The tile count is bounded the same way as the strip count.
                                    Dim tileTotal As Integer = CInt(Math.Min(CLng(currentTag.Length), CLng(Math.Min(offsets.Length, byteCounts.Length))))
                                    ReDim mv_Tiles(tileTotal - 1I)
                                    For tileIndex As Integer = 0I To tileTotal - 1I
                                        mv_Tiles(tileIndex) = New Binary(tiffData.Read(TIFF_IFDType.BYTE, offsets(tileIndex), byteCounts(tileIndex)), tiffData.ByteOrder, qi.gdo("UűɶͪѲԡ") & tileIndex.ToString)
                                    Next
                                End If
                                If TagExists(513I) AndAlso TagExists(514I) Then
                                    Dim offsetTag As IFDTag = Tag(513I), lengthTag As IFDTag = Tag(514I)
                                    ' Only four-byte values are used. An array is cut down to its
                                    ' first element, which overwrites the stored tag value.
                                    If offsetTag.ValueType = 4US AndAlso lengthTag.ValueType = 4US Then 'IfArray//
                                        If offsetTag.IsArray Then offsetTag.InternValue = DirectCast(offsetTag.InternValue, UInteger())(0I)
                                        If lengthTag.IsArray Then lengthTag.InternValue = DirectCast(lengthTag.InternValue, UInteger())(0I)
                                        ' Both values must be positive. The thumbnail is read at
                                        ' the offset plus relativeStart and kept only if its first
                                        ' byte is &HFF; otherwise both tags are removed. A value
                                        ' of zero or below removes the thumbnail instead.
                                        If CInt(lengthTag.Value) > 0I AndAlso CInt(offsetTag.Value) > 0I Then
                                            mv_JPEGThumbnail = New Binary(tiffData.Read(TIFF_IFDType.BYTE, CUInt(Tag(513I).InternValue) + CUInt(relativeStart), CUInt(Tag(514I).InternValue)), tiffData.ByteOrder)
                                            If mv_JPEGThumbnail.getByte(0I) <> &HFF Then
                                                TagDelete(513I) : TagDelete(514I) : mv_JPEGThumbnail = Nothing
                                            End If
                                        Else
                                            ThumbNailDelete()
                                        End If
                                    End If
                                End If
                                ' The byte data in tag 20507 becomes the thumbnail when tag 20515
                                ' is 6, the tag is of type 1 and the data is longer than 100
                                ' bytes. The same first-byte check applies, and any failure is
                                ' ignored.
                                If TagExists(20507I) AndAlso TagExists(20515I) Then
                                    Try
                                        If CInt(Tag(20515I).Value) = 6I Then
                                            With Tag(20507I)
                                                If .ValueType = 1US AndAlso .Length > 100UI Then
                                                    mv_JPEGThumbnail = New Binary(DirectCast(.Value, Byte()), qi.gdo("OŌ"))
                                                    If mv_JPEGThumbnail.getByte(0I) <> &HFF Then
                                                        mv_JPEGThumbnail = Nothing
                                                    End If
                                                End If
                                            End With
                                        End If
                                    Catch
                                    End Try
                                End If
                        End Select
                End Select
            End If
            '----------//
            If savedByteOrder IsNot Nothing Then tiffData.ByteOrder = savedByteOrder
        End Sub

        ''' <summary>
        ''' Returns True when this directory or any IFD up the parent chain starts at offset. The
        ''' walk ends at the first parent that is not an IFD, which is how next-directory pointers
        ''' that would loop are refused.
        ''' </summary>
        Private Function IsAncestorStart(offset As UInteger) As Boolean
            Dim ancestor As IFD = Me
            Do
                If ancestor.mv_IFDStart = offset Then Return True
                If TypeOf ancestor.Parent Is IFD Then
                    ancestor = CType(ancestor.Parent, IFD)
                Else
                    Return False
                End If
            Loop
        End Function

#End Region

    End Class

End Namespace
