' Turns a WinForms ListBox into an owner-drawn list whose entries can be edited in place through a
' hidden child TextBox, marked bold as preferred, reordered or deleted from the keyboard, and
' dragged out with a composed preview image. The mutation helpers set the Dirty flag and raise
' DataChanged, while the Data and StringData setters append items and reset Dirty. An edit starts
' in SelectedItemEdit, which positions and shows the TextBox. The edit is committed in the TextBox
' Leave handler, which raises DataEdited, and a handler can cancel it. When AllowDrop is on,
' WndProc routes left-button messages to overridable hooks, OnMouseMove builds the drag image and
' raises the drag window events, and TestDragFeature maintains a drop-indicator strip that
' OnDrawItem paints. OnDrawItem renders every row, while an empty list shows NoteText, drawn
' through WndProc and OnPaint.
#Region " Imports"

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports RenraRia.ColorUtilities
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.DragDropBasics
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.Dialog.Routinen.MouseAction
#End Region

Namespace RenraRia.Dialog.Routinen
<Description("Editierbare Listbox mit Anzeige von Veränderungen."),
 ToolboxBitmap("D:\Jalvono\Dokumente\Visual Studio 2010\Projects\Controls\Controls\VelmeLix.png"),
 DebuggerStepThrough>
Partial Public Class VelmeLix
    Inherits System.Windows.Forms.ListBox

#Region " Deklarations "

    ''' <summary>
    ''' Raised after Dirty is set by the move, toggle, delete, Add, Insert, AddRange and InsertRange
    ''' helpers, and by an edit whose text really changed. Remove, RemoveAt, Clear and the Data and
    ''' StringData setters do not raise it.
    ''' </summary>
    Public Event DataChanged(sender As Control)
    ''' <summary>
    ''' Raised from the editor's Leave handler only when the new text differs from the old one.
    ''' Setting CancelEdit on the arguments makes the handler restore OldLabel and suppresses
    ''' DataChanged.
    ''' </summary>
    Public Event DataEdited(ByVal sender As Control, e As VelmeLixEventArgs)
    ''' <summary>
    ''' Raised once per removed entry in SelectedItemsDelete, after the entry is already gone from
    ''' Items. The arguments carry the former index, the removed object and its display text, and
    ''' OldLabel stays Nothing.
    ''' </summary>
    Public Event DataDeleted(ByVal sender As Control, e As VelmeLixEventArgs)
    Public Event BeforeDragStart(sender As VelmeLix, e As DragDropBasics.WPTestConditionDragDropEventArgs)
    ''' <summary>
    ''' DragOpenWindow, DragStart and DragCloseWindow are raised in that order from OnMouseMove with
    ''' the same argument object. _DragActive is True only while the DragStart handlers run.
    ''' </summary>
    Public Event DragStart(sender As VelmeLix, e As WPDragWindowEventArgs)
    Public Event DragOpenWindow(sender As VelmeLix, e As WPDragWindowEventArgs)
    Public Event DragCloseWindow(sender As VelmeLix, e As WPDragWindowEventArgs)
    ''' <summary>
    ''' Raised from TestDragFeature on every DragEnter and DragOver with a new argument object built
    ''' from the incoming DragEventArgs. Its Cancel value becomes the inverse of TestDragFeature's
    ''' return value.
    ''' </summary>
    Public Event DragTestCondition(sender As VelmeLix, e As DragDropBasics.WPTestConditionDragDropEventArgs)

    ''' <summary>
    ''' Together with _ChangeItemIndex, this gates click-to-edit. OnMouseClick opens the editor only
    ''' when the clicked selection is the recorded index and this time stamp has passed. A selection
    ''' change pushes it 1500 ms ahead and OnEnter pushes it 200 ms ahead, so the click that selects
    ''' an entry never edits it, while a click on the same entry 1.5 seconds later does.
    ''' </summary>
    Private _ChangeItemTime As Date = Now
    Private _ChangeItemIndex As Integer = -1
    ''' <summary>
    ''' Child editor control, created in the constructor and hidden until SelectedItemEdit shows it.
    ''' WithEvents lets the KeyDown, Leave and TextChanged handlers below attach to it.
    ''' </summary>
    Private WithEvents EditTextBox As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Set by Escape in the editor so that the Leave handler discards the typed text.
    ''' SelectedItemEdit resets it for each new edit.
    ''' </summary>
    Private _EditTextBoxEscape As Boolean = False

    ''' <summary>
    ''' Shared TextRenderer flags for every row in OnDrawItem. Each row is drawn on a single line,
    ''' centred vertically, cut with an ellipsis when too wide, and kept inside the current clip.
    ''' </summary>
    Private Shared _ListItemFormat As TextFormatFlags = TextFormatFlags.EndEllipsis Or
                                                     TextFormatFlags.SingleLine Or
                                                     TextFormatFlags.VerticalCenter Or
                                                     TextFormatFlags.PreserveGraphicsClipping

    ''' <summary>
    ''' Bold variant of the control font, used to draw and measure ExtendedListItem entries whose
    ''' Bold flag is set. OnFontChanged disposes and rebuilds it whenever the font changes.
    ''' </summary>
    Private _BoldFont As System.Drawing.Font

    ''' <summary>
    ''' Mirror of AllowDrop, kept in step by the overridden property. WndProc, OnMouseLeave,
    ''' OnMouseMove and OnMouseUp read this field to decide whether the custom click and drag
    ''' handling applies.
    ''' </summary>
    Protected _AllowDrop As Boolean = MyBase.AllowDrop

    ''' <summary>
    ''' When not empty, HandleMouseButtonUp treats a release inside this rectangle as a click that
    ''' replaces the selection with the entry under the pointer. Within this class it is only read
    ''' and reset.
    ''' </summary>
    Protected _ClickRectangle As Rectangle = Rectangle.Empty
    Protected _ClickMsg As Message
    Protected _DoubleAction As Boolean = False

    ' ##### Drag and Drop

    ''' <summary>
    ''' Startindex von zu ziehenden Listeneinträgen
    ''' </summary>
    ''' <remarks></remarks>
    Protected _dragBoxFromMouseDown As Rectangle = Rectangle.Empty
    ''' <summary>
    ''' Index of the entry the press started on. OnMouseMove passes it to GetItemRectangle and sets
    ''' it back to -1 when a drag starts.
    ''' </summary>
    Private _DragListIndex As Integer = -1
    ''' <summary>
    ''' Drop-indicator strip, three pixels high, in client coordinates. TestDragFeature computes it,
    ''' OnDrawItem fills it yellow while _DragIn is set, and DragLeave and DragDrop invalidate it
    ''' and set it back to Empty.
    ''' </summary>
    Private _DragListBoxLineRectangle As Rectangle = Rectangle.Empty
    Private _DragActive As Boolean = False
    ''' <summary>
    ''' True from DragEnter until DragLeave or MouseUp. OnDrawItem paints the drop strip only while
    ''' it is set.
    ''' </summary>
    Protected _DragIn As Boolean = False

    ' ##### Drag and Drop Ende

#End Region

#Region " Eigenschaften "

    Private _UseNoteText As Boolean = False
    ''' <summary>
    ''' When True and the list has no items, the WM_PAINT branch in WndProc paints NoteText over the
    ''' empty client area. Assigning NoteText overwrites this flag.
    ''' </summary>
    <Category("Appearance"),
     DefaultValue(GetType(Boolean), "False"),
     Description("Legt fest, ob ein Hinweistext bei leerer Textbox angezeigt wird.")>
    Public Property UseNoteText() As Boolean
        Get
            Return _UseNoteText
        End Get
        Set(value As Boolean)
            _UseNoteText = value
        End Set
    End Property

    Private _NoteText As String = Nothing
    <Category("Appearance"),
     Localizable(True),
     Description("Es wird dieser Text in der Textbox angezeigt, wenn die Textbox leer ist."),
     DefaultValue(GetType(String), Nothing)>
    Public Property NoteText() As String
        Get
            Return _NoteText
        End Get
        Set(value As String)
            ' A non-empty text switches the note on and Nothing or an empty string switches it
            ' off, overriding any earlier UseNoteText assignment. The Invalidate call repaints so
            ' the change shows at once.
            If String.IsNullOrEmpty(value) Then
                _UseNoteText = False
            Else
                _UseNoteText = True
            End If
            _NoteText = value
            MyBase.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Starts as False, but the constructor assigns True, so the setter runs once and applies the
    ''' Selectable style. The designer default of True matches that constructed state.
    ''' </summary>
    Private _CanFocus As Boolean = False
    <Category("Appearance"),
     Description("Zeigt an, ob das Objekt den Fokus erhalten kann"),
     DefaultValue(GetType(Boolean), "True")>
    Public Property CanFocus() As Boolean
        Get
            Return _CanFocus
        End Get
        Set(value As Boolean)
            ' The style bit changes only on a real change. UpdateStyles then pushes it to the
            ' window handle so that focus behaviour follows immediately.
            If Not (value = _CanFocus) Then
                _CanFocus = value
                MyBase.SetStyle(ControlStyles.Selectable, value)
                MyBase.UpdateStyles()
            End If
        End Set
    End Property

    Protected _AttachMouseWheelRedirector As Boolean = False
    <DefaultValue(GetType(Boolean), "False"),
     Description("Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.")>
    Public Property AttachMouseWheelRedirector() As Boolean
        Get
            Return _AttachMouseWheelRedirector
        End Get
        Set(value As Boolean)
            ' MouseWheelRedirector is attached or detached only on a transition, so assigning the
            ' same value twice never registers the control twice.
            If value <> _AttachMouseWheelRedirector Then
                _AttachMouseWheelRedirector = value
                If value Then
                    MouseWheelRedirector.Attach(Me)
                Else
                    MouseWheelRedirector.Detach(Me)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Auto-property whose backing field _Dirty the rest of the class writes directly. The mutation
    ''' helpers and a changed edit set it to True. Clear and the Data and StringData setters set it
    ''' to False.
    ''' </summary>
    <Browsable(False)> Public Property Dirty As Boolean = False

    ''' <summary>
    ''' When True, OnDoubleClick toggles the bold state of the selected entry before the base raises
    ''' DoubleClick.
    ''' </summary>
    <Category("Appearance"),
     DefaultValue(GetType(Boolean), "True"),
     Description("Gibt an, ob durch Doppelklick ein Eintrag hervorgehoben werden kann.")>
    Public Property SelectedItemTogglePreferredOnDoubleClick As Boolean = True

    ''' <summary>
    ''' Gates SelectedItemEdit, which F2, Enter and the delayed second click all reach. With False
    ''' these calls return without showing the editor.
    ''' </summary>
    <Category("Appearance"),
     DefaultValue(GetType(Boolean), "False"),
     Description("Ermöglicht das Bearbeiten von Listeinträgen")>
    Public Property Editable As Boolean = False

    ''' <summary>
    ''' Pixels reserved left of the row text for an image. OnDrawItem shifts the text by this width
    ''' and the measuring methods add it. Assigning ImageSize overwrites it through the backing
    ''' field.
    ''' </summary>
    <Category("Appearance"),
     Description("Reserviert Platz für Bild"),
     DefaultValue(GetType(Integer), "0")>
    Public Property ImagePlaceWidth As Integer = 0

    ''' <summary> Größe für das Bild von ExtendedListItem </summary>
    Protected _ImageSize As Size = Size.Empty

    ''' <summary>
    ''' Assigning a size reserves Width + 3 pixels for the image and sets ItemHeight to Height + 2,
    ''' never below 13. For example, 16×16 gives a place width of 19 and ItemHeight 18, while 8×8
    ''' gives 10, which is raised to 13. An empty size clears the place width but leaves ItemHeight
    ''' unchanged.
    ''' </summary>
    <Category("Appearance"),
     Description("Reserviert Platz für Bild"),
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible),
     DefaultValue(GetType(Integer), "0; 0")>
    Public Property ImageSize() As Size
        Get
            Return _ImageSize
        End Get
        Set(value As Size)
            _ImageSize = value
            If value.IsEmpty Then
                _ImagePlaceWidth = 0
            Else
                ' Abstand für Säubere Optik somit Höhe und Breite um 3 bzw. 2 erweitern wegen oberen Rand
                _ImagePlaceWidth = value.Width + 3
                Dim height As Integer = value.Height + 2
                If height < 13 Then height = 13
                Me.ItemHeight = height
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text colour of selected and hot-lit rows in OnDrawItem, unless a ColorListItem supplies its
    ''' own selected colours.
    ''' </summary>
    Protected _SelectedForeColor As System.Drawing.Color = SystemColors.HighlightText
    <Category("Appearance"),
     Description("Vordergrundfarbe von markierten Einträgen"),
     DefaultValue(GetType(System.Drawing.Color), "HighlightText")>
    Public Property SelectedForeColor As System.Drawing.Color
        Get
            Return _SelectedForeColor
        End Get
        Set(value As System.Drawing.Color)
            _SelectedForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Index that OnDrawItem last painted as both focused and selected while OwnerDrawFocus is on.
    ''' Ctrl+A adds this index to SelectedIndices after selecting everything.
    ''' </summary>
    Public FocusedItem As Integer = -1

    Protected _SelectedBackColor As System.Drawing.Color = SystemColors.Highlight
    <Category("Appearance"),
     Description("Hintergrundfarbe von markierten Einträgen"),
     DefaultValue(GetType(System.Drawing.Color), "Highlight")>
    Public Property SelectedBackColor As System.Drawing.Color
        Get
            Return _SelectedBackColor
        End Get
        Set(value As System.Drawing.Color)
            ' The previous brush is disposed before a new one for the colour is built, and the
            ' empty Catch ignores a failed disposal. Selected rows without their own ColorListItem
            ' colours are filled with this brush.
            _SelectedBackColor = value
            Try
                _SelectedBackColorBrush.Dispose()
            Catch
            End Try
            _SelectedBackColorBrush = New SolidBrush(value)
        End Set
    End Property

    ''' <summary>
    ''' Built with the same Highlight colour as the field default, so selected rows can be filled
    ''' before the SelectedBackColor setter ever runs.
    ''' </summary>
    Protected _SelectedBackColorBrush As System.Drawing.Brush = New SolidBrush(SystemColors.Highlight)

    ''' <summary>
    ''' Adds a light top and left edge and a dark bottom and right edge to each selected row, giving
    ''' a bevel between adjacent selected rows.
    ''' </summary>
    <Category("Appearance"),
     DefaultValue(GetType(Boolean), "False"),
     Description("Zeichnet Abrenzungen für markierten Einträge")>
    Public Property DrawSelectedSeparateLines As Boolean = False

    ''' <summary>
    ''' Empties the list and resets Dirty without raising DataChanged, which suits reloading data
    ''' through the Data or StringData setters afterwards.
    ''' </summary>
    Public Sub Clear()
        MyBase.Items.Clear()
        _Dirty = False
    End Sub

    ''' <summary>
    ''' Aktuell markierten Einträge eins nach oben schieben
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectedItemsMoveUp()
        ' A sorted list would put moved entries back in sort order, so reordering is refused. With
        ' fewer than two entries there is nothing to swap.
        If Sorted Then Exit Sub
        If Items.Count < 2 Then Exit Sub
        Try
            BeginUpdate()
            ' Walks the selection in ascending order so that each entry moves above its upper
            ' neighbour. The entry at index 0 stays where it is. The reference is inserted one row
            ' higher and selected before the original is removed. The original then sits at
            ' selIndex + 1 because the insert pushed it down one row.
            For index As Integer = 0 To SelectedIndices.Count - 1
                Dim selIndex As Integer = SelectedIndices(index)
                ' Index aktualisieren
                If selIndex <= 0 Then Continue For

                Items.Insert(selIndex - 1, Items.Item(selIndex))
                SetSelected(selIndex - 1, True)
                Items.RemoveAt(selIndex + 1)
            Next
        Finally
            EndUpdate()
            ' Runs whenever the guards passed, even when every selected entry was skipped, so
            ' Dirty is set and DataChanged raised on each call.
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End Try
    End Sub

    Public Sub SelectedItemsMoveDown()
        If Sorted Then Exit Sub
        If Items.Count < 2 Then Exit Sub
        Try
            BeginUpdate()
            ' Walks the selection from the bottom up so that a lower entry moves first and never
            ' disturbs the indices of entries above it. The copy is inserted at selIndex + 2,
            ' behind the next entry, and then the original at selIndex is removed. For example, an
            ' entry at 1 in a list of four is inserted at 3 and, after the removal, ends at 2. The
            ' last entry is skipped.
            For index As Integer = SelectedIndices.Count - 1 To 0 Step -1
                Dim selIndex As Integer = SelectedIndices(index)
                ' Index aktualisieren
                If selIndex >= (Items.Count - 1) Then Continue For
                Items.Insert(selIndex + 2, Items.Item(selIndex))
                SetSelected(selIndex + 2, True)
                Items.RemoveAt(selIndex)
            Next
        Finally
            EndUpdate()
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End Try
    End Sub

    <Category("Appearance"),
     DefaultValue(GetType(Boolean), "True"),
     Description("Sorgt dafür, dass nur EIN Item fett gesetzt ist")>
    Public Property OnlyOncePreferredItem As Boolean = True

    ''' <summary>
    ''' Aktuell markierte Einträge fett setzen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectedItemTogglePreferred()
        ' An Exit Sub inside the Try still runs the Finally, so EndUpdate always pairs with
        ' BeginUpdate. The Focus call after the block is reached only when an entry was toggled.
        Try
            BeginUpdate()
            If SelectedIndex = -1 Then Exit Sub

            ' Only the first selected entry is toggled, even in multi-select mode. Entries that
            ' are not ExtendedListItem cannot be marked.
            Dim selItm As ExtendedListItem = TryCast(SelectedItem, ExtendedListItem)
            If selItm Is Nothing Then Exit Sub

            ' Select Case True takes the first matching case, so the selected entry is only
            ' flipped and never cleared by the second case. All other ExtendedListItem entries
            ' lose their bold flag, and entries of other types are left alone. The result is at
            ' most one preferred entry.
            If _OnlyOncePreferredItem Then
                For Each item As Object In Items
                    Select Case True
                        Case item Is selItm
                            With DirectCast(item, ExtendedListItem)
                                .Bold = .Bold Xor True
                            End With
                        Case TypeOf item Is ExtendedListItem
                            DirectCast(item, ExtendedListItem).Bold = False
                    End Select
                Next
                _Dirty = True
                RaiseEvent DataChanged(Me)
            Else
                With selItm
                    .Bold = .Bold Xor True
                End With
                _Dirty = True
                RaiseEvent DataChanged(Me)
            End If
        Finally
            EndUpdate()
        End Try
        MyBase.Focus()
    End Sub

    ''' <summary>
    ''' Aktuell markierte Einträge löschen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectedItemsDelete()
        ' Tu nix, wenn nix da zu tun ist
        If SelectedIndices.Count = 0 Then Exit Sub
        ' SelectedIndex is the lowest selected index. It is remembered so that selection can move
        ' to the entry that slides into that position after the deletion.
        Dim srchLastIndex As Integer = SelectedIndex
        BeginUpdate()
        Try
            ' Deleting from the highest selected index down keeps the remaining indices valid. For
            ' example, a selection of {1, 3} removes 3 first and then 1.
            For i As Integer = SelectedIndices.Count - 1 To 0 Step -1
                Dim itmidx As Integer = SelectedIndices.Item(i)
                Dim item As Object = Items.Item(itmidx)
                Dim itemLabel As String = GetItemText(item)
                Items.RemoveAt(itmidx)
                RaiseEvent DataDeleted(Me, New VelmeLixEventArgs(itmidx, item, itemLabel))
            Next
            Try
                With Me
                    ' For example, five entries with {1, 3} selected leave three entries. Index 1
                    ' is still below the count, so the former entry 2 becomes selected. Deleting
                    ' the last rows selects the new last entry. An empty list exits, but the inner
                    ' Finally still sets Dirty and raises DataChanged.
                    Select Case True
                        Case .Items.Count = 0
                            ' Listbox leer
                            Exit Sub
                        Case srchLastIndex >= .Items.Count
                            ' Letztes Listenelement gelöscht
                            .SelectedIndex = .Items.Count - 1
                        Case Else
                            ' Nächstes Element markieren
                            .SelectedIndex = srchLastIndex
                    End Select
                End With
            Finally
                _Dirty = True
                RaiseEvent DataChanged(Me)
            End Try
        Catch ex As Exception
        Finally
            EndUpdate()
        End Try
        MyBase.Focus()
    End Sub

    ''' <summary>
    ''' Liefert oder bestimmt den Dateninhalt über ein Item-Objekt-Array
    ''' </summary>
    <Category("Data"), [ReadOnly](True), Browsable(False)>
    Public Property Data() As Object
        Get
            ' Gehe vom schlimmsten aus
            If Items.Count = 0 Then Return New Object() {}

            ' In Lage kommen, um die Items als Array zu speichern
            Dim cntr As ObjectCollection = Items
            ' Sized to Count, so CopyTo fills every slot exactly.
            Dim rslt(cntr.Count - 1) As Object
            Items.CopyTo(rslt, 0)
            Return rslt
        End Get
        Set(value As Object)
            Select Case True
                Case value Is Nothing
                Case TypeOf value Is Array
                    Dim Arr As Array = DirectCast(value, Array)
                    Dim cnt As Integer = Arr.GetUpperBound(0)
                    For index As Integer = 0 To cnt
                        Me.Items.Add(Arr.GetValue(index))
                    Next
                    Arr = Nothing
                Case Else
                    Me.Items.Add(value)
            End Select
            _Dirty = False
        End Set
    End Property

    ''' <summary>
    ''' Legt fest, welche Einträge in der Liste, Werte als Zeichenfolge erhalten
    ''' </summary>
    <[ReadOnly](True), Category("Data"),
     Description("Werte, die als Zeichenkette übergeben werden")>
    Public Property StringData As String()
        Get
            Dim rslt(Items.Count - 1) As String
            For cnt As Integer = 0 To Items.Count - 1
                Select Case True
                    Case Items.Item(cnt) Is Nothing
                        rslt(cnt) = ""
                    Case TypeOf Items.Item(cnt) Is ExtendedListItem
                        rslt(cnt) = DirectCast(Items.Item(cnt), ExtendedListItem).Value
                    Case TypeOf Items.Item(cnt) Is String
                        rslt(cnt) = DirectCast(Items.Item(cnt), String)
                    Case Else
                        rslt(cnt) = Items.Item(cnt).ToString
                End Select
            Next
            Return rslt
        End Get
        Set(value As String())
            For Each str As String In value
                Me.Items.Add(New RenraRia.Dialog.Routinen.ListBasics.WPListItem With {.Value = str})
            Next
            _Dirty = False
        End Set
    End Property

    ''' <summary>
    ''' Liefert die Markierungen
    ''' </summary>
    <Category("Data"),
     Description("Liefert alle Markierungen")>
    Public ReadOnly Property SelectData As Boolean()
        Get
            ' Gives the Bold flag of each entry by index. Entries that are Nothing or not
            ' ExtendedListItem report False, so the array always has as many slots as Items.
            Dim rslt(Items.Count - 1) As Boolean
            For cnt As Integer = 0 To Me.Items.Count - 1
                If Items.Item(cnt) Is Nothing Then
                    rslt(cnt) = False
                Else
                    If TypeOf Items.Item(cnt) Is ExtendedListItem Then
                        rslt(cnt) = DirectCast(Items.Item(cnt), ExtendedListItem).Bold
                    Else
                        rslt(cnt) = False
                    End If
                End If
            Next
            Return rslt
        End Get
    End Property

    ''' <summary>
    ''' Liefert die Einträge, die hervorgehoben dargestellt werden
    ''' </summary>
    Public ReadOnly Property PreferredIndicies As List(Of Integer)
        Get
            ' Collects, in list order, the indices of ExtendedListItem entries whose Bold flag is
            ' set. The list is empty when none qualify.
            Dim rslt As New List(Of Integer)
            For i As Integer = 0 To Items.Count - 1
                Dim testitem As ExtendedListItem = TryCast(Items.Item(i), ExtendedListItem)
                If testitem Is Nothing Then Continue For
                Dim item As ExtendedListItem = DirectCast(Items.Item(i), ExtendedListItem)
                If item.Bold Then rslt.Add(i)
            Next
            Return rslt
        End Get
    End Property

    ''' <summary>
    ''' Liefert die Einträge, die hervorgehoben dargestellt werden
    ''' </summary>
    Public ReadOnly Property PreferredItems As List(Of ExtendedListItem)
        Get
            ' Returns the same selection as PreferredIndicies, but as the item objects themselves.
            Dim rslt As New List(Of ExtendedListItem)
            For i As Integer = 0 To Items.Count - 1
                Dim testitem As ExtendedListItem = TryCast(Items.Item(i), ExtendedListItem)
                If testitem Is Nothing Then Continue For
                Dim item As ExtendedListItem = DirectCast(Items.Item(i), ExtendedListItem)
                If item.Bold Then rslt.Add(CType(Me.Items.Item(i), ExtendedListItem))
            Next
            Return rslt
        End Get
    End Property

    ''' <summary>
    ''' Returns the zero-based n-th bold ExtendedListItem, with a negative argument treated as 0.
    ''' The counter starts at occurrance + 1 and drops on each bold entry. For occurrance 1 it goes
    ''' 2, then 1, then 0, so the second bold entry is returned. With fewer bold entries the result
    ''' is Nothing.
    ''' </summary>
    Public ReadOnly Property PreferredItem(Optional occurrance As Integer = 0) As ExtendedListItem
        Get
            If occurrance < 0 Then occurrance = 0
            Dim found As Integer = occurrance + 1
            For i As Integer = 0 To Items.Count - 1
                Dim testitem As ExtendedListItem = TryCast(Items.Item(i), ExtendedListItem)
                If testitem Is Nothing Then Continue For
                If DirectCast(Me.Items.Item(i), ExtendedListItem).Bold Then
                    found -= 1
                    If found = 0 Then Return CType(Me.Items.Item(i), ExtendedListItem)
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Uses the same counting as PreferredItem but returns the list index, or -1 when there are not
    ''' enough bold entries.
    ''' </summary>
    Public ReadOnly Property PreferredItemIndex(Optional occurance As Integer = 0) As Integer
        Get
            If occurance < 0 Then occurance = 0
            Dim found As Integer = occurance + 1
            For i As Integer = 0 To Items.Count - 1
                Dim testitem As ExtendedListItem = TryCast(Items.Item(i), ExtendedListItem)
                If testitem Is Nothing Then Continue For
                If DirectCast(Me.Items.Item(i), ExtendedListItem).Bold Then
                    found -= 1
                    If found = 0 Then Return i
                End If
            Next
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' The Finally sets Dirty and raises DataChanged even when Items.Add throws, and the exception
    ''' still reaches the caller. The return value is the index reported by the base collection,
    ''' which is the sorted position when Sorted is set.
    ''' </summary>
    Public Function Add(Item As ExtendedListItem) As Integer
        Try
            Return Me.Items.Add(Item)
        Finally
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End Try
    End Function

    Public Sub Insert(Index As Integer, Item As ExtendedListItem)
        Try
            Me.Items.Insert(Index, Item)
        Finally
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End Try
    End Sub

    ''' <summary>
    ''' A plain string is wrapped in a WPListItem, so StringData, editing and ContainsStringValue
    ''' treat it as an ExtendedListItem.
    ''' </summary>
    Public Function Add(Text As String) As Integer
        Try
            Return Me.Items.Add(New RenraRia.Dialog.Routinen.ListBasics.WPListItem With {.Value = Text})
        Finally
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End Try
    End Function

    Public Sub Insert(Index As Integer, Text As String)
        Try
            Me.Items.Insert(Index, New RenraRia.Dialog.Routinen.ListBasics.WPListItem With {.Value = Text})
        Finally
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End Try
    End Sub

    Public Sub AddRange(Items() As ExtendedListItem)
        Try
            Me.Items.AddRange(Items)
        Finally
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts from the last array element to the first at the same index, so the block keeps the
    ''' array order. For example, [a, b, c] at index 2 inserts c, then b before it, then a, giving
    ''' a, b, c at 2 to 4. An empty array has an upper bound of -1, so nothing is inserted, but
    ''' DataChanged is still raised.
    ''' </summary>
    Public Sub InsertRange(Index As Integer, Items() As ExtendedListItem)
        Try
            Dim cnt As Integer = Items.GetUpperBound(0)
            Do While cnt >= 0
                Me.Items.Insert(Index, Items(cnt))
                cnt -= 1
            Loop
        Finally
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Sets Dirty without raising DataChanged, even when the item was not in the list.
    ''' </summary>
    Public Sub Remove(Item As ExtendedListItem)
        Me.Items.Remove(Item)
        _Dirty = True
    End Sub

    ''' <summary>
    ''' An index of -1 or one past the end is ignored without any change to Dirty.
    ''' </summary>
    Public Sub RemoveAt(Index As Integer)
        If Index <> -1 AndAlso Index < Me.Items.Count Then
            Me.Items.RemoveAt(Index)
            _Dirty = True
        End If
    End Sub

#End Region

#Region " ##### "

    ''' <summary>
    ''' Compares the Value of ExtendedListItem entries, and ToString for other entries, against the
    ''' given text. String.Compare with the IgnoreCase flag uses the current culture. The search
    ''' stops at the first match.
    ''' </summary>
    Public Function ContainsStringValue(Value As String, Optional IgnoreCase As Boolean = False) As Boolean
        For i As Integer = 0 To Items.Count - 1
            Dim testitem As ExtendedListItem = TryCast(Items.Item(i), ExtendedListItem)
            If testitem IsNot Nothing Then
                If String.Compare(DirectCast(Items.Item(i), ExtendedListItem).Value, Value, IgnoreCase) = 0 Then Return True
            Else
                If String.Compare(Items.Item(i).ToString, Value, IgnoreCase) = 0 Then Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " ##### Neue Listeneigenschaften ##### "

    ''' <summary>
    ''' Only when True does the Delete key call SelectedItemsDelete.
    ''' </summary>
    <Category("Behavior"),
     Description("Legt fest, ob der Anwender mit der Delete-Taste löschen darf"),
     DefaultValue(GetType(Boolean), "False")>
    Public Property CanUserDeleteAction() As Boolean = False

    ''' <summary>
    ''' Only when True do Ctrl+Up and Ctrl+Down move the selection and suppress the key press.
    ''' </summary>
    <Category("Behavior"),
     Description("Legt fest, ob der Anwender markierte Einträge verschieben darf"),
     DefaultValue(GetType(Boolean), "False")>
    Public Property CanUserMoveAction() As Boolean = False

    ''' <summary>
    ''' When True, OnDrawItem paints focused rows with a gold or silver gradient and its own focus
    ''' rectangle. When False, the base DrawFocusRectangle draws the focus cue after the row is
    ''' painted.
    ''' </summary>
    <Category("Behavior"),
     Description("Legt fest, ob der Fokus selbst gezeichnet wird"),
     DefaultValue(GetType(Boolean), "True")>
    Public Property OwnerDrawFocus() As Boolean = True

    ''' <summary>
    ''' Measures one entry's display text with GDI+ MeasureString, using the bold font for bold
    ''' ExtendedListItem entries, and adds the reserved image width. A NullReferenceException yields
    ''' 0.
    ''' </summary>
    Public Function MeasureItemWidth(index As Integer) As Integer
        Try
            Using g As System.Drawing.Graphics = Me.CreateGraphics
                Dim itm As Object = Items.Item(index)
                Select Case True
                    Case TypeOf itm Is ExtendedListItem
                        Select Case True
                            Case DirectCast(itm, ExtendedListItem).Bold
                                Return CInt(g.MeasureString(GetItemText(itm), _BoldFont).Width) + _ImagePlaceWidth
                            Case Else
                                Return CInt(g.MeasureString(GetItemText(itm), MyBase.Font).Width) + _ImagePlaceWidth
                        End Select
                    Case Else
                        Return CInt(g.MeasureString(GetItemText(itm), MyBase.Font).Width) + _ImagePlaceWidth
                End Select
            End Using
        Catch ex As NullReferenceException
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Applies the same measurement as MeasureItemWidth to every entry and keeps the largest width.
    ''' An empty list gives 0.
    ''' </summary>
    Public Function MeasureMaxItemWidth() As Integer
        Using g As System.Drawing.Graphics = Me.CreateGraphics
            Dim maxWidth As Integer = 0
            For Each itm In Items
                Dim width As Integer
                Select Case True
                    Case TypeOf itm Is ExtendedListItem
                        Select Case True
                            Case DirectCast(itm, ExtendedListItem).Bold
                                width = CInt(g.MeasureString(GetItemText(itm), _BoldFont).Width) + _ImagePlaceWidth
                            Case Else
                                width = CInt(g.MeasureString(GetItemText(itm), MyBase.Font).Width) + _ImagePlaceWidth
                        End Select
                    Case Else
                        width = CInt(g.MeasureString(GetItemText(itm), MyBase.Font).Width) + _ImagePlaceWidth
                End Select
                If width <= maxWidth Then Continue For
                maxWidth = width
            Next
            Return maxWidth
        End Using
    End Function

#End Region

#Region " ##### Konstruktor ##### "

    ''' <summary>
    ''' Assigning CanFocus first runs its setter and makes the control selectable. The editor
    ''' TextBox is multiline without word wrap, so SelectedItemEdit can set its height freely. It is
    ''' added as a child so that its Top and Left are list client coordinates. OwnerDrawFixed routes
    ''' all row painting through OnDrawItem with a uniform ItemHeight. With FormattingEnabled off,
    ''' GetItemText does not apply format strings.
    ''' </summary>
    Public Sub New()
        CanFocus = True
        EditTextBox = New System.Windows.Forms.TextBox With {
            .Font = SystemFonts.DialogFont,
            .Left = 0,
            .Multiline = True,
            .WordWrap = False,
            .Visible = False,
            .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle,
            .Margin = New Padding(0),
            .Padding = New Padding(0)
        }
        Me.Controls.Add(EditTextBox)
        DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        MyBase.Font = SystemFonts.DefaultFont
        _BoldFont = New System.Drawing.Font(Font, FontStyle.Bold)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.FormattingEnabled = False
    End Sub

    ''' <summary>
    ''' Keeps _AllowDrop equal to the base value, because the message and mouse overrides read the
    ''' field rather than the property.
    ''' </summary>
    Public Overrides Property AllowDrop As Boolean
        Get
            Return MyBase.AllowDrop
        End Get
        Set(value As Boolean)
            MyBase.AllowDrop = value
            _AllowDrop = value
        End Set
    End Property

#End Region

#Region " ##### Standard-Overrides ##### "

#Region " Fonts "

    ''' <summary>
    ''' The old bold font is disposed and a new one is derived from the current font before the base
    ''' handler runs. Any repaint the base triggers therefore draws bold entries with the new font.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(e As EventArgs)
        If _BoldFont IsNot Nothing Then
            ' Ferner Font entsorgen
            Try
                _BoldFont.Dispose()
            Catch
            End Try
        End If
        _BoldFont = New System.Drawing.Font(MyBase.Font, FontStyle.Bold)
        MyBase.OnFontChanged(e)
    End Sub

#End Region

#End Region

#Region " ##### Event-Overrides ##### "

#Region " Mausereignisse "

    ''' <summary>
    ''' With AllowDrop on, a left button down, up or double-click goes first to the overridable
    ''' handlers. A True result returns early and the base ListBox never sees the message. After the
    ''' base has processed WM_PAINT for an empty list with the note enabled, OnPaint is called with
    ''' Graphics for the window handle, so the note is drawn on top of what the native list painted.
    ''' </summary>
    <DebuggerStepThrough>
    Protected Overrides Sub WndProc(ByRef m As Message)

        ' Mit C/D&D
        If _AllowDrop Then
            Select Case m.Msg
                Case &H201 ' WM_LBUTTONDOWN
                    If HandleMouseButtonDown(m) Then Return
                Case &H202 ' WM_LBUTTONUP
                    If HandleMouseButtonUp(m) Then Return
                Case &H203 ' WM_LBUTTONDBLCLK
                    If HandleMouseDoubleClick(m) Then Return
            End Select
        End If

        MyBase.WndProc(m)

        Select Case m.Msg
            Case &HF ' WM_PAINT
                If Items.Count = 0 AndAlso UseNoteText Then
                    Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(MyBase.Handle)
                        OnPaint(New PaintEventArgs(g, ClientRectangle))
                    End Using
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Clears the drag dead zone so that the second press of a double-click cannot start a drag.
    ''' The False result lets the base process the double-click normally.
    ''' </summary>
    Protected Overridable Function HandleMouseDoubleClick(ByRef m As Message) As Boolean
        _dragBoxFromMouseDown = Rectangle.Empty
        _DoubleAction = True

        Return False
    End Function

    ''' <summary>
    ''' LParamMap turns the message parameter into a client point. A release inside _ClickRectangle
    ''' clears the selection and selects only the entry under the pointer. The method always returns
    ''' False, so the base still receives WM_LBUTTONUP.
    ''' </summary>
    Protected Overridable Function HandleMouseButtonUp(ByRef m As Message) As Boolean
        If _ClickRectangle <> Rectangle.Empty Then
            Dim p As System.Drawing.Point = CType(New LParamMap(m.LParam), System.Drawing.Point)
            If _ClickRectangle.Contains(p) Then
                ' C/D&D
                SelectedIndices.Clear()
                Dim index As Integer = IndexFromPoint(p)
                If index > -1 Then SetSelected(index, True)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the point lies within the item rectangle of any selected entry. Empty
    ''' rectangles are skipped.
    ''' </summary>
    Public Function IsPointInSelection(p As System.Drawing.Point) As Boolean
        For i As Integer = 0 To SelectedIndices.Count - 1
            Dim selrect As Rectangle = GetItemRectangle(SelectedIndices.Item(i))
            If selrect.IsEmpty Then Continue For

            If selrect.Contains(p) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Bei Ziehen von Listeneinträgen wird die Zielmarkierung sichtbar gemacht
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overridable Function TestDragFeature(e As DragEventArgs) As Boolean
        ' Stays Empty when no entry lies under the pointer, which later makes the Finally block
        ' remove the indicator.
        Dim dragindexpointy As Rectangle

        ' Aktuelle Listmarkierungen für potentiellen Zeilen ziehen bestimmen
        Dim clientPoint As Point = PointToClient(New Point(e.X, e.Y))

        ' Index der Markierung ermitteln
        Dim index As Integer = IndexFromPoint(clientPoint)
        If index > -1 Then dragindexpointy = GetItemRectangle(index)

        ' Aktuelle Listmarkierung aufbewahren
        Dim markierteMarkierung As Rectangle = _DragListBoxLineRectangle

        Dim boolvalue As Boolean
        Try
            With Me
                ' Auto-scrolls while dragging. A pointer within 5 pixels of the top scrolls up one
                ' row, unless the first row is already visible. Within 5 pixels of the bottom it
                ' scrolls down while TopIndex < Count − Height \ ItemHeight. For example, with 20
                ' entries, Height 100 and ItemHeight 18, 100 \ 18 = 5, so it scrolls until
                ' TopIndex reaches 15. The old strip is invalidated and painted away before
                ' scrolling so that the scroll does not carry stale pixels.
                If clientPoint.Y < 5 AndAlso .TopIndex > 0 Then
                    Try
                        .SuspendLayout()
                        .Invalidate(_DragListBoxLineRectangle)
                        _DragListBoxLineRectangle = Rectangle.Empty
                        .Update()
                        .TopIndex -= 1 'scrolle nach oben
                    Catch
                    Finally
                        .ResumeLayout()
                    End Try
                End If
                boolvalue = False
                If clientPoint.Y > .ClientSize.Height - 5 AndAlso .TopIndex < .Items.Count - .Height \ .ItemHeight Then
                    Try
                        .SuspendLayout()
                        .Invalidate(_DragListBoxLineRectangle)
                        _DragListBoxLineRectangle = Rectangle.Empty
                        .Update()
                        .TopIndex += 1 'scrolle nach unten
                        boolvalue = True
                    Catch
                    Finally
                        .ResumeLayout()
                    End Try
                End If
                If boolvalue Then
                    .Invalidate(_DragListBoxLineRectangle)
                    _DragListBoxLineRectangle = Rectangle.Empty
                    .Update()
                End If
            End With
        Finally
            ' The indicator is kept only for unsorted lists. Near the top edge it sits at the
            ' hovered row's top edge, and otherwise it moves to the row's bottom edge less 2
            ' pixels. It is 3 pixels high and inset 2 pixels on each side. For example, a row at Y
            ' 36 with height 18 and the pointer at Y 40 gives a strip from 52 to 54, straddling
            ' the boundary with the next row. Only an actual move invalidates anything, which
            ' limits flicker.
            If Not Sorted Then
                ' Ausgabe einer Hilfslinie
                If Not dragindexpointy.IsEmpty Then
                    _DragListBoxLineRectangle = dragindexpointy

                    If clientPoint.Y > 5 Then
                        _DragListBoxLineRectangle.Y += _DragListBoxLineRectangle.Height - 2
                    End If

                    _DragListBoxLineRectangle.Height = 3
                    _DragListBoxLineRectangle.X = 2
                    _DragListBoxLineRectangle.Width = Me.ClientRectangle.Width - 4

                    If _DragListBoxLineRectangle <> markierteMarkierung Then
                        Me.Invalidate(markierteMarkierung)
                        Me.Invalidate(_DragListBoxLineRectangle)
                    End If
                Else
                    ' Markierung verworfen
                    If markierteMarkierung <> Rectangle.Empty Then Me.Invalidate(markierteMarkierung)
                    _DragListBoxLineRectangle = Rectangle.Empty
                End If
                Me.Update()
            End If
        End Try

        ' Handlers receive a new argument object built from e. The method returns False when a
        ' handler set Cancel.
        Dim e1 As New DragDropBasics.WPTestConditionDragDropEventArgs(e)
        RaiseEvent DragTestCondition(Me, e1)

        Return Not e1.Cancel
    End Function

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        ' When the pointer leaves while a button is held and outside the dead zone, a synthetic
        ' OnMouseMove runs so that a fast exit still starts the drag from the current position.
        Dim test As System.Drawing.Point = Me.PointToClient(MousePosition)
        If _AllowDrop Then
            If _dragBoxFromMouseDown <> Rectangle.Empty Then
                If Not _dragBoxFromMouseDown.Contains(test.X, test.Y) Then
                    If MouseButtons <> System.Windows.Forms.MouseButtons.None Then _
                        OnMouseMove(New MouseEventArgs(MouseButtons, 1, test.X, test.Y, 0))
                End If
            End If
        End If
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        ' Drag starts only with AllowDrop on, a pending dead zone, the pointer outside it and a
        ' mouse button held. Clearing the dead zone and the start index first prevents the next
        ' move from starting a second drag.
        If Me._AllowDrop AndAlso
           Me._dragBoxFromMouseDown <> Rectangle.Empty AndAlso
           Not Me._dragBoxFromMouseDown.Contains(e.X, e.Y) AndAlso
           e.Button > System.Windows.Forms.MouseButtons.None Then

            ' If we are over the same item as previously,
            ' handle this as we would a regular OnMouseMove.
            If GetItemRectangle(_DragListIndex).Contains(e.Location) Then
                MyBase.OnMouseMove(e)
                Return
            End If
            ' This item is no longer a candidate for a drop
            Me._dragBoxFromMouseDown = Rectangle.Empty
            Me._DragListIndex = -1

            With Me
                ' Figure out the bounds of the item(s) being dragged.
                Dim rectDrag As New List(Of Rectangle)
                Dim imgheight As Integer = 0

                Dim anz As Integer
                ' DrawToBitmap captures the whole control including its border, while
                ' GetItemRectangle is client-relative. Each row rectangle is therefore shifted by
                ' the border width: 1 pixel for FixedSingle, 2 for Fixed3D and 0 without a border.
                Select Case BorderStyle
                    Case System.Windows.Forms.BorderStyle.None
                    Case System.Windows.Forms.BorderStyle.FixedSingle
                        anz = 1
                    Case System.Windows.Forms.BorderStyle.Fixed3D
                        anz = 2
                End Select
                For Each i As Integer In .SelectedIndices
                    Dim rect As Rectangle = GetItemRectangle(i)
                    If rect.IsEmpty Then Continue For
                    rect.X += anz
                    rect.Y += anz
                    imgheight += rect.Height
                    rectDrag.Add(rect)
                Next
                ' The preview is 16 pixels wider than the first selected row and as tall as all
                ' visible selected rows together. Each row is copied from a snapshot of the
                ' control and stacked at x = 16, so a scattered selection appears as one block on
                ' a SelectedBackColor background. For example, three selected rows of 150×18 give
                ' a 166×54 bitmap.
                If Not rectDrag.Count = 0 Then
                    Dim rect As Rectangle = rectDrag(0)
                    rect.Height = imgheight
                    Using bmp As New Bitmap(rect.Width + 16, rect.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                        Using bmpList As New Bitmap(.Bounds.Width, .Bounds.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                            ' Flushes pending painting so that the snapshot shows the current
                            ' state of the rows.
                            .Update()
                            .DrawToBitmap(bmpList, New Rectangle(Point.Empty, bmpList.Size))
                            Dim IMGedt As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                            Try
                                ' Bilder vorbereiten - dass alle markierten Zeilen zusammenhängend sind.
                                Dim bmpY As Integer = 0
                                IMGedt.Clear(SelectedBackColor)
                                For i As Integer = 0 To rectDrag.Count - 1
                                    Dim recti As Rectangle = rectDrag(i)
                                    IMGedt.DrawImage(bmpList, New System.Drawing.Rectangle(16, bmpY, recti.Width, recti.Height), rectDrag(i), System.Drawing.GraphicsUnit.Pixel)
                                    bmpY += recti.Height
                                Next
                            Finally
                                If IMGedt IsNot Nothing Then DirectCast(IMGedt, IDisposable).Dispose()
                            End Try
                        End Using
                        ' The first region covers only the stacked rows and leaves out the
                        ' 16-pixel column on the left. The second region adds the 16×16 square at
                        ' the top left. Both regions go to the drag window arguments together with
                        ' the bitmap.
                        Dim randRect As New Rectangle(16, 0, bmp.Width - 16, bmp.Height)
                        Dim rgn As New System.Drawing.Region(randRect)
                        Dim rgnList As New List(Of Region)
                        rgnList.Add(rgn.Clone)
                        Dim rect0 As New Rectangle(0, 0, 16, 16)
                        rgn.Union(rect0)

                        rgnList.Add(rgn)

                        Using de As New WPDragWindowEventArgs(Me,
                                                              True,
                                                              bmp,
                                                              rgnList)
                            RaiseEvent DragOpenWindow(Me, de)
                            Try
                                _DragActive = True
                                RaiseEvent DragStart(Me, de)
                            Finally
                                _DragActive = False
                            End Try
                            RaiseEvent DragCloseWindow(Me, de)
                        End Using
                    End Using
                End If
            End With
        Else
            MyBase.OnMouseMove(e)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        ' Any release ends pending and active drag state, so a press that never left the dead zone
        ' cannot start a drag later.
        If _AllowDrop Then
            _dragBoxFromMouseDown = Rectangle.Empty
            _DragIn = False
            _DragActive = False
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnDragEnter(e As System.Windows.Forms.DragEventArgs)
        ' _DragIn is set before TestDragFeature so that the strip it computes is already painted
        ' by OnDrawItem.
        _DragIn = True
        TestDragFeature(e)
        MyBase.OnDragEnter(e)
    End Sub

    Protected Overrides Sub OnDragOver(e As System.Windows.Forms.DragEventArgs)
        TestDragFeature(e)
        MyBase.OnDragOver(e)
    End Sub

    Protected Overrides Sub OnDragLeave(e As EventArgs)
        ' Erases the last drop strip so that no indicator remains once the drag has moved
        ' elsewhere.
        _DragIn = False
        ' Letze Zeile löschen
        If Not _DragListBoxLineRectangle = Rectangle.Empty Then
            Me.Invalidate(_DragListBoxLineRectangle)
            _DragListBoxLineRectangle = Rectangle.Empty
            Me.Update()
        End If
        MyBase.OnDragLeave(e)
    End Sub

    Protected Overrides Sub OnDragDrop(e As System.Windows.Forms.DragEventArgs)
        ' Letze Zeile löschen
        If Not _DragListBoxLineRectangle = Rectangle.Empty Then
            Me.Invalidate(_DragListBoxLineRectangle)
            _DragListBoxLineRectangle = Rectangle.Empty
            Me.Update()
        End If
        MyBase.OnDragDrop(e)
    End Sub

#End Region

    Protected Overrides Sub OnDoubleClick(e As EventArgs)
        ' The toggle runs before the base raises DoubleClick, so handlers already see the new bold
        ' state.
        If _SelectedItemTogglePreferredOnDoubleClick Then
            SelectedItemTogglePreferred()
        End If
        MyBase.OnDoubleClick(e)
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(e As System.EventArgs)
        ' Starts the 1.5-second guard, so the click that changed the selection cannot open the
        ' editor, and records the new index for OnMouseClick. Update repaints the changed rows at
        ' once.
        _ChangeItemTime = Now.AddMilliseconds(1500)
        Try
            SuspendLayout()
            _ChangeItemIndex = SelectedIndex
        Catch
        Finally
            ResumeLayout()
        End Try
        Update()
        MyBase.OnSelectedIndexChanged(e)
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
        ' Entering the control records the current selection with a shorter 200 ms guard, so a
        ' click on the entry that is already selected soon edits it.
        _ChangeItemIndex = SelectedIndex
        _ChangeItemTime = Now.AddMilliseconds(200)
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnLeave(e As EventArgs)
        ' Leaving forgets the recorded index, so the first click after focus returns cannot open
        ' the editor.
        _ChangeItemIndex = -1
        _ChangeItemTime = Now
        MyBase.OnLeave(e)
    End Sub

    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        ' Rows have a fixed height, so a row's vertical span is (index − TopIndex) × ItemHeight.
        ' For example, SelectedIndex 7, TopIndex 5 and ItemHeight 18 give y = 36, and only clicks
        ' with Y from 37 to 53 open the editor. The base click handling still runs afterwards.
        If _Editable Then
            If SelectedIndex = -1 Then Exit Sub
            If _ChangeItemIndex <> MyBase.SelectedIndex Then Exit Sub
            If _ChangeItemTime > Now Then Exit Sub
            Dim y As Integer = (MyBase.SelectedIndex - Me.TopIndex) * Me.ItemHeight
            If e.Y > y AndAlso e.Y < y + Me.ItemHeight Then
                SelectedItemEdit()
            End If
        End If
        MyBase.OnMouseClick(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        Dim index As Integer
        ' KeyData includes the modifier keys, so each case matches only its exact combination. For
        ' example, Ctrl+Shift+A does not select all. F2 edits and leaves through Exit Sub,
        ' skipping the base handler, while Enter edits and still reaches the base. Up or Left on
        ' the first entry and Down or Right on the last are suppressed. Escape clears the whole
        ' selection.
        Select Case e.KeyData
            Case Keys.A Or Keys.Control
                ' Select-all applies only to the multi-selection modes. BeginUpdate keeps the list
                ' from repainting after each added index.
                If SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple OrElse
                   SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended Then
                    e.SuppressKeyPress = True
                    Try
                        BeginUpdate()
                        For index = 0 To Items.Count - 1
                            SelectedIndices.Add(index)
                        Next
                        SelectedIndices.Add(FocusedItem)
                    Finally
                        EndUpdate()
                    End Try
                End If
            Case Keys.F2
                e.SuppressKeyPress = True
                SelectedItemEdit()
                Exit Sub
            Case Keys.Delete
                If _CanUserDeleteAction Then SelectedItemsDelete()
            Case Keys.Enter
                e.SuppressKeyPress = True
                SelectedItemEdit()
            Case Keys.Up Or Keys.Control
                If _CanUserMoveAction Then
                    e.SuppressKeyPress = True
                    SelectedItemsMoveUp()
                End If
            Case Keys.Down Or Keys.Control
                If _CanUserMoveAction Then
                    e.SuppressKeyPress = True
                    SelectedItemsMoveDown()
                End If
            Case Keys.Up, Keys.Left
                If SelectedIndex = 0 Then
                    e.SuppressKeyPress = True
                End If
            Case Keys.Down, Keys.Right
                If SelectedIndex = Items.Count - 1 Then
                    e.SuppressKeyPress = True
                End If
            Case Keys.Escape
                e.SuppressKeyPress = True
                ClearSelected()
            Case Else
        End Select
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnMeasureItem(e As MeasureItemEventArgs)
        ' The base raises MeasureItem only in OwnerDrawVariable mode, while the constructor sets
        ' OwnerDrawFixed. For ExtendedListItem entries the height is the larger of the text height
        ' and ImageSize.Height + 2. For example, text 15.3 pixels high with a 16-pixel image gives
        ' 18. Other entries use the text height alone.
        If e.Index < 0 Then Exit Sub
        If e.Index >= Items.Count Then Exit Sub
        Dim itm As Object = Items.Item(e.Index)
        Dim testitem As ExtendedListItem = TryCast(itm, ExtendedListItem)
        Dim itemSize As SizeF
        If testitem IsNot Nothing Then
            If DirectCast(itm, ExtendedListItem).Bold Then
                itemSize = e.Graphics.MeasureString(GetItemText(itm), _BoldFont)
            Else
                itemSize = e.Graphics.MeasureString(GetItemText(itm), MyBase.Font)
            End If
            e.ItemWidth = CInt(itemSize.Width + ImagePlaceWidth)
            If itemSize.Height > ImageSize.Height + 2 Then
                e.ItemHeight = CInt(itemSize.Height)
            Else
                e.ItemHeight = ImageSize.Height + 2
            End If
        Else
            itemSize = e.Graphics.MeasureString(GetItemText(itm), MyBase.Font)
            e.ItemWidth = CInt(itemSize.Width + ImagePlaceWidth)
            e.ItemHeight = CInt(itemSize.Height)
        End If
        MyBase.OnMeasureItem(e)
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        ' Canvas wird gereinigt.
        MyBase.Refresh()
        MyBase.OnResize(e)
    End Sub

    ' Grafikzeug
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Items.Count > 0 Then Exit Sub ' the note is drawn on an empty list only (WndProc); Mono calls OnPaint after drawing the items
        ' The background is filled with BackColor when enabled and with the system Control colour
        ' when disabled. The note is drawn in gray italic text, centred both ways and trimmed with
        ' an ellipsis. When called from WndProc the clip rectangle is the full client area, so the
        ' note is centred in the list.
        If MyBase.Enabled Then
            Using backBrush As New System.Drawing.SolidBrush(MyBase.BackColor)
                e.Graphics.FillRectangle(backBrush, e.ClipRectangle)
            End Using
        Else
            e.Graphics.FillRectangle(System.Drawing.SystemBrushes.Control, e.ClipRectangle)
        End If
        Using p As System.Drawing.StringFormat = New System.Drawing.StringFormat()
            Using NoteFont As System.Drawing.Font = New System.Drawing.Font(MyBase.Font, System.Drawing.FontStyle.Italic)
                With p
                    .Alignment = System.Drawing.StringAlignment.Center
                    .FormatFlags = System.Drawing.StringFormatFlags.MeasureTrailingSpaces
                    .LineAlignment = System.Drawing.StringAlignment.Center
                    .Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                End With
                e.Graphics.DrawString(_NoteText, NoteFont, System.Drawing.SystemBrushes.GrayText, e.ClipRectangle, p)
            End Using
        End Using
    End Sub

    <DebuggerStepThrough>
    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        ' Both index checks return early, but the Finally still lets the base raise DrawItem for
        ' handlers.
        Try
            ' Fehler verhindern, wenn zu viele Items
            If e.Index = -1 Then Exit Sub
            If e.Index > Items.Count - 1 Then Exit Sub
            Dim text As String = GetItemText(Items.Item(e.Index))
            ' Form feed is shown as "!" and vertical tab is dropped in fixed-height mode, so a row
            ' always stays one line.
            If DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed Then
                text = text.Replace(vbFormFeed, "!").
                            Replace(vbVerticalTab, "")
            End If

            ' Fehler verhindern, wenn zu viele Items
            If e.Index >= Items.Count Then Exit Sub

            Dim fnt As System.Drawing.Font = MyBase.Font
            Dim boldtest = TryCast(MyBase.Items.Item(e.Index), ExtendedListItem)
            If boldtest IsNot Nothing Then
                If DirectCast(MyBase.Items.Item(e.Index), ExtendedListItem).Bold Then
                    fnt = _BoldFont
                End If
            End If

            ' Platz für Bild berücksichtigen
            Dim lbrect As Rectangle = e.Bounds
            ' Text is moved right past the image slot. For example, bounds at X 0 with width 200
            ' and a place width of 19 give a text rectangle at X 19 with width 181, and the width
            ' is never negative.
            If _ImagePlaceWidth > 0 Then
                lbrect.X += _ImagePlaceWidth
                lbrect.Width -= _ImagePlaceWidth
                If lbrect.Width < 0 Then lbrect.Width = 0
            End If
            ' Select Case True takes the first matching state. Disabled, grayed or inactive rows
            ' come first, then hot-lit rows, then focused and selected rows, then rows that are
            ' only focused (both focus cases only with OwnerDrawFocus), then selected rows, then
            ' plain rows. A ColorListItem uses its own colours only when both its fore and back
            ' colours are set, and otherwise the control colours apply.
            Select Case True
                Case (e.State And DrawItemState.Disabled) <> 0,
                     (e.State And DrawItemState.Grayed) <> 0,
                     (e.State And DrawItemState.Inactive) <> 0
                    e.DrawBackground()
                    TextRenderer.DrawText(e.Graphics,
                                          text,
                                          fnt,
                                          lbrect,
                                          SystemColors.GrayText,
                                          _ListItemFormat)
                Case (e.State And DrawItemState.HotLight) <> 0
                    ' A hot-lit row gets the Highlight gradient with the selected text colour.
                    DrawSelectItemRect(e.Bounds, SystemColors.Highlight, e.Graphics)
                    TextRenderer.DrawText(e.Graphics,
                                          text,
                                          fnt,
                                          lbrect,
                                          _SelectedForeColor,
                                          _ListItemFormat)
                ' The row painted here sets FocusedItem, which the Ctrl+A path relies on. A
                ' focused and selected row gets a gold gradient with black text.
                Case _OwnerDrawFocus AndAlso (e.State And DrawItemState.Focus) <> 0 AndAlso (e.State And DrawItemState.Selected) <> 0
                    Dim nrect As Rectangle = e.Bounds
                    FocusedItem = e.Index
                    DrawSelectItemRect(nrect, System.Drawing.Color.Gold, e.Graphics)
                    TextRenderer.DrawText(e.Graphics,
                                          text,
                                          fnt,
                                          lbrect,
                                          System.Drawing.Color.Black,
                                          _ListItemFormat)
                    ControlPaint.DrawFocusRectangle(e.Graphics, nrect)
                    nrect.Offset(0, nrect.Height + 1)

                ' A focused row that is not selected gets a silver gradient with black text.
                Case _OwnerDrawFocus AndAlso (e.State And DrawItemState.Focus) > 0
                    Dim nrect As Rectangle = e.Bounds
                    DrawSelectItemRect(nrect, System.Drawing.Color.Silver, e.Graphics)
                    TextRenderer.DrawText(e.Graphics,
                                          text,
                                          fnt,
                                          lbrect,
                                          System.Drawing.Color.Black,
                                          _ListItemFormat)
                    ControlPaint.DrawFocusRectangle(e.Graphics, nrect)

                Case (e.State And DrawItemState.Selected) <> 0
                    Dim selrect As Rectangle = e.Bounds
                    Select Case True
                        Case TypeOf Items.Item(e.Index) Is ColorListItem AndAlso
                             Not DirectCast(Items.Item(e.Index), ColorListItem).SelectedForeColor.IsEmpty AndAlso
                             Not DirectCast(Items.Item(e.Index), ColorListItem).SelectedBackColor.IsEmpty
                            With DirectCast(Items.Item(e.Index), ColorListItem)
                                Using selbrush As New SolidBrush(.SelectedBackColor)
                                    e.Graphics.FillRectangle(selbrush, selrect)
                                    TextRenderer.DrawText(e.Graphics,
                                                          text,
                                                          fnt,
                                                          lbrect,
                                                          .SelectedForeColor,
                                                          _ListItemFormat)
                                End Using
                            End With
                        Case Else
                            e.Graphics.FillRectangle(_SelectedBackColorBrush, selrect)
                            TextRenderer.DrawText(e.Graphics,
                                                  text,
                                                  fnt,
                                                  lbrect,
                                                  _SelectedForeColor,
                                                  _ListItemFormat)
                    End Select
                    ' The white pens outline the top and left edges and the black pens the right
                    ' and bottom edges, with the right and bottom coordinates reduced by one so
                    ' that the lines stay inside the bounds.
                    If _DrawSelectedSeparateLines Then
                        With e.Bounds
                            e.Graphics.DrawLine(RenraRia.Dialog.Routinen.Graphics.PenWhiteTransparent, .Location, New Point(.X, .Bottom - 1))
                            e.Graphics.DrawLine(RenraRia.Dialog.Routinen.Graphics.PenWhiteTransparent, .Location, New Point(.Right - 1, .Y))
                            e.Graphics.DrawLine(RenraRia.Dialog.Routinen.Graphics.PenBlackTransparent, New Point(.Right - 1, .Y), New Point(.Right - 1, .Bottom - 1))
                            e.Graphics.DrawLine(RenraRia.Dialog.Routinen.Graphics.PenBlackTransparent, New Point(.X, .Bottom - 1), New Point(.Right - 1, .Bottom - 1))
                        End With
                    End If
                Case Else
                    Dim selrect As Rectangle = e.Bounds
                    Select Case True
                        Case TypeOf Items.Item(e.Index) Is ColorListItem AndAlso
                             Not DirectCast(Items.Item(e.Index), ColorListItem).ForeColor.IsEmpty AndAlso
                             Not DirectCast(Items.Item(e.Index), ColorListItem).BackColor.IsEmpty
                            With DirectCast(Items.Item(e.Index), ColorListItem)
                                Using selbrush As New SolidBrush(.BackColor)
                                    e.Graphics.FillRectangle(selbrush, selrect)
                                    TextRenderer.DrawText(e.Graphics,
                                                          text,
                                                          fnt,
                                                          lbrect,
                                                          .ForeColor,
                                                          _ListItemFormat)
                                End Using
                            End With
                        Case Else
                            Using selbrush As New SolidBrush(MyBase.BackColor)
                                e.Graphics.FillRectangle(selbrush, selrect)
                            End Using
                            TextRenderer.DrawText(e.Graphics,
                                                  text,
                                                  fnt,
                                                  lbrect,
                                                  MyBase.ForeColor,
                                                  _ListItemFormat)
                    End Select
            End Select
            ' With custom focus painting off, the base focus rectangle is drawn after the row
            ' content so that it is not painted over.
            If Not _OwnerDrawFocus Then e.DrawFocusRectangle()
            ' Bild anzeigen
            Dim xItem As ExtendedListItem = TryCast(Items.Item(e.Index), ExtendedListItem)
            If xItem IsNot Nothing Then
                Dim xItm As ExtendedListItem = DirectCast(Items.Item(e.Index), ExtendedListItem)
                If Not _ImageSize.IsEmpty AndAlso xItm.Image IsNot Nothing Then
                    ' The image slot has ImageSize and starts one pixel in from the row's top-left
                    ' corner. CalculateGraphRect fits the image inside it without distortion.
                    Dim pRect As New Rectangle(e.Bounds.Location, ImageSize)
                    pRect.Offset(1, 1)
                    e.Graphics.DrawImage(xItm.Image, CalculateGraphRect(pRect, xItm.Image.Size))
                End If
            End If
            fnt = Nothing

            ' Rows crossing the drop strip repaint it last, so the row's own drawing never covers
            ' it. The outline is one pixel smaller so that DrawRectangle stays within the filled
            ' area.
            If _DragIn AndAlso e.Bounds.IntersectsWith(_DragListBoxLineRectangle) Then
                e.Graphics.FillRectangle(System.Drawing.Brushes.Yellow, _DragListBoxLineRectangle)
                Dim rct As Rectangle = _DragListBoxLineRectangle
                rct.Width -= 1
                rct.Height -= 1
                e.Graphics.DrawRectangle(System.Drawing.SystemPens.MenuHighlight, rct)
            End If
        Finally
            MyBase.OnDrawItem(e)
        End Try
    End Sub

#End Region

#Region " ##### Funktionen ##### "

    ''' <summary>
    ''' Die Funktion liefert die berechnete Rechtecksposition eines Bildes
    ''' </summary>
    ''' <param name="selectionRect">Gegebene Markierung im Rechteck</param>
    ''' <param name="imageSize">Bildmaße</param>
    ''' <returns></returns>
    Public Function CalculateGraphRect(selectionRect As Rectangle, imageSize As Size) As Rectangle
        ' Fits an image into the rectangle while keeping its aspect ratio, and centres it along
        ' the shorter side. The shift by 1 halves the leftover space. For example, a 32×16 image
        ' in a 16×16 box has ratio 2 ≥ 1, so its height becomes 8 and Y moves by 4. A 10×20 image
        ' has ratio 0.5, so its width becomes 8 and X moves by 4.
        Dim result As Rectangle = selectionRect
        Dim ratio As Double = imageSize.Width / imageSize.Height
        Dim rectRatio As Double = selectionRect.Width / selectionRect.Height
        Select Case ratio
            Case Is >= rectRatio
                result.Height = CInt(selectionRect.Width / ratio)
                result.Y += (selectionRect.Height - result.Height) >> 1
            Case Else
                result.Width = CInt(selectionRect.Height * ratio)
                result.X += (selectionRect.Width - result.Width) >> 1
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Markierung ausgeben
    ''' </summary>
    ''' <param name="rect">Gegebenes Rechteck für Markierung</param>
    ''' <param name="color">Zielfarbe</param>
    ''' <param name="g">Oberflächenklasse</param>
    ''' <remarks></remarks>
    Private Sub DrawSelectItemRect(rect As Rectangle, color As System.Drawing.Color, g As System.Drawing.Graphics)
        ' Fills two bands with vertical gradients in coordinates relative to the rectangle. The
        ' top band is hi + 1 high and runs from a lightened colour to the given colour. The bottom
        ' band is hi high and runs from factor 0.8 to 1.3 of the colour. For example, a height of
        ' 18 gives a top band from 0 to 9 and a bottom band from 10 to 18.
        Dim hi As Integer = rect.Height >> 1

        g.TranslateTransform(rect.X, rect.Y)
        ' Pure black gets fixed brightness levels of 0.8 and 0.2 through SetBrightness. Colours
        ' darker than 0.3 get a stronger lightening factor of 2 for the top band. All others,
        ' including the Gold and Silver used for focus, use 1.6. ResetTransform then restores the
        ' Graphics state for the following text drawing.
        Select Case color.GetBrightness
            Case 0
                g.FillRectangle(
                        New LinearGradientBrush(New PointF(0, 0),
                                                New System.Drawing.Point(0, hi),
                                                color, RGBHSL.SetBrightness(color, 0.2)),
                        0, hi + 1, rect.Width, hi)
                g.FillRectangle(
                        New LinearGradientBrush(New PointF(0, 0),
                                                New System.Drawing.Point(0, hi + 1),
                                                RGBHSL.SetBrightness(color, 0.8), color),
                        0, 0, rect.Width, hi + 1)
            Case Is < 0.3
                g.FillRectangle(
                        New LinearGradientBrush(New PointF(0, 0),
                                                New System.Drawing.Point(0, hi),
                                                RGBHSL.ModifyBrightness(color, 0.8),
                                                RGBHSL.ModifyBrightness(color, 1.3)),
                        0, hi + 1, rect.Width, hi)
                g.FillRectangle(
                        New LinearGradientBrush(New PointF(0, 0),
                                                New System.Drawing.Point(0, hi + 1),
                                                RGBHSL.ModifyBrightness(color, 2), color),
                        0, 0, rect.Width, hi + 1)
            Case Else
                g.FillRectangle(
                        New LinearGradientBrush(New PointF(0, 0),
                                                New System.Drawing.Point(0, hi),
                                                RGBHSL.ModifyBrightness(color, 0.8),
                                                RGBHSL.ModifyBrightness(color, 1.3)),
                        0, hi + 1, rect.Width, hi)
                g.FillRectangle(
                        New LinearGradientBrush(New PointF(0, 0),
                                                New System.Drawing.Point(0, hi + 1),
                                                RGBHSL.ModifyBrightness(color, 1.6), color),
                        0, 0, rect.Width, hi + 1)
        End Select
        g.ResetTransform()
    End Sub

    ''' <summary>
    ''' Index of the entry being edited, kept from SelectedItemEdit until the Leave handler commits
    ''' it. A value of -1 means nothing is pending.
    ''' </summary>
    Private _EditIndex As Integer = -1
    Private _IsInEditMode As Boolean = False
    ''' <summary>
    ''' Reports the flag that SelectedItemEdit sets when the editor is shown.
    ''' </summary>
    Public ReadOnly Property EditModeActive As Boolean
        Get
            Return _IsInEditMode
        End Get
    End Property

    ''' <summary>
    ''' Aktuelle markierte Eintrag editieren
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectedItemEdit()

        ' Rows have a fixed height, so the editor's position comes from (SelectedIndex − TopIndex)
        ' × ItemHeight. The text comes from an ExtendedListItem's Value, or from ToString for
        ' other items. The height is the measured text height in DialogFont plus the TextBox
        ' padding, its margin and 3 pixels, and the width is the full client width.
        If Not _Editable Then Exit Sub
        If Me.SelectedIndex = -1 Then Exit Sub

        Dim rect As Size
        Dim y As Integer = (Me.SelectedIndex - Me.TopIndex) * Me.ItemHeight

        ' Text einsetzen
        Dim expItem As ExtendedListItem = TryCast(SelectedItem, ExtendedListItem)
        If expItem IsNot Nothing Then
            EditTextBox.Text = DirectCast(SelectedItem, ExtendedListItem).Value
        Else
            EditTextBox.Text = SelectedItem.ToString
        End If
        _EditIndex = MyBase.SelectedIndex

        ' Größe berechnen
        Using g As System.Drawing.Graphics = EditTextBox.CreateGraphics
            rect = New System.Drawing.Size(Me.ClientSize.Width,
                                    CInt(g.MeasureString(EditTextBox.Text, SystemFonts.DialogFont).Height) +
                                    EditTextBox.Padding.Top + EditTextBox.Padding.Bottom +
                                    EditTextBox.Margin.Top + EditTextBox.Margin.Bottom + 3)
        End Using

        ' Centres the editor on the row using the TextBox's height before its new Size is applied.
        ' In VB the subtraction binds before the shift. For example, ItemHeight 18 and a height of
        ' 22 give (18 − 22) >> 1 = −2, so the editor starts 2 pixels above the row.
        EditTextBox.Top = y + (ItemHeight - EditTextBox.Height >> 1)
        EditTextBox.Size = rect
        EditTextBox.Visible = True
        _IsInEditMode = True
        ' The escape flag is cleared only after the focus change, so no earlier state carries into
        ' this edit.
        EditTextBox.Focus()
        _EditTextBoxEscape = False
    End Sub

    Private Sub EditTextBoxKeyDownEvent(sender As Object, e As KeyEventArgs) Handles EditTextBox.KeyDown
        ' Escape marks the text as discarded and hides the editor. Enter, Ctrl+Enter, Up and Down
        ' hide it and give focus back to the list, which raises the editor's Leave event where the
        ' commit happens. Up and Down then move the selection by one entry. The current entry is
        ' deselected only when the target was not already selected, so moving onto a selected
        ' neighbour keeps both.
        Select Case e.KeyData
            Case Keys.A Or Keys.Control
                EditTextBox.SelectAll()
                e.SuppressKeyPress = True
            Case Keys.Escape
                _EditTextBoxEscape = True
                e.SuppressKeyPress = True
                EditTextBox.Hide()
            Case Keys.Enter, Keys.Enter Or Keys.Control
                EditTextBox.Hide()
                MyBase.Focus()
                e.SuppressKeyPress = True
            Case Keys.Down
                EditTextBox.Hide()
                MyBase.Focus()
                e.SuppressKeyPress = True
                If MyBase.SelectedIndex < Me.Items.Count - 1 Then
                    Dim selected As Integer
                    MyBase.SuspendLayout()
                    selected = MyBase.SelectedIndex
                    If Not MyBase.GetSelected(selected + 1) Then MyBase.SetSelected(selected, False)
                    MyBase.SetSelected(selected + 1, True)
                    MyBase.ResumeLayout()
                End If
            Case Keys.Up
                EditTextBox.Hide()
                MyBase.Focus()
                e.SuppressKeyPress = True
                If MyBase.SelectedIndex > 0 Then
                    Dim selected As Integer
                    MyBase.SuspendLayout()
                    selected = MyBase.SelectedIndex
                    If Not MyBase.GetSelected(selected - 1) Then MyBase.SetSelected(selected, False)
                    MyBase.SetSelected(selected - 1, True)
                    MyBase.ResumeLayout()
                End If
            Case Else
        End Select
    End Sub

    Private _ChangeEditedItemToPreferred As Boolean
    ''' <summary>
    ''' When True, an edit of an ExtendedListItem that really changed its text and was not cancelled
    ''' also sets the entry's Bold flag. Plain items are not affected.
    ''' </summary>
    Public Property ChangeEditedItemToPreferred As Boolean
        Get
            Return _ChangeEditedItemToPreferred
        End Get
        Set(value As Boolean)
            _ChangeEditedItemToPreferred = value
        End Set
    End Property

    Private Sub EditTextBoxLeaveEvent(sender As Object, e As System.EventArgs) Handles EditTextBox.Leave
        ' Commits the edit unless Escape was pressed, and does nothing when no index is pending.
        ' ExtendedListItem values are compared ordinally and updated in place. Assigning the entry
        ' back to Items makes the list redraw its text. A plain item is replaced by the edited
        ' String. DataEdited fires only on a real change, and CancelEdit puts OldLabel back.
        ' DataChanged is raised after EndUpdate, and only when a change survived.
        EditTextBox.Visible = False
        Dim dataHasChanged As Boolean = False
        Dim Index As Integer
        Dim Value As String = ""
        Index = _EditIndex
        Try
            MyBase.SuspendLayout()
            MyBase.BeginUpdate()
            EditTextBox.Hide()
            If _EditIndex = -1 Then Exit Sub ' Method exits here!

            If Not _EditTextBoxEscape Then
                Dim selement As ExtendedListItem = TryCast(MyBase.Items.Item(Index), ExtendedListItem)
                If selement IsNot Nothing Then
                    Dim bElement As ExtendedListItem = DirectCast(Me.Items.Item(Index), ExtendedListItem)

                    dataHasChanged = Not bElement.Value.Equals(EditTextBox.Text, System.StringComparison.Ordinal)
                    ' The String overload of the constructor is chosen, so the arguments carry the
                    ' old value as OldLabel and the typed text as Label.
                    Dim lbea As New VelmeLixEventArgs(Index, bElement.Value, EditTextBox.Text)
                    bElement.Value = EditTextBox.Text
                    ' Aktualisieren.
                    Me.Items.Item(Index) = bElement

                    ' The Bold flag is applied only after the cancel check, so a cancelled edit
                    ' never marks the entry as preferred.
                    If dataHasChanged Then RaiseEvent DataEdited(Me, lbea)
                    If lbea.CancelEdit Then
                        bElement.Value = lbea.OldLabel
                        Me.Items.Item(lbea.Index) = bElement
                        dataHasChanged = False
                    Else
                        If _ChangeEditedItemToPreferred Then
                            If dataHasChanged Then bElement.Bold = True
                        End If
                    End If
                    Me.Invalidate(Me.GetItemRectangle(lbea.Index))
                    Me.Update()
                Else
                    dataHasChanged = Not Me.Items.Item(Index).ToString.Equals(EditTextBox.Text)
                    Dim lbev As New VelmeLixEventArgs(Index, Me.Items.Item(Index).ToString, EditTextBox.Text)
                    Me.Items.Item(Index) = EditTextBox.Text

                    If dataHasChanged Then RaiseEvent DataEdited(Me, lbev)
                    If lbev.CancelEdit Then
                        Me.Items.Item(Index) = lbev.OldLabel
                        dataHasChanged = False
                    End If
                End If
                _EditIndex = -1
            End If
        Finally
            MyBase.EndUpdate()
            MyBase.ResumeLayout()
            If dataHasChanged Then
                _Dirty = True
                RaiseEvent DataChanged(Me)
            End If
        End Try
    End Sub

    Private Sub EditTextBoxTextChangedEvent(sender As Object, e As System.EventArgs) Handles EditTextBox.TextChanged
        ' Replaces each form feed or vertical tab in the typed text with "!" and restores the
        ' caret position. Split ignores the empty separator. The assignment raises TextChanged
        ' again, but the new text no longer contains those characters, so it stops after one pass.
        Dim cursorPos As Integer
        With DirectCast(sender, System.Windows.Forms.TextBox)
            If .Text.Contains(vbFormFeed) OrElse .Text.Contains(vbVerticalTab) Then
                cursorPos = .SelectionStart
                .Text = String.Join("!", .Text.Split(New String() {"", vbFormFeed, vbVerticalTab}, StringSplitOptions.None))
                .SelectionStart = cursorPos
            End If
        End With
    End Sub

#End Region

#Region " ##### Event für Operationen ##### "


    ''' <summary>
    ''' Carries one edit or one deletion. The String constructor fills OldLabel and leaves Item as
    ''' Nothing, while the Object constructor fills Item and leaves OldLabel as Nothing. CancelEdit
    ''' is read only after DataEdited.
    ''' </summary>
    Public Class VelmeLixEventArgs
        Inherits EventArgs

        Private _Index As Integer, _OldLabel As String = Nothing, _Label As String
        Private _Item As Object = Nothing
        Public Sub New(Index As Integer, OldLabel As String, Text As String)
            _Index = Index
            _OldLabel = OldLabel
            _Label = Text
        End Sub

        Public Sub New(Index As Integer, Item As Object, Text As String)
            _Index = Index
            _Item = Item
            _Label = Text
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return _Index
            End Get
        End Property
        Public ReadOnly Property OldLabel As String
            Get
                Return _OldLabel
            End Get
        End Property
        Public ReadOnly Property Label As String
            Get
                Return _Label
            End Get
        End Property
        Public ReadOnly Property Item As Object
            Get
                Return _Item
            End Get
        End Property
        Public Property CancelEdit As Boolean = False
    End Class
    ''' <summary>
    ''' Copies every value of a DragEventArgs into a new instance that can be cancelled. Setting
    ''' Cancel to True forces Effect to None, and setting it back to False leaves Effect unchanged.
    ''' </summary>
    Public Class WPTestConditionDragDropEventArgs
        Inherits System.Windows.Forms.DragEventArgs

        Public Sub New(Data As IDataObject, KeyState As Integer, X As Integer, Y As Integer, AllowedEffect As DragDropEffects, Effect As DragDropEffects)
            MyBase.New(Data, KeyState, X, Y, AllowedEffect, Effect)
        End Sub

        Public Sub New(e As System.Windows.Forms.DragEventArgs)
            MyBase.New(e.Data, e.KeyState, e.X, e.Y, e.AllowedEffect, e.Effect)
        End Sub

        Private _Cancel As Boolean = False
        Public Property Cancel As Boolean
            Get
                Return _Cancel
            End Get
            Set(value As Boolean)
                _Cancel = value
                If _Cancel Then Effect = DragDropEffects.None
            End Set
        End Property
    End Class

#End Region

End Class
End Namespace
