' Record filters: each subclass holds a field index, a constant of its type and an eOperator, and
' Test reads Rec.Value(FieldIndex), converts it to that type and compares it with the constant.
' Every Test catches any exception and returns False, so a record whose field is missing,
' unconvertible or out of range simply does not match instead of stopping a scan. All four
' constructors reject a negative field index, so a built instance always points at index zero or
' above.
Option Strict On
Option Explicit On
Imports RenraRia.DataBase.dBASE

Namespace RenraRia.DataBase.CompareRecord

    ''' <summary>
    ''' Callers hold filters through this base type and call Test once per record, without knowing
    ''' which value type is compared.
    ''' </summary>
    Public MustInherit Class Compare

        ''' <summary>
        ''' Stays -1 only on an instance that skips the constructor checks below.
        ''' </summary>
        Public FieldIndex As Integer = -1


        ''' <summary>
        ''' Returns True when the record satisfies the condition; the shown overrides never throw
        ''' from here.
        ''' </summary>
        Public MustOverride Function Test(ByVal Rec As Record) As Boolean
    End Class

    Public Class CompareString
        Inherits Compare

        Protected _CompareString As String
        ''' <summary>
        ''' Despite its name this holds a full StringComparison mode, such as Ordinal or
        ''' OrdinalIgnoreCase, passed straight to the framework calls.
        ''' </summary>
        Protected _CaseSensitive As StringComparison
        Protected _Operator As eOperator

        Public Sub New(ByVal FieldIndex As Integer, ByVal CompareString As String, ByVal CaseSensitive As StringComparison, ByVal [operator] As eOperator)
            Me.FieldIndex = FieldIndex
            ' FieldIndex is assigned before this check, so the thrown exception's creator already
            ' carries the rejected index.
            If FieldIndex < 0 Then Throw New dBASENativeException("FieldIndex must be > = 0", DataBaseException.ExceptionType.FieldIndex_NotInitialized, Me, "String", "New")
            Me._CompareString = CompareString
            ' In VB a string compared with Nothing is also equal to "", so both null and empty
            ' input end up stored as "".
            If Me._CompareString = Nothing Then Me._CompareString = ""
            Me._CaseSensitive = CaseSensitive
            Me._Operator = [operator]
        End Sub

        ''' <summary>
        ''' For every operator except Equal, the field value is the left operand, so Greater means
        ''' field value &gt; constant; "b" tested against "a" with Greater gives True.
        ''' </summary>
        Public Overrides Function Test(Rec As Record) As Boolean
            Try
                Select Case Me._Operator
                    Case eOperator.Equal
                        ' CStr of a DBNull field throws, which the Catch turns into False; a
                        ' Nothing field gives Nothing, which never equals the stored non-null
                        ' string.
                        Return String.Equals(Me._CompareString, CStr(Rec.Value(Me.FieldIndex)), Me._CaseSensitive)
                    Case eOperator.Greater
                        Return String.Compare(CStr(Rec.Value(Me.FieldIndex)), Me._CompareString, Me._CaseSensitive) > 0
                    Case eOperator.GreaterEqual
                        Return String.Compare(CStr(Rec.Value(Me.FieldIndex)), Me._CompareString, Me._CaseSensitive) >= 0
                    Case eOperator.NotEqual
                        Return String.Compare(CStr(Rec.Value(Me.FieldIndex)), Me._CompareString, Me._CaseSensitive) <> 0
                    Case eOperator.Smaller
                        Return String.Compare(CStr(Rec.Value(Me.FieldIndex)), Me._CompareString, Me._CaseSensitive) < 0
                    Case eOperator.SmallerEqual
                        Return String.Compare(CStr(Rec.Value(Me.FieldIndex)), Me._CompareString, Me._CaseSensitive) <= 0
                    ' An operator outside the six handled cases behaves like Equal.
                    Case Else
                        Return String.Equals(Me._CompareString, CStr(Rec.Value(Me.FieldIndex)), Me._CaseSensitive)
                End Select
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

    Public Class CompareInteger
        Inherits Compare

        Protected _Compare As Integer
        Protected _Operator As eOperator

        ''' <summary>
        ''' Same rule as the other constructors: a negative index throws before the comparison
        ''' settings are stored.
        ''' </summary>
        Public Sub New(ByVal FieldIndex As Integer, ByVal Compare As Integer, ByVal [operator] As eOperator)
            Me.FieldIndex = FieldIndex
            If FieldIndex < 0 Then Throw New dBASENativeException("FieldIndex must be > = 0", DataBaseException.ExceptionType.FieldIndex_NotInitialized, Me, "", "New")
            Me._Compare = Compare
            Me._Operator = [operator]
        End Sub

        Public Overrides Function Test(Rec As Record) As Boolean
            Try
                Select Case Me._Operator
                    Case eOperator.Equal
                        ' CInt rounds fractional values to even and parses numeric strings, so a
                        ' field of 2.5 becomes 2 and matches a constant of 2; values beyond Int32
                        ' overflow and give False.
                        Return Me._Compare = CInt(Rec.Value(Me.FieldIndex))
                    Case eOperator.Greater
                        Return CInt(Rec.Value(Me.FieldIndex)) > Me._Compare
                    Case eOperator.GreaterEqual
                        Return CInt(Rec.Value(Me.FieldIndex)) >= Me._Compare
                    Case eOperator.NotEqual
                        Return Me._Compare <> CInt(Rec.Value(Me.FieldIndex))
                    Case eOperator.Smaller
                        Return CInt(Rec.Value(Me.FieldIndex)) < Me._Compare
                    Case eOperator.SmallerEqual
                        Return CInt(Rec.Value(Me.FieldIndex)) <= Me._Compare
                    Case Else
                        Return Me._Compare = CInt(Rec.Value(Me.FieldIndex))
                End Select
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

    Public Class CompareDouble
        Inherits Compare

        Protected _Compare As Double
        Protected _Operator As eOperator

        ''' <summary>
        ''' Stores the constant as given; equality below is exact, so values differing only in
        ''' rounding do not match.
        ''' </summary>
        Public Sub New(ByVal FieldIndex As Integer, ByVal Compare As Double, ByVal [operator] As eOperator)
            Me.FieldIndex = FieldIndex
            If FieldIndex < 0 Then Throw New dBASENativeException("FieldIndex must be > = 0", DataBaseException.ExceptionType.FieldIndex_NotInitialized, Me, "", "New")
            Me._Compare = Compare
            Me._Operator = [operator]
        End Sub

        Public Overrides Function Test(Rec As Record) As Boolean
            Try
                Select Case Me._Operator
                    Case eOperator.Equal
                        ' CDbl also parses numeric strings such as "3.5"; a non-numeric string
                        ' throws and the result is False.
                        Return Me._Compare = CDbl(Rec.Value(Me.FieldIndex))
                    Case eOperator.Greater
                        Return CDbl(Rec.Value(Me.FieldIndex)) > Me._Compare
                    Case eOperator.GreaterEqual
                        Return CDbl(Rec.Value(Me.FieldIndex)) >= Me._Compare
                    Case eOperator.NotEqual
                        Return Me._Compare <> CDbl(Rec.Value(Me.FieldIndex))
                    Case eOperator.Smaller
                        Return CDbl(Rec.Value(Me.FieldIndex)) < Me._Compare
                    Case eOperator.SmallerEqual
                        Return CDbl(Rec.Value(Me.FieldIndex)) <= Me._Compare
                    Case Else
                        Return Me._Compare = CDbl(Rec.Value(Me.FieldIndex))
                End Select
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

    Public Class CompareBoolean
        Inherits Compare

        Protected _Compare As Boolean
        Protected _Operator As eOperator

        ''' <summary>
        ''' Only Equal and NotEqual have an obvious meaning for Boolean fields; the ordering
        ''' operators follow VB's Boolean comparison.
        ''' </summary>
        Public Sub New(ByVal FieldIndex As Integer, ByVal Compare As Boolean, ByVal [operator] As eOperator)
            Me.FieldIndex = FieldIndex
            If FieldIndex < 0 Then Throw New dBASENativeException("FieldIndex must be > = 0", DataBaseException.ExceptionType.FieldIndex_NotInitialized, Me, "", "New")
            Me._Compare = Compare
            Me._Operator = [operator]
        End Sub

        Public Overrides Function Test(Rec As Record) As Boolean
            Try
                Select Case Me._Operator
                    Case eOperator.Equal
                        Return Me._Compare = CBool(Rec.Value(Me.FieldIndex))
                    Case eOperator.Greater
                        ' Here the constant is the left operand, unlike the other classes; VB
                        ' orders True below False, so a constant False with a field True gives
                        ' True.
                        Return Me._Compare > CBool(Rec.Value(Me.FieldIndex))
                    Case eOperator.GreaterEqual
                        Return Me._Compare >= CBool(Rec.Value(Me.FieldIndex))
                    Case eOperator.NotEqual
                        Return Me._Compare <> CBool(Rec.Value(Me.FieldIndex))
                    Case eOperator.Smaller
                        Return Me._Compare < CBool(Rec.Value(Me.FieldIndex))
                    Case eOperator.SmallerEqual
                        Return Me._Compare <= CBool(Rec.Value(Me.FieldIndex))
                    Case Else
                        Return Me._Compare = CBool(Rec.Value(Me.FieldIndex))
                End Select
            Catch ex As Exception
                ' Covers DBNull or unconvertible field values as well as bad indexes.
                Return False
            End Try
        End Function

    End Class
End Namespace
