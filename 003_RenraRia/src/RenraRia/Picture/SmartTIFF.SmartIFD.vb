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
                Return _Root
            End Function

            ''' <summary>
            ''' Returns the byte order of the parent element.
            ''' </summary>
            Public Overrides Function ByteOrder() As String
                Return _Parent.ByteOrder()
            End Function

            Public Sub New(h As SmartTIFFElement, Offset As Int32, m As Int32)
                _Parent = h : _Root = h.Root()
                _StartOffset = Offset : _ReadOffset = m

                Dim Temp() As Byte = _Parent.Root()._Array
                _Convert = _Parent.Root()._Convert
                _TagCount = _Convert.getUShort(Temp, Offset + m)
                If _TagCount > 1024 Then Throw New ApplicationException(MTPhrases.kl + _TagCount.ToString)
                Try
                    'Folgende IFD suchen:
                    Offset += 2 + (_TagCount * 12)
                    _ChildOffset = _Convert.getInteger(Temp, Offset + m)
                Catch ex As Exception
                    _ChildOffset = 0
                End Try
            End Sub

            ''' <summary>
            ''' Returns the count of available tags in the IFD.
            ''' </summary>
            Public ReadOnly Property Count As Integer
                Get
                    Return _TagCount
                End Get
            End Property
            ''' <summary>
            ''' Returns the offset of a tag.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <remarks>!!! This value is updated through ALL entries and can change after a structure growth (write procedure for strings, for example) !!!</remarks>
            Public Function CalcOffsetOfTag(ByVal TagNr As Integer) As Integer
                If TagNr < 0 Then Return -1
                Static LastTagNr As Integer = -1
                Static LastOffset As Integer = -1
                If TagNr = LastTagNr Then Return LastOffset 'Sofern der selbe Tag wie beim letzten mal ausgesucht ist

                Dim mm As Int32 = _StartOffset + 2 + _ReadOffset
                Dim Temp() As Byte = _Root._Array
                For q As Integer = 0 To _TagCount - 1
                    If _Convert.getShort(Temp, mm) = TagNr Then
                        LastTagNr = TagNr : LastOffset = mm
                        Return mm
                    End If
                    mm += 12
                Next

                Return -1
            End Function

            ''' <summary>
            ''' Writes Data of type TIFF_IFDType to a provided Byte-Array at a specified Position.
            ''' </summary>
            ''' <param name="h">A <see cref="Byte">Byte</see>-Array (e.g. a Proxy of <see cref="SmartTIFF.SmartIffElement._Array"></see>). A reference to the current array is passed to this variable.</param>
            ''' <param name="m">The Offset of a tag in the given array.</param>
            ''' <param name="Type">The TIFF_IFDType describes what Data can be passed to q.</param>
            ''' <param name="q">The <see cref="Object">Object</see> to write to the given array.</param>
            ''' <param name="t">The actual Position to write in relation to the data-value-offset</param>
            ''' <remarks>The passed Data will change the values in the givelable Byte-Array passed to h.</remarks>
            Public Overloads Sub WriteData(h() As Byte, m As Integer, Type As TIFF_IFDType, q As Object, Optional t As Integer = 0)
                Dim w As Integer = _Convert.getInteger(h, m + 4)
                Dim x As Integer, y As Integer

                If q Is Nothing = True Then Exit Sub
                If TypeOf q Is String() Then
                    q = String.Join("", CType(q, String()))
                    x = CStr(q).Length + 1
                ElseIf TypeOf q Is Array Then
                    x = CType(q, Array).Length
                    Select Case x
                        Case 0 : Exit Sub
                        Case 1 : q = CType(q, System.Array).GetValue(0)
                    End Select
                ElseIf TypeOf q Is String Then
                    x = CStr(q).Length + 1
                Else
                    x = 1
                End If
                Select Case Type
                    Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                        If (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= w) = False AndAlso (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= 4) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        Select Case w
                            Case 1, 2, 3, 4
                                Select Case x
                                    Case 1
                                        h(m + 8 + t) = CType(q, Byte)
                                    Case Else
                                        If TypeOf q Is Byte() Then
                                            _Convert.setByteArray(h, m + 8 + t, CType(q, Byte()), x)
                                        ElseIf TypeOf q Is String Then
                                            Convert.setString(h, m + 8 + t, CStr(q))
                                        Else
                                            With CType(q, Array)
                                                y = m + 8
                                                For mq As Integer = 0 To x - 1
                                                    h(y) = CType(.GetValue(mq), Byte)
                                                    y += 1
                                                Next
                                            End With
                                        End If
                                End Select
                                If (CInt(t + x) <= w) = False Then _Convert.setInteger(h, m + 4, t + x)
                                Exit Sub
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        h(m + t) = CType(q, Byte)
                                    Case Else
                                        If TypeOf q Is Byte() Then _Convert.setByteArray(h, m + t, CType(q, Byte()), x) : Exit Sub
                                        If TypeOf q Is String Then Convert.setString(h, m + t, CStr(q)) : Exit Sub
                                        With CType(q, Array)
                                            For ab As Integer = 0 To x - 1
                                                h(m) = CType(.GetValue(ab), Byte)
                                                m += 1
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    Case TIFF_IFDType.ASCIIZ
                        q = String.Concat(CType(q, String), ControlChars.NullChar)
                        x = CStr(q).Length
                        If 1 <= CInt(t + x) AndAlso CInt(t + x) <= w = False AndAlso 1 <= CInt(t + x) AndAlso CInt(t + x) <= 3 = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        Select Case w
                            Case 1, 2, 3, 4
                                Convert.setString(h, m + 8 + t, CStr(q))
                                If CInt(t + x) <= w = False Then _Convert.setInteger(h, m + 4, t + x)
                                Exit Sub
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                Convert.setString(h, m, CStr(q))
                                Exit Sub
                        End Select
                    Case TIFF_IFDType.SHORT
                        If (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= w) = False AndAlso (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= 2) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        Select Case w
                            Case 1, 2
                                Select Case x
                                    Case 1
                                        _Convert.setUShort(h, m + 8 + t, CType(q, UInt16))
                                    Case Else
                                        If TypeOf q Is UInt16() Then
                                            _Convert.setUShortArray(h, m + 8 + t, CType(q, UInt16()), x)
                                        Else
                                            With CType(q, Array)
                                                y = m + 8
                                                For ma As Integer = 0 To x - 1
                                                    _Convert.setUShort(h, y, CType(.GetValue(ma), UInt16))
                                                    y += 2
                                                Next
                                            End With
                                        End If
                                End Select
                                If (CInt(t + x) <= w) = False Then _Convert.setInteger(h, m + 4, t + x)
                                Exit Sub
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setUShort(h, m + t, CType(q, UInt16))
                                    Case Else
                                        If TypeOf q Is UInt16() Then _Convert.setUShortArray(h, m + t, CType(q, UInt16()), x) : Exit Sub
                                        With CType(q, Array)
                                            For mb As Integer = 0 To x - 1
                                                _Convert.setUShort(h, m, CType(.GetValue(mb), UInt16))
                                                m += 2
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    Case TIFF_IFDType.LONG
                        If (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= w) = False AndAlso (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= 1) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        Select Case w
                            Case 1
                                _Convert.setUInteger(h, m + 8, CType(q, UInt32)) : Exit Sub
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setUInteger(h, m + t, CType(q, UInt32))
                                    Case Else
                                        If TypeOf q Is UInt32() Then _Convert.setUIntegerArray(h, m + t, CType(q, UInt32()), x) : Exit Sub
                                        With CType(q, Array)
                                            For mc As Integer = 0 To x - 1
                                                _Convert.setUInteger(h, m, CType(.GetValue(mc), UInt32))
                                                m += 4
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    Case TIFF_IFDType.RATIONAL
                        If (CInt(t + x) <= w) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        m = _Convert.getInteger(h, m + 8) + _ReadOffset
                        Select Case True
                            Case q Is Nothing
                            Case TypeOf q Is String
                                Dim s As String = CType(q, String)
                                Dim Parts() As String = s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                If Parts.Length <= 0 Then Exit Sub
                                Dim List As New System.Collections.Generic.List(Of Bruch_UINT)
                                Dim NewVal As Bruch_UINT = Nothing
                                For i As Integer = 0 To Parts.GetUpperBound(0)
                                    If Bruch.TryParse(Parts(i), NewVal) = True Then List.Add(NewVal)
                                Next
                                If List.Count <= 0 Then Exit Sub
                                q = List.ToArray
                                m += t
                                For Each elem As Bruch_UINT In CType(q, Bruch_UINT())
                                    _Convert.setUInteger(h, m, elem.Numerator) : m += 4
                                    _Convert.setUInteger(h, m, elem.Denominator) : m += 4
                                Next
                            Case TypeOf q Is Bruch_UINT
                                With CType(q, Bruch_UINT)
                                    _Convert.setUInteger(h, m + t, .Numerator)
                                    _Convert.setUInteger(h, m + t + 4, .Denominator)
                                End With
                            Case TypeOf q Is Bruch_UINT()

                                m += t
                                For Each elem As Bruch_UINT In CType(q, Bruch_UINT())
                                    _Convert.setUInteger(h, m, elem.Numerator) : m += 4
                                    _Convert.setUInteger(h, m, elem.Denominator) : m += 4
                                Next
                            Case TypeOf q Is Array
                                Dim List As New System.Collections.Generic.List(Of Bruch_UINT)
                                With CType(q, Array)
                                    Dim NewVal As Bruch_UINT = Nothing
                                    For mc As Integer = 0 To x - 1
                                        If Bruch.TryParse(.GetValue(mc), NewVal) = True Then List.Add(NewVal)
                                    Next
                                End With
                                If List.Count <= 0 Then Exit Sub
                                q = List.ToArray
                                m += t
                                For Each elem As Bruch_UINT In CType(q, Bruch_UINT())
                                    _Convert.setUInteger(h, m, elem.Numerator) : m += 4
                                    _Convert.setUInteger(h, m, elem.Denominator) : m += 4
                                Next

                            Case Else
                                Dim NewVal As Bruch_UINT = Nothing
                                If Bruch.TryParse(q, NewVal) = True Then
                                    _Convert.setUInteger(h, m + t, NewVal.Numerator)
                                    _Convert.setUInteger(h, m + t + 4, NewVal.Denominator)
                                End If
                        End Select
                        Exit Sub
                    Case TIFF_IFDType.SBYTE
                        If (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= w) = False AndAlso (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= 4) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        Select Case w
                            Case 1, 2, 3, 4
                                Select Case x
                                    Case 1
                                        _Convert.setSByte(h, m + 8 + t, CType(q, SByte))
                                    Case Else
                                        If TypeOf q Is SByte() Then
                                            _Convert.setSByteArray(h, m + 8 + t, CType(q, SByte()), x)
                                        Else
                                            With CType(q, Array)
                                                y = m + 8
                                                For mc As Integer = 0 To x - 1
                                                    _Convert.setSByte(h, y, CType(.GetValue(mc), SByte)) : y += 1
                                                Next
                                            End With
                                        End If
                                End Select
                                If (CInt(t + x) <= w) = False Then _Convert.setInteger(h, m + 4, t + x)
                                Exit Sub
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setSByte(h, m + t, CType(q, SByte))
                                    Case Else
                                        If TypeOf q Is SByte() Then _Convert.setSByteArray(h, m + t, CType(q, SByte()), x) : Exit Sub
                                        With CType(q, Array)
                                            For ma As Integer = 0 To x - 1
                                                _Convert.setSByte(h, m, CType(.GetValue(ma), SByte)) : m += 1
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    Case TIFF_IFDType.SSHORT
                        If (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= w) = False AndAlso (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= 2) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        Select Case w
                            Case 1, 2
                                Select Case x
                                    Case 1
                                        _Convert.setShort(h, m + 8 + t, CType(q, Int16))
                                    Case Else
                                        If TypeOf q Is UInt16() Then
                                            _Convert.setShortArray(h, m + 8 + t, CType(q, Int16()), x)
                                        Else
                                            With CType(q, Array)
                                                y = m + 8
                                                For ma As Integer = 0 To x - 1
                                                    _Convert.setShort(h, y, CType(.GetValue(ma), Int16)) : y += 2
                                                Next
                                            End With
                                        End If
                                End Select
                                If (CInt(t + x) <= w) = False Then _Convert.setInteger(h, m + 4, t + x)
                                Exit Sub
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setShort(h, m + t, CType(q, Int16))
                                    Case Else
                                        If TypeOf q Is UInt16() Then _Convert.setShortArray(h, m + t, CType(q, Int16()), x) : Exit Sub
                                        With CType(q, Array)
                                            For ma As Integer = 0 To x - 1
                                                _Convert.setShort(h, m, CType(.GetValue(ma), Int16)) : m += 2
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    Case TIFF_IFDType.SLONG
                        If (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= w) = False AndAlso (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= 1) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        Select Case w
                            Case 1
                                _Convert.setInteger(h, m + 8, CType(q, Int32)) : Exit Sub
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setInteger(h, m + t, CType(q, Int32))
                                    Case Else
                                        If TypeOf q Is Int32() Then _Convert.setIntegerArray(h, m + t, CType(q, Int32()), x) : Exit Sub
                                        With CType(q, Array)
                                            For ma As Integer = 0 To x - 1
                                                _Convert.setInteger(h, m, CType(.GetValue(ma), Int32)) : m += 4
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    Case TIFF_IFDType.SRATIONAL
                        If (CInt(t + x) <= w) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        m = _Convert.getInteger(h, m + 8) + _ReadOffset
                        Select Case True
                            Case q Is Nothing
                            Case TypeOf q Is String
                                Dim s As String = CType(q, String)
                                Dim Parts() As String = s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                If Parts.Length <= 0 Then Exit Sub
                                Dim List As New System.Collections.Generic.List(Of Bruch_INT)
                                Dim NewVal As Bruch_INT = Nothing
                                For i As Integer = 0 To Parts.GetUpperBound(0)
                                    If Bruch.TryParse(Parts(i), NewVal) = True Then List.Add(NewVal)
                                Next
                                If List.Count <= 0 Then Exit Sub
                                q = List.ToArray
                                m += t
                                For Each elem As Bruch_INT In CType(q, Bruch_INT())
                                    _Convert.setInteger(h, m, elem.Numerator) : m += 4
                                    _Convert.setInteger(h, m, elem.Denominator) : m += 4
                                Next
                            Case TypeOf q Is Bruch_INT
                                With CType(q, Bruch_INT)
                                    _Convert.setInteger(h, m + t, .Numerator)
                                    _Convert.setInteger(h, m + t + 4, .Denominator)
                                End With
                            Case TypeOf q Is Bruch_INT()

                                m += t
                                For Each elem As Bruch_INT In CType(q, Bruch_INT())
                                    _Convert.setInteger(h, m, elem.Numerator) : m += 4
                                    _Convert.setInteger(h, m, elem.Denominator) : m += 4
                                Next
                                Exit Sub
                            Case TypeOf q Is Array
                                Dim List As New System.Collections.Generic.List(Of Bruch_INT)
                                With CType(q, Array)
                                    Dim NewVal As Bruch_INT = Nothing
                                    For i As Integer = 0 To x - 1
                                        If Bruch.TryParse(.GetValue(i), NewVal) = True Then List.Add(NewVal)
                                    Next
                                End With
                                If List.Count <= 0 Then Exit Sub
                                q = List.ToArray
                                m += t
                                For Each elem As Bruch_INT In CType(q, Bruch_INT())
                                    _Convert.setInteger(h, m, elem.Numerator) : m += 4
                                    _Convert.setInteger(h, m, elem.Denominator) : m += 4
                                Next

                            Case Else
                                Dim NewVal As Bruch_INT = Nothing
                                If Bruch.TryParse(q, NewVal) = True Then
                                    _Convert.setInteger(h, m + t, NewVal.Numerator)
                                    _Convert.setInteger(h, m + t + 4, NewVal.Denominator)
                                End If
                        End Select
                        Exit Sub
                    Case TIFF_IFDType.FLOAT
                        If (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= w) = False AndAlso (1 <= CInt(t + x)) AndAlso (CInt(t + x) <= 1) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        Select Case w
                            Case 1
                                _Convert.setSingle(h, m + 8, CType(q, Single)) : Exit Sub
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                Select Case x
                                    Case 1
                                        _Convert.setSingle(h, m + t, CType(q, Single))
                                    Case Else
                                        If TypeOf q Is Single() Then _Convert.setSingleArray(h, m + t, CType(q, Single()), x) : Exit Sub
                                        With CType(q, Array)
                                            For mc As Integer = 0 To x - 1
                                                _Convert.setSingle(h, m, CType(.GetValue(mc), Single)) : m += 4
                                            Next
                                        End With
                                End Select
                                Exit Sub
                        End Select
                    Case TIFF_IFDType.DOUBLE
                        If (CInt(t + x) <= w) = False Then Throw New IndexOutOfRangeException(MTPhrases.kk)
                        m = _Convert.getInteger(h, m + 8) + _ReadOffset
                        Select Case True
                            Case q Is Nothing
                            Case TypeOf q Is String
                                Dim s As String = CType(q, String)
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
                                q = List.ToArray
                                m += t
                                For Each elem As Double In CType(q, Double())
                                    _Convert.setDouble(h, m, elem) : m += 8
                                Next
                            Case TypeOf q Is Double
                                _Convert.setDouble(h, m + t, CType(q, Double))
                            Case TypeOf q Is Double()
                                m += t
                                For Each elem As Double In CType(q, Double())
                                    _Convert.setDouble(h, m, elem) : m += 8
                                Next
                            Case TypeOf q Is Bruch
                                With CType(q, Bruch)
                                    _Convert.setDouble(h, m + t, .ToDouble)
                                End With
                            Case TypeOf q Is Bruch()
                                m += t
                                For Each elem As Bruch In CType(q, Bruch())
                                    _Convert.setDouble(h, m, elem.ToDouble) : m += 8
                                Next
                            Case Else
                                Dim List As New System.Collections.Generic.List(Of Double)
                                With CType(q, Array)
                                    Dim NewVal As Double = Nothing
                                    For mc As Integer = 0 To x - 1
                                        Try
                                            NewVal = CDbl(.GetValue(mc))
                                            List.Add(NewVal)
                                        Catch : End Try
                                    Next
                                End With
                                If List.Count <= 0 Then Exit Sub
                                q = List.ToArray
                                m += t
                                For Each elem As Double In CType(q, Double())
                                    _Convert.setDouble(h, m, elem) : m += 8
                                Next
                        End Select
                        Exit Sub
                End Select
                Throw New NotSupportedException(MTPhrases.gf + Type.ToString)
            End Sub

            ''' <summary>
            ''' Reads Data of type TIFF_IFDType at a specified Position in a given Byte-Array.
            ''' </summary>
            ''' <param name="h">A <see cref="Byte">Byte</see>-Array (e.g. a Proxy of <see cref="SmartTIFF.SmartIffElement._Array"></see>).</param>
            ''' <param name="m">The Offset of a tag in the given array.</param>
            ''' <param name="Type">The TIFF_IFDType describes what Data can be found in the given array.</param>
            Public Overloads Function ReadData(h() As Byte, m As Integer, Type As TIFF_IFDType) As Object
                Dim q As Integer = _Convert.getInteger(h, m + 4)
                If q = 0 Then Return Nothing
                Select Case Type
                    Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED

                        Select Case q
                            Case Is = 1
                                Return h(m + 8)
                            Case 2, 3, 4
                                Return _Convert.getByteArray(h, m + 8, q)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 1)
                                Return _Convert.getByteArray(h, m, q)
                        End Select
                    Case TIFF_IFDType.ASCIIZ
                        Dim s As String
                        Select Case q
                            Case Is = 1
                                s = Chr(h(m + 8))
                            Case 2, 3, 4
                                s = Convert.getString(h, m + 8, q)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 1)
                                s = Convert.getString(h, m, q)
                        End Select
                        If s.EndsWith(vbNullChar) Then
                            With s
                                Return .Substring(0, .Length - 1)
                            End With
                        Else
                            Return s
                        End If
                    Case TIFF_IFDType.SHORT
                        Select Case q
                            Case Is = 1
                                Return _Convert.getUShort(h, m + 8)
                            Case Is = 2
                                Return _Convert.getUShortArray(h, m + 8, q)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 2)
                                Return _Convert.getUShortArray(h, m, q)
                        End Select
                    Case TIFF_IFDType.LONG
                        Dim x As Integer = q
                        Select Case x
                            Case 1
                                Return _Convert.getUInteger(h, m + 8)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 4)
                                Return _Convert.getUIntegerArray(h, m, q)
                        End Select
                    Case TIFF_IFDType.RATIONAL
                        m = _Convert.getInteger(h, m + 8) + _ReadOffset
                        CheckDataRange(h, m, q, 8)
                        Dim x As Integer = q
                        Select Case x
                            Case 1
                                Return New Bruch_UINT(_Convert.getUInteger(h, m), _Convert.getUInteger(h, m + 4))
                            Case Else
                                Dim List(q - 1) As Bruch_UINT
                                Dim LB As Integer = List.GetUpperBound(0)
                                For i As Integer = 0 To LB
                                    List(i) = New Bruch_UINT(_Convert.getUInteger(h, m), _Convert.getUInteger(h, m + 4)) : m += 8
                                Next
                                Return List
                        End Select
                    Case TIFF_IFDType.SBYTE
                        Select Case q
                            Case 1
                                Return CType(h(m + 8), SByte)
                            Case 2, 3, 4
                                Return _Convert.getSByteArray(h, m + 8, q)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 1)
                                Return _Convert.getSByteArray(h, m, q)
                        End Select
                    Case TIFF_IFDType.SSHORT
                        Select Case q
                            Case 1
                                Return _Convert.getShort(h, m + 8)
                            Case 2
                                Return _Convert.getShortArray(h, m + 8, q)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 2)
                                Return _Convert.getShortArray(h, m, q)
                        End Select
                    Case TIFF_IFDType.SLONG
                        Dim x As Integer = q
                        Select Case x
                            Case 1
                                Return _Convert.getInteger(h, m + 8)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 4)
                                Return _Convert.getIntegerArray(h, m, q)
                        End Select
                    Case TIFF_IFDType.SRATIONAL
                        m = _Convert.getInteger(h, m + 8) + _ReadOffset
                        CheckDataRange(h, m, q, 8)
                        Dim x As Integer = q
                        Select Case x
                            Case 1
                                Return New Bruch_INT(_Convert.getInteger(h, m), _Convert.getInteger(h, m + 4))
                            Case Else
                                Dim List(q - 1) As Bruch_INT
                                Dim LB As Integer = List.GetUpperBound(0)
                                For i As Integer = 0 To LB
                                    List(i) = New Bruch_INT(_Convert.getInteger(h, m), _Convert.getInteger(h, m + 4)) : m += 8
                                Next
                                Return List
                        End Select
                    Case TIFF_IFDType.FLOAT
                        Dim x As Integer = q
                        Select Case x
                            Case 1
                                Return _Convert.getSingle(h, m + 8)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 4)
                                Return _Convert.getSingleArray(h, m, q)
                        End Select
                    Case TIFF_IFDType.DOUBLE
                        Select Case q
                            Case 1
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 8)
                                Return _Convert.getDouble(h, m)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 8)
                                Return _Convert.getDoubleArray(h, m, q)
                        End Select
                    Case TIFF_IFDType.SUBIFD
                        Dim x As Integer = q
                        Select Case x
                            Case 1
                                Return New SmartTIFF.SmartIFD(Me, _Convert.getInteger(h, m + 8), _ReadOffset)
                            Case Else
                                m = _Convert.getInteger(h, m + 8) + _ReadOffset
                                CheckDataRange(h, m, q, 4)
                                Dim List(q - 1) As SmartTIFF.SmartIFD
                                Dim LB As Integer = List.GetUpperBound(0)
                                For i As Integer = 0 To LB
                                    List(i) = New SmartTIFF.SmartIFD(Me, _Convert.getInteger(h, m), _ReadOffset) : m += 4
                                Next
                                Return List
                        End Select
                End Select
                Return Nothing
            End Function

            Private Shared Sub CheckDataRange(h() As Byte, m As Integer, q As Integer, size As Integer)
                If q < 0 OrElse m < 0 OrElse CLng(q) * size > CLng(h.Length) - m Then Throw New IndexOutOfRangeException(MTPhrases.kk)
            End Sub

            ''' <summary>
            ''' Returns a <see cref="UNI_Tag">UNI_Tag</see> instance filled with content read from the IFD.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <seealso cref="TagValue(Integer)">Return the value of a given tag-nr.</seealso>
            ''' <seealso cref="CalcOffsetOfTag(Integer)">Read the offset of a Tag.</seealso>
            ''' <seealso cref="TagType(Integer)">Return the IFDType of a given tag-nr.</seealso>
            Public Overloads Function Tag(ByVal TagNr As Integer) As UNI_Tag Implements UNI_IFD.Tag
                Dim h As Int32 = CalcOffsetOfTag(TagNr)
                If h = -1 Then Return Nothing
                Dim Temp() As Byte = _Root._Array
                Dim t As TIFF_IFDType = CType(_Convert.getUShort(Temp, h + 2), TIFF_IFDType)
                Dim Result As New UNI_Tag
                With Result
                    .Tag = CType(TagNr, ExifTag)
                    .ValueType = t
                    .Value = ReadData(Temp, h, t)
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
                Dim h As Int32 = CalcOffsetOfTag(CType(TagNr, UInt16))
                If h = -1 Then Return Nothing
                Dim Temp() As Byte = _Root._Array
                Dim t As TIFF_IFDType = CType(_Convert.getUShort(Temp, h + 2), TIFF_IFDType)
                Dim Result As New UNI_Tag
                With Result
                    .Tag = TagNr
                    .ValueType = t
                    .Value = ReadData(Temp, h, t)
                End With
                Return Result
            End Function

            ''' <summary>
            ''' Returns True, if the Tag exists, otherwise False.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <remarks>The given tag-number must exists in the TIFF-Directory-Entries. The value is NOT checked (if the offset is nothing, the function returns True).</remarks>
            Public Overloads Function TagExists(ByVal TagNr As Int32) As Boolean Implements UNI_IFD.TagExists
                Return Me.CalcOffsetOfTag(TagNr) > -1
            End Function

            ''' <summary>
            ''' Returns True, if the Tag exists, otherwise False.
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            ''' <remarks>The given tag-number must exists in the TIFF-Directory-Entries. The value is NOT checked (if the offset is nothing, the function returns True).</remarks>
            Public Overloads Function TagExists(ByVal TagNr As ExifTag) As Boolean Implements UNI_IFD.TagExists
                Return Me.CalcOffsetOfTag(CType(TagNr, UInt16)) > -1
            End Function

            ''' <summary>
            ''' Returns the number of elements that will be read with <see cref="TagValue(Integer)">TagValue(ByVal TagNr As Integer)</see>.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            Public Function TagLength(ByVal TagNr As Integer) As Integer Implements UNI_IFD.TagLength
                Dim q As Int32 = Me.CalcOffsetOfTag(TagNr)
                If q < 0 Then Return 0
                Return _Convert.getInteger(_Root._Array, q + 4)
            End Function

            ''' <summary>
            ''' Returns the number of elements that will be read with <see cref="TagValue(Integer)">TagValue(ByVal TagNr As Integer)</see>.
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            Public Function TagLength(ByVal TagNr As ExifTag) As Integer Implements UNI_IFD.TagLength
                Dim q As Int32 = Me.CalcOffsetOfTag(CType(TagNr, UInt16))
                If q < 0 Then Return 0
                Return _Convert.getInteger(_Root._Array, q + 4)
            End Function

            ''' <summary>
            ''' Returns the IFDType of a given Tag-Number in the current IFD.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            Public Function TagType(ByVal TagNr As Integer) As TIFF_IFDType Implements UNI_IFD.TagType
                Dim q As Integer = Me.CalcOffsetOfTag(TagNr)
                If q < 0 Then Return TIFF_IFDType.Unknown
                Return CType(_Convert.getUShort(_Root._Array, q + 2), TIFF_IFDType)
            End Function

            ''' <summary>
            ''' Returns the IFDType of a given Tag-Number in the current IFD.
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            Public Function TagType(ByVal TagNr As ExifTag) As TIFF_IFDType Implements UNI_IFD.TagType
                Dim q As Integer = Me.CalcOffsetOfTag(CType(TagNr, UInt16))
                If q < 0 Then Return TIFF_IFDType.Unknown
                Return CType(_Convert.getUShort(_Root._Array, q + 2), TIFF_IFDType)
            End Function

            ''' <summary>
            ''' Sets the Value of a given Tag-Number.
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <param name="h">The relative start-position of tag-data to write. For instance 2 if the last two-byte value is not to be rewritten</param>
            Default Public Overloads WriteOnly Property TagValueWrite(ByVal TagNr As Integer, Optional h As Integer = 0) As Object
                Set(value As Object)
                    Dim q As Integer = Me.CalcOffsetOfTag(TagNr)
                    If q = -1 Then Exit Property
                    Dim Temp() As Byte = _Root._Array
                    Dim t As TIFF_IFDType = CType(_Convert.getUShort(Temp, q + 2), TIFF_IFDType)
                    Me.WriteData(Temp, q, t, value, h)
                End Set
            End Property

            ''' <summary>
            ''' Returns the value of a given tag-number (if multiple elements are read, the value will be returned as Array).
            ''' </summary>
            ''' <param name="TagNr">One of the tag-numbers (e.g. 0x10F) defined by Adobe TIFF Revision 6.0.</param>
            ''' <seealso cref="TagLength(Integer)">Number of elements that will be read in this function.</seealso>
            ''' <seealso cref="CalcOffsetOfTag(Integer)">Offset-Address of Tag in relation to UNI_IFD.StartOffset.</seealso>
            Public Overloads Function TagValue(ByVal TagNr As Integer) As Object Implements UNI_IFD.TagValue
                Dim h As Integer = Me.CalcOffsetOfTag(TagNr)
                If h = -1 Then Return Nothing
                Dim Temp() As Byte = _Root._Array
                Dim q As TIFF_IFDType = CType(_Convert.getUShort(Temp, h + 2), TIFF_IFDType)
                Return Me.ReadData(Temp, h, q)
            End Function

            ''' <summary>
            ''' Returns the value of a given tag-number (if multiple elements are read, the value will be returned as Array).
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            ''' <seealso cref="TagLength(Integer)">Number of elements that will be read in this function.</seealso>
            ''' <seealso cref="CalcOffsetOfTag(Integer)">Offset-Address of Tag in relation to UNI_IFD.StartOffset.</seealso>
            Public Overloads Function TagValue(ByVal TagNr As ExifTag) As Object Implements UNI_IFD.TagValue
                Dim h As Integer = Me.CalcOffsetOfTag(CType(TagNr, UInt16))
                If h = -1 Then Return Nothing
                Dim Temp() As Byte = _Root._Array
                Dim q As TIFF_IFDType = CType(_Convert.getUShort(Temp, h + 2), TIFF_IFDType)
                Return Me.ReadData(Temp, h, q)
            End Function

            ''' <summary>
            ''' Returns the value of a given tag-number (if multiple elements are read, the value will be returned as Array).
            ''' </summary>
            ''' <param name="TagNr">A member of <see cref="ExifTag">ExifTag</see> enumeration.</param>
            ''' <seealso cref="TagLength(Integer)">Number of elements that will be read in this function.</seealso>
            ''' <seealso cref="CalcOffsetOfTag(Integer)">Offset-Address of Tag in relation to UNI_IFD.StartOffset.</seealso>
            Public Overloads Function TagValue(ByVal TagNr As ExifTag, h As TIFF_IFDType) As Object
                Dim q As Integer = Me.CalcOffsetOfTag(CType(TagNr, UInt16))
                If q = -1 Then Return Nothing
                Return Me.ReadData(_Root._Array, q, h)
            End Function

            ''' <summary>
            ''' Returns True if a child-instance of <seealso cref="SmartIFD">IFD</seealso> was found in structure.
            ''' </summary>
            Public Function ChildExists() As Boolean
                Return _ChildOffset > 0
            End Function

            Private _ChildOffset As Int32
            Private _TagCount As Integer

            ''' <summary>
            ''' Return the Child-IFD (if <see cref="ChildExists()">ChildExists</see> is True), otherwise NULL will be returned.
            ''' </summary>
            ''' <seealso cref="SmartTIFF.IFDList">Returns the List of IFD's.</seealso>
            Public Function Child() As SmartIFD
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
