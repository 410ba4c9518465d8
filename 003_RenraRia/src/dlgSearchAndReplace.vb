''' <summary>
''' Provides a search-and-replace dialog for the sectioned grid assigned through Grid, working in
''' one of three modes: find the next match (optionally replacing it), replace in every selected
''' cell, or replace in every cell of the grid's sections. Buttons and the Enter key first push the
''' entered texts into two recent-text combo lists, then call Search with flags that select the
''' mode. _StringPos carries the start of the last match in the current cell from one call to the
''' next. The grid's edit, value and cursor events reset it, so a position is not reused after the
''' user changes or moves anything, and _Intern suppresses that reset while Search writes cells
''' itself. Load reads the combo histories from the property file, and FormClosing writes them back.
''' </summary>
Public Class dlgSearchAndReplace
    ''' <summary>
    ''' Property file fetched in Load and written in FormClosing, so FormClosing relies on Load
    ''' having run.
    ''' </summary>
    Protected _INI As INI.FileBase

#Region "Variable"
    ''' <summary>Sections of the property file that keep the last search and replace texts.</summary>
    Private Const cINI_STRING_SEARCHES As String = "SearchAndReplace Searches"
    Private Const cINI_STRING_REPLACES As String = "SearchAndReplace Replaces"
    ''' <summary>
    ''' Declared WithEvents so the edit, value and cursor handlers below attach to whatever grid
    ''' Grid assigns.
    ''' </summary>
    Protected WithEvents _DataGridView As WPSectionGrid = Nothing
    ''' <summary>
    ''' Start index of the last match inside the current cell, or -1 when there is none; the next
    ''' IndexOf resumes one character past this value.
    ''' </summary>
    Private _StringPos As Integer = -1
    ''' <summary>
    ''' True while Search writes a cell itself, so CellValueChanged does not clear _StringPos in the
    ''' middle of a replacement loop.
    ''' </summary>
    Private _Intern As Boolean = False
#End Region

#Region "Konstruktor"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Form-Handling"
    ''' <summary>
    ''' Both history sections are rebuilt from scratch: each is cleared, then the combo entries are
    ''' stored under keys "0", "1", … in list order, so key 0 holds the most recent text.
    ''' </summary>
    Private Sub dlgSearchAndReplace_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        _INI.SectionAddIfNotExist(cINI_STRING_SEARCHES, True)
        _INI.SectionAddIfNotExist(cINI_STRING_REPLACES, True)

        Dim oSection As INI.Section = _INI(cINI_STRING_SEARCHES, True)
        oSection.Clear()

        Dim oValue As String
        Dim iItemCount As Integer = 0
        For Each oValue In txtcmbSearch.Items
            oSection.KeyAdd(iItemCount.ToString, oValue)
            iItemCount += 1
        Next
        oSection = Nothing

        oSection = _INI(cINI_STRING_REPLACES, True)
        oSection.Clear()

        iItemCount = 0
        For Each oValue In txtcmbReplace.Items
            oSection.KeyAdd(iItemCount.ToString, oValue)
            iItemCount += 1
        Next
        oSection = Nothing

        _INI.Save(False)
    End Sub

    ''' <summary>
    ''' The buttons stay disabled until Grid receives a grid, which enables them again.
    ''' </summary>
    Private Sub dlgSearchAndReplace_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If _DataGridView Is Nothing Then
            btnSearch.Enabled = False
            btnReplace.Enabled = False
            btnReplaceAll.Enabled = False
            btnReplaceAllSelected.Enabled = False
        End If

        ' Must run before FormClosing, which writes into _INI.
        _INI = AppFunctions.PropertyFile()
        If _INI.SectionExists(cINI_STRING_SEARCHES) Then txtcmbSearch.Items.AddRange(_INI(cINI_STRING_SEARCHES, True).Values)
        If _INI.SectionExists(cINI_STRING_REPLACES) Then txtcmbReplace.Items.AddRange(_INI(cINI_STRING_REPLACES, True).Values)
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageVistaBar(StatusStrip, Color.White)
    End Sub

    ''' <summary>
    ''' The four action buttons are enabled only while a grid is present, and any remembered match
    ''' position is dropped because it refers to the previous grid.
    ''' </summary>
    Public Property Grid() As WPSectionGrid
        Get
            Return _DataGridView
        End Get
        Set(ByVal value As WPSectionGrid)
            _DataGridView = value
            If Not _DataGridView Is Nothing Then
                btnSearch.Enabled = True
                btnReplace.Enabled = True
                btnReplaceAll.Enabled = True
                btnReplaceAllSelected.Enabled = True
            Else
                btnSearch.Enabled = False
                btnReplace.Enabled = False
                btnReplaceAll.Enabled = False
                btnReplaceAllSelected.Enabled = False
            End If

            _StringPos = -1
        End Set
    End Property
#End Region

#Region "Buttons"
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' An empty search text is ignored; otherwise both texts enter their histories before the
    ''' search runs, which is also the pattern of the three handlers below.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        If txtcmbSearch.TextLength = 0 Then
            Exit Sub
        End If
        AddTextToCombo()
        Search(txtcmbSearch.Text)
    End Sub

    ''' <summary>
    ''' Find-next with Replace set, which first replaces at _StringPos in the current cell when the
    ''' text there equals the search text.
    ''' </summary>
    Private Sub btnReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplace.Click
        If txtcmbSearch.TextLength = 0 Then
            Exit Sub
        End If
        AddTextToCombo()
        Search(txtcmbSearch.Text, txtcmbReplace.Text, True)
    End Sub

    ''' <summary>
    ''' Replace and ReplaceAll together select the whole-grid branch of Search.
    ''' </summary>
    Private Sub btnReplaceAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplaceAll.Click
        If txtcmbSearch.TextLength = 0 Then
            Exit Sub
        End If
        AddTextToCombo()
        Search(txtcmbSearch.Text, txtcmbReplace.Text, True, True)
    End Sub

    ''' <summary>
    ''' Limits replacement to the grid's selected cells.
    ''' </summary>
    Private Sub btnReplaceAllSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplaceAllSelected.Click
        If txtcmbSearch.TextLength = 0 Then
            Exit Sub
        End If
        AddTextToCombo()
        Search(txtcmbSearch.Text, txtcmbReplace.Text, True, False, True)
    End Sub

    ''' <summary>
    ''' Keeps each combo as a most-recent-first list of at most 20 distinct texts. Example: with
    ''' items "a","b","c" and text "c", index 2 is removed and "c" reinserted at 0, giving
    ''' "c","a","b"; a 21st entry drops the one at index 20. A new text gets -1 from FindStringExact
    ''' and falls straight through to the insert.
    ''' </summary>
    Private Sub AddTextToCombo()
        Dim iIndex As Integer
        With txtcmbSearch
            If String.IsNullOrEmpty(.Text) = False Then
                iIndex = .FindStringExact(.Text)
                Select Case iIndex
                    ' Index 0 means the text already heads the list; Exit Sub here leaves the
                    ' whole method.
                    Case 0 : Exit Sub
                    Case Is > 0 : .Items.RemoveAt(iIndex)
                End Select
                .Items.Insert(0, .Text)
                If .Items.Count > 20 Then .Items.RemoveAt(20)
            End If
        End With
        With txtcmbReplace
            If String.IsNullOrEmpty(.Text) = False Then
                iIndex = .FindStringExact(.Text)
                Select Case iIndex
                    Case 0 : Exit Sub
                    Case Is > 0 : .Items.RemoveAt(iIndex)
                End Select
                .Items.Insert(0, .Text)
                If .Items.Count > 20 Then .Items.RemoveAt(20)
            End If
        End With
    End Sub
#End Region

#Region "Suchroutine"
    Rem An dieser Stelle wird die Suche implementiert.
    ''' <summary>
    ''' Such-Funktion.
    ''' </summary>
    Public Sub Search(ByVal SearchString As String, _
                      Optional ByVal ReplaceString As String = Nothing, Optional ByVal Replace As Boolean = False, _
                      Optional ByVal ReplaceAll As Boolean = False, Optional ByVal ReplaceAllSelected As Boolean = False)

        ' Characters counted as part of a word by the whole-words option: letters including ä, ö,
        ' ü and ß, digits and underscore.
        Static MyAlphabetChars() As Char = "abcdefghijklmnopqrstuvwxyzäöüßABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜ_0123456789".ToCharArray ' This is presumably slow, so we store them.

        ' With no grid or no rows, there is nothing to search.
        If _DataGridView Is Nothing Then Exit Sub
        If _DataGridView.RowCount = 0 Then Exit Sub
        If _DataGridView.Rows(0).IsNewRow Then Exit Sub ' Beim ersten Zugriff auf das DGV entsteht eine IsNewRow. Diese kann von uns noch nicht geändert werden.
        ' Without a current cell, the selection mode starts from the first selected cell and the
        ' other modes from the grid's first cell.
        If _DataGridView.CurrentCell Is Nothing Then
            If ReplaceAllSelected Then
                _DataGridView.CurrentCell = _DataGridView.SelectedCells(0)
                _StringPos = -1
            Else
                _DataGridView.CurrentCell = _DataGridView.Rows(0).Cells(0)
            End If
        End If

        Dim iCurrentColumn As Integer = _DataGridView.CurrentCellAddress.X
        ' Case-insensitive by default; checking chkSpelling switches to exact ordinal comparison.
        Dim oStringComparison As StringComparison = StringComparison.OrdinalIgnoreCase
        If chkSpelling.Checked = True Then oStringComparison = StringComparison.Ordinal
        ' Remembered so the cursor can be restored at the end; a find that moves the cursor to a
        ' match exits earlier and skips that restore.
        Dim oCurrentCell As DataGridViewCell = _DataGridView.CurrentCell

        If ReplaceAll = False AndAlso ReplaceAllSelected = False Then
            ' Acts only when a position is remembered and the text at that position in the current
            ' cell still equals the search text under the chosen comparison.
            If Replace AndAlso Not oCurrentCell.ReadOnly AndAlso (_StringPos > -1) AndAlso CStr(_DataGridView.CurrentCell.Value).Substring(_StringPos, SearchString.Length).Equals(SearchString, oStringComparison) = True Then
                Dim sContent As String = CStr(_DataGridView.CurrentCell.Value)
                Dim iStringPos As Integer = _StringPos
                sContent = sContent.Substring(0, _StringPos) & ReplaceString & sContent.Substring(_StringPos + SearchString.Length)
                _DataGridView.CurrentCell.Value = sContent
                _StringPos = iStringPos + ReplaceString.Length
                ' Resetting to -1 once past the end keeps the next IndexOf start index inside the
                ' string.
                If _StringPos >= sContent.Length Then _StringPos = -1
            End If

            ' Two passes: the first runs from the current cell to the end of the grid; if nothing
            ' is found, the cursor jumps to the first cell and the second pass searches again from
            ' the top.
            For inProgress As Integer = 0 To 1
                staSearchLeft.Text = ""
                staSearchText.Text = SearchString
                staSearchRight.Text = ""
                ' The scan starts at the current cell's section, row and column; a row not found
                ' in its section starts at row 0.
                Dim oSection As RenraRia.Dialog.Routinen.Controls.Grid.Section = _DataGridView.GetSectionOfCell(_DataGridView.CurrentCell)
                Dim lngRow As Integer = oSection.Rows.IndexOf(_DataGridView.CurrentCell.OwningRow)
                If lngRow = -1 Then lngRow = 0
                For lngSection As Integer = _DataGridView.Sections.IndexOf(oSection) To _DataGridView.Sections.Count - 1
                    Dim oSearchSection As RenraRia.Dialog.Routinen.Controls.Grid.Section = _DataGridView.Sections(lngSection)
                    ' Collapsed sections are skipped unless chkSearchHideSections is checked; a
                    ' match in a collapsed section expands it before the cursor moves there.
                    If oSearchSection.IsExpanded = False AndAlso chkSearchHideSections.Checked = False Then
                        Continue For
                    End If
                    For lngRow_Searching As Integer = lngRow To oSearchSection.Rows.Count - 1
                        Dim oRow As DataGridViewRow = oSearchSection.Rows(lngRow_Searching)
                        For lngColumn As Integer = iCurrentColumn To oRow.Cells.Count - 1
                            Dim strContent As String = CStr(oRow.Cells(lngColumn).Value)
                            ' Empty cells are skipped, and the position is cleared so the next
                            ' cell is searched from its start.
                            If String.IsNullOrEmpty(strContent) = True Then
                                _StringPos = -1
                                Continue For
                            End If
                            Do
                                Rem StringPos enthält nach der return-Anweisung die Startposition des Such-Strings.
                                _StringPos = strContent.IndexOf(SearchString, _StringPos + 1, oStringComparison)
                                If _StringPos > -1 Then
                                    ' A match is rejected, and the search continues one character
                                    ' later, when the character before or after it is a word
                                    ' character. Example: "cat" in "cats" fails on the following
                                    ' "s", while "cat" in "a cat." passes.
                                    If chkOnlyWords.Checked = True Then
                                        If _StringPos <> 0 AndAlso Array.IndexOf(MyAlphabetChars, strContent.Chars(_StringPos - 1)) > -1 Then Continue Do
                                        If _StringPos <> strContent.Length - SearchString.Length AndAlso Array.IndexOf(MyAlphabetChars, strContent.Chars(_StringPos + SearchString.Length)) > -1 Then Continue Do
                                    End If

                                    ' Splits the cell text around the match so the status strip
                                    ' shows the text before it, the match and the rest.
                                    staSearchLeft.Text = strContent.Substring(0, _StringPos)
                                    staSearchText.Text = strContent.Substring(_StringPos, SearchString.Length)
                                    staSearchRight.Text = strContent.Substring(_StringPos + SearchString.Length)

                                    ' With Replace set, the match found here is replaced as well,
                                    ' unless the cell is read-only; the position then points just
                                    ' after the inserted text.
                                    If Replace = True Then
                                        If oRow.Cells(lngColumn).ReadOnly Then
                                        Else
                                            Rem Es wird durch den angegebenen Betrag ersetzt.
                                            Dim iStringPos As Integer = _StringPos
                                            strContent = strContent.Substring(0, _StringPos) & ReplaceString & strContent.Substring(_StringPos + SearchString.Length)
                                            oRow.Cells(lngColumn).Value = strContent
                                            _StringPos = iStringPos + ReplaceString.Length
                                            If _StringPos >= strContent.Length Then _StringPos = -1
                                        End If
                                    Else
                                        ' Without replacing, the position moves to the match's
                                        ' last character, so the next IndexOf starts right after
                                        ' it. Example: "two" found at 4 leaves _StringPos at 6,
                                        ' and the next search begins at 7.
                                        _StringPos += SearchString.Length - 1
                                    End If

                                    ' A match in the cell that is already current just ends the
                                    ' call, keeping _StringPos for the next one.
                                    If _DataGridView.CurrentCell Is oRow.Cells(lngColumn) Then
                                        Exit Sub
                                    Else
                                        ' Setting CurrentCell fires CurrentCellChanged, which
                                        ' clears _StringPos, so the position is saved here and put
                                        ' back after the move. Layout is resumed in Finally even
                                        ' if Expand throws.
                                        Dim iStringPos As Integer = _StringPos
                                        If _DataGridView.Sections(lngSection).IsExpanded = False Then
                                            Try
                                                _DataGridView.SuspendLayout()
                                                _DataGridView.Sections(lngSection).Expand(False)
                                            Finally
                                                _DataGridView.ResumeLayout()
                                            End Try
                                        End If
                                        _DataGridView.CurrentCell = oRow.Cells(lngColumn)
                                        _StringPos = iStringPos
                                        Exit Sub
                                    End If
                                End If
                            Loop Until _StringPos = -1
                        Next
                        ' Only the first row scanned starts at the current column; later rows
                        ' start at column 0, and likewise later sections start at row 0.
                        iCurrentColumn = 0
                        oRow = Nothing
                    Next
                    lngRow = 0
                    oSearchSection = Nothing
                Next
                ' Wraps to the top for the second pass.
                _DataGridView.CurrentCell = _DataGridView.Rows(0).Cells(0)
            Next

            ' Reached only when neither pass found a match.
            _StringPos = -1
        ElseIf ReplaceAllSelected Then

            ' The status strip shows the search text on the left, the replacement on the right and
            ' a running count of replacements in the middle.
            Dim intCount As Integer = 0
            staSearchLeft.Text = SearchString
            staSearchRight.Text = ReplaceString
            staSearchText.Text = ""
            ' Every match in every selected cell is replaced; read-only cells are scanned but left
            ' unchanged and not counted.
            For Each oCell As DataGridViewCell In _DataGridView.SelectedCells

                Dim strContent As String = CStr(oCell.Value)
                If String.IsNullOrEmpty(strContent) Then
                    _StringPos = -1
                    Continue For
                End If

                ' Each cell is scanned from its start.
                _StringPos = -1
                Do
                    Rem StringPos enthält nach der return-Anweisung die Startposition des Such-Strings.
                    _StringPos = strContent.IndexOf(SearchString, _StringPos + 1, oStringComparison)
                    If _StringPos > -1 Then
                        If chkOnlyWords.Checked = True Then
                            If _StringPos <> 0 AndAlso Array.IndexOf(MyAlphabetChars, strContent.Chars(_StringPos - 1)) > -1 Then Continue Do
                            If _StringPos <> strContent.Length - SearchString.Length AndAlso Array.IndexOf(MyAlphabetChars, strContent.Chars(_StringPos + SearchString.Length)) > -1 Then Continue Do
                        End If

                        Dim iStringPos As Integer = _StringPos
                        strContent = strContent.Substring(0, _StringPos) & ReplaceString & strContent.Substring(_StringPos + SearchString.Length)
                        Rem Change-Ereignis wird generiert.
                        _Intern = True
                        If Not oCell.ReadOnly Then
                            oCell.Value = strContent
                            intCount += 1
                            staSearchText.Text = intCount.ToString
                        End If
                        ' Repaints the status strip at once, so the running count is visible while
                        ' the loop keeps the UI thread busy.
                        StatusStrip.Update()
                        _Intern = False
                        ' Resuming after the inserted text keeps the replacement from being
                        ' matched again. Example: replacing "ab" with "abab" in "ab" gives "abab"
                        ' and a position of 4, which equals the length and ends the loop.
                        _StringPos = iStringPos + ReplaceString.Length
                        If _StringPos >= strContent.Length Then _StringPos = -1
                    End If
                Loop Until _StringPos = -1
            Next
        ElseIf Replace AndAlso ReplaceAll Then
            Rem Im DataGrid 
            Dim intCount As Integer = 0
            staSearchLeft.Text = SearchString
            staSearchRight.Text = ReplaceString
            staSearchText.Text = ""
            ' Walks every section in order, skipping collapsed ones unless chkSearchHideSections
            ' is checked, and replaces every match in every cell that is not read-only; unlike
            ' find-next, it does not expand sections.
            For lngSection As Integer = 0 To _DataGridView.Sections.Count - 1
                Dim oSection As RenraRia.Dialog.Routinen.Controls.Grid.Section = _DataGridView.Sections(lngSection)
                If oSection.IsExpanded = False AndAlso chkSearchHideSections.Checked = False Then
                    Continue For
                End If
                For Each oRow As DataGridViewRow In oSection.Rows
                    Dim strContent As String
                    For Each oCell As DataGridViewCell In oRow.Cells
                        If oCell.ReadOnly Then Continue For
                        strContent = CStr(oCell.Value)
                        If String.IsNullOrEmpty(strContent) Then
                            _StringPos = -1
                            Continue For
                        End If
                        _StringPos = -1
                        Do
                            Rem StringPos enthält nach der return-Anweisung die Startposition des Such-Strings.
                            _StringPos = strContent.IndexOf(SearchString, _StringPos + 1, oStringComparison)
                            If _StringPos > -1 Then
                                If chkOnlyWords.Checked = True Then
                                    If _StringPos <> 0 AndAlso Array.IndexOf(MyAlphabetChars, strContent.Chars(_StringPos - 1)) > -1 Then Continue Do
                                    If _StringPos <> strContent.Length - SearchString.Length AndAlso Array.IndexOf(MyAlphabetChars, strContent.Chars(_StringPos + SearchString.Length)) > -1 Then Continue Do
                                End If

                                Dim iStringPos As Integer = _StringPos
                                strContent = strContent.Substring(0, _StringPos) & ReplaceString & strContent.Substring(_StringPos + SearchString.Length)
                                Rem Change-Ereignis wird generiert.
                                _Intern = True
                                oCell.Value = strContent
                                intCount += 1
                                staSearchText.Text = intCount.ToString
                                StatusStrip.Update()
                                _Intern = False
                                _StringPos = iStringPos + ReplaceString.Length
                                If _StringPos >= strContent.Length Then _StringPos = -1
                            End If
                        Loop Until _StringPos = -1
                    Next
                Next
                oSection = Nothing
            Next
        End If

        ' Puts the cursor back where it was, provided that cell still belongs to the grid, that
        ' is, its row and column indexes are not -1.
        If oCurrentCell.RowIndex > -1 AndAlso oCurrentCell.ColumnIndex > -1 Then _DataGridView.CurrentCell = oCurrentCell
    End Sub

    ''' <summary>
    ''' Starting an edit (the handler is wired to CellBeginEdit) makes the remembered match position
    ''' invalid.
    ''' </summary>
    Private Sub _DataGridView_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles _DataGridView.CellBeginEdit
        _StringPos = -1
    End Sub

    ''' <summary>
    ''' Finishing an edit (wired to CellEndEdit) likewise clears the position.
    ''' </summary>
    Private Sub _DataGridView_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _DataGridView.CellEndEdit
        _StringPos = -1
    End Sub

    ''' <summary>
    ''' Value changes from outside Search reset the position; writes made by the replace-all
    ''' branches while _Intern is set do not.
    ''' </summary>
    Private Sub _DataGridView_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _DataGridView.CellValueChanged
        If _Intern = True Then Exit Sub
        _StringPos = -1
    End Sub

    ''' <summary>
    ''' Any cursor move drops the position, which is why Search saves and restores it around its own
    ''' moves.
    ''' </summary>
    Private Sub _DataGridView_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _DataGridView.CurrentCellChanged
        _StringPos = -1
    End Sub

    ''' <summary>
    ''' Enter in the search box acts like the Search button.
    ''' </summary>
    Private Sub txtcmbSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtcmbSearch.KeyDown
        Select Case e.KeyData
            Case Keys.Enter : btnSearch.PerformClick()
        End Select
    End Sub

    ''' <summary>
    ''' Enter in the replace box acts like a single Replace.
    ''' </summary>
    Private Sub txtcmbReplace_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtcmbReplace.KeyDown
        Select Case e.KeyData
            Case Keys.Enter : btnReplace.PerformClick()
        End Select
    End Sub
#End Region
End Class
