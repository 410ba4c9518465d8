Namespace RenraRia.Types
''' <summary>
''' Abstract base; the debugger display text comes from the subclass's ToString override, and every
''' operator below relies only on the abstract members declared at the end of this class.
''' </summary>
<DebuggerDisplay("Bruch: {ToString}")>
Public MustInherit Class Bruch
    Implements ICloneable

#Region "Declarations"
    ''' <summary>
    ''' Gibt an um welchen Bruch-Typ es sich handelt.
    ''' </summary>
    Public Enum FractionType As Integer
        ''' <summary>
        ''' Empty means "no preference": the factories and parsers then pick Bruch_INT for negative
        ''' values and Bruch_UINT otherwise.
        ''' </summary>
        Empty = 0
        ''' <summary>
        ''' Gibt einen Bruch des Typs <see cref="Bruch_UINT"/> an
        ''' </summary>
        RATIONAL = 1
        ''' <summary>
        ''' Gibt einen Bruch des Typs <see cref="Bruch_INT"/> an
        ''' </summary>
        SRATIONAL = 2
    End Enum

    ''' <summary>
    ''' Shared by IsBruch, TryParse and Parse both to detect the slash form with Contains and to cut
    ''' it into numerator and denominator with Split.
    ''' </summary>
    Private Shared ReadOnly Delimiter() As Char = {"/"c}
#End Region

#Region "Fabric"
    ' -> Konstruktor
    ''' <summary>
    ''' Erzeugt einen neuen Bruch.
    ''' </summary>
    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Reduziert ein nicht gekürztes String-Repräsentant eines Bruchs auf die Kürzest-mögliche Darstellung des Bruchs.
    ''' </summary>
    ''' <param name="Digits">Nicht gekürzter String-Repräsentant</param>
    ''' <param name="StartIndex">Index ab welchem nach kürzbaren Dezimalstellen gesucht werden soll. Standard: -1 = Ganze Zahl.</param>
    ''' <returns>Reduzierter String-Repräsentant</returns>
    Protected Shared Function RepeatingPattern(ByVal Digits As String, Optional ByVal StartIndex As Integer = -1) As String
        ' Searches for the shortest leading digit group that repeats through the whole string,
        ' letting the last digit be one higher than expected, as happens after rounding; returns
        ' that group or "" when none is found. Empty or non-numeric input gives "".
        If String.IsNullOrEmpty(Digits) Then Return ""
        If Not IsNumeric(Digits) Then Return ""

        ' StartIndex only decides whether the call proceeds: any value greater than Digits.Length
        ' returns "" at once, and every smaller value continues.
        If StartIndex <= -1 OrElse StartIndex <= Digits.Length Then

        Else
            Return ""
        End If

        ' Spaces are removed only after the IsNumeric check, so the check sees the string as
        ' passed in.
        Digits = Digits.Replace(" ", "")
        Dim stelle, i As Integer : i = 0
        Dim pattern As String

        ' Each pass tries a candidate one digit longer than the last, taking it from the start of
        ' the string; a "Continue Do" inside rejects the candidate and moves on to the next
        ' length.
        Do
            i += 1
            ' A candidate as long as the whole string cannot repeat, so a single digit such as "5"
            ' returns "".
            If i >= Digits.Length Then
                Return ""
            End If
            pattern = Digits.Substring(0, i)
            Dim p As Boolean = False, index As Integer = Digits.Length - pattern.Length

            ' When at least one full copy fits after the candidate, each following block of
            ' candidate length must equal it. After the loop, stelle is where the unchecked tail
            ' starts. Example "121212": "1" fails at "2"; "12" matches the block at 2, and stelle
            ' ends at 4.
            If pattern.Length < index Then
                For stelle = pattern.Length To index - 1 Step pattern.Length
                    If Digits.Substring(stelle, pattern.Length) <> pattern Then Continue Do
                Next
            ElseIf pattern.Length + 1 = Digits.Length Then
                ' The candidate is one digit shorter than the string, so only the last digit
                ' remains, and it is judged as the tail below. Example "12" gives tail "2" against
                ' "1", one higher, so "1" is returned.
                stelle = pattern.Length
            Else
                ' The candidate spans at least half the string. The part after it, minus its last
                ' digit, must equal the candidate's start. That last digit is then compared with
                ' the candidate digit at the same place. Example "12341235": candidate "1234",
                ' middle "123" matches, and the last digit 5 is one more than 4.
                Dim C_STR_1 As String = Digits.Substring(pattern.Length), C_STR_2 As String
                C_STR_1 = C_STR_1.Substring(0, C_STR_1.Length - 1)
                C_STR_2 = pattern.Substring(0, C_STR_1.Length)

                If C_STR_1 <> C_STR_2 Then Continue Do

                Dim f, dhs As Integer
                f = CInt(Digits.Substring(Digits.Length - 1, 1))
                dhs = CInt(pattern.Substring(C_STR_2.Length, 1))

                ' Equal or exactly one higher accepts the candidate, the latter covering a
                ' rounded-up final digit; any other digit ends the search with "", without trying
                ' longer candidates.
                If f = dhs Then
                    Return pattern
                ElseIf f = dhs + 1 Then
                    Return pattern
                Else
                    Return ""
                End If
            End If
            Exit Do
        Loop

        ' The tail holds at most one candidate length of digits. It must equal the candidate's
        ' prefix of the same length, or be one more. Example "333334": candidate "3" tiles up to
        ' position 5, the tail "4" is 3+1, and "3" is returned; "121212" has tail "12" equal to
        ' "12".
        If stelle <> Digits.Length Then
            Dim rest As String = Digits.Substring(stelle)
            Dim v1, pvor As Integer
            Try
                v1 = CInt(rest)
                pvor = CInt(pattern.Substring(0, rest.Length))
                If v1 = pvor Then
                    Return pattern
                ElseIf v1 = pvor + 1 Then
                    Return pattern
                End If
            Catch ex As Exception

            End Try
            ' A tail that differs, or that CInt cannot convert (caught above), rejects the whole
            ' input rather than trying a longer candidate.
            Return ""
        Else
            Return pattern
        End If

    End Function

    ''' <summary>
    ''' Bestimmt ob ein Wert als Bruchwert interpretiert werden kann.
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    Public Shared Function IsBruch(Value As String) As Boolean
        ' Accepts either exactly two slash-separated parts that IsNumeric accepts after trimming,
        ' or a single value IsNumeric accepts; empty or Nothing is never a fraction.
        If String.IsNullOrEmpty(Value) Then Return False

        If Value.Contains(Delimiter) = True Then
            ' Split without a limit keeps every slash, so "1/2/3" yields three parts and fails the
            ' two-part test.
            Dim splittbl() As String = Value.Split(Delimiter)

            If splittbl.Length = 2 Then
                If IsNumeric(splittbl(0).Trim) Then
                    If IsNumeric(splittbl(1).Trim) Then Return True
                End If
            End If
            Return False
        Else
            ' Without a slash, anything IsNumeric accepts counts as a fraction value, including
            ' decimals such as "0.75".
            If IsNumeric(Value) = True Then Return True
            Return False
        End If
    End Function

    ''' <summary>
    ''' Erzeugt einen neuen Bruch von einem bestimmten Wert.
    ''' </summary>
    ''' <param name="Value">Der Wert</param>
    ''' <param name="Type">Gibt an welchen Typ von Bruch die Methode zurückgeben soll.
    ''' Folgende Werte sind zulässig:
    ''' <see cref="FractionType.RATIONAL"/>, <see cref="FractionType.SRATIONAL"/> 
    ''' <hr />
    ''' Sind keine Angaben vorhanden:
    ''' Kann je nach Zahl, entweder ein Bruch der Typs <see cref="Bruch_UINT"/> oder <see cref="Bruch_INT"/> sein.</param>
    ''' <returns>Bruch</returns>
    Public Shared Function FromDouble(ByVal Value As Double, Optional ByVal Type As FractionType = FractionType.Empty) As Bruch
        ' SRATIONAL always gives Bruch_INT. Empty gives Bruch_INT only for negative values. Every
        ' other case, including RATIONAL with a negative value, falls through to Bruch_UINT.
        Select Case Type
            Case Bruch.FractionType.SRATIONAL
                Return New Bruch_INT(Value)
            Case Bruch.FractionType.Empty
                If Value < 0 Then Return New Bruch_INT(Value)
        End Select

        ' The absolute value is used, so FromDouble(-0.5, RATIONAL) yields a Bruch_UINT for 0.5
        ' and the sign is lost.
        Return New Bruch_UINT(Math.Abs(Value))
    End Function

    ''' <summary>
    ''' Erzeugt einen neuen Bruch von einem bestimmten Wert.
    ''' </summary>
    ''' <param name="Value">Der Wert</param>
    ''' <param name="Type">Gibt an welchen Typ von Bruch die Methode zurückgeben soll.
    ''' Folgende Werte und Typen sind zulässig:
    ''' <see cref="Bruch_UINT"/>, <see cref="Bruch_INT"/>. In allen anderen Fällen wird <c>Nothing</c> zurückgegeben.
    ''' </param>
    ''' <returns>Bruch</returns>
    Public Shared Function FromDouble(ByVal Value As Double, ByVal Type As Type) As Bruch
        ' Only the two concrete fraction types are recognised, compared exactly with Is, so any
        ' other Type, including Bruch itself, returns Nothing; the unsigned kind again receives
        ' the absolute value.
        If Type Is GetType(Bruch_INT) = True Then Return New Bruch_INT(Value)
        If Type Is GetType(Bruch_UINT) = True Then Return New Bruch_UINT(Math.Abs(Value))
        Return Nothing
    End Function
#End Region

#Region "Operators"
#Region "Class"
    Public Shared Function TryParse(ByVal Value As String, ByRef Result As Bruch, Optional ByVal Type As FractionType = FractionType.Empty) As Boolean
        ' Result is cleared first, so it is Nothing on every False return.
        Result = Nothing
        If String.IsNullOrEmpty(Value) Then Return False
        Dim a As Double
        If Value.Contains(Delimiter) = True Then
            ' The limit of 2 keeps any further slashes in the second part, so "1/2/3" gives "1"
            ' and "2/3"; CLng then fails on "2/3", and the Catch turns that into False.
            Dim splittbl() As String = Value.Split(Delimiter, 2)

            Try
                If splittbl.Length = 2 Then
                    Dim v(1) As Long : v(0) = CLng(splittbl(0)) : v(1) = CLng(splittbl(1))
                    ' The product of both signs is -1 when exactly one part is negative and 0 when
                    ' either part is zero. Example "-3/4" gives -1, while "-3/-4" and "0/5" give 1
                    ' and 0.
                    Dim bType As Integer = Math.Sign(v(0)) * Math.Sign(v(1))

                    ' The raw, unreduced values go to Bruch_INT, so the sign stays wherever the
                    ' text put it.
                    If Type = FractionType.SRATIONAL OrElse (Type = FractionType.Empty AndAlso bType < 0) Then
                        Result = New Bruch_INT(v(0), v(1))
                        Return True
                    ElseIf bType >= 0 Then
                        ' Reached for RATIONAL, or for Empty with a non-negative sign product;
                        ' both parts are made positive, so "-3/-4" becomes 3 over 4.
                        Result = New Bruch_UINT(Math.Abs(v(0)), Math.Abs(v(1)))
                        Return True
                    End If
                    ' Only RATIONAL with exactly one negative part gets here, and it is rejected
                    ' rather than stripped of its sign.
                    Return False
                Else
                    Return False
                End If
            Catch
                Return False
            End Try
        ElseIf IsNumeric(Value) Then
            a = 0
            Try
                ' Commas are turned into points because Val reads only "." as a decimal separator
                ' and stops at the first character it cannot use, so "1,5" becomes 1.5.
                a = Val(Value.Replace(",", "."))

                If Type = FractionType.SRATIONAL OrElse (Type = FractionType.Empty AndAlso a < 0) Then
                    Result = New Bruch_INT(a)
                    Return True
                Else
                    ' Unlike the slash form, a negative decimal with RATIONAL is not rejected:
                    ' "-0.5" yields Bruch_UINT for 0.5.
                    Result = New Bruch_UINT(Math.Abs(a))
                    Return True
                End If
            Catch
                Return False
            End Try
        Else
            Return False
        End If
    End Function
    Public Shared Function TryParse(ByVal Value As String, ByRef Result As Bruch_UINT) As Boolean
        ' Unsigned-only variant: negative input fails instead of being stripped of its sign, in
        ' both the slash form and the decimal form.
        Result = Nothing
        If String.IsNullOrEmpty(Value) Then Return False
        Dim a As Double
        If Value.Contains(Delimiter) = True Then
            Dim splittbl() As String = Value.Split(Delimiter, 2)

            Try
                If splittbl.Length = 2 Then
                    Dim v(1) As Long : v(0) = CLng(splittbl(0)) : v(1) = CLng(splittbl(1))
                    Dim bType As Integer = Math.Sign(v(0)) * Math.Sign(v(1))

                    ' A zero part gives a sign product of 0 and is accepted, so "0/7" parses; the
                    ' values are stored as absolutes.
                    If bType >= 0 Then
                        Result = New Bruch_UINT(Math.Abs(v(0)), Math.Abs(v(1)))
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Catch
                Return False
            End Try
        ElseIf IsNumeric(Value) Then
            a = 0
            Try
                a = Val(Value.Replace(",", "."))

                ' Both statements after Then belong to the single-line If, so True is returned
                ' only when a is at least zero; "-2" falls to False.
                If a >= 0 Then Result = New Bruch_UINT(a) : Return True
                Return False
            Catch
                Return False
            End Try
        Else
            Return False
        End If
    End Function
    Public Shared Function TryParse(ByVal Value As String, ByRef Result As Bruch_INT) As Boolean
        ' Signed variant: every parsable input is accepted, whatever its sign.
        Result = Nothing
        If String.IsNullOrEmpty(Value) Then Return False
        Dim a As Double
        If Value.Contains(Delimiter) = True Then
            Dim splittbl() As String = Value.Split(Delimiter, 2)

            Try
                If splittbl.Length = 2 Then
                    Dim v(1) As Long : v(0) = CLng(splittbl(0)) : v(1) = CLng(splittbl(1))
                    Dim bType As Integer = Math.Sign(v(0)) * Math.Sign(v(1))

                    ' The computed sign product plays no part here; numerator and denominator go
                    ' in exactly as parsed, e.g. "3/-4" keeps -4 as denominator input.
                    Result = New Bruch_INT(v(0), v(1))
                    Return True
                Else
                    Return False
                End If
            Catch
                Return False
            End Try
        ElseIf IsNumeric(Value) Then
            a = 0
            Try
                a = Val(Value.Replace(",", "."))

                Result = New Bruch_INT(a)
                Return True
            Catch
                Return False
            End Try
        Else
            Return False
        End If
    End Function
#End Region

#Region "Object"
    Public Shared Function TryParse(ByVal Value As Object, ByRef Result As Bruch_UINT) As Boolean
        Try
            ' Dispatches on the runtime type. An exception anywhere, including the
            ' InvalidCastException thrown deliberately below, lands in the final Catch and becomes
            ' False.
            If Value Is Nothing Then Return False
            ' An existing Bruch_UINT is passed on as the same instance, not as a clone.
            If TypeOf Value Is Bruch_UINT Then Result = Value : Return True
            If TypeOf Value Is Bruch_INT Then
                Try
                    ' Relies on a conversion from Bruch_INT to Bruch_UINT; if that conversion
                    ' throws, the inner Catch returns False.
                    Result = CType(Value, Bruch_INT) : Return True
                Catch ex As Exception
                    Return False
                End Try
            End If
            ' Strings use the unsigned string overload, so "-1/2" fails there instead of losing
            ' its sign.
            If TypeOf Value Is String Then Return TryParse(CStr(Value), Result)
            If TypeOf Value Is Double Then
                ' Throwing is used as an early exit: the outer Catch maps it to False, so negative
                ' Doubles are rejected.
                If DirectCast(Value, Double) < 0 Then Throw New InvalidCastException("Value is signed")
                Result = FromDouble(DirectCast(Value, Double), FractionType.RATIONAL) : Return True
            End If
            ' Whole numbers are stored as n over 1.
            If TypeOf Value Is UInteger Then Result = New Bruch_UINT(DirectCast(Value, UInteger), 1UI) : Return True
            If TypeOf Value Is Integer Then
                If DirectCast(Value, Integer) < 0 Then Throw New InvalidCastException("Value is signe")
                Result = New Bruch_UINT(CUInt(Value), 1UI) : Return True
            End If
            ' CLng is used only for the sign test. CUInt then narrows to 32 bits, so a Long or
            ' ULong above UInteger.MaxValue throws OverflowException and the outer Catch returns
            ' False.
            If (TypeOf Value Is Short OrElse TypeOf Value Is UShort OrElse TypeOf Value Is Byte OrElse TypeOf Value Is SByte OrElse TypeOf Value Is Long OrElse TypeOf Value Is ULong) Then
                If CLng(Value) < 0L Then Throw New InvalidCastException("Value is signed")
                Result = New Bruch_UINT(CUInt(Value), 1UI) : Return True
            End If
            If TypeOf Value Is Decimal Then
                If CDbl(Value) < 0 Then Throw New InvalidCastException("Value is signed")
                ' Decimal goes through Double, so it carries only Double precision into
                ' FromDouble.
                Result = FromDouble(CDbl(Value), FractionType.RATIONAL) : Return True
            End If
            If TypeOf Value Is Latitude Then
                Dim tmp As Latitude = CType(Value, Latitude)
                ' Coordinates are made positive rather than rejected, unlike Double and Integer: a
                ' negative latitude becomes its absolute value as an unsigned fraction.
                Result = FromDouble(Math.Abs(CType(Value, Latitude).toDouble), FractionType.RATIONAL) : Return True
            End If
            If TypeOf Value Is Longitude Then
                Dim tmp As Longitude = CType(Value, Longitude)
                Result = FromDouble(Math.Abs(CType(Value, Longitude).toDouble), FractionType.RATIONAL) : Return True
            End If
            Return False
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Signed counterpart with the same dispatch order, and again every exception maps to False.
    ''' </summary>
    Public Shared Function TryParse(ByVal Value As Object, ByRef Result As Bruch_INT) As Boolean
        Try
            If Value Is Nothing Then Return False
            ' An existing Bruch_INT is returned as the same instance.
            If TypeOf Value Is Bruch_INT Then Result = Value : Return True
            If TypeOf Value Is Bruch_UINT Then
                Try
                    Result = CType(Value, Bruch_UINT) : Return True
                Catch ex As Exception
                    Return False
                End Try
            End If
            If TypeOf Value Is String Then Return TryParse(CStr(Value), Result)
            If TypeOf Value Is Double Then
                ' Even for this signed target, negative Double, Integer, Decimal and other integer
                ' inputs are rejected through the same throw-into-Catch exit.
                If DirectCast(Value, Double) < 0 Then Throw New InvalidCastException("Value is signed")
                Result = FromDouble(DirectCast(Value, Double), FractionType.SRATIONAL) : Return True
            End If
            ' CInt overflows for UInteger values above Integer.MaxValue; the outer Catch then
            ' returns False.
            If TypeOf Value Is UInteger Then Result = New Bruch_INT(CInt(Value), 1) : Return True
            If TypeOf Value Is Integer Then
                If DirectCast(Value, Integer) < 0 Then Throw New InvalidCastException("Value is signe")
                Result = New Bruch_INT(DirectCast(Value, Integer), 1) : Return True
            End If
            If (TypeOf Value Is Short OrElse TypeOf Value Is UShort OrElse TypeOf Value Is Byte OrElse TypeOf Value Is SByte OrElse TypeOf Value Is Long OrElse TypeOf Value Is ULong) Then
                If CLng(Value) < 0L Then Throw New InvalidCastException("Value is signed")
                ' CInt limits every listed integer type to the Integer range; larger Long or ULong
                ' values throw and yield False.
                Result = New Bruch_INT(CInt(Value), 1) : Return True
            End If
            If TypeOf Value Is Decimal Then
                If CDbl(Value) < 0 Then Throw New InvalidCastException("Value is signed")
                Result = FromDouble(CDbl(Value), FractionType.SRATIONAL) : Return True
            End If
            If TypeOf Value Is Latitude Then
                Dim Buffer As Latitude = CType(Value, Latitude)
                ' Unlike the unsigned variant, the coordinate keeps its sign, so a southern
                ' latitude becomes a negative Bruch_INT.
                Result = FromDouble(CType(Buffer, Latitude).toDouble, FractionType.SRATIONAL) : Return True
            End If
            If TypeOf Value Is Longitude Then
                Dim Buffer As Longitude = CType(Value, Longitude)
                Result = FromDouble(CType(Buffer, Longitude).toDouble, FractionType.SRATIONAL) : Return True
            End If
            Return False
        Catch
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Konvertiert eine Zeichenfolge in einen Bruch.
    ''' </summary>
    ''' <param name="Value">Eine Zeichenfolge, die konvertiert werden soll.</param>
    ''' <param name="Type">Gibt an welchen Typ von Bruch die Methode zurückgeben soll.
    ''' Folgende Werte sind zulässig:
    ''' <see cref="FractionType.RATIONAL"/>, <see cref="FractionType.SRATIONAL"/> 
    ''' <hr />
    ''' Sind keine Angaben vorhanden:
    ''' Kann je nach Zahl, entweder ein Bruch der Typs <see cref="Bruch_UINT"/> oder <see cref="Bruch_INT"/> sein.</param>
    ''' <returns>Bruch</returns>
    ''' <exception cref="ArgumentException"><paramref name="Value"/> ist leer oder nicht gültig für die Konvertierung in einen Bruch.</exception>
    Public Shared Function Parse(ByVal Value As String, Optional ByVal Type As FractionType = FractionType.Empty) As Bruch
        ' Follows the same rules as the typed TryParse but throws ArgumentException instead of
        ' returning False; Nothing and "" are rejected before any parsing.
        If String.IsNullOrEmpty(Value) Then Throw New ArgumentException("Value cannot be Nothing or empty", NameOf(Value))
        Dim Result As Bruch
        If Value.Contains(Delimiter) = True Then
            Dim splittbl() As String = Value.Split(Delimiter, 2)

            Try
                If splittbl.Length = 2 Then
                    Dim v(1) As Long : v(0) = CLng(splittbl(0)) : v(1) = CLng(splittbl(1))
                    Dim bType As Integer = Math.Sign(v(0)) * Math.Sign(v(1))

                    If Type = FractionType.SRATIONAL OrElse (Type = FractionType.Empty AndAlso bType < 0) Then
                        Result = New Bruch_INT(v(0), v(1))
                    ElseIf bType >= 0 Then
                        Result = New Bruch_UINT(Math.Abs(v(0)), Math.Abs(v(1)))
                    Else
                        ' These throws sit inside the Try, so the Catch below wraps them again;
                        ' callers get an ArgumentException whose InnerException is another
                        ' ArgumentException.
                        Throw New ArgumentException("Value ist not parseable: " & Value, NameOf(Value))
                    End If
                Else
                    Throw New ArgumentException("Value ist not parseable: " & Value, NameOf(Value))
                End If
            Catch ex As Exception
                ' Conversion failures from CLng, for example "1/x" or "1/2/3", surface here with
                ' the original exception as InnerException.
                Throw New ArgumentException("Value ist not parseable: " & Value, NameOf(Value), ex)
            End Try
        ElseIf IsNumeric(Value) Then
            Dim a As Double : a = 0
            Try
                a = Val(Value.Replace(",", "."))

                If Type = FractionType.SRATIONAL OrElse (Type = FractionType.Empty AndAlso a < 0) Then
                    Result = New Bruch_INT(a)
                Else
                    Result = New Bruch_UINT(Math.Abs(a))
                End If
            Catch ex As Exception
                Throw New ArgumentException("Value ist not parseable: " & Value, NameOf(Value), ex)
            End Try
        Else
            Throw New ArgumentException("Value ist not parseable: " & Value, NameOf(Value))
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Berechnet den ggT (größter gemeinsamer Teiler) von m und n
    ''' </summary>
    ''' <param name="m">Wert 1</param>
    ''' <param name="n">Wert 2</param>
    ''' <returns></returns>
    Public Shared Function GCF(ByVal m As Long, ByVal n As Long) As Long
        ' Euclid's algorithm on absolute values. Example GCF(12, -18): (12,18) becomes (18,12),
        ' then (12,6), then (6,0), giving 6. GCF(x, 0) is |x| and GCF(0, 0) is 0. Math.Abs throws
        ' OverflowException for Long.MinValue.
        m = System.Math.Abs(m)
        n = System.Math.Abs(n)

        ' Each step replaces the pair with (n, m Mod n) until the remainder is zero; the last
        ' non-zero value is the divisor.
        While n <> 0L
            Dim tmp As Long = m Mod n
            m = n
            n = tmp
        End While

        Return m
    End Function

    ''' <summary>
    ''' Nothing on either side throws ArgumentException before any work; the result is always a new
    ''' fraction, and neither operand is changed.
    ''' </summary>
    Public Shared Operator +(ByVal m As Bruch, ByVal n As Bruch) As Bruch
        If m Is Nothing Then Throw New ArgumentException("Fraction ist invalid", NameOf(m))
        If n Is Nothing Then Throw New ArgumentException("Fraction ist invalid", NameOf(n))

        Dim ResType As FractionType = FractionType.Empty
        Dim vtyp(1) As FractionType : Dim tmp(1) As Bruch

        ' Any operand that is not a Bruch_INT is treated as unsigned and later read through
        ' DirectCast to Bruch_UINT.
        vtyp(0) = If(TypeOf m Is Bruch_INT, FractionType.SRATIONAL, FractionType.RATIONAL)
        vtyp(1) = If(TypeOf n Is Bruch_INT, FractionType.SRATIONAL, FractionType.RATIONAL)

        ' Working on reduced copies keeps the Long cross products small. ReducedFraction must
        ' return the same subclass as its instance, because the casts below are chosen from the
        ' original operands' types.
        tmp(0) = m.ReducedFraction
        tmp(1) = n.ReducedFraction

        ' Bestimmung des Ergebnistyps
        If vtyp(0) = vtyp(1) Then
            ' Equal kinds keep their kind. In a mixed pair, a signed operand whose sign is not
            ' negative lets the result be unsigned; otherwise the result is signed. Example:
            ' unsigned 1/2 plus signed -1/3 gives SRATIONAL, while unsigned 1/2 plus signed 1/3
            ' gives RATIONAL.
            ResType = vtyp(0)
        ElseIf vtyp(0) = FractionType.SRATIONAL AndAlso m.Sign >= 0 Then
            ResType = FractionType.RATIONAL
        ElseIf vtyp(1) = FractionType.SRATIONAL AndAlso n.Sign >= 0 Then
            ResType = FractionType.RATIONAL
        Else
            ResType = FractionType.SRATIONAL
        End If

        ' Rechnerischer START
        Dim vnum(1), vdiv(1) As Long
        ' i starts at 0 because VB zero-initialises locals, so the loop visits operand 0 and then
        ' operand 1.
        Dim i As Integer
        While i <= 1
            Select Case vtyp(i)
                Case FractionType.RATIONAL
                    With DirectCast(tmp(i), Bruch_UINT)
                        vnum(i) = .Numerator
                        vdiv(i) = .Denominator
                    End With
                Case FractionType.SRATIONAL
                    With DirectCast(tmp(i), Bruch_INT)
                        vnum(i) = .Numerator
                        vdiv(i) = .Denominator
                    End With
            End Select
            i += 1
        End While

        ' Gleichnamig machen
        vnum(0) *= vdiv(1)
        ' Cross multiplication brings both fractions to the common denominator vdiv(0)*vdiv(1).
        ' Example 1/2 + 1/3: the numerators become 3 and 2, their sum is 5, and the denominator is
        ' 6.
        vnum(1) *= vdiv(0)

        ' Addieren
        vnum(0) += vnum(1)
        ' The product is formed before reducing, so intermediate values can reach the product of
        ' both reduced denominators.
        vdiv(0) *= vdiv(1)

        ' Kürzen
        Dim minVal As Long = Bruch.GCF(vnum(0), vdiv(0))
        ' Reducing by a divisor of 1 or 0 would change nothing or divide by zero, so only a
        ' divisor above 1 is applied. Example 2/4 + 1/4 gives 12/16, and GCF 4 turns it into 3/4.
        If minVal > 1L Then
            vnum(0) \= minVal
            vdiv(0) \= minVal
        End If

        ' Even when the kind rules allow unsigned, a negative result is moved to Bruch_INT,
        ' because the unsigned kind cannot hold it.
        If ResType = FractionType.RATIONAL AndAlso Math.Sign(vnum(0)) * Math.Sign(vdiv(0)) < 0 Then
            ResType = FractionType.SRATIONAL
        End If

        ' Only the constructor calls are guarded: an InvalidCastException passes through
        ' unchanged, and any other exception becomes an ArgumentException carrying the original
        ' exception.
        Try
            Select Case ResType
                Case FractionType.RATIONAL
                    Return New Bruch_UINT(vnum(0), vdiv(0))
                Case Else
                    Return New Bruch_INT(vnum(0), vdiv(0))
            End Select
        Catch ex As InvalidCastException
            Throw ex
        Catch ex As Exception
            Throw New ArgumentException("Invalid Argument for operator", ex)
        End Try
    End Operator

    ''' <summary>
    ''' Same pipeline as addition, but the second numerator is subtracted after cross
    ''' multiplication.
    ''' </summary>
    Public Shared Operator -(ByVal m As Bruch, ByVal n As Bruch) As Bruch
        If m Is Nothing Then Throw New ArgumentException("Fraction ist invalid", NameOf(m))
        If n Is Nothing Then Throw New ArgumentException("Fraction ist invalid", NameOf(n))

        Dim ResType As FractionType = FractionType.Empty
        Dim vtyp(1) As FractionType : Dim tmp(1) As Bruch

        vtyp(0) = If(TypeOf m Is Bruch_INT, FractionType.SRATIONAL, FractionType.RATIONAL)
        vtyp(1) = If(TypeOf n Is Bruch_INT, FractionType.SRATIONAL, FractionType.RATIONAL)

        tmp(0) = m.ReducedFraction
        tmp(1) = n.ReducedFraction

        ' Bestimmung des Ergebnistyps
        If vtyp(0) = vtyp(1) Then
            ResType = vtyp(0)
        ElseIf vtyp(0) = FractionType.SRATIONAL AndAlso m.Sign >= 0 Then
            ResType = FractionType.RATIONAL
        ElseIf vtyp(1) = FractionType.SRATIONAL AndAlso n.Sign >= 0 Then
            ResType = FractionType.RATIONAL
        Else
            ResType = FractionType.SRATIONAL
        End If

        ' Rechnerischer START
        Dim vnum(1), vdiv(1) As Long
        Dim i As Integer
        While i <= 1
            Select Case vtyp(i)
                Case FractionType.RATIONAL
                    With DirectCast(tmp(i), Bruch_UINT)
                        vnum(i) = .Numerator
                        vdiv(i) = .Denominator
                    End With
                Case FractionType.SRATIONAL
                    With DirectCast(tmp(i), Bruch_INT)
                        vnum(i) = .Numerator
                        vdiv(i) = .Denominator
                    End With
            End Select
            i += 1
        End While

        ' Gleichnamig machen
        vnum(0) *= vdiv(1)
        ' Example 1/3 - 1/2, both unsigned: the numerators become 2 and 3, the difference is -1
        ' over 6, and the sign check below turns the result into Bruch_INT.
        vnum(1) *= vdiv(0)

        ' Subtrahieren
        vnum(0) -= vnum(1)
        vdiv(0) *= vdiv(1)

        ' Kürzen
        Dim minVal As Long = Bruch.GCF(vnum(0), vdiv(0))
        If minVal > 1L Then
            vnum(0) \= minVal
            vdiv(0) \= minVal
        End If

        ' Subtraction is the usual way two unsigned operands produce a negative result, and this
        ' check is what routes that result to the signed kind.
        If ResType = FractionType.RATIONAL AndAlso Math.Sign(vnum(0)) * Math.Sign(vdiv(0)) < 0 Then
            ResType = FractionType.SRATIONAL
        End If

        Try
            Select Case ResType
                Case FractionType.RATIONAL
                    Return New Bruch_UINT(vnum(0), vdiv(0))
                Case Else
                    Return New Bruch_INT(vnum(0), vdiv(0))
            End Select
        Catch ex As InvalidCastException
            Throw ex
        Catch ex As Exception
            Throw New ArgumentException("Invalid Argument for operator", ex)
        End Try

    End Operator

    ''' <summary>
    ''' Same pipeline as addition; the numerators multiply and the denominators multiply, with no
    ''' common denominator step.
    ''' </summary>
    Public Shared Operator *(ByVal m As Bruch, ByVal n As Bruch) As Bruch
        If m Is Nothing Then Throw New ArgumentException("Fraction ist invalid", NameOf(m))
        If n Is Nothing Then Throw New ArgumentException("Fraction ist invalid", NameOf(n))

        Dim ResType As FractionType = FractionType.Empty
        Dim vtyp(1) As FractionType : Dim tmp(1) As Bruch

        vtyp(0) = If(TypeOf m Is Bruch_INT, FractionType.SRATIONAL, FractionType.RATIONAL)
        vtyp(1) = If(TypeOf n Is Bruch_INT, FractionType.SRATIONAL, FractionType.RATIONAL)

        tmp(0) = m.ReducedFraction
        tmp(1) = n.ReducedFraction

        ' Bestimmung des Ergebnistyps
        If vtyp(0) = vtyp(1) Then
            ResType = vtyp(0)
        ElseIf vtyp(0) = FractionType.SRATIONAL AndAlso m.Sign >= 0 Then
            ResType = FractionType.RATIONAL
        ElseIf vtyp(1) = FractionType.SRATIONAL AndAlso n.Sign >= 0 Then
            ResType = FractionType.RATIONAL
        Else
            ResType = FractionType.SRATIONAL
        End If

        ' Rechnerischer START
        Dim vnum(1), vdiv(1) As Long
        Dim i As Integer
        While i <= 1
            Select Case vtyp(i)
                Case FractionType.RATIONAL
                    With DirectCast(tmp(i), Bruch_UINT)
                        vnum(i) = .Numerator
                        vdiv(i) = .Denominator
                    End With
                Case FractionType.SRATIONAL
                    With DirectCast(tmp(i), Bruch_INT)
                        vnum(i) = .Numerator
                        vdiv(i) = .Denominator
                    End With
            End Select
            i += 1
        End While

        ' Multiplizieren
        vnum(0) *= vnum(1)
        ' Example 2/3 * 3/4: 6 over 12, and GCF 6 reduces it to 1/2.
        vdiv(0) *= vdiv(1)

        ' Kürzen
        Dim minVal As Long = Bruch.GCF(vnum(0), vdiv(0))
        If minVal > 1L Then
            vnum(0) \= minVal
            vdiv(0) \= minVal
        End If

        If ResType = FractionType.RATIONAL AndAlso Math.Sign(vnum(0)) * Math.Sign(vdiv(0)) < 0 Then
            ResType = FractionType.SRATIONAL
        End If

        Try
            ' Only the upper bound is compared. When numerator or denominator exceeds
            ' Integer.MaxValue, the fraction is rebuilt from the Double quotient instead. Example
            ' 100000/1 * 30000/1 gives 3,000,000,000, which is above the bound, so the constructor
            ' receives 3.0E9 as a Double.
            If vnum(0) <= Integer.MaxValue AndAlso vdiv(0) <= Integer.MaxValue Then
                Select Case ResType
                    Case FractionType.RATIONAL
                        Return New Bruch_UINT(vnum(0), vdiv(0))
                    Case Else
                        Return New Bruch_INT(vnum(0), vdiv(0))
                End Select
            Else
                Select Case ResType
                    Case FractionType.RATIONAL
                        ' With Long operands, VB's "/" yields a Double, which selects the
                        ' constructors that take a single value.
                        Return New Bruch_UINT(vnum(0) / vdiv(0))
                    Case Else
                        Return New Bruch_INT(vnum(0) / vdiv(0))
                End Select
            End If
        Catch ex As InvalidCastException
            Throw ex
        Catch ex As Exception
            Throw New ArgumentException("Invalid Argument for operator", ex)
        End Try

    End Operator

    ''' <summary>
    ''' Same pipeline as addition; division multiplies by the reciprocal of the second operand.
    ''' </summary>
    Public Shared Operator /(ByVal m As Bruch, ByVal n As Bruch) As Bruch
        If m Is Nothing Then Throw New ArgumentException("Fraction ist invalid", NameOf(m))
        If n Is Nothing Then Throw New ArgumentException("Fraction ist invalid", NameOf(n))

        Dim ResType As FractionType = FractionType.Empty
        Dim vtyp(1) As FractionType : Dim tmp(1) As Bruch

        vtyp(0) = If(TypeOf m Is Bruch_INT, FractionType.SRATIONAL, FractionType.RATIONAL)
        vtyp(1) = If(TypeOf n Is Bruch_INT, FractionType.SRATIONAL, FractionType.RATIONAL)

        tmp(0) = m.ReducedFraction
        tmp(1) = n.ReducedFraction

        ' Bestimmung des Ergebnistyps
        If vtyp(0) = vtyp(1) Then
            ResType = vtyp(0)
        ElseIf vtyp(0) = FractionType.SRATIONAL AndAlso m.Sign >= 0 Then
            ResType = FractionType.RATIONAL
        ElseIf vtyp(1) = FractionType.SRATIONAL AndAlso n.Sign >= 0 Then
            ResType = FractionType.RATIONAL
        Else
            ResType = FractionType.SRATIONAL
        End If

        ' Rechnerischer START
        Dim vnum(1), vdiv(1) As Long
        Dim i As Integer
        While i <= 1
            Select Case vtyp(i)
                Case FractionType.RATIONAL
                    With DirectCast(tmp(i), Bruch_UINT)
                        vnum(i) = .Numerator
                        vdiv(i) = .Denominator
                    End With
                Case FractionType.SRATIONAL
                    With DirectCast(tmp(i), Bruch_INT)
                        vnum(i) = .Numerator
                        vdiv(i) = .Denominator
                    End With
            End Select
            i += 1
        End While

        ' Dividieren
        vnum(0) *= vdiv(1)
        ' The second numerator becomes a factor of the denominator. A negative divisor numerator
        ' therefore moves the sign into the denominator, and a zero divisor numerator yields
        ' denominator 0.
        vdiv(0) *= vnum(1)

        ' Kürzen
        Dim minVal As Long = Bruch.GCF(vnum(0), vdiv(0))
        ' With a zero denominator GCF returns |numerator|. Example (3/4) / (0/1) gives 3 over 0,
        ' reduced to 1 over 0; what happens next is up to the constructors.
        If minVal > 1L Then
            vnum(0) \= minVal
            vdiv(0) \= minVal
        End If

        ' The product of both signs also catches a sign that division moved into the denominator:
        ' 1/2 divided by -1/3 gives 3 over -2, which goes to the signed kind.
        If ResType = FractionType.RATIONAL AndAlso Math.Sign(vnum(0)) * Math.Sign(vdiv(0)) < 0 Then
            ResType = FractionType.SRATIONAL
        End If

        Try
            Select Case ResType
                Case FractionType.RATIONAL
                    Return New Bruch_UINT(vnum(0), vdiv(0))
                Case Else
                    Return New Bruch_INT(vnum(0), vdiv(0))
            End Select
        Catch ex As InvalidCastException
            Throw ex
        Catch ex As Exception
            Throw New ArgumentException("Invalid Argument for operator", ex)
        End Try

    End Operator

    Public Shared Operator =(ByVal value1 As Bruch, ByVal value2 As Bruch) As Boolean
        Return value1.ToDouble = value2.ToDouble
    End Operator
    Public Shared Operator <>(ByVal value1 As Bruch, ByVal value2 As Bruch) As Boolean
        Return Not value1.ToDouble = value2.ToDouble
    End Operator
    Public Shared Operator <(ByVal value1 As Bruch, ByVal value2 As Bruch) As Boolean
        Return value1.ToDouble < value2.ToDouble
    End Operator
    Public Shared Operator >(ByVal value1 As Bruch, ByVal value2 As Bruch) As Boolean
        Return value1.ToDouble > value2.ToDouble
    End Operator
    Public Shared Operator <=(ByVal value1 As Bruch, ByVal value2 As Bruch) As Boolean
        Return value1.ToDouble <= value2.ToDouble
    End Operator
    Public Shared Operator >=(ByVal value1 As Bruch, ByVal value2 As Bruch) As Boolean
        Return value1.ToDouble >= value2.ToDouble
    End Operator

#Region "Conversion"
    ''' <summary>
    ''' Widening needs no cast from the caller, so a fraction can be passed wherever a Double is
    ''' expected.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal Value As Bruch) As Double
        Return Value.ToDouble
    End Operator
    Public Shared Narrowing Operator CType(ByVal Value As Double) As Bruch
        ' Zero and positive values become unsigned, negative values signed. Math.Sign throws
        ' ArithmeticException for NaN, so a NaN cannot be converted.
        If Math.Sign(Value) >= 0 Then Return New Bruch_UINT(Value)
        Return New Bruch_INT(Value)
    End Operator

    Public Shared Widening Operator CType(ByVal Value As Bruch) As String
        Return Value.ToString
    End Operator
    Public Shared Narrowing Operator CType(ByVal Value As String) As Bruch
        Dim f As Bruch

        ' Uses the Empty rule, so the kind follows the sign of the text; unparsable text gives
        ' Nothing instead of an exception.
        If TryParse(Value, f, FractionType.Empty) Then
            Return f
        End If

        Return Nothing
    End Operator
#End Region

#Region "With double"
    Public Shared Operator +(ByVal value1 As Bruch, ByVal value2 As Double) As Double
        Return value1.ToDouble + value2
    End Operator
    Public Shared Operator +(ByVal value1 As Double, ByVal value2 As Bruch) As Double
        Return value1 + value2.ToDouble
    End Operator

    Public Shared Operator -(ByVal value1 As Bruch, ByVal value2 As Double) As Double
        Return value1.ToDouble - value2
    End Operator
    Public Shared Operator -(ByVal value1 As Double, ByVal value2 As Bruch) As Double
        Return value1 - value2.ToDouble
    End Operator

    Public Shared Operator *(ByVal value1 As Bruch, ByVal value2 As Double) As Double
        Return value1.ToDouble * value2
    End Operator
    Public Shared Operator *(ByVal value1 As Double, ByVal value2 As Bruch) As Double
        Return value1 * value2.ToDouble
    End Operator

    Public Shared Operator /(ByVal value1 As Bruch, ByVal value2 As Double) As Double
        Return value1.ToDouble / value2
    End Operator
    Public Shared Operator /(ByVal value1 As Double, ByVal value2 As Bruch) As Double
        Return value1 / value2.ToDouble
    End Operator

    Public Shared Operator =(ByVal value1 As Double, ByVal value2 As Bruch) As Boolean
        Return value1 = value2.ToDouble
    End Operator
    Public Shared Operator =(ByVal value1 As Bruch, ByVal value2 As Double) As Boolean
        Return value1.ToDouble = value2
    End Operator

    Public Shared Operator <>(ByVal value1 As Double, ByVal value2 As Bruch) As Boolean
        Return Not value1 = value2.ToDouble
    End Operator
    Public Shared Operator <>(ByVal value1 As Bruch, ByVal value2 As Double) As Boolean
        Return Not value1.ToDouble = value2
    End Operator

    Public Shared Operator <(ByVal value1 As Double, ByVal value2 As Bruch) As Boolean
        Return value1 < value2.ToDouble
    End Operator
    Public Shared Operator <(ByVal value1 As Bruch, ByVal value2 As Double) As Boolean
        Return value1.ToDouble < value2
    End Operator

    Public Shared Operator >(ByVal value1 As Double, ByVal value2 As Bruch) As Boolean
        Return value1 > value2.ToDouble
    End Operator
    Public Shared Operator >(ByVal value1 As Bruch, ByVal value2 As Double) As Boolean
        Return value1.ToDouble > value2
    End Operator

    Public Shared Operator <=(ByVal value1 As Double, ByVal value2 As Bruch) As Boolean
        Return value1 <= value2.ToDouble
    End Operator
    Public Shared Operator <=(ByVal value1 As Bruch, ByVal value2 As Double) As Boolean
        Return value1.ToDouble <= value2
    End Operator

    Public Shared Operator >=(ByVal value1 As Double, ByVal value2 As Bruch) As Boolean
        Return value1 >= value2.ToDouble
    End Operator
    Public Shared Operator >=(ByVal value1 As Bruch, ByVal value2 As Double) As Boolean
        Return value1.ToDouble >= value2
    End Operator
#End Region

#Region "With integer"
    ''' <summary>
    ''' The Integer is wrapped as a signed fraction, and the fraction operators then choose the
    ''' kind. Example: unsigned 1/2 + 3 takes the RATIONAL path, because the signed operand is not
    ''' negative, and yields an unsigned 7/2.
    ''' </summary>
    Public Shared Operator +(ByVal value1 As Bruch, ByVal value2 As Integer) As Bruch
        Return value1 + New Bruch_INT(value2)
    End Operator
    Public Shared Operator +(ByVal value1 As Integer, ByVal value2 As Bruch) As Bruch
        Return New Bruch_INT(value1) + value2
    End Operator

    Public Shared Operator -(ByVal value1 As Bruch, ByVal value2 As Integer) As Bruch
        Return value1 - New Bruch_INT(value2)
    End Operator
    Public Shared Operator -(ByVal value1 As Integer, ByVal value2 As Bruch) As Bruch
        Return New Bruch_INT(value1) - value2
    End Operator

    Public Shared Operator *(ByVal value1 As Bruch, ByVal value2 As Integer) As Bruch
        Return value1 * New Bruch_INT(value2)
    End Operator
    Public Shared Operator *(ByVal value1 As Integer, ByVal value2 As Bruch) As Bruch
        Return New Bruch_INT(value1) * value2
    End Operator

    Public Shared Operator /(ByVal value1 As Bruch, ByVal value2 As Integer) As Bruch
        Return value1 / New Bruch_INT(value2)
    End Operator
    Public Shared Operator /(ByVal value1 As Integer, ByVal value2 As Bruch) As Bruch
        Return New Bruch_INT(value1) / value2
    End Operator

    Public Shared Operator =(ByVal value1 As Integer, ByVal value2 As Bruch) As Boolean
        If Not value2.IsInteger Then Return False
        Return value1 = value2.toInteger
    End Operator
    Public Shared Operator =(ByVal value1 As Bruch, ByVal value2 As Integer) As Boolean
        If Not value1.IsInteger Then Return False
        Return value1.toInteger = value2
    End Operator

    Public Shared Operator <>(ByVal value1 As Integer, ByVal value2 As Bruch) As Boolean
        ' Mirrors the equality test: any fraction that is not a whole number differs from every
        ' Integer.
        If Not value2.IsInteger Then Return True
        Return Not value1 = value2.toInteger
    End Operator
    Public Shared Operator <>(ByVal value1 As Bruch, ByVal value2 As Integer) As Boolean
        If Not value1.IsInteger Then Return True
        Return Not value1.toInteger = value2
    End Operator

    Public Shared Operator <(ByVal value1 As Integer, ByVal value2 As Bruch) As Boolean
        Return value1 < value2.ToDouble
    End Operator
    Public Shared Operator <(ByVal value1 As Bruch, ByVal value2 As Integer) As Boolean
        Return value1.ToDouble < value2
    End Operator

    Public Shared Operator >(ByVal value1 As Integer, ByVal value2 As Bruch) As Boolean
        Return value1 > value2.ToDouble
    End Operator
    Public Shared Operator >(ByVal value1 As Bruch, ByVal value2 As Integer) As Boolean
        Return value1.ToDouble > value2
    End Operator

    Public Shared Operator <=(ByVal value1 As Integer, ByVal value2 As Bruch) As Boolean
        Return value1 <= value2.ToDouble
    End Operator
    Public Shared Operator <=(ByVal value1 As Bruch, ByVal value2 As Integer) As Boolean
        Return value1.ToDouble <= value2
    End Operator

    Public Shared Operator >=(ByVal value1 As Integer, ByVal value2 As Bruch) As Boolean
        Return value1 >= value2.ToDouble
    End Operator
    Public Shared Operator >=(ByVal value1 As Bruch, ByVal value2 As Integer) As Boolean
        Return value1.ToDouble >= value2
    End Operator
#End Region

#Region "With unsigned integer"
    ''' <summary>
    ''' The UInteger is wrapped as an unsigned fraction; the result kind still follows the fraction
    ''' operators' rules.
    ''' </summary>
    Public Shared Operator +(ByVal value1 As Bruch, ByVal value2 As UInteger) As Bruch
        Return value1 + New Bruch_UINT(value2)
    End Operator
    Public Shared Operator +(ByVal value1 As UInteger, ByVal value2 As Bruch) As Bruch
        Return New Bruch_UINT(value1) + value2
    End Operator

    Public Shared Operator -(ByVal value1 As Bruch, ByVal value2 As UInteger) As Bruch
        Return value1 - New Bruch_UINT(value2)
    End Operator
    Public Shared Operator -(ByVal value1 As UInteger, ByVal value2 As Bruch) As Bruch
        ' An unsigned minus a larger fraction still works: 1UI minus unsigned 3/1 gives -2, which
        ' the sign check in the subtraction operator turns into Bruch_INT.
        Return New Bruch_UINT(value1) - value2
    End Operator

    Public Shared Operator *(ByVal value1 As Bruch, ByVal value2 As UInteger) As Bruch
        Return value1 * New Bruch_UINT(value2)
    End Operator
    Public Shared Operator *(ByVal value1 As UInteger, ByVal value2 As Bruch) As Bruch
        Return New Bruch_UINT(value1) * value2
    End Operator

    Public Shared Operator /(ByVal value1 As Bruch, ByVal value2 As UInteger) As Bruch
        Return value1 / New Bruch_UINT(value2)
    End Operator
    Public Shared Operator /(ByVal value1 As UInteger, ByVal value2 As Bruch) As Bruch
        Return New Bruch_UINT(value1) / value2
    End Operator

    Public Shared Operator =(ByVal value1 As UInteger, ByVal value2 As Bruch) As Boolean
        ' toInteger returns a Long, so the UInteger is widened before the comparison; values above
        ' Integer.MaxValue therefore still compare correctly.
        If Not value2.IsInteger Then Return False
        Return value1 = value2.toInteger
    End Operator
    Public Shared Operator =(ByVal value1 As Bruch, ByVal value2 As UInteger) As Boolean
        If Not value1.IsInteger Then Return False
        Return value1.toInteger = value2
    End Operator

    Public Shared Operator <>(ByVal value1 As UInteger, ByVal value2 As Bruch) As Boolean
        If Not value2.IsInteger Then Return True
        Return Not value1 = value2.toInteger
    End Operator
    Public Shared Operator <>(ByVal value1 As Bruch, ByVal value2 As UInteger) As Boolean
        If Not value1.IsInteger Then Return True
        Return Not value1.toInteger = value2
    End Operator

    Public Shared Operator <(ByVal value1 As UInteger, ByVal value2 As Bruch) As Boolean
        Return value1 < value2.ToDouble
    End Operator
    Public Shared Operator <(ByVal value1 As Bruch, ByVal value2 As UInteger) As Boolean
        Return value1.ToDouble < value2
    End Operator

    Public Shared Operator >(ByVal value1 As UInteger, ByVal value2 As Bruch) As Boolean
        Return value1 > value2.ToDouble
    End Operator
    Public Shared Operator >(ByVal value1 As Bruch, ByVal value2 As UInteger) As Boolean
        Return value1.ToDouble > value2
    End Operator

    Public Shared Operator <=(ByVal value1 As UInteger, ByVal value2 As Bruch) As Boolean
        Return value1 <= value2.ToDouble
    End Operator
    Public Shared Operator <=(ByVal value1 As Bruch, ByVal value2 As UInteger) As Boolean
        Return value1.ToDouble <= value2
    End Operator

    Public Shared Operator >=(ByVal value1 As UInteger, ByVal value2 As Bruch) As Boolean
        Return value1 >= value2.ToDouble
    End Operator
    Public Shared Operator >=(ByVal value1 As Bruch, ByVal value2 As UInteger) As Boolean
        Return value1.ToDouble >= value2
    End Operator
#End Region

#End Region

#Region "Methods"
    Public MustOverride Overrides Function ToString() As String

    ' -> FRACTION
    ''' <summary>
    ''' Gibt einen explizites String-Repräsentaten des Bruchs zurück, der nicht gekürzt ist.
    ''' </summary>
    ''' <param name="Reduce">Gibt an, ob der Bruch gekürzt sein soll</param>
    ''' <returns></returns>
    Public MustOverride Overloads Function ToString(ByVal Reduce As Boolean) As String
    ''' <summary>
    ''' Gibt die Bruchzahl aus.
    ''' </summary>
    ''' <returns>Die Bruchzahl als <see cref="Double"/>-Zahl.</returns>
    Public MustOverride Function ToDouble() As Double
    ''' <summary>
    ''' Gibt die Bruchzahl aus.
    ''' </summary>
    ''' <param name="Decimals">Die Anzahl an Stellen nach dem Komma.</param>
    ''' <returns>Die Bruchzahl als <see cref="Double"/>-Zahl.</returns>
    Public MustOverride Function ToDouble(ByVal Decimals As Integer) As Double
    ''' <summary>
    ''' Konvertiert den aktuellen Bruch in einen String-Repräsentant. Optionale Kürzung des Bruchs möglich.
    ''' </summary>
    ''' <param name="mF">Gibt an ob eine Kürzung erfolgen soll</param>
    ''' <returns>String-Repräsentant des Bruchs</returns>
    Public MustOverride Function ToStringEx(Optional ByVal mF As Boolean = False) As String
    ''' <summary>
    ''' Kürzt den Bruch.
    ''' </summary>
    Public MustOverride Sub FractionReduce()
    ''' <summary>
    ''' Liefert einen Bruch dieser Instanz mit gekürzten Nenner und Zähler zurück.
    ''' </summary>
    ''' <returns>Gekürzter Bruch</returns>
    Public MustOverride Function ReducedFraction() As Bruch

    ''' <summary>
    ''' Erstellt eine Kopie dieser Instanz.
    ''' </summary>
    ''' <returns>Kopie dieser Instanz</returns>
    Public MustOverride Function Clone() As Object Implements ICloneable.Clone
    ' <- FRACTION

    ' -> NUMBER
    ''' <summary>
    ''' Ermittelt das algebraische Vorzeichen des Wertes dieses Bruchs.
    ''' </summary>
    ''' <returns>Ein Wert, der das algebraische Vorzeichen des Wertes dieses Bruchs anzeigt. 
    ''' Wenn der Wert; negativ ist, lautet der Rückgabewert -1
    ''' Wenn der Wert; 0 (Null) ist, lautet der Rückgabewert 0
    ''' Wenn der Wert; positiv ist, lautet der Rückgabewert 1
    ''' </returns>
    Public MustOverride ReadOnly Property Sign() As Integer
    ''' <summary>
    ''' Gibt an, ob dieser Bruch keinen Dezimalanteil enthält. (= ganze Zahl)
    ''' </summary>
    ''' <returns>Ist true, wenn der Bruch keinen Dezimalanteil ist, andernfalls ist der Rückgabewert false.</returns>
    Public MustOverride Function IsInteger() As Boolean
    ''' <summary>
    ''' Konvertiert den Bruchwert in einen signierten 64-Bit Integer-Wert.
    ''' </summary>
    ''' <returns><see cref="Long"/></returns>
    ''' <exception cref="InvalidCastException">Bruchwert ist unendlich (negativ oder positiv)</exception>
    Public MustOverride Function toInteger() As Long
    ' <- NUMBER

    ' -> FABRIC
    ''' <summary>
    ''' Gibt an ob der Bruch auf Nan (Not a Number) ist. Bruch besitzt keine Zahlenwert. z.B. Nenner = 0.
    ''' </summary>
    ''' <returns>Ist true wenn der Bruch ungültig ist; ansonsten false.</returns>
    Public MustOverride Function IsInvalid() As Boolean
    ''' <summary>
    ''' Gibt an, ob der Zähler den max. Wert besitzt oder der Wert größer oder gleich 4096 ist.
    ''' </summary>
    ''' <returns>Ist true wenn der Zähler den Maximal-Wert besitzt oder größer oder gleich 4096 ist; ansonsten false.</returns>
    Public MustOverride Function IsNumeratorMax() As Boolean
    ''' <summary>
    ''' Gibt an, ob der Nenner den max. Wert besitzt oder der Wert größer oder gleich 4096 ist.
    ''' </summary>
    ''' <returns>Ist true wenn der Nenner den Maximal-Wert besitzt oder größer oder gleich 4096 ist; ansonsten false.</returns>
    Public MustOverride Function IsDenominatorMax() As Boolean
    ' <- FABRIC
#End Region

End Class
End Namespace
