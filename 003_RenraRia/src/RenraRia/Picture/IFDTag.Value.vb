Imports System.Text

Namespace RenraRia.Picture
    Partial Public Class IFDTag
        Implements ICloneable

        ''' <summary>
        ''' Stores a value without marking Root dirty, unlike Value and the one-argument SetValue.
        ''' Only ASCII and UTF8 tags get special handling. For those, a string that ends in
        ''' gdo(ChrW(1)) is stored with that last character removed. An IFD is stored and the tag's
        ''' ValueType becomes SUBIFD. Any other value reaches the plain assignment at the end. For
        ''' every other ValueType, the value is stored as given.
        ''' </summary>
        Public Property InternValue As Object
            Get
                Return mv_Value
            End Get
            Set(value As Object)
                Select Case ValueType
                    Case TIFF_IFDType.ASCII, TIFF_IFDType.UTF8
                        ' Select Case True runs the first Case whose test is True, so the order of
                        ' these type checks decides which branch an object takes.
                        Select Case True
                            Case value Is Nothing
                                mv_Value = Nothing
                                Return
                            ' A string without the trailing terminator leaves this Select and is
                            ' stored unchanged by the assignment after it.
                            Case TypeOf value Is String
                                Dim sstr As String = DirectCast(value, String)
                                If sstr.Length > 0 AndAlso sstr.EndsWith(gdo(ChrW(1))) Then
                                    mv_Value = sstr.Substring(0, sstr.Length - 1)   ' Strip the NULL character
                                    Return
                                End If
                                sstr = Nothing
                            Case TypeOf value Is IFD
                                Dim ifd1 As IFD = TryCast(value, IFD)
                                ' If the cast fails, the method returns and the previous value
                                ' stays in place.
                                If ifd1 Is Nothing Then Return
                                mv_Value = value
                                ValueType = TIFF_IFDType.SUBIFD
                                Return
                            Case TypeOf value Is Tiff
                                ' Unhooks the previous Tiff before the new one is stored. Any
                                ' failure while unhooking is swallowed, so a previous value that
                                ' is not a Tiff does not stop the assignment.
                                If DirtyHandler Then
                                    Try
                                        RemoveHandler CType(mv_Value, Tiff).IsChanged, AddressOf OnChanged       ' Remove the handler
                                    Catch
                                    End Try
                                End If
                                mv_Value = value
                                ' A Tiff value forwards its IsChanged events to OnChanged. After
                                ' this line, execution falls through to the assignment below,
                                ' which stores the same object again.
                                AddHandler CType(mv_Value, Tiff).IsChanged, AddressOf OnChanged       ' Add the handler
                        End Select
                End Select
                mv_Value = value
            End Set
        End Property

        Public Property Value As Object
            Get
                Return mv_Value
            End Get
            Set(value As Object)
                ' Detaches from the previous Tiff first, so a replaced Tiff no longer marks this
                ' container dirty. DirtyHandler is cleared only if the removal succeeds.
                If DirtyHandler Then
                    Try
                        RemoveHandler CType(mv_Value, Tiff).IsChanged, AddressOf OnChanged       ' Remove the handler
                        DirtyHandler = False
                    Catch
                    End Try
                End If
                Select Case ValueType
                    Case TIFF_IFDType.ASCII, TIFF_IFDType.UTF8
                        ' Only ASCII and UTF8 tags whose new value is a non-empty string ending in
                        ' gdo(ChrW(1)) are passed through CheckString. Every other value,
                        ' including a string without that ending, is stored as given further down.
                        If Not String.IsNullOrEmpty(TryCast(value, String)) Then
                            If DirectCast(value, String).EndsWith(gdo(ChrW(1))) Then
                                mv_Value = CheckString(value)
                                If Root IsNot Nothing Then
                                    Root.Dirty = True
                                End If
                                Return
                            End If
                        End If
                End Select
                ' Subscribing and setting DirtyHandler together lets the next assignment know that
                ' a handler must be removed.
                Dim t1 As Tiff = TryCast(value, Tiff)
                If t1 IsNot Nothing Then
                    AddHandler CType(value, Tiff).IsChanged, AddressOf OnChanged       ' Add the handler
                    DirtyHandler = True
                End If
                ' Root is marked dirty on every path through this setter that stores a value.
                mv_Value = value
                If Root IsNot Nothing Then
                    Root.Dirty = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Called through the Tiff IsChanged subscription made in Value. It passes a change inside
        ''' the embedded Tiff up to the owning container. Nothing happens when the tag has no Root.
        ''' </summary>
        Protected Sub OnChanged()
            Dim r As TiffContainer = Root
            If r IsNot Nothing Then
                Root.Dirty = True
            End If
        End Sub

        ''' <summary>
        ''' Marks the container dirty before storing. Unlike Value, it always passes the value
        ''' through CheckString and does not touch the Tiff event subscription.
        ''' </summary>
        Public Sub SetValue(value As Object)
            Dim r As TiffContainer = Root
            If r IsNot Nothing Then
                Root.Dirty = True
            End If
            mv_Value = CheckString(value)
        End Sub

        ''' <summary>
        ''' Setting a value in an Array
        ''' </summary>
        ''' <param name="value">The value to set</param>
        ''' <param name="index">The array element index</param>
        Public Sub SetValue(value As Object, index As Integer)
            ' Nothing, an array or an index outside 0 to Length()-1 is ignored without any error.
            ' For an array value, Length() is the element count, so index 4 in a five-element
            ' array is the last position accepted.
            If value Is Nothing Then Return
            If TryCast(value, Array) IsNot Nothing Then Return
            If index < 0 Then Return
            If index >= Length() Then Return ' Out of bounds of the Array

            ' This overload does not set Root.Dirty on either branch.
            If TryCast(mv_Value, Array) IsNot Nothing Then
                Dim m_Value As Array = CType(mv_Value, Array)  ' This is an Array
                Try
                    ' The array keeps its element type, so a value that cannot be stored in it
                    ' throws. The exception is then reported through Root.Error, but only when the
                    ' tag has a Root; without a Root, the failure is silent.
                    m_Value.SetValue(CheckString(value), index)
                Catch
                    Dim r As TiffContainer = Root
                    If r IsNot Nothing Then
                        Root.Error.Raise(-2147221489, gdo("PŢɥ̩") & TiffName() & gdo("*ĸȡ") & IFD.ResourceString(IFD.ResourceIndex.IncorrectDataTypePassed), Me.GetType().Name & gdo(""), gdo("Lłɇ̸С") & CType(Parent, IFD).Name & gdo("") & Tag.ToString() & gdo(".ġ") & IFD.ResourceString(IFD.ResourceIndex.Type) & gdo("8ġ") & CUInt(ValueType) & gdo(";") & TypeName(value))
                    End If
                End Try
                m_Value = Nothing
            Else                                                ' This holds the first element in the array
                ' When the value is not an array, the whole value is replaced, whatever index
                ' passed the bounds check.
                mv_Value = CheckString(value)
            End If
        End Sub

        Public Function IsArray() As Boolean
            Return TypeOf mv_Value Is Array
        End Function

        ' This returns only the LENGTH part of the IFDTag. The Width() function returns width in Bytes * LENGTH
        Public Function Length() As UInteger
            ' SHORT To IFD is a range over the numeric values of TIFF_IFDType. Which types reach
            ' this first branch therefore depends on that enum's order, and a type inside the
            ' range never reaches the ASCII or UTF8 Cases further down.
            Select Case ValueType
                Case TIFF_IFDType.BYTE, TIFF_IFDType.SHORT To TIFF_IFDType.IFD
                    If mv_Value Is Nothing Then Return 0UI
                    If IsArray() Then Return CUInt(CType(mv_Value, Array).Length)
                    Dim temp1 As Binary = TryCast(mv_Value, Binary)
                    ' A single non-array, non-Binary value counts as one element.
                    If temp1 Is Nothing Then Return 1UI
                    Dim bin As Binary = CType(mv_Value, Binary)
                    Select Case ValueType
                        Case TIFF_IFDType.BYTE, TIFF_IFDType.SBYTE, TIFF_IFDType.UNDEFINED
                            Return CUInt(bin.Count)
                        Case TIFF_IFDType.ASCII
                            Return CUInt(bin.Count + 1)
                        Case TIFF_IFDType.UTF8
                            Return CUInt(bin.Count + 1)
                        Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT
                            ' A Binary value is measured in elements of the tag's type, rounded
                            ' up. For example, 5 bytes as SHORT give (5+1)>>1 = 3, and 5 bytes as
                            ' LONG give (5+3)>>2 = 2.
                            Return CUInt((bin.Count + 1) >> 1)
                        Case TIFF_IFDType.LONG, TIFF_IFDType.SLONG, TIFF_IFDType.IFD, TIFF_IFDType.FLOAT
                            Return CUInt((bin.Count + 3) >> 2)
                        Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL, TIFF_IFDType.DOUBLE
                            Return CUInt((bin.Count + 7) >> 3)
                        Case Else
                            Return CUInt(bin.Count)
                    End Select
                Case TIFF_IFDType.ASCII
                    If mv_Value IsNot Nothing Then
                        Return CUInt(CStr(mv_Value).Length + 1)   ' For the final ">NULL<" byte
                    End If
                    Return 0UI
                Case TIFF_IFDType.UTF8
                    If mv_Value IsNot Nothing Then
                        ' Counts encoded bytes rather than characters, plus one for the
                        ' terminator. For example, "é" is 2 UTF-8 bytes, so the result is 3.
                        Return CUInt(System.Text.Encoding.UTF8.GetByteCount(CStr(mv_Value)) + 1)
                    End If
                    Return 0UI
                Case Else
                    If mv_Value IsNot Nothing Then
                        Return 1UI
                    End If
                    Return 0UI
            End Select
        End Function

        ''' <summary>
        ''' This returns the WIDTH in Bytes. The mv_Value is equal to Count * Width
        ''' </summary>
        ''' <returns></returns>
        Public Function Width() As UInteger
            ' Whole-block values (IFD, MakerNotes, Binary, Tiff) return their full byte size,
            ' padded to an even count, instead of a per-element size. For example, a DataLength of
            ' 7 gives 7 + (7 And 1) = 8.
            If TypeOf mv_Value Is IFD Then
                ' Check WORD Boundary
                Dim dlength As UInteger = CType(mv_Value, IFD).DataLength()
                Return dlength + (dlength And 1UI)
            End If
            If TypeOf mv_Value Is MakerNotes Then
                ' Check WORD Boundary
                Dim dlength As UInteger = CType(mv_Value, MakerNotes).DataLength()
                Return dlength + (dlength And 1UI)
            End If
            If TypeOf mv_Value Is IFD() Then
                Dim ifds As IFD() = CType(mv_Value, IFD())
                Dim dlength As UInteger = 0UI
                For i As Integer = 0 To ifds.GetUpperBound(0)
                    dlength += ifds(i).DataLength()         ' Note that IFD Data Length includes the WORD Boundary byte
                Next
                ' Space for an offset table followed by the blocks. For example, two IFDs of 20
                ' and 30 bytes give 50 + 2*4 = 58. This matches the layout produced by Write.
                Return dlength + CUInt(ifds.Length * 4)   ' IFD pointers are all four bytes wide
            End If
            If TypeOf mv_Value Is Binary Then
                Dim bin As Binary = CType(mv_Value, Binary)
                If bin.Count > 4 Then   ' Check if this is only a four byte Undefined
                    Dim v1 As UInteger = CUInt(bin.Count)         ' Return the correct data length if "variable"
                    Return v1 + (v1 And 1UI)
                End If
                ' A Binary value of four bytes or fewer fits in the Value/Offset field, so it
                ' needs no separate data space.
                Return 0UI
            End If
            If TypeOf mv_Value Is Tiff Then
                Dim vl As UInteger = CUInt(CType(Me.mv_Value, Tiff).DataLength())
                Return vl + (vl And 1UI)
            End If
            ' For simple values, this is the size of one element. DataLength multiplies it by
            ' Length().
            Select Case ValueType
                Case TIFF_IFDType.BYTE, TIFF_IFDType.SBYTE, TIFF_IFDType.UNDEFINED
                    Return 1UI
                Case TIFF_IFDType.ASCII, TIFF_IFDType.UTF8
                    Return 1UI
                Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT
                    Return 2UI
                Case TIFF_IFDType.FLOAT, TIFF_IFDType.LONG, TIFF_IFDType.SLONG, TIFF_IFDType.IFD
                    Return 4UI
                Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL, TIFF_IFDType.DOUBLE
                    Return 8UI
                Case Else
                    Return 1UI
            End Select
        End Function

        ' Return the checked data length for both IFD and simple tags
        ' If the tag value is four or less bytes in length it is encoded in the Value/Offset data and the returned value is calculated by Length * Width.
        ' Otherwise it is an Offset value and the returned amount is a calculated amount of bytes by Length * Width
        Public Function DataLength() As UInteger
            ' For IFD and Array of IFD...always return the calculated amount of bytes
            Dim nifd As IFD = TryCast(mv_Value, IFD)
            ' Container values return Width(), which already includes the padding. Binary values
            ' of four bytes or fewer therefore return 0 here.
            If nifd IsNot Nothing Then Return Width()

            Dim ifdlist As IFD() = TryCast(mv_Value, IFD())
            If ifdlist IsNot Nothing Then Return Width()

            Dim undef As Binary = TryCast(mv_Value, Binary)
            If undef IsNot Nothing Then Return Width()

            Dim makernote As MakerNotes = TryCast(mv_Value, MakerNotes)
            If makernote IsNot Nothing Then Return Width()

            Dim ttiff As Tiff = TryCast(mv_Value, Tiff)
            If ttiff IsNot Nothing Then Return Width()

            ' Simple values stored in the entry itself need no extra space and give 0. Otherwise
            ' the size is padded to even. For example, 5 BYTE values give 1*5 = 5, padded to 6.
            ' Three SHORT values give 2*3 = 6 and stay 6.
            If IsOffset() Then
                ' Return checked value
                Dim vl As UInteger = Width() * Length()
                Return vl + (vl And 1UI)
            End If
            Return 0UI
        End Function

        ''' <summary>
        ''' ValueOffset is where this tag's four-byte Value/Offset field is written. LastIFD is
        ''' where data that does not fit there starts. LastIFD is passed ByVal, so the caller has to
        ''' advance its own position, for example by DataLength().
        ''' </summary>
        Public Sub Write(ByVal stream As TiffStruct, ByVal LastIFD As UInteger)
            ' Case TypeOf mv_Value Is Object matches any non-null value that is neither a String
            ' nor an Array. As a result, the final Case Else is reached only when mv_Value is
            ' Nothing.
            Select Case True
                Case TypeOf mv_Value Is String
                    If IsOffset() Then
                        ' The terminator is appended back here, which matches the extra one that
                        ' Length() counts for ASCII and UTF8.
                        stream.Write(ValueType, LastIFD, CStr(mv_Value) & gdo(ChrW(1)), Length())
                    Else
                        stream.Write(ValueType, ValueOffset, CStr(mv_Value) & gdo(ChrW(1)), Length())   ' Value in Value/Offset
                    End If
                Case TypeOf mv_Value Is Array
                    If CType(mv_Value, Array).Length > 0 Then
                        Select Case True
                            Case TypeOf mv_Value Is IFD()
                                Dim ifds() As IFD = CType(mv_Value, IFD())
                                Dim lastcount As Integer = ifds.GetUpperBound(0)
                                ' A single IFD is written directly at LastIFD, and its position is
                                ' stored in the Value/Offset field.
                                If lastcount = 0 Then
                                    stream.WriteLONG(ValueOffset, LastIFD)    ' Write the Offset first
                                    Dim firstIfd As IFD = ifds(0)
                                    firstIfd.Write(stream, LastIFD)
                                    firstIfd = Nothing
                                ElseIf lastcount > -1 Then
                                    Dim offset As UInteger = LastIFD
                                    stream.WriteLONG(ValueOffset, LastIFD)    ' Write the Offset first
                                    ' With several IFDs, the Value/Offset field points to a table
                                    ' of offsets, and the IFDs follow that table. For example,
                                    ' three IFDs with LastIFD at 1000 put the table at 1000 to
                                    ' 1011 and the first IFD at 1012. Each later IFD starts after
                                    ' the previous one's DataLength.
                                    LastIFD += CUInt((lastcount + 1) << 2)  ' Update first IFD Offset
                                    For i As Integer = 0 To ifds.GetUpperBound(0)
                                        stream.WriteLONG(offset, LastIFD)   ' write multiple IFD offsets
                                        offset += 4UI
                                        Dim subIfd As IFD = ifds(i)
                                        subIfd.Write(stream, LastIFD)
                                        LastIFD += subIfd.DataLength()
                                        subIfd = Nothing
                                    Next
                                End If
                                ifds = Nothing
                            Case Else
                                If IsOffset() Then
                                    stream.Write(ValueType, LastIFD, mv_Value, Length())
                                Else
                                    stream.Write(ValueType, ValueOffset, mv_Value, Length())
                                End If
                        End Select
                    End If
                Case TypeOf mv_Value Is Object
                    Select Case True
                        Case TypeOf mv_Value Is IFD
                            stream.WriteLONG(ValueOffset, LastIFD)
                            Dim subIfd As IFD = CType(mv_Value, IFD)
                            subIfd.Write(stream, LastIFD)
                            subIfd = Nothing
                        Case TypeOf mv_Value Is MakerNotes
                            Dim mnote As MakerNotes = CType(mv_Value, MakerNotes)  ' A single value from MakerNotes
                            Dim v1 As UInteger = mnote.DataLength()
                            ' For a block longer than four bytes, its length goes into the four
                            ' bytes before ValueOffset and its position into ValueOffset, and the
                            ' body goes to LastIFD. Otherwise the body is written inline at
                            ' ValueOffset.
                            If v1 > 4 Then   ' Check if this is only a four byte Undefined
                                stream.WriteLONG(ValueOffset - 4UI, v1)
                                stream.WriteLONG(ValueOffset, LastIFD)                           ' Write the Offset first
                                mnote.Write(stream, LastIFD)
                            Else
                                mnote.Write(stream, ValueOffset)
                            End If
                            mnote = Nothing
                        Case TypeOf mv_Value Is Binary
                            Dim bin As Binary = CType(mv_Value, Binary)
                            ' The threshold of four bytes matches Width(), which reports 0 for a
                            ' Binary of this size or less.
                            If bin.Count > 4 Then   ' Check if this is only a four byte Undefined
                                stream.Write(TIFF_IFDType.BYTE, LastIFD, bin.getByteArray(0, -1), CUInt(bin.Count))
                                stream.WriteLONG(ValueOffset - 4UI, Length())
                            Else
                                stream.Write(TIFF_IFDType.BYTE, ValueOffset, bin.getByteArray(0, -1), CUInt(bin.Count))
                            End If
                            bin = Nothing
                        Case TypeOf mv_Value Is Tiff
                            Dim preview As Tiff = CType(mv_Value, Tiff)
                            Dim dlength As UInteger = CUInt(preview.DataLength())   ' The length of ALL the compressed preview data or THUMBNAIL data
                            ' The embedded Tiff is written as one BYTE write from
                            ' Data().toArray(), with 1UI passed as the length. The same four-byte
                            ' threshold chooses between the out-of-line write and the inline
                            ' write.
                            If preview.DataLength() > 4 Then
                                stream.WriteLONG(ValueOffset - 4UI, dlength)
                                stream.WriteLONG(ValueOffset, LastIFD)                    ' Write the Offset first
                                stream.Write(TIFF_IFDType.BYTE, LastIFD, preview.Data().toArray(), 1UI)  ' Data not in Value/Offset
                            Else
                                stream.Write(TIFF_IFDType.BYTE, ValueOffset, preview.Data().toArray(), 1UI)
                            End If
                            preview = Nothing
                        Case Else
                            If IsOffset() Then   ' Simple Types but larger than four bytes
                                stream.Write(ValueType, LastIFD, Me.mv_Value, Length())
                            Else                 ' Simple Types four bytes or less
                                stream.Write(ValueType, ValueOffset, mv_Value, Length())
                            End If
                    End Select
                Case Else
                    If IsOffset() Then
                        stream.Write(ValueType, LastIFD, mv_Value, Length())
                    Else
                        stream.Write(ValueType, Me.ValueOffset, mv_Value, Length())
                    End If
            End Select
        End Sub

    End Class
End Namespace
