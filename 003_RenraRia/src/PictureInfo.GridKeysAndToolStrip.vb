#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports System.Xml.Serialization
Imports Microsoft.WindowsAPICodePack.Shell
Imports Microsoft.WindowsAPICodePack.Shell.PropertySystem
Imports RenraRia.Dialog.Routinen.DataGridView
Imports RenraRia.Imaging.Filetype.Tiff
Imports RenraRia.Imaging.Tiff
Imports RenraRia.Initialization
Imports RenraRia.Localization

#End Region

Partial Public Class PictureInfo
    Inherits UserControl
    Implements Initable
    Implements ILocalizationResource

#Region "Private Fields"

#End Region

#Region "Private Events"

    ''' <summary>
    ''' In a read-only grid, keys act only when the current row is a header row: minus collapses its
    ''' section, plus expands it, and Alt+Down or Alt+Up move the current cell to the next or
    ''' previous header row. A section is every row after a header up to the next header or the
    ''' grid's end.
    ''' </summary>
    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs) Handles grdLeft.KeyDown, grdRight.KeyDown
        Dim oGrid As DataGridView = sender
        If oGrid.ReadOnly Then
            Dim iCurRow As Integer = oGrid.CurrentCellAddress.Y
            ' CurrentCellAddress.Y is -1 when the grid has no current cell.
            If iCurRow = -1 Then Exit Sub
            Dim HeaderItem As HeaderItems = TryCast(oGrid.Rows(iCurRow).Cells(0).Tag, HeaderItems)
            ' Every case below, including the Alt+arrow moves, returns here unless the current row
            ' is a header row.
            If HeaderItem Is Nothing Then Exit Sub
            Select Case e.KeyData
                Case Keys.OemMinus, Keys.Subtract
                    CType(oGrid.Rows(iCurRow).Cells(0).Tag, HeaderItems).Open = False
                    ' Open was just set to False, so each value row of the section is hidden. Rows
                    ' whose Tag is neither a header nor a value item keep their visibility.
                    For iRow As Integer = iCurRow + 1 To oGrid.Rows.Count - 1
                        Dim oHeaderItem As HeaderItems = _
                            TryCast(oGrid.Rows(iRow).Cells(0).Tag, HeaderItems)
                        If Not oHeaderItem Is Nothing Then
                            Exit For
                        Else
                            Dim oValueItem As ValueItems = _
                                TryCast(oGrid.Rows(iRow).Cells(0).Tag, ValueItems)
                            If Not oValueItem Is Nothing Then
                                oGrid.Rows(iRow).Visible = HeaderItem.Open And oValueItem.Visible
                            End If
                        End If
                    Next
                ' Rows are shown only if the section is open and the item's own Visible flag is
                ' set, so items hidden by themselves stay hidden when the section expands.
                Case Keys.Oemplus, Keys.Add
                    CType(oGrid.Rows(iCurRow).Cells(0).Tag, HeaderItems).Open = True
                    For iRow As Integer = iCurRow + 1 To oGrid.Rows.Count - 1
                        Dim oHeaderItem As HeaderItems = _
                            TryCast(oGrid.Rows(iRow).Cells(0).Tag, HeaderItems)
                        If Not oHeaderItem Is Nothing Then
                            Exit For
                        Else
                            Dim oValueItem As ValueItems = _
                                TryCast(oGrid.Rows(iRow).Cells(0).Tag, ValueItems)
                            If Not oValueItem Is Nothing Then
                                oGrid.Rows(iRow).Visible = HeaderItem.Open And oValueItem.Visible
                            End If
                        End If
                    Next
                ' SuppressKeyPress also marks the key handled, so the grid does not move the cell
                ' by its own arrow handling and no KeyPress follows.
                Case Keys.Alt Or Keys.Down
                    e.SuppressKeyPress = True
                    If oGrid.RowCount = 0 Then Exit Sub
                    Dim oCurCell As Point = oGrid.CurrentCellAddress
                    ' Column -1 is replaced by column 0 so the target cell always exists.
                    If oCurCell.X = -1 Then oCurCell.X = 0
                    If oCurCell.Y = -1 Then
                        oGrid.CurrentCell = oGrid.Rows(oGrid.RowCount - 1).Cells(oCurCell.X)
                        Exit Sub
                    End If
                    ' With header rows at 0, 5 and 9 and the current row at 5, the current cell
                    ' moves to row 9. From row 9 no header follows, so it falls through to the
                    ' last row.
                    For iRow As Integer = oCurCell.Y + 1 To oGrid.RowCount - 1
                        Dim oHeaderItem As HeaderItems = TryCast(oGrid.Rows(iRow).Cells(0).Tag, HeaderItems)
                        If Not oHeaderItem Is Nothing Then
                            oGrid.CurrentCell = oGrid.Rows(iRow).Cells(oCurCell.X)
                            Exit Sub
                        End If
                    Next
                    oGrid.CurrentCell = oGrid.Rows(oGrid.RowCount - 1).Cells(oCurCell.X)
                Case Keys.Alt Or Keys.Up
                    e.SuppressKeyPress = True
                    If oGrid.RowCount = 0 Then Exit Sub
                    Dim oCurCell As Point = oGrid.CurrentCellAddress
                    If oCurCell.X = -1 Then oCurCell.X = 0
                    If oCurCell.Y = -1 Then
                        oGrid.CurrentCell = oGrid.Rows(0).Cells(oCurCell.X)
                        Exit Sub
                    End If
                    ' Mirror of the Alt+Down scan: from row 9 it stops at header 5, and from row 0
                    ' it lands on row 0.
                    For iRow As Integer = oCurCell.Y - 1 To 0 Step -1
                        Dim oHeaderItem As HeaderItems = TryCast(oGrid.Rows(iRow).Cells(0).Tag, HeaderItems)
                        If Not oHeaderItem Is Nothing Then
                            oGrid.CurrentCell = oGrid.Rows(iRow).Cells(oCurCell.X)
                            Exit Sub
                        End If
                    Next
                    oGrid.CurrentCell = oGrid.Rows(0).Cells(oCurCell.X)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Type-ahead search on column 0 text. The static locals keep their values between calls and
    ''' are shared by both grids.
    ''' </summary>
    Private Sub Grid_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdLeft.KeyPress, grdRight.KeyPress
        Static SearchString As String = ""
        Static lastKeyChar As Char = Nothing
        Static lastPress As Date = Now
        Static bSearching As Boolean = False

        Dim sNow As Date = Now
        Dim iToNext As Integer = 0
        Select Case e.KeyChar.ToString.ToLower
            ' Only digits, letters and a few further characters given by code start a search. Any
            ' other key clears the search text at the end of the method.
            Case "0" To "9", "a" To "z", ChrW(&HE5), ChrW(&HF7), ChrW(&HFD), ChrW(&HC5), ChrW(&HD7), ChrW(&HDD), ChrW(&HDE)
                Try
                    ' lastPress holds the time of the previous key plus 500 ms, so this is true
                    ' while keys come faster than that. A different key extends the text and
                    ' searches from the current row, which may still match. The same key again
                    ' restarts with that single character and begins at the next row, cycling
                    ' through rows that start with it. Typing s then t quickly searches "st",
                    ' while s then s jumps to the second row starting with s.
                    If bSearching OrElse sNow < lastPress Then
                        If e.KeyChar <> lastKeyChar Then
                            SearchString &= e.KeyChar
                            iToNext = 0
                        Else
                            SearchString = e.KeyChar
                            iToNext = 1
                        End If
                    Else
                        SearchString = e.KeyChar
                        iToNext = 1
                    End If
                    ' Both sides are lower-cased before comparing, so the match ignores case.
                    Dim sLower As String = SearchString.ToLower
                    bSearching = True
                    ' Search beginning with current row
                    With CType(sender, DataGridView)
                        If .RowCount = 0 Then Exit Sub
                        Dim iBegin As Integer = 0
                        ' The search starts at the first selected row, or at row 0 when nothing is
                        ' selected.
                        If .SelectedRows.Count > 0 Then iBegin = .SelectedRows(0).Index
                        ' The first loop runs from the start row to the end, and the second wraps
                        ' from row 0 back to the start row. SelectGridRow returns False for hidden
                        ' rows, so those are skipped and the search continues.
                        For i As Integer = iBegin + iToNext To .RowCount - 1
                            If Strings.Left(CType(.Rows(i).Cells(0).Value, String), sLower.Length).ToLower =
                               sLower AndAlso
                               SelectGridRow(CType(sender, DataGridView), i, False) Then
                                Exit Sub
                            End If
                        Next
                        For i As Integer = 0 To iBegin
                            If Strings.Left(CType(.Rows(i).Cells(0).Value, String), sLower.Length).ToLower =
                               sLower AndAlso
                               SelectGridRow(CType(sender, DataGridView), i, False) Then
                                Exit Sub
                            End If
                        Next
                    End With
                    ' Exit Sub still runs the Finally block and skips the reset of SearchString
                    ' below, so the text survives for the next key.
                    Exit Sub
                Finally
                    ' Opens the 500 ms window that the next key compares against.
                    lastPress = Now.AddMilliseconds(500)
                    lastKeyChar = e.KeyChar
                    bSearching = False
                End Try
        End Select
        SearchString = ""
    End Sub

    Private Sub ToolStrip_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ToolStripLeft.ItemClicked,
                                                                                                    ToolStripRight.ItemClicked
        ' The grid is found through the layout: the toolstrip's parent TableLayoutPanel holds a
        ' SplitContainer at column 0, row 1, and the grid is the first control of its Panel1. A
        ' different layout makes these casts throw.
        Dim grdLeftRight As DataGridView =
            CType(CType(CType(sender, ToolStrip).Parent, TableLayoutPanel).GetControlFromPosition(0, 1), _
                  SplitContainer).Panel1.Controls(0)
        Select Case e.ClickedItem.Name
            Case tsExifVariable, tsIptcVariable
                ' bVisible is the inverse of the button's Checked state at the time of the event.
                ' It shows every item between the first and the last and hides the last item, or
                ' the reverse.
                Dim bVisible As Boolean = Not CType(e.ClickedItem, ToolStripButton).Checked
                With CType(sender, ToolStrip)
                    For i As Integer = 1 To .Items.Count - 2
                        .Items(i).Visible = bVisible
                    Next
                    .Items(.Items.Count - 1).Visible = Not bVisible
                End With
                ' Entering edit mode turns off an active filter box, puts each value item's
                ' Variable into column 1, shows all rows including collapsed sections, and makes
                ' columns 0 and 1 editable. ResumeLayout is in Finally so layout resumes even if a
                ' step throws.
                With grdLeftRight
                    If bVisible Then
                        Try
                            .SuspendLayout()
                            Select Case e.ClickedItem.Name
                                Case tsExifVariable
                                    If _LeftFilter.Active Then _LeftFilter.ToggleFilterTextBox()
                                Case tsIptcVariable
                                    If _RightFilter.Active Then _RightFilter.ToggleFilterTextBox()
                            End Select
                            For Each row As DataGridViewRow In .Rows
                                Dim oCurVariable As ValueItems = TryCast(row.Cells(0).Tag, ValueItems)
                                If Not oCurVariable Is Nothing Then
                                    row.Cells(1).Value = oCurVariable.Variable
                                End If
                                row.Visible = True
                            Next
                            .ReadOnly = False
                            .Columns(0).ReadOnly = False
                            .Columns(1).ReadOnly = False
                        Finally
                            .ResumeLayout()
                        End Try
                    ElseIf bVisible = False Then
                        ' Leaving edit mode saves the view first and then sets the grid read-only.
                        ' After that ReplaceTags fills the rows from _Tiff, _IPTC and _FileName.
                        SaveViewINI(grdLeftRight)
                        If .RowCount = 0 Then Exit Sub
                        .ReadOnly = True
                        ' Rows(0).DataGridView is grdLeftRight itself.
                        ReplaceTags(.Rows(0).DataGridView, _Tiff, _IPTC, _FileName)
                    End If
                End With
            Case tsExifMoveUp, tsIptcMoveUp
                MoveUp(grdLeftRight)
            Case tsExifMoveDn, tsIptcMoveDn
                MoveDn(grdLeftRight)
            Case tsExifDelIt, tsIptcDelIt
                DelItem(grdLeftRight, -2)
            Case tsExifSec, tsIptcSec
                ' Passing no row asks for a new header. SectionHeaderEdit_Result then inserts it
                ' with the entered name and colours, starting from black text on white.
                Dim oDlg As New DlgGridSectionHeaderEdit(grdLeftRight, Nothing, "", Color.Black, Color.White)
                Try
                    AddHandler oDlg.Result, AddressOf SectionHeaderEdit_Result
                    oDlg.ShowDialog(Me)
                Finally
                    RemoveHandler oDlg.Result, AddressOf SectionHeaderEdit_Result
                    oDlg.Dispose()
                End Try
            Case tsExifVar, tsIptcVar
                ' The target grid and an insert position are stored in fields before the dialog
                ' opens, so they are available while its TransferVariable events run. The grid
                ' reference is cleared in Finally.
                _ActiveGrid4Event = grdLeftRight
                _ActiveGridCurrentCell = _ActiveGrid4Event.CurrentCellAddress
                ' The position is the row after the current one, so current row 3 gives 4. With no
                ' current row, -1 becomes 0 and is replaced by RowCount, which means the end of
                ' the grid.
                _ActiveGridCurrentCell.Y += 1
                If _ActiveGridCurrentCell.Y = 0 Then
                    _ActiveGridCurrentCell.Y = grdLeftRight.RowCount
                End If
                Dim oDlg As New dlgExifVariable(_Tiff)
                Try
                    AddHandler oDlg.TransferVariable, AddressOf CreateHeader
                    oDlg.ShowDialog()
                Finally
                    RemoveHandler oDlg.TransferVariable, AddressOf CreateHeader
                    _ActiveGrid4Event = Nothing
                    oDlg.Dispose()
                End Try
            Case tsExifHideShow
                ' When checked, Panel2 collapses so Panel1 with grdLeft shows. The grid is
                ' refreshed and refiltered if it is read-only or filtered. Unchecked, Panel1
                ' collapses and _ExifGrid is loaded with _Tiff instead.
                If CType(e.ClickedItem, ToolStripButton).Checked Then
                    SplitLeft.Panel2Collapsed = True
                    btnLeftEdit.Visible = True
                    If grdLeft.ReadOnly OrElse _LeftFilter.Active Then
                        ReplaceTags(grdLeft, _Tiff, _IPTC, _FileName)
                        _LeftFilter.Filter()
                    End If
                Else
                    SplitLeft.Panel1Collapsed = True
                    btnLeftEdit.Visible = False
                    _ExifGrid.SetExif(_Tiff)
                End If
            Case tsIptcHideShow
                ' Same switch as the Exif case for the right side, using grdRight, _RightFilter
                ' and _IPTCGrid.
                If CType(e.ClickedItem, ToolStripButton).Checked Then
                    SplitRight.Panel2Collapsed = True
                    btnRightEdit.Visible = True
                    If grdRight.ReadOnly OrElse _RightFilter.Active Then
                        ReplaceTags(grdRight, _Tiff, _IPTC, _FileName)
                        _RightFilter.Filter()
                    End If
                Else
                    SplitRight.Panel1Collapsed = True
                    btnRightEdit.Visible = False
                    _IPTCGrid.SetIPTC(_IPTC)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Handles the section header dialog's Result. With no row it builds a new one-cell header row;
    ''' otherwise it updates the given row's text and header settings.
    ''' </summary>
    Private Sub SectionHeaderEdit_Result(hGrid As DataGridView, oGridRow As DataGridViewRow, sName As String, oForeColor As Color,
                    oBackColor As Color)
        If oGridRow Is Nothing Then
            oGridRow = New DataGridViewRow
            Dim oHeadingCell As New DataGridViewTextBoxCell
            Dim Tag As New HeaderItems()
            With Tag
                .Name = sName
                .ForeColor = oForeColor
                .BackColor = oBackColor
                ' A new section starts open, so rows added under it are shown.
                .Open = True
            End With
            oHeadingCell.Value = Tag.Name
            oHeadingCell.Tag = Tag
            oGridRow.Cells.Add(oHeadingCell)
            ' The new header goes right below the current row, or at the end when there is no
            ' current cell.
            If hGrid.CurrentCell Is Nothing Then
                hGrid.Rows.Add(oGridRow)
            Else
                hGrid.Rows.Insert(hGrid.CurrentCell.RowIndex + 1, oGridRow)
            End If
        Else
            Try
                ' Layout is suspended while the cell value and header settings change, and
                ' ResumeLayout in Finally restores it even if a step throws.
                hGrid.SuspendLayout()
                Dim oHeadingCell As DataGridViewCell = oGridRow.Cells(0)
                oHeadingCell.Value = sName
                Dim Tag As HeaderItems = TryCast(oHeadingCell.Tag, HeaderItems)
                If Tag Is Nothing Then
                    Tag = New HeaderItems
                End If
                With Tag
                    .Name = sName
                    .ForeColor = oForeColor
                    .BackColor = oBackColor
                End With
            Finally
                hGrid.ResumeLayout()
            End Try
        End If
    End Sub

#End Region

End Class
