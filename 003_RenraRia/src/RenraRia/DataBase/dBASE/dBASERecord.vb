Option Strict On
Option Explicit On

Namespace RenraRia.DataBase.dBASE
    ''' <summary>
    ''' Record whose field values live in one raw byte buffer; every read and write goes through the
    ''' matching Field of _FieldSet.
    ''' </summary>
    Public Class dBASERecord
        Inherits Record

        Protected _RAW() As Byte

        ''' <summary>
        ''' Data is kept by reference, not copied, so writes through Value change the caller's
        ''' array, and later changes by the caller show up in reads.
        ''' </summary>
        Public Sub New(FieldDefinitions As FieldSet, Data() As Byte, RecordPosition As Long, Optional Deleted As Boolean = False)
            _FieldSet = FieldDefinitions
            _RAW = Data
            _Position = RecordPosition
            _IsDeleted = Deleted
        End Sub

        Default Public Overrides Property Value(ByVal index As Integer) As Object
            Get
                ' Unlike the name lookup, there is no guard here, so whatever _FieldSet does with
                ' a bad index reaches the caller.
                Return _FieldSet(index).Read(_RAW)
            End Get
            Set(value As Object)
                _FieldSet(index).Write(_RAW, value)
                ' The dirty flag is set before the optional flush; with FlushImmediatly off, the
                ' write stays only in _RAW until Flush is called.
                _Dirty = True
                If _FieldSet.FlushImmediatly Then Flush()
            End Set
        End Property

        Default Public Overrides Property Value(ByVal FieldName As String) As Object
            Get
                Dim fld As Field = _FieldSet(FieldName)
                If fld Is Nothing Then
                    ' An unknown field name yields Nothing rather than an exception.
                    Return Nothing
                Else
                    Return fld.Read(_RAW)
                End If
            End Get
            Set(value As Object)
                Dim fld As Field = _FieldSet(FieldName)
                If fld Is Nothing Then
                    ' An unknown field name is ignored: nothing is written and the record is not
                    ' marked dirty.
                    Exit Property
                Else
                    fld.Write(_RAW, value)
                    _Dirty = True
                    If _FieldSet.FlushImmediatly Then Flush()
                End If
            End Set
        End Property

        '  public

        Public Overrides Function ValueExt(ByVal FieldName As String, ByVal DefaultValue As String) As String
            ' Every ValueExt overload follows the same rule: an unknown field, Nothing, an
            ' unconvertible value or any exception gives DefaultValue, so none of them throws.
            Dim _FieldInfo As Field
            Dim FieldValue As Object
            Dim StringVal As String

            Try
                ' Get field info from field name.
                _FieldInfo = _FieldSet(FieldName)
                If _FieldInfo Is Nothing Then
                    Return DefaultValue
                Else
                    ' Read data from disk/memory.
                    FieldValue = _FieldInfo.Read(_RAW)
                    If FieldValue Is Nothing Then
                        Return DefaultValue
                    Else
                        ' Try to convert value to requested type.
                        StringVal = CStr(FieldValue)
                        ' Whitespace-only text counts as missing, but text with content is
                        ' returned untrimmed, so "  ab " comes back as is.
                        Select Case String.IsNullOrWhiteSpace(StringVal.ToString)
                            Case True
                                Return DefaultValue
                            Case Else
                                Return StringVal.ToString
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid field name, return default value.
                Return DefaultValue
            End Try
        End Function

        ''' <summary>
        ''' A string result is never parsed and always gives the default. Any other non-Date value
        ''' fails DirectCast, lands in the Catch and also gives the default.
        ''' </summary>
        Public Overrides Function ValueExt(ByVal FieldName As String, ByVal DefaultValue As Date) As Date
            Dim _FieldInfo As Field
            Dim FieldValue As Object
            Dim DateVal As Date

            Try
                ' Get field info from field name.
                _FieldInfo = _FieldSet(FieldName)
                If _FieldInfo Is Nothing Then
                    Return DefaultValue
                Else
                    ' Read data from disk/memory.
                    FieldValue = _FieldInfo.Read(_RAW)
                    If FieldValue Is Nothing Then
                        Return DefaultValue
                    Else
                        ' Try to convert value to requested type.
                        Select Case TypeOf FieldValue Is String
                            Case True
                                Return DefaultValue
                            Case Else
                                ' Only the date part is kept, so a stored time of 14:30 comes back
                                ' as midnight.
                                DateVal = DirectCast(FieldValue, Date)
                                Return DateVal.Date
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid field name, return default value.
                Return DefaultValue
            End Try
        End Function

        ''' <summary>
        ''' CLng rounds half to even, so 2.5 gives 2 and 3.5 gives 4. Values beyond the Long range
        ''' throw and fall back to the default.
        ''' </summary>
        Public Overrides Function ValueExt(ByVal FieldName As String, ByVal DefaultValue As Long) As Long
            Dim _FieldInfo As Field
            Dim FieldValue As Object

            Try
                ' Get field info from field name.
                _FieldInfo = _FieldSet(FieldName)
                If _FieldInfo Is Nothing Then
                    Return DefaultValue
                Else
                    ' Read data from disk/memory.
                    FieldValue = _FieldInfo.Read(_RAW)
                    If FieldValue Is Nothing Then
                        Return DefaultValue
                    Else
                        ' Try to convert value to requested type.
                        Select Case IsNumeric(FieldValue)
                            Case True
                                Return CLng(FieldValue)
                            Case Else
                                Return DefaultValue
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid field name, return default value.
                Return DefaultValue
            End Try
        End Function

        ''' <summary>
        ''' A negative number or one above UInteger.MaxValue makes CUInt throw, so "-1" returns the
        ''' default rather than wrapping round.
        ''' </summary>
        Public Overrides Function ValueExt(ByVal FieldName As String, ByVal DefaultValue As UInt32) As UInteger
            Dim _FieldInfo As Field
            Dim FieldValue As Object

            Try
                ' Get field info from field name.
                _FieldInfo = _FieldSet(FieldName)
                If _FieldInfo Is Nothing Then
                    Return DefaultValue
                Else
                    ' Read data from disk/memory.
                    FieldValue = _FieldInfo.Read(_RAW)
                    If FieldValue Is Nothing Then
                        Return DefaultValue
                    Else
                        ' Try to convert value to requested type.
                        Select Case IsNumeric(FieldValue)
                            Case True
                                Return CUInt(FieldValue)
                            Case Else
                                Return DefaultValue
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid field name, return default value.
                Return DefaultValue
            End Try
        End Function

        ''' <summary>
        ''' Values outside the Integer range, such as 3000000000, overflow and return the default.
        ''' Fractions round half to even.
        ''' </summary>
        Public Overrides Function ValueExt(ByVal FieldName As String, ByVal DefaultValue As Integer) As Integer
            Dim _FieldInfo As Field
            Dim FieldValue As Object

            Try
                ' Get field info from field name.
                _FieldInfo = _FieldSet(FieldName)
                If _FieldInfo Is Nothing Then
                    Return DefaultValue
                Else
                    ' Read data from disk/memory.
                    FieldValue = _FieldInfo.Read(_RAW)
                    If FieldValue Is Nothing Then
                        Return DefaultValue
                    Else
                        ' Try to convert value to requested type.
                        Select Case IsNumeric(FieldValue)
                            Case True
                                Return CInt(FieldValue)
                            Case Else
                                Return DefaultValue
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid field name, return default value.
                Return DefaultValue
            End Try
        End Function

        ''' <summary>
        ''' IsNumeric and CDbl both read strings with the current culture's decimal separator, so
        ''' "1,5" and "1.5" can give different results on different machines.
        ''' </summary>
        Public Overrides Function ValueExt(ByVal FieldName As String, ByVal DefaultValue As Double) As Double
            Dim _FieldInfo As Field
            Dim FieldValue As Object

            Try
                ' Get field info from field name.
                _FieldInfo = _FieldSet(FieldName)
                If _FieldInfo Is Nothing Then
                    Return DefaultValue
                Else
                    ' Read data from disk/memory.
                    FieldValue = _FieldInfo.Read(_RAW)
                    If FieldValue Is Nothing Then
                        Return DefaultValue
                    Else
                        ' Try to convert value to requested type.
                        Select Case IsNumeric(FieldValue)
                            Case True
                                Return CDbl(FieldValue)
                            Case Else
                                Return DefaultValue
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid field name, return default value.
                Return DefaultValue
            End Try
        End Function

        ''' <summary>
        ''' There is no IsNumeric check. Numbers map zero to False and anything else to True, while
        ''' a string that is neither True/False nor a number throws and returns the default.
        ''' </summary>
        Public Overrides Function ValueExt(ByVal FieldName As String, ByVal DefaultValue As Boolean) As Boolean
            Dim _FieldInfo As Field
            Dim FieldValue As Object

            Try
                ' Get field info from field name.
                _FieldInfo = _FieldSet(FieldName)
                If _FieldInfo Is Nothing Then
                    Return DefaultValue
                Else
                    ' Read data from disk/memory.
                    FieldValue = _FieldInfo.Read(_RAW)
                    If FieldValue Is Nothing Then
                        Return DefaultValue
                    Else
                        ' Try to convert value to requested type.
                        Return CBool(FieldValue)
                    End If
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid field name, return default value.
                Return DefaultValue
            End Try
        End Function

        ''' <summary>
        ''' Only Checked or UnChecked come from the data. Any other state can only come back as the
        ''' default, and the same CBool rules as the Boolean overload apply.
        ''' </summary>
        Public Overrides Function ValueExt(ByVal FieldName As String, ByVal DefaultValue As Record.CheckState) As Record.CheckState
            Dim _FieldInfo As Field
            Dim FieldValue As Object

            Try
                ' Get field info from field name.
                _FieldInfo = _FieldSet(FieldName)
                If _FieldInfo Is Nothing Then
                    Return DefaultValue
                Else
                    ' Read data from disk/memory.
                    FieldValue = _FieldInfo.Read(_RAW)
                    If FieldValue Is Nothing Then
                        Return DefaultValue
                    Else
                        ' Try to convert value to requested type.
                        Select Case CBool(FieldValue)
                            Case True
                                Return Record.CheckState.Checked
                            Case Else
                                Return Record.CheckState.UnChecked
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid field name, return default value.
                Return DefaultValue
            End Try
        End Function

        '  by index

        Public Overrides Function ValueExt(ByVal Index As Integer, ByVal DefaultValue As String) As String
            ' Same rules as the name overloads; here an out-of-range index is also caught and
            ' gives the default.
            Dim FieldValue As Object
            Dim StringVal As String

            Try
                ' Read data from disk/memory.
                FieldValue = _FieldSet(Index).Read(_RAW)
                If FieldValue Is Nothing Then
                    Return DefaultValue
                Else
                    ' Try to convert value to requested type.
                    StringVal = CStr(FieldValue)
                    ' Whitespace-only counts as missing; other text is returned untrimmed.
                    Select Case String.IsNullOrWhiteSpace(StringVal.ToString)
                        Case True
                            Return DefaultValue
                        Case Else
                            Return StringVal.ToString
                    End Select
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid index, return default value.
                Return DefaultValue
            End Try
        End Function

        Public Overrides Function ValueExt(ByVal Index As Integer, ByVal DefaultValue As DateTime) As DateTime
            Dim FieldValue As Object
            Dim DateVal As Date

            Try
                ' Read data from disk/memory.
                FieldValue = _FieldSet(Index).Read(_RAW)
                If FieldValue Is Nothing Then
                    Return DefaultValue
                Else
                    ' Try to convert value to requested type.
                    Select Case TypeOf FieldValue Is String
                        Case True
                            Return DefaultValue
                        Case Else
                            ' Strings give the default, as does any non-Date value through the
                            ' Catch. The time of day is dropped.
                            DateVal = DirectCast(FieldValue, Date)
                            Return DateVal.Date
                    End Select
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid index, return default value.
                Return DefaultValue
            End Try
        End Function

        Public Overrides Function ValueExt(ByVal Index As Integer, ByVal DefaultValue As Int64) As Int64
            Dim FieldValue As Object

            Try
                ' Read data from disk/memory.
                FieldValue = _FieldSet(Index).Read(_RAW)
                If FieldValue Is Nothing Then
                    Return DefaultValue
                Else
                    ' Try to convert value to requested type.
                    Select Case IsNumeric(FieldValue)
                        Case True
                            ' Half-to-even rounding applies, and an overflow gives the default.
                            Return CLng(FieldValue)
                        Case Else
                            Return DefaultValue
                    End Select
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid index, return default value.
                Return DefaultValue
            End Try
        End Function

        Public Overrides Function ValueExt(ByVal Index As Integer, ByVal DefaultValue As UInt32) As UInt32
            Dim FieldValue As Object

            Try
                ' Read data from disk/memory.
                FieldValue = _FieldSet(Index).Read(_RAW)
                If FieldValue Is Nothing Then
                    Return DefaultValue
                Else
                    ' Try to convert value to requested type.
                    Select Case IsNumeric(FieldValue)
                        Case True
                            ' Negative values make CUInt throw, so they return the default.
                            Return CUInt(FieldValue)
                        Case Else
                            Return DefaultValue
                    End Select
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid index, return default value.
                Return DefaultValue
            End Try
        End Function

        Public Overrides Function ValueExt(ByVal Index As Integer, ByVal DefaultValue As Integer) As Int32
            Dim FieldValue As Object

            Try
                ' Read data from disk/memory.
                FieldValue = _FieldSet(Index).Read(_RAW)
                If FieldValue Is Nothing Then
                    Return DefaultValue
                Else
                    ' Try to convert value to requested type.
                    Select Case IsNumeric(FieldValue)
                        Case True
                            ' Values outside the Integer range overflow and return the default.
                            Return CInt(FieldValue)
                        Case Else
                            Return DefaultValue
                    End Select
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid index, return default value.
                Return DefaultValue
            End Try
        End Function

        Public Overrides Function ValueExt(ByVal Index As Integer, ByVal DefaultValue As Double) As Double
            Dim FieldValue As Object

            Try
                ' Read data from disk/memory.
                FieldValue = _FieldSet(Index).Read(_RAW)
                If FieldValue Is Nothing Then
                    Return DefaultValue
                Else
                    ' Try to convert value to requested type.
                    Select Case IsNumeric(FieldValue)
                        Case True
                            ' Numeric text is read with the current culture.
                            Return CDbl(FieldValue)
                        Case Else
                            Return DefaultValue
                    End Select
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid index, return default value.
                Return DefaultValue
            End Try
        End Function

        ''' <summary>
        ''' Nonzero numbers give True. Text that CBool cannot read throws and gives the default.
        ''' </summary>
        Public Overrides Function ValueExt(ByVal Index As Integer, ByVal DefaultValue As Boolean) As Boolean
            Dim FieldValue As Object

            Try
                ' Read data from disk/memory.
                FieldValue = _FieldSet(Index).Read(_RAW)
                If FieldValue Is Nothing Then
                    Return DefaultValue
                Else
                    ' Try to convert value to requested type.
                    Return CBool(FieldValue)
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid index, return default value.
                Return DefaultValue
            End Try
        End Function

        ''' <summary>
        ''' Only Checked or UnChecked come from the data; any other state only via the default.
        ''' </summary>
        Public Overrides Function ValueExt(ByVal Index As Integer, ByVal DefaultValue As Record.CheckState) As Record.CheckState
            Dim FieldValue As Object

            Try
                ' Read data from disk/memory.
                FieldValue = _FieldSet(Index).Read(_RAW)
                If FieldValue Is Nothing Then
                    Return DefaultValue
                Else
                    ' Try to convert value to requested type.
                    Select Case CBool(FieldValue)
                        Case True
                            Return Record.CheckState.Checked
                        Case Else
                            Return Record.CheckState.UnChecked
                    End Select
                End If
            Catch ex As Exception
                ' Any exceptions, e.g. invalid index, return default value.
                Return DefaultValue
            End Try
        End Function

        ' Properties.

        Public ReadOnly Property RawData As Byte()
            Get
                ' This hands out the live buffer, so changes made through it skip the dirty flag
                ' and any immediate flush.
                Return _RAW
            End Get
        End Property

    End Class

End Namespace
