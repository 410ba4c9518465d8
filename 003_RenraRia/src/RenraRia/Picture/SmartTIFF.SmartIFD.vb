Imports RenraRia.Types

Namespace RenraRia.Picture

    Partial Public Class SmartTIFF
        Inherits SmartTIFFElement
        Implements MetaPicture, UNI_Tiff

        ''' <summary>
        ''' Represents an <see cref="SmartTIFF">Image File Directory</see> (IFD).
        ''' </summary>
        ''' <remarks>Use <see cref="SmartTIFF.IFDList">SmartTIFF.IFDList(Index)</see> to get an <see cref="SmartIFD">IFD</see> from the <see cref="SmartTIFF.IFDList">List of IFD's</see>.</remarks>
        Partial Public Class SmartIFD
            Inherits SmartTIFFElement
            Implements UNI_IFD

            ''' <summary>
            ''' Returns the Root (<seealso cref="SmartTIFF">TIFF Object</seealso>) of this instance.
            ''' </summary>
            Public Overrides Function Root() As SmartTIFF
                ' Returns the SmartTIFF taken from the parent in the constructor. The constructors
                ' shown, including the ones used for children and sub-IFDs, set it from their
                ' parent, so a chain of IFDs shares one root and its byte array.
                Return _Root
            End Function

            ''' <summary>
            ''' Returns the byte order of the parent element.
            ''' </summary>
            Public Overrides Function ByteOrder() As String
                ' Asks the parent on every call, so the answer climbs the parent chain up to the
                ' element that holds it. Nothing is cached here.
                Return _Parent.ByteOrder()
            End Function

            ''' <summary>
            ''' Offset is the IFD position relative to the TIFF header, and ReadOffset is where that
            ''' header sits in the root array. Every absolute index below is therefore an offset
            ''' plus ReadOffset. Parent must already return a Root, because the array and the
            ''' converter are taken from it.
            ''' </summary>
            Public Sub New(Parent As SmartTIFFElement, Offset As Int32, ReadOffset As Int32)
                _Parent = Parent : _Root = Parent.Root()
                _StartOffset = Offset : _ReadOffset = ReadOffset

                Dim Temp() As Byte = _Parent.Root()._Array
                ' The IFD uses the root's converter, so multi-byte values here are read and
                ' written the same way as everywhere else in that file.
                _Convert = _Parent.Root()._Convert
                _TagCount = _Convert.getUShort(Temp, Offset + ReadOffset)
                ' A count above 1024 stops construction with an exception before the count is used
                ' in any offset arithmetic.
                If _TagCount > 1024 Then Throw New ApplicationException(MTPhrases.WrongTagCount + _TagCount.ToString)
                Try
                    'Folgende IFD suchen:
                    Offset += 2 + (_TagCount * 12)
                    _ChildOffset = _Convert.getInteger(Temp, Offset + ReadOffset)
                Catch ex As Exception
                    ' Any failure while reading the pointer leaves the IFD without a child instead
                    ' of failing construction, so ChildExists returns False.
                    _ChildOffset = 0
                End Try
            End Sub

            ''' <summary>
            ''' Returns the count of available tags in the IFD.
            ''' </summary>
            Public ReadOnly Property Count As Integer
                Get
                    ' The count read in the constructor. It is not read again, so entries added to
                    ' the array later are not seen through this instance.
                    Return _TagCount
                End Get
            End Property
            ''' <summary>
            ''' Returns the offset of a tag.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <remarks>!!! This value is updated through ALL entries and can change after a structure growth (write procedure for strings, for example) !!!</remarks>
            Public Function CalcOffsetOfTag(ByVal TagNr As Integer) As Integer
                ' A negative number can never match an entry, so it returns the not-found value -1
                ' at once.
                If TagNr < 0 Then Return -1
                ' In an instance method these static locals belong to the instance and keep the
                ' last hit between calls. Only successful lookups are stored, so a missing tag is
                ' scanned for again on every call.
                Static LastTagNr As Integer = -1
                Static LastOffset As Integer = -1
                ' A repeated lookup of the same tag number returns the stored position without
                ' scanning the entries again, even if the array has changed since the first
                ' lookup.
                If TagNr = LastTagNr Then Return LastOffset 'Sofern der selbe Tag wie beim letzten mal ausgesucht ist

                ' The first entry comes right after the 2-byte tag count. ReadOffset is added so
                ' that mm is an absolute index into the root array.
                Dim mm As Int32 = _StartOffset + 2 + _ReadOffset
                Dim Temp() As Byte = _Root._Array
                For q As Integer = 0 To _TagCount - 1
                    ' The first 2 bytes of each 12-byte entry hold the tag number. The scan stops
                    ' at the first match, so if a number appears twice, the earlier entry is used.
                    If _Convert.getShort(Temp, mm) = TagNr Then
                        LastTagNr = TagNr : LastOffset = mm
                        ' The result is the absolute position of the whole entry. Callers read the
                        ' type at +2, the count at +4, and the value or value offset at +8.
                        Return mm
                    End If
                    mm += 12
                Next

                ' -1 means no entry has that number. Tag, TagValue and the setter test for exactly
                ' -1, while TagExists, TagLength and TagType treat any negative value as absent.
                Return -1
            End Function

            ''' <summary>
            ''' Writes Data of type TIFF_IFDType to a provided Byte-Array at a specified Position.
            ''' </summary>
            ''' <param name="Buffer">A <see cref="Byte">Byte</see>-Array (e.g. a Proxy of <see cref="SmartTIFF.SmartIffElement._Array"></see>). A reference to the current array is passed to this variable.</param>
            ''' <param name="TagOffset">The Offset of a tag in the given array.</param>
            ''' <param name="Type">The TIFF_IFDType describes what Data can be passed to Value.</param>
            ''' <param name="Value">The <see cref="Object">Object</see> to write to the given array.</param>
            ''' <param name="Position">The actual Position to write in relation to the data-value-offset</param>
            ''' <remarks>The passed Data will change the values in the givelable Byte-Array passed to Buffer.</remarks>
            Public Overloads Sub WriteData(Buffer() As Byte, TagOffset As Integer, Type As TIFF_IFDType, Value As Object, Optional Position As Integer = 0)
                ' w is the value count already stored in the entry. It decides whether the data
                ' lies inline in the 4-byte value field or at the offset stored there, and it is
                ' the limit the range checks compare against.
                Dim w As Integer = _Convert.getInteger(Buffer, TagOffset + 4)
                Dim x As Integer, y As Integer

                ' Nothing to write leaves the buffer unchanged.
                If Value Is Nothing = True Then Exit Sub
                ' x becomes the number of elements to write. Strings count one extra for the
                ' terminating null, arrays count their length, and any other value counts as 1. A
                ' String array is joined first: {"ab","c"} becomes "abc" with x = 4.
                If TypeOf Value Is String() Then
                    Value = String.Join("", CType(Value, String()))
                    x = CStr(Value).Length + 1
                ElseIf TypeOf Value Is Array Then
                    x = CType(Value, Array).Length
                    ' An empty array writes nothing. A one-element array is unwrapped so that the
                    ' single-value branches below can cast it directly.
                    Select Case x
                        Case 0 : Exit Sub
                        Case 1 : Value = CType(Value, System.Array).GetValue(0)
                    End Select
                ElseIf TypeOf Value Is String Then
                    x = CStr(Value).Length + 1
                Else
                    x = 1
                End If
                ' Each type branch checks the end position Position + x against the stored count.
                ' It then writes inline when the stored count fits the 4-byte value field, and
                ' otherwise follows the stored offset, plus ReadOffset, into the data area.
                Select Case Type
                    Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                        ' Throws only when Position + x is above both the stored count and the 4
                        ' bytes that fit inline. With w = 2, Position 0 and x = 3 the write passes
                        ' and goes inline; with w = 6 and x = 7 it throws.
                        If (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= w) = False AndAlso (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= 4) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        ' Counts of 1 to 4 bytes are held in the value field itself at TagOffset +
                        ' 8; larger counts hold an offset to the data.
                        Select Case w
                            Case 1, 2, 3, 4
                                Select Case x
                                    Case 1
                                        Buffer(TagOffset + 8 + Position) = CType(Value, Byte)
                                    Case Else
                                        If TypeOf Value Is Byte() Then
                                            ' x bytes of the array are copied in one call,
                                            ' starting at TagOffset + 8 + Position.
                                            _Convert.setByteArray(Buffer, TagOffset + 8 + Position, CType(Value, Byte()), x)
                                        ElseIf TypeOf Value Is String Then
                                            Convert.setString(Buffer, TagOffset + 8 + Position, CStr(Value))
                                        Else
                                            ' Any other array is converted element by element with
                                            ' CType, so each element must convert to a Byte.
                                            With CType(Value, Array)
                                                y = TagOffset + 8
                                                For mq As Integer = 0 To x - 1
                                                    Buffer(y) = CType(.GetValue(mq), Byte)
                                                    y += 1
                                                Next
                                            End With
                                        End If
                                End Select
                                ' A write past the stored count raises the count at TagOffset + 4
                                ' to Position + x. Writing 3 bytes into an entry with count 2
                                ' makes the count 3, which still fits inline.
                                If (CInt(Position + x) <= w) = False Then _Convert.setInteger(Buffer, TagOffset + 4, Position + x)
                                Exit Sub
                            Case Else
                                ' For out-of-line data the value field holds an offset relative to
                                ' the TIFF header, so ReadOffset is added to get the array index.
                                ' The count is not changed on this path.
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        Buffer(TagOffset + Position) = CType(Value, Byte)
                                    Case Else
                                        ' Byte arrays and strings are written in one call and
                                        ' leave the Sub at once. Other arrays fall through to the
                                        ' element-by-element loop.
                                        If TypeOf Value Is Byte() Then _Convert.setByteArray(Buffer, TagOffset + Position, CType(Value, Byte()), x) : Exit Sub
                                        If TypeOf Value Is String Then Convert.setString(Buffer, TagOffset + Position, CStr(Value)) : Exit Sub
                                        With CType(Value, Array)
                                            For ab As Integer = 0 To x - 1
                                                Buffer(TagOffset) = CType(.GetValue(ab), Byte)
                                                TagOffset += 1
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    ' A terminating null is always appended, so x counts the text plus that null:
                    ' "abc" gives x = 4.
                    Case TIFF_IFDType.ASCIIZ
                        Value = String.Concat(CType(Value, String), ControlChars.NullChar)
                        x = CStr(Value).Length
                        ' The same test as for bytes, but with 3 as the inline bound: it throws
                        ' only when Position + x is above both the stored count and 3.
                        If 1 <= CInt(Position + x) AndAlso CInt(Position + x) <= w = False AndAlso 1 <= CInt(Position + x) AndAlso CInt(Position + x) <= 3 = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        ' Inline text starts at TagOffset + 8 + Position and may raise the stored
                        ' count, as bytes do. Text at a stored offset is written there without
                        ' touching the count.
                        Select Case w
                            Case 1, 2, 3, 4
                                Convert.setString(Buffer, TagOffset + 8 + Position, CStr(Value))
                                If CInt(Position + x) <= w = False Then _Convert.setInteger(Buffer, TagOffset + 4, Position + x)
                                Exit Sub
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                Convert.setString(Buffer, TagOffset, CStr(Value))
                                Exit Sub
                        End Select
                    ' A SHORT takes 2 bytes, so at most two fit inline. The check throws only when
                    ' Position + x exceeds both the stored count and 2.
                    Case TIFF_IFDType.SHORT
                        If (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= w) = False AndAlso (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= 2) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        Select Case w
                            Case 1, 2
                                Select Case x
                                    Case 1
                                        ' A single value is cast to UInt16. A numeric value
                                        ' outside 0-65535 makes the cast throw an
                                        ' OverflowException.
                                        _Convert.setUShort(Buffer, TagOffset + 8 + Position, CType(Value, UInt16))
                                    Case Else
                                        If TypeOf Value Is UInt16() Then
                                            ' A UInt16 array is written in one call. Any other
                                            ' array is converted element by element, 2 bytes
                                            ' apart.
                                            _Convert.setUShortArray(Buffer, TagOffset + 8 + Position, CType(Value, UInt16()), x)
                                        Else
                                            With CType(Value, Array)
                                                y = TagOffset + 8
                                                For ma As Integer = 0 To x - 1
                                                    _Convert.setUShort(Buffer, y, CType(.GetValue(ma), UInt16))
                                                    y += 2
                                                Next
                                            End With
                                        End If
                                End Select
                                ' As for bytes, a write past the stored count raises the count to
                                ' Position + x.
                                If (CInt(Position + x) <= w) = False Then _Convert.setInteger(Buffer, TagOffset + 4, Position + x)
                                Exit Sub
                            Case Else
                                ' Counts above 2 keep their values at the stored offset. Each
                                ' element takes 2 bytes, so the loop advances TagOffset by 2.
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setUShort(Buffer, TagOffset + Position, CType(Value, UInt16))
                                    Case Else
                                        If TypeOf Value Is UInt16() Then _Convert.setUShortArray(Buffer, TagOffset + Position, CType(Value, UInt16()), x) : Exit Sub
                                        With CType(Value, Array)
                                            For mb As Integer = 0 To x - 1
                                                _Convert.setUShort(Buffer, TagOffset, CType(.GetValue(mb), UInt16))
                                                TagOffset += 2
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    ' A LONG fills the whole 4-byte value field, so only a count of 1 is inline.
                    ' The check throws when Position + x exceeds both the stored count and 1.
                    Case TIFF_IFDType.LONG
                        If (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= w) = False AndAlso (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= 1) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        Select Case w
                            Case 1
                                ' The single inline value is written at TagOffset + 8 and the Sub
                                ' ends.
                                _Convert.setUInteger(Buffer, TagOffset + 8, CType(Value, UInt32)) : Exit Sub
                            Case Else
                                ' Counts other than 1 write at the stored offset, 4 bytes per
                                ' element.
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setUInteger(Buffer, TagOffset + Position, CType(Value, UInt32))
                                    Case Else
                                        If TypeOf Value Is UInt32() Then _Convert.setUIntegerArray(Buffer, TagOffset + Position, CType(Value, UInt32()), x) : Exit Sub
                                        With CType(Value, Array)
                                            For mc As Integer = 0 To x - 1
                                                _Convert.setUInteger(Buffer, TagOffset, CType(.GetValue(mc), UInt32))
                                                TagOffset += 4
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    ' RATIONAL values take 8 bytes each and are never inline. The only check is
                    ' that Position + x stays within the stored count, and the data offset is
                    ' resolved at once.
                    Case TIFF_IFDType.RATIONAL
                        If (CInt(Position + x) <= w) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                        ' Select Case True runs the first branch whose condition holds, so order
                        ' matters. A String is parsed before the general Array case, and a typed
                        ' fraction array is handled before any other Array.
                        Select Case True
                            Case Value Is Nothing
                            ' The text is split on spaces, and each part that Bruch.TryParse
                            ' accepts is kept. Of three parts where two parse, two fractions (16
                            ' bytes) are written; if none parse, nothing is written.
                            Case TypeOf Value Is String
                                Dim s As String = CType(Value, String)
                                Dim Parts() As String = s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                If Parts.Length <= 0 Then Exit Sub
                                Dim List As New System.Collections.Generic.List(Of Bruch_UINT)
                                Dim NewVal As Bruch_UINT = Nothing
                                For i As Integer = 0 To Parts.GetUpperBound(0)
                                    If Bruch.TryParse(Parts(i), NewVal) = True Then List.Add(NewVal)
                                Next
                                If List.Count <= 0 Then Exit Sub
                                Value = List.ToArray
                                TagOffset += Position
                                ' Each fraction takes 8 bytes: the numerator in the first 4, then
                                ' the denominator.
                                For Each elem As Bruch_UINT In CType(Value, Bruch_UINT())
                                    _Convert.setUInteger(Buffer, TagOffset, elem.Numerator) : TagOffset += 4
                                    _Convert.setUInteger(Buffer, TagOffset, elem.Denominator) : TagOffset += 4
                                Next
                            ' A single fraction is written at TagOffset + Position, numerator
                            ' first and denominator 4 bytes later.
                            Case TypeOf Value Is Bruch_UINT
                                With CType(Value, Bruch_UINT)
                                    _Convert.setUInteger(Buffer, TagOffset + Position, .Numerator)
                                    _Convert.setUInteger(Buffer, TagOffset + Position + 4, .Denominator)
                                End With
                            Case TypeOf Value Is Bruch_UINT()

                                TagOffset += Position
                                For Each elem As Bruch_UINT In CType(Value, Bruch_UINT())
                                    _Convert.setUInteger(Buffer, TagOffset, elem.Numerator) : TagOffset += 4
                                    _Convert.setUInteger(Buffer, TagOffset, elem.Denominator) : TagOffset += 4
                                Next
                            ' Any other array is converted element by element with Bruch.TryParse.
                            ' Only the accepted elements are written, in order, so a rejected
                            ' element moves the later ones forward instead of leaving a gap.
                            Case TypeOf Value Is Array
                                Dim List As New System.Collections.Generic.List(Of Bruch_UINT)
                                With CType(Value, Array)
                                    Dim NewVal As Bruch_UINT = Nothing
                                    For mc As Integer = 0 To x - 1
                                        If Bruch.TryParse(.GetValue(mc), NewVal) = True Then List.Add(NewVal)
                                    Next
                                End With
                                If List.Count <= 0 Then Exit Sub
                                Value = List.ToArray
                                TagOffset += Position
                                For Each elem As Bruch_UINT In CType(Value, Bruch_UINT())
                                    _Convert.setUInteger(Buffer, TagOffset, elem.Numerator) : TagOffset += 4
                                    _Convert.setUInteger(Buffer, TagOffset, elem.Denominator) : TagOffset += 4
                                Next

                            ' Any other single value is written only if Bruch.TryParse accepts it;
                            ' otherwise the entry is left unchanged.
                            Case Else
                                Dim NewVal As Bruch_UINT = Nothing
                                If Bruch.TryParse(Value, NewVal) = True Then
                                    _Convert.setUInteger(Buffer, TagOffset + Position, NewVal.Numerator)
                                    _Convert.setUInteger(Buffer, TagOffset + Position + 4, NewVal.Denominator)
                                End If
                        End Select
                        Exit Sub
                    ' SBYTE follows the BYTE layout, with 4 values inline, but converts each value
                    ' with CType to SByte.
                    Case TIFF_IFDType.SBYTE
                        If (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= w) = False AndAlso (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= 4) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        Select Case w
                            Case 1, 2, 3, 4
                                Select Case x
                                    Case 1
                                        _Convert.setSByte(Buffer, TagOffset + 8 + Position, CType(Value, SByte))
                                    Case Else
                                        If TypeOf Value Is SByte() Then
                                            _Convert.setSByteArray(Buffer, TagOffset + 8 + Position, CType(Value, SByte()), x)
                                        Else
                                            With CType(Value, Array)
                                                y = TagOffset + 8
                                                For mc As Integer = 0 To x - 1
                                                    _Convert.setSByte(Buffer, y, CType(.GetValue(mc), SByte)) : y += 1
                                                Next
                                            End With
                                        End If
                                End Select
                                ' As for bytes, a write past the stored count raises the count to
                                ' Position + x.
                                If (CInt(Position + x) <= w) = False Then _Convert.setInteger(Buffer, TagOffset + 4, Position + x)
                                Exit Sub
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setSByte(Buffer, TagOffset + Position, CType(Value, SByte))
                                    Case Else
                                        If TypeOf Value Is SByte() Then _Convert.setSByteArray(Buffer, TagOffset + Position, CType(Value, SByte()), x) : Exit Sub
                                        With CType(Value, Array)
                                            For ma As Integer = 0 To x - 1
                                                _Convert.setSByte(Buffer, TagOffset, CType(.GetValue(ma), SByte)) : TagOffset += 1
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    ' SSHORT follows the SHORT layout, with two values inline and 2 bytes each,
                    ' but converts values to Int16.
                    Case TIFF_IFDType.SSHORT
                        If (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= w) = False AndAlso (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= 2) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        Select Case w
                            Case 1, 2
                                Select Case x
                                    Case 1
                                        _Convert.setShort(Buffer, TagOffset + 8 + Position, CType(Value, Int16))
                                    Case Else
                                        If TypeOf Value Is UInt16() Then
                                            _Convert.setShortArray(Buffer, TagOffset + 8 + Position, CType(Value, Int16()), x)
                                        Else
                                            With CType(Value, Array)
                                                y = TagOffset + 8
                                                For ma As Integer = 0 To x - 1
                                                    _Convert.setShort(Buffer, y, CType(.GetValue(ma), Int16)) : y += 2
                                                Next
                                            End With
                                        End If
                                End Select
                                If (CInt(Position + x) <= w) = False Then _Convert.setInteger(Buffer, TagOffset + 4, Position + x)
                                Exit Sub
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setShort(Buffer, TagOffset + Position, CType(Value, Int16))
                                    Case Else
                                        If TypeOf Value Is UInt16() Then _Convert.setShortArray(Buffer, TagOffset + Position, CType(Value, Int16()), x) : Exit Sub
                                        With CType(Value, Array)
                                            For ma As Integer = 0 To x - 1
                                                _Convert.setShort(Buffer, TagOffset, CType(.GetValue(ma), Int16)) : TagOffset += 2
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    ' SLONG follows the LONG layout: one value inline, otherwise 4-byte values at
                    ' the stored offset, converted to Int32.
                    Case TIFF_IFDType.SLONG
                        If (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= w) = False AndAlso (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= 1) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        Select Case w
                            Case 1
                                _Convert.setInteger(Buffer, TagOffset + 8, CType(Value, Int32)) : Exit Sub
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setInteger(Buffer, TagOffset + Position, CType(Value, Int32))
                                    Case Else
                                        If TypeOf Value Is Int32() Then _Convert.setIntegerArray(Buffer, TagOffset + Position, CType(Value, Int32()), x) : Exit Sub
                                        With CType(Value, Array)
                                            For ma As Integer = 0 To x - 1
                                                _Convert.setInteger(Buffer, TagOffset, CType(.GetValue(ma), Int32)) : TagOffset += 4
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    ' SRATIONAL mirrors RATIONAL, with signed 32-bit numerators and denominators,
                    ' and is never inline.
                    Case TIFF_IFDType.SRATIONAL
                        If (CInt(Position + x) <= w) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                        Select Case True
                            Case Value Is Nothing
                            Case TypeOf Value Is String
                                Dim s As String = CType(Value, String)
                                Dim Parts() As String = s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                If Parts.Length <= 0 Then Exit Sub
                                Dim List As New System.Collections.Generic.List(Of Bruch_INT)
                                Dim NewVal As Bruch_INT = Nothing
                                For i As Integer = 0 To Parts.GetUpperBound(0)
                                    If Bruch.TryParse(Parts(i), NewVal) = True Then List.Add(NewVal)
                                Next
                                If List.Count <= 0 Then Exit Sub
                                Value = List.ToArray
                                TagOffset += Position
                                For Each elem As Bruch_INT In CType(Value, Bruch_INT())
                                    _Convert.setInteger(Buffer, TagOffset, elem.Numerator) : TagOffset += 4
                                    _Convert.setInteger(Buffer, TagOffset, elem.Denominator) : TagOffset += 4
                                Next
                            Case TypeOf Value Is Bruch_INT
                                With CType(Value, Bruch_INT)
                                    _Convert.setInteger(Buffer, TagOffset + Position, .Numerator)
                                    _Convert.setInteger(Buffer, TagOffset + Position + 4, .Denominator)
                                End With
                            Case TypeOf Value Is Bruch_INT()

                                TagOffset += Position
                                For Each elem As Bruch_INT In CType(Value, Bruch_INT())
                                    _Convert.setInteger(Buffer, TagOffset, elem.Numerator) : TagOffset += 4
                                    _Convert.setInteger(Buffer, TagOffset, elem.Denominator) : TagOffset += 4
                                Next
                                ' This branch leaves the Sub directly; the other branches reach
                                ' the Exit Sub after the Select, with the same result.
                                Exit Sub
                            Case TypeOf Value Is Array
                                Dim List As New System.Collections.Generic.List(Of Bruch_INT)
                                With CType(Value, Array)
                                    Dim NewVal As Bruch_INT = Nothing
                                    For i As Integer = 0 To x - 1
                                        If Bruch.TryParse(.GetValue(i), NewVal) = True Then List.Add(NewVal)
                                    Next
                                End With
                                If List.Count <= 0 Then Exit Sub
                                Value = List.ToArray
                                TagOffset += Position
                                For Each elem As Bruch_INT In CType(Value, Bruch_INT())
                                    _Convert.setInteger(Buffer, TagOffset, elem.Numerator) : TagOffset += 4
                                    _Convert.setInteger(Buffer, TagOffset, elem.Denominator) : TagOffset += 4
                                Next

                            Case Else
                                Dim NewVal As Bruch_INT = Nothing
                                If Bruch.TryParse(Value, NewVal) = True Then
                                    _Convert.setInteger(Buffer, TagOffset + Position, NewVal.Numerator)
                                    _Convert.setInteger(Buffer, TagOffset + Position + 4, NewVal.Denominator)
                                End If
                        End Select
                        Exit Sub
                    ' FLOAT follows the LONG layout with 4-byte Single values: one value inline,
                    ' more at the stored offset.
                    Case TIFF_IFDType.FLOAT
                        If (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= w) = False AndAlso (1 <= CInt(Position + x)) AndAlso (CInt(Position + x) <= 1) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        Select Case w
                            Case 1
                                _Convert.setSingle(Buffer, TagOffset + 8, CType(Value, Single)) : Exit Sub
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setSingle(Buffer, TagOffset + Position, CType(Value, Single))
                                    Case Else
                                        If TypeOf Value Is Single() Then _Convert.setSingleArray(Buffer, TagOffset + Position, CType(Value, Single()), x) : Exit Sub
                                        With CType(Value, Array)
                                            For mc As Integer = 0 To x - 1
                                                _Convert.setSingle(Buffer, TagOffset, CType(.GetValue(mc), Single)) : TagOffset += 4
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    ' DOUBLE values take 8 bytes and are never inline. The only check is that
                    ' Position + x stays within the stored count.
                    Case TIFF_IFDType.DOUBLE
                        If (CInt(Position + x) <= w) = False Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
                        TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                        Select Case True
                            Case Value Is Nothing
                            ' Space-separated text is converted part by part with CDbl, which uses
                            ' the current culture's number format. Parts that fail are dropped by
                            ' the empty Catch, and each kept value is written as 8 bytes in order.
                            Case TypeOf Value Is String
                                Dim s As String = CType(Value, String)
                                Dim Parts() As String = s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                If Parts.Length <= 0 Then Exit Sub
                                Dim List As New System.Collections.Generic.List(Of Double)
                                Dim NewVal As Double = Nothing
                                For i As Integer = 0 To Parts.GetUpperBound(0)
                                    Try
                                        NewVal = CDbl(Parts(i))
                                        List.Add(NewVal)
                                    Catch : End Try
                                Next
                                If List.Count <= 0 Then Exit Sub
                                Value = List.ToArray
                                TagOffset += Position
                                For Each elem As Double In CType(Value, Double())
                                    _Convert.setDouble(Buffer, TagOffset, elem) : TagOffset += 8
                                Next
                            Case TypeOf Value Is Double
                                _Convert.setDouble(Buffer, TagOffset + Position, CType(Value, Double))
                            Case TypeOf Value Is Double()
                                TagOffset += Position
                                For Each elem As Double In CType(Value, Double())
                                    _Convert.setDouble(Buffer, TagOffset, elem) : TagOffset += 8
                                Next
                            Case TypeOf Value Is Bruch
                                With CType(Value, Bruch)
                                    _Convert.setDouble(Buffer, TagOffset + Position, .ToDouble)
                                End With
                            Case TypeOf Value Is Bruch()
                                TagOffset += Position
                                For Each elem As Bruch In CType(Value, Bruch())
                                    _Convert.setDouble(Buffer, TagOffset, elem.ToDouble) : TagOffset += 8
                                Next
                            ' All remaining values are cast to Array here, so Value must be an
                            ' array. Elements that CDbl cannot convert are skipped.
                            Case Else
                                Dim List As New System.Collections.Generic.List(Of Double)
                                With CType(Value, Array)
                                    Dim NewVal As Double = Nothing
                                    For mc As Integer = 0 To x - 1
                                        Try
                                            NewVal = CDbl(.GetValue(mc))
                                            List.Add(NewVal)
                                        Catch : End Try
                                    Next
                                End With
                                If List.Count <= 0 Then Exit Sub
                                Value = List.ToArray
                                TagOffset += Position
                                For Each elem As Double In CType(Value, Double())
                                    _Convert.setDouble(Buffer, TagOffset, elem) : TagOffset += 8
                                Next
                        End Select
                        Exit Sub
                End Select
                ' Reached only for types without a branch above, such as SUBIFD, because every
                ' handled branch leaves the Sub first.
                Throw New NotSupportedException(MTPhrases.UnsupportedTagType + Type.ToString)
            End Sub

            ''' <summary>
            ''' Reads Data of type TIFF_IFDType at a specified Position in a given Byte-Array.
            ''' </summary>
            ''' <param name="Buffer">A <see cref="Byte">Byte</see>-Array (e.g. a Proxy of <see cref="SmartTIFF.SmartIffElement._Array"></see>).</param>
            ''' <param name="TagOffset">The Offset of a tag in the given array.</param>
            ''' <param name="Type">The TIFF_IFDType describes what Data can be found in the given array.</param>
            Public Overloads Function ReadData(Buffer() As Byte, TagOffset As Integer, Type As TIFF_IFDType) As Object
                ' The count at TagOffset + 4 decides between inline and out-of-line storage. A
                ' count of 0 returns Nothing for every type.
                Dim ValueCount As Integer = _Convert.getInteger(Buffer, TagOffset + 4)
                If ValueCount = 0 Then Return Nothing
                Select Case Type
                    ' Up to 4 bytes are read from the value field itself. One byte comes back as a
                    ' Byte and more as a Byte array. Larger counts follow the stored offset, which
                    ' is range-checked before reading.
                    Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED

                        Select Case ValueCount
                            Case Is = 1
                                Return Buffer(TagOffset + 8)
                            Case 2, 3, 4
                                Return _Convert.getByteArray(Buffer, TagOffset + 8, ValueCount)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 1)
                                Return _Convert.getByteArray(Buffer, TagOffset, ValueCount)
                        End Select
                    Case TIFF_IFDType.ASCIIZ
                        Dim s As String
                        Select Case ValueCount
                            Case Is = 1
                                ' A single character is Chr of the one inline byte. Counts of 2-4
                                ' are read inline, and longer text at the range-checked offset.
                                s = Chr(Buffer(TagOffset + 8))
                            Case 2, 3, 4
                                s = Convert.getString(Buffer, TagOffset + 8, ValueCount)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 1)
                                s = Convert.getString(Buffer, TagOffset, ValueCount)
                        End Select
                        ' One trailing null is removed. A stored "abc" plus null (count 4) returns
                        ' "abc"; text without a trailing null is returned as it is.
                        If s.EndsWith(vbNullChar) Then
                            With s
                                Return .Substring(0, .Length - 1)
                            End With
                        Else
                            Return s
                        End If
                    ' Two SHORT values fit in the 4-byte field, so counts 1 and 2 are inline. One
                    ' value returns a UInt16; more return an array.
                    Case TIFF_IFDType.SHORT
                        Select Case ValueCount
                            Case Is = 1
                                Return _Convert.getUShort(Buffer, TagOffset + 8)
                            Case Is = 2
                                Return _Convert.getUShortArray(Buffer, TagOffset + 8, ValueCount)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 2)
                                Return _Convert.getUShortArray(Buffer, TagOffset, ValueCount)
                        End Select
                    ' Only one LONG fits inline. Any other count reads a UInt32 array from the
                    ' stored offset after checking ValueCount * 4 bytes.
                    Case TIFF_IFDType.LONG
                        Dim x As Integer = ValueCount
                        Select Case x
                            Case 1
                                Return _Convert.getUInteger(Buffer, TagOffset + 8)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 4)
                                Return _Convert.getUIntegerArray(Buffer, TagOffset, ValueCount)
                        End Select
                    ' Each RATIONAL takes 8 bytes, so even a single one is read from the stored
                    ' offset. ValueCount * 8 bytes are checked before numerator and denominator
                    ' are read.
                    Case TIFF_IFDType.RATIONAL
                        TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                        CheckDataRange(Buffer, TagOffset, ValueCount, 8)
                        Dim x As Integer = ValueCount
                        Select Case x
                            Case 1
                                Return New Bruch_UINT(_Convert.getUInteger(Buffer, TagOffset), _Convert.getUInteger(Buffer, TagOffset + 4))
                            Case Else
                                ' Several fractions are read in order into an array, 8 bytes
                                ' apart.
                                Dim List(ValueCount - 1) As Bruch_UINT
                                Dim LB As Integer = List.GetUpperBound(0)
                                For i As Integer = 0 To LB
                                    List(i) = New Bruch_UINT(_Convert.getUInteger(Buffer, TagOffset), _Convert.getUInteger(Buffer, TagOffset + 4)) : TagOffset += 8
                                Next
                                Return List
                        End Select
                    ' SBYTE mirrors BYTE: up to 4 inline, converted to signed values.
                    Case TIFF_IFDType.SBYTE
                        Select Case ValueCount
                            Case 1
                                Return CType(Buffer(TagOffset + 8), SByte)
                            Case 2, 3, 4
                                Return _Convert.getSByteArray(Buffer, TagOffset + 8, ValueCount)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 1)
                                Return _Convert.getSByteArray(Buffer, TagOffset, ValueCount)
                        End Select
                    Case TIFF_IFDType.SSHORT
                        ' SSHORT mirrors SHORT: counts 1 and 2 inline, signed 16-bit values.
                        Select Case ValueCount
                            Case 1
                                Return _Convert.getShort(Buffer, TagOffset + 8)
                            Case 2
                                Return _Convert.getShortArray(Buffer, TagOffset + 8, ValueCount)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 2)
                                Return _Convert.getShortArray(Buffer, TagOffset, ValueCount)
                        End Select
                    Case TIFF_IFDType.SLONG
                        ' SLONG mirrors LONG: one Int32 inline, otherwise an Int32 array from the
                        ' stored offset.
                        Dim x As Integer = ValueCount
                        Select Case x
                            Case 1
                                Return _Convert.getInteger(Buffer, TagOffset + 8)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 4)
                                Return _Convert.getIntegerArray(Buffer, TagOffset, ValueCount)
                        End Select
                    Case TIFF_IFDType.SRATIONAL
                        ' SRATIONAL mirrors RATIONAL with signed parts: always at the stored
                        ' offset, 8 bytes each.
                        TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                        CheckDataRange(Buffer, TagOffset, ValueCount, 8)
                        Dim x As Integer = ValueCount
                        Select Case x
                            Case 1
                                Return New Bruch_INT(_Convert.getInteger(Buffer, TagOffset), _Convert.getInteger(Buffer, TagOffset + 4))
                            Case Else
                                Dim List(ValueCount - 1) As Bruch_INT
                                Dim LB As Integer = List.GetUpperBound(0)
                                For i As Integer = 0 To LB
                                    List(i) = New Bruch_INT(_Convert.getInteger(Buffer, TagOffset), _Convert.getInteger(Buffer, TagOffset + 4)) : TagOffset += 8
                                Next
                                Return List
                        End Select
                    Case TIFF_IFDType.FLOAT
                        ' FLOAT mirrors LONG with Single values: one inline, otherwise an array
                        ' from the stored offset.
                        Dim x As Integer = ValueCount
                        Select Case x
                            Case 1
                                Return _Convert.getSingle(Buffer, TagOffset + 8)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 4)
                                Return _Convert.getSingleArray(Buffer, TagOffset, ValueCount)
                        End Select
                    Case TIFF_IFDType.DOUBLE
                        ' DOUBLE values are never inline, so both branches follow the stored
                        ' offset. A count of 1 returns a Double; more return a Double array.
                        Select Case ValueCount
                            Case 1
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 8)
                                Return _Convert.getDouble(Buffer, TagOffset)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 8)
                                Return _Convert.getDoubleArray(Buffer, TagOffset, ValueCount)
                        End Select
                    ' For one sub-IFD pointer, the value field itself is the IFD offset relative
                    ' to the TIFF header. The new SmartIFD gets this IFD as parent and the same
                    ' ReadOffset. Several pointers are read as 4-byte offsets from the stored
                    ' offset.
                    Case TIFF_IFDType.SUBIFD
                        Dim x As Integer = ValueCount
                        Select Case x
                            Case 1
                                Return New SmartTIFF.SmartIFD(Me, _Convert.getInteger(Buffer, TagOffset + 8), _ReadOffset)
                            Case Else
                                TagOffset = _Convert.getInteger(Buffer, TagOffset + 8) + _ReadOffset
                                CheckDataRange(Buffer, TagOffset, ValueCount, 4)
                                Dim List(ValueCount - 1) As SmartTIFF.SmartIFD
                                Dim LB As Integer = List.GetUpperBound(0)
                                For i As Integer = 0 To LB
                                    List(i) = New SmartTIFF.SmartIFD(Me, _Convert.getInteger(Buffer, TagOffset), _ReadOffset) : TagOffset += 4
                                Next
                                Return List
                        End Select
                End Select
                Return Nothing
            End Function

            ''' <summary>
            ''' Throws unless Count items of size bytes, starting at Offset, lie inside Buffer. The
            ''' product is computed in Long so that a huge count cannot overflow. A 100-byte buffer
            ''' with Offset 90, Count 3 and size 4 needs 12 bytes but has 10, so it throws.
            ''' </summary>
            Private Shared Sub CheckDataRange(Buffer() As Byte, Offset As Integer, Count As Integer, size As Integer)
                If Count < 0 OrElse Offset < 0 OrElse CLng(Count) * size > CLng(Buffer.Length) - Offset Then Throw New IndexOutOfRangeException(MTPhrases.OffsetOutOfIndex)
            End Sub

            ''' <summary>
            ''' Returns a <see cref="UNI_Tag">UNI_Tag</see> instance filled with content read from the IFD.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <seealso cref="TagValue(Integer)">Return the value of a given tag-nr.</seealso>
            ''' <seealso cref="CalcOffsetOfTag(Integer)">Read the offset of a Tag.</seealso>
            ''' <seealso cref="TagType(Integer)">Return the IFDType of a given tag-nr.</seealso>
            Public Overloads Function Tag(ByVal TagNr As Integer) As UNI_Tag Implements UNI_IFD.Tag
                ' Finds the entry, reads its stored type code from bytes 2-3, and decodes the
                ' value with that type. A missing tag returns Nothing rather than an empty
                ' UNI_Tag.
                Dim TagOffset As Int32 = CalcOffsetOfTag(TagNr)
                If TagOffset = -1 Then Return Nothing
                Dim Temp() As Byte = _Root._Array
                Dim FieldType As TIFF_IFDType = CType(_Convert.getUShort(Temp, TagOffset + 2), TIFF_IFDType)
                Dim Result As New UNI_Tag
                With Result
                    .Tag = CType(TagNr, ExifTag)
                    .ValueType = FieldType
                    .Value = ReadData(Temp, TagOffset, FieldType)
                End With
                Return Result
            End Function

            ''' <summary>
            ''' Returns a <see cref="UNI_Tag">UNI_Tag</see> instance filled with content
            ''' read from the IFD.
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            ''' <seealso cref="TagValue(Integer)">Return the value of a given tag-nr.</seealso>
            ''' <seealso cref="CalcOffsetOfTag(Integer)">Read the offset of a Tag.</seealso>
            ''' <seealso cref="TagType(Integer)">Return the IFDType of a given tag-nr.</seealso>
            Public Overloads Function Tag(ByVal TagNr As ExifTag) As UNI_Tag Implements UNI_IFD.Tag
                ' The enumeration value is narrowed to UInt16, then widened for the Integer
                ' lookup. Otherwise this matches the Integer overload, but the result keeps the
                ' caller's ExifTag.
                Dim TagOffset As Int32 = CalcOffsetOfTag(CType(TagNr, UInt16))
                If TagOffset = -1 Then Return Nothing
                Dim Temp() As Byte = _Root._Array
                Dim FieldType As TIFF_IFDType = CType(_Convert.getUShort(Temp, TagOffset + 2), TIFF_IFDType)
                Dim Result As New UNI_Tag
                With Result
                    .Tag = TagNr
                    .ValueType = FieldType
                    .Value = ReadData(Temp, TagOffset, FieldType)
                End With
                Return Result
            End Function

            ''' <summary>
            ''' Returns True, if the Tag exists, otherwise False.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <remarks>The given tag-number must exists in the TIFF-Directory-Entries. The value is NOT checked (if the offset is nothing, the function returns True).</remarks>
            Public Overloads Function TagExists(ByVal TagNr As Int32) As Boolean Implements UNI_IFD.TagExists
                ' Only the directory entry is checked. A tag with a count of 0, whose value reads
                ' as Nothing, still exists.
                Return Me.CalcOffsetOfTag(TagNr) > -1
            End Function

            ''' <summary>
            ''' Returns True, if the Tag exists, otherwise False.
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            ''' <remarks>The given tag-number must exists in the TIFF-Directory-Entries. The value is NOT checked (if the offset is nothing, the function returns True).</remarks>
            Public Overloads Function TagExists(ByVal TagNr As ExifTag) As Boolean Implements UNI_IFD.TagExists
                ' Same test as the Integer overload after narrowing the enumeration value to
                ' UInt16.
                Return Me.CalcOffsetOfTag(CType(TagNr, UInt16)) > -1
            End Function

            ''' <summary>
            ''' Returns the number of elements that will be read with <see cref="TagValue(Integer)">TagValue(ByVal TagNr As Integer)</see>.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            Public Function TagLength(ByVal TagNr As Integer) As Integer Implements UNI_IFD.TagLength
                Dim TagOffset As Int32 = Me.CalcOffsetOfTag(TagNr)
                If TagOffset < 0 Then Return 0
                ' The raw count from bytes 4-7 of the entry: for a text "abc" with its null, 4. A
                ' missing tag gives 0.
                Return _Convert.getInteger(_Root._Array, TagOffset + 4)
            End Function

            ''' <summary>
            ''' Returns the number of elements that will be read with <see cref="TagValue(Integer)">TagValue(ByVal TagNr As Integer)</see>.
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            Public Function TagLength(ByVal TagNr As ExifTag) As Integer Implements UNI_IFD.TagLength
                Dim TagOffset As Int32 = Me.CalcOffsetOfTag(CType(TagNr, UInt16))
                If TagOffset < 0 Then Return 0
                Return _Convert.getInteger(_Root._Array, TagOffset + 4)
            End Function

            ''' <summary>
            ''' Returns the IFDType of a given Tag-Number in the current IFD.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            Public Function TagType(ByVal TagNr As Integer) As TIFF_IFDType Implements UNI_IFD.TagType
                Dim TagOffset As Integer = Me.CalcOffsetOfTag(TagNr)
                If TagOffset < 0 Then Return TIFF_IFDType.Unknown
                ' The stored type code is cast as it is, so a code outside the enumeration comes
                ' back unchanged. A missing tag gives Unknown.
                Return CType(_Convert.getUShort(_Root._Array, TagOffset + 2), TIFF_IFDType)
            End Function

            ''' <summary>
            ''' Returns the IFDType of a given Tag-Number in the current IFD.
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            Public Function TagType(ByVal TagNr As ExifTag) As TIFF_IFDType Implements UNI_IFD.TagType
                Dim TagOffset As Integer = Me.CalcOffsetOfTag(CType(TagNr, UInt16))
                If TagOffset < 0 Then Return TIFF_IFDType.Unknown
                ' Same as the Integer overload after narrowing the enumeration value to UInt16.
                Return CType(_Convert.getUShort(_Root._Array, TagOffset + 2), TIFF_IFDType)
            End Function

            ''' <summary>
            ''' Sets the Value of a given Tag-Number.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <param name="Position">The relative start-position of tag-data to write. For instance 2 if the last two-byte value is not to be rewritten</param>
            Default Public Overloads WriteOnly Property TagValueWrite(ByVal TagNr As Integer, Optional Position As Integer = 0) As Object
                Set(value As Object)
                    ' A missing tag is silently ignored. Otherwise the value is written in place
                    ' in the root array, using the type stored in the entry, which can raise the
                    ' entry's count for inline data.
                    Dim TagOffset As Integer = Me.CalcOffsetOfTag(TagNr)
                    If TagOffset = -1 Then Exit Property
                    Dim Temp() As Byte = _Root._Array
                    Dim FieldType As TIFF_IFDType = CType(_Convert.getUShort(Temp, TagOffset + 2), TIFF_IFDType)
                    Me.WriteData(Temp, TagOffset, FieldType, value, Position)
                End Set
            End Property

            ''' <summary>
            ''' Returns the value of a given tag-number (if multiple elements are read, the value will be returned as Array).
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <seealso cref="TagLength(Integer)">Number of elements that will be read in this function.</seealso>
            ''' <seealso cref="CalcOffsetOfTag(Integer)">Offset-Address of Tag in relation to UNI_IFD.StartOffset.</seealso>
            Public Overloads Function TagValue(ByVal TagNr As Integer) As Object Implements UNI_IFD.TagValue
                Dim TagOffset As Integer = Me.CalcOffsetOfTag(TagNr)
                If TagOffset = -1 Then Return Nothing
                Dim Temp() As Byte = _Root._Array
                Dim FieldType As TIFF_IFDType = CType(_Convert.getUShort(Temp, TagOffset + 2), TIFF_IFDType)
                ' Decodes with the entry's own stored type, so the returned object's type depends
                ' on the file rather than on the caller.
                Return Me.ReadData(Temp, TagOffset, FieldType)
            End Function

            ''' <summary>
            ''' Returns the value of a given tag-number (if multiple elements are read, the value will be returned as Array).
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            ''' <seealso cref="TagLength(Integer)">Number of elements that will be read in this function.</seealso>
            ''' <seealso cref="CalcOffsetOfTag(Integer)">Offset-Address of Tag in relation to UNI_IFD.StartOffset.</seealso>
            Public Overloads Function TagValue(ByVal TagNr As ExifTag) As Object Implements UNI_IFD.TagValue
                Dim TagOffset As Integer = Me.CalcOffsetOfTag(CType(TagNr, UInt16))
                If TagOffset = -1 Then Return Nothing
                Dim Temp() As Byte = _Root._Array
                Dim FieldType As TIFF_IFDType = CType(_Convert.getUShort(Temp, TagOffset + 2), TIFF_IFDType)
                ' Same as the Integer overload after narrowing the enumeration value to UInt16.
                Return Me.ReadData(Temp, TagOffset, FieldType)
            End Function

            ''' <summary>
            ''' Returns the value of a given tag-number (if multiple elements are read, the value will be returned as Array).
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            ''' <seealso cref="TagLength(Integer)">Number of elements that will be read in this function.</seealso>
            ''' <seealso cref="CalcOffsetOfTag(Integer)">Offset-Address of Tag in relation to UNI_IFD.StartOffset.</seealso>
            Public Overloads Function TagValue(ByVal TagNr As ExifTag, FieldType As TIFF_IFDType) As Object
                ' Decodes with the caller's type instead of the stored one, so the same bytes can
                ' be read another way. The count still comes from the entry.
                Dim TagOffset As Integer = Me.CalcOffsetOfTag(CType(TagNr, UInt16))
                If TagOffset = -1 Then Return Nothing
                Return Me.ReadData(_Root._Array, TagOffset, FieldType)
            End Function

            ''' <summary>
            ''' Returns True if a child-instance of <seealso cref="SmartIFD">IFD</seealso> was found in structure.
            ''' </summary>
            Public Function ChildExists() As Boolean
                ' A child exists only for a positive next-IFD offset. 0 marks the end of the
                ' chain, and is also left when reading the pointer failed.
                Return _ChildOffset > 0
            End Function

            ''' <summary>
            ''' Offset of the next IFD relative to the TIFF header, read right after the entries.
            ''' </summary>
            Private _ChildOffset As Int32
            ''' <summary>
            ''' Entry count read in the constructor; values above 1024 never get here because the
            ''' constructor throws first.
            ''' </summary>
            Private _TagCount As Integer

            ''' <summary>
            ''' Return the Child-IFD (if <see cref="ChildExists()">ChildExists</see> is True), otherwise NULL will be returned.
            ''' </summary>
            ''' <seealso cref="SmartTIFF.IFDList">Returns the List of IFD's.</seealso>
            Public Function Child() As SmartIFD
                ' A new SmartIFD is built on every call, with this IFD as parent. If its
                ' construction throws, for example for a count over 1024, Nothing is returned
                ' instead.
                Try
                    If _ChildOffset > 0 Then
                        Return New SmartIFD(Me, _ChildOffset, _ReadOffset)
                    End If
                Catch
                    Return Nothing
                End Try
                Return Nothing
            End Function

        End Class

    End Class

End Namespace
