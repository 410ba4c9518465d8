Imports Microsoft.WindowsAPICodePack.Shell
Imports RenraRia.File
Imports RenraRia.Object
Imports RenraRia.Localization
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.MessageBox
Imports RenraRia.File.Filter

Partial Public Class frmWPIPTC
  Inherits System.Windows.Forms.Form

#Region "Variablen"

  ''' <summary>
  ''' Work window opened from this form; View_FileLoadedWorkWindows gives it the loaded picture, but
  ''' only while it exists, is not disposed and is visible.
  ''' </summary>
  Protected WithEvents _DlgWork As frmWorkImage
  ''' <summary>
  ''' Structure window; while it is open and visible, View_FileLoaded fills its text with the
  ''' structure dump of each newly loaded picture.
  ''' </summary>
  Private WithEvents frmStructure As frmStructure
  ''' <summary>
  ''' Colour window; View_FileLoadedWorkWindows passes it a BitmapSource when the picture can supply
  ''' one, otherwise a Bitmap.
  ''' </summary>
  Private WithEvents frmColorInfo As frmColorUtilities
#End Region

#Region "Ereignis-Handler"
  ''' <summary>
  ''' Opens the help file named by the form's HelpProvider, so the help location is set on that
  ''' component and not here.
  ''' </summary>
  Private Sub Hilfe(sender As Object, e As EventArgs) _
    Handles InhaltToolStripMenuItem.Click
    Dim l_Help = Me.HelpProvider
    Help.ShowHelp(Me, l_Help.HelpNamespace)
  End Sub
  ''' <summary>
  ''' The toolbar button works as a toggle: checked shows the picture list, unchecked shows the
  ''' directory list.
  ''' </summary>
  Private Sub _ShowFiles(sender As Object, e As EventArgs) _
      Handles tsbPicList.Click
    With CType(sender, ToolStripButton)
      Select Case .Checked
        Case True
          mv_FileView.Mode = Thumbnail.View.ViewMode.PictureList
        Case False
          mv_FileView.Mode = Thumbnail.View.ViewMode.DirectoryList
      End Select
    End With
  End Sub
  ''' <summary>
  ''' Keeps the toggle button in step when the view changes its own mode. Any mode other than
  ''' DirectoryList counts as the picture list, and setting Checked here only mirrors the current
  ''' state.
  ''' </summary>
  Private Sub ChangeDisplay(ByVal Mode As Thumbnail.View.ViewMode) Handles mv_FileView.ModeChanged

    Select Case Mode
      Case Thumbnail.View.ViewMode.DirectoryList
        tsbPicList.Checked = False
      Case Else
        tsbPicList.Checked = True
    End Select

  End Sub
  ''' <summary>
  ''' Decides, while files are dragged in, whether a drop may happen. It brings the form to the
  ''' front first so the user can see the target.
  ''' </summary>
  Private Sub Files_DragEnter_Github(sender As Object, e As System.Windows.Forms.DragEventArgs)
    Me.BringToFront()
    Me.Activate()
    With Me
      ' Mausposition abfragen -> muss unterhalb des Listview sein
      Dim p As Point = New Point(e.X, e.Y)
      Dim loc As Point = .PointToClient(p)
      Dim col As Integer = loc.Y
      ' The loop exits on its first pass, so it acts as a single If: any point whose
      ' client-relative Y is above zero is refused at once, before the file list is read.
      Do While col > 0
        e.Effect = DragDropEffects.None
        Exit Sub
      Loop

      Dim sFiles() As String
      sFiles = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
      ' DragDrop Mehrfachbelegungen abfragen
      For i As Integer = 0 To sFiles.GetUpperBound(0)
        Dim Extension As String = IO.Path.GetExtension(sFiles(i).ToLower)
        Select Case Extension
          Case "*.scm", "*.txt", "*.log", "*.trk", ""
            e.Effect = e.AllowedEffect
            Exit Sub
          Case Else
        End Select
      Next i
      e.Effect = DragDropEffects.None
    End With
  End Sub
  ''' <summary>
  ''' Runs the same test as the DragEnter handler on every mouse move, so the cursor can change as
  ''' the pointer crosses the Y limit.
  ''' </summary>
  Private Sub Files_DragOver_Github(sender As Object, e As System.Windows.Forms.DragEventArgs)
    With Me
      ' Mausposition abfragen -> muss unterhalb des Listview sein
      Dim p As Point = New Point(e.X, e.Y)
      Dim loc As Point = .PointToClient(p)
      Dim col As Integer = loc.Y
      Do While col > 0
        e.Effect = DragDropEffects.None
        Exit Sub
      Loop

      Dim sFiles() As String
      sFiles = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
      ' DragDrop Mehrfachbelegungen abfragen
      For i As Integer = 0 To sFiles.GetUpperBound(0)
        Dim Extension As String = IO.Path.GetExtension(sFiles(i).ToLower)
        Select Case Extension
          Case "*.scm", "*.txt", "*.log", "*.trk", ""
            e.Effect = e.AllowedEffect
            Exit Sub
          Case Else
        End Select
      Next i
      e.Effect = DragDropEffects.None
    End With
  End Sub
  ''' <summary>
  ''' Übernahmeroutine
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub Track_GPXExport_DragDrop(sender As Object,
                                       e As DragEventArgs)
    ' Does the import itself. Each matching dropped file gets its own modal import dialog, so
    ' dropping several files opens several dialogs, one after another.
    With Me
      ' Mausposition abfragen -> muss unterhalb des Listview sein
      Dim p As Point = New Point(e.X, e.Y)
      Dim loc As Point = .PointToClient(p)
      Dim col As Integer = loc.Y
      Do While col > 0
        e.Effect = DragDropEffects.None
        Exit Sub
      Loop

      Dim dlgGPSTracksImport As dlgGPSTracksImport
      Dim sFiles() As String
      sFiles = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
      ' Records whether at least one file was imported, so the effect is reset to None only when
      ' nothing matched.
      Dim l_Imported As Boolean = False
      ' DragDrop Mehrfachbelegungen abfragen
      For i As Integer = 0 To sFiles.GetUpperBound(0)
        Dim Extension As String = IO.Path.GetExtension(sFiles(i).ToLower)
        Select Case Extension
          Case "*.scm", "*.txt", "*.log", "*.trk", ""
            dlgGPSTracksImport = New dlgGPSTracksImport
            Try
              dlgGPSTracksImport.Import(sFiles(i))
              dlgGPSTracksImport.ShowDialog(Me)
              e.Effect = DragDropEffects.Copy
              l_Imported = True
            Finally
              ' The dialog is disposed in Finally, so a failing Import or ShowDialog still frees
              ' it. The exception itself is not caught and ends the loop.
              dlgGPSTracksImport?.Dispose()
            End Try
          Case Else
        End Select
      Next i
      If Not l_Imported Then
        e.Effect = DragDropEffects.None
      End If

    End With
  End Sub
#End Region

#Region "Ereignis-Handler"
  ''' <summary>
  ''' Shows the About box modally and disposes it once it closes.
  ''' </summary>
  Private Sub mnuInfo_Click(sender As Object, e As EventArgs) Handles mnuAbout.Click
    Dim l_AboutBox As New AboutBox
    l_AboutBox.ShowDialog(Me)
    l_AboutBox.Dispose()
  End Sub
  ''' <summary>
  ''' Turns on double buffering and owner painting for the whole form to reduce flicker. Handles is
  ''' not used here, so whatever event calls it is wired elsewhere.
  ''' </summary>
  Private Sub Ziehen(sender As Object, e As EventArgs)
    Me.DoubleBuffered = True
    Me.SetStyle(ControlStyles.AllPaintingInWmPaint _
                Or ControlStyles.OptimizedDoubleBuffer _
                Or ControlStyles.UserPaint _
                Or ControlStyles.ContainerControl, True)
    Me.UpdateStyles()
  End Sub
  ''' <summary>
  ''' Serves both toolbars and keeps each one at least as tall as its image size plus 4 pixels above
  ''' and below. For example, 16-pixel images give a minimum height of 24.
  ''' </summary>
  Private Sub Toolzeile_Resize(sender As Object, e As EventArgs) Handles Toolzeile.Resize, ToolIPTC.Resize
    With CType(sender, ToolStrip)
      If .Height < .ImageScalingSize.Height + 2 * 4 Then
        .Height = .ImageScalingSize.Height + 2 * 4
      End If
    End With
  End Sub
  Private Sub SendeMail(sender As Object, e As EventArgs) _
      Handles tsbMail.Click
    mv_FileView.SendeMail()
  End Sub
  ''' <summary>
  ''' Passing an empty file array to CreateItems empties the picture list.
  ''' </summary>
  Private Sub mv_PicList_NewFiles(sender As Object, e As EventArgs) Handles tsbClearPicList.Click
    Call mv_FileView.CreateItems(New _
             String() {}, Nothing)
  End Sub
  Private Sub RefreshView()
    Me.ViewFolder.RefreshView()
  End Sub
  Private Sub CopyCardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles tsmCopyMemoryCard.Click
    CopyCard()
  End Sub
  ''' <summary>
  ''' Starts the card copy on the UI thread. If the handle exists, the call is marshalled with
  ''' Invoke. If not, a direct call is tried, then an Invoke.
  ''' </summary>
  Public Sub _CopyCard()
    Dim l_Counter As Integer
    Do Until False
      If Me.IsHandleCreated = True Then
        Me.Invoke(New System.Action(AddressOf CopyCard))
      Else
        Try
          CopyCard()
        Catch ex As Exception
          Try
            Me.Invoke(New System.Action(AddressOf CopyCard))
          Catch exi As Exception
            ' Each failed Invoke waits 500 ms and starts over, checking the handle again. The
            ' fifth failure shows a message and stops, so the code waits at most 4 × 500 = 2000
            ' ms.
            l_Counter += 1
            Select Case l_Counter
              Case 5
                Message.Show(String.Format(_Resources(ResourceIndex.CopyCardInvokeStartFailed), "%LB"), "%ST", eIcon.Information, eButton.Ok, eButton.None, "")
                Exit Do
              Case Else
                System.Threading.Thread.Sleep(500)
                Continue Do
            End Select
          End Try
        End Try
      End If
      ' Any path that did not ask for a retry leaves the loop after a single pass.
      Exit Do
    Loop
  End Sub
  ''' <summary>
  ''' Shows the copy dialog modally. While it is open, its FirstFile event moves the folder view to
  ''' the first copied file.
  ''' </summary>
  Public Sub CopyCard()
    Using frmCopy As New CopyCard
      Try
        AddHandler frmCopy.FirstFile, AddressOf First_File
        frmCopy.ShowDialog()
        ' The handler is removed after the dialog closes. If ShowDialog throws, the removal is
        ' skipped, but the Using block still disposes the dialog.
        RemoveHandler frmCopy.FirstFile, AddressOf First_File
      Finally
        Try
          frmCopy.Close()
        Catch ex As Exception
        End Try
      End Try
    End Using
  End Sub
  ''' <summary>
  ''' Selects the folder that contains the given file in the folder view, then raises this window
  ''' through Invoke, because the event may come from the copy dialog's work. Any exception is
  ''' swallowed so the copy is not interrupted.
  ''' </summary>
  Private Sub First_File(sPath As String)
    Try
      Me.ViewFolder.SelectPath(IO.Path.GetDirectoryName(sPath), True)
      If Me.IsHandleCreated = True Then
        Me.Invoke(New MethodInvoker(AddressOf BringWPToFront))
      End If
    Catch
    End Try
  End Sub
  ''' <summary>
  ''' Restores the window if it is minimised, because Activate alone does not bring a minimised
  ''' window back.
  ''' </summary>
  Friend Sub BringWPToFront()
    If WindowState = FormWindowState.Minimized Then
      WindowState = FormWindowState.Normal
    End If
    Activate()
  End Sub
#End Region

#Region "View-Eventhandler"
  ''' <summary>
  ''' Runs when a picture has been loaded. It enables the commands that need a picture; editing the
  ''' image is offered only in expert mode.
  ''' </summary>
  Private Sub View_FileLoaded(sender As FileInfo) _
    Handles mv_Verbinder.FileLoaded
    tsbSaveAs.Enabled = True
    If mnuExpertMode.Checked = True Then
      tsbWorkPicture.Enabled = True
      tsmWorkImage.Enabled = True
    End If
    tsmImageInfoDump.Enabled = True
    tsmHistogram.Enabled = True
    Try
      If Not frmStructure Is Nothing Then
        If frmStructure.IsDisposed = False Then
          If frmStructure.Visible = True Then
            ' The whole structure is rebuilt as text on each load. Tabs indent the levels,
            ' starting at level 0 with an empty prefix.
            frmStructure.StrucView.Text = mv_Verbinder.Picture.Structure(0, "", ControlChars.Tab)
          End If
        End If
      End If
    Catch ex As Exception
      Message.Show("", "%ST", eIcon.Information, eButton.Ok, eButton.None, "")
    End Try
    ' Called last, so that a failure there cannot stop the buttons above from being enabled.
    View_FileLoadedWorkWindows()
  End Sub
  ' The colour and work windows hold WPF fields: in a method of their own, so that where WPF can't be loaded (Mono)
  ' only this one fails, not the commands above.
  Private Sub View_FileLoadedWorkWindows()
    Try
      If Not frmColorInfo Is Nothing Then
        If frmColorInfo.IsDisposed = False Then
          If frmColorInfo.Visible = True Then
            If mv_Verbinder.Picture.CanBitmapSource = True Then
              frmColorInfo.BitmapSource = mv_Verbinder.Picture.BitmapSource(0)
            Else
              frmColorInfo.Source = mv_Verbinder.Picture.Bitmap(0)
            End If
          End If
        End If
      End If
    Catch ex As Exception
      Message.Show("", "%ST", eIcon.Information, eButton.Ok, eButton.None, "")
    End Try
    Try
      If Not _DlgWork Is Nothing Then
        If _DlgWork.IsDisposed = False Then
          If _DlgWork.Visible = True Then
            _DlgWork.Picture = mv_Verbinder.Picture
          End If
        End If
      End If
    Catch ex As Exception
      Message.Show("" + ex.Message, "%ST", eIcon.Information, eButton.Ok, eButton.None, "")
    End Try
  End Sub
  ''' <summary>
  ''' Undoes View_FileLoaded: every picture-dependent command is disabled. The dirty flag is
  ''' cleared, so changes left unsaved are not reported after the file closes.
  ''' </summary>
  Private Sub View_FileClosed(sender As FileInfo) _
    Handles mv_Verbinder.FileClosed
    tsbSaveAs.Enabled = False
    tsbWorkPicture.Enabled = False
    tsmWorkImage.Enabled = False
    tsmImageInfoDump.Enabled = False
    tsmHistogram.Enabled = False
    If mv_Verbinder.Dirty = True Then
      mv_Verbinder.Dirty = False
    End If
    SpeichernToolStripButton.Enabled = False
  End Sub
#End Region

#Region "Batch-Eventhandler"
  ''' <summary>
  ''' Turns the ticked IPTC sheet items into batch steps. A checked item adds one fixed value for
  ''' each of its values. An indeterminate item adds a transfer that copies the field into IPTC
  ''' under the same name; unchecked items are skipped.
  ''' </summary>
  Private Sub IPTCValuesToBatch(Items As List(Of IPTCView.SheetItem)) _
      Handles mv_Verbinder.IPTCValuesToBatch
    For Each item As IPTCView.SheetItem In Items
      Dim l_Parts() As String
      Select Case item.State
        Case CheckState.Checked
          For ix = 0 To item.Value.GetUpperBound(0)
            Select Case item.IPTCCtrlName
              Case "Objektname"
                ' An Objektname entry has the form "name=IPTC", and both halves are added as
                ' separate values. Without "=" the second index throws; the catch ends that entry
                ' with only the name already added.
                l_Parts = item.Value(ix).Split("="c)
                Try
                  mv_BatchView.AddValueSet(Batch.MetaType.IPTC,
                   "Objektname",
                   l_Parts(0))
                  mv_BatchView.AddValueSet(Batch.MetaType.IPTC,
                   "IPTC",
                   l_Parts(1))
                Catch ex As Exception
                End Try
              Case Else
                ' The control name becomes the field name through the same chain of replacements
                ' as in IPTCValuesToSearch. The replacements run in order, so each one works on
                ' the text left by the ones before it.
                mv_BatchView.AddValueSet(Batch.MetaType.IPTC,
                 item.IPTCCtrlName.Replace("NN", "").Replace("_", " ").Replace("sValue", "Value").Replace("Value", " Value").Replace("iValue", "Value").Replace(
                   "Ascend", "A "),
                 item.Value(ix))
            End Select
          Next ix
        ' Only the seven names listed map to a transfer; any other indeterminate item adds
        ' nothing.
        Case CheckState.Indeterminate
          Select Case item.IPTCCtrlName
            Case "Objektname"
              mv_BatchView.AddValueTransfer(Batch.Direction.ToIPTC, "Objektname", "Objektname", -1, -1)
            Case "Ortsname"
              mv_BatchView.AddValueTransfer(Batch.Direction.ToIPTC, "Ortsname", "Ortsname", -1, -1)
            Case "Region"
              mv_BatchView.AddValueTransfer(Batch.Direction.ToIPTC, "Provinz/Bundesstaat", "Provinz/Bundesstaat", -1, -1)
            Case "Land"
              mv_BatchView.AddValueTransfer(Batch.Direction.ToIPTC, "Land/Primärer Ortscode", "Land/Primärer Ortscode", -1, -1)
            Case "ISO-Code"
              mv_BatchView.AddValueTransfer(Batch.Direction.ToIPTC, "Land-Kürzel", "Land-Kürzel", -1, -1)
            Case "Unterort"
              mv_BatchView.AddValueTransfer(Batch.Direction.ToIPTC, "Sublocation", "Sublocation", -1, -1)
            Case "GPS.Position"
              mv_BatchView.AddValueTransfer(Batch.Direction.ToIPTC, "GPS.Position", "GPS.Position", -1, -1)
          End Select
        Case Else
      End Select
    Next item
  End Sub
  ''' <summary>
  ''' Turns every item that is not unchecked, whether checked or indeterminate, into search
  ''' criteria, one for each of its values. Each criterion looks for a match with binary,
  ''' case-sensitive comparison.
  ''' </summary>
  Private Sub IPTCValuesToSearch(Items As List(Of IPTCView.SheetItem)) _
      Handles mv_Verbinder.IPTCValuesToSearch
    Dim l_Array As Boolean = False
    For Each item As IPTCView.SheetItem In Items
      If item.State = CheckState.Unchecked Then Continue For
      For ix = 0 To item.Value.GetUpperBound(0)
        Dim l_Value() As String
        Dim l_Feld As String
        Select Case item.IPTCCtrlName
          Case "Objektname"
            ' An entry "name=IPTC" gives an Objektname criterion, plus an IPTC criterion linked
            ' with AND when a second part exists.
            l_Value = item.Value(ix).Split("="c)
            If Not l_Value Is Nothing Then
              Dim l_Verzweigung As New Search.SearchIPTC
              If l_Array = False Then
                l_Verzweigung.Link = Search.SearchBoolean.AND
              Else
                l_Verzweigung.Link = Search.SearchBoolean.OR
                l_Array = True
              End If
              l_Verzweigung.FindIt = Search.SearchFind.True
              l_Verzweigung.Compare = CompareMethod.Binary
              l_Verzweigung.Variable = "Objektname"
              l_Verzweigung.Value = l_Value(0)
              mv_SearchView.SearchAdd(l_Verzweigung)
              If l_Value.Length > 1 Then
                l_Verzweigung = New Search.SearchIPTC
                l_Verzweigung.Link = Search.SearchBoolean.AND
                l_Verzweigung.FindIt = Search.SearchFind.True
                l_Verzweigung.Compare = CompareMethod.Binary
                l_Verzweigung.Variable = "IPTC"
                l_Verzweigung.Value = l_Value(1)
                mv_SearchView.SearchAdd(l_Verzweigung)
              End If
            End If
          Case Else
            Dim l_Verzweigung As New Search.SearchIPTC
            If l_Array = False Then
              l_Verzweigung.Link = Search.SearchBoolean.AND
            Else
              l_Verzweigung.Link = Search.SearchBoolean.OR
              l_Array = True
            End If
            l_Verzweigung.FindIt = Search.SearchFind.True
            l_Verzweigung.Compare = CompareMethod.Binary
            l_Feld = item.IPTCCtrlName.Replace(
                   "NN", "").Replace("_", " ").Replace(
                   "sValue", "Value").Replace(
                   "Value", " Value").Replace(
                   "iValue", "Value").Replace(
                   "Ascend", "A ")
            l_Verzweigung.Variable = l_Feld
            l_Verzweigung.Value = item.Value(ix)
            ' Empty criteria are dropped; Continue For moves on to the next value of the same
            ' item.
            If l_Verzweigung.IsEmpty = True Then
              Continue For
            Else
              mv_SearchView.SearchAdd(l_Verzweigung)
            End If
        End Select
      Next ix
    Next item
  End Sub
  ''' <summary>
  ''' Adds one search criterion for each keyword selected in the keyword list. No field name is set,
  ''' and the value comes from the selected list item.
  ''' </summary>
  Private Sub AddItemToSearch(sender As Object, e As EventArgs) _
    Handles uscKeywords.SearchButtonClick
    If uscKeywords.Entries.SelectedIndices.Count <> 0 Then
      Dim l_First As Boolean = False
      For iy = 0 To uscKeywords.Entries.SelectedIndices.Count - 1
        Dim l_Verzweigung = New Search.SearchIPTC
        If l_First = False Then
          l_Verzweigung.Link = Search.SearchBoolean.AND
        Else
          l_Verzweigung.Link = Search.SearchBoolean.OR
          l_First = True
        End If
        l_Verzweigung.FindIt = Search.SearchFind.True
        l_Verzweigung.Compare = CompareMethod.Binary
        l_Verzweigung.Variable = ""
        l_Verzweigung.Value =
  CType(uscKeywords.Entries.Items(
  uscKeywords.Entries.SelectedIndices(iy)),
  ListBasics.WPListItem).Value
        mv_SearchView.SearchAdd(l_Verzweigung)
      Next iy
    End If
  End Sub
#End Region

End Class
