' Parses, sizes and writes one JPEG XR image file directory, together with the image and alpha
' byte blocks it points to. The reading constructor walks the tag entries at an offset in a
' TiffStruct and builds JPEGXRIFDTag objects, parsing Exif and GPS pointers into nested IFDs. It
' then uses the ImageOffset/ImageByteCount and AlphaOffset/AlphaByteCount pairs to copy the
' payloads, and recurses into a chained child IFD. DataLength and
' DataLengthSinglePageWithOutMetaData compute the byte counts that Write and
' WriteSinglePageWithOutMetaData fill, so each sizing function must keep the same tag filter and
' padding as its writer. Lookup, deletion and sorted insertion all work on the shared mv_Tags
' array.
Namespace RenraRia.Picture
    ''' <summary>JPEG XR IFD class.</summary>
    <DebuggerDisplay("JPEGXRIFD({mv_Name}): Count={Count}, Pixelformat={Pixelformat}")>
    Public Class JPEGXRIFD : Inherits IFD
        ''' <summary>
        ''' Raw bytes of the coded image, copied from the ImageOffset/ImageByteCount range while
        ''' reading; stays Nothing when that pair is absent or the offset lies past the data.
        ''' </summary>
        Protected _ImageData() As Byte
        ''' <summary>
        ''' Raw alpha-plane bytes, filled the same way from AlphaOffset/AlphaByteCount; HasAlpha
        ''' reports whether this is set.
        ''' </summary>
        Protected _AlphaData() As Byte

        ''' <summary>
        ''' Creates an IFD with no tags, payload, Root or Parent assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Creates an empty IFD attached to a container. Parent must be a JPEGXR or a JPEGXRIFD;
        ''' for any other object an error is raised through Root.Error, with the name and the
        ''' parent's type name as details. Root is assigned first because the check raises through
        ''' it.
        ''' </summary>
        Public Sub New(ByVal Container As JPEGXR, ByVal Parent As Object, Optional ByVal Name As String = "")
            Root = Container
            Dim cont1 As JPEGXR = TryCast(Parent, JPEGXR)
            Dim cont2 As JPEGXRIFD = TryCast(Parent, JPEGXRIFD)
            If cont1 Is Nothing AndAlso cont2 Is Nothing Then
                Root.Error.Raise(-2147221404, _Resources(0), "", Name & ";" & TypeName(Parent))
            End If

            Me.Parent = Parent
            mv_Name = Name
        End Sub

        ''' <summary>
        ''' Sets only the name; Root and Parent stay unassigned, so members that use Root need them
        ''' set before use.
        ''' </summary>
        Public Sub New(ByVal Name As String)
            mv_Name = Name
        End Sub

        ''' <summary>
        ''' Reads an IFD from Data starting at IFDStart. Page -1 means no page number; a child IFD
        ''' gets PageNr + 1 only when this page number is zero or more.
        ''' </summary>
        Public Sub New(ByVal Root As JPEGXR, ByVal Parent As Object, ByVal Data As TiffStruct, ByVal IFDStart As UInteger, ByVal Name As String, Optional ByVal Page As Integer = -1)
            PageNr = Page
            Me.Root = Root
            mv_Name = Name
            mv_IFDStart = IFDStart

            Dim cont1 As JPEGXR = TryCast(Parent, JPEGXR)
            Dim cont2 As JPEGXRIFD = TryCast(Parent, JPEGXRIFD)
            If cont1 Is Nothing AndAlso cont2 Is Nothing Then
                Root.Error.Raise(-2147221404, _Resources(0), "", Name & ";" & TypeName(Parent))
            End If

            Me.Parent = Parent

            ' Install the error handler for this IFD.
            Data.Error.InstallErrhandler(AddressOf ErrorHandler)

            ' Keeps the IFD's start address, because IFDStart is used as a moving read cursor from
            ' here on.
            ReadAddress = IFDStart

            ' Get the number of tags in this IFD.
            Dim Count As UShort = Data.ReadSHORT(IFDStart)
            Dim ValueLength As UInteger = 0
            Dim ValueOffset As UInteger = 0
            Dim ImageOffsetIndex As Integer = -1
            Dim AlphaOffsetIndex As Integer = -1
            ' With no entries the constructor returns here, leaving mv_Tags, both payloads and
            ' Child unset.
            If Count <= 0 Then Exit Sub

            ' Count becomes the upper bound for ReDim and the loop. For example, 5 entries give
            ' indexes 0 to 4. Count is above zero at this point, so the subtraction cannot wrap.
            Count -= 1US
            ReDim mv_Tags(Count)
            ' Skips the 2-byte entry count so the cursor points at the first 12-byte entry.
            IFDStart += 2UI

            ' Read the tag data.
            For TagNr As Integer = 0 To Count
                ' Each entry is 12 bytes: tag number (2), value type (2), value count (4) and a
                ' 4-byte value-or-offset field. The cursor advances piece by piece, so after the
                ' count is read it points at that last field.
                Dim TagData As New JPEGXRIFDTag
                mv_Tags(TagNr) = TagData
                TagData.Root = Root
                TagData.Parent = Me
                TagData.Tag = CType(Data.ReadSHORT(IFDStart), ExifTag)
                IFDStart += 2UI
                TagData.ValueType = CType(Data.ReadSHORT(IFDStart), TIFF_IFDType)
                IFDStart += 2UI

                ' Read the number of values.
                ValueLength = Data.ReadLONG(IFDStart)
                IFDStart += 4UI

                ' Read the value(s)/ValueOffset.
                ValueOffset = Data.ReadLONG(IFDStart)
                TagData.ValueOffset = ValueOffset

                ' Check that a tag type or length has not become corrupted (by looking to see if its longer than total tiff byte length).
                If ValueLength <= Data.Size Then
                    ' An entry with an unknown value type gets no value. It is not flagged dirty
                    ' here, so it survives TagDeleteDirties with InternValue unset.
                    If [Enum].IsDefined(GetType(TIFF_IFDType), TagData.ValueType) Then
                        Select Case TagData.XRTag
                            Case JPEGXRTAG.ExifIFDPointer
                                ' The field is the offset of a nested IFD, which is parsed right
                                ' away into a plain IFD with an empty name.
                                TagData.InternValue = New IFD(Root, Me, Data, ValueOffset, True, "")
                            Case JPEGXRTAG.GPSInfoIFDPointer
                                TagData.InternValue = New IFD(Root, Me, Data, ValueOffset, True, "")
                            Case JPEGXRTAG.IPTCNAA
                                ' For BYTE or UNDEFINED data the count is already the number of
                                ' bytes, and the block is wrapped as a Binary value.
                                If TagData.ValueType = TIFF_IFDType.BYTE Or TagData.ValueType = TIFF_IFDType.UNDEFINED Then
                                    If ValueLength > 0 Then
                                        TagData.InternValue = New Binary(Data.Read(TIFF_IFDType.BYTE, ValueOffset, ValueLength), "OŌ", "", BinaryCharSet.Default, -1)
                                    End If
                                ElseIf TagData.ValueType = TIFF_IFDType.LONG Then
                                    ' For LONG data the count is in 4-byte units. For example, 10
                                    ' LONGs give 40 bytes, which are read as raw bytes.
                                    Dim ByteSize As UInteger = CUInt(ValueLength * 4UL)
                                    If ByteSize > 0 Then
                                        TagData.InternValue = New Binary(Data.Read(TIFF_IFDType.BYTE, ValueOffset, ByteSize), "OŌ", "", BinaryCharSet.Default, -1)
                                    End If
                                End If
                            Case JPEGXRTAG.ImageOffset
                                ' The index is kept so that the entry that follows can be matched
                                ' as ImageByteCount after the loop. The offset itself is read from
                                ' the inline field.
                                ImageOffsetIndex = TagNr
                                TagData.InternValue = Data.Read(TagData.ValueType, IFDStart, ValueLength)
                            Case JPEGXRTAG.AlphaOffset
                                ' The index is kept for the same pairing with AlphaByteCount after
                                ' the loop.
                                AlphaOffsetIndex = TagNr
                                TagData.InternValue = Data.Read(TagData.ValueType, IFDStart, ValueLength)
                            Case Else
                                ' The byte size is the per-value width from Width() times the
                                ' count. For example, 2 values of width 2 give 4 bytes, which are
                                ' read inline; 1 value of width 8 gives 8 bytes, which are read
                                ' from ValueOffset.
                                Dim Length As UInteger = TagData.Width() * ValueLength
                                Select Case Length
                                    Case 0
                                        ' An entry with zero values has nothing to hold, so it is
                                        ' flagged dirty for removal.
                                        TagData.InternValue = Nothing
                                        TagData.DirtyTag = True
                                    Case Is <= 4UI
                                        ' If its <= 4 bytes use ValueOffset (all ready read into 'Data').
                                        TagData.InternValue = Data.Read(TagData.ValueType, IFDStart, ValueLength)
                                    Case Else
                                        ' Else read data from 'file' as an Object.
                                        Try
                                            ' If the data at the offset cannot be read, the tag is
                                            ' flagged dirty rather than aborting the whole IFD.
                                            TagData.InternValue = Data.Read(TagData.ValueType, ValueOffset, ValueLength)
                                        Catch
                                            ' The values can't be read so mark the tag as dirty.
                                            TagData.DirtyTag = True
                                        End Try
                                End Select
                        End Select
                    End If
                Else
                    ' The count overflows the data, so the entry is reported with its count and
                    ' flagged dirty.
                    Root.Error.Raise(-2147221496, "MŅɆ̩" & mv_Name & "/īɐ͢ѥԩ" & CStr(mv_Tags(TagNr).Tag) & "*ĸȡ" & _Resources(4), Me.GetType.Name & "?ľɍͧѶ", ValueLength)
                    TagData.DirtyTag = True
                End If
                ' Moves past the value field to the next entry. After the last entry the cursor
                ' rests on the 4-byte next-IFD offset.
                IFDStart += 4UI

                ' Errors trapped while reading this entry are reported under its tag, then cleared
                ' and counted back to zero, so the next entry starts clean. The entry itself is
                ' flagged dirty.
                If mv_ErrCount > 0 Then
                    ' If the ErrHandler has trapped errors for this tag, add to error list.
                    mv_oErr.Description = "MŅɆ̩" & mv_Name & "/īɐ͢ѥԩ" & DirectCast(mv_Tags(TagNr), JPEGXRIFDTag).XRTag.ToString & "*ĸȡ" & mv_oErr.Description
                    mv_oErr.Number = -2147221494
                    mv_oErr.Creator = Me.GetType.Name & "?ľɍͧѶ"

                    ' Raise the error.
                    Root.Error.Raise(mv_oErr)

                    ' Free the err object.
                    mv_oErr = Nothing

                    ' Reset error count for this TIFF field
                    mv_ErrCount = 0

                    ' Clear current errors.
                    Data.Error.Clear()

                    ' Set field to dirty.
                    mv_Tags(TagNr).DirtyTag = True
                End If
            Next

            ' Runs after every entry has been read; tags flagged DirtyTag in the loop are the ones
            ' this call handles.
            TagDeleteDirties()

            ' The four bytes after the last entry give the offset of the next IFD in the chain.
            _ChildIFDStart = Data.ReadLONG(IFDStart)

            ' The ImageByteCount tag must immediately follow the ImageOffset tag.
            If ImageOffsetIndex > -1 Then
                Dim Offset As UInteger = CUInt(mv_Tags(ImageOffsetIndex).Value)
                ImageOffsetIndex += 1
                If ImageOffsetIndex < mv_Tags.Length Then
                    Dim Tag As JPEGXRIFDTag = DirectCast(mv_Tags(ImageOffsetIndex), JPEGXRIFDTag)

                    Select Case Tag.XRTag
                        Case JPEGXRTAG.ImageByteCount
                            Dim Length As UInteger = CUInt(Tag.Value)
                            ' An offset past the end of the data leaves _ImageData unset. If
                            ' offset plus length runs past the end, the length is clipped to the
                            ' child IFD start when that lies after the offset within the data, or
                            ' else to the end of the data. For example, offset 1000, length 5000,
                            ' data length 4000: a child at 3000 gives 2000, and no valid child
                            ' gives 3000. CLng keeps the sum from overflowing UInteger.
                            If CLng(Offset) <= CLng(Data.Length) Then
                                If CLng(Offset) + CLng(Length) > CLng(Data.Length) Then
                                    If _ChildIFDStart > Offset AndAlso _ChildIFDStart <= Data.Length Then
                                        Length = CUInt(_ChildIFDStart - Offset)
                                    Else
                                        Length = CUInt(CLng(Data.Length) - CLng(Offset))
                                    End If
                                End If
                                _ImageData = CType(Data.Read(TIFF_IFDType.BYTE, Offset, Length), Byte())
                            End If
                    End Select
                    Tag = Nothing
                End If
            End If

            ' The AlphaByteCount tag must immediately follow the AlphaOffset tag.
            If AlphaOffsetIndex > -1 Then
                ' Same pairing for the alpha plane. Here a clipped length is also written back
                ' into the AlphaByteCount tag.
                Dim Offset As UInteger = CUInt(mv_Tags(AlphaOffsetIndex).Value)
                AlphaOffsetIndex += 1
                If AlphaOffsetIndex < mv_Tags.Length Then
                    Dim Tag As JPEGXRIFDTag = DirectCast(mv_Tags(AlphaOffsetIndex), JPEGXRIFDTag)

                    Select Case Tag.XRTag
                        Case JPEGXRTAG.AlphaByteCount
                            Dim Length As UInteger = CUInt(Tag.InternValue)
                            If CLng(Offset) <= CLng(Data.Length) Then
                                If CLng(Offset) + CLng(Length) > CLng(Data.Length) Then
                                    If _ChildIFDStart > Offset AndAlso _ChildIFDStart <= Data.Length Then
                                        Length = CUInt(_ChildIFDStart - Offset)
                                    Else
                                        Length = CUInt(CLng(Data.Length) - CLng(Offset))
                                    End If
                                    Tag.Value = Length
                                End If
                                _AlphaData = CType(Data.Read(TIFF_IFDType.BYTE, Offset, Length), Byte())
                            End If
                    End Select
                    Tag = Nothing
                End If
            End If

            ' Errors still counted here come from reads after the tag loop, such as the payload
            ' reads. They are reported once for the whole IFD, and _ChildIFDStart is zeroed so the
            ' chain is not followed.
            If mv_ErrCount > 0 Then
                ' Anything in the ErrHandler that wasn't a tag is added as a general (non-specific) error for the IFD. Add to error list.
                mv_oErr.Description = "MŅɆ̩" & mv_Name & "*ĸȡ" & _Resources(5)
                mv_oErr.Number = -2147221493
                mv_oErr.Creator = Me.GetType.Name & "?ľɍͧѶ"

                ' Raise the error.
                Root.Error.Raise(mv_oErr)

                ' Free the err object.
                mv_oErr = Nothing

                ' Reset error count for this TIFF field
                mv_ErrCount = 0

                ' Clear current errors.
                Data.Error.Clear()

                _ChildIFDStart = 0
            End If

            ' Reset the error handler to its default.
            Data.Error.ClearErrhandler()

            ' Get any child IFD.
            If _ChildIFDStart > IFDStart AndAlso _ChildIFDStart <= Data.Size Then
                ' The child's name is the first four characters of this name, then "!", then the
                ' number from the sixth character on plus one; for example "abcd!1" gives
                ' "abcd!2". CInt fails if that part is not numeric.
                Child = New JPEGXRIFD(Root, Me, Data, _ChildIFDStart, Left(mv_Name, 4) & "!" & (CInt(Mid(mv_Name, 6)) + 1).ToString)
                If PageNr >= 0 Then Child.PageNr = PageNr + 1
            End If

            If CInt(Mid(mv_Name, 5).Trim()) >= 50 Then
            End If
        End Sub

        Public Overrides Function DataLength() As UInteger
            ' The 6 bytes are the 2-byte entry count and the 4-byte next-IFD offset. Each entry
            ' then adds its 12 bytes plus the tag's own DataLength.
            Dim TotalSize As UInteger = 6UI

            ' Add in size of tags.
            For TagCtr As Integer = 0 To mv_Tags.GetUpperBound(0)
                TotalSize += mv_Tags(TagCtr).DataLength + 12UI
            Next

            ' Add in size of ImageData and AlphaData, each followed by a padding byte if needed.
            If _ImageData IsNot Nothing Then
                TotalSize += CUInt(_ImageData.Length)
                ' Adding TotalSize And 1 rounds an odd total up to even, matching the padding
                ' Write puts after each block. For example, 1019 becomes 1020, while 1020 stays.
                TotalSize += TotalSize And 1UI
            End If

            If _AlphaData IsNot Nothing Then
                TotalSize += CUInt(_AlphaData.Length)
                TotalSize += TotalSize And 1UI
            End If

            ' The child's size is added only when Child is an IFD, so the total covers the rest of
            ' the chain.
            Dim TIFDChain As IFD = TryCast(Child, IFD)
            If TIFDChain IsNot Nothing Then
                TotalSize += Child.DataLength()
            End If

            Return TotalSize
        End Function

        ''' <summary>
        ''' Sizes the output of WriteSinglePageWithOutMetaData: only the tags that method keeps, the
        ''' payloads and no child. metaData decides whether ICCProfile is counted.
        ''' </summary>
        Public Function DataLengthSinglePageWithOutMetaData(ByVal metaData As Boolean) As UInteger
            Dim TotalSize As UInteger = 6UI

            ' Add in size of tags.
            For TagCtr As Integer = 0 To mv_Tags.GetUpperBound(0)
                Dim Tag As JPEGXRIFDTag = DirectCast(mv_Tags(TagCtr), JPEGXRIFDTag)
                Select Case Tag.XRTag
                    Case JPEGXRTAG.AlphaOffset, JPEGXRTAG.AlphaByteCount, JPEGXRTAG.AlphaDataDiscard
                        TotalSize += Tag.DataLength + 12UI

                    Case JPEGXRTAG.ImageOffset, JPEGXRTAG.ImageByteCount, JPEGXRTAG.ImageDataDiscard
                        TotalSize += Tag.DataLength + 12UI

                    Case JPEGXRTAG.ImageWidth, JPEGXRTAG.ImageHeight
                        TotalSize += Tag.DataLength + 12UI

                    Case JPEGXRTAG.ICCProfile
                        ' If this tag is in the IFD and we are not saving meta data, then do not save.
                        If metaData Then
                            TotalSize += Tag.DataLength + 12UI
                        End If

                    Case JPEGXRTAG.Transformation, JPEGXRTAG.HeightResolution, JPEGXRTAG.WidthResolution,
                        JPEGXRTAG.PixelFormat, JPEGXRTAG.Uncompressed
                        TotalSize += Tag.DataLength + 12UI

                    Case Else
                        ' Loses all tags which are not specified in the 'Case' statements above.
                End Select
                Tag = Nothing
            Next

            ' Add in size of ImageData and AlphaData.
            If _ImageData IsNot Nothing Then
                TotalSize += CUInt(_ImageData.Length)
                TotalSize += TotalSize And 1UI
            End If

            If _AlphaData IsNot Nothing Then
                TotalSize += CUInt(_AlphaData.Length)
                TotalSize += TotalSize And 1UI
            End If
            Return TotalSize
        End Function

        Public Overrides Sub Write(ByVal Data As TiffStruct, ByVal IFDStart As UInteger)
            ' Number of tags.
            Data.WriteSHORT(IFDStart, CUShort(mv_Tags.Length))
            IFDStart += 2UI
            Dim NextFieldOffset As UInteger
            Dim len As UInteger

            ' Write the tags.
            For TagNr As Integer = 0 To mv_Tags.GetUpperBound(0)
                Dim Tag As IFDTag = mv_Tags(TagNr)
                Data.WriteSHORT(IFDStart, CUShort(Tag.Tag))
                IFDStart += 2UI
                Data.WriteSHORT(IFDStart, CUShort(Tag.ValueType))
                IFDStart += 2UI

                Data.WriteLONG(IFDStart, Tag.Length)
                IFDStart += 4UI
                ' ValueOffset now records where this entry's value field sits in the output, so
                ' later passes can write an offset or a byte count into it.
                Tag.ValueOffset = IFDStart

                ' Only inline values are written in this pass. Offset-stored values, nested IFDs
                ' and MakerNotes get their field filled later.
                If Not Tag.IsOffset Then
                    Dim TIFDChain As IFD = TryCast(Tag.InternValue, IFD)
                    Dim MakerNotes As MakerNotes = TryCast(Tag.InternValue, MakerNotes)
                    If TIFDChain Is Nothing AndAlso MakerNotes Is Nothing Then
                        ' Limited data size so write inline
                        len = Tag.Length
                        If len > 0 Then
                            Data.Write(Tag.ValueType, IFDStart, Tag.InternValue, len)
                        End If
                    End If
                End If
                IFDStart += 4UI
                Tag = Nothing
            Next

            ' Reserve the next IFD offset.
            NextFieldOffset = IFDStart
            IFDStart += 4UI

            ' Write the tags stored by offset and any sub-IFDs.
            For TagNr As Integer = 0 To mv_Tags.GetUpperBound(0)
                Dim Tag As IFDTag = mv_Tags(TagNr)
                ' The entry's value field receives the current position, the tag's data is written
                ' there, and the cursor moves past it, padded to an even address.
                If Tag.IsOffset OrElse TryCast(Tag.InternValue, IFD) IsNot Nothing Then
                    Data.WriteLONG(Tag.ValueOffset, IFDStart)
                    Tag.Write(Data, IFDStart)
                    IFDStart += Tag.DataLength
                    IFDStart += IFDStart And 1UI
                End If
                Tag = Nothing
            Next

            ' Write the image and Alpha bytes.
            If _ImageData IsNot Nothing Then
                ' The ImageByteCount and ImageOffset fields are overwritten with the real length
                ' and position of the bytes written below, whatever values those tags held before.
                If TagExists(JPEGXRTAG.ImageByteCount) Then
                    Data.WriteLONG(Tag(JPEGXRTAG.ImageByteCount).ValueOffset, CUInt(_ImageData.Length))
                End If
                If TagExists(JPEGXRTAG.ImageOffset) Then
                    Data.WriteLONG(Tag(JPEGXRTAG.ImageOffset).ValueOffset, IFDStart)
                End If
                Data.Write(TIFF_IFDType.BYTE, IFDStart, _ImageData, CUInt(_ImageData.Length))
                IFDStart += CUInt(_ImageData.Length)
                IFDStart += IFDStart And 1UI
            End If

            If _AlphaData IsNot Nothing Then
                ' Same patching for the alpha plane, which is placed right after the padded image
                ' bytes.
                If TagExists(JPEGXRTAG.AlphaByteCount) Then
                    Data.WriteLONG(Tag(JPEGXRTAG.AlphaByteCount).ValueOffset, CUInt(_AlphaData.Length))
                End If
                If TagExists(JPEGXRTAG.AlphaOffset) Then
                    Data.WriteLONG(Tag(JPEGXRTAG.AlphaOffset).ValueOffset, IFDStart)
                End If
                Data.Write(TIFF_IFDType.BYTE, IFDStart, _AlphaData, CUInt(_AlphaData.Length))
                IFDStart += CUInt(_AlphaData.Length)
                IFDStart += IFDStart And 1UI
            End If

            ' The child IFD starts right after this IFD's payload; with no child the next-IFD
            ' offset is 0, ending the chain.
            If Child IsNot Nothing Then
                ' Update the next IFD offset.
                Data.WriteLONG(NextFieldOffset, IFDStart)
                Child.Write(Data, IFDStart)
                IFDStart += Child.DataLength
            Else
                Data.WriteLONG(NextFieldOffset, 0UI)
            End If
        End Sub

        ''' <summary>
        ''' Writes this IFD alone, keeping only the tags that describe the image (plus ICCProfile
        ''' when metaData is True), with no child. The kept count is only known after filtering, so
        ''' the count field's position is held in NextFieldOffset and filled afterwards.
        ''' </summary>
        Public Sub WriteSinglePageWithOutMetaData(ByVal Data As TiffStruct, ByVal IFDStart As UInteger, ByVal metaData As Boolean)
            Dim IFDFieldCrt As UShort
            Dim len As UInteger

            Dim NextFieldOffset As UInteger = IFDStart

            IFDStart += 2UI
            IFDFieldCrt = 0

            ' Write the tags.
            For TagNr As Integer = 0 To mv_Tags.GetUpperBound(0)
                Dim Tag As JPEGXRIFDTag = DirectCast(mv_Tags(TagNr), JPEGXRIFDTag)
                Select Case Tag.XRTag
                    ' Cases with an empty body keep the tag: Visual Basic does not fall through,
                    ' so control goes on to the write code after End Select.
                    Case JPEGXRTAG.PixelFormat, JPEGXRTAG.AlphaOffset, JPEGXRTAG.AlphaByteCount, JPEGXRTAG.AlphaDataDiscard,
                        JPEGXRTAG.ImageOffset, JPEGXRTAG.ImageByteCount, JPEGXRTAG.ImageDataDiscard,
                        JPEGXRTAG.ImageWidth, JPEGXRTAG.ImageHeight

                    Case JPEGXRTAG.ICCProfile
                        ' Only written when the meta data is saved.
                        If Not metaData Then Continue For

                    Case JPEGXRTAG.Transformation, JPEGXRTAG.HeightResolution, JPEGXRTAG.WidthResolution, JPEGXRTAG.Uncompressed

                    Case Else
                        ' Loses all tags which are not specified in the 'Case' statements above.
                        Continue For
                End Select

                ' Leave these tags in the file and re-write.
                IFDFieldCrt += 1US
                Data.WriteSHORT(IFDStart, CUShort(Tag.Tag))
                IFDStart += 2UI
                Data.WriteSHORT(IFDStart, CUShort(Tag.ValueType))
                IFDStart += 2UI

                Data.WriteLONG(IFDStart, Tag.Length)
                IFDStart += 4UI
                Tag.ValueOffset = IFDStart

                If Not Tag.IsOffset Then
                    Dim TIFDChain As IFD = TryCast(Tag.InternValue, IFD)
                    Dim MakerNotes As MakerNotes = TryCast(Tag.InternValue, MakerNotes)
                    If TIFDChain Is Nothing AndAlso MakerNotes Is Nothing Then
                        ' Limited data size so write inline
                        len = Tag.Length
                        If len > 0 Then
                            Data.Write(Tag.ValueType, IFDStart, Tag.InternValue, len)
                        End If
                    End If
                End If
                IFDStart += 4UI
                Tag = Nothing
            Next

            ' Writes the number of entries actually kept. For example, 12 tags of which 7 pass the
            ' filter give 7.
            Data.WriteSHORT(NextFieldOffset, IFDFieldCrt)

            ' Reserve the next IFD offset.
            NextFieldOffset = IFDStart
            IFDStart += 4UI

            ' Write the tags stored by offset and any sub-IFDs.
            For TagNr As Integer = 0 To mv_Tags.GetUpperBound(0)
                ' The second pass must use the same filter as the first, so only entries that were
                ' written get out-of-line data.
                Dim Tag As JPEGXRIFDTag = DirectCast(mv_Tags(TagNr), JPEGXRIFDTag)
                Select Case Tag.XRTag
                    Case JPEGXRTAG.PixelFormat, JPEGXRTAG.AlphaOffset, JPEGXRTAG.AlphaByteCount, JPEGXRTAG.AlphaDataDiscard,
                        JPEGXRTAG.ImageOffset, JPEGXRTAG.ImageByteCount, JPEGXRTAG.ImageDataDiscard,
                        JPEGXRTAG.ImageWidth, JPEGXRTAG.ImageHeight

                    Case JPEGXRTAG.ICCProfile
                        ' Only written when the meta data is saved.
                        If Not metaData Then Continue For

                    Case JPEGXRTAG.Transformation, JPEGXRTAG.HeightResolution, JPEGXRTAG.WidthResolution,
                        JPEGXRTAG.PixelFormat, JPEGXRTAG.Uncompressed

                    Case Else
                        ' Loses all tags which are not specified in the 'Case' statements above.
                        Continue For
                End Select

                If Tag.IsOffset OrElse TryCast(Tag.InternValue, IFD) IsNot Nothing Then
                    Data.WriteLONG(Tag.ValueOffset, IFDStart)
                    Tag.Write(Data, IFDStart)
                    IFDStart += Tag.DataLength
                    IFDStart += IFDStart And 1UI
                End If
                Tag = Nothing
            Next

            ' Write the image and Alpha bytes.
            If _ImageData IsNot Nothing Then
                ' As in Write, the byte count and offset fields receive the real length and
                ' position of the data written here.
                If TagExists(JPEGXRTAG.ImageByteCount) Then
                    Data.WriteLONG(Tag(JPEGXRTAG.ImageByteCount).ValueOffset, CUInt(_ImageData.Length))
                End If
                If TagExists(JPEGXRTAG.ImageOffset) Then
                    Data.WriteLONG(Tag(JPEGXRTAG.ImageOffset).ValueOffset, IFDStart)
                End If
                Data.Write(TIFF_IFDType.BYTE, IFDStart, _ImageData, CUInt(_ImageData.Length))
                IFDStart += CUInt(_ImageData.Length)
                IFDStart += IFDStart And 1UI
            End If

            If _AlphaData IsNot Nothing Then
                If TagExists(JPEGXRTAG.AlphaByteCount) Then
                    Data.WriteLONG(Tag(JPEGXRTAG.AlphaByteCount).ValueOffset, CUInt(_AlphaData.Length))
                End If
                If TagExists(JPEGXRTAG.AlphaOffset) Then
                    Data.WriteLONG(Tag(JPEGXRTAG.AlphaOffset).ValueOffset, IFDStart)
                End If
                Data.Write(TIFF_IFDType.BYTE, IFDStart, _AlphaData, CUInt(_AlphaData.Length))
                IFDStart += CUInt(_AlphaData.Length)
                IFDStart += IFDStart And 1UI
            End If

            ' No next IFD.
            Data.WriteLONG(NextFieldOffset, 0UI)
        End Sub

        Public ReadOnly Property Pixelformat As JPEGXR.JXRPixelFormatFlags
            Get
                ' The format is read only from a 16-byte PixelFormat value, whose last byte is
                ' returned; a missing tag or any other length gives 0.
                Dim Tag As JPEGXRIFDTag = Me.Tag(JPEGXRTAG.PixelFormat)
                If Tag IsNot Nothing Then
                    If Tag.Length = 16UL Then
                        Return CByte(CType(Tag.Value, Byte())(15))
                    End If
                End If

                Return 0US
            End Get
        End Property

        Public ReadOnly Property HasAlpha As Boolean
            Get
                ' True only when alpha bytes were found while reading or copied in by DataFrom.
                Return If(_AlphaData IsNot Nothing, True, False)
            End Get
        End Property

        ''' <summary>
        ''' Returns True if image is a thumbnail.
        ''' </summary>
        Public Overrides Function IsThumbnail() As Boolean
            ' Bit 0 of the ImageType value marks a thumbnail; without that tag the result is
            ' False.
            Dim Tag As JPEGXRIFDTag = Me.Tag(JPEGXRTAG.ImageType)
            If Tag IsNot Nothing Then
                Return ((CUInt(Tag.Value) And &H1UI) <> 0UI)
            End If

            Return False
        End Function

        ' Check for existence of a specific Tag.
        Public Overloads Function TagExists(ByVal TagNr As JPEGXRTAG) As Boolean
            Try
                ' Array.FindIndex throws ArgumentNullException when mv_Tags is Nothing, which is
                ' reported here as the tag not existing.
                Return Array.FindIndex(mv_Tags, Function(Match) Match.Tag = CType(TagNr, ExifTag)) > -1
            Catch ex As ArgumentNullException
                Return False
            End Try
        End Function

        Public Function TagDelete(ByVal TagNr As JPEGXRTAG) As Boolean
            ' Only the first match is removed. Later entries shift down one place and the array
            ' shrinks by one; for example, deleting index 1 of 5 copies indexes 2 to 4 onto 1 to 3
            ' and resizes to 4. Root is marked dirty only when a tag was removed.
            Dim Index As Integer = Array.FindIndex(mv_Tags, 0, Function(Match) Match.Tag = CType(TagNr, ExifTag))
            Select Case Index
                Case -1
                    Return False

                Case Else
                    Dim Length As Integer = mv_Tags.GetUpperBound(0)
                    ' Clear the matching tag before it is removed.
                    mv_Tags(Index) = Nothing
                    If Index < Length Then Array.Copy(mv_Tags, Index + 1, mv_Tags, Index, Length - Index)
                    Array.Resize(mv_Tags, Length)
            End Select
            Root.Dirty = True

            Return True
        End Function

        Public Overloads Function Tag(ByVal TagNr As JPEGXRTAG) As JPEGXRIFDTag
            Try
                ' Returns the first entry with the same tag number, or Nothing when none matches,
                ' when mv_Tags is Nothing or when the match is not a JPEGXRIFDTag.
                Return TryCast(Array.Find(Of IFDTag)(mv_Tags, Function(pr) CUShort(pr.Tag) = CUShort(TagNr)), JPEGXRIFDTag)
            Catch ex As ArgumentNullException
                Return Nothing
            End Try
        End Function

        Public Overrides Function TagAdd(ByVal TagNr As ExifTag, Optional ByVal Value As Object = Nothing, Optional ByVal ValueType As TIFF_IFDType = TIFF_IFDType.Unknown) As IFDTag
            ' If tag already exists overwrite the data, otherwise create a new tag instance.
            Dim NewTag As IFDTag = New JPEGXRIFDTag(CType(TagNr, JPEGXRTAG), Value, Root, Me, ValueType)
            ' Keeps mv_Tags sorted by ascending tag number. An equal number is replaced, a new one
            ' is inserted before the first larger number, or appended after the last. For example,
            ' with 256, 300 and 500, adding 400 places it at index 2. An upper bound of -1 means
            ' an empty array.
            Dim Index As Integer = mv_Tags.GetUpperBound(0)
            Select Case Index
                Case -1
                    ReDim mv_Tags(0)
                    mv_Tags(0) = NewTag
                    Root.Dirty = True

                    Return NewTag
                Case Else
                    Dim ctr As Integer

                    For ctr = 0 To Index
                        If mv_Tags(ctr).Tag = TagNr Then
                            ' If matching tag type overwrite with new data.
                            mv_Tags(ctr) = Nothing
                            mv_Tags(ctr) = NewTag
                            Root.Dirty = True

                            Return mv_Tags(ctr)

                        ElseIf mv_Tags(ctr).Tag > TagNr Then
                            ' Insert new tag before this one as sort order is numeric.
                            Index += 1
                            ReDim Preserve mv_Tags(Index)
                            ' Shifts entries up one place from the end down to ctr, so the slot at
                            ' ctr is free and no entry is overwritten before it has been moved.
                            For MoveCtr As Integer = Index - 1 To ctr Step -1
                                mv_Tags(MoveCtr + 1) = mv_Tags(MoveCtr)
                            Next
                            mv_Tags(ctr) = NewTag
                            Root.Dirty = True

                            Return NewTag

                        ElseIf ctr = Index Then
                            ' Not found so new tag is highest ID so append.
                            Index += 1
                            ReDim Preserve mv_Tags(Index)
                            mv_Tags(Index) = NewTag
                            Root.Dirty = True

                            Return NewTag
                        End If
                    Next
            End Select

            Return Nothing
        End Function

        Public Overloads Function TagAdd(ByVal TagNr As JPEGXRTAG, Optional ByVal Value As Object = Nothing,
                               Optional ByVal ValueType As TIFF_IFDType = TIFF_IFDType.Unknown) As IFDTag
            ' If tag already exists overwrite the data, otherwise create a new tag instance.
            Dim NewTag As IFDTag = New JPEGXRIFDTag(TagNr, Value, Root, Me, ValueType)
            ' Same sorted insert as the ExifTag overload, with the numbers compared as UShort
            ' values.
            Dim Index As Integer = mv_Tags.GetUpperBound(0)
            Select Case Index
                Case -1
                    ReDim mv_Tags(0)
                    mv_Tags(0) = NewTag
                    Root.Dirty = True

                    Return NewTag
                Case Else
                    Dim ctr As Integer

                    For ctr = 0 To Index
                        ' Replacing on an equal number keeps tag numbers unique within the IFD.
                        If CUShort(mv_Tags(ctr).Tag) = CUShort(TagNr) Then
                            ' If matching tag type overwrite with new data.
                            mv_Tags(ctr) = Nothing
                            mv_Tags(ctr) = NewTag
                            Root.Dirty = True

                            Return mv_Tags(ctr)

                        ElseIf CUShort(mv_Tags(ctr).Tag) > CUShort(TagNr) Then
                            ' Insert new tag before this one as sort order is numeric.
                            Index += 1
                            ReDim Preserve mv_Tags(Index)
                            For MoveCtr As Integer = Index - 1 To ctr Step -1
                                mv_Tags(MoveCtr + 1) = mv_Tags(MoveCtr)
                            Next
                            mv_Tags(ctr) = NewTag
                            Root.Dirty = True

                            Return NewTag

                        ElseIf ctr = Index Then
                            ' Not found so new tag is highest ID so append.
                            Index += 1
                            ReDim Preserve mv_Tags(Index)
                            mv_Tags(Index) = NewTag
                            Root.Dirty = True

                            Return NewTag
                        End If
                    Next
            End Select

            Return Nothing
        End Function

        ''' <summary>Copies the image data and the alpha data from the specified IFD to the current IFD.</summary>
        Public Sub DataFrom(ByVal IFD As JPEGXRIFD)
            ' The arrays are cloned so that the two IFDs do not share payload buffers; a source
            ' payload that is Nothing clears this one.
            If IFD._ImageData IsNot Nothing Then
                _ImageData = TryCast(IFD._ImageData.Clone, Byte())
            Else
                _ImageData = Nothing
            End If

            If IFD._AlphaData IsNot Nothing Then
                _AlphaData = TryCast(IFD._AlphaData.Clone, Byte())
            Else
                _AlphaData = Nothing
            End If
        End Sub
    End Class
End Namespace
