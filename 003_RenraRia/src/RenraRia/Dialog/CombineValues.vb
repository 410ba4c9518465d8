' Lets a user edit a list of string pairs and converts such lists to and from delimited text.
' MakeCombinedValues fills a modal grid's two combo columns with the allowed values and preloads
' the given pairs. On OK it returns the grid rows; on cancel it returns the input pairs.
' MakeTupleArray2String joins pairs into one string. The two MakeString2TupleArray overloads split
' such text back into pairs, optionally trimming whitespace.
Imports System.Text

Namespace RenraRia.Dialog
<HideModuleName()>
Public Module CombineValues

    Public Function MakeCombinedValues(owner As IWin32Window, leftItems() As String, rightItems() As String, Values() As Tuple(Of String, String), Optional allowAddRows As Boolean = True) As Tuple(Of String, String)()
        If leftItems Is Nothing Then Throw New ApplicationException("")
        If rightItems Is Nothing Then Throw New ApplicationException("")
        Using dialog As New dlgCombinedValues
            ' If Allow user adding rows to the table then this is not required
            Dim newRowCount As Integer = 0
            If allowAddRows Then
                dialog.grdValues.AllowUserToAddRows = True
                newRowCount = 1
            Else
                dialog.grdValues.AllowUserToAddRows = False
            End If
            ' Add the combo's data values
            DirectCast(dialog.grdValues.Columns(0), DataGridViewComboBoxColumn).Items.AddRange(leftItems)
            DirectCast(dialog.grdValues.Columns(1), DataGridViewComboBoxColumn).Items.AddRange(rightItems)
            If Values IsNot Nothing Then
                For index As Integer = 0 To Values.Length - 1
                    Dim leftValue As String = Values(index).Item1
                    Dim rightValue As String = Values(index).Item2
                    Dim errorFlags As Integer = 0
                    ' A value missing from its combo list is blanked so the combo cell can hold
                    ' it. Bit 1 flags the left value and bit 2 the right one; a pair missing both
                    ' gets errorFlags 3. The original text is then shown as the cell's error text.
                    If Not leftItems.Contains(leftValue) Then errorFlags = 1 : leftValue = "" ' Could not find the value in the combo
                    If Not rightItems.Contains(rightValue) Then errorFlags = errorFlags Or 2 : rightValue = "" ' Could not find the value in the combo
                    Dim rowIndex As Integer = dialog.grdValues.Rows.Add(leftValue, rightValue)
                    If errorFlags > 0 Then
                        If (errorFlags And 1) > 0 Then dialog.grdValues.Rows(rowIndex).Cells(0).ErrorText = Values(index).Item1
                        If (errorFlags And 2) > 0 Then dialog.grdValues.Rows(rowIndex).Cells(1).ErrorText = Values(index).Item2
                    End If
                Next
            Else
                ' A cancelled dialog with no input pairs returns an empty array rather than
                ' Nothing.
                Values = {}
            End If
            If dialog.ShowDialog(owner) = DialogResult.OK Then
                ' Create the array values
                Dim result(dialog.grdValues.RowCount - 1 - newRowCount) As Tuple(Of String, String)
                For index As Integer = 0 To result.Length - 1
                    Dim row As DataGridViewRow = dialog.grdValues.Rows(index)
                    ' A skipped row leaves its array slot as Nothing.
                    If row.IsNewRow Then Continue For
                    result(index) = New Tuple(Of String, String)(row.Cells(0).Value, row.Cells(1).Value)
                    row = Nothing
                Next
                MakeCombinedValues = result
            Else
                MakeCombinedValues = Values
            End If
        End Using
    End Function

    Public Function MakeTuple2String(Value As Tuple(Of String, String), separator As String) As String
        ' The two values are joined with the separator between them and nothing added at either
        ' end.
        Return Value.Item1 & separator & Value.Item2
    End Function

    Public Function MakeTupleArray2String(Value As IEnumerable(Of Tuple(Of String, String)), itemSeparator As String, pairSeparator As String) As String
        If Value Is Nothing Then Return ""
        Dim text As String
        Dim builder As StringBuilder = New StringBuilder
        For Each pair As Tuple(Of String, String) In Value
            If pair Is Nothing Then Continue For
            ' Nothing entries are skipped. Every pair is followed by itemSeparator, and the last
            ' one is removed below.
            builder.Append(pair.Item1 & pairSeparator & pair.Item2 & itemSeparator)
        Next
        Try
            If builder.Length = 0 Then
                text = ""
            Else
                ' Pairs (a,b) and (c,d) with pairSeparator "=" and itemSeparator ";" build
                ' "a=b;c=d;". Removing the final ";" leaves "a=b;c=d".
                text = builder.ToString(0, builder.Length - Len(itemSeparator))
            End If
        Finally
            builder = Nothing
        End Try
        Return text
    End Function

    Public Function MakeString2TupleArray(text As String, itemSeparator As String, pairSeparator As String, Optional trimValues As Boolean = False) As Tuple(Of String, String)()
        ' Empty entries are dropped, so ";;" or a trailing separator adds no pair. Each remaining
        ' item is expected to contain pairSeparator, because parts(1) is read. Any text after a
        ' second pair separator is ignored.
        Dim items() As String = text.Split(New String() {itemSeparator}, StringSplitOptions.RemoveEmptyEntries)
        Dim result(items.Length - 1) As Tuple(Of String, String)
        If trimValues Then
            ' The loop runs backwards, but each index is filled independently, so the result order
            ' still matches the text.
            For index As Integer = items.Length - 1 To 0 Step -1
                Dim parts() As String = items(index).Split(New String() {pairSeparator}, StringSplitOptions.None)
                ' Trimming removes spaces, carriage returns, line feeds, tabs, null characters and
                ' non-breaking spaces (Chr(160)) from both ends of each value.
                result(index) = New Tuple(Of String, String)(parts.GetValue(0).ToString.Trim(" "c, vbCr, vbLf, vbTab, vbNullChar, Chr(160)), parts.GetValue(1).ToString.Trim(" "c, vbCr, vbLf, vbTab, vbNullChar, Chr(160)))
                parts = Nothing
            Next
        Else
            For index As Integer = 0 To items.Length - 1
                Dim parts() As String = items(index).Split(New String() {pairSeparator}, StringSplitOptions.None)
                result(index) = New Tuple(Of String, String)(parts.GetValue(0), parts.GetValue(1))
                parts = Nothing
            Next
        End If
        Return result
    End Function

    Public Function MakeString2TupleArray(text As String, itemSeparators() As String, pairSeparators() As String, Optional trimValues As Boolean = False) As Tuple(Of String, String)()
        ' Works like the single-separator overload, but any of the given item separators ends an
        ' item and any of the pair separators splits a pair.
        Dim items() As String = text.Split(itemSeparators, StringSplitOptions.RemoveEmptyEntries)
        Dim result(items.Length - 1) As Tuple(Of String, String)
        If trimValues Then
            For index As Integer = 0 To items.Length - 1
                Dim parts() As String = items(index).Split(pairSeparators, StringSplitOptions.None)
                result(index) = New Tuple(Of String, String)(parts.GetValue(0).ToString.Trim(" "c, vbCr, vbLf, vbTab, vbNullChar, Chr(160)), parts.GetValue(1).ToString.Trim(" "c, vbCr, vbLf, vbTab, vbNullChar, Chr(160)))
                parts = Nothing
            Next
        Else
            For index As Integer = 0 To items.Length - 1
                Dim parts() As String = items(index).Split(pairSeparators, StringSplitOptions.None)
                ' Without trimming, the values keep whatever whitespace surrounded them in the
                ' text.
                result(index) = New Tuple(Of String, String)(parts.GetValue(0), parts.GetValue(1))
                parts = Nothing
            Next
        End If
        Return result
    End Function

End Module
End Namespace
