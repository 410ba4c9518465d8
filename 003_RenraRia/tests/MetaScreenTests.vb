Imports System.Windows.Forms

' Tests of the metadata screens of the main program (area 4-META), each through the screen's own classes.
Public Class MetaScreenTests

    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "meta-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Function Named(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ' The first control of that type on the form (the designer fields of the screens are Friend).
    Private Shared Function Find(Of T As Control)(ByVal parent As Control) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then Return DirectCast(c, T)
            Dim inner As T = Find(Of T)(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ' Structure dump (frmStructure): the main window hands the picture's structure text to StrucView; each line is a
    ' node under the line of the next lower indent, the value after the separator is the node's tool tip.
    <Fact>
    Public Sub StructureDumpIsShownAsTree()
        Dim b As String = ChrW(8)
        Using frm As New frmStructure()
            Dim view As WPStructure = Find(Of WPStructure)(frm)
            view.Text = String.Join(Environment.NewLine, {"JPEG", b & "APP1" & b & "Exif", b & b & "IFD0" & b & "12", b & "DQT" & b & "2"})
            Dim roots As TreeNodeCollection = Find(Of TreeView)(view).Nodes
            Assert.Equal(1, roots.Count)
            Assert.Equal(2, roots(0).Nodes.Count)
            Assert.Equal("Exif", roots(0).Nodes(0).ToolTipText)
            Assert.Equal({"IFD0", "12"}, DirectCast(roots(0).Nodes(0).Nodes(0).Tag, String()))
            Assert.Equal("2", roots(0).Nodes(1).ToolTipText)
        End Using
    End Sub

    ' Autotext import (Import2INI, INI page of dlgImport2INI): a section of the imported file integrated into a
    ' section of the autotext INI brings its keys there on OK; the keys the section had stay.
    <Fact>
    Public Sub AutotextImportIntegratesASection()
        Dim dir As String = TempDir()
        Dim source As String = Path.Combine(dir, "import.ini")
        File.WriteAllText(source, String.Join(vbCrLf, {"[Staedte]", "HH=Hamburg"}))
        Dim targetFile As String = Path.Combine(dir, "replace.ini")
        File.WriteAllText(targetFile, String.Join(vbCrLf, {"[Orte]", "B=Berlin"}))
        Dim target As New INI.FileBase(targetFile)
        Using dlg As New dlgImport2INI(source, target, dlgImport2INI.Type.INI)
            dlg.Show()
            Named(Of ListBox)(dlg, "lstBereiche").SelectedItem = "Staedte"
            Named(Of ListBox)(dlg, "lstReplace").SelectedItem = "Orte"
            Named(Of Button)(dlg, "btnIntegrate").PerformClick()
            Named(Of Button)(dlg, "OK_Button").PerformClick()
        End Using
        Assert.Equal("Hamburg", target.Item("Orte", True).KeyExt("HH", ""))
        Assert.Equal("Berlin", target.Item("Orte", True).KeyExt("B", ""))
    End Sub

    ' Autotext (frmReplaceEdit): a variable added to the chosen section of the autotext INI is listed and kept there.
    <Fact>
    Public Sub AutotextEditorAddsAVariable()
        Dim file As String = Path.Combine(TempDir(), "replace.ini")
        IO.File.WriteAllText(file, String.Join(vbCrLf, {"[Einstellungen]", "[REPLACE]", "[Orte]", "B=Berlin"}))
        Dim replaceINI As New INI.FileBase(file)
        Using frm As New frmReplaceEdit(replaceINI, "Orte")
            frm.Show()
            Dim keys As ListBox = Named(Of ListBox)(frm, "lstKey")
            Assert.Equal({"B"}, keys.Items.Cast(Of String)().ToArray())
            Named(Of TextBox)(frm, "txtKey").Text = "HH"
            Named(Of Button)(frm, "btnAddKey").PerformClick()
            Assert.Contains("HH", keys.Items.Cast(Of String)())
        End Using
        Assert.True(replaceINI.Item("Orte", True).KeyExists("HH"))
    End Sub

    ' Search and replace (dlgSearchAndReplace): "replace all" changes the text in the editable cells of the grid's
    ' sections; a read-only cell keeps it.
    <Fact>
    Public Sub SearchAndReplaceAllChangesEditableCells()
        Using form As New Form, dlg As New dlgSearchAndReplace
            Dim grid As New RenraRia.Dialog.Routinen.Controls.WPSectionGrid With {.Dock = DockStyle.Fill}
            grid.Columns.Add("Name", "Name")
            grid.Columns.Add("Wert", "Wert")
            form.Controls.Add(grid)
            form.Show()
            Dim section As RenraRia.Dialog.Routinen.Controls.Grid.Section = grid.Sections.Add("Ort", "Ort")
            Dim editable As DataGridViewRow = section.Rows.Add("Stadt", "Berlin Mitte")
            Dim fixed As DataGridViewRow = section.Rows.Add("Fest", "Berlin")
            fixed.Cells(1).ReadOnly = True
            dlg.Grid = grid
            dlg.Search("Berlin", "Bonn", True, True)
            Assert.Equal("Bonn Mitte", editable.Cells(1).Value)
            Assert.Equal("Berlin", fixed.Cells(1).Value)
        End Using
    End Sub

End Class
