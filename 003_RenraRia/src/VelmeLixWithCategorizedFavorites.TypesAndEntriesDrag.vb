Imports System.IO
Imports System.Text
Imports RenraRia.Databases.INI
Imports RenraRia.Dialog.Routinen.DragDropBasics
Imports RenraRia.WPControls

Partial Public Class VelmeLixWithCategorizedFavorites
    Inherits UserControl

#Region "Eigene Delegates"
    Public Delegate Sub DataChangedEventHandler(ByVal sender As Control)

    Public Delegate Sub FavoritesChangedEventHandler(ByVal sender As Control, ByVal section As INI.Section)

    Public Delegate Sub SearchButtonClickEventHandler(ByVal sender As Control, ByVal e As EventArgs)

    Public Delegate Sub SpecialButtonClickEventHandler(ByVal sender As Control, ByVal e As EventArgs)
#End Region

#Region "Enumerationen"
    Public Enum ResourceIndex As Integer
        MenuExpand = 0
        MenuCollapse = 1
        ToolTipEdit = 2
        ToolTipListAdd = 3
        ToolTipListDel = 4
        ToolTipSeekEntryButton = 5
        ToolTipFavoritesAdd = 6
        ToolTipFavoritesAddFromList = 7
        ToolTipFavoritesDel = 8
        ToolTipFavoritesDown = 9
        ToolTipFavoritesUp = 10
        MessageCategoriesAddTitle = 11
        MessageCategoriesAddInvalidChars = 12
        MessageCategoriesAddAlreadyExists = 13
        MessageDeleteFavoriteTempNodeNotDeleted = 14
        MessageSectionNotInFileDeposited = 15
        MessageAskCategoryReallyDelete = 16
        AskCopySubNodes = 17
        AskMoveSubNodes = 18
        MessageCategoryRenameTitle = 19
    End Enum

    Private Enum DropPosition As Integer
        [Nothing] = -1
        Down = 0
        Right = 1
    End Enum
#End Region

#Region "Klassen"

    ' Klassen für TreeView nodes, welche die Daten repräsentieren.
#Region "Stichwörter"
    Protected Class TreeNodeKeyword : Inherits WPCheckTreeView.WPTreeNodeCheckEx
        Public INIKey As INI.Key = Nothing

        Public Sub New()
        End Sub

        Public Sub New(ByVal Name As String)
            MyBase.New(Name)
            Me.DisplayType = WPCheckTreeView.eDisplayType.CheckBox
            Me.Name = Name
            Me.ToolTipText = Name
        End Sub

    End Class
#End Region

#Region "Kategorien"
    Protected Class TreeNodeCategory : Inherits WPCheckTreeView.WPTreeNodeCheckEx
        Public INISection As INI.Section = Nothing

        Public Sub New()
            ' Wird für temporäre Nodes verwendet.
        End Sub

        Public Sub New(ByVal Name As String)
            MyBase.New(Name, 5)
            Me.DisplayType = WPCheckTreeView.eDisplayType.Image
            Me.Name = Name
            Me.ToolTipText = Name
        End Sub

    End Class
#End Region

#Region "WP-GUI"
    Protected Class TreeNodeFavorite : Inherits WPCheckTreeView.WPTreeNodeCheckEx

        Public Sub New()
        End Sub

        Public Sub New(ByVal Name As String)
            MyBase.New(Name)
            Me.DisplayType = WPCheckTreeView.eDisplayType.CheckBox
            Me.Name = Name
            Me.ToolTipText = Name
        End Sub

    End Class
#End Region
#End Region

#Region "TreeView Events"

    ' TreeView Sub-Routinen
    ' ---------------------
    ' RekursivSubNodes: Ruft alle Sub-Nodes eines Nodes ab und liefert sie als Liste zurück.
    ' IsDirectSubNodeOf: Gibt an, ob ein Node ein Sub-Node eines anderen Nodes ist.


    ' Liefert eine Liste der Sub-Nodes eines Nodes.
    Private Function RekursivSubNodes(ByVal n As TreeNode) As List(Of TreeNode)
        Dim Subnoden As New List(Of TreeNode)

        ' Wenn keine Sub-Nodes vorhanden sind, gebe leere Liste zurück.
        If (n.Nodes.Count = 0) = True Then
            Return Subnoden
        End If

        ' Hole alle Sub-Nodes der Ebene und füge sie zur Liste hinzu.
        ' Rekursiver Aufruf für Ebene darunter.
        For Each Subnode As TreeNode In n.Nodes
            Subnoden.Add(Subnode)
            Subnoden.AddRange(RekursivSubNodes(Subnode))
        Next

        ' Liste mit Sub-Nodes zurückgeben.
        Return Subnoden
    End Function

    ' Gibt an, ob ein Node ein Sub-Node eines anderen Nodes ist.
    Private Function IsDirectSubNodeOf(ByVal parentNode As TreeNode, ByVal subNode As TreeNode) As Boolean
        Dim parent As TreeNode = subNode.Parent

        If parent IsNot Nothing Then
            If (subNode.Parent.Equals(parentNode)) = True Then Return True
            Return IsDirectSubNodeOf(parentNode, subNode.Parent)
        End If

        ' Node ist kein Node auf Ziel-Node.
        Return False
    End Function

#End Region

#Region "ListBox Events"

    ' ListBox Sub-Routinen
    ' --------------------
    ' Kopieren: Kopiert die ausgewählten Objekte in den Drag-n-drop Container. (Entries_DragStart)
    ' Da das andere Steuerelement selbst wiederum die Daten übernimmt, wenn es selbst Ziel eines Drag- 
    ' n-drop Vorgangs ist, wird hier nur unterstützt, dass Objekte kopiert werden, nicht das sie 
    ' verschoben werden, weil das andere Steuerelement das selbst erledigt, sprich das Objekt aus dem 
    ' aktiven Steuerelement löscht. Hier wäre das Objekt somit doppelt gelöscht.

    ' Kopiert die ausgewählten Objekte in den Drag-n-drop Container.
    Private Sub Entries_DragStart(ByVal sender As VelmeLix, e As WPDragWindowEventArgs) Handles Entries.DragStart
        Dim _do As New DataObject()
        Dim s As New StringBuilder()
        For Each i In sender.SelectedItems
            s.AppendLine(sender.GetItemText(i))
        Next

        ' Daten in Drag-and-Drop-Objekt schreiben.
        _do.SetText(s.ToString().Trim(ControlChars.Cr, ControlChars.Lf))

        Try
            ' Drag-and-Drop ausführen.
            Dim dragDropEffect As DragDropEffects = sender.DoDragDrop(_do, DragDropEffects.All)
        Finally
        End Try
    End Sub

    Private Sub Entries_DragTestCondition(sender As VelmeLix, e As WPTestConditionDragDropEventArgs) Handles Entries.DragTestCondition
        Dim FilesPresent = True
        Dim TextPresent = True

        ' https://stackoverflow.com/questions/4235295/dragdrop-file-and-text-in-same-treeview-control
        ' Check for the custom NodeObject format, or just text
        If e.Data.GetDataPresent(DataFormats.FileDrop) = FilesPresent Then ' copy/move/link
            ' Bei UAC-Rechten ist bei Drag von Explorer nach VB nur Copy möglich, aber nicht move.
            If (e.KeyState And 8) <> 0 Then ' CTRL-key
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.Link
            End If
        ElseIf e.Data.GetDataPresent(DataFormats.UnicodeText) = TextPresent Then ' moving or copying within this control
            If (e.KeyState And 8) <> 0 Then ' CTRL-key
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.Move 'works
            End If
        Else
            e.Effect = DragDropEffects.None
            e.Cancel = True
        End If
    End Sub

    Private Sub Entries_DragDrop(ByVal sender As Object, e As DragEventArgs) Handles Entries.DragDrop
        Dim values As String()
        Dim newIndex As Integer
        Dim clientPoint As Point
        Dim theListBox As ListBox = CType(sender, ListBox)
        values = Nothing

        If e.Data.GetDataPresent(DataFormats.FileDrop) = True Then
            ' Prüfe gewünschte Aktion.
            Select Case e.Effect
                Case DragDropEffects.Copy
                    values = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
                Case DragDropEffects.Link
                    values = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)

                    For index As Integer = 0 To values.GetUpperBound(0)
                        values(index) = Path.GetFileName(values(index))
                    Next
                Case DragDropEffects.Move
                    e.Effect = DragDropEffects.None
                    Exit Sub
                Case DragDropEffects.Copy Or DragDropEffects.Move
            End Select
        ElseIf e.Data.GetDataPresent(DataFormats.UnicodeText) = True Then
            Dim r As String = CStr(e.Data.GetData(DataFormats.UnicodeText))
            values = r.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
        Else
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        If values Is Nothing OrElse values.Length = 0 Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        If theListBox.Sorted = True Then
            ' Item einfügen.
            Me.AddListRange(values, True)
        Else
            ' Neuen Index berechnen.
            clientPoint = theListBox.PointToClient(New Point(e.X, e.Y))
            newIndex = theListBox.IndexFromPoint(clientPoint)
            If newIndex = -1 Then
                Me.RemoveListRange(values, newIndex)
                Me.AddListRange(values, True)
            Else
                Dim ypos As Integer = clientPoint.Y, scrollAmount As Integer = 5
                If ypos > scrollAmount Then
                    newIndex += 1
                End If
                newIndex = Me.RemoveListRange(values, newIndex)
                Me.InsertListRange(newIndex, values, True)
            End If
        End If

        theListBox = Nothing
    End Sub
#End Region

End Class
