' Decides which file menu entries to show each time the menu opens, based on the tree's selected
' node. Entries are first reset to visible. Then the "Bilder", "New", "Rename" and "Delete" items
' are hidden when no existing directory is selected or the selection is a root-like node. Items
' are looked up by localized text keys, so their Name values must match the translated strings.
Imports System.IO
Imports RenraRia.Localization
Imports System.Drawing.Drawing2D
Imports msw = System.Windows
Imports Microsoft.WindowsAPICodePack.Shell
Imports RenraRia.PortableDevices
Imports System.Windows.Forms
Imports RenraRia.Initialization
Imports RenraRia.ShellIcons

Partial Public Class DirView
    Inherits UserControl
    Implements Initable, ILocalizationResource

    Private Sub _MenuFile_DropDownOpening(sender As Object, e As EventArgs) Handles _MenuFile.DropDownOpening

        With DirectCast(sender, ToolStripMenuItem)
            .DropDownItems.Item(GettextCatalog.GetString("Select")).Visible = True
            ' IndexOfKey returns -1 when the key is absent, so the loop would then start at the
            ' first item.
            Dim afi As Integer = .DropDownItems.IndexOfKey(GettextCatalog.GetString("Bilder")) + 1
            Dim end1 As Integer = .DropDownItems.Count - 1
            ' Shows again the group after "Bilder" up to the next separator, undoing any hiding
            ' from an earlier opening.
            For fi2 As Integer = afi To end1
                Dim tssep As ToolStripSeparator = TryCast(.DropDownItems.Item(fi2), ToolStripSeparator)
                If tssep IsNot Nothing Then
                    Exit For
                Else
                    .DropDownItems.Item(fi2).Visible = True
                End If
            Next
            If _TreeView.SelectedNode IsNot Nothing AndAlso Directory.Exists(_TreeView.SelectedNode.Name) Then
                Dim MyNode As TreeNode = _TreeView.SelectedNode
                ' And binds tighter than OrElse, so this matches a three-character path such as
                ' "C:\", or the first node at level 0 or 1.
                If MyNode.Name.Length = 3 OrElse
                       (MyNode.Level = 0 OrElse MyNode.Level = 1) And MyNode.Index = 0 Then

                    .DropDownItems.Item(GettextCatalog.GetString("Bilder")).Visible = False
                    .DropDownItems.Item(GettextCatalog.GetString("New")).Visible = False
                    .DropDownItems.Item(GettextCatalog.GetString("Rename")).Visible = False
                    .DropDownItems.Item(GettextCatalog.GetString("Delete")).Visible = False
                End If
            Else
                .DropDownItems.Item(GettextCatalog.GetString("Bilder")).Visible = False
                .DropDownItems.Item(GettextCatalog.GetString("New")).Visible = False
                .DropDownItems.Item(GettextCatalog.GetString("Rename")).Visible = False
                .DropDownItems.Item(GettextCatalog.GetString("Delete")).Visible = False
            End If
        End With

    End Sub

End Class
