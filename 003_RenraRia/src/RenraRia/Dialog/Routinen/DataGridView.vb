' Adds drawing and keyboard helpers to the same grid helper class. ComboBoxRenderer and
' ButtonRenderer paint a combo-box or button look into a cell rectangle, each through one shared
' ButtonProperties face that follows the current skin style. The CellSpan interface describes a
' cell covering several rows and columns. The first CellKeyDownHandler hands arrow, Tab and
' Shift+Tab keys to a span's own Select methods, while the second overload works out the target
' cell of a plain cell itself.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports RenraRia.Extensions
Imports RenraRia.Dialog.Routinen.Drawing.Button
Imports RenraRia.Skin

Namespace RenraRia.Dialog.Routinen
    Partial Public Class DataGridView
        Public Class ComboBoxRenderer
            ''' <summary>
            ''' _RectangleArrow gets its value only as a side effect of GetPathArrow, which the
            ''' initializer below runs once when the class is first used. Both stay fixed
            ''' afterwards, so a later skin change does not rebuild the arrow.
            ''' </summary>
            Protected Shared _RectangleArrow As Rectangle
            Protected Shared _DrawPathArrow As GraphicsPath = GetPathArrow()
            ''' <summary>
            ''' One button face is shared by all calls, so DrawComboBoxCell must put back any style
            ''' it changes.
            ''' </summary>
            Protected Shared _ButtonFace As New ButtonProperties(ColorButton.ColorButtonStyle.Standard, False, False)

            ''' <summary>
            ''' Builds the drop-down arrow path at the origin for the current skin style and records
            ''' its bounding box. The Office2007 shape spans 0 to 7 in both directions, giving a 7
            ''' by 7 box. The other shape is a flat triangle 7 wide and 4 high.
            ''' </summary>
            Protected Shared Function GetPathArrow() As GraphicsPath
                Dim dPath As New GraphicsPath()

                Select Case Skin.Skin.SkinStyle
                    Case Skin.Skin.SkinStyleMember.Office2007
                        With dPath
                            .AddLine(Point.Empty, New Point(0, 3))            '7654321
                            .AddLine(New Point(0, 3), New Point(4, 7))        '6543210
                            .AddLine(New Point(3, 7), New Point(7, 3))        '5432101
                            .AddLine(New Point(7, 3), New Point(7, 0))        '4321012
                            .AddLine(New Point(7, 0), New Point(3, 4))        '3210123
                            .AddLine(New Point(3, 4), New Point(0, 0))        '2101234
                            .CloseFigure()
                        End With
                    Case Else
                        With dPath
                            .AddLine(Point.Empty, New Point(4, 4))            '432101234
                            .AddLine(New Point(3, 4), New Point(7, 0))        '321012345
                            .CloseFigure()
                        End With
                End Select

                _RectangleArrow = Rectangle.Truncate(dPath.GetBounds())
                Return dPath
            End Function

            Public Shared Sub DrawComboBoxCell(ByVal rc As Rectangle, g As System.Drawing.Graphics, b As Color, fw As Integer, bst As DataGridViewCellBorderStyle,
                                               Optional blsSel As Boolean = False, Optional blsFocus As Boolean = False)
                Dim rcArrow As Rectangle = rc
                Dim iOffsetArrow As Integer = 0

                ' fw is taken off the width first. The border-style cases then tune the frame's
                ' height and width per grid line style, and the Single styles also push the arrow
                ' one pixel down through iOffsetArrow.
                rcArrow.Width -= fw

                Select Case bst
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.Custom
                        rcArrow.Width += 1
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.None
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.Raised
                        rcArrow.Inflate(0, -1)
                        rcArrow.Width += 1
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.RaisedHorizontal
                        rcArrow.Inflate(0, -1)
                        rcArrow.Width += 1
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.RaisedVertical
                        rcArrow.Width += 1
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.Single
                        rcArrow.Height -= 1
                        iOffsetArrow = 1
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
                        rcArrow.Width += 1
                        rcArrow.Height -= 1
                        iOffsetArrow = 1
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.SingleVertical
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.Sunken
                        rcArrow.Inflate(0, -1)
                        rcArrow.Width += 1
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.SunkenHorizontal
                        rcArrow.Inflate(0, -1)
                        rcArrow.Width += 1
                    Case System.Windows.Forms.DataGridViewCellBorderStyle.SunkenVertical
                End Select

                Select Case Skin.Skin.SkinStyle
                    Case Skin.Skin.SkinStyleMember.Office2003
                        ' Office2003 paints the frame one pixel larger on every side.
                        _ButtonFace.PaintFrame(Rectangle.Inflate(rcArrow, 1, 1), g, b, False, blsSel, blsFocus)
                    Case Else
                        _ButtonFace.PaintFrame(rcArrow, g, b, False, blsSel, blsFocus)
                End Select

                Try
                    ' The button part is painted flat on the shared face. Finally resets it to
                    ' Standard, not to whatever it was before.
                    _ButtonFace.ButtonStyle = ColorButton.ColorButtonStyle.Flat

                    ' The button covers the last 17 pixels before the right edge, leaving one
                    ' pixel free. A frame at X 0 that is 100 wide puts it at X 82 to 98.
                    rcArrow.X += rcArrow.Width - 18
                    rcArrow.Width = 17

                    _ButtonFace.PaintFrame(rcArrow, g, b, False, blsSel, blsFocus)

                    ' DrawRectangle covers one pixel more than the width and height, so the
                    ' outline shrinks by one to stay within the button.
                    rcArrow.Width -= 1
                    rcArrow.Height -= 1

                    g.DrawRectangle(SystemPens.ControlDarkDark, rcArrow)

                    Dim iX As Integer = rcArrow.X + 5
                    ' The arrow starts five pixels in and is centred vertically, with a shift
                    ' doing the halving. A 16 high outline and the 4 high default arrow give (16 -
                    ' 4) >> 1 = 6.
                    Dim iY As Integer = rcArrow.Y + ((rcArrow.Height - _RectangleArrow.Height) >> 1) + iOffsetArrow

                    ' The path is defined at the origin, so the transform moves it into place, and
                    ' the reverse translation restores the Graphics for the caller.
                    g.TranslateTransform(iX, iY)
                    g.FillPath(Brushes.Black, _DrawPathArrow)
                    g.TranslateTransform(-iX, -iY)
                Finally
                    _ButtonFace.ButtonStyle = ColorButton.ColorButtonStyle.Standard
                End Try
            End Sub
        End Class

        ''' <summary>
        ''' Describes a cell that covers ColumnSpan columns and RowSpan rows starting at Cell, with
        ''' its own bounds and navigation methods. CellKeyDownHandler calls the Select methods,
        ''' passing a row index for horizontal moves and a column index for vertical ones.
        ''' </summary>
        Public Interface CellSpan
            ReadOnly Property Cell As DataGridViewCell
            Property ColumnSpan As Integer
            Property RowSpan As Integer
            Function CalculateSpanBounds(Optional ByVal intRowIndex As Integer = -1) As Rectangle
            Sub SelectNextCell(Optional ByVal intRowIndex As Integer = -1)
            Sub SelectPrevCell(Optional ByVal intRowIndex As Integer = -1)
            Sub SelectRightCell(Optional ByVal intRowIndex As Integer = -1)
            Sub SelectLeftCell(Optional ByVal intRowIndex As Integer = -1)
            Sub SelectAboveCell(Optional ByVal intColIndex As Integer = -1)
            Sub SelectBelowCell(Optional ByVal intColIndex As Integer = -1)
            Property ControlStyle As ControlStyle
            Function PositionEditingPanel() As Rectangle
        End Interface

        Public Enum ControlStyle
            Control = 0
            Grid = 1
        End Enum

        ''' <summary>
        ''' Handles navigation keys for a spanned cell by calling its Select methods. It then marks
        ''' the key handled and suppresses the KeyPress so the grid does not move the cursor again.
        ''' Arrow keys act only outside edit mode, while Tab and Shift+Tab act in edit mode too.
        ''' </summary>
        Public Shared Sub CellKeyDownHandler(ByVal rc As CellSpan, e As KeyEventArgs, intRowIndex As Integer, intColIndex As Integer)
            If e.Handled Then Exit Sub

            ' KeyData includes modifiers, so Keys.Left matches only an unmodified Left arrow, and
            ' Tab with Shift needs its own case.
            Select Case e.KeyData
                Case Keys.Left
                    If (rc.Cell.IsInEditMode = False) Then
                        rc.SelectLeftCell(intRowIndex)
                        e.Handled = True : e.SuppressKeyPress = True
                    End If
                Case Keys.Right
                    If (rc.Cell.IsInEditMode = False) Then
                        rc.SelectRightCell(intRowIndex)
                        e.Handled = True : e.SuppressKeyPress = True
                    End If
                Case Keys.Up
                    If (rc.Cell.IsInEditMode = False) Then
                        rc.SelectAboveCell(intColIndex)
                        e.Handled = True : e.SuppressKeyPress = True
                    End If
                Case Keys.Down
                    If (rc.Cell.IsInEditMode = False) Then
                        rc.SelectBelowCell(intColIndex)
                        e.Handled = True : e.SuppressKeyPress = True
                    End If
                Case Keys.Tab
                    rc.SelectNextCell(intRowIndex)
                    e.Handled = True : e.SuppressKeyPress = True
                Case Keys.Tab Or Keys.Shift
                    rc.SelectPrevCell(intRowIndex)
                    e.Handled = True : e.SuppressKeyPress = True
            End Select
        End Sub

        ''' <summary>
        ''' Plain-cell version that finds the target itself. Arrows move one cell and stop at the
        ''' grid's edges, Tab wraps to the next row and Shift+Tab to the previous one. Every key
        ''' here is ignored while the cell is being edited.
        ''' </summary>
        Public Shared Sub CellKeyDownHandler(ByVal rc As DataGridViewCell, e As KeyEventArgs)
            If e.Handled Then Exit Sub

            Select Case e.KeyData
                Case Keys.Left
                    If (rc.IsInEditMode = False) Then
                        Dim iColumn As Integer = rc.ColumnIndex - 1

                        ' At the edge the cursor stays, but the key still counts as handled, so
                        ' the grid does not act on it either.
                        If iColumn >= 0 Then rc.DataGridView.CurrentCell = rc.DataGridView.Rows(rc.RowIndex).Cells(iColumn)

                        e.Handled = True : e.SuppressKeyPress = True
                    End If
                Case Keys.Right
                    If (rc.IsInEditMode = False) Then
                        Dim iColumn As Integer = rc.ColumnIndex + 1

                        If iColumn < rc.DataGridView.ColumnCount Then rc.DataGridView.CurrentCell = rc.DataGridView.Rows(rc.RowIndex).Cells(iColumn)

                        e.Handled = True : e.SuppressKeyPress = True
                    End If
                Case Keys.Up
                    If (rc.IsInEditMode = False) Then
                        Dim iRowIndex As Integer = rc.RowIndex - 1

                        If iRowIndex >= 0 Then rc.DataGridView.CurrentCell = rc.DataGridView.Rows(iRowIndex).Cells(rc.ColumnIndex)

                        e.Handled = True : e.SuppressKeyPress = True
                    End If
                Case Keys.Down
                    If (rc.IsInEditMode = False) Then
                        Dim iRowIndex As Integer = rc.RowIndex + 1

                        If iRowIndex < rc.DataGridView.RowCount Then rc.DataGridView.CurrentCell = rc.DataGridView.Rows(iRowIndex).Cells(rc.ColumnIndex)

                        e.Handled = True : e.SuppressKeyPress = True
                    End If
                Case Keys.Tab
                    If (rc.IsInEditMode = False) Then
                        With rc
                            Dim iColumn As Integer = .ColumnIndex + 1
                            Dim iRowIndex As Integer = .RowIndex
                            If iRowIndex = -1 Then iRowIndex = .RowIndex

                            ' Past the last column, Tab goes to column 0 of the next row; on the
                            ' last row it stays on the grid's last cell. This matches
                            ' SelectNextCell for a one-column span.
                            If iColumn >= .DataGridView.ColumnCount Then
                                iRowIndex += 1
                                If iRowIndex >= .DataGridView.RowCount Then
                                    iRowIndex = .DataGridView.RowCount - 1
                                    iColumn = .DataGridView.ColumnCount - 1
                                Else
                                    iColumn = 0
                                End If
                            End If

                            .DataGridView.CurrentCell = .DataGridView.Rows(iRowIndex).Cells(iColumn)
                        End With

                        e.Handled = True : e.SuppressKeyPress = True
                    End If
                Case Keys.Tab Or Keys.Shift
                    If (rc.IsInEditMode = False) Then
                        With rc
                            Dim iColumn As Integer = .ColumnIndex - 1
                            Dim iRowIndex As Integer = .RowIndex

                            ' Before column 0, Shift+Tab goes to the last column of the previous
                            ' row; on row 0 it stays at column 0.
                            If iColumn < 0 Then
                                If iRowIndex > 0 Then
                                    iColumn = .DataGridView.ColumnCount - 1
                                    iRowIndex -= 1
                                Else
                                    iColumn = 0
                                End If
                            End If

                            .DataGridView.CurrentCell = .DataGridView.Rows(iRowIndex).Cells(iColumn)
                        End With

                        e.Handled = True : e.SuppressKeyPress = True
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Paints a push-button look into a grid cell. The system button renderer draws the pressed
        ''' and hot states, and the shared skin face draws the rest.
        ''' </summary>
        Public Class ButtonRenderer
            Protected Shared _ButtonFace As New ButtonProperties(ColorButton.ColorButtonStyle.Standard, False, False)

            Public Shared Sub DrawButtonCell(ByVal rc As Rectangle, g As System.Drawing.Graphics, b As Color, fw As Integer, bst As DataGridViewCellBorderStyle,
                                               Optional blsSel As Boolean = False, Optional blsFocus As Boolean = False)
                Dim rcBttn As Rectangle = rc

                ' One pixel comes off the right and bottom so the button stays inside the cell.
                ' Raised and sunken grid lines, including their horizontal variants, instead move
                ' the top down by one and keep the full width.
                rcBttn.Height -= 1
                rcBttn.Width -= 1

                Select Case bst
                    Case DataGridViewCellBorderStyle.Raised, DataGridViewCellBorderStyle.Sunken,
                        DataGridViewCellBorderStyle.RaisedHorizontal, DataGridViewCellBorderStyle.SunkenHorizontal
                        rcBttn.Y += 1
                        rcBttn.Height -= 1
                        rcBttn.Width += 1
                End Select

                ' Focus wins over selection: a focused cell draws the Pressed state and a selected
                ' one the Hot state.
                If blsFocus Then
                    System.Windows.Forms.ButtonRenderer.DrawButton(g, rcBttn, System.Windows.Forms.VisualStyles.PushButtonState.Pressed)
                ElseIf blsSel Then
                    System.Windows.Forms.ButtonRenderer.DrawButton(g, rcBttn, System.Windows.Forms.VisualStyles.PushButtonState.Hot)
                Else
                    ' In the normal state, non-Office2003 skins inset the face by one pixel on
                    ' every side. blsSel and blsFocus are always False when this branch runs.
                    Select Case Skin.Skin.SkinStyle
                        Case Skin.Skin.SkinStyleMember.Office2003
                            _ButtonFace.PaintFrame(rcBttn, g, b, False, blsSel, blsFocus)
                        Case Else
                            rcBttn.Inflate(-1, -1)
                            _ButtonFace.PaintFrame(rcBttn, g, b, False, blsSel, blsFocus)
                    End Select
                End If
            End Sub
        End Class
    End Class
End Namespace
