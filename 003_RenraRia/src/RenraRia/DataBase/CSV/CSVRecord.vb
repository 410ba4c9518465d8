' A CSV row that keeps its field values in an object array matched by index to a FieldSet. Setters
' check each value with the field's TestValueType before storing it, and mark the row dirty only
' when they store it. ValidateValues turns string values read from text into each field's declared
' type. Clone copies the row and clones each value that supports it. _FieldSet, _Position,
' _IsDeleted and _Dirty are not declared here, so they come from the base Record and are shared
' with it.
Imports RenraRia.DataBase.CSV.CSVTable
Imports System.Globalization

Namespace RenraRia.DataBase.CSV
    Public Class CSVRecord
        Inherits Record

        ''' <summary>
        ''' Entry i belongs to _FieldSet(i); ValidateValues reads it up to _FieldSet.Count - 1, so
        ''' it must be at least that long.
        ''' </summary>
        Protected _Values As Object()
#Disable Warning IDE1006 ' Naming Styles
        ''' <summary>
        ''' Only Clone uses this constructor, through an object initializer that fills the fields
        ''' right after.
        ''' </summary>
        Private Sub New()
#Enable Warning IDE1006 ' Naming Styles

        End Sub
        Public Sub New(ByVal FieldSet As FieldSet, ByVal Values As Object(), ByVal Position As Long)

            _FieldSet = FieldSet
            ' The caller's array is kept, not copied, so later writes through the setters show up
            ' in that array too.
            _Values = Values
            _Position = Position

        End Sub

        Default Public Overrides Property Value(ByVal Index As Integer) As Object
            Get
                ' Index -1 gives Nothing; any other out-of-range index throws from the array
                ' access.
                If Index <> -1 Then Return _Values(Index)

                Return Nothing
            End Get
            Set(ByVal Value As Object)
                Dim fld As CSVField = _FieldSet.Item(Index)
                ' A rejected value is dropped silently: no exception, and the row stays clean.
                If Not fld.TestValueType(Value) Then Return

                _Values.SetValue(Value, Index)
                _Dirty = True

            End Set
        End Property

        Default Public Overrides Property Value(ByVal FieldName As String) As Object
            Get
                Dim idx As Integer = _FieldSet.IndexOf(FieldName)
                If idx <> -1 Then Return _Values(idx)

                Return Nothing
            End Get
            Set(ByVal Value As Object)
                Dim idx As Integer = _FieldSet.IndexOf(FieldName)
                ' An unknown field name is ignored on set, just as the getter returns Nothing for
                ' it.
                If idx = -1 Then Return

                Dim fld As CSVField = _FieldSet.Item(idx)
                If Not fld.TestValueType(Value) Then Return
                _Values(idx) = Value
                _Dirty = True

            End Set
        End Property

        ''' <summary>
        ''' It returns False at the first failure, but fields converted before it stay converted, so
        ''' a False result can leave the row partly fixed.
        ''' </summary>
        Public Function ValidateValues() As Boolean   ' Nice TEMPORARY tool to fix .CSV file *IF* edited manually and 'broken' !!!!

            ' *NOTE* Only handles 'int', 'long', 'decimal', 'datetime' & 'bool'

            If _FieldSet Is Nothing Then Return False

            For i As Integer = 0 To _FieldSet.Count - 1
                Dim fldval As Object = _Values(i),
                    fld As CSVField = TryCast(_FieldSet(i), CSVField)

                If fld Is Nothing Then Return False

                If fldval.GetType Is fld.ValueType Then Continue For ' The value is already correct type

                ' A value that is neither the declared type nor a string is left as it is and does
                ' not fail.
                If fldval.GetType Is GetType(String) Then
                    ' Type '!= fldval'. Test if string can be parsed to correct type:
                    Select Case fld.ValueType()
                        Case GetType(Integer)
                            Dim iv As Integer
                            If Integer.TryParse(fldval.ToString(), iv) Then
                                _Values(i) = iv
                                Continue For
                            End If
                            Return False ' Failed to parse the value to correct type
                        Case GetType(Long)
                            Dim lv As Long
                            If Long.TryParse(fldval.ToString(), lv) Then
                                _Values(i) = lv
                                Continue For
                            End If
                            Return False
                        Case GetType(Decimal)
                            Dim dv As Decimal
                            If fld.FormatProvider Is Nothing Then
                                If Decimal.TryParse(fldval.ToString(), dv) Then
                                    _Values(i) = dv
                                    Continue For
                                End If
                                Return False
                            Else
                                ' Only a sign, a decimal point and thousands separators are
                                ' allowed, so "-1,234.50" with an invariant provider gives
                                ' -1234.50, while " 5" fails because surrounding white space is
                                ' not allowed.
                                If Decimal.TryParse(fldval.ToString(), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands, fld.FormatProvider, dv) Then
                                    _Values(i) = dv
                                    Continue For
                                End If
                                Return False
                            End If
                        Case GetType(DateTime)
                            Try
                                ' Success needs no Continue For, because nothing runs after the
                                ' Select in this loop.
                                _Values(i) = CDate(_Values(i))
                            Catch ex As Exception
                                Return False
                            End Try
                        Case GetType(Boolean)
                            Select fldval.ToString().ToLower()
                                Case "1", "true"
                                    _Values(i) = True
                                    Continue For
                                Case "0", "false", vbNullString
                                    _Values(i) = False
                                    Continue For
                            End Select
                            Return False
                        ' A declared type other than these five fails whenever the value is still
                        ' a string.
                        Case Else
                            Return False
                    End Select
                End If

            Next

            Return True

        End Function

        Public Function Clone() As CSVRecord

            Dim val As Object(),
                rcd As CSVRecord
            ' The clone shares the same FieldSet object as the original; only the values array is
            ' new.
            rcd = New CSVRecord With {
                ._FieldSet = _FieldSet,
                ._Position = _Position,
                ._IsDeleted = _IsDeleted,
                ._Dirty = _Dirty}

            ReDim val(_Values.GetUpperBound(0))

            For i As Integer = 0 To _Values.GetUpperBound(0)
                ' A value that implements ICloneable gets its own Clone result; any other value is
                ' copied into the new array as it is.
                Dim clbl As ICloneable = TryCast(_Values.GetValue(i), ICloneable)
                If clbl Is Nothing Then
                    val.SetValue(_Values.GetValue(i), i)
                Else
                    val.SetValue(clbl.Clone, i)
                End If
            Next

            rcd._Values = val

            Return rcd

        End Function

    End Class

End Namespace
