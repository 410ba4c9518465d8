Imports System.Text

Public Class IPTCSubjectCode
  Inherits BaseWorks

#Region "Controls"
  Private WithEvents _ListBox As VelmeLix
  Private WithEvents _TreeView As WPCheckTreeView
  Private WithEvents _btnDelete As Button
#End Region ' Controls

  ''' <summary>
  ''' Read-/write flag for the subject codes to a granted WPImage-file
  ''' </summary>
  ''' <remarks>
  ''' Standardwert ist "True".
  ''' </remarks>
  Private mv_bSaveAble As Boolean = True

  ''' <summary>
  ''' Flag ob Zeichnen unterdrückt werden soll
  ''' </summary>
  Private mv_DrawUpdate As Boolean = False
  ''' <summary>
  ''' Besagt ob der Schlüssel bereits gedrückt
  ''' </summary>
  Private mv_bKeyPress As Boolean = False
  ''' <summary>
  ''' Name- und Pfad- Datenspeicher für die Daten
  ''' </summary>
  Private _DataFile As String = "" ' String.Empty

  ''' <summary>
  ''' Konstruktor
  ''' </summary>
  Public Sub New(ByVal vObject As VelmeLix, ByVal vTree As WPCheckTreeView, ByVal vDelete As Button, ByVal vCheckBox As CheckBox)
    ' ROHDATEN EINLESSEN
    _ListBox = vObject
    _TreeView = vTree
    _btnDelete = vDelete
    ' EIGENSCHAFTEN ZUWEISEN
    mv_ControlName = _ListBox.Name
    mv_Name = _ListBox.Name
    mv_CheckBox = vCheckBox
  End Sub

  ''' <summary>
  ''' Data definition file
  ''' </summary>
  Public ReadOnly Property DataFile As String
    Get
      Return _DataFile
    End Get
  End Property ' DataFile() As String

#Region "Alternative <-> IPTC"
  ''' <summary>
  ''' Gönnt eine Zuordnung um der NodeBox neues Zeugs zuzuordnen anstatt X:Y.Y
  ''' </summary>
  ''' <param name="vCode">Code der zugeordnet werden soll</param>
  ''' <returns>Zugeordneter Wert</returns>
  Private Function mf_GetValue(ByVal vCode As String) As String
    Dim aNode = _TreeView.Nodes.Find(vCode, True)
    If aNode.Length > 0 Then
      Return aNode(0).Text
    End If
    Return vCode
  End Function ' GetValue(vCode as String) As String

#End Region ' Alternative <-> IPTC

#Region "LoadFromIPTC - Funktion"
  Public Overrides Sub LoadFromIPTC(Optional ByVal bReload As Boolean = True)
    If Not bReload AndAlso mv_Dirty Then Exit Sub

    ' Own flag for loading
    Dim mIsPriority As Boolean = False
    ' We layout this output (BeginUpdate or pause drawing)
    Dim aCtl = _ListBox
    Try
      mv_bInternWorks = True
      aCtl.SuspendLayout()
      aCtl.BeginUpdate()
      ' Remove and define in the clear list
      aCtl.Clear()
      ' Add all codes to the list
      For Each aTag As IPTCTag In mv_IPTCTags
        Dim aValue As String = CType(aTag.Value, Binary).getASCIIZ(0, 0)
        If String.IsNullOrEmpty(aValue) Then Continue For
        Dim vSplit = aValue.Split(New Char() {":"c})
        Dim iResult As Integer = 0
        Const bIsOk As Boolean = True
        Dim vItem As SubjectCodeItem
        ' Default code "Type ; Subject", only by digits
        If (vSplit.Length = 2 AndAlso Int32.TryParse(vSplit(1), iResult)) = bIsOk Then
          vItem = New SubjectCodeItem
          vItem.Code = vSplit(0) & _Resources(13) & vSplit(1)
          vItem.Data = aValue
          vItem.Value = mf_GetValue(vSplit(0) & _Resources(13) & vSplit(1))
        ElseIf (vSplit.Length > 2 AndAlso Int32.TryParse(vSplit(1), iResult)) = bIsOk Then
          ' Gehe davon aus es handelt sich um die Abwicklung der 2. Spalte
          Dim sOutput As String = mf_GetValue(vSplit(0) & _Resources(13) & vSplit(1))
          ' Doppeltes abfangen
          If Not sOutput.Equals(vSplit(vSplit.GetUpperBound(0)), StringComparison.OrdinalIgnoreCase) Then
            sOutput = sOutput & _Resources(14) & vSplit(vSplit.GetUpperBound(0)) & _Resources(15)
          End If
          ' Hinzufügen des Elementes
          vItem = New SubjectCodeItem
          vItem.Code = vSplit(0) & _Resources(13) & vSplit(1)
          vItem.Data = aValue
          vItem.Value = sOutput
        Else
          vItem = New SubjectCodeItem
          vItem.Code = String.Empty
          vItem.Data = aValue
          vItem.Value = vSplit(vSplit.GetUpperBound(0))
        End If
        If TypeOf aTag Is IPTCImportTag Then
          mIsPriority = True
          vItem.ForeColor = Color.Black
          vItem.BackColor = Color.MediumAquamarine
          vItem.SelectedBackColor = Color.DarkCyan
          vItem.SelectedForeColor = Color.White
        End If
        aCtl.Items.Add(vItem)
      Next
      ' TreeView beschäftigen
      Dim aTCtl = _TreeView
      Try
        aTCtl.SuspendLayout()
        aTCtl.BeginUpdate()
        aTCtl.CollapseAll()
        mf_FlushTreeCheckings(_TreeView, False)
        ' Nodes aktivieren
        For Each Item As SubjectCodeItem In _ListBox.Items
          Dim aNodes = aTCtl.Nodes.Find(Item.Code, True)
          For Each _Node As TreeNode In aNodes
            Dim aCNode = TryCast(_Node, WPCheckTreeView.WPTreeNodeCheckEx)
            If aCNode Is Nothing Then
              _Node.Checked = True
            Else
              aCNode.Checked = True
            End If
            _Node.EnsureVisible()
          Next
        Next
      Finally
        aTCtl.EndUpdate()
        aTCtl.ResumeLayout()
      End Try
      aTCtl = Nothing ' End
    Catch
      ' Eigentliche Sache ist die Verarbeitung von "BeginUpdate" und "EndUpdate" bei "Finally"
      ' Erste Priorität hat die Ausgabe, andere Dinge ignorieren
    Finally
      aCtl.EndUpdate()
      ' Wieder vorbereitet und Eingriff A neu starten
      aCtl.ResumeLayout()
      If mv_Dirty Then
        Dirty = False
      End If
      mv_bInternWorks = False
    End Try ' End of default code
    ' Clear Variables at least
    aCtl = Nothing
  End Sub ' LoadFromIPTC

#End Region ' LoadFromIPTC - Funktion

#Region "ReadFromDialog"
  Public Overrides Sub ReadFromDialog()
    ReDim mv_DialogValue(_ListBox.Items.Count - 1)
    Dim anIndex As Integer
    Dim aCtl = _ListBox
    ' Read the contents of the dialog and save in the instance
    If _ListBox.Items.Count > 0 Then
      For anIndex = 0 To mv_DialogValue.GetUpperBound(0)
        Dim vItem = CType(aCtl.Items(anIndex), SubjectCodeItem)
        mv_DialogValue(anIndex) = vItem.Data
        vItem = Nothing ' for the garbage collector
      Next ' for all items from the listbox
    End If
    aCtl = Nothing
    MyBase.ReadFromDialog()
  End Sub ' ReadFromDialog

#End Region ' ReadFromDialog

#Region "Save IPTC"
  Public Overrides Sub SaveToIPTC()
    ReadFromDialog()
    For Each Item As SubjectCodeItem In _ListBox.Items
      Item.Bold = False
    Next
    MyBase.SaveToIPTC()
  End Sub ' SaveToIPTC

#End Region ' SaveToIPTC

#Region "SetValues"
  Public Overrides Sub SetValues(ByVal aValueSet As String(), Optional ByVal bForceCopy As Boolean = False)
    If bForceCopy AndAlso Not mv_CheckBox.Checked Then Exit Sub
    Dim aCtl = _ListBox
    Try
      ' Autosave aktivieren
      Dirty = True
      ' Intern Arbeitet aktivieren
      mv_bInternWorks = True
      aCtl.SuspendLayout()
      aCtl.BeginUpdate()
      ' Berieche auflisten
      aCtl.Clear()
      For Each subjectCode As String In aValueSet
        If String.IsNullOrEmpty(subjectCode) Then Continue For
        Dim vSplit = subjectCode.Split(New Char() {":"c})
        Dim iResult As Integer = 0
        ' Default code "Type ; Subject", only by digits
        If vSplit.Length > 1 AndAlso Int32.TryParse(vSplit(1), iResult) Then
          Dim vItem As New SubjectCodeItem
          vItem.Code = vSplit(0) & _Resources(13) & vSplit(1)
          vItem.Data = subjectCode
          vItem.Value = vSplit(vSplit.GetUpperBound(0))
          vItem.Bold = True
          aCtl.Items.Add(vItem)
          Continue For
        End If
        Dim aItem As New SubjectCodeItem
        aItem.Code = String.Empty
        aItem.Data = subjectCode
        aItem.Value = vSplit(vSplit.GetUpperBound(0))
        aItem.Bold = True
        aCtl.Items.Add(aItem)
      Next
    Catch
    Finally
      aCtl.EndUpdate()
      ' Intern Arbeitet wieder deaktivieren
      aCtl.ResumeLayout()
      mv_bInternWorks = False
    End Try ' end of default code
    ' dummy .. for garbage collector
    aCtl = Nothing
  End Sub

#End Region ' SetValues

#Region "Clear"
  ''' <summary>
  ''' LösungsFunktion
  ''' </summary>
  Public Overrides Sub Clear()
    mv_bInternWorks = True
    MyBase.Clear()
    Try
      Dim aCtl = _ListBox
      ' vorbereitung
      Try
        aCtl.Clear()
      Catch exp As ArgumentOutOfRangeException
      Catch exp As ArgumentNullException
      End Try
      aCtl = Nothing
      If mv_Dirty Then
        Dirty = False
      End If
      mv_bInternWorks = False
    Catch
    End Try
  End Sub

#End Region ' Clear

  ''' <summary>
  ''' Deselects the ListItem (Selection)
  ''' </summary>
  Public Overrides Sub ClearSelection()
    Try
      With _ListBox
        .SelectedIndex = -1
      End With
    Catch exp As Exception
    End Try
  End Sub ' ClearSelection() 

  ''' <summary>
  ''' Fertige eine Methode für das Dirty Bit an, damit kein globales geflackere ensteht
  ''' </summary>
  Public Overrides Property Dirty() As Boolean
    Get
      Return mv_Dirty
    End Get
    Set(ByVal value As Boolean)
      If mv_Dirty = value Then Exit Property
      MyBase.Dirty = value
      Dim anItem As SubjectCodeItem
      Dim aCtl = _ListBox
      With aCtl
        Try
          ' Fange die Zeichnungsarbeit ab, damit es weniger flackert
          .SuspendLayout()
          ' Pausiere die Updatemethode und arbeite
          .BeginUpdate()
          For Each anItem In aCtl.Items
            anItem.Bold = True
          Next
          ' Setze das zuletzt gestzte Bit neu, falls es gelöscht werden wollte
          aCtl.Dirty = value
        Finally
          ' Nachbehandlung
          .EndUpdate()
          .ResumeLayout()
        End Try
      End With
      ' obligatorisch
      aCtl = Nothing
    End Set
  End Property ' Dirty() As Boolean

#Region "Autosave Feature"
  ''' <summary>
  ''' Read-/write flag for the subject codes to a granted WPImage-file
  ''' </summary>
  Public Property SaveAble As Boolean
    Get
      Return mv_bSaveAble
    End Get
    Set(ByVal value As Boolean)
      mv_bSaveAble = value
    End Set
  End Property ' SaveAble() As Boolean

  Public Overrides Sub Load(iniFile As INI.Section)
    If Not mv_bSaveAble Then Exit Sub
    Dim defaultValue As String = AppFunctions.PropertyPath() & System.IO.Path.DirectorySeparatorChar & _Resources(16)
    Dim iniValues = (iniFile.KeyExt(_ListBox.Name, defaultValue) & _Resources(17)).Split(_Resources(18).ToCharArray, StringSplitOptions.RemoveEmptyEntries)
    If Not String.IsNullOrEmpty(iniValues(0)) AndAlso System.IO.File.Exists(iniValues(0)) Then
      _DataFile = iniValues(0)
      LoadNodes()
    Else
      iniValues = defaultValue.Split(_Resources(19).ToCharArray, StringSplitOptions.RemoveEmptyEntries)
      If System.IO.File.Exists(iniValues(0)) Then
        _DataFile = iniValues(0)
        LoadNodes()
      End If
    End If
  End Sub ' Load(ByVal iniFile As INI.Section)

  ''' <summary>
  ''' Template füllen für die Dialog-TreeBox-Einheit
  ''' </summary>
  Private Sub LoadNodes()
    Try
      _TreeView.SuspendLayout()
      _TreeView.BeginUpdate()
      _TreeView.Nodes.Clear()
      If String.IsNullOrEmpty(_DataFile) Then Exit Sub
      Dim iniFile As New INI.FileBase(_DataFile)
      Dim treeRoots = CType(iniFile.Sections(VariantType.Array Or VariantType.Object), INI.Section())
      For Each iniRoot As INI.Section In treeRoots
        If Not iniRoot.KeyExt(_Resources(20), "").Equals("", StringComparison.OrdinalIgnoreCase) Then
          Continue For
        End If
        ' Make new parent node
        Dim strKey = iniRoot.KeyExt("", iniRoot.Name) & _Resources(21)
        If strKey.Length = 1 Then strKey = iniRoot.Name & _Resources(21)
        Dim strImageFile = iniRoot.KeyExt(_Resources(22), "")
        Dim idxImage = -1 ' simply set default only like this
        If Not String.IsNullOrEmpty(strImageFile) Then
          strImageFile = iniFile.NormPath(strImageFile)
          If Not System.IO.File.Exists(strImageFile) Then
            strImageFile = AppFunctions.PropertyPath() & System.IO.Path.DirectorySeparatorChar & System.IO.Path.GetFileName(strImageFile)
          End If
          ' Try to create one... Which is not able to be solved then the rest would be weird
          If System.IO.File.Exists(strImageFile) Then
            Dim aImage As Image
            Try
              aImage = Image.FromFile(strImageFile)
              If aImage IsNot Nothing Then
                With _TreeView.ImageList.Images
                  .Add(iniRoot.Name, aImage)
                  idxImage = .Count - 1
                End With
              End If
            Catch
              ' Do not stop the Processing
            End Try
          End If
        End If
        Dim aTNode As WPCheckTreeView.WPTreeNodeCheckEx
        If idxImage = -1 Then
          aTNode = New WPCheckTreeView.WPTreeNodeCheckEx(iniRoot.Name)
          aTNode.DisplayType = WPCheckTreeView.eDisplayType.None
        Else
          aTNode = New WPCheckTreeView.WPTreeNodeCheckEx(iniRoot.Name, idxImage)
        End If
        aTNode.ToolTipText = _Resources(10) & _Resources(24) & iniRoot.KeyExt("", _Resources(11))

        ' Root levels can be added immediately on the first level (keys)
        Const maxNodes As Integer = 17
        Dim aroot = iniRoot.Keys()

        ' Make all nodes and allocation
        ' Output do both parent and child nodes
        Dim coll As New List(Of TreeNode) With {.Capacity = maxNodes}
        For Each key As INI.Key In aroot

          If key.IsEmpty Then Continue For
          ' Only defined keys will be retrieved
          If key.Name.Length < 8 Then Continue For
          Dim iResult As Integer
          If Not Integer.TryParse(key.Name.Substring(0, 2), iResult) Then Continue For

          ' Now we will prepare the node and are already beginning with an example we take the root node of the control and determine if we can yet parent
          While iResult >= coll.Count
            Dim aParentNode As New WPCheckTreeView.WPTreeNodeCheckEx
            aParentNode.Text = (coll.Count).ToString("00") & _Resources(26)
            aParentNode.Name = strKey & aParentNode.Text
            aParentNode.ToolTipText = _Resources(12)
            aParentNode.DisplayType = WPCheckTreeView.eDisplayType.None
            coll.Add(aParentNode)
          End While

          ' Jetzt kann das Kind als Knoten hinzugefügt werden...
          Const bIsParentNode As Boolean = True
          If key.Name.EndsWith(_Resources(28)) = bIsParentNode Then
            With CType(coll(iResult), WPCheckTreeView.WPTreeNodeCheckEx)
              .Name = strKey & key.Name
              .Text = key.Value
              .ToolTipText = key.Comment
              .DisplayType = WPCheckTreeView.eDisplayType.CheckBox
            End With
            Continue For
          ElseIf key.Name.EndsWith(_Resources(29)) = bIsParentNode Then ' Parent only
            Dim primItem = coll(iResult)
            Dim aSubNode As New TreeNode With {
            .Name = strKey & key.Name,
            .Text = key.Value,
            .ToolTipText = key.Comment
            }
            Dim iTagResult As Integer
            If Integer.TryParse(key.Name.Substring(2, 3), iTagResult) Then
              aSubNode.Tag = iTagResult
            Else
              aSubNode.Tag = -1
            End If
            coll(iResult).Nodes.Add(aSubNode)
            primItem = Nothing
            Continue For
          Else ' Leider ein wenig aufwändig, das Child zu finden
            Dim parentNode As TreeNode = Nothing
            Dim subnodeTag As Integer
            If Not Integer.TryParse(key.Name.Substring(2, 3), subnodeTag) Then Continue For
            For Each eNode As TreeNode In coll(iResult).Nodes
              If CInt(eNode.Tag) = subnodeTag Then
                parentNode = eNode
                Exit For
              End If
            Next
            If parentNode Is Nothing Then
              parentNode = New WPCheckTreeView.WPTreeNodeCheckEx With {
                .DisplayType = WPCheckTreeView.eDisplayType.None
              }
              With parentNode
                .Name = strKey & iResult.ToString("00") & subnodeTag.ToString("000") & _Resources(30)
                .Text = _Resources(13)
                .Tag = subnodeTag
              End With
              coll(iResult).Nodes.Add(parentNode)
            End If
            Dim aChildNode As New TreeNode With {
            .Name = strKey & key.Name,
            .Text = key.Value,
            .ToolTipText = key.Comment
            }
            parentNode.Nodes.Add(aChildNode)
          End If
        Next ' End of the unpacking process
        aTNode.Nodes.AddRange(coll.ToArray())
        _TreeView.Nodes.Add(aTNode)
        RenraRia.Dialog.Routinen.TreeView.Basic.SortByText(aTNode, True, RenraRia.Enums.SortDirection.Asc)
      Next
    Finally
      _TreeView.EndUpdate()
      _TreeView.ResumeLayout()
    End Try
  End Sub

#End Region ' Load

#Region "Save"
  ''' <summary>
  ''' SubjectCode speichern
  ''' </summary>
  ''' <param name="iniFile">Ini File als Rückartwert für die Routine</param>
  Public Overrides Sub Save(ByVal iniFile As INI.Section)
    If Not mv_bSaveAble OrElse _ListBox Is Nothing OrElse String.IsNullOrEmpty(_DataFile) Then Exit Sub
    ' Save IPTC File
    iniFile.Key(_ListBox.Name) = _DataFile
  End Sub ' Save(ByVal iniFile As INI.Section)

#End Region ' Save

  ''' <summary>
  ''' Nachbearbeitung
  ''' </summary>
  ''' <param name="iptcFile">IPTC-Datei</param>
  ''' <param name="values">Werte</param>
  Protected Overrides Sub PostProcessing(ByVal iptcFile As IPTC, ByVal values As String())
    If values Is Nothing OrElse values.Length = 0 Then
      iptcFile.TagDelete(IPTCRecord.Application, 135)
    Else
      iptcFile.TagAdd(IPTCRecord.Application, 135, _Resources(32))
    End If
  End Sub

#Region "Update Funktionen"
  ''' <summary>
  ''' Startzeichnen
  ''' </summary>
  Public Overrides Sub BeginUpdate()
    If mv_DrawUpdate Then Exit Sub
    With _ListBox
      .SuspendLayout()
      mv_DrawUpdate = True
    End With
  End Sub ' BeginUpdate()

  ''' <summary>
  ''' Endzeichnen
  ''' </summary>
  Public Overrides Sub EndUpdate()
    If Not mv_DrawUpdate Then Exit Sub
    With _ListBox
      .ResumeLayout()
      mv_DrawUpdate = False
    End With
  End Sub ' EndUpdate()

#End Region ' Update Funktionen

#Region "Untercontrole Funktionen"
  ''' <summary>
  ''' Flusht die Checkmarks aus dem Überfallcontrol.
  ''' </summary>
  ''' <param name="vObj">Steuerelement indem es geschrieben werden soll. Ist immer vom Typ TreeView oder ListBox.</param>
  ''' <param name="vLayoutCheck">beginnt das Updaten oder soll es hier passieren.</param>
  ''' <remarks>
  ''' Es handelt sich um das Alternativcontrol, die Nodebox zu leeren 
  ''' </remarks>
  Private Sub mf_FlushTreeCheckings(ByVal vObj As TreeView, Optional ByVal vLayoutCheck As Boolean = True)
    With vObj
      Try
        If vLayoutCheck Then
          .SuspendLayout()
          .BeginUpdate()
        End If
        mf_UnCheckNodes(.Nodes)
      Finally
        If vLayoutCheck Then
          .EndUpdate()
          .ResumeLayout()
        End If
      End Try
    End With
  End Sub ' mf_FlushTreeCheckings

  ''' <summary>
  ''' Klappt einen Knotenbaum eines Elementes auf und setzt alle auf Nodes auf negative Checked-Einstellung (False).
  ''' </summary>
  ''' <param name="vNods">Eine Knotenkollektion die den Objektbaum ausweisst. Bei Externen Aufrufen immer Element.Nodes.</param>
  Private Sub mf_UnCheckNodes(ByVal vNods As TreeNodeCollection)
    For Each nod As TreeNode In vNods
      Dim aNod = TryCast(nod, WPCheckTreeView.WPTreeNodeCheckEx)
      If aNod Is Nothing Then
        nod.Checked = False
      Else
        aNod.Checked = False
      End If
      If nod.Nodes.Count > 0 Then
        mf_UnCheckNodes(nod.Nodes)
      End If
    Next
  End Sub ' mf_UnCheckNodes(ByVal vNods As TreeNodeCollection)

#End Region ' Untercontrole Funktionen

#Region "Übersteuerungen"

  Private Sub TreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _TreeView.AfterCheck
    If e.Action = TreeViewAction.Unknown Then Exit Sub
    If e.Node.Checked Then
      ' Zuweisung usw...
      Dim _Node As TreeNode
      Dim aCodeBuilder As New StringBuilder(236)
      _Node = e.Node
      For lvl = e.Node.Level To 1 Step -1
        If IsNumeric(_Node.Text) Then
          aCodeBuilder.Length = 0
          Exit For
        End If
        aCodeBuilder.Insert(0, Left(_Node.Text, 64) & _Resources(33))
        If _Node.Parent IsNot Nothing Then _Node = _Node.Parent
      Next
      ' Daten hinzufügen
      With _ListBox
        .Add(New SubjectCodeItem With {.Code = e.Node.Name, .Bold = True, .Data = (e.Node.Name & _Resources(34) & aCodeBuilder.ToString()).TrimEnd(New Char() {":"c}), .Value = e.Node.Text})
      End With ' Added
      mf_SetDirty()
    Else
      ' Entfernen
      For Each item As SubjectCodeItem In _ListBox.Items
        If item.Code = e.Node.Name Then
          _ListBox.Remove(item)
          mf_SetDirty()
          Exit For
        End If
      Next
    End If ' end of default code
  End Sub ' TreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _TreeView.AfterCheck


  Private Sub ListBox_DataDeleted(ByVal sender As Control, ByVal e As VelmeLix.VelmeLixEventArgs) Handles _ListBox.DataDeleted
    Dim aItem As SubjectCodeItem = CType(e.Item, SubjectCodeItem)
    Dim aNodes = _TreeView.Nodes.Find(aItem.Code, True)
    For Each aNode As TreeNode In aNodes
      Dim aCNode = TryCast(aNode, WPCheckTreeView.WPTreeNodeCheckEx)
      If aCNode Is Nothing Then
        aNode.Checked = False
      Else
        aCNode.Checked = False
      End If
      mf_SetDirty()
    Next
    aItem = Nothing
  End Sub ' ListBox_DataDeleted(ByVal sender As Control, ByVal e As VelmeLix.VelmeLixEventArgs) Handles _ListBox.DataDeleted

  Private Sub ListBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ListBox.EnabledChanged
    _TreeView.Enabled = _ListBox.Enabled
  End Sub ' ListBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ListBox.EnabledChanged

  Private Sub ListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ListBox.SelectedIndexChanged
    If _ListBox.SelectedIndex <> -1 Then
      Dim aNodes As TreeNode()
      aNodes = _TreeView.Nodes.Find(CType(_ListBox.Items(_ListBox.SelectedIndex), SubjectCodeItem).Code, True)
      For Each aNode As TreeNode In aNodes
        aNode.EnsureVisible()
        _TreeView.SelectedNode = aNode
        aNode.EnsureVisible()
        Exit For
      Next
    Else
      _TreeView.SelectedNode = Nothing
    End If
  End Sub ' ListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ListBox.SelectedIndexChanged

#End Region ' Übersteuerungen

#Region "Read/Write funktionen"

  ''' <summary>
  ''' Protokolliert das dieses Control sich im Dirty-Zustand befindet
  ''' </summary>
  ''' <remarks>
  ''' Schützt vor unnötigen Anweisungen.
  ''' </remarks>
  Private Sub mf_SetDirty()
    If mv_Dirty Then Exit Sub
    ' Standard Dirty-Funktion
    MyBase.Dirty = True
    ' Markiere Liste als "anders"
    _ListBox.Dirty = True
  End Sub ' mf_SetDirty()

#End Region ' Read/Write funktionen

#Region "Anwenden Button"

  Private Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _btnDelete.Click
    _ListBox.SelectedItemsDelete()
  End Sub ' DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _btnDelete.Click

#End Region ' Anwenden Button

#Region "Listenitem"
  Friend Class SubjectCodeItem
    Inherits RenraRia.Dialog.Routinen.ListBasics.WPListItem
    Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem

    Public Property Code As String
    Public Property Data As String
    Public Property BackColor As Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.BackColor
    Public Property ForeColor As Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.ForeColor
    Public Property SelectedBackColor As Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.SelectedBackColor
    Public Property SelectedForeColor As Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.SelectedForeColor

  End Class ' Special class

#End Region ' Listenitem

End Class
