Partial Class dlgOptions
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "DataGridView"

    ' **********************************************************************
    ' * 
    ' * D A T A G R I D V I E W   F U N K T I O N E N   R O U T I N E N
    ' * 
    ' **********************************************************************

#End Region

#Region "Event Handlers"
    ' **********************************************************************
    ' * 
    ' * E V E N T   H A N D L E R S
    ' * 
    ' **********************************************************************

    ' ********************************************************************************
    ' *
    ' *  D A T A   G R I D V I E W S
    ' *
    ' ********************************************************************************

    ' 
    ' ******************************************************************************
    ' * CellPainting, jede DGV (Program, Code, Replace)
    ' ******************************************************************************
    ' 
    Private Sub DGVCellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgvIPTCReplace.CellPainting, dgvCodeSet.CellPainting, dgvPrograms.CellPainting
        ' Shared CellPainting handler for the three grids, so sender tells which grid is being
        ' painted. bCurrentCell is set to True and never changed, so it serves as the literal True
        ' in the comparisons and renderer flags below.
        Dim grid As DataGridView = DirectCast(sender, DataGridView)
        Dim bCurrentCell As Boolean = True

        ' Rows with IsNewRow set are left to the grid's default painting, because e.Handled stays
        ' False on this exit.
        If e.RowIndex >= 0 AndAlso grid.Rows(e.RowIndex).IsNewRow = CBool(bCurrentCell) Then Exit Sub

        ' Column headers (RowIndex -1) are painted with all their default parts and marked
        ' handled, so none of the custom bars below reach them.
        If e.RowIndex = -1 Then
            e.Paint(e.CellBounds, e.PaintParts)
            e.Handled = True
            Exit Sub
        End If

        Dim row As DataGridViewRow = grid.Rows(e.RowIndex)
        Dim rect As Rectangle = e.CellBounds
        ' paintPart adds ContentBackground only for the row header (ColumnIndex -1). For data
        ' cells it is zero, so it adds nothing when OR-ed into the paint parts below.
        Dim paintPart As DataGridViewPaintParts = If(e.ColumnIndex = -1, DataGridViewPaintParts.ContentBackground, Nothing)

        Try

            ' ******************************************************************************
            ' * HOVER ROW, MOUSE OVER
            ' ******************************************************************************
            Dim ptMouse = row.DataGridView.PointToClient(MousePosition) ' Mouse currently in GridView
            ' MousePosition is in screen coordinates, so it is converted to grid client
            ' coordinates first. The row counts as hovered when the point lies inside its
            ' displayed rectangle, cut-off rows included. Hover takes priority over the
            ' tracked-row branch and the default branch below.
            If row.DataGridView.GetRowDisplayRectangle(e.RowIndex, True).Contains(ptMouse) = bCurrentCell Then ' Mouse over ROW!
                ' Hovered cells draw their text in black whether or not they are selected.
                Dim clrForeColor As Color = Color.Black

                ' Whether or not the grid has a current cell, the hover bar depends only on the
                ' skin style: Windows8 uses the Win8 bar, and every other style uses the Vista
                ' bar.
                If row.DataGridView.CurrentCell Is Nothing Then
                    Select Case RenraRia.Skin.Skin.SkinStyle
                        Case RenraRia.Skin.Skin.SkinStyleMember.Windows8 : RenraRia.Dialog.Routinen.Graphics.DrawWin8Bar(rect, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)
                        Case Else : RenraRia.Dialog.Routinen.Graphics.DrawVistaBar(rect, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)
                    End Select
                Else
                    Select Case RenraRia.Skin.Skin.SkinStyle
                        Case RenraRia.Skin.Skin.SkinStyleMember.Windows8 : RenraRia.Dialog.Routinen.Graphics.DrawWin8Bar(rect, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)
                        Case Else : RenraRia.Dialog.Routinen.Graphics.DrawVistaBar(rect, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.Hover, Nothing)
                    End Select
                End If

                ' Row header, and row selected
                If e.ColumnIndex = -1 Then
                    ' A selected row's header gets an extra gray overlay with alpha 128 on top of
                    ' the hover bar.
                    If row.Selected Then
                        Using brush As New SolidBrush(Color.FromArgb(128, Color.Gray))
                            e.Graphics.FillRectangle(brush, e.CellBounds)
                        End Using
                    End If
                    ' For some cell types, draw again in mouse over state manually
                Else
                    ' Combo box and button cells have their frames redrawn over the bar, because
                    ' the bar covers what their default painting would show.
                    Dim celltype As Type = row.Cells(e.ColumnIndex).GetType

                    If celltype Is GetType(DataGridViewComboBoxCell) Then
                        Dim rectCell As Rectangle = e.CellBounds

                        ' The pointer counts as over the cell only when it lies inside the cell
                        ' shrunk by one pixel on every side. For example, a cell spanning X
                        ' 100..199 accepts X 101..198. Inside and outside swap the two trailing
                        ' renderer flags.
                        If row.DataGridView.GetRowDisplayRectangle(e.RowIndex, True).Contains(ptMouse) AndAlso Rectangle.Inflate(e.CellBounds, -1, -1).Contains(ptMouse) Then

                            RenraRia.Dialog.Routinen.DataGridView.ComboBoxRenderer.DrawComboBoxCell(rectCell, e.Graphics, SystemColors.ControlDarkDark,
                                row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle,
                                 False, CBool(bCurrentCell))
                        Else
                            RenraRia.Dialog.Routinen.DataGridView.ComboBoxRenderer.DrawComboBoxCell(rectCell, e.Graphics, SystemColors.ControlDarkDark,
                                row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle,
                                CBool(bCurrentCell), False)
                        End If
                    ElseIf celltype Is GetType(DataGridViewButtonCell) Then
                        Dim rectCell As Rectangle = e.CellBounds

                        ' Maus und Zellrechteck?
                        If row.DataGridView.GetRowDisplayRectangle(e.RowIndex, True).Contains(ptMouse) AndAlso Rectangle.Inflate(e.CellBounds, -1, -1).Contains(ptMouse) Then
                            ' Control.MouseButtons is read at paint time. While the left button is
                            ' held over the cell, the last flag is set instead of the
                            ' second-to-last.
                            If (MouseButtons And MouseButtons.Left) <> 0 Then
                                RenraRia.Dialog.Routinen.DataGridView.ButtonRenderer.DrawButtonCell(rectCell, e.Graphics, SystemColors.ControlDarkDark,
                                   row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle,
                                    False, CBool(bCurrentCell))
                            Else
                                RenraRia.Dialog.Routinen.DataGridView.ButtonRenderer.DrawButtonCell(rectCell, e.Graphics, SystemColors.ControlDarkDark,
                                   row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle,
                                    CBool(bCurrentCell), False)
                            End If
                        Else
                            ' When the pointer is on the row but not inside this button cell, both
                            ' flags are False.
                            RenraRia.Dialog.Routinen.DataGridView.ButtonRenderer.DrawButtonCell(rectCell, e.Graphics, SystemColors.ControlDarkDark,
                                row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle,
                                    False, False)
                        End If
                    End If
                End If

                ' The cell style colours are overridden only for this one Paint call and restored
                ' right after it, so later painting of this cell sees its normal colours again.
                Dim foreColor As Color = e.CellStyle.SelectionForeColor
                Dim foreColor2 As Color = e.CellStyle.ForeColor

                e.CellStyle.SelectionForeColor = clrForeColor           ' even if the cell is selected paint it with SelectionForeColor
                e.CellStyle.ForeColor = clrForeColor                    ' paint it ForeColor
                ' Only the border and foreground (plus content background for headers) are
                ' painted, so the bar drawn above stays visible behind the text.
                e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground Or paintPart)
                e.CellStyle.SelectionForeColor = foreColor                  ' restore
                e.CellStyle.ForeColor = foreColor2                          ' restore

                ' Handled stops the grid from painting the cell again over the custom drawing.
                e.Handled = True
            ElseIf row.DataGridView Is _SelectedGrid AndAlso e.RowIndex > -1 AndAlso e.RowIndex = _CurrentRow Then

                ' This branch covers the row whose index is in _CurrentRow. It applies only when
                ' the painted grid is the one held in _SelectedGrid and the mouse is not over the
                ' row.
                Dim clrForeColor As Color = Color.Black

                ' An editable current cell gets a bar in the system highlight colour and highlight
                ' text colour. Every other cell of the row, and a read-only current cell, gets a
                ' gold glass bar with black text.
                If e.ColumnIndex > -1 AndAlso grid.CurrentCell Is row.Cells(e.ColumnIndex) AndAlso Not row.Cells(e.ColumnIndex).ReadOnly Then

                    ' Moving the top down one pixel and shrinking the height by one keeps the
                    ' bottom edge in place, so the bar starts below the row's top line.
                    rect.Y += 1
                    rect.Height -= 1

                    RenraRia.Dialog.Routinen.Graphics.DrawBarOS(rect, SystemColors.Highlight, e.Graphics)
                    clrForeColor = SystemColors.HighlightText
                Else
                    RenraRia.Dialog.Routinen.Graphics.DrawGlassBarLight(rect, Color.Gold, e.Graphics)
                End If

                ' ColumnIndex brauche ich auch, damit nicht alle Zellen vom gleichen Row abgeblendet werden
                If e.ColumnIndex = -1 AndAlso e.RowIndex > -1 AndAlso e.RowIndex = row.DataGridView.CurrentCellAddress.Y Then
                    Using brush As New SolidBrush(Color.FromArgb(128, Color.Gray))
                        e.Graphics.FillRectangle(brush, e.CellBounds)
                    End Using
                End If

                ' Only SelectionForeColor is swapped in this branch; ForeColor stays as the style
                ' has it.
                Dim foreColor As Color = e.CellStyle.SelectionForeColor
                e.CellStyle.SelectionForeColor = clrForeColor  ' even if the cell is selected paint it with SelectionForeColor

                If e.ColumnIndex > -1 Then
                    Dim celltype As Type = row.Cells(e.ColumnIndex).GetType

                    ' Combo box cells in the tracked row get their frame redrawn with both flags
                    ' False, whatever the pointer does.
                    If celltype Is GetType(DataGridViewComboBoxCell) Then
                        RenraRia.Dialog.Routinen.DataGridView.ComboBoxRenderer.DrawComboBoxCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle, False, False)
                    ElseIf celltype Is GetType(DataGridViewButtonCell) Then
                        '
                        ' ******************************************************************************
                        ' * WINDOWS Button - Maus Über und Zustände - Buttons Images Rand rein
                        ' ******************************************************************************
                        ' 
                        ' Maus und Zellrechteck?
                        If row.DataGridView.GetRowDisplayRectangle(e.RowIndex, True).Contains(ptMouse) AndAlso Rectangle.Inflate(e.CellBounds, -1, -1).Contains(ptMouse) Then
                            ' This makes the same pressed-or-hover choice as the hover branch,
                            ' with the flags passed as literals.
                            If (MouseButtons And MouseButtons.Left) <> 0 Then
                                RenraRia.Dialog.Routinen.DataGridView.ButtonRenderer.DrawButtonCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle, False, True)
                            Else
                                RenraRia.Dialog.Routinen.DataGridView.ButtonRenderer.DrawButtonCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle, True, False)
                            End If
                        Else
                            RenraRia.Dialog.Routinen.DataGridView.ButtonRenderer.DrawButtonCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle, False, False)
                        End If

                    End If
                End If

                ' -----------------------------------------------------------------------------
                ' Get current cell
                ' -----------------------------------------------------------------------------
                Dim currentOrClickedCell As DataGridViewCell = Nothing

                ' Row headers leave currentOrClickedCell as Nothing, so the manual text path below
                ' never applies to them.
                If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then currentOrClickedCell = row.Cells(e.ColumnIndex)

                ' -----------------------------------------------------------------------------
                ' Paint CELL text/image
                ' -----------------------------------------------------------------------------
                If clrForeColor.GetBrightness > 0.5 AndAlso (TryCast(currentOrClickedCell, DataGridViewButtonCell) IsNot Nothing OrElse TryCast(currentOrClickedCell, DataGridViewComboBoxCell) IsNot Nothing) Then

                    ' The manual path runs only for button and combo box cells when clrForeColor
                    ' is light. That happens only when it was set from HighlightText, since
                    ' Color.Black has brightness 0. The grid paints the border and the header
                    ' part, and the content is drawn here so that it uses clrForeColor.
                    e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or paintPart)

                    ' If the cell contains an image, draw the image.

                    Dim img As Bitmap = TryCast(e.Value, Bitmap)

                    If img IsNot Nothing Then

                        Dim btm As Bitmap = DirectCast(e.Value, Bitmap)
                        ' The image is scaled from its full size into the cell rectangle shrunk by
                        ' two pixels per side. For example, a 20x20 cell gives a 16x16 target.
                        e.Graphics.DrawImage(DirectCast(e.Value, Bitmap), Rectangle.Inflate(rect, -2, -2), New Rectangle(Point.Empty, btm.Size), GraphicsUnit.Pixel)
                        btm = Nothing
                    Else

                        Dim s As String = TryCast(e.Value, String)

                        If s IsNot Nothing Then
                            Dim flags As TextFormatFlags

                            ' Maps the cell alignment to TextRenderer flags. The Top cases add
                            ' TextFormatFlags.Default, which is zero, so top placement comes from
                            ' TextRenderer's default. An alignment not listed, such as NotSet,
                            ' adds no alignment flags and yields top-left text.
                            Select Case e.CellStyle.Alignment

                                Case DataGridViewContentAlignment.BottomCenter : flags = flags Or TextFormatFlags.Bottom Or TextFormatFlags.HorizontalCenter
                                Case DataGridViewContentAlignment.BottomLeft : flags = flags Or TextFormatFlags.Bottom Or TextFormatFlags.Left
                                Case DataGridViewContentAlignment.BottomRight : flags = flags Or TextFormatFlags.Bottom Or TextFormatFlags.Right
                                Case DataGridViewContentAlignment.MiddleCenter : flags = flags Or TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter
                                Case DataGridViewContentAlignment.MiddleLeft : flags = flags Or TextFormatFlags.VerticalCenter Or TextFormatFlags.Left
                                Case DataGridViewContentAlignment.MiddleRight : flags = flags Or TextFormatFlags.VerticalCenter Or TextFormatFlags.Right
                                Case DataGridViewContentAlignment.TopCenter : flags = flags Or TextFormatFlags.Default Or TextFormatFlags.HorizontalCenter
                                Case DataGridViewContentAlignment.TopLeft : flags = flags Or TextFormatFlags.Default Or TextFormatFlags.Left
                                Case DataGridViewContentAlignment.TopRight : flags = flags Or TextFormatFlags.Default Or TextFormatFlags.Right

                            End Select

                            ' Text is cut with an ellipsis and wraps at word boundaries.
                            ' Ampersands are drawn as plain characters rather than mnemonics.
                            flags = flags Or TextFormatFlags.EndEllipsis Or TextFormatFlags.HidePrefix Or
                                    TextFormatFlags.NoPrefix Or TextFormatFlags.TextBoxControl Or TextFormatFlags.WordBreak Or TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.Internal

                            ' The text rectangle starts one pixel lower and is one pixel shorter,
                            ' matching the offset used for the editable current cell's bar.
                            TextRenderer.DrawText(e.Graphics, DirectCast(e.Value, String), e.CellStyle.Font, New Rectangle(rect.X, rect.Y + 1, rect.Width, rect.Height - 1), clrForeColor, flags)
                        End If
                    End If
                Else
                    ' Every other cell in the tracked row keeps the grid's own foreground painting
                    ' on top of the bar, using the swapped SelectionForeColor.
                    e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground Or paintPart)
                End If

                ' SelectionForeColor is restored before returning so the swap does not carry into
                ' later paints.
                e.CellStyle.SelectionForeColor = foreColor  ' restore
                e.Handled = True
            Else
                ' 
                '  DO PAINTCELLS FOR SELECTION
                ' 
                If e.ColumnIndex = -1 Then
                    ' Outside hover and the tracked row, only the header of the row holding the
                    ' current cell is custom-painted: default background, then a half-transparent
                    ' highlight bar, then border and content. Other row headers keep Handled False
                    ' and get default painting.
                    If e.RowIndex > -1 AndAlso e.RowIndex = row.DataGridView.CurrentCellAddress.Y Then
                        '
                        ' ******************************************************************************
                        ' * CURRENT SELECTION
                        ' ******************************************************************************
                        ' 
                        e.Paint(e.CellBounds, DataGridViewPaintParts.Background)
                        RenraRia.Dialog.Routinen.Graphics.DrawWin8Bar(e.CellBounds, e.Graphics, RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, Color.FromArgb(128, SystemColors.Highlight))
                        e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentBackground Or DataGridViewPaintParts.ContentForeground)
                        e.Handled = True
                    End If
                ElseIf TryCast(row.Cells(e.ColumnIndex), DataGridViewComboBoxCell) IsNot Nothing Then
                    '
                    ' ******************************************************************************
                    ' * PROGRAM Cell Combo
                    ' ******************************************************************************
                    ' 
                    RenraRia.Dialog.Routinen.Graphics.DrawBarOS(e.CellBounds, e.CellStyle.BackColor, e.Graphics)
                    ' Combo box cells get a plain bar in their back colour and a redrawn frame.
                    ' The following Paint leaves out Background and ContentBackground so that bar
                    ' stays visible.
                    RenraRia.Dialog.Routinen.DataGridView.ComboBoxRenderer.DrawComboBoxCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark,
                        row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle, False, False)

                    e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground Or DataGridViewPaintParts.ErrorIcon Or DataGridViewPaintParts.Focus Or DataGridViewPaintParts.SelectionBackground)
                    e.Handled = True
                ElseIf TryCast(row.Cells(e.ColumnIndex), DataGridViewButtonCell) IsNot Nothing Then

                    RenraRia.Dialog.Routinen.Graphics.DrawBarOS(e.CellBounds, e.CellStyle.BackColor, e.Graphics)
                    ' Button cells follow the same three steps as combo box cells.
                    RenraRia.Dialog.Routinen.DataGridView.ButtonRenderer.DrawButtonCell(e.CellBounds, e.Graphics, SystemColors.ControlDarkDark, row.DataGridView.Columns(e.ColumnIndex).DividerWidth, row.DataGridView.CellBorderStyle, False, False)

                    e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground Or DataGridViewPaintParts.ErrorIcon Or DataGridViewPaintParts.Focus Or DataGridViewPaintParts.SelectionBackground)
                    e.Handled = True
                Else
                    ' Every other cell type is painted with its default parts but still marked
                    ' handled.
                    e.Paint(e.CellBounds, e.PaintParts)
                    e.Handled = True
                End If
            End If
        Finally
        End Try
    End Sub

#End Region

#Region "Listenfelder"

    ''' <summary>
    ''' The button's Tag holds a Control array: element 0 is the source list box whose selection is
    ''' copied, and element 1 is the target list box.
    ''' </summary>
    Private Sub btnFavoriteAddFromHistory_Click(sender As Object, e As EventArgs) Handles btnFavoriteAddFromHistory.Click
        Dim asc As System.Windows.Forms.Button = DirectCast(sender, System.Windows.Forms.Button)

        Dim src As ListBox = DirectCast(DirectCast(asc.Tag, Control())(0), ListBox)

        Dim selitemcount As Integer = src.SelectedItems.Count

        ' With nothing selected in the source list, nothing is added.
        Select Case selitemcount
            Case 0
                Exit Sub
            Case Else
                ' The selection is first copied into a string array with CStr, so the adding loop
                ' reads a fixed snapshot.
                Dim selected(src.SelectedItems.Count - 1) As String

                For i As Integer = 0 To src.SelectedItems.Count - 1
                    selected(i) = CStr(src.SelectedItems.Item(i))
                Next

                For i As Integer = 0 To selected.GetUpperBound(0)
                    ' Each item is passed to AddSingleItem with -1 and text comparison; how
                    ' duplicates are handled is decided there.
                    RenraRia.Dialog.Routinen.ListBox.AddSingleItem(DirectCast(DirectCast(asc.Tag, Control())(1), ListBox), selected(i), -1, CompareMethod.Text)
                Next
        End Select
    End Sub
    Private Sub btnFavoriteAdd_Click(sender As Object, e As EventArgs) Handles btnFavoriteAdd.Click
        ' Tag: die Favoritenliste und das Textfeld mit dem neuen Pfad
        Dim Targets() As Control = DirectCast(DirectCast(sender, System.Windows.Forms.Button).Tag, Control())
        ' Surrounding whitespace is trimmed, so an empty or blank path adds nothing.
        Dim NewPath As String = DirectCast(Targets(1), TextBox).Text.Trim
        If NewPath.Length = 0 Then Exit Sub
        RenraRia.Dialog.Routinen.ListBox.AddSingleItem(DirectCast(Targets(0), ListBox), NewPath, -1, CompareMethod.Text)
    End Sub
    ''' <summary>
    ''' Shared by the favourite and history delete buttons. Each button's Tag array holds its list
    ''' box at element 0, and -2 is passed as the index argument.
    ''' </summary>
    Private Sub btnFavoriteDel_Click(sender As Object, e As EventArgs) Handles btnFavoriteDel.Click, btnHistoryDel.Click
        With DirectCast(sender, System.Windows.Forms.Button)
            RenraRia.Dialog.Routinen.ListBox.DelItem(DirectCast(DirectCast(.Tag, Control())(0), ListBox), -2)
        End With
    End Sub
    ''' <summary>
    ''' The move-up buttons use the same Tag layout as the delete handler and leave the actual
    ''' moving to the shared list routines.
    ''' </summary>
    Private Sub btnFavoriteUp_Click(sender As Object, e As EventArgs) Handles btnFavoriteUp.Click, btnHistoryUp.Click
        With DirectCast(sender, System.Windows.Forms.Button)
            RenraRia.Dialog.Routinen.ListBox.MoveUp(DirectCast(DirectCast(.Tag, Control())(0), ListBox))
        End With
    End Sub
    ''' <summary>
    ''' The move-down buttons use the same Tag layout, and the moving happens in MoveDn.
    ''' </summary>
    Private Sub btnFavoriteDown_Click(sender As Object, e As EventArgs) Handles btnFavoriteDown.Click, btnHistoryDn.Click
        With DirectCast(sender, System.Windows.Forms.Button)
            RenraRia.Dialog.Routinen.ListBox.MoveDn(DirectCast(DirectCast(.Tag, Control())(0), ListBox))
        End With
    End Sub

    Private Sub BrowseForFolder(ByVal sender As Object, ByVal e As EventArgs) Handles btnPathDialog.Click
        Dim Browser As New FolderBrowserDialog()
        With Browser
            .RootFolder = Environment.SpecialFolder.Desktop
            .Description = LanguageText.GetString("")
            .ShowNewFolderButton = True

            ' Element 0 of the clicked control's Tag array is the text box the folder is read from
            ' and written back to.
            Dim txt As TextBox = DirectCast(DirectCast(DirectCast(sender, Control).Tag, Control())(0), TextBox)

            ' An empty text box starts the dialog in My Pictures; otherwise its current text is
            ' the starting folder.
            If txt.Text.Length = 0 Then
                .SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            Else
                .SelectedPath = txt.Text
            End If

            ' The text box changes only on OK; cancelling leaves it as it was.
            If .ShowDialog(Me) = DialogResult.OK Then
                txt.Text = .SelectedPath
            End If

            .Dispose()
        End With
    End Sub
    Private Sub DoListKeyDown(sender As Object, e As KeyEventArgs) _
      Handles lstFavorite.KeyDown, lstHistory.KeyDown

        Dim lst As ListBox = DirectCast(sender, ListBox)

        ' KeyData includes the modifiers, so each case matches only that exact combination.
        ' Ctrl+Shift+A, for instance, reaches no case.
        Select Case e.KeyData
            Case CType(Keys.Control Or Keys.A, Keys)         ' Ctrl+A?
                With lst
                    ' BeginUpdate and EndUpdate keep the list from redrawing after every added
                    ' index.
                    .BeginUpdate()
                    .SelectedIndices.Clear()
                    For idx As Integer = 0 To .Items.Count - 1
                        .SelectedIndices.Add(idx)
                    Next
                    .EndUpdate()

                    e.Handled = True
                End With
            Case CType(Keys.Control Or Keys.Up, Keys)        ' Ctrl+Up?
                ' Ctrl+Up and Ctrl+Down reuse the same move routines as the Up and Down buttons.
                RenraRia.Dialog.Routinen.ListBox.MoveUp(DirectCast(sender, ListBox))
                e.Handled = True
            Case CType(Keys.Control Or Keys.Down, Keys)      ' Ctrl+Down?
                RenraRia.Dialog.Routinen.ListBox.MoveDn(DirectCast(sender, ListBox))
                e.Handled = True
            Case CType(Keys.Delete, Keys)
                ' Indices are removed from the highest selected one down, so each removal leaves
                ' the lower indices still pointing at the right items. For example, with items 1
                ' and 3 selected, item 3 goes first, then item 1.
                For idx As Integer = lst.SelectedIndices.Count - 1 To 0 Step -1
                    lst.Items.RemoveAt(lst.SelectedIndices(idx))
                Next

                e.Handled = True
        End Select
    End Sub

#End Region

End Class
