''' <summary>
''' Shows a separator-delimited outline as a two-column tree. Setting Text, ValueSeparator,
''' LineSeparator or IndentText reparses the whole text into View's nodes: each line's leading
''' IndentText repeats give its depth, and ValueSeparator splits it into a label and a value, kept
''' as a string array in Tag. Parse saves the selected node's index path with SavePos before
''' clearing and reselects it with RestorePos afterwards. The widest label plus indent sets the
''' value column, which View_DrawNode uses to paint labels and values from Tag; the mouse handlers
''' let the user drag that column, which switches it to manual so later parses keep it. Ctrl and Alt
''' on expand or collapse act on whole subtrees, and three buttons collapse, expand or copy the raw
''' text.
''' </summary>
Public Class WPStructure

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Raw text as last set; Parse reads it and btnCopy copies it unchanged, separators and indents
    ''' included.
    ''' </summary>
    Protected _Text As String
    Protected _ValueSeparator As String = ControlChars.Back
    Protected _IndentText As String = ControlChars.Back
    ''' <summary>
    ''' Field initializers run in declaration order, so _IndentText is already set here; the
    ''' IndentText setter recomputes this hash and _IndentLen together, and GetLevel relies on both
    ''' matching _IndentText.
    ''' </summary>
    Protected _IndentHash As Integer = _IndentText.GetHashCode
    Protected _IndentLen As Integer = _IndentText.Length
    Protected _LineSeparator As String = ""
    ''' <summary>
    ''' Rightmost label end found by the last Parse, in pixels: tree level times View.Indent plus
    ''' label width plus 3, maximised over all nodes.
    ''' </summary>
    Protected _DefaultValueColumnStart As Integer = 0
    ''' <summary>
    ''' Left edge of the value column used by drawing and hit-testing; equals
    ''' _DefaultValueColumnStart unless the user has dragged it.
    ''' </summary>
    Protected _ValueColumnStart As Integer = 0
    ''' <summary>
    ''' Set once the user drags the column; while True, Parse leaves _ValueColumnStart alone, and a
    ''' double-click on the divider sets it back to False.
    ''' </summary>
    Protected _ValueColumnPosManual As Boolean = False
    ''' <summary>
    ''' Widest value text measured; Parse then adds _ValueColumnStart to get how far right the
    ''' content reaches.
    ''' </summary>
    Protected _NodeMaxLength As Integer = 0

    ''' <summary>
    ''' Child indexes from a root down to the selected node, root first; filled by SavePos and
    ''' followed by RestorePos.
    ''' </summary>
    Private oSavePosition As New List(Of Integer)

    ''' <summary>
    ''' Every property setter calls this, so each change discards and recreates all nodes, keeping
    ''' only the selection path and a manually placed value column.
    ''' </summary>
    Private Sub Parse()
        Dim _Lines As String() ' Lista elementów
        Dim _Values As String() ' Wartości atrybutu
        Dim _LineLevel As Integer ' Pozycja elementu
        Dim _LastLevel As Integer = 0
        Dim _LastNode As TreeNode = Nothing
        Dim _Line As String
        Dim _Node As TreeNode
        Dim _Font As Font
        Dim _TextSize As Size
        Dim _NewNode As TreeNode
        Dim _Pom As TreeNode
        Dim _Pom2 As TreeNode
        Dim _I As Integer
        Dim _Pos As Integer
        Dim _Lvl As Integer
        Dim _ToolTip As String
        Dim _TextPos As Integer
        Dim _SpaceLength As Integer

        Try

            ' Zapamiętaj pozycję
            SavePos()

            ' Suspended so adding many nodes does not repaint each time; the Finally block resumes
            ' updates even on the early exit for empty text.
            View.SuspendLayout()
            View.BeginUpdate()

            View.Nodes.Clear()

            ' Sprawdź pusty tekst
            If String.IsNullOrEmpty(_Text) Then Exit Sub

            ' Podziel tekst na poszczególne elementy
            _Lines = _Text.Split({_LineSeparator}, StringSplitOptions.None)

            ' Ustal indexy początkowe
            _LastLevel = 0
            _LineLevel = 0

            _Font = View.Font

            ' Reset so the column fits only the new lines.
            _DefaultValueColumnStart = 0

            ' Wypełnij listę
            For _I = 0 To _Lines.GetUpperBound(0)

                _Line = _Lines(_I)

                _LineLevel = GetLevel(_Line.ToString)

                'Ustalenie tekstu opisu i wartości
                _NewNode = New TreeNode(_Line.Substring(_LineLevel * _IndentLen))

                ' One level deeper than the previous line makes it a child of the previous node,
                ' or a root when there is none yet.
                If _LineLevel = _LastLevel + 1 Then
                    If _LastNode Is Nothing Then
                        View.Nodes.Add(_NewNode)
                    Else
                        _LastNode.Nodes.Add(_NewNode)
                    End If
                ElseIf _LineLevel > _LastLevel Then
                    ' Jumps of more than one level are bridged with gray placeholder nodes, one
                    ' per pass. Example: a first line at level 2 runs the loop for 0 and 1, adding
                    ' a placeholder root and a placeholder child, and the line becomes that
                    ' child's child.
                    For _Lvl = _LastLevel To _LineLevel - 1

                        _Node = New TreeNode
                        _Node.Text = ""
                        _Node.ToolTipText = ""
                        _Node.ForeColor = Color.Gray
                        ' A one-element array, so DrawNode and the tooltip code can read element 0
                        ' as on real nodes.
                        _Node.Tag = {""}

                        If _LastNode Is Nothing Then
                            View.Nodes.Add(_Node)
                        Else
                            _LastNode.Nodes.Add(_Node)
                        End If

                        _LastNode = _Node

                    Next

                    _LastNode.Nodes.Add(_NewNode)

                ElseIf _LineLevel = _LastLevel Then
                    ' Same level makes it a sibling of the previous node, or a root when that node
                    ' has no parent.
                    If _LastNode Is Nothing Then
                        View.Nodes.Add(_NewNode)
                    Else
                        _Pom = _LastNode.Parent
                        If _Pom Is Nothing Then
                            View.Nodes.Add(_NewNode)
                        Else
                            _Pom.Nodes.Add(_NewNode)
                        End If
                    End If
                Else
                    ' Shallower line: climb from the previous node's parent. Example: previous at
                    ' level 3, new at level 1 gives _Lvl 2; two steps up from the level-2 parent
                    ' reach a level-0 node, and the new node goes beneath it at level 1. A chain
                    ' that ends early makes it a root.
                    _Lvl = _LastLevel - _LineLevel
                    If _LastNode Is Nothing Then
                        View.Nodes.Add(_NewNode)
                    Else
                        _Pom = _LastNode.Parent
                        Do Until _Lvl = 0 OrElse _Pom Is Nothing
                            _Pom = _Pom.Parent
                            _Lvl -= 1
                        Loop
                        If _Pom Is Nothing Then
                            View.Nodes.Add(_NewNode)
                        Else
                            _Pom.Nodes.Add(_NewNode)
                        End If
                    End If
                End If

                _LastNode = _NewNode
                _LastLevel = _LineLevel

                ' Index 0 is the label and index 1 the value if present; DrawNode ignores any
                ' further parts.
                _Values = _NewNode.Text.Split({_ValueSeparator}, StringSplitOptions.None)
                ' NoPrefix measures '&' literally, matching how DrawNode draws it.
                _TextSize = TextRenderer.MeasureText(_Values(0), _Font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPrefix)
                _NewNode.Tag = _Values

                ' Wyznacz maksymalną wartość
                _DefaultValueColumnStart = Math.Max(_DefaultValueColumnStart, _NewNode.Level * View.Indent + _TextSize.Width + 3)

                If _Values.Length > 1 Then
                    _TextSize = TextRenderer.MeasureText(_Values(1), _Font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPrefix)
                    _NodeMaxLength = Math.Max(_NodeMaxLength, _TextSize.Width)
                    _NewNode.ToolTipText = _Values(1)
                End If

                _Line = Nothing

            Next

            ' Ustal pozycję, dla wartości
            If _ValueColumnPosManual = False Then
                ' A column the user has dragged survives reparsing.
                _ValueColumnStart = _DefaultValueColumnStart
            End If
            ' Turns the widest value into a right edge measured from the column start.
            _NodeMaxLength += _ValueColumnStart

            If View.Nodes.Count > 0 Then

                _Pom2 = View.Nodes(0)
                _TextSize = TextRenderer.MeasureText(_Pom2.Text, _Font)
                _Pos = _TextSize.Width + View.Indent
                _ToolTip = View.Nodes(0).ToolTipText

                ' Without a value tooltip, the root's tooltip comes from Tag: the label for a
                ' single element, otherwise the second element.
                If String.IsNullOrEmpty(_ToolTip) Then
                    _Values = _Pom2.Tag
                    If _Values.Length = 1 Then
                        _ToolTip = _Values.GetValue(0).ToString
                    Else
                        _ToolTip = _Values.GetValue(1).ToString
                    End If
                    _Values = Nothing
                End If

                ' Example: _NodeMaxLength 300, a label 60 wide plus Indent 19 gives _Pos 79 and
                ' 221 pixels left; with "!" 4 pixels wide, integer division gives 55 spaces.
                _TextPos = Math.Max(_NodeMaxLength - _Pos, 0)

                _SpaceLength = _TextPos \ TextRenderer.MeasureText("!", _Font).Width

                ' Only Text grows; DrawNode paints from Tag, so the padding itself is never drawn.
                _Pom2.Text = _Pom2.Text & New String(" "c, _SpaceLength)

                _Pom2.ToolTipText = _ToolTip

                _Pom2.Expand()

                _Pom2 = Nothing

            End If

            ' Runs only after all nodes exist, so the saved path can be followed.
            RestorePos()

        Finally
            View.EndUpdate()
            View.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Example: the third child of the second root gives {1, 2}. The loop ends at a root when
    ''' Parent becomes Nothing; the level counter only counts down alongside.
    ''' </summary>
    Public Sub SavePos()
        Dim _Node As TreeNode

        _Node = View.SelectedNode

        ' Cleared first, so with no selection RestorePos falls back to the first root.
        oSavePosition.Clear()

        If _Node IsNot Nothing Then

            Dim _Lvl As Integer
            _Lvl = _Node.Level

            While _Lvl >= 0

                oSavePosition.Insert(0, _Node.Index)

                _Node = _Node.Parent

                If _Node IsNot Nothing Then

                    _Lvl -= 1

                Else

                    Exit While

                End If

            End While

        End If

    End Sub

    ''' <summary>
    ''' Follows the saved path only as far as the indexes still exist. Example: path {1, 5} when the
    ''' second root has three children selects that root; path {4} with two roots selects the last
    ''' root.
    ''' </summary>
    Public Sub RestorePos()
        Dim _I As Integer
        Dim _Pos As Integer
        Dim _View As Integer
        Dim _Col As TreeNodeCollection
        Dim _Node As TreeNode

        If (View.Nodes.Count = 0) Then Exit Sub

        If oSavePosition.Count = 0 Then

            View.SelectedNode = View.Nodes(0)

        Else

            _Col = View.Nodes
            _Node = Nothing

            For _I = 0 To oSavePosition.Count - 1

                _Pos = oSavePosition(_I)
                _View = _Col.Count

                If _View <= _Pos Then

                    If _Node Is Nothing Then
                        _Node = _Col(_Col.Count - 1)
                    End If

                    Exit For

                End If

                _Node = _Col(_Pos)
                _Col = _Node.Nodes

            Next

            View.SelectedNode = _Node

        End If

        ' Upewnij się, że lewa strona cały czas widoczna
        View.Nodes(0).EnsureVisible()

        ' Runs after the first root's EnsureVisible, so the selection is scrolled to last.
        View.SelectedNode.EnsureVisible()

    End Sub

    ''' <summary>
    ''' Counts consecutive IndentText copies from the start by comparing each chunk's hash with
    ''' _IndentHash: with a two-character IndentText, a line starting with three copies gives 3.
    ''' </summary>
    Private Function GetLevel(ByVal Line As String) As Integer
        ' Pobierz poziom elementu podany w tekście

        Dim _I As Integer
        Dim _J As Integer
        Dim _H As Integer
        Dim _Text As String

        ' A zero length would never advance _I in the loop below.
        If _IndentLen = 0 Then Return 0

        ' pobierz frament tekstu do sprawdzenia
        _Text = Line

        ' Sprawdź zagłębienia
        If _Text.StartsWith(_IndentText) = True Then

            ' Wyznacz poziom zagłębienia
            _I = 0 : _J = 0
            _H = _Text.Length
            Dim _HP As Integer = _IndentHash

            ' Stops at the first non-matching chunk or when less than one chunk remains.
            While _I + _IndentLen <= _H

                If _Text.Substring(_I, _IndentLen).GetHashCode = _HP Then _J += 1 : _I += _IndentLen : Continue While

                Exit While

            End While

            GetLevel = _J

        Else

            GetLevel = 0

        End If

    End Function

#Region "Properties"

    ''' <summary>
    ''' Setting the text rebuilds the tree at once.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            Text = _Text
        End Get
        Set(value As String)
            _Text = value

            ' Przetwórz tekst
            Parse()

        End Set
    End Property

    Public Property ValueSeparator As String
        ' Reprezentuje separator wartości elementu
        Get
            ValueSeparator = _ValueSeparator
        End Get
        Set(ByVal Value As String)
            ' Nothing throws; any other value reparses the text immediately.
            If Value IsNot Nothing Then
                _ValueSeparator = Value
                Parse()
            Else
                Throw New ArgumentNullException("", "")
            End If
        End Set
    End Property

    Public Property LineSeparator As String
        ' Reprezentuje separator Linii
        Get
            LineSeparator = _LineSeparator
        End Get
        Set(ByVal Value As String)
            If Value IsNot Nothing Then
                _LineSeparator = Value
                Parse()
            Else
                Throw New ArgumentNullException("", "")
            End If
        End Set
    End Property

    Public Property IndentText As String
        ' Reprezentuje tekst używany do oznaczenia zagłębienia
        Get
            IndentText = _IndentText
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes empty text of length 0, so GetLevel returns 0 for every line and no
            ' indent is stripped.
            If Value Is Nothing Then Value = ""
            _IndentText = Value
            _IndentHash = _IndentText.GetHashCode
            _IndentLen = _IndentText.Length
            Parse()
        End Set
    End Property

#End Region

#Region "Expand & Collapse"

    ''' <summary>
    ''' With Ctrl held, every descendant is collapsed before the node itself collapses, so a later
    ''' expand shows only the direct children. The Shift and Alt branches do nothing.
    ''' </summary>
    Private Sub View_BeforeCollapse(sender As Object, e As TreeViewCancelEventArgs) Handles View.BeforeCollapse

        Dim _Ctrl As Boolean
        Dim _Alt As Boolean
        Dim _Shft As Boolean
        Dim _Last As Integer
        Dim _I As Integer

        With CType(sender, TreeView)

            _Ctrl = (Control.ModifierKeys And Keys.Control) <> 0
            _Shft = (Control.ModifierKeys And Keys.Shift) <> 0
            _Alt = (Control.ModifierKeys And Keys.Alt) <> 0

            If _Ctrl = True Then

                .BeginUpdate() : .SuspendLayout()

                _Last = e.Node.Nodes.Count - 1
                For _I = 0 To _Last
                    CollapseAllv(e.Node.Nodes(_I))
                Next

                .ResumeLayout() : .EndUpdate()

            ElseIf _Shft = True Then
            ElseIf _Alt = True Then
            End If

        End With

    End Sub

    ''' <summary>
    ''' Ctrl expands the entire subtree; Alt collapses descendants so only the immediate children
    ''' appear. Ctrl is tested first, so Ctrl+Alt acts as Ctrl.
    ''' </summary>
    Private Sub View_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles View.BeforeExpand

        Dim _Ctrl As Boolean
        Dim _Alt As Boolean
        Dim _Shft As Boolean
        Dim _Last As Integer
        Dim _I As Integer

        With CType(sender, TreeView)

            _Ctrl = (Control.ModifierKeys And Keys.Control) <> 0
            _Shft = (Control.ModifierKeys And Keys.Shift) <> 0
            _Alt = (Control.ModifierKeys And Keys.Alt) <> 0

            If _Ctrl = True Then

                .BeginUpdate() : .SuspendLayout()

                _Last = e.Node.Nodes.Count - 1
                For _I = 0 To _Last
                    ExpandAllv(e.Node.Nodes(_I))
                Next

                .ResumeLayout() : .EndUpdate()

            ElseIf _Shft = True Then
            ElseIf _Alt = True Then

                _Last = e.Node.Nodes.Count - 1
                For _I = 0 To _Last
                    CollapseAllv(e.Node.Nodes(_I))
                Next

            End If

        End With

    End Sub

    ''' <summary>
    ''' Post-order: children first, then the node; leaves are never expanded.
    ''' </summary>
    Private Sub ExpandAllv(ByVal Node As TreeNode)

        Dim _I As Integer
        Dim _Last As Integer

        _Last = Node.Nodes.Count - 1
        For _I = 0 To _Last
            ExpandAllv(Node.Nodes(_I))
        Next

        If Node.Nodes.Count > 0 Then Node.Expand()

    End Sub

    ''' <summary>
    ''' Post-order like ExpandAllv; only nodes with children are collapsed.
    ''' </summary>
    Private Sub CollapseAllv(ByVal Node As TreeNode)

        Dim _I As Integer
        Dim _Last As Integer

        _Last = Node.Nodes.Count - 1
        For _I = 0 To _Last
            CollapseAllv(Node.Nodes(_I))
        Next

        If Node.Nodes.Count > 0 Then Node.Collapse()

    End Sub

#End Region

#Region "Draw Node"

    ''' <summary>
    ''' Paints each row with the label from Tag(0), the value from Tag(1) at the value column and a
    ''' divider line. It assumes every Tag is a string array, which Parse provides for all nodes,
    ''' placeholders included.
    ''' </summary>
    Private Sub View_DrawNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles View.DrawNode
        Dim _Font As Font
        Dim _Text As String()
        Dim _Brush As SolidBrush
        Dim _Color As Color
        Dim _BackColor As Color
        Dim _Rect As Rectangle

        _Font = e.Node.NodeFont
        If _Font Is Nothing Then _Font = View.Font

        ' Hot tracking takes precedence over selection, check and focus states.
        If (e.State And TreeNodeStates.Hot) <> 0 Then
            _Color = SystemColors.HighlightText
            _BackColor = SystemColors.HotTrack
        ElseIf (e.State And TreeNodeStates.Selected) <> 0 _
               OrElse (e.State And TreeNodeStates.Checked) <> 0 _
               OrElse (e.State And TreeNodeStates.Marked) <> 0 _
               OrElse (e.State And TreeNodeStates.Focused) <> 0 Then
            _Color = SystemColors.HighlightText
            _BackColor = SystemColors.Highlight
        Else
            _Color = e.Node.ForeColor
            If _Color.IsEmpty Then _Color = View.ForeColor
            _BackColor = e.Node.BackColor
            If _BackColor.IsEmpty Then _BackColor = View.BackColor
        End If

        ' Grayed nodes always get gray text, whatever state chose the colours above.
        If (e.State And TreeNodeStates.Grayed) <> 0 Then
            _Color = SystemColors.GrayText
            If _BackColor.IsEmpty = True Then
                _BackColor = e.Node.BackColor
                If _BackColor.IsEmpty = True Then _BackColor = View.BackColor
            End If
        End If

        _Rect = e.Bounds

        If _Rect.Width + _Rect.X >= View.ClientRectangle.Width Then

            _Rect.Width = View.ClientRectangle.Width - _Rect.X

        End If

        _Text = e.Node.Tag

        _Brush = New SolidBrush(_BackColor)
        Try

            ' The background is filled, and the label drawn, from the left edge across the whole
            ' client width.
            With _Rect
                .X = 0
                .Width = View.ClientRectangle.Width
            End With

            e.Graphics.FillRectangle(_Brush, _Rect)

            TextRenderer.DrawText(e.Graphics, _Text.GetValue(0).ToString, _Font, _Rect, _Color, TextFormatFlags.NoPrefix)

            ' Example: _ValueColumnStart 150 at level 2 with Indent 19 gives X = 150 - 41 = 109.
            _Rect.X = _Rect.X + (_ValueColumnStart - (e.Node.Level * View.Indent + 3))
            ' A column past the right edge is pinned 50 pixels inside it, where View_MouseMove's
            ' second hit zone sits.
            If _Rect.X > View.ClientRectangle.X + View.ClientRectangle.Width Then _Rect.X = View.ClientRectangle.X + View.ClientRectangle.Width - 50
            _Rect.Width = View.ClientRectangle.Width - _Rect.X
            ' Refilling the value area hides any label text that ran past the column.
            e.Graphics.FillRectangle(_Brush, _Rect)

            If _Text.Length > 1 Then
                TextRenderer.DrawText(e.Graphics, _Text.GetValue(1).ToString, _Font, _Rect, _Color, TextFormatFlags.NoPrefix)
            End If

            ' This divider is what the user grabs to resize the column.
            e.Graphics.DrawLine(Pens.Black, _Rect.X, _Rect.Y,
                                _Rect.X, _Rect.Bottom - 1)

        Finally
            If _Brush IsNot Nothing Then _Brush.Dispose()
        End Try

        _Text = Nothing

    End Sub

#End Region

#Region "Resize Column"

    ''' <summary>
    ''' _ColumnSizing is True from a MouseDown on the divider until MouseUp; _SizeCursor is True
    ''' while the pointer is over a divider zone.
    ''' </summary>
    Protected _ColumnSizing As Boolean = False
    Protected _SizeCursor As Boolean = False

    Private Sub View_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View.MouseDown
        If _SizeCursor = True Then
            ' Jeżeli Oczedka mysz Kursor to Rozpocznij przesuwanie
            _ColumnSizing = True
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the divider returns the column to automatic placement and toggles the node
    ''' under the pointer if it has children.
    ''' </summary>
    Private Sub View_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View.MouseDoubleClick
        If _SizeCursor = True Then
            ' Przywróć domyślne położenie
            _ValueColumnStart = _DefaultValueColumnStart
            Dim _Node As TreeNode = View.GetNodeAt(e.Location)
            If _Node IsNot Nothing Then
                If _Node.Nodes.Count > 0 Then
                    If _Node.IsExpanded = True Then
                        _Node.Collapse()
                    Else
                        _Node.Expand()
                    End If
                End If
            End If
            _ValueColumnPosManual = False
            View.Invalidate()
            View.Update()
        End If
    End Sub


    Private Sub View_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View.MouseMove
        Dim _Bound As Integer
        Dim _Posit As Integer
        Dim _Node As TreeNode = View.GetNodeAt(e.Location)
        If _Node Is Nothing Then _Node = View.TopNode
        ' Example: Bounds.X 41 at level 2 with Indent 19 gives _Bound 41-38+3 = 6; with
        ' _ValueColumnStart 150 the divider zone is X 148 to 158.
        _Bound = _Node.Bounds.X - _Node.Level * View.Indent + 3
        _Posit = View.ClientRectangle.X + View.ClientRectangle.Width - 50
        If e.X >= _ValueColumnStart + _Bound - 8 AndAlso e.X <= _ValueColumnStart + _Bound + 2 Then
            ' Określ obszar rozmiaru
            If _SizeCursor = False Then
                ' Zmień kursor
                View.Cursor = Cursors.SizeWE
                _SizeCursor = True
            End If
        ElseIf _ValueColumnPosManual = False AndAlso _ValueColumnStart + _Bound > _Posit _
               AndAlso e.X >= _Posit - 8 AndAlso e.X <= _Posit + 2 Then
            ' Second zone: an automatic column beyond the right edge is drawn 50 pixels inside it,
            ' so it must be grabbable there.
            If _SizeCursor = False Then
                View.Cursor = Cursors.SizeWE
                _SizeCursor = True
            End If
        Else
            If _SizeCursor = True Then
                View.Cursor = Cursors.Default
                _SizeCursor = False
            End If
        End If
        ' Example: pointer at 200 with _Bound 6 puts the column at 202; the manual flag keeps it
        ' through later parses.
        If _ColumnSizing = True Then
            _ValueColumnStart = e.X - _Bound + 8
            _ValueColumnPosManual = True
            View.Invalidate()
            View.Update()
        End If
    End Sub

    ''' <summary>
    ''' The column clamp and the full-width fills depend on client width, so all rows are repainted.
    ''' </summary>
    Private Sub View_Resize(sender As Object, e As EventArgs) Handles View.Resize
        View.Invalidate()
        View.Update()
    End Sub

    Private Sub View_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View.MouseUp
        If _ColumnSizing = True Then
            ' Zakończ przesuwanie
            _ColumnSizing = False
        End If
    End Sub

    Private Sub btnCollapse_Click(sender As Object, e As EventArgs) Handles btnCollapse.Click
        With View
            ' The update block keeps one repaint for the whole collapse.
            .BeginUpdate() : .SuspendLayout()
            View.CollapseAll()
            .ResumeLayout() : .EndUpdate()
        End With
    End Sub

    Private Sub btnExpand_Click(sender As Object, e As EventArgs) Handles btnExpand.Click
        With View
            .BeginUpdate() : .SuspendLayout()
            View.ExpandAll()
            .ResumeLayout() : .EndUpdate()
        End With
    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        ' Clipboard.SetText rejects null or empty text, hence the check.
        If Not String.IsNullOrEmpty(_Text) Then
            Clipboard.SetText(_Text)
        End If
    End Sub

#End Region

End Class
