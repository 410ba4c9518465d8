' Holds IPTC datasets as an in-memory list of IPTCTag entries, parsed from a big-endian Binary
' block by the constructor and written back by the Data property. Character encoding is shared
' state. mv_CodeSet, mv_CodePage and the escape-sequence table decide how every tag's BinaryValue
' is read, and envelope tag 1:90 carries the escape text that the constructor reads and Data
' rebuilds. Lookup, add, import and delete overloads address tags by name or hex string, by record
' and number, or by typed enum. Every add and import goes through InsertTagSorted, so a sorted
' list stays sorted. ImportLazy merges another IPTC instance into this one while _Intern keeps the
' object-level dirty flag untouched.
Imports System.Text
Imports RenraRia.Types

Namespace RenraRia.Metadata
<System.Diagnostics.DebuggerDisplay("IPTC: Count = {Count}")>
Public Class IPTC

    ''' <summary>
    ''' Collects errors raised while parsing or while setting the code page; the parsing constructor
    ''' also copies in errors recorded on the input Binary.
    ''' </summary>
    Public [Error] As ErrorContainer
    ''' <summary>
    ''' Tags in memory order: file order after parsing, then kept ordered by record and tag number
    ''' by InsertTagSorted as entries are added.
    ''' </summary>
    Private _IPTCTags As List(Of IPTCTag)
    ''' <summary>
    ''' Object-level dirty flag for list-wide changes such as Clear, sorting or conversion; Dirty
    ''' also reports true when any single tag is dirty.
    ''' </summary>
    Private mv_Dirty As Boolean
    ''' <summary>
    ''' Active character set; when it is CodePage, the number in mv_CodePage decides the encoding
    ''' applied to every tag value.
    ''' </summary>
    Private mv_CodeSet As BinaryCharSet
    Private mv_CodePage As Integer
    ''' <summary>
    ''' Escape-sequence table that links code page numbers to the escape text stored in tag 1:90. It
    ''' starts as an empty array, so loops up to GetUpperBound(0) run zero times.
    ''' </summary>
    Private mv_Sequences() As EscapeSequence
    ''' <summary>
    ''' Index into mv_Sequences for the current code page, or -1 when no entry matches or the lookup
    ''' has not run yet; CodeSequence and Data fill it lazily.
    ''' </summary>
    Private mv_SequenceIndex As Integer
    ''' <summary>
    ''' True only while ImportLazy runs; it makes the Dirty setter a no-op and stops conversions and
    ''' TagSort from setting mv_Dirty.
    ''' </summary>
    Private _Intern As Boolean
    ''' <summary>
    ''' Cache for DefaultEscapeSequences, shared by all instances and built on the first call.
    ''' </summary>
    Protected Shared _DefaultSequences() As EscapeSequence

    Public Sub New()
        [Error] = New ErrorContainer("IPTC")
        _IPTCTags = New List(Of IPTCTag)
        mv_Dirty = False
        mv_CodeSet = BinaryCharSet.Default
        mv_CodePage = 0
        ReDim mv_Sequences(-1)
        mv_SequenceIndex = -1
        _Intern = False
    End Sub

    ''' <summary>
    ''' Same empty state as the parameterless constructor, then installs the sequence table. Because
    ''' the code page starts at 0, Sequences selects the first entry whose CodePage is 0, if there
    ''' is one.
    ''' </summary>
    Public Sub New(ByVal Sequences() As EscapeSequence)
        [Error] = New ErrorContainer("IPTC")
        _IPTCTags = New List(Of IPTCTag)
        mv_Dirty = False
        mv_CodeSet = BinaryCharSet.Default
        mv_CodePage = 0
        ReDim mv_Sequences(-1)
        mv_SequenceIndex = -1
        _Intern = False
        Me.Sequences(Sequences)
    End Sub

    ''' <summary>
    ''' Parses a block of IPTC datasets. A Nothing block gives an empty object that only keeps the
    ''' Sequences argument. Otherwise datasets are read until a byte that is not the marker, and the
    ''' escape text in tag 1:90 then picks the encoding for all values.
    ''' </summary>
    Public Sub New(ByVal IPTCBytes As Binary, Optional ByVal Sequences As EscapeSequence() = Nothing)
        [Error] = New ErrorContainer("IPTC")
        _IPTCTags = New List(Of IPTCTag)
        mv_Dirty = False
        mv_CodeSet = BinaryCharSet.Default
        mv_CodePage = 0
        ReDim mv_Sequences(-1)
        mv_SequenceIndex = -1
        _Intern = False
        Dim L1 As Integer
        Dim ExLength As UShort
        Dim RowTag As IPTCTag
        Dim RowID As Integer
        Dim B() As String
        Dim V As String
        Static _DefaultEscapeSequence As String = ""

        If IPTCBytes Is Nothing Then
            If Sequences Is Nothing = False Then
                Me.Sequences(Sequences)
            End If
            Exit Sub
        End If
        L1 = 0
        ' Dataset lengths are big-endian, so the byte order must be set before any getUShort call.
        IPTCBytes.ByteOrder = ByteOrder.BigEndian
        ' Capacity is only a starting size; TrimExcess at the end shrinks it to the number of tags
        ' read.
        _IPTCTags.Capacity = 30

        RowID = 0
        Do While (L1 < IPTCBytes.Count)
            ' Each dataset starts with the &H1C marker, then one byte for the record number, one
            ' byte for the tag number and a two-byte length. For example, 1C 02 19 00 05 is record
            ' 2, tag 25, with a 5-byte value.
            If IPTCBytes.getByte(L1) = &H1C Then
                'IPTC Record Tag
                RowTag = New IPTCTag
                RowID += 1
                L1 += 1
                RowTag.Section = IPTCBytes.getByte(L1)
                L1 += 1
                RowTag.Tag = IPTCBytes.getByte(L1)
                L1 += 1
                ExLength = IPTCBytes.getUShort(L1)
                L1 += 2

                ' When the high bit of the length is set, the low 15 bits are multiplied by the
                ' next 16-bit word, which is kept in ExtendedLength so Data can write it back. For
                ' example, 0x8002 followed by 0x0004 gives 2 * 4 = 8 value bytes.
                If ExLength > &H7FFFUS Then
                    ExLength = ExLength And &H7FFFUS
                    RowTag.ExtendedLength = IPTCBytes.getUShort(L1)
                    ExLength *= RowTag.ExtendedLength
                    L1 += 2
                End If
                ' A zero length still gets an empty Binary, so every parsed tag has a BinaryValue
                ' for the encoding loops below and in Data.
                If ExLength > 0US Then
                    RowTag.BinaryValue = IPTCBytes.getSubBinary(L1, ExLength, "", Nothing)
                Else
                    RowTag.BinaryValue = New Binary(Nothing, RenraRia.Types.ByteOrder.BigEndian, "", BinaryCharSet.Default, -1)
                End If
                RowTag.BinaryValue.Name = ""
                ' Skips the value bytes using the decoded length, so the position lands on the
                ' next marker.
                L1 += ExLength
                _IPTCTags.Add(RowTag)
                RowTag = Nothing
            Else
                ' Reaching a byte other than the marker ends parsing. Errors the Binary recorded
                ' during the reads are moved here and cleared from the input.
                If IPTCBytes.Error.Count() > 0 Then
                    [Error].Add(IPTCBytes.Error)
                    IPTCBytes.Error.Clear()
                End If
                ' The stop position is rounded up to a multiple of four, matching the padding Data
                ' writes, and an error is raised only when bytes remain past that padding. In a
                ' 20-byte block, stopping at 15 rounds to 16 < 20 and raises; stopping at 18
                ' rounds to 20 and does not.
                If ((L1 + 3) >> 2 << 2) < IPTCBytes.Count Then
                    [Error].Raise(&H80040001, String.Empty, _DefaultEscapeSequence, "IPTC(Binary," & L1 & ";" & IPTCBytes.Count.ToString & ")")
                End If
                Exit Do
            End If
        Loop

        'Read Escape Sequence from IPTC Marker
        Dim T() As IPTCTag = Tag(IPTCRecord.Envelope, 90)

        ' A sequence table passed in replaces the empty default before the escape text is matched
        ' against it.
        If Sequences Is Nothing = False Then
            mv_Sequences = Sequences
        End If
        ' Only the first 1:90 tag is used, and only when its value is held as type 1.
        If T.Length > 0 Then
            If T(0).ValueType = 1 Then
                V = CType(T(0).Value, Binary).getString(0, -1)
                ' Trailing NUL characters are removed from both the string and the stored Binary,
                ' so the escape text compares exactly.
                If V.EndsWith(ChrW(0)) Then
                    V = V.TrimEnd(ChrW(0))
                    CType(T(0).Value, Binary).Resize(V.Length)
                End If
                ' The text after the first ESC character (code 27) is the escape body. Two bodies
                ' map directly to fixed code pages; any other body is looked up in the sequence
                ' table. Text without an ESC changes nothing.
                B = V.Split(ChrW(27))
                If B.Length > 1 Then
                    Select Case B(1)
                        Case "%G"
                            mv_CodeSet = BinaryCharSet.CodePage
                            mv_CodePage = 65001
                        Case "*N"
                            mv_CodeSet = BinaryCharSet.CodePage
                            mv_CodePage = 20127
                        Case Else
                            ' The body is prefixed with character &H1A and compared with each
                            ' entry's Escape. The first match sets the code page, the character
                            ' set and the cached index; no match leaves the defaults in place.
                            B(1) = ChrW(&H1A) & B(1)
                            For L1 = 0 To mv_Sequences.GetUpperBound(0)
                                If mv_Sequences(L1).Escape = B(1) Then
                                    mv_CodePage = mv_Sequences(L1).CodePage
                                    mv_CodeSet = BinaryCharSet.CodePage
                                    mv_SequenceIndex = L1
                                    Exit For
                                End If
                            Next
                    End Select
                    ' Applies the chosen encoding to every parsed tag, so later string reads of
                    ' their values use it.
                    Select Case mv_CodeSet
                        Case BinaryCharSet.CodePage
                            For L1 = 0 To _IPTCTags.Count - 1
                                _IPTCTags(L1).BinaryValue.CodePageNumber = mv_CodePage
                            Next
                        Case Else
                            For L1 = 0 To _IPTCTags.Count - 1
                                _IPTCTags(L1).BinaryValue.CharSet = mv_CodeSet
                            Next
                    End Select
                End If
                B = Nothing
            End If
            T = New IPTCTag() {}
        End If
        T = Nothing

        _IPTCTags.TrimExcess()
    End Sub

    ''' <summary>
    ''' Serialises the tags into a new big-endian Binary named IPTC. Reading this property changes
    ''' the tag list: tags 1:90, 1:0 and 2:0 are removed and then rebuilt from the current encoding.
    ''' </summary>
    Public ReadOnly Property Data() As Binary
        Get
            'Delete old Escape Sequence I/O Markers
            TagDelete(IPTCRecord.Envelope, 90)           'ESC Sequence
            TagDelete(IPTCRecord.Envelope, 0)            'RecVer
            TagDelete(IPTCRecord.Application, 0)          'RecVer

            Dim L1 As Integer
            Dim B As Integer
            Dim Result As New Binary(Nothing, Types.ByteOrder.BigEndian, "IPTC", mv_CodeSet, -1)
            Dim L2 As Integer

            If mv_CodeSet = BinaryCharSet.CodePage Then Result.CodePageNumber = mv_CodePage
            B = 0
            ' With no tags, the empty Binary is returned and no version or escape tags are added.
            If _IPTCTags.Count = 0 Then Return Result

            ' UTF7 and UTF8 always get tag 1:90 and record version 4 in 1:0. A code page gets them
            ' only when a sequence with a non-empty Escape is found. Other character sets get
            ' neither.
            Select Case mv_CodeSet
                Case BinaryCharSet.UTF7, BinaryCharSet.UTF8
                    'Set Escape Sequence and RecVer 4
                    TagAdd(IPTCRecord.Envelope, 90, "")
                    TagAdd(IPTCRecord.Envelope, 0, 4)

                Case BinaryCharSet.CodePage
                    'Set Escape Sequence
                    Dim Esc As String = ""
                    ' The cached index wins. Otherwise the first table entry with the current code
                    ' page number is used and cached.
                    If mv_SequenceIndex > -1 Then
                        Esc = mv_Sequences(mv_SequenceIndex).Escape
                    Else
                        For L1 = 0 To mv_Sequences.GetUpperBound(0)
                            If mv_Sequences(L1).CodePage = mv_CodePage Then
                                mv_SequenceIndex = L1
                                Esc = mv_Sequences(mv_SequenceIndex).Escape
                                Exit For
                            End If
                        Next
                    End If
                    If Esc.Length > 0 Then
                        TagAdd(IPTCRecord.Envelope, 90, Esc)
                        TagAdd(IPTCRecord.Envelope, 0, 4)
                    End If
            End Select
            ' The application record version tag 2:0 is written for every non-empty list.
            TagAdd(IPTCRecord.Application, 0, 4)

            'Write Tags
            For L1 = 0 To _IPTCTags.Count - 1
                ' The buffer size is the sum of each tag's Length, rounded up to a multiple of
                ' four (e.g. 37 becomes 40); the parsing constructor accepts that padding.
                B += _IPTCTags(L1).Length
            Next
            B = (B + 3) >> 2 << 2
            Result.Resize(CUInt(B))

            For L1 = 0 To _IPTCTags.Count - 1
                'Add Tag
                Result.setByte(&H1C)
                Result.setByte(_IPTCTags(L1).Section)
                Result.setByte(_IPTCTags(L1).Tag)
                ' Tags read with an extended length are written the same way. The count is the
                ' value size divided by ExtendedLength, written with the high bit set and followed
                ' by ExtendedLength. For example, 9 bytes with ExtendedLength 4 gives count 2,
                ' written as 0x8002, and 8 bytes are copied.
                If _IPTCTags(L1).ExtendedLength > 0US Then
                    B = _IPTCTags(L1).BinaryValue.Count \ _IPTCTags(L1).ExtendedLength
                    Result.setUShort(CUShort(B Or 32768))
                    Result.setUShort(_IPTCTags(L1).ExtendedLength)
                    B *= _IPTCTags(L1).ExtendedLength
                    L2 = _IPTCTags(L1).BinaryValue.Count
                    If B <= L2 Then
                        Result.setByteArray(Result.Cursor, _IPTCTags(L1).BinaryValue.getByteArray(0, -1), B)
                    Else
                        Result.setByteArray(Result.Cursor, _IPTCTags(L1).BinaryValue.getByteArray(0, -1), -1)
                    End If
                    ' setByteArray writes at an explicit position, so the cursor is advanced by
                    ' hand to start the next tag right after the copied bytes.
                    Result.Cursor += B
                Else
                    ' Ordinary tags get a 16-bit length and their whole value;
                    ' setByteArrayByCursor moves the cursor itself.
                    Result.setUShort(CUShort(_IPTCTags(L1).BinaryValue.Count))
                    Result.setByteArrayByCursor(_IPTCTags(L1).BinaryValue.getByteArray(0, -1), -1)
                End If
            Next
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Returns True and marks the object dirty only when there was something to remove.
    ''' </summary>
    Public Function Clear() As Boolean

        If _IPTCTags.Count <> 0 Then
            _IPTCTags.Clear()
            _IPTCTags.TrimExcess()
            mv_Dirty = True
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The setter relabels every tag value with the new character set without re-encoding any
    ''' bytes, and leaves mv_CodePage and the sequence index as they were. ConvertToCodeSet is the
    ''' path that re-encodes application text.
    ''' </summary>
    Public Property CodeSet() As BinaryCharSet
        Get
            Return mv_CodeSet
        End Get
        Set(ByVal Value As BinaryCharSet)
            mv_CodeSet = Value
            For L3 As Integer = 0 To _IPTCTags.Count - 1
                _IPTCTags(L3).BinaryValue.CharSet = mv_CodeSet
            Next
        End Set
    End Property

    ''' <summary>
    ''' The setter first asks Encoding.GetEncoding for the number. If that throws, the error is
    ''' raised and nothing changes. Otherwise every tag is relabeled, the mode switches to CodePage,
    ''' and the sequence index is looked up again.
    ''' </summary>
    Public Property CodePageNumber() As Integer
        Get
            Return mv_CodePage
        End Get
        Set(ByVal Value As Integer)
            Try
                ' Only the validity of the number is checked; the Encoding object itself is
                ' discarded.
                Dim Coder As System.Text.Encoding = Text.Encoding.GetEncoding(Value)
                Coder = Nothing
            Catch ex As Exception
                [Error].Raise(&H80040002, ex.Message, "", Value)
                Exit Property
            End Try
            For L1 As Integer = 0 To _IPTCTags.Count - 1
                _IPTCTags(L1).BinaryValue.CodePageNumber = Value
            Next
            mv_CodePage = Value
            mv_CodeSet = BinaryCharSet.CodePage
            mv_SequenceIndex = -1
            If mv_CodePage > -1 Then
                For L1 As Integer = 0 To mv_Sequences.GetUpperBound(0)
                    If mv_Sequences(L1).CodePage = mv_CodePage Then
                        mv_SequenceIndex = L1
                        Exit For
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Re-encodes application-record text to another code page. Returns False when that page is
    ''' already active, when the number is not a valid encoding, or when the sequence table has no
    ''' entry for it, so a code page without a sequence cannot be converted to.
    ''' </summary>
    Public Function ConvertToCharSet(CharSet As Integer) As Boolean

        'Checking whether conversion is needed
        If mv_CodeSet = BinaryCharSet.CodePage AndAlso CharSet = mv_CodePage Then Return False
        Try
            Dim T As System.Text.Encoding = Text.Encoding.GetEncoding(CharSet)
        Catch ex As Exception
            Return False
        End Try

        'Get new Sequence Index
        mv_SequenceIndex = -1
        ' The index is cleared before the search, so a False return at the next check leaves it at
        ' -1 for CodeSequence to search again later.
        If mv_CodePage > -1 Then
            For L1 As Integer = 0 To mv_Sequences.GetUpperBound(0)
                If mv_Sequences(L1).CodePage = CharSet Then
                    mv_SequenceIndex = L1
                    Exit For
                End If
            Next
        End If
        If mv_SequenceIndex = -1 Then Return False

        'Converting values
        Dim B As String
        ' Binary-valued tags in record 2 are read with the old code page, relabeled, resized to
        ' the encoded length, rewritten and marked dirty. All other tags are only relabeled, and
        ' their bytes stay untouched.
        For L1 As Integer = 0 To _IPTCTags.Count - 1
            With _IPTCTags(L1)
                Select Case .ValueType
                    Case IPTCValueType.Binary
                        Select Case .Section
                            Case IPTCRecord.Application
                                With CType(.BinaryValue, Binary)
                                    B = .getString(0, -1)
                                    .CodePageNumber = CharSet
                                    .Resize(.GetCodedStringLen(B))
                                    .setString(0, B, -1)
                                End With
                                .Dirty = True
                            Case Else
                                .BinaryValue.CodePageNumber = CharSet
                        End Select
                    Case Else
                        .BinaryValue.CodePageNumber = CharSet
                End Select
            End With
        Next
        mv_CodePage = CharSet
        mv_CodeSet = BinaryCharSet.CodePage
        ' During ImportLazy the object-level flag is left alone; the per-tag Dirty flags set above
        ' still apply.
        If _Intern = False Then mv_Dirty = True
        Return True
    End Function

    ''' <summary>
    ''' Same conversion as ConvertToCharSet but to a BinaryCharSet, with no validation and no
    ''' sequence lookup. mv_CodePage and the sequence index are kept, and False is returned only
    ''' when that set is already active.
    ''' </summary>
    Public Function ConvertToCodeSet(CodeSet As BinaryCharSet) As Boolean
        'Checking whether conversion is needed
        If Me.CodeSet = CodeSet Then Return False

        mv_CodeSet = CodeSet

        'Converting values
        Dim B As String
        Dim L1 As Integer
        For L1 = 0 To _IPTCTags.Count - 1
            With _IPTCTags(L1)
                Select Case .ValueType
                    Case IPTCValueType.Binary
                        Select Case .Section
                            Case IPTCRecord.Application
                                With CType(.BinaryValue, Binary)
                                    B = .getString(0, -1)
                                    .CharSet = CodeSet
                                    .Resize(.GetCodedStringLen(B))
                                    .setString(0, B, -1)
                                End With
                                .Dirty = True
                            Case Else
                                .BinaryValue.CharSet = CodeSet
                        End Select
                    Case Else
                        .BinaryValue.CharSet = CodeSet
                End Select
            End With
        Next
        If _Intern = False Then mv_Dirty = True
        Return True
    End Function

    ''' <summary>
    ''' Returns the table entry for the current code page, or Nothing when the mode is not CodePage
    ''' or no entry matches. A missing index is searched for and cached here, so this getter can
    ''' change state.
    ''' </summary>
    Public ReadOnly Property CodeSequence() As EscapeSequence
        Get
            Select Case mv_CodeSet
                Case BinaryCharSet.CodePage
                    If mv_SequenceIndex = -1 AndAlso mv_CodePage > -1 Then
                        Dim L1 As Integer
                        For L1 = 0 To mv_Sequences.GetUpperBound(0)
                            If mv_Sequences(L1).CodePage = mv_CodePage Then
                                mv_SequenceIndex = L1
                                Exit For
                            End If
                        Next
                    End If
                    If mv_SequenceIndex > -1 Then Return mv_Sequences(mv_SequenceIndex)
            End Select
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Stores the given array object itself, so later edits by the caller show here, then
    ''' re-selects the index for the current code page; the first entry with a matching CodePage
    ''' wins.
    ''' </summary>
    Public Sub Sequences(ByVal SequenceList() As EscapeSequence)
        mv_Sequences = SequenceList
        mv_SequenceIndex = -1
        Dim L1 As Integer
        If mv_CodePage > -1 Then
            For L1 = 0 To mv_Sequences.GetUpperBound(0)
                If mv_CodePage = mv_Sequences(L1).CodePage Then
                    mv_SequenceIndex = L1
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' The getter is true when the object flag is set or any tag is dirty. The setter is ignored
    ''' during ImportLazy; otherwise it writes the value to the object and to every tag, so setting
    ''' False clears all tag flags.
    ''' </summary>
    Public Property Dirty() As Boolean
        Get
            If _IPTCTags.Count = 0 Then Return mv_Dirty
            If mv_Dirty Then Return mv_Dirty
            Dim Result As Boolean = False
            For L1 As Integer = 0 To _IPTCTags.Count - 1
                If _IPTCTags(L1).Dirty Then
                    Result = True
                    Exit For
                End If
            Next
            Return Result
        End Get
        Set(ByVal Value As Boolean)
            If _Intern Then Exit Property
            mv_Dirty = Value
            For L1 As Integer = 0 To _IPTCTags.Count - 1
                _IPTCTags(L1).Dirty = Value
            Next
        End Set
    End Property

    '
    ' Tag related handling
    '
    Public Function Tags() As IPTCTag()
        ' Returns a new array that the caller can hold while tags are added or deleted, but its
        ' elements are the live tag objects.
        Return _IPTCTags.ToArray()
    End Function
    Public Function TagNames() As String()
        ' Sized as Count - 1, so an empty list gives a zero-length array.
        Dim Result(_IPTCTags.Count - 1) As String
        For L1 As Integer = 0 To _IPTCTags.Count - 1
            Result(L1) = _IPTCTags(L1).Name
        Next
        Return Result
    End Function
    Public Function Count() As Integer
        Return _IPTCTags.Count
    End Function
    ''' <summary>
    ''' A name that parses as a hexadecimal integer is compared with xHexTag; anything else is
    ''' compared with Name. Both comparisons ignore case, so a name made only of hex digits is
    ''' always treated as a hex tag. Every match is returned in list order.
    ''' </summary>
    Public Function Tag(ByVal TagName As String) As IPTCTag()
        Dim Result As New List(Of IPTCTag)
        If Integer.TryParse(TagName, Globalization.NumberStyles.AllowHexSpecifier, Globalization.CultureInfo.CurrentCulture, 0) Then
            For L1 As Integer = 0 To _IPTCTags.Count - 1
                If TagName.Equals(_IPTCTags(L1).xHexTag, StringComparison.OrdinalIgnoreCase) Then
                    Result.Add(_IPTCTags(L1))
                End If
            Next
        Else
            For L1 As Integer = 0 To _IPTCTags.Count - 1
                If TagName.Equals(_IPTCTags(L1).Name, StringComparison.OrdinalIgnoreCase) Then
                    Result.Add(_IPTCTags(L1))
                End If
            Next
        End If
        Return Result.ToArray
    End Function
    ''' <summary>
    ''' Returns all tags with the given record and number in list order, or an empty array when
    ''' there are none.
    ''' </summary>
    Public Function Tag(ByVal Section As IPTCRecord, ByVal TagID As Byte) As IPTCTag()
        Dim Result As New List(Of IPTCTag)
        For L1 As Integer = 0 To _IPTCTags.Count - 1
            If _IPTCTags(L1).Section = Section Then
                If _IPTCTags(L1).Tag = TagID Then
                    Result.Add(_IPTCTags(L1))
                End If
            End If
        Next
        Return Result.ToArray
    End Function
    ''' <summary>
    ''' Typed shortcuts: application tags are searched in record 2 and envelope tags in record 1.
    ''' </summary>
    Public Function Tag(ByVal TagID As IPTCApplicationTag) As IPTCTag()
        Dim Result As New List(Of IPTCTag)
        For L1 As Integer = 0 To _IPTCTags.Count - 1
            If _IPTCTags(L1).Section = 2 Then
                If _IPTCTags(L1).Tag = CByte(TagID) Then
                    Result.Add(_IPTCTags(L1))
                End If
            End If
        Next
        Return Result.ToArray
    End Function
    Public Function Tag(ByVal TagID As IPTCEnvelopeTag) As IPTCTag()
        Dim Result As New List(Of IPTCTag)
        For L1 As Integer = 0 To _IPTCTags.Count - 1
            If _IPTCTags(L1).Section = 1 Then
                If _IPTCTags(L1).Tag = CByte(TagID) Then
                    Result.Add(_IPTCTags(L1))
                End If
            End If
        Next
        Return Result.ToArray
    End Function

    ''' <summary>
    ''' Removes every tag matched by the same hex-or-name rule as Tag(String). The index advances
    ''' only when nothing was removed, so consecutive matches are not skipped. A null or empty name
    ''' deletes nothing.
    ''' </summary>
    Public Function TagDelete(ByVal TagName As String) As Boolean
        Dim L1 As Integer
        Dim Result As Boolean = False
        If String.IsNullOrEmpty(TagName) Then Return False
        If Integer.TryParse(TagName, Globalization.NumberStyles.AllowHexSpecifier, Globalization.CultureInfo.CurrentCulture, 0) Then
            Do While L1 <= _IPTCTags.Count - 1
                If TagName.Equals(_IPTCTags(L1).xHexTag, StringComparison.OrdinalIgnoreCase) Then
                    _IPTCTags.RemoveAt(L1)
                    Result = True
                Else
                    L1 += 1
                End If
            Loop
        Else
            Do While L1 <= _IPTCTags.Count - 1
                If TagName.Equals(_IPTCTags(L1).Name, StringComparison.OrdinalIgnoreCase) Then
                    _IPTCTags.RemoveAt(L1)
                    Result = True
                Else
                    L1 += 1
                End If
            Loop
        End If
        _IPTCTags.TrimExcess()
        Return Result
    End Function
    ''' <summary>
    ''' Removes all tags with the given record and number and reports whether any existed; Data uses
    ''' it to drop the escape and version tags before rebuilding them.
    ''' </summary>
    Public Function TagDelete(ByVal Section As IPTCRecord, ByVal Tag As Byte) As Boolean
        Dim L1 As Integer
        Dim Result As Boolean = False
        L1 = 0
        Do While L1 <= _IPTCTags.Count - 1
            If _IPTCTags(L1).Section = Section AndAlso _IPTCTags(L1).Tag = Tag Then
                _IPTCTags.RemoveAt(L1)
                Result = True
            Else
                L1 += 1
            End If
        Loop
        _IPTCTags.TrimExcess()
        Return Result
    End Function
    Public Function TagDelete(ByVal Tag As IPTCApplicationTag) As Boolean
        Dim L1 As Integer
        Dim Result As Boolean = False
        L1 = 0
        Do While L1 <= _IPTCTags.Count - 1
            If _IPTCTags(L1).Section = 2 AndAlso _IPTCTags(L1).Tag = CByte(Tag) Then
                _IPTCTags.RemoveAt(L1)
                Result = True
            Else
                L1 += 1
            End If
        Loop
        _IPTCTags.TrimExcess()
        Return Result
    End Function
    Public Function TagDelete(ByVal Tag As IPTCEnvelopeTag, ByVal ExTag As Byte) As Boolean
        Dim L1 As Integer
        Dim Result As Boolean = False
        L1 = 0
        Do While L1 <= _IPTCTags.Count - 1
            If _IPTCTags(L1).Section = 1 AndAlso _IPTCTags(L1).Tag = ExTag Then
                _IPTCTags.RemoveAt(L1)
                Result = True
            Else
                L1 += 1
            End If
        Loop
        _IPTCTags.TrimExcess()
        Return Result
    End Function
    ''' <summary>
    ''' Removes only the first entry that List.Remove considers equal to the argument; Finally trims
    ''' the capacity whether or not it was found.
    ''' </summary>
    Public Function TagDelete(ByVal TagRow As IPTCTag) As Boolean
        Try
            Return _IPTCTags.Remove(TagRow)
        Finally
            _IPTCTags.TrimExcess()
        End Try
    End Function

    Public Function TagExists(ByVal Section As IPTCRecord, ByVal Tag As Byte) As Boolean
        Return _IPTCTags.FindIndex(Function(p As IPTCTag) As Boolean
                                       If p.Section = Section Then
                                           If p.Tag = Tag Then
                                               Return True
                                           End If
                                       End If
                                       Return False
                                   End Function) <> -1
    End Function
    ''' <summary>
    ''' Compares Name only, ignoring case; unlike Tag(String), a hex string is not compared with
    ''' xHexTag.
    ''' </summary>
    Public Function TagExists(ByVal TagName As String) As Boolean
        Dim I As Integer
        If String.IsNullOrEmpty(TagName) Then Return False
        I = _IPTCTags.FindIndex(Function(p As IPTCTag) TagName.Equals(p.Name, StringComparison.OrdinalIgnoreCase))
        Return I <> -1
    End Function

    ''' <summary>
    ''' Builds a tag from a name and value and applies this object's encoding. When UnoEntry is true
    ''' it first deletes existing entries with the same record and number, then marks the tag dirty
    ''' and inserts it in sorted position. An empty name returns a new tag that is not added.
    ''' </summary>
    Public Function TagAdd(ByVal TagName As String, Optional ByVal Value As Object = Nothing) As IPTCTag
        'Find record tag using TagName
        If String.IsNullOrEmpty(TagName) Then Return New IPTCTag
        Dim B As IPTCTag
        B = New IPTCTag()
        B.Create(TagName, Value)
        If mv_CodeSet = BinaryCharSet.CodePage Then
            B.BinaryValue.CodePageNumber = mv_CodePage
        Else
            B.BinaryValue.CharSet = mv_CodeSet
        End If

        'Check if Tag Exists otherwise add
        If B.UnoEntry() Then TagDelete(B.Section, B.Tag)
        B.Dirty = True
        Call InsertTagSorted(B)
        Return B
    End Function

    ''' <summary>
    ''' A tag that is not already an IPTCImportTag is replaced by the result of CloneForImport
    ''' before being encoded and inserted. Nothing returns a new IPTCImportTag that is not added.
    ''' </summary>
    Public Function TagImport(ByVal Tag As IPTCTag) As IPTCImportTag
        If Tag Is Nothing Then Return New IPTCImportTag
        Dim B As IPTCImportTag
        B = TryCast(Tag, IPTCImportTag)
        If B Is Nothing Then Tag = Tag.CloneForImport
        If mv_CodeSet = BinaryCharSet.CodePage Then
            Tag.BinaryValue.CodePageNumber = mv_CodePage
        Else
            Tag.BinaryValue.CharSet = mv_CodeSet
        End If

        'Check if Tag Exists otherwise add
        If Tag.UnoEntry() Then TagDelete(Tag.Section, Tag.Tag)
        Tag.Dirty = True
        Call InsertTagSorted(Tag)
        Return CType(Tag, IPTCImportTag)
    End Function

    ''' <summary>
    ''' These overloads build the tag through the constructor with this object's character set and
    ''' code page and, unlike TagAdd(IPTCTag), do not set Dirty themselves.
    ''' </summary>
    Public Function TagImport(ByVal Section As IPTCRecord, ByVal Tag As Byte, Optional ByVal TagValue As Object = Nothing) As IPTCImportTag
        TagImport = New IPTCImportTag(New Byte() {Section, Tag}, TagValue, mv_CodeSet, mv_CodePage)

        'Check if Tag Exists otherwise add
        If TagImport.UnoEntry() Then TagDelete(TagImport.Section, TagImport.Tag)
        Call InsertTagSorted(TagImport)
    End Function

    ''' <summary>
    ''' Application tags are placed in record 2 and envelope tags in record 1.
    ''' </summary>
    Public Function TagImport(ByVal Tag As IPTCApplicationTag, Optional ByVal TagValue As Object = Nothing) As IPTCImportTag
        TagImport = New IPTCImportTag(New Byte() {2, Tag}, TagValue, mv_CodeSet, mv_CodePage)

        'Check if Tag Exists otherwise add
        If TagImport.UnoEntry() Then TagDelete(TagImport.Section, TagImport.Tag)
        Call InsertTagSorted(TagImport)
    End Function

    Public Function TagImport(ByVal Tag As IPTCEnvelopeTag, Optional ByVal TagValue As Object = Nothing) As IPTCImportTag
        TagImport = New IPTCImportTag(New Byte() {1, Tag}, TagValue, mv_CodeSet, mv_CodePage)

        'Check if Tag Exists otherwise add
        If TagImport.UnoEntry() Then TagDelete(TagImport.Section, TagImport.Tag)
        Call InsertTagSorted(TagImport)
    End Function

    Public Function TagAdd(ByVal Tag As IPTCTag) As IPTCTag
        If Tag Is Nothing Then Return New IPTCTag
        If mv_CodeSet = BinaryCharSet.CodePage Then
            Tag.BinaryValue.CodePageNumber = mv_CodePage
        Else
            Tag.BinaryValue.CharSet = mv_CodeSet
        End If

        'Check if Tag Exists otherwise add
        If Tag.UnoEntry() Then TagDelete(Tag.Section, Tag.Tag)
        Tag.Dirty = True
        Call InsertTagSorted(Tag)
        Return Tag
    End Function
    ''' <summary>
    ''' Same pattern as the TagImport overloads but with a plain IPTCTag; returns the tag that was
    ''' inserted.
    ''' </summary>
    Public Function TagAdd(ByVal Section As IPTCRecord, ByVal Tag As Byte, Optional ByVal TagValue As Object = Nothing) As IPTCTag
        TagAdd = New IPTCTag(New Byte() {Section, Tag}, TagValue, mv_CodeSet, mv_CodePage)

        'Check if Tag Exists otherwise add
        If TagAdd.UnoEntry() Then TagDelete(TagAdd.Section, TagAdd.Tag)
        Call InsertTagSorted(TagAdd)
    End Function
    Public Function TagAdd(ByVal Tag As IPTCApplicationTag, Optional ByVal TagValue As Object = Nothing) As IPTCTag
        TagAdd = New IPTCTag(New Byte() {2, Tag}, TagValue, mv_CodeSet, mv_CodePage)

        'Check if Tag Exists otherwise add
        If TagAdd.UnoEntry() Then TagDelete(TagAdd.Section, TagAdd.Tag)
        Call InsertTagSorted(TagAdd)
    End Function
    Public Function TagAdd(ByVal Tag As IPTCEnvelopeTag, Optional ByVal TagValue As Object = Nothing) As IPTCTag
        TagAdd = New IPTCTag(New Byte() {1, Tag}, TagValue, mv_CodeSet, mv_CodePage)

        'Check if Tag Exists otherwise add
        If TagAdd.UnoEntry() Then TagDelete(TagAdd.Section, TagAdd.Tag)
        Call InsertTagSorted(TagAdd)
    End Function

    ''' <summary>
    ''' Walks from the end and inserts after the last tag whose record and number are not greater
    ''' than the new one, so the new tag lands after existing equal entries and repeated values keep
    ''' their order. For example, a new 2:25 added to [1:90, 2:25, 2:25, 2:120] goes to index 3. An
    ''' empty list, or a tag smaller than all others, gives index 0. The result is sorted only if
    ''' the list already was.
    ''' </summary>
    Private Sub InsertTagSorted(ByVal IPTC As IPTCTag)
        For L1 As Integer = _IPTCTags.Count - 1 To 0 Step -1
            With _IPTCTags(L1)
                If IPTC.Section > .Section Then
                    _IPTCTags.Insert(L1 + 1, IPTC)
                    Exit Sub
                ElseIf IPTC.Section = .Section Then
                    If IPTC.Tag >= .Tag Then
                        _IPTCTags.Insert(L1 + 1, IPTC)
                        Exit Sub
                    End If
                End If
            End With
        Next
        _IPTCTags.Insert(0, IPTC)
    End Sub

    ''' <summary>
    ''' List.Sort is not stable, so repeated tags with the same record and number, such as several
    ''' keywords, may change their relative order.
    ''' </summary>
    Public Sub TagSort()
        _IPTCTags.Sort(AddressOf IPTCTagSort)
        If _Intern = False Then mv_Dirty = True
    End Sub

    ''' <summary>
    ''' Orders by record, then by tag number; equal pairs compare as 0.
    ''' </summary>
    Private Function IPTCTagSort(ByVal TagA As IPTCTag, ByVal TagB As IPTCTag) As Integer
        If TagA.Section < TagB.Section Then
            Return -1
        ElseIf TagA.Section > TagB.Section Then
            Return 1
        ElseIf TagA.Tag < TagB.Tag Then
            Return -1
        ElseIf TagA.Tag > TagB.Tag Then
            Return 1
        End If
        Return 0
    End Function


    '
    ' Import related tasks
    '
    Public Function ImportLazy(ByVal IPTC As IPTC) As Integer
        ' Merges another object's application-record tags into this one and returns the number of
        ' values taken over. By-lines and their titles are merged as pairs, list-type tags are
        ' merged by value, and single-entry tags are copied only when this object lacks them.
        ' Envelope-record tags of the source are not copied.
        Dim T() As IPTCTag
        Dim T1 As List(Of Tuple(Of String, String))
        Dim T2() As IPTCTag
        Dim T3() As IPTCTag
        Dim T4() As IPTCTag
        Dim L1 As Integer
        Dim TitleDefined As Boolean
        Dim _Migrated As Integer = 0

        Try
            ' Set for the whole merge and reset in Finally, so the object-level dirty flag is not
            ' set by the merge itself, even if an exception escapes; tags added here still carry
            ' their own Dirty flags.
            _Intern = True

            'Merge By-lines and By-line Titles
            T = IPTC.Tag(IPTCApplicationTag.ByLine)
            If T.Length > 0 Then
                T4 = IPTC.Tag(IPTCApplicationTag.ByLineTitle)

                T2 = Tag(IPTCApplicationTag.ByLine)
                T3 = Tag(IPTCApplicationTag.ByLineTitle)

                ' The shorter of this object's by-line and title arrays is padded with Nothing so
                ' entries pair by position; xTagValue turns Nothing into an empty string.
                If T2.Length < T3.Length Then
                    ReDim Preserve T2(T3.GetUpperBound(0))
                ElseIf T2.Length > T3.Length Then
                    ReDim Preserve T3(T2.GetUpperBound(0))
                End If

                ' T1 starts with this object's own (title, by-line) pairs.
                T1 = New List(Of Tuple(Of String, String))
                For L1 = 0 To T2.GetUpperBound(0)
                    T1.Add(New Tuple(Of String, String)(xTagValue(T3(L1)), xTagValue(T2(L1))))
                Next

                If T.Length < T4.Length Then
                    ReDim Preserve T(T4.GetUpperBound(0))
                ElseIf T.Length > T4.Length Then
                    ReDim Preserve T4(T.GetUpperBound(0))
                End If

                ' A source pair is added only when no existing pair matches both its title and its
                ' by-line, ignoring case. For example, ("", "Ann") is skipped when this object
                ' already has a by-line "ann" with no title.
                For L1 = 0 To T.GetUpperBound(0)
                    Dim Entry As New Tuple(Of String, String)(xTagValue(T4(L1)), xTagValue(T(L1)))
                    If T1.FindIndex(Function(p As Tuple(Of String, String)) p.Item1.Equals(Entry.Item1, StringComparison.OrdinalIgnoreCase) AndAlso p.Item2.Equals(Entry.Item2, StringComparison.OrdinalIgnoreCase)) = -1 Then
                        T1.Add(Entry)
                        _Migrated += 1
                    End If
                Next

                'Check if a Title is filled in
                TitleDefined = False
                ' Titles are written back only when at least one pair has a title, so an all-empty
                ' title list produces no title tags.
                For L1 = 0 To T1.Count - 1
                    If String.IsNullOrEmpty(T1(L1).Item1) = False Then
                        TitleDefined = True
                        Exit For
                    End If
                Next

                ' Both groups are removed and rebuilt from T1. The first T2.Length pairs return
                ' through TagAdd and the appended pairs through TagImport; for example, with 2
                ' existing pairs and 1 new one, indexes 0 and 1 use TagAdd and index 2 uses
                ' TagImport.
                TagDelete(IPTCApplicationTag.ByLineTitle)
                TagDelete(IPTCApplicationTag.ByLine)
                If TitleDefined Then
                    'Add Titles
                    For L1 = 0 To T2.GetUpperBound(0)
                        TagAdd(IPTCApplicationTag.ByLineTitle, T1(L1).Item1)
                    Next
                    For L1 = T2.Length To T1.Count - 1
                        TagImport(IPTCApplicationTag.ByLineTitle, T1(L1).Item1)
                    Next
                End If

                'Add By-lines
                For L1 = 0 To T2.GetUpperBound(0)
                    TagAdd(IPTCApplicationTag.ByLine, T1(L1).Item2)
                Next
                For L1 = T2.Length To T1.Count - 1
                    TagImport(IPTCApplicationTag.ByLine, T1(L1).Item2)
                Next

            End If

            'Add Lists
            _Migrated += LazyMigrateTagLists(IPTC, IPTCApplicationTag.Keywords, StringComparison.OrdinalIgnoreCase)
            ' Keywords, supplemental categories and subject references are merged here and are
            ' skipped by the loop below.
            _Migrated += LazyMigrateTagLists(IPTC, IPTCApplicationTag.SupplementalCategories, StringComparison.OrdinalIgnoreCase)

            _Migrated += LazyMigrateSubjectReferences(IPTC, StringComparison.OrdinalIgnoreCase)

            'Add Unique Tags
            T = IPTC.Tags

            ' Remaining application tags: single-entry tags are imported as clones only when
            ' absent, and repeatable ones are merged value by value through LazyMigrateTagLists,
            ' once for each source occurrence.
            For L1 = 0 To T.GetUpperBound(0)
                If T(L1).Section = IPTCRecord.Application Then
                    Select Case CType(T(L1).Tag, IPTCApplicationTag)
                        Case IPTCApplicationTag.ByLine,
                            IPTCApplicationTag.ByLineTitle,
                            IPTCApplicationTag.Keywords,
                            IPTCApplicationTag.SupplementalCategories,
                            IPTCApplicationTag.SubjectReference
                        Case Else
                            If IPTCTag.UnoEntry(T(L1).Section, T(L1).Tag) Then
                                If Not TagExists(T(L1).Section, T(L1).Tag) Then
                                    TagImport(T(L1).Clone)
                                    _Migrated += 1
                                End If
                            Else
                                _Migrated += LazyMigrateTagLists(IPTC, CType(T(L1).Tag, IPTCApplicationTag), StringComparison.OrdinalIgnoreCase)
                            End If
                    End Select
                End If
            Next

        Finally
            _Intern = False
        End Try

        Return _Migrated
    End Function

    ''' <summary>
    ''' Imports each source value of the tag that does not equal, under Compare, any value this
    ''' object held when the call began, and returns how many were imported. A source without the
    ''' tag imports nothing.
    ''' </summary>
    Private Function LazyMigrateTagLists(ByVal IPTC As IPTC, ByVal Tag As IPTCApplicationTag, Optional ByVal Compare As StringComparison = StringComparison.OrdinalIgnoreCase) As Integer
        Dim L1 As Integer
        Dim T() As IPTCTag
        Dim T2() As IPTCTag
        Dim D() As String
        Dim _Migrated As Integer = 0

        T2 = IPTC.Tag(Tag)
        If T2.Length > 0 Then
            T = Me.Tag(Tag)
            ' With no existing tags, GetUpperBound gives -1, so D is an empty array and every
            ' source value is imported.
            ReDim D(T.GetUpperBound(0))
            For L1 = 0 To T.GetUpperBound(0)
                D(L1) = xTagValue(T(L1))
            Next
            For L1 = 0 To T2.GetUpperBound(0)
                Dim V As String = xTagValue(T2(L1))
                If Array.FindIndex(Of String)(D, Function(Value As String) V.Equals(Value, Compare)) = -1 Then
                    _Migrated += 1
                    TagImport(Tag, V)
                End If
            Next
        End If
        Return _Migrated

    End Function

    ''' <summary>
    ''' Works like LazyMigrateTagLists, but values are compared by a key built from their first two
    ''' colon-separated fields joined with ';'. For example, 'a:b:c' and 'a:b:d' share the key
    ''' 'a;b', so the second is not imported. When a key is new, the full value is imported.
    ''' </summary>
    Private Function LazyMigrateSubjectReferences(ByVal IPTC As IPTC, Optional ByVal Compare As StringComparison = StringComparison.OrdinalIgnoreCase) As Integer
        Dim L1 As Integer
        Dim T() As IPTCTag
        Dim T1() As IPTCTag
        Dim D() As String
        Dim _Migrated As Integer = 0

        T1 = IPTC.Tag(IPTCApplicationTag.SubjectReference)
        If T1.Length > 0 Then
            T = Me.Tag(IPTCApplicationTag.SubjectReference)
            ReDim D(T.GetUpperBound(0))
            For L1 = 0 To T.GetUpperBound(0)
                D(L1) = String.Join(";", xTagValue(T(L1)).Split(":"c), 0, 2)
            Next
            For L1 = 0 To T1.GetUpperBound(0)
                Dim V As String = xTagValue(T1(L1))
                Dim Key As String = String.Join(";", V.Split(":"c), 0, 2)
                If Array.FindIndex(Of String)(D, Function(Value As String) Key.Equals(Value, Compare)) = -1 Then
                    _Migrated += 1
                    TagImport(IPTCApplicationTag.SubjectReference, V)
                End If
            Next
        End If
        Return _Migrated
    End Function

    ''' <summary>
    ''' Flattens a tag value to text for comparison: Nothing gives an empty string, a Binary is read
    ''' with getASCIIZ, a UTCDateTime uses its ToString, and anything else goes through CStr.
    ''' </summary>
    Private Function xTagValue(ByVal Tag As IPTCTag) As String
        If Tag Is Nothing Then Return ""
        Dim Value As Object = Tag.Value
        If TypeOf Value Is Binary Then
            Return CType(Value, Binary).getASCIIZ(0, 0)
        ElseIf TypeOf Value Is RenraRia.Types.UTCDateTime Then
            Return CType(Value, Types.UTCDateTime).ToString
        End If
        Return CStr(Value)
    End Function

    ''' <summary>
    ''' Builds a readable dump. It shows the character set and escape sequence when a table entry is
    ''' known, otherwise the raw 1:90 value, then the tag count and one indented line per tag.
    ''' Calling it may cache the sequence index through CodeSequence.
    ''' </summary>
    Public Function [Structure](Optional ByVal Indent As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal TrimChar As Char = " "c) As String
        Dim sb As New StringBuilder
        Dim L1 As Integer

        'Get escape sequence
        If CodeSequence IsNot Nothing Then
            sb.AppendLine(RenraRia.Picture.JPEG.Indent(Indent, IndentString) & "Character Set: " & TrimChar & CodeSequence.Name)
            sb.AppendLine(RenraRia.Picture.JPEG.Indent(Indent, IndentString) & "Escape Sequence: " & TrimChar & ViewEscapeSequence(CodeSequence.Escape, True))
        ElseIf TagExists(IPTCRecord.Envelope, 90) Then
            sb.AppendLine(RenraRia.Picture.JPEG.Indent(Indent, IndentString) & "Character Set: " & TrimChar & ViewEscapeSequence(Tag(IPTCRecord.Envelope, 90)(0).Value.ToString, False))
        End If

        sb.AppendLine(RenraRia.Picture.JPEG.Indent(Indent, IndentString) & "Total IPTC Tags: " & TrimChar & Me.Count)
        Indent += 1

        For L1 = 0 To Me.Count - 1
            With _IPTCTags(L1)
                If .Section = IPTCRecord.Envelope AndAlso .Tag = 90 Then
                    sb.AppendLine(RenraRia.Picture.JPEG.Indent(Indent, IndentString) &
                        .Description & ") " & .Name & "Section " & CType(.Section, Byte).ToString("D1") & "; Tag " & .Tag.ToString & ";" & .Length & " bytes(" & TrimChar &
                        ViewEscapeSequence(CType(.Value, Binary).getString(0, -1), False))
                ' Binary values are shown as text, with character 1 displayed as <SOH>.
                ElseIf .ValueType = IPTCValueType.Binary Then
                    sb.AppendLine(RenraRia.Picture.JPEG.Indent(Indent, IndentString) &
                        .Description & ") " & .Name & "Section " & CType(.Section, Byte).ToString("D1") & "; Tag " & .Tag.ToString & ";" & .Length & " bytes(" & TrimChar &
                        CType(.Value, Binary).getString(0, -1).Replace(ChrW(1), "<SOH>"))
                Else
                    sb.AppendLine(RenraRia.Picture.JPEG.Indent(Indent, IndentString) &
                        .Description & ") " & .Name & "Section " & CType(.Section, Byte).ToString("D1") & "; Tag " & .Tag.ToString & ";" & .Length & " bytes(" & TrimChar &
                        .Value.ToString)
                End If
            End With
        Next

        ' Drops the last two characters, which are the line break AppendLine added after the final
        ' line when Environment.NewLine is CR LF.
        Return sb.ToString(0, sb.Length - 2)
    End Function
    ''' <summary>
    ''' Renders each character followed by '!', with ESC shown as &lt;Esc&gt;. In hex mode a code is
    ''' split into its high and low nibble, so 37 gives "2.5". Otherwise "2." and the decimal code
    ''' are shown, with printable characters also in parentheses, so 71 gives "2.71 (G)".
    ''' </summary>
    Public Shared Function ViewEscapeSequence(ByVal Text As String, ByVal HexDecimal As Boolean) As String
        Dim Result As New StringBuilder
        Dim L1 As Integer
        Dim C As Integer

        Select Case HexDecimal
            Case True
                For L1 = 0 To Text.Length - 1
                    C = Asc(Text.Chars(L1))
                    If C = 27 Then
                        Result.Append("<Esc>")
                    Else
                        Result.Append((C >> 4).ToString & "." & (C And 15).ToString & "!")
                    End If
                Next
            Case Else
                For L1 = 0 To Text.Length - 1
                    C = Asc(Text.Chars(L1))
                    If C = 27 Then
                        Result.Append("<Esc>")
                    ElseIf C < 32 Then
                        Result.Append("2." & C.ToString("D1") & "!")
                    Else
                        Result.Append("2." & C.ToString("D1") & " (" & Chr(C) & ")!")
                    End If
                Next
        End Select
        ' The trailing separator is cut off; empty input returns an empty string.
        If Result.Length = 0 Then Return ""
        Return Result.ToString(0, Result.Length - 1)
    End Function

    ''' <summary>
    ''' Returns the live table array, not a copy.
    ''' </summary>
    Public Function EscapeSequenceList() As EscapeSequence()
        Return mv_Sequences
    End Function

    ''' <summary>
    ''' Builds the twelve default entries, one per code page number, on the first call and returns
    ''' the same cached array afterwards, so changes to its elements affect every later caller.
    ''' </summary>
    Public Shared Function DefaultEscapeSequences() As EscapeSequence()
        If _DefaultSequences Is Nothing Then
            Dim Result(11) As EscapeSequence
            Result(0) = New EscapeSequence("", "", 10000, _EvalEscapeString(""))
            Result(1) = New EscapeSequence("", "", 20127, _EvalEscapeString(""))
            Result(2) = New EscapeSequence("", "", 28591, _EvalEscapeString(""))
            Result(3) = New EscapeSequence("", "", 28592, _EvalEscapeString(""))
            Result(4) = New EscapeSequence("", "", 28593, _EvalEscapeString(""))
            Result(5) = New EscapeSequence("", "", 28594, _EvalEscapeString(""))
            Result(6) = New EscapeSequence("", "", 28595, _EvalEscapeString(""))
            Result(7) = New EscapeSequence("", "", 28596, _EvalEscapeString(""))
            Result(8) = New EscapeSequence("", "", 28597, _EvalEscapeString(""))
            Result(9) = New EscapeSequence("", "", 28598, _EvalEscapeString(""))
            Result(10) = New EscapeSequence("", "", 28605, _EvalEscapeString(""))
            Result(11) = New EscapeSequence("", "p" & ChrW(&HDB) & ChrW(&H269) & ChrW(&HCC), 65001, _EvalEscapeString(""))
            _DefaultSequences = Result
        End If
        Return _DefaultSequences
    End Function

    ''' <summary>
    ''' Turns a comma-separated list of "column/row" pairs into ESC followed by one character per
    ''' pair, with code = column * 16 + row. For example, "2/5,4/7" gives ESC, '%', 'G'. Any parse
    ''' failure yields an empty string.
    ''' </summary>
    Private Shared Function _EvalEscapeString(ByVal Sequence As String) As String
        If String.IsNullOrEmpty(Sequence) Then Return ""
        Dim I() As String = Sequence.Split(","c)
        Dim L1 As Integer
        Dim S As String
        Dim D() As String
        Dim SB As New StringBuilder

        Try
            SB.Append(ChrW(&H1B))
            For L1 = 0 To I.GetUpperBound(0)
                D = I(L1).Split("/"c)
                SB.Append(Chr((CInt(D(0)) << 4) + CInt(D(1))))
            Next
            S = SB.ToString()
        Catch ex As Exception
            S = ""
        End Try
        Return S
    End Function

End Class
End Namespace
