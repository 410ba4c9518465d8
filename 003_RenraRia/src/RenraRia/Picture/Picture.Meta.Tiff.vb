' Reads and writes the entries of one TIFF image file directory (IFD) directly inside the byte
' array held by the root SmartTIFF object. Each directory is a 2-byte entry count, then 12-byte
' entries (tag, type, count, value-or-offset), then a 4-byte offset to the next directory.
' CalcOffsetOfTag finds an entry's absolute position, and every accessor routes through it into
' ReadData or WriteData. Those methods decode or encode the value with the root's byte-order-aware
' converter. Values of up to 4 bytes sit in the entry itself; longer ones are reached through the
' stored offset plus _ReadOffset. Writes change the shared array in place and never move or resize
' out-of-line data.
Imports System.Text

Namespace RenraRia.Picture
Partial Public Class SmartTIFF
    Inherits SmartTIFFElement
    Implements MetaPicture
    Implements UNI_Tiff

    ''' <summary>
    ''' One directory inside a TIFF structure, holding its start position, its entry count and the
    ''' offset of the directory that follows it.
    ''' </summary>
    Public Class SmartIFD
        Inherits SmartTIFFElement
        Implements UNI_IFD

        ''' <summary>
        ''' Offset is the directory position as stored in the file; ReadOffset is added to it and to
        ''' every stored offset to get an index into the root array. TiffRoot may be the SmartTIFF
        ''' itself or another SmartIFD, because Child and ReadData pass Me.
        ''' </summary>
        Public Sub New(ByVal TiffRoot As SmartTIFFElement, ByVal Offset As Integer, ByVal ReadOffset As Integer)
            _Parent = TiffRoot
            _Root = TiffRoot.Root
            _StartOffset = Offset
            _ReadOffset = ReadOffset
            '
            Dim TmpArray As Byte() = _Parent.Root._Array
            ' The array and the converter come from the root, so every directory of one file
            ' shares the same buffer and byte order.
            _Convert = _Parent.Root._Convert
            '
            _TagCount = _Convert.getUShort(TmpArray, Offset + ReadOffset)
            ' Rejects counts above 1024 entries, so that a misread offset cannot produce a huge
            ' scan. Child relies on this throw and catches it.
            If (_TagCount > &H400) Then Throw New ApplicationException("Wrong tag count value: " & _TagCount.ToString)
            '
            Try
                ' Skips the count word and all 12-byte entries to reach the next-directory
                ' pointer. For example, 3 entries give 2 + 36 = 38 bytes past the start.
                Offset += (2 + _TagCount * 12)
                _ChildOffset = _Convert.getInteger(TmpArray, Offset + ReadOffset)
            Catch ex As Exception
                ' If the pointer lies beyond the array, the read fails and the directory is
                ' treated as the last one, since ChildExists tests for a value above zero.
                _ChildOffset = 0
            End Try
        End Sub

        ' IFD interface .................................................................................
        Public ReadOnly Property Count() As Integer Implements UNI_IFD.Count
            Get
                ' Number of entries as read from the directory header in the constructor, not a
                ' count of tags that were looked up or decoded.
                Return _TagCount
            End Get
        End Property
        ''' <summary>
        ''' Returns the SmartTIFF that owns the shared byte array, taken from the parent at
        ''' construction.
        ''' </summary>
        Public Overrides Function Root() As SmartTIFF
            Return _Root
        End Function
        ' Gibt den Aufbau des TIFF zurück "Little Endian" oder "Big Endian"
        Public Overrides Function ByteOrder() As String
            ' Delegates up the parent chain, so every nested directory reports the byte order of
            ' the root file.
            Return _Parent.ByteOrder
        End Function
        ''' <summary>
        ''' Returns the absolute array index of the 12-byte entry whose tag equals TagNr, or -1 when
        ''' TagNr is negative or not present.
        ''' </summary>
        Public Function CalcOffsetOfTag(ByVal TagNr As Integer) As Integer Implements UNI_IFD.CalcOffsetOfTag
            If (TagNr < 0) Then Return -1
            '
            Static LastLookedForTagNr As Integer = -1
            Static LastLookedForTagOffset As Integer = -1
            ' Only a hit updates the cache, so a repeated query for the same tag returns at once.
            ' A miss is always rescanned.
            If TagNr = LastLookedForTagNr Then Return LastLookedForTagOffset
            '
            Dim Offset As Integer = _StartOffset + 2 + _ReadOffset
            Dim Target As Byte() = _Root._Array
            ' Linear scan over exactly _TagCount entries; the result is the index of the first
            ' matching entry.
            For cnt As Integer = 0 To _TagCount - 1
                ' Compares the first two bytes of each entry, the tag number, against TagNr.
                If _Convert.getShort(Target, Offset) = TagNr Then
                    LastLookedForTagNr = TagNr
                    LastLookedForTagOffset = Offset
                    Return Offset
                End If
                '
                Offset += 12
            Next cnt
            '
            Return -1
        End Function
        ''' <summary>
        ''' Encodes Value into the existing entry at offset in Target, using the entry's stored
        ''' count as the capacity. BaseOffset is added to the write position so part of a value can
        ''' be overwritten. Throws IndexOutOfRangeException when the data would exceed the capacity,
        ''' and NotSupportedException for unhandled types.
        ''' </summary>
        Public Sub WriteData(ByVal Target As Byte(), ByVal offset As Integer, ByVal Type As Picture.TIFF_IFDType, ByVal Value As Object, Optional ByVal BaseOffset As Integer = 0) Implements UNI_IFD.WriteData
            Dim _Count As Integer
            '
            ' Zuerst den Offset ermitteln:
            ' Was steht im "Count", gibt es ein Längenfeld?
            Dim encount As Integer = _Convert.getInteger(Target, offset + 4)      ' gibt an, wie oft ein Tag vorkommt?
            ' Passing Nothing returns after only reading the stored count, so nothing is written.
            If (Value Is Nothing) Then Exit Sub   ' wenn wir nur den Offset suchen, übergeben wir Nothing
            '
            ' Was soll genau geschrieben werden?
            If (TypeOf Value Is String()) Then
                ' A string array is joined without separators and then handled as one string. For
                ' example, {"ab","c"} becomes "abc" with a count of 4, including the terminator.
                Value = String.Join("", CType(Value, String()))
                ' The count includes one extra element for the terminating zero of a TIFF ASCII
                ' value.
                _Count = CStr(Value).Length + 1
            ElseIf (TypeOf Value Is Array) Then
                ' For arrays, the count is the number of elements. An empty array writes nothing.
                _Count = CType(Value, Array).Length
                Select Case _Count
                    Case 0 : Exit Sub
                    ' A one-element array is unwrapped, so the scalar branches below handle it.
                    Case 1 : Value = CType(Value, Array).GetValue(0)
                End Select
            ElseIf (TypeOf Value Is String) Then
                ' A plain string counts its characters plus one for the terminating zero.
                _Count = CType(Value, String).Length + 1
            Else
                ' Any other scalar counts as a single element.
                _Count = 1
            End If
            '
            Select Case Type
                ' One byte per element: up to four elements live inside the entry's 4-byte value
                ' field, more are stored out of line.
                Case Picture.TIFF_IFDType.BYTE, Picture.TIFF_IFDType.UNDEFINED
                    ' The write is allowed if it fits the stored count, or if it fits the 4 inline
                    ' bytes. For example, BaseOffset 1 and 2 bytes gives 3, which passes even when
                    ' the stored count is 1.
                    If (BaseOffset + _Count <= encount) Or (BaseOffset + _Count <= 4) Then
                        ' BYTE Type benötigt 1 Byte
                        Select Case encount
                            ' A stored count of 1 to 4 means the bytes sit in the entry at offset
                            ' + 8.
                            Case 1, 2, 3, 4
                                ' Die Daten passen in das Feld selbst.
                                If (_Count = 1) Then
                                    ' A single byte goes at the value field plus BaseOffset.
                                    Target(offset + 8 + BaseOffset) = CByte(Value)
                                ElseIf (TypeOf Value Is Byte()) Then
                                    _Convert.setByteArray(Target, offset + 8 + BaseOffset, CType(Value, Byte()), _Count)
                                ElseIf (TypeOf Value Is String) Then
                                    Convert.setString(Target, offset + 8 + BaseOffset, CStr(Value))
                                Else
                                    ' Any other array is copied element by element, each converted
                                    ' with CByte, starting at the first byte of the value field.
                                    Dim va As System.Array = (Value)
                                    Dim VO As Integer = offset + 8
                                    For IX As Integer = 0 To _Count - 1
                                        Target(VO) = CByte(va.GetValue(IX))
                                        VO += 1
                                    Next
                                    va = Nothing
                                End If
                                '
                                If (BaseOffset + _Count > encount) Then
                                    ' When an inline write reaches beyond the old count, the count
                                    ' field at offset + 4 is raised to BaseOffset + _Count. For
                                    ' example, count 2 with 3 bytes written from 0 becomes 3.
                                    _Convert.setInteger(Target, offset + 4, BaseOffset + _Count)
                                End If
                            ' Larger counts mean the value field holds a file-relative offset.
                            ' Adding _ReadOffset gives the data position in the same array.
                            Case Else
                                ' Daten können irgendwo im Array stehen. Referenziert!!!
                                offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                                '
                                If (_Count = 1) Then
                                    ' Out-of-line writes never change the count field, so they are
                                    ' limited to the space the file already reserved.
                                    Target(offset + BaseOffset) = CByte(Value)
                                ElseIf (TypeOf Value Is Byte()) Then
                                    _Convert.setByteArray(Target, offset + BaseOffset, CType(Value, Byte()), _Count)
                                ElseIf (TypeOf Value Is String) Then
                                    Convert.setString(Target, offset + BaseOffset, CStr(Value))
                                Else
                                    ' Elements are written from the start of the out-of-line data;
                                    ' BaseOffset is not added on this path.
                                    Dim va As System.Array = (Value)
                                    For IX As Integer = 0 To _Count - 1
                                        Target(offset) = CByte(va.GetValue(IX))
                                        offset += 1
                                    Next
                                    va = Nothing
                                End If
                        End Select
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If

                ' ASCII values are written with a terminating zero; the string's own length
                ' decides the count.
                Case Picture.TIFF_IFDType.ASCIIZ
                    ' Appends the terminator here, so _Count becomes the character count plus one.
                    ' For example, "AB" gives 3.
                    Dim OriginalString As String = CStr(Value) + Chr(0)
                    _Count = OriginalString.Length

                    ' Besides fitting the stored count, a string of up to 3 bytes including the
                    ' terminator is also accepted.
                    If (BaseOffset + _Count <= encount) Or (BaseOffset + _Count <= 3) Then
                        ' Inline storage is chosen by the stored count, not by the new string's
                        ' length.
                        Select Case encount
                            Case 1, 2, 3, 4
                                ' Wenn der Text kürzer ist als 4 Byte, dann befindet sich der Text direkt im Feld.
                                Convert.setString(Target, offset + 8 + BaseOffset, OriginalString)
                                '
                                If (BaseOffset + _Count > encount) Then
                                    _Convert.setInteger(Target, offset + 4, BaseOffset + _Count)
                                End If
                            ' Long strings overwrite the referenced area from its start;
                            ' BaseOffset is not applied on this path.
                            Case Else
                                ' Wenn der Text selbst länger als 4 überschreitet, dann wird hier nur der Offset gespeichert.
                                ' Daten können irgendwo im Array stehen. Referenziert!!!
                                offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                                '
                                Convert.setString(Target, offset, OriginalString)
                        End Select
                    Else
                        ' A string longer than the stored count cannot be written, because the
                        ' data is never relocated.
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If

                ' Two bytes per element: one or two values fit in the 4-byte value field.
                Case Picture.TIFF_IFDType.SHORT
                    ' The inline fallback allows up to two elements when the stored count is
                    ' smaller.
                    If (BaseOffset + _Count <= encount) Or (BaseOffset + _Count <= 2) Then
                        Select Case encount
                            ' Stored counts of 1 or 2 mean the values are inline at offset + 8.
                            Case 1, 2
                                ' SHORT Type benötigt 2 Byte
                                ' Wenn die Daten noch in diesen Bereich passen, dann dürfen wir die Daten da reinpacken.
                                ' Int16 ist im Strring C# kompatibel char = short und ist 16 Bit.
                                If (_Count = 1) Then
                                    _Convert.setUShort(Target, offset + 8 + BaseOffset, CType(Value, UShort))
                                ElseIf (TypeOf Value Is UShort()) Then
                                    _Convert.setUShortArray(Target, offset + 8 + BaseOffset, CType(Value, UShort()), _Count)
                                Else
                                    Dim va As System.Array = (Value)
                                    Dim VO As Integer = offset + 8
                                    For IX As Integer = 0 To _Count - 1
                                        _Convert.setUShort(Target, VO, CUShort(va.GetValue(IX)))

                                        VO += 2
                                    Next
                                    va = Nothing
                                End If
                                '
                                If (BaseOffset + _Count > encount) Then
                                    ' The count field is enlarged when the inline write extends
                                    ' past the old element count.
                                    _Convert.setInteger(Target, offset + 4, BaseOffset + _Count)
                                End If
                            Case Else
                                ' Three or more shorts are out of line, at the stored offset plus
                                ' _ReadOffset.
                                offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                                '
                                ' SHORT Type benötigt 2 Byte 
                                If (_Count = 1) Then
                                    _Convert.setUShort(Target, offset + BaseOffset, CType(Value, UShort))
                                ElseIf (TypeOf Value Is UShort()) Then
                                    _Convert.setUShortArray(Target, offset + BaseOffset, CType(Value, UShort()), _Count)
                                Else
                                    Dim va As System.Array = (Value)
                                    For IX As Integer = 0 To _Count - 1
                                        _Convert.setUShort(Target, offset, CUShort(va.GetValue(IX)))
                                        '
                                        offset += 2
                                    Next
                                    va = Nothing
                                End If
                        End Select
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If
                ' Four bytes per element: only a count of 1 fits inline.
                Case Picture.TIFF_IFDType.LONG
                    ' Apart from the stored count, only a single value is accepted.
                    If (BaseOffset + _Count <= encount) Or (BaseOffset + _Count <= 1) Then
                        ' LONG Type (UInt32) benötigt 4 Byte
                        Select Case encount
                            Case 1
                                ' A single inline LONG is written at the value field; BaseOffset
                                ' and the count field are not touched on this path.
                                _Convert.setUInteger(Target, offset + 8, Value)
                            ' Several LONGs are out of line at the stored offset plus _ReadOffset.
                            Case Else
                                offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                                '
                                ' LONG Type (UInt32) benötigt 4 Byte
                                If (_Count = 1) Then
                                    _Convert.setUInteger(Target, offset + BaseOffset, Value)
                                ElseIf (TypeOf Value Is UInteger()) Then
                                    _Convert.setUIntegerArray(Target, offset + BaseOffset, CType(Value, UInteger()), _Count)
                                Else
                                    Dim va As System.Array = (Value)
                                    For IX As Integer = 0 To _Count - 1
                                        _Convert.setUInteger(Target, offset, CType(va.GetValue(IX), UInteger))
                                        '
                                        offset += 4
                                    Next
                                    va = Nothing
                                End If
                        End Select
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If
                ' Each rational is two 4-byte unsigned integers, numerator then denominator. They
                ' never fit inline, so the data is always out of line.
                Case Picture.TIFF_IFDType.RATIONAL
                    ' No inline fallback here: the element count must fit the stored count. For a
                    ' string value, _Count is its character count plus one.
                    If (BaseOffset + _Count <= encount) Then
                        ' The value field is always a pointer for rationals.
                        offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                        '
                        If (Value Is Nothing) Then Exit Sub
                        If (TypeOf Value Is String) Then
                            ' A string is split on spaces, and each token is parsed as a fraction.
                            Dim SplitText As String() = (CType(Value, String)).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                            If (SplitText.Length > 0) Then
                                Dim ffff As List(Of Types.Bruch_UINT) = New List(Of Types.Bruch_UINT)
                                Dim ff As Types.Bruch_UINT = Nothing
                                For xx As Integer = 0 To SplitText.GetUpperBound(0)
                                    ' Tokens that fail Bruch.TryParse are dropped without error,
                                    ' so "1/2 x 3/4" writes two rationals.
                                    If (Types.Bruch.TryParse(SplitText(xx), ff)) Then ffff.Add(ff)
                                Next
                                If (ffff.Count > 0) Then
                                    Value = ffff.ToArray()
                                    ' Parsed fractions are written through the shared array loop
                                    ' below. If no token parses, nothing is written.
                                    GoTo WriteRationals
                                End If
                            End If
                        ElseIf (TypeOf Value Is Types.Bruch_UINT) Then
                            ' A single fraction writes 8 bytes at the data start plus BaseOffset.
                            With CType(Value, Types.Bruch_UINT)
                                _Convert.setUInteger(Target, offset + BaseOffset, .Numerator)
                                _Convert.setUInteger(Target, offset + BaseOffset + 4, .Denominator)
                            End With
                        ElseIf (TypeOf Value Is Types.Bruch_UINT()) Then
' Shared target of the string and array paths: writes each fraction as 8 consecutive bytes.
WriteRationals:
                            ' BaseOffset is a byte displacement added once to the start, not an
                            ' element index.
                            offset += BaseOffset
                            For Each Rational As Types.Bruch_UINT In CType(Value, Types.Bruch_UINT())
                                _Convert.setUInteger(Target, offset, Rational.Numerator)
                                offset += 4
                                _Convert.setUInteger(Target, offset, Rational.Denominator)
                                offset += 4
                            Next
                        ElseIf (TypeOf Value Is Array) Then
                            ' Arrays of other element types are converted one element at a time
                            ' through Bruch.TryParse. Elements that fail are skipped, so the
                            ' written values shift up.
                            Dim ffff As List(Of Types.Bruch_UINT) = New List(Of Types.Bruch_UINT)
                            Dim va As System.Array = (Value)
                            Dim ff As Types.Bruch_UINT = Nothing
                            For xx As Integer = 0 To _Count - 1
                                ' Only the first _Count elements are examined; _Count here equals
                                ' the array length.
                                If (Types.Bruch.TryParse(va.GetValue(xx), ff)) Then ffff.Add(ff)
                            Next
                            va = Nothing
                            If (ffff.Count > 0) Then
                                Value = ffff.ToArray()
                                GoTo WriteRationals
                            End If
                        Else
                            ' Any remaining scalar is parsed as one fraction. On failure nothing
                            ' is written and no error is raised.
                            Dim ff As Types.Bruch_UINT = Nothing
                            If (Types.Bruch.TryParse(Value, ff)) Then
                                _Convert.setUInteger(Target, offset + BaseOffset, ff.Numerator)
                                _Convert.setUInteger(Target, offset + BaseOffset + 4, ff.Denominator)
                            End If
                        End If
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If

                    ' SIGNED
                Case Picture.TIFF_IFDType.SBYTE
                    ' Signed bytes follow the same inline rule as BYTE: up to four elements fit
                    ' inline.
                    If (BaseOffset + _Count <= encount) Or (BaseOffset + _Count <= 4) Then
                        ' SBYTE Type benötigt 1 Byte
                        Select Case encount
                            ' Inline signed bytes start at offset + 8; the count field is raised
                            ' if the write extends past it.
                            Case 1, 2, 3, 4
                                If (_Count = 1) Then
                                    _Convert.setSByte(Target, offset + 8 + BaseOffset, CType(Value, SByte))
                                ElseIf (TypeOf Value Is SByte()) Then
                                    _Convert.setSByteArray(Target, offset + 8 + BaseOffset, CType(Value, SByte()), _Count)
                                Else
                                    Dim va As System.Array = (Value)
                                    Dim VO As Integer = offset + 8
                                    For IX As Integer = 0 To _Count - 1
                                        _Convert.setSByte(Target, VO, va.GetValue(IX))
                                        VO += 1
                                    Next
                                    va = Nothing
                                End If

                                If (BaseOffset + _Count > encount) Then
                                    _Convert.setInteger(Target, offset + 4, BaseOffset + _Count)
                                End If
                            Case Else
                                offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                                '
                                ' SBYTE Type benötigt 1 Byte
                                If (_Count = 1) Then
                                    _Convert.setSByte(Target, offset + BaseOffset, CType(Value, SByte))
                                ElseIf (TypeOf Value Is SByte()) Then
                                    _Convert.setSByteArray(Target, offset + BaseOffset, CType(Value, SByte()), _Count)
                                Else
                                    Dim va As System.Array = (Value)
                                    For IX As Integer = 0 To _Count - 1
                                        _Convert.setSByte(Target, offset, va.GetValue(IX))
                                        offset += 1
                                    Next
                                    va = Nothing
                                End If
                        End Select
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If
                ' Signed 16-bit values mirror SHORT: one or two fit inline, more are referenced.
                Case Picture.TIFF_IFDType.SSHORT
                    ' Same capacity rule as SHORT: the stored count, or at most two elements
                    ' inline.
                    If (BaseOffset + _Count <= encount) Or (BaseOffset + _Count <= 2) Then
                        Select Case encount
                            Case 1, 2
                                ' SSHORT Type benötigt 2 Byte
                                ' Wenn die Daten noch in diesen Bereich passen, dann dürfen wir die Daten da reinpacken.
                                ' Int16 ist im String C# kompatibel char = short und ist 16 Bit.
                                If (_Count = 1) Then
                                    _Convert.setShort(Target, offset + 8 + BaseOffset, CType(Value, Short))
                                ElseIf (TypeOf Value Is UShort()) Then
                                    _Convert.setShortArray(Target, offset + 8 + BaseOffset, CType(Value, Short()), _Count)
                                Else
                                    Dim va As System.Array = (Value)
                                    Dim VO As Integer = offset + 8
                                    For IX As Integer = 0 To _Count - 1
                                        _Convert.setShort(Target, VO, va.GetValue(IX))
                                        VO += 2
                                    Next
                                    va = Nothing
                                End If
                                '
                                If (BaseOffset + _Count > encount) Then
                                    _Convert.setInteger(Target, offset + 4, BaseOffset + _Count)
                                End If
                            Case Else
                                offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                                '
                                ' SSHORT Type benötigt 2 Byte 
                                If (_Count = 1) Then
                                    _Convert.setShort(Target, offset + BaseOffset, CType(Value, Short))
                                ElseIf (TypeOf Value Is UShort()) Then
                                    _Convert.setShortArray(Target, offset + BaseOffset, CType(Value, Short()), _Count)
                                Else
                                    Dim va As System.Array = (Value)
                                    For IX As Integer = 0 To _Count - 1
                                        _Convert.setShort(Target, offset, va.GetValue(IX))
                                        offset += 2
                                    Next
                                    va = Nothing
                                End If
                        End Select
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If
                ' Signed 32-bit values mirror LONG: only one fits inline.
                Case Picture.TIFF_IFDType.SLONG
                    If (BaseOffset + _Count <= encount) Or (BaseOffset + _Count <= 1) Then
                        ' SLONG Type (Int32) benötigt 4 Byte
                        Select Case encount
                            ' A single inline SLONG is written at the value field without
                            ' BaseOffset.
                            Case 1
                                _Convert.setInteger(Target, offset + 8, CType(Value, Integer))
                            Case Else
                                offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                                '
                                ' SLONG Type (Int32) benötigt 4 Byte
                                If (_Count = 1) Then
                                    _Convert.setInteger(Target, offset + BaseOffset, CType(Value, Integer))
                                ElseIf (TypeOf Value Is Integer()) Then
                                    _Convert.setIntegerArray(Target, offset + BaseOffset, CType(Value, Integer()), _Count)
                                Else
                                    Dim va As System.Array = (Value)
                                    For IX As Integer = 0 To _Count - 1
                                        _Convert.setInteger(Target, offset, va.GetValue(IX))
                                        '
                                        offset += 4
                                    Next
                                    va = Nothing
                                End If
                        End Select
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If
                ' Signed rationals mirror RATIONAL, but with two signed 32-bit integers per value,
                ' always out of line.
                Case Picture.TIFF_IFDType.SRATIONAL
                    ' The element count must fit the stored count; no inline fallback exists.
                    If (BaseOffset + _Count <= encount) Then
                        offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                        '
                        If (Value Is Nothing) Then Exit Sub
                        If (TypeOf Value Is String) Then
                            Dim SplitText As String() = (CType(Value, String)).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                            If (SplitText.Length > 0) Then
                                Dim ffff As List(Of Types.Bruch_INT) = New List(Of Types.Bruch_INT)
                                Dim ff As Types.Bruch_INT = Nothing
                                For xx As Integer = 0 To SplitText.GetUpperBound(0)
                                    If (Types.Bruch.TryParse(SplitText(xx), ff)) Then ffff.Add(ff)
                                Next
                                If (ffff.Count > 0) Then
                                    Value = ffff.ToArray()
                                    GoTo WriteSRationals
                                End If
                            End If
                        ElseIf (TypeOf Value Is Types.Bruch_INT) Then
                            With CType(Value, Types.Bruch_INT)
                                _Convert.setInteger(Target, offset + BaseOffset, .Numerator)
                                _Convert.setInteger(Target, offset + BaseOffset + 4, .Denominator)
                            End With
                        ElseIf (TypeOf Value Is Types.Bruch_INT()) Then
WriteSRationals:
                            offset += BaseOffset
                            For Each Rational As Types.Bruch_INT In CType(Value, Types.Bruch_INT())
                                _Convert.setInteger(Target, offset, Rational.Numerator)
                                offset += 4
                                _Convert.setInteger(Target, offset, Rational.Denominator)
                                offset += 4
                            Next
                        ElseIf (TypeOf Value Is Array) Then
                            Dim ffff As List(Of Types.Bruch_INT) = New List(Of Types.Bruch_INT)
                            Dim va As System.Array = (Value)
                            Dim ff As Types.Bruch_INT = Nothing
                            For xx As Integer = 0 To _Count - 1
                                If (Types.Bruch.TryParse(va.GetValue(xx), ff)) Then ffff.Add(ff)
                            Next
                            va = Nothing
                            If (ffff.Count > 0) Then
                                Value = ffff.ToArray()
                                GoTo WriteSRationals
                            End If
                        Else
                            Dim ff As Types.Bruch_INT = Nothing
                            If (Types.Bruch.TryParse(Value, ff)) Then
                                _Convert.setInteger(Target, offset + BaseOffset, ff.Numerator)
                                _Convert.setInteger(Target, offset + BaseOffset + 4, ff.Denominator)
                            End If
                        End If
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If

                ' REAL
                Case Picture.TIFF_IFDType.FLOAT
                    ' Single-precision values take 4 bytes, so only a count of 1 is inline.
                    If (BaseOffset + _Count <= encount) Or (BaseOffset + _Count <= 1) Then
                        ' FLOAT Type (Single) benötigt 4 Byte
                        Select Case encount
                            ' One float is written straight into the value field.
                            Case 1
                                _Convert.setSingle(Target, offset + 8, CType(Value, Single))
                            Case Else
                                offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                                '
                                ' FLOAT Type (Single) benötigt 4 Byte
                                If (_Count = 1) Then
                                    _Convert.setSingle(Target, offset + BaseOffset, CType(Value, Single))
                                ElseIf (TypeOf Value Is Single()) Then
                                    _Convert.setSingleArray(Target, offset + BaseOffset, CType(Value, Single()), _Count)
                                Else
                                    Dim va As System.Array = (Value)
                                    For IX As Integer = 0 To _Count - 1
                                        _Convert.setSingle(Target, offset, va.GetValue(IX))
                                        '
                                        offset += 4
                                    Next
                                    va = Nothing
                                End If
                        End Select
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If
                ' Doubles take 8 bytes each and are always stored out of line.
                Case Picture.TIFF_IFDType.DOUBLE
                    ' The element count must not exceed the stored count.
                    If (BaseOffset + _Count <= encount) Then
                        offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                        '
                        ' DOUBLE Type (Double) benötigt 8 Byte
                        If (Value Is Nothing) Then Exit Sub
                        If (TypeOf Value Is String) Then
                            ' A string is split on spaces, and each token is converted to Double.
                            Dim SplitText As String() = (CType(Value, String)).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                            If (SplitText.Length > 0) Then
                                Dim fff As List(Of Double) = New List(Of Double)
                                Dim ff As Double = 0.0
                                For xx As Integer = 0 To SplitText.GetUpperBound(0)
                                    Try
                                        ' Implicit string-to-Double conversion; tokens that throw
                                        ' are skipped, so "1.5 abc 2" writes 1.5 and 2.
                                        ff = SplitText(xx)
                                        fff.Add(ff)
                                    Catch ex As Exception

                                    End Try
                                Next
                                If (fff.Count > 0) Then
                                    Value = fff.ToArray()
                                    GoTo WriteDoubles
                                End If
                            End If
                        ElseIf (TypeOf Value Is Double) Then
                            ' A single Double is written at the data start plus BaseOffset.
                            _Convert.setDouble(Target, offset + BaseOffset, CType(Value, Double))
                        ElseIf (TypeOf Value Is Double()) Then
WriteDoubles:
                            offset += BaseOffset

                            Dim vpa As Double() = CType(Value, Double())
                            Dim vpx As Double
                            For xx As Integer = 0 To vpa.Length - 1
                                vpx = vpa(xx)

                                _Convert.setDouble(Target, offset, vpx)

                                offset += 8
                            Next
                        ElseIf (TypeOf Value Is Types.Bruch) Then
                            With CType(Value, Types.Bruch)
                                _Convert.setDouble(Target, offset + BaseOffset, .ToDouble)
                            End With
                        ElseIf (TypeOf Value Is Types.Bruch()) Then
                            ' An array of fractions is written as consecutive 8-byte doubles from
                            ' the data start plus BaseOffset.
                            offset += BaseOffset
                            For Each Rational As Types.Bruch In CType(Value, Types.Bruch())
                                _Convert.setDouble(Target, offset, Rational.ToDouble)
                                offset += 8
                            Next
                        Else
                            ' Other values are treated as arrays; each element that converts to
                            ' Double is kept and the others are skipped.
                            Dim ffff As List(Of Double) = New List(Of Double)
                            Dim va As System.Array = (Value)
                            Dim ff As Double = 0.0
                            For xx As Integer = 0 To _Count - 1
                                Try
                                    ' Implicit conversion of each element; failures are swallowed
                                    ' by the surrounding Try.
                                    ff = va.GetValue(xx)
                                    ffff.Add(ff)
                                Catch ex As Exception

                                End Try
                            Next
                            va = Nothing
                            If (ffff.Count > 0) Then
                                Value = ffff.ToArray()
                                GoTo WriteDoubles
                            End If
                        End If
                    Else
                        Throw New System.IndexOutOfRangeException("Access on Offset is out of Index.")
                    End If
                ' Types without a branch, such as SUBIFD, cannot be written.
                Case Else
                    Throw New System.NotSupportedException("Unsupported Tag type detected: " & Type.ToString)
            End Select
        End Sub
        ''' <summary>
        ''' Bytes per element for each TIFF field type, used only by ReadData's size check.
        ''' </summary>
        Private Shared Function ValueSize(ByVal Type As Picture.TIFF_IFDType) As Integer
            Select Case Type
                Case Picture.TIFF_IFDType.BYTE, Picture.TIFF_IFDType.UNDEFINED, Picture.TIFF_IFDType.ASCIIZ, Picture.TIFF_IFDType.SBYTE
                    Return 1
                Case Picture.TIFF_IFDType.SHORT, Picture.TIFF_IFDType.SSHORT
                    Return 2
                ' SUBIFD entries are treated as 4-byte offsets.
                Case Picture.TIFF_IFDType.LONG, Picture.TIFF_IFDType.SLONG, Picture.TIFF_IFDType.FLOAT, Picture.TIFF_IFDType.SUBIFD
                    Return 4
                Case Picture.TIFF_IFDType.RATIONAL, Picture.TIFF_IFDType.SRATIONAL, Picture.TIFF_IFDType.DOUBLE
                    Return 8
                ' Unknown types give 0, so the size check in ReadData cannot reject their count.
                Case Else
                    Return 0
            End Select
        End Function
        ''' <summary>
        ''' Decodes the entry at offset in Target according to Type. The data is inline when it fits
        ''' in 4 bytes, otherwise at the stored offset plus _ReadOffset. A count of 1 returns a
        ''' scalar; larger counts return arrays.
        ''' </summary>
        Public Function ReadData(ByVal Target As Byte(), ByVal offset As Integer, ByVal Type As Picture.TIFF_IFDType) As Object Implements UNI_IFD.ReadData
            ' Der Rückgabewert kann Folgendes sein:
            ' 1. Array: byte(), uint() (jeweils Array der Länge _Count bzw. Länge des längsten Strings - wenn _Count=0)
            ' 2. byte, uint oder double (bei _Count=1)
            Dim _Count As Integer
            '
            ' Zuerst den Offset ermitteln:
            ' Was steht im "Count", gibt es ein Längenfeld?
            _Count = _Convert.getInteger(Target, offset + 4)      ' gibt an, wie oft ein Tag vorkommt?
            ' An entry with no elements decodes to Nothing.
            If (_Count = 0) Then Return Nothing
            ' The product is taken as Long to avoid overflow. For example, a count of 300,000,000
            ' for an 8-byte type is rejected against a smaller array instead of wrapping negative.
            If (_Count < 0) OrElse (CLng(_Count) * ValueSize(Type) > Target.Length) Then Throw New ApplicationException("Wrong tag count value: " & _Count.ToString)
            '
            Select Case Type
                ' Byte data: one byte is returned as a Byte, 2 to 4 bytes as an inline array, and
                ' more from the referenced area.
                Case Picture.TIFF_IFDType.BYTE, Picture.TIFF_IFDType.UNDEFINED
                    Select Case _Count
                        ' A single byte is returned as a scalar, not as a one-element array.
                        Case 1
                            Return Target(offset + 8)
                        ' Two to four bytes are read inline, from the 4-byte value field.
                        Case 2, 3, 4
                            Return _Convert.getByteArray(Target, offset + 8, _Count)
                        Case Else
                            ' More than four bytes: the value field holds a relative offset,
                            ' shifted by _ReadOffset.
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            Return _Convert.getByteArray(Target, offset, _Count)
                    End Select
                ' Text is read with the same inline and out-of-line split as bytes, with the count
                ' in characters including any terminator.
                Case Picture.TIFF_IFDType.ASCIIZ
                    Dim OriginalString As String
                    Select Case _Count
                        ' One character means the field holds only one byte, usually the
                        ' terminator alone.
                        Case 1
                            ' Wenn der Text kürzer ist als 4 Byte, dann befindet sich der Text direkt im Feld.
                            OriginalString = Chr(Target(offset + 8))
                        Case 2, 3, 4
                            OriginalString = Convert.getString(Target, offset + 8, _Count)
                        Case Else
                            ' Wenn der Text selbst länger als 4 überschreitet, dann wird hier nur der Offset gespeichert.
                            ' Daten können irgendwo im Array stehen. Referenziert!!!
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            ' Einfache 0-Terminierte Byte-Sequenz lesen.
                            OriginalString = Convert.getString(Target, offset, _Count)
                    End Select
                    '
                    If OriginalString.EndsWith(Chr(0)) Then
                        ' Exactly one trailing zero is stripped. For example, "AB" plus NUL with
                        ' count 3 returns "AB"; text without a terminator is returned unchanged.
                        Return OriginalString.Substring(0, OriginalString.Length - 1)
                    Else
                        Return OriginalString
                    End If
                ' Shorts: one or two fit inline, so count 1 gives a UShort and count 2 an inline
                ' array.
                Case Picture.TIFF_IFDType.SHORT
                    Select Case _Count
                        Case 1
                            ' SHORT Type benötigt 2 Byte; Wenn die Daten noch in diesen Bereich passen, dann stehen die Daten da drin.
                            ' Int16 ist im Strring C# kompatibel char = short und ist 16 Bit.
                            Return _Convert.getUShort(Target, offset + 8)
                        ' Two shorts fill the 4-byte value field exactly.
                        Case 2
                            Return _Convert.getUShortArray(Target, offset + 8, _Count)
                        ' Three or more shorts are read from the referenced area.
                        Case Else
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            Return _Convert.getUShortArray(Target, offset, _Count)
                    End Select
                ' A single LONG is inline; several are referenced.
                Case Picture.TIFF_IFDType.LONG
                    Select Case _Count
                        Case 1
                            Return _Convert.getUInteger(Target, offset + 8)
                        Case Else
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            Return _Convert.getUIntegerArray(Target, offset, _Count)
                    End Select
                ' Rationals are 8 bytes each, so the value field is always a pointer.
                Case Picture.TIFF_IFDType.RATIONAL
                    ' The pointer is resolved before the count is checked, because every case
                    ' reads from the referenced area.
                    offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                    '
                    Select Case _Count
                        Case 1
                            ' One rational is returned as a single Bruch_UINT of numerator and
                            ' denominator.
                            Return New Types.Bruch_UINT(_Convert.getUInteger(Target, offset), _Convert.getUInteger(Target, offset + 4))
                        Case Else
                            Dim ff As Types.Bruch_UINT() = New Types.Bruch_UINT(_Count - 1) {}
                            For IX As Integer = 0 To ff.GetUpperBound(0)
                                ff(IX) = New Types.Bruch_UINT(_Convert.getUInteger(Target, offset), _Convert.getUInteger(Target, offset + 4))
                                offset += 8
                            Next
                            Return ff
                    End Select

                ' Signed bytes: one is returned as SByte, 2 to 4 as an inline array, more from the
                ' referenced area.
                Case TIFF_IFDType.SBYTE
                    ' For a single byte, values above 127 are shifted down by 256 to obtain two's
                    ' complement. For example, 0xFF = 255 becomes -1 and 0x7F stays 127.
                    Select Case _Count
                        Case 1
                            ' SBYTE Type benötigt 1 Byte
                            Return CSByte(CInt(Target(offset + 8)) - If(Target(offset + 8) > 127, 256, 0))
                        ' Two to four signed bytes are read from the inline value field.
                        Case 2, 3, 4
                            Return _Convert.getSByteArray(Target, offset + 8, _Count)
                        Case Else
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            Return _Convert.getSByteArray(Target, offset, _Count)
                    End Select
                ' Signed shorts: one or two inline, more referenced, as with SHORT.
                Case TIFF_IFDType.SSHORT
                    Select Case _Count
                        Case 1
                            ' SSHORT Type (Int16) benötigt 2 Byte
                            Return _Convert.getShort(Target, offset + 8)
                        Case 2
                            Return _Convert.getShortArray(Target, offset + 8, _Count)
                        Case Else
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            Return _Convert.getShortArray(Target, offset, _Count)
                    End Select
                ' A single signed 32-bit value is inline; several are referenced.
                Case TIFF_IFDType.SLONG
                    Select Case _Count
                        Case 1
                            Return _Convert.getInteger(Target, offset + 8)
                        Case Else
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            Return _Convert.getIntegerArray(Target, offset, _Count)
                    End Select
                ' Signed rationals are always referenced, with 8 bytes per numerator and
                ' denominator pair.
                Case TIFF_IFDType.SRATIONAL
                    offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                    '
                    Select Case _Count
                        Case 1
                            Return New Types.Bruch_INT(_Convert.getInteger(Target, offset), _Convert.getInteger(Target, offset + 4))
                        Case Else
                            Dim ff As Types.Bruch_INT() = New Types.Bruch_INT(_Count - 1) {}
                            For IX As Integer = 0 To ff.GetUpperBound(0)
                                ff(IX) = New Types.Bruch_INT(_Convert.getInteger(Target, offset), _Convert.getInteger(Target, offset + 4))
                                offset += 8
                            Next
                            Return ff
                    End Select


                ' A single float is inline; several are referenced.
                Case Picture.TIFF_IFDType.FLOAT
                    Select Case _Count
                        Case 1
                            Return _Convert.getSingle(Target, offset + 8)
                        Case Else
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            Return _Convert.getSingleArray(Target, offset, _Count)
                    End Select
                ' Doubles never fit inline, so both branches resolve the pointer first.
                Case Picture.TIFF_IFDType.DOUBLE
                    Select Case _Count
                        Case 1
                            ' Even a single double is read from the referenced area.
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            ' DOUBLE Type benötigt 8 Byte
                            Return _Convert.getDouble(Target, offset)
                        Case Else
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            Return _Convert.getDoubleArray(Target, offset, _Count)
                    End Select
                ' Sub-directory entries produce new SmartIFD objects whose parent is this
                ' directory, so byte order and root flow down to them.
                Case TIFF_IFDType.SUBIFD
                    Select Case _Count
                        ' With one element, the value field itself is the sub-directory's offset.
                        Case 1
                            Return New SmartIFD(Me, _Convert.getInteger(Target, offset + 8), _ReadOffset)
                        Case Else
                            ' With several, the value field points to a list of 4-byte offsets,
                            ' one per sub-directory.
                            offset = _Convert.getInteger(Target, offset + 8) + _ReadOffset
                            '
                            Dim Children As SmartIFD() = New SmartIFD(_Count - 1) {}
                            For IX As Integer = 0 To Children.GetUpperBound(0)

                                ' Each constructor may throw for a bad entry count, and that
                                ' exception propagates to the caller.
                                Children(IX) = New SmartIFD(Me, _Convert.getInteger(Target, offset), _ReadOffset)
                                offset += 4
                            Next
                            Return Children
                    End Select
                ' Unrecognised types decode to Nothing instead of throwing, unlike WriteData.
                Case Else
                    Return Nothing
            End Select
        End Function
        ''' <summary>
        ''' Builds a UNI_Tag holding the tag number, the stored type and the decoded value, or
        ''' returns Nothing when the tag is absent.
        ''' </summary>
        Public Function Tag(ByVal TagNr As Integer) As UNI_Tag Implements UNI_IFD.Tag
            Dim ofs As Integer = CalcOffsetOfTag(TagNr)
            If (ofs = -1) Then Return Nothing
            '
            Dim target As Byte() = _Root._Array
            Dim tp As Picture.TIFF_IFDType
            '
            tp = _Convert.getUShort(target, ofs + 2)
            '
            Dim RtVal As UNI_Tag = New UNI_Tag
            ' The integer is cast to ExifTag even when the enumeration does not name this number.
            RtVal.Tag = CType(TagNr, ExifTag)
            RtVal.ValueType = tp
            RtVal.Value = ReadData(target, ofs, tp)
            '
            Return RtVal
        End Function
        Public Function Tag(ByVal TagNr As ExifTag) As UNI_Tag Implements UNI_IFD.Tag
            Return Tag(CInt(TagNr))
        End Function
        ''' <summary>
        ''' True when the tag is present; through the lookup cache, asking again for the same tag
        ''' needs no rescan.
        ''' </summary>
        Public Function TagExists(ByVal TagNr As Integer) As Boolean Implements UNI_IFD.TagExists
            Return CalcOffsetOfTag(TagNr) > -1
        End Function
        Public Function TagExists(ByVal TagNr As ExifTag) As Boolean Implements UNI_IFD.TagExists
            Return CalcOffsetOfTag(TagNr) > -1
        End Function
        ''' <summary>
        ''' Returns the stored element count from offset + 4, not a byte length. A count of 3 SHORTs
        ''' returns 3, not 6. Returns 0 when the tag is absent.
        ''' </summary>
        Public Function TagLength(ByVal TagNr As Integer) As Integer Implements UNI_IFD.TagLength
            Dim ofs As Integer = CalcOffsetOfTag(TagNr)
            If ofs >= 0 Then
                ' The count is read in the file's byte order by the shared converter.
                Return _Convert.getInteger(_Root._Array, ofs + 4)
            Else
                Return 0
            End If
        End Function
        Public Function TagLength(ByVal TagNr As ExifTag) As Integer Implements UNI_IFD.TagLength
            Return TagLength(CInt(TagNr))
        End Function
        ''' <summary>
        ''' Returns the type code stored two bytes into the entry.
        ''' </summary>
        Public Function TagType(ByVal TagNr As Integer) As Picture.TIFF_IFDType Implements UNI_IFD.TagType
            Dim ofs As Integer = CalcOffsetOfTag(TagNr)
            If ofs >= 0 Then
                Return _Convert.getUShort(_Root._Array, ofs + 2)
            Else
                ' Absent tags report Unknown instead of throwing.
                Return TIFF_IFDType.Unknown
            End If
        End Function
        Public Function TagType(ByVal TagNr As ExifTag) As Picture.TIFF_IFDType Implements UNI_IFD.TagType
            Return TagType(CInt(TagNr))
        End Function
        ' Default Property
        Default Public WriteOnly Property TagValueWrite(ByVal TagNr As Integer, Optional ByVal Offset As Integer = 0) As Object Implements UNI_IFD.TagValueWrite
            Set(ByVal value As Object)
                ' The default indexer writes through WriteData using the entry's own stored type,
                ' with Offset passed as BaseOffset.
                Dim ofs As Integer = CalcOffsetOfTag(TagNr)
                ' Writing to a tag that does not exist is ignored without error, because entries
                ' are never added.
                If (ofs = -1) Then Exit Property
                '
                Dim src As Byte() = _Root._Array
                Dim tp As Picture.TIFF_IFDType
                '
                tp = _Convert.getUShort(src, ofs + 2)
                '
                WriteData(src, ofs, tp, value, Offset)
            End Set
        End Property
        ''' <summary>
        ''' Decodes a tag's value using the type stored in its entry, or returns Nothing when it is
        ''' absent.
        ''' </summary>
        Public Function TagValue(ByVal TagNr As Integer) As Object Implements UNI_IFD.TagValue
            Dim ofs As Integer = CalcOffsetOfTag(TagNr)
            If (ofs = -1) Then Return Nothing
            '
            Dim target As Byte() = _Root._Array
            Dim tp As Picture.TIFF_IFDType
            '
            tp = _Convert.getUShort(target, ofs + 2)
            '
            Return ReadData(target, ofs, tp)
        End Function
        Public Function TagValue(ByVal TagNr As ExifTag) As Object Implements UNI_IFD.TagValue
            Dim ofs As Integer = CalcOffsetOfTag(TagNr)
            If (ofs = -1) Then Return Nothing
            '
            Dim target As Byte() = _Root._Array
            Dim tp As Picture.TIFF_IFDType
            '
            tp = _Convert.getUShort(target, ofs + 2)
            '
            Return ReadData(target, ofs, tp)
        End Function
        ''' <summary>
        ''' Decodes with the caller's Type instead of the stored one, reinterpreting the same bytes.
        ''' The size check then uses the supplied type's element size.
        ''' </summary>
        Public Function TagValue(ByVal TagNr As ExifTag, ByVal Type As Picture.TIFF_IFDType) As Object Implements UNI_IFD.TagValue
            Dim ofs As Integer = CalcOffsetOfTag(TagNr)
            If (ofs = -1) Then Return Nothing
            '
            Return ReadData(_Root._Array, ofs, Type)
        End Function
        ''' <summary>
        ''' True when the next-directory pointer read by the constructor is positive.
        ''' </summary>
        Public Function ChildExists() As Boolean Implements UNI_IFD.ChildExists
            Return _ChildOffset > 0
        End Function
        ''' <summary>
        ''' Builds the directory that follows this one, passing this instance as parent so root and
        ''' byte order carry over.
        ''' </summary>
        Public Function Child() As SmartIFD Implements UNI_IFD.Child
            Try
                If _ChildOffset > 0 Then
                    Return New SmartIFD(Me, _ChildOffset, _ReadOffset)
                End If
            Catch
                ' Construction failures, such as an entry count above 1024 at the child offset,
                ' yield Nothing instead of an exception.
                Return Nothing
            End Try

            Return Nothing
        End Function
    End Class

End Class
End Namespace
