Imports System.Drawing.Imaging

Namespace RenraRia.Picture
    Partial Public Class PNG
        Implements MetaPicture

        Public Shared Function GetEncoderInfo() As ImageCodecInfo
            Static codec As ImageCodecInfo = Nothing
            Dim codecs() As ImageCodecInfo
            Dim index As Integer
            ' Static keeps codec across calls and across all PNG instances, since the function is
            ' Shared. A search with no match leaves it Nothing, so the next call enumerates the
            ' encoders again.
            If codec Is Nothing Then
                codecs = ImageCodecInfo.GetImageEncoders()
                index = 0
                While index < codecs.Length
                    ' The first encoder whose MimeType equals the constant wins. Later encoders
                    ' with the same MimeType are never looked at.
                    If codecs(index).MimeType = ChrW(0) Then
                        codec = codecs(index)
                        Return codec
                    End If
                    index = index + 1
                End While
            End If
            ' Reached either with the cached codec or after a search with no match, in which case
            ' the result is Nothing.
            Return codec
        End Function

        ''' <summary>
        ''' Keeps _Chunks sorted by Order. The new chunk is inserted before the first chunk with a
        ''' strictly greater Order, so it lands after any existing chunks of equal Order. Example:
        ''' orders 1, 2, 5 and a new chunk of order 2 gives insertion at index 2, before the 5. The
        ''' function returns True on every path.
        ''' </summary>
        Public Function AddChunk(ByVal NewChunk As Chunk) As Boolean
            Dim newOrder As Integer
            Dim index As Integer
            Dim last As Integer
            Dim chunkOrder As Integer
            newOrder = NewChunk.Order
            ' For names that may occur only once, every existing chunk of that name is removed
            ' first, and each removal raises its own DeleteChunk notification. This is how
            ' assigning a new pHYs or iCCP replaces the old one instead of doubling it.
            If Chunk.IsMultiple(NewChunk.Name) = False Then
                Call DeleteChunk(NewChunk.Name)
            End If
            index = 0
            ' last is read after the deletion, so the loop runs over the already shortened list.
            last = _Chunks.Count - 1
            While index <= last
                chunkOrder = _Chunks(index).Order
                If chunkOrder > newOrder Then
                    _Chunks.Insert(index, NewChunk)
                    ' Parent and the dirty notification are set on both insert paths, so a chunk
                    ' is never in the list without its owner.
                    NewChunk.Parent = Me
                    InternDirty(eUpdate.AddChunk, NewChunk, Nothing)
                    Return True
                End If
                index += 1
            End While
            ' No chunk has a greater Order, or the list is empty, so the chunk goes to the end.
            _Chunks.Add(NewChunk)
            NewChunk.Parent = Me
            InternDirty(eUpdate.AddChunk, NewChunk, Nothing)
            Return True
        End Function

        Public Function DeleteChunk(ByVal OldChunk As Chunk) As Boolean
            ' List.Remove removes only the first match. It returns False when the chunk is not in
            ' the list, and then no notification is raised.
            If _Chunks.Remove(OldChunk) = True Then
                Call InternDirty(eUpdate.DeleteChunk, OldChunk, Nothing)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Removes every chunk whose name passes ChunkNameFilter and raises a notification per
        ''' removed chunk. It returns True if at least one chunk went away.
        ''' </summary>
        Public Function DeleteChunk(ByVal ParamArray Name() As String) As Boolean
            Dim chunks() As Chunk
            Dim item As Chunk
            Dim index As Integer
            Dim count As Integer
            Dim result As Boolean
            ' Needs at least one name, because with none GetChunks returns Nothing. Looping over
            ' this snapshot array, rather than _Chunks, means the removals below do not shift the
            ' loop's indexes.
            chunks = GetChunks(GetType(Chunk()), Name)
            result = False
            index = 0
            count = chunks.Length
            Do While index < count
                item = chunks(index)
                If _Chunks.Remove(item) = True Then
                    result = True
                    Call InternDirty(eUpdate.DeleteChunk, item, Nothing)
                End If
                index += 1
            Loop
            Return result
        End Function

        ''' <summary>
        ''' Returns all chunks in one of three shapes, chosen by comparing Type by identity. Any
        ''' other Type reaches the exception.
        ''' </summary>
        Public Function GetChunks(ByVal Type As System.Type) As Object
            Dim names() As String
            Dim index As Integer

            If Type Is GetType(String()) Then
                ' On an empty list this declares names(0 To -1), an empty array, and the loop body
                ' never runs.
                ReDim names(0 To _Chunks.Count - 1)
                For index = 0 To names.GetUpperBound(0)
                    names(index) = _Chunks(index).Name
                Next
                Return names
            ElseIf Type Is GetType(Chunk()) Then
                ' ToArray gives the caller a separate array. The List branch below returns the
                ' live _Chunks itself, so edits to it skip AddChunk's ordering and dirty
                ' notifications.
                Return _Chunks.ToArray
            ElseIf Type Is GetType(List(Of Chunk)) Then
                Return _Chunks
            End If
            Throw New ApplicationException("Type must be either Chunk(), String() or List(Of Chunk).")
        End Function

        ''' <summary>
        ''' Filters by name through ChunkNameFilter.Compare used as a FindAll predicate. With no
        ''' names it returns Nothing before Type is even checked.
        ''' </summary>
        Public Function GetChunks(ByVal Type As System.Type, ByVal ParamArray Name() As String) As Object
            Dim found As List(Of Chunk)
            Dim nameFilter As ChunkNameFilter
            Dim names() As String
            Dim index As Integer

            If Name.Length = 0 Then
                Return Nothing
            End If
            nameFilter = New ChunkNameFilter(Name)
            found = _Chunks.FindAll(AddressOf nameFilter.Compare)

            ' found is a new list built by FindAll. In the String() branch it is emptied after its
            ' names are copied; in the List branch it is returned, so it is not tied to _Chunks.
            If Type Is GetType(String()) Then
                ReDim names(0 To found.Count - 1)
                For index = 0 To names.GetUpperBound(0)
                    names(index) = found(index).Name
                Next
                found.Clear()
                Return names
            ElseIf Type Is GetType(Chunk()) Then
                Return found.ToArray
            ElseIf Type Is GetType(List(Of Chunk)) Then
                Return found
            End If
            Throw New ApplicationException("Type must be either Chunk(), String() or List(Of Chunk).")
        End Function

        ''' <summary>
        ''' Returns the inclusive index range FromIndex..ToIndex. For example, 2..4 yields three
        ''' chunks. Indexes outside the list make the indexer or CopyTo throw; ToIndex = FromIndex -
        ''' 1 gives an empty result.
        ''' </summary>
        Public Function GetChunks(ByVal Type As System.Type, ByVal FromIndex As Integer, ByVal ToIndex As Integer) As Object
            Dim names() As String
            Dim position As Integer
            Dim index As Integer
            Dim chunkArray() As Chunk
            Dim chunkBuffer() As Chunk
            Dim chunkList As List(Of Chunk)

            If Type Is GetType(String()) Then
                ReDim names(0 To ToIndex - FromIndex)
                position = 0
                For index = FromIndex To ToIndex
                    names(position) = _Chunks(index).Name
                    position += 1
                Next
                Return names
            ElseIf Type Is GetType(Chunk()) Then
                ReDim chunkArray(0 To ToIndex - FromIndex)
                ' The count equals the array length, ToIndex - FromIndex + 1, so exactly the
                ' inclusive range is copied.
                _Chunks.CopyTo(FromIndex, chunkArray, 0, chunkArray.Length)
                Return chunkArray
            ElseIf Type Is GetType(List(Of Chunk)) Then
                ReDim chunkBuffer(0 To ToIndex - FromIndex)
                _Chunks.CopyTo(FromIndex, chunkBuffer, 0, chunkBuffer.Length)
                ' Unlike the unfiltered overload, this returns a new list, so the caller can
                ' change it without touching _Chunks.
                chunkList = New List(Of Chunk)
                chunkList.AddRange(chunkBuffer)
                chunkBuffer = Nothing
                Return chunkList
            End If
            Throw New ApplicationException("Type must be either Chunk(), String() or List(Of Chunk).")
        End Function

        Public Function GetChunk(ByVal Index As Integer) As Chunk
            ' Index is zero-based into the Order-sorted list. An out-of-range index throws from
            ' the List indexer.
            Return _Chunks(Index)
        End Function

        Public Function GetChunkName(ByVal Index As Integer) As String
            Return _Chunks(Index).Name
        End Function

        Public Property DPI As DPI Implements MetaPicture.DPI
            Get
                ' _DPI caches the decoded pHYs contents, so reading the property does not reparse
                ' the chunk.
                If _DPI Is Nothing Then
                    Return Nothing
                Else
                    Return _DPI.DPI
                End If
            End Get
            Set(ByVal Value As DPI)
                Dim newDPI As ChunkDPI
                Dim physChunk As Chunk

                ' Assigning Nothing removes every pHYs chunk and clears the cache.
                If Value Is Nothing Then
                    Call DeleteChunk("pHYs")
                    _DPI = Nothing
                Else
                    If _DPI Is Nothing Then
                        ' The value is cloned in DPIUnit.DPCM before encoding. The caller's object
                        ' is therefore not kept, and later changes to it do not reach the chunk.
                        newDPI = New ChunkDPI(Value.Clone(DPIUnit.DPCM))
                        physChunk = New Chunk("pHYs", newDPI.Data(), Nothing)
                        _DPI = newDPI
                        ' _DPI is set before AddChunk, so the cache already matches when the
                        ' notification is raised.
                        Call AddChunk(physChunk)
                    Else
                        ' Update path: the cached object is changed and re-encoded into the first
                        ' pHYs chunk, and ChangeChunk is raised instead of replacing the chunk.
                        ' This relies on a pHYs chunk existing whenever _DPI is set; otherwise (0)
                        ' throws.
                        _DPI.DPI = Value
                        physChunk = DirectCast(GetChunks(GetType(List(Of Chunk)), "pHYs"), List(Of Chunk))(0)
                        physChunk.ChunkData = _DPI.Data()
                        Call InternDirty(eUpdate.ChangeChunk, physChunk, _DPI)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Creates empty Exif only when none exists in any of its forms. It returns True when Exif
        ''' already existed or was created, and False only when no target storage mode applies.
        ''' </summary>
        Public Function ExifCreate() As Boolean
            Dim converter As XMP.ConvertFromTiff

            If Not _Exif Is Nothing Then
                Return True
            End If
            If Not _ExifChunk Is Nothing Then
                Return True
            End If
            If Not _ExifChunkCompatible Is Nothing Then
                Return True
            End If
            ' In XMP conversion mode, any existing XMP counts as already holding Exif, so nothing
            ' is created.
            If ConvertExifIPTC2XMP = True AndAlso Not _XMP Is Nothing Then
                Return True
            End If

            ' XMP mode: an empty Tiff is imported into the XMP database with events suspended, and
            ' the XMP packet is rebuilt. No Exif chunk is written; _Exif is kept in memory and
            ' marked clean because XMP now carries its contents.
            If ConvertExifIPTC2XMP = True Then
                _XMPDoc = New XMP.Document(XMPData)
                _XMPDoc.SuspendEvents()
                _Exif = New Tiff()
                Call _Exif.ExifCreate()
                _Exif.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
                converter = New XMP.ConvertFromTiff(_Exif, _XMPDoc.DataBase())
                Call converter.Import(False, True, False)
                _XMPDoc.ResumeEvents()
                Me.XMPData = _XMPDoc.BuildXMP(XMP.Optimize.[Default])
                _Exif.Dirty = False
            ElseIf PNGSettings.PNGPrivateDataCompatibility = PNGSettings.PNGSettingsCompatibility.IxteRio Then
                _Exif = New Tiff()
                Call _Exif.ExifCreate()
                _Exif.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
                ' IxteRio mode stores the serialized Tiff in a private exIf chunk, wrapped by
                ' ChunkBinaryMeta under the label "exif". ExifObject reads it back from
                ' _ExifChunk.
                _ExifChunk = New Chunk("exIf", (New ChunkBinaryMeta("exif", _Exif.Data())).Data(), Nothing)
                Call AddChunk(_ExifChunk)
            ElseIf PNGSettings.PNGPrivateDataCompatibility = PNGSettings.PNGSettingsCompatibility.ExifTool Then
                ' For compatibility with ExifTool, use a compressed text value chunk
                _Exif = New Tiff()
                Call _Exif.ExifCreate()
                _Exif.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
                Dim exifData As Binary = _Exif.Data()
                ' The "Exif" plus two zero characters prefix is inserted before the profile
                ' conversion. ExifObject's getSubBinary(6, ...) strips these same six bytes when
                ' reading back.
                Call exifData.insString("Exif" & ChrW(0) & ChrW(0), 0)
                _ExifChunkCompatible = New Chunk("zTXt", New ChunkCompressedTextValue("", ConvertToExifToolProfile("", exifData.toArray())).Data(), Nothing)
                Call AddChunk(_ExifChunkCompatible)
            Else
                Return False
            End If
            Return True
        End Function

        Public ReadOnly Property ExifObject As Tiff
            Get
                Dim metaChunk As ChunkBinaryMeta
                Dim converter As XMP.ConvertToExif

                ' Builds _Exif lazily from the first available source: the exIf chunk, then the
                ' zTXt chunk, then XMP. Once built, it is cached and returned on later calls.
                If _Exif Is Nothing Then
                    If Not _ExifChunk Is Nothing Then
                        ' For compatibility with IxteRio private exIf chunks
                        metaChunk = DirectCast(_ExifChunk.Value, ChunkBinaryMeta)
                        _Exif = New Tiff(metaChunk.MetaData, 42, "exif", True, Nothing, Nothing, Nothing)
                    ElseIf Not _ExifChunkCompatible Is Nothing Then
                        ' For ExifTool compatibility with zTXt chunk
                        _Exif = New Tiff(New Binary(ConvertFromExifToolProfile((New ChunkNetCompressedTextValue(_ExifChunkCompatible.ChunkData)).Value), ChrW(0), "exif", BinaryCharSet.Default, -1).getSubBinary(6, -1, "", Nothing), 42, "exif", True, Nothing, Nothing, Nothing)
                    ElseIf ConvertExifIPTC2XMP = True AndAlso Not _XMP Is Nothing Then
                        ' A new Tiff is exported from XMP only while _Exif is Nothing. It is
                        ' marked clean because it merely mirrors XMP.
                        _XMPDoc = New XMP.Document(Me.XMPData)
                        converter = New XMP.ConvertToExif(_XMPDoc)
                        _Exif = converter.Export()
                        _Exif.Dirty = False
                    End If
                End If
                ' The UTF tag-type setting is reapplied on every read, so changes to
                ' _UseEXIF3UTFTagTypes reach a Tiff that was built earlier.
                If _Exif Is Nothing = False Then
                    _Exif.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
                End If
                Return _Exif
            End Get
        End Property

        ''' <summary>
        ''' Chunk removal runs only once the picture is initialised, while XMP removal does not
        ''' depend on _Init. The result is True if either part removed something.
        ''' </summary>
        Public Function ExifDelete() As Boolean
            Dim deleted As Boolean
            deleted = False
            If _Init = True Then
                If _Exif Is Nothing = False OrElse _ExifChunk Is Nothing = False OrElse _ExifChunkCompatible Is Nothing = False Then
                    ' Both calls run even if one field is Nothing. The static type Chunk selects
                    ' the reference overload, which returns False when the chunk is not in the
                    ' list.
                    DeleteChunk(_ExifChunk)
                    DeleteChunk(_ExifChunkCompatible)
                    _ExifChunk = Nothing
                    _ExifChunkCompatible = Nothing
                    _Exif = Nothing
                    deleted = True
                End If
            End If
            If ConvertExifIPTC2XMP = True Then
                If Not _XMP Is Nothing Then
                    _XMPDoc = New XMP.Document(Me.XMPData)
                    _XMPDoc.SuspendEvents()
                    ' The converter is built without a Tiff; here it only serves to delete its
                    ' entries from the XMP database, with events suspended until the packet is
                    ' rebuilt.
                    Dim converter As New XMP.ConvertFromTiff(Nothing, _XMPDoc.DataBase())
                    Call converter.Delete(True)
                    _XMPDoc.ResumeEvents()
                    Me.XMPData = _XMPDoc.BuildXMP(XMP.Optimize.[Default])
                    deleted = True
                End If
            End If
            Return deleted
        End Function

        ''' <summary>
        ''' ExifDelete runs first, so an import replaces all existing Exif forms and never merges
        ''' with them. Passing Nothing just deletes and returns False.
        ''' </summary>
        Public Function ExifImport(ByVal NewExif As Tiff) As Boolean
            Dim converter As XMP.ConvertFromTiff
            Dim exifData As Binary

            ExifDelete()
            If Not NewExif Is Nothing Then
                _Exif = NewExif
                _Exif.Dirty = False
                If ConvertExifIPTC2XMP = True Then
                    _XMPDoc = New XMP.Document(Me.XMPData)
                    _XMPDoc.SuspendEvents()
                    converter = New XMP.ConvertFromTiff(_Exif, _XMPDoc.DataBase())
                    ' Old entries are deleted before importing, so tags missing from the new Tiff
                    ' do not survive in XMP.
                    Call converter.Delete(True)
                    Call converter.Import(False, True, False)
                    _XMPDoc.ResumeEvents()
                    Me.XMPData = _XMPDoc.BuildXMP(XMP.Optimize.[Default])
                    _Exif.Dirty = False
                Else
                    ' With any compatibility setting other than IxteRio or ExifTool, only _Exif is
                    ' kept in memory and no chunk is written, yet True is still returned.
                    Select Case PNGSettings.PNGPrivateDataCompatibility
                        Case PNGSettings.PNGSettingsCompatibility.IxteRio
                            ' For compatibility with IxteRio private exIf chunks
                            _ExifChunk = New Chunk("exIf", (New ChunkBinaryMeta("exif", NewExif.Data())).Data(), Nothing)
                            Call AddChunk(_ExifChunk)
                        Case PNGSettings.PNGSettingsCompatibility.ExifTool
                            ' For ExifTool compatibility with zTXt chunk
                            exifData = NewExif.Data()
                            Call exifData.insString("Exif" & ChrW(0) & ChrW(0), 0)
                            _ExifChunkCompatible = New Chunk("zTXt", New ChunkCompressedTextValue("", ConvertToExifToolProfile("", exifData.toArray())).Data(), Nothing)
                            Call AddChunk(_ExifChunkCompatible)
                    End Select
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Chunk-held Exif counts at once. In XMP mode, any of the listed sections counts,
        ''' including the unnamed one. An _Exif held only in memory, with no chunk and no XMP, is
        ''' reported as False.
        ''' </summary>
        Public Function HasExif() As Boolean Implements MetaPicture.HasExif
            Dim items As INI.FileBase

            If _ExifChunk Is Nothing = False OrElse _ExifChunkCompatible Is Nothing = False Then
                Return True
            End If
            If ConvertExifIPTC2XMP = True Then
                If Not _XMP Is Nothing Then
                    ' XMPData is reparsed into a new document on every call, replacing _XMPDoc.
                    ' HasIPTC, by contrast, reuses an existing document.
                    _XMPDoc = New XMP.Document(Me.XMPData)
                    items = _XMPDoc.XMPItems
                    If _
                        items.SectionExists("Exif") OrElse items.SectionExists("TIFF") OrElse _
                        items.SectionExists("GPS") OrElse items.SectionExists("Photoshop") OrElse _
                        items.SectionExists("Interoperability") OrElse items.SectionExists("") Then
                        Return True
                    End If
                    items = Nothing
                End If
            End If
            Return False
        End Function

        Public Function HasICC() As Boolean
            Return _ICC Is Nothing = False
        End Function

        Public Function HasIPTC() As Boolean Implements MetaPicture.HasIPTC
            Dim items As INI.FileBase

            If _IPTCChunk Is Nothing = False OrElse _IPTCChunkCompatible Is Nothing = False Then
                Return True
            End If
            If ConvertExifIPTC2XMP = True Then
                If Not _XMP Is Nothing Then
                    ' Reuses _XMPDoc when one exists. Only a missing document causes XMPData to be
                    ' parsed.
                    If _XMPDoc Is Nothing Then
                        _XMPDoc = New XMP.Document(Me.XMPData)
                    End If
                    items = _XMPDoc.XMPItems
                    If _
                        items.SectionExists("Photoshop") OrElse items.SectionExists("IPTC") OrElse _
                        items.SectionExists("IPTC Extension") Then
                        Return True
                    Else
                        items = Nothing
                    End If
                End If
            End If
            Return False
        End Function

        Public Function HasXMP() As Boolean Implements MetaPicture.HasXMP
            Return _XMP Is Nothing = False
        End Function

        Public Function Is3D() As Boolean
            Return _3D Is Nothing = False
        End Function

        ''' <summary>
        ''' Removes any existing 3D chunk first. e3DView.None then returns False without adding a
        ''' new chunk.
        ''' </summary>
        Public Function Create3DChunk(ByVal View As e3DView) As Boolean
            If Not _3D Is Nothing Then
                DeleteChunk(_3D)
            End If
            If View = e3DView.None Then
                Return False
            End If
            ' The payload is the single byte of the view enum value, which Get3DView reads back
            ' from offset 0.
            _3D = New Chunk("3DMF", New Binary(New Byte() {CByte(View)}, ChrW(0), "3DMF", BinaryCharSet.Default, -1), Nothing)
            Return AddChunk(_3D)
        End Function

        Public Function Get3DView() As e3DView
            If _3D Is Nothing = False Then
                Return CType(_3D.ChunkData.getByte(0), e3DView)
            End If
            Return e3DView.None
        End Function

        Public Function Height() As Integer Implements MetaPicture.Height
            ' Before initialisation there is no parsed header, so 0 is returned.
            If _Init = True Then
                Return _HDR.Height
            End If
            Return 0
        End Function

        Public Property ICCData() As Binary
            Get
                If _ICC Is Nothing = False Then
                    ' The getter assumes the iCCP chunk's Value is a ChunkICCProfile; the profile
                    ' comes back as stored, not as the chunk's compressed bytes.
                    Return DirectCast(_ICC.Value, ChunkICCProfile).Profile
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As Binary)
                Dim profile As ChunkICCProfile
                ' Every assignment removes all iCCP chunks first. Nothing leaves the picture
                ' without a profile.
                Call DeleteChunk("iCCP")
                _ICC = Nothing
                If Value Is Nothing = False Then
                    profile = New ChunkICCProfile
                    With profile
                        ' The profile is written with an empty name and method 0.
                        ' ChunkICCProfile.Data does the compression when the chunk bytes are
                        ' built.
                        .CompressionMethod = 0
                        .Name = ""
                        .Profile = Value
                    End With
                    _ICC = New Chunk("iCCP", profile.Data(), Nothing)
                    Call AddChunk(_ICC)
                End If
            End Set
        End Property

    End Class
End Namespace
