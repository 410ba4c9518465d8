' Arranges group controls in one column of a TableLayoutPanel, one auto-sized row per control, and
' shares the parent's client height among the sizeable, expanded groups. Insert, remove and
' list-setting calls rewrite RowStyles and cell positions, then ClearEmptyRows drops rows left
' without a control at column 0. A shared OpenDropArea flag raises a shared event that handling
' instances turn into drop-area spacing, and drag-enter, leave, scroll and paint overrides keep an
' insert marker up to date. The Initable members save and restore the control order as a
' comma-separated name list, plus the drag flag, in an INI section under keys prefixed with the
' panel's name.
Imports RenraRia.Initialization
Imports RenraRia.Dialog

''' <summary>
''' TableLayoutPanel für die Klasse WPGroupControl zum Gruppieren der Steuerelemente.
''' TableLayoutPanel for class 'WPGroupControl' to group objects.
''' </summary>
<DebuggerDisplay("TableLayoutPanel4Groups: Count = {RowCount} Höhe = {Height}")>
Public Class TableLayoutPanel4Groups : Inherits TableLayoutPanel
    Implements Initable

    ''' <summary>
    ''' Cleanup runs once, guarded by _Disposed: it detaches from the shared event, leaves the
    ''' shared panel list so the shared lookups stop seeing this panel, and clears _Parent, which
    ''' drops the WithEvents SizeChanged hookup. Exceptions are swallowed so MyBase.Dispose still
    ''' runs.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not _Disposed Then
                _Disposed = True
                RemoveHandler DropAreaOpening, AddressOf OnDropAreaOpening
                _GroupPanels.Remove(Me)
                _Parent = Nothing
            End If
        Catch
        End Try
        MyBase.Dispose(disposing)
    End Sub

#Region "Code"
    Protected _Disposed As Boolean
    ''' <summary>
    ''' One value shared by every instance; only the OpenDropArea setter changes it.
    ''' </summary>
    Protected Shared _OpenDropArea As Boolean = False
    ''' <summary>
    ''' Shared list searched by GetTableFromControl and GetControlByName; Dispose takes a panel out
    ''' of it.
    ''' </summary>
    Protected Shared _GroupPanels As New List(Of TableLayoutPanel4Groups)
    Public Shared Event DropAreaOpening(ByVal Open As Boolean)
    ''' <summary>
    ''' Signalisiert, das ein Objekt eingefügt werden kann.
    ''' </summary>
    ''' <remarks>Nur im Programmcode setzen</remarks>
    Public Shared Property OpenDropArea() As Boolean
        Get
            Return _OpenDropArea
        End Get
        Set(ByVal value As Boolean)
            ' Assigning the current value does nothing, so DropAreaOpening fires only on a real
            ' change.
            If value = _OpenDropArea Then Return
            _OpenDropArea = value
            RaiseEvent DropAreaOpening(value)
        End Set
    End Property

    ''' <summary>
    ''' Liefert die Gruppe zurück dass das Steuerelement enthält.
    ''' </summary>
    ''' <param name="Ctrl">Das Steuerelement</param>
    ''' <returns>Die Gruppe.</returns>
    Public Shared Function GetTableFromControl(ByVal Ctrl As Control) As TableLayoutPanel4Groups
        ' Walks the shared list in order and returns the first panel whose Contains reports the
        ' control; Nothing if no panel does.
        For i = 0 To _GroupPanels.Count - 1
            If _GroupPanels(i).Contains(Ctrl) Then Return _GroupPanels(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Liefert das Steuerelement zurück das, sofern existiert, den genauen Namen hat.
    ''' </summary>
    ''' <param name="ControlName">genauer Name</param>
    ''' <returns>Steuerelement wenn gefunden, ansonsten nichts</returns>
    Public Shared Function GetControlByName(ByVal ControlName As String) As Control
        For i = 0 To _GroupPanels.Count - 1
            Dim scc As TableLayoutControlCollection = _GroupPanels(i).Controls
            ' The first panel with a control under that key wins, so a name used in two panels
            ' resolves to the earlier one in the list.
            If scc.ContainsKey(ControlName) Then Return scc.Item(ControlName)
        Next
        Return Nothing
    End Function

    Public Property CanDragDrop As Boolean
        Get
            Return _CanDragDrop
        End Get
        Set(value As Boolean)
            _CanDragDrop = value
        End Set
    End Property

    ''' <summary>
    ''' Handler for the shared DropAreaOpening event: disposed panels and panels with CanDragDrop
    ''' off ignore it, the rest reformat their spacing.
    ''' </summary>
    Protected Sub OnDropAreaOpening(ByVal Open As Boolean)
        If Me.IsDisposed Then Return
        If Not _CanDragDrop Then Return
        FormatDropArea(Open)
    End Sub

#Region "Controls Insert/Remove Column"
    ''' <summary>
    ''' Kann die Rowanzahl verändern.
    ''' </summary>
    Public Sub InsertControl(ByRef row As Int32, ByVal c As Control)
        ' A negative row means append. row is ByRef so the caller learns the row actually used:
        ' with three rows, -1 or 5 both add a fourth style and set row to 3, while 1 inserts a
        ' style at index 1.
        If row < 0 Then row = Me.RowStyles.Count 'Add
        If row >= Me.RowStyles.Count Then
            Me.RowStyles.Add(New RowStyle(SizeType.AutoSize))
            row = Me.RowStyles.Count - 1
        Else
            Me.RowStyles.Insert(row, New RowStyle(SizeType.AutoSize))
        End If
        If Not Me.Controls.Contains(c) Then Me.Controls.Add(c)
        Me.SetCellPosition(c, New TableLayoutPanelCellPosition(0, row))
        ' Any row style whose column-0 cell is now empty is removed again, so the style count
        ' follows the controls.
        ClearEmptyRows()
    End Sub

    ''' <summary>
    ''' Löscht die angegebene Gruppe und verschiebt die Gruppen.
    ''' </summary>
    ''' <param name="row">Reihenindex</param>
    ''' <remarks>Das Steuerelement muss zuvor gesucht werden.</remarks>
    Public Function RemoveControl(ByVal row As Int32) As Control
        ' Only the row style is removed; the returned control stays in Controls. Returns Nothing
        ' when row lies beyond RowCount.
        If row >= Me.RowCount Then Return Nothing
        Dim c As Control = Me.GetControlFromPosition(0, row)
        Me.RowStyles.RemoveAt(row)
        ClearEmptyRows()
        Return c
    End Function

    ''' <summary>
    ''' Returns the row the control had, or -1 if this panel does not hold it.
    ''' </summary>
    Public Function RemoveControl(ByVal c As Control) As Int32
        If Not Me.Controls.Contains(c) Then Return -1
        Dim tc As TableLayoutPanelCellPosition = Me.GetCellPosition(c)
        Me.Controls.Remove(c)
        Me.RowStyles.RemoveAt(tc.Row)
        ClearEmptyRows()
        Return tc.Row
    End Function

    ''' <summary>
    ''' Setzt alle Steuerelemente in der Liste entsprechend ein.
    ''' </summary>
    Public Function SetControlList(ByVal ControlList As List(Of Control)) As List(Of Control)
        ' Controls not in ControlList are taken out of the panel and returned. Rows are added
        ' until there is one per list entry, and each listed control is placed at the row equal to
        ' its list index, being added first if needed.
        Dim rc As New List(Of Control)

        For Each co As Control In Me.Controls
            If ControlList.Contains(co) Then Continue For
            rc.Add(co)
        Next
        For i = 0 To rc.Count - 1
            Me.Controls.Remove(rc.Item(i))
        Next
        For i = Me.RowStyles.Count To ControlList.Count - 1
            Me.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Next
        For i = 0 To ControlList.Count - 1
            Dim co As Control = ControlList.Item(i)
            If Not Me.Controls.Contains(co) Then Me.Controls.Add(co)
            Me.SetCellPosition(co, New TableLayoutPanelCellPosition(0, i))
        Next

        Return rc
    End Function

    ''' <summary>
    ''' Same as the list overload, but by name. A name not present here is looked up across all
    ''' panels through GetControlByName and added to this panel, which moves that control out of its
    ''' former container.
    ''' </summary>
    Public Function SetControlList(ByVal ControlNames As IEnumerable(Of String)) As List(Of Control)
        Dim rc As New List(Of Control)
        Dim c As Control
        Dim cl As New List(Of String)
        cl.AddRange(ControlNames)

        For Each c In Me.Controls
            If cl.Contains(c.Name) Then Continue For
            rc.Add(c)
        Next
        For i = 0 To rc.Count - 1
            Me.Controls.Remove(rc(i))
        Next
        For i = Me.RowStyles.Count To cl.Count - 1
            Me.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Next
        For i = 0 To cl.Count - 1
            Dim n As String = cl(i)
            c = Me.Controls.Item(n)
            If c Is Nothing Then
                c = GetControlByName(n)
                Me.Controls.Add(c)
            End If
            Me.SetCellPosition(c, New TableLayoutPanelCellPosition(0, i))
        Next

        Return rc
    End Function
#End Region
    ''' <summary>
    ''' Liefert die Liste der Steuerelemente.
    ''' </summary>
    Public Function GetControlList() As List(Of Control)
        ' Sorted by Top, then Left, so the order follows the on-screen layout rather than
        ' collection order.
        Dim rc As New List(Of Control)
        Dim a(Me.Controls.Count - 1) As Control
        Me.Controls.CopyTo(a, 0)
        rc.AddRange(a)
        rc.Sort(AddressOf CompareByPosition)
        Return rc
    End Function

    ''' <summary>
    ''' Liefert die Liste der Steuerelemente.
    ''' </summary>
    Public Function GetControlList(ByVal ResultType As Type)
        Dim c As Control
        Dim rc As New List(Of Control)
        Dim a(Me.Controls.Count - 1) As Control

        Me.Controls.CopyTo(a, 0)
        rc.AddRange(a)
        rc.Sort(AddressOf CompareForNames)

        Select Case ResultType
            Case GetType(String)
                Dim str As New Text.StringBuilder
                For j = 0 To rc.Count - 1
                    c = rc.Item(j)
                    str.Append(","c & c.Name)
                Next
                ' With no controls the builder stays empty; otherwise the leading comma added by
                ' each Append is skipped by starting at index 1.
                If str.Length = 0 Then Return String.Empty
                Return str.ToString(1, str.Length - 1)
            Case GetType(String())
                Dim str(rc.Count - 1) As String
                For j = 0 To rc.Count - 1
                    str(j) = rc.Item(j).Name
                Next
                Return str
            Case GetType(List(Of String))
                Dim str As New List(Of String)
                str.Capacity = rc.Count
                For j = 0 To rc.Count - 1
                    str.Add(rc.Item(j).Name)
                Next
                Return str
            Case GetType(Control())
                Return rc.ToArray()
            Case GetType(List(Of Control))
                Return rc
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Sucht nach der Rows ohne Steuerelementen und löscht diese.
    ''' </summary>
    Public Function ClearEmptyRows() As Boolean
        ' After a removal, i stays put because the next style slides into index i and r is reread.
        ' With rows 0 and 2 filled and row 1 empty, index 1 is removed and rechecked. Returns True
        ' when any row was removed.
        Dim r As Int32
        Dim n As Boolean
        Dim c As Control
        r = Me.RowStyles.Count
        Dim i As Int32 = 0
        Do While i < r
            c = Me.GetControlFromPosition(0, i)
            If c Is Nothing Then
                Me.RowStyles.RemoveAt(i)
                r = Me.RowStyles.Count
                n = True
            Else
                i += 1
            End If
        Loop
        Return n
    End Function
#End Region

#Region "Design Time Format"

    ''' <summary>
    ''' Opening gives every control a 4-pixel top margin and the panel a 4-pixel bottom padding,
    ''' leaving visible gaps between groups, and enables AllowDrop; closing resets both to zero and
    ''' disables dropping.
    ''' </summary>
    Protected Sub FormatDropArea(ByVal Open As Boolean)
        If Open Then
            For Each c As Control In Controls
                c.Margin = New Padding(0, 4, 0, 0)
            Next
            Padding = New Padding(0, 0, 0, 4)
            AllowDrop = True
        Else
            For Each c As Control In Controls
                c.Margin = New Padding(0)
            Next
            Padding = New Padding(0)
            AllowDrop = False
        End If
    End Sub
#End Region

#Region "DragDrop on Next Control"
    Protected _Controls As List(Of Control)
    Protected _DragAction As Boolean
    Protected _DragInsertCellPosition As TableLayoutPanelCellPosition
    Protected _DragInsertRectangle As Rectangle

    ''' <summary>
    ''' Eine neue art Controls ohne in das Designer-Dokument zu schreiben als auch im Designer sichtbar.
    ''' </summary>
    Protected Overrides Sub OnDragEnter(ByVal e As System.Windows.Forms.DragEventArgs)
        ' Only data offering the "WindowsForms10PersistentObject" format is accepted; in that case
        ' the current controls are copied into _Controls, sorted by Top. OnDragOver is then called
        ' directly so the effect and marker update at once on entry.
        Dim dragFormats As New List(Of String)
        dragFormats.AddRange(e.Data.GetFormats())

        If dragFormats.Contains("WindowsForms10PersistentObject") Then
            e.Effect = DragDropEffects.All
            _DragAction = True
            Dim a(Me.Controls.Count - 1) As Control
            Me.Controls.CopyTo(a, 0)
            _Controls.AddRange(a)
            _Controls.Sort(AddressOf CompareTop)
        Else
            e.Effect = DragDropEffects.None
        End If
        MyBase.OnDragEnter(e)
        OnDragOver(e)
    End Sub

    Protected Overrides Sub OnDragLeave(ByVal e As System.EventArgs)
        ' The marker area is invalidated before its rectangle is cleared and Update repaints it at
        ' once, so the marker disappears when the drag leaves.
        _DragAction = False
        _DragInsertCellPosition = Nothing
        _Controls.Clear()
        With Me
            .Invalidate(_DragInsertRectangle)
            _DragInsertRectangle = Nothing
            .Update()
        End With
        MyBase.OnDragLeave(e)
    End Sub

    Protected Overrides Sub OnScroll(ByVal se As System.Windows.Forms.ScrollEventArgs)
        ' Scrolling moves the content under the marker, so its area is repainted while a drag is
        ' active.
        If _DragAction Then
            If Not _DragInsertRectangle.IsEmpty Then
                Me.Invalidate(_DragInsertRectangle)
            End If
            Me.Update()
        End If
        MyBase.OnScroll(se)
    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        ' Base painting runs first so the marker is drawn on top of the panel.
        MyBase.OnPaint(pe)
        If _DragAction Then
            If Not _DragInsertRectangle.IsEmpty Then Routinen.Graphics.DrawGlassBarLight(_DragInsertRectangle, Color.Maroon, pe.Graphics)
        End If
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        ' Assigning the WithEvents field moves the SizeChanged handler to the new parent, and
        ' _OldSize takes a fresh baseline.
        Me._Parent = Me.Parent
        If _Parent IsNot Nothing Then _OldSize = _Parent.ClientSize
        MyBase.OnParentChanged(e)
    End Sub

    Protected WithEvents [_Parent] As Control
    Private Sub Parent_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _Parent.SizeChanged
        ' Ignored while DoInit is set; _OldSize is then left unchanged as well. Redistribution
        ' only happens on a height change when the controls filled the old height within 5 pixels:
        ' old height 400 with controls totalling 398 triggers ManageGroupsFreeSpace(Nothing).
        Dim s As Size = _Parent.ClientSize
        If _DoInit Then Return
        If _OldSize.Height <> s.Height Then
            If Math.Abs(_OldSize.Height - ControlsHeight()) < 5 Then ManageGroupsFreeSpace(Nothing)
        End If
        _OldSize = s
    End Sub

    Public Sub ManageGroupsMakeFreeSpace(ByVal Group As WPGroupControl)
        With Group
            If .DoInitNow Then Return
            Dim Parent As Control = Me.Parent
            Dim max As Size = Parent.ClientSize
            Dim free, space, more, prop, c, plusrow As Int32
            Dim g As WPGroupControl

            ' Free space counted with Group at CoreHeight in place of HeaderHeight: parent 500,
            ' controls 450, header 20, core 100 gives 500-450+20-100 = -30, so other groups must
            ' give up 30 pixels. A positive result goes to ManageGroupsFreeSpace; zero changes
            ' nothing.
            free = max.Height - ControlsHeight() + .HeaderHeight - .CoreHeight()
            prop = 0
            c = 0
            more = 0
            If free > 0 Then
                ManageGroupsFreeSpace(Group)
                Return
            End If
            If free < 0 Then
                For Each g In Controls
                    If CInt(g.Sizeable) <= 1 Then Continue For
                    If g.Collapsed Then Continue For
                    c += 1
                    space = g.Height - .ManagerMinimumSize.Height
                    If space <= 0 Then Continue For
                    more += space
                Next
                If c > 0 Then
                    free = Math.Abs(free)
                    ' Each sizeable, expanded group is asked for an equal share, and plusrow
                    ' carries the part a group could not give to the next one. With a deficit of
                    ' 30 over 3 groups the share is 10; a group only 4 above its minimum shrinks
                    ' by 4 and the next is asked for 16.
                    prop = free \ c
                    plusrow = 0
                    Try
                        Me.SuspendLayout()
                        For Each g In GetControlList()
                            If CInt(g.Sizeable) <= 1 Then Continue For
                            If g.Collapsed Then Continue For
                            space = g.Height - g.ManagerMinimumSize.Height
                            If free < prop + plusrow Then
                                prop += free + plusrow
                                plusrow = 0
                            End If
                            If space > prop + plusrow Then
                                g.Height -= prop + plusrow
                                free -= prop + plusrow
                                plusrow = 0
                            Else
                                g.Height -= space
                                plusrow += prop - space
                                free -= space
                            End If
                        Next
                    Finally
                        ' Layout is resumed and redone even if resizing throws; inside a
                        ' SplitterPanel the refresh goes to the panel's own parent.
                        Me.ResumeLayout(False)
                        Me.PerformLayout()
                        If TypeOf Me.Parent Is SplitterPanel Then
                            Parent.Parent.Refresh()
                        Else
                            Parent.Refresh()
                        End If
                    End Try
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sums control heights only; margins and padding are not counted.
    ''' </summary>
    Public Function ControlsHeight() As Int32
        Dim rc As Int32
        For Each c As Control In Me.Controls
            rc += c.Height
        Next
        Return rc
    End Function

    ''' <summary>
    ''' Group Nothing means a general rebalance. Otherwise, when the controls already overflow, the
    ''' first block is skipped and only Group is shrunk.
    ''' </summary>
    Public Sub ManageGroupsFreeSpace(ByVal Group As WPGroupControl)
        If Group IsNot Nothing Then
            If Group.DoInitNow Then Return
        End If

        Dim Parent As Control = Me.Parent
        Dim all As List(Of Control)
        Dim c As Int32
        Dim max As Size = Parent.ClientSize
        Dim free As Int32 = max.Height - ControlsHeight()
        Dim space As Int32
        Dim h1, h2, h3 As WPGroupControl

        space = 0
        c = 0
        If free >= 0 OrElse Group Is Nothing Then
            Try
                Me.SuspendLayout()
                all = GetControlList()
                ' First pass lifts every sizeable, expanded group below its minimum to that
                ' minimum and counts those groups in c.
                For Each h1 In all
                    If CInt(h1.Sizeable) <= 1 Then Continue For
                    If h1.Collapsed Then Continue For
                    c += 1
                    If h1.Height >= h1.ManagerMinimumSize.Height Then Continue For
                    h1.Height = h1.ManagerMinimumSize.Height
                Next
                Me.ResumeLayout(False)
                max = Parent.ClientSize
                free = max.Height - ControlsHeight()
                ' If the lift causes an overflow, every such group above its minimum is cut back
                ' to it.
                If Not (free >= 0) Then
                    Me.SuspendLayout()
                    For Each h2 In all
                        If CInt(h2.Sizeable) <= 1 Then Continue For
                        If h2.Collapsed Then Continue For
                        If h2.Height <= h2.ManagerMinimumSize.Height Then Continue For
                        h2.Height = h2.ManagerMinimumSize.Height
                    Next
                    max = Parent.ClientSize
                    free = max.Height - ControlsHeight()
                    Me.ResumeLayout(False)
                End If
                ' Positive free space is split evenly and the last group absorbs the remainder.
                ' With 100 free over 3 groups the share is 33: free drops to 67, then 34, then 1;
                ' since 1 < 33 the last share becomes 34, giving 33+33+34 = 100.
                If free > 0 AndAlso c > 0 Then
                    space = free \ c
                    For Each h3 In all
                        If CInt(h3.Sizeable) <= 1 Then Continue For
                        If h3.Collapsed Then Continue For
                        free -= space
                        If free < space Then space += free
                        h3.Height += space
                    Next
                End If
            Finally
                Me.ResumeLayout(False)
                Me.PerformLayout()
            End Try
            ' Done when everything fits; with an overflow and no group there is nothing further to
            ' do.
            If free >= 0 Then Return
        End If
        If Group Is Nothing Then Return
        With Group
            ' Group shrinks by the smaller of the deficit and its room above its minimum: room 50
            ' and deficit 30 takes 30 off, room 20 takes 20.
            Dim tg As Int32 = .Height - .ManagerMinimumSize.Height
            If tg > 0 Then
                Try
                    free = Math.Abs(free)
                    Me.SuspendLayout()
                    If tg < free Then
                        .Height -= tg
                    Else
                        .Height -= free
                    End If
                Finally
                    Me.ResumeLayout()
                    Me.PerformLayout()
                    If TypeOf Parent Is SplitterPanel Then
                        Parent.Parent.Refresh()
                    Else
                        Parent.Refresh()
                    End If
                End Try
            End If
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Speichert die Steuerelemente ab.
    ''' </summary>
    Public Sub InitDefaults() Implements Initable.InitDefaults
        ' Snapshot of the current order, which ResetProperties restores.
        _InitDefaultControls = GetControlList()
    End Sub

    Private _InitDefaultControls As List(Of Control)
    Private _DoInit As Boolean
    Protected _OldSize As Size
    Private _CanDragDrop As Boolean

#Region "Implements Initable.Property"

    Public Sub LoadProperties(ByVal section As INI.Section) Implements Initable.LoadProperties
        ' An empty or missing entry keeps the current order; CanDragDrop defaults to True when
        ' absent.
        Dim s As String = section.KeyExt(MyBase.Name & "Controls", "")
        If Not String.IsNullOrEmpty(s) Then SetControlList(s.Split(","c))
        _CanDragDrop = section.KeyExt(MyBase.Name & "CanDragDrop", True)
    End Sub

    ''' <summary>
    ''' Hides the inherited Name with a read-only version, so the name cannot be set through this
    ''' type.
    ''' </summary>
    Public Shadows ReadOnly Property Name() As String
        Get
            Return MyBase.Name
        End Get
    End Property

    Public Sub ResetProperties() Implements Initable.ResetProperties
        SetControlList(_InitDefaultControls)
    End Sub

    Public Sub SaveProperties(ByVal section As INI.Section) Implements Initable.SaveProperties
        ' Saved through the String form of GetControlList, the same comma-separated list that
        ' LoadProperties splits.
        section.Key(MyBase.Name & "Controls") = GetControlList(GetType(String))
        section.Key(MyBase.Name & "CanDragDrop") = _CanDragDrop
    End Sub

    Public ReadOnly Property SourceType() As Type Implements Initable.SourceType
        Get
            Return Me.GetType()
        End Get
    End Property

    Public Property DoInit As Boolean Implements Initable.DoInit
        Get
            Return _DoInit
        End Get
        Set(value As Boolean)
            _DoInit = value
        End Set
    End Property
#End Region

#Region "Groups Comparison"

    ''' <summary>
    ''' Orders by Top, then Left, for GetControlList.
    ''' </summary>
    Private Shared Function CompareByPosition(ByVal a As Control, ByVal b As Control) As Int32
        If a.Top < b.Top Then Return -1
        If a.Top > b.Top Then Return 1
        If a.Left < b.Left Then Return -1
        If a.Left > b.Left Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Sortiert die Controls nach Top und Left.
    ''' </summary>
    Private Shared Function CompareForNames(ByVal a As Control, ByVal b As Control) As Int32
        ' Same ordering as CompareByPosition, used for the name-based list forms.
        If a.Top < b.Top Then Return -1
        If a.Top > b.Top Then Return 1
        If a.Left < b.Left Then Return -1
        If a.Left > b.Left Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Orders by Top only, for the snapshot taken in OnDragEnter.
    ''' </summary>
    Private Shared Function CompareTop(ByVal a As Control, ByVal b As Control) As Int32
        If a.Top < b.Top Then Return -1
        Return 1
    End Function

#End Region

End Class
