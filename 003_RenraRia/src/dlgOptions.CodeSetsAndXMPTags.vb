Imports WPSoft = RenraRia.Picture
Imports WPMsg = RenraRia.MessageBox
Imports WPList = RenraRia.Dialog.Routinen.ListBox


Partial Public Class dlgOptions
    Inherits System.Windows.Forms.Form

    '********************************************************************************************************************
    '*
    '*	Properties / Variablen / Konstanten
    '*
    '********************************************************************************************************************



    '********************************************************************************************************************
    '*
    '*	Event-Procedures
    '*
    '********************************************************************************************************************

#Region "Events"

    '*********************************************************************************
    '*
    '*	Category Codeset
    '*
    '*********************************************************************************

#Region "Category Codeset"


    ''' <summary>Ereignis - Restore Default CodeSet Values</summary>
    Private Sub cmdRestoreDefaultCodeSetValues_Click(ByVal h As Object, ByVal m As EventArgs) Handles cmdRestoreDefaultCodeSetValues.Click
        ' Builds a fresh INI section. When it holds no keys, it is filled from the CodePages
        ' resource, one entry per LF-separated line, with the text before the first '=' as the key
        ' name and the text after it as the value.
        Dim CodeSet As New INI.Section

        If CodeSet.Count() = 0 Then
            Dim cp() As String = My.Resources.CodePages.Split(New String() {vbLf}, StringSplitOptions.None)
            For i As Integer = 0 To cp.GetUpperBound(0)
                ' For a line with several '=', only the part between the first and second becomes
                ' the value. A line without '=' makes Split(1) raise an exception.
                Dim Split() As String = cp(i).Split("="c)
                CodeSet.Key(Split(0)) = Split(1)
            Next
        End If

        ' The keys matched by INI_EncodePrefix supply the values listed for the user to choose
        ' from.
        Dim Keys() As INI.Key = CodeSet.KeyFind(INI_EncodePrefix, False)
        Dim lstItems(Keys.GetUpperBound(0)) As String
        For i As Integer = 0 To lstItems.GetUpperBound(0)
            lstItems(i) = Keys(i).Value
        Next

        ' The user picks code sets from lstItems, and the returned strings are matched back to
        ' their keys by value below.
        Dim CodeSets() As String = RenraRia.Dialog.EditDialog.EditList(Me, New String() {},
                                                                         _Resources(46),
                                                                         lstItems, False, -1, True, False)

        Dim bAllSet As Boolean = False
        Dim bYesNo As Boolean = False
        For i As Integer = 0 To CodeSets.GetUpperBound(0)
            ' bYesNo is reset for each chosen entry and ends up True only when an existing row was
            ' replaced.
            bYesNo = False
            For j As Integer = 0 To Keys.GetUpperBound(0)
                If CodeSets(i) = Keys(j).Value Then
                    ' The identifier keys for a code set are found by replacing INI_EncodePrefix
                    ' in its key name with "/".
                    Dim Identifiers As INI.Key() = CodeSet.KeyFind(Replace(Keys(j).Name,
                                                                           INI_EncodePrefix,
                                                                           "/"), False)
                    ' Creates four text cells in the grid's column order: 0 caption, 1 encoding, 2
                    ' numeric key, 3 default parameters.
                    Dim oRow As New DataGridViewRow
                    For k As Integer = 0 To 3
                        oRow.Cells.Add(New DataGridViewTextBoxCell)
                    Next
                    For k As Integer = 0 To Identifiers.GetUpperBound(0)
                        Dim Ident As String
                        Try
                            ' The identifier is the lowercased part after the first '.'. A name
                            ' without '.' makes the index fail, and that key is skipped.
                            Ident = Identifiers(k).Name.Split("."c)(1).ToLower
                        Catch
                            Continue For
                        End Try

                        Select Case Ident
                            Case INI_Key
                                Try
                                    ' A key value that CInt cannot convert leaves cell 2 empty.
                                    oRow.Cells(2).Value = CInt(Identifiers(k).Value)
                                Catch
                                End Try
                            Case INI_Encode
                                oRow.Cells(1).Value = Identifiers(k).Value
                            Case INI_Caption
                                oRow.Cells(0).Value = Identifiers(k).Value
                            Case INI_DefaultParams
                                oRow.Cells(3).Value = Identifiers(k).Value
                        End Select
                    Next

                    ' Rows are matched by the integer key in column 2, with empty cells converting
                    ' to 0 through CInt.
                    For Each oSpiegel As DataGridViewRow In dgvCodeSet.Rows
                        If CInt(oSpiegel.Cells(2).Value) = CInt(oRow.Cells(2).Value) Then
                            ' Unless All was chosen earlier, each clash asks the user. All answers
                            ' Yes for this clash and every later one. Cancel leaves the whole
                            ' handler and keeps the rows already changed.
                            If Not bAllSet Then
                                Select Case WPMsg.Message.Show(String.Format(_Resources(47),
                                                                             Environment.NewLine,
                                                                             CStr(oRow.Cells(2).Value),
                                                                             CStr(oSpiegel.Cells(0).Value),
                                                                             CStr(oRow.Cells(0).Value)),
                                                               _Resources(48),
                                                               WPMsg.eIcon.Question,
                                                               WPMsg.eButton.YesNoAllCancel,
                                                               WPMsg.eButton.Yes,
                                                               String.Empty)

                                    Case WPMsg.eButton.Yes
                                        bYesNo = True
                                    Case WPMsg.eButton.No
                                        bYesNo = False
                                    Case WPMsg.eButton.All
                                        bAllSet = True
                                        bYesNo = True
                                    Case WPMsg.eButton.Cancel
                                        Return
                                End Select
                            Else
                                bYesNo = True
                            End If
                            If bYesNo Then
                                ' Replacing at the same index keeps the row's position. The loop
                                ' exits right after, so the change to the row collection does not
                                ' disturb the iteration.
                                Dim iSpiegel As Integer = oSpiegel.Index
                                dgvCodeSet.Rows.RemoveAt(iSpiegel)
                                dgvCodeSet.Rows.Insert(iSpiegel, oRow)
                            End If
                            Exit For
                        End If
                    Next
                    ' The new row is appended when no row had the same key or the user answered
                    ' No, so a No leaves both rows in the grid.
                    If Not bYesNo Then
                        dgvCodeSet.Rows.Add(oRow)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>Ereignis - DelCodeSet</summary>
    Private Sub cmdDelCodeSet_Click(ByVal h As Object, ByVal m As EventArgs) Handles cmdDelCodeSet.Click
        ' --- Ausgewählte Zeile löschen
        With dgvCodeSet.SelectedRows
            ' Rows are removed from the last selected entry back to the first, and each row's
            ' Index is read at the moment it is removed.
            For i As Integer = .Count - 1 To 0 Step -1
                dgvCodeSet.Rows.RemoveAt(.Item(i).Index)
            Next
        End With
    End Sub


    ''' <summary>Ereignis - CellClick im DataGrid</summary>
    Private Sub dgvCodeSet_CellClick(ByVal h As Object, ByVal m As DataGridViewCellEventArgs) Handles dgvCodeSet.CellClick
        Dim sender As DataGridView = DirectCast(h, DataGridView)

        If m.RowIndex = -1 OrElse m.ColumnIndex = -1 Then Return

        ' Clicking any data cell starts editing at once; False keeps the cell text unselected.
        sender.BeginEdit(False)
    End Sub

    ''' <summary>Ereignis - Validate cell data (Implementierung - dgvCodeSet)</summary>
    Private Sub dgvCodeSet_CellValidating(ByVal h As Object,
                                           ByVal m As DataGridViewCellValidatingEventArgs) Handles dgvCodeSet.CellValidating

        If m.RowIndex = -1 OrElse m.ColumnIndex = -1 Then Return

        Dim sender As DataGridView = DirectCast(h, DataGridView)

        If sender.Rows(m.RowIndex).IsNewRow Then Return

        Dim c As DataGridViewCell = sender.Rows(m.RowIndex).Cells(m.ColumnIndex)

        ' Column 3 holds optional parameters, while columns 0 to 2 are required.
        Select Case m.ColumnIndex
            Case 3
                Try
                    ' A value made only of spaces and tabs is accepted and stored as an empty
                    ' string.
                    If m.FormattedValue.ToString().Trim(" "c, vbTab).Length = 0 Then
                        m.Cancel = False
                        c.Value = String.Empty
                        Return
                    End If

                    ' Each comma-separated pair must be "a/b" with both numbers from 0 to 15. Each
                    ' pair is rewritten as "a.b", and the pairs are joined with "-". For example,
                    ' "1/2, 3/15" becomes "1.2-3.15", while "1/16" or "1" is rejected.
                    Dim Params() As String = CStr(m.FormattedValue).Split(","c)
                    Dim oParams() As String
                    For i As Integer = 0 To Params.GetUpperBound(0)
                        oParams = Params(i).Split("/"c)

                        ' --- Prüfen, ob zwei Elemente vorhanden sind
                        If oParams.Length <> 2 Then Throw New ApplicationException

                        ' --- Überprüfung des ersten Arguments
                        If Not IsNumeric(oParams(0)) OrElse (CInt(oParams(0)) < 0 OrElse CInt(oParams(0)) > 15) Then Throw New ApplicationException

                        ' --- Überprüfung des zweiten Arguments
                        If Not IsNumeric(oParams(1)) OrElse (CInt(oParams(1)) < 0 OrElse CInt(oParams(1)) > 15) Then Throw New ApplicationException

                        Params(i) = oParams(0).Trim(" "c, vbTab) & "." & oParams(1).Trim(" "c, vbTab)
                    Next

                    m.Cancel = False
                    c.Value = Join(Params, "-")
                Catch ex As ApplicationException
                    WPMsg.Message.Show(_Resources(49),
                                       String.Empty,
                                       WPMsg.eIcon.Exclamation,
                                       WPMsg.eButton.Ok,
                                       WPMsg.eButton.Ok,
                                       String.Empty)
                    ' Cancel keeps the focus in the cell after the message until the value passes.
                    m.Cancel = True
                End Try

            Case 0, 1, 2
                If m.FormattedValue.ToString().Trim.Length = 0 Then
                    ' A cell that already carries error text is accepted without a question, so
                    ' the question is asked once per cell.
                    If c.ErrorText.Length > 0 Then Return

                    Select Case WPMsg.Message.Show(_Resources(50) & Environment.NewLine & Environment.NewLine & _Resources(51),
                                                   String.Empty,
                                                   WPMsg.eIcon.Exclamation,
                                                   WPMsg.eButton.YesNoCancel,
                                                   WPMsg.eButton.None,
                                                   String.Empty)
                        ' Yes and Cancel both accept the empty value and mark the cell with error
                        ' text; No keeps the user in the cell.
                        Case WPMsg.eButton.Yes, WPMsg.eButton.Cancel
                            c.ErrorText = _Resources(50)
                            m.Cancel = False

                        Case WPMsg.eButton.No
                            m.Cancel = True
                    End Select
                Else
                    ' A non-empty value clears any earlier mark on the cell.
                    c.ErrorText = String.Empty
                    m.Cancel = False
                End If
        End Select

    End Sub

    ''' <summary>Ereignis - Validate Row Data</summary>
    Private Sub dgvCodeSet_RowValidating(ByVal h As Object,
                                          ByVal m As DataGridViewCellCancelEventArgs) Handles dgvCodeSet.RowValidating

        If m.RowIndex = -1 Then Return

        Dim sender As DataGridView = DirectCast(h, DataGridView)

        Try
            Dim row As DataGridViewRow = sender.Rows(m.RowIndex)
            If row.IsNewRow Then Return

            ' Count - 2 checks every cell except the last, so with four columns it checks 0 to 2
            ' and leaves the parameter column optional. Cells that pass lose their error text as
            ' the loop goes.
            For i As Integer = 0 To row.Cells.Count - 2
                If row.Cells(i).Value Is Nothing OrElse _
                    row.Cells(i).Value.ToString.Trim.Length = 0 Then
                    Throw New ApplicationException
                End If

                row.Cells(i).ErrorText = String.Empty
            Next

            m.Cancel = False
            row.ErrorText = String.Empty
        Catch ex As ApplicationException
            ' The question appears only while the row has no error text; a row already marked is
            ' let through without asking.
            If sender.Rows(m.RowIndex).ErrorText.Length <= 0 Then
                Select Case WPMsg.Message.Show(_Resources(52) & Environment.NewLine & Environment.NewLine & _Resources(53),
                                               String.Empty,
                                               WPMsg.eIcon.Question,
                                               WPMsg.eButton.YesNoCancel,
                                               WPMsg.eButton.None,
                                               String.Empty)
                    ' Yes or Cancel lets the user leave the row and marks it with row error text.
                    ' No clears the mark and keeps the focus in the row.
                    Case WPMsg.eButton.Yes, WPMsg.eButton.Cancel
                        m.Cancel = False
                        sender.Rows(m.RowIndex).ErrorText = _Resources(52)

                    Case WPMsg.eButton.No
                        sender.Rows(m.RowIndex).ErrorText = String.Empty
                        m.Cancel = True
                End Select
            End If
        End Try
    End Sub

    ''' <summary>Ereignis - DataError</summary>
    Private Sub dgvCodeSet_DataError(ByVal h As Object,
                                      ByVal m As DataGridViewDataErrorEventArgs) Handles dgvCodeSet.DataError

        Dim sender As DataGridView = DirectCast(h, DataGridView)
        Dim dgvct As DataGridViewCell = sender.Rows(m.RowIndex).Cells(m.ColumnIndex)

        ' Only parsing errors on cells whose ValueType is Integer produce a warning; other data
        ' errors pass without a message.
        If (m.Context And DataGridViewDataErrorContexts.Parsing) <> 0 Then
            If dgvct.ValueType Is GetType(Integer) Then
                WPMsg.Message.Show(_Resources(54), String.Empty, WPMsg.eIcon.Warning, WPMsg.eButton.Ok, WPMsg.eButton.None, String.Empty)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Markiert vor dem Speichern jede Zeichensatz-Zeile, in der ein Pflichtfeld leer ist, mit dem
    ''' Fehlertext der Zeilenprüfung; SaveChanges speichert solche Zeilen nicht.
    ''' </summary>
    Private Sub CheckCodeSets()
        ' New rows are skipped. The first empty required cell marks the row and stops the check
        ' for that row. Rows without empty cells keep whatever ErrorText they already had.
        For Each Row As DataGridViewRow In dgvCodeSet.Rows
            If Row.IsNewRow Then Continue For
            For i As Integer = 0 To Row.Cells.Count - 2
                If Row.Cells(i).Value Is Nothing OrElse Row.Cells(i).Value.ToString.Trim.Length = 0 Then
                    Row.ErrorText = _Resources(52)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>Event - KeyDown</summary>
    Private Sub dgvCodeSet_KeyDown(ByVal h As Object, ByVal m As KeyEventArgs) Handles dgvCodeSet.KeyDown
        Dim sender As DataGridView = CType(h, DataGridView)

        Select Case m.KeyData
            Case Keys.Delete
                ' Delete empties every selected cell. In the required columns 0 to 2, both the
                ' cell and its row are marked with their error texts; the parameter column is only
                ' cleared.
                For i As Integer = 0 To sender.SelectedCells.Count - 1

                    With sender.SelectedCells(i)
                        .Value = String.Empty

                        Select Case .ColumnIndex
                            Case 0, 1, 2
                                .ErrorText = _Resources(50)
                                CType(h, DataGridView).Rows(.RowIndex).ErrorText = _Resources(52)

                            Case Else
                                Continue For
                        End Select
                    End With

                Next
                m.Handled = True
                m.SuppressKeyPress = True

            ' Enter starts editing the current cell, and suppressing the key stops the grid from
            ' moving to the next row.
            Case Keys.Enter
                sender.BeginEdit(False)

                m.Handled = True
                m.SuppressKeyPress = True

        End Select
    End Sub

#End Region

#If Not codesetmanager Then

#Region "-"

    ''' <summary>Event - KeyDown</summary>
    ''' <remarks>Hier wird ein ListenItem von verschiedenen Lb's gelöscht, unterstützt auch Multiple Selection.</remarks>
    Private Sub lb_KeyDown(ByVal h As Object, ByVal m As KeyEventArgs) Handles lstXMPUsedExifTags.KeyDown,
                                                                                lstXMPUsedGPSTags.KeyDown,
                                                                                lstXMPUsedIPTCTags.KeyDown

        ' Delete removes the selected items through DelItem with -2, Ctrl+A adds every index to
        ' the selection, and Escape clears it. Each case suppresses the key press.
        Dim lb As ListBox = DirectCast(h, ListBox)

        Select Case m.KeyData
            ' --- Entfernen / Remove
            Case Keys.Delete
                WPList.DelItem(lb, -2)
                m.SuppressKeyPress = True

            Case Keys.Control Or Keys.A
                Dim ListBox As ListBox = CType(h, ListBox)

                ' --- Verhindern, dass der Inhalt im Control ausgewählt wird.
                ListBox.BeginUpdate()
                ' EndUpdate sits in Finally so the list redraws even if adding an index fails.
                Try
                    ' --- Listen-Items anwählen
                    For i As Integer = 0 To ListBox.Items.Count - 1
                        ListBox.SelectedIndices.Add(i)
                    Next
                Finally
                    ' --- #jetzt erst den Inhalt im Control anwählen.
                    ListBox.EndUpdate()
                End Try
                m.SuppressKeyPress = True

            Case Keys.Escape
                lb.ClearSelected()
                m.SuppressKeyPress = True

        End Select
    End Sub


    ''' <summary>Ereignis - Eintrag aus Auswahl löschen</summary>
    ''' <remarks>Hier verweist der Tag der Löschfläche-Art auf die Lb, in welcher in der Sub ein teil verändert wird.</remarks>
    Private Sub Tag_DelItem(ByVal h As Object, ByVal m As EventArgs) Handles _
        btnXMPUsedExifTagsDel.Click,
        btnXMPUsedGPSTagsDel.Click,
        btnXMPUsedIPTCTagsDel.Click

        ' Here the Tag holds the list box itself, not a Control array as on the favourite buttons.
        WPList.DelItem(DirectCast(DirectCast(h, Control).Tag, ListBox), -2)
    End Sub

    ''' <summary>Event - Add Exif-Tags</summary>
    Private Sub btnXMPUsedExifTagsAdd_Click(ByVal h As Object, ByVal m As System.EventArgs) Handles btnXMPUsedExifTagsAdd.Click
        ' The list's current items, which must be strings, are passed as the preselection. For an
        ' empty list the upper bound is -1, which gives an empty array.
        Dim List As ListBox = DirectCast(DirectCast(h, Control).Tag, ListBox)
        Dim CurrentList(List.Items.Count - 1) As String
        For i As Integer = 0 To List.Items.Count - 1
            CurrentList(i) = CType(List.Items(i), String)
        Next

        ' The ExifTag enum names form the choice list, and whatever EditList returns replaces the
        ' list contents entirely.
        Dim NewItems() As String = RenraRia.Dialog.EditDialog.EditList(Me, CurrentList,
                                                                         _Resources(55),
                                                                         System.Enum.GetNames(GetType(WPSoft.ExifTag)),
                                                                         False, -1, True, False)

        Try
            ' EndUpdate in Finally keeps the list redrawing even if Clear or AddRange fails.
            List.BeginUpdate()
            List.Items.Clear()
            List.Items.AddRange(NewItems)
        Finally
            List.EndUpdate()
        End Try
    End Sub

    ''' <summary>Event - Add GPS-Tags</summary>
    Private Sub btnXMPUsedGPSTagsAdd_Click(ByVal h As Object, ByVal m As System.EventArgs) Handles btnXMPUsedGPSTagsAdd.Click
        ' Follows the same flow as the Exif handler, with the GPSTag enum names as choices.
        Dim List As ListBox = DirectCast(DirectCast(h, Control).Tag, ListBox)
        Dim CurrentList(List.Items.Count - 1) As String
        For i As Integer = 0 To List.Items.Count - 1
            CurrentList(i) = CType(List.Items(i), String)
        Next

        Dim NewItems() As String = RenraRia.Dialog.EditDialog.EditList(Me, CurrentList,
                                                                         _Resources(55),
                                                                        System.Enum.GetNames(GetType(WPSoft.GPSTag)),
                                                                         False, -1, True, False)

        Try
            List.BeginUpdate()
            List.Items.Clear()
            List.Items.AddRange(NewItems)
        Finally
            List.EndUpdate()
        End Try
    End Sub

    ''' <summary>Event - Add IPTC-Tags</summary>
    Private Sub btnXMPUsedIPTCTagsAdd_Click(ByVal h As Object, ByVal m As System.EventArgs) Handles btnXMPUsedIPTCTagsAdd.Click
        ' Follows the same flow again, offering the IPTCApplicationTag names.
        Dim List As ListBox = DirectCast(DirectCast(h, Control).Tag, ListBox)
        Dim CurrentList(List.Items.Count - 1) As String
        For i As Integer = 0 To List.Items.Count - 1
            CurrentList(i) = CType(List.Items(i), String)
        Next

        Dim NewItems() As String = RenraRia.Dialog.EditDialog.EditList(Me, CurrentList,
                                                                         _Resources(55),
                                                                         [Enum].GetNames(GetType(IPTCApplicationTag)),
                                                                         False, -1, True, False)
        Try
            List.BeginUpdate()
            List.Items.Clear()
            List.Items.AddRange(NewItems)
        Finally
            List.EndUpdate()
        End Try
    End Sub

#End Region

#End If

#Region "Programms"

    ''' <summary>
    ''' Acts on the clicked cell's type. Text cells begin editing, combo cells open their drop-down,
    ''' button cells pick a program file, and checkbox columns 7 and 8 are kept in step.
    ''' </summary>
    Private Sub dgvPrograms_CellClick(ByVal h As Object, ByVal m As DataGridViewCellEventArgs) Handles dgvPrograms.CellClick
        Dim sender As DataGridView = DirectCast(h, DataGridView)

        If m.RowIndex = -1 OrElse m.ColumnIndex = -1 Then Return

        If TypeOf (sender.Rows(m.RowIndex).Cells(m.ColumnIndex)) Is DataGridViewTextBoxCell Then
            sender.BeginEdit(False)

        ElseIf TypeOf (sender.Rows(m.RowIndex).Cells(m.ColumnIndex)) Is DataGridViewComboBoxCell Then
            ' The combo cell is made current before BeginEdit so that the editing control exists,
            ' and DroppedDown then opens the list on the same click.
            sender.CurrentCell = CType(sender.Rows(m.RowIndex).Cells(m.ColumnIndex), DataGridViewComboBoxCell)

            sender.BeginEdit(False)

            Dim cboEdit As ComboBox = CType(sender.EditingControl, ComboBox)
            If cboEdit IsNot Nothing Then cboEdit.DroppedDown = True

        ElseIf TypeOf (sender.Rows(m.RowIndex).Cells(m.ColumnIndex)) Is DataGridViewButtonCell Then
            ' The file dialog starts in Program Files. On OK, the file name goes into the cell
            ' directly left of the button, so the path column must come before the button column.
            ofdPrograms.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)

            Select Case ofdPrograms.ShowDialog(Me)
                Case DialogResult.OK
                    sender.Rows(m.RowIndex).Cells(m.ColumnIndex - 1).Value = ofdPrograms.FileName

                Case DialogResult.Abort, DialogResult.Cancel

            End Select

        ElseIf TypeOf (sender.Rows(m.RowIndex).Cells(m.ColumnIndex)) Is DataGridViewCheckBoxCell Then
            Select Case m.ColumnIndex
                ' If column 7 reads False at click time, column 8 is set to True. If column 8
                ' reads True, column 7 is cleared. Reading True on column 7 or False on column 8
                ' changes nothing.
                Case 7
                    If CBool(sender.Rows(m.RowIndex).Cells(m.ColumnIndex).Value) = True Then Return

                    sender.Rows(m.RowIndex).Cells(m.ColumnIndex + 1).Value = True

                Case 8
                    If CBool(sender.Rows(m.RowIndex).Cells(m.ColumnIndex).Value) = False Then Return

                    CType(sender.Rows(m.RowIndex).Cells, DataGridViewCellCollection)(m.ColumnIndex - 1).Value = False
            End Select
        End If

    End Sub

#End Region


#End Region
End Class
