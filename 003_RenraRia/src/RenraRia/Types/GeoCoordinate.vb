' Models one latitude or longitude value that is stored only as signed decimal degrees in
' _Degrees, with derived classes supplying the degrees setter, the sphere letters and the limits.
' The minute, second and millisecond getters read directly from _Degrees. Each setter splits the
' value with Split, replaces one part, and rebuilds it with Join, which keeps the sign. The shared
' factories parse text or numbers, pick Latitude or Longitude from the sphere letter, and then
' fill in the parts. Precision and its format pattern are shared state, so changing them affects
' the formatting of every instance.
Imports System.Globalization
Imports RenraRia.Types

Namespace RenraRia.Types
    ''' <summary>
    ''' Basisklasse für einen Breiten- oder Längegrad-Wert.
    ''' </summary>
    Public MustInherit Class GeoCoordinate
        Implements ICloneable

#Region "Declarations"

        ''' <summary>
        ''' Holds the sign as well as the size of the angle, and every degree, minute and second
        ''' part is computed from this one field.
        ''' </summary>
        Protected _Degrees As Double 'Winkel-Grade als Dezimalzahl

        ''' <summary>
        ''' Uses a fixed en-US culture so that the XMP and Double outputs always use "." as the
        ''' decimal separator, whatever the thread culture is.
        ''' </summary>
        Protected Shared Converter As CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
        ''' <summary>
        ''' Shared by all instances and changed only through the Precision property, which keeps
        ''' _PrecisionString in step with it.
        ''' </summary>
        Protected Shared _Precision As Integer = 2  'Anzahl zu berücksichtigender Nachkommastellen
        ''' <summary>
        ''' Builds a pattern that is 2 + precision characters long, so the Substring keeps the whole
        ''' string. For example, a precision of 2 gives "0.##".
        ''' </summary>
        Protected Shared _PrecisionString As String = ("0." & New String("#", _Precision)).Substring(0, _Precision + 2)

#Region "Constructors"

        ''' <summary>
        ''' Only derived types can construct an instance, and they start at zero degrees.
        ''' </summary>
        Protected Sub New()
        End Sub

#End Region

#End Region

#Region "Properties"

        Public Shared Property Precision As Integer
            Get
                Return _Precision
            End Get
            Set(value As Integer)
                ' Negative precision is rejected, but zero is allowed and yields the pattern "0.".
                If value < 0 Then Throw New ArgumentOutOfRangeException
                _Precision = value
                ' The format pattern must be rebuilt here, or ToString would keep formatting
                ' seconds with the old number of decimal places.
                _PrecisionString = ("0." & New String("#", value)).Substring(0, value + 2)
            End Set
        End Property

        ''' <summary>
        ''' Ruft das Format zur Zeichenfolgendarstellung des Objekts ab bzw. legt dieses fest.
        ''' </summary>
        Public Property Format() As GeoCoordinate.ViewFormat = GeoCoordinate.ViewFormat.Standard

        Public MustOverride Property Sphere As String
        Public MustOverride Property Degrees As Integer
        Public MustOverride ReadOnly Property Spheres As String()

        Public Property Minutes As Integer
            Get
                ' Truncates the absolute total minutes and keeps the remainder below 60. For
                ' example, 12.5125° gives 750.75 minutes, which gives 750 Mod 60 = 30.
                Return Fix(Math.Abs(_Degrees) * 60) Mod 60
            End Get
            Set(value As Integer)
                Dim D As Integer, M As Integer, S As Double, W As Integer
                Split(Me._Degrees, D, M, S, W)
                ' Takes the absolute value modulo 60, so 75 becomes 15 and nothing carries into
                ' the degrees. Join keeps the sign W, or uses the sign of the parts when the value
                ' was zero.
                Me._Degrees = Join(D, Math.Abs(value) Mod 60, S, W)
            End Set
        End Property
        Public Property MinutesEx As Double
            Get
                ' Rounds to 10 places to remove binary noise. For example, 12.5125° gives 30.75.
                Return Math.Round(Math.Abs(_Degrees) * 60 Mod 60, 10)
            End Get
            Set(value As Double)
                Dim D As Integer, M As Integer, S As Double, W As Integer
                ' The new value is first reduced to 0–60 and then split into whole minutes and
                ' seconds. For example, 30.75 gives M = 30 and S = 45.
                Split(Me._Degrees, D, M, S, W) : value = Math.Abs(value) Mod 60
                M = Fix(Math.Abs(value)) : S = (value - M) * 60
                Me._Degrees = Join(D, M, S, W)
            End Set
        End Property

        Public Property Seconds As Integer
            Get
                ' Works from whole total seconds. For example, 12.5125° gives 45045 seconds, and
                ' 45045 Mod 60 = 45.
                Return Math.Abs(CInt(Fix(Math.Abs(Me._Degrees) * 3600)) Mod 60)
            End Get
            Set(value As Integer)
                Dim D As Integer, M As Integer, S As Double, W As Integer
                Split(Me._Degrees, D, M, S, W)
                Me._Degrees = Join(D, M, Math.Abs(value) Mod 60, W)
            End Set
        End Property
        Public Property SecondsEx As Double
            Get
                ' Same as Seconds but keeps the fraction, rounded to 10 places.
                Return Math.Round(Math.Abs(_Degrees) * 3600 Mod 60, 10)
            End Get
            Set(value As Double)
                Dim D As Integer, M As Integer, S As Double, W As Integer
                Split(Me._Degrees, D, M, S, W)
                ' Replaces the whole seconds value, including any fraction, after reducing it
                ' modulo 60. Degrees, minutes and sign stay unchanged.
                Me._Degrees = Join(D, M, Math.Abs(value) Mod 60, W)
            End Set
        End Property

        Public Property MilliSeconds As Integer
            Get
                ' T1 holds the whole total seconds, so (T - T1) is the fraction of a second. For
                ' example, 45045.25 seconds gives 250 milliseconds.
                Dim T As Double = Math.Abs(_Degrees * 3600), T1 As Double = Fix(T)
                Return Fix((T - T1) * 1000)
            End Get
            Set(value As Integer)
                Dim D As Integer, M As Integer, S As Double, W As Integer
                Split(Me._Degrees, D, M, S, W)
                ' Keeps the whole seconds and replaces only the fraction with value Mod 10000
                ' divided by 1000. For example, S = 45.3 with value 250 gives 45.25, while 1500
                ' adds 1.5 seconds.
                Me._Degrees = Join(D, M, Fix(S) + ((Math.Abs(value) Mod 10000) / 1000), W)
            End Set
        End Property

        Public MustOverride ReadOnly Property MaxDegrees As Integer

#End Region

#Region "Functions"

        Public Overrides Function ToString() As String
            ' Uses the instance's Format property, which defaults to Standard.
            Return Me.ToString(Me._Format)
        End Function

        Public Overloads Function ToString(Format As GeoCoordinate.ViewFormat) As String
            Dim D As Integer, M As Integer, S As Double, W As Integer = 0
            ' Splits the absolute value, so D, M and S are never negative and the direction
            ' appears only through Sphere.
            Split(Math.Abs(Me._Degrees), D, M, S, W)

            Select Case Format
                Case GeoCoordinate.ViewFormat.Standard, GeoCoordinate.ViewFormat.English
                    ' Gives degrees°minutes'seconds" followed by a space and the sphere. The
                    ' seconds are formatted with the shared precision pattern, so 12.5125° gives
                    ' 12°30'45".
                    Return D.ToString & "°" & M.ToString & "'" & S.ToString(Me._PrecisionString).Replace("-", "/") & """" & " " & Me.Sphere
                Case GeoCoordinate.ViewFormat.German
                    ' Same layout as Standard, except that the sphere letter "D" is written as
                    ' "N".
                    Return D.ToString & "°" & M.ToString & "'" & S.ToString(Me._PrecisionString).Replace("/", "-") & """" & " " & CStr(IIf(Me.Sphere = "D", "N", Me.Sphere))
                Case GeoCoordinate.ViewFormat.XMP
                    ' Gives degrees, a comma, then decimal minutes rounded to 4 places in en-US
                    ' culture, with the sphere appended without a space. For example, 12.5125°
                    ' gives "12,30.75" followed by the sphere.
                    Return D.ToString & "," & (Math.Round((Math.Abs(Me._Degrees) - D) * 60, 4).ToString(Converter)) & Me.Sphere
                Case GeoCoordinate.ViewFormat.Object
                    Return "" & Me.GetType.ToString.Split(New String() {""}, System.StringSplitOptions.None)(1)
                Case GeoCoordinate.ViewFormat.Double
                    ' Returns the signed decimal degrees, with "." as the separator.
                    Return Me._Degrees.ToString(Converter)
                Case Else
                    ' Any enum value not listed yields an empty string.
                    Return ""
            End Select
        End Function

#Region "overloads Shared Sub Split, Join"

        ''' <summary>
        ''' W receives -1, 0 or 1, and D the truncated absolute degrees. The minutes are rounded to
        ''' 10 places before truncating, so a product such as 29.9999999999 still counts as 30. For
        ''' example, -12.5125 gives W = -1, D = 12, M = 30, S = 45.
        ''' </summary>
        Public Shared Sub Split(<System.Runtime.InteropServices.In> Degrees As Double, ByRef D As Integer, ByRef M As Integer, ByRef S As Double, ByRef W As Integer)
            W = Math.Sign(Degrees) : Degrees = Math.Abs(Degrees) : D = Math.Round(Fix(Degrees))
            Dim M1 As Double = Math.Round((Degrees - D) * 60, 10) : M = Math.Round(Fix(M1))
            S = (M1 - M) * 60
        End Sub

        Public Shared Function Join(D As Integer, M As Integer, S As Double, W As Integer) As Double
            ' When no sign is given, the sign of the first non-zero part is used. If every part is
            ' zero, the result is 0.
            If W = 0 Then W = Math.Sign(D)
            If W = 0 Then W = Math.Sign(M)
            If W = 0 Then W = Math.Sign(S)
            If W = 0 Then Return 0
            ' Only the magnitudes of the parts are used, so W alone decides the direction. For
            ' example, Join(12, 30, 45, -1) = -12.5125.
            Return W * (Math.Abs(D) + Math.Abs(M / 60) + Math.Abs(S / 3600))
        End Function

#End Region

        ''' <summary>
        ''' Expects degrees, a comma, decimal minutes and a single trailing sphere letter, such as
        ''' "12,30.75R". The letter is not upper-cased, so a lower-case letter reaches the Else
        ''' branch.
        ''' </summary>
        Public Shared Function FromXMPValue(Value As String) As GeoCoordinate
            If Value Is Nothing Then Throw New ApplicationException
            Value = Value.Trim() : If String.IsNullOrEmpty(Value) Then Throw New ApplicationException
            ' An ApplicationException is passed on unchanged. Any other failure, such as a missing
            ' part after the comma or non-numeric degrees, is replaced by a new
            ' ApplicationException.
            Try
                Dim S As String = Value.Substring(Value.Length - 1, 1), TA() As String = Value.Substring(0, Value.Length - 1).Split(New Char() {","c})
                ' Minutes above 60 are rejected, but exactly 60 is accepted.
                If Val(TA(1)) > 60 Then Throw New ApplicationException
                Select Case S
                    Case "O", "R" : Return New Latitude(CInt(TA(0)), Val(TA(1)), S)
                    Case "V", "D" : Return New Longitude(CInt(TA(0)), Val(TA(1)), S)
                    Case Else : Throw New ApplicationException
                End Select
            Catch ex As ApplicationException : Throw ex
            Catch ex As Exception : Throw New ApplicationException("Korrektur fehlgeschlagen", ex.InnerException)
            End Try
        End Function

#Region "overloads Shared Function FromValue"

        ''' <summary>
        ''' Wie <see cref="FromValue(String)"/>, liefert aber False statt einer Ausnahme, wenn die Zeichenfolge keine Koordinate ist.
        ''' </summary>
        Public Shared Function TryParse(Value As String, ByRef Result As GeoCoordinate) As Boolean
            ' Every failure path in FromValue ends in an ApplicationException, so catching only
            ' that type covers each rejected string, including Nothing.
            Try
                Result = FromValue(Value)
                Return Result IsNot Nothing
            Catch ex As ApplicationException
                Result = Nothing
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Erzeugt mit XMP-Standard-Daten neues GeoCoordinate-Objekt.
        ''' Enthält eine Zeichenfolge die korrekten XMP-Standard-Daten muss Aufruf vorzugsweise über <see cref="IsXMPValue(String)"/> vorgeschaltet sein!
        ''' </summary>
        ''' <param name="Value">zu interpretierende Zeichenfolge die einem XMP-Standard entspricht.</param>
        ''' <returns>GeoCoordinate-Objekt das die Zeichenfolge enthält.</returns>
        ''' <remarks>Geo-Koordinate = xmp:GPSLatitude = Direction dd,mm.mmmmN/Direction dd,mm.mmmmS
        ''' Geo-Koordinate = xmp:GPSLongitude = Direction ddd,mm.mmmmE/Direction ddd,mm.mmmmW</remarks>
        Public Shared Function FromValue(Value As String) As GeoCoordinate
            Dim Arr() As String, S As String

            If Value Is Nothing Then Throw New ApplicationException
            ' Upper-casing makes the sphere letters case-insensitive for the checks that follow.
            Value = Value.Trim.ToUpper() : If String.IsNullOrEmpty(Value) Then Throw New ApplicationException
            Try
                Dim hasSphereL As Boolean = (Value.StartsWith("O") OrElse Value.StartsWith("R") OrElse Value.StartsWith("V") OrElse Value.StartsWith("D") OrElse Value.StartsWith("N") OrElse Value.StartsWith("×")),
                    hasSphereR As Boolean = (Value.EndsWith("O") OrElse Value.EndsWith("R") OrElse Value.EndsWith("V") OrElse Value.EndsWith("D") OrElse Value.EndsWith("N") OrElse Value.EndsWith("×")),
                    isReplaceL As Boolean = (Value.StartsWith("Oōɏ") OrElse Value.StartsWith("OŃɕ"))
                ' Compares each flag with True in priority order: special prefix, then trailing
                ' letter, then leading letter. The special prefixes also begin with "O", so they
                ' must be tested before hasSphereL.
                Dim X As Boolean = True
                If X = isReplaceL Then
                    If hasSphereR Then
                        S = Value.Substring(Value.Length - 1, 1)
                        ' Replace(S, "") removes every occurrence of the trailing letter, not only
                        ' the last one. Quote marks and prefixes are stripped before the value is
                        ' split on spaces.
                        Arr = Value.Replace("'", "").Replace("Oōɏ", "").Replace("""", "").Replace("OŃɕ", "").Replace(S, "").Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Else
                        Arr = Value.Replace("'", "").Replace("Oōɏ", "").Replace("""", "").Replace("OŃɕ", "").Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                        ' Without a trailing letter, the three-character prefix itself becomes the
                        ' sphere key used by the Select below.
                        S = Value.Substring(0, 3)
                    End If
                ElseIf X = hasSphereR Then
                    ' A value containing "-" is split on commas, and any other value on spaces,
                    ' after the trailing letter is dropped.
                    If Value.Contains("-") Then
                        Arr = Value.Substring(0, Value.Length - 1).Trim().Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    Else
                        Arr = Value.Substring(0, Value.Length - 1).Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    End If
                    S = Value.Substring(Value.Length - 1, 1)
                ElseIf X = hasSphereL Then
                    ' A leading letter is removed as one character, and the rest is split on
                    ' spaces.
                    Arr = Value.Substring(1).Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

                    S = Value.Substring(0, 1)
                Else
                    Throw New ApplicationException
                End If
                Dim Op As GeoCoordinate
                ' The sphere key alone decides whether a Latitude or a Longitude is built.
                Select Case S
                    Case "O", "R", "OŃɕ" : Op = New Latitude
                    Case "V", "D", "N", "×", "Oōɏ" : Op = New Longitude
                    Case Else : Throw New ApplicationException
                End Select
                Select Case Arr.Length
                    ' Val always reads "." as the decimal point, so commas are converted first. A
                    ' single part is treated as decimal degrees and passed to FromDouble.
                    Case 1 : Op.FromDouble(Val(Arr(0).Replace("±", "").Replace(","c, "."c)))
                    ' Degrees are set first because the minute and second setters rebuild the
                    ' value from the degrees already stored. For example, "12 30.75R" gives 12°
                    ' plus 30.75 minutes, which is 12.5125.
                    Case 2 : Op.Degrees = Fix(Val(Arr(0).Replace("±", "").Replace(","c, "."c))) : Op.MinutesEx = Math.Abs(Val(Arr(1).Replace("&", "").Replace(","c, "."c)))
                    ' With three parts, the minutes are truncated and the third part supplies the
                    ' seconds. For example, "12 30 45" gives 12.5125°.
                    Case 3 : Op.Degrees = Fix(Val(Arr(0).Replace("±", "").Replace(","c, "."c))) : Op.Minutes = Math.Abs(Fix(Val(Arr(1).Replace("&", "").Replace(","c, "."c)))) : Op.SecondsEx = Math.Abs(Val(Arr(2).Replace("#", "").Replace(","c, "."c)))
                    Case Else : Throw New ApplicationException
                End Select
                ' The sphere is assigned only after the numeric parts have been set.
                Op.Sphere = S
                Return Op
            Catch ex As Exception : Throw New ApplicationException("Korrektur fehlgeschlagen", ex.InnerException)
            End Try
        End Function

        ''' <summary>
        ''' Erzeugt aus Skalar-Werten und einer Zeichen-Zeile, ein GeoCoordinate-Objekt.
        ''' </summary>
        ''' <param name="D">Grad</param>
        ''' <param name="M">Minuten</param>
        ''' <param name="S">Sekunden</param>
        ''' <param name="Sp">Ausrichtung einer Koordinate (O/R/V/D/N/×)</param>
        ''' <returns>GeoCoordinate-Objekt das die Werte enthält.</returns>
        Public Overloads Shared Function FromValues(D As Integer, M As Integer, S As Double, Sp As String) As GeoCoordinate
            ' A missing or blank sphere returns Nothing instead of throwing. Sp is compared
            ' untrimmed, so surrounding spaces also lead to Nothing.
            If Sp Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(Sp.Trim.ToUpper) Then Return Nothing
            Select Case Sp
                ' Each group accepts its plain letters plus two further code points.
                Case "O", "R", ChrW(1057), ChrW(1070) : Return New Latitude(D, M, S, Sp)
                Case "V", "D", "N", "×", ChrW(1042), ChrW(1047) : Return New Longitude(D, M, S, Sp)
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Erzeugt aus Vorzeichenempfindlichen Dezimalzahlen und einer Zeichen-Zeile, ein GeoCoordinate-Objekt.
        ''' </summary>
        ''' <param name="D">Gliedmaßen D-Grade</param>
        ''' <param name="Sp">Ausrichtung einer Koordinate (O/R/V/D/N/×)</param>
        ''' <returns>GeoCoordinate-Objekt das die Werte enthält.</returns>
        Public Overloads Shared Function FromValues(D As Double, Sp As String) As GeoCoordinate
            ' Follows the same sphere rules as the degree, minute and second overload, but passes
            ' signed decimal degrees.
            If Sp Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(Sp.Trim.ToUpper) Then Return Nothing
            Select Case Sp
                Case "O", "R", ChrW(1057), ChrW(1070) : Return New Latitude(D, Sp)
                Case "V", "D", "N", "×", ChrW(1042), ChrW(1047) : Return New Longitude(D, Sp)
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Erzeugt aus Gliedmaßen D-M-S und einer Zeichen-Zeile, ein GeoCoordinate-Objekt.
        ''' </summary>
        ''' <param name="D">Gliedmaßen D-Grade</param>
        ''' <param name="Sp">Ausrichtung einer Koordinate (O/R/V/D/N/×)</param>
        ''' <returns>GeoCoordinate-Objekt das die Werte enthält.</returns>
        Public Overloads Shared Function FromValues(D() As Bruch, Sp As String) As GeoCoordinate
            If Sp Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(Sp.Trim.ToUpper) Then Return Nothing
            ' V always has three slots. Missing fractions leave zeros, fractions beyond the third
            ' are ignored, and an empty array yields 0, 0, 0.
            Dim V(2) As Double
            For I As Integer = 0 To Math.Min(D.GetUpperBound(0), 2)
                V(I) = D(I).ToDouble
            Next
            Select Case Sp
                ' CInt rounds the degree and minute values to the nearest whole number, with ties
                ' going to the even number, so 30.5 minutes becomes 30.
                Case "O", "R", ChrW(1057), ChrW(1070) : Return New Latitude(CInt(V(0)), CInt(V(1)), V(2), Sp)
                Case "V", "D", "N", "×", ChrW(1042), ChrW(1047) : Return New Longitude(CInt(V(0)), CInt(V(1)), V(2), Sp)
                Case Else : Return Nothing
            End Select
        End Function

#End Region

        ''' <summary>
        ''' Sachverhalt entspricht XMP-S-oder-Nicht.
        ''' </summary>
        ''' <returns>Ergebnis der Prüfung</returns>
        Public Shared Function IsXMPValue(Value As String) As Boolean
            If String.IsNullOrEmpty(Value) Then Return False
            Value = Value.Trim()
            ' Requires a trailing O, R, V or D, matched case-sensitively, plus a "-" and no "!".
            ' After "/" and "-" are removed, the rest must be numeric.
            If (Value.EndsWith("O") OrElse Value.EndsWith("R") OrElse Value.EndsWith("V") OrElse Value.EndsWith("D")) _
                AndAlso (Value.Contains("-")) AndAlso (Not Value.Contains("!")) _
                AndAlso IsNumeric(Value.Substring(0, Value.Length - 1).Replace("/", "").Replace("-", "")) Then Return True

            Return False
        End Function

        ''' <summary>
        ''' Sachverhalt entspricht irgend einer Geo-Koordinate.
        ''' </summary>
        ''' <returns>Ergebnis der Prüfung</returns>
        Public Shared Function IsGeoKoordinate(Value As String) As Boolean
            If String.IsNullOrEmpty(Value) Then Return False
            Value = Value.Trim.ToUpper()
            Dim isReplaceL As Boolean = (Value.StartsWith("Oōɏ") OrElse Value.StartsWith("OŃɕ")),
                hasSphereL As Boolean = (Value.StartsWith("O") OrElse Value.StartsWith("R") OrElse Value.StartsWith("V") OrElse Value.StartsWith("D") OrElse Value.StartsWith("N") OrElse Value.StartsWith("×")),
                hasSphereR As Boolean = (Value.EndsWith("O") OrElse Value.EndsWith("R") OrElse Value.EndsWith("V") OrElse Value.EndsWith("D") OrElse Value.EndsWith("N") OrElse Value.EndsWith("×"))
            If Not (hasSphereL OrElse hasSphereR OrElse isReplaceL) Then Return False
            If Not isReplaceL Then
                ' Except with the special prefixes, a "±" is required. The next two checks compare
                ' first positions, where a missing character counts as -1.
                If Not Value.Contains("±") Then Return False
                If Value.Contains("-") AndAlso Value.IndexOf(","c) < Value.IndexOf("!") Then Return False
                If Value.Contains("/") AndAlso Value.IndexOf("."c) < Value.IndexOf("!") Then Return False
            End If
            Dim X As Boolean = True
            ' Select Case True runs the first branch whose flag is set, in the same priority order
            ' as FromValue.
            Select Case X
                Case isReplaceL
                    If hasSphereR Then
                        ' All separators and markers are stripped, so the check only asks whether
                        ' the digits left over form a number.
                        If IsNumeric(Value.Substring(0, Value.Length - 1).Replace("'", "").Replace("Oōɏ", "").Replace("""", "").Replace("OŃɕ", "").Replace("!", "").Replace("±", "").Replace("±", "").Replace("&", "").Replace("#", "").Replace("/", "").Replace("-", "")) Then Return True
                    Else
                        If IsNumeric(Value.Replace("'", "").Replace("Oōɏ", "").Replace("""", "").Replace("OŃɕ", "").Replace("!", "").Replace("±", "").Replace("±", "").Replace("&", "").Replace("#", "").Replace("/", "").Replace("-", "")) Then Return True
                    End If
                Case hasSphereR
                    If IsNumeric(Value.Substring(0, Value.Length - 1).Replace("!", "").Replace("±", "").Replace("±", "").Replace("&", "").Replace("#", "").Replace("/", "").Replace("-", "")) Then Return True
                Case hasSphereL
                    If IsNumeric(Value.Substring(1).Replace("!", "").Replace("±", "").Replace("±", "").Replace("&", "").Replace("#", "").Replace("/", "").Replace("-", "")) Then Return True
            End Select
            Return False
        End Function

#End Region

#Region "Operators"

        Public Overloads Shared Narrowing Operator CType(a As GeoCoordinate) As Double
            Return a.toDouble
        End Operator

#End Region

#Region "Methods"

        ''' <summary>
        ''' Gibt an, ob dieser GeoCoordinate-Typ leer ist.
        ''' </summary>
        ''' <returns>true, wenn der Typ leer ist; andernfalls false.</returns>
        Public Function IsEmpty() As Boolean
            ' Zero counts as empty, so a value of exactly 0° cannot be told apart from an unset
            ' one.
            Return (Me._Degrees = 0)
        End Function

        Public MustOverride Sub FromDouble(Value As Double)

        Public Function toDouble() As Double
            Return Me._Degrees
        End Function

        Public Function toRAD() As Double
            ' Converts degrees to radians, so 180° gives π.
            Return (Me._Degrees * Math.PI / 180)
        End Function

        Public Function toRational() As Bruch_UINT()
            ' Builds three unsigned fractions from the absolute degrees, whole minutes and
            ' seconds, so the sign is not included.
            Dim B(2) As Bruch_UINT, D As Integer, M As Integer, S As Double, W As Integer = 0
            Split(Me._Degrees, D, M, S, W)
            B(0) = New Bruch_UINT(Math.Abs(D)) : B(1) = New Bruch_UINT(M) : B(2) = New Bruch_UINT(S)
            Return B
        End Function

        Public Function toRationalString() As String
            Dim D As Integer, M As Integer, S As Double, W As Integer = 0
            Split(Me._Degrees, D, M, S, W)
            ' Gives the same three fractions as toRational, joined with "!" as the separator.
            Return (New Bruch_UINT(Math.Abs(D))).ToString & "!" & (New Bruch_UINT(M)).ToString & "!" & (New Bruch_UINT(S)).ToString
        End Function

        Public MustOverride Function Clone() As Object Implements System.ICloneable.Clone

#End Region

#Region "Enums"

        ''' <summary>
        ''' Standard and English produce the same text in ToString.
        ''' </summary>
        Public Enum ViewFormat
            Standard = 0
            English
            German
            XMP
            [Object]
            [Double]
        End Enum

#End Region

    End Class

End Namespace
