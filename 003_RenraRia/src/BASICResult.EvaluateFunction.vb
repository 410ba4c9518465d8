Imports RenraRia.Types

Partial Public Class BASICResult
    Implements RenraRia.Localization.ILocalizationResource

#Region "Expression Result"

    ''' <summary>
    ''' a single 'Token' (a value -or- an operator) of the Expression
    ''' </summary>
    ''' <remarks></remarks>
    Partial Private Class Token

        ''' <summary>
        ''' Computes a function token's value. Value selects the case, arguments come from the
        ''' Result of Child at even indices, and the returned Object may be a number, string,
        ''' Boolean, date or array depending on the case. Errors become return values: an
        ''' ApplicationException yields Nothing, and any other exception yields a text naming the
        ''' function, its child types and the exception message.
        ''' </summary>
        Private Function EvaluateFunction() As Object
            Try
                Select Case Value
                    Case qi.gdo("Jŋɇ") 'If
                        ' Child(0) is the condition, and Child(2) and Child(4) are the two
                        ' branches. CBool accepts a Boolean, a number (0 is False) or text such as
                        ' True.
                        If CBool(Child(0).Result) = True Then
                            Return Child(2).Result
                        Else
                            Return Child(4).Result
                        End If
                    Case qi.gdo("@Ŋɓ") 'Chr
                        ' Chr takes a character code. Asc returns the code of the first character
                        ' and throws on an empty string, which lands in the general Catch below.
                        Return Chr(CInt(Child(0).Result))
                    Case qi.gdo("Bőɂ") 'Asc
                        Return Asc(CStr(Child(0).Result))
                    Case qi.gdo("GŖɇ͊ы՛")
                        Return ASCIIZ(CStr(Child(0).Result))
                    Case qi.gdo("") 'Replace
                        ' Replaces every occurrence of the second argument in the first argument
                        ' with the third.
                        Return Replace(CStr(Child(0).Result), CStr(Child(2).Result), CStr(Child(4).Result))
                    Case qi.gdo("") 'FormatNumber
                        ' Child(2) gives the number of decimal places; FormatNumber also groups
                        ' digits according to the current culture.
                        Return FormatNumber(Child(0).Result, CInt(Child(2).Result))
                    Case qi.gdo("Wŋɖ͌х") 'Round
                        ' Math.Round without a MidpointRounding argument rounds halves to even:
                        ' 2.5 at 0 places gives 2, and 3.5 gives 4.
                        Return Math.Round(CDbl(Child(0).Result), CInt(Child(2).Result))
                    Case qi.gdo("")
                        Return TranslateSeparateTag()
                    Case qi.gdo("")
                        Return getKey(CStr(Child(0).Result))
                    Case qi.gdo("")
                        Return TranslateDate()
                    Case qi.gdo("")
                        ' Formats an exposure time given in seconds. Zero and values above one
                        ' second become a decimal rounded to one place plus a fixed suffix. Values
                        ' in between become either a reciprocal after a fixed prefix or a
                        ' two-place decimal.
                        Dim ExposureTime As Double = CDbl(Child(0).Result)
                        Select Case ExposureTime
                            Case 0
                                Return Math.Round(ExposureTime, 1).ToString & qi.gdo("#")
                            Case Is > 1
                                Return Math.Round(ExposureTime, 1).ToString & qi.gdo("#")
                            Case Else
                                Dim Fraction As Bruch_INT
                                ' When the argument is itself an expression whose Value equals
                                ' this operator string, the fraction is built from the literal
                                ' Values of its two operand children, keeping the numerator and
                                ' denominator as written. If those are not integers, the decimal
                                ' result is converted instead.
                                If Child(0).Value = qi.gdo(".") Then
                                    Try
                                        Fraction = New Bruch_INT(CInt(Child(0).Child(0).Value), CInt(Child(0).Child(1).Value))
                                    Catch
                                        Fraction = New Bruch_INT(CDbl(Child(0).Result))
                                    End Try
                                Else
                                    Fraction = New Bruch_INT(CDbl(Child(0).Result))
                                End If

                                ' Below 0.1 s the reciprocal is always shown: 0.004 gives 1/0.004
                                ' = 250 after the prefix.
                                If ExposureTime < 0.1 Then
                                    Return qi.gdo("3Į") & Math.Round(1 / ExposureTime, 0).ToString
                                ElseIf Fraction.Numerator > 1 Then
                                    Return Math.Round(ExposureTime, 2).ToString & qi.gdo("#")
                                Else
                                    Return qi.gdo("3Į") & Math.Round(1 / ExposureTime, 0).ToString
                                End If
                        End Select
                    Case qi.gdo("UŃɍ") 'Val
                        ' Val reads leading numeric characters and stops at the first one that
                        ' cannot belong to a number: Val of 12ab is 12, and of abc is 0.
                        Return Val(Child(0).Result)
                    Case qi.gdo("GŊɌ͕"), qi.gdo("GŏɌ͆") 'CInt
                        ' CInt also rounds halves to even: 2.5 gives 2, and 3.5 gives 4.
                        Return CInt(Child(0).Result)
                    Case qi.gdo("GŇɀ͍") 'CDbl
                        Return CDbl(Child(0).Result)
                    Case qi.gdo("GŐɅ͏") 'CSng
                        Return CSng(Child(0).Result)
                    Case qi.gdo("GŐɖ͓") 'CStr
                        Return CStr(Child(0).Result)
                    Case qi.gdo("DŖɑ̓ј")
                        Return Trans2Bits()
                    Case qi.gdo("VŔɏ͋ѕ") 'Split
                        Return Split(CStr(Child(0).Result), CStr(Child(2).Result))
                    Case qi.gdo("NŌɋ͏") 'Concat
                        ' The join separator is a fixed default, replaced by the second argument
                        ' when the call has three children. Any child count other than 1 or 3 is
                        ' written to the protocol together with the expression text and the count,
                        ' and the default separator is kept.
                        Dim Concat_text As String = qi.gdo("!")
                        Select Case Child.Count
                            Case 1
                            Case 3
                                Concat_text = CStr(Child(2).Result)
                            Case Else
                                AppFunctions.ProtokollAppendText(qi.gdo("") & _Parent.mv_BASIC & qi.gdo("") & Child.Count.ToString)
                        End Select

                        Try
                            ' Only the listed element types are joined; any other array type, or a
                            ' failing cast, returns Nothing. Example: the Integer array 1, 2, 3
                            ' with a comma separator gives 1,2,3.
                            Dim Values As Array = CType(Child(0).Result, Array)
                            Select Case True
                                Case TypeOf Values Is String()
                                    Return String.Join(Concat_text, CType(Values, String()))
                                Case TypeOf Values Is Byte(), TypeOf Values Is SByte(), TypeOf Values Is Integer(), TypeOf Values Is UInteger(), _
                                            TypeOf Values Is Short(), TypeOf Values Is UShort(), TypeOf Values Is Char()
                                    Dim Texts(Values.GetUpperBound(0)) As String
                                    For ValueIndex = 0 To Values.GetUpperBound(0)
                                        Texts(ValueIndex) = CStr(Values.GetValue(ValueIndex))
                                    Next
                                    Return String.Join(Concat_text, Texts)
                                Case TypeOf Values Is Bruch()
                                    Dim Texts(Values.GetUpperBound(0)) As String
                                    For ValueIndex = 0 To Values.GetUpperBound(0)
                                        Texts(ValueIndex) = CType(Values, Bruch())(ValueIndex).ToString
                                    Next
                                    Return String.Join(Concat_text, Texts)
                                Case Else
                                    Return Nothing
                            End Select
                        Catch
                            Return Nothing
                        End Try
                    Case qi.gdo("")
                        ' TryCast hands Nothing to the comparer, rather than throwing, when the
                        ' first argument is not a String array.
                        Return CompareString(TryCast(Child(0).Result, String()), CStr(Child(2).Result))
                    Case qi.gdo("")
                        Return CompareStringInsensitive(TryCast(Child(0).Result, String()), CStr(Child(2).Result))
                    Case qi.gdo("CŌɂ͝Є") 'Contains
                        ' Both sides are lower-cased, so the test ignores case: Photo contains PHO
                        ' gives True.
                        Return CStr(Child(0).Result).ToLower.Contains(CStr(Child(2).Result).ToLower)
                    Case qi.gdo("Cňɂ͑щ")
                        Return translateFloProSy()
                    Case qi.gdo("Cņɋ͑щ")
                        Return TranslateDefault()
                    Case qi.gdo("" & "€ő") 'TimeSerial
                        ' TimeSerial and DateSerial carry out-of-range parts into the next larger
                        ' unit, so 0 hours, 90 minutes and 0 seconds give one hour thirty.
                        Return TimeSerial(CInt(Child(0).Result), CInt(Child(2).Result), CInt(Child(4).Result))
                    Case qi.gdo("CŏɌ͆") 'DateSerial
                        Return DateSerial(CInt(Child(0).Result), CInt(Child(2).Result), CInt(Child(4).Result))
                    Case qi.gdo("DŏɌ͆")
                        Return getValue()
                    Case qi.gdo("")
                        Return UnknownFunction()
                    Case qi.gdo("HņɄ͕") 'Links
                        Return Left(CStr(Child(0).Result), CInt(Child(2).Result))
                    Case qi.gdo("WōɄ͊ѕ") 'Rechts
                        Return Right(CStr(Child(0).Result), CInt(Child(2).Result))
                    Case qi.gdo("NŋɅ") 'Teil
                        Select Case Child.Count
                            Case 3
                                ' With two arguments, Mid returns everything from the 1-based
                                ' start; with three, Child(4) limits the length, so ABCDE from 2
                                ' with length 3 gives BCD.
                                Return Mid(CStr(Child(0).Result), CInt(Child(2).Result))
                            Case Else
                                Return Mid(CStr(Child(0).Result), CInt(Child(2).Result), CInt(Child(4).Result))
                        End Select
                    Case qi.gdo("Pőɋ͌") 'Trim
                        Return Trim(CStr(Child(0).Result))
                    Case qi.gdo("KŇə") 'Hex
                        Return Hex(Child(0).Result)
                    Case qi.gdo("" & "€Ő") 'IsNumeric
                        Return IsNumeric(Child(0).Result)
                    Case qi.gdo("ClearRecentDocuments")
                        Return FormatVersion(Child(0).Result)
                    Case qi.gdo("")
                        Return GetFaceDataList()
                    Case qi.gdo("")
                        Return GetAFDataList()
                    Case qi.gdo("")
                        Return GetCanonBlockValue(Child(0).Result, Child(2).Result)
                    Case qi.gdo("")
                        Return FindMakerNoteByte(Child(0).Result, Child(2).Result)
                    Case qi.gdo("6rö")
                        Dim Key As INI.Key
                        Try
                            ' Looks up section Child(0) and key Child(2) in the translation
                            ' definition file and returns the key's value when the key exists.
                            Key = _Parent.mv_ExifTranslateTags.DefFile.Item(CStr(Child(0).Result), True).Item(CStr(Child(2).Result))
                            If Key IsNot Nothing Then Return Key.Value
                            ' With a third argument, that key is tried next. If neither key
                            ' exists, the two keys are returned joined by fixed text; with only
                            ' two arguments, the key text is returned untranslated.
                            If Child.Count = 5 Then
                                Key = _Parent.mv_ExifTranslateTags.DefFile.Item(CStr(Child(0).Result), True).Item(CStr(Child(4).Result))
                                If Key IsNot Nothing Then Return Key.Value
                                Return CStr(Child(2).Result) & qi.gdo("") & CStr(Child(4).Result) & qi.gdo("(")
                            Else
                                Return CStr(Child(2).Result)
                            End If
                        Catch ex As NullReferenceException
                            ' A NullReferenceException anywhere in the lookup chain returns
                            ' Nothing instead of message text.
                            Return Nothing
                        End Try
                    Case qi.gdo("")
                        Return FokusExposeFix()
                    Case qi.gdo("") 'SPEED
                        ' 2 to the power of minus the argument, as a fraction: 8 gives 2^-8, which
                        ' ConvertToFraction turns into 1/256.
                        Return ConvertToFraction(2 ^ -CDbl(Child(0).Result))
                    Case qi.gdo("") 'APERTURE
                        ' 2 to the power of half the argument, to one decimal: 5 gives 2^2.5 ≈
                        ' 5.657, shown as 5.7.
                        Return FormatNumber(2 ^ (CDbl(Child(0).Result) / 2), 1)
                    Case qi.gdo("")
                        Return GetMakerNoteArray(Child(0).Result, Child(2).Result, Child(4).Result)
                    Case qi.gdo("")
                        Return JoinMakerNoteValues(Child(0).Result, Child(2).Result, Child(4).Result, Child(6).Result)
                    Case qi.gdo("")
                        Return JoinMakerNotePairs(Child(0).Result, Child(2).Result, Child(4).Result, Child(6).Result, Child(8).Result, Child(10).Result, Child(12).Result)
                    Case qi.gdo("FŐɚ͒ф")
                        Return GetByteTagValue()
                    Case qi.gdo("")
                        Return GetAFPoints(Child(0).Result, Child(2).Result)
                    Case qi.gdo("")
                        Return GetAFAreas(Child(0).Result, Child(2).Result)
                    Case qi.gdo("")
                        Return GetNikonLensId()
                    Case qi.gdo("")
                        Return GetAFDataRect(CUInt(Child(0).Result))
                    Case qi.gdo("")
                        Return UnicodeTranslate(CStr(Child(0).Result), CInt(Child(2).Result))
                    Case qi.gdo("")
                        Dim Values As Object = Child(0).Result
                        Dim IndexValue As Object = Child(2).Result
                        ' Guards run before indexing. A non-array value, a non-numeric index and
                        ' an index outside 0 to Length-1 each return a message built around
                        ' _Resources entries 3, 2 and 1. For a four-element array, index 4 gives
                        ' the out-of-range text.
                        If Not IsArray(Values) Then Return qi.gdo("") & _Resources(3) & qi.gdo("\")
                        If Not IsNumeric(IndexValue) Then Return qi.gdo("") & _Resources(2) & qi.gdo("\")
                        Dim ItemIndex As Integer = CInt(IndexValue)
                        If ItemIndex > -1 AndAlso ItemIndex < DirectCast(Values, Array).Length Then Return DirectCast(Values, Array).GetValue(ItemIndex)
                        Return qi.gdo("") & _Resources(1) & qi.gdo("\")
                    Case qi.gdo("")
                        Return MakerNotePreview(CUShort(Child(0).Result), CInt(Child(2).Result), CInt(Child(4).Result))
                    Case qi.gdo("NŜɐ͎") 'SonyDecipher
                        Return RenraRia.Picture.MakerNotes.SonyDecipher(CType(Child(0).Result, Byte()), CInt(Child(2).Result), CInt(Child(4).Result))
                    Case qi.gdo("") 'SonyDecipher
                        Return RenraRia.Picture.MakerNotes.SonyDecipher(CInt(Child(0).Result))
                    Case qi.gdo("")
                        Return MakerNoteNikonKey()
                    Case qi.gdo("CŏɌ͆")
                        Return qi.gdo("")
                    Case qi.gdo("Bŀɒ") 'Absolutwert
                        Return Math.Abs(CDbl(Child(0).Result))
                    Case qi.gdo("WŊɅ͏") 'Vorzeichen
                        ' Math.Sign returns -1, 0 or 1 as an Integer.
                        Return Math.Sign(CDbl(Child(0).Result))
                    Case Else
                        Return qi.gdo("") & Value & qi.gdo("8Ļ") & _Resources(4) & qi.gdo("\")
                End Select
            Catch ex As ApplicationException
                ' Helpers such as GetAFPoints report missing data by throwing an
                ' ApplicationException that carries a resource text; that text is discarded here
                ' and the function yields Nothing.
                Return Nothing
            Catch ex As Exception
                ' Any other exception becomes readable text: each child's TokenType, with the
                ' Value added for Result and Number children, followed by the exception message.
                Dim ChildTypes As String = qi.gdo("")
                For ChildIndex = 0 To Child.Count - 1
                    ChildTypes = ChildTypes & qi.gdo(".ġ") & Child(ChildIndex).Type.ToString
                    If Child(ChildIndex).Type = TokenType.Result Or Child(ChildIndex).Type = TokenType.Number Then
                        ChildTypes = ChildTypes & qi.gdo(")") & Child(ChildIndex).Value & qi.gdo("(")
                    End If
                Next
                Return qi.gdo("") & Value & qi.gdo("") & Mid(ChildTypes, 3) & qi.gdo("8Ļ") & ex.Message & qi.gdo("\")
            End Try

        End Function

        ''' <summary>A function of the evaluator that no file holds: answers as an unknown function does.</summary>
        Private Function UnknownFunction() As Object
            ' Its text matches the Case Else branch of EvaluateFunction exactly, so the two must
            ' be changed together.
            Return qi.gdo("") & Value & qi.gdo("8Ļ") & _Resources(4) & qi.gdo("\")
        End Function

    End Class

#End Region

End Class
