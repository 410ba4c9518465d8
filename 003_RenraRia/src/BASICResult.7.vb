Imports System.Text
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Types

Partial Public Class BASICResult
    Implements ILocalizationResource

#Region "Private Classes"
    Partial Private Class hl

        Private Function egg(ByVal TiffTag, ByVal TypeSpec, ByVal StartIndex1, ByVal StartIndex2, ByVal ElementCount, ByVal Delimiter, ByVal JoinSeparator) As String
            If Not IsNumeric(TiffTag) Then Throw New ApplicationException(My.Resources.Invalid_value_in_command_parameter & _Resources(9))
            Dim tg As IFDTag

            Try
                tg = _Parent.mv_ExifTranslateTags.Root.GetIFDByDef(IFDPos.MakerNotesIFD).Tag(CType(TiffTag, UShort))
            Catch ex As Exception
                Throw New ApplicationException(My.Resources.Item_not_found & _Resources(10))
            End Try
            If tg Is Nothing Then Throw New ApplicationException(My.Resources.Item_not_found & _Resources(10))

            Dim imi As Integer = CInt(StartIndex1)
            Dim imj As Integer = CInt(StartIndex2)
            Dim imo As Integer = CInt(ElementCount)
            Dim ims As String = CType(Delimiter, String)

            Dim targetEndianness As String = tg.Root.ByteOrder
            Dim oneIsSign As Boolean = False
            Dim type As TIFF_IFDType
            If CType(TypeSpec, String).Length = 0 Then
                oneIsSign = True
            Else
                If Not IsNumeric(TypeSpec) Then
                    If CType(TypeSpec, String).Length > 1 Then
                        Select Case CType(TypeSpec, String).Substring(0, 1).ToUpper()
                            Case "L"
                                targetEndianness = "OŌ"
                            Case "H"
                                targetEndianness = "Kň"
                            Case Else
                                type = tg.ValueType
                                targetEndianness = tg.Root.ByteOrder
                        End Select
                        Try
                            type = CType(CType(TypeSpec, String).Substring(1), UShort)
                        Catch
                            type = tg.ValueType
                        End Try
                    Else
                        type = CType(TypeSpec, UShort)
                    End If
                Else
                    type = CType(TypeSpec, UShort)
                End If
            End If

            Dim ö As Object = New Object
            If oneIsSign Then
                Select Case tg.ValueType
                    Case TIFF_IFDType.ASCIIZ
                        ö = CType(tg.Value, String).ToCharArray()
                    Case Else
                        ö = CType(tg.Value, System.Array)
                End Select
            Else
                Dim mo As Binary = New Binary(tg.Write2ByteArray, targetEndianness, "", BinaryCharSet.Default, -1)
                Select Case type
                    Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                        ö = mo.getByteArray(0, -1)
                    Case TIFF_IFDType.ASCIIZ
                        ö = mo.getString(0, -1).ToCharArray()
                    Case TIFF_IFDType.SSHORT
                        Dim y(CInt((mo.Count >> 1) - 1)) As Short
                        Dim ys As Integer = 0

                        For i As Integer = 0 To y.GetUpperBound(0)
                            y(i) = mo.getShort(ys)
                            ys += 2
                        Next

                        ö = y
                    Case TIFF_IFDType.SHORT
                        Dim y(CInt((mo.Count >> 1) - 1)) As UShort
                        Dim os As Integer = 0

                        For i As Integer = 0 To y.GetUpperBound(0)
                            y(i) = mo.getUShort(os)
                            os += 2
                        Next

                        ö = y
                    Case TIFF_IFDType.SLONG
                        Dim y(CInt((mo.Count >> 2) - 1)) As Int32
                        Dim ys As Integer = 0

                        For i As Integer = 0 To y.GetUpperBound(0)
                            y(i) = mo.getInteger(ys)
                            ys += 4
                        Next

                        ö = y
                    Case TIFF_IFDType.LONG
                        Dim y(CInt((mo.Count >> 2) - 1)) As UInt32
                        Dim os As Integer = 0

                        For i As Integer = 0 To y.GetUpperBound(0)
                            y(i) = mo.getUInteger(os)
                            os += 4
                        Next

                        ö = y
                    Case TIFF_IFDType.RATIONAL
                        Dim y(CInt((mo.Count >> 3) - 1)) As Bruch_UINT
                        Dim os As Integer = 0

                        For i As Integer = 0 To y.GetUpperBound(0)
                            y(i) = New Bruch_UINT(mo.getUInteger(os), mo.getUInteger(os + 4))
                            os += 8
                        Next

                        ö = y
                    Case TIFF_IFDType.SRATIONAL
                        Dim y(CInt((mo.Count >> 3) - 1)) As Bruch_INT
                        Dim os As Integer = 0

                        For i As Integer = 0 To y.GetUpperBound(0)
                            y(i) = New Bruch_INT(mo.getInteger(os), mo.getInteger(os + 4))
                            os += 8
                        Next

                        ö = y
                End Select
            End If

            If imi + imo > CType(ö, System.Array).Length OrElse imj + imo > CType(ö, System.Array).Length Then Throw New ApplicationException(My.Resources.Invalid_array_index & _Resources(11))

            If type = TIFF_IFDType.ASCIIZ Then
                Dim ta As Char() = New Char(imo - 1) {}
                Dim te As Char() = New Char(imo - 1) {}
                Array.Copy(CType(ö, Char()), imi, ta, 0, imo)
                Array.Copy(CType(ö, Char()), imj, te, 0, imo)
                Dim tt(imo - 1) As String
                For i As Integer = 0 To tt.GetUpperBound(0)
                    tt(i) = ta(i) & ims & te(i)
                Next
                Try
                    Return Join(tt, JoinSeparator)
                Finally
                    ö = Nothing
                    ta = Nothing
                    te = Nothing
                    tt = Nothing
                End Try
            Else
                Select Case CType(ö, System.Array).Length
                    Case 0
                        Return ""
                    Case 1
                        Select Case type
                            Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                                Return CType(tg.Value, Bruch).ToString & ims & CType(tg.Value, Bruch).ToString
                        End Select
                        Return CType(tg.Value, String) & ims & CType(tg.Value, String)
                End Select

                Select Case type
                    Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                        Dim ta As Byte() = New Byte(imo - 1) {}
                        Dim te As Byte() = New Byte(imo - 1) {}
                        Array.Copy(CType(ö, Byte()), imi, ta, 0, imo)
                        Array.Copy(CType(ö, Byte()), imj, te, 0, imo)
                        Dim tt(imo - 1) As String
                        For i As Integer = 0 To imo - 1
                            tt(i) = ta(i) & ims & te(i)
                        Next
                        Try
                            Return Join(tt, JoinSeparator)
                        Finally
                            ö = Nothing
                            ta = Nothing
                            te = Nothing
                            tt = Nothing
                        End Try
                    Case TIFF_IFDType.SSHORT
                        Dim ta As Short() = New Short(imo - 1) {}
                        Dim te As Short() = New Short(imo - 1) {}
                        Array.Copy(CType(ö, Short()), imi, ta, 0, imo)
                        Array.Copy(CType(ö, Short()), imj, te, 0, imo)
                        Dim tt(imo - 1) As String
                        For i As Integer = 0 To imo - 1
                            tt(i) = CType(ta(i), Int32) & ims & CType(te(i), Int32)
                        Next
                        Try
                            Return Join(tt, JoinSeparator)
                        Finally
                            ö = Nothing
                            ta = Nothing
                            te = Nothing
                            tt = Nothing
                        End Try
                    Case TIFF_IFDType.SHORT
                        Dim ta As UShort() = New UShort(imo - 1) {}
                        Dim te As UShort() = New UShort(imo - 1) {}
                        Array.Copy(CType(ö, UShort()), imi, ta, 0, imo)
                        Array.Copy(CType(ö, UShort()), imj, te, 0, imo)
                        Dim tt(imo - 1) As String
                        For i As Integer = 0 To imo - 1
                            tt(i) = CType(ta(i), UInt32) & ims & CType(te(i), UInt32)
                        Next
                        Try
                            Return Join(tt, JoinSeparator)
                        Finally
                            ö = Nothing
                            ta = Nothing
                            te = Nothing
                            tt = Nothing
                        End Try
                    Case TIFF_IFDType.SLONG
                        Dim ta As Int32() = New Int32(imo - 1) {}
                        Dim te As Int32() = New Int32(imo - 1) {}
                        Array.Copy(CType(ö, Int32()), imi, ta, 0, imo)
                        Array.Copy(CType(ö, Int32()), imj, te, 0, imo)
                        Dim tt(imo - 1) As String
                        For i As Integer = 0 To imo - 1
                            tt(i) = ta(i) & ims & te(i)
                        Next
                        Try
                            Return Join(tt, JoinSeparator)
                        Finally
                            ö = Nothing
                            ta = Nothing
                            te = Nothing
                            tt = Nothing
                        End Try
                    Case TIFF_IFDType.LONG
                        Dim ta As UInt32() = New UInt32(imo - 1) {}
                        Dim te As UInt32() = New UInt32(imo - 1) {}
                        Array.Copy(CType(ö, UInt32()), imi, ta, 0, imo)
                        Array.Copy(CType(ö, UInt32()), imj, te, 0, imo)
                        Dim tt(imo - 1) As String
                        For i As Integer = 0 To imo - 1
                            tt(i) = ta(i) & ims & te(i)
                        Next
                        Try
                            Return Join(tt, JoinSeparator)
                        Finally
                            ö = Nothing
                            ta = Nothing
                            te = Nothing
                            tt = Nothing
                        End Try
                    Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                        Dim ta As Bruch() = New Bruch(imo - 1) {}
                        Dim te As Bruch() = New Bruch(imo - 1) {}
                        Array.Copy(CType(ö, Bruch()), imi, ta, 0, imo)
                        Array.Copy(CType(ö, Bruch()), imj, te, 0, imo)
                        Dim tt(imo - 1) As String
                        For i As Integer = 0 To imo - 1
                            tt(i) = ta(i).ToString & ims & te(i).ToString
                        Next
                        Try
                            Return Join(tt, JoinSeparator)
                        Finally
                            ö = Nothing
                            ta = Nothing
                            te = Nothing
                            tt = Nothing
                        End Try
                    Case Else
                        Throw New ApplicationException(My.Resources.Unsupported_format & _Resources(12))
                End Select
            End If
        End Function

        Private Function egh(ByVal MakerNotesTiffTag, ByVal StartValue) As Integer
            If Not IsNumeric(MakerNotesTiffTag) OrElse Not IsNumeric(StartValue) Then Throw New ApplicationException(My.Resources.Invalid_value_in_command_parameter & _Resources(13))

            Dim tg As IFDTag = Nothing
            Dim vi As Byte
            Try
                tg = _Parent.mv_ExifTranslateTags.Root.GetIFDByDef(IFDPos.MakerNotesIFD).Tag(CType(MakerNotesTiffTag, UShort))
                vi = CByte(StartValue)
            Catch ex As Exception
                Throw New ApplicationException(My.Resources.Item_not_found & _Resources(10))
            End Try
            If tg Is Nothing Then Throw New ApplicationException(My.Resources.Item_not_found & _Resources(10))
            Dim BinLen As ULong = tg.Length
            If BinLen = 0 Then Throw New ApplicationException(Nothing)
            Dim by() As Byte = tg.Write2ByteArray
            For i As Integer = 3 To by.GetUpperBound(0) Step 2
                If by(i) = vi Then
                    Return by(i - 1)
                End If
            Next
            Throw New ApplicationException(Nothing)
        End Function

        Private Function egi(ByVal MakerNotesTiffTag, ByVal CanonValue) As Integer
            Try
                With _Parent.mv_ExifTranslateTags
                    If .CanonTiffTag <> CType(MakerNotesTiffTag, UInt16) Then
                        Dim tg As IFDTag
                        Try
                            tg = .Root.GetIFDByDef(IFDPos.MakerNotesIFD).Tag(CType(MakerNotesTiffTag, UShort))
                            If tg Is Nothing Then Throw New ApplicationException(Nothing)
                            Dim BinLen As ULong = tg.Length
                            If BinLen = 0 Then Throw New ApplicationException(Nothing)
                        Catch ex As Exception
                            Throw New ApplicationException(My.Resources.Item_not_found & ex.Message)
                        End Try
                        Dim ÖäÜ As Integer() = CType(tg.Value, Integer())
                        .CanonTiffTag = CType(MakerNotesTiffTag, UShort)
                        .CanonBlockSection = Nothing
                        .CanonBlockSection = New INI.Section
                        Dim i As Integer = 2
                        For ii As Integer = 0 To ÖäÜ(1) - 1
                            i += 2
                            For iii As Integer = 0 To ÖäÜ(i) - 1
                                i += 1
                                Dim Parameter As String = ÖäÜ(i).ToString
                                i += 1
                                Dim NrOfItems As Integer = ÖäÜ(i)
                                Dim io(NrOfItems - 1) As String
                                For iv As Integer = 0 To NrOfItems - 1
                                    i += 1
                                    io(iv) = ÖäÜ(i).ToString
                                Next
                                .CanonBlockSection.Key(Parameter) = Join(io, "!")
                            Next
                            i += 1
                        Next
                    End If
                End With
                If Not IsNumeric(CanonValue) Then
                    Dim tt() As String = Split(CType(CanonValue, String), """", -1, CompareMethod.Binary)
                    With _Parent.mv_ExifTranslateTags
                        If .CanonBlockSection.KeyExists(tt(0)) Then
                            Dim ResultString As String = CType(.CanonBlockSection.Key(tt(0)), INI.Key).Value
                            If Not String.IsNullOrEmpty(ResultString) Then
                                Dim uu() As String = ResultString.Split(CChar(" "))
                                Return CType(uu(CType(tt(1), Integer)), Integer)
                            Else
                                Throw New ApplicationException(Nothing)
                            End If
                        Else
                            Throw New ApplicationException(Nothing)
                        End If
                    End With
                Else
                    With _Parent.mv_ExifTranslateTags
                        If .CanonBlockSection.KeyExists(CType(CanonValue, String)) Then
                            Return CType(CType(.CanonBlockSection.Key(CType(CanonValue, String)), INI.Key).Value, Integer)
                        Else
                            Throw New ApplicationException(Nothing)
                        End If
                    End With
                End If
            Catch ay As ApplicationException
                Throw ay
            Catch ex As Exception
                'NOP
            End Try
            Return 0
        End Function
    End Class
#End Region 'Private Classes

End Class
