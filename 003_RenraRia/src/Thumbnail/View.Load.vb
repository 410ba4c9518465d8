Imports System.Threading
Imports RenraRia.File

Namespace Thumbnail
  Partial Public Class View

#Region "Ordner einlesen"

    ''' <summary>
    ''' Die Suchmuster der Dateiansicht: je Bildtyp, den das Programm lesen kann, seine Endung mit
    ''' abschließendem "/" (so prüfen GenerateTestPattern und TestPattern), in den Farben des Fensters
    ''' </summary>
    Private Shared Function DefaultSearchPattern() As PatternInfo()
      Dim Result As New List(Of PatternInfo)
      For Each FileType As String In RenraRia.Picture.Picture.CompatibleFileTypes()
        Dim Extension As String = FileType.TrimStart("*"c).ToLower
        If Extension.Length = 0 OrElse Result.Exists(Function(p) p.Extension = Extension) Then Continue For
        Result.Add(New PatternInfo With {.Pattern = Extension & "/", .ForeColor = SystemColors.WindowText, .BackColor = SystemColors.Window})
      Next
      Return Result.ToArray
    End Function

    ''' <summary>
    ''' Liest die Dateien des Ordners ein, die zu den Suchmustern passen, und legt sie als Einträge der
    ''' Liste an; die Miniaturen erstellt der Thumbnail-Manager, sobald die Einträge angezeigt werden.
    ''' </summary>
    Private Sub ReadVirtualDir(ByVal Path As String, ByVal Pattern As PatternInfo(), ByVal ViewStatus As DateTime, ByVal Node As TreeNode)
      If String.IsNullOrEmpty(Path) OrElse Not IO.Directory.Exists(Path) Then
        ThreadSaveStatusSet(_Resources(ResourceIndex.StateNoHit))
        Exit Sub
      End If

      ThreadSaveStatusSet(_Resources(ResourceIndex.StateReadDir))
      Dim Files As RenraRia.File.FileInfo()
      Try
        Files = RenraRia.File.DirectoryInfo.Create(Path).GetFiles()
      Catch ex As UnauthorizedAccessException
        ThreadSaveStatusSet(ex.Message)
        Exit Sub
      Catch ex As IO.IOException
        ThreadSaveStatusSet(ex.Message)
        Exit Sub
      End Try
      If Files Is Nothing Then Files = New RenraRia.File.FileInfo() {}

      VirtualFilesAddStart(Files.Length, 250)
      Try
        LoadFiles(Files, Pattern, ViewStatus)
      Finally
        VirtualFilesAddEnd()
      End Try

      If mv_VirtualListCount = 0 Then
        ThreadSaveStatusSet(_Resources(ResourceIndex.StateNoHit))
      Else
        UpdateStatusInfo()
      End If
    End Sub

    ''' <summary>
    ''' Bricht das Einlesen und das Erstellen der Miniaturen ab
    ''' </summary>
    Private Sub StopAllAction()
      mv_StopAction = True
      If mv_ThumbManager IsNot Nothing Then mv_ThumbManager.StopAction()
      If _SortTimer IsNot Nothing Then _SortTimer.Stop()
      Try
        If mv_oFinEntryThread IsNot Nothing AndAlso mv_oFinEntryThread.IsAlive Then mv_oFinEntryThread.Abort()
      Catch
      End Try
    End Sub

    ''' <summary>
    ''' Nimmt Fokus und anstehende Ereignisse der Liste zurück (Clear: auch die Auswahl)
    ''' </summary>
    Private Sub SetNoFocus(ByVal Clear As Boolean)
      Try
        _NoFocusAction = True
        _NoSelectionAction = True
        If Clear AndAlso mv_FileView.VirtualListSize > 0 Then mv_FileView.SelectedIndices.Clear()
      Catch
      Finally
        _NoFocusAction = False
        _NoSelectionAction = False
      End Try
      mv_ResetEvents()
    End Sub

    ''' <summary>
    ''' Zeigt in der leeren Liste (Clear) einen Hinweis in der Statuszeile der Dateiansicht
    ''' </summary>
    Private Sub ShowImage(ByVal Clear As Boolean, ByVal Text As String)
      If Clear Then mv_FileView.Invalidate()
      ThreadSaveStatusSet(Text)
    End Sub

    ''' <summary>
    ''' Stellt die Spalten der Liste ein, die beim Anzeigen (Shown) übernommen wurden
    ''' </summary>
    Private Sub SetupGridView()
      If Not mv_Shown Then Exit Sub
      If mv_FileView.Columns.Count = 0 AndAlso mv_aColumn.Count > 0 Then
        mv_FileView.Columns.AddRange(mv_aColumn.ToArray())
      End If
    End Sub

    ''' <summary>
    ''' Text der Statuszeile der Dateiansicht, auch aus einem anderen Thread
    ''' </summary>
    Private Sub ThreadSaveStatusSet(ByVal Text As String)
      If mv_Status Is Nothing Then Exit Sub
      If mv_FileView.InvokeRequired Then
        mv_FileView.Invoke(_SubInfoMessage, Text)
      Else
        ShowSubInfo(Text)
      End If
    End Sub

    ''' <summary>
    ''' Anzahl der Einträge, der ausgewählten und die Nummer des fokussierten in der Statuszeile
    ''' </summary>
    Private Sub UpdateStatusInfo()
      mv_SetItemStatusText()
    End Sub

    ''' <summary>
    ''' Sortiert die Einträge nach der eingestellten Spalte (mv_SortName) und zeichnet die Liste neu
    ''' </summary>
    Private Sub Sort()
      If mv_ListViewIndexCompare Is Nothing OrElse mv_ListViewIndexCompare.SortDirection = SortOrder.None Then Exit Sub
      SyncLock _SyncListViewItems
        Dim Count As Integer = Math.Min(mv_VirtualListCount, _ListViewItems.Count)
        If Count < 2 Then Exit Sub
        Dim First As PictureInfo = Nothing
        For i As Integer = 0 To Count - 1
          If _ListViewItems(i) IsNot Nothing Then First = TryCast(_ListViewItems(i).Tag, PictureInfo)
          If First IsNot Nothing Then Exit For
        Next
        Dim Comparison As Comparison(Of ListViewItem) = AddressOf mv_ListViewIndexCompare.CompareFileName
        If First IsNot Nothing Then
          Select Case First.SortType
            Case PictureInfo.EnumSortType.String : Comparison = AddressOf mv_ListViewIndexCompare.CompareString
            Case PictureInfo.EnumSortType.Date : Comparison = AddressOf mv_ListViewIndexCompare.CompareDate
            Case PictureInfo.EnumSortType.Long : Comparison = AddressOf mv_ListViewIndexCompare.CompareLong
            Case PictureInfo.EnumSortType.Double : Comparison = AddressOf mv_ListViewIndexCompare.CompareDouble
          End Select
        End If
        _ListViewItems.Sort(0, Count, Comparer(Of ListViewItem).Create(Comparison))
      End SyncLock
      mv_FileView.Invalidate()
    End Sub

    ''' <summary>
    ''' Setzt die Größe der virtuellen Liste auf die eingelesenen Einträge, damit sie sichtbar werden
    ''' </summary>
    Private Sub ShowSelectedPicturePanel()
      If mv_FileView.VirtualListSize <> mv_VirtualListCount Then mv_FileView.VirtualListSize = mv_VirtualListCount
      VirtualIncrease()
    End Sub

#End Region

#Region "Einträge"

    ''' <summary>
    ''' Ein Eintrag der Liste für eine Bildinformation (Nothing: ein leerer Eintrag)
    ''' </summary>
    Private Function CreateListViewItem(ByVal PicInfo As PictureInfo) As ListViewItem
      Dim Item As ListViewItem = CreateThumbForNonCacheItem(PicInfo)
      If PicInfo IsNot Nothing Then PicInfo.ListViewItem = Item
      Return Item
    End Function

    ''' <summary>
    ''' Die Texte der Spalten eines Eintrags (erste Spalte: der Dateiname)
    ''' </summary>
    Private Function GetSubItemTexts(ByVal PicInfo As PictureInfo) As String()
      Dim SubItems As ListViewItem.ListViewSubItem() = CreateListViewSubItems(PicInfo)
      Dim Texts(SubItems.GetUpperBound(0)) As String
      For i As Integer = 0 To SubItems.GetUpperBound(0)
        Texts(i) = If(SubItems(i).Text, "")
      Next
      If Texts.Length > 0 Then Texts(0) = PicInfo.DBInfo.FileName
      Return Texts
    End Function

    ''' <summary>
    ''' Leert die Warteschlange des Thumbnail-Managers
    ''' </summary>
    Private Sub ResetFileQueue()
      If mv_ThumbManager IsNot Nothing Then mv_ThumbManager.StopAction()
    End Sub

    ''' <summary>
    ''' Entfernt alle Einträge der Liste (Redraw: die Liste neu zeichnen)
    ''' </summary>
    Private Sub RemoveAllFileItems(ByVal Redraw As Boolean)
      mv_FileView.VirtualListSize = 0
      mv_VirtualListCount = 0
      SyncLock _SyncListViewItems
        _ListViewItems.Clear()
      End SyncLock
      If Redraw Then mv_FileView.Invalidate()
    End Sub

    ''' <summary>
    ''' Vergisst die Informationen der fokussierten und ausgewählten Dateien und zeigt den Text in der Statuszeile
    ''' </summary>
    Private Sub ClearStoredFileInfo(ByVal Clear As Boolean, ByVal Text As String)
      SetNoFocus(Clear)
      ThreadSaveStatusSet(Text)
    End Sub

    ''' <summary>
    ''' Gibt der Liste den Fokus, damit Auswahl und Fokus die Dateiinformationen melden
    ''' </summary>
    Private Sub ActivatePane()
      If mv_FileView.CanFocus AndAlso Not mv_FileView.Focused Then mv_FileView.Select()
    End Sub

    ''' <summary>
    ''' Übernimmt Auswahl und Fokus der Liste in die Ereignisparameter, ohne sie zu melden
    ''' </summary>
    Private Sub RefreshFocusState()
      If mv_FileView.FocusedItem Is Nothing Then
        ClearFocus()
      Else
        mv_SetFileFocused(TryCast(mv_FileView.FocusedItem.Tag, PictureInfo))
      End If
    End Sub

    ''' <summary>
    ''' Die fokussierte Datei wechselt: ihre Bildinformation wird zum Ereignisparameter
    ''' </summary>
    Private Sub SwitchPicInfoMetadataParam(ByVal PicInfo As PictureInfo)
      mv_SetFileFocused(PicInfo)
    End Sub

    ''' <summary>
    ''' Überwachung des Ordners anhalten (verschachtelbar)
    ''' </summary>
    Public Sub SuspendWatcher()
      If mv_IOWatcher Is Nothing Then Exit Sub
      If _IOWatcherSuspendCount = 0 Then _IOWatcherStateSave = mv_IOWatcher.EnableRaisingEvents
      _IOWatcherSuspendCount += 1
      mv_IOWatcher.EnableRaisingEvents = False
    End Sub

    ''' <summary>
    ''' Überwachung des Ordners wieder aufnehmen, wenn sie vor dem ersten SuspendWatcher lief
    ''' </summary>
    Public Sub ResumeWatcher()
      If mv_IOWatcher Is Nothing OrElse _IOWatcherSuspendCount = 0 Then Exit Sub
      _IOWatcherSuspendCount -= 1
      If _IOWatcherSuspendCount = 0 Then mv_IOWatcher.EnableRaisingEvents = _IOWatcherStateSave
    End Sub

#End Region

#Region "Drehen, Spiegeln"

    ' Exif-Daten, die "Metadaten kopieren" für "Metadaten einfügen" bereithält
    Private mv_ClipboardExif As RenraRia.Picture.Tiff

    ''' <summary>
    ''' Dreht die ausgewählten Bilder (mit Fortschrittsdialog)
    ''' </summary>
    Public Sub Rotate(ByVal Degrees As RenraRia.Picture.JPEG.RotateDegrees)
      Dim x As Integer = 0
      Dim y As Integer = 0
      Dim dia As New dlgProgress(_RotateProgressBarParameter(New ParameterizedThreadStart(AddressOf _DoRotate), Degrees, x, y), _Resources(ResourceIndex.TitleRotateImages), x, y, mv_ContextMenu.Renderer)
      dia.Show()
    End Sub

    ''' <summary>
    ''' Spiegelt die ausgewählten Bilder (mit Fortschrittsdialog)
    ''' </summary>
    Public Sub Flip(ByVal Direction As RenraRia.Picture.Flip)
      Dim x As Integer = 0
      Dim y As Integer = 0
      Dim dia As New dlgProgress(_FlipProgressBarParameter(New ParameterizedThreadStart(AddressOf _DoFlip), Direction, x, y), _Resources(ResourceIndex.TitleRotateImages), x, y, mv_ContextMenu.Renderer)
      dia.Show()
    End Sub

    ''' <summary>
    ''' Dreht die ausgewählten Bilder nach ihrer Exif-Ausrichtung (mit Fortschrittsdialog)
    ''' </summary>
    Public Sub ExifRotate()
      Dim x As Integer = 0
      Dim y As Integer = 0
      Dim dia As New dlgProgress(GetProgressInfoNextForm(New ParameterizedThreadStart(AddressOf _DoAutoRotate), x, y), _Resources(ResourceIndex.TitleRotateImages), x, y, mv_ContextMenu.Renderer)
      dia.Show()
    End Sub

#End Region

#Region "Kontextmenü"

    ''' <summary>
    ''' Ansicht der Liste (Menü "Ansicht" des Kontextmenüs)
    ''' </summary>
    Private Sub mv_ViewMenu_DropDownItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles mv_ViewMenu.DropDownItemClicked
      mv_ContextMenu.Close()
      Select Case e.ClickedItem.Name
        Case NameOf(mv_TypeView) : mv_FileView.View = System.Windows.Forms.View.LargeIcon
        Case NameOf(mv_SmallIcons) : mv_FileView.View = System.Windows.Forms.View.SmallIcon
        Case NameOf(mv_List) : mv_FileView.View = System.Windows.Forms.View.List
        Case NameOf(mv_Tiles) : mv_FileView.View = System.Windows.Forms.View.Details
        Case NameOf(mv_ThumbView)
          ' Sortierung aufheben
          If Not String.IsNullOrEmpty(mv_SortName) Then
            _SortNameSave = Nothing
            DeInstallSortRoutine()
            mv_SortName = Nothing
          End If
        Case Else : Exit Sub
      End Select
      mv_FileView.Refresh()
    End Sub

    ''' <summary>
    ''' Markiert die aktuelle Ansicht im Menü "Ansicht"
    ''' </summary>
    Private Sub mv_ViewMenu_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mv_ViewMenu.DropDownOpening
      Dim Current As String = Nothing
      Select Case mv_FileView.View
        Case System.Windows.Forms.View.LargeIcon : Current = NameOf(mv_TypeView)
        Case System.Windows.Forms.View.SmallIcon : Current = NameOf(mv_SmallIcons)
        Case System.Windows.Forms.View.List : Current = NameOf(mv_List)
        Case System.Windows.Forms.View.Details : Current = NameOf(mv_Tiles)
      End Select
      For Each Item As ToolStripItem In mv_ViewMenu.DropDownItems
        Dim MenuItem As ToolStripMenuItem = TryCast(Item, ToolStripMenuItem)
        If MenuItem IsNot Nothing AndAlso MenuItem.DropDownItems.Count = 0 Then MenuItem.Checked = (MenuItem.Name = Current)
      Next
    End Sub

    ''' <summary>
    ''' Größe der Miniaturen (Menü "Größe")
    ''' </summary>
    Private Sub mv_SizeMenu_DropDownItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles mv_SizeMenu.DropDownItemClicked
      mv_ContextMenu.Close()
      ThumbnailSize = CInt(e.ClickedItem.Tag)
    End Sub

    ''' <summary>
    ''' Spalten der Detailansicht ein- und ausblenden (Menü "Details"); der Name bleibt immer
    ''' </summary>
    Private Sub mv_DetailAnzeige_DropDownItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles mv_DetailAnzeige.DropDownItemClicked
      Dim Item As ToolStripMenuItem = TryCast(e.ClickedItem, ToolStripMenuItem)
      If Item Is Nothing OrElse Not Item.Enabled Then Exit Sub
      mv_ContextMenu.Close()
      If mv_FileView.Columns.ContainsKey(Item.Name) Then
        mv_FileView.Columns.RemoveByKey(Item.Name)
      Else
        mv_FileView.Columns.Add(Item.Name, Item.Text, 100).TextAlign = HorizontalAlignment.Center
      End If
      mv_aColumn.Clear()
      For Each Column As ColumnHeader In mv_FileView.Columns
        mv_aColumn.Add(Column)
      Next
      mv_FileView.Refresh()
    End Sub

    ''' <summary>
    ''' Hakt im Menü "Details" die angezeigten Spalten an
    ''' </summary>
    Private Sub mv_DetailAnzeige_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mv_DetailAnzeige.DropDownOpening
      For Each Item As ToolStripItem In DirectCast(sender, ToolStripMenuItem).DropDownItems
        Dim MenuItem As ToolStripMenuItem = TryCast(Item, ToolStripMenuItem)
        If MenuItem IsNot Nothing Then MenuItem.Checked = mv_FileView.Columns.ContainsKey(MenuItem.Name)
      Next
    End Sub

    ''' <summary>
    ''' Eigenschaften der ausgewählten Dateien; fremde Einträge (MenuHandlerAdd) stehen am Ende des Menüs
    ''' </summary>
    Private Sub mv_ContextMenu_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles mv_ContextMenu.ItemClicked
      If e.ClickedItem.Name <> NameOf(mv_Properties) Then Exit Sub
      mv_ContextMenu.Close()
      Dim Selected As RenraRia.File.FileInfo() = SelectedFiles()
      If Selected.Length = 0 Then Exit Sub
      Using Dialog As New dlgFileProperties(Selected)
        Dialog.ShowDialog(mv_FileView.FindForm)
      End Using
    End Sub

    ''' <summary>
    ''' Vor dem Öffnen: die Einträge anderer Programmteile (MenuHandlerAdd) mit den ausgewählten Dateien anhängen
    ''' </summary>
    Private Sub mv_ContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mv_ContextMenu.Opening
      Dim Selected As RenraRia.File.FileInfo() = SelectedFiles()
      For Each Item As ToolStripItem In mv_ContextMenu.Items
        If Item.Name = NameOf(mv_Properties) Then Item.Enabled = Selected.Length > 0
      Next
      For Each Item As ToolStripItem In _MenuHandler
        Item.Tag = Selected
        If Not mv_ContextMenu.Items.Contains(Item) Then mv_ContextMenu.Items.Add(Item)
      Next
    End Sub

#End Region

#Region "Suche in der Liste"

    ''' <summary>
    ''' Findet einen Eintrag der Liste über seinen Namen (vollen Pfad) oder den Hashwert seiner Bildinformation
    ''' </summary>
    Private Class KeyComparer
      Public Property Key As String
      Private ReadOnly _HashCode As Integer
      Private ReadOnly _ByHash As Boolean

      Public Sub New()
        Key = ""
      End Sub

      Public Sub New(ByVal Key As String)
        Me.Key = Key
      End Sub

      Public Sub New(ByVal HashCode As Integer)
        _HashCode = HashCode
        _ByHash = True
      End Sub

      Public Function CompareKey(ByVal Item As ListViewItem) As Boolean
        If Item Is Nothing Then Return False
        If _ByHash Then Return Item.Tag IsNot Nothing AndAlso Item.Tag.GetHashCode = _HashCode
        Return String.Equals(Item.Name, Key, StringComparison.OrdinalIgnoreCase)
      End Function
    End Class

    Private Delegate Sub _ToInvokeSelect(ByVal Files As RenraRia.File.FileInfo(), ByVal FocusedFile As RenraRia.File.FileInfo, ByVal FocusedIndex As Integer, ByVal AllowEnsureVisible As Boolean)

#End Region

  End Class
End Namespace
