Imports RenraRia.Devices
Imports RenraRia.Picture
Imports RenraRia.Localization
Imports RenraRia.Types

Partial Public Class BASICResult
    Implements ILocalizationResource

    Partial Private Class Token

#Region "BasicFunctions"

        ''' <summary>Try to fix a Fokus-Expose-Error.</summary>
        ''' <returns>Value if successful</returns>
        Private Function FokusExposeFix() As String
            ' Any member along the chain that turns out to be Nothing raises
            ' NullReferenceException, which is caught below and makes the whole result Nothing.
            Try
                'Parameter: FotoTag-Section | Item to fix | Fix-Prefix
                Dim s As INI.Section = _Parent.mv_ExifTranslateTags.DefFile(Child(0).Result(), True)
                s.INIType = INI.Typ.FixFoto
                Dim Prefix As String = Child(2).Result()
                ' Key returns Nothing, a single INI.Key or an INI.Key array, and each branch below
                ' handles one of these shapes.
                Dim Result As Object = s.Key(Prefix)
                If Result Is Nothing Then
                    ' No matching key, so the prefix argument itself comes back unchanged.
                    Return Child(2).Result
                ElseIf TypeOf Result Is INI.Key Then
                    Return CType(Result, INI.Key).Value
                ElseIf TypeOf Result Is INI.Key() Then
                    Dim Keys() As INI.Key = CType(Result, INI.Key())
                    ' The lens selection below only runs when there are two or more candidates:
                    ' none gives the prefix, one gives its value directly.
                    If Keys.Length = 0 Then Return Child(2).Result Else If Keys.Length = 1 Then Return Keys(0).Value
                    Dim KeysValues(Keys.Length - 1) As String
                    For i As Integer = 0 To KeysValues.GetUpperBound(0)
                        KeysValues(i) = CType(Keys.GetValue(i), INI.Key).Value
                    Next i : Keys = Nothing
                    ' Without an Exif IFD no camera data can choose between the candidates, so the
                    ' first candidate is returned.
                    Dim Blende As IFD = _Parent.mv_ExifTranslateTags.Root.GetIFDByDef(IFDPos.ExifIFD)
                    If Not Blende Is Nothing Then
                        Dim ReferenceTag As IFDTag = Nothing, ChipResult As Double = 0, ReferenceResult As Double = 0
                        ' If Prefix.Chip exists, its "|"-separated list replaces the candidates.
                        ' Prefix.Flibble holds the lower focal limits and Prefix.Flobble the upper
                        ' limits, and the same position in each list belongs together.
                        Dim KeyItem As INI.Key = s.Item(Prefix & ".Chip")
                        If Not KeyItem Is Nothing Then
                            KeysValues = KeyItem.Value.Split("|"c)
                            KeyItem = s.Item(Prefix & ".Flibble")
                            If Not KeyItem Is Nothing Then
                                Dim FlibbleKey() As String = KeyItem.Value.Split("|"c), FlobbleKey() As String
                                KeyItem = s.Item(Prefix & ".Flobble")
                                ' If Flobble is missing, each upper limit equals its lower one, so
                                ' only an exact focal length matches.
                                If KeyItem Is Nothing Then FlobbleKey = FlibbleKey Else FlobbleKey = KeyItem.Value.Split("|"c)
                                ReferenceTag = Blende.Tag(ExifTag.FocalLength)
                                If Not ReferenceTag Is Nothing Then
                                    Dim Ergebnis As New List(Of String)
                                    ' Both sides are rounded to one decimal. Example: Flibble
                                    ' "18|55", Flobble "55|200" and a focal length of 35 keep only
                                    ' position 0, which is then returned at once.
                                    ChipResult = Math.Round(CType(ReferenceTag.Value, Bruch).ToDouble, 1)
                                    For i As Integer = 0 To FlibbleKey.GetUpperBound(0)
                                        If Math.Round(Val(FlibbleKey(i)), 1) <= ChipResult AndAlso Math.Round(Val(FlobbleKey(i)), 1) >= ChipResult Then Ergebnis.Add(KeysValues(i))
                                    Next
                                    ' No range matches, so the prefix is returned. One match is
                                    ' the answer. With several matches, only those go on to the
                                    ' aperture test.
                                    If Ergebnis.Count = 0 Then Return Child(2).Result Else If Ergebnis.Count = 1 Then Return Ergebnis.Item(0) Else KeysValues = Ergebnis.ToArray()
                                End If
                            End If
                        End If
                        ReferenceTag = Blende.Tag(ExifTag.MaxApertureValue)
                        If Not ReferenceTag Is Nothing Then
                            ' MaxApertureValue is an APEX value, where f-number = 2^(AV/2); AV 5
                            ' gives 5.66, rounded to 5.7.
                            ReferenceResult = Math.Pow(2, (CType(ReferenceTag.Value, Bruch).ToDouble / 2)) : ReferenceResult = Math.Round(ReferenceResult, 1)
                        Else
                            ' Without MaxApertureValue, the FNumber tag is used as the f-number
                            ' directly.
                            ReferenceTag = Blende.Tag(ExifTag.FNumber)
                            If Not ReferenceTag Is Nothing Then ReferenceResult = Math.Round(CType(ReferenceTag.Value, Bruch).ToDouble, 1)
                        End If
                        ' Neither tag is present (or it is zero), so the first candidate is taken.
                        If ReferenceResult <= 0 Then Return KeysValues(0)
                        For i As Integer = 0 To KeysValues.GetUpperBound(0)
                            ' A candidate of the form "a-|-b" or "a/|/b" splits into two parts,
                            ' and only the second part is read. ChrW(8) is turned into "!" so that
                            ' it works as a number separator below.
                            Dim FixTag() As String = KeysValues(i).Replace("-", "/").Replace(ChrW(8), "!").Split(New String() {"/|/"}, StringSplitOptions.None)
                            If FixTag.Length >= 2 Then
                                ' Splitting on g, G, "." and "!" keeps only the digits before the
                                ' first separator, so "4G" and "4.5" both give 4.
                                Dim sValue() As String = FixTag(1).Split(New String() {"g", ".", "G", "!"}, StringSplitOptions.RemoveEmptyEntries)
                                Dim Value As Double = Math.Round(Val(sValue(0)), 1)
                                ' The first candidate whose value is at least the reference
                                ' aperture wins. With reference 3.5 and values 2 then 4, the
                                ' second is returned, so the order of the candidates matters.
                                If ReferenceResult <= Value Then Return KeysValues(i)
                            End If
                        Next
                    End If
                    'Kein Übereinstimmung
                    Return KeysValues(0)
                Else
                    ' Key returned some other type, so the prefix is returned.
                    Return Child(2).Result
                End If
            Catch ex As NullReferenceException
                Return Nothing
            End Try
        End Function

        ''' <summary>Compares single string 'Value' with a string array 'Values'.</summary>
        ''' <param name="Values">Specifical string to compare with string.</param>
        ''' <param name="Value">String to compare with the array.</param>
        ''' <returns>True if string is contained in the array, else false.</returns>
        Private Function CompareString(ByVal Values As String(), ByVal Value As String) As Boolean
            ' IndexOf uses default string equality, which is an exact and case-sensitive match.
            If Values Is Nothing Then Return False
            Return Array.IndexOf(Of String)(Values, Value) > -1
        End Function
        ''' <summary>Compares single string 'Value' with a string array 'Values' case-insensitive.</summary>
        ''' <param name="Values">Specifical string to compare with string.</param>
        ''' <param name="Value">String to compare with the array.</param>
        ''' <returns>True if string is contained in the array, else false.</returns>
        Private Function CompareStringInsensitive(ByVal Values As String(), ByVal Value As String) As Boolean
            If Values Is Nothing Then Return False
            ' Clone returns the same string instance. ToLower follows the current culture, and a
            ' Nothing Value or a Nothing array element raises NullReferenceException here.
            Value = CStr(Value.Clone()).ToLower()
            Return Array.FindIndex(Of String)(Values, Function(Item As String) Item.ToLower() = Value) > -1
        End Function

        ''' <summary>Build a Nikon MakerNote key ...</summary>
        ''' <returns>Result if found, else Nothing.</returns>
        Private Function MakerNoteNikonKey() As String
            ' The loop body ends with Exit While, so it runs at most once and works like a single
            ' If block.
            Dim MakerNotes As IFD = _Parent.mv_ExifTranslateTags.Root.GetIFDByDef(IFDPos.MakerNotesIFD)
            While Not MakerNotes Is Nothing
                Dim ByteOrder As Convert
                ' Per TIFF, "II" is little-endian; any other marker is read as big-endian.
                Select Case MakerNotes.ByteOrder
                    Case "II" : ByteOrder = New IConvert()
                    Case Else : ByteOrder = New MConvert()
                End Select    'Check ByteOrder...
                Dim KeyTag As IFDTag = MakerNotes.Tag(6)
                ' Tag 6 must be exactly four UNDEFINED bytes, giving the starting 32-bit value.
                If Not KeyTag Is Nothing AndAlso KeyTag.Length = 4 AndAlso KeyTag.ValueType = TIFF_IFDType.UNDEFINED Then
                    Dim Key1 As UInteger = ByteOrder.getUInteger(KeyTag.Value, 0)
                    KeyTag = MakerNotes.Tag(93)
                    If Not KeyTag Is Nothing AndAlso KeyTag.Length = 4 AndAlso KeyTag.ValueType = TIFF_IFDType.UNDEFINED Then
                        ' Tag 93 (four bytes) is XORed into the value.
                        Key1 = Key1 Xor ByteOrder.getUInteger(KeyTag.Value, 0)
                        KeyTag = MakerNotes.Tag(7)
                        If Not KeyTag Is Nothing AndAlso KeyTag.Length = 3 AndAlso KeyTag.ValueType = TIFF_IFDType.UNDEFINED Then
                            Dim tmp() As Byte = CType(KeyTag.Value, Byte())
                            ' ReDim Preserve creates a new four-byte array with a zero in the last
                            ' slot, so the tag's own three-byte value stays unchanged.
                            ReDim Preserve tmp(3)
                            ' UInteger.MaxValue minus x is the bitwise complement of x, so the
                            ' padded tag 7 is inverted before the XOR.
                            Key1 = Key1 Xor (UInteger.MaxValue - ByteOrder.getUInteger(tmp, 0))
                            ' The UInteger becomes its decimal text through the String return
                            ' type.
                            Return Key1
                        End If
                    End If
                End If : Exit While
            End While
            ' Reached whenever there is no maker-note IFD, or any of tags 6, 93 or 7 is missing or
            ' has the wrong size or type.
            Return Nothing
        End Function

        ''' <summary> Converts a decimal value to a fraction value.</summary>
        ''' <returns>Fraction string in valid syntax.</returns>
        Private Function ConvertToFraction(ByVal value As Object) As String
            ' Values that cannot convert to Double throw InvalidCastException to the caller.
            Dim fraction As Double = CType(value, Double)
            Select Case fraction
                Case 0
                    ' Zero gets resource text 50 instead of a fraction.
                    Return _Resources(50)
                Case Is > 1
                    ' Above one second it shows seconds to one decimal plus a double quote: 2.54
                    ' becomes 2.5".
                    Dim ergebnis As Double = Math.Round(fraction, 1) : Return ergebnis.ToString & """"
                Case Else
                    ' Math.Round rounds halves to even: 0.004 gives 1/250, 0.3 gives 1/3, and 0.4
                    ' gives 1/2 because 2.5 rounds to 2. Exactly 1 gives 1/1.
                    Dim ergebnis As Double = Math.Round(1 / fraction, 0)
                    Return "1/" & ergebnis.ToString
            End Select
        End Function

        Private Function GetAFDataRect(ByVal Value As UInteger) As String
            Dim AFAreas() As RenraRia.Picture.Tiff.AFData = _Parent.mv_ExifTranslateTags.Root.GetAFData
            If Not AFAreas Is Nothing Then
                ' The Return inside the loop means only the first AF area is ever formatted; an
                ' empty array skips the loop and yields Nothing.
                For i As Integer = 0 To AFAreas.Length - 1
                    Return String.Format(_Resources(5), AFAreas(i).AFCenter.X, AFAreas(i).AFCenter.Y, AFAreas(i).AFSize.Width, AFAreas(i).AFSize.Height)
                Next i
            End If
            Return Nothing
        End Function

#End Region

        ''' <summary>Get a MakerNote Preview.</summary>
        ''' <param name="Tag">Preview Tag</param>
        ''' <param name="Header">Header-Size</param>
        ''' <param name="Cmp">Previews-Length</param>
        ''' <returns>previews if found, else Nothing.</returns>
        Private Function MakerNotePreview(ByVal Tag As UShort, ByVal Header As Integer, ByVal Cmp As Integer) As String
            ' The tag is looked up in the maker notes of the current picture's root.
            Dim PreviewTag As IFDTag = _Parent.mv_ExifTranslateTags.Root.MakerNotes.IFD.Tag(Tag), OffsetArray() As UShort, Thumb As String, _
            Offset As Integer
            If PreviewTag Is Nothing Then Return Nothing
            Dim previewdata() As Byte = CType(PreviewTag.Value, Byte()), _
            c As Convert = New IConvert : Dim Len1 As Integer = c.getShort(previewdata, 0)
            ' Counts above 173 are rejected outright.
            If Len1 > 173 Then Return Nothing
            ' The count is clipped to what the bytes hold: 20 bytes allow at most (20-4)/2 = 8
            ' entries.
            If previewdata.Length < (Len1 << 1) + 4 Then Len1 = (previewdata.Length - 4) >> 1
            If Len1 < 1 Then Return Nothing
            ReDim OffsetArray(Len1 - 1) : Offset = -1
            ' getUShortArray replaces the array allocated by the ReDim above.
            OffsetArray = c.getUShortArray(previewdata, 4, Len1)
            ' Entries form (id, offset) pairs; the offset follows the first id equal to Header.
            For i As Integer = 0 To OffsetArray.GetUpperBound(0) Step 2
                If OffsetArray(i) = Header Then
                    Offset = OffsetArray(i + 1) : Exit For
                End If
            Next
            If Offset <= -1 Then Return Nothing
            Try
                ' Cmp bytes from Offset are decoded in the system code page. A range beyond the
                ' data throws, and the Catch turns that into Nothing.
                Thumb = Text.Encoding.Default.GetString(previewdata, Offset, Cmp)
            Catch
                Return Nothing
            End Try : Return Thumb
        End Function

        ''' <summary>Convert Exif-Tag Value to UNICODE-String.</summary>
        ''' <param name="Value">Exif-Tag Value</param>
        ''' <returns>Unicode-String if successful</returns>
        Private Function UnicodeTranslate(ByVal Value As String, ByVal Enc As Integer) As String
            Select Case Value
                ' VB string comparison treats Nothing as an empty string, so an empty Value also
                ' returns Nothing here.
                Case Nothing : Return Nothing
                Case Else
                    Select Case Enc
                        Case 0  'UNDEFINED
                            ' UNDEFINED text only loses its ChrW(1) characters.
                            Return Value.Replace(ChrW(1), String.Empty)
                        Case 1, 8  'ASCII / JIS
                            ' Each character goes back to its system code page byte and the bytes
                            ' are read again as UTF-8, recovering UTF-8 text that was read byte by
                            ' byte.
                            Return Text.Encoding.UTF8.GetString(Text.Encoding.Default.GetBytes(Value))
                        Case 2, 16  'UNICODE
                            ' UTF-16 byte order follows the maker notes' marker: "II" means
                            ' little-endian, otherwise big-endian.
                            Select Case _Parent.mv_ExifTranslateTags.Root.MakerNotes.ByteOrder
                                Case "II" : Return Text.Encoding.Unicode.GetString(Text.Encoding.Default.GetBytes(Value))
                                Case Else : Return Text.Encoding.BigEndianUnicode.GetString(Text.Encoding.Default.GetBytes(Value))
                            End Select
                        Case Else
                            Return Value
                    End Select
            End Select
        End Function

        ''' <summary>Translate！and ！TranslateDate Token.</summary>
        ''' <returns>Date-String if successful</returns>
        Private Function TranslateDate() As String
            Dim iMonth As String, iDay As String
            Dim Value As String = Child(0).Result()
            ' Mid is 1-based: in "2020:03:15 14:05:09" the month is "03" at position 6 and the day
            ' is "15" at position 9; the time uses positions 12, 15 and 18.
            iMonth = Mid(Value, 6, 2) : iDay = Mid(Value, 9, 2)
            ' Text that cannot be parsed is returned in parentheses rather than throwing.
            If Not IsNumeric(iMonth) OrElse Not IsNumeric(iDay) Then Return "(" & Value & ")"
            ' Blank dates such as "0000:00:00" have a zero month or day and end up here.
            If CLng(iMonth) = 0 OrElse CLng(iDay) = 0 Then Return "(" & Value & ")"
            ' Longer than 11 characters means a time part follows the date and is added in hours,
            ' minutes and seconds.
            If Len(Value) > 11 Then
                Dim iYear As Integer = CInt(Left(Value, 4))
                Dim x As Date = DateSerial(iYear, CInt(iMonth), CInt(iDay))
                x = x.AddHours(CInt(Mid(Value, 12, 2)))
                x = x.AddMinutes(CInt(Mid(Value, 15, 2)))
                x = x.AddSeconds(CInt(Mid(Value, 18, 2)))
                ' GeneralDate uses the current culture's short date and long time pattern.
                Return FormatDateTime(x, DateFormat.GeneralDate)
            Else
                Return FormatDateTime(DateSerial(CInt(Left(Value, 4)), CInt(iMonth), CInt(iDay)), DateFormat.GeneralDate)
            End If
        End Function

        ''' <summary>Translate！TranslateSeparateTag Token.</summary>
        ''' <returns>new Value if successful, else Value.</returns>
        Private Function TranslateSeparateTag() As String
            Dim Value As String = Child(0).Result()
            ' The position argument is converted implicitly to Integer.
            Dim TagPos As Integer = Child(2).Result
            Dim Length As Integer = Value.Length

            Select Case True
                Case Length = 0 : Return ""
                Case Else
                    ' ChrW(1) separates the two parts: for "abc" & ChrW(1) & "def", position 1
                    ' gives "abc" and position 2 gives "def".
                    Dim tmp() As String = Split(Value, ChrW(1))
                    Select Case TagPos
                        Case 1
                            ' A first part of "!" counts as empty.
                            If tmp(0) = "!" Then Return "" Else Return tmp(0)
                        Case 2
                            ' Without a separator there is no second part, so position 2 yields
                            ' "".
                            If tmp.GetUpperBound(0) > 0 Then Return tmp(1) Else Return ""
                        Case Else : Return ""
                    End Select
            End Select
        End Function

        ''' <summary>Build a new Key from a Filename.</summary>
        ''' <returns>Key text from the image tags if found, else the decoded Filename.</returns>
        Private Function getKey(ByVal FileName As String) As String
            Dim KeyBytes() As Byte = Nothing
            ' Only info names starting with 180502 read a key from a tag; each listed name picks
            ' one byte-valued tag.
            If _Parent._Info.Name.StartsWith("180502") Then
                Dim TagIFD As UNI_IFD = _Parent._IFD
                Select Case _Parent._Info.Name
                    ' TryCast leaves KeyBytes Nothing when the value is not a byte array, and then
                    ' the file name is used instead.
                    Case "180502-07", "180502-04" : KeyBytes = TryCast(TagIFD.Tag(40093).Value, Byte())
                    Case "180502-01" : KeyBytes = TryCast(TagIFD.Tag(40092).Value, Byte())
                    Case "180502-02" : KeyBytes = TryCast(TagIFD.Tag(40094).Value, Byte())
                    Case "180502-03" : KeyBytes = TryCast(TagIFD.Tag(40095).Value, Byte())
                    Case "180502-06" : KeyBytes = TryCast(TagIFD.Tag(40091).Value, Byte())
                End Select
                ' Tag bytes are decoded as UTF-16 little-endian before going through
                ' TextExtension.ASCIIZ.
                If Not KeyBytes Is Nothing Then Return TextExtension.ASCIIZ(System.Text.Encoding.Unicode.GetString(KeyBytes))
                TagIFD = Nothing
            End If
            ' InStr is 1-based and returns 0 when there is no ChrW(1).
            Dim SeparatorPos As Integer = InStr(FileName, ChrW(1), CompareMethod.Binary)
            ReDim KeyBytes(FileName.Length - 1)
            For i As Integer = 0 To FileName.Length - 1
                ' Asc maps each character to its code-page value, turning the string back into raw
                ' bytes.
                KeyBytes(i) = CByte(Asc(FileName(i)))
            Next
            ' An odd separator position selects big-endian UTF-16. Position 2, or no separator
            ' (0), selects little-endian.
            If (SeparatorPos And 1) = 1 Then
                Return TextExtension.ASCIIZ(System.Text.Encoding.BigEndianUnicode.GetString(KeyBytes))
            Else
                Return TextExtension.ASCIIZ(System.Text.Encoding.Unicode.GetString(KeyBytes))
            End If
        End Function

        ''' <summary>Translate！FlashProSyn Token.</summary>
        ''' <returns>Flash-String</returns>
        Private Function translateFloProSy() As String
            ' Child(0).Value is used here rather than Result.
            Return RenraRia.Picture.Picture.ConvertFlashToString(CInt(Child(0).Value))
        End Function

        ''' <summary>Translate！TransDef Token.</summary>
        ''' <returns>Results of every second child token.</returns>
        Private Function TranslateDefault() As String()
            Try
                ' (Count-1)>>1 is the upper bound. With 5 children it is 2, so children 0, 2 and 4
                ' fill three slots, and children at odd positions are skipped. With no children it
                ' is -1, giving an empty array.
                Dim tmp(CInt(Child.Count - 1) >> 1) As String, r As Integer = 0
                For i As Integer = 0 To CInt(Child.Count - 1) Step 2 : tmp(r) = Child(i).Result : r += 1 : Next : Return tmp
            Catch ex As Exception
                ' Any failure gives an empty array instead of partial results.
                Return New String() {}
            End Try
        End Function

#Region "BetterFunctions"

        ''' <summary>Translate！TransBits Token.</summary>
        ''' <returns>New String with the translations for the bits</returns>
        Private Function Trans2Bits() As String
            Dim result As String, Flags As Integer, Value As Object
            Dim BitValues() As String, BitNames() As String, DefaultValue As String
            Try
                Value = Child(0).Result()
                ' Children 0, 2, 4 and 6 hold the value, the bit masks, the matching names and the
                ' default text.
                BitValues = CType(Child(2).Result(), String())
                BitNames = CType(Child(4).Result(), String())
                DefaultValue = CStr(Child(6).Result())
                result = ""
                ' Non-numeric values get resource text 6.
                If Not IsNumeric(Value) Then Return _Resources(6)
                Flags = CInt(Value)
                For i As Integer = 0 To BitValues.GetUpperBound(0)
                    ' Every mask that overlaps Flags adds its name: Flags 5 with masks 1, 2, 4 and
                    ' names A, B, C gives ", A, C".
                    If (Flags And CInt(BitValues(i))) <> 0 Then result &= ", " & BitNames(i)
                Next
                ' Mid(…, 3) drops the leading ", ", so the result becomes "A, C"; no set bit gives
                ' the default text.
                If result.Length > 0 Then Return Mid(result, 3) Else Return DefaultValue
            Catch ex As Exception
                ' Cast or index errors, such as fewer names than masks, are reported as resource
                ' text 7 plus the message.
                Return _Resources(7) & ": " & ex.Message
            End Try
        End Function

        ''' <summary>Translate！GetValue Token.</summary>
        ''' <returns>Value of the matching key, else the default value.</returns>
        Private Function getValue() As String
            Dim Values() As String, Keys() As String, DefaultValue As String
            Dim aTerm As String = Child(0).Result()
            Keys = CType(Child(2).Result(), String())
            Values = CType(Child(4).Result(), String())
            DefaultValue = Nothing
            Try
                ' The default is optional: a missing seventh child is swallowed and leaves
                ' Nothing.
                DefaultValue = CStr(Child(6).Result())
            Catch
            End Try
            ' Keys and values pair by position, so lists of different lengths give resource text
            ' 8.
            If Values.Length <> Keys.Length Then Return _Resources(8)
            For i As Integer = 0 To Keys.GetUpperBound(0)
                ' The first equal key wins, so a duplicate key later in the list is never reached.
                If aTerm = Keys(i) Then Return Values(i)
            Next
            Return DefaultValue
        End Function

#End Region

    End Class

End Class
