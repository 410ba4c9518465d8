' Shared helpers for a WinForms grid: moving selected rows up or down, deleting rows, painting
' cell borders in shades taken from the cell's back colour, computing cell, span, content and
' scrolling-area rectangles in grid client coordinates, and picking neighbouring cells. A cell
' that covers several rows or columns comes in as a CellSpan. Its Cell is the top-left anchor, and
' its RowSpan and ColumnSpan give its extent. Each span computation clamps the far edge to
' RowCount or ColumnCount. GetDataGridViewAdvancedBorderStyle drops the borders inside a span,
' while PaintBorder and CalcContentBounds read the same per-side styles to draw lines and to
' shrink the content area. The Select methods return the target cell and make it current unless
' told not to.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports RenraRia.Extensions

Namespace RenraRia.Dialog.Routinen
    ''' <summary>
    ''' Inside this namespace the name DataGridView means this helper class, so the WinForms grid
    ''' type is always written out in full. The other file declares the same class Partial and adds
    ''' the renderers, CellSpan and key handling.
    ''' </summary>
    Public Class DataGridView
        ''' <summary>
        ''' Moves each qualifying selected row one place up by detaching it and reinserting it above
        ''' its neighbour, then reselects the moved rows in their new places. Selected rows in the
        ''' leading frozen block, the first row below that block and the new row are not moved
        ''' themselves. The current cell follows only if its own row was moved.
        ''' </summary>
        Public Shared Sub MoveUp(ByVal dg As System.Windows.Forms.DataGridView)
            Try
                If dg.RowCount = 0 Then Exit Sub

                'Moving of frozen rows not allowed
                Dim lstValidIdx As New Generic.List(Of Integer)
                ' Counts the consecutive frozen rows at the top. The loop stops at the first
                ' unfrozen row, so a frozen row further down is not counted. Example: rows 0 and 1
                ' frozen and row 2 not gives 2.
                Dim iCheckIdx As Integer = 0
                For Each dgr As DataGridViewRow In dg.Rows
                    If dgr.Frozen = True Then iCheckIdx += 1 Else Exit For
                Next
                With dg.SelectedRows
                    For i As Integer = 0 To .Count - 1
                        ' Only indexes strictly above the frozen count qualify. The row at that
                        ' index is the first unfrozen one, and moving it up would push it into the
                        ' frozen block. With two frozen rows, selected rows 2, 3 and 5 leave 3 and
                        ' 5. With none, row 0 drops out because it cannot go higher.
                        If .Item(i).Index > iCheckIdx AndAlso Not .Item(i).IsNewRow Then lstValidIdx.Add(.Item(i).Index)
                    Next
                End With
                If lstValidIdx.Count = 0 Then Exit Sub
                Dim arrIndex() As Integer = lstValidIdx.ToArray
                ' Ascending order is required. With rows 3 and 4 selected, moving 3 to 2 and then
                ' 4 to 3 shifts the block up intact. Doing 4 first would swap it with 3, and the
                ' second step would then carry the wrong row.
                Array.Sort(arrIndex)

                Dim iColumn As Integer = -1, iRow As Integer = -1
                ' The current cell's row and column are saved before the rows shift so it can be
                ' put on the row's new position afterwards; -1 marks that there was none.
                If dg.CurrentCell IsNot Nothing Then iRow = dg.CurrentCell.RowIndex : iColumn = dg.CurrentCell.ColumnIndex
                dg.SuspendLayout()
                Dim dr As DataGridViewRow
                For i As Integer = 0 To arrIndex.GetUpperBound(0)
                    ' The filter above already keeps every index above zero, so this only guards
                    ' against index 0. Leaving here skips the reselection below.
                    If arrIndex(i) <= 0 Then Exit Sub

                    dr = dg.Rows(arrIndex(i))
                    ' Deselecting before removal keeps the old index from staying selected once
                    ' another row slides into it. Insert at index minus one pushes the row that
                    ' was above down by one.
                    dg.Rows(arrIndex(i)).Selected = False
                    dg.Rows.RemoveAt(arrIndex(i))
                    dg.Rows.Insert(arrIndex(i) - 1, dr)
                Next
                ' The current cell moves up with its row only when that row was one of the moved
                ' indexes; otherwise it stays where it was.
                If iRow > 0 AndAlso Array.IndexOf(arrIndex, iRow) >= 0 Then dg.CurrentCell = dg.Rows(iRow - 1).Cells(iColumn)
                For i As Integer = 0 To arrIndex.GetUpperBound(0)
                    ' Each moved row now sits one index lower, so reselecting index minus one
                    ' restores the selection on the same rows.
                    dg.Rows(arrIndex(i) - 1).Selected = True
                Next
            Finally
                ' The Finally block runs on every exit, including the Exit Sub statements inside
                ' the Try.
                dg.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Mirror of MoveUp that moves each selected row one place down. Frozen rows are skipped
        ''' one by one wherever they are, and the new row never moves. Nothing moves at all when the
        ''' bottom-most selected row is already the last data row.
        ''' </summary>
        Public Shared Sub MoveDn(ByVal dg As System.Windows.Forms.DataGridView)
            Try
                If dg.RowCount = 0 Then Exit Sub

                'Moving of frozen rows not allowed
                Dim lstValidIdx As New Generic.List(Of Integer)
                With dg.SelectedRows
                    For i As Integer = 0 To .Count - 1
                        If .Item(i).Frozen Then Continue For
                        If .Item(i).IsNewRow Then Continue For
                        lstValidIdx.Add(.Item(i).Index)
                    Next
                End With
                If lstValidIdx.Count = 0 Then Exit Sub
                Dim arrIndex() As Integer = lstValidIdx.ToArray
                ' The indexes are sorted ascending but walked from the end. With rows 1 and 2
                ' selected, moving 2 to 3 first frees index 2 for row 1, so the block keeps its
                ' order.
                Array.Sort(arrIndex)

                Dim iColumn As Integer = -1, iRow As Integer = -1
                If dg.CurrentCell IsNot Nothing Then iRow = dg.CurrentCell.RowIndex : iColumn = dg.CurrentCell.ColumnIndex
                dg.SuspendLayout()
                ' iBound is how many trailing rows a selected row may not reach: one row below it,
                ' plus the new row when AllowUserToAddRows is on. Example: 4 data rows plus the
                ' new row give RowCount 5, iBound 2 and limit 3, so row 3 cannot move. Without the
                ' new row, RowCount is 4 and the limit is again 3.
                Dim iBound As Integer = 1
                If dg.AllowUserToAddRows Then iBound += 1
                Dim dr As DataGridViewRow
                For i As Integer = arrIndex.GetUpperBound(0) To 0 Step -1
                    ' The largest index is checked first, so leaving here happens before any row
                    ' has moved. A selection that touches the last data row is therefore left
                    ' unchanged.
                    If arrIndex(i) >= dg.RowCount - iBound Then Exit Sub

                    dr = dg.Rows(arrIndex(i))
                    dg.Rows(arrIndex(i)).Selected = False
                    dg.Rows.RemoveAt(arrIndex(i))
                    dg.Rows.Insert(arrIndex(i) + 1, dr)
                Next
                ' Unlike MoveUp, the current cell moves down one row whenever it is not on the
                ' last row, whether or not its own row was among those moved.
                If iRow >= 0 AndAlso iRow < dg.RowCount - 1 Then dg.CurrentCell = dg.Rows(iRow + 1).Cells(iColumn)
                For i As Integer = 0 To arrIndex.GetUpperBound(0)
                    ' Each moved row now sits one index higher, so index plus one reselects the
                    ' same rows.
                    dg.Rows(arrIndex(i) + 1).Selected = True
                Next
            Finally
                dg.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Deletes rows and returns whether it did something. idx -2 deletes all selected rows
        ''' except the new row, and -1 deletes the current cell's row. An idx of 0 or more deletes
        ''' that row, or the last data row if idx is past the end. Below -2 nothing is deleted, yet
        ''' True is returned. False comes back for an empty grid, for -2 or -1 with no selected
        ''' rows, and when -1 empties the grid.
        ''' </summary>
        Public Shared Function DelItem(ByVal dg As System.Windows.Forms.DataGridView, idx As Integer) As Boolean
            If dg.RowCount = 0 Then Return False

            With dg.Rows
                Select Case idx
                    Case Is < -2
                    Case -2
                        If dg.SelectedRows.Count = 0 Then Return False

                        ' The current cell's position is read before deleting so the cursor can
                        ' return to the same row index afterwards, which then holds a following
                        ' row.
                        Dim iRow As Integer = dg.CurrentCell.RowIndex, iCol As Integer = dg.CurrentCell.ColumnIndex
                        Try
                            dg.SuspendLayout()

                            ' Walking SelectedRows from its end means removing an entry never
                            ' shifts the entries still to be visited. The new row is skipped
                            ' because it cannot be removed.
                            For i As Integer = dg.SelectedRows.Count - 1 To 0 Step -1
                                If Not dg.SelectedRows.Item(i).IsNewRow Then .RemoveAt(dg.SelectedRows.Item(i).Index)
                            Next

                            ' Zero selected rows left means every selected row was deleted, and
                            ' the method returns at once with the current cell wherever the grid
                            ' put it. Otherwise a selected new row remains, and the current cell
                            ' goes to the old row index, or to the last row if the grid is now
                            ' shorter. Example: a cursor on row 7 of a grid cut to five rows goes
                            ' to row 4.
                            Select Case (dg.SelectedRows.Count = 0)
                                Case True
                                    Return True
                                Case Else
                                    Select Case (iRow >= dg.RowCount)
                                        Case True : dg.CurrentCell = dg.Rows(dg.RowCount - 1).Cells(iCol)
                                        Case Else : dg.CurrentCell = dg.Rows(iRow).Cells(iCol)
                                    End Select
                            End Select
                        Catch ex As Exception
                        Finally
                            dg.ResumeLayout()
                        End Try
                    ' Removes the current cell's row, then keeps the cursor on the same row index,
                    ' clamped to the new last row. A value of -1 after clamping means no rows
                    ' remain, and the result is False.
                    Case -1
                        If dg.SelectedRows.Count = 0 Then Return False
                        Dim iRow As Integer = dg.CurrentCell.RowIndex, iCol As Integer = dg.CurrentCell.ColumnIndex
                        .RemoveAt(iRow)
                        If iRow >= .Count Then iRow = .Count - 1
                        If iRow = -1 Then Return False
                        dg.CurrentCell = dg.Rows(iRow).Cells(iCol)
                    Case Else
                        ' An index past the end removes the last data row rather than failing.
                        ' With Count 5 and the new row at index 4, NewRowIndex equals Count minus
                        ' one and row 3 goes; without a new row, row 4 goes. Exit Select skips the
                        ' plain RemoveAt below.
                        If idx >= .Count Then .RemoveAt(If(dg.NewRowIndex = .Count - 1, .Count - 2, .Count - 1)) : Exit Select

                        .RemoveAt(idx)
                End Select
            End With

            Return True
        End Function

        ''' <summary>
        ''' Picks a border shade and a contrast shade for a back colour and returns them through the
        ''' ByRef arguments. When ColorDistance to ControlDark is at or above the threshold, that
        ''' system colour is used as is; when it is closer, a darkened form of xCol takes its place.
        ''' The light side works the same way against ControlLightLight. High-contrast mode raises
        ''' the threshold from 1000 to 2000 and uses the stronger DarkDark and LightLight variants.
        ''' Example: a distance of 1500 gives ControlDark normally but ControlPaint.DarkDark(xCol)
        ''' in high contrast.
        ''' </summary>
        Public Shared Sub GetContrastedColors(ByVal xCol As Color, ByRef xBord As Color, ByRef xCont As Color)
            Dim iColor As Integer = ColorDistance(xCol, SystemColors.ControlDark)
            Dim iColor3 As Integer = ColorDistance(xCol, SystemColors.ControlLightLight)

            If SystemInformation.HighContrast Then
                If iColor >= 2000 Then xBord = SystemColors.ControlDark Else xBord = ControlPaint.DarkDark(xCol)
                If iColor3 >= 2000 Then xCont = SystemColors.ControlLightLight Else xCont = ControlPaint.LightLight(xCol)
            Else
                If iColor >= 1000 Then xBord = SystemColors.ControlDark Else xBord = ControlPaint.Dark(xCol)
                If iColor3 >= 1000 Then xCont = SystemColors.ControlLightLight Else xCont = ControlPaint.Light(xCol)
            End If
        End Sub

        ''' <summary>
        ''' Draws the border of one cell inside cellBounds according to advancedBorderStyle, after
        ''' optionally filling the column's right divider strip and the row's bottom divider strip.
        ''' The 3D styles use two shades derived from the cell's back colour, and Single uses the
        ''' grid colour.
        ''' </summary>
        Public Shared Sub PaintBorder(ByVal cell As DataGridViewCell, ByVal g As System.Drawing.Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal dataGridViewCellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, Optional singleVerticalBorderAdded As Boolean = False, Optional singleHorizontalBorderAdded As Boolean = False)
            Dim dgv As System.Windows.Forms.DataGridView = cell.DataGridView

            ' Corners are inclusive pixel positions because DrawLine paints its end points. Bounds
            ' at (10,20) sized 50 by 30 give topRight (59,20), bottomLeft (10,49) and bottomRight
            ' (59,49).
            Dim topLeft As Point = cellBounds.Location
            Dim topRight, bottomRight, bottomLeft As Point
            topRight = topLeft
            topRight.X = cellBounds.Right - 1
            bottomLeft = topLeft
            bottomLeft.Y = cellBounds.Bottom - 1
            bottomRight = bottomLeft
            bottomRight.X = topRight.X

            Dim bord, cont As Color

            ' The outputs are passed in swapped order, so cont receives the dark border shade and
            ' bord the light contrast shade. In the styles below, backColorPen therefore draws the
            ' dark lines and gridLinePen the light ones.
            GetContrastedColors(dataGridViewCellStyle.BackColor, cont, bord)

            Using backColorPen As Pen = New Pen(cont)
                Using gridLinePen As Pen = New Pen(bord)
                    If singleVerticalBorderAdded Then
                        '--------------------
                        ' draw the vertical border on the right
                        '--------------------
                        With cell.OwningColumn
                            ' A divider is painted only when the column has one and the right edge
                            ' carries some style. Select Case True with a list acts as an Or, and
                            ' any value above NotSet, None included, passes. The right edge first
                            ' moves left by the divider width so later lines sit inside it.
                            ' Example: a right edge at 59 with DividerWidth 2 moves to 57, and the
                            ' strip fills x 58 and 59.
                            If .DividerWidth > 0 Then
                                Select Case True
                                    Case advancedBorderStyle.All > DataGridViewAdvancedCellBorderStyle.NotSet,
                                        advancedBorderStyle.Right > DataGridViewAdvancedCellBorderStyle.NotSet
                                        topRight.X -= .DividerWidth
                                        bottomRight.X -= .DividerWidth
                                        Select Case dgv.CellBorderStyle
                                            ' Grids with single grid lines paint the strip in
                                            ' GridColor; the other grid border styles use the
                                            ' system ControlDark brush.
                                            Case DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.SingleVertical, DataGridViewCellBorderStyle.SingleHorizontal
                                                Using gridLineBrush As SolidBrush = New SolidBrush(dgv.GridColor)
                                                    g.FillRectangle(gridLineBrush, topRight.X + 1, cellBounds.Y, .DividerWidth, cellBounds.Height)
                                                End Using
                                            Case Else
                                                g.FillRectangle(SystemBrushes.ControlDark, topRight.X + 1, cellBounds.Y, .DividerWidth, cellBounds.Height)
                                        End Select
                                End Select
                            End If
                        End With
                    End If

                    If singleHorizontalBorderAdded Then
                        '--------------------
                        ' draw the horizontal border on the bottom
                        '--------------------
                        With cell.OwningRow
                            If .DividerHeight > 0 Then
                                Select Case True
                                    ' When All is NotSet, Bottom must be above None, unlike the
                                    ' right side. A bottom side set to None therefore paints no
                                    ' divider, while a right side set to None does. The bottom
                                    ' edge then moves up by the divider height, and the strip
                                    ' fills the rows beneath it.
                                    Case advancedBorderStyle.All > DataGridViewAdvancedCellBorderStyle.NotSet,
                                        advancedBorderStyle.Bottom > DataGridViewAdvancedCellBorderStyle.None
                                        bottomLeft.Y -= .DividerHeight
                                        bottomRight.Y -= .DividerHeight
                                        Select Case dgv.CellBorderStyle
                                            Case DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.SingleVertical, DataGridViewCellBorderStyle.SingleHorizontal
                                                Using gridLineBrush As SolidBrush = New SolidBrush(dgv.GridColor)
                                                    g.FillRectangle(gridLineBrush, cellBounds.X, bottomLeft.Y + 1, cellBounds.Width, .DividerHeight)
                                                End Using
                                            Case Else
                                                g.FillRectangle(SystemBrushes.ControlDark, cellBounds.X, bottomLeft.Y + 1, cellBounds.Width, .DividerHeight)
                                        End Select
                                End Select
                            End If
                        End With
                    End If

                    ' A set All applies one style to all four sides; NotSet falls through to the
                    ' per-side branches at the end.
                    Select Case advancedBorderStyle.All
                        Case DataGridViewAdvancedCellBorderStyle.None
                        ' Inset gives a sunken look, with the dark shade on top and left and the
                        ' light shade on right and bottom. Outset below swaps the two.
                        Case DataGridViewAdvancedCellBorderStyle.Inset
                            g.DrawLine(backColorPen, topLeft, topRight)
                            g.DrawLine(backColorPen, topLeft, bottomLeft)
                            g.DrawLine(gridLinePen, topRight, bottomRight)
                            g.DrawLine(gridLinePen, bottomLeft, bottomRight)
                        Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                            g.DrawLine(backColorPen, topLeft, topRight)
                            g.DrawLine(backColorPen, topLeft, bottomLeft)
                            g.DrawLine(gridLinePen, topRight, bottomRight)
                            g.DrawLine(gridLinePen, bottomLeft, bottomRight)

                            ' The corners move one pixel inward on each side so the second ring of
                            ' the double style lies just inside the first.
                            topLeft.Offset(1, 1)
                            topRight.Offset(-1, 1)
                            bottomLeft.Offset(1, -1)
                            bottomRight.Offset(-1, -1)

                            g.DrawLine(backColorPen, topLeft, topRight)
                            g.DrawLine(backColorPen, topLeft, bottomLeft)
                            g.DrawLine(gridLinePen, topRight, bottomRight)
                            g.DrawLine(gridLinePen, bottomLeft, bottomRight)
                        Case DataGridViewAdvancedCellBorderStyle.Outset
                            g.DrawLine(backColorPen, topRight, bottomRight)
                            g.DrawLine(backColorPen, bottomLeft, bottomRight)
                            g.DrawLine(gridLinePen, topLeft, topRight)
                            g.DrawLine(gridLinePen, topLeft, bottomLeft)
                        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                            g.DrawLine(backColorPen, topRight, bottomRight)
                            g.DrawLine(backColorPen, bottomLeft, bottomRight)
                            g.DrawLine(gridLinePen, topLeft, topRight)
                            g.DrawLine(gridLinePen, topLeft, bottomLeft)

                            topLeft.Offset(1, 1)
                            topRight.Offset(-1, 1)
                            bottomLeft.Offset(1, -1)
                            bottomRight.Offset(-1, -1)

                            g.DrawLine(backColorPen, topRight, bottomRight)
                            g.DrawLine(backColorPen, bottomLeft, bottomRight)
                            g.DrawLine(gridLinePen, topLeft, topRight)
                            g.DrawLine(gridLinePen, topLeft, bottomLeft)
                        ' OutsetPartial draws right and bottom in the grid colour, and top and
                        ' left in the light shade.
                        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                            Using gridPen As Pen = New Pen(dgv.GridColor)
                                g.DrawLine(gridPen, topRight, bottomRight)
                                g.DrawLine(gridPen, bottomLeft, bottomRight)
                            End Using
                            g.DrawLine(gridLinePen, topLeft, topRight)
                            g.DrawLine(gridLinePen, topLeft, bottomLeft)
                        ' Single draws all four sides in the grid colour with a pen created here
                        ' and disposed right after.
                        Case DataGridViewAdvancedCellBorderStyle.Single
                            Using gridPen As Pen = New Pen(dgv.GridColor)
                                g.DrawLine(gridPen, topLeft, topRight)
                                g.DrawLine(gridPen, topLeft, bottomLeft)
                                g.DrawLine(gridPen, topRight, bottomRight)
                                g.DrawLine(gridPen, bottomLeft, bottomRight)
                            End Using
                        ' NotSet draws each side from its own style. The double styles add a
                        ' second line one pixel inside, built by adding a Size to the corner
                        ' points. Inset and Outset use the same shade split between top/left and
                        ' right/bottom as the All branches.
                        Case DataGridViewAdvancedCellBorderStyle.NotSet
                            Select Case advancedBorderStyle.Top
                                Case DataGridViewAdvancedCellBorderStyle.Inset
                                    g.DrawLine(backColorPen, topLeft, topRight)
                                Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                                    g.DrawLine(backColorPen, topLeft, topRight)
                                    g.DrawLine(backColorPen, topLeft + New Size(1, 1), topRight + New Size(-1, 1))
                                Case DataGridViewAdvancedCellBorderStyle.None
                                Case DataGridViewAdvancedCellBorderStyle.Outset
                                    g.DrawLine(gridLinePen, topLeft, topRight)
                                Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                                    g.DrawLine(gridLinePen, topLeft, topRight)
                                    g.DrawLine(gridLinePen, topLeft + New Size(1, 1), topRight + New Size(-1, 1))
                                Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                                    g.DrawLine(gridLinePen, topLeft, topRight)
                                Case DataGridViewAdvancedCellBorderStyle.Single
                                    Using gridPen As Pen = New Pen(dgv.GridColor)
                                        g.DrawLine(gridPen, topLeft, topRight)
                                    End Using
                            End Select
                            Select Case advancedBorderStyle.Left
                                Case DataGridViewAdvancedCellBorderStyle.Inset
                                    g.DrawLine(backColorPen, topLeft, bottomLeft)
                                Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                                    g.DrawLine(backColorPen, topLeft, bottomLeft)
                                    g.DrawLine(backColorPen, topLeft + New Size(1, 1), bottomLeft + New Size(1, -1))
                                Case DataGridViewAdvancedCellBorderStyle.None
                                Case DataGridViewAdvancedCellBorderStyle.Outset
                                    g.DrawLine(gridLinePen, topLeft, bottomLeft)
                                Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                                    g.DrawLine(gridLinePen, topLeft, bottomLeft)
                                    g.DrawLine(gridLinePen, topLeft + New Size(1, 1), bottomLeft + New Size(1, -1))
                                Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                                    g.DrawLine(gridLinePen, topLeft, bottomLeft)
                                Case DataGridViewAdvancedCellBorderStyle.Single
                                    Using gridPen As Pen = New Pen(dgv.GridColor)
                                        g.DrawLine(gridPen, topLeft, bottomLeft)
                                    End Using
                            End Select
                            Select Case advancedBorderStyle.Right
                                Case DataGridViewAdvancedCellBorderStyle.Inset
                                    g.DrawLine(gridLinePen, topRight, bottomRight)
                                Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                                    g.DrawLine(gridLinePen, topRight, bottomRight)
                                    g.DrawLine(gridLinePen, topRight + New Size(-1, 1), bottomRight + New Size(-1, -1))
                                Case DataGridViewAdvancedCellBorderStyle.None
                                Case DataGridViewAdvancedCellBorderStyle.Outset
                                    g.DrawLine(backColorPen, topRight, bottomRight)
                                Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                                    g.DrawLine(backColorPen, topRight, bottomRight)
                                    g.DrawLine(backColorPen, topRight + New Size(-1, 1), bottomRight + New Size(-1, -1))
                                Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                                    Using gridPen As Pen = New Pen(dgv.GridColor)
                                        g.DrawLine(gridPen, topRight, bottomRight)
                                    End Using
                                Case DataGridViewAdvancedCellBorderStyle.Single
                                    Using gridPen As Pen = New Pen(dgv.GridColor)
                                        g.DrawLine(gridPen, topRight, bottomRight)
                                    End Using
                            End Select
                            Select Case advancedBorderStyle.Bottom
                                Case DataGridViewAdvancedCellBorderStyle.Inset
                                    g.DrawLine(gridLinePen, bottomLeft, bottomRight)
                                Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                                    g.DrawLine(gridLinePen, bottomLeft, bottomRight)
                                    g.DrawLine(gridLinePen, bottomLeft + New Size(1, -1), bottomRight + New Size(-1, -1))
                                Case DataGridViewAdvancedCellBorderStyle.None
                                Case DataGridViewAdvancedCellBorderStyle.Outset
                                    g.DrawLine(backColorPen, bottomLeft, bottomRight)
                                Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                                    g.DrawLine(backColorPen, bottomLeft, bottomRight)
                                    g.DrawLine(backColorPen, bottomLeft + New Size(1, -1), bottomRight + New Size(-1, -1))
                                Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                                    Using gridPen As Pen = New Pen(dgv.GridColor)
                                        g.DrawLine(gridPen, bottomLeft, bottomRight)
                                    End Using
                                Case DataGridViewAdvancedCellBorderStyle.Single
                                    Using gridPen As Pen = New Pen(dgv.GridColor)
                                        g.DrawLine(gridPen, bottomLeft, bottomRight)
                                    End Using
                            End Select
                    End Select
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Shrinks a span's bounds to the area left for content. It trims one pixel where the span
        ''' touches the header edges and removes the divider of the last spanned column and row. It
        ''' optionally removes the inherited padding, then removes the border widths taken from the
        ''' grid's AdvancedCellBorderStyle. Padding is ignored unless blsIgnorePadding is False.
        ''' </summary>
        Public Shared Function CalcContentBounds(cs As CellSpan, rcBounds As Rectangle, Optional blsIgnorePadding As Boolean = True) As Rectangle
            Dim rcText As Rectangle = rcBounds
            Dim cell As DataGridViewCell = cs.Cell
            Dim dgv As System.Windows.Forms.DataGridView = cell.DataGridView
            Dim preview As DataGridViewAdvancedBorderStyle = dgv.AdvancedCellBorderStyle

            ' A span in the first displayed scrolling column loses one pixel on the left when row
            ' headers are shown. A span in the first displayed scrolling row loses one at the top
            ' when column headers are shown.
            If dgv.RowHeadersVisible AndAlso cell.ColumnIndex = dgv.FirstDisplayedScrollingColumnIndex Then
                rcText.X += 1
                rcText.Width -= 1
            End If
            If cell.RowIndex = dgv.FirstDisplayedScrollingRowIndex Then
                If dgv.ColumnHeadersVisible Then
                    rcText.Y += 1
                    rcText.Height -= 1
                End If
            End If
            ' The divider belongs to the last column the span covers, clamped to the grid. Anchor
            ' column 3 with ColumnSpan 2 uses column 4; with only four columns, the clamp gives
            ' column 3.
            With dgv.Columns(Math.Min(cell.ColumnIndex + cs.ColumnSpan, dgv.ColumnCount) - 1)
                Dim vdb As Integer = .DividerWidth
                If vdb > 0 Then
                    Select Case True
                        Case preview.All > DataGridViewAdvancedCellBorderStyle.NotSet,
                             preview.Right > DataGridViewAdvancedCellBorderStyle.NotSet
                            rcText.Width -= .DividerWidth
                    End Select
                End If
            End With

            ' Same for the last spanned row. As in PaintBorder, the bottom test needs a style
            ' above None, while the right test needs one above NotSet.
            With dgv.Rows(Math.Min(cell.RowIndex + cs.RowSpan, dgv.RowCount) - 1)
                Dim fhb As Integer = .DividerHeight
                If fhb > 0 Then
                    Select Case True
                        Case preview.All > DataGridViewAdvancedCellBorderStyle.NotSet,
                             preview.Bottom > DataGridViewAdvancedCellBorderStyle.None
                            rcText.Height -= .DividerHeight
                    End Select
                End If
            End With

            ' Padding moves the origin by its left and top values and shrinks the size by its
            ' horizontal and vertical totals.
            If Not blsIgnorePadding Then
                Dim pad As Padding = cell.InheritedStyle.Padding
                rcText.X += pad.Left
                rcText.Y += pad.Top
                rcText.Height -= pad.Vertical
                rcText.Width -= pad.Horizontal
            End If

            ' Inflate with a negative height trims both top and bottom: Inflate(0, -1) turns Y 0,
            ' height 20 into Y 1, height 18. The double styles trim two pixels at each end. Widths
            ' are untouched for these styles.
            Select Case preview.All
                Case DataGridViewAdvancedCellBorderStyle.Inset
                    rcText.Inflate(0, -1)
                Case DataGridViewAdvancedCellBorderStyle.Outset
                    rcText.Inflate(0, -1)
                Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                    rcText.Inflate(0, -2)
                Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                    rcText.Inflate(0, -2)
                Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                    rcText.Inflate(0, -1)
                ' Single here trims one pixel from the right and bottom without moving the origin.
                Case DataGridViewAdvancedCellBorderStyle.Single
                    rcText.Width -= 1
                    rcText.Height -= 1
                Case DataGridViewAdvancedCellBorderStyle.None
                ' Per-side trims: top and bottom lose one pixel for each single-line style and two
                ' for the double ones. Left and right change only for Single, which moves the left
                ' edge in by one and takes two off the right.
                Case DataGridViewAdvancedCellBorderStyle.NotSet
                    Select Case preview.Top
                        Case DataGridViewAdvancedCellBorderStyle.Inset
                            rcText.Y += 1
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                            rcText.Y += 2
                            rcText.Height -= 2
                        Case DataGridViewAdvancedCellBorderStyle.None
                        Case DataGridViewAdvancedCellBorderStyle.Outset
                            rcText.Y += 1
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                            rcText.Y += 2
                            rcText.Height -= 2
                        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                            rcText.Y += 1
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.Single
                            rcText.Y += 1
                            rcText.Height -= 1
                    End Select
                    Select Case preview.Left
                        Case DataGridViewAdvancedCellBorderStyle.Inset
                        Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                        Case DataGridViewAdvancedCellBorderStyle.None
                        Case DataGridViewAdvancedCellBorderStyle.Outset
                        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                        Case DataGridViewAdvancedCellBorderStyle.Single
                            rcText.X += 1
                            rcText.Width -= 1
                    End Select
                    Select Case preview.Right
                        Case DataGridViewAdvancedCellBorderStyle.Inset
                        Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                        Case DataGridViewAdvancedCellBorderStyle.None
                        Case DataGridViewAdvancedCellBorderStyle.Outset
                        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                        Case DataGridViewAdvancedCellBorderStyle.Single
                            rcText.Width -= 2
                    End Select
                    Select Case preview.Bottom
                        Case DataGridViewAdvancedCellBorderStyle.Inset
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                            rcText.Height -= 2
                        Case DataGridViewAdvancedCellBorderStyle.None
                        Case DataGridViewAdvancedCellBorderStyle.Outset
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                            rcText.Height -= 2
                        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.Single
                            rcText.Height -= 1
                    End Select
            End Select

            Return rcText
        End Function

        ''' <summary>
        ''' Same trimming as the CellSpan overload, but for one cell with the border style passed
        ''' in. It differs in three ways. When column headers are hidden, the first displayed row
        ''' grows one pixel upward instead of being left alone. The cell's own column and row
        ''' dividers are removed only when blsSingleVert or blsSingleHorz is set. All set to Single
        ''' trims on every side.
        ''' </summary>
        Public Shared Function CalcContentBounds(ByVal rc As DataGridViewCell, ByVal rcBounds As Rectangle, ByVal preview As DataGridViewAdvancedBorderStyle, Optional blsSingleVert As Boolean = False, Optional blsSingleHorz As Boolean = False, Optional blsIgnorePadding As Boolean = True) As Rectangle
            Dim rcText As Rectangle = rcBounds
            Dim dgv As System.Windows.Forms.DataGridView = rc.DataGridView

            If dgv.RowHeadersVisible AndAlso rc.ColumnIndex = dgv.FirstDisplayedScrollingColumnIndex Then
                rcText.X += 1
                rcText.Width -= 1
            End If
            If rc.RowIndex = dgv.FirstDisplayedScrollingRowIndex Then
                If dgv.ColumnHeadersVisible Then
                    rcText.Y += 1
                    rcText.Height -= 1
                Else
                    rcText.Y -= 1
                    rcText.Height += 1
                End If
            End If

            ' The divider width comes from the cell's own column, with no span lookup, and counts
            ' only when the right side has a style above NotSet.
            If blsSingleVert Then
                Dim iWidth As Integer = rc.OwningColumn.DividerWidth
                Select Case True
                    Case preview.All > DataGridViewAdvancedCellBorderStyle.NotSet,
                        preview.Right > DataGridViewAdvancedCellBorderStyle.NotSet
                        rcText.Width -= iWidth
                End Select
            End If

            If blsSingleHorz Then
                Dim iHeight As Integer = rc.OwningRow.DividerHeight
                Select Case True
                    Case preview.All > DataGridViewAdvancedCellBorderStyle.NotSet,
                        preview.Bottom > DataGridViewAdvancedCellBorderStyle.None
                        rcText.Height -= iHeight
                End Select
            End If

            If Not blsIgnorePadding Then
                Dim pad As Padding = rc.InheritedStyle.Padding
                rcText.X += pad.Left
                rcText.Y += pad.Top
                rcText.Height -= pad.Vertical
                rcText.Width -= pad.Horizontal
            End If

            Select Case preview.All
                Case DataGridViewAdvancedCellBorderStyle.Inset
                    rcText.Inflate(0, -1)
                Case DataGridViewAdvancedCellBorderStyle.Outset
                    rcText.Inflate(0, -1)
                Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                    rcText.Inflate(0, -2)
                Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                    rcText.Inflate(0, -2)
                Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                    rcText.Inflate(0, -1)
                ' Width loses one pixel, then Inflate(-1, -1) takes one from every side:
                ' (0,0,100,20) becomes (1,1,97,18).
                Case DataGridViewAdvancedCellBorderStyle.Single
                    rcText.Width -= 1
                    rcText.Inflate(-1, -1)
                Case DataGridViewAdvancedCellBorderStyle.None
                Case DataGridViewAdvancedCellBorderStyle.NotSet
                    Select Case preview.Top
                        Case DataGridViewAdvancedCellBorderStyle.Inset
                            rcText.Y += 1
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                            rcText.Y += 2
                            rcText.Height -= 2
                        Case DataGridViewAdvancedCellBorderStyle.None
                        Case DataGridViewAdvancedCellBorderStyle.Outset
                            rcText.Y += 1
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                            rcText.Y += 2
                            rcText.Height -= 2
                        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                            rcText.Y += 1
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.Single
                            rcText.Y += 1
                            rcText.Height -= 1
                    End Select
                    Select Case preview.Left
                        Case DataGridViewAdvancedCellBorderStyle.Inset
                        Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                        Case DataGridViewAdvancedCellBorderStyle.None
                        Case DataGridViewAdvancedCellBorderStyle.Outset
                        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                        Case DataGridViewAdvancedCellBorderStyle.Single
                            rcText.X += 1
                            rcText.Width -= 1
                    End Select
                    Select Case preview.Right
                        Case DataGridViewAdvancedCellBorderStyle.Inset
                        Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                        Case DataGridViewAdvancedCellBorderStyle.None
                        Case DataGridViewAdvancedCellBorderStyle.Outset
                        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                        Case DataGridViewAdvancedCellBorderStyle.Single
                            rcText.Width -= 2
                    End Select
                    Select Case preview.Bottom
                        Case DataGridViewAdvancedCellBorderStyle.Inset
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.InsetDouble
                            rcText.Height -= 2
                        Case DataGridViewAdvancedCellBorderStyle.None
                        Case DataGridViewAdvancedCellBorderStyle.Outset
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble
                            rcText.Height -= 2
                        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
                            rcText.Height -= 1
                        Case DataGridViewAdvancedCellBorderStyle.Single
                            rcText.Height -= 1
                    End Select
            End Select

            Return rcText
        End Function

        ''' <summary>
        ''' Adjusts a border style for the piece at rowIndex, colIndex of a span anchored at cs.Cell
        ''' so that only the span's outer edges keep borders. Top goes for rows below the anchor,
        ''' bottom for rows above the last spanned row, left for columns right of the anchor, and
        ''' right for columns left of the last spanned one. blsLastRow and blsLastCol report whether
        ''' the piece lies on the bottom row or right column. DataGridViewAdvancedBorderStyle is a
        ''' class, so the returned object is the argument itself and the caller's object changes
        ''' too.
        ''' </summary>
        Public Shared Function GetDataGridViewAdvancedBorderStyle(ByVal cs As CellSpan, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal rowIndex As Integer, ByVal colIndex As Integer, ByRef blsLastCol As Boolean, ByRef blsLastRow As Boolean) As DataGridViewAdvancedBorderStyle
            Dim cell As DataGridViewCell = cs.Cell
            Dim dgv As System.Windows.Forms.DataGridView = cell.DataGridView
            Dim currentRowIndex, bottomRow, currentColIndex, rightCol As Integer
            currentRowIndex = cell.RowIndex
            currentColIndex = cell.ColumnIndex
            ' Example: an anchor at row 2, column 1 with RowSpan 3 and ColumnSpan 2 gives
            ' bottomRow 4 and rightCol 2. The piece at row 3, column 2 loses top, bottom and left
            ' but keeps right. It reports blsLastRow False and blsLastCol True.
            bottomRow = Math.Min(currentRowIndex + cs.RowSpan, dgv.RowCount) - 1
            rightCol = Math.Min(currentColIndex + cs.ColumnSpan, dgv.ColumnCount) - 1
            Dim retAdvancedBorderStyle As DataGridViewAdvancedBorderStyle = advancedBorderStyle
            If rowIndex > currentRowIndex Then
                retAdvancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
            End If

            If rowIndex < bottomRow Then
                retAdvancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
                blsLastRow = False
            Else
                blsLastRow = True
            End If

            If colIndex > currentColIndex Then
                retAdvancedBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.None
            End If

            If colIndex < rightCol Then
                retAdvancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
                blsLastCol = False
            Else
                ' On the span's last column, a grid using Single or SingleVertical cell borders
                ' forces a Single right side, whatever the incoming right style was.
                Select Case dgv.CellBorderStyle
                    Case DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.SingleVertical
                        retAdvancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
                End Select
                blsLastCol = True
            End If

            Return retAdvancedBorderStyle
        End Function

        ''' <summary>
        ''' Computes a span's rectangle in grid client coordinates from scratch. It starts with an
        ''' offset for headers and outer border, adds the widths and heights of visible columns and
        ''' rows before the anchor, adds those inside the span, and subtracts the scrolling offsets.
        ''' intRowIndex can replace the anchor's row, so the same column span can be measured on
        ''' another row. Rectangle.Empty comes back when the span, its cell or its grid is missing.
        ''' </summary>
        Public Shared Function CalculateSpanBounds(ByVal ci As CellSpan, Optional ByVal intRowIndex As Integer = -1) As Rectangle
            If ci Is Nothing Then Return Rectangle.Empty
            Dim cell As DataGridViewCell = ci.Cell
            If cell Is Nothing Then Return Rectangle.Empty
            Dim dgv As System.Windows.Forms.DataGridView = cell.DataGridView
            If dgv Is Nothing Then Return Rectangle.Empty
            Dim firstColumnIndex As Integer = cell.ColumnIndex
            Dim rowIndex As Integer = intRowIndex
            If (rowIndex = -1) Then rowIndex = cell.RowIndex
            Dim firstColumnSpanIndex As Integer = ci.ColumnSpan
            Dim firstRowSpanIndex As Integer = ci.RowSpan
            Dim result As Rectangle = New Rectangle()
            Dim columns As DataGridViewColumnCollection = dgv.Columns
            ' With row headers shown, the span starts after them, and the first displayed
            ' scrolling column starts one pixel further left and is one wider. Without headers,
            ' the start is 1 for Single or SingleVertical grid lines and 0 otherwise.
            If (dgv.RowHeadersVisible) Then
                result.X = dgv.RowHeadersWidth
                If (dgv.FirstDisplayedScrollingColumnIndex = firstColumnIndex) Then
                    result.X -= 1
                    result.Width += 1
                End If
            Else
                Select Case dgv.CellBorderStyle
                    Case DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.SingleVertical
                        result.X = 1
                    Case Else
                        result.X = 0
                End Select
            End If

            ' The top start follows the same rule with the column headers, but it is 1 whenever
            ' column headers are hidden.
            If (dgv.ColumnHeadersVisible) Then
                result.Y = dgv.ColumnHeadersHeight
                If (dgv.FirstDisplayedScrollingRowIndex = rowIndex) Then
                    result.Y -= 1
                    result.Height += 1
                End If
            Else
                result.Y = 1
            End If

            ' Any outer border style adds one pixel to both starts.
            If dgv.BorderStyle <> BorderStyle.None Then
                result.X += 1
                result.Y += 1
            End If

            ' Hidden columns take no space, so only visible ones before the anchor move X.
            ' Example: row headers 41 wide, a border, visible column 0 of width 100, and a span
            ' from column 1 over widths 80 and 60. With column 1 not first displayed and no
            ' scrolling, X is 142 and Width is 140.
            For colTemp As Integer = 0 To firstColumnIndex - 1
                Dim currentColumn As DataGridViewColumn = columns(colTemp)
                If currentColumn.Visible Then result.X += currentColumn.Width
            Next

            For i As Integer = firstColumnIndex To Math.Min(firstColumnIndex + firstColumnSpanIndex, columns.Count) - 1
                Dim currentColumn As DataGridViewColumn = columns(i)
                If currentColumn.Visible Then result.Width += currentColumn.Width
            Next

            Dim rows As DataGridViewRowCollection = dgv.Rows
            For j As Integer = 0 To rowIndex - 1
                If (rows(j).Visible) Then result.Y += rows(j).Height
            Next

            ' Row heights are summed the same way, with the span's last row clamped to the row
            ' count.
            For j As Integer = rowIndex To Math.Min(rowIndex + firstRowSpanIndex, rows.Count) - 1
                If (rows(j).Visible) Then result.Height += rows(j).Height
            Next

            ' Subtracting the scrolling offsets turns layout positions into displayed positions,
            ' so a span scrolled out to the left or top can end up with negative coordinates.
            result.X -= dgv.HorizontalScrollingOffset
            result.Y -= dgv.VerticalScrollingOffset
            Return result
        End Function

        ''' <summary>
        ''' Single-cell version of CalculateSpanBounds. It counts every column and row before the
        ''' cell, visible or not, and starts X at 1 whenever row headers are hidden, regardless of
        ''' the grid line style. It reads the column and row by index without clamping, so the
        ''' cell's column and the chosen row must exist.
        ''' </summary>
        Public Shared Function CalculateBounds(ByVal cell As DataGridViewCell, Optional intRowIndex As Integer = -1) As Rectangle
            If cell Is Nothing Then Return Rectangle.Empty
            Dim dgv As System.Windows.Forms.DataGridView = cell.DataGridView
            If dgv Is Nothing Then Return Rectangle.Empty
            Dim colidx As Integer = cell.ColumnIndex
            Dim rowIndex As Integer = intRowIndex
            If (rowIndex = -1) Then rowIndex = cell.RowIndex
            Dim result As Rectangle = New Rectangle
            Dim columns As DataGridViewColumnCollection = dgv.Columns
            If dgv.RowHeadersVisible = True Then
                result.X = dgv.RowHeadersWidth
                If colidx = dgv.FirstDisplayedScrollingColumnIndex Then
                    result.X -= 1
                    result.Width += 1
                End If
            Else
                result.X = 1
            End If
            If dgv.ColumnHeadersVisible = True Then
                result.Y = dgv.ColumnHeadersHeight
                If rowIndex = dgv.FirstDisplayedScrollingRowIndex Then
                    result.Y -= 1
                    result.Height += 1
                End If
            Else
                result.Y = 1
            End If
            If dgv.BorderStyle <> BorderStyle.None Then
                result.X += 1
                result.Y += 1
            End If
            For i As Integer = 0 To colidx - 1
                result.X += columns.Item(i).Width
            Next
            result.Width += columns.Item(colidx).Width
            For i As Integer = 0 To rowIndex - 1
                result.Y += dgv.Rows.Item(i).Height
            Next
            result.Height += dgv.Rows.Item(rowIndex).Height
            result.X -= dgv.HorizontalScrollingOffset
            result.Y -= dgv.VerticalScrollingOffset
            Return result
        End Function

        ''' <summary>
        ''' Returns the part of the grid's display area where scrolling cells appear. That is the
        ''' display rectangle minus the outer border, the row and column headers, and the leading
        ''' frozen columns and rows.
        ''' </summary>
        Public Shared Function CalculateClientBounds(ByVal dg As System.Windows.Forms.DataGridView) As Rectangle
            With dg
                Dim rc As Rectangle = .DisplayRectangle

                ' When the display rectangle fills the whole client area, the border is removed on
                ' all four sides. Otherwise only the left and top edges move in by one, each
                ' taking one pixel off the size.
                If .BorderStyle > BorderStyle.None Then
                    If rc = .ClientRectangle Then
                        rc.Inflate(-1, -1)
                    Else
                        rc.X += 1 : rc.Width -= 1
                        rc.Y += 1 : rc.Height -= 1
                    End If
                End If

                If .RowHeadersVisible = True Then
                    Dim iOffsetX As Integer = .RowHeadersWidth
                    rc.X += iOffsetX
                    rc.Width -= iOffsetX
                End If

                Dim iHeightOffset As Integer
                If .ColumnHeadersVisible Then
                    iHeightOffset = .ColumnHeadersHeight
                    rc.Y += iHeightOffset : rc.Height -= iHeightOffset
                End If

                'find the location of the right edge of the last frozen column
                With .Columns
                    ' Only the unbroken run of frozen columns from index 0 is removed, and a
                    ' hidden frozen column still counts with its width.
                    For i As Integer = 0 To .Count - 1
                        If .Item(i).Frozen = False Then Exit For

                        rc.X += .Item(i).Width
                        rc.Width -= .Item(i).Width
                    Next
                End With

                'find the location of the bottom edge of the last frozen row
                With .Rows
                    ' Same for frozen rows from index 0, so the scrolling area starts below their
                    ' total height.
                    For i As Integer = 0 To .Count - 1
                        If .Item(i).Frozen = False Then Exit For

                        rc.Y += .Item(i).Height
                        rc.Height -= .Item(i).Height
                    Next
                End With

                Return rc
            End With
        End Function

        ''' <summary>
        ''' Picks the cell after the span on the given row, wrapping to column 0 of the next row;
        ''' past the last row it stays on the grid's last cell. Example: five columns and a span
        ''' from column 3 over two columns give column 5, so the result is column 0 of the next row.
        ''' The next row is one below the given row, not one past the RowSpan.
        ''' </summary>
        Public Shared Function SelectNextCell(ByVal ci As CellSpan, Optional ByVal intRowIndex As Integer = -1, Optional ByVal blsSel As Boolean = True) As DataGridViewCell
            Dim cell As DataGridViewCell = ci.Cell
            Dim colIndex As Integer = cell.ColumnIndex + ci.ColumnSpan
            Dim rowIndex As Integer = intRowIndex
            If rowIndex = -1 Then rowIndex = cell.RowIndex
            If colIndex >= cell.DataGridView.ColumnCount Then
                rowIndex += 1
                If rowIndex >= cell.DataGridView.RowCount Then
                    rowIndex = cell.DataGridView.RowCount - 1
                    colIndex = cell.DataGridView.ColumnCount - 1
                Else
                    colIndex = 0
                End If
            End If

            Dim dgvc As DataGridViewCell = cell.DataGridView.Rows(rowIndex).Cells(colIndex)
            If blsSel Then cell.DataGridView.CurrentCell = dgvc
            Return dgvc
        End Function

        ''' <summary>
        ''' Picks the cell one column left of the anchor, wrapping to the last column of the
        ''' previous row. On row 0 it stays at column 0. The column span plays no part here.
        ''' </summary>
        Public Shared Function SelectPrevCell(ByVal ci As CellSpan, Optional ByVal intRowIndex As Integer = -1, Optional ByVal blsSel As Boolean = True) As DataGridViewCell
            Dim cell As DataGridViewCell = ci.Cell
            Dim iColumnIndex As Integer = cell.ColumnIndex - 1
            Dim iRowIndex As Integer = intRowIndex
            If iRowIndex = -1 Then iRowIndex = cell.RowIndex
            If iColumnIndex < 0 Then
                If iRowIndex > 0 Then
                    iColumnIndex = cell.DataGridView.ColumnCount - 1
                    iRowIndex -= 1
                Else
                    iColumnIndex = 0
                End If
            End If

            Dim dgvc As DataGridViewCell = cell.DataGridView.Rows(iRowIndex).Cells(iColumnIndex)
            If blsSel Then cell.DataGridView.CurrentCell = dgvc
            Return dgvc
        End Function

        ''' <summary>
        ''' Moves one column left on the given row and stops at column 0 without wrapping.
        ''' </summary>
        Public Shared Function SelectLeftCell(ByVal ci As CellSpan, Optional ByVal intRowIndex As Integer = -1, Optional ByVal blsSel As Boolean = True) As DataGridViewCell
            Dim cell As DataGridViewCell = ci.Cell
            Dim iColumnIndex As Integer = cell.ColumnIndex - 1
            Dim iRowIndex As Integer = intRowIndex
            If iRowIndex = -1 Then iRowIndex = cell.RowIndex
            If iColumnIndex < 0 Then iColumnIndex = 0

            Dim dgvc As DataGridViewCell = cell.DataGridView.Rows(iRowIndex).Cells(iColumnIndex)
            If blsSel Then cell.DataGridView.CurrentCell = dgvc
            Return dgvc
        End Function

        ''' <summary>
        ''' Moves to the first column past the span on the given row, clamped to the last column,
        ''' with no wrap to the next row.
        ''' </summary>
        Public Shared Function SelectRightCell(ByVal ci As CellSpan, Optional ByVal intRowIndex As Integer = -1, Optional ByVal blsSel As Boolean = True) As DataGridViewCell
            Dim cell As DataGridViewCell = ci.Cell
            Dim iColumnIndex As Integer = cell.ColumnIndex + ci.ColumnSpan
            Dim iRowIndex As Integer = intRowIndex
            If iRowIndex = -1 Then iRowIndex = cell.RowIndex
            If iColumnIndex >= cell.DataGridView.ColumnCount Then iColumnIndex = cell.DataGridView.ColumnCount - 1

            Dim dgvc As DataGridViewCell = cell.DataGridView.Rows(iRowIndex).Cells(iColumnIndex)
            If blsSel Then cell.DataGridView.CurrentCell = dgvc
            Return dgvc
        End Function

        ''' <summary>
        ''' Moves one row above the anchor in the given column, clamped to row 0. Unlike the left
        ''' and right methods, the optional index here selects the column, not the row.
        ''' </summary>
        Public Shared Function SelectAboveCell(ByVal ci As CellSpan, Optional ByVal intColIndex As Integer = -1, Optional ByVal blsSel As Boolean = True) As DataGridViewCell
            Dim cell As DataGridViewCell = ci.Cell
            Dim iRowIndex As Integer = cell.RowIndex - 1
            Dim iColumnIndex As Integer = intColIndex
            If iColumnIndex = -1 Then iColumnIndex = cell.ColumnIndex
            If iRowIndex < 0 Then iRowIndex = 0

            Dim dgvc As DataGridViewCell = cell.DataGridView.Rows(iRowIndex).Cells(iColumnIndex)
            If blsSel Then cell.DataGridView.CurrentCell = dgvc
            Return dgvc
        End Function

        ''' <summary>
        ''' Moves to the first row below the span in the given column, clamped to the last row,
        ''' which is the new row when the grid shows one.
        ''' </summary>
        Public Shared Function SelectBelowCell(ByVal ci As CellSpan, Optional ByVal intColIndex As Integer = -1, Optional ByVal blsSel As Boolean = True) As DataGridViewCell
            Dim cell As DataGridViewCell = ci.Cell
            Dim iRowIndex As Integer = cell.RowIndex + ci.RowSpan
            Dim iColumnIndex As Integer = intColIndex
            If iColumnIndex = -1 Then iColumnIndex = cell.ColumnIndex
            If iRowIndex >= cell.DataGridView.RowCount Then iRowIndex = cell.DataGridView.RowCount - 1

            Dim dgvc As DataGridViewCell = cell.DataGridView.Rows(iRowIndex).Cells(iColumnIndex)
            If blsSel Then cell.DataGridView.CurrentCell = dgvc
            Return dgvc
        End Function
    End Class
End Namespace
