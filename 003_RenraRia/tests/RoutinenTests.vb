Imports System.Windows.Forms
Imports RenraRia.Dialog.Routinen.Controls

' Tests of area 2-CTRL, RenraRia/Dialog/Routinen: the section grid.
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

End Class
