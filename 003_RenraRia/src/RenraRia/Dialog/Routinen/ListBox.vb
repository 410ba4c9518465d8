' Shared helpers that edit a WinForms ListBox in place: add an item unless an equal one is
' present, delete by object, by position or by selection, and shift the selected rows up or down
' by one. Each method reads the control's current Items and selection, so the result depends on
' what is selected at call time. The delete and move routines also set the selection afterwards so
' a sensible row stays highlighted. No state is kept between calls.
Namespace RenraRia.Dialog.Routinen
#Region "ListBox einzelne Items"

#Region "ListBox"
    Public Class ListBox
#Region "Einzelne Items"
        ''' <summary>Fügt ein Item der Liste hinzu</summary>
        ''' <param name="listBox">Die ListBox.</param>
        ''' <param name="Data">Das Item</param>
        ''' <param name="Index">Der Index</param>
        ''' <param name="Method">Die Vergleichsmethode (Text)</param>
        Public Shared Sub AddSingleItem(listBox As System.Windows.Forms.ListBox, Data As Object, Optional Index As Integer = -1, Optional Method As CompareMethod = CompareMethod.Text)
            ' A Nothing item is ignored, which also keeps Data.ToString below from failing.
            If Data Is Nothing Then Exit Sub
            With listBox
                ' Text compares the displayed string through FindStringExact; Binary asks
                ' Items.Contains, which goes by the object's Equals.
                Select Case Method
                    Case CompareMethod.Text
                        If .FindStringExact(Data.ToString) > -1 Then Exit Sub
                    Case CompareMethod.Binary
                        If .Items.Contains(Data) = True Then Exit Sub
                End Select
                ' Index codes: below -3 puts the item at the top, -3 before the selected row (or
                ' at the end if none is selected), -2 after it, -1 at the end, and 0 or more at
                ' that position.
                Select Case Index
                    Case Is < -3 : .Items.Insert(0, Data)
                    Case -3
                        If .SelectedIndex > -1 Then
                            .Items.Insert(.SelectedIndex, Data)
                        Else : .Items.Add(Data)
                        End If
                    ' With nothing selected SelectedIndex is -1, so this inserts at position 0.
                    Case -2 : .Items.Insert(.SelectedIndex + 1, Data) 'Hinter ausgewähltem
                    Case -1 : .Items.Add(Data)
                    Case Else
                        ' Positions past the end append: with 3 items, Index 5 adds the item as
                        ' the fourth.
                        If Index > .Items.Count - 1 Then .Items.Add(Data) Else .Items.Insert(Index, Data)
                End Select

            End With 'listBox
        End Sub
        ''' <summary>Löscht ein Item aus der Liste.</summary>
        ''' <param name="listBox">Der List-Controller</param>
        ''' <param name="Data">Das Objekt</param>
        Public Shared Sub DelItem(listBox As System.Windows.Forms.ListBox, Data As Object)
            With listBox
                ' Removes the first entry equal to Data.
                If .Items.Contains(Data) Then .Items.Remove(Data)
            End With 'listBox
        End Sub
        ''' <summary>Löscht eine Zeile aus der Liste.</summary>
        ''' <param name="listBox">Der List-Controller</param>
        ''' <param name="Index">Die Zeile</param>
        Public Shared Sub DelItem(listBox As System.Windows.Forms.ListBox, Index As Integer)
            ' An empty list returns at once, so the RemoveAt(.Count - 1) calls below never get -1.
            With listBox.Items : If .Count = 0 Then Return
                Select Case Index
                    ' -2 removes every selected row.
                    Case -2
                        Dim lb = listBox
                        Select Case lb.SelectedIndices.Count
                            Case 0 : Return
                            Case Else
                                Dim selidx = lb.SelectedIndex
                                lb.BeginUpdate()
                                Try
                                    ' Removing from the highest selected index down keeps the
                                    ' lower indices in SelectedIndices pointing at the same rows.
                                    For i = lb.SelectedIndices.Count - 1 To 0 Step -1
                                        lb.Items.RemoveAt(lb.SelectedIndices(i))
                                    Next i
                                    Dim res As Boolean = True
                                    ' res is always True, so these read as plain conditions; this
                                    ' Return still runs EndUpdate in Finally.
                                    If res = (.Count = 0) Then Return
                                    ' The selection goes back to the old first selected position,
                                    ' clamped to the last row: with 5 rows and rows 1 and 3
                                    ' selected, 3 rows remain and row 1 is selected again.
                                    If res = (selidx >= .Count) Then _
                                        lb.SelectedIndex = .Count - 1 Else lb.SelectedIndex = selidx
                                Catch ex As Exception
                                Finally : lb.EndUpdate()
                                End Try

                        End Select

                    ' Index values below -2 match neither case and remove nothing.
                    Case Is >= -1
                        Select Case Index
                            Case -1
                                Select Case listBox.SelectedIndex
                                    ' -1 with no selection deletes the last row.
                                    Case -1 : .RemoveAt(.Count - 1) 'Lösche das Letzte
                                    ' Otherwise the selected row goes and the selection stays at
                                    ' the same position, moved back if it was the last: removing
                                    ' row 2 of 3 leaves row 1 selected. If the list becomes empty,
                                    ' Index is -1 and the selection is cleared.
                                    Case Else : Index = listBox.SelectedIndex
                                        .RemoveAt(listBox.SelectedIndex)
                                        If Index >= .Count Then
                                            Index = .Count - 1
                                        End If
                                        listBox.SelectedIndex = Index
                                End Select
                            ' A position past the end removes the last row instead.
                            Case Is >= .Count : Index = .Count - 1 : .RemoveAt(Index)
                            Case Else : .RemoveAt(Index)
                        End Select
                End Select
            End With ' Items
        End Sub

        ''' <summary>Verschiebt die ausgewählten Einträge um eine Position nach oben.</summary>
        ''' <param name="listBox">Das list-Control</param>
        Public Shared Sub MoveUp(listBox As System.Windows.Forms.ListBox)
            With listBox '
                ' Selected indices are walked in ascending order; index > i is false only while
                ' the selected rows so far fill positions 0 to i, so a block at the top stays put.
                ' Example: with rows 0 and 2 selected, row 0 stays and row 2 moves to 1.
                For i As Integer = 0 To .SelectedIndices.Count - 1
                    Dim index As Integer = .SelectedIndices(i)
                    If index > i Then
                        ' The item is copied one row higher and selected there before the
                        ' original, now pushed down to index+1, is removed.
                        .Items.Insert(index - 1, .Items.Item(index))
                        .SetSelected(index - 1, True)
                        .Items.RemoveAt(index + 1)
                    End If
                Next i
            End With 'listBox
        End Sub
        ''' <summary>Verschiebt die ausgewählten Einträge um eine Position nach unten.</summary>
        ''' <param name="listBox">Das list-Control</param>
        Public Shared Sub MoveDn(listBox As System.Windows.Forms.ListBox)
            With listBox '
                ' Walked from the bottom up; a row moves only if the selected rows below it do not
                ' already fill the bottom: with 5 rows and rows 1 and 4 selected, row 4 fails 4 <
                ' 5-2+1 and stays, row 1 passes 1 < 3 and moves.
                For i As Integer = .SelectedIndices.Count - 1 To 0 Step -1
                    Dim index As Integer = .SelectedIndices(i)
                    If index < .Items.Count - .SelectedIndices.Count + i Then
                        ' Inserting at index+2 places the copy after the next row; removing the
                        ' original then leaves the copy at index+1.
                        .Items.Insert(index + 2, .Items.Item(index))
                        .SetSelected(index + 2, True)
                        .Items.RemoveAt(index)
                    End If
                Next i
            End With 'listBox
        End Sub
#End Region '
    End Class
#End Region
#End Region '
End Namespace
