' Represents an inclusive numeric range for search matching, held as two rounded Doubles,
' _MinValue and _MaxValue. Each constructor converts its input, swaps the bounds if they arrive
' reversed so that min never exceeds max, and writes the range text into the inherited mv_Value.
' Test converts the candidate with the same rounding and fraction parsing as NumericRational. It
' accepts the candidate when it lies between the bounds, and for a "!" sequence or a Bruch array
' every part must lie inside. Failures fall back to False in Test, or to bounds left at their
' initial 0 in the constructors.
Imports RenraRia.Types
Namespace Search
    ''' <summary>
    ''' Beschreibt ebene Bereiche. Mögliche Bereiche sind: 2:4, 10-25, 1.5#įȡ3,...
    ''' </summary>
    Public Class NumericRationalArea
        Inherits NumericDefinitionMaster

        ''' <summary>
        ''' Number of decimal places applied to bounds and candidates alike, so that boundary values
        ''' written as fractions compare exactly; for example 1/3 becomes 0.3333333333 for both.
        ''' </summary>
        Private Const ROUND = 10
        ''' <summary>
        ''' Erzeugt einen Bereich.
        ''' </summary>
        ''' <param name="MinValue">Minimaler Wert als Bruchklasse.</param>
        ''' <param name="MaxValue">Maximaler Wert als Bruchklasse.</param>
        Sub New(ByVal MinValue As Bruch, ByVal MaxValue As Bruch)
            Try
                _MinValue = Math.Round(MinValue.ToDouble, ROUND)
                _MaxValue = Math.Round(MaxValue.ToDouble, ROUND)
                ' The swap keeps _MinValue <= _MaxValue, which the inclusive comparisons in Test
                ' rely on. Example: Bruch values 3 and 1 become the range 1 to 3.
                If _MinValue > _MaxValue Then
                    Dim hr = _MinValue
                    _MinValue = _MaxValue
                    _MaxValue = hr
                End If
                ' The display text joins the two bounds with a fixed marker string, and every
                ' constructor builds it the same way.
                mv_Value = _MinValue.ToString & "#įȡ" & _MaxValue.ToString
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Erzeugt einen Bereich
        ''' </summary>
        ''' <param name="Value">Mögliche Schreibweizen: 1:2; 1-5; -122,54#įȡ12; 1/1!4-234/235</param>
        Sub New(ByVal Value As String)
            Try
                ' A "." selects fraction parsing. The text is split on "!", "," and ":", and the
                ' first two parts go through Bruch.TryParse while later parts are ignored. A part
                ' that fails to parse leaves its bound at 0.
                If Value.Contains(".") Then
                    'Bruch
                    Dim v As String() = Value.Trim.Split({"!", ",", ":"}, StringSplitOptions.RemoveEmptyEntries)
                    Dim x As Bruch = Nothing
                    If v.Length <> 0 Then
                        If Bruch.TryParse(v(0), x, Bruch.FractionType.Empty) = True Then _MinValue = Math.Round(x.ToDouble, ROUND)
                    End If
                    If v.Length > 1 Then
                        If Bruch.TryParse(v(1), x, Bruch.FractionType.Empty) = True Then _MaxValue = Math.Round(x.ToDouble, ROUND)
                    End If
                ElseIf IsNumeric(Value.Replace("!", "").Replace("/", "").Replace(",", "").Replace("-", "").Replace(":", "")) Then
                    'Ganzzahl
                    Dim v As String() = Value.Trim.Split({"!", ",", ":"}, StringSplitOptions.RemoveEmptyEntries)
                    If v.Length <> 0 Then
                        ' Double.TryParse writes straight into the field and sets it to 0 on
                        ' failure, so an unparsable part yields a bound of 0.
                        If Double.TryParse(v(0), _MinValue) = True Then _MinValue = Math.Round(_MinValue, ROUND)
                    End If
                    If v.Length > 1 Then
                        If Double.TryParse(v(1), _MaxValue) = True Then _MaxValue = Math.Round(_MaxValue, ROUND)
                    End If
                End If

                ' Text that matches neither branch leaves both bounds at 0, so the swap and the
                ' text below describe the range 0 to 0.
                If _MinValue > _MaxValue Then
                    Dim hr = _MinValue
                    _MinValue = _MaxValue
                    _MaxValue = hr
                End If
                mv_Value = _MinValue.ToString & "#įȡ" & _MaxValue.ToString
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Erzeugt einen Bereich
        ''' </summary>
        ''' <param name="MinValue">Minimaler Beriech.</param>
        ''' <param name="MaxValue">Maxmimaler Beriech.</param>
        Sub New(ByVal MinValue As Integer, ByVal MaxValue As Integer)
            Try
                ' Whole-number bounds are widened to Double without rounding.
                _MinValue = MinValue
                _MaxValue = MaxValue
                If _MinValue > _MaxValue Then
                    Dim hr = _MinValue
                    _MinValue = _MaxValue
                    _MaxValue = hr
                End If
                mv_Value = _MinValue.ToString & "#įȡ" & _MaxValue.ToString
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Erzeugt einen Bereich
        ''' </summary>
        ''' <param name="MinValue">Minimaler Beriech.</param>
        ''' <param name="MaxValue">Maxmimaler Beriech.</param>
        Sub New(ByVal MinValue As UInt32, ByVal MaxValue As UInt32)
            Try
                _MinValue = MinValue
                _MaxValue = MaxValue
                If _MinValue > _MaxValue Then
                    Dim hr = _MinValue
                    _MinValue = _MaxValue
                    _MaxValue = hr
                End If
                mv_Value = _MinValue.ToString & "#įȡ" & _MaxValue.ToString
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Erzeugt einen Bereich
        ''' </summary>
        ''' <param name="MinValue">Minimaler Beriech.</param>
        ''' <param name="MaxValue">Maxmimaler Beriech.</param>
        Sub New(ByVal MinValue As Double, ByVal MaxValue As Double)
            Try
                _MinValue = MinValue
                _MaxValue = MaxValue
                If _MinValue > _MaxValue Then
                    Dim hr = _MinValue
                    _MinValue = _MaxValue
                    _MaxValue = hr
                End If
                mv_Value = _MinValue.ToString & "#įȡ" & _MaxValue.ToString
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Holds the rounded candidate during Test. Because it is instance state, each call
        ''' overwrites the value from the previous call.
        ''' </summary>
        Private eqt As Double
        ''' <summary>
        ''' Überprüft ob der übergebene Wert in definierten Wertebereich liegt.
        ''' </summary>
        ''' <param name="testValue"></param>
        ''' <returns></returns>
        Public Overrides Function Test(ByVal testValue As Object) As Boolean
            Try
                If TypeOf testValue Is Bruch Then
                    eqt = Math.Round(CType(testValue, Bruch).ToDouble, ROUND)
                    ' Both bounds are inclusive, so a Bruch equal to _MinValue or _MaxValue
                    ' matches.
                    Return If(Me._MinValue <= eqt AndAlso eqt <= Me._MaxValue, True, False)
                ElseIf TypeOf testValue Is Bruch() Then
                    Dim b = CType(testValue, Bruch())
                    ' Every element must lie in the range. An empty array skips the loop and
                    ' returns True.
                    For i = 0 To b.GetUpperBound(0)
                        eqt = Math.Round(b(i).ToDouble, ROUND)
                        If Not (Me._MinValue <= eqt AndAlso eqt <= Me._MaxValue) Then Return False
                    Next
                    Return True
                ElseIf TypeOf testValue Is String Then
                    Dim x = CStr(testValue).Trim
                    If x.Contains(".") OrElse x.Contains("!") Then
                        'Bruch
                        Dim v As String() = x.Trim.Split({"!"}, StringSplitOptions.RemoveEmptyEntries)
                        ' Unlike NumericRational, the number of parts is not checked; each "!"
                        ' part, whole or a/b, is tested on its own. Example: the range 0 to 1
                        ' accepts "1/2!3/4" and rejects "1/2!3/2".
                        For I As Integer = 0 To v.GetUpperBound(0)
                            Dim teile = v(I).Split("/"c)
                            Select Case teile.Length
                                Case Is = 1
                                    eqt = Math.Round(CDbl(teile(0)), ROUND)
                                Case Is = 2
                                    eqt = Math.Round(CDbl(teile(0)) / CDbl(teile(1)), ROUND)
                                Case Else
                                    ' A part with more than two "/" pieces rejects the whole
                                    ' value.
                                    Return False
                            End Select
                            If Not (Me._MinValue <= eqt AndAlso eqt <= Me._MaxValue) Then Return False
                        Next
                        Return True
                    Else
                        If IsNumeric(x) Then
                            eqt = Math.Round(CDbl(CStr(testValue)), ROUND)
                            Return If(Me._MinValue <= eqt AndAlso eqt <= Me._MaxValue, True, False)
                        End If
                    End If
                ElseIf IsNumeric(testValue) Then
                    ' Non-string numeric objects are turned into text before CDbl. Non-numeric
                    ' objects fall to the end and return the Boolean default False.
                    eqt = Math.Round(CDbl(CStr(testValue)), ROUND)
                    Return If(Me._MinValue <= eqt AndAlso eqt <= Me._MaxValue, True, False)
                End If
            Catch ex As Exception
                ' Conversion errors, such as a non-numeric part inside fraction text, return
                ' False.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Both bounds start at 0 and keep that value when a constructor cannot parse its input or
        ''' throws before assigning them.
        ''' </summary>
        Dim _MinValue As Double = 0
        Dim _MaxValue As Double = 0
        Public Overrides Function ToString() As String
            ' The display text is prefixed with _Resources(14) and a fixed marker string, while
            ' the range text itself comes from the constructor.
            Return "" & _Resources(14) & "8ġ" & mv_Value
        End Function

    End Class
End Namespace
