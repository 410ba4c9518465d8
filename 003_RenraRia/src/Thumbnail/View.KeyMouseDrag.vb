Imports RenraRia.DragAndDrop
Imports RenraRia.File
Imports RenraRia.Initialization
Imports RenraRia.Localization


Namespace Thumbnail
  Partial Public Class View
    Implements IDisposable, Initable, ILocalizationResource

    ''' <summary>
    ''' Handles two kinds of key presses: Ctrl+A selects every row of the virtual list, and a letter
    ''' or digit moves the focus to the next item whose text starts with that character.
    ''' </summary>
    Private Sub mv_FileView_KeyPress(ByVal Sender As Object, ByVal Args As System.Windows.Forms.KeyPressEventArgs) Handles mv_FileView.KeyPress
      Dim c As Char = Args.KeyChar
      Dim listView As ListView

      Select Case c
        ' In KeyPress, Ctrl+A arrives as the control character with code 1, not as the letter "a".
        Case ChrW(1)
          'Strg+A
          listView = CType(Sender, ListView)
          Try
            ' Selects indices 0 to mv_VirtualListCount - 1 one at a time on the control. When the
            ' count is 0, the loop does not run.
            For i As Integer = 0 To mv_VirtualListCount - 1
              mv_FileView.SelectedIndices.Add(i)
            Next i
          Catch ex As NullReferenceException
            'tritt auf, wenn nur ein Bild angezeigt wird
          End Try
          listView = Nothing

        Case "a"c To "z"c, "A"c To "Z"c, "0"c To "9"c
          listView = CType(Sender, ListView)
          Try
            Dim selItem As ListViewItem = listView.FocusedItem

            Dim start As Integer
            ' With no focused item, start is 0. The forward pass then begins at index 1, and the
            ' wrap-around pass below has no range.
            If selItem Is Nothing Then
              start = 0
            Else
              start = selItem.Index
            End If
            ' Marked handled before searching, so the ListView's own key handling is suppressed
            ' even when no item matches.
            Args.Handled = True

            'nach anfangsbuchstaben suchen
            For i As Integer = start + 1 To _ListViewItems.Count - 1
              ' Forward pass from the item after the focus to the end of _ListViewItems. Example:
              ' items "apple", "bird", "axe" with focus on 0; pressing "a" checks 1 (no match),
              ' then 2 (match), so "axe" gets the focus.
              Dim itm As ListViewItem = _ListViewItems(i)
              ' Compares the first character ignoring case. An item with empty text makes
              ' Substring throw, and the outer Catch then ends the search silently.
              If itm.Text.Substring(0, 1).Equals(Args.KeyChar, StringComparison.OrdinalIgnoreCase) Then
                Me.SetFileFocus(itm.Name, True, False)
                ' Repaints the rectangle of the previously focused row so it is redrawn after the
                ' focus moves.
                mv_FileView.Invalidate(mv_FileView.GetItemRect(start))
                mv_FileView.Update()
                Exit Sub
              End If
              itm = Nothing
            Next

            ' Wrap-around pass over the items before the focus. The focused item itself is never
            ' rematched. Example: focus on "axe" at 2 and "a" pressed; the first pass finds
            ' nothing, and this pass finds "apple" at 0.
            For i As Integer = 0 To start - 1
              Dim itm As ListViewItem = _ListViewItems(i)
              If itm.Text.Substring(0, 1).Equals(Args.KeyChar, StringComparison.OrdinalIgnoreCase) Then
                SetFileFocus(_ListViewItems(i).Name, True, False)
                mv_FileView.Invalidate(mv_FileView.GetItemRect(start))
                mv_FileView.Update()
                Exit Sub
              End If
              itm = Nothing
            Next
          Catch ex As Exception
          End Try
          listView = Nothing
      End Select
    End Sub

    ''' <summary>
    ''' ListView Tastatur
    ''' </summary>
    ''' <param name="Sender"></param>
    ''' <param name="Args"></param>
    Private Sub mv_FileView_KeyUp(ByVal Sender As Object, ByVal Args As System.Windows.Forms.KeyEventArgs) Handles mv_FileView.KeyUp
      ' KeyData includes the modifier bits, so each Case matches only that exact key combination.
      Select Case Args.KeyData
        Case Keys.F5 Or Keys.Shift
          'Liste löschen und neu aufbauen
          mv_FileView.Refresh()

        ' Ctrl+F5 reloads the focused file's folder and keeps focus and selection. SaveSelect
        ' captures them, ViewPath reloads the folder, then SetFileFocus and RestoreSelect put them
        ' back in that order.
        Case Keys.F5 Or Keys.Control
          'Verzeichnis neu laden
          Dim itm As ListViewItem = mv_FileView.FocusedItem
          ' Needs both a focused item and mv_DirView. Otherwise execution falls through to the
          ' common reset at the end of the handler.
          If itm Is Nothing = False AndAlso mv_DirView Is Nothing = False Then
            ' Assumes the item's Tag holds a PictureInfo. The file is kept in
            ' mv_SetFocusAfterRefresh so the focus can be restored after the reload.
            mv_SetFocusAfterRefresh = CType(itm.Tag, PictureInfo).FileInfo
            Dim dir As String = mv_SetFocusAfterRefresh.DirectoryName
            Dim selected() As FileInfo = Nothing
            Dim focus As Integer
            Me.SaveSelect(selected, mv_SetFocusAfterRefresh, focus)
            ViewPath(dir)
            Me.SetFileFocus(mv_SetFocusAfterRefresh.FullName, False, False)
            RestoreSelect(selected, mv_SetFocusAfterRefresh, -1, True)

            mv_lKeyDown = 0
            Exit Sub
          End If

        ' A modifier key alone only clears the key-down counter and returns before mv_EventMonitor
        ' is called.
        Case Keys.Control, Keys.Shift, Keys.Alt, Keys.ControlKey, Keys.ShiftKey
          'Auf diese Tasten nichts unternehmen
          mv_lKeyDown = 0
          Exit Sub
      End Select

      ' Reached by every other key, including Shift+F5 and a Ctrl+F5 with no focused item.
      mv_lKeyDown = 0
      mv_EventMonitor(True)
    End Sub

    ''' <summary>
    ''' Gedrückte Maustaste
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub mv_FileView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mv_FileView.MouseDown
      ' Tests the left-button bit and records the drag start rectangle. MouseUp clears both again.
      If (e.Button And MouseButtons.Left) <> 0 Then
        mv_lMouseDown = 1
        mv_dragBoxFromMouseDown = RenraRia.Dialog.Routinen.DragDrop.GetDragBoxFromMouseDown(CType(sender, ListView), e)
      End If
    End Sub


    ''' <summary>
    ''' Gedrückte Maustaste
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub mv_FileView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mv_FileView.MouseUp
      ' Clears the left-button flag and drag rectangle set by MouseDown, then calls
      ' mv_EventMonitor.
      If (e.Button And MouseButtons.Left) <> 0 Then
        mv_lMouseDown = 0
        mv_dragBoxFromMouseDown = Rectangle.Empty
        Me.mv_EventMonitor(True)
      End If
    End Sub

    ''' <summary>
    ''' Selection of items loaded?
    ''' </summary>
    ''' <param name="Sender"></param>
    ''' <param name="Args"></param>
    Private Sub mv_FileView_MouseClick(ByVal Sender As Object, ByVal Args As System.Windows.Forms.MouseEventArgs) Handles mv_FileView.MouseClick
      mv_ResetKeyMouseDown()
      mv_EventMonitor(True)

      ' While mv_VirtualAdd is set, the control's VirtualListSize can lag behind
      ' mv_VirtualListCount. A click brings them in line; for example, a size of 100 with a
      ' counter of 250 becomes 250.
      If mv_VirtualAdd = True Then
        Dim iRemaining As Integer = mv_FileView.VirtualListSize

        If iRemaining <> mv_VirtualListCount Then
          mv_FileView.VirtualListSize = mv_VirtualListCount
        End If
      End If
    End Sub

    ''' <summary>
    ''' Ansicht aktualisieren
    ''' </summary>
    ''' <param name="Sender"></param>
    ''' <param name="Args"></param>
    Private Sub mv_FileView_Click(ByVal Sender As Object, ByVal Args As System.EventArgs) Handles mv_FileView.Click
      mv_ResetKeyMouseDown()
      mv_EventMonitor(True)
    End Sub

    ''' <summary>
    ''' Alle Bilder in der Ansicht aktualisieren
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub mv_FileView_Leave(sender As Object, e As System.EventArgs) Handles mv_FileView.Leave
      ' Clears the key and mouse state when focus leaves, then repaints the whole list.
      mv_ResetKeyMouseDown()
      mv_FileView.Refresh()
    End Sub

    ''' <summary>
    ''' Drag and drop entered
    ''' </summary>
    ''' <param name="Sender">ListView</param>
    ''' <param name="Args">DragEventArgs</param>
    Private Sub mv_FileView_DragEnter(ByVal Sender As Object, ByVal Args As System.Windows.Forms.DragEventArgs) Handles mv_FileView.DragEnter
#If DEBUG Then
      If Me.Name Is Nothing = False Then
        System.Console.WriteLine("FileView.DragEnter")
      End If
#End If

      ' Activates the owning form and selects the list so it has the focus while the drag is over
      ' it.
      mv_FileView.FindForm.Activate()
      mv_FileView.Select()

      ' Handlers in _DropHandler are checked first. The first one whose DropType is present
      ' decides the effect alone and ends the method.
      For Each item As DragAndDropInterface In _DropHandler
        If Args.Data.GetDataPresent(item.DropType, True) Then
          ' In DirectoryList mode, data for a custom handler is always refused.
          Select Case mv_Mode
            Case ViewMode.DirectoryList
              Args.Effect = DragDropEffects.None
              Exit Sub
          End Select

          ' Builds a plain string array of the patterns, with the same upper bound as
          ' mv_SearchPattern, for DropTestData.
          Dim aPattern(mv_SearchPattern.GetUpperBound(0)) As String
          For i As Integer = 0 To CInt(aPattern.GetUpperBound(0))
            aPattern(i) = mv_SearchPattern(i).Pattern
          Next
          ' The handler's verdict sets the flag and the Copy or None effect directly, without
          ' SetDragEffect.
          If item.DropTestData(CType(Args.Data.GetData(item.DropType), String), False, True, aPattern) Then
            mv_bOk_DragDrop = True
            Args.Effect = DragDropEffects.Copy
          Else
            mv_bOk_DragDrop = False
            Args.Effect = DragDropEffects.None
          End If
          mv_bDragFolder = False
          Exit Sub
        End If
      Next

      'Nicht aus IxteRio interne Daten

      If Args.Data.GetDataPresent(FileInfo.DropType) OrElse Args.Data.GetDataPresent(DirectoryInfo.DropType) Then
        'Daten interner Dateien z.B. von TreeView
        Dim aFiles() As FileInfo = CType(Args.Data.GetData(FileInfo.DropType), FileInfo())
        ' Internal drags may carry files, folders or both, so either array may be Nothing.
        Dim aDirs() As DirectoryInfo = CType(Args.Data.GetData(DirectoryInfo.DropType), DirectoryInfo())

        If aFiles Is Nothing AndAlso aDirs Is Nothing Then
          mv_bOk_DragDrop = False
          SetDragEffect(Args)
          Exit Sub
        End If

        'Kann dahin verschoben werden, wo es geklickt werden soll?

        mv_bDragLink = False
        mv_bDragFolder = False

        'Sind Verzeichnisse
        If aDirs Is Nothing = False AndAlso aDirs.Length > 0 Then
          ' In DirectoryList mode, only exactly one existing folder with no files is accepted. In
          ' PictureList mode, any existing folder sets the flags, but the effect is left to
          ' SetDragEffect in DragOver.
          For i As Integer = 0 To aDirs.GetUpperBound(0)
            If aDirs(i).Exists Then
              Select Case mv_Mode
                Case ViewMode.DirectoryList
                  If aDirs.Length = 1 Then
                    'Wenn nur ein Verzeichnis dann dürfen auch Dateien rein
                    If aFiles Is Nothing OrElse aFiles.Length = 0 Then
                      mv_bOk_DragDrop = True
                      mv_bDragFolder = True
                      SetDragEffect(Args)
                      Exit Sub
                    End If
                  End If
                  mv_bOk_DragDrop = False

                Case ViewMode.PictureList
                  mv_bOk_DragDrop = True
                  mv_bDragFolder = True
              End Select
            End If

          Next
        End If

        'Sind Dateien
        If aFiles Is Nothing = False AndAlso aFiles.Length > 0 Then
          ' A file is accepted when its extension equals a pattern string ignoring case (".JPG"
          ' matches ".jpg") and the file exists. The first such file ends the method.
          For Each aFile As FileInfo In aFiles
            Dim sExt As String = aFile.Extension
            For j As Integer = 0 To mv_SearchPattern.GetUpperBound(0)
              Try
                If String.Equals(sExt, mv_SearchPattern(j).Pattern, StringComparison.OrdinalIgnoreCase) Then
                  'Test also gültiges Bild
                  If aFile.Exists = True Then
                    mv_bOk_DragDrop = True
                    SetDragEffect(Args)
                    Exit Sub
                  End If
                End If
              Catch
              End Try
            Next
          Next

        End If
      Else
        'Dateien, die von außerhalb gezogen wurden
        Dim aFiles() As String = RenraRia.Dialog.Routinen.DragDrop.DragFiles(Args)
        ' External drags arrive as path strings from DragFiles. Nothing means no usable data.
        If aFiles Is Nothing Then
          mv_bOk_DragDrop = False
          SetDragEffect(Args)
          Exit Sub
        End If

        mv_bDragLink = False
        mv_bDragFolder = False

        'Dinge, die sich nicht verschieben lassen
        For i As Integer = 0 To aFiles.GetUpperBound(0)
          ' Each path is first tried as a folder. If the folder exists, the path is treated as a
          ' folder; otherwise it is checked as a file.
          Dim aDir As DirectoryInfo = DirectoryInfo.Create(aFiles(i))
          'Hiermit kann man prüfen ob es ein Verzeichnis ist, es muss aber nicht zwangsläufig das entsprechende Verzeichnis sein.
          If aDir Is Nothing = False AndAlso aDir.Exists = True Then
            'Es ist ein Verzeichnis
            Select Case mv_Mode
              Case ViewMode.DirectoryList
                ' A single folder in DirectoryList mode sets the effect right away. With one path,
                ' the loop then ends on its own.
                If aFiles.Length = 1 Then
                  'Wenn nur eins, dann dürfen auch Dateien rein
                  mv_bOk_DragDrop = True
                  mv_bDragFolder = True
                  SetDragEffect(Args)
                Else
                  mv_bOk_DragDrop = False
                End If

              Case ViewMode.PictureList

                'Wenn nur eins oder mehrere Verzeichnisse
                mv_bOk_DragDrop = True
                mv_bDragFolder = True
            End Select
          Else
            'Kein Verzeichnis

            'Test ob mit richtiger Erweiterung
            Dim fi As FileInfo = FileInfo.Create(aFiles(i))
            ' Non-folder paths go through the same extension and existence test as internal files.
            Dim sExt As String = fi.Extension
            For j As Integer = 0 To mv_SearchPattern.GetUpperBound(0)
              Try
                If String.Equals(sExt, mv_SearchPattern(j).Pattern, StringComparison.OrdinalIgnoreCase) = True Then
                  'Test also gültiges Bild
                  If fi.Exists = True Then
                    mv_bOk_DragDrop = True
                    SetDragEffect(Args)
                    Exit Sub
                  End If
                End If
              Catch
              End Try
              Continue For
            Next
          End If
        Next
      End If
#If DEBUG Then
      ' Reached when no file matched, including the case where only folders were accepted in
      ' PictureList mode.
      System.Console.WriteLine("Drag & Drop ist nicht möglich")
#End If
    End Sub


    ''' <summary>
    ''' Drag and drop moved over ListView from outside
    ''' </summary>
    ''' <param name="Sender">ListView</param>
    ''' <param name="Args">DragEventArgs</param>
    Private Sub mv_FileView_DragOver(ByVal Sender As Object, ByVal Args As System.Windows.Forms.DragEventArgs) Handles mv_FileView.DragOver
      ' When a custom handler's format is present, the effect set in DragEnter is kept. Otherwise
      ' SetDragEffect recomputes it from the flags on every move.
      For Each item As DragAndDropInterface In _DropHandler
        If Args.Data.GetDataPresent(item.DropType, True) Then
          Exit Sub
        End If
      Next

      SetDragEffect(Args)
    End Sub

    ''' <summary>
    ''' Lost drag and drop focus on ListView
    ''' </summary>
    ''' <param name="Sender">ListView</param>
    ''' <param name="Args">EventArgs</param>
    Private Sub mv_FileView_DragLeave(ByVal Sender As Object, ByVal Args As System.EventArgs) Handles mv_FileView.DragLeave
      ' Clears all three drag flags so the next DragEnter starts from a refused state.
      mv_bOk_DragDrop = False
      mv_bDragLink = False
      mv_bDragFolder = False
    End Sub


  End Class
End Namespace
