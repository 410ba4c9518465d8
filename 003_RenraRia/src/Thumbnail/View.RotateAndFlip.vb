' Rotates, auto-rotates and flips the selected pictures on worker threads, keeps the list view's
' selection across refreshes, and repaints single thumbnails. Each *ProgressBarParameter function
' builds a thread and its parameter object, along with a preferred dialog position. The matching
' _Do* sub then runs on that thread. It walks the files, drives the progress dialog, saves each
' picture and collects failure lines. It then reports a count through mv_FileView.Invoke and shows
' the collected lines in a frmInfo. SaveSelect/RestoreSelect and the RefreshThumbnail overloads
' reach the list view through mv_FileView.Invoke.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Forms
Imports ZLibNet
Imports RenraRia
Imports RenraRia.Dialoge.Progress

Namespace Thumbnail
Partial Public Class View
	Implements IDisposable, Initialization.Initable, Localization.ILocalizationResource

#Region "_enum"
#End Region
#Region "_event"
#End Region

#Region "_structure"
#End Region

#Region "_variable"

#Region "delegate"
#End Region
#End Region

#Region "_function"
	''' <summary>
	''' Builds one line per error, in the form "Name=Description,Creator". The numeric code is shown
	''' as its Mail.MailWrapper.ErrorNr enum name, or as the bare number if no member matches.
	''' </summary>
	Private Function _GetCauseDetailString(ByVal e As ErrorContainer) As String
		Dim iCount As Integer = e.Count

		' An empty container yields the fixed resource text 140 instead of an empty string.
		If iCount = 0 Then
			Return _Resources(140)
		Else
			Dim sBuilder As New Text.StringBuilder

			For i As Integer = 0 To e.Count - 1
				Dim err As ErrorSingle = e(i)
				sBuilder.AppendLine(CType(err.Number, Mail.MailWrapper.ErrorNr).ToString & "=" & err.Description & "," & err.Creator)
				err = Nothing
			Next
			Return sBuilder.ToString
		End If
	End Function

	''' <summary>
	''' Prepares the rotation job without starting the thread. Left/Top return where the progress
	''' dialog should appear, with -1 meaning the default position. _DoRotate later reads
	''' ProgressDialog from the returned object, and this function does not set it.
	''' </summary>
	Private Function _RotateProgressBarParameter(ByVal Threadstart As ParameterizedThreadStart, ByVal nRotateDegree As Picture.JPEG.RotateDegrees, ByRef Left As Integer, ByRef Top As Integer) As Dialoge.Progress.ProgressBar.ProgressBarParameter
		Dim oThread As New Thread(Threadstart)
		' The worker uses the application culture, so any formatted text it produces matches the
		' UI.
		oThread.CurrentCulture = My.Application.Culture
		oThread.Priority = ThreadPriority.Highest
		Dim sParam As New MyPictureProgressBarRotateParam
		sParam.Parameter = SelectedFiles()
		sParam.Thread = oThread
		' Count is the number of selected indices, which is taken separately from the file array
		' returned by SelectedFiles().
		sParam.Count = mv_FileView.SelectedIndices.Count
		sParam.Degrees = nRotateDegree

		'-1 default for top / left
		Left = -1
		Top = -1

		Dim oForm As Form = mv_FileView.FindForm()
		Dim eState As FormWindowState = oForm.WindowState

		' Only a normal window is checked; maximized and minimized windows keep -1/-1.
		Select Case eState
			Case FormWindowState.Normal
				' Allows 64 pixels below the form. Example: Top 500 plus Height 400 plus 64 gives
				' 964, which is less than a working-area height of 1040, so the defaults stay.
				' With Height 500 the sum is 1064, so the dialog goes to Left = form.Left and Top
				' = 1000, right under the form.
				Dim iBottom As Integer = oForm.Top + oForm.Height + 64
				Dim iScreenY As Integer = My.Computer.Screen.WorkingArea.Height
				If iBottom < iScreenY Then
					'can be shown at the current position
					Exit Select
				End If
				'change of vertical position needed
				Left = oForm.Left
				Top = oForm.Top + oForm.Height

		End Select
		oForm = Nothing

		Return sParam
	End Function

	''' <summary>
	''' Thread body for rotation. The Finally closes the progress dialog whenever one was obtained,
	''' whichever path is taken.
	''' </summary>
	Private Sub _DoRotate(ByVal Parameter As Object)
		Dim ofiFiles As File.FileInfo() = Nothing
		Dim nRotation As Picture.JPEG.RotateDegrees
		Dim ProgressDialog As dlgProgress = Nothing
		' counter
		Dim nCount As Integer = 0

		Try
			Dim sParam As MyPictureProgressBarRotateParam = TryCast(Parameter, MyPictureProgressBarRotateParam)
			If sParam Is Nothing Then
				'NOP
			Else
				ofiFiles = TryCast(sParam.Parameter, File.FileInfo())
				' An empty selection only closes the dialog; no watcher suspension, refresh or
				' message happens.
				If ofiFiles.Length = 0 Then
					sParam.ProgressDialog.ThreadingSave_Close()
				Else
					nRotation = sParam.Degrees
					Dim oThread As Thread = sParam.Thread
					ProgressDialog = sParam.ProgressDialog
					sParam = Nothing

					Dim sMessage As New List(Of String)
					Dim sTitle As String = String.Empty

					' The loop's writes happen while the watcher is suspended. The thumbnails are
					' refreshed explicitly once the loop ends.
					SuspendWatcher()

					For i As Integer = 0 To ofiFiles.GetUpperBound(0)
						' The stop flag is checked before each file, so a file already being
						' processed is always finished.
						If ProgressDialog.IsStopped Then Exit For
						ProgressDialog.ThreadingSave_PerformProgress()
						ProgressDialog.ThreadingSave_SetStatusText(ofiFiles(i).DisplayName)
						' Else: rotate the image
						Dim oPict As New Picture.Picture(ofiFiles(i), False, True)
						Try
							If oPict.Rotate(nRotation, sTitle) Then
								' Errors are cleared after a successful rotate, so any errors
								' listed below come only from Save.
								oPict.Error.Clear()
								Dim sSave As String = String.Empty
								If oPict.Save(sSave) Then
									'#Label00187=Success
									nCount += 1
								ElseIf Picture.Picture.IsFileRaw(ofiFiles(i).Extension) AndAlso TypeOf oPict.SourceClass Is Picture.Tiff Then
									'SPECIAL: If a tiff has been saved with the true image as well a thumbnail, ignore the error, because the picture is not writable by design
									' #Label00182=Error on save!
									nCount += 1
								Else
									sMessage.Add(String.Concat(ofiFiles(i).FullName, "=", _Resources(144)))
									'#Label00183=Cause:
									If oPict.Error.Count > 0 Then
										Dim err As ErrorSingle() = oPict.Error.Errors
										For e As Integer = 0 To err.Length - 1
											With err(e)
												' Each error line is built inside its own Try, so an
												' entry whose fields cannot be converted (for
												' example, a Cause that is Nothing) is skipped
												' without losing the rest.
												Try
													'#Label00184=Number=
													'#Label00185=Description=
													'#Label00186=Creator=
													sMessage.Add(String.Concat(ControlChars.Quote,
																		   CStr(.Number), "=",
																		   .Description, ",",
																		   .Creator, ControlChars.Quote, "(", .Cause.ToString, ")"))
												Catch '#Label00083=n.v.
												End Try
											End With
										Next
									End If
								End If
							Else
								' When Rotate fails, sTitle holds the text written by Rotate. The
								' variable is shared across iterations and not reset.
								sMessage.Add(String.Concat(ofiFiles(i).FullName, "=", sTitle))
							End If
						Finally
							' The picture is disposed even if Rotate or Save throws.
							If oPict IsNot Nothing Then oPict.Dispose()
						End Try
					Next
					ResumeWatcher()

					'ok, now update thumbnails
					ThreadSaveRefreshThumbnails(ofiFiles)
					' "Info: {0} from {1} files were rotated!"
					mv_FileView.Invoke(_SubInfoMessage, String.Format(_Resources(142), nCount, ofiFiles.Length))

					' nCount counts successes only, and ofiFiles.Length is the full selection even
					' after a stop. Example: 5 files, stopped after 3, 2 saved gives "2 from 5".
					' The detail window appears only when there was at least one failure line.
					If sMessage.Count > 0 Then
						'display result 
						Dim frmInfo As New frmInfo
						frmInfo.Text = _Resources(95)
						With frmInfo.Info
							For Each item As String In sMessage
								.AppendText(item & Environment.NewLine)
							Next
						End With
						frmInfo.ShowDialog()
					End If
				End If
			End If
		Finally
			If ProgressDialog IsNot Nothing Then ProgressDialog.ThreadingSave_Close()
		End Try
	End Sub
	''' <summary>
	''' Shows a short informational popup with only an Ok button over Form(), titled with the
	''' product name.
	''' </summary>
	Private Sub _RotateInfoOnLeave(ByVal Text As String)
		RenraRia.MessageBox.Message.ShowPopup(Form(),
			   2.5F,
			   Text,
			   Application.ProductName,
			   RenraRia.MessageBox.eIcon.Information,
			   RenraRia.MessageBox.eButton.Ok,
			   RenraRia.MessageBox.eButton.Ok,
			   String.Empty)
	End Sub

	''' <summary>
	''' Auto-rotation differs from _DoRotate in four ways: it calls ExifRotate, skips files whose
	''' type is not writeable, does not suspend the watcher and does not refresh thumbnails
	''' afterwards.
	''' </summary>
	Private Sub _DoAutoRotate(ByVal Parameter As Object)
		Dim ofiFiles As File.FileInfo() = Nothing
		Dim ProgressDialog As dlgProgress = Nothing
		' counter
		Dim nCount = 0

		Try
			Dim sParam As Dialoge.Progress.ProgressBar.ProgressBarParameter = TryCast(Parameter, Dialoge.Progress.ProgressBar.ProgressBarParameter)
			If sParam Is Nothing Then
				'NOP
			Else
				ofiFiles = TryCast(sParam.Parameter, File.FileInfo())
				If ofiFiles.Length = 0 Then
					sParam.ProgressDialog.ThreadingSave_Close()
				Else
					Dim oThread As Thread = sParam.Thread
					ProgressDialog = sParam.ProgressDialog
					sParam = Nothing

					Dim sMessage As New List(Of String)
					Dim sTitle As String = String.Empty

					For i As Integer = 0 To ofiFiles.GetUpperBound(0)
						If ProgressDialog.IsStopped Then Exit For
						ProgressDialog.ThreadingSave_PerformProgress()
						ProgressDialog.ThreadingSave_SetStatusText(ofiFiles(i).DisplayName)
						' no way to rotate a pic, when we have no access to meta
						If Picture.Picture.IsFileTypeWriteable(ofiFiles(i).Extension) Then
							Dim oPict As New Picture.Picture(ofiFiles(i), False, False)
							Try
								' Errors are cleared after a successful ExifRotate, so any failure
								' details listed below come only from Save.
								If oPict.ExifRotate(sTitle) Then
									oPict.Error.Clear()
									Dim sSave As String = String.Empty
									'#Label00187=Success
									If oPict.Save(sSave) Then
										nCount += 1
									Else
										sMessage.Add(String.Concat(ofiFiles(i).FullName, "=", _Resources(144))) ' "can't save")
										'#Label00183=Cause:
										If oPict.Error.Count > 0 Then
											Dim err As ErrorSingle() = oPict.Error.Errors
											For e As Integer = 0 To err.Length - 1
												With err(e)
													Try
														'#Label00184=Number=
														'#Label00185=Description=
														'#Label00186=Creator=
														sMessage.Add(String.Concat(ControlChars.Quote,
																				   CStr(.Number), "=",
																				   .Description, ",",
																				   .Creator, ControlChars.Quote, "(", .Cause.ToString, ")"))
													Catch '#Label00083=n.v.
													End Try
												End With
											Next
										End If
									End If
								Else
									sMessage.Add(String.Concat(ofiFiles(i).FullName, "=", sTitle))
								End If
							Finally
								If oPict IsNot Nothing Then oPict.Dispose()
							End Try
						End If
					Next

					' "Info: {0} from {1} files were rotated!"
					mv_FileView.Invoke(_SubInfoMessage, String.Format(_Resources(142), nCount, ofiFiles.Length))

					If sMessage.Count > 0 Then
						'display result 
						Dim frmInfo As New frmInfo
						frmInfo.Text = _Resources(95)
						With frmInfo.Info
							For Each item As String In sMessage
								.AppendText(item & Environment.NewLine)
							Next
						End With
						frmInfo.ShowDialog()
					End If
				End If
			End If
		Finally
			If ProgressDialog IsNot Nothing Then ProgressDialog.ThreadingSave_Close()
		End Try
	End Sub

	''' <summary>
	''' Same as _RotateProgressBarParameter, but carries a Flip value, and the dialog placement
	''' follows the same 64-pixel rule.
	''' </summary>
	Private Function _FlipProgressBarParameter(ByVal Threadstart As ParameterizedThreadStart, ByVal Flip As Picture.Flip, ByRef Left As Integer, ByRef Top As Integer) As Dialoge.Progress.ProgressBar.ProgressBarParameter
		Dim oThread As New Thread(Threadstart)
		oThread.CurrentCulture = My.Application.Culture
		oThread.Priority = ThreadPriority.Highest
		Dim sParam As New MyPictureProgressBarFlipParam
		sParam.Parameter = SelectedFiles()
		sParam.Thread = oThread
		sParam.Count = mv_FileView.SelectedIndices.Count
		sParam.Flip = Flip

		'-1 default for top / left
		Left = -1
		Top = -1

		Dim oForm As Form = mv_FileView.FindForm()
		Dim eState As FormWindowState = oForm.WindowState

		Select Case eState
			Case FormWindowState.Normal
				Dim iBottom As Integer = oForm.Top + oForm.Height + 64
				Dim iScreenY As Integer = My.Computer.Screen.WorkingArea.Height
				If iBottom < iScreenY Then
					'can be shown at the current position
					Exit Select
				End If
				'change of vertical position needed
				Left = oForm.Left
				Top = oForm.Top + oForm.Height

		End Select
		oForm = Nothing

		Return sParam
	End Function

	''' <summary>
	''' Flip counterpart of _DoRotate, with the same stop, error, watcher and refresh handling. The
	''' summary uses resource 143 instead of 142.
	''' </summary>
	Private Sub _DoFlip(ByVal Parameter As Object)
		Dim ofiFiles As File.FileInfo() = Nothing
		Dim oFlip As Picture.Flip
		Dim ProgressDialog As dlgProgress = Nothing
		' counter
		Dim nCount As Integer = 0

		Try
			Dim sParam As MyPictureProgressBarFlipParam = TryCast(Parameter, MyPictureProgressBarFlipParam)
			If sParam Is Nothing Then
				'NOP
			Else
				ofiFiles = TryCast(sParam.Parameter, File.FileInfo())
				If ofiFiles.Length = 0 Then
					sParam.ProgressDialog.ThreadingSave_Close()
				Else
					oFlip = sParam.Flip
					Dim oThread As Thread = sParam.Thread
					ProgressDialog = sParam.ProgressDialog
					sParam = Nothing

					Dim sMessage As New List(Of String)
					Dim sTitle As String = String.Empty

					SuspendWatcher()

					For i As Integer = 0 To ofiFiles.GetUpperBound(0)
						If ProgressDialog.IsStopped Then Exit For
						ProgressDialog.ThreadingSave_PerformProgress()
						ProgressDialog.ThreadingSave_SetStatusText(ofiFiles(i).DisplayName)
						Dim oPict As New Picture.Picture(ofiFiles(i), False, True)
						Try
							' Errors are cleared after a successful flip, so only Save errors
							' appear in the failure details.
							If oPict.Flip(oFlip, sTitle) Then
								oPict.Error.Clear()
								Dim sSave As String = String.Empty
								'#Label00187=Success
								If oPict.Save(sSave) Then
									nCount += 1
								Else
									sMessage.Add(String.Concat(ofiFiles(i).FullName, "=", _Resources(144))) ' "can't save")
									'#Label00183=Cause:
									If oPict.Error.Count > 0 Then
										Dim err As ErrorSingle() = oPict.Error.Errors
										For e As Integer = 0 To err.Length - 1
											With err(e)
												Try
													'#Label00184=Number=
													'#Label00185=Description=
													'#Label00186=Creator=
													sMessage.Add(String.Concat(ControlChars.Quote,
																			   CStr(.Number), "=",
																			   .Description, ",",
																			   .Creator, ControlChars.Quote, "(", .Cause.ToString, ")"))
												Catch '#Label00083=n.v.
												End Try
											End With
										Next
									End If
								End If
							Else
								sMessage.Add(String.Concat(ofiFiles(i).FullName, "=", sTitle))
							End If
						Finally
							If oPict IsNot Nothing Then oPict.Dispose()
						End Try
					Next
					ResumeWatcher()

					'ok, now update thumbnails
					ThreadSaveRefreshThumbnails(ofiFiles)
					' "Info: {0} from {1} files were flipped!"
					mv_FileView.Invoke(_SubInfoMessage, String.Format(_Resources(143), nCount, ofiFiles.Length))

					If sMessage.Count > 0 Then
						'display result 
						Dim frmInfo As New frmInfo
						frmInfo.Text = _Resources(95)
						With frmInfo.Info
							For Each item As String In sMessage
								.AppendText(item & Environment.NewLine)
							Next
						End With
						frmInfo.ShowDialog()
					End If
				End If
			End If
		Finally
			If ProgressDialog IsNot Nothing Then ProgressDialog.ThreadingSave_Close()
		End Try
	End Sub
#End Region

#Region "_sub"
	''' <summary>
	''' Raises the stop flag and stops the thumbnail manager before clearing its cache, so the cache
	''' is cleared after work is asked to stop. Any running entry thread is aborted, and errors from
	''' that are ignored. Finally all thumbnails are rebuilt.
	''' </summary>
	Public Sub Refresh()
		Me.mv_StopAction = True
		mv_ThumbManager.StopAction()

		mv_ThumbManager.CacheClear()

		Try
			If mv_oFinEntryThread Is Nothing Then
			ElseIf mv_oFinEntryThread.IsAlive Then
				mv_oFinEntryThread.Abort()
			End If
		Catch

		End Try

		Me.RefreshThumbnails(True)
	End Sub

	''' <summary>
	''' with the purpose of refreshing all images, invoked from outside of Me or mv_FileView
	''' the current state of seleccted files must be saved before and may be restored aferwards
	''' </summary>
	Public Sub SaveSelect(ByRef Files As File.FileInfo(), ByRef FocusedFile As File.FileInfo, ByRef FocusedIndex As Integer)
		' Runs on the UI thread via Invoke. The ByRef arguments are filled from the returned
		' _ListViewData, because Invoke passes copies that cannot be written back to the caller's
		' variables.
		Dim oData As _ListViewData = DirectCast(mv_FileView.Invoke(New _ToInvokeItem(AddressOf SaveSelectInvoke), Files, FocusedFile, FocusedIndex), _ListViewData)
		Files = oData.Files
		FocusedFile = oData.FocusedFile
		FocusedIndex = oData.FocusedIndex
		oData = Nothing
	End Sub
	Private Function SaveSelectInvoke(ByVal Files As File.FileInfo(), ByVal FocusedFile As File.FileInfo, ByVal FocusedIndex As Integer) As _ListViewData
		Dim oIndex = mv_FileView.SelectedIndices
		' With no selection this becomes ReDim Files(-1), which gives an empty array.
		ReDim Files(oIndex.Count - 1)

		For i As Integer = 0 To Files.GetUpperBound(0)
			Try
				'                    selected file (associated with)
				'listview index      |              listviewitem         listview index = virtual fileindex
				Files(i) = DirectCast(_ListViewItems(oIndex.Item(i)).Tag, PictureInfo).FileInfo
			Catch '# n.v.
			End Try
		Next
		Dim oL As ListViewItem
		Try
			oL = mv_FileView.FocusedItem
			If oL Is Nothing Then
				' With no focused item, FocusedFile keeps whatever value the caller passed in.
				FocusedIndex = -1
			Else
				FocusedIndex = oL.Index
				FocusedFile = DirectCast(oL.Tag, PictureInfo).FileInfo
			End If
		Catch ex As Exception

		End Try
		oIndex = Nothing

		Dim oData As New _ListViewData
		' as files is argument...
		oData.Files = Files
		oData.FocusedFile = FocusedFile
		oData.FocusedIndex = FocusedIndex
		Return oData
	End Function
	''' <summary>
	''' when the thumbview is refreshed due to an external event (f.e. FullRefreshThumbnails, or applicatin with FilterInstruction)
	''' this sub will restore the previus selection
	''' </summary>
	Public Sub RestoreSelect(ByVal Files As File.FileInfo(), ByVal FocusedFile As File.FileInfo, FocusedIndex As Integer, Optional ByVal AllowEnsureVisible As Boolean = True)
		' Marshals the restore onto the list view's thread.
		mv_FileView.Invoke(New _ToInvokeSelect(AddressOf RestoreSelectInvoke), Files, FocusedFile, FocusedIndex, AllowEnsureVisible)
	End Sub
	''' <summary>
	''' Files are matched by FullName, not by position, so a reordered or filtered list still
	''' selects the same files. Files that are no longer listed are skipped.
	''' </summary>
	Private Sub RestoreSelectInvoke(ByVal Files As File.FileInfo(), ByVal FocusedFile As File.FileInfo, FocusedIndex As Integer, Optional ByVal AllowEnsureVisible As Boolean = True)
		Dim virtualIndex As Integer
		mv_FileView.SuspendLayout()
		Try
			Dim l As New KeyComparer("")
			mv_FileView.SelectedIndices.Clear()
			For i As Integer = 0 To Files.GetUpperBound(0)
				'Select the files that have been selected before the refresh was started
				l.Key = Files(i).FullName
				' Only the first mv_VirtualListCount entries of _ListViewItems are searched.
				virtualIndex = _ListViewItems.FindIndex(0, Me.mv_VirtualListCount, AddressOf l.CompareKey)
				If virtualIndex > -1 Then
					mv_FileView.SelectedIndices.Add(virtualIndex)
					_ListViewItems(virtualIndex).Selected = True
				End If
			Next
			If FocusedFile IsNot Nothing Then
				l.Key = FocusedFile.FullName
				virtualIndex = _ListViewItems.FindIndex(0, Me.mv_VirtualListCount, AddressOf l.CompareKey)
			Else
				virtualIndex = -1
			End If
			' Focus goes to the file first and falls back to the old index. The index is then
			' clamped, so FocusedIndex 12 with 10 items becomes 9. An empty list gives -1, which
			' skips focusing.
			If virtualIndex = -1 Then virtualIndex = FocusedIndex
			If virtualIndex > Me.mv_VirtualListCount - 1 Then virtualIndex = Me.mv_VirtualListCount - 1
			' The loop body runs at most once because of Exit While, so it acts as an If on
			' virtualIndex >= 0.
			While virtualIndex >= 0
				With _ListViewItems(virtualIndex)
					If .Selected Then
						_ListViewItems(virtualIndex).Focused = True
					Else
						' An unselected item is briefly added to the selection so that it can take
						' focus, then removed, leaving it focused but unselected.
						mv_FileView.SelectedIndices.Add(virtualIndex)
						_ListViewItems(virtualIndex).Focused = True
						mv_FileView.SelectedIndices.Remove(virtualIndex)
					End If
				End With
				If AllowEnsureVisible Then mv_FileView.EnsureVisible(virtualIndex)
				Exit While
			End While
			mv_FileView.Refresh()
		Catch ex As Exception
		Finally
			mv_FileView.ResumeLayout()
		End Try
	End Sub

	''' <summary>
	''' Updates the thumbnail manager first, then repaints the row on the UI thread only if the file
	''' is currently listed. The count guard skips the search on an empty list.
	''' </summary>
	Public Sub RefreshThumbnail(ByVal File As String)
		mv_ThumbManager.Update(File, Me._GUID)
		Dim virtualIndex As Integer
		Dim l As New KeyComparer(File)
		If Me.mv_VirtualListCount >= 1 Then
			virtualIndex = _ListViewItems.FindIndex(0, Me.mv_VirtualListCount, AddressOf l.CompareKey)
			If virtualIndex <> -1 Then
				mv_FileView.Invoke(_DelegateRefreshHelper, New Object() {virtualIndex})
			End If
		End If
	End Sub
	''' <summary>
	''' from outside of Me or thread safe mode
	''' </summary>
	''' <param name="File">File to refresh as FileInfo</param>
	''' <remarks></remarks>
	Public Sub RefreshThumbnail(ByVal File As RenraRia.File.FileInfo)
		' Same as the String overload, but matches on File.FullName.
		mv_ThumbManager.Update(File, Me._GUID)
		Dim virtualIndex As Integer
		Dim l As New KeyComparer(File.FullName)
		If Me.mv_VirtualListCount >= 1 Then
			virtualIndex = _ListViewItems.FindIndex(0, Me.mv_VirtualListCount, AddressOf l.CompareKey)
			If virtualIndex <> -1 Then
				mv_FileView.Invoke(_DelegateRefreshHelper, New Object() {virtualIndex})
			End If
		End If
	End Sub
	''' <summary>
	''' Repaints one item right away: invalidating the rectangle marks it dirty, and Update forces
	''' the paint before returning. An empty rectangle or an invalid index does nothing.
	''' </summary>
	Private Sub EmitUpdateHelper(ByVal index As Integer)
		Try
			Dim oRect As Rectangle = mv_FileView.GetItemRect(index)
			If oRect.IsEmpty Then
			Else
				mv_FileView.Invalidate(oRect)
				mv_FileView.Update()
			End If
		Catch 'NOP
		End Try
	End Sub

#End Region

End Class
End Namespace
