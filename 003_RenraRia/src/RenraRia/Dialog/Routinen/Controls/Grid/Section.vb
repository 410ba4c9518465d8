' Models one collapsible group inside a WPSectionGrid. Each group has a SectionRow header placed
' in the grid, its own data rows, and nested child sections, forming a tree whose blocks appear in
' the grid as header, own rows, then each child's block. Expanding, collapsing, showing and hiding
' work in one of two ways, chosen by UseVirtualMode: normally rows stay in the grid and only their
' Visible flag changes, while in virtual mode rows are physically removed from and reinserted into
' the grid. State changes go through the grid's On… methods, whose event arguments can cancel
' them, and data for an unloaded section is requested through OnLoadSectionData when it is
' expanded. New headers are positioned with LastRowIndex, which walks the tree to find where the
' parent's block ends.
Namespace RenraRia.Dialog.Routinen.Controls.Grid

    Public Class Section
        ''' <summary>
        ''' Header row of this section inside the grid; it stays Nothing with the Grid-only and
        ''' Parent-only constructors until Name is assigned.
        ''' </summary>
        Protected _Header As SectionRow
        ''' <summary>
        ''' _Rows holds the section's own data rows and _Section its direct child sections; every
        ''' constructor creates both, and nothing shown replaces them.
        ''' </summary>
        Protected _Rows As RowCollection
        Protected _Section As SectionCollection
        Protected _Name As String = Nothing
        Protected _Grid As WPSectionGrid = Nothing
        ''' <summary>
        ''' Sections start expanded and visible; Expand, Collapse, the Visible setter and IsLoaded
        ''' change these flags.
        ''' </summary>
        Protected _IsExpanded As Boolean = True
        Protected _Visible As Boolean = True
        Protected _DisplayText As String = ""
        ''' <summary>
        ''' When True, rows of a hidden or collapsed section are taken out of the grid instead of
        ''' being marked invisible.
        ''' </summary>
        Protected _UseVirtualMode As Boolean = False

        ''' <summary>
        ''' Owning section, or Nothing for a top-level section; the constructors taking a parent
        ''' insert the header after the parent's block.
        ''' </summary>
        Private _Parent As Section = Nothing
        Public Property Parent() As Section
            Get
                Return _Parent
            End Get
            Set(ByVal value As Section)
                _Parent = value
            End Set
        End Property

        ''' <summary>
        ''' Loaded by default; only UnLoadData or setting IsLoaded to False makes a later Expand
        ''' request data first.
        ''' </summary>
        Protected _IsLoaded As Boolean = True

        ''' <summary>
        ''' Raised through OnAddingItem and OnAddedItem, which other code in the assembly calls
        ''' around adding an item to this section.
        ''' </summary>
        Public Event BeforeAddItem(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)
        Public Event AfterAddItem(ByVal sender As Object, ByVal e As DataGridSectionEventArgs)

        ''' <summary>
        ''' Top-level section with no header yet; the header row is created and appended to the grid
        ''' the first time Name is set.
        ''' </summary>
        Public Sub New(ByVal Grid As WPSectionGrid)
            MyBase.New()
            _Grid = Grid
            _Rows = New RowCollection(Me)
            _Section = New SectionCollection(Me)
        End Sub

        ''' <summary>
        ''' Top-level section whose header is appended at the end of the grid at once. Only one of
        ''' _Name and _DisplayText is filled: with DisplayText Nothing, Name goes to _Name and
        ''' _DisplayText stays empty; otherwise _Name stays Nothing.
        ''' </summary>
        Public Sub New(ByVal Grid As WPSectionGrid, ByVal Name As String, Optional ByVal DisplayText As String = Nothing)
            MyBase.New()
            _Grid = Grid
            _Header = New SectionRow(Name)
            _Header.Section = Me
            _Grid.Rows.Add(_Header)
            _Rows = New RowCollection(Me)
            If DisplayText Is Nothing Then
                _Name = Name
            Else
                _DisplayText = DisplayText
            End If
            _Section = New SectionCollection(Me)
        End Sub

        ''' <summary>
        ''' Adopts an existing header row. A DataGridView row can belong to only one grid at a time,
        ''' so the row is first taken out of whatever grid holds it and then appended to this grid.
        ''' </summary>
        Public Sub New(ByVal Grid As WPSectionGrid, ByVal Header As SectionRow)
            MyBase.New()
            _Grid = Grid
            _Rows = New RowCollection(Me)
            With Header
                If Not .DataGridView Is Nothing Then
                    Header.DataGridView.Rows.Remove(Header)
                End If
                _Grid.Rows.Add(Header)
                .Section = Me
                _Header = Header
            End With
            _Section = New SectionCollection(Me)
        End Sub

        ''' <summary>
        ''' Child section with no header yet; setting Name later creates the header and inserts it
        ''' after the parent's block.
        ''' </summary>
        Public Sub New(ByVal Parent As Section)
            MyBase.New()
            _Parent = Parent
            _Grid = _Parent.Grid
            _Rows = New RowCollection(Me)
            _Section = New SectionCollection(Me)
        End Sub

        ''' <summary>
        ''' Child section whose header goes directly after the parent's current last row. Example:
        ''' with the parent header at index 10, its rows at 11 and 12 and no children, LastRowIndex
        ''' returns 12, so the new header is inserted at 13. A parent without a header has Level -1,
        ''' so the child gets level 0.
        ''' </summary>
        Public Sub New(ByVal Parent As Section, ByVal Name As String, Optional ByVal DisplayText As String = Nothing)
            MyBase.New()
            _Parent = Parent
            Dim RowIndex As Integer = _Parent.LastRowIndex + 1
            _Grid = Parent.Grid
            _Header = New SectionRow(Name)
            _Header.Section = Me
            _Grid.Rows.Insert(RowIndex, _Header)
            _Header.Level = Parent.Level + 1
            With _Parent
                ' A child of a collapsed or hidden parent starts hidden; the empty Then branch
                ' means nothing happens when the parent is expanded and visible.
                If .IsExpanded AndAlso .Visible Then
                Else
                    Me.Visible = False
                End If
            End With
            _Rows = New RowCollection(Me)
            If DisplayText Is Nothing Then
                _Name = Name
            Else
                _DisplayText = DisplayText
            End If
            _Section = New SectionCollection(Me)
        End Sub

        ''' <summary>
        ''' Like the Name overload but adopts an existing header row, detaching it from any grid
        ''' first; unlike that overload it leaves the header's level unchanged.
        ''' </summary>
        Public Sub New(ByVal Parent As Section, ByVal Header As SectionRow)
            MyBase.New()
            _Parent = Parent
            Dim RowIndex As Integer = _Parent.LastRowIndex + 1
            _Grid = Parent.Grid
            _Rows = New RowCollection(Me)
            With Header
                If Not .DataGridView Is Nothing Then
                    Header.DataGridView.Rows.Remove(Header)
                End If
                _Grid.Rows.Insert(RowIndex, Header)
                .Section = Me
                _Header = Header
            End With
            With _Parent
                If .IsExpanded AndAlso .Visible Then
                Else
                    Me.Visible = False
                End If
            End With
            _Section = New SectionCollection(Me)
        End Sub

        ''' <summary>
        ''' Changing the mode only moves rows while the section is collapsed and has rows, because
        ''' an expanded section keeps its rows in the grid in both modes.
        ''' </summary>
        Public Property UseVirtualMode() As Boolean
            Get
                Return _UseVirtualMode
            End Get
            Set(ByVal value As Boolean)
                If Not value = _UseVirtualMode Then
                    If _IsExpanded Then
                    Else
                        If _Rows.Count > 0 Then
                            Dim i As Integer
                            Select Case value
                                ' Leaving virtual mode puts the detached rows back right after the
                                ' header, marked invisible, so the section still looks collapsed.
                                Case False
                                    For i = 0 To _Rows.Count - 1
                                        _Rows(i).Visible = False
                                    Next
                                    _Grid.Rows.InsertRange(_Header.Index + 1, _Rows.List.ToArray)
                                ' Entering virtual mode removes the rows from the highest index
                                ' down so that the remaining indices do not shift; rows at 5, 6
                                ' and 7 are removed as 7, 6, 5. This relies on the rows occupying
                                ' one contiguous range. They are then marked visible so they show
                                ' when reinserted on expand.
                                Case True
                                    With _Grid
                                        For i = _Rows(_Rows.Count - 1).Index To _Rows(0).Index Step -1
                                            .Rows.RemoveAt(i)
                                        Next
                                    End With
                                    For i = 0 To _Rows.Count - 1
                                        _Rows(i).Visible = True
                                    Next
                            End Select
                        End If
                    End If
                    ' The flag is stored even when no rows had to move.
                    _UseVirtualMode = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The level lives on the header row. Without a header the getter returns -1 and the setter
        ''' does nothing, and negative values are ignored.
        ''' </summary>
        Public Property Level() As Integer
            Get
                If _Header Is Nothing Then
                    Return -1
                Else
                    Return _Header.Level
                End If
            End Get
            Set(ByVal value As Integer)
                If value >= 0 Then
                    If Not _Header Is Nothing Then
                        _Header.Level = value
                    End If
                End If
            End Set
        End Property

        Public Property DisplayText() As String
            Get
                Return _DisplayText
            End Get
            Set(ByVal value As String)
                _DisplayText = value
            End Set
        End Property

        ''' <summary>
        ''' The first time Name is set, it builds the header row; later sets only rename the
        ''' existing header through its Header property.
        ''' </summary>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
                If _Header Is Nothing Then
                    _Header = New SectionRow(value)
                    _Header.Section = Me

                    ' A top-level header goes to the end of the grid.
                    If _Parent Is Nothing Then
                        _Grid.Rows.Add(_Header)
                    Else
                        With _Parent
                            ' When the parent is in virtual mode and collapsed or hidden, the
                            ' header is not inserted, since such a parent keeps its content out of
                            ' the grid; the level is still set below.
                            If Not .UseVirtualMode OrElse (.IsExpanded AndAlso .Visible AndAlso Me._Visible) Then
                                Dim RowIndex As Integer = .LastRowIndex + 1
                                _Grid.Rows.Insert(RowIndex, _Header)
                                ' A header inserted under a collapsed or hidden parent is hidden
                                ' straight away.
                                If .IsExpanded AndAlso .Visible Then
                                Else
                                    Me.Visible = False
                                End If
                            End If

                            _Header.Level = _Parent.Level + 1
                        End With
                    End If

                    ' DisplayText falls back to the name when none was given.
                    If String.IsNullOrEmpty(_DisplayText) Then
                        _DisplayText = Name
                    End If
                Else
                    _Header.Header = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Moves the header and own rows to the new grid, removing each from its old grid first.
        ''' They are appended at the end of the target grid, so the tree order is not rebuilt and
        ''' child sections are not moved. With a Nothing grid the rows are only detached, and
        ''' without a header nothing is moved.
        ''' </summary>
        Public Property Grid() As WPSectionGrid
            Get
                Return _Grid
            End Get
            Set(ByVal value As WPSectionGrid)
                _Grid = value
                If Not _Header Is Nothing Then
                    If Not _Header.DataGridView Is Nothing Then
                        _Header.DataGridView.Rows.Remove(_Header)
                    End If
                    If Not _Grid Is Nothing Then
                        _Grid.Rows.Add(_Header)
                    End If
                    If _Rows.Count > 0 Then
                        Dim Row As DataGridViewRow
                        For Each Row In _Rows
                            If Not Row.DataGridView Is Nothing Then
                                Row.DataGridView.Rows.Remove(Row)
                            End If
                        Next
                        If Not _Grid Is Nothing Then
                            For Each Row In _Rows
                                _Grid.Rows.Add(Row)
                            Next
                        End If
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property HeaderRow() As SectionRow
            Get
                Return _Header
            End Get
        End Property

        Public ReadOnly Property Rows() As RowCollection
            Get
                Return _Rows
            End Get
        End Property

        Public ReadOnly Property Sections() As SectionCollection
            Get
                Return _Section
            End Get
        End Property

        Public ReadOnly Property IsExpanded() As Boolean
            Get
                Return _IsExpanded
            End Get
        End Property

        ''' <summary>
        ''' DoEvent is a property parameter: callers write Visible(False) = True to change state
        ''' without rebuilding or inserting rows in virtual mode. Setting the current value returns
        ''' at once without raising any event.
        ''' </summary>
        Public Overridable Property Visible(Optional ByVal DoEvent As Boolean = True) As Boolean
            Get
                Return _Visible
            End Get
            Set(ByVal value As Boolean)
                If value = _Visible Then
                Else
                    Dim ActSec As Action
                    Select Case value
                        Case False
                            ActSec = Action.Hide
                        Case True
                            ActSec = Action.Show
                    End Select
                    ' The same argument object goes to OnSectionVisibleChanging and
                    ' OnSectionVisibleChanged; a handler setting Cancel on the first leaves the
                    ' section unchanged and skips the second.
                    Dim e As New DataGridSectionEventArgs(Me, ActSec)

                    _Grid.OnSectionVisibleChanging(e)

                    If e.Cancel Then
                    Else
                        ' The new value is stored before the grid is touched, so code reached from
                        ' the grid during the change, such as a rebuild, reads the new state.
                        _Visible = value

                        Select Case value
                            Case True
                                If _IsExpanded Then
                                    ' Expanded in virtual mode: the own rows are inserted directly
                                    ' below the header. Each child header missing from the grid
                                    ' (Index -1) is inserted after the last own row, or after the
                                    ' header if there are none, and the child is then shown
                                    ' recursively with the same DoEvent. With DoEvent False
                                    ' nothing is inserted.
                                    If _UseVirtualMode Then
                                        If DoEvent AndAlso _Header.DataGridView Is Nothing Then
                                            ' A header outside the grid has no known position, so
                                            ' the whole grid is rebuilt.
                                            _Grid.ReBuildRows()
                                        ElseIf DoEvent Then
                                            _Grid.Rows.InsertRange(_Header.Index + 1, _Rows.List.ToArray)

                                            Dim i As Integer

                                            For i = 0 To _Section.Count - 1
                                                If _Section(i).HeaderRow.Index = -1 Then
                                                    If _Rows.Count > 0 Then
                                                        _Grid.Rows.Insert(_Rows(_Rows.Count - 1).Index + 1, _Section(i).HeaderRow)
                                                    Else
                                                        _Grid.Rows.Insert(_Header.Index + 1, _Section(i).HeaderRow)
                                                    End If
                                                End If
                                                _Section(i).Visible(DoEvent) = True
                                            Next
                                        End If
                                    Else
                                        ' Expanded without virtual mode: the header and own rows
                                        ' are made visible, and child sections keep their own
                                        ' visibility.
                                        _Header.Visible = value
                                        Dim i As Integer
                                        For i = 0 To _Rows.Count - 1
                                            _Rows(i).Visible = True
                                        Next
                                    End If
                                Else
                                    ' Collapsed in virtual mode: the whole grid is rebuilt instead
                                    ' of inserting just this header.
                                    If _UseVirtualMode Then
                                        _Grid.ReBuildRows()
                                    Else
                                        ' Collapsed without virtual mode: the header shows, but
                                        ' its own rows and child sections are hidden.
                                        _Header.Visible = value
                                        Dim i As Integer
                                        For i = 0 To _Rows.Count - 1
                                            _Rows(i).Visible = False
                                        Next
                                        For i = 0 To _Section.Count - 1
                                            _Section(i).Visible = False
                                        Next
                                    End If
                                End If
                            Case Else
                                ' In virtual mode, hiding removes rows from the grid only when
                                ' DoEvent is True. If the grid's CalcRows returns more than 500,
                                ' the grid is rebuilt in one pass instead; if it returns 0 or
                                ' less, nothing is removed.
                                If _UseVirtualMode Then
                                    With _Grid
                                        If DoEvent Then
                                            Dim CalcRowCount As Integer = _Grid.CalcRows()
                                            Select Case CalcRowCount
                                                Case Is > 500
                                                    .ReBuildRows()
                                                Case Is > 0
                                                    Dim rIndex, i As Integer
                                                    rIndex = -1
                                                    ' Own rows are removed from the back so that earlier
                                                    ' indices stay valid, and rows already out of the
                                                    ' grid report Index -1 and are skipped. Children are
                                                    ' hidden before the header row itself is removed.
                                                    For i = _Rows.Count - 1 To 0 Step -1
                                                        rIndex = _Rows(i).Index
                                                        If rIndex <> -1 Then
                                                            .Rows.RemoveAt(rIndex)
                                                        End If
                                                    Next
                                                    For i = 0 To _Section.Count - 1
                                                        _Section(i).Hide(DoEvent)
                                                    Next
                                                    .Rows.RemoveAt(_Header.Index)
                                            End Select
                                        End If
                                    End With
                                Else
                                    ' Without virtual mode, hiding only clears the Visible flags
                                    ' on the header, the own rows and, recursively, the child
                                    ' sections.
                                    _Header.Visible = value
                                    Dim i As Integer
                                    For i = 0 To _Rows.Count - 1
                                        _Rows(i).Visible = False
                                    Next
                                    For i = 0 To _Section.Count - 1
                                        _Section(i).Visible = False
                                    Next
                                End If
                        End Select
                        _Grid.OnSectionVisibleChanged(e)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Marking a section unloaded while it has no rows and no child sections also clears
        ''' IsExpanded, so the next Expand goes through loading again instead of returning early.
        ''' </summary>
        Public Overridable Property IsLoaded() As Boolean
            Get
                Return _IsLoaded
            End Get
            Set(ByVal value As Boolean)
                _IsLoaded = value
                If Not value Then
                    If _Rows.Count = 0 Then
                        If _Section.Count = 0 Then
                            _IsExpanded = False
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' True when the section has rows or child sections, or is not loaded yet and could still
        ''' get content; only a loaded, empty section returns False.
        ''' </summary>
        Public Overridable Function IsExpandable() As Boolean
            If _Rows.Count > 0 Then
                Return True
            Else
                If _Section.Count > 0 Then
                    Return True
                Else
                    Select Case IsLoaded
                        Case True
                        Case Else
                            Return True
                    End Select
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Does nothing if already expanded. If OnBeforeExpand is cancelled, or OnLoadSectionData
        ''' is cancelled for an unloaded section, the method returns with the section still
        ''' collapsed and no after-expand notification.
        ''' </summary>
        Public Overridable Sub Expand(Optional ByVal DoEvent As Boolean = True)
            If Not _IsExpanded Then
                Dim e As New DataGridSectionEventArgs(Me, Action.Expand)
                _Grid.OnBeforeExpand(e)
                If e.Cancel Then
                    Exit Sub
                Else
                    Select Case IsLoaded
                        Case True
                        Case Else
                            Dim argS As New DataGridSectionEventArgs(Me, Action.LoadData)
                            _Grid.OnLoadSectionData(argS)
                            If argS.Cancel Then
                                Exit Sub
                            Else
                                IsLoaded = True
                            End If
                    End Select

                    _IsExpanded = True

                    Dim i As Integer
                    ' In virtual mode the own rows were out of the grid and are inserted directly
                    ' after the header; otherwise they are still in place and are only made
                    ' visible.
                    If UseVirtualMode Then
                        _Grid.Rows.InsertRange(_Header.Index + 1, _Rows.List.ToArray)
                    Else
                        For i = 0 To _Rows.Count - 1
                            _Rows(i).Visible = True
                        Next
                    End If
                    ' Each child header missing from the grid is put back after the last own row,
                    ' or after the header when there are none, and the child is then shown with
                    ' DoEvent True.
                    For i = 0 To _Section.Count - 1
                        If _UseVirtualMode Then
                            If _Section(i).HeaderRow.Index = -1 Then
                                If _Rows.Count > 0 Then
                                    _Grid.Rows.Insert(_Rows(_Rows.Count - 1).Index + 1, _Section(i).HeaderRow)
                                Else
                                    _Grid.Rows.Insert(_Header.Index + 1, _Section(i).HeaderRow)
                                End If
                            End If
                        End If
                        _Section(i).Visible() = True
                    Next

                    _Grid.OnAfterExpand(e)

                    ' Filtering runs only after OnAfterExpand, and only when DoEvent is True.
                    If DoEvent Then
                        _Grid.Filter()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Does nothing if already collapsed, and a cancelled OnBeforeCollapse keeps the section
        ''' expanded. The header stays in the grid; only own rows and child sections go away. The
        ''' same argument object is passed to OnBeforeCollapse and OnAfterCollapse.
        ''' </summary>
        Public Overridable Sub Collapse(Optional ByVal DoEvent As Boolean = True)
            If _IsExpanded Then
                Dim e As New DataGridSectionEventArgs(Me, Action.Expand)
                _Grid.OnBeforeCollapse(e)
                If e.Cancel Then
                    Exit Sub
                Else
                    _IsExpanded = False

                    Dim i As Integer
                    ' In virtual mode rows are removed only when DoEvent is True. If the grid's
                    ' CalcRows returns more than 500, the grid is rebuilt; between 1 and 500, own
                    ' rows are removed from the back, skipping those with Index -1; otherwise
                    ' nothing is removed.
                    If _UseVirtualMode Then
                        With _Grid
                            If DoEvent Then
                                Dim CalcRowCount As Integer = _Grid.CalcRows()
                                Select Case CalcRowCount
                                    Case Is > 500
                                        .ReBuildRows()
                                    Case Is > 0
                                        Dim rIndex As Integer = -1
                                        For i = _Rows.Count - 1 To 0 Step -1
                                            rIndex = _Rows(i).Index
                                            If rIndex <> -1 Then
                                                .Rows.RemoveAt(rIndex)
                                            End If
                                        Next
                                End Select
                            End If
                        End With
                    Else
                        For i = _Rows.Count - 1 To 0 Step -1
                            _Rows(i).Visible = False
                        Next
                    End If

                    ' Children are hidden with the same DoEvent, so the Visible setter decides for
                    ' each whether its rows and header are removed or only marked invisible.
                    For i = 0 To _Section.Count - 1
                        _Section(i).Hide(DoEvent)
                    Next

                    _Grid.OnAfterCollapse(e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Expands only the direct children, not this section; with DoAllSections True each child
        ''' also expands its own children recursively, after its own Expand has run.
        ''' </summary>
        Public Overridable Sub ExpandAll(Optional ByVal DoAllSections As Boolean = False, Optional ByVal DoEvent As Boolean = True)
            Dim s As Section
            For Each s In _Section
                s.Expand(DoEvent)
                Select Case DoAllSections
                    Case True
                        s.ExpandAll(True, DoEvent)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Collapses the direct children, and all deeper ones when DoAllSections is True; this
        ''' section itself is left as it is.
        ''' </summary>
        Public Overridable Sub CollapseAll(Optional ByVal DoAllSections As Boolean = False, Optional ByVal DoEvent As Boolean = True)
            Dim s As Section
            For Each s In _Section
                s.Collapse(DoEvent)
                Select Case DoAllSections
                    Case True
                        s.CollapseAll(True, DoEvent)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Appends this section's block to the end of the grid: the header, then own rows if
        ''' expanded, then each child's block in collection order, so the appended order follows the
        ''' tree. Hidden sections add nothing, and a collapsed one adds only its header. Outside
        ''' virtual mode the rows are first made visible, since Collapse may have hidden them.
        ''' </summary>
        Public Sub _ReBuildRows()
            Select Case _Visible
                Case True
                    _Header.Visible = True
                    _Grid.Rows.Add(_Header)
                    Select Case _IsExpanded
                        Case True
                            Dim i As Integer
                            If Not _UseVirtualMode Then
                                For i = 0 To _Rows.List.Count - 1
                                    _Rows(i).Visible = True
                                Next
                            End If
                            _Grid.Rows.AddRange(_Rows.List.ToArray)
                            For i = 0 To _Section.Count - 1
                                _Section(i)._ReBuildRows()
                            Next
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Counts the rows of this subtree: own rows plus one for the header, plus each
        ''' descendant's count. Example: three own rows and one child with two rows give 4 + 3 = 7.
        ''' The header is counted even when it does not exist.
        ''' </summary>
        Public Function CalcRows() As Integer
            Dim _RowCount As Integer = _Rows.Count + 1
            Dim i As Integer
            For i = 0 To _Section.Count - 1
                _RowCount = _RowCount + _Section(i).CalcRows()
            Next
            Return _RowCount
        End Function

        ''' <summary>
        ''' Show uses the default DoEvent, so it always goes through the full visibility handling.
        ''' </summary>
        Public Overridable Sub Show()
            Visible = True
        End Sub

        Public Overridable Sub Hide(Optional ByVal DoEvent As Boolean = True)
            Visible(DoEvent) = False
        End Sub

        ''' <summary>
        ''' Takes the header out of the grid only if its index is in range, then empties the row and
        ''' child collections and unlinks from the parent. The header reference is cleared only when
        ''' the header was actually removed from the grid.
        ''' </summary>
        Public Overridable Sub Remove()
            If Not _Grid Is Nothing Then
                If Not _Header Is Nothing Then
                    If _Header.Index > -1 Then
                        If _Header.Index < _Grid.RowCount Then
                            _Grid.Rows.RemoveAt(_Header.Index)
                            _Header = Nothing
                        End If
                    End If
                End If
            End If
            _Rows.Clear()
            _Section.Clear()
            If Not _Parent Is Nothing Then
                ' The With block holds the parent object, so _Parent can be cleared before the
                ' parent drops this section from its collection.
                With _Parent
                    _Parent = Nothing
                    .RemoveSection(Me)
                End With
            End If
        End Sub

        ''' <summary>
        ''' Load the Data for this Section
        ''' </summary>
        Public Sub LoadData(Optional ByVal DoEvent As Boolean = True)
            ' A cancelled OnLoadSectionData leaves IsLoaded unchanged, but the grid is filtered in
            ' either case when DoEvent is True.
            Dim e As New DataGridSectionEventArgs(Me, Action.LoadData)
            _Grid.OnLoadSectionData(e)

            If e.Cancel Then
            Else
                IsLoaded = True
            End If

            Select Case DoEvent
                Case True
                    _Grid.Filter()
            End Select
        End Sub

        ''' <summary>
        ''' Here DoEvent True skips the OnUnLoadSectionData notification and unloads
        ''' unconditionally; with the default False the handler may cancel. Unloading clears the own
        ''' rows and child sections and then sets IsLoaded to False, which also collapses the now
        ''' empty section.
        ''' </summary>
        Public Sub UnLoadData(Optional ByVal DoEvent As Boolean = False)
            Select Case DoEvent
                Case True
                Case Else
                    Dim e As New DataGridSectionEventArgs(Me, Action.UnLoadData)
                    _Grid.OnUnLoadSectionData(e)

                    If e.Cancel Then
                        Exit Sub
                    End If
            End Select
            Me.Clear()
            IsLoaded = False
        End Sub

        ''' <summary>
        ''' Each collection is cleared only when it has entries.
        ''' </summary>
        Public Sub Clear()
            Select Case _Rows.Count
                Case Is > 0
                    _Rows.Clear()
            End Select
            Select Case _Section.Count
                Case Is > 0
                    _Section.Clear()
            End Select
        End Sub

        ''' <summary>
        ''' Called from Remove on the parent; a child that is not in the collection is ignored.
        ''' </summary>
        Friend Sub RemoveSection(ByVal Child As Section)
            If _Section.Contains(Child) Then
                _Section.Remove(Child)
            End If
        End Sub

        ''' <summary>
        ''' Returns the grid index of the last row in this section's block, after which new content
        ''' is inserted. The cases are tried in order: the last child's own result, the last own
        ''' row, then the header if it is in the grid. A section with none of these falls back to
        ''' the previous sibling's last row, then the parent's last own row, then the parent's
        ''' header. Rows outside the grid report -1, and a section with no content and no parent
        ''' returns -1.
        ''' </summary>
        Public Function LastRowIndex() As Integer
            Dim i As Integer
            Select Case True
                Case _Section.Count > 0
                    Return _Section(_Section.Count - 1).LastRowIndex()
                Case _Rows.Count > 0
                    Return _Rows(_Rows.Count - 1).Index
                Case Not _Header Is Nothing AndAlso _Header.Index > -1
                    Return _Header.Index
                Case Not _Parent Is Nothing
                    If _Parent.Sections.Count > 0 Then
                        i = _Parent.Sections.IndexOf(Me)
                        If i > 0 Then
                            Return _Parent.Sections(i - 1).LastRowIndex()
                        End If
                    End If
                    If _Parent.Rows.Count > 0 Then
                        Return _Parent.Rows(_Parent.Rows.Count - 1).Index
                    End If
                    Return _Parent._Header.Index
            End Select

            Return -1
        End Function

        ''' <summary>
        ''' Collects into DataGridRowList the rows of this subtree that match the search text. The
        ''' header is always added; when the section is expanded, each own row with at least one
        ''' cell containing the text, ignoring case, is added, followed by each child's matches in
        ''' order. A collapsed section adds only its header, and its children are not visited.
        ''' Suchfeld must not be Nothing, because ToLower is called on it.
        ''' </summary>
        Public Sub Filter(ByVal Suchfeld As String, ByVal DataGridRowList As List(Of DataGridViewRow))
            DataGridRowList.Add(_Header)

            Select Case _IsExpanded
                Case True
                    Dim i, t As Integer
                    Suchfeld = Suchfeld.ToLower
                    For i = 0 To _Rows.Count - 1
                        Dim Row As DataGridViewRow = Rows(i)
                        With Row
                            For t = 0 To .Cells.Count - 1
                                With .Cells(t)
                                    Dim s As String
                                    ' Errors from reading a cell are swallowed, so that cell
                                    ' simply counts as no match.
                                    Try
                                        ' The formatted value is preferred; the raw Value is used
                                        ' only when the formatted value is not a string. Example:
                                        ' the search text "Ab" becomes "ab", and a cell showing
                                        ' "CABLE" matches through "cable".
                                        s = TryCast(.FormattedValue, String)
                                        If s Is Nothing Then
                                            s = TryCast(.Value, String)
                                        End If
                                        Select Case String.IsNullOrEmpty(s)
                                            Case False
                                                Select Case s.ToLower.Contains(Suchfeld)
                                                    Case True
                                                        DataGridRowList.Add(Row)
                                                        ' Exit For leaves only the cell loop, so a row is
                                                        ' added once no matter how many of its cells match.
                                                        Exit For
                                                End Select
                                        End Select
                                    Catch
                                    End Try
                                End With
                            Next
                        End With
                    Next
                    For i = 0 To _Section.Count - 1
                        _Section(i).Filter(Suchfeld, DataGridRowList)
                    Next
            End Select
        End Sub

        Friend Sub OnAddingItem(ByVal e As DataGridSectionEventArgs)
            RaiseEvent BeforeAddItem(Me, e)
        End Sub

        ''' <summary>
        ''' The header row is repainted before AfterAddItem is raised.
        ''' </summary>
        Friend Sub OnAddedItem(ByVal e As DataGridSectionEventArgs)
            _Grid.InvalidateRow(_Header.Index)
            RaiseEvent AfterAddItem(Me, e)
        End Sub

        ''' <summary>
        ''' Depth-first search: this section's header and own rows are checked first, then each
        ''' child's subtree in order. It returns the first section found, or Nothing when the row is
        ''' Nothing or belongs to no section in the subtree.
        ''' </summary>
        Public Overridable Function GetSectionOfRow(ByVal Row As DataGridViewRow) As Section
            Dim i As Integer
            If Row Is Nothing Then
                Return Nothing
            End If
            If Row Is _Header Then
                Return Me
            End If
            If _Rows.IndexOf(Row) > -1 Then
                Return Me
            End If
            Dim Section As Section = Nothing
            For i = 0 To _Section.Count - 1
                Section = _Section(i).GetSectionOfRow(Row)
                If Not Section Is Nothing Then
                    Return Section
                End If
            Next
            Return Section
        End Function
    End Class

End Namespace
