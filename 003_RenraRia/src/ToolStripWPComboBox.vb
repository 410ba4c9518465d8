' Wraps a WPComboBox so it can sit on a ToolStrip, passing its properties, search methods and
' events through to the hosted control with the host as sender. The constructor hands a new combo
' box to the base host, and OnSubscribeControlEvents relays most combo events. The WithEvents
' field catches TextChanged and VisibleChanged. Size and DefaultHeight keep the combo at a fixed
' height and copy the width into it. Key, mouse and resize overrides share _WatchRectangle,
' _WatchSizing and _Sizing through CheckStatusStrip, which shows a sizing cursor while Ctrl is
' held near the right edge and hooks mouse moves of the parent and the next two items during a
' drag.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class ToolStripWPComboBox
    Inherits ToolStripControlHost

    ''' <summary>
    ''' Holds the same combo box as the base Control property; WithEvents lets the Handles clauses
    ''' further down bind TextChanged and VisibleChanged to it.
    ''' </summary>
    Dim WithEvents _ComboBox As WPComboBox

    Public Sub New()
        ' The base constructor stores the new combo as Control, so it exists before the cast on
        ' the next line and before any forwarding member is used.
        MyBase.New(New WPComboBox)
        _ComboBox = DirectCast(Control, WPComboBox)
    End Sub

    protected Overrides sub Dispose( disposing As boolean )
        ' Assigning Nothing to a WithEvents field detaches the Handles-clause handlers from the
        ' combo before the base host disposes of it.
        _ComboBox = Nothing
        Mybase.Dispose( disposing )
    End sub

    Public Sub BeginUpdate()
        ' This method and the search and update members below only forward to the hosted combo and
        ' return its result unchanged.
        DirectCast(Control, WPComboBox).BeginUpdate()
    End Sub

    Public Sub EndUpdate()
        DirectCast(Control, WPComboBox).EndUpdate()
    End Sub

    Public Function GetItemText(item As Object) As String
        Return DirectCast(Control, WPComboBox).GetItemText(item)
    End Function

    Public Function FindString(s As String) As Integer
        Return DirectCast(Control, WPComboBox).FindString(s)
    End Function

    Public Function FindString(s As String, startIndex As Integer) As Integer
        Return DirectCast(Control, WPComboBox).FindString(s, startIndex)
    End Function

    Public Function FindStringExact(s As String) As Integer
        Return DirectCast(Control, WPComboBox).FindStringExact(s)
    End Function

    Public Function FindStringExact(s As String, startIndex As Integer) As Integer
        Return DirectCast(Control, WPComboBox).FindStringExact(s, startIndex)
    End Function

    Public Overloads Function FindForm() As Form
        ' Returns the form that holds the hosted combo, because the tool strip item itself is not
        ' a Control; it gives Nothing while the combo sits on no form.
        Return DirectCast(Control, WPComboBox).FindForm()
    End Function

    Public ReadOnly Property WPComboBoxControl() As WPComboBox
        Get
            ' Gives callers direct access to the hosted combo for members this wrapper does not
            ' forward.
            Return CType(Control, WPComboBox)
        End Get
    End Property

#Region "NewProperties"
#Region "Private Variablen"
    Protected _UserSizing As Boolean

    <Category("Appearance"), _
    Description("Anwender kann mit STRG+LMT die Breite ändern."), _
    DefaultValue(GetType(Boolean), "False")> _
    Public Property UserSizing As Boolean
        Get
            Return _UserSizing
        End Get
        Set(value As Boolean)
            _UserSizing = value
        End Set
    End Property

    ''' <summary>
    ''' Hit area for Ctrl-drag sizing, tested in the combo's client coordinates. OnResize and
    ''' OnSizeChanged set its X to three pixels left of the host's right edge and its Height to the
    ''' host's height, so a host 150 wide gives X = 147.
    ''' </summary>
    Protected _WatchRectangle As Rectangle

    ''' <summary>
    ''' True while the sizing cursor is shown; CheckStatusStrip sets and clears the field directly
    ''' rather than through the property.
    ''' </summary>
    Protected _WatchSizing As Boolean
    Protected Property WatchSizing() As Boolean
        Get
            Return _WatchSizing
        End Get
        Set(ByVal value As Boolean)
            If _WatchSizing <> value Then
                If value = False OrElse value = True Then
                    'Nur handeln wenn es anders ist als jetzt
                End If
            End If
        End Set
    End Property

    Protected Function CheckStatusStrip() As Boolean
        ' The screen mouse position is converted to the combo's client coordinates so it can be
        ' compared with _WatchRectangle.
        Dim p As Point = _ComboBox.PointToClient(Control.MousePosition)

        ' Both conditions must hold: Ctrl pressed and the pointer inside the watch rectangle.
        ' Releasing Ctrl or moving out of the rectangle falls through to the second branch.
        If (Control.ModifierKeys And Keys.Control) <> 0 AndAlso _WatchRectangle.Contains(p) Then
            'Breite der Combo darf bearbeitet werden
            If String.IsNullOrEmpty(_ComboBox.Name) Then _ComboBox.Name = "^" & Name
            ' The cursor is switched only on the first entry into watch mode, so repeated key and
            ' mouse events do not set it again.
            If _WatchSizing = False Then
                _WatchSizing = True
                _ComboBox.Cursor = Cursors.SizeWE
            End If
            ' True tells OnMouseDown that a drag may start from this press.
            Return True
        ElseIf _WatchSizing Then
            _ComboBox.Cursor = Cursors.Default
            _Sizing = False
            ' Leaving watch mode removes the MouseMove relays that OnMouseDown may have added to
            ' the parent and the next two items. Removing a handler that was never added has no
            ' effect, so this also runs when no drag began. If this item is not in Items, IndexOf
            ' gives -1 and the checks refer to the first two items.
            Dim Index As Integer = Me.Parent.Items.IndexOf(Me)
            ' A new delegate to the same method and target compares equal, so RemoveHandler finds
            ' the one added earlier.
            RemoveHandler Parent.MouseMove, New MouseEventHandler(AddressOf OnMouseMove)
            ' The count checks keep the neighbour lookups in range; when this item is last, no
            ' neighbour is touched.
            If Me.Parent.Items.Count > Index + 1 Then
                RemoveHandler Me.Parent.Items(Index + 1).MouseMove, New MouseEventHandler(AddressOf OnMouseMove)
            End If
            If Me.Parent.Items.Count > Index + 2 Then
                RemoveHandler Me.Parent.Items(Index + 2).MouseMove, New MouseEventHandler(AddressOf OnMouseMove)
            End If
            _WatchSizing = False
        End If

        Return False
    End Function

    ''' <summary>
    ''' _Sizing is true from a mouse down in watch mode until mouse up or the end of watch mode;
    ''' _MousDownPoint keeps the press position in combo client coordinates.
    ''' </summary>
    Protected _Sizing As Boolean
    Protected _MousDownPoint As Point
    ''' <summary>
    ''' Starts at 0 because the DefaultValue attribute on DefaultHeight does not assign the field;
    ''' while it is 0 the Size setter leaves the height as given.
    ''' </summary>
    Dim _DefaultHeight As Integer

    Private _MaxDropDownItems As Integer

    Protected _Radius As Integer

#End Region

#End Region

#Region "Dispose, Standmode"
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' KeyCode is tested here because, while Ctrl is being pressed, KeyData also carries the
        ' Control modifier and would not equal ControlKey.
        Select Case e.KeyCode
            Case Keys.ControlKey
                CheckStatusStrip()
        End Select
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        ' On release the Control modifier is already gone, so KeyData equals ControlKey alone and
        ' the case matches.
        Select Case e.KeyData
            Case Keys.ControlKey
                CheckStatusStrip()
        End Select
        MyBase.OnKeyUp(e)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        CheckStatusStrip()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        ' During a drag the pointer may leave the item; skipping the check keeps watch mode and
        ' the MouseMove relays active until mouse up.
        If Not _Sizing Then
            CheckStatusStrip()
        End If
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        ' A drag starts only from a press made while Ctrl is held inside the watch rectangle.
        If CheckStatusStrip() Then
            _MousDownPoint = _ComboBox.PointToClient(Control.MousePosition)
            ' Removing before adding keeps a single subscription even if several presses happen
            ' before watch mode ends.
            RemoveHandler Parent.MouseMove, New MouseEventHandler(AddressOf OnMouseMove)
            AddHandler Parent.MouseMove, New MouseEventHandler(AddressOf OnMouseMove)
            ' Mouse moves over the parent strip and the next two items are relayed here, so the
            ' drag keeps reporting movement after the pointer leaves this item.
            Dim Index As Integer = Me.Parent.Items.IndexOf(Me)
            If Me.Parent.Items.Count > Index + 1 Then
                RemoveHandler Me.Parent.Items(Index + 1).MouseMove, New MouseEventHandler(AddressOf OnMouseMove)
                AddHandler Me.Parent.Items(Index + 1).MouseMove, New MouseEventHandler(AddressOf OnMouseMove)
            End If
            If Me.Parent.Items.Count > Index + 2 Then
                RemoveHandler Me.Parent.Items(Index + 2).MouseMove, New MouseEventHandler(AddressOf OnMouseMove)
                AddHandler Me.Parent.Items(Index + 2).MouseMove, New MouseEventHandler(AddressOf OnMouseMove)
            End If
            _Sizing = True
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Private Overloads Sub OnMouseMove(sender As Object, e As MouseEventArgs)
        ' Passes a relayed move into this item's OnMouseMove, so moves outside the item take the
        ' same path as moves over it.
        OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Rechecks Ctrl and pointer position first; if either no longer holds, watch mode ends and
        ' the relays are removed. Sizing then stops in every case.
        CheckStatusStrip()
        _Sizing = False
        MyBase.OnMouseUp(e)
    End Sub

    Private Sub OnResize(sender As Object, e As EventArgs)
        ' Keeps the watch rectangle on the right edge after the combo resizes; OnSizeChanged does
        ' the same for SizeChanged, and both are wired in OnSubscribeControlEvents.
        _WatchRectangle.X = Me.Width - 3
        _WatchRectangle.Height = Me.Height
    End Sub

    Private Sub OnSizeChanged(sender As Object, e As EventArgs)
        _WatchRectangle.X = Me.Width - 3
        _WatchRectangle.Height = Me.Height
    End sub

#End Region

#Region "Properties"

#Region "_ComboBox"
    ''' <summary>
    ''' This and the following appearance and data properties read and write the hosted combo
    ''' directly, so the host keeps no copy of their values.
    ''' </summary>
    <DefaultValue(GetType(Boolean), "False"), _
    Category("Appearance"), _
    Description("Passt Textfeldfarben an Comboboxfarben an.")> _
    Public Property TextFieldColorAdaptation As Boolean
        Get
            Return DirectCast(Control, WPComboBox).TextFieldColorAdaptation
        End Get
        Set(value As Boolean)
            DirectCast(Control, WPComboBox).TextFieldColorAdaptation = value
        End Set
    End Property

    <Description("Schaltflächenstil"), _
     Category("Appearance"), _
     DefaultValue(GetType(System.Windows.Forms.ComboBoxStyle), "DropDownList")> _
    Public Property DropDownStyle() As System.Windows.Forms.ComboBoxStyle
        Get
            Return DirectCast(Control, WPComboBox).DropDownStyle
        End Get
        Set(value As System.Windows.Forms.ComboBoxStyle)
            DirectCast(Control, WPComboBox).DropDownStyle = value
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "False"), _
    Category("Appearance"), _
    Description("Zeichnet Abrenzungen für markierten Einträge")> _
    Public Property DrawSelectedSeparateLines As Boolean
        Get
            Return DirectCast(Control, WPComboBox).DrawSelectedSeparateLines
        End Get
        Set(value As Boolean)
            DirectCast(Control, WPComboBox).DrawSelectedSeparateLines = Value
        End Set
    End Property

    Public Property ButtonStyle() As RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle
        Get
            Return DirectCast(Control, WPComboBox).ButtonStyle
        End Get
        Set(value As RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle)
            DirectCast(Control, WPComboBox).ButtonStyle = value
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "True"), _
     Category("Appearance")> _
    Public Property DrawBackground As Boolean
        Get
            Return DirectCast(Control, WPComboBox).DrawBackground
        End Get
        Set(value As Boolean)
            DirectCast(Control, WPComboBox).DrawBackground = value
        End Set
    End Property

    <DefaultValue(GetType(WPComboBox.BorderDraw), "DrawToolStripBorder"), _
     Category("Appearance")> _
    Public Property DrawBorder As WPComboBox.BorderDraw
        Get
            Return DirectCast(Control, WPComboBox).DrawBorder
        End Get
        Set(value As WPComboBox.BorderDraw)
            DirectCast(Control, WPComboBox).DrawBorder = value
        End Set
    End Property

    <DefaultValue(GetType(Integer), "24")> _
    Public Property DefaultHeight() As Integer
        Get
            Return _DefaultHeight
        End Get
        Set(value As Integer)
            ' Setting the value resizes the hosted combo's height at once; the Size setter then
            ' forces every later height to this value.
            _DefaultHeight = value
            ' The Control check covers a call made before the base constructor has assigned the
            ' combo.
            If Control IsNot Nothing Then Control.Height = _DefaultHeight
        End Set
    End Property

    Public Overrides Property Size As System.Drawing.Size
        Get
            Return MyBase.Size
        End Get
        Set(value As System.Drawing.Size)
            ' The height is always forced to DefaultHeight. Setting 150 x 30 with DefaultHeight 24
            ' gives 150 x 24. The width is applied to both the host and the inner combo box.
            ' (not while the host's constructor sets the first size: DefaultHeight is not set yet)
            If DefaultHeight > 0 Then value.Height = DefaultHeight
            ' Both branches set the host size; the combo is sized as well once it exists, so its
            ' width follows the host.
            If Control Is Nothing Then
                MyBase.Size = value
            Else
                MyBase.Size = value
                DirectCast(Control, WPComboBox).Size = value
            End If
        End Set
    End Property

    protected Overrides Sub OnAvailableChanged(e As EventArgs)
        MyBase.OnAvailableChanged(e)

        ' Runs on every change of Available, whether the item becomes available or not, and moves
        ' focus to the combo after the base handler.
        Control.Focus()
    End Sub

    <DefaultValue(GetType(String), Nothing), _
    Category("Data"), _
    Description("Gibt die anzuzeigende Eigenschaft für die Elemente in diesem Steuerelement an.")> _
    Public Property DisplayMember() As String
        Get
            Return DirectCast(Control, WPComboBox).DisplayMember
        End Get
        Set(value As String)
            DirectCast(Control, WPComboBox).DisplayMember = value
        End Set
    End Property

    <DefaultValue(GetType(String), Nothing), _
    Category("Data"), _
    Description("Zeigt die Eigenschaft an, die als tatsächlicher Wert für die Elemente im Steuerelement verwendet werden soll")> _
    Public Property ValueMember() As String
        Get
            Return DirectCast(Control, WPComboBox).ValueMember
        End Get
        Set(value As String)
            DirectCast(Control, WPComboBox).ValueMember = value
        End Set
    End Property

    <DefaultValue(GetType(String), Nothing), _
     Category("Data")> _
    Public Overrides Property [Text]() As String
        Get
            Return DirectCast(Control, WPComboBox).[Text]
        End Get
        Set(value As String)
            ' Base Text is cleared first so that a value matching no item does not remain in a
            ' drop-down-list combo.
            MyBase.Text = ""
            With DirectCast(Control, WPComboBox)
                ' An exact match selects the item. With items Red and Blue, setting Blue selects
                ' index 1 and the setter ends here. Setting Green gives -1; only in DropDown style
                ' does the text then show Green, otherwise it stays empty.
                .SelectedIndex = .FindStringExact(value)
                If .SelectedIndex <> -1 Then Exit Property
                Select Case DropDownStyle
                    Case ComboBoxStyle.DropDown
                        MyBase.Text = value
                End Select
            End With
        End Set
    End Property

    ''' <summary>
    ''' Opens or closes the list from code; hidden from the designer because it is runtime state.
    ''' </summary>
    <Browsable(False),
     DefaultValue(GetType(Boolean), "False")> _
    Public Property DroppedDown() As Boolean
        Get
            Return DirectCast(Control, WPComboBox).DroppedDown
        End Get
        Set(value As Boolean)
            DirectCast(Control, WPComboBox).DroppedDown = value
        End Set
    End Property

    <Browsable(False), _
     DefaultValue(GetType(Object), "Nothing")> _
    Public Property SelectedItem() As Object
        Get
            Return DirectCast(Control, WPComboBox).SelectedItem
        End Get
        Set(value As Object)
            DirectCast(Control, WPComboBox).SelectedItem = value
        End Set
    End Property

    ''' <summary>
    ''' A value of -1 means no item is selected, the same result the Text setter leaves when nothing
    ''' matches.
    ''' </summary>
    <Browsable(False), _
     DefaultValue(GetType(Integer), "-1")> _
    Public Property SelectedIndex() As Integer
        Get
            Return DirectCast(Control, WPComboBox).SelectedIndex
        End Get
        Set(value As Integer)
            DirectCast(Control, WPComboBox).SelectedIndex = value
        End Set
    End Property

    <Description("Die maximale Elementezahl, die in der Dropdownliste angezeigt werden kann."), _
     Category("Behavior"), _
     DefaultValue(GetType(Integer), "8")> _
    Public Property MaxDropDownItems() As Integer
        Get
            Return DirectCast(Control, WPComboBox).MaxDropDownItems
        End Get
        Set(value As Integer)
            DirectCast(Control, WPComboBox).MaxDropDownItems = value
        End Set
    End Property

    <Description("Schriftanzeigetyp"), _
     Category("Appearance"), _
     DefaultValue(GetType(ColorButton.Text3DDirection), "LowerRight")> _
    Public Property Text3D() As RenraRia.Dialog.Routinen.Graphics.Text3DDirection
        Get
            Return DirectCast(Control, WPComboBox).Text3D
        End Get
        Set(value As RenraRia.Dialog.Routinen.Graphics.Text3DDirection)
            DirectCast(Control, WPComboBox).Text3D = value
        End Set
    End Property

    <Description("Anzeigefarbe, wenn der Mauszeiger über dem Control ist."), _
     DefaultValue(GetType(Color), "190; 230; 253"), _
     Category("Appearance")> _
    Public Property HotColor() As Color
        Get
            Return DirectCast(Control, WPComboBox).HotColor
        End Get
        Set(value As Color)
            DirectCast(Control, WPComboBox).HotColor = value
        End Set
    End Property

    <Category("Appearance"), _
     DefaultValue(GetType(Color), "152; 209; 239"), _
     Description("Farbe, die anzeigt, dass die Schaltfläche gerade gedrückt wird.")> _
    Public Property PressedColor() As Color
        Get
            Return DirectCast(Control, WPComboBox).PressedColor
        End Get
        Set(value As Color)
            DirectCast(Control, WPComboBox).PressedColor = value
        End Set
    End Property

    <Description("Vordergrundfarbe von markierten Einträgen"), _
     DefaultValue(GetType(Color), "HighlightText"), _
     Category("Appearance")> _
    Public Property ListSelectedForeColor() As Color
        Get
            Return DirectCast(Control, WPComboBox).ListSelectedForeColor
        End Get
        Set(value As Color)
            DirectCast(Control, WPComboBox).ListSelectedForeColor = value
        End Set
    End Property

    <Category("Appearance"), _
     Description("Vordergrundfarbe von Einträgen"), _
     DefaultValue(GetType(Color), "WindowText")> _
    Public Property ListForeColor() As Color
        Get
            Return DirectCast(Control, WPComboBox).ListForeColor
        End Get
        Set(value As Color)
            DirectCast(Control, WPComboBox).ListForeColor = value
        End Set
    End Property

    <DefaultValue(GetType(Color), "Highlight"), _
     Category("Appearance"), _
     Description("Hintergrundfarbe von markierten Einträgen")> _
    Public Property ListSelectedBackColor() As Color
        Get
            Return DirectCast(Control, WPComboBox).ListSelectedBackColor
        End Get
        Set(value As Color)
            DirectCast(Control, WPComboBox).ListSelectedBackColor = value
        End Set
    End Property

    <Description("Hintergrundfarbe von Einträgen"), _
     Category("Appearance"), _
     DefaultValue(GetType(Color), "Window")> _
    Public Property ListBackColor() As Color
        Get
            Return DirectCast(Control, WPComboBox).ListBackColor
        End Get
        Set(value As Color)
            DirectCast(Control, WPComboBox).ListBackColor = value
        End Set
    End Property

    <Category("Appearance"), _
     DefaultValue(GetType(Integer), "8"), _
     Description("Radius für moderne Darstellung.")> _
    Public Property Radius() As Integer
        Get
            Return DirectCast(Control, WPComboBox).Radius
        End Get
        Set(value As Integer)
            DirectCast(Control, WPComboBox).Radius = value
        End Set
    End Property

    <Category("Data"), _
     Description("Comboboxeinträge."), _
     Browsable(False)> _
    Public ReadOnly Property Items() As ComboBox.ObjectCollection
        Get
            ' Live item collection of the combo, hidden from the designer; StringItems below is
            ' the list the designer shows.
            Return DirectCast(Control, WPComboBox).Items
        End Get
    End Property

    ''' <summary>
    ''' Shown in the designer under the name Items through DisplayName; reads and writes the combo's
    ''' own StringItems.
    ''' </summary>
    <DefaultValue(GetType(String()), Nothing), _
     DisplayName("Items"), _
     Category("Data"), _
     Description("Comboboxeinträge.")> _
    Public Overridable Property StringItems() As String()
        Get
            Return DirectCast(Control, WPComboBox).StringItems
        End Get
        Set(value As String())
            DirectCast(Control, WPComboBox).StringItems = value
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "False"), _
     Description("Gibt an, ob die Einträge sortiert werden sollen."), _
     Category("Behavior")> _
    Public Property Sorted() As Boolean
        Get
            Return DirectCast(Control, WPComboBox).Sorted
        End Get
        Set(value As Boolean)
            DirectCast(Control, WPComboBox).Sorted = value
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "True"), _
    Category("Behavior"), _
    Description("Gibt an, ob die Größe des Kombinationsfelds geändert werden muss, damit keine teilweisen Elemente angezeigt werden.")> _
    Public Property IntegralHeight() As Boolean
        Get
            Return DirectCast(Control, WPComboBox).IntegralHeight
        End Get
        Set(value As Boolean)
            DirectCast(Control, WPComboBox).IntegralHeight = Value
        End Set
    End Property

    <DefaultValue(GetType(Integer), "14"), _
    Category("Behavior"), _
    Description("Die Höhe der Elemente (in Pixeln) in einem vom Besitzer gezeichneten Kombinationsfeld.")> _
    Public Property ItemHeight() As Integer
        Get
            Return DirectCast(Control, WPComboBox).ItemHeight
        End Get
        Set(value As Integer)
            DirectCast(Control, WPComboBox).ItemHeight = value
        End Set
    End Property

    <DefaultValue(GetType(Integer), "0; 0"),
     DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
     Category("Appearance"), _
     Description("Reserviert Platz für Bild")> _
    Public Overridable Property ImageSize() As System.Drawing.Size
        Get
            Return DirectCast(Control, WPComboBox).ImageSize
        End Get
        Set(value As System.Drawing.Size)
            DirectCast(Control, WPComboBox).ImageSize = Value
        End Set
    End Property

    <DefaultValue(GetType(Integer), "0"), _
    Category("Appearance"), _
    Description("Reserviert Platz für Bild")> _
    Public Overridable Property ImagePlaceWidth() As Integer
        Get
            Return DirectCast(Control, WPComboBox).ImagePlaceWidth
        End Get
        Set(ByVal value As Integer)
            DirectCast(Control, WPComboBox).ImagePlaceWidth = Value
        End Set
    End Property

#End Region

#End Region

#Region "Events"
#Region "Ereignis-ToolStripHosting"
    Protected Overrides Sub OnSubscribeControlEvents(ByVal c As Control)
        ' The host calls this when the control is attached. Each handler below raises the matching
        ' event of this item with Me as sender, so listeners see the tool strip item rather than
        ' the inner combo.
        MyBase.OnSubscribeControlEvents(c)

        ' Add event handler.
        Dim comboBox As WPComboBox = DirectCast(c, WPComboBox)
        AddHandler comboBox.DropDown, New EventHandler(AddressOf OnDropDown)
        AddHandler comboBox.DropDownClosed, New EventHandler(AddressOf OnDropDownClosed)
        AddHandler comboBox.DropDownStyleChanged, New EventHandler(AddressOf OnDropDownStyleChanged)
        AddHandler comboBox.SelectedIndexChanged, New EventHandler(AddressOf OnSelectedIndexChanged)
        AddHandler comboBox.SelectionChangeCommitted, New EventHandler(AddressOf OnSelectionChangeCommitted)
        ' SizeChanged and Resize both feed the watch rectangle's position.
        AddHandler comboBox.SizeChanged, New EventHandler(AddressOf Me.OnSizeChanged)
        AddHandler comboBox.Resize, New EventHandler(AddressOf Me.OnResize)
    End Sub

    Protected Overrides Sub OnUnsubscribeControlEvents(ByVal c As Control)
        ' Mirrors the subscriptions one for one; delegate equality lets the new delegates remove
        ' the earlier ones.
        MyBase.OnUnsubscribeControlEvents(c)

        ' Remove event handler.
        Dim comboBox As WPComboBox = DirectCast(c, WPComboBox)
        RemoveHandler comboBox.DropDown, New EventHandler(AddressOf OnDropDown)
        RemoveHandler comboBox.DropDownClosed, New EventHandler(AddressOf OnDropDownClosed)
        RemoveHandler comboBox.DropDownStyleChanged, New EventHandler(AddressOf OnDropDownStyleChanged)
        RemoveHandler comboBox.SelectedIndexChanged, New EventHandler(AddressOf OnSelectedIndexChanged)
        RemoveHandler comboBox.SelectionChangeCommitted, New EventHandler(AddressOf OnSelectionChangeCommitted)
        RemoveHandler comboBox.SizeChanged, New EventHandler(AddressOf Me.OnSizeChanged)
        RemoveHandler comboBox.Resize, New EventHandler(AddressOf Me.OnResize)
    End Sub

    <Description("Tritt auf, wenn der Dropdownteil des Kombinationsfelds angezeigt wird."), _
     Category("Behavior")> _
    Public Event DropDown(ByVal sender As Object, ByVal e As EventArgs)

    ' Raises the DropDown event.
    Private Sub OnDropDown(ByVal sender As Object, ByVal e As EventArgs)
        ' Raised with Me as sender, like the other relays below, while the original EventArgs are
        ' passed on unchanged.
        RaiseEvent DropDown(Me, e)
    End Sub

    <Description("Tritt auf, wenn der Dropdownteil des Kombinationsfelds geschlossen wird."), _
     Category("Behavior")> _
    Public Event DropDownClosed(ByVal sender As Object, ByVal e As EventArgs)

    ' Raises the DropDownClosed event.
    Private Sub OnDropDownClosed(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent DropDownClosed(Me, e)
    End Sub

    <Description("Tritt auf, wenn sich der Wert der DropDownStyle-Eigenschaft ändert."), _
     Category("Behavior")> _
    Public Event DropDownStyleChanged(ByVal sender As Object, ByVal e As EventArgs)

    ' Raises the DropDownStyleChanged event.
    Private Sub OnDropDownStyleChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent DropDownStyleChanged(Me, e)
    End Sub

    <Description("Tritt auf, wenn sich der Wert der SelectedIndex-Eigenschaft ändert."), _
     Category("Behavior")> _
    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

    ' Raises the SelectedIndexChanged event.
    Private Sub OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent SelectedIndexChanged(Me, e)
    End Sub

    ' Raises the SelectionChangeCommitted event.
    <Description("Tritt ein, wenn ein Element in der Dropdownliste ausgewählt und diese geschlossen wird."), _
     Category("Behavior")> _
    Public Event SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs)

    Private Sub OnSelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent SelectionChangeCommitted(Me, e)
    End Sub

    ' Raises the TextChanged event.
    Public Shadows Event TextChanged(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Shadows replaces the inherited TextChanged. This handler is bound through the WithEvents
    ''' field rather than in OnSubscribeControlEvents, and the combo's text changes reach listeners
    ''' with this item as sender.
    ''' </summary>
    Private Sub OnTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _ComboBox.TextChanged
        RaiseEvent TextChanged(Me, e)
    End Sub


#End Region

    Private Sub _ComboBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _ComboBox.VisibleChanged
        ' Reassigning Size runs the Size setter, which forces DefaultHeight again and copies the
        ' width to the combo after its visibility changes.
        Size = Size
    End Sub

#End Region

End Class
