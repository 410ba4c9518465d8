Imports System.Windows.Forms

' Tests of the metadata screens of the main program (area 4-META), each through the screen's own classes.
Public Class MetaScreenTests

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

End Class
