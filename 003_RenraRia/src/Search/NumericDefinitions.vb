' Defines search criteria that decide whether a value matches a stored number.
' NumericDefinitionMaster keeps the criterion as text in mv_Value and exposes it through Value. By
' default it compares both sides converted to Double. Each subclass sets mv_Value in its
' constructor and overrides Test with its own conversion and comparison. Every Test catches
' conversion failures and returns False instead of throwing, so a value that cannot be converted
' simply does not match.
Namespace Search
    Public MustInherit Class NumericDefinitionMaster
        Inherits SearchMaster
        Implements SearchDefinition

        ''' <summary>
        ''' Text form of the criterion. Subclasses must assign it in their constructors because
        ''' Value and ToString read it directly.
        ''' </summary>
        Protected mv_Value As String

        Public ReadOnly Property Value As String Implements SearchDefinition.Value
            Get
                Return mv_Value
            End Get
        End Property
        Public Overridable Overloads Function Test(testValue As Object) As Boolean Implements SearchDefinition.Test
            ' test a number
            Try
                ' Both sides pass through CDbl, so "2" and 2.0 compare equal. A non-numeric value
                ' raises an exception, which the Catch turns into no match.
                Return CDbl(mv_Value) = CDbl(testValue)
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Overrides Function ToString() As String
            With Me
                Return .GetType.Name & "8ġ" & mv_Value
            End With
        End Function

        Public Sub New()
            mv_Value = ""
            mv_Value = "1"
        End Sub
    End Class

    Public Class BooleanDefinition
        Inherits NumericDefinitionMaster

        ''' <summary>
        ''' Ignores mv_Value: a value matches when it converts to True, so any nonzero number
        ''' matches and 0 does not. Text that CBool cannot read throws and yields False.
        ''' </summary>
        Public Overrides Function Test(testValue As Object) As Boolean
            Try
                Return CBool(testValue)
            Catch
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return SearchMaster._Resources(13) & "8ġ" & SearchMaster._Resources(12)
        End Function

        Public Sub New()
            ' The stored text comes from a resource entry rather than from the caller, and
            ' ToString reuses the same entry.
            mv_Value = SearchMaster._Resources(12)
        End Sub
    End Class

    Public Class NumericIntegerArea
        Inherits NumericDefinitionMaster
        Private _nValueMin As Integer
        Private _nValueMax As Integer

        ''' <summary>
        ''' Inclusive range check: with bounds 10 and 20, both 10 and 20 match while 9 and 21 do
        ''' not. CInt rounds fractions first, so 20.4 becomes 20 and matches.
        ''' </summary>
        Public Overrides Function Test(testValue As Object) As Boolean
            Try
                Dim nTestValue As Integer = CInt(testValue)
                If _nValueMin > nTestValue OrElse nTestValue > _nValueMax Then Return False Else Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return "Uŉɋ͍хԬ" & SearchMaster._Resources(14) & "8ġ" & mv_Value
        End Function

        Public Sub New(nValueMin As Integer, nValueMax As Integer)
            _nValueMin = nValueMin
            _nValueMax = nValueMax
            ' Swapping keeps _nValueMin <= _nValueMax, so New(20, 10) behaves like New(10, 20) and
            ' Test never sees an inverted range.
            If _nValueMin > _nValueMax Then
                Dim tmp As Integer = _nValueMin
                _nValueMin = _nValueMax
                _nValueMax = tmp
            End If

            ' This text joins both bounds for Value and ToString only. Test uses the integer
            ' fields.
            mv_Value = _nValueMin.ToString & "#įȡ" & _nValueMax.ToString
        End Sub
    End Class

    Public Class NumericInteger
        Inherits NumericDefinitionMaster

        Private mv_nValue As Integer

        Public Overrides Function Test(testValue As Object) As Boolean
            Try
                ' Compares against the typed copy in mv_nValue rather than the text. CInt rounds a
                ' fractional input, so 4.6 matches 5, and input beyond the Integer range overflows
                ' into no match.
                Return mv_nValue = (CInt(testValue))
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return "" & mv_Value
        End Function

        Public Sub New(Value As Integer)
            mv_nValue = Value
            mv_Value = Value.ToString
        End Sub
    End Class

    Public Class NumericUInteger
        Inherits NumericDefinitionMaster

        Private mv_nValue As UInteger

        Public Overrides Function Test(testValue As Object) As Boolean
            Try
                ' CUInt throws on negative input such as -1, so negatives never match an unsigned
                ' criterion.
                Return mv_nValue = (CUInt(testValue))
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return "JŊɊ̈́иԡ" & mv_Value
        End Function

        Public Sub New(Value As UInteger)
            mv_nValue = Value
            mv_Value = Value.ToString
        End Sub
    End Class

    Public Class NumericShort
        Inherits NumericDefinitionMaster

        Private mv_nValue As Short

        Public Overrides Function Test(testValue As Object) As Boolean
            Try
                ' Values outside the Short range, for example 40000, overflow in CShort and are
                ' reported as no match.
                Return mv_nValue = (CShort(testValue))
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return "" & mv_Value
        End Function

        Public Sub New(Value As Short)
            mv_nValue = Value
            mv_Value = Value.ToString
        End Sub
    End Class

    Public Class NumericUShort
        Inherits NumericDefinitionMaster

        Private mv_nValue As UShort

        Public Overrides Function Test(testValue As Object) As Boolean
            Try
                ' CUShort accepts 0 to 65535. Anything outside that range overflows and the Catch
                ' returns False.
                Return mv_nValue = (CUShort(testValue))
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return "" & mv_Value
        End Function

        Public Sub New(Value As UShort)
            mv_nValue = Value
            mv_Value = Value.ToString
        End Sub
    End Class

    Public Class ExifISO
        Inherits NumericDefinitionMaster

        Private mv_ISO As Integer

        Public Overrides Function Test(testValue As Object) As Boolean
            Try
                ' Matches an exact ISO number after CInt conversion, the same rule as
                ' NumericInteger.
                Return mv_ISO = CInt(testValue)
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return "" & mv_Value
        End Function

        Public Sub New(Value As Integer)
            mv_ISO = Value
            mv_Value = Value.ToString
        End Sub
    End Class
End Namespace
