Imports Library
Imports System.IO.File
Imports Component
Imports RenraRia.Localization
Imports RenraRia.Win32
Imports Forms.Extensions
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace Thumbnail
  Partial Public Class View

#Region "Declarations"

#Region "Private"

#End Region

#End Region
#Region "Methods"

#Region "Private"

#Region "Core"


#Region "Add_ListViewItem"
    ''' <summary>
    ''' Builds the cells of one list entry: slot 0 is an empty cell, then one cell per column of
    ''' mv_FileView in column order, so a view with 3 columns yields 4 cells and the cell for column
    ''' k sits at index k + 1. GetSubItemTexts relies on this layout and overwrites slot 0 with the
    ''' file name.
    ''' </summary>
    Private Function CreateListViewSubItems(ByVal PictureInfo As PictureInfo) As ListViewItem.ListViewSubItem()
      Dim _PictureInfo As New List(Of ListViewItem.ListViewSubItem)
      Dim idx As Integer = 1
      ' xxCheckBoxxx
      _PictureInfo.Add(New ListViewItem.ListViewSubItem)

      ' idx starts at 1 and is raised once per column, so it always points at the cell just added
      ' for tc.
      For Each tc As System.Windows.Forms.ColumnHeader In Me.mv_FileView.Columns
            ' A column without a name whose header text begins with _Resources(97) takes its text
            ' as its name, so the Select below and the Details menu, which look columns up by
            ' name, can find it.
            If String.IsNullOrEmpty(tc.Name) Then
              If tc.Text.StartsWith(_Resources(97)) Then
                tc.Name = tc.Text
              End If
            End If

            Dim _Text As String
            _PictureInfo.Add(New ListViewItem.ListViewSubItem With {.Name = tc.Name})
            ' Columns are matched by their localized name. Tag keeps the raw value (size, date,
            ' number) next to the display text, so sorting can compare values rather than
            ' formatted strings.
            Select Case tc.Name
              Case _Resources(99) ' Name
                _PictureInfo(idx).Text = PictureInfo.DBInfo.FileName
                _PictureInfo(idx).Tag = PictureInfo.FileInfo.FullName
              Case _Resources(98) ' Path
                _PictureInfo(idx).Text = PictureInfo.FileInfo.DirectoryName
              Case _Resources(100) ' Length
                _PictureInfo(idx).Text = FormatBytes(PictureInfo.FileInfo.Length)
                _PictureInfo(idx).Tag = PictureInfo.FileInfo.Length
              Case _Resources(101) ' Extension
                ' Substring(1) drops the leading dot, so ".JPG" is shown as "JPG".
                _PictureInfo(idx).Text = PictureInfo.FileInfo.Extension.Substring(1)
              Case _Resources(102) ' LastWriteTime
                _PictureInfo(idx).Text = PictureInfo.FileInfo.LastWriteTime.ToString
                _PictureInfo(idx).Tag = PictureInfo.FileInfo.LastWriteTime
              Case _Resources(79) ' ExifMake
                If PictureInfo.DBThumb.ExifMake IsNot Nothing Then
                  _PictureInfo(idx).Text = PictureInfo.DBThumb.ExifMake.Trim
                End If
              Case _Resources(80) ' ExifModel
                If PictureInfo.DBThumb.ExifModel IsNot Nothing Then
                  _PictureInfo(idx).Text = PictureInfo.DBThumb.ExifModel.Trim
                End If
              Case _Resources(81) ' ExifArtist
                If PictureInfo.DBThumb.ExifArtist IsNot Nothing Then
                  _Text = PictureInfo.DBThumb.ExifArtist.Trim
                  If IsCharSetUTF8(_Text) Then
                    _Text = ConvertUTF82Ansi(_Text)
                  End If
                  _PictureInfo(idx).Text = _Text
                End If
              Case _Resources(84) ' ExifDateTimeOriginal
                ' A year of 1 is the DateTime default, meaning no capture date; the cell then
                ' stays blank, but the Tag still gets the date.
                If PictureInfo.DBThumb.ExifDateTimeOriginal.Year > 1 Then
                  _PictureInfo(idx).Text = PictureInfo.DBThumb.ExifDateTimeOriginal.ToString
                End If
                _PictureInfo(idx).Tag = PictureInfo.DBThumb.ExifDateTimeOriginal
              Case _Resources(82) ' ExifExposureTime
                If PictureInfo.DBThumb.ExifExposureTime IsNot Nothing Then
                  _PictureInfo(idx).Text = PictureInfo.DBThumb.ExifExposureTime.ToStringEx(True)
                  _PictureInfo(idx).Tag = PictureInfo.DBThumb.ExifExposureTime.ToDouble
                End If
              Case _Resources(83) ' ExifFNumber
                If PictureInfo.DBThumb.ExifFNumber IsNot Nothing Then
                  _PictureInfo(idx).Text = Math.Round(PictureInfo.DBThumb.ExifFNumber.ToDouble, 1).ToString
                  _PictureInfo(idx).Tag = PictureInfo.DBThumb.ExifFNumber.ToDouble
                End If
              Case _Resources(86) ' ExifFocalLength
                If PictureInfo.DBThumb.ExifFocalLength IsNot Nothing Then
                  _PictureInfo(idx).Text = Math.Round(PictureInfo.DBThumb.ExifFocalLength.ToDouble, 2).ToString
                  _PictureInfo(idx).Tag = PictureInfo.DBThumb.ExifFocalLength.ToDouble
                End If
              Case _Resources(85) ' ExifISOSpeedRatings
                ' An ISO value of 0 leaves the cell blank, while the Tag keeps the 0 for sorting.
                If PictureInfo.DBThumb.ExifISOSpeedRating > 0 Then
                  _PictureInfo(idx).Text = PictureInfo.DBThumb.ExifISOSpeedRating.ToString
                End If
                _PictureInfo(idx).Tag = PictureInfo.DBThumb.ExifISOSpeedRating
              Case _Resources(74) ' Width
                _PictureInfo(idx).Text = PictureInfo.DBThumb.Width.ToString
                _PictureInfo(idx).Tag = PictureInfo.DBThumb.Width
              Case _Resources(75) ' Height
                _PictureInfo(idx).Text = PictureInfo.DBThumb.Height.ToString
                _PictureInfo(idx).Tag = PictureInfo.DBThumb.Height
              Case _Resources(76) ' Axle
                ' Shows width, _Resources(106) and height together, but sorts by the pixel count
                ' in the Tag.
                _PictureInfo(idx).Text = PictureInfo.DBThumb.Width.ToString & _Resources(106) & PictureInfo.DBThumb.Height.ToString
                _PictureInfo(idx).Tag = PictureInfo.DBThumb.PixelCount
              Case _Resources(77) ' PixelCount
                _PictureInfo(idx).Text = FormatPixelSize(PictureInfo.DBThumb.PixelCount)
                _PictureInfo(idx).Tag = PictureInfo.DBThumb.PixelCount
            End Select

            idx += 1
          Next
      Return _PictureInfo.ToArray
    End Function


#End Region
    ''' <summary>
    ''' Raised by the thumbnail manager, possibly off the UI thread, so StatusOff is marshalled
    ''' through Invoke. Exceptions from Invoke are swallowed, for example when the list has no
    ''' window handle.
    ''' </summary>
    Public Sub ThumbManagerCacheEmpty() Handles mv_ThumbManager.CacheEmpty
      Try
        If Not mv_FileView.IsDisposed Then
          mv_FileView.Invoke(New SubWithNoParam(AddressOf StatusOff))
        End If
      Catch ex As InvalidOperationException
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' Counterpart of ThumbManagerCacheEmpty: marshals StatusOn to the UI thread and ignores any
    ''' exception.
    ''' </summary>
    Public Sub ThumbManagerCacheUsed() Handles mv_ThumbManager.CacheInUse
      Try
        mv_FileView.Invoke(New SubWithNoParam(AddressOf StatusOn))
      Catch ex As InvalidOperationException
      Catch ex As Exception
      End Try
    End Sub

    ''' <summary>
    ''' While the cache is in use, the directory status line turns red, but only when that line is
    ''' enabled. Update repaints the list at once.
    ''' </summary>
    Private Sub StatusOn()
      If Me._bDirStatusLine Then
        If Me.mv_DirView.Status.ForeColor <> Color.Red Then
          Me.mv_DirView.StatusColor(Color.Red)
        End If
      End If
      Me.mv_FileView.Update()
    End Sub

    ''' <summary>
    ''' Restores the idle colour for the current mode: green for DirectoryList, blue for
    ''' PictureList. Other modes keep their colour.
    ''' </summary>
    Private Sub StatusOff()
      If Me._bDirStatusLine Then
        Select Case Me.mv_Mode
          Case ViewMode.DirectoryList
            Me.mv_DirView.StatusColor(Color.Green)
          Case ViewMode.PictureList
            Me.mv_DirView.StatusColor(Color.Blue)
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Hands each file in mv_oFoundFiles to the thumbnail manager, with its index as list position.
    ''' Whatever way the method ends, the Finally empties both file lists.
    ''' </summary>
    Private Sub LoadMissingPictureInfo()
      Try
        Dim _Info As RenraRia.File.FileInfo
        Dim _Tick As DateTime

        Try
          For x = 0 To mv_oFoundFiles.Count - 1
            ' Timeout and check if form is closing
            _Tick = Now.AddSeconds(30)
            Do
              ' Checked on every retry, so the loop stops once the view or the manager has been
              ' disposed.
              If Me.Disposed OrElse mv_ThumbManager.Disposed Then
                ' Exit...
                Exit Sub
              End If
              _Info = mv_oFoundFiles(x)
              Dim Res As Manager.ApplyInfo = mv_ThumbManager.ApplyPictureInfo(_Info, x, _GUID, False)
              Select Case Res
                Case Manager.ApplyInfo.Error, Manager.ApplyInfo.NotExist
                  ' Start anyway...
                  Exit Do
                Case Manager.ApplyInfo.Abort
                  Exit Sub
                Case Manager.ApplyInfo.InProgress
                  ' Start anyway...
                  Exit Do
                Case Manager.ApplyInfo.Busy
                  ' Pumps messages and waits 10 ms before asking again, so a Busy manager is
                  ' polled about every 10 ms.
                  System.Windows.Forms.Application.DoEvents()
                  Thread.Sleep(10)
                  If Now <= _Tick Then
                    ' Try again
                  Else
                    Exit Sub
                  End If
                Case Manager.ApplyInfo.Basic, Manager.ApplyInfo.Ready, Manager.ApplyInfo.Cache
                  ' Done from Cache...
                  Exit Do
                Case Else
                  Exit Do
              End Select
            Loop
          Next
        Catch ex As System.Threading.ThreadAbortException
          Exit Sub
        Catch ex As Exception
          Exit Sub
        End Try
      Finally
        If mv_oFoundFiles IsNot Nothing Then
          mv_oFoundFiles.Clear()
        End If

        If _oAudioFiles IsNot Nothing Then
          _oAudioFiles.Clear()
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Joins the patterns and appends one more "/". For ".jpg/" and ".png/" the result is
    ''' ".jpg/.png//". An empty array gives just "/".
    ''' </summary>
    Public Shared Function GenerateTestPattern(ByVal Pattern As PatternInfo()) As String
      Dim extFilterDirty = New String(Pattern.GetUpperBound(0)) {}

      For i = 0 To extFilterDirty.GetUpperBound(0)
        extFilterDirty(i) = Pattern(i).Pattern
      Next
      Return String.Join("", extFilterDirty) & "/"
    End Function

    ''' <summary>
    ''' Matches the lower-cased extension plus "/" as a substring. For "A.JPG", ".jpg/" is found in
    ''' ".jpg/.png//". ".jp/" is not found, because the "/" must follow the full extension. A file
    ''' without an extension is always rejected.
    ''' </summary>
    Public Shared Function TestPattern(ByVal FileName As String, ByVal extFilter As String) As Boolean
      Dim _FileExt As String = System.IO.Path.GetExtension(FileName).ToLower

      If String.IsNullOrEmpty(_FileExt) Then
        Return False
      Else
        Return extFilter.Contains(_FileExt & "/")
      End If
    End Function

    ''' <summary>
    ''' On disable, it records whether the list had focus. On the next enable, it gives the focus
    ''' back only in that case, and only once.
    ''' </summary>
    Private Sub SetViewEnabled(ByVal Enabled As Boolean)
      If Enabled Then
        Me.mv_FileView.Enabled = True
        If _FocusOnEnabled Then
          _FocusOnEnabled = False
          If Not Me.mv_FileView.Focused Then
            Me.mv_FileView.Select()
          End If
        End If
      Else
        If Me.mv_FileView.Focused Then
          _FocusOnEnabled = True
        Else
          _FocusOnEnabled = False
        End If
        Me.mv_FileView.Enabled = False
      End If
    End Sub

    ''' <summary>
    ''' Must run before LoadFiles. It blocks, while still pumping messages, until _InitReady is set,
    ''' then sets mv_VirtualAdd so LoadFiles defers the VirtualListSize updates.
    ''' </summary>
    Public Sub VirtualFilesAddStart(ByVal VListCount As Integer, ByVal AddDelay As Double)
      While Not _InitReady
        Application.DoEvents()
        Thread.Sleep(50)
      End While

      ' Loads the delayed thumbnail manager settings on the first batch only, because the flag is
      ' cleared here.
      If _LoadDefault4ThumbNailManagerDelayed Then
        _LoadDefault4ThumbNailManagerDelayed = False
        Me.mv_ThumbManager.LoadProperties(_LoadDefaultsPropertySection)
      End If

      mv_FileView.AllowDrop = False
      Me._ListViewItems.Capacity = VListCount
      mv_VirtualRedrawDelay = AddDelay
      ' The first visible update of the list is due AddDelay ms from now; ReadVirtualDir passes
      ' 250.
      mv_VirtualRedrawTimePoint = Now.AddMilliseconds(mv_VirtualRedrawDelay)
      mv_VirtualAdd = True
    End Sub

    ''' <summary>
    ''' Ends a batch begun by VirtualFilesAddStart. It publishes the final count, re-enables drop
    ''' and sorts once, because LoadFiles does not sort while mv_VirtualAdd is set.
    ''' </summary>
    Public Sub VirtualFilesAddEnd()
      mv_FileView.VirtualListSize = mv_VirtualListCount
      mv_VirtualAdd = False
      mv_FileView.AllowDrop = True
      ' Leaves room for 20 more entries beyond the current count.
      Me._ListViewItems.Capacity = mv_VirtualListCount + 20

      If mv_SortName IsNot Nothing Then
        If mv_SortName.Length > 0 Then
          Sort()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Schedules the next deferred list update. With more than 100 entries the delay doubles each
    ''' time: 250, 500, …, 8000, then 16000, which exceeds 10000 and jumps to 60000. Any later
    ''' doubling exceeds 10000 again and falls back to 60000. With 100 entries or fewer the delay
    ''' stays the same.
    ''' </summary>
    Private Sub VirtualIncrease()
      Dim _c = mv_VirtualListCount

      If _c > 100 Then
        mv_VirtualRedrawDelay *= 2
        If mv_VirtualRedrawDelay > 10000 Then
          mv_VirtualRedrawDelay = 60000
        End If
      End If
      mv_VirtualRedrawTimePoint = Now.AddMilliseconds(mv_VirtualRedrawDelay)
    End Sub

    Private Function GetVolumeName(ByVal Path As String) As String
      If String.IsNullOrEmpty(Path) Then
        Return _Empty
      Else
        Dim _r = System.IO.Path.GetPathRoot(Path)

        If String.IsNullOrEmpty(_r) AndAlso Path.Contains("://") Then
          Dim _US As Uri = Nothing

          If Uri.TryCreate(Path, UriKind.Absolute, _US) Then
            Return _US.Scheme & "://" & _US.Host
          Else
            Return _Empty
          End If
        Else
          Return _r
        End If
      End If
    End Function

    ''' <summary>
    ''' Appends the matching files behind the current entries. It returns False when there are no
    ''' patterns, no matches, or the user cancels at a volume prompt.
    ''' </summary>
    Private Function LoadFiles(ByVal oFiles As RenraRia.File.FileInfo(), ByVal PatternInfo As PatternInfo(), ByVal ViewStatus As DateTime,
                               Optional ByVal EnableStopAction As Boolean = True) As Boolean
      If PatternInfo Is Nothing OrElse PatternInfo.Length = 0 Then
        Return False
      End If

      mv_StopAction = False
      mv_oFoundFiles.Clear()
      _oAudioFiles.Clear()

      Try
        Dim _Pattern = GenerateTestPattern(PatternInfo)

        For Each _File In oFiles
          Dim _Ext As String = System.IO.Path.GetExtension(_File.FullName).ToLower
          ' A file without an extension is neither matched nor checked for a cover file.
          If Not String.IsNullOrEmpty(_Ext) Then
            If _Pattern.Contains(_Ext & "/") Then
              mv_oFoundFiles.Add(_File)
            End If

            ' Collects a file with the same name and the AlbumCoverFilenameExt extension whenever
            ' one exists, even if the file itself did not match the patterns.
            Dim _OF2 As String = System.IO.Path.ChangeExtension(_File.FullName, AlbumCoverFilenameExt)
            Dim _FI As RenraRia.File.FileInfo = _File.Clone(_OF2)
            If _FI.Exists Then
              _oAudioFiles.Add(_FI)
            End If
          End If
        Next
      Finally

      End Try

      If mv_oFoundFiles.Count = 0 Then
        Return False
      End If

      Dim _VirtualListCountOld = mv_VirtualListCount
      Dim _VirtualListSizeCount = mv_VirtualListCount + mv_oFoundFiles.Count
      ' Nothing placeholders reserve list positions old count … new count − 1 under the lock. The
      ' thumbnail manager later fills each entry at the index i passed below.
      Dim _NewListViewItems() As ListViewItem = New ListViewItem(mv_oFoundFiles.Count - 1) {}

      SyncLock _SyncListViewItems
        _ListViewItems.AddRange(_NewListViewItems)
      End SyncLock

      If mv_Status IsNot Nothing Then
        mv_Status.Text = _Resources(78) & _VirtualListSizeCount
      End If

      Dim _FilePoint As String = Nothing
      Dim _FileIndex As Integer = -1

      ' i is the list position and _FileIndex the index in mv_oFoundFiles. Both advance together,
      ' starting from 0 and the old count.
      For i = _VirtualListCountOld To _VirtualListSizeCount - 1
        _FileIndex += 1
        Dim _Path As String = GetVolumeName(mv_oFoundFiles(_FileIndex).FullName)

        ' The volume is prepared only when it differs from the previous file's, so a run of files
        ' on one drive triggers a single check.
        If Not _Path.Equals(_FilePoint, StringComparison.OrdinalIgnoreCase) Then
          Select Case mv_ThumbManager.StartPictureInfoFromVolume(_Path)
            Case Manager.DriveMsg.NotReady
              'busy...
              Dim _bDone As Boolean = False
              Dim _DialogResult As RenraRia.MessageBox.eButton

              ' Repeats the prompt until Retry finds the volume ready. Ignore skips only this
              ' file; since _FilePoint is not updated, the next file on the same volume is checked
              ' again.
              Do
                _DialogResult = RenraRia.MessageBox.Message.Show(Me.mv_FileView, _Resources(103) & vbTab & _Resources(104), mv_oFoundFiles(_FileIndex).FullName, RenraRia.MessageBox.eIcon.Warning, RenraRia.MessageBox.eButton.Cancel Or RenraRia.MessageBox.eButton.Retry Or RenraRia.MessageBox.eButton.Ignore Or RenraRia.MessageBox.eButton.Help, RenraRia.MessageBox.eButton.Retry, _Resources(105))
                Select Case _DialogResult
                  Case RenraRia.MessageBox.eButton.Cancel
                    mv_oFoundFiles.Clear()
                    _oAudioFiles.Clear()
                    mv_FileView.SuspendLayout()
                    ' On Cancel, only the entries before this file stay visible: count and list
                    ' size become i.
                    mv_VirtualListCount = i
                    If mv_VirtualAdd Then
                      mv_FileView.VirtualListSize = mv_VirtualListCount
                    Else
                      mv_FileView.VirtualListSize = i
                    End If
                    mv_FileView.ResumeLayout()
                    Return False
                  Case RenraRia.MessageBox.eButton.Retry
                    If mv_ThumbManager.StartPictureInfoFromVolume(_Path) = Manager.DriveMsg.IsReady Then
                      _bDone = True
                    End If
                  Case RenraRia.MessageBox.eButton.Ignore
                    Continue For
                End Select
              Loop While Not _bDone
          End Select
          _FilePoint = _Path
        End If
        ' Files that vanished since the listing get no basic info, but their list position still
        ' stays counted.
        If mv_oFoundFiles(_FileIndex).Exists Then
          Select Case mv_ThumbManager.BasicPictureInfo(mv_oFoundFiles(_FileIndex), i, ViewStatus)
            Case Manager.ApplyInfo.Abort
              ' Abort stops the loop, yet the count below is still raised by the full number of
              ' matches.
              Exit For
          End Select
        End If
      Next

      mv_FileView.SuspendLayout()
      mv_VirtualListCount = _VirtualListSizeCount
      ' In a batch, the visible size is raised only once the redraw time point has passed, which
      ' limits redraws on large folders. VirtualFilesAddEnd sets the final size.
      If mv_VirtualAdd Then
        If Now > mv_VirtualRedrawTimePoint Then
          mv_FileView.VirtualListSize = mv_VirtualListCount
          VirtualIncrease()
        End If
      Else
        mv_FileView.VirtualListSize = _VirtualListSizeCount
      End If
      mv_FileView.ResumeLayout()
      mv_oFoundFiles.Clear()
      _oAudioFiles.Clear()

      If Not mv_VirtualAdd AndAlso mv_SortName IsNot Nothing AndAlso mv_SortName.Length > 0 Then
        ' Refresh...
        Sort()
      End If

      Return True
    End Function

#End Region

#End Region

#End Region

  End Class

End Namespace
