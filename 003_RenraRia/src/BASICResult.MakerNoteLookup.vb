Imports System.Text
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Types

Partial Public Class BASICResult
    Implements ILocalizationResource

#Region "Private Classes"
    Partial Private Class Token

        ''' <summary>
        ''' Reads a tag from the maker-note IFD of the parent's Exif data and turns its values into
        ''' text, or finds a single number in it. JoinMakerNotePairs either keeps the tag's decoded
        ''' Value or re-reads the tag's serialised bytes with a chosen byte order and element type.
        ''' It then pairs element FirstStart+i with element SecondStart+i and joins the pairs.
        ''' FindMakerNoteByte scans the raw bytes for a value. GetCanonBlockValue parses an
        ''' Integer() value into the parent's CanonBlockSection and caches it under CanonTiffTag, so
        ''' later calls for the same tag reuse the parsed keys. Errors surface as
        ''' ApplicationException, except that GetCanonBlockValue returns 0 on any other exception.
        ''' </summary>
        Private Function JoinMakerNotePairs(ByVal TiffTag, ByVal TypeSpec, ByVal StartIndex1, ByVal StartIndex2, ByVal ElementCount, ByVal Delimiter, ByVal JoinSeparator) As String
            ' TiffTag must be numeric. It is converted to UShort below, so a number outside
            ' 0..65535 fails there and is reported as item not found.
            If Not IsNumeric(TiffTag) Then Throw New ApplicationException(My.Resources.Invalid_value_in_command_parameter & _Resources(9))
            Dim MakerNoteTag As IFDTag

            Try
                ' GetIFDByDef or Tag may throw when the maker-note IFD or tag is absent. Any
                ' exception is mapped to the same not-found message as a Nothing tag.
                MakerNoteTag = _Parent.mv_ExifTranslateTags.Root.GetIFDByDef(IFDPos.MakerNotesIFD).Tag(CType(TiffTag, UShort))
            Catch ex As Exception
                Throw New ApplicationException(My.Resources.Item_not_found & _Resources(10))
            End Try
            If MakerNoteTag Is Nothing Then Throw New ApplicationException(My.Resources.Item_not_found & _Resources(10))

            ' These CInt conversions are outside any Try, so non-numeric start or count values
            ' throw InvalidCastException rather than an ApplicationException.
            Dim FirstStart As Integer = CInt(StartIndex1)
            Dim SecondStart As Integer = CInt(StartIndex2)
            Dim PairCount As Integer = CInt(ElementCount)
            Dim PairDelimiter As String = CType(Delimiter, String)

            ' The byte order defaults to that of the tag's root, and TypeSpec may replace it.
            Dim targetEndianness As String = MakerNoteTag.Root.ByteOrder
            Dim oneIsSign As Boolean = False
            Dim type As TIFF_IFDType
            ' TypeSpec forms: an empty string keeps the tag's own decoded Value (oneIsSign); a
            ' number is a type code; text of two or more characters is a byte-order letter
            ' followed by a type code. For example, "H4" selects the "H" byte order and type code
            ' 4.
            If CType(TypeSpec, String).Length = 0 Then
                oneIsSign = True
                type = MakerNoteTag.ValueType
            Else
                If Not IsNumeric(TypeSpec) Then
                    ' A single non-numeric character skips this block and goes to the UShort
                    ' conversion below, which throws for it.
                    If CType(TypeSpec, String).Length > 1 Then
                        Select Case CType(TypeSpec, String).Substring(0, 1).ToUpper()
                            Case "L"
                                targetEndianness = "OŌ"
                            Case "H"
                                targetEndianness = "Kň"
                            ' Any other first letter keeps the root byte order. The type set here
                            ' is replaced by the parse that follows.
                            Case Else
                                type = MakerNoteTag.ValueType
                                targetEndianness = MakerNoteTag.Root.ByteOrder
                        End Select
                        ' The characters after the letter are the type code. If they don't parse,
                        ' the tag's own type is used, so "Lx" reads with the "L" byte order and
                        ' the tag's type.
                        Try
                            type = CType(CType(TypeSpec, String).Substring(1), UShort)
                        Catch
                            type = MakerNoteTag.ValueType
                        End Try
                    Else
                        type = CType(TypeSpec, UShort)
                    End If
                Else
                    type = CType(TypeSpec, UShort)
                End If
            End If

            Dim Values As Object = New Object
            ' ASCIIZ text is turned into a char array so both paths index single characters. Other
            ' decoded values are used as the array they already are.
            If oneIsSign Then
                Select Case MakerNoteTag.ValueType
                    Case TIFF_IFDType.ASCIIZ
                        Values = CType(MakerNoteTag.Value, String).ToCharArray()
                    Case Else
                        Values = CType(MakerNoteTag.Value, System.Array)
                End Select
            Else
                ' The tag is re-serialised to bytes and decoded in targetEndianness. Each case
                ' sizes its array by shifting Reader.Count, the byte length, by the element size.
                Dim Reader As Binary = New Binary(MakerNoteTag.Write2ByteArray, targetEndianness, "", BinaryCharSet.Default, -1)
                Select Case type
                    Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                        Values = Reader.getByteArray(0, -1)
                    Case TIFF_IFDType.ASCIIZ
                        Values = Reader.getString(0, -1).ToCharArray()
                    Case TIFF_IFDType.SSHORT
                        ' Count >> 1 counts whole 2-byte elements, and a trailing odd byte is
                        ' dropped: 7 bytes give 3 shorts (upper bound 2). 0 bytes give upper bound
                        ' -1, an empty array.
                        Dim Items(CInt((Reader.Count >> 1) - 1)) As Short
                        Dim Offset As Integer = 0

                        For i As Integer = 0 To Items.GetUpperBound(0)
                            Items(i) = Reader.getShort(Offset)
                            Offset += 2
                        Next

                        Values = Items
                    Case TIFF_IFDType.SHORT
                        Dim Items(CInt((Reader.Count >> 1) - 1)) As UShort
                        Dim Offset As Integer = 0

                        For i As Integer = 0 To Items.GetUpperBound(0)
                            Items(i) = Reader.getUShort(Offset)
                            Offset += 2
                        Next

                        Values = Items
                    Case TIFF_IFDType.SLONG
                        ' Count >> 2 counts 4-byte elements: 10 bytes give 2 values, read at
                        ' offsets 0 and 4.
                        Dim Items(CInt((Reader.Count >> 2) - 1)) As Int32
                        Dim Offset As Integer = 0

                        For i As Integer = 0 To Items.GetUpperBound(0)
                            Items(i) = Reader.getInteger(Offset)
                            Offset += 4
                        Next

                        Values = Items
                    Case TIFF_IFDType.LONG
                        Dim Items(CInt((Reader.Count >> 2) - 1)) As UInt32
                        Dim Offset As Integer = 0

                        For i As Integer = 0 To Items.GetUpperBound(0)
                            Items(i) = Reader.getUInteger(Offset)
                            Offset += 4
                        Next

                        Values = Items
                    Case TIFF_IFDType.RATIONAL
                        ' Each rational takes 8 bytes, with the numerator at Offset and the
                        ' denominator at Offset+4. 17 bytes give 2 fractions.
                        Dim Items(CInt((Reader.Count >> 3) - 1)) As Bruch_UINT
                        Dim Offset As Integer = 0

                        For i As Integer = 0 To Items.GetUpperBound(0)
                            Items(i) = New Bruch_UINT(Reader.getUInteger(Offset), Reader.getUInteger(Offset + 4))
                            Offset += 8
                        Next

                        Values = Items
                    Case TIFF_IFDType.SRATIONAL
                        ' Same 8-byte layout as RATIONAL, read with signed integers.
                        Dim Items(CInt((Reader.Count >> 3) - 1)) As Bruch_INT
                        Dim Offset As Integer = 0

                        For i As Integer = 0 To Items.GetUpperBound(0)
                            Items(i) = New Bruch_INT(Reader.getInteger(Offset), Reader.getInteger(Offset + 4))
                            Offset += 8
                        Next

                        Values = Items
                End Select
            End If

            ' Both windows must fit, with Start + PairCount <= length. With length 10, starts 2
            ' and 6 and count 4, the sums are 6 and 10 and pass; count 5 gives 11 and throws.
            If FirstStart + PairCount > CType(Values, System.Array).Length OrElse SecondStart + PairCount > CType(Values, System.Array).Length Then Throw New ApplicationException(My.Resources.Invalid_array_index & _Resources(11))

            ' ASCIIZ is handled before the length switch, so 0- or 1-character text still goes
            ' through pairing. PairCount 0 yields empty arrays, and Join returns an empty string.
            If type = TIFF_IFDType.ASCIIZ Then
                Dim FirstItems As Char() = New Char(PairCount - 1) {}
                Dim SecondItems As Char() = New Char(PairCount - 1) {}
                Array.Copy(CType(Values, Char()), FirstStart, FirstItems, 0, PairCount)
                Array.Copy(CType(Values, Char()), SecondStart, SecondItems, 0, PairCount)
                Dim Pairs(PairCount - 1) As String
                For i As Integer = 0 To Pairs.GetUpperBound(0)
                    ' For text "AB", starts 0 and 1, count 1 and delimiter "=", the result is
                    ' "A=B".
                    Pairs(i) = FirstItems(i) & PairDelimiter & SecondItems(i)
                Next
                ' The Finally only clears locals after Join has produced the return value, so the
                ' result is unaffected.
                Try
                    Return Join(Pairs, JoinSeparator)
                Finally
                    Values = Nothing
                    FirstItems = Nothing
                    SecondItems = Nothing
                    Pairs = Nothing
                End Try
            Else
                ' With 0 values the result is empty whatever PairCount is. With 1 value the starts
                ' are ignored and the tag's decoded Value is paired with itself, e.g. "5=5".
                Select Case CType(Values, System.Array).Length
                    Case 0
                        Return ""
                    Case 1
                        Select Case type
                            Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                                ' A single rational is formatted through Bruch.ToString from
                                ' MakerNoteTag.Value, not from the re-read Values.
                                Return CType(MakerNoteTag.Value, Bruch).ToString & PairDelimiter & CType(MakerNoteTag.Value, Bruch).ToString
                        End Select
                        ' For the other single-element types, Value must convert to String.
                        Return CType(MakerNoteTag.Value, String) & PairDelimiter & CType(MakerNoteTag.Value, String)
                End Select

                ' Each case copies two windows of PairCount elements and pairs index i of each.
                ' The array cast must match the element type the reading step produced for that
                ' type.
                Select Case type
                    Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                        Dim FirstItems As Byte() = New Byte(PairCount - 1) {}
                        Dim SecondItems As Byte() = New Byte(PairCount - 1) {}
                        Array.Copy(CType(Values, Byte()), FirstStart, FirstItems, 0, PairCount)
                        Array.Copy(CType(Values, Byte()), SecondStart, SecondItems, 0, PairCount)
                        Dim Pairs(PairCount - 1) As String
                        For i As Integer = 0 To PairCount - 1
                            Pairs(i) = FirstItems(i) & PairDelimiter & SecondItems(i)
                        Next
                        Try
                            Return Join(Pairs, JoinSeparator)
                        Finally
                            Values = Nothing
                            FirstItems = Nothing
                            SecondItems = Nothing
                            Pairs = Nothing
                        End Try
                    Case TIFF_IFDType.SSHORT
                        Dim FirstItems As Short() = New Short(PairCount - 1) {}
                        Dim SecondItems As Short() = New Short(PairCount - 1) {}
                        Array.Copy(CType(Values, Short()), FirstStart, FirstItems, 0, PairCount)
                        Array.Copy(CType(Values, Short()), SecondStart, SecondItems, 0, PairCount)
                        Dim Pairs(PairCount - 1) As String
                        For i As Integer = 0 To PairCount - 1
                            ' Shorts are widened to Int32 before concatenation and format as
                            ' decimal. For example, -3 and 7 with delimiter ";" give "-3;7".
                            Pairs(i) = CType(FirstItems(i), Int32) & PairDelimiter & CType(SecondItems(i), Int32)
                        Next
                        Try
                            Return Join(Pairs, JoinSeparator)
                        Finally
                            Values = Nothing
                            FirstItems = Nothing
                            SecondItems = Nothing
                            Pairs = Nothing
                        End Try
                    Case TIFF_IFDType.SHORT
                        Dim FirstItems As UShort() = New UShort(PairCount - 1) {}
                        Dim SecondItems As UShort() = New UShort(PairCount - 1) {}
                        Array.Copy(CType(Values, UShort()), FirstStart, FirstItems, 0, PairCount)
                        Array.Copy(CType(Values, UShort()), SecondStart, SecondItems, 0, PairCount)
                        Dim Pairs(PairCount - 1) As String
                        For i As Integer = 0 To PairCount - 1
                            ' UShorts are widened to UInt32 before concatenation in the same way.
                            Pairs(i) = CType(FirstItems(i), UInt32) & PairDelimiter & CType(SecondItems(i), UInt32)
                        Next
                        Try
                            Return Join(Pairs, JoinSeparator)
                        Finally
                            Values = Nothing
                            FirstItems = Nothing
                            SecondItems = Nothing
                            Pairs = Nothing
                        End Try
                    Case TIFF_IFDType.SLONG
                        Dim FirstItems As Int32() = New Int32(PairCount - 1) {}
                        Dim SecondItems As Int32() = New Int32(PairCount - 1) {}
                        Array.Copy(CType(Values, Int32()), FirstStart, FirstItems, 0, PairCount)
                        Array.Copy(CType(Values, Int32()), SecondStart, SecondItems, 0, PairCount)
                        Dim Pairs(PairCount - 1) As String
                        For i As Integer = 0 To PairCount - 1
                            Pairs(i) = FirstItems(i) & PairDelimiter & SecondItems(i)
                        Next
                        Try
                            Return Join(Pairs, JoinSeparator)
                        Finally
                            Values = Nothing
                            FirstItems = Nothing
                            SecondItems = Nothing
                            Pairs = Nothing
                        End Try
                    Case TIFF_IFDType.LONG
                        Dim FirstItems As UInt32() = New UInt32(PairCount - 1) {}
                        Dim SecondItems As UInt32() = New UInt32(PairCount - 1) {}
                        Array.Copy(CType(Values, UInt32()), FirstStart, FirstItems, 0, PairCount)
                        Array.Copy(CType(Values, UInt32()), SecondStart, SecondItems, 0, PairCount)
                        Dim Pairs(PairCount - 1) As String
                        For i As Integer = 0 To PairCount - 1
                            Pairs(i) = FirstItems(i) & PairDelimiter & SecondItems(i)
                        Next
                        Try
                            Return Join(Pairs, JoinSeparator)
                        Finally
                            Values = Nothing
                            FirstItems = Nothing
                            SecondItems = Nothing
                            Pairs = Nothing
                        End Try
                    Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                        ' RATIONAL and SRATIONAL share this branch by viewing the array as
                        ' Bruch().
                        Dim FirstItems As Bruch() = New Bruch(PairCount - 1) {}
                        Dim SecondItems As Bruch() = New Bruch(PairCount - 1) {}
                        Array.Copy(CType(Values, Bruch()), FirstStart, FirstItems, 0, PairCount)
                        Array.Copy(CType(Values, Bruch()), SecondStart, SecondItems, 0, PairCount)
                        Dim Pairs(PairCount - 1) As String
                        For i As Integer = 0 To PairCount - 1
                            Pairs(i) = FirstItems(i).ToString & PairDelimiter & SecondItems(i).ToString
                        Next
                        Try
                            Return Join(Pairs, JoinSeparator)
                        Finally
                            Values = Nothing
                            FirstItems = Nothing
                            SecondItems = Nothing
                            Pairs = Nothing
                        End Try
                    ' Any type not listed above, including one taken from an unparsed TypeSpec,
                    ' ends here.
                    Case Else
                        Throw New ApplicationException(My.Resources.Unsupported_format & _Resources(12))
                End Select
            End If
        End Function

        ''' <summary>
        ''' The search tests only odd byte positions from index 3, stepping by 2, and returns the
        ''' byte just before the first match. For data 00 00 07 05 and search value 5, the match is
        ''' at index 3 and the result is 7.
        ''' </summary>
        Private Function FindMakerNoteByte(ByVal MakerNotesTiffTag, ByVal StartValue) As Integer
            ' StartValue must be numeric. A value outside 0..255 fails in CByte below and is
            ' reported as item not found.
            If Not IsNumeric(MakerNotesTiffTag) OrElse Not IsNumeric(StartValue) Then Throw New ApplicationException(My.Resources.Invalid_value_in_command_parameter & _Resources(13))

            Dim MakerNoteTag As IFDTag = Nothing
            Dim SearchValue As Byte
            Try
                MakerNoteTag = _Parent.mv_ExifTranslateTags.Root.GetIFDByDef(IFDPos.MakerNotesIFD).Tag(CType(MakerNotesTiffTag, UShort))
                SearchValue = CByte(StartValue)
            Catch ex As Exception
                Throw New ApplicationException(My.Resources.Item_not_found & _Resources(10))
            End Try
            If MakerNoteTag Is Nothing Then Throw New ApplicationException(My.Resources.Item_not_found & _Resources(10))
            Dim BinLen As ULong = MakerNoteTag.Length
            ' An empty tag and a search without a hit both throw ApplicationException with a
            ' Nothing message.
            If BinLen = 0 Then Throw New ApplicationException(Nothing)
            Dim Data() As Byte = MakerNoteTag.Write2ByteArray
            ' Indices 0 to 2 and all even positions are never compared with SearchValue.
            For i As Integer = 3 To Data.GetUpperBound(0) Step 2
                If Data(i) = SearchValue Then
                    Return Data(i - 1)
                End If
            Next
            Throw New ApplicationException(Nothing)
        End Function

        ''' <summary>
        ''' The block is parsed only when the requested tag differs from the cached CanonTiffTag.
        ''' Repeated calls with the same tag read the existing CanonBlockSection.
        ''' </summary>
        Private Function GetCanonBlockValue(ByVal MakerNotesTiffTag, ByVal CanonValue) As Integer
            Try
                With _Parent.mv_ExifTranslateTags
                    ' A non-numeric tag fails in this conversion. The outer catch swallows that
                    ' and returns 0.
                    If .CanonTiffTag <> CType(MakerNotesTiffTag, UInt16) Then
                        Dim MakerNoteTag As IFDTag
                        Try
                            MakerNoteTag = .Root.GetIFDByDef(IFDPos.MakerNotesIFD).Tag(CType(MakerNotesTiffTag, UShort))
                            If MakerNoteTag Is Nothing Then Throw New ApplicationException(Nothing)
                            Dim BinLen As ULong = MakerNoteTag.Length
                            If BinLen = 0 Then Throw New ApplicationException(Nothing)
                        Catch ex As Exception
                            ' Lookup failures are rethrown with the not-found prefix plus the
                            ' inner message.
                            Throw New ApplicationException(My.Resources.Item_not_found & ex.Message)
                        End Try
                        ' Value must be an Integer() array. CanonTiffTag is set only after this
                        ' cast, so a failed cast does not mark the tag as cached.
                        Dim BlockData As Integer() = CType(MakerNoteTag.Value, Integer())
                        .CanonTiffTag = CType(MakerNotesTiffTag, UShort)
                        ' A fresh section replaces the keys of the previously parsed tag.
                        .CanonBlockSection = Nothing
                        .CanonBlockSection = New INI.Section
                        ' Layout as read here: BlockData(1) is the group count. Each group skips
                        ' two slots, then holds an entry count; each entry is a key, an item count
                        ' and the items. For [_,1,_,_,1,10,2,5,6], the group starts at i=4 with 1
                        ' entry: key "10", count 2, items at 7 and 8, giving "5!6".
                        Dim i As Integer = 2
                        For ii As Integer = 0 To BlockData(1) - 1
                            i += 2
                            For iii As Integer = 0 To BlockData(i) - 1
                                i += 1
                                Dim Parameter As String = BlockData(i).ToString
                                i += 1
                                Dim NrOfItems As Integer = BlockData(i)
                                Dim Items(NrOfItems - 1) As String
                                For iv As Integer = 0 To NrOfItems - 1
                                    i += 1
                                    Items(iv) = BlockData(i).ToString
                                Next
                                ' Items are joined with "!". A repeated parameter number
                                ' overwrites the earlier entry.
                                .CanonBlockSection.Key(Parameter) = Join(Items, "!")
                            Next
                            i += 1
                        Next
                    End If
                End With
                ' A non-numeric CanonValue is read as key"index. The part before the double quote
                ' names the key, and the part after selects one element of the stored value split
                ' on spaces.
                If Not IsNumeric(CanonValue) Then
                    Dim KeyParts() As String = Split(CType(CanonValue, String), """", -1, CompareMethod.Binary)
                    With _Parent.mv_ExifTranslateTags
                        If .CanonBlockSection.KeyExists(KeyParts(0)) Then
                            Dim ResultString As String = CType(.CanonBlockSection.Key(KeyParts(0)), INI.Key).Value
                            If Not String.IsNullOrEmpty(ResultString) Then
                                Dim Items() As String = ResultString.Split(CChar(" "))
                                ' A missing index part, or an index out of range, raises a
                                ' non-application exception, so the call returns 0.
                                Return CType(Items(CType(KeyParts(1), Integer)), Integer)
                            Else
                                Throw New ApplicationException(Nothing)
                            End If
                        Else
                            Throw New ApplicationException(Nothing)
                        End If
                    End With
                Else
                    With _Parent.mv_ExifTranslateTags
                        ' A numeric CanonValue returns the whole stored value converted to
                        ' Integer. A value that doesn't convert ends in the outer catch and
                        ' returns 0.
                        If .CanonBlockSection.KeyExists(CType(CanonValue, String)) Then
                            Return CType(CType(.CanonBlockSection.Key(CType(CanonValue, String)), INI.Key).Value, Integer)
                        Else
                            Throw New ApplicationException(Nothing)
                        End If
                    End With
                End If
            Catch appEx As ApplicationException
                ' Application exceptions propagate to the caller. Any other exception falls
                ' through to Return 0, so 0 also stands for a cast or index failure.
                Throw appEx
            Catch ex As Exception
                'NOP
            End Try
            Return 0
        End Function
    End Class
#End Region 'Private Classes

End Class
