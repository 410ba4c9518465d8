#Region "  USINGS  "

' ReSharper disable RedundantUsingDirective
Imports RenraRia.Types

' ReSharper restore RedundantUsingDirective
#End Region
' ReSharper disable All
Namespace RenraRia.Picture
Partial Public Class IFDTag
    Implements ICloneable

    ''' <summary>
    ''' Coerces a value to the CLR type that matches the tag's ValueType, so the rest of the tag
    ''' code can rely on one representation per TIFF type. Values already of the target type are
    ''' returned unchanged, scalars go through the VB conversion functions, and arrays are rebuilt
    ''' element by element. Any failed conversion jumps to ExitProc_, which reports an error and
    ''' returns Nothing. For ASCIIZ and UTF8 the method also rewrites ValueType itself.
    ''' </summary>
    Protected Function ConvertValue(ByVal data As Object) As Object
        ' Nested structures (an IFD, an IFD array, MakerNotes or a Tiff) are returned as they are,
        ' before ValueType is consulted. IFD.Write recognises IFD and MakerNotes values in
        ' InternValue and writes them out at their own offset rather than inline.
        Dim ifd__ As IFD = TryCast(data, IFD)

        If ifd__ IsNot Nothing Then
            Return data
        End If

        Dim ifds__ As IFD() = TryCast(data, IFD())

        If ifds__ IsNot Nothing Then
            Return data
        End If

        Dim mn_ As MakerNotes = TryCast(data, MakerNotes)

        If mn_ IsNot Nothing Then
            Return data
        End If

        Dim tiff__ As Tiff = TryCast(data, Tiff)

        If tiff__ IsNot Nothing Then
            Return data
        End If

        ' Nothing is passed through without any type check and without raising an error.
        If data Is Nothing Then
            Return data
        End If

        ' Each branch keeps the same order: exact matches first, then arrays of other element
        ' types, then single values of other types. A branch either returns or jumps to ExitProc_.
        Select Case ValueType
            Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED

                Dim bBytes_ As Object

                ' Byte and Byte() are already the native form for BYTE and UNDEFINED, so no copy
                ' is made.
                If TypeOf data Is Byte OrElse TypeOf data Is Byte() Then Return data

                ' Other arrays are copied with CByte per element. An element outside 0..255, such
                ' as 300, raises an overflow that the Catch turns into the error path.
                If TypeOf data Is Array Then

                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim bVal_(arr__.GetUpperBound(0)) As [Byte]

                        For i As Integer = 0 To bVal_.GetUpperBound(0)
                            bVal_(i) = CByte(arr__.GetValue(i))
                        Next

                        bBytes_ = bVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                ElseIf TypeOf data Is Binary Then

                    ' A Binary is unwrapped by its length. Zero bytes counts as invalid input,
                    ' exactly one byte becomes a scalar Byte, and anything longer becomes a byte
                    ' array.
                    Dim bin As Binary = DirectCast(data, Binary)

                    Select Case bin.Count

                        Case 0

                            bin = Nothing
                            GoTo ExitProc_

                        Case 1

                            Return bin.getByte(0)

                        Case Else

                            Return bin.getByteArray(-1, -1)

                    End Select

                Else

                    ' Is Single Type

                    Try

                        ' Any other single value goes through CByte, so the string "12" becomes
                        ' the byte 12. A value CByte rejects goes to the error path.
                        bBytes_ = CByte(data)

                    Catch

                        GoTo ExitProc_

                    End Try

                End If

                Return bBytes_

            ' Strings are kept as text, but the branch may switch ValueType between ASCIIZ and
            ' UTF8 to suit the content.
            Case TIFF_IFDType.ASCIIZ, TIFF_IFDType.UTF8

                If TypeOf data Is String Then

                    ' When IsUTF8Allowed is true, the string is returned unchanged. Only the type
                    ' is chosen: ASCIIZ if every character passes IsCharSetASCII7, otherwise UTF8.
                    If IsUTF8Allowed() Then

                        If data.ToString().IsCharSetASCII7() Then
                            ValueType = TIFF_IFDType.ASCIIZ
                        Else
                            ValueType = TIFF_IFDType.UTF8
                        End If

                    Else

                        ' Without UTF8 the type is forced to ASCIIZ. Text that is neither 7-bit
                        ' nor accepted by CanConvertFromDefault is first rewritten with
                        ' ConvertAnsi2UTF8.
                        If Not data.ToString().IsCharSetASCII7 AndAlso
                           Not data.ToString().CanConvertFromDefault() Then

                            ' If the text contains the separator returned by StringCipher.Decode,
                            ' it is split at Chr(0) characters. Only the parts that fail
                            ' IsCharSetUTF8 are converted, so parts that already pass are not
                            ' converted a second time.
                            If data.ToString.Contains(StringCipher.Decode(ChrW(1))) Then

                                Dim strArr_ As String() = data.ToString.Split(New Char() {Chr(0)})

                                For i As Integer = 0 To strArr_.Length - 1
                                    If Not strArr_(i).IsCharSetUTF8 Then strArr_(i) = strArr_(i).ConvertAnsi2UTF8()
                                Next

                                ' The converted parts are rejoined with the separator tested
                                ' above, not with the Chr(0) used for splitting.
                                data = String.Join(StringCipher.Decode(ChrW(1)), strArr_)

                            Else

                                data = data.ToString().ConvertAnsi2UTF8()

                            End If

                        End If

                        ValueType = TIFF_IFDType.ASCIIZ

                    End If

                    Return data

                ElseIf TypeOf data Is String() Then

                    ' A String() is joined into one string with the decoded separator. Unlike the
                    ' single-string path, ValueType is left as it was and no charset conversion is
                    ' done.
                    Return String.Join(StringCipher.Decode(ChrW(1)), CType(data, String()))

                ElseIf TypeOf data Is Array Then

                    ' For other arrays each element is turned to text, by CStr or by ToString if
                    ' CStr throws. The joined result then gets the same ASCIIZ/UTF8 choice as a
                    ' single string, but without the per-part split.
                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim sVal_(arr__.GetUpperBound(0)) As String

                        For i As Integer = 0 To arr__.GetUpperBound(0)
                            Try
                                sVal_(i) = CStr(arr__.GetValue(i))
                            Catch
                                sVal_(i) = arr__.GetValue(i).ToString
                            End Try
                        Next

                        Dim str As String = String.Join(StringCipher.Decode(ChrW(1)), sVal_)

                        If IsUTF8Allowed() Then

                            If str.IsCharSetASCII7() Then
                                ValueType = TIFF_IFDType.ASCIIZ
                            Else
                                ValueType = TIFF_IFDType.UTF8
                            End If

                        Else

                            If Not str.IsCharSetASCII7 AndAlso
                               Not str.ToString().CanConvertFromDefault() Then

                                str = str.ToString().ConvertAnsi2UTF8()

                            End If

                            ValueType = TIFF_IFDType.ASCIIZ

                        End If

                        Return str

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    ' A non-string scalar is converted with CStr, so the Integer 42 becomes "42".
                    ' ValueType is not changed here.
                    Try

                        Return CStr(data)

                    Catch

                        GoTo ExitProc_

                    End Try

                End If

            ' SHORT keeps UInt16 and UInt16() as they are. Other arrays are copied with CType to
            ' UInt16, so a negative element or one above 65535 fails the whole array.
            Case TIFF_IFDType.SHORT

                If TypeOf data Is UInt16() Then
                    ' Is Array
                    Return data
                ElseIf TypeOf data Is UInt16 Then
                    ' Is Single Type
                    Return data
                ElseIf TypeOf data Is Array Then
                    ' Is Unknown Array
                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim sVal_(arr__.GetUpperBound(0)) As UInt16

                        For i As Integer = 0 To sVal_.GetUpperBound(0)
                            sVal_(i) = CType(arr__.GetValue(i), UInt16)
                        Next

                        Return sVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    Try

                        ' A single value such as the Integer 7 becomes the UInt16 7. An
                        ' out-of-range value such as -1 goes to ExitProc_.
                        Return CUShort(data)

                    Catch

                        GoTo ExitProc_

                    End Try

                End If

            ' LONG follows the same pattern as SHORT, with UInt32 as the target type.
            Case TIFF_IFDType.LONG

                If TypeOf data Is UInt32() Then
                    ' Is Array
                    Return data
                ElseIf TypeOf data Is UInt32 Then
                    ' Is Single Type
                    Return data
                ElseIf TypeOf data Is Array Then
                    ' Is Unknown Array
                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim sVal_(arr__.GetUpperBound(0)) As UInt32

                        For i As Integer = 0 To sVal_.GetUpperBound(0)
                            sVal_(i) = CType(arr__.GetValue(i), UInt32)
                        Next

                        Return sVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    Try

                        ' Only InvalidCastException is caught here. Other exceptions from CUInt,
                        ' such as an overflow on a negative number, are not handled in this Try.
                        Return CUInt(data)

                    Catch iex_ As InvalidCastException

                        ' Test for ImageSourceIndex (CR2-Special)!
                        If (TypeOf data Is Binary AndAlso CType(Tag, ExifTag) = ExifTag.ImageSourceIndex) Then

                            ' A Binary on the ImageSourceIndex tag is allowed to stay a Binary
                            ' instead of being reported as a wrong type.
                            Return data

                        End If

                        GoTo ExitProc_

                    End Try

                End If

            ' RATIONAL values end up as Bruch_UINT or Bruch_UINT(). Bruch_INT and the integral
            ' types are converted, and strings are parsed.
            Case TIFF_IFDType.RATIONAL

                If TypeOf data Is Bruch_UINT Then
                    ' Is Single Type
                    Return data
                ElseIf TypeOf data Is Bruch_UINT() Then
                    ' Is Array
                    Return data
                ElseIf TypeOf data Is Bruch_INT Then
                    ' Is Single Type Signed
                    Dim ivar As Bruch_INT = CType(data, Bruch_INT)

                    Try

                        ' Numerator and denominator are converted separately with CUInt. A part
                        ' that CUInt cannot convert, such as a negative one, leads to the error
                        ' path.
                        Return New Bruch_UINT(CUInt(ivar.Numerator),
                                              CUInt(ivar.Denominator))


                    Catch

                        ivar = Nothing
                        GoTo ExitProc_

                    End Try

                ElseIf TypeOf data Is Integer OrElse
                       TypeOf data Is UInteger OrElse
                       TypeOf data Is UInt16 OrElse
                       TypeOf data Is Int16 Then

                    Try

                        ' Int16, UInt16, Integer and UInteger are wrapped with the single-argument
                        ' constructor after CUInt. A negative signed value fails CUInt and goes to
                        ' ExitProc_.
                        Return New Bruch_UINT(CUInt(data))

                    Catch

                        GoTo ExitProc_

                    End Try

                ElseIf TypeOf data Is String Then

                    Dim r As Bruch_UINT = Nothing

                    ' A single string must parse as a whole. Unlike the array cases below, there
                    ' is no fallback value.
                    If Bruch_UINT.TryParse(CStr(data), r) Then

                        Return r

                    Else

                        GoTo ExitProc_

                    End If

                ElseIf TypeOf data Is String() Then

                    Try

                        Dim arr__ As String() = CType(data, String())
                        Dim rVal_(arr__.GetUpperBound(0)) As Bruch_UINT

                        For i As Integer = 0 To arr__.GetUpperBound(0)
                            ' An element that does not parse becomes a default Bruch_UINT instead
                            ' of failing. Three strings where the second is unreadable still give
                            ' three rationals, with the second default-constructed.
                            If Not Bruch_UINT.TryParse(CStr(arr__.GetValue(i)), rVal_(i)) Then

                                rVal_(i) = New Bruch_UINT 'Early Exif's

                            End If
                        Next

                        Return rVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                ElseIf TypeOf data Is Array Then

                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim rVal_(arr__.GetUpperBound(0)) As Bruch_UINT

                        For i As Integer = 0 To arr__.GetUpperBound(0)
                            ' This uses the TryParse overload that takes the element as Object,
                            ' with the same default-on-failure rule as the string array.
                            If Not Bruch_UINT.TryParse(arr__.GetValue(i), rVal_(i)) Then rVal_(i) = New Bruch_UINT 'Early Exif's
                        Next

                        Return rVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    GoTo ExitProc_

                End If

            ' SBYTE mirrors SHORT with SByte as the target. Values outside -128..127 fail the
            ' conversion and go to ExitProc_.
            Case TIFF_IFDType.SBYTE

                If TypeOf data Is SByte() Then
                    ' Is Array
                    Return data
                ElseIf TypeOf data Is SByte Then
                    ' Is Single Type
                    Return data
                ElseIf TypeOf data Is Array Then
                    ' Is Unknown Array
                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim sVal_(arr__.GetUpperBound(0)) As SByte

                        For i = 0 To sVal_.GetUpperBound(0)
                            sVal_(i) = CType(arr__.GetValue(i), SByte)
                        Next

                        Return sVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    Try

                        Return CSByte(data)

                    Catch

                        GoTo ExitProc_

                    End Try

                End If

            ' SSHORT mirrors SHORT with Int16, so the accepted range is -32768..32767.
            Case TIFF_IFDType.SSHORT

                If TypeOf data Is Int16() Then
                    ' Is Array
                    Return data
                ElseIf TypeOf data Is Int16 Then
                    ' Is Single Type
                    Return data
                ElseIf TypeOf data Is Array Then
                    ' Is Unknown Array
                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim sVal_(arr__.GetUpperBound(0)) As Int16

                        For i As Integer = 0 To sVal_.GetUpperBound(0)
                            sVal_(i) = CType(arr__.GetValue(i), Int16)
                        Next

                        Return sVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    Try

                        Return CShort(data)

                    Catch

                        GoTo ExitProc_

                    End Try

                End If

            ' SLONG mirrors LONG with Int32. Unlike LONG, every conversion exception here goes to
            ' ExitProc_.
            Case TIFF_IFDType.SLONG

                If TypeOf data Is Int32() Then
                    ' Is Array
                    Return data
                ElseIf TypeOf data Is Int32 Then
                    ' Is Single Type
                    Return data
                ElseIf TypeOf data Is Array Then
                    ' Is Unknown Array
                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim sVal_(arr__.GetUpperBound(0)) As Int32

                        For i As Integer = 0 To sVal_.GetUpperBound(0)
                            sVal_(i) = CType(arr__.GetValue(i), Int32)
                        Next

                        Return sVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    Try

                        Return CInt(data)

                    Catch

                        GoTo ExitProc_

                    End Try

                End If

            ' SRATIONAL is the signed counterpart of RATIONAL. Its target is Bruch_INT or
            ' Bruch_INT(), with the same parse-or-default rule for arrays.
            Case TIFF_IFDType.SRATIONAL

                If TypeOf data Is Bruch_INT Then
                    ' Is Single Type
                    Return data
                ElseIf TypeOf data Is Bruch_INT() Then
                    ' Is Array
                    Return data
                ElseIf TypeOf data Is Bruch_UINT Then
                    ' Is Single Type Unsigned
                    Dim var As Bruch_UINT
                    Try

                        var = CType(data, Bruch_UINT)
                        ' Each part of the unsigned fraction goes through CInt. A part above
                        ' 2147483647 overflows and leads to ExitProc_.
                        Return New Bruch_INT(CInt(var.Numerator), CInt(var.Denominator))

                    Catch

                        GoTo ExitProc_

                    End Try

                ElseIf TypeOf data Is Integer OrElse
                       TypeOf data Is UInteger OrElse
                       TypeOf data Is UInt16 OrElse
                       TypeOf data Is Int16 Then

                    Try

                        ' A UInteger above Integer.MaxValue fails CInt here, even though it was a
                        ' valid unsigned input.
                        Return New Bruch_INT(CInt(data))

                    Catch

                        GoTo ExitProc_

                    End Try

                ElseIf TypeOf data Is String Then

                    Dim r As Bruch_INT = Nothing

                    If Bruch_INT.TryParse(CStr(data), r) Then

                        Return r

                    Else

                        GoTo ExitProc_

                    End If

                ElseIf TypeOf data Is String() Then

                    Try

                        Dim arr__ As String() = CType(data, String())
                        Dim rVal_(arr__.GetUpperBound(0)) As Bruch_INT

                        For i As Integer = 0 To arr__.GetUpperBound(0)
                            If Not Bruch_INT.TryParse(CStr(arr__.GetValue(i)), rVal_(i)) Then

                                rVal_(i) = New Bruch_INT 'Early Exif's

                            End If
                        Next

                        Return rVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                ElseIf TypeOf data Is Array Then

                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim rVal_(arr__.GetUpperBound(0)) As Bruch_INT

                        For i As Integer = 0 To arr__.GetUpperBound(0)
                            If Not Bruch_INT.TryParse(arr__.GetValue(i), rVal_(i)) Then

                                rVal_(i) = New Bruch_INT 'Early Exif's

                            End If
                        Next

                        Return rVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    GoTo ExitProc_

                End If

            ' FLOAT keeps Single and Single() as they are. Everything else goes through CSng,
            ' element by element for arrays.
            Case TIFF_IFDType.FLOAT

                If TypeOf data Is Single() Then
                    ' Single Array
                    Return data
                ElseIf TypeOf data Is Single Then
                    ' Single Value
                    Return data
                ElseIf TypeOf data Is Array Then
                    ' Is Unknown Array
                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim sVal_(arr__.GetUpperBound(0)) As Single

                        For i As Integer = 0 To sVal_.GetUpperBound(0)
                            sVal_(i) = CSng(arr__.GetValue(i))
                        Next

                        Return sVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    Try

                        Return CSng(data)

                    Catch

                        GoTo ExitProc_

                    End Try

                End If

            Case TIFF_IFDType.DOUBLE

                If TypeOf data Is [Double]() Then
                    ' Is Array
                    Return data
                ElseIf TypeOf data Is [Double] Then
                    ' Single Value
                    Return data
                ElseIf TypeOf data Is Bruch Then
                    ' Single Value
                    Return CType(data, Bruch).ToDouble()
                ElseIf TypeOf data Is Bruch() Then
                    ' Array
                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim sVal_(arr__.GetUpperBound(0)) As Double

                        For i As Integer = 0 To sVal_.GetUpperBound(0)
                            sVal_(i) = CType(arr__.GetValue(i), Bruch).ToDouble()
                        Next

                        Return sVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                ElseIf TypeOf data Is Array Then
                    ' Is Unknown Array
                    Try

                        Dim arr__ As Array = CType(data, Array)
                        Dim sVal_(arr__.GetUpperBound(0)) As Double

                        For i As Integer = 0 To sVal_.GetUpperBound(0)
                            sVal_(i) = CDbl(arr__.GetValue(i))
                        Next

                        Return sVal_

                    Catch

                        GoTo ExitProc_

                    End Try

                Else

                    Try

                        Return CDbl(data)

                    Catch

                        GoTo ExitProc_

                    End Try

                End If

            ' ValueTypes without a branch land here directly. Every failing branch above also
            ' jumps to the ExitProc_ label inside this case.
            Case Else

ExitProc_:
                ' The error is reported only when the tag has a Root. A tag without one just
                ' returns Nothing, with no report.
                If Root IsNot Nothing Then
                    With Root.Error
                        ' The report carries a fixed error code, a text built from TiffName and
                        ' the IncorrectDataTypePassed resource, and the owning IFD's name. It also
                        ' includes the tag, the numeric ValueType and TypeName of the rejected
                        ' data.
                        .Raise(&H8004000F, StringCipher.Decode("PŢɥ̩") & TiffName() & StringCipher.Decode("*ĸȡ") & IFD.ResourceString(IFD.ResourceIndex.IncorrectDataTypePassed),
                               Me.GetType().Name & StringCipher.Decode("ąųȺɡͧЁϰиΐήΆșǙ"),
                               StringCipher.Decode("Lłɇ̸С") & CType(Parent, IFD).Name & StringCipher.Decode("ḇⅤⅣ⅕⅑Ⅴ") & Tag.ToString & StringCipher.Decode("ḇⅤ⅕Ⅰ⅕ⅱ⅕Ḉ") & CStr(ValueType) & StringCipher.Decode(";") & TypeName(data))
                    End With
                End If
        End Select

        ' This is reached only after the error path, because every successful branch returns
        ' earlier. Callers get Nothing for rejected input if Raise returns.
        Return Nothing

    End Function

End Class
End Namespace
' ReSharper restore All
