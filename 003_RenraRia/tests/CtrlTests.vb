Imports System.Drawing
Imports System.Windows.Forms

' Tests of the shared controls and dialogs of the main program (area 2-CTRL).
Public Class CtrlTests

    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ctrl-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' The main window keeps its place, size and the layout of its controls in the settings INI through InitClasses.
    <Fact>
    Public Sub WindowLayoutIsSavedToTheIniAndRestored()
        Dim file As String = Path.Combine(TempDir(), "settings.cfg")
        IO.File.WriteAllText(file, "")

        Using form As New Form With {.Name = "frmLayout", .StartPosition = FormStartPosition.Manual, .FormBorderStyle = FormBorderStyle.Sizable}
            Dim panel As New Panel With {.Name = "pnlLeft", .Location = New Point(5, 5), .Size = New Size(50, 60)}
            form.Controls.Add(panel)
            Dim init As New RenraRia.Initialization.InitClasses(form, New INI.FileBase(file))
            init.Add(panel)
            form.Location = New Point(40, 50)
            form.Size = New Size(420, 310)
            panel.Location = New Point(12, 14)
            panel.Size = New Size(80, 90)
            init.Save()
        End Using

        Using form As New Form With {.Name = "frmLayout", .StartPosition = FormStartPosition.Manual, .FormBorderStyle = FormBorderStyle.Sizable}
            Dim panel As New Panel With {.Name = "pnlLeft", .Location = New Point(5, 5), .Size = New Size(50, 60)}
            form.Controls.Add(panel)
            Dim init As New RenraRia.Initialization.InitClasses(form, New INI.FileBase(file))
            init.Add(panel)
            init.Load()
            Assert.Equal(New Point(40, 50), form.Location)
            Assert.Equal(New Size(420, 310), form.Size)
            Assert.Equal(New Point(12, 14), panel.Location)
            Assert.Equal(New Size(80, 90), panel.Size)
        End Using
    End Sub

    ' A rating column of a grid: the cell hands its stars to the rating editor and takes the edited stars back.
    <Fact>
    Public Sub RatingCellEditsTheStarsAndGivesThemBack()
        Using form As New Form, grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
            grid.Columns.Add(New RenraRia.Grid.RatingColumn(5, False, Color.Gold))
            grid.Rows.Add(New Object() {3})
            form.Controls.Add(grid)
            form.Show()
            grid.CurrentCell = grid(0, 0)
            Assert.True(grid.BeginEdit(False))
            Dim editor As Rating = DirectCast(grid.EditingControl, Rating)
            Assert.Equal(3, editor.Rating)
            editor.Rating = 5
            editor.Dirty = True
            Assert.True(grid.EndEdit())
            Assert.Equal(5, CInt(grid(0, 0).Value))
        End Using
    End Sub

End Class
