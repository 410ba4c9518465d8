' Presents a fixed-layout binary block as a tag directory whose layout is described by an INI
' section. Create turns the section's TAG keys into FastTag entries, each holding a number, a
' value type and a value count. SetData then supplies the Binary buffer and applies the byte order
' to it. Each entry's number doubles as its byte position: the readers add the section's Offset
' and decode Length values of the entry's type from there. Both Create and SetData must run before
' any value is read, since every decoding path reads _aData.
Imports RenraRia.Types

Namespace RenraRia.Picture.MetaData
    Partial Public Class BIN
        Implements IDisposable
        Implements UNI_IFD
        ''' <summary>
        ''' After Create this is the section named by Copy when that key exists, not the section
        ''' passed in.
        ''' </summary>
        Private _oSection As INI.Section
        ''' <summary>
        ''' Base added to each entry's number to get its byte position in _aData.
        ''' </summary>
        Private _lOffset As Integer
        ''' <summary>
        ''' The property accepts only "Intel" or "Motorola", but Create copies whatever text the
        ''' section holds.
        ''' </summary>
        Private _ByteOrder As String = "Intel"
        Private _aKeys() As INI.Key
        ''' <summary>
        ''' One entry per accepted TAG key, in key order. Lookups by number return the first match,
        ''' so a later entry with the same number is reachable only by index.
        ''' </summary>
        Private _aTags As New List(Of FastTag)
        Private _aData As Binary
        Private disposedValue As Boolean

        ''' <summary>
        ''' Entries are appended and never cleared here, so calling Create twice adds every entry
        ''' again. Returns False only when no section is left after the Copy step.
        ''' </summary>
        Public Function Create(ByRef Sections As INI.Section, Picture As INI.File) As Boolean
            Dim y As UShort = 0
            _oSection = Sections
            ' ByteOrder and Offset are read from the given section before the Copy redirect, so a
            ' copied layout keeps the caller's byte order and base offset.
            _ByteOrder = _oSection.KeyExt("ByteOrder", "Intel")
            _lOffset = _oSection.KeyExt("Offset", 0)
            If _oSection.KeyExists("Copy") Then
                _oSection = Picture.Item(Sections.Item("Copy").Value, True)
            End If
            If _oSection Is Nothing Then Return False

            ' Each key found here yields at most one entry.
            _aKeys = _oSection.KeyFind("TAG", False)
            For i = 0 To _aKeys.GetUpperBound(0)
                ' The key name without "TAG" (matched in any case) is the prefix for the companion
                ' keys. For example, "TAGWidth" leads to "WidthOnly", "WidthType" and
                ' "WidthLength".
                Dim y2 As String = Replace(_aKeys(i).Name, "TAG", "", 1, -1, CompareMethod.Text)
                ' When the key's value is missing it falls back to "1", which the numeric branch
                ' below turns into entry number 1.
                Dim p As String = _oSection.KeyExt(_aKeys(i).Name, "1")
                If String.Compare(p, "TagOnly", True) = 0 Then     'contains Tag only
                    ' The companion value is split on "%", and only the odd-indexed pieces (those
                    ' between percent signs) are used. The last numeric first comma field wins.
                    ' Example: "a%5,x%b%9%" gives pieces 1 and 3, "5,x" and "9", so the number is
                    ' 9.
                    p = _oSection.KeyExt(y2 & "Only", "1")
                    Dim r() As String = p.Split("%"c)
                    For j = 1 To r.GetUpperBound(0) Step 2
                        Dim s() As String = r(j).Split(","c)
                        If IsNumeric(s(0)) Then y = CUShort(s(0))
                    Next

                ElseIf p.Contains("-") Then
                    ' The number is the text before the first comma, so "12,3-4" gives 12. CUShort
                    ' throws if that text is not a number in 0..65535.
                    Dim r() As String = p.Split(","c)
                    y = CUShort(r(0))

                ElseIf IsNumeric(p) Then
                    ' Aus Tag und Valuetype ID bauen
                    y = CUShort(p)

                Else
                    ' Any other non-numeric value produces no entry.
                    Continue For
                End If

                'Eigenes kleines Tag Objekt array mit nur wichtigsten Daten zuweisen.
                Dim t As New FastTag With {
                    .Tag = CType(y, ExifTag),
                    .ValueType = CType(_oSection.KeyExt(y2 & "Type", 2), TIFF_IFDType),
                    .Length = CType(_oSection.KeyExt(y2 & "Length", 1), UInteger)}

                ' When the companion keys are absent, the type falls back to TIFF_IFDType value 2
                ' and the count falls back to 1.
                _aTags.Add(t)
            Next
            ' Also returns True when no key produced an entry.
            Return True
        End Function

        ''' <summary>
        ''' A Nothing argument is ignored and keeps the previous buffer. The stored byte order is
        ''' pushed here, so a ByteOrder set before SetData still reaches the buffer.
        ''' </summary>
        Public Sub SetData(Data As Binary)
            If Data IsNot Nothing Then
                _aData = Data
                If Not String.IsNullOrEmpty(_ByteOrder) Then _aData.ByteOrder = _ByteOrder
            End If
        End Sub

        ''' <summary> Byte-Anordnung der Werte bestimmen </summary>
        Public Property ByteOrder As String
            Get
                Return _ByteOrder
            End Get
            Set(value As String)
                ' The match is exact and case-sensitive. Any other text leaves the current order
                ' unchanged.
                Select Case value
                    Case Is = "Intel" : _ByteOrder = "Intel"
                    Case Is = "Motorola" : _ByteOrder = "Motorola"
                End Select
                ' Keeps an already attached buffer in step with the new order.
                If _aData IsNot Nothing Then _aData.ByteOrder = _ByteOrder
            End Set
        End Property

        ''' <summary> Get the number of listed Tags in IFD. </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return _aTags.Count
            End Get
        End Property

        ''' <summary> Get the specific Tag Number at the given index. </summary>
        ''' <returns>ExifTag</returns>
        Default Public ReadOnly Property Tag(Index As Integer) As ExifTag
            Get
                ' Out-of-range indexes return ExifTag.VersionID instead of throwing, so check
                ' against Count to tell this apart from a real entry.
                If Index > -1 AndAlso Index < _aTags.Count Then Return _aTags(Index).Tag
                Return ExifTag.VersionID
            End Get
        End Property

        ''' <summary> Get the specific Tag Type at the given index. </summary>
        ''' <returns>TIFF_IFDType</returns>
        Public ReadOnly Property ValueType(Index As Integer) As TIFF_IFDType
            Get
                If Index > -1 AndAlso Index < _aTags.Count Then Return _aTags(Index).ValueType
                Return TIFF_IFDType.Unknown
            End Get
        End Property
        ''' <summary> Get the specific Tag Type at the given index. </summary>
        ''' <returns>String</returns>
        Public ReadOnly Property ValueTypeStr(Index As Integer) As String
            Get
                If Index > -1 AndAlso Index < _aTags.Count Then Return _aTags(Index).ValueType.ToString
                Return TIFF_IFDType.Unknown.ToString
            End Get
        End Property
        ''' <summary> Get offset of Tag within source file at the given index. </summary>
        ''' <returns>Integer</returns>
        Public ReadOnly Property DataOffset(Index As Integer) As Integer
            Get
                ' The position is the entry number plus the base. For example, entry 16 with
                ' Offset 100 gives 116. ValueOffset computes the same value.
                If Index > -1 AndAlso Index < _aTags.Count Then Return _aTags(Index).Tag + _lOffset
                Return 0
            End Get
        End Property
        ''' <summary> Get the number of Values of specific Tag at the given index. </summary>
        ''' <remarks>Some Types can have more than one values.</remarks>
        ''' <returns>Uinteger</returns>
        Public ReadOnly Property Length(Index As Integer) As UInteger
            Get
                If Index > -1 AndAlso Index < _aTags.Count Then Return _aTags(Index).Length
                Return 0
            End Get
        End Property
        ''' <summary> Get offset of Value of specific Tag at the given index within source file. </summary>
        ''' <returns>Integer</returns>
        Public ReadOnly Property ValueOffset(Index As Integer) As Integer
            Get
                If Index > -1 And Index < _aTags.Count Then Return _aTags(Index).Tag + _lOffset
                Return 0
            End Get
        End Property
        ''' <summary> Get the Value of specific Tag at the given index. </summary>
        Public ReadOnly Property Value(Index As Integer) As Object
            Get
                ' Decodes with the entry's own type. Use ValueSpecial to read the same bytes as
                ' another type.
                If Index > -1 And Index < _aTags.Count Then Return ValueSpecial(Index, _aTags(Index).ValueType)
                Return Nothing
            End Get
        End Property
        ''' <summary> Get the Special Value </summary>
        ''' <param name="Index">Given TagIndex</param>
        ''' <param name="ReturnType">Returntype</param>
        Public ReadOnly Property ValueSpecial(Index As Integer, ReturnType As TIFF_IFDType) As Object
            Get
                If Index > -1 And Index < _aTags.Count Then
                    ' Start position in _aData, computed as in DataOffset.
                    Dim y As Integer = _aTags(Index).Tag + _lOffset
                    Select Case ReturnType
                        Case TIFF_IFDType.Unknown, TIFF_IFDType.UNDEFINED
                            ' When the entry would reach or pass the buffer's end, the -1 length
                            ' form is used instead of Length. For example, Count 120, y 116 and
                            ' Length 8 give 124 >= 120.
                            If y + CInt(_aTags(Index).Length) >= _aData.Count Then
                                Return _aData.getByteArray(y, -1)
                            Else
                                Return _aData.getByteArray(y, CInt(_aTags(Index).Length))
                            End If

                        Case TIFF_IFDType.ASCIIZ, TIFF_IFDType.BYTE
                            If y + CInt(_aTags(Index).Length) >= _aData.Count Then
                                ' The text is cut at the first null character, and the part after
                                ' it is discarded. "AB" & vbNullChar & "CD" gives "AB".
                                Return Split(_aData.getString(y, -1), vbNullChar, 2)(0)
                            Else
                                Return Split(_aData.getString(y, CInt(_aTags(Index).Length)), vbNullChar, 2)(0)
                            End If

                        Case TIFF_IFDType.SHORT
                            ' The array is sized to Length up front, and reading stops once fewer
                            ' than 2 bytes remain, leaving the rest as 0. With Count 120, y 117
                            ' and Length 3, one value is read at 117, y becomes 119 (> 118), and
                            ' the result is {v, 0, 0}.
                            Dim re(_aTags(Index).Length - 1) As UShort
                            For i = 0 To re.GetUpperBound(0)
                                If y > _aData.Count - 2 Then Exit For
                                re(i) = _aData.getUShort(y)
                                y += 2
                            Next
                            Return re

                        Case TIFF_IFDType.LONG
                            ' Same scheme as SHORT, with 4-byte unsigned values and a stop once
                            ' fewer than 4 bytes remain.
                            Dim re(_aTags(Index).Length - 1) As UInteger
                            For i = 0 To re.GetUpperBound(0)
                                If y > _aData.Count - 4 Then Exit For
                                re(i) = _aData.getUInteger(y) : y += 4
                            Next
                            Return re

                        Case TIFF_IFDType.RATIONAL
                            ' Each element reads 8 bytes: the numerator at y and the denominator
                            ' at y + 4.
                            Dim re(_aTags(Index).Length - 1) As Bruch_UINT
                            For i = 0 To re.GetUpperBound(0)
                                If y > _aData.Count - 8 Then Exit For
                                re(i) = New Bruch_UINT(_aData.getUInteger(y), _aData.getUInteger(y + 4)) : y += 8
                            Next
                            Return re

                        Case TIFF_IFDType.SBYTE
                            ' One signed byte per element, stopping at the buffer's last byte.
                            Dim re(_aTags(Index).Length - 1) As SByte
                            For i = 0 To re.GetUpperBound(0)
                                If y > _aData.Count - 1 Then Exit For
                                re(i) = _aData.getSByte(y) : y += 1
                            Next
                            Return re

                        Case TIFF_IFDType.SLONG
                            Dim re(_aTags(Index).Length - 1) As Short
                            For i = 0 To re.GetUpperBound(0)
                                If y > _aData.Count - 2 Then Exit For
                                re(i) = _aData.getShort(y) : y += 2
                            Next
                            Return re

                        Case TIFF_IFDType.SSHORT
                            Dim re(_aTags(Index).Length - 1) As Integer
                            For i = 0 To re.GetUpperBound(0)
                                If y > _aData.Count - 4 Then Exit For
                                re(i) = _aData.getInteger(y) : y += 4
                            Next
                            Return re

                        Case TIFF_IFDType.SRATIONAL
                            Dim re(_aTags(Index).Length - 1) As Bruch_INT
                            For i = 0 To re.GetUpperBound(0)
                                If y > _aData.Count - 8 Then Exit For
                                re(i) = New Bruch_INT(_aData.getInteger(y), _aData.getInteger(y + 4)) : y += 8
                            Next
                            Return re

                        Case TIFF_IFDType.FLOAT
                            If y + CInt(_aTags(Index).Length) >= _aData.Count Then
                                Return _aData.getString(y, -1)
                            Else
                                Return _aData.getString(y, CInt(_aTags(Index).Length))
                            End If
                    End Select
                End If
                ' Out-of-range indexes and types without a case return Nothing.
                Return Nothing
            End Get
        End Property

        ''' <summary> Get a list of all listed Tag numbers. </summary>
        Public Function Tags() As ExifTag()
            ' With no entries this declares retVal(-1), which is a zero-length array, so callers
            ' get an empty array rather than Nothing.
            Dim retVal(_aTags.Count - 1) As ExifTag
            For j = 0 To _aTags.Count - 1
                retVal(j) = _aTags(j).Tag
            Next
            Return retVal
        End Function

        ''' <summary>
        ''' disposedValue makes repeated calls do nothing. Only the disposing path drops the buffer
        ''' reference and empties the entry list.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _aData = Nothing
                    For i = 0 To _aTags.Count - 1
                        _aTags(i) = Nothing
                    Next
                    _aTags.Clear()
                End If

                Me.disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dieser Code wird hinzugefügt, um das Dispose-Muster richtig zu implementieren.
            Dispose(True)
            ' Tells the runtime that no finalization is needed after an explicit Dispose.
            GC.SuppressFinalize(Me)
        End Sub

        Public Function TagType(TagNr As ExifTag) As TIFF_IFDType Implements UNI_IFD.TagType
            ' Takes the first entry with this number and returns Unknown when there is none.
            Dim p As Integer = _aTags.FindIndex(Function(tt As FastTag) tt.Tag = TagNr)
            If p <> -1 Then Return _aTags(p).ValueType
            Return TIFF_IFDType.Unknown
        End Function

        Public Function TagType(TagNr As Integer) As TIFF_IFDType Implements UNI_IFD.TagType
            ' Compares numeric values, so numbers that are not named ExifTag members still match.
            Dim p As Integer = _aTags.FindIndex(Function(tt As FastTag) CInt(tt.Tag) = TagNr)
            If p <> -1 Then Return _aTags(p).ValueType
            Return TIFF_IFDType.Unknown
        End Function
        Public Function TagValue(TagNr As ExifTag) As Object Implements UNI_IFD.TagValue
            Dim p As Integer = _aTags.FindIndex(Function(tt As FastTag) tt.Tag = TagNr)
            ' Decodes exactly as Value(p) would for the first matching entry.
            If p <> -1 Then Return ValueSpecial(p, _aTags(p).ValueType)
            Return Nothing
        End Function
        Public Function TagValue(TagNr As Integer) As Object Implements UNI_IFD.TagValue
            Dim p As Integer = _aTags.FindIndex(Function(tt As FastTag) CInt(tt.Tag) = TagNr)
            If p <> -1 Then Return ValueSpecial(p, _aTags(p).ValueType)
            Return Nothing
        End Function
        ''' <summary> Get the number of values of specific Tag. </summary>
        ''' <remarks>Some Types can have more than one values.</remarks>
        ''' <returns>Integer</returns>
        Public Function TagLength(TagNr As ExifTag) As Integer Implements UNI_IFD.TagLength
            Dim p As Integer = _aTags.FindIndex(Function(tt As FastTag) tt.Tag = TagNr)
            ' CType throws when a count above Integer.MaxValue is stored.
            If p <> -1 Then Return CType(_aTags(p).Length, Integer)
            Return 0
        End Function
        ''' <summary> Get the number of values of specific Tag. </summary>
        ''' <remarks>Some Types can have more than one values.</remarks>
        ''' <returns>Integer</returns>
        Public Function TagLength(TagNr As Integer) As Integer Implements UNI_IFD.TagLength
            Dim p As Integer = _aTags.FindIndex(Function(tt As FastTag) CInt(tt.Tag) = TagNr)
            If p <> -1 Then Return CType(_aTags(p).Length, Integer)
            Return 0
        End Function

        ''' <summary>
        ''' Private, but reachable through UNI_IFD.Tag. Builds a new UNI_Tag on each call, decoding
        ''' the value from the current buffer, and returns Nothing when the number is absent.
        ''' </summary>
        Private Function Tag1(TagNr As ExifTag) As UNI_Tag Implements UNI_IFD.Tag
            Dim p As Integer = _aTags.FindIndex(Function(tt As FastTag) tt.Tag = TagNr)
            If p <> -1 Then
                Dim Entry As FastTag = _aTags(p)
                Return New UNI_Tag() With {.Tag = TagNr, .Value = ValueSpecial(p, Entry.ValueType), .ValueType = Entry.ValueType}
            End If
            Return Nothing
        End Function
        Private Function Tag1(TagNr As Integer) As UNI_Tag Implements UNI_IFD.Tag
            Dim p As Integer = _aTags.FindIndex(Function(tt As FastTag) CInt(tt.Tag) = TagNr)
            If p <> -1 Then
                Dim Entry As FastTag = _aTags(p)
                ' Casting the number to ExifTag keeps its value even when no member has that
                ' value.
                Return New UNI_Tag() With {.Tag = CType(TagNr, ExifTag), .Value = ValueSpecial(p, Entry.ValueType), .ValueType = Entry.ValueType}
            End If
            Return Nothing
        End Function
        Public Function TagExists(TagNr As ExifTag) As Boolean Implements UNI_IFD.TagExists
            ' True when any entry has this number, using the same first-match search as the other
            ' lookups.
            Return _aTags.FindIndex(Function(tt As FastTag) tt.Tag = TagNr) <> -1
        End Function
        Public Function TagExists(TagNr As Integer) As Boolean Implements UNI_IFD.TagExists
            Return _aTags.FindIndex(Function(tt As FastTag) CInt(tt.Tag) = TagNr) <> -1
        End Function
    End Class
End Namespace
