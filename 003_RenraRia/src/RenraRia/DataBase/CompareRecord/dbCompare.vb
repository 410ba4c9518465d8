' Record filters that each check one field of a Record, chosen by FieldIndex, against a condition
' given to the constructor: empty or filled, compared with a date, or equal to an object. The
' constructors reject a negative index by throwing a dBASENativeException of type
' FieldIndex_OutOfBounds. An index past the end of the record is only met inside Test. Test
' catches every exception and returns False, so a record that cannot be read or converted just
' fails to match.
Namespace RenraRia.DataBase.CompareRecord

    Public Class CompareNothing
        Inherits Compare
        Protected _Operator As eOperator

        Public Sub New(ByVal FIndex As Integer, ByVal [Operator] As eOperator)
            Me.FieldIndex = FIndex
            ' FieldIndex is assigned before the check, so the exception's creator already holds
            ' the rejected index.
            If FIndex < 0 Then Throw New RenraRia.DataBase.dBASE.dBASENativeException("", DataBaseException.ExceptionType.FieldIndex_OutOfBounds, Me, "", "")
            _Operator = [Operator]
        End Sub
        ''' <summary>
        ''' Test the given data of the field
        ''' </summary>
        Public Overrides Function Test(ByVal Value As Record) As Boolean
            Try
                ' The six operators fold into two results: Equal, Greater, GreaterEqual and any
                ' unlisted value match an empty field, while NotEqual, Smaller and SmallerEqual
                ' match a filled one.
                Select Case _Operator
                    Case eOperator.Equal
                        Return Value(Me.FieldIndex) Is Nothing
                    Case eOperator.Greater
                        Return Value(Me.FieldIndex) Is Nothing
                    Case eOperator.GreaterEqual
                        Return Value(Me.FieldIndex) Is Nothing
                    Case eOperator.NotEqual
                        Return Value(Me.FieldIndex) IsNot Nothing
                    Case eOperator.Smaller
                        Return Value(Me.FieldIndex) IsNot Nothing
                    Case eOperator.SmallerEqual
                        Return Value(Me.FieldIndex) IsNot Nothing
                    Case Else
                        Return Value(Me.FieldIndex) Is Nothing
                End Select
            Catch ex As Exception
                ' Reached, for example, when FieldIndex is beyond the record's fields, so that
                ' record counts as no match.
                Return False
            End Try
        End Function

    End Class

    Public Class CompareDateTime
        Inherits Compare
        Protected _Compare As Date
        Protected _Operator As eOperator

        Public Sub New(ByVal FIndex As Integer, ByVal Compare As Date, ByVal [Operator] As eOperator)
            Me.FieldIndex = FIndex
            If FIndex < 0 Then Throw New RenraRia.DataBase.dBASE.dBASENativeException("", DataBaseException.ExceptionType.FieldIndex_OutOfBounds, Me, "", "")
            _Compare = Compare
            _Operator = [Operator]
        End Sub
        ''' <summary>
        ''' Test the given data of the field
        ''' </summary>
        Public Overrides Function Test(ByVal Value As Record) As Boolean
            Try
                ' The ordering cases pass the field value first, so Greater means the field is
                ' later than _Compare. For example, a field one day after _Compare makes Compare
                ' return a positive value, so Greater and GreaterEqual are True and Smaller is
                ' False. An unlisted operator acts as Equal.
                Select Case _Operator
                    Case eOperator.Equal
                        Return Date.Compare(_Compare, CDate(Value(Me.FieldIndex))) = 0
                    Case eOperator.Greater
                        Return Date.Compare(CDate(Value(Me.FieldIndex)), _Compare) > 0
                    Case eOperator.GreaterEqual
                        Return Date.Compare(CDate(Value(Me.FieldIndex)), _Compare) >= 0
                    Case eOperator.NotEqual
                        Return Date.Compare(_Compare, CDate(Value(Me.FieldIndex))) <> 0
                    Case eOperator.Smaller
                        Return Date.Compare(CDate(Value(Me.FieldIndex)), _Compare) < 0
                    Case eOperator.SmallerEqual
                        Return Date.Compare(CDate(Value(Me.FieldIndex)), _Compare) <= 0
                    Case Else
                        Return Date.Compare(_Compare, CDate(Value(Me.FieldIndex))) = 0
                End Select
            Catch ex As Exception
                ' A value that CDate cannot convert fails every operator, NotEqual included.
                Return False
            End Try
        End Function

    End Class

    Public Class CompareObject
        Inherits Compare
        Protected _Compare As Object

        Public Sub New(ByVal FIndex As Integer, ByVal Compare As Object)
            Me.FieldIndex = FIndex
            If FIndex < 0 Then Throw New RenraRia.DataBase.dBASE.dBASENativeException("", DataBaseException.ExceptionType.FieldIndex_OutOfBounds, Me, "", "")
            _Compare = Compare
        End Sub

        ''' <summary>
        ''' Test the given data of the field
        ''' </summary>
        Public Overrides Function Test(ByVal Value As Record) As Boolean
            Try
                ' Only equality is tested, through _Compare's own Equals. A Nothing _Compare
                ' throws here and is caught, so it never matches, not even an empty field.
                Return _Compare.Equals(Value(Me.FieldIndex))
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
