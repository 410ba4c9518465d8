Imports System.Windows.Forms
Imports RenraRia.Dialog.Routinen.Controls

' Tests of area 2-CTRL, RenraRia/Dialog/Routinen: the section grid and the bar drawing.
Public Class RoutinenTests

    ''' <summary>
    ''' Section grid (as the POI list fills it): a value edited in a section's row is given back by the
    ''' cell; collapsing the section hides its rows, expanding shows them again.
    ''' </summary>
    <Fact>
    Public Sub SectionGridEditsAValueOfASectionRow()
        Using form As New Form
            Dim grid As New WPSectionGrid With {.Dock = DockStyle.Fill}
            grid.Columns.Add("Name", "Name")
            grid.Columns.Add("Wert", "Wert")
            form.Controls.Add(grid)
            form.Show()

            Dim section As Grid.Section = grid.Sections.Add("Kamera", "Kamera")
            Dim row As DataGridViewRow = section.Rows.Add("Modell", "A")
            Assert.Equal(section.HeaderRow.Index + 1, row.Index)
            Assert.Same(section, grid.GetSectionOfRow(row))

            grid.CurrentCell = row.Cells(1)
            Assert.True(grid.BeginEdit(True))
            grid.EditingControl.Text = "B"
            Assert.True(grid.EndEdit())
            Assert.Equal("B", row.Cells(1).Value)

            grid.CurrentCell = section.HeaderRow.Cells(0)
            section.Collapse()
            Assert.False(row.Visible)
            section.Expand()
            Assert.True(row.Visible)
        End Using
    End Sub

    ' Section grid: the expansion state it gives out, set again after the sections changed, restores each section's state.
    <Fact>
    Public Sub SectionGridRestoresTheExpansionStateItGaveOut()
        Using form As New Form
            Dim grid As New WPSectionGrid With {.Dock = DockStyle.Fill}
            grid.Columns.Add("Name", "Name")
            form.Controls.Add(grid)
            form.Show()
            Dim a As Grid.Section = grid.Sections.Add("A", "A")
            a.Rows.Add("a1")
            Dim b As Grid.Section = grid.Sections.Add("B", "B")
            b.Rows.Add("b1")
            a.Collapse(True)
            b.Expand(True)
            Dim state As String = grid.GetExpansionState()
            a.Expand(True)
            b.Collapse(True)
            grid.SetExpansionState(state)
            Assert.False(a.IsExpanded)
            Assert.True(b.IsExpanded)
        End Using
    End Sub

    ' List box helper (as the options dialog's lists use it): moving up a selection whose first item is already at the
    ' top, or down one whose last item is already at the bottom, keeps those items in their order.
    <Fact>
    Public Sub ListMoveKeepsASelectionAtTheEndInOrder()
        Using form As New Form, list As New System.Windows.Forms.ListBox With {.SelectionMode = SelectionMode.MultiExtended}
            form.Controls.Add(list)
            form.Show()
            list.Items.AddRange({"a", "b", "c", "d"})
            For Each i As Integer In {0, 1, 3} : list.SetSelected(i, True) : Next
            RenraRia.Dialog.Routinen.ListBox.MoveUp(list)
            Assert.Equal({"a", "b", "d", "c"}, list.Items.Cast(Of String).ToArray())
            list.ClearSelected()
            For Each i As Integer In {0, 2, 3} : list.SetSelected(i, True) : Next
            RenraRia.Dialog.Routinen.ListBox.MoveDn(list)
            Assert.Equal({"b", "a", "d", "c"}, list.Items.Cast(Of String).ToArray())
        End Using
    End Sub

    ' A Vista bar drawn from a round path (a Modern button's area) stays inside the path: the corner of its bounds
    ' keeps the background, the middle takes the bar.
    <Fact>
    Public Sub VistaBarFromARoundPathLeavesTheCornersOfItsBounds()
        Using bmp As New System.Drawing.Bitmap(40, 40), g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp), path As New System.Drawing.Drawing2D.GraphicsPath
            g.Clear(System.Drawing.Color.White)
            path.AddEllipse(0, 0, 40, 40)
            RenraRia.Dialog.Routinen.Graphics.DrawVistaBar(path, g, RenraRia.Dialog.Routinen.Graphics.BarType.Pressed)
            Assert.Equal(System.Drawing.Color.White.ToArgb(), bmp.GetPixel(1, 1).ToArgb())
            Assert.NotEqual(System.Drawing.Color.White.ToArgb(), bmp.GetPixel(20, 20).ToArgb())
        End Using
    End Sub

    ''' <summary>
    ''' Row helper (as the options dialog's program list uses it): moving a selected row up past the current row leaves
    ''' the current cell on its own row, which was not moved.
    ''' </summary>
    <Fact>
    Public Sub GridMoveUpKeepsTheCurrentCellOfARowNotMoved()
        Using form As New Form
            Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
            grid.Columns.Add("Name", "Name")
            form.Controls.Add(grid)
            form.Show()
            For Each name As String In {"a", "b", "c", "d"}
                grid.Rows.Add(name)
            Next
            grid.CurrentCell = grid.Rows(1).Cells(0)
            grid.ClearSelection()
            grid.Rows(3).Selected = True
            RenraRia.Dialog.Routinen.DataGridView.MoveUp(grid)
            Assert.Equal("d", grid.Rows(2).Cells(0).Value)
            Assert.Equal("b", grid.CurrentRow.Cells(0).Value)
        End Using
    End Sub

    ''' <summary>
    ''' Section grid in virtual mode (as the POI list sets its sections): a section hidden and shown again stands with
    ''' its header and its rows below it.
    ''' </summary>
    <Fact>
    Public Sub VirtualSectionShownAgainKeepsItsHeader()
        Using form As New Form
            Dim grid As New WPSectionGrid With {.Dock = DockStyle.Fill}
            grid.Columns.Add("Name", "Name")
            grid.Columns.Add("Wert", "Wert")
            form.Controls.Add(grid)
            form.Show()
            Dim section As Grid.Section = grid.Sections.Add("Kamera", "Kamera")
            section.UseVirtualMode = True
            Dim row As DataGridViewRow = section.Rows.Add("Modell", "A")
            section.Hide()
            section.Show()
            Assert.Same(grid, section.HeaderRow.DataGridView)
            Assert.Equal(section.HeaderRow.Index + 1, row.Index)
        End Using
    End Sub

    ' Style helper (Hack.Style): the instance's GetStyle tells whether the control has the style, before and after SetStyle.
    <Fact>
    Public Sub StyleHelperReadsTheStyleOfItsControl()
        Using button As New Button
            Dim style As New Hack.Style(button)
            Dim before As Boolean = style.GetStyle(ControlStyles.Selectable, False)
            style.SetStyle(ControlStyles.Selectable, False)
            Dim after As Boolean = style.GetStyle(ControlStyles.Selectable, False)
            Assert.True(before)
            Assert.False(after)
        End Using
    End Sub

    ' Reflection helper (Hack.FullObjectWork): a value set through the indexed Property overload reaches the item.
    <Fact>
    Public Sub ObjectWorkSetsAnIndexedProperty()
        Dim list As New List(Of String) From {"a", "b"}
        Dim worker As New Hack.FullObjectWork(list)
        worker.Property("Item", Nothing, 1) = "c"
        Assert.Equal("c", list(1))
    End Sub

    ' Message words (WPDragDropBasics): a negative mouse coordinate packed into a message parameter comes back negative (also as GetMousePos's X, and from a 64-bit parameter that holds it zero-extended).
    <Fact>
    Public Sub SignedWordsOfAMessageParameterKeepTheirSign()
        Dim lParam As Integer = RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropBasics.MAKELONG(-3, -2)
        Assert.Equal(-3, RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropBasics.SignedLOWORD(lParam))
        Assert.Equal(-2, RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropBasics.SignedHIWORD(lParam))
        Assert.Equal(-2, RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropBasics.SignedHIWORD(New IntPtr(&HFFFEFFFDL)))
        Assert.Equal(New System.Drawing.Point(-3, -2), RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropBasics.GetMousePos(lParam))
    End Sub

End Class
