Imports RenraRia.Localization

Namespace RenraRia.Picture
    Partial Public Class JPEG
        Implements MetaPicture, ILocalizationResource

#Region "Members"

        ' Private members:

        ' Protected members:

#End Region

#Region "Properties"
        ' Public properties:

        ''' <summary>
        ''' Gets the content of the ICC data array.
        ''' </summary>
        ''' <remarks>The markers used are APP2 with a signature in the data of 'ICC_PROFILE'</remarks>
        Public Property ICCData As Binary
            Get
                ' A Static local keeps its value across calls to this getter, so the alias given
                ' as the error source is set up once and then reused.
                Static strAlias As String = "JPEG"
                ' The _ICCExists flag is checked first, so no APP2 markers are scanned when the
                ' flag says there is no profile. The ICCData setter clears and sets this flag.
                If Not _ICCExists Then Return Nothing
                ' Markers returns a new array of the APP2 markers. Clearing m in the Finally block
                ' releases only this snapshot and leaves the marker list as it is.
                Dim m As JPEGMarker() = Markers(JPEG_Marker.APP2)
                Dim b As Binary = Nothing
                Dim arrICC() As Binary = Nothing
                Try
                    Dim intSEQ, intCOUNT, intLen, intPos, intTotLen, i As Integer
                    ' First: Find all of APP2 markers containing ICC_PROFILE in the data
                    For i = 0 To m.GetUpperBound(0)
                        With m(i).Data
                            ' Each chunk must start with the zero-terminated signature, matched
                            ' here ignoring case. APP2 markers with any other signature are
                            ' skipped.
                            If "ICC_PROFILE".Equals(.getASCIIZ(0), StringComparison.OrdinalIgnoreCase) Then
                                ' If i'm here i've found an ICC marker
                                If .Count < 14 Then Continue For
                                ' The chunk count and the expected total size come only from the
                                ' first ICC marker met. Later markers only fill slots in the array
                                ' sized here. For example, a count byte of 3 gives slots 0 to 2.
                                If arrICC Is Nothing Then
                                    intCOUNT = .getByte(13)
                                    ReDim arrICC(intCOUNT - 1)
                                    ' The integer at offset 14 is the first word of the profile
                                    ' data itself. It is kept as the expected total size for the
                                    ' length check after the chunks are joined.
                                    intTotLen = .getInteger(14)
                                End If
                                ' This sets the byte order on the marker's own Data object, not on
                                ' a copy, so the marker keeps big-endian order after this call.
                                .ByteOrder = ByteOrder.BigEndian
                                ' The sequence number is 1-based. A value of 0, or one above the
                                ' count taken from the first marker, is skipped so that it cannot
                                ' index outside arrICC.
                                intSEQ = .getByte(12)
                                If intSEQ < 1 OrElse intSEQ > arrICC.Length Then Continue For
                                ' Only the bytes after the 14-byte header are kept. The slot is
                                ' chosen by sequence number, so chunks stored out of order in the
                                ' file are still joined in sequence order.
                                arrICC(intSEQ - 1) = New Binary(.getByteArray(14), ByteOrder.BigEndian, intSEQ.ToString)
                            End If
                        End With
                    Next
                    ' Check that some ICC marker was found
                    If arrICC Is Nothing Then Return Nothing
                    ' Second: calculate total lenght
                    intLen = 0
                    ' Every slot from 1 to the count must have been filled. One gap raises the
                    ' error with the missing slot index and returns Nothing, so a partial profile
                    ' is never assembled.
                    For i = 0 To arrICC.GetUpperBound(0)
                        If arrICC(i) Is Nothing Then
                            ' The error code, the two resource strings and the slot index i are
                            ' passed to [Error].Raise. Execution then continues to the Return
                            ' below.
                            [Error].Raise(&H80040014, _Resources(12) & " " & _Resources(13), strAlias, i.ToString)
                            Return Nothing
                        Else
                            intLen += arrICC(i).Count
                        End If
                    Next
                    ' The buffer is created at the exact summed length, so each chunk is copied at
                    ' a running offset with no resizing. For example, chunks of 65520 and 34480
                    ' bytes fill offsets 0 and 65520.
                    b = Binary.CreateInstance(intLen, ByteOrder.BigEndian, "JPEG")
                    ' Now copy all of the data in the APP2 markers inside the Binary
                    intPos = 0
                    For i = 0 To arrICC.GetUpperBound(0)
                        With arrICC(i)
                            ' Each chunk is written at intPos, and intPos then moves forward by
                            ' that chunk's Count, which keeps the chunks contiguous and in
                            ' sequence order.
                            b.setByteArray(intPos, .getByteArray)
                            intPos += .Count
                        End With
                        ' Each chunk's slot is cleared once it has been copied into b.
                        arrICC(i) = Nothing
                    Next
                    ' Cleanup
                    arrICC = Nothing
                    ' Check total length
                    If b.Count <> intTotLen Then
                        ' When the joined length differs from the expected size, the mismatch is
                        ' reported through [Error].Raise with both lengths. Execution then goes on
                        ' to the Return, which still hands back the assembled buffer.
                        [Error].Raise(&H80040015, String.Format(_Resources(14), b.Count, intTotLen), strAlias, intTotLen)
                    End If
                Finally
                    ' Deallocate the marker\s info
                    m = Nothing
                End Try
                Return b
            End Get
            Set(value As Binary)
                ' Delete all of the old APP2 ICC markers
                Dim m As JPEGMarker() = Markers(JPEG_Marker.APP2)
                ' Deletion walks the snapshot array returned by Markers, so removing entries from
                ' mv_aMarkers does not shift this loop's indices.
                For i As Integer = 0 To m.GetUpperBound(0)
                    With m(i).Data
                        ' Signatures are compared upper-cased here, which matches the getter's
                        ' case-insensitive test. Old chunks in any letter case are therefore
                        ' removed before new ones are written.
                        If .getASCIIZ(0).ToUpper() = "ICC_PROFILE" Then
                            MarkerDelete(m(i))
                            mv_bDirty = True
                        End If
                    End With
                Next
                ' The flag is cleared before the Nothing check, so setting Nothing leaves the
                ' image with no ICC markers and the getter then returns Nothing at once.
                _ICCExists = False
                If value Is Nothing Then Return
                ' Calculate how many markers i'll need to build
                Dim intData As Integer = (value.Count + 65519) \ 65520
                Dim intPos As Integer = 0
                ' Every chunk takes 65520 bytes except the last, which is cut to the bytes that
                ' remain. For 100000 bytes the second chunk is 100000 - 65520 = 34480.
                Dim intCurLen As Integer = 65520
                Dim bin As Binary
                Dim marker As JPEGMarker
                For i As Integer = 0 To intData - 1
                    If intPos + intCurLen > value.Count Then intCurLen = value.Count - intPos
                    marker = New JPEGMarker()
                    marker.Marker = JPEG_Marker.APP2
                    ' The header is the signature string followed by the 1-based sequence number
                    ' and the total count, one character each. These are the values the getter
                    ' reads at offsets 12 and 13.
                    bin = New Binary(mv_strICCMarker & Chr(i + 1) & Chr(intData), ByteOrder.BigEndian, i.ToString)
                    ' The data is resized to the 14-byte header plus the chunk length, so the
                    ' payload starts at offset 14, where the getter reads it.
                    bin.Resize(intCurLen + 14)
                    ' Copy array to new data
                    bin.setByteArray(14, value.getByteArray(intPos, intCurLen), intCurLen)
                    intPos += intCurLen
                    ' Allocate new marker
                    marker.Data = bin
                    ' Markers are appended straight to the list here. The single MarkerSort after
                    ' the loop then moves all the new chunks into their ordered place at once.
                    mv_aMarkers.Add(marker)
                Next
                _ICCExists = True
                mv_bDirty = True
                ' Re-Sort markers
                MarkerSort()
            End Set
        End Property

        ''' <summary>
        ''' Contains the IPTC metadata for this file.
        ''' </summary>
        Public Property IPTCData As Binary Implements MetaPicture.IPTCData
            Get
                ' App13Read supplies the parsed APP13 tags. A result of Nothing means no IPTC
                ' block, and the getter then returns Nothing.
                Dim mcolIPTC As App13 = App13Read()
                Try
                    If mcolIPTC IsNot Nothing AndAlso mcolIPTC.TagExists(mv_strIPTCTag) Then
                        Return mcolIPTC(mv_strIPTCTag).Data
                    Else
                        Return Nothing
                    End If
                Finally
                    mcolIPTC = Nothing
                End Try
            End Get
            Set(value As Binary)
                Dim mcolIPTC As App13 = App13Read()

                ' There are three cases: an APP13 block holding the IPTC tag is updated or
                ' cleared, an APP13 block without it gets the tag added, and having no block at
                ' all builds a new one.
                If TypeOf mcolIPTC Is App13 Then
                    If mcolIPTC.TagExists(mv_strIPTCTag) Then
                        ' Nothing and an empty Binary are handled alike. Both remove the IPTC tag
                        ' and its digest tag together, so a digest is never left without its data.
                        If value Is Nothing OrElse value.Count = 0 Then
                            ' delete old IPTC data
                            mcolIPTC.TagDelete(mv_strIPTCTag)
                            mcolIPTC.TagDelete(mv_strIPTCHash)
                        Else
                            ' The caller's Binary is switched to big-endian before it is stored,
                            ' so the change is visible on the object the caller passed in.
                            value.ByteOrder = ByteOrder.BigEndian
                            mcolIPTC(mv_strIPTCTag).Data = value
                            If mcolIPTC.TagExists(mv_strIPTCHash) Then
                                ' The digest tag always holds the MD5 of the current IPTC bytes.
                                ' It is rewritten whenever the data changes, so both tags describe
                                ' the same content.
                                mcolIPTC(mv_strIPTCHash).Data = New Binary(value.MD5)
                            Else
                                mcolIPTC.TagAdd(mv_strIPTCHash).Data = New Binary(value.MD5)
                            End If
                            mcolIPTC.Dirty = True
                        End If
                    ElseIf value IsNot Nothing AndAlso value.Count > 0 Then
                        ' add IPTC data
                        mcolIPTC.TagAdd(mv_strIPTCTag).Data = value
                        If mcolIPTC.TagExists(mv_strIPTCHash) Then
                            mcolIPTC(mv_strIPTCHash).Data = New Binary(value.MD5)
                        Else
                            mcolIPTC.TagAdd(mv_strIPTCHash).Data = New Binary(value.MD5)
                        End If
                    End If
                    ' App13Write is called in each of the three branches under this If, including
                    ' the delete branch, so the changed tag set is written back whatever was done.
                    App13Write(mcolIPTC)
                ElseIf value IsNot Nothing AndAlso value.Count > 0 Then
                    value.ByteOrder = ByteOrder.BigEndian
                    ' With no APP13 block, and non-empty data given, a new block is built holding
                    ' both the data tag and its MD5 digest. Setting Nothing or empty data when
                    ' there is no block does nothing.
                    mcolIPTC = New App13
                    mcolIPTC.TagAdd(mv_strIPTCTag).Data = value
                    mcolIPTC.TagAdd(mv_strIPTCHash).Data = New Binary(value.MD5)
                    mcolIPTC.Dirty = True
                    App13Write(mcolIPTC)
                End If
                mcolIPTC = Nothing
            End Set
        End Property

        ''' <summary>
        ''' The Marker\CheckSum used to identify the IPTC structure
        ''' </summary>
        Public Property IPTCCheckSum As Byte()
            Get
                Dim mcolIPTC As App13 = App13Read()
                Try
                    If mcolIPTC IsNot Nothing AndAlso mcolIPTC.TagExists(mv_strIPTCHash) Then
                        ' The stored digest is returned as a raw byte array.
                        Return mcolIPTC(mv_strIPTCHash).Data.toArray
                    Else
                        ' A missing block or missing digest gives an empty array rather than
                        ' Nothing, so callers can test Length without a null check.
                        Return New Byte() {}
                    End If
                Finally
                    mcolIPTC = Nothing
                End Try
            End Get
            Set(value As Byte())
                Dim mcolIPTC As App13 = App13Read()
                Try
                    ' An empty or Nothing value with no existing block leaves early, before a
                    ' block is created or anything is written. A new block is made only when there
                    ' are digest bytes to store.
                    If mcolIPTC Is Nothing Then
                        If value Is Nothing OrElse value.Length = 0 Then Exit Property
                        mcolIPTC = New App13
                    End If
                    If mcolIPTC.TagExists(mv_strIPTCHash) Then
                        ' Nothing or an empty array removes the digest tag. Any IPTC data tag is
                        ' left in place, unlike the IPTCData setter, which removes both tags
                        ' together.
                        If value Is Nothing OrElse value.Length = 0 Then
                            ' delete old IPTC data
                            mcolIPTC.TagDelete(mv_strIPTCHash)
                        Else
                            mcolIPTC(mv_strIPTCHash).Data = New Binary(value)
                            mcolIPTC.Dirty = True
                        End If
                    Else
                        If value Is Nothing OrElse value.Length = 0 Then Exit Property
                        mcolIPTC.TagAdd(mv_strIPTCHash).Data = New Binary(value)
                        mcolIPTC.Dirty = True
                    End If
                    ' Exit Property in the branches above skips this write, while the Finally
                    ' block still runs.
                    App13Write(mcolIPTC)
                Finally
                    mcolIPTC = Nothing
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Contains the XMP or XML metadata for this file.
        ''' </summary>
        Public Property XMPData As Binary
            Get
                Dim m As JPEGMarker() = Markers(JPEG_Marker.APP1)
                Dim b As Binary = Nothing
                Try
                    ' Search for the proper APP1 marker for xmp data
                    For i As Integer = 0 To m.Length - 1
                        ' The XMP marker is found by comparing its lower-cased zero-terminated
                        ' signature with the namespace constant. Only the first APP1 marker that
                        ' matches is used.
                        If m(i).Data.getASCIIZ.ToLower() = strNamespace_Adobe_xap Then
                            ' The payload starts at offset 29, past the 28-character namespace
                            ' identifier, which MarkerSort also compares, and its terminating
                            ' zero. A length of -1 takes the rest of the data.
                            b = m(i).Data.getSubBinary(29, -1, strNamespace_Adobe_xap, ByteOrder.BigEndian)
                            Exit For
                        End If
                    Next
                    Return b
                Finally
                    m = Nothing
                End Try
            End Get
            Set(value As Binary)
                Dim mFoundMarker As JPEGMarker = Nothing
                Dim m As JPEGMarker() = Markers(JPEG_Marker.APP1)
                Dim blnDeletedAll As Boolean = False
                ' Setting Nothing removes the XMP marker. An empty Binary is not treated as
                ' removal and is written as an empty payload.
                If value Is Nothing Then blnDeletedAll = True
                For i As Integer = 0 To m.GetUpperBound(0)
                    If m(i).Data.getASCIIZ.ToLower() = strNamespace_Adobe_xap Then
                        If blnDeletedAll Then
                            ' Delete the APP01-XMP marker now
                            MarkerDelete(JPEG_Marker.APP1, JPEG_Marker.APP1, i)
                            Exit Property
                        End If
                        mFoundMarker = m(i)
                        Exit For
                    End If
                Next
                m = Nothing
                If blnDeletedAll Then Exit Property

                If mFoundMarker Is Nothing Then
                    ' When no XMP marker exists, one is created holding only the namespace string.
                    ' The data is then sized and filled by the steps below.
                    mFoundMarker = New JPEGMarker(JPEG_Marker.APP1, New Binary(strNamespace_Adobe_xap, Nothing, "XMP_Marker", BinaryCharSet.Default))
                    MarkerAdd(mFoundMarker)
                End If
                ' The data is resized to the 29-byte header plus the payload, so the old payload
                ' is replaced and none of its bytes remain.
                mFoundMarker.Data.Resize(value.Count + 29)
                mFoundMarker.Data.setByteArray(29, value.getByteArray(-1, -1), -1)
            End Set
        End Property

#End Region

#Region "Methods"

#Region "Markers"
        ''' <summary>
        ''' Adds a marker to the collection of markers to be written on save.
        ''' </summary>
        ''' <param name="marker">Marker to be added to JPEG</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function MarkerAdd(marker As JPEGMarker) As Boolean
            ' The marker is appended and then the whole list is re-sorted, so it lands in the
            ' position given by its Ordnung value rather than at the end.
            mv_aMarkers.Add(marker)
            MarkerSort()
            mv_bDirty = True
            Return True
        End Function

        ''' <summary>
        ''' Deletes a marker from the collection of markers to be written on save.
        ''' </summary>
        ''' <param name="fromMarker">Marker to delete the from marker</param>
        ''' <param name="toMarker">Marker to delete to the marker</param>
        ''' <param name="afterSerial">Marker to delete after serial marker</param>
        ''' <returns>True if successful, False otherwise.</returns>
        Public Function MarkerDelete(fromMarker As JPEG_Marker, Optional toMarker As JPEG_Marker = JPEG_Marker.Data, Optional afterSerial As Integer = -1) As Boolean
            ' The filter is built from the two marker types. Search is its predicate when toMarker
            ' is left at the default Data, and SearchBetween is used when a second type is given.
            Dim find As New MarkerFilter(fromMarker, toMarker)
            If afterSerial = -1 Then
                Select Case toMarker
                    Case JPEG_Marker.Data
                        ' RemoveAll returns how many markers were removed, and any non-zero count
                        ' counts as True here.
                        If mv_aMarkers.RemoveAll(AddressOf find.Search) Then
                            mv_bDirty = True
                            Return True
                        Else
                            Return False
                        End If
                    Case Else
                        If mv_aMarkers.RemoveAll(AddressOf find.SearchBetween) Then
                            mv_bDirty = True
                            Return True
                        Else
                            Return True
                        End If
                End Select
            Else
                Dim intIndex As Integer = -1
                Select Case toMarker
                    Case JPEG_Marker.Data
                        Try
                            ' This loop runs afterSerial + 1 times, each search starting just
                            ' after the previous match. This finds the zero-based afterSerial-th
                            ' match. For example, afterSerial = 1 skips the first match and
                            ' removes the second.
                            For i As Integer = 0 To afterSerial
                                intIndex = mv_aMarkers.FindIndex(intIndex + 1, AddressOf find.Search)
                                ' Having fewer matches than afterSerial + 1 returns False, and
                                ' nothing is removed.
                                If intIndex = -1 Then Return False
                            Next
                            mv_aMarkers.RemoveAt(intIndex)
                            mv_bDirty = True
                            Return True
                        Catch ex As ArgumentOutOfRangeException
                            Return False
                        End Try
                    Case Else
                        Try
                            For i As Integer = 0 To afterSerial
                                intIndex = mv_aMarkers.FindIndex(intIndex + 1, AddressOf find.SearchBetween)
                                If intIndex = -1 Then Return False
                            Next
                            mv_aMarkers.RemoveAt(intIndex)
                            mv_bDirty = True
                            Return True
                        Catch ex As ArgumentOutOfRangeException
                            Return False
                        End Try
                End Select
            End If
        End Function

        ''' <summary>
        ''' Delete a specific marker.
        ''' </summary>
        ''' <param name="marker">The marker, if found, to delete</param>
        ''' <returns>True is successful, False otherwise.</returns>
        Public Function MarkerDelete(ByVal marker As JPEGMarker) As Boolean
            ' Remove matches the marker by List equality, so only the given entry is removed, and
            ' the dirty flag is set only when something was actually removed.
            If Not mv_aMarkers.Remove(marker) Then Return False
            mv_bDirty = True
            Return True
        End Function

        ''' <summary>
        ''' Checks if a specific marker is present or not?
        ''' </summary>
        ''' <param name="type">The marker to search for</param>
        ''' <returns>True is successful, False otherwise.</returns>
        Public Function MarkerExists(ByVal type As JPEG_Marker) As Boolean
            Dim find As New MarkerFilter(type)
            Try
                ' FindIndex returns -1 when nothing matches, so any index of 0 or more means at
                ' least one marker of the type is present.
                Return mv_aMarkers.FindIndex(AddressOf find.Search) > -1
            Finally
                find = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Gets the present markers in the file.
        ''' </summary>
        Public Function MarkerIDs() As String
            ' An empty marker list gives a zero-length array, and the joined result is then an
            ' empty string.
            Dim s(mv_aMarkers.Count - 1) As String
            For i As Integer = 0 To mv_aMarkers.Count - 1
                s(i) = mv_aMarkers(i).Marker.ToString()
            Next
            Try
                ' Entries are joined with no separator.
                Return String.Join("", s)
            Finally
                s = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Gets names of the markers in the file.
        ''' </summary>
        Public Function MarkerNames() As String
            Dim s(mv_aMarkers.Count - 1) As String
            For i As Integer = 0 To mv_aMarkers.Count - 1
                s(i) = mv_aMarkers(i).Name
            Next
            Try
                Return String.Join("", s)
            Finally
                s = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Gets positions of the markers in the file.
        ''' </summary>
        ''' <param name="type">Type of marker to search</param>
        Public Function MarkerPositions(ByVal type As JPEG_Marker) As Integer()
            ' intCnt starts at 0 and counts the matches written into i.
            Dim intCnt As Integer
            Dim intCur As Integer = -1
            Dim i As Integer()
            Dim arr As New MarkerFilter(type)

            ' The array is first sized to the whole list, the most matches possible, and then
            ' trimmed to intCnt after the search.
            ReDim i(mv_aMarkers.Count - 1)
            Do
                ' Each search starts one past the last hit, so every matching index is recorded
                ' once and in ascending order.
                intCur = mv_aMarkers.FindIndex(intCur + 1, AddressOf arr.Search)
                Select Case intCur
                    Case -1
                        Exit Do
                    Case Else
                        i(intCnt) = intCur
                        intCnt += 1
                End Select
            Loop
            ' With no matches this resizes to i(-1), which yields an empty array rather than
            ' Nothing.
            ReDim Preserve i(intCnt - 1)
            Return i
        End Function

        ''' <summary>
        ''' Gets the present markers in the file.
        ''' </summary>
        ''' <param name="type">Type of marker to retrieve</param>
        Public Function Markers(Optional type As JPEG_Marker = JPEG_Marker.Data) As JPEGMarker()
            Select Case type
                Case JPEG_Marker.Data
                    ' The default type Data returns every marker. Both branches return a new
                    ' array, so callers can keep or walk it while the list is being changed.
                    Return mv_aMarkers.ToArray
                Case Else
                    Dim find As New MarkerFilter(type)
                    Return mv_aMarkers.FindAll(AddressOf find.Search).ToArray
            End Select
        End Function

        ''' <summary>
        ''' Used to convert the jpeg to a thumbnail
        ''' </summary>
        Public Sub ConvertToThumbnail()
            ' Merge the HDTs\DQTs and remove the comment\APPn markers
            MergeDHTDQT()
            ' The DHT and DQT markers are merged before deletion starts. Deleting Comment markers
            ' and the APP0 to APPF range then removes the application markers that hold metadata.
            MarkerDelete(JPEG_Marker.Comment)
            MarkerDelete(JPEG_Marker.APP0, JPEG_Marker.APPF)
            MarkerSort()
        End Sub

        ''' <summary>
        ''' Sorts the markers.
        ''' </summary>
        Public Sub MarkerSort()
            ' This is a bubble sort: passes repeat until one pass makes no swap. The main key is
            ' Ordnung, and ties at Ordnung 1 and 2 are settled by comparing data signatures.
            Dim blnSorted As Boolean = False
            Dim intCount As Integer = mv_aMarkers.Count
            If intCount > 0 Then
                Do
                    blnSorted = True
                    For i As Integer = 0 To intCount - 2
                        Dim intOrdnungA = mv_aMarkers(i).Ordnung
                        Dim intOrdnungB = mv_aMarkers(i + 1).Ordnung
                        If intOrdnungA > intOrdnungB Then
                            ' Switching
                            Dim marker As JPEGMarker = mv_aMarkers(i)
                            mv_aMarkers(i) = mv_aMarkers(i + 1)
                            mv_aMarkers(i + 1) = marker
                            blnSorted = False
                            ' After a swap by Ordnung the tie test for this pair is skipped. The
                            ' following pass checks the pair again.
                            Continue For
                        End If

                        Select Case mv_aMarkers(i).Ordnung
                            Case 1
                                ' Between two adjacent Ordnung 1 markers, one whose signature
                                ' matches strSig_app0 is moved after one matching strSig_app13.
                                If mv_aMarkers(i + 1).Ordnung = 1 AndAlso (mv_aMarkers(i).Data.getASCIIZ().ToUpper() = strSig_app0 And mv_aMarkers(i + 1).Data.getASCIIZ().ToUpper() = strSig_app13) Then
                                    ' Switching
                                    Dim marker As JPEGMarker = mv_aMarkers(i)
                                    mv_aMarkers(i) = mv_aMarkers(i + 1)
                                    mv_aMarkers(i + 1) = marker
                                    blnSorted = False
                                End If
                                Continue For
                            Case 2
                                ' Between two adjacent Ordnung 2 markers, one whose first 28
                                ' characters match the XMP namespace is moved after one whose
                                ' first 4 characters match strSig_app13.
                                If mv_aMarkers(i + 1).Ordnung = 2 AndAlso (LCase(mv_aMarkers(i).Data.getString(0, 28)) = strNamespace_Adobe_xap And UCase(mv_aMarkers(i + 1).Data.getString(0, 4)) = strSig_app13) Then
                                    ' Switching
                                    Dim marker As JPEGMarker = mv_aMarkers(i)
                                    mv_aMarkers(i) = mv_aMarkers(i + 1)
                                    mv_aMarkers(i + 1) = marker
                                    blnSorted = False
                                End If
                                Continue For
                            Case Else
                                Continue For
                        End Select
                    Next
                Loop Until blnSorted
                ' The dirty flag is set after any sort of a non-empty list, even when no marker
                ' changed place.
                mv_bDirty = True
            End If
        End Sub

        ''' <summary>
        ''' Merges all of the DHT markers into the first DHT and all of the DQT markers into the first DQT.
        ''' </summary>
        Public Sub MergeDHTDQT()
            ' The marker array is a snapshot, so marker(i) still refers to each original DHT while
            ' the list itself is being shortened.
            Dim marker As JPEGMarker() = Markers(JPEG_Marker.DHT)
            If marker.Length > 1 Then
                For i As Integer = 1 To marker.Length - 1
                    marker(0).Data.Add(marker(i).Data)
                    ' Each deletion removes the second DHT left in the list, and the next one then
                    ' moves into that place. For DHT markers A, B and C, B is appended to A and
                    ' deleted, then C is appended and deleted.
                    MarkerDelete(JPEG_Marker.DHT, , 1)
                Next
            End If
            marker = Markers(JPEG_Marker.DQT)
            If marker.Length > 1 Then
                For i As Integer = 1 To marker.Length - 1
                    ' Each DQT segment is appended to the first DQT's data in list order, and the
                    ' same removal of the second DQT follows.
                    marker(0).Data.Add(marker(i).Data)
                    MarkerDelete(JPEG_Marker.DQT, , 1)
                Next
            End If
            marker = Nothing
            ' The list is re-sorted only when the dirty flag is set. The flag is set by any
            ' deletion above, or was already set before this call.
            If mv_bDirty Then MarkerSort()
        End Sub

#End Region

#End Region

    End Class

End Namespace
