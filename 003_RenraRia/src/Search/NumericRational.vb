' Represents a single search number, or a sequence of numbers joined by "!", as an array of Double
' values rounded to ROUND decimal places, with display text kept in the inherited mv_Value. The
' constructors fill both. The String constructor parses fraction notation, and Test parses and
' rounds the incoming value the same way, so exact equality on the rounded Doubles decides a
' match. Sequence input given as text or as a Bruch array matches only when it has the same length
' and every element is equal.
Imports RenraRia.Types
Namespace Search
    ''' <summary>
    ''' Beschreibt eine einfache Zahl. Mögliche Zahlen sind: 1, 1!5, 1/2, 1.5,...
    ''' </summary>
    Public Class NumericRational
        Inherits NumericDefinitionMaster

        ''' <summary>
        ''' Number of decimal places applied to every parsed or tested fraction, so that two
        ''' spellings of the same value compare equal; for example 1/3 becomes 0.3333333333 on both
        ''' sides.
        ''' </summary>
        Private Const ROUND = 10

        ''' <summary>
        ''' Holds one entry per "!"-separated part, and a plain number uses only index 0. If a
        ''' constructor throws before its ReDim, the array stays empty, and Test then catches the
        ''' index error and returns False.
        ''' </summary>
        Private mv_dValue() As Double = {}

        ''' <summary>
        ''' Erzeugt eine einfache Zahl.
        ''' </summary>
        ''' <param name="Value">Die Zahl als Bruch Klasse.</param>
        Sub New(ByVal Value As Types.Bruch)
            Try
                mv_Value = Value.ToString
                ReDim mv_dValue(0)
                mv_dValue(0) = Math.Round(Value.ToDouble, ROUND)
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Erzeugt eine einfache Zahl.
        ''' </summary>
        ''' <param name="Value">Die Zahl. Mögliche Schreibweisen 1, 1.25, 1!4,...</param>
        Sub New(ByVal Value As String)
            Try
                ' A "." or "!" selects fraction notation, and each "!"-separated part becomes one
                ' array entry. Example: "1!1/2" splits into "1" and "1/2", giving {1, 0.5}.
                If Value.Contains(".") OrElse Value.Trim.Contains("!") Then
                    'Bruch
                    Dim v As String() = Value.Trim.Split({"!"}, StringSplitOptions.RemoveEmptyEntries)
                    ReDim mv_dValue(v.GetUpperBound(0))
                    For I As Integer = 0 To v.GetUpperBound(0)
                        Dim teile = v(I).Split("/"c)
                        Select Case teile.Length
                            Case Is = 0
                                mv_dValue(I) = 0
                            Case Is = 1
                                mv_dValue(I) = Math.Round(CDbl(teile(0)), ROUND)
                            Case Else
                                ' When there are two or more "/" pieces, only the first two are
                                ' used, as numerator divided by denominator.
                                mv_dValue(I) = Math.Round(CDbl(teile(0)) / CDbl(teile(1)), ROUND)
                        End Select
                    Next
                    ' This branch keeps the original spelling as display text, while the
                    ' plain-number branch stores the text of the rounded value.
                    mv_Value = Value
                Else
                    'Zahl
                    If IsNumeric(Value) Then
                        ReDim mv_dValue(0)
                        mv_dValue(0) = Math.Round(CDbl(Value), ROUND)
                        mv_Value = mv_dValue(0).ToString
                    Else
                        ' Text that is neither fraction notation nor numeric is stored as 0 with
                        ' display text "1". The Catch below gives the same result for any parse
                        ' failure.
                        ReDim mv_dValue(0)
                        mv_dValue(0) = 0
                        mv_Value = "1"
                    End If
                End If
            Catch
                ReDim mv_dValue(0)
                mv_dValue(0) = 0
                mv_Value = "1"
            End Try
        End Sub
        ''' <summary>
        ''' Erzeugt eine einfache Zahl.
        ''' </summary>
        ''' <param name="Value">Die Zahl.</param>
        Sub New(ByVal Value As Integer)
            Try
                ReDim mv_dValue(0)
                mv_Value = Value.ToString
                ' Integer and UInt32 inputs are whole numbers, so they are stored without
                ' rounding.
                mv_dValue(0) = Value
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Erzeugt eine einfache Zahl.
        ''' </summary>
        ''' <param name="Value">Die Zahl.</param>
        Sub New(ByVal Value As UInt32)
            Try
                ReDim mv_dValue(0)
                mv_Value = Value.ToString
                mv_dValue(0) = Value
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Erzeugt eine einfache Zahl.
        ''' </summary>
        ''' <param name="Value">Die Zahl.</param>
        Sub New(ByVal Value As Double)
            Try
                ReDim mv_dValue(0)
                mv_Value = Value.ToString
                mv_dValue(0) = Value
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Überprüft ob der übergebene Wert mit dem definierten Wert übereinstimmt.
        ''' </summary>
        ''' <param name="testValue"></param>
        ''' <returns></returns>
        Public Overrides Function Test(ByVal testValue As Object) As Boolean
            Try
                If TypeOf testValue Is Bruch Then
                    ' A single Bruch is compared only with the first entry, so a sequence instance
                    ' matches a Bruch equal to its first part.
                    Return mv_dValue(0) = Math.Round(CType(testValue, Bruch).ToDouble, ROUND)
                ElseIf TypeOf testValue Is Bruch() Then
                    Dim b = CType(testValue, Bruch())
                    ' Exit Function returns the Boolean default False, so an array of a different
                    ' length, or one with any differing element, does not match.
                    If b.Length <> Me.mv_dValue.Length Then Exit Function
                    For I = 0 To b.GetUpperBound(0)
                        If Me.mv_dValue(I) <> Math.Round(b(I).ToDouble, ROUND) Then Exit Function
                    Next
                    Return True
                ElseIf TypeOf testValue Is String Then
                    Dim x = (CStr(testValue).Trim)
                    If x.Contains(".") OrElse x.Contains("!") Then
                        'Bruch
                        Dim v As String() = x.Trim.Split({"!"}, StringSplitOptions.RemoveEmptyEntries)
                        ' The text is parsed as in the String constructor, except that a part with
                        ' more than two "/" pieces is rejected. Example: an instance built from
                        ' "1!1/2" matches "1!2/4", because 2/4 rounds to 0.5.
                        If v.Length <> Me.mv_dValue.Length Then Return False
                        For I As Integer = 0 To v.GetUpperBound(0)
                            Dim teile = v(I).Split("/"c)
                            Select Case teile.Length
                                Case Is = 1
                                    If Me.mv_dValue(I) <> Math.Round(CDbl(teile(0)), ROUND) Then Return False
                                Case Is = 2
                                    If Me.mv_dValue(I) <> Math.Round(CDbl(teile(0)) / CDbl(teile(1)), ROUND) Then Return False
                                Case Else
                                    Return False
                            End Select
                        Next
                        Return True
                    Else
                        If IsNumeric(x) Then
                            Return Me.mv_dValue(0) = Math.Round(CDbl(CStr(testValue)), ROUND)
                        End If
                    End If
                ElseIf IsNumeric(testValue) Then
                    ' Other numeric objects, such as an Integer 3, are compared with the first
                    ' entry. Non-numeric values reach the end of the function and return the
                    ' Boolean default False.
                    Return Me.mv_dValue(0) = Math.Round(CDbl(testValue), ROUND)
                End If
            Catch ex As Exception
                ' Conversion errors, such as a non-numeric part passed to CDbl, yield False
                ' instead of propagating.
                Return False
            End Try
        End Function
        Public Overrides Function ToString() As String
            ' Concatenating with an empty string returns "" rather than Nothing when mv_Value was
            ' never set.
            Return "" & Me.mv_Value
        End Function
    End Class
End Namespace
