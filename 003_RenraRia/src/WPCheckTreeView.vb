Imports System.ComponentModel

''' <summary>
''' Jede Node muss eine ImageList hinzugefügt bekommen.
''' WPCHeckTreeView hat bereits eine eingebaut, jedoch keine Checkboxen. Diese sind aber für 
''' interne Funktionen notwendig. Es werden beim Start des Programms 2 Checkboxen erzeugeund 
''' in die ImageList hinzugefügt
''' 0 = Uncheckt
''' 1 = Checked
''' </summary>
Public Class WPCheckTreeView
  Inherits TreeView

  ''' <summary>
  ''' Node type that stores its own CheckState next to the base Boolean Checked. The base Checked is
  ''' True for both Indeterminate and Checked, so code that reads only TreeNode.Checked sees an
  ''' indeterminate node as checked.
  ''' </summary>
  Public Class WPTreeNodeCheckEx
    Inherits TreeNode

    ''' <summary>
    ''' With the default CheckBox type, the picture follows _CheckState; Image keeps a caller-chosen
    ''' picture and None uses the line pictures 3 and 4.
    ''' </summary>
    Private _DisplayType As eDisplayType = eDisplayType.CheckBox
    ''' <summary>
    ''' Kept separately because base Checked cannot hold Indeterminate; the CheckState setter keeps
    ''' both in step.
    ''' </summary>
    Private _CheckState As CheckState = CheckState.Unchecked

    ''' <summary>
    ''' Unlike the other constructors, this one does not set ImageIndex to 0, so the node keeps the
    ''' base default until a state or type is assigned.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal Text As String)
      MyBase.New(Text)
      ' Picture 0 is the unchecked box built by the view's constructor, matching the default
      ' _CheckState of Unchecked.
      MyBase.ImageIndex = 0
    End Sub
    Public Sub New(ByVal Text As String, ByVal children As TreeNode())
      MyBase.New(Text, children)
      MyBase.ImageIndex = 0
    End Sub
    ''' <summary>
    ''' Stellt ein Bild dar
    ''' </summary>
    ''' <param name="Text">Der anzuzeigende Text</param>
    ''' <param name="Img">Der Index der gewünschten Image aus der ImageList. -1 bedeutet kein Bild anzeigen</param>
    Public Sub New(ByVal Text As String, ByVal Img As Integer)
      ' With -1 the node becomes type None, and the DisplayType setter then runs Update_Display,
      ' which gives it picture 3 (the horizontal line) rather than no picture. Any other value is
      ' written to all three index properties before the type is set to Image, and Update_Display
      ' leaves Image nodes unchanged.
      MyBase.New(Text)
      Select Case Img
        Case -1 'Kein Bild
          DisplayType = eDisplayType.None
        Case Else  'Bild
          MyBase.ImageIndex = Img
          Me.StateImageIndex = Img  'Damit es nicht durchsichtig ist
          Me.SelectedImageIndex = Img
          DisplayType = eDisplayType.Image
      End Select
    End Sub

    ''' <summary>
    ''' Gibt oder legt fest, ob Knoten eine Checkbox, einen Bild oder nichts habennsoll
    ''' </summary>
    Public Property DisplayType() As eDisplayType
      Get
        Return _DisplayType
      End Get
      Set(ByVal Value As eDisplayType)
        ' Reapplies the picture for the current state at once; for example, switching a Checked
        ' node from Image to CheckBox sets picture 1.
        _DisplayType = Value
        ' Image type returns here before the copies below, so an Image node's Selected and State
        ' indexes stay as the constructor set them.
        Update_Display(_CheckState)
      End Set
    End Property

    ''' <summary>
    ''' ändert das Bild der Node in Abhängigkeit von DisplayType und. Man muss das Ereignis aufrufen!!!
    ''' </summary>
    Protected Sub Update_Display(ByVal Value As CheckState)
      ' CheckBox type maps Unchecked to 0, Checked to 1 and Indeterminate to 2, which is the order
      ' the view's constructor adds the pictures.
      Select Case _DisplayType
        Case eDisplayType.CheckBox
          Select Case Value
            Case CheckState.Unchecked
              MyBase.ImageIndex = 0
            Case CheckState.Indeterminate
              MyBase.ImageIndex = 2
            Case CheckState.Checked
              MyBase.ImageIndex = 1
          End Select
        Case eDisplayType.Image
          Exit Sub
        Case Else
          ' Every type other than CheckBox and Image (that is, None) gets picture 3, the collapsed
          ' line.
          MyBase.ImageIndex = 3
      End Select
      ' Copying the index to SelectedImageIndex keeps the same picture when the node is selected.
      SelectedImageIndex = MyBase.ImageIndex
      StateImageIndex = MyBase.ImageIndex  'Damit es nicht durchsichtig ist
    End Sub

    ''' <summary>
    ''' Gibt oder legt fest, ob die Node markiert ist
    ''' </summary>
    Public Overridable Shadows Property Checked() As Boolean
      Get
        ' Indeterminate nodes report True here, because the CheckState setter sets base Checked
        ' for that state too.
        Return MyBase.Checked
      End Get
      Set(ByVal Value As Boolean)
        ' state is a constant True used only in the comparison below. The setter is declared
        ' Shadows, so it runs only when the node is used through a WPTreeNodeCheckEx reference; a
        ' TreeNode reference sets base Checked and bypasses _CheckState.
        Dim state As Boolean = True
        Select Case True
          ' Acts only when the value differs from base Checked, and goes through CheckState so the
          ' picture is updated. For example, an Indeterminate node set to True changes nothing,
          ' while setting it to False makes it Unchecked.
          Case Value <> MyBase.Checked 'Wert unterscheidet sich
            If Value = False Then 'Soll auf unchecked gestellt werden
              CheckState = CheckState.Unchecked
            ElseIf Value = state Then    'Soll auf checked gestellt werden
              CheckState = CheckState.Checked
            End If
          Case Else
        End Select
      End Set
    End Property

    ''' <summary>
    ''' Gibt oder legt den Status der Node fest.
    ''' Wird dies verwendet, muss als DisplayType die Checkbox eingestellt sein.
    ''' </summary>
    Public Property CheckState() As CheckState
      Get
        ' Holds Unchecked, Indeterminate or Checked; only the CheckState setter changes it.
        Return _CheckState
      End Get
      Set(ByVal Value As System.Windows.Forms.CheckState)
        ' Returns early only if the stored state and base Checked already agree. If base Checked
        ' was changed through a TreeNode reference, for example stored Checked with base Checked
        ' False, the same value is applied again and base Checked is brought back to True.
        If Value = _CheckState Then
          Select Case True
            Case MyBase.Checked AndAlso Value = CheckState.Checked
              Exit Property
            Case MyBase.Checked AndAlso Value = CheckState.Indeterminate
              Exit Property
            Case Not MyBase.Checked AndAlso Value = CheckState.Unchecked
              Exit Property
          End Select
        End If

        ' Base Checked becomes True for both Indeterminate and Checked, so CheckedNodes and
        ' CheckedNodesCount also count indeterminate nodes.
        Select Case Value
          Case CheckState.Unchecked
            MyBase.Checked = False
          Case CheckState.Indeterminate
            MyBase.Checked = True
          Case CheckState.Checked
            MyBase.Checked = True
        End Select

        ' The state is stored before Update_Display so that the picture and _CheckState agree
        ' afterwards.
        _CheckState = Value
        Update_Display(Value)

      End Set
    End Property

    ''' <summary>
    ''' Shadows the base ImageIndex with an empty setter, so assignments made through a
    ''' WPTreeNodeCheckEx reference are ignored. The class itself writes MyBase.ImageIndex, and the
    ''' view writes through TreeNode variables, which reach the base property.
    ''' </summary>
    Public Overloads Property ImageIndex() As Integer
      Get
        Return MyBase.ImageIndex
      End Get
      Set(ByVal Value As Integer)
      End Set
    End Property

    ''' <summary>
    ''' Only None nodes are changed: picture 3 while collapsed, picture 4 while expanded. The view
    ''' calls this after every expand and collapse of a None node.
    ''' </summary>
    Public Sub RefreshState()
      ' Used as a Select Case constant, so Not state matches a collapsed node and state matches an
      ' expanded one.
      Dim state As Boolean = True
      Select Case _DisplayType
        Case eDisplayType.None
          Select Case IsExpanded
            Case Not state  'Nicht Ausgeklappt
              MyBase.ImageIndex = 3
              SelectedImageIndex = 3  'Nicht verschiebbar Problem
              StateImageIndex = 3  'Damit es nicht durchsichtig ist
            Case state
              MyBase.ImageIndex = 4
              SelectedImageIndex = 4  'Nicht verschiebbar Problem
              StateImageIndex = 4  'Damit es nicht durchsichtig ist
          End Select

      End Select
    End Sub

    ''' <summary>
    ''' Für None wird auch hier ein Bild festgelegt und an TreeView weitergegeben
    ''' </summary>
    Public Overloads Sub Expand()
      ' Sets the expanded picture 4 before the base expand. Because this is an Overloads method,
      ' it runs only through a WPTreeNodeCheckEx reference; other expand paths get the picture
      ' from RefreshState in OnAfterExpand.
      Select Case _DisplayType
        Case eDisplayType.None
          MyBase.ImageIndex = 4
          SelectedImageIndex = 4       'Sonst wird bild des Folders gezeigt
          StateImageIndex = 4  'Damit es nicht durchsichtig ist
      End Select

      ' The base Expand is called for every display type; only the picture step depends on None.
      MyBase.Expand()
    End Sub

    Public Overloads Sub Collapse()
      ' Mirror of Expand: picture 3 is set before the base collapse, and again only through a
      ' WPTreeNodeCheckEx reference.
      Select Case _DisplayType
        Case eDisplayType.None
          MyBase.ImageIndex = 3
          SelectedImageIndex = 3       'Sonst wird bild des Folders gezeigt
          StateImageIndex = 3  'Damit es nicht durchsichtig ist
      End Select

      MyBase.Collapse()
    End Sub
  End Class

  ''' <summary>
  ''' Stellt den Typ der Checkbox oder der Node dar
  ''' None-> Es wird nur ein Bild angezeigt
  ''' CheckBox-> Es wird eine Checkbox mit aktuellem Statu angezeigt
  ''' Image-> Es wird ein angegebenes Bild angezeigt. Die Bilder müssen jedoch auch verwaltet werden.
  ''' </summary>
  Public Enum eDisplayType
    ''' <summary>
    ''' None nodes show the line pictures 3 and 4, which depend on expansion.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' CheckBox nodes show pictures 0, 1 or 2, which depend on CheckState.
    ''' </summary>
    CheckBox = 1
    ''' <summary>
    ''' Image nodes keep whatever index the constructor gave them; no method here changes it.
    ''' </summary>
    Image = 2
  End Enum

  '''<summary>Der Event für das Beginnen eines internen Checks</summary>
  Public Event StartCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs)
  '''<summary>Der Event für das Beenden eines internen Checks</summary>
  Public Event EndCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs)

  ''' <summary>
  ''' Started by OnMouseDown right after BeginUpdate when a box is clicked on a node that is not
  ''' selected. It ticks every 50 ms and calls EndUpdate only once _MouseCheckBoxAction has been
  ''' cleared by the cancelled selection.
  ''' </summary>
  Private WithEvents _Timer As New Timer() With {.Interval = 50}

  ''' <summary>
  ''' Created and filled by the constructor, and owned by this control; Dispose detaches it from the
  ''' control and then disposes it.
  ''' </summary>
  Private _oImageList As ImageList
  ''' <summary>
  ''' Holds the value of AttachMouseWheelRedirector; the setter registers or unregisters the control
  ''' only when this value changes.
  ''' </summary>
  Protected _AttachMouseWheelRedirector As Boolean = False
  ''' <summary>
  ''' Makes the cleanup in Dispose run only once, even if Dispose is called again.
  ''' </summary>
  Private _Disposed As Boolean

  Public Sub New()
    ' Sets the class's own ThreeState flag, so clicks and Space start as plain on/off toggles.
    Me.ThreeState = False
    ' The order of the Add calls below fixes the indexes used everywhere else: 0 unchecked, 1
    ' checked, 2 indeterminate, 3 horizontal line, 4 line with a downward stub.
    _oImageList = New ImageList()
    Using _oCheckBox As New CheckBox
      Dim _oImageSize As New Size(16, 16)
      Dim _oLocation As New Point(1, 1)
      ' A 13 by 13 box drawn at (1,1) covers pixels 1 to 13 of the 16 by 16 picture.
      _oCheckBox.Size = New Size(13, 13)

      _oImageList.ImageSize = _oImageSize
      ' One bitmap is reused for all five pictures; each state is drawn over it and a clone is
      ' added.
      Dim _oBitmap As New Bitmap(_oImageSize.Width, _oImageSize.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)

      ' Transparentes Bitmap einfügen 
      _oCheckBox.DrawToBitmap(_oBitmap, New Rectangle(_oLocation, _oCheckBox.Size))
      ' Becomes picture 0. The clone matters because the same bitmap is drawn over again and
      ' disposed after the last picture.
      _oImageList.Images.Add(CType(_oBitmap.Clone, Bitmap))   'Do not use the bitmap it self

      ' Checked Bitmap hinzufügen 
      _oCheckBox.Checked = True
      _oCheckBox.DrawToBitmap(_oBitmap, New Rectangle(_oLocation, _oCheckBox.Size))
      ' Picture 1, drawn after Checked is set to True.
      _oImageList.Images.Add(CType(_oBitmap.Clone, Bitmap))

      ' Indeterminate Bitmap hinzufügen 
      _oCheckBox.CheckState = CheckState.Indeterminate
      _oCheckBox.DrawToBitmap(_oBitmap, New Rectangle(_oLocation, _oCheckBox.Size))
      ' Picture 2, drawn after CheckState is set to Indeterminate.
      _oImageList.Images.Add(CType(_oBitmap.Clone, Bitmap))

      '"Lines"
      Using _oGraphics As Graphics = Graphics.FromImage(_oBitmap)
        ' Clearing to transparent removes the last check box before the line pictures are drawn.
        _oGraphics.Clear(Color.Transparent)
        Dim _oLColor As Color = LineColor
        ' Falls back to mid grey (128,128,128) when the control's LineColor reports empty.
        If _oLColor.IsEmpty Then _oLColor = Color.FromArgb(128, 128, 128)
        Using _oBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedGrid, Color.Transparent, _oLColor)
          Using _oPen As New Pen(_oBrush)
            ' A dotted line across row 8 from x 0 to 15, added next as picture 3, which None nodes
            ' show while collapsed.
            _oGraphics.DrawLine(_oPen, 0, 8, 15, 8)
          End Using
        End Using
        _oImageList.Images.Add(CType(_oBitmap.Clone, Bitmap))
        ' The hatch colours are given the other way round from the first brush.
        Using _oBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedGrid, _oLColor, Color.Transparent)
          Using _oPen As New Pen(_oBrush)
            ' Adds a short vertical stub at x 8 from y 9 to 14 under the horizontal line, which
            ' stays, so picture 4 (used for expanded None nodes) is the line plus the stub.
            _oGraphics.DrawLine(_oPen, 8, 9, 8, 14)
          End Using
        End Using
        _oImageList.Images.Add(CType(_oBitmap.Clone, Bitmap))
      End Using
      ' Only the working bitmap is disposed; the clones added to the list stay in use.
      _oBitmap.Dispose()
    End Using
    ' Every ImageIndex set by this class and its nodes refers to this list, so it must be assigned
    ' before any node is shown.
    ImageList = _oImageList
  End Sub

  ''' <summary>
  ''' Mal zum testen. Dann z.B. Maus scrollen
  ''' </summary>
  Protected Overrides Sub OnDrawNode(e As DrawTreeNodeEventArgs)
    ' Runs only in an owner-draw mode, which the ExtendedSelection setter switches on. The base
    ' call runs first and the text is then painted over it. Cases are tried in order: grayed,
    ' focused, selected, hot, marked, in the extra selection list, then default.
    MyBase.OnDrawNode(e)
    Dim _Font As Font = e.Node.NodeFont
    If _Font Is Nothing Then
      ' A node without its own font or colour uses the control's font and ForeColor.
      _Font = Me.Font
    End If
    Dim _Color As Color = e.Node.ForeColor
    If _Color.IsEmpty Then _Color = Me.ForeColor
    ' A grayed node gets the control background and gray text whatever other flags are set.
    If True = CBool((e.State And TreeNodeStates.Grayed) <> 0) Then
      Using _oBrush As New SolidBrush(BackColor)
        e.Graphics.FillRectangle(_oBrush, e.Bounds)
      End Using
      TextRenderer.DrawText(e.Graphics, e.Node.Text, _Font, e.Bounds, SystemColors.GrayText)
    Else
      Select Case True
        Case True = CBool((e.State And TreeNodeStates.Focused) <> 0)
          ' A focused node has only its text drawn in the highlight text colour; no background is
          ' filled in this case.
          TextRenderer.DrawText(e.Graphics, e.Node.Text, _Font, e.Bounds, SystemColors.HighlightText)

        Case True = CBool((e.State And TreeNodeStates.Selected) <> 0)
          ' A selected node gets a highlight fill, plus a focus rectangle if it is also hot.
          e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
          TextRenderer.DrawText(e.Graphics, e.Node.Text, _Font, e.Bounds, SystemColors.HighlightText)
          If True = CBool((e.State And TreeNodeStates.Hot) <> 0) Then
            ControlPaint.DrawFocusRectangle(e.Graphics, e.Bounds)
          End If

        Case True = CBool((e.State And TreeNodeStates.Hot) <> 0)
          ' A hot node that is in the extra selection list is drawn like a selected one with a
          ' focus rectangle; otherwise it gets a focus rectangle and normal text.
          Select Case True = _SelectedNodes.Contains(e.Node)
            Case True
              e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
              TextRenderer.DrawText(e.Graphics, e.Node.Text, _Font, e.Bounds, SystemColors.HighlightText)
              ControlPaint.DrawFocusRectangle(e.Graphics, e.Bounds)
            Case False
              ControlPaint.DrawFocusRectangle(e.Graphics, e.Bounds)
              TextRenderer.DrawText(e.Graphics, e.Node.Text, _Font, e.Bounds, _Color)
          End Select

        Case True = CBool((e.State And TreeNodeStates.Marked) <> 0)
          ' Marked nodes get a green background with yellow text.
          e.Graphics.FillRectangle(Brushes.Green, e.Bounds)
          TextRenderer.DrawText(e.Graphics, e.Node.Text, _Font, e.Bounds, Color.Yellow)
        ' This is where nodes in the extra selection list that carry none of the earlier flags are
        ' painted as selected.
        Case True = _SelectedNodes.Contains(e.Node)
          e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
          TextRenderer.DrawText(e.Graphics, e.Node.Text, _Font, e.Bounds, SystemColors.HighlightText)
        ' Covers the Default flag and a state with no flags at all. Other flag combinations match
        ' no case and keep only what the base call drew.
        Case True = CBool((e.State And TreeNodeStates.Default) <> 0), e.State = 0 'Bei Unfocused
          Using _oBrush As New SolidBrush(BackColor)
            e.Graphics.FillRectangle(_oBrush, e.Bounds)
          End Using
          TextRenderer.DrawText(e.Graphics, e.Node.Text, _Font, e.Bounds, _Color)

      End Select
    End If
  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If Not _Disposed Then
      _Disposed = True
      ' The list is removed from the control before it is disposed, so the control no longer uses
      ' a disposed list.
      ImageList = Nothing
      _oImageList.Dispose()
      _oImageList = Nothing
      _Timer.Dispose()
      _Timer = Nothing
    End If
    ' The base Dispose runs on every call, including repeated ones.
    MyBase.Dispose(disposing)
  End Sub

  ''' <summary>
  ''' Gibt oder legt fest, ob der Mauszeiger auch wirklich markiert sein muss,
  ''' oder ob auch unter dem Fenster gescrollt werden kann.
  ''' </summary>
  <DefaultValue(GetType(Boolean), "False"), Description("Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.")>
  Public Property AttachMouseWheelRedirector() As Boolean
    Get
      Return _AttachMouseWheelRedirector
    End Get
    Set(ByVal Value As Boolean)
      ' Case _AttachMouseWheelRedirector matches when the value is unchanged, so Attach and Detach
      ' are called only on a real change and never twice in a row from here.
      Select Case Value
        Case _AttachMouseWheelRedirector
        'tu nichts
        Case Else
          _AttachMouseWheelRedirector = Value
          Select Case Value
            Case True
              RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(Me)
            Case False
              RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(Me)
          End Select
      End Select
    End Set
  End Property

#Region "Selected Nodes"
  ''' <summary>Gibt oder legt fest, ob bei gedrückter Strg-Taste mehrere Knoten markiert werden können</summary>
  <Description("Legt fest, ob mehrere Knoten markiert werden können"), _
      DefaultValue(GetType(Boolean), "False")> _
  Public Property ExtendedSelection() As Boolean
    Get
      ' Read by AddSelectedNode, ClearSelection and OnBeforeSelect; when it is False the extra
      ' selection list is left alone.
      Return _ExtendedSelection
    End Get
    Set(ByVal Value As Boolean)
      _ExtendedSelection = Value
      ' Any assignment, even False, switches a Normal DrawMode to OwnerDrawText so OnDrawNode can
      ' paint the list; turning it off does not switch back.
      Select Case DrawMode
        Case TreeViewDrawMode.Normal
          DrawMode = TreeViewDrawMode.OwnerDrawText
        Case Else
      End Select
    End Set
  End Property
  ''' <summary>
  ''' Eigene Knoten
  ''' </summary>
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
  Public WriteOnly Property AddSelectedNode() As WPTreeNodeCheckEx
    Set(Node As WPTreeNodeCheckEx)
      ' Ignored unless ExtendedSelection is on; a node already in the list is not added twice. Its
      ' area is invalidated, and Update paints it at once.
      If _ExtendedSelection Then
        If False = _SelectedNodes.Contains(Node) Then
          _SelectedNodes.Add(Node)
          Redraw(Node)
        End If
        Me.Update()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Eigene Knoten einer Liste. Es müssen nicht alle verwendet werden.
  ''' </summary>
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
  Public WriteOnly Property AddSelectedNodes() As IEnumerable(Of WPTreeNodeCheckEx)
    Set(Nodes As IEnumerable(Of WPTreeNodeCheckEx))
      ' Returns at once unless ExtendedSelection is on. A Nothing sequence makes For Each throw.
      ' Duplicates are skipped, and TrimExcess shrinks the list's capacity afterwards.
      If False = _ExtendedSelection Then Exit Property
      For Each _Node As WPTreeNodeCheckEx In Nodes
        If False = _SelectedNodes.Contains(_Node) Then
          _SelectedNodes.Add(_Node)
          Redraw(_Node)
        End If
      Next
      _SelectedNodes.TrimExcess()
      Me.Update()
    End Set
  End Property
  ''' <summary>
  ''' Löscht alle aktuell markierten Knoten
  ''' </summary>
  Public Sub ClearSelection(Optional Refreshing As Boolean = True)
    ' Does nothing when ExtendedSelection is off. The old nodes are invalidated before the list is
    ' cleared so their highlight is erased. Refreshing False leaves painting to the caller, as
    ' OnBeforeSelect does, since it calls Update at the end.
    If Not _ExtendedSelection Then Exit Sub
    Redraw(_SelectedNodes)
    _SelectedNodes.Clear()
    _SelectedNodes.TrimExcess()
    If True = Refreshing Then Me.Update()
  End Sub

  Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
    ' A click on empty space (no node at the point) clears the extra selection before the base
    ' handling runs.
    If GetNodeAt(e.Location) Is Nothing Then
      Me.ClearSelection(Refreshing:=True)
    End If
    MyBase.OnMouseUp(e)
  End Sub

  ''' <summary>
  ''' Eine Liste von allen ausgewählten Knoten. Der TreeView selbst kann nur einen Knoten ausgewählt haben,
  ''' die SelectedNode ist aber ein Bestandteil dieser Liste.
  ''' </summary>
  Public ReadOnly Property SelectedNodes() As TreeNode()
    Get
      ' Removes Nothing entries from the stored list (Ctrl selection can add one), then adds the
      ' current SelectedNode if it is missing. For example, with list {A,B}: SelectedNode C gives
      ' {A,B,C}, SelectedNode A gives {A,B}, and no selection gives {A,B}. Each call returns a new
      ' array.
      Dim _Node As TreeNode = SelectedNode
      For Count As Integer = _SelectedNodes.Count - 1 To 0 Step -1
        If _SelectedNodes(Count) Is Nothing Then
          _SelectedNodes.RemoveAt(Count)
        End If
      Next
      Select Case _SelectedNodes.Contains(_Node)
        Case True
          Return _SelectedNodes.ToArray
        Case Else
          If _Node Is Nothing Then
            Return _SelectedNodes.ToArray
          End If
          With New List(Of TreeNode)
            .AddRange(_SelectedNodes)
            .Add(_Node)
            Return .ToArray
          End With
      End Select
    End Get
  End Property

#End Region

#Region "Eigene Checkbehandlung"

  ''' <summary>
  ''' True while this class changes check states itself. OnBeforeCheck then skips the base call, so
  ''' no BeforeCheck event is raised, and OnAfterCheck returns at once. The callers raise
  ''' OnAfterCheck themselves after resetting the flag.
  ''' </summary>
  Private _InternCheck As Boolean = False
  ''' <summary>
  ''' The shadowing CheckBoxes property uses this flag instead of the base one; the boxes the user
  ''' sees are the ImageList pictures.
  ''' </summary>
  Private _CheckBoxes As Boolean = False

  Protected Overridable Sub OnEndCheck(ByVal e As TreeViewEventArgs)
    ' Raised once after a click, Space or Ctrl/Shift+Space action, including any passing down or
    ' up, has finished.
    RaiseEvent EndCheck(Me, e)
  End Sub

  Protected Overridable Sub OnStartCheck(ByVal e As TreeViewEventArgs)
    ' Raised before any state is changed, so a handler sees the old state.
    RaiseEvent StartCheck(Me, e)
  End Sub


  Protected Overrides Sub OnBeforeCheck(ByVal e As TreeViewCancelEventArgs)
    ' Outside internal changes the base call raises BeforeCheck, and a handler can cancel the
    ' change through e.Cancel.
    If False = _InternCheck Then
      MyBase.OnBeforeCheck(e)
    End If
  End Sub

  Protected Overrides Sub OnAfterCheck(ByVal e As TreeViewEventArgs)
    If True = _InternCheck Then
      Return
    End If
    ' Only plain TreeNodes get their picture here; WPTreeNodeCheckEx nodes already set theirs in
    ' the CheckState setter.
    If TryCast(e.Node, WPTreeNodeCheckEx) Is Nothing Then
      ' A Boolean converts to 0 or -1, so True gives -(-1) And 1 = 1 and False gives 0 And 1 = 0,
      ' which are the checked and unchecked pictures.
      e.Node.ImageIndex = -CType(e.Node.Checked, Integer) And 1
      e.Node.StateImageIndex = e.Node.ImageIndex
      e.Node.SelectedImageIndex = e.Node.ImageIndex
    End If
    MyBase.OnAfterCheck(e)
  End Sub


  Public Shadows Property CheckBoxes() As Boolean
    Get
      Return _CheckBoxes
    End Get
    Set(ByVal Value As Boolean)
      ' An unchanged value does nothing. Otherwise the flag is stored and every node's picture is
      ' reset under SuspendLayout; ResumeLayout runs even if that fails.
      Select Case Value = _CheckBoxes
        Case True
        Case Else
          _CheckBoxes = Value
          Try
            SuspendLayout()
            SetNodesCheckBox(Nodes, Value)
          Finally
            ResumeLayout()
          End Try
      End Select
    End Set
  End Property

  ''' <summary>
  ''' Walks the tree depth-first, one recursion level per tree level. It writes ImageIndex through
  ''' TreeNode variables, so the assignment reaches the base property even for WPTreeNodeCheckEx
  ''' nodes, whose own setter ignores it.
  ''' </summary>
  Private Sub SetNodesCheckBox(ByVal Nodes As TreeNodeCollection, ByVal Value As Boolean)
    If Nodes Is Nothing Then Exit Sub
    Select Case True
      Case Value
        For Each Node As TreeNode In Nodes
          If TryCast(Node, WPTreeNodeCheckEx) IsNot Nothing Then
            With DirectCast(Node, WPTreeNodeCheckEx)

              ' When switched on, checkbox nodes get 0, 1 or 2 from their state, Image nodes keep
              ' their picture, and None nodes get -1 rather than a line picture.
              Select Case .DisplayType
                Case eDisplayType.CheckBox
                  Select Case .CheckState
                    Case CheckState.Unchecked
                      Node.ImageIndex = 0
                    Case CheckState.Indeterminate
                      Node.ImageIndex = 2
                    Case CheckState.Checked
                      Node.ImageIndex = 1
                  End Select
                Case eDisplayType.Image

                Case Else
                  Node.ImageIndex = -1
              End Select

            End With
          Else
            ' Plain nodes get 0 or 1 from Checked, using the same conversion as OnAfterCheck.
            Node.ImageIndex = -CType(Node.Checked, Integer) And 1
          End If
          If 0 < Node.Nodes.Count Then SetNodesCheckBox(Node.Nodes, Value)
        Next
      Case Else
        For Each Node As TreeNode In Nodes
          ' When switched off, every node, of any type, gets -1.
          Node.ImageIndex = -1
          If 0 < Node.Nodes.Count Then SetNodesCheckBox(Node.Nodes, Value)
        Next
    End Select
  End Sub


#End Region

#Region "Selection"
  Protected _ExtendedSelection As Boolean = False    'Mit Gedrückter Taste STRG können mehrere Knoten gewählt werden
  Protected _SelectedNodes As New List(Of TreeNode)  'Liste der Knoten, die gleichzeitig markiert sind
  Protected WithEvents _SelectTimer As Timer    'Timer für verzögertes Auswählen beim Anklicken mit STRG
  Protected _ToSelectNode As TreeNode   'Knoten, der ausgewählt werden soll
  ''' <summary>
  ''' OnBeforeSelect resets it in its Finally block, so it covers exactly one selection change.
  ''' </summary>
  Protected _SelectIntern As Boolean = False    'Wird gesetzt, wenn ein Knoten intern ausgewählt wird -> Nur dann soll eine SelectedNode ausgewählt werden
#End Region

  ''' <summary>
  ''' Set when a box is clicked on a node that is not the selected one. The next OnBeforeSelect
  ''' cancels that selection and clears the flag, so clicking a box does not move the selection, and
  ''' the _Timer waits for the flag to be cleared before ending the update.
  ''' </summary>
  Private _MouseCheckBoxAction As Boolean = False
  ''' <summary>
  ''' True between the BeginUpdate in OnMouseDown and the EndUpdate in the timer tick; it stops a
  ''' second click from starting another BeginUpdate.
  ''' </summary>
  Private _StartUpdate As Boolean = False

  Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _Timer.Tick
    ' The update stays suspended while the cancelled selection is still pending.
    If _MouseCheckBoxAction Then
      Return
    End If
    If _StartUpdate Then
      ' Ends the update started in OnMouseDown once and stops the timer until the next box click.
      EndUpdate()
      _StartUpdate = False
      _Timer.Stop()
    End If
  End Sub

  Private Sub _SelectTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _SelectTimer.Tick
    ' The timer fires only once; it is disposed here and OnBeforeSelect creates a new one on the
    ' next Ctrl click. It ticks 50 ms after the last Ctrl click, so only the most recent
    ' _ToSelectNode is handled.
    _SelectTimer.Stop()
    _SelectTimer.Dispose()
    _SelectTimer = Nothing
    If _ToSelectNode Is Nothing Then
      Return
    End If
    ' Toggles the node's membership. Removing it makes the last remaining node the SelectedNode,
    ' with _SelectIntern set so OnBeforeSelect does not treat the change as a user click; if the
    ' list is now empty, nothing stays selected.
    If _SelectedNodes.Contains(_ToSelectNode) Then
      _SelectedNodes.Remove(_ToSelectNode)
      If _SelectedNodes.Count > 0 Then
        _SelectIntern = True
        SelectedNode = _SelectedNodes(_SelectedNodes.Count - 1)
      Else
        SelectedNode = Nothing
      End If
    Else
      _SelectedNodes.Add(_ToSelectNode)
    End If
    ' The toggled node is repainted whether it was added or removed.
    Redraw(_ToSelectNode)
    _ToSelectNode = Nothing
    Me.Update()
  End Sub

  ''' <summary>
  ''' Setzt Redraw des Bereiches für die Knoten
  ''' </summary>
  Private Shadows Sub Redraw(ByVal Nodes As TreeNode)
    If Nodes Is Nothing Then
      Exit Sub
    End If
    ' The bounds are grown by 2 pixels on each side so a focus rectangle drawn at their edge is
    ' erased too.
    Invalidate(Rectangle.Inflate(Nodes.Bounds, 2, 2))
  End Sub
  ''' <summary>
  ''' Setzt Redraw des Bereiches für eine Liste von Knoten
  ''' Keine Sub aufrufen, um Speicherplatz zu sparen
  ''' </summary>
  Private Shadows Sub Redraw(ByVal Nodes As IEnumerable(Of TreeNode))
    ' Entries that are Nothing are skipped, so the list may hold them.
    For Each Node As TreeNode In Nodes
      If Node IsNot Nothing Then
        Invalidate(Rectangle.Inflate(Node.Bounds, 2, 2))
      End If
    Next
  End Sub
  Protected Overrides Sub OnBeforeSelect(e As TreeViewCancelEventArgs)
    ' Cancels the selection caused by a box click and clears the flag; the rest of the method
    ' still runs.
    If _MouseCheckBoxAction Then
      _MouseCheckBoxAction = False
      e.Cancel = True
    End If
    Try
      ' BeginUpdate sits inside the Try so the EndUpdate in Finally always pairs with it,
      ' including on the early exits below.
      BeginUpdate()
      If False = _ExtendedSelection Then Exit Sub
      ' A selection made by the Ctrl timer itself leaves the list unchanged.
      If True = _SelectIntern Then Exit Sub

      Dim _SelectedNode As TreeNode = SelectedNode 'SelectedNode wird in den toSelect verschoben.
      Dim _Nodes As TreeNode() = SelectedNodes
      ' The list only holds nodes of one Level; selecting a node at another level empties it
      ' first. For example, a list of level-1 nodes is cleared when a root node is selected.
      If _Nodes.Length > 0 AndAlso _Nodes(0).Level <> e.Node.Level Then
        ClearSelection(Refreshing:=False)
      End If

      Select Case True = CBool((Control.ModifierKeys And Keys.Control) <> 0)
        Case True
          If False = _SelectedNodes.Contains(_SelectedNode) Then
            ' The node losing the selection is kept in the list, because the TreeView itself can
            ' select only one node. It can be Nothing, which the SelectedNodes getter removes
            ' later.
            _SelectedNodes.Add(_SelectedNode)
          End If
          _ToSelectNode = e.Node    'Knoten in Timer einfügen
          ' Restarting the timer on each Ctrl click means rapid clicks replace _ToSelectNode and
          ' only the last one is handled.
          If _SelectTimer Is Nothing Then
            _SelectTimer = New Timer() With {.Interval = 50}
            _SelectTimer.Start()
          Else
            _SelectTimer.Stop()
            _SelectTimer.Start()
          End If
        Case Else
          Select Case True = CBool((Control.ModifierKeys And Keys.Shift) <> 0)
            Case True
              Dim _SelectNode As TreeNode = _SelectedNode
              ' The anchor is the first list entry, or the current SelectedNode when the list is
              ' empty. The loops below add the anchor first, so it stays first and later Shift
              ' clicks keep the same anchor.
              If _SelectedNodes.Count > 0 Then
                _SelectNode = _SelectedNodes(0)
              End If
              If _SelectNode Is Nothing Then
                If False = _SelectedNodes.Contains(e.Node) Then
                  _SelectedNodes.Add(e.Node)
                End If
                Redraw(e.Node)
              ElseIf _SelectNode.Level <> e.Node.Level Then
                ClearSelection(Refreshing:=False)
              ElseIf _SelectNode.Index < e.Node.Index Then
                Redraw(_SelectedNodes)
                _SelectedNodes.Clear()
                Do
                  _SelectedNodes.Add(_SelectNode)
                  _SelectNode = _SelectNode.NextNode
                Loop Until _SelectNode Is e.Node OrElse _SelectNode Is Nothing   'Bis zum ausgewählten Knoten
                Redraw(_SelectedNodes)
              ElseIf _SelectNode.Index > e.Node.Index Then
                Redraw(_SelectedNodes)
                _SelectedNodes.Clear()
                Do
                  _SelectedNodes.Add(_SelectNode)
                  _SelectNode = _SelectNode.PrevNode
                Loop Until _SelectNode Is e.Node OrElse _SelectNode Is Nothing   'Bis zum ausgewählten Knoten
                Redraw(_SelectedNodes)
              Else
                ' Same Index as the anchor: the clicked node's membership is toggled.
                Select Case _SelectedNodes.Contains(e.Node)
                  Case True '-> Weniger zeichnen
                    _SelectedNodes.Remove(e.Node)
                  Case Else
                    _SelectedNodes.Add(e.Node)
                End Select
                Redraw(e.Node)
              End If
            Case Else
              ' With Alt held the list is kept as it is; a plain click empties it so only one node
              ' stays selected.
              Select Case True = CBool((Control.ModifierKeys And Keys.Alt) <> 0)
                Case True
                Case Else
                  ClearSelection(Refreshing:=False)    'Kann nur einen wählen
              End Select
          End Select
      End Select
    Finally
      ' Runs on every path: it resets the internal flag, ends the update, paints the invalidated
      ' areas, and raises the base BeforeSelect even when e.Cancel was set above.
      _SelectIntern = False
      EndUpdate()
      Update()
      MyBase.OnBeforeSelect(e)
    End Try
  End Sub

  Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
    ' The horizontal adjustment runs after the base wheel handling, through a thread-pool item
    ' that waits 10 ms and then uses Invoke to return to the UI thread.
    MyBase.OnMouseWheel(e)
    ' Den Rest der Bearbeitung in einem anderen Thread ausführen - sonst könnte es zu Problemen bei TabScrollButtonWidth kommen
    Threading.ThreadPool.QueueUserWorkItem(AddressOf CallWidth, e)
  End Sub
  Private Sub CallWidth(ByVal oParameter As Object)
    Threading.Thread.Sleep(10)
    Try
      ' Invoke throws these exceptions when the control has been disposed or has no handle
      ' anymore; both are ignored, so the adjustment is just skipped.
      Invoke(New Action(Of Windows.Forms.MouseEventArgs)(AddressOf SetTabMouseScrollWidth), oParameter)
    Catch ex As ObjectDisposedException
    Catch ex As InvalidOperationException
    End Try
  End Sub
  Private Sub SetTabMouseScrollWidth(Parameter As Windows.Forms.MouseEventArgs)
    ' Width in pixels added to the left of the node bounds when checking for horizontal scrolling.
    Static _w As Integer = 34
    ' An empty tree or a zero wheel delta leaves the scroll position as it is.
    If Nodes.Count = 0 _
      OrElse Parameter.Delta = 0 Then
      Exit Sub
    End If
    Dim _Node As TreeNode = GetNodeAt(Parameter.X, Parameter.Y)
    If _Node Is Nothing Then
      ' With no node under the mouse, the top visible node is used instead.
      _Node = TopNode
    End If
    Dim _FirstTabRect As Rectangle = _Node.Bounds
    _FirstTabRect.X -= _w
    _FirstTabRect.Width += _w
    ' Each message moves the node, so Bounds are read again after every send. The loop stops once
    ' the padded X goes below 0 or no longer moves, and the second loop then moves back until it
    ' is at least 0 or no longer moves.
    While _FirstTabRect.Width + _FirstTabRect.X > DisplayRectangle.Width
      Dim _OldX As Integer = _FirstTabRect.X
      RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropBasics.SendMessage(Handle, &H114, New System.IntPtr(1), IntPtr.Zero)
      _FirstTabRect = _Node.Bounds
      _FirstTabRect.X -= _w
      _FirstTabRect.Width += _w
      If _FirstTabRect.X < 0 OrElse _FirstTabRect.X = _OldX Then Exit While
    End While
    While _FirstTabRect.X < 0
      Dim _OldX As Integer = _FirstTabRect.X
      RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropBasics.SendMessage(Handle, &H114, IntPtr.Zero, IntPtr.Zero)
      _FirstTabRect = _Node.Bounds
      _FirstTabRect.X -= _w
      _FirstTabRect.Width += _w
      If _FirstTabRect.X = _OldX Then Exit While
    End While
  End Sub
  ''' <summary>
  ''' Left button: click-to-check and clearing the extra selection. XButton1: scroll left until the
  ''' selected node shows. XButton2: jump between first and last siblings. The Exit Sub paths below
  ''' also skip MyBase.OnMouseDown.
  ''' </summary>
  Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
    Select Case True
      '__Checkbox Click loslegen__
      Case True = CBool((e.Button And MouseButtons.Left) <> 0) 'Linker Mausklick (linke Maustaste). Kuppeln von Ja/nein, um korekten Boolean zu haben
        Dim _MousedOverNode As TreeNode = GetNodeAt(e.Location)
        ' With ExtendedSelection on, a press outside any node's bounds, including in the picture
        ' area, clears the extra selection first.
        If (True = _ExtendedSelection _
            AndAlso (Nothing Is _MousedOverNode _
              OrElse False = _MousedOverNode.Bounds.Contains(e.Location))) Then
          ClearSelection()   'Nötig, da OnMouseDown von TreeView das Selektieren übernimmt, was Fehler produziert
        End If

        Dim _NodeChecked As Boolean = False
        Dim _NewState As CheckState = CheckState.Unchecked 'wird bei Checkbox nicht benötigt
        If Nothing IsNot _MousedOverNode Then
          Dim r As Rectangle = _MousedOverNode.Bounds
          Dim w As Integer = ImageList.ImageSize.Width
          Select Case True    'In welchem Bereich der Maus
            '___ Click auf Checkbox __
            Case e.Location.X > (r.X - (w + 2)) AndAlso e.Location.X < (r.X - 2)

              OnStartCheck(New TreeViewEventArgs(_MousedOverNode, TreeViewAction.ByMouse))
              ' Set before the type check, so for a WPTreeNodeCheckEx node that is not a checkbox
              ' the Exit Select still leads to the Ctrl/Shift handling and OnEndCheck, with
              ' _NewState left as Unchecked.
              _NodeChecked = True
              If TryCast(_MousedOverNode, WPTreeNodeCheckEx) IsNot Nothing Then
                With DirectCast(_MousedOverNode, WPTreeNodeCheckEx)
                  If .DisplayType <> eDisplayType.CheckBox Then Exit Select
                  ' _NewState holds the state before the toggle. ToggleNodeCheckDown and
                  ' ToggleNodeCheckUp compute the next state from it, so related nodes get the
                  ' same result as the clicked one.
                  _NewState = .CheckState
                End With
              Else
                Select Case _MousedOverNode.Checked
                  Case True   'Wenn checked -> unchecken
                    _NewState = CheckState.Checked
                  Case False  'Wenn unchecken -> checken)
                    _NewState = CheckState.Unchecked
                End Select
              End If
              ' Clicking the box of a node that is not selected freezes painting and flags the
              ' click, so the selection the base handler then starts is cancelled and redrawn only
              ' when the timer ends the update.
              If _MousedOverNode IsNot SelectedNode Then
                _MouseCheckBoxAction = True
                If False = _StartUpdate Then
                  BeginUpdate()
                  _Timer.Start()

                  _StartUpdate = True
                End If
              End If
              Dim _Args As New TreeViewCancelEventArgs(_MousedOverNode, False, TreeViewAction.ByMouse)
              OnBeforeCheck(_Args)
              ' A cancel from a BeforeCheck handler skips the toggle, but _NodeChecked is already
              ' set, so passing the change on and OnEndCheck still follow.
              If _Args.Cancel = True Then Exit Select
              Try
                ' Set around the change so the base check handling stays out of it; the Finally
                ' resets the flag even if a setter throws.
                _InternCheck = True
                ' In two-state mode every node simply flips Checked. In three-state mode
                ' WPTreeNodeCheckEx nodes cycle Unchecked, Indeterminate, Checked and back to
                ' Unchecked, while plain nodes still flip.
                Select Case _ThreeState
                  Case False
                    If TryCast(_MousedOverNode, WPTreeNodeCheckEx) IsNot Nothing Then
                      DirectCast(_MousedOverNode, WPTreeNodeCheckEx).Checked = Not CBool(_MousedOverNode.Checked)
                    Else
                      _MousedOverNode.Checked = Not CBool(_MousedOverNode.Checked)
                    End If
                  Case True
                    If TryCast(_MousedOverNode, WPTreeNodeCheckEx) Is Nothing Then
                      _MousedOverNode.Checked = Not CBool(_MousedOverNode.Checked)
                    Else
                      With DirectCast(_MousedOverNode, WPTreeNodeCheckEx)
                        Select Case .CheckState
                          Case CheckState.Unchecked
                            .CheckState = CheckState.Indeterminate
                          Case CheckState.Indeterminate
                            .CheckState = CheckState.Checked
                          Case CheckState.Checked
                            .CheckState = CheckState.Unchecked
                        End Select
                      End With
                    End If
                End Select
              Finally
                _InternCheck = False
              End Try
              ' Raised with _InternCheck False, so plain nodes get their picture and the
              ' AfterCheck event is raised.
              OnAfterCheck(New TreeViewEventArgs(_MousedOverNode, TreeViewAction.ByMouse))

          End Select

        End If

        If True = _NodeChecked Then
          '___ STRG gedrückt? _______
          Select Case True = CBool((Control.ModifierKeys And Keys.Control) <> 0)
            Case True
              Try
                BeginUpdate()
                For Each _Nodes As TreeNode In _MousedOverNode.Nodes
                  ToggleNodeCheckDown(_Nodes, _NewState, TreeViewAction.ByMouse)
                Next
              Finally
                EndUpdate()
              End Try
            Case Else
              ' ___ UMSCHALT gedrückt? _____________
              Select Case True = CBool((Control.ModifierKeys And Keys.Shift) <> 0)
                Case True
                  If TryCast(_MousedOverNode.Parent, TreeNode) IsNot Nothing Then
                    ' Shift passes the change to the parent and all ancestors above it; a root
                    ' node has no parent, so nothing is passed on.
                    ToggleNodeCheckUp(_MousedOverNode.Parent, _NewState, TreeViewAction.ByMouse)
                  End If
                Case Else
              End Select
          End Select
          OnEndCheck(New TreeViewEventArgs(_MousedOverNode, TreeViewAction.ByMouse))
        End If
        '___ Mauszurück droben gedrückt? _____________
      Case True = CBool((e.Button And MouseButtons.XButton1) <> 0)
        ' Back button: returns if the selected node is fully shown with bounds X exactly 35, and
        ' otherwise scrolls it into view and then left until its bounds minus 35 pixels start at 0
        ' or more. For example, bounds X 20 gives -15, so the loop sends another message.
        Dim _Node As TreeNode = SelectedNode
        If _Node IsNot Nothing Then
          If DisplayRectangle.Contains(_Node.Bounds) AndAlso _Node.Bounds.X = 35 Then   '34 Breit: Es ist oberster
            Exit Sub
          End If
          Select Case True = DisplayRectangle.Contains(_Node.Bounds) '=> Knoten eingeklappt?
            Case False
              _Node.EnsureVisible()
          End Select
          Dim p As Rectangle = _Node.Bounds
          p.X -= 35
          p.Width += 35

          While p.X < 0
            RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropBasics.SendMessage(Me.Handle, &H114, IntPtr.Zero, IntPtr.Zero)
            p = _Node.Bounds
            p.X -= 35
            p.Width += 35
          End While
        End If
       ' ___ Mausvor droben gedrückt? _____________
      Case True = CBool((e.Button And MouseButtons.XButton2) <> 0)
        ' Forward button: does nothing on an empty tree. With no selection it picks the last root.
        ' A selected root switches to the last root, or from the last root to the first. A child
        ' does the same among its siblings, and nothing happens if it has none.
        Select Case Nodes.Count
          Case 0
            Exit Sub  'Der Rest kann nicht funkltonieren

          Case Else
            Dim _SelectedNode As TreeNode = SelectedNode   'Bei der kann es ausgewählt werden
            Select Case _SelectedNode Is Nothing
              Case True
                SelectedNode = Nodes(Nodes.Count - 1)
                SelectedNode.EnsureVisible()
              Case Else
                Select Case _SelectedNode.Level = 0
                  Case True
                    Select Case _SelectedNode Is Nodes(Nodes.Count - 1)
                      Case True
                        SelectedNode = Nodes(0)
                      Case Else
                        SelectedNode = Nodes(Nodes.Count - 1)
                    End Select
                    SelectedNode.EnsureVisible()
                  Case Else
                    Dim _ParentNode As TreeNode = _SelectedNode.Parent
                    Select Case _ParentNode.LastNode Is _ParentNode.FirstNode
                      Case True
                        Exit Sub
                      Case Else
                        Select Case _SelectedNode Is _ParentNode.LastNode
                          Case True
                            SelectedNode = _ParentNode.FirstNode
                          Case Else
                            SelectedNode = _ParentNode.LastNode
                        End Select
                        SelectedNode.EnsureVisible()
                    End Select
                End Select
            End Select
        End Select
    End Select
    ' Left clicks reach the base here, where the TreeView starts its own selection, which
    ' OnBeforeSelect may cancel.
    MyBase.OnMouseDown(e)
  End Sub


  ''' <summary>
  ''' Eine vordefinierte Sub um die Elemente zurückzusetzen
  ''' Man sollte das CheckStateChanged Ereugnis auslösen
  ''' </summary>
  ''' <param name="Node">Der anschließend markierte Knoten</param>
  ''' <param name="State">Der neu für das Node gesetzte Status</param>
  Protected Overridable Sub ToggleNodeCheckDown(Node As TreeNode, State As CheckState, Action As TreeViewAction)
    ' State is the state before the toggle. Node and then all its descendants, depth-first, are
    ' set to the state that follows State. Only plain nodes and checkbox-type nodes change; other
    ' nodes are skipped, but their children are still visited. A cancel from a handler skips only
    ' that node.
    If Node Is Nothing Then
      Exit Sub
    End If
    If TryCast(Node, WPTreeNodeCheckEx) Is Nothing _
      OrElse DirectCast(Node, WPTreeNodeCheckEx).DisplayType = eDisplayType.CheckBox Then 'soll aktualisiert werden oder Bild gezeichnet
      Dim e As New TreeViewCancelEventArgs(Node, False, Action)
      OnBeforeCheck(e)

      Select Case e.Cancel
        Case True
        Case Else
          ' The previous flag is restored rather than set to False, so nested or outer internal
          ' changes keep their setting.
          Dim _OldIntern As Boolean = _InternCheck
          Try
            _InternCheck = True
            Select Case _ThreeState
              Case False
                ' Two-state mode: Checked or Indeterminate gives unchecked, and Unchecked gives
                ' checked.
                Select Case State
                  Case CheckState.Checked, CheckState.Indeterminate
                    If TryCast(Node, WPTreeNodeCheckEx) Is Nothing Then
                      Node.Checked = False
                    Else
                      DirectCast(Node, WPTreeNodeCheckEx).Checked = False
                    End If
                  Case CheckState.Unchecked
                    If TryCast(Node, WPTreeNodeCheckEx) Is Nothing Then
                      Node.Checked = True
                    Else
                      DirectCast(Node, WPTreeNodeCheckEx).Checked = True
                    End If
                End Select
              Case True
                If TryCast(Node, WPTreeNodeCheckEx) Is Nothing Then
                  Select Case State
                    Case CheckState.Checked, CheckState.Indeterminate
                      Node.Checked = False
                    Case Else
                      Node.Checked = True
                  End Select
                Else
                  ' Three-state mode cycles from the passed State, not from each node's own state,
                  ' so all descendants end up the same. For example, State Indeterminate makes
                  ' every checkbox descendant Checked.
                  With DirectCast(Node, WPTreeNodeCheckEx)
                    Select Case State
                      Case CheckState.Unchecked
                        .CheckState = CheckState.Indeterminate
                      Case CheckState.Indeterminate
                        .CheckState = CheckState.Checked
                      Case CheckState.Checked
                        .CheckState = CheckState.Unchecked
                    End Select
                  End With
                End If
            End Select

          Finally
            _InternCheck = _OldIntern
          End Try

          ' Raised after the flag is restored, so plain nodes get their picture and AfterCheck is
          ' raised for each changed node.
          OnAfterCheck(New TreeViewEventArgs(Node, Action))
      End Select
    End If

    For Each n As TreeNode In Node.Nodes
      ToggleNodeCheckDown(n, State, Action)
    Next
  End Sub

  ''' <summary>
  ''' Eine vordefinierte Sub um die Elemente zurückzusetzen
  ''' Man sollte das CheckStateChanged Ereugnis auslösen, da Funktion, die das benötigt steht in dieser Sub drin
  ''' </summary>
  ''' <param name="Node">Der anschließend markierte Knoten</param>
  ''' <param name="State">Der neu für das Node gesetzte Status</param>
  Protected Overridable Sub ToggleNodeCheckUp(Node As TreeNode, State As CheckState, Action As TreeViewAction)
    ' Same toggling as ToggleNodeCheckDown, but it walks upward: after handling Node it recurses
    ' into Node.Parent until the root has been handled. Mouse clicks start at the parent of the
    ' clicked node; Shift+Space starts at the node itself.
    If Node Is Nothing Then
      Exit Sub
    End If
    If TryCast(Node, WPTreeNodeCheckEx) Is Nothing _
      OrElse DirectCast(Node, WPTreeNodeCheckEx).DisplayType = eDisplayType.CheckBox Then 'soll aktualisiert werden oder Bild gezeichnet
      Dim e As New TreeViewCancelEventArgs(Node, False, Action)
      OnBeforeCheck(e)

      Select Case e.Cancel
        Case True
        Case Else
          Dim _OldIntern As Boolean = _InternCheck
          Try
            _InternCheck = True
            Select Case _ThreeState
              Case False
                Select Case State
                  Case CheckState.Checked, CheckState.Indeterminate
                    If TryCast(Node, WPTreeNodeCheckEx) Is Nothing Then
                      Node.Checked = False
                    Else
                      DirectCast(Node, WPTreeNodeCheckEx).Checked = False
                    End If
                  Case CheckState.Unchecked
                    If TryCast(Node, WPTreeNodeCheckEx) Is Nothing Then
                      Node.Checked = True
                    Else
                      DirectCast(Node, WPTreeNodeCheckEx).Checked = True
                    End If
                End Select
              Case True
                If TryCast(Node, WPTreeNodeCheckEx) Is Nothing Then
                  Select Case State
                    Case CheckState.Checked, CheckState.Indeterminate
                      Node.Checked = False
                    Case Else
                      Node.Checked = True
                  End Select
                Else
                  With DirectCast(Node, WPTreeNodeCheckEx)
                    Select Case State
                      Case CheckState.Unchecked
                        .CheckState = CheckState.Indeterminate
                      Case CheckState.Indeterminate
                        .CheckState = CheckState.Checked
                      Case CheckState.Checked
                        .CheckState = CheckState.Unchecked
                    End Select
                  End With
                End If
            End Select

          Finally
            _InternCheck = _OldIntern
          End Try

          OnAfterCheck(New TreeViewEventArgs(Node, Action))
      End Select
    End If
    ' The recursion ends when Parent is Nothing, which the check at the top catches.
    ToggleNodeCheckUp(Node.Parent, State, Action)
  End Sub

#Region "Strg AutoExpand AutoCollapse"

  ''' <summary>
  ''' Stops re-entry: each Expand call in the recursion raises OnBeforeExpand again while Ctrl is
  ''' still held. Those nested calls return at once and also skip the base call, so only the first
  ''' node raises BeforeExpand.
  ''' </summary>
  Private _DoExpandIntern As Boolean = False
  Private _DoCollapseIntern As Boolean = False
  ''' <summary>
  ''' Read by the mouse, key and toggle code to choose between on/off toggling and three-state
  ''' cycling.
  ''' </summary>
  Private _ThreeState As Boolean


  Protected Overrides Sub OnBeforeExpand(e As TreeViewCancelEventArgs)
    ' With Ctrl held, expanding one node expands its whole subtree.
    If True = CBool((Control.ModifierKeys And Keys.Control) <> 0) Then
      Select Case _DoExpandIntern
        Case True
          Exit Sub
        Case Else
          Try
            _DoExpandIntern = True
            MitStrgExpand_rekursiv(e.Node)
          Finally
            _DoExpandIntern = False
          End Try
      End Select
    End If
    MyBase.OnBeforeExpand(e)
  End Sub

  ''' <summary>
  ''' Zeigt alle markierten Knoten. Es sollten alle geöffnet werden. Rekursiv.
  ''' </summary>
  Private Sub MitStrgExpand_rekursiv(ByVal Knoten As TreeNode)
    ' The walk uses TreeNode.Expand, so the WPTreeNodeCheckEx overload does not run; OnAfterExpand
    ' sets the picture through RefreshState instead.
    Select Case Knoten.IsExpanded()
      Case False
        Knoten.Expand()
      Case True
    End Select
    For Each NName As TreeNode In Knoten.Nodes
      MitStrgExpand_rekursiv(NName)
    Next
  End Sub

  Protected Overrides Sub OnBeforeCollapse(e As TreeViewCancelEventArgs)
    ' With Ctrl held, collapsing one node collapses every node below it, with the same re-entry
    ' guard as expanding.
    If True = CBool((Control.ModifierKeys And Keys.Control) <> 0) Then
      Select Case _DoCollapseIntern
        Case True
          Exit Sub
        Case Else
          Try
            _DoCollapseIntern = True
            MitStrgCollapse_rekursiv(e.Node)
          Finally
            _DoCollapseIntern = False
          End Try
      End Select
    End If
    MyBase.OnBeforeCollapse(e)
  End Sub

  ''' <summary>
  ''' Versteckt alle markierten Knoten. Es sollten alle geschlossen werden.
  ''' </summary>
  Private Sub MitStrgCollapse_rekursiv(ByVal Knoten As TreeNode)
    Select Case Knoten.IsExpanded
      Case True
        ' Uses TreeNode.Collapse; picture 3 for None nodes comes from OnAfterCollapse.
        Knoten.Collapse()
      Case False
    End Select
    For Each NName As TreeNode In Knoten.Nodes
      MitStrgCollapse_rekursiv(NName)
    Next
  End Sub

  Protected Overrides Sub OnAfterExpand(e As TreeViewEventArgs)
    ' Only None nodes need this; their line picture follows the new expanded state.
    If TryCast(e.Node, WPTreeNodeCheckEx) IsNot Nothing Then 'soll aktualisiert werden oder Bild gezeichnet
      With DirectCast(e.Node, WPTreeNodeCheckEx)
        Select Case .DisplayType
          Case eDisplayType.None
            .RefreshState()
        End Select
      End With
    End If
    MyBase.OnAfterExpand(e)
  End Sub

  Protected Overrides Sub OnAfterCollapse(e As TreeViewEventArgs)
    ' Gives collapsed None nodes picture 3.
    If TryCast(e.Node, WPTreeNodeCheckEx) IsNot Nothing Then 'soll aktualisiert werden oder Bild gezeichnet
      With DirectCast(e.Node, WPTreeNodeCheckEx)
        Select Case .DisplayType
          Case eDisplayType.None
            .RefreshState()
        End Select
      End With
    End If
    MyBase.OnAfterCollapse(e)
  End Sub
#End Region

  ''' <summary>
  ''' Leertaste für Checken und Alt + Pfeiltasten, Pos1 und Ende für navigieren.
  ''' Mit Strg bzw. Umschalt + Leertaste werden die Unterknoten bzw. die übergeordneten Knoten mit gecheckt.
  ''' </summary>
  Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
    ' A constant True used only to compare against Checked.
    Const _Checked As Boolean = True
    Select Case e.KeyData
      ' Alt+Up and Alt+Down move to the previous or next sibling and stay put at the edges. With
      ' nothing selected, Up picks the first root and Down the last root. On an empty tree the
      ' method returns before the base call.
      Case Keys.Alt Or Keys.Up
        Select Case Nodes.Count
          Case 0
            Exit Sub
          Case Else
            Dim _Node As TreeNode = SelectedNode
            If _Node Is Nothing Then
              SelectedNode = Nodes(0)
              SelectedNode.EnsureVisible()
            ElseIf _Node.PrevNode IsNot Nothing Then
              SelectedNode = _Node.PrevNode
              SelectedNode.EnsureVisible()
            End If
            e.SuppressKeyPress = True
        End Select
      Case Keys.Alt Or Keys.Down
        Select Case Nodes.Count
          Case 0
            Exit Sub
          Case Else
            Dim _Node As TreeNode = SelectedNode
            If _Node Is Nothing Then
              SelectedNode = Nodes(Nodes.Count - 1)
              SelectedNode.EnsureVisible()
            ElseIf _Node.NextNode IsNot Nothing Then
              SelectedNode = _Node.NextNode
              SelectedNode.EnsureVisible()
            End If
            e.SuppressKeyPress = True
        End Select

      ' Alt+End and Alt+Home jump to the last or first sibling, or to the last or first root when
      ' nothing is selected or the node is a root.
      Case Keys.Alt Or Keys.End
        e.Handled = True
        Select Case Nodes.Count
          Case 0
            Exit Sub
          Case Else
            Dim _Node As TreeNode = SelectedNode
            If _Node Is Nothing OrElse _Node.Parent Is Nothing Then
              SelectedNode = Nodes(Nodes.Count - 1)
            Else
              SelectedNode = _Node.Parent.LastNode
            End If
            SelectedNode.EnsureVisible()
        End Select
      Case Keys.Alt Or Keys.Home
        e.Handled = True
        Select Case Nodes.Count
          Case 0
            Exit Sub
          Case Else
            Dim _Node As TreeNode = SelectedNode
            If _Node Is Nothing OrElse _Node.Parent Is Nothing Then
              SelectedNode = Nodes(0)
            Else
              SelectedNode = _Node.Parent.FirstNode
            End If
            SelectedNode.EnsureVisible()
        End Select
      ' Space toggles the selected node. StartCheck and EndCheck are raised for every
      ' WPTreeNodeCheckEx node, but only checkbox-type ones change.
      Case Keys.Space
        Try
          Dim t As TreeNode = SelectedNode
          If t IsNot Nothing Then
            If TypeOf t Is WPTreeNodeCheckEx Then
              OnStartCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              With DirectCast(SelectedNode, WPTreeNodeCheckEx)
                Select Case .DisplayType
                  Case eDisplayType.CheckBox
                    Select Case _ThreeState
                      Case False
                        ' This is Not .Checked, so in two-state mode an Indeterminate node (base
                        ' Checked True) becomes Unchecked. It runs through the node's Checked
                        ' setter and then CheckState, which update the picture.
                        .Checked = Not CBool(.Checked = _Checked)
                      Case Else
                        Select Case .CheckState
                          Case CheckState.Unchecked
                            .CheckState = CheckState.Indeterminate
                          Case CheckState.Indeterminate
                            .CheckState = CheckState.Checked
                          Case CheckState.Checked
                            .CheckState = CheckState.Unchecked
                        End Select

                    End Select
                End Select
              End With
              OnEndCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
            Else
              OnStartCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              ' A plain node is flipped with _InternCheck False, so OnAfterCheck runs normally and
              ' sets picture 0 or 1.
              t.Checked = Not CBool((t.Checked = _Checked))
              OnEndCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
            End If
          End If
        Finally
          e.SuppressKeyPress = True
        End Try
      ' Ctrl+Space passes the node's current state, so ToggleNodeCheckDown changes the node itself
      ' and all its descendants to the next state. For example, an unchecked node and all its
      ' plain and checkbox descendants become checked in two-state mode.
      Case Keys.Control Or Keys.Space
        Try
          Dim t As TreeNode = SelectedNode
          If t IsNot Nothing Then
            If TypeOf t Is WPTreeNodeCheckEx Then
              OnStartCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              Try
                BeginUpdate()
                ToggleNodeCheckDown(Node:=t,
                                    State:=DirectCast(t, WPTreeNodeCheckEx).CheckState,
                                    Action:=TreeViewAction.ByKeyboard)
              Finally
                EndUpdate()
                OnEndCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              End Try
            Else
              OnStartCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              ' A plain node's Checked becomes Checked or Unchecked; Indeterminate never occurs
              ' here.
              Dim Value As CheckState = CheckState.Checked
              Select Case t.Checked
                Case True

                Case Else
                  Value = CheckState.Unchecked
              End Select
              Try
                BeginUpdate()
                ToggleNodeCheckDown(Node:=t,
                                    State:=Value,
                                    Action:=TreeViewAction.ByKeyboard)
              Finally
                EndUpdate()
                OnEndCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              End Try
            End If
          End If
        Finally
          e.SuppressKeyPress = True
        End Try
      ' Shift+Space does the same but changes the node and every ancestor up to the root through
      ' ToggleNodeCheckUp.
      Case Keys.Shift Or Keys.Space
        Try
          Dim t As TreeNode = SelectedNode
          If t IsNot Nothing Then
            If TypeOf t Is WPTreeNodeCheckEx Then
              OnStartCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              Try
                BeginUpdate()
                ToggleNodeCheckUp(Node:=t,
                                  State:=DirectCast(t, WPTreeNodeCheckEx).CheckState,
                                  Action:=TreeViewAction.ByKeyboard)
              Finally
                EndUpdate()
                OnEndCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              End Try
            Else
              OnStartCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              Dim Value As CheckState = CheckState.Checked
              Select Case t.Checked
                Case True

                Case Else
                  Value = CheckState.Unchecked
              End Select
              Try
                BeginUpdate()
                ToggleNodeCheckUp(Node:=t,
                                  State:=Value,
                                  Action:=TreeViewAction.ByKeyboard)
              Finally
                EndUpdate()
                OnEndCheck(New TreeViewEventArgs(t, TreeViewAction.ByKeyboard))
              End Try
            End If
          End If
        Finally
          e.SuppressKeyPress = True
        End Try


    End Select

    ' Reached for every key, including the handled ones; only the empty-tree exits above skip it.
    MyBase.OnKeyDown(e)
  End Sub

  Public Property ThreeState() As Boolean
    Get
      Return _ThreeState
    End Get
    Set(ByVal Value As Boolean)
      ' Changes only how later toggles cycle; existing Indeterminate states are left as they are.
      _ThreeState = Value
    End Set
  End Property


  ''' <summary>
  ''' Pre-order walk of the whole tree that collects every node whose base Checked is True, which
  ''' includes indeterminate WPTreeNodeCheckEx nodes. A new list is returned on each call.
  ''' </summary>
  Public Function CheckedNodes() As List(Of TreeNode)
    Dim li As New List(Of TreeNode)
    RekursivWriteCheckedNodes(Nodes, li)
    Return li
  End Function

  Private Sub RekursivWriteCheckedNodes(ByVal Collection As TreeNodeCollection, ByVal l As List(Of TreeNode))
    For Each node As TreeNode In Collection
      If node.Checked Then
        l.Add(node)
      End If
      RekursivWriteCheckedNodes(node.Nodes, l)
    Next
  End Sub

  ''' <summary>
  ''' Counts with the same rule and order as CheckedNodes without building a list; the counter is
  ''' passed ByRef through the recursion.
  ''' </summary>
  Public Function CheckedNodesCount() As Integer
    Dim i As Integer = 0
    RekursivWriteCheckedNodesCount(Nodes, i)
    Return i
  End Function

  Private Sub RekursivWriteCheckedNodesCount(ByVal Collection As TreeNodeCollection, ByRef i As Integer)
    For Each node As TreeNode In Collection
      If node.Checked Then
        i = i + 1
      End If
      RekursivWriteCheckedNodesCount(node.Nodes, i)
    Next
  End Sub

End Class
