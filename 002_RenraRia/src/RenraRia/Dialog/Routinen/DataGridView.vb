Imports System.Windows.Forms.VisualStyles
Imports System.ComponentModel
Imports RenraRia.Extensions.extColor

Namespace RenraRia.Dialog.Routinen
#Region " DataGridView "
''' <summary>
''' The class has the same name as the WinForms control, so inside it the bare name DataGridView
''' means this class; that is why parameters and locals spell out System.Windows.Forms.DataGridView.
''' </summary>
Public Class DataGridView

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' DataGridView: Row nach oben verschieben.
  ''' </summary>
  ''' <param name="grid">DataGridView.</param>
  '''
  ''' <history>
  ''' 13.09.2014  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Sub MoveUp( _
   ByVal grid As System.Windows.Forms.DataGridView)
    ' Moves every selected, movable row one position up. The selected indices are gathered, sorted
    ' ascending and processed from the top; each row is removed and the same row object is
    ' inserted one index higher, which pushes its upper neighbour down by one. Example: rows 3 and
    ' 4 selected, row 2 not: 3 goes to 2 (old 2 drops to 3), then 4 goes to 3 (old 2 drops to 4),
    ' so the block ends at 2 and 3 with old row 2 below it. The selection and the current cell
    ' then follow the rows to their new indices.
    Dim indices() As Int32
    Dim curCol As Int32, curRow As Int32, frozenCount As Int32
    Dim indexList As List(Of Int32)
    Dim row As DataGridViewRow
    Dim i As Int32, j As Int32, k As Int32

    With grid
      Try
        ' With no rows there is nothing to move; leaving from inside the Try still passes through
        ' the Finally block.
        If .RowCount = 0 Then Exit Sub

        ' Ausgewählte Row Index aufzählen.
        indexList = New List(Of Int32) : frozenCount = 0
        ' Counts the leading frozen rows. Frozen rows form a block at the top, so the loop stops
        ' at the first unfrozen one. Example: rows 0 and 1 frozen and row 2 not gives frozenCount
        ' = 2.
        For Each row In .Rows

          If Not row.Frozen Then Exit For
          frozenCount += 1

        Next
        With .SelectedRows
          For i = 0 To .Count - 1

            ' Only rows strictly below the first unfrozen row qualify, because a row at index
            ' frozenCount would have to move into the frozen block. With no frozen rows this
            ' excludes row 0, which has no row above it. The placeholder new row is never moved.
            If .Item(i).Index > frozenCount AndAlso Not .Item(i).IsNewRow Then

              indexList.Add(.Item(i).Index)

            End If

          Next
        End With
        If indexList.Count = 0 Then Exit Sub
        ' The sort puts the indices in ascending order, whatever order SelectedRows lists them in.
        ' Ascending processing makes adjacent selected rows move up together as one block, as in
        ' the example for this method.
        indices = indexList.ToArray : Array.Sort(indices)

        ' Aktuelle Zelle auslesen, Index.
        curRow = -1 : curCol = -1
        ' -1 in both values means there was no current cell; curRow is later compared against the
        ' moved indices.
        If Not .CurrentCell Is Nothing Then

          curRow = .CurrentCell.RowIndex
          curCol = .CurrentCell.ColumnIndex

        End If

        ' Layout is suspended while the rows are removed and reinserted one at a time.
        .SuspendLayout()

        ' Rows löschen und neu einfügen.
        For j = 0 To indices.GetUpperBound(0)

          ' The indices are ascending, so the smallest one is tested first. Leaving here still
          ' runs the Finally block and ResumeLayout.
          If indices(j) <= 0 Then Exit Sub
          ' The row object is kept before RemoveAt so that the very same row, with its cells and
          ' values, is inserted again instead of a new one.
          row = .Rows.Item(indices(j))

          ' Selection is cleared before the move and set again in a separate pass afterwards, so
          ' the final selection lands on the rows' new indices.
          .Rows.Item(indices(j)).Selected = False
          .Rows.RemoveAt(indices(j))
          ' Inserting at indices(j) - 1 puts the row above its old upper neighbour, which now sits
          ' at indices(j).
          .Rows.Insert(indices(j) - 1, row)

        Next

        ' Aktuelle Zelle wiederherstellen.
        If curRow > 0 AndAlso Array.IndexOf(indices, curRow) >= 0 Then .CurrentCell = .Rows(curRow - 1).Cells(curCol)

        ' Rows auswählen.
        For k = 0 To indices.GetUpperBound(0)

          ' Each moved row now sits one index above the index it was collected at; for example,
          ' collected index 4 is reselected at 3.
          .Rows(indices(k) - 1).Selected = True

        Next

        indices = Nothing

      Finally

        ' Runs on every exit path, including the early Exit Sub statements inside the Try.
        .ResumeLayout()

      End Try
    End With

  End Sub

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' DataGridView: Row nach unten verschieben.
  ''' </summary>
  ''' <param name="grid">DataGridView.</param>
  '''
  ''' <history>
  ''' 13.09.2014  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Sub MoveDn( _
   ByVal grid As System.Windows.Forms.DataGridView)
    ' Moves every selected, movable row one position down, mirroring MoveUp. The indices are
    ' sorted ascending but processed from the largest, so the lowest row moves first and the rows
    ' above it follow into the freed places. Example: rows 2 and 3 selected: 3 goes to 4 (old 4
    ' rises to 3), then 2 goes to 3 (old 4 rises to 2), leaving the block at 3 and 4. Frozen rows
    ' are skipped outright instead of being counted.
    Dim indices() As Int32
    Dim curCol As Int32, curRow As Int32
    Dim indexList As List(Of Int32)
    Dim row As DataGridViewRow
    Dim reserved As Int32, i As Int32, j As Int32, k As Int32

    With grid
      Try
        If .RowCount = 0 Then Exit Sub

        ' Ausgewählte Row Index aufzählen.
        indexList = New List(Of Int32)
        With .SelectedRows
          For i = 0 To .Count - 1

            ' Frozen rows and the placeholder new row are excluded; unlike MoveUp, no frozen-count
            ' threshold is used.
            If Not .Item(i).Frozen AndAlso Not .Item(i).IsNewRow Then

              indexList.Add(.Item(i).Index)

            End If

          Next
        End With
        If indexList.Count = 0 Then Exit Sub
        ' Ascending order lets the loop below walk the array backwards, from the highest index
        ' down.
        indices = indexList.ToArray : Array.Sort(indices)

        ' Aktuelle Zelle auslesen, Index.
        curRow = -1 : curCol = -1
        If Not .CurrentCell Is Nothing Then

          curRow = .CurrentCell.RowIndex
          curCol = .CurrentCell.ColumnIndex

        End If

        .SuspendLayout()
        ' reserved is the number of trailing rows that a movable row must stay above: the last
        ' data row itself, plus the placeholder new row when AllowUserToAddRows is on. Example:
        ' RowCount 5 with the new row at 4 gives reserved 2 and a limit of 3, so row 3, the last
        ' data row, cannot move down. Without the new row, RowCount is 4, reserved is 1 and the
        ' limit is again 3.
        reserved = 1 : If grid.AllowUserToAddRows Then reserved += 1

        ' Rows löschen und neu einfügen.
        For j = indices.GetUpperBound(0) To 0 Step -1

          ' The largest index is tested first and all later ones are smaller, so this exit can
          ' only happen before any row has moved, namely when the lowest selected row is already
          ' the last data row.
          If indices(j) >= .RowCount - reserved Then Exit Sub
          row = .Rows.Item(indices(j))

          .Rows.Item(indices(j)).Selected = False
          .Rows.RemoveAt(indices(j))
          ' Inserting at indices(j) + 1 puts the row after its old lower neighbour, which RemoveAt
          ' has just shifted up to indices(j).
          .Rows.Insert(indices(j) + 1, row)

        Next

        ' Aktuelle Zelle wiederherstellen.
        If curRow > -1 AndAlso curRow < .RowCount - 1 Then

          ' Takes the current cell one row down whenever it was on any row but the last; the moved
          ' indices are not consulted here.
          .CurrentCell = .Rows(curRow + 1).Cells(curCol)

        End If

        ' Rows auswählen.
        For k = 0 To indices.GetUpperBound(0)

          ' Each moved row now sits one index below the index it was collected at; for example,
          ' collected index 2 is reselected at 3.
          .Rows(indices(k) + 1).Selected = True

        Next

        indices = Nothing

      Finally

        .ResumeLayout()

      End Try
    End With

  End Sub

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' DataGridView: Einzelnes Item löschen (oder alle ausgewählten).
  ''' </summary>
  ''' <param name="grid">DataGridView.</param>
  ''' <param name="index">INDEX des gewünschten Items (-1 = aktuelle Zeile, -2 = alle ausgewählten).</param>
  ''' <returns>TRUE wenn erfolgreich, ansonsten False.</returns>
  '''
  ''' <history>
  ''' 15.09.2014  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function DelItem( _
   ByVal grid As System.Windows.Forms.DataGridView, _
   ByVal index As Int32) As Boolean
    ' Deletes rows in a mode chosen by index: -2 removes every selected row, -1 removes the row of
    ' the current cell, and 0 or above removes that row, clamped to the last row. After -2 and -1
    ' the current cell goes back to the same row and column index, clamped to the new last row.
    ' The result is False for an empty grid, for -2 or -1 with nothing selected, and for -1 when
    ' no rows remain. It is True otherwise, including for indices below -2, where nothing is
    ' deleted.
    Dim colIndex As Int32, rowIndex As Int32, i As Int32
    Dim ex As Exception
    Dim curCol As Int32, curRow As Int32
    Dim rows As DataGridViewRowCollection

    With grid
      ' Exit Function leaves the Boolean result at its default, False.
      If .RowCount = 0 Then Exit Function
      rows = .Rows

      Select Case index

        ' Indices below -2 select no action, and the function still falls through to Return True.
        Case Is < -2

          ' Ungültiger Index.

        Case -2

          ' Mode -2 needs at least one selected row, and then it reads CurrentCell to get the row
          ' and column to restore afterwards.
          If .SelectedRows.Count = 0 Then Exit Function

          rowIndex = .CurrentCell.RowIndex
          colIndex = .CurrentCell.ColumnIndex

          ' Exceptions thrown inside this Try are caught by the empty Catch below, after which the
          ' function goes on to Return True.
          Try

            .SuspendLayout()

            ' DeleteItems.
            For i = .SelectedRows.Count - 1 To 0 Step -1

              ' Deleting a selected row also drops it from SelectedRows, so the loop runs from the
              ' last entry down and i always points at an entry that still exists. Example: three
              ' selected entries are removed at i = 2, 1 and 0.
              rows.RemoveAt(.SelectedRows(i).Index)

            Next

            ' CurrentCell.
            Select Case True

              ' When no selection is left, the function returns at once without touching
              ' CurrentCell; the Finally still resumes layout.
              Case .SelectedRows.Count = 0

                Return True

              ' The saved row index lies past the end once rows at or below it were deleted.
              ' Example: 6 rows, current row 5, and rows 4 and 5 deleted leaves RowCount 4, so the
              ' current cell goes to row 3.
              Case rowIndex >= .RowCount

                .CurrentCell = .Rows(.RowCount - 1).Cells(colIndex)

              Case Else

                ' Otherwise the current cell stays at the same row index, which now holds
                ' whichever row has shifted into it.
                .CurrentCell = .Rows(rowIndex).Cells(colIndex)

            End Select

          Catch ex

            ' Refresh.

          Finally

            .ResumeLayout()

          End Try

        Case -1

          ' The guard tests SelectedRows, while the row that is removed is the one holding
          ' CurrentCell.
          If .SelectedRows.Count = 0 Then Exit Function

          curRow = .CurrentCell.RowIndex
          curCol = .CurrentCell.ColumnIndex
          rows.RemoveAt(curRow)
          ' Removing the last row leaves curRow equal to the new count, so it is pulled back by
          ' one. Example: 4 rows and current row 3 leaves 3 rows and current row 2.
          If curRow >= rows.Count Then curRow = rows.Count - 1
          ' curRow is -1 only when the removed row was the only one; the function then returns
          ' False, since there is no cell left to make current.
          If curRow = -1 Then Exit Function
          .CurrentCell = .Rows(curRow).Cells(curCol)

        Case Else

          ' Indices at or past the end remove the last row instead. Example: 3 rows and index 7
          ' removes row 2.
          If index >= rows.Count Then

            rows.RemoveAt(rows.Count - 1)

          Else

            rows.RemoveAt(index)

          End If

      End Select
      rows = Nothing

    End With

    ' Reached by mode -2 when it does not return early, by mode -1 when rows remain, by the
    ' explicit index mode, and by indices below -2.
    Return True

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Liefert die primäre und sekundäre Kontrastfarbe.
  ''' </summary>
  ''' <param name="baseColor">Primäre Farbe.</param>
  ''' <param name="darkColor">Kontrastfarbe, dunkel.</param>
  ''' <param name="lightColor">Kontrastfarbe, hell.</param>
  '''
  ''' <history>
  ''' 17.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Sub GetContrastedColors( _
   ByVal baseColor As Color, _
   ByRef darkColor As Color, _
   ByRef lightColor As Color)
    ' Picks a dark and a light border color for a given back color. Each system color, ControlDark
    ' and ControlLightLight, is used as it is unless ColorDistance finds it too close to
    ' baseColor; in that case a shade that ControlPaint derives from baseColor takes its place.
    ' The threshold is 2000 in high-contrast mode and 1000 otherwise, and high contrast also uses
    ' the stronger DarkDark and LightLight shades. Example: distDark = 1500 gives ControlDark in
    ' normal mode (1500 ≥ 1000) but DarkDark(baseColor) in high-contrast mode (1500 < 2000).
    Dim distDark As Int32, distLight As Int32, highContrast As Boolean

    distDark = ColorDistance(baseColor, SystemColors.ControlDark)
    distLight = ColorDistance(baseColor, SystemColors.ControlLightLight)
    highContrast = SystemInformation.HighContrast

    If highContrast Then

      If distDark < 2000 Then

        darkColor = ControlPaint.DarkDark(baseColor)

      Else

        darkColor = SystemColors.ControlDark

      End If

      If distLight < 2000 Then

        lightColor = ControlPaint.LightLight(baseColor)

      Else

        lightColor = SystemColors.ControlLightLight

      End If

    Else

      ' Normal mode uses ControlPaint.Dark and Light, which give milder shades than the DarkDark
      ' and LightLight used under high contrast.
      If distDark < 1000 Then

        darkColor = ControlPaint.Dark(baseColor)

      Else

        darkColor = SystemColors.ControlDark

      End If

      If distLight < 1000 Then

        lightColor = ControlPaint.Light(baseColor)

      Else

        lightColor = SystemColors.ControlLightLight

      End If

    End If

  End Sub

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Zeichnet die Rahmen für Zellen.
  ''' </summary>
  ''' <param name="cell">DataGridViewCell.</param>
  ''' <param name="gfx">Bild.</param>
  ''' <param name="clipBounds">GetClipBounds des Bildes.</param>
  ''' <param name="cellBounds">Mindestens der Bounds-Zellbereich, nicht kleiner.</param>
  ''' <param name="cellStyle">Der Style für die Zelle.</param>
  ''' <param name="advancedBorderStyle">Border Style.</param>
  ''' <param name="paintColumnDivider">Ansteuerung des Zeichnens einer Spalte.</param>
  ''' <param name="paintRowDivider">Ansteuerung des Zeichnens einer Zeile.</param>
  '''
  ''' <history>
  ''' 10.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Sub PaintBorder( _
   ByVal cell As DataGridViewCell, _
   ByVal gfx As Graphics, _
   ByVal clipBounds As Rectangle, _
   ByVal cellBounds As Rectangle, _
   ByVal cellStyle As DataGridViewCellStyle, _
   ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, _
   Optional ByVal paintColumnDivider As Boolean = False, _
   Optional ByVal paintRowDivider As Boolean = False)
    ' Paints one cell's column divider, row divider and border into gfx. First the divider strips
    ' are cut off the right and bottom of cellBounds, and the corner points move inward by the
    ' divider size so that the border lines sit inside what is left. A uniform style in
    ' advancedBorderStyle.All draws all four edges and then returns; only when All is NotSet are
    ' Top, Left, Right and Bottom drawn one by one. Inset styles draw a dark top and left and a
    ' light right and bottom, and Outset styles do the reverse.
    Dim lightColor As Color, darkColor As Color
    Dim grid As System.Windows.Forms.DataGridView = cell.DataGridView
    Dim bottomLeft As Point
    ' Corner points are inclusive pixel positions, while Right and Bottom lie one past the cell,
    ' hence the -1. Example: cellBounds (10, 20, 100, 30) gives topRight (109, 20), bottomLeft
    ' (10, 49) and bottomRight (109, 49).
    Dim topLeft As Point = cellBounds.Location
    Dim bottomRight As Point
    Dim topRight As Point = topLeft

    topRight.X = cellBounds.Right - 1
    bottomLeft = topLeft : bottomLeft.Y = cellBounds.Bottom - 1
    bottomRight = bottomLeft : bottomRight.X = topRight.X
    GetContrastedColors(cellStyle.BackColor, darkColor, lightColor)

    ' Both pens are disposed when the Using block ends, including when it is left through one of
    ' the Exit Sub statements inside it.
    Using darkPen As New Pen(darkColor), lightPen As New Pen(lightColor)

      ' column divider
      If paintColumnDivider Then

        With cell.OwningColumn
          If .DividerWidth > 0 Then

            ' Because the enum runs NotSet, None, Single and onward, the right edge passes this
            ' test for any explicit style, None included.
            If advancedBorderStyle.All > DataGridViewAdvancedCellBorderStyle.NotSet _
             OrElse advancedBorderStyle.Right > DataGridViewAdvancedCellBorderStyle.NotSet Then

              ' Pulling both right corners in by DividerWidth keeps the border lines to the left
              ' of the divider. Example: a right corner at X 109 with a divider of 3 becomes 106,
              ' and the strip is filled from X 107 to 109.
              topRight.X -= .DividerWidth
              bottomRight.X -= .DividerWidth

              ' Single-line grid border styles fill the divider with GridColor; every other grid
              ' border style uses the system ControlDark brush.
              Select Case grid.CellBorderStyle

                Case DataGridViewCellBorderStyle.Single, _
                 DataGridViewCellBorderStyle.SingleVertical, _
                 DataGridViewCellBorderStyle.SingleHorizontal

                  Using singleGridBrush As New SolidBrush(grid.GridColor)

                    gfx.FillRectangle(singleGridBrush, topRight.X + 1, cellBounds.Y, .DividerWidth, cellBounds.Height)

                  End Using

                Case Else

                  gfx.FillRectangle(SystemBrushes.ControlDark, topRight.X + 1, cellBounds.Y, .DividerWidth, cellBounds.Height)

              End Select

            End If

          End If
        End With

      End If

      ' row divider
      If paintRowDivider Then

        With cell.OwningRow
          If .DividerHeight > 0 Then

            ' Here Bottom must be more than None, so a Bottom of None does not cut the divider
            ' off.
            If advancedBorderStyle.All > DataGridViewAdvancedCellBorderStyle.NotSet _
             OrElse advancedBorderStyle.Bottom > DataGridViewAdvancedCellBorderStyle.None Then

              ' Moving the bottom corners up keeps the bottom border above the divider strip,
              ' which is filled just below them.
              bottomLeft.Y -= .DividerHeight
              bottomRight.Y -= .DividerHeight

              Select Case grid.CellBorderStyle

                Case DataGridViewCellBorderStyle.Single, _
                 DataGridViewCellBorderStyle.SingleVertical, _
                 DataGridViewCellBorderStyle.SingleHorizontal

                  Using singleGridBrush As New SolidBrush(grid.GridColor)

                    gfx.FillRectangle(singleGridBrush, cellBounds.X, bottomLeft.Y + 1, cellBounds.Width, .DividerHeight)

                  End Using

                Case Else

                  gfx.FillRectangle(SystemBrushes.ControlDark, cellBounds.X, bottomLeft.Y + 1, cellBounds.Width, .DividerHeight)

              End Select

            End If

          End If
        End With

      End If

      ' cell borders
      If advancedBorderStyle.All <> DataGridViewAdvancedCellBorderStyle.NotSet Then

        ' A uniform style draws all four edges and leaves the sub, so the per-side Select blocks
        ' further down run only when All is NotSet.
        Select Case advancedBorderStyle.All

          ' Inset uses dark for the top and left and light for the right and bottom, which makes
          ' the cell look sunk.
          Case DataGridViewAdvancedCellBorderStyle.Inset

            ' top, left, right, bottom
            gfx.DrawLine(darkPen, topLeft, topRight) : gfx.DrawLine(darkPen, topLeft, bottomLeft) : gfx.DrawLine(lightPen, topRight, bottomRight) : gfx.DrawLine(lightPen, bottomLeft, bottomRight)
            Exit Sub

          ' InsetDouble repeats the Inset lines one pixel further in; the Offset calls move every
          ' corner one pixel diagonally toward the centre.
          Case DataGridViewAdvancedCellBorderStyle.InsetDouble

            ' top, left, right, bottom
            gfx.DrawLine(darkPen, topLeft, topRight) : gfx.DrawLine(darkPen, topLeft, bottomLeft) : gfx.DrawLine(lightPen, topRight, bottomRight) : gfx.DrawLine(lightPen, bottomLeft, bottomRight)

            ' top, left, right, bottom
            topLeft.Offset(1, 1) : topRight.Offset(-1, 1) : bottomLeft.Offset(1, -1) : bottomRight.Offset(-1, -1)
            gfx.DrawLine(darkPen, topLeft, topRight) : gfx.DrawLine(darkPen, topLeft, bottomLeft) : gfx.DrawLine(lightPen, topRight, bottomRight) : gfx.DrawLine(lightPen, bottomLeft, bottomRight)
            Exit Sub

          Case DataGridViewAdvancedCellBorderStyle.None

            Exit Sub

          ' Outset swaps the two pens, which makes the cell look raised.
          Case DataGridViewAdvancedCellBorderStyle.Outset

            ' right, bottom, top, left
            gfx.DrawLine(darkPen, topRight, bottomRight) : gfx.DrawLine(darkPen, bottomLeft, bottomRight) : gfx.DrawLine(lightPen, topLeft, topRight) : gfx.DrawLine(lightPen, topLeft, bottomLeft)
            Exit Sub

          Case DataGridViewAdvancedCellBorderStyle.OutsetDouble

            ' right, bottom, top, left
            gfx.DrawLine(darkPen, topRight, bottomRight) : gfx.DrawLine(darkPen, bottomLeft, bottomRight) : gfx.DrawLine(lightPen, topLeft, topRight) : gfx.DrawLine(lightPen, topLeft, bottomLeft)

            ' right, bottom, top, left
            topLeft.Offset(1, 1) : topRight.Offset(-1, 1) : bottomLeft.Offset(1, -1) : bottomRight.Offset(-1, -1)
            gfx.DrawLine(darkPen, topRight, bottomRight) : gfx.DrawLine(darkPen, bottomLeft, bottomRight) : gfx.DrawLine(lightPen, topLeft, topRight) : gfx.DrawLine(lightPen, topLeft, bottomLeft)
            Exit Sub

          ' OutsetPartial draws the right and bottom in GridColor and the top and left with the
          ' light pen.
          Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

            ' right
            ' bottom
            Using gridPen As New Pen(grid.GridColor)
              gfx.DrawLine(gridPen, topRight, bottomRight) : gfx.DrawLine(gridPen, bottomLeft, bottomRight)
            End Using

            ' top
            ' left
            gfx.DrawLine(lightPen, topLeft, topRight) : gfx.DrawLine(lightPen, topLeft, bottomLeft)
            Exit Sub

          Case DataGridViewAdvancedCellBorderStyle.Single

            Using gridPen As New Pen(grid.GridColor)
              ' Width and height are differences between inclusive corners, and DrawRectangle
              ' covers one pixel past the given width, so the outline ends exactly on bottomRight.
              ' Example: corners at 10 and 109 give a width of 99, which covers 10 to 109.
              gfx.DrawRectangle(gridPen, topLeft.X, topLeft.Y, bottomRight.X - topLeft.X, bottomRight.Y - topLeft.Y)
            End Using
            Exit Sub

          Case Else

            Exit Sub

        End Select

      End If

      ' top
      Select Case advancedBorderStyle.Top

        ' Each edge takes its own style here, with the same dark and light assignment as the
        ' uniform cases; None draws nothing.
        Case DataGridViewAdvancedCellBorderStyle.Inset

          gfx.DrawLine(darkPen, topLeft, topRight)

        Case DataGridViewAdvancedCellBorderStyle.InsetDouble

          gfx.DrawLine(darkPen, topLeft, topRight)
          ' The second line of a double style runs one pixel inside the first and is shortened by
          ' a pixel at each end.
          gfx.DrawLine(darkPen, _
            Point.Add(topLeft, New Size(1, 1)), _
            Point.Add(topRight, New Size(-1, 1)))

        Case DataGridViewAdvancedCellBorderStyle.None

        Case DataGridViewAdvancedCellBorderStyle.Outset

          gfx.DrawLine(lightPen, topLeft, topRight)

        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble

          gfx.DrawLine(lightPen, topLeft, topRight)
          gfx.DrawLine(lightPen, _
            Point.Add(topLeft, New Size(1, 1)), _
            Point.Add(topRight, New Size(-1, 1)))

        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

          gfx.DrawLine(lightPen, topLeft, topRight)

        Case DataGridViewAdvancedCellBorderStyle.Single

          Using gridPen As New Pen(grid.GridColor)
            gfx.DrawLine(gridPen, topLeft, topRight)
          End Using

      End Select

      ' left
      Select Case advancedBorderStyle.Left

        Case DataGridViewAdvancedCellBorderStyle.Inset

          gfx.DrawLine(darkPen, topLeft, bottomLeft)

        Case DataGridViewAdvancedCellBorderStyle.InsetDouble

          gfx.DrawLine(darkPen, topLeft, bottomLeft)
          gfx.DrawLine(darkPen, _
            Point.Add(topLeft, New Size(1, 1)), _
            Point.Add(bottomLeft, New Size(1, -1)))

        Case DataGridViewAdvancedCellBorderStyle.None

        Case DataGridViewAdvancedCellBorderStyle.Outset

          gfx.DrawLine(lightPen, topLeft, bottomLeft)

        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble

          gfx.DrawLine(lightPen, topLeft, bottomLeft)
          gfx.DrawLine(lightPen, _
            Point.Add(topLeft, New Size(1, 1)), _
            Point.Add(bottomLeft, New Size(1, -1)))

        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

          gfx.DrawLine(lightPen, topLeft, bottomLeft)

        Case DataGridViewAdvancedCellBorderStyle.Single

          Using gridPen As New Pen(grid.GridColor)
            gfx.DrawLine(gridPen, topLeft, bottomLeft)
          End Using

      End Select

      ' right
      Select Case advancedBorderStyle.Right

        ' On the right edge Inset uses the light pen and Outset the dark one, the reverse of the
        ' top and left edges.
        Case DataGridViewAdvancedCellBorderStyle.Inset

          gfx.DrawLine(lightPen, topRight, bottomRight)

        Case DataGridViewAdvancedCellBorderStyle.InsetDouble

          gfx.DrawLine(lightPen, topRight, bottomRight)
          gfx.DrawLine(lightPen, _
            Point.Add(topRight, New Size(-1, 1)), _
            Point.Add(bottomRight, New Size(-1, -1)))

        Case DataGridViewAdvancedCellBorderStyle.None

        Case DataGridViewAdvancedCellBorderStyle.Outset

          gfx.DrawLine(darkPen, topRight, bottomRight)

        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble

          gfx.DrawLine(darkPen, topRight, bottomRight)
          gfx.DrawLine(darkPen, _
            Point.Add(topRight, New Size(-1, 1)), _
            Point.Add(bottomRight, New Size(-1, -1)))

        ' On the right edge OutsetPartial draws in GridColor, the same as Single.
        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

          Using gridPen As New Pen(grid.GridColor)
            gfx.DrawLine(gridPen, topRight, bottomRight)
          End Using

        Case DataGridViewAdvancedCellBorderStyle.Single

          Using gridPen As New Pen(grid.GridColor)
            gfx.DrawLine(gridPen, topRight, bottomRight)
          End Using

      End Select

      ' bottom
      Select Case advancedBorderStyle.Bottom

        ' The bottom edge follows the right edge: light for Inset, dark for Outset, and GridColor
        ' for OutsetPartial and Single.
        Case DataGridViewAdvancedCellBorderStyle.Inset

          gfx.DrawLine(lightPen, bottomLeft, bottomRight)

        Case DataGridViewAdvancedCellBorderStyle.InsetDouble

          gfx.DrawLine(lightPen, bottomLeft, bottomRight)
          gfx.DrawLine(lightPen, _
            Point.Add(bottomLeft, New Size(1, -1)), _
            Point.Add(bottomRight, New Size(-1, -1)))

        Case DataGridViewAdvancedCellBorderStyle.None

        Case DataGridViewAdvancedCellBorderStyle.Outset

          gfx.DrawLine(darkPen, bottomLeft, bottomRight)

        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble

          gfx.DrawLine(darkPen, bottomLeft, bottomRight)
          gfx.DrawLine(darkPen, _
            Point.Add(bottomLeft, New Size(1, -1)), _
            Point.Add(bottomRight, New Size(-1, -1)))

        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

          Using gridPen As New Pen(grid.GridColor)
            gfx.DrawLine(gridPen, bottomLeft, bottomRight)
          End Using

        Case DataGridViewAdvancedCellBorderStyle.Single

          Using gridPen As New Pen(grid.GridColor)
            gfx.DrawLine(gridPen, bottomLeft, bottomRight)
          End Using

      End Select
    End Using

  End Sub

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Berechnet die Bounds des Content-Bereichs einer Zelle.
  ''' </summary>
  ''' <param name="span">CellSpan.</param>
  ''' <param name="cellBounds">Bounds über die gesamte Zelle, inklusive Border-Bereich.</param>
  ''' <param name="ignorePadding">Das Padding der Zelle nicht berücksichtigen.</param>
  ''' <returns>Bounds des Content-Bereichs.</returns>
  '''
  ''' <history>
  ''' 13.07.2012  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function CalcContentBounds( _
   ByVal span As CellSpan, _
   ByVal cellBounds As Rectangle, _
   Optional ByVal ignorePadding As Boolean = True) As Rectangle
    ' Shrinks a spanned cell's rectangle to its content area in a fixed order: one-pixel insets
    ' next to the headers, then the divider of the last spanned column and row, then the cell
    ' padding if asked for, then the border widths. A uniform All style is handled in one step and
    ' returns; otherwise Top, Left, Right and Bottom are applied separately. Example with All
    ' NotSet, all four sides Single and no header or divider change on (0, 0, 100, 20): top gives
    ' Y 1 and height 19, left gives X 1 and width 99, right gives width 97, and bottom gives
    ' height 18.
    Dim cell As DataGridViewCell
    Dim grid As System.Windows.Forms.DataGridView
    Dim advStyle As DataGridViewAdvancedBorderStyle
    Dim bounds As Rectangle

    cell = span.Cell : grid = cell.DataGridView : advStyle = grid.AdvancedCellBorderStyle
    bounds = cellBounds

    ' Adjust for frozen columns
    If grid.RowHeadersVisible AndAlso cell.ColumnIndex = grid.FirstDisplayedScrollingColumnIndex Then

      ' A cell in the first scrolling column next to visible row headers loses its leftmost pixel,
      ' which is the pixel CalculateSpanBounds adds on the left in the same case.
      bounds.X += 1
      bounds.Width -= 1

    End If

    ' Adjust for frozen rows
    If cell.RowIndex = grid.FirstDisplayedScrollingRowIndex AndAlso grid.ColumnHeadersVisible Then

      ' Likewise, a cell in the first scrolling row below visible column headers loses its top
      ' pixel.
      bounds.Y += 1
      bounds.Height -= 1

    End If

    ' Adjust for last-column divider width
    With grid.Columns(Math.Min(cell.ColumnIndex + span.ColumnSpan, grid.ColumnCount) - 1)
      If .DividerWidth > 0 Then

        If advStyle.All > DataGridViewAdvancedCellBorderStyle.NotSet _
         OrElse advStyle.Right > DataGridViewAdvancedCellBorderStyle.NotSet Then

          bounds.Width -= .DividerWidth

        End If

      End If
    End With

    ' Adjust for last-row divider height
    With grid.Rows(Math.Min(cell.RowIndex + span.RowSpan, grid.RowCount) - 1)
      ' The last spanned row, clamped the same way to RowCount, supplies the divider height.
      If .DividerHeight > 0 Then

        If advStyle.All > DataGridViewAdvancedCellBorderStyle.NotSet _
         OrElse advStyle.Bottom > DataGridViewAdvancedCellBorderStyle.None Then

          bounds.Height -= .DividerHeight

        End If

      End If
    End With

    ' Adjust for the padding
    If Not ignorePadding Then

      Dim cellPadding As Padding

      ' InheritedStyle padding is subtracted only when the caller passes ignorePadding as False;
      ' the default, True, leaves it out.
      cellPadding = cell.InheritedStyle.Padding
      bounds.X += cellPadding.Left
      bounds.Y += cellPadding.Top
      bounds.Height -= cellPadding.Vertical
      bounds.Width -= cellPadding.Horizontal

    End If

    ' Deflate the bounds based on the border style
    If advStyle.All <> DataGridViewAdvancedCellBorderStyle.NotSet Then

      ' Uniform styles take only vertical space: Inflate(0, -n) moves Y down by n and removes 2n
      ' from the height, while the width stays the same. Example: Inset on (0, 0, 100, 20) gives
      ' (0, 1, 100, 18), and InsetDouble gives (0, 2, 100, 16).
      Select Case advStyle.All

        Case DataGridViewAdvancedCellBorderStyle.InsetDouble

          bounds.Inflate(0, -2)

        Case DataGridViewAdvancedCellBorderStyle.Inset

          bounds.Inflate(0, -1)

        Case DataGridViewAdvancedCellBorderStyle.Outset

          bounds.Inflate(0, -1)

        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble

          bounds.Inflate(0, -2)

        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

          bounds.Inflate(0, -1)

        Case DataGridViewAdvancedCellBorderStyle.None

        Case DataGridViewAdvancedCellBorderStyle.Single

          ' A uniform Single style removes one pixel from the width and the height without moving
          ' X or Y.
          bounds.Width -= 1
          bounds.Height -= 1

      End Select

      Return bounds

    End If

    ' top
    Select Case advStyle.Top

      Case DataGridViewAdvancedCellBorderStyle.Outset, DataGridViewAdvancedCellBorderStyle.Inset

        bounds.Y += 1
        bounds.Height -= 1

      Case DataGridViewAdvancedCellBorderStyle.InsetDouble, DataGridViewAdvancedCellBorderStyle.OutsetDouble

        bounds.Y += 2
        bounds.Height -= 2

      ' An empty Case does not fall through in Visual Basic, so None leaves the top unchanged, and
      ' the lines that follow belong to OutsetPartial alone.
      Case DataGridViewAdvancedCellBorderStyle.None
      Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

        bounds.Y += 1
        bounds.Height -= 1

      Case DataGridViewAdvancedCellBorderStyle.Single

        bounds.Y += 1
        bounds.Height -= 1

    End Select

    ' left
    Select Case advStyle.Left

      ' Only a Single left border shifts the content; every other left style leaves X and the
      ' width as they are.
      Case DataGridViewAdvancedCellBorderStyle.Outset, _
       DataGridViewAdvancedCellBorderStyle.Inset, _
       DataGridViewAdvancedCellBorderStyle.InsetDouble, _
       DataGridViewAdvancedCellBorderStyle.None, _
       DataGridViewAdvancedCellBorderStyle.OutsetDouble, _
       DataGridViewAdvancedCellBorderStyle.OutsetPartial

      Case DataGridViewAdvancedCellBorderStyle.Single

        bounds.X += 1
        bounds.Width -= 1

    End Select

    ' right
    Select Case advStyle.Right

      Case DataGridViewAdvancedCellBorderStyle.Outset, _
       DataGridViewAdvancedCellBorderStyle.Inset, _
       DataGridViewAdvancedCellBorderStyle.InsetDouble, _
       DataGridViewAdvancedCellBorderStyle.None, _
       DataGridViewAdvancedCellBorderStyle.OutsetDouble, _
       DataGridViewAdvancedCellBorderStyle.OutsetPartial

      Case DataGridViewAdvancedCellBorderStyle.Single

        ' A Single right border takes two pixels off the width, and the other right styles take
        ' none.
        bounds.Width -= 2

    End Select

    ' bottom
    Select Case advStyle.Bottom

      ' Bottom styles reduce only the height: one pixel for the single-line styles, two for the
      ' doubles, and none for None.
      Case DataGridViewAdvancedCellBorderStyle.Outset, DataGridViewAdvancedCellBorderStyle.Inset

        bounds.Height -= 1

      Case DataGridViewAdvancedCellBorderStyle.OutsetDouble, DataGridViewAdvancedCellBorderStyle.InsetDouble

        bounds.Height -= 2

      Case DataGridViewAdvancedCellBorderStyle.None
      Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

        bounds.Height -= 1

      Case DataGridViewAdvancedCellBorderStyle.Single

        bounds.Height -= 1
    End Select

    Return bounds

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Berechnet die Bounds des Content-Bereichs einer Zelle.
  ''' </summary>
  ''' <param name="cell">Zelle.</param>
  ''' <param name="cellBounds">Bounds über die gesamte Zelle, inklusive Border-Bereich.</param>
  ''' <param name="advStyle">Advanced Border Style.</param>
  ''' <param name="columnDivider">Ist es eine Column?</param>
  ''' <param name="rowDivider">Ist es ein Row?</param>
  ''' <param name="ignorePadding">Das Padding der Zelle nicht berücksichtigen.</param>
  ''' <returns>Bounds des Content-Bereichs.</returns>
  '''
  ''' <history>
  ''' 06.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function CalcContentBounds( _
   ByVal cell As DataGridViewCell, _
   ByVal cellBounds As Rectangle, _
   ByVal advStyle As DataGridViewAdvancedBorderStyle, _
   Optional ByVal columnDivider As Boolean = False, _
   Optional ByVal rowDivider As Boolean = False, _
   Optional ByVal ignorePadding As Boolean = True) As Rectangle
    ' Does the same job as the span overload for a single cell. The border style is passed in
    ' instead of being read from the grid, and the dividers are applied only when columnDivider or
    ' rowDivider is True. In addition, a cell in the first scrolling row without column headers
    ' grows one pixel upward, and a uniform Single style shrinks on all sides. Example: Single on
    ' (0, 0, 100, 20) first gives width 99, and Inflate(-1, -1) then yields (1, 1, 97, 18), the
    ' same result as four separate Single sides.
    Dim grid As System.Windows.Forms.DataGridView = cell.DataGridView
    Dim bounds As Rectangle = cellBounds

    ' Adjust for frozen columns
    If grid.RowHeadersVisible AndAlso cell.ColumnIndex = grid.FirstDisplayedScrollingColumnIndex Then

      bounds.X += 1
      bounds.Width -= 1

    End If

    ' Adjust for frozen rows
    If cell.RowIndex = grid.FirstDisplayedScrollingRowIndex Then

      If grid.ColumnHeadersVisible Then

        bounds.Y += 1
        bounds.Height -= 1

      Else

        ' Compensate for vertical displacement of pressed cell
        bounds.Y -= 1
        bounds.Height += 1

      End If

    End If

    ' Adjust for column divider width
    If columnDivider Then

      ' The divider comes from the cell's own column, not from the last column of a span.
      With cell.OwningColumn
        If .DividerWidth > 0 Then

          If advStyle.All > DataGridViewAdvancedCellBorderStyle.NotSet _
           OrElse advStyle.Right > DataGridViewAdvancedCellBorderStyle.NotSet Then

            bounds.Width -= .DividerWidth

          End If

        End If
      End With

    End If

    ' Adjust for row divider height
    If rowDivider Then

      With cell.OwningRow
        If .DividerHeight > 0 Then

          If advStyle.All > DataGridViewAdvancedCellBorderStyle.NotSet _
           OrElse advStyle.Bottom > DataGridViewAdvancedCellBorderStyle.None Then

            bounds.Height -= .DividerHeight

          End If

        End If
      End With

    End If

    ' Adjust for the padding
    If Not ignorePadding Then

      Dim cellPadding As Padding

      cellPadding = cell.InheritedStyle.Padding
      bounds.X += cellPadding.Left
      bounds.Y += cellPadding.Top
      bounds.Height -= cellPadding.Vertical
      bounds.Width -= cellPadding.Horizontal

    End If

    ' Deflate the bounds based on the border style
    If advStyle.All <> DataGridViewAdvancedCellBorderStyle.NotSet Then

      Select Case advStyle.All

        Case DataGridViewAdvancedCellBorderStyle.Inset

          bounds.Inflate(0, -1)

        Case DataGridViewAdvancedCellBorderStyle.InsetDouble

          bounds.Inflate(0, -2)

        Case DataGridViewAdvancedCellBorderStyle.Outset

          bounds.Inflate(0, -1)

        Case DataGridViewAdvancedCellBorderStyle.OutsetDouble

          bounds.Inflate(0, -2)

        Case DataGridViewAdvancedCellBorderStyle.OutsetPartial
          bounds.Inflate(0, -1)

        Case DataGridViewAdvancedCellBorderStyle.None

        Case DataGridViewAdvancedCellBorderStyle.Single

          bounds.Width -= 1
          bounds.Inflate(-1, -1)

      End Select

      Return bounds

    End If

    ' top
    Select Case advStyle.Top

      Case DataGridViewAdvancedCellBorderStyle.Outset, DataGridViewAdvancedCellBorderStyle.Inset

        bounds.Y += 1
        bounds.Height -= 1

      Case DataGridViewAdvancedCellBorderStyle.InsetDouble, DataGridViewAdvancedCellBorderStyle.OutsetDouble

        bounds.Y += 2
        bounds.Height -= 2

      ' No fall-through here either: None changes nothing, and OutsetPartial takes one pixel, like
      ' Outset.
      Case DataGridViewAdvancedCellBorderStyle.None
      Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

        bounds.Y += 1
        bounds.Height -= 1

      Case DataGridViewAdvancedCellBorderStyle.Single

        bounds.Y += 1
        bounds.Height -= 1

    End Select

    ' left
    Select Case advStyle.Left

      Case DataGridViewAdvancedCellBorderStyle.Outset, _
       DataGridViewAdvancedCellBorderStyle.Inset, _
       DataGridViewAdvancedCellBorderStyle.InsetDouble, _
       DataGridViewAdvancedCellBorderStyle.None, _
       DataGridViewAdvancedCellBorderStyle.OutsetDouble, _
       DataGridViewAdvancedCellBorderStyle.OutsetPartial

      Case DataGridViewAdvancedCellBorderStyle.Single

        bounds.X += 1
        bounds.Width -= 1

    End Select

    ' right
    Select Case advStyle.Right

      Case DataGridViewAdvancedCellBorderStyle.Outset, _
       DataGridViewAdvancedCellBorderStyle.Inset, _
       DataGridViewAdvancedCellBorderStyle.InsetDouble, _
       DataGridViewAdvancedCellBorderStyle.None, _
       DataGridViewAdvancedCellBorderStyle.OutsetDouble, _
       DataGridViewAdvancedCellBorderStyle.OutsetPartial

      Case DataGridViewAdvancedCellBorderStyle.Single

        bounds.Width -= 2

    End Select

    ' bottom
    Select Case advStyle.Bottom

      Case DataGridViewAdvancedCellBorderStyle.Outset, DataGridViewAdvancedCellBorderStyle.Inset

        bounds.Height -= 1

      Case DataGridViewAdvancedCellBorderStyle.OutsetDouble, DataGridViewAdvancedCellBorderStyle.InsetDouble

        bounds.Height -= 2

      Case DataGridViewAdvancedCellBorderStyle.None

      Case DataGridViewAdvancedCellBorderStyle.OutsetPartial

        bounds.Height -= 1

      Case DataGridViewAdvancedCellBorderStyle.Single

        Dim height As Int32 = bounds.Height
        bounds.Height = height - 1

    End Select

    Return bounds

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Liefert die AdvancedBorderStyle für den Rahmen einer bestimmten oder sichtbaren Zelle.
  ''' </summary>
  ''' <param name="span">CellSpan.</param>
  ''' <param name="advStyle">Advanced Border Style.</param>
  ''' <param name="rowIndex">Index der gezeichneten Zeile.</param>
  ''' <param name="columnIndex">Index der gezeichneten Spalte.</param>
  ''' <param name="drawRight">Wird auf TRUE gesetzt, wenn der rechte Rahmen gezeichnet wird.</param>
  ''' <param name="drawBottom">Wird auf TRUE gesetzt, wenn der untere Rahmen gezeichnet wird.</param>
  ''' <returns>AdvancedBorderStyle für die sichtbare Zelle.</returns>
  '''
  ''' <history>
  ''' 08.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function GetDataGridViewAdvancedBorderStyle( _
   ByVal span As CellSpan, _
   ByVal advStyle As DataGridViewAdvancedBorderStyle, _
   ByVal rowIndex As Int32, _
   ByVal columnIndex As Int32, _
   ByRef drawRight As Boolean, _
   ByRef drawBottom As Boolean) As DataGridViewAdvancedBorderStyle
    ' Adapts a border style for one grid position inside a span so that only the span's outer
    ' edges are drawn. Top is cleared below the span's first row, Left to the right of its first
    ' column, Bottom above its last row, and Right to the left of its last column. drawBottom and
    ' drawRight tell whether the position is on the last row or column. Example: a span at row 2,
    ' column 1 with RowSpan 3 and ColumnSpan 2 covers rows 2 to 4 and columns 1 to 2; position (3,
    ' 1) keeps only its left border, and both flags come back False.
    Dim lastCol As Int32, lastRow As Int32, firstCol As Int32, firstRow As Int32
    Dim cell As DataGridViewCell = span.Cell
    Dim grid As System.Windows.Forms.DataGridView = cell.DataGridView

    firstRow = cell.RowIndex : firstCol = cell.ColumnIndex

    ' The last row and column are clamped to the grid, so a span that reaches past the end stops
    ' at the last row or column. Example: row 8 with RowSpan 5 in 10 rows gives min(13, 10) - 1 =
    ' 9.
    lastRow = Math.Min(firstRow + span.RowSpan, grid.RowCount) - 1
    lastCol = Math.Min(firstCol + span.ColumnSpan, grid.ColumnCount) - 1

    Dim result As DataGridViewAdvancedBorderStyle

    result = advStyle

    If rowIndex > firstRow Then
      result.Top = DataGridViewAdvancedCellBorderStyle.None
    End If

    If rowIndex < lastRow Then
      result.Bottom = DataGridViewAdvancedCellBorderStyle.None
      drawBottom = False
    Else
      drawBottom = True
    End If

    If columnIndex > firstCol Then
      result.Left = DataGridViewAdvancedCellBorderStyle.None
    End If

    If columnIndex < lastCol Then
      result.Right = DataGridViewAdvancedCellBorderStyle.None
      drawRight = False
    Else

      ' On the last column, a Single or SingleVertical grid border sets the right edge to Single,
      ' whatever advStyle.Right was, so the span's right side shows a grid line.
      If grid.CellBorderStyle = DataGridViewCellBorderStyle.Single _
       OrElse grid.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical Then

        result.Right = DataGridViewAdvancedCellBorderStyle.Single

      End If

      drawRight = True
    End If

    Return result

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Berechnet die Bounds der sichtbaren Zelle.
  ''' </summary>
  ''' <param name="span">CellSpan.</param>
  ''' <param name="rowIndex">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
  ''' <returns>Bounds der sichtbaren Zell.</returns>
  '''
  ''' <history>
  ''' 04.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function CalculateSpanBounds( _
   ByVal span As CellSpan, _
   Optional ByVal rowIndex As Int32 = -1) As Rectangle
    ' Builds a span's rectangle relative to the grid control by adding up sizes from the top-left.
    ' It starts from an offset for the headers and the control border, then adds the widths of
    ' visible columns before the cell and of the visible spanned columns, does the same for rows,
    ' and finally subtracts the scrolling offsets. A missing span, cell or grid gives an empty
    ' rectangle.
    If span Is Nothing Then Return Rectangle.Empty

    Dim cell As DataGridViewCell = span.Cell
    If cell Is Nothing Then Return Rectangle.Empty

    Dim grid As System.Windows.Forms.DataGridView = cell.DataGridView
    If grid Is Nothing Then Return Rectangle.Empty

    Dim colIndex As Int32, colSpan As Int32, row As Int32, rowSpan As Int32

    colIndex = cell.ColumnIndex : row = rowIndex

    ' -1 means the span cell's own row; any other value measures the same columns on that row
    ' instead.
    If row = -1 Then row = cell.RowIndex

    colSpan = span.ColumnSpan : rowSpan = span.RowSpan

    Dim bounds As Rectangle : bounds = Nothing
    Dim columns As DataGridViewColumnCollection

    columns = grid.Columns

    ' If RowHeadersVisible is True, then its this.Width should be at least Rows.RowHeadersWidth.
    If grid.RowHeadersVisible Then

      ' The first scrolling column next to row headers gets one extra pixel on its left that
      ' overlaps the header edge; CalcContentBounds takes that pixel back off.
      bounds.X = grid.RowHeadersWidth

      If colIndex = grid.FirstDisplayedScrollingColumnIndex Then

        bounds.X -= 1
        bounds.Width += 1

      End If

    Else

      ' Without row headers, vertical single-line cell borders push the start one pixel to the
      ' right, and other styles start at 0.
      Select Case grid.CellBorderStyle

        Case DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.SingleVertical
          bounds.X = 1

        Case Else
          bounds.X = 0

      End Select

    End If

    ' If ColumnHeadersVisible is True, then the bounds.Y should be at least Rows.ColumnHeaderHeight
    If grid.ColumnHeadersVisible Then

      ' Column headers give the starting height, with the same one-pixel extension upward for the
      ' first scrolling row.
      bounds.Y = grid.ColumnHeadersHeight

      If row = grid.FirstDisplayedScrollingRowIndex Then

        bounds.Y -= 1
        bounds.Height += 1

      End If

    Else

      ' Without column headers the top starts at 1, whatever the cell border style.
      bounds.Y = 1

    End If

    ' Any control border adds one pixel to both starting coordinates.
    Select Case grid.BorderStyle

      Case Is <> BorderStyle.None

        bounds.X += 1
        bounds.Y += 1
    End Select

    Dim i As Int32, j As Int32, k As Int32, m As Int32
    Dim rows As DataGridViewRowCollection

    ' Only visible columns before the cell take up space, and they are added in index order.
    For i = 0 To colIndex - 1
      If columns.Item(i).Visible Then
        bounds.X += columns.Item(i).Width
      End If
    Next

    ' The spanned columns are clamped to the column count, so a span running past the last column
    ' adds only the columns that exist.
    For j = colIndex To Math.Min(colIndex + colSpan, columns.Count) - 1

      If columns.Item(j).Visible Then
        bounds.Width += columns.Item(j).Width
      End If

    Next

    rows = grid.Rows
    For k = 0 To row - 1

      If rows.Item(k).Visible Then

        bounds.Y += rows.Item(k).Height

      End If

    Next

    ' Rows are handled the same way: visible rows before the row give Y, and the visible spanned
    ' rows, clamped to the row count, give the height.
    For m = row To Math.Min(row + rowSpan, rows.Count) - 1

      If rows.Item(m).Visible Then
        bounds.Height += rows.Item(m).Height
      End If

    Next

    ' Scrolled-away pixels are subtracted, so a cell scrolled out of view can come out with a
    ' negative X or Y.
    bounds.X -= grid.HorizontalScrollingOffset

    bounds.Y -= grid.VerticalScrollingOffset

    ' Example: row headers 41 wide, column headers 23 high, a single-line control border, column
    ' widths 100, 80 and 60, rows 22 high, no scrolling, and a cell at column 1, row 2 with
    ' ColumnSpan 2 and RowSpan 1 give X = 41 + 1 + 100 = 142, width 80 + 60 = 140, Y = 23 + 1 + 44
    ' = 68, and height 22.
    Return bounds

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Berechnet die Bounds der sichtbaren Zelle.
  ''' </summary>
  ''' <param name="cell">Zelle.</param>
  ''' <param name="rowIndex">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
  ''' <returns>Bounds der sichtbaren Zell.</returns>
  '''
  ''' <history>
  ''' 04.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function CalculateBounds( _
   ByVal cell As DataGridViewCell, _
   Optional ByVal rowIndex As Int32 = -1) As Rectangle
    ' Single-cell form of CalculateSpanBounds. Every column and row before the cell is added
    ' whether it is visible or not, the cell's own column and row give the size, and without row
    ' headers X always starts at 1. A missing cell or grid gives an empty rectangle, and rowIndex
    ' -1 means the cell's own row.
    If cell Is Nothing Then Return Rectangle.Empty

    Dim grid As System.Windows.Forms.DataGridView = cell.DataGridView
    If grid Is Nothing Then Return Rectangle.Empty

    Dim colIndex As Int32, row As Int32

    colIndex = cell.ColumnIndex : row = rowIndex

    If row = -1 Then row = cell.RowIndex

    Dim bounds As Rectangle : bounds = Nothing
    Dim columns As DataGridViewColumnCollection

    columns = grid.Columns

    ' If RowHeadersVisible is True, then its this.Width should be at least Rows.RowHeadersWidth.
    If grid.RowHeadersVisible Then

      bounds.X = grid.RowHeadersWidth

      If colIndex = grid.FirstDisplayedScrollingColumnIndex Then

        bounds.X -= 1
        bounds.Width += 1

      End If

    Else

      bounds.X = 1

    End If

    ' If ColumnHeadersVisible is True, then the bounds.Y should be at least Rows.ColumnHeaderHeight
    If grid.ColumnHeadersVisible Then

      bounds.Y = grid.ColumnHeadersHeight

      If row = grid.FirstDisplayedScrollingRowIndex Then

        bounds.Y -= 1
        bounds.Height += 1

      End If

    Else

      bounds.Y = 1

    End If

    Select Case grid.BorderStyle

      Case Is <> BorderStyle.None

        bounds.X += 1
        bounds.Y += 1
    End Select

    Dim i As Int32, j As Int32
    Dim rows As DataGridViewRowCollection

    ' Adds the widths of all preceding columns in index order; for example, widths 100 and 80
    ' before column 2 add 180.
    For i = 0 To colIndex - 1

      bounds.X += columns(i).Width

    Next

    bounds.Width += columns(colIndex).Width

    rows = grid.Rows

    For j = 0 To row - 1

      bounds.Y += rows(j).Height

    Next

    ' rows(row) needs row to lie between 0 and RowCount - 1, since the value is not range-checked
    ' here.
    bounds.Height += rows(row).Height
    bounds.X -= grid.HorizontalScrollingOffset
    bounds.Y -= grid.VerticalScrollingOffset

    Return bounds

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Gibt die Bounds-Rectangle des sichtbares Bereichs eines DataGridView wieder; Scrollbereich.
  ''' </summary>
  ''' <param name="grid">DataGridView.</param>
  ''' <returns>Rectangle-Bounds; den Border-Stil berücksichtigt.</returns>
  '''
  ''' <remarks>
  ''' https://referencesource.microsoft.com/#System.Windows.Forms/DataGridView/DataGridView.cs,0c19b8f36d0b6023,references
  ''' </remarks>
  '''
  ''' <history>
  ''' 11.03.2015  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function CalculateClientBounds( _
   ByVal grid As System.Windows.Forms.DataGridView) As Rectangle
    ' Computes the scrolling part of the grid: the display rectangle minus the control border, the
    ' row and column headers, and the leading frozen columns and rows. Example: DisplayRectangle
    ' equal to ClientRectangle at (0, 0, 400, 300), a single-line border, row headers 41 wide,
    ' column headers 23 high and a frozen first column 100 wide. The border gives (1, 1, 398,
    ' 298), the headers give (42, 24, 357, 275), and the frozen column gives (142, 24, 257, 275).
    Dim bounds As Rectangle

    bounds = grid.DisplayRectangle

    Select Case grid.BorderStyle

      Case Is > BorderStyle.None

        ' When DisplayRectangle and ClientRectangle coincide, the border is taken off all four
        ' sides; otherwise only the left and top each lose a pixel and the size shrinks by one.
        If bounds = grid.ClientRectangle Then

          bounds.Inflate(-1, -1)

        Else

          bounds.X += 1
          bounds.Width -= 1
          bounds.Y += 1
          bounds.Height -= 1

        End If

    End Select

    Dim size As Int32

    If grid.RowHeadersVisible Then

      size = grid.RowHeadersWidth

      bounds.X += size
      bounds.Width -= size
    End If

    If grid.ColumnHeadersVisible Then

      size = grid.ColumnHeadersHeight

      bounds.Y += size
      bounds.Height -= size

    End If

    ' Frozen columns form a leading block in index order, so the loop stops at the first unfrozen
    ' one; the row loop follows the same rule.
    With grid.Columns
      For i As Int32 = 0 To .Count - 1

        With .Item(i)

          If .Frozen Then

            bounds.X += .Width
            bounds.Width -= .Width

          Else

            Exit For

          End If

        End With
      Next
    End With

    With grid.Rows
      For j As Int32 = 0 To .Count - 1

        With .Item(j)

          If .Frozen Then

            bounds.Y += .Height
            bounds.Height -= .Height

          Else

            Exit For

          End If

        End With
      Next
    End With

    Return bounds

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Wähle die nächste Zelle nach dem bestimmten Wert.
  ''' </summary>
  ''' <param name="span">Zelle.</param>
  ''' <param name="rowIndex">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
  ''' <param name="setCurrent">Aktualisiert die aktuelle Zelle.</param>
  ''' <returns>Aktuelle Zelle.</returns>
  '''
  ''' <history>
  ''' 02.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function SelectNextCell( _
   ByVal span As CellSpan, _
   Optional ByVal rowIndex As Int32 = -1, _
   Optional ByVal setCurrent As Boolean = True) As DataGridViewCell
    ' Steps right past the whole span. At the end of a row it wraps to column 0 of the next row,
    ' and on the last row it goes to the grid's bottom-right cell. Example: 5 columns and a span
    ' cell at column 3 with ColumnSpan 2 on row 1 give column 5, which is past the end, so the
    ' target is row 2, column 0.
    Dim col As Int32, row As Int32, target As DataGridViewCell
    Dim cell As DataGridViewCell

    cell = span.Cell
    col = cell.ColumnIndex + span.ColumnSpan : row = rowIndex
    If row = -1 Then row = cell.RowIndex

    If col >= cell.DataGridView.ColumnCount Then

      row += 1
      If row < cell.DataGridView.RowCount Then

        col = 0

      Else

        ' On the last row the target becomes the bottom-right cell instead of wrapping back to the
        ' top.
        row = cell.DataGridView.RowCount - 1
        col = cell.DataGridView.ColumnCount - 1

      End If

    End If

    target = cell.DataGridView.Rows(row).Cells(col)

    ' This sets the visual state.
    If setCurrent Then cell.DataGridView.CurrentCell = target

    ' The target is returned whether or not it was made current, so setCurrent False only looks up
    ' the neighbour.
    Return target

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Wähle die vorherige Zelle nach dem bestimmten Wert.
  ''' </summary>
  ''' <param name="span">Zelle.</param>
  ''' <param name="rowIndex">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
  ''' <param name="setCurrent">Aktualisiert die aktuelle Zelle.</param>
  ''' <returns>Aktuelle Zelle.</returns>
  '''
  ''' <history>
  ''' 02.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function SelectPrevCell( _
   ByVal span As CellSpan, _
   Optional ByVal rowIndex As Int32 = -1, _
   Optional ByVal setCurrent As Boolean = True) As DataGridViewCell
    ' Steps one column to the left of the span cell. From column 0 it wraps to the last column of
    ' the previous row, and on row 0 it stays in column 0. Example: 4 columns and column 0 on row
    ' 2 give row 1, column 3.
    Dim col As Int32, row As Int32, target As DataGridViewCell
    Dim cell As DataGridViewCell

    cell = span.Cell
    col = cell.ColumnIndex - 1 : row = rowIndex
    If row = -1 Then row = cell.RowIndex

    If col < 0 Then

      If row > 0 Then

        col = cell.DataGridView.ColumnCount - 1
        row -= 1

      Else

        col = 0

      End If

    End If

    target = cell.DataGridView.Rows(row).Cells(col)

    ' This sets the visual state.
    If setCurrent Then cell.DataGridView.CurrentCell = target

    Return target

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Wähle die linke Zelle nach dem bestimmten Wert.
  ''' </summary>
  ''' <param name="span">Zelle.</param>
  ''' <param name="rowIndex">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
  ''' <param name="setCurrent">Aktualisiert die aktuelle Zelle.</param>
  ''' <returns>Aktuelle Zelle.</returns>
  '''
  ''' <history>
  ''' 03.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function SelectLeftCell( _
   ByVal span As CellSpan, _
   Optional ByVal rowIndex As Int32 = -1, _
   Optional ByVal setCurrent As Boolean = True) As DataGridViewCell
    ' Moves one column to the left on the given row and stops at column 0 without wrapping;
    ' rowIndex -1 means the span cell's own row.
    Dim col As Int32, target As DataGridViewCell
    Dim cell As DataGridViewCell

    cell = span.Cell
    col = cell.ColumnIndex - 1
    If rowIndex = -1 Then rowIndex = cell.RowIndex

    If col < 0 Then col = 0

    target = cell.DataGridView.Rows(rowIndex).Cells(col)

    ' This sets the visual state.
    If setCurrent Then cell.DataGridView.CurrentCell = target

    Return target

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Wähle die rechte Zelle nach dem bestimmten Wert.
  ''' </summary>
  ''' <param name="span">Zelle.</param>
  ''' <param name="rowIndex">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
  ''' <param name="setCurrent">Aktualisiert die aktuelle Zelle.</param>
  ''' <returns>Aktuelle Zelle.</returns>
  '''
  ''' <history>
  ''' 03.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function SelectRightCell( _
   ByVal span As CellSpan, _
   Optional ByVal rowIndex As Int32 = -1, _
   Optional ByVal setCurrent As Boolean = True) As DataGridViewCell
    ' Moves to the column just after the span, clamped to the last column. Example: column 2 with
    ' ColumnSpan 3 in a 5-column grid gives 5, which is clamped to 4.
    Dim col As Int32, target As DataGridViewCell
    Dim cell As DataGridViewCell

    cell = span.Cell
    col = cell.ColumnIndex + span.ColumnSpan
    If rowIndex = -1 Then rowIndex = cell.RowIndex

    If col >= cell.DataGridView.ColumnCount Then col = cell.DataGridView.ColumnCount - 1

    target = cell.DataGridView.Rows(rowIndex).Cells(col)

    ' This sets the visual state.
    If setCurrent Then cell.DataGridView.CurrentCell = target

    Return target

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Wähle die über der aktuellen Zelle nach dem bestimmten Wert.
  ''' </summary>
  ''' <param name="span">Zelle.</param>
  ''' <param name="columnIndex">INDEX der ausgewählten Spalte. Wenn -1, so wird .ColumnIndex benutzt.</param>
  ''' <param name="setCurrent">Aktualisiert die aktuelle Zelle.</param>
  ''' <returns>Aktuelle Zelle.</returns>
  '''
  ''' <history>
  ''' 03.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function SelectAboveCell( _
   ByVal span As CellSpan, _
   Optional ByVal columnIndex As Int32 = -1, _
   Optional ByVal setCurrent As Boolean = True) As DataGridViewCell
    ' Moves one row above the span cell in the given column and stops at row 0; columnIndex -1
    ' means the cell's own column.
    Dim row As Int32, target As DataGridViewCell
    Dim cell As DataGridViewCell

    cell = span.Cell
    row = cell.RowIndex - 1
    If columnIndex = -1 Then columnIndex = cell.ColumnIndex

    If row < 0 Then row = 0

    target = cell.DataGridView.Rows(row).Cells(columnIndex)

    ' This sets the visual state.
    If setCurrent Then cell.DataGridView.CurrentCell = target

    Return target

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Wähle die unter der aktuellen Zelle nach dem bestimmten Wert.
  ''' </summary>
  ''' <param name="span">Zelle.</param>
  ''' <param name="columnIndex">INDEX der ausgewählten Spalte. Wenn -1, so wird .ColumnIndex benutzt.</param>
  ''' <param name="setCurrent">Aktualisiert die aktuelle Zelle.</param>
  ''' <returns>Aktuelle Zelle.</returns>
  '''
  ''' <history>
  ''' 03.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Function SelectBelowCell( _
   ByVal span As CellSpan, _
   Optional ByVal columnIndex As Int32 = -1, _
   Optional ByVal setCurrent As Boolean = True) As DataGridViewCell
    ' Moves to the row just below the span, clamped to the last row. Example: row 7 with RowSpan 2
    ' in 8 rows gives 9, which is clamped to 7.
    Dim row As Int32, target As DataGridViewCell
    Dim cell As DataGridViewCell

    cell = span.Cell
    row = cell.RowIndex + span.RowSpan
    If columnIndex = -1 Then columnIndex = cell.ColumnIndex

    If row >= cell.DataGridView.RowCount Then row = cell.DataGridView.RowCount - 1

    target = cell.DataGridView.Rows(row).Cells(columnIndex)

    ' This sets the visual state.
    If setCurrent Then cell.DataGridView.CurrentCell = target

    Return target

  End Function

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' KeyDown-Ereignis-Handler.
  ''' Die zu zeichnende Zelle wird mit CurrentCell abgeglichen.
  ''' </summary>
  ''' <param name="span">CellSpan.</param>
  ''' <param name="e">Argumente des Ereignisses.</param>
  ''' <param name="rowIndex">Zeile.</param>
  ''' <param name="columnIndex">Spalte.</param>
  '''
  ''' <history>
  ''' 07.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Sub CellKeyDownHandler( _
   ByVal span As CellSpan, _
   ByVal e As KeyEventArgs, _
   ByVal rowIndex As Int32, _
   ByVal columnIndex As Int32)

    ' A key that another handler has already marked as handled is left alone.
    If e.Handled Then Exit Sub

    ' KeyData includes the modifier keys, so each Case matches only its exact combination;
    ' Shift+Left matches none and is passed on to the grid.
    Select Case e.KeyData

      Case Keys.Left

        ' Arrow keys move the cell only outside edit mode, which leaves them to the editing
        ' control while a value is being typed.
        If Not span.Cell.IsInEditMode Then

          ' This calls the CellSpan member on span, not the shared function with the same name, so
          ' the implementing class decides where the cell goes.
          span.SelectLeftCell(rowIndex)

          ' Setting Handled and SuppressKeyPress stops the grid's own navigation and the KeyPress
          ' event for this key.
          e.Handled = True
          e.SuppressKeyPress = True

        End If

      Case Keys.Right

        If Not span.Cell.IsInEditMode Then

          span.SelectRightCell(rowIndex)

          e.Handled = True
          e.SuppressKeyPress = True

        End If

      Case Keys.Up

        If Not span.Cell.IsInEditMode Then

          span.SelectAboveCell(columnIndex)

          e.Handled = True
          e.SuppressKeyPress = True

        End If

      Case Keys.Down

        If Not span.Cell.IsInEditMode Then

          span.SelectBelowCell(columnIndex)

          e.Handled = True
          e.SuppressKeyPress = True

        End If

      ' Tab and Shift+Tab have no edit-mode check here, so they move the cell even during editing.
      Case Keys.Tab

        span.SelectNextCell(rowIndex)

        e.Handled = True
        e.SuppressKeyPress = True

      Case Keys.Shift Or Keys.Tab

        span.SelectPrevCell(rowIndex)

        e.Handled = True
        e.SuppressKeyPress = True

    End Select

  End Sub

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' KeyDown-Ereignis-Handler.
  ''' Die zu zeichnende Zelle wird mit CurrentCell abgeglichen.
  ''' </summary>
  ''' <param name="cell">Zelle.</param>
  ''' <param name="e">Argumente des Ereignisses.</param>
  '''
  ''' <remarks>
  ''' MSDN: How to: Implement a Circular DataGridView Column
  ''' </remarks>
  '''
  ''' <history>
  ''' 02.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Shared Sub CellKeyDownHandler( _
   ByVal cell As DataGridViewCell, _
   ByVal e As KeyEventArgs)

    ' Moves the current cell by one position for the arrow keys, Tab and Shift+Tab, using the
    ' cell's own indices with no span. Nothing happens for a key that is already handled or while
    ' the cell is in edit mode.
    If e.Handled Then Exit Sub

    Dim leftCol As Int32, rightCol As Int32, upRow As Int32, downRow As Int32
    Dim nextCol As Int32, nextRow As Int32, prevCol As Int32, prevRow As Int32

    Select Case e.KeyData

      Case Keys.Left

        If Not cell.IsInEditMode Then

          leftCol = cell.ColumnIndex - 1

          ' At the edge no cell is set, but the key is still marked as handled, so it is swallowed
          ' instead of being passed to the grid; the other arrow keys behave the same way.
          If leftCol >= 0 Then

            cell.DataGridView.CurrentCell = cell.DataGridView.Rows( _
             cell.RowIndex).Cells(leftCol)

          End If

          e.Handled = True
          e.SuppressKeyPress = True

        End If

      Case Keys.Right

        If Not cell.IsInEditMode Then

          rightCol = cell.ColumnIndex + 1

          If rightCol < cell.DataGridView.ColumnCount Then

            cell.DataGridView.CurrentCell = cell.DataGridView.Rows( _
             cell.RowIndex).Cells(rightCol)

          End If

          e.Handled = True
          e.SuppressKeyPress = True

        End If

      Case Keys.Up

        If Not cell.IsInEditMode Then

          upRow = cell.RowIndex - 1

          If upRow >= 0 Then

            cell.DataGridView.CurrentCell = cell.DataGridView.Rows( _
             upRow).Cells(cell.ColumnIndex)

          End If

          e.Handled = True
          e.SuppressKeyPress = True

        End If

      Case Keys.Down

        If Not cell.IsInEditMode Then

          downRow = cell.RowIndex + 1

          If downRow < cell.DataGridView.RowCount Then

            cell.DataGridView.CurrentCell = cell.DataGridView.Rows( _
             downRow).Cells(cell.ColumnIndex)

          End If

          e.Handled = True
          e.SuppressKeyPress = True

        End If

      Case Keys.Tab

        ' Move to the next column, and possibly the next row. Key = TAB.
        If Not cell.IsInEditMode Then

          With cell
            nextCol = .ColumnIndex + 1
            nextRow = .RowIndex

            If nextRow = -1 Then nextRow = .RowIndex

            ' Tab past the last column wraps to column 0 of the next row, and on the last row it
            ' goes to the bottom-right cell. Example: in 4 columns and 3 rows, the cell at row 2,
            ' column 3 stays where it is.
            If nextCol >= .DataGridView.ColumnCount Then

              nextRow = nextRow + 1

              If nextRow >= .DataGridView.RowCount Then

                nextRow = .DataGridView.RowCount - 1
                nextCol = .DataGridView.ColumnCount - 1

              Else

                nextCol = 0

              End If

            End If

            .DataGridView.CurrentCell = .DataGridView.Rows(nextRow).Cells(nextCol)
          End With

          e.Handled = True
          e.SuppressKeyPress = True

        End If

      Case Keys.Shift Or Keys.Tab

        ' Move to the previous column, and possibly the previous row. Key = SHIFT+TAB.
        If Not cell.IsInEditMode Then

          With cell
            prevCol = .ColumnIndex - 1
            prevRow = .RowIndex

            ' Shift+Tab from column 0 wraps to the last column of the previous row, and on row 0
            ' it stays in column 0.
            If prevCol < 0 Then

              If prevRow > 0 Then

                prevCol = .DataGridView.ColumnCount - 1
                prevRow -= 1

              Else

                prevCol = 0

              End If

            End If

            .DataGridView.CurrentCell = .DataGridView.Rows(prevRow).Cells(prevCol)
          End With

          e.Handled = True
          e.SuppressKeyPress = True

        End If

    End Select

  End Sub

#Region " CellSpan "
  ' @ http://msdn.microsoft.com/en-us/library/windows/apps/mt185561.aspx
  ' @ http://stackoverflow.com/questions/35825404/using-tabcontrol-within-tablelayoutpanel
  ' @ http://stackoverflow.com/questions/10621194/some-weired-parts-are-not-drawn-on-datagridviewcell?answertab=votes#tab-top

  ''' -----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Stellt den Span einer Zelle dar.
  ''' </summary>
  '''
  ''' <history>
  ''' 02.03.2016  Created
  ''' </history>
  ''' -----------------------------------------------------------------------------------------------
  Public Interface CellSpan

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Die Zelle.
    ''' </summary>
    '''
    ''' <history>
    ''' 02.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    ReadOnly Property Cell As DataGridViewCell

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gibt die Anzahl der zu überspannenden Spalten an.
    ''' </summary>
    '''
    ''' <history>
    ''' 02.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Property ColumnSpan() As Int32

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gibt die Anzahl der zu überspannenden Zeilen an.
    ''' </summary>
    '''
    ''' <history>
    ''' 02.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Property RowSpan() As Int32

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Berechnet die Bounds des Span-Bereichs.
    ''' Es wird dabei nur die Fläche, nicht der Border-Stil berücksichtigt.
    ''' </summary>
    ''' <param name="index">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
    ''' <returns>Bounds des Span-Bereichs.</returns>
    '''
    ''' <history>
    ''' 02.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Function CalculateSpanBounds(Optional ByVal index As Int32 = -1) As Rectangle

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Wähle die nächste Zelle nach dem bestimmten Wert.
    ''' </summary>
    ''' <param name="index">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
    '''
    ''' <history>
    ''' 02.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Sub SelectNextCell(Optional ByVal index As Int32 = -1)

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Wähle die vorherige Zelle nach dem bestimmten Wert.
    ''' </summary>
    ''' <param name="index">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
    '''
    ''' <history>
    ''' 02.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Sub SelectPrevCell(Optional ByVal index As Int32 = -1)

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Wähle die rechte Zelle nach dem bestimmten Wert.
    ''' </summary>
    ''' <param name="index">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
    '''
    ''' <history>
    ''' 03.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Sub SelectRightCell(Optional ByVal index As Int32 = -1)

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Wähle die linke Zelle nach dem bestimmten Wert.
    ''' </summary>
    ''' <param name="index">INDEX der ausgewählten Zeile. Wenn -1, so wird .RowIndex benutzt.</param>
    '''
    ''' <history>
    ''' 03.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Sub SelectLeftCell(Optional ByVal index As Int32 = -1)

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Wähle die über der aktuellen Zelle nach dem bestimmten Wert.
    ''' </summary>
    ''' <param name="index">INDEX der ausgewählten Spalte. Wenn -1, so wird .ColumnIndex benutzt.</param>
    '''
    ''' <history>
    ''' 03.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Sub SelectAboveCell(Optional ByVal index As Int32 = -1)

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Wähle die unter der aktuellen Zelle nach dem bestimmten Wert.
    ''' </summary>
    ''' <param name="index">INDEX der ausgewählten Spalte. Wenn -1, so wird .ColumnIndex benutzt.</param>
    '''
    ''' <history>
    ''' 03.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Sub SelectBelowCell(Optional ByVal index As Int32 = -1)

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Art des Steuerelements.
    ''' </summary>
    '''
    ''' <history>
    ''' 03.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Property ControlStyle() As ControlStyle

    ''' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Positioniert sich selbst (wird aufgerufen in .CreateEditingPanel).
    ''' Die Koordinaten ist relativ zur Zell.
    ''' </summary>
    ''' <returns>Bounds des Editors.</returns>
    '''
    ''' <history>
    ''' 03.03.2016  Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------
    Function PositionEditingPanel() As Rectangle

  End Interface

  ''' <summary>
  ''' Int32-backed values for the CellSpan.ControlStyle property.
  ''' </summary>
  Public Enum ControlStyle As Int32

    Control = 0

    Grid = 1

  End Enum
#End Region

End Class
#End Region
End Namespace
