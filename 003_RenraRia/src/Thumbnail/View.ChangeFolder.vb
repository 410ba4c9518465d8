Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Threading
Imports Thumbnail.Cache
Imports Thumbnail.Common
Imports Thumbnail.ViewFunctions
Imports RenraRia.ColorUtilities
Imports RenraRia.Localization
Imports RenraRia.ThreadedDataProcessing
Imports RenraRia.WinFormsUtilities
Imports Win32
Imports RenraRia

Namespace Thumbnail
Partial Public Class View

#Region "Private-Variables"

#End Region


    ''' <summary>
    ''' Covers the folder side of the thumbnail view: detail column headers, the brush palette, and
    ''' switching to a new folder or search result. InitializeProc (on the directory tree's
    ''' ChangeFolder event) and SetDirectoryPath both follow the same order. They stop running work,
    ''' clear focus and the preview, force DirectoryList mode, empty the virtual list and its
    ''' backing _ListViewItems under _SyncListViewItems, and then point the file watcher at the new
    ''' path. Only InitializeProc then waits for initialisation and starts ReadVirtualDir with a new
    ''' _GUID timestamp. CreateThumbForNonCacheItem builds a row either as an empty placeholder or
    ''' from a PictureInfo that has no cache entry.
    ''' </summary>
    Public Function CreateColumnHeader(ByVal Name As String, ByVal Width As Integer) As System.Windows.Forms.ColumnHeader
        Dim nColHead As New System.Windows.Forms.ColumnHeader     'Die Spalten nicht als Objekt anlegen, sonst kann man doppelte Spalten anlegen
        With nColHead
            .Name = Name
            .Width = Width
            ' Each known column name maps to a localized header text and an alignment. Any other
            ' name becomes its own header text, centered.
            Select Case Name
                Case "!"
                    .Text = "!"
                    .TextAlign = HorizontalAlignment.Left
                Case "View_Titel"
                    .Text = _Resources(77)
                    .TextAlign = HorizontalAlignment.Left
                Case "View_CaptionName"
                    .Text = _Resources(78)
                    .TextAlign = HorizontalAlignment.Left
                Case "View_Artist"
                    .Text = _Resources(79)
                    .TextAlign = HorizontalAlignment.Center
                Case "View_Orientation"
                    .Text = _Resources(80)
                    .TextAlign = HorizontalAlignment.Center
                Case "View_Copyright"
                    .Text = _Resources(81)
                    .TextAlign = HorizontalAlignment.Center
                Case "View_Kommentar"
                    .Text = _Resources(82)
                    .TextAlign = HorizontalAlignment.Center
                Case "View_UserComment"
                    .Text = _Resources(83)
                    .TextAlign = HorizontalAlignment.Center
                Case "View_FolderName"
                    .Text = _Resources(84)
                    .TextAlign = HorizontalAlignment.Center
                Case "View_FileName"
                    .Text = _Resources(85)
                    .TextAlign = HorizontalAlignment.Center

                Case "View_Changed"
                    .Text = _Resources(86)
                    .TextAlign = HorizontalAlignment.Center
                Case "View_Created"
                    .Text = _Resources(87)
                    .TextAlign = HorizontalAlignment.Left
                Case "View_AccessDateTime"
                    .Text = _Resources(88)
                    .TextAlign = HorizontalAlignment.Left
                Case "View_Model"
                    .Text = _Resources(89)
                    .TextAlign = HorizontalAlignment.Left
                Case "View_Manufacturer"
                    .Text = _Resources(90)
                    .TextAlign = HorizontalAlignment.Center

                Case "View_ColumnDateTaken"
                    .Text = _Resources(91)
                    .TextAlign = HorizontalAlignment.Center

                Case "View_Size"
                    .Text = _Resources(92)
                    .TextAlign = HorizontalAlignment.Center
                Case "View_PixelResolution"
                    .Text = _Resources(93)
                    .TextAlign = HorizontalAlignment.Center
                Case Else
                    .Text = Name
                    .TextAlign = HorizontalAlignment.Center
            End Select
        End With
        Return nColHead
    End Function

    Private Sub InitDefaultColorMapping(ByRef brush() As Brush)
        mv_ThumbEnum = [Enum].GetNames(GetType(ThumbEnum)).Length
        ' The upper bound is mv_ThumbEnum plus the last search-pattern index. With 8 ThumbEnum
        ' names and 3 patterns the array runs 0..10, and patterns land on 8, 9 and 10. With no
        ' patterns GetUpperBound gives -1, so only the ThumbEnum slots exist.
        ReDim brush(mv_ThumbEnum + mv_SearchPattern.GetUpperBound(0))

        brush(0) = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DarkUpwardDiagonal, Color.White, Color.Yellow)
        brush(1) = New SolidBrush(Color.Gray)
        ' Slots 2 to 5 are the ones the LedColor values index, so their colours must stay in that
        ' order.
        brush(2) = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(10, 10), Color.WhiteSmoke, Color.Yellow)
        brush(3) = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(12, 12), Color.Cyan, Color.DarkBlue)
        brush(4) = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(11, 11), Color.White, Color.DarkCyan)
        brush(5) = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(12, 12), Color.Red, Color.Maroon)
        brush(6) = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(5, 0), Color.OrangeRed, Color.Cyan)
        ' The gradient spans a square of 160 plus twice the padding. With mv_ThumbPadding = 5 that
        ' is 170 × 170, ending on black raised by 0.2 brightness.
        brush(7) = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(160 + (mv_ThumbPadding << 1), 160 + (mv_ThumbPadding << 1)), Color.Black, RGBHSL.SetBrightness(Color.Black, Color.Black.GetBrightness + 0.2F))

        For i As Integer = 0 To mv_SearchPattern.Length - 1
            ' Each search pattern gets its own slot after the fixed ones, shading from its
            ' BackColor to a version 0.2 brighter.
            brush(i + mv_ThumbEnum) = New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(160 + (mv_ThumbPadding << 1), 160 + (mv_ThumbPadding << 1)), mv_SearchPattern(i).BackColor, RGBHSL.SetBrightness(mv_SearchPattern(i).BackColor, mv_SearchPattern(i).BackColor.GetBrightness + 0.2F))
        Next
    End Sub

    Private Sub DisposeDefaultColorMapping(ByRef brush() As Brush)
        ' An already-disposed palette has length 0 after the ReDim below, so a second call returns
        ' here.
        If brush Is Nothing OrElse brush.Length = 0 Then Exit Sub
        For i As Integer = 0 To brush.GetUpperBound(0)
            Try
                ' A failing or Nothing entry is swallowed so that every remaining brush is still
                ' disposed and every slot is cleared.
                brush(i).Dispose()
            Catch ex As Exception
            Finally
                brush(i) = Nothing
            End Try
        Next
        ' ByRef lets the caller's variable receive the empty array.
        ReDim brush(-1)
    End Sub

    Private Sub InitializeProc(ByVal caller As String, ByVal con As TreeNode) Handles mv_DirView.ChangeFolder
        ' The Static flag lives across calls of this method. It is set once a call passes the
        ' waiting stage and is checked only by calls that had to wait.
        Static inInitialize As Boolean = False

        AppFunctions.ProtokollAppendText("ViewMode: N->" & mv_Mode.ToString & " Mit Start von " & caller)

        If Disposed Then Exit Sub
        If Not _InitReady Then
            AppFunctions.ProtokollAppendText("CallByName Wait4Init von " & caller)
            ' The loop pumps messages every 50 ms until initialisation finishes. Because of
            ' DoEvents, this handler can be entered again while one call is still waiting.
            Do While True
                Application.DoEvents()
                Thread.Sleep(50)
                If _InitReady Then Exit Do
            Loop
            AppFunctions.ProtokollAppendText("CallByName Wait4Init beendet von " & caller)
            ' After waiting, the call gives up if another call has meanwhile begun initialising.
            If inInitialize Then Exit Sub
        End If
        ' Deferred defaults are loaded into the thumbnail manager once, on the first folder change
        ' after they were requested.
        If _LoadDefault4ThumbNailManagerDelayed Then
            _LoadDefault4ThumbNailManagerDelayed = False
            mv_ThumbManager.LoadProperties(_LoadDefaultsPropertySection)
        End If
        inInitialize = True
        ' The thumbnail manager stops before StopAllAction and before the lists are emptied, so it
        ' no longer delivers pictures for the old folder.
        mv_ThumbManager.StopAction()
        mv_StopAction = True

        AppFunctions.ProtokollAppendText("CallByName " & caller)
        StopAllAction()
        SetNoFocus(True)
        ShowImage(True, "")

        RaiseEvent NoFocus()

        SetupGridView()
        ' This fresh timestamp is handed to ReadVirtualDir together with the path.
        Me._GUID = Date.Now
        If mv_Mode <> ViewMode.DirectoryList Then
            Mode = ViewMode.DirectoryList
            RaiseEvent ModeChanged(ViewMode.DirectoryList)
        End If
        ' The virtual size is zeroed before the backing list is cleared under its lock, so the
        ' ListView is no longer asked for rows that are about to vanish.
        mv_VirtualListCount = 0
        mv_FileView.VirtualListSize = 0
        SyncLock _SyncListViewItems
            _ListViewItems.Clear()
        End SyncLock

        Try
            mv_IOWatcher.BeginInit()
            ' The caller is either a real path or a search-result label. The watcher is switched
            ' on only for an existing directory, and any exception while setting it up leaves it
            ' off.
            If caller.StartsWith("Suchergebnisse als Ordner:") Then
                mv_IOWatcher.EnableRaisingEvents = False
            ElseIf My.Computer.FileSystem.DirectoryExists(caller) Then
                mv_IOWatcher.Path = caller
                mv_IOWatcher.EnableRaisingEvents = True
            Else
                mv_IOWatcher.EnableRaisingEvents = False
            End If
        Catch
            mv_IOWatcher.EnableRaisingEvents = False
        Finally
            mv_IOWatcher.EndInit()
        End Try

        SyncLock _SyncReadVirtualDir
            ' ReadVirtualDir runs under _SyncReadVirtualDir, so two folder changes never read at
            ' the same time.
            ReadVirtualDir(caller, mv_SearchPattern, Me._GUID, con)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Resets the view for a new path like InitializeProc does, but without waiting for
    ''' initialisation and without reading the folder. It always raises ModeChanged, and it
    ''' tolerates a missing thumbnail manager or watcher.
    ''' </summary>
    Private Sub SetDirectoryPath(ByVal caller As String)
        If mv_Mode <> ViewMode.DirectoryList Then
            Mode = ViewMode.DirectoryList
        End If

        ThreadSaveStatusSet("")

        RaiseEvent ModeChanged(ViewMode.DirectoryList)
        mv_StopAction = True
        Me._GUID = Date.Now
        StopAllAction()
        SetNoFocus(False)
        ShowImage(True, "")

        RaiseEvent NoFocus()
        SetupGridView()

        If mv_ThumbManager IsNot Nothing Then mv_ThumbManager.StopAction()
        mv_FileView.VirtualListSize = 0
        mv_VirtualListCount = 0
        SyncLock _SyncListViewItems
            _ListViewItems.Clear()
        End SyncLock

        If mv_IOWatcher Is Nothing Then Exit Sub
        Try
            mv_IOWatcher.BeginInit()
            If caller.StartsWith("Suchergebnisse als Ordner:") Then
                mv_IOWatcher.EnableRaisingEvents = False
            ElseIf Directory.Exists(caller) Then
                mv_IOWatcher.Path = caller
                mv_IOWatcher.EnableRaisingEvents = True
            Else
                mv_IOWatcher.EnableRaisingEvents = False
            End If
        Catch
            mv_IOWatcher.EnableRaisingEvents = False
        Finally
            mv_IOWatcher.EndInit()
        End Try

    End Sub

    Private Function CreateThumbForNonCacheItem(ByVal PicInfo As PictureInfo) As ListViewItem
        If PicInfo Is Nothing Then
            ' The array has Columns.Count + 1 slots: slot 0 plus one per column. With 3 columns it
            ' holds 4 sub-items.
            Dim nsubitems(mv_FileView.Columns.Count) As ListViewItem.ListViewSubItem
            Dim cof As Integer = 1
            nsubitems(0) = New ListViewItem.ListViewSubItem
            For Each hc As System.Windows.Forms.ColumnHeader In mv_FileView.Columns
                ' A header without a name takes its text as name, so each sub-item carries a name
                ' matching its column.
                If String.IsNullOrEmpty(hc.Name) AndAlso hc.Text.StartsWith("") Then hc.Name = hc.Text
                nsubitems(cof) = New ListViewItem.ListViewSubItem With {.Name = hc.Name}
                nsubitems(cof).Text = ""
                nsubitems(cof).Tag = ""
                cof += 1
            Next
            Dim np As New ListViewItem(nsubitems, "")
            With np
                .Text = _Resources(95)
                ' A placeholder row carries no name and no Tag, so nothing keyed on a file path
                ' can match it.
                .Name = ""      'Wenn die Zeile einmal angezeigt wurde, Namen entfernen
                .Tag = Nothing
            End With
            Return np
        End If

        'Neuer Thumb wird nur temporär angezeigt und verweist nicht auf einen Cache-Eintrag.
        Dim nLVI As New ListViewItem(GetSubItemTexts(PicInfo), 0)
        With nLVI
            ' Name holds the full path, which DrawItem compares with the focused picture; Tag
            ' keeps the PictureInfo for drawing and sorting.
            .Text = PicInfo.DBInfo.FileName
            .Name = PicInfo.FileInfo.FullName
            .Tag = PicInfo
            Try
                ' The date-taken line appears only when the year is above 1, so an unset date is
                ' left out. The model line needs a non-blank model. A size of 1234567 appears as
                ' "1,234,567" with the culture's group separator.
                .ToolTipText = .Text & ControlChars.CrLf &
                            If(PicInfo.DBThumb.ExifDateTimeOriginal.Year > 1, _Resources(86) & ": " & PicInfo.DBThumb.ExifDateTimeOriginal.ToString & ControlChars.CrLf, "") &
                            If(String.IsNullOrWhiteSpace(PicInfo.DBThumb.ExifModel), "", _Resources(88) & ": " & PicInfo.DBThumb.ExifModel & ControlChars.CrLf) &
                            _Resources(80) & ": " & PicInfo.DBInfo.LastWriteTime.ToString & ControlChars.CrLf &
                            _Resources(79) & ": " & CLng(PicInfo.FileInfo.Length).ToString("#,##0") & ControlChars.CrLf &
                            _Resources(83) & ": " & FormatPixelSize(PicInfo.DBThumb.PixelCount) & ControlChars.CrLf &
                            _Resources(94) & ": " & TranslateAttributes(PicInfo.FileInfo.Attributes)
            Catch exi As Exception
                ' A failed tooltip is only logged, and the row is still returned.
                AppFunctions.ProtokollAppendText("Bildinformation konnte nicht erstellt werden " & .Text & "#" & exi.Message)
            End Try
        End With
        Return nLVI
    End Function

End Class
End Namespace
