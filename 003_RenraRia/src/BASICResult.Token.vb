Imports System.Runtime.CompilerServices
Imports RenraRia.Localization

Partial Public Class BASICResult
    Implements ILocalizationResource

#Region "Interfaces"
    ''' <summary>A syntax token</summary>
    <DebuggerDisplay("Token: Type={Type.toString}, Value={Value}, Childs={Child.Count}, Result={Result}")>
    Partial Private Class Token

        ''' <summary>
        ''' Value holds the token's source text or, for operators, the text that oper matches on;
        ''' numbers stay as text until an operation converts them.
        ''' </summary>
        Public Value As String = qi.gdo("")
        Public Type As TokenType = BASICResult.TokenType.Empty
        ''' <summary>
        ''' Child holds a bracket's contents, a function's arguments together with their Separator
        ''' tokens, or a Result's operands, left one first.
        ''' </summary>
        Public Child As New List(Of Token)

        ''' <summary>
        ''' _Parent gives the tag-reading code access to the owning BASICResult's IFD and tag
        ''' tables.
        ''' </summary>
        Private _Parent As BASICResult

        Public Sub New(Parent As BASICResult)
            Me._Parent = Parent
        End Sub

        Public Sub New(Value As String, Parent As BASICResult)
            Me.Value = Value
            Me._Parent = Parent
        End Sub

        ''' <summary>
        ''' Evaluation recurses down the tree; Number and String tokens return their text unchanged,
        ''' so callers convert with Val, CInt or CStr.
        ''' </summary>
        Public Function Result() As Object
            Select Case Me.Type
                Case TokenType.Function
                    Return Me.EvaluateFunction()
                Case TokenType.Result
                    Return Me.oper()
                Case TokenType.Bracket
                    ' Only the first child of a bracket is evaluated; the others are ignored.
                    Return Me.Child(0).Result
                Case TokenType.String, TokenType.Number
                    Return Me.Value
                Case TokenType.Separator
                    Return qi.gdo("")
                Case Else
                    Return Me.Value
            End Select
        End Function

        ''' <summary>Returns the type of the value of a token</summary>
        Private Function GetResultType(Item As Token) As TokenType
            ' Only String or Number is returned. For brackets and Result nodes, the first child
            ' that is a value decides, skipping separators, operators and bracket marks; if none
            ' decides, the end of the function gives String.
            Select Case Item.Type
                Case TokenType.String : Return TokenType.String
                Case TokenType.Number : Return TokenType.Number
                Case TokenType.Bracket, TokenType.Result
                    For i As Integer = 0 To Item.Child.Count - 1
                        Select Case Item.Child(i).Type
                            Case TokenType.Separator
                            Case TokenType.Operator
                            Case TokenType.BracketOpen
                            Case TokenType.BracketClose
                            Case TokenType.String : Return TokenType.String
                            Case TokenType.Number : Return TokenType.Number
                            Case TokenType.Function, TokenType.Bracket : Return Me.GetResultType(Item.Child(i))
                            Case TokenType.Result : Return Me.GetResultType(Item.Child(i))
                        End Select
                    Next
                Case TokenType.Function
                    ' Finding a function's type means running it, so a function used in a
                    ' comparison runs here and again when oper reads its value.
                    Dim res As Object = Item.Result()
                    ' Integer, Double, Single, UInteger, Short and UShort results count as Number;
                    ' String and every other type, Long and Boolean among them, count as String.
                    Select Case True
                        Case res.GetType().Equals(GetType(String)) : Return TokenType.String
                        Case res.GetType().Equals(GetType(Integer))
                        Case res.GetType().Equals(GetType(Double))
                        Case res.GetType().Equals(GetType(Single))
                        Case res.GetType().Equals(GetType(UInteger))
                        Case res.GetType().Equals(GetType(Short))
                        Case res.GetType().Equals(GetType(UShort))
                        Case Else : Return TokenType.String
                    End Select
                    Return TokenType.Number
            End Select
            Return TokenType.String
        End Function

        ''' <summary>Evaluate expression and returns value or sum of operation</summary>
        Private Function oper() As Object
            ' Any exception below is caught and returned as text holding the operator and the
            ' exception message, so a failed operation does not throw.
            Try
                Select Case Me.Value
                    ' Arithmetic cases read operands with Val, which takes the leading number in
                    ' the text and gives 0 if there is none; integer division uses CLng and \
                    ' instead.
                    Case qi.gdo("'") : Return CStr(Me.Child(0).Result) & CStr(Me.Child(1).Result)
                    Case qi.gdo(".") : Return Val(Me.Child(0).Result) / Val(Me.Child(1).Result)
                    Case qi.gdo("]") : Return CLng(Me.Child(0).Result) \ CLng(Me.Child(1).Result)
                    Case qi.gdo("+") : Return Val(Me.Child(0).Result) * Val(Me.Child(1).Result)
                    Case qi.gdo("*") : Return Val(Me.Child(0).Result) + Val(Me.Child(1).Result)
                    ' With one child, as Suchen leaves it when nothing stood on the left, this
                    ' case negates that operand.
                    Case qi.gdo(",") : If Me.Child.Count = 1 Then Return -Val(Me.Child(0).Result) Else Return Val(Me.Child(0).Result) - Val(Me.Child(1).Result)
                    Case qi.gdo("_") : Return Math.Pow(Val(Me.Child(0).Result), Val(Me.Child(1).Result))
                    Case qi.gdo("<")
                        ' Text comparison is used when either side is a String, and numeric
                        ' comparison with Val otherwise. Example: 10 and 9 compare as numbers when
                        ' both are Number tokens, but once either is a String they compare as
                        ' text, and "10" sorts before "9".
                        Dim type0 As TokenType = GetResultType(Me.Child(0))
                        Dim type1 As TokenType = GetResultType(Me.Child(1))
                        Select Case True
                            Case type0 = TokenType.String, type1 = TokenType.String : Return CStr(Me.Child(0).Result) = CStr(Me.Child(1).Result)
                            Case type0 = TokenType.Number, type1 = TokenType.Number : Return Val(Me.Child(0).Result) = Val(Me.Child(1).Result)
                            Case Else : Return CStr(Me.Child(0).Result) = CStr(Me.Child(1).Result)
                        End Select
                    Case qi.gdo("=")
                        Dim type0 As TokenType = GetResultType(Me.Child(0))
                        Dim type1 As TokenType = GetResultType(Me.Child(1))
                        Select Case True
                            Case type0 = TokenType.String, type1 = TokenType.String : Return CStr(Me.Child(0).Result) < CStr(Me.Child(1).Result)
                            Case type0 = TokenType.Number, type1 = TokenType.Number : Return Val(Me.Child(0).Result) < Val(Me.Child(1).Result)
                            Case Else : Return CStr(Me.Child(0).Result) < CStr(Me.Child(1).Result)
                        End Select
                    Case qi.gdo("?")
                        Dim type0 As TokenType = GetResultType(Me.Child(0))
                        Dim type1 As TokenType = GetResultType(Me.Child(1))
                        Select Case True
                            Case type0 = TokenType.String, type1 = TokenType.String : Return CStr(Me.Child(0).Result) > CStr(Me.Child(1).Result)
                            Case type0 = TokenType.Number, type1 = TokenType.Number : Return Val(Me.Child(0).Result) > Val(Me.Child(1).Result)
                            Case Else : Return CStr(Me.Child(0).Result) > CStr(Me.Child(1).Result)
                        End Select
                    Case qi.gdo(">Ŀ")
                        Dim type0 As TokenType = GetResultType(Me.Child(0))
                        Dim type1 As TokenType = GetResultType(Me.Child(1))
                        Select Case True
                            Case type0 = TokenType.String, type1 = TokenType.String : Return CStr(Me.Child(0).Result) <> CStr(Me.Child(1).Result)
                            Case type0 = TokenType.Number, type1 = TokenType.Number : Return Val(Me.Child(0).Result) <> Val(Me.Child(1).Result)
                            Case Else : Return CStr(Me.Child(0).Result) <> CStr(Me.Child(1).Result)
                        End Select
                    Case qi.gdo(">ļ")
                        Dim type0 As TokenType = GetResultType(Me.Child(0))
                        Dim type1 As TokenType = GetResultType(Me.Child(1))
                        Select Case True
                            Case type0 = TokenType.String, type1 = TokenType.String : Return CStr(Me.Child(0).Result) <= CStr(Me.Child(1).Result)
                            Case type0 = TokenType.Number, type1 = TokenType.Number : Return Val(Me.Child(0).Result) <= Val(Me.Child(1).Result)
                            Case Else : Return CStr(Me.Child(0).Result) <= CStr(Me.Child(1).Result)
                        End Select
                    Case qi.gdo("<ļ")
                        Dim type0 As TokenType = GetResultType(Me.Child(0))
                        Dim type1 As TokenType = GetResultType(Me.Child(1))
                        Select Case True
                            Case type0 = TokenType.String, type1 = TokenType.String : Return CStr(Me.Child(0).Result) >= CStr(Me.Child(1).Result)
                            Case type0 = TokenType.Number, type1 = TokenType.Number : Return Val(Me.Child(0).Result) >= Val(Me.Child(1).Result)
                            Case Else : Return CStr(Me.Child(0).Result) >= CStr(Me.Child(1).Result)
                        End Select

                        'bit mask
                    Case qi.gdo("BŌɅ") : Return CInt(Me.Child(0).Result) And CInt(Me.Child(1).Result)
                    ' These cases, like the one above, convert both operands with CInt, so
                    ' non-numeric text raises an error that the Catch turns into message text.
                    Case qi.gdo("Mœ") : Return CInt(Me.Child(0).Result) Or CInt(Me.Child(1).Result)
                    Case qi.gdo("[ōɓ") : Return CInt(Me.Child(0).Result) Xor CInt(Me.Child(1).Result)
                    Case qi.gdo("NōɅ") : Return CInt(Me.Child(0).Result) Mod CInt(Me.Child(1).Result)
                    ' An operator text with no case here returns an error text built from the
                    ' operator and _Resources(0), not a value.
                    Case Else : Return qi.gdo("'") & Me.Value & qi.gdo("8Ļ") & BASICResult._Resources(0) & qi.gdo("\")
                End Select
            Catch ex As Exception : Return qi.gdo("'") & Me.Value & qi.gdo("8Ļ") & ex.Message & qi.gdo("\") : End Try
        End Function

    End Class
#End Region

End Class
