' Wraps a Record so it can be shown as an item in a list control. ToString joins the record's
' chosen field values into display text. ToolTip lists every field's name and value, built once
' and then cached. The shared helpers turn field values into text, compare items by their display
' text, and build item arrays from a record list or array; every item from one such call shares
' the same column index array.
Option Strict On
Option Explicit On

Imports System.Text

Namespace RenraRia.DataBase.ControlHelper
    Public Class ControlListItem

        Public Record As Record
        Protected _Indicies() As Integer
        Protected _ToolTip As String = Nothing

        ''' <summary>
        ''' The ParamArray array is stored by reference, so an array passed in explicitly stays
        ''' shared with the caller; passing no indices makes the item show field 0.
        ''' </summary>
        Public Sub New(ByVal Rec As Record, ByVal ParamArray Indicies() As Integer)
            Record = Rec
            _Indicies = Indicies
        End Sub

        Public Overrides Function ToString() As String
            If Record Is Nothing Then
                Return qi.gdo("")
            Else
                ' No indicies, display 1st field of record.
                If _Indicies Is Nothing Then
                    Return CStrEx(Record.Value(0))
                Else
                    ' An empty index array is treated like Nothing, so the item again shows only
                    ' field 0.
                    If _Indicies.Length = 0 Then Return CStrEx(Record.Value(0)) ' No indicies, display 1st field of record.
                End If
                ' Display multiple fields specified in index array.
                Dim _Buffer As New StringBuilder
                ' The first listed field is appended even when blank; with indices (2, 5), a blank
                ' field 5 leaves just field 2's text, while a blank field 2 still lets field 5
                ' appear with its qi.gdo prefix.
                _Buffer.Append(CStrEx(Record.Value(_Indicies(0))))
                Dim i As Integer
                Dim strVal As String
                ' Later fields whose text is null, empty or whitespace add nothing, not even the
                ' qi.gdo prefix.
                For i = 1 To _Indicies.GetUpperBound(0)
                    strVal = CStrEx(Record.Value(_Indicies(i)))
                    Select Case String.IsNullOrWhiteSpace(strVal)
                        Case True
                            ' Do nothing.
                        Case Else
                            _Buffer.Append(qi.gdo(".ġ") & strVal)
                    End Select
                Next
                Try
                    Return _Buffer.ToString
                Finally
                    _Buffer = Nothing
                End Try
            End If
        End Function

        Public Overridable ReadOnly Property ToolTip As String
            Get
                If Record Is Nothing Then
                    Return Nothing
                Else
                    ' The text is built on first access and kept in _ToolTip, so values changed
                    ' afterwards do not show in it.
                    If _ToolTip Is Nothing Then
                        Dim _Buffer As New StringBuilder
                        Dim _RecFS() As Field = Record.FieldSet.Fields
                        Dim i As Integer
                        For i = 0 To _RecFS.GetUpperBound(0)
                            ' Record(i) reads by position, so the loop relies on FieldSet.Fields
                            ' being in the same order as the record's values.
                            _Buffer.AppendLine(_RecFS(i).Name & qi.gdo("8ġ") & CStrEx(Record(i)))
                        Next
                        _ToolTip = _Buffer.ToString
                        Return _ToolTip
                    Else
                        Return _ToolTip
                    End If
                End If
            End Get
        End Property

        ' Helper Methods.

        Public Shared Function CStrEx(ByVal FieldValue As Object) As String
            If FieldValue Is Nothing Then
                Return qi.gdo("")
            Else
                ' CStr throws for values with no string conversion, such as arrays, so ToString is
                ' the fallback.
                Try
                    Return CStr(FieldValue)
                Catch ex As Exception
                    Return FieldValue.ToString
                End Try
            End If
        End Function

        ''' <summary>
        ''' Has the Comparison shape used by List.Sort; it orders by display text with
        ''' culture-sensitive String.Compare, and a Nothing item throws.
        ''' </summary>
        Public Shared Function SortString(ByVal A As ControlListItem, ByVal B As ControlListItem) As Integer
            Dim A1, B1 As String
            A1 = A.ToString()
            B1 = B.ToString()
            Return String.Compare(A1, B1)
        End Function

        Public Shared Function CreateArrayFromRecords(ByVal Recs As List(Of Record), ByVal ParamArray Cols() As Integer) As ControlListItem()
            Dim NewArray() As ControlListItem
            Dim i As Integer
            If Recs Is Nothing Then
                Return (New ControlListItem() {})
            Else
                ' An empty list gives ReDim NewArray(-1), which is an empty array; Nothing entries
                ' become items whose ToString uses the qi.gdo("") result.
                ReDim NewArray(CInt(Recs.Count - 1))
                For i = 0 To NewArray.GetUpperBound(0)
                    NewArray(i) = New ControlListItem(Recs(i), Cols)
                Next
            End If
            Return NewArray
        End Function

        Public Shared Function CreateArrayFromRecords(ByVal Recs() As Record, ByVal ParamArray Cols() As Integer) As ControlListItem()
            Dim NewArray() As ControlListItem
            Dim i As Integer
            If Recs Is Nothing Then
                Return (New ControlListItem() {})
            Else
                ' For an empty array GetUpperBound(0) is -1, so this also yields an empty result.
                ReDim NewArray(CInt(Recs.GetUpperBound(0)))
                For i = 0 To NewArray.GetUpperBound(0)
                    NewArray(i) = New ControlListItem(Recs(i), Cols)
                Next
            End If
            Return NewArray
        End Function

    End Class

End Namespace
