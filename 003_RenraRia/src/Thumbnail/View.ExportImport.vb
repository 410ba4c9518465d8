Imports System.Management
Imports RenraRia
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports System.Threading
Imports System.ComponentModel
Imports FileAttributes = System.IO.FileAttributes

Namespace Thumbnail
	Partial Public Class View
		Implements ILocalizationResource
		Implements Initable
		Implements IDisposable

#Region "Helper"
		''' <summary>
		''' Builds a string of one decoded marker per attribute flag that is set, always in this
		''' order: Archive, ReadOnly, Hidden, System, NotContentIndexed, Compressed, Encrypted,
		''' Offline, Temporary, SparseFile. CBool of the masked value is True only when that bit is
		''' set, because any nonzero value converts to True. Flags not tested here, such as
		''' Directory or Normal, add nothing, so a value with none of these bits gives an empty
		''' string. For example, ReadOnly Or Hidden yields the ReadOnly marker followed by the
		''' Hidden marker.
		''' </summary>
		Public Shared Function TranslateAttributes(ByVal attributes As FileAttributes) As String
			Dim atts As New System.Text.StringBuilder

			If CBool(attributes And FileAttributes.Archive) = True Then atts.Append(StringCipher.Decode("@"))
			If CBool(attributes And FileAttributes.ReadOnly) = True Then atts.Append(StringCipher.Decode("S"))
			If CBool(attributes And FileAttributes.Hidden) = True Then atts.Append(StringCipher.Decode("I"))
			If CBool(attributes And FileAttributes.System) = True Then atts.Append(StringCipher.Decode("R"))
			If CBool(attributes And FileAttributes.NotContentIndexed) = True Then
				atts.Append(StringCipher.Decode("O"))
			End If
			If CBool(attributes And FileAttributes.Compressed) = True Then atts.Append(StringCipher.Decode("B"))
			If CBool(attributes And FileAttributes.Encrypted) = True Then atts.Append(StringCipher.Decode("D"))
			If CBool(attributes And FileAttributes.Offline) = True Then atts.Append(StringCipher.Decode("N"))
			If CBool(attributes And FileAttributes.Temporary) = True Then atts.Append(StringCipher.Decode("U"))
			If CBool(attributes And FileAttributes.SparseFile) = True Then atts.Append(StringCipher.Decode("Q"))

			Return atts.ToString
		End Function
#End Region


		Public Sub ExportBigImage()
			Dim x As Integer = 0
			Dim y As Integer = 0
			' The ParameterizedThreadStart binds to the private ExportBigImage(Object) overload,
			' which the dialog runs as its worker. Arguments are evaluated left to right, so
			' GetProgressInfoNextForm receives x and y before dlgProgress does. ExportTHM,
			' FilesThumbnailRefresh, ExportMeta and both import starters below follow the same
			' pattern with their own worker and title.
			Dim dia As New dlgProgress(GetProgressInfoNextForm(New ParameterizedThreadStart(AddressOf ExportBigImage), x, y), _Resources(111), x, y, mv_ContextMenu.Renderer)

			dia.Show()
		End Sub

		''' <summary>
		''' Worker for ExportBigImage. It unpacks the file array and progress dialog from the
		''' ProgressBarParameter, then handles each file in turn: it advances the bar, shows the
		''' name, opens a Picture and calls ExportRawPicture. It counts the successes and finally
		''' shows a popup formatted with that count and the full array length. If the user stops
		''' after 2 of 5 files and both succeeded, the message is formatted with 2 and 5.
		''' </summary>
		Private Sub ExportBigImage(ByVal Data As Object)
			Dim files() As File.FileInfo
			Dim cnt As Integer = 0
			Dim prg As dlgProgress = Nothing

			Try
				Dim para As Dialoge.Progress.ProgressBar.ProgressBarParameter = TryCast(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
				' Any other kind of Data returns here, before prg is set, so the Finally block has
				' no dialog to close.
				If IsNothing(para) = True Then Exit Sub

				With CType(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
					files = TryCast(.Parameter, File.FileInfo())
					' prg is still Nothing at this point, so an empty array has to close the
					' dialog directly; the Finally block would skip it.
					If files.Length = 0 Then
						.ProgressDialog.ThreadingSave_Close()
						Exit Sub
					End If

					Dim thr As Thread = .Thread
					' From here on prg is set, so the Finally block closes the dialog on normal
					' exit and on any exception.
					prg = .ProgressDialog
				End With

				With prg
					For idx As Integer = 0 To files.GetUpperBound(0)
						' The stop flag is read only between files, so a file that is being
						' exported still finishes before the loop ends.
						If .IsStopped = True Then Exit For
						.ThreadingSave_PerformProgress()
						.ThreadingSave_SetStatusText(files(idx).DisplayName)
						Dim p As New Picture.Picture(files(idx), False, False)
						Try
							If p.ExportRawPicture(files(idx)) = True Then cnt += 1
						Finally
							' Disposing in Finally releases the picture even when the export
							' throws. Such an exception still leaves the loop, skips the popup and
							' reaches the outer Finally.
							If IsNothing(p) = False Then p.Dispose()
						End Try
					Next
				End With

				MessageBox.Message.ShowPopup(mv_FileView, 5, String.Format(_Resources(112), cnt, files.Length), Application.ProductName, MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, StringCipher.Decode(""))
			Finally
				If IsNothing(prg) = False Then prg.ThreadingSave_Close()
			End Try
		End Sub

		Public Sub ExportTHM()
			Dim x As Integer = 0
			Dim y As Integer = 0
			Dim dia As New dlgProgress(GetProgressInfoNextForm(New ParameterizedThreadStart(AddressOf ExportTHM), x, y), _Resources(113), x, y, mv_ContextMenu.Renderer)

			dia.Show()
		End Sub

		''' <summary>
		''' Same flow as the ExportBigImage worker, except that each picture runs ExportTHM and the
		''' summary uses resource 114.
		''' </summary>
		Private Sub ExportTHM(ByVal Data As Object)
			Dim files() As File.FileInfo
			Dim cnt As Integer = 0
			Dim prg As dlgProgress = Nothing

			Try
				Dim para As Dialoge.Progress.ProgressBar.ProgressBarParameter = TryCast(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
				If IsNothing(para) = True Then Exit Sub

				With CType(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
					files = TryCast(.Parameter, File.FileInfo())
					If files.Length = 0 Then
						.ProgressDialog.ThreadingSave_Close()
						Exit Sub
					End If

					Dim thr As Thread = .Thread
					prg = .ProgressDialog
				End With

				With prg
					For idx As Integer = 0 To files.GetUpperBound(0)
						If .IsStopped = True Then Exit For
						.ThreadingSave_PerformProgress()
						.ThreadingSave_SetStatusText(files(idx).DisplayName)
						Dim p As New Picture.Picture(files(idx), False, False)
						Try
							If p.ExportTHM = True Then cnt += 1
						Finally
							If IsNothing(p) = False Then p.Dispose()
						End Try
					Next
				End With

				MessageBox.Message.ShowPopup(mv_FileView, 5, String.Format(_Resources(114), cnt, files.Length), Application.ProductName, MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, StringCipher.Decode(""))
			Finally
				If IsNothing(prg) = False Then prg.ThreadingSave_Close()
			End Try
		End Sub

		Public Sub FilesThumbnailRefresh()
			Dim x As Integer = 0
			Dim y As Integer = 0
			Dim dia As New dlgProgress(GetProgressInfoNextForm(New ParameterizedThreadStart(AddressOf FilesThumbnailRefresh), x, y), _Resources(115), x, y, mv_ContextMenu.Renderer)

			dia.Show()
		End Sub

		''' <summary>
		''' Worker that rebuilds each file's thumbnail. When ThumbnailCreate succeeds, it moves the
		''' original to a backup name, made from the full name plus a decoded suffix, and then saves
		''' the picture. A successful save deletes the backup and counts the file. A failed save
		''' moves the backup back, but only if the earlier move worked.
		''' </summary>
		Private Sub FilesThumbnailRefresh(ByVal Data As Object)
			Dim files() As File.FileInfo
			Dim cnt As Integer = 0
			Dim prg As dlgProgress = Nothing

			Try
				Dim para As Dialoge.Progress.ProgressBar.ProgressBarParameter = TryCast(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
				If IsNothing(para) = True Then Exit Sub

				With CType(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
					files = TryCast(.Parameter, File.FileInfo())
					If files.Length = 0 Then
						.ProgressDialog.ThreadingSave_Close()
						Exit Sub
					End If

					Dim thr As Thread = .Thread
					prg = .ProgressDialog
				End With

				With prg
					For idx As Integer = 0 To files.GetUpperBound(0)
						If .IsStopped = True Then Exit For
						.ThreadingSave_PerformProgress()
						.ThreadingSave_SetStatusText(files(idx).DisplayName)
						' SaveDate records whether the original was actually moved to the backup
						' name. Only then does the failure branch try to restore it.
						Dim SaveDate As Boolean = False
						Dim pic As New Picture.Picture(files(idx), False, False)
						Try
							If pic.ThumbnailCreate(Picture.ThumbType.Auto, Picture.JPEG.ThumbCreate.Allways) = True Then
								With files(idx)
									' fi2 is the target the failure branch restores the backup to,
									' and ft is the backup location.
									Dim fi2 As File.FileInfo = .Clone(Nothing)
									Dim ft As File.FileInfo = .Clone(.FullName & StringCipher.Decode("*šɣͪ"))
									Try
										' A failed move is swallowed and leaves SaveDate False, so
										' a later save failure does not touch the file.
										SaveDate = .Clone(Nothing).MoveTo(ft)
									Catch ex As Exception

									End Try
									If pic.Save(StringCipher.Decode("")) = True Then
										Try
											' cnt grows only if deleting the backup did not throw,
											' because the increment follows the delete inside the
											' same Try.
											ft.Delete()
											cnt += 1
										Catch
										End Try

									Else
										Try
											If SaveDate = True Then
												fi2.Refresh()
												' Whatever now sits at the original path is removed
												' first, so the backup can be moved back into place.
												If fi2.Exists = True Then fi2.Delete()
												ft.MoveTo(fi2)
											End If
										Catch
										End Try
									End If
								End With
							End If
						Finally
							If IsNothing(pic) = False Then pic.Dispose()
						End Try
					Next
				End With

				MessageBox.Message.ShowPopup(mv_FileView, 5, String.Format(_Resources(116), cnt, files.Length), Application.ProductName, MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, StringCipher.Decode(""))
			Finally
				If IsNothing(prg) = False Then prg.ThreadingSave_Close()
			End Try
		End Sub

		Public Sub ExportMeta()
			Dim x As Integer = 0
			Dim y As Integer = 0
			Dim dia As New dlgProgress(GetProgressInfoNextForm(New ParameterizedThreadStart(AddressOf ExportMeta), x, y), _Resources(117), x, y, mv_ContextMenu.Renderer)

			dia.Show()
		End Sub

		''' <summary>
		''' Worker for exporting metadata. It follows the same per-file flow, but the whole loop
		''' sits inside a Try whose Catch is empty. An exception therefore ends the loop early, and
		''' the popup still reports the count reached so far.
		''' </summary>
		Private Sub ExportMeta(ByVal Data As Object)
			Dim files() As File.FileInfo
			Dim cnt As Integer = 0
			Dim prg As dlgProgress = Nothing

			Try
				Dim para As Dialoge.Progress.ProgressBar.ProgressBarParameter = TryCast(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
				If IsNothing(para) = True Then Exit Sub

				With CType(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
					files = TryCast(.Parameter, File.FileInfo())
					If files.Length = 0 Then
						.ProgressDialog.ThreadingSave_Close()
						Exit Sub
					End If

					Dim thr As Thread = .Thread
					prg = .ProgressDialog
				End With

				With prg
					Try
						For idx As Integer = 0 To files.GetUpperBound(0)
							If .IsStopped = True Then Exit For
							.ThreadingSave_PerformProgress()
							.ThreadingSave_SetStatusText(files(idx).DisplayName)
							Dim p As New Picture.Picture(files(idx), False, False)
							Try
								' AndAlso short-circuits, so ExportMetaToFile runs only for
								' pictures whose ImageType is above Picture.Type.Nothing.
								If IsNothing(p) = False AndAlso p.ImageType > Picture.Type.Nothing AndAlso p.ExportMetaToFile = True Then cnt += 1
							Finally
								If IsNothing(p) = False Then p.Dispose()
							End Try
						Next
					Catch ex As Exception

					End Try
				End With

				MessageBox.Message.ShowPopup(mv_FileView, 5, String.Format(_Resources(118), cnt, files.Length), Application.ProductName, MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, StringCipher.Decode(""))
			Finally
				If IsNothing(prg) = False Then prg.ThreadingSave_Close()
			End Try
		End Sub

		Public Sub ImportMeta()
			Dim x As Integer = 0
			Dim y As Integer = 0
			Dim dia As New dlgProgress(GetProgressInfoNextForm(New ParameterizedThreadStart(AddressOf ImportMeta), x, y), _Resources(119), x, y, mv_ContextMenu.Renderer)

			dia.Show()
		End Sub

		''' <summary>
		''' Uses the same title resource as ImportMeta; only the worker it starts differs.
		''' </summary>
		Public Sub ImportMetaAndDeleteExportFiles()
			Dim x As Integer = 0
			Dim y As Integer = 0
			Dim dia As New dlgProgress(GetProgressInfoNextForm(New ParameterizedThreadStart(AddressOf ImportMetaAndDeleteExportFiles), x, y), _Resources(119), x, y, mv_ContextMenu.Renderer)

			dia.Show()
		End Sub

		''' <summary>
		''' Worker that merges sidecar metadata files back into each image. The file watcher is
		''' suspended for the whole run. Each qualifying file is backed up under a suffixed name,
		''' saved with the imported metadata, and then restored from the backup if the save fails.
		''' </summary>
		Private Sub ImportMeta(ByVal Data As Object)
			Dim files() As File.FileInfo
			Dim cnt As Integer = 0
			Dim prg As dlgProgress = Nothing

			Try
				' The watcher is suspended inside the Try, so every Exit Sub below still runs the
				' Finally block and ResumeWatcher.
				SuspendWatcher()

				Dim para As Dialoge.Progress.ProgressBar.ProgressBarParameter = TryCast(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
				If IsNothing(para) = True Then Exit Sub

				With CType(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
					files = TryCast(.Parameter, File.FileInfo())
					If files.Length = 0 Then
						.ProgressDialog.ThreadingSave_Close()
						Exit Sub
					End If

					Dim thr As Thread = .Thread
					prg = .ProgressDialog
				End With

				With prg
					For Each fl As File.FileInfo In files
						If .IsStopped = True Then Exit For
						.ThreadingSave_PerformProgress()
						.ThreadingSave_SetStatusText(fl.DisplayName)
						' The three sidecar paths share the image's full path without its
						' extension and differ only by the MetaFileXMP, MetaFileExif and
						' MetaFileIPTC suffixes.
						Dim pth As String = fl.FullNameWithOutExtension
						Dim src As File.FileInfo = fl.Clone(pth & Picture.Picture.MetaFileXMP)
						Dim ret As File.FileInfo = fl.Clone(pth & Picture.Picture.MetaFileExif)
						Dim dlt As File.FileInfo = fl.Clone(pth & Picture.Picture.MetaFileIPTC)
						Dim iret As Boolean = src.Exists
						' A file with none of the three sidecars is skipped, but it still counts
						' toward the total in the popup.
						If ret.Exists = True OrElse dlt.Exists = True OrElse iret = True Then
							' When only Exif or IPTC sidecars exist, the file type must be
							' meta-writeable. An existing XMP sidecar lets any type through.
							If Picture.Picture.IsFileTypeMetaWriteable(fl.DisplayName) = True OrElse iret = True Then
								Dim p As New Picture.Picture(fl, False, False)
								Try
									If p.ImportMetaFromFile(False) = True Then
										' The backup name is the full name plus a decoded suffix.
										' A stale backup at that name is deleted before the
										' original is moved there.
										Dim inf As File.FileInfo = fl.Clone(fl.FullName & StringCipher.Decode("*šɣͪ"))
										Dim tmp As File.FileInfo = fl.Clone(Nothing)
										Try
											inf.Refresh()
											If inf.Exists = True Then inf.Delete()
											tmp.MoveTo(inf)
										Catch ex As Exception

										End Try
										If p.Save(StringCipher.Decode("")) = True Then
											' Here the count is raised before the backup is
											' deleted, so a failing delete still counts the file.
											cnt += 1
											Try
												inf.Delete()
											Catch

											End Try
										Else
											Try
												' On a failed save, whatever Save left at the
												' original path is deleted and the backup is moved
												' back. Refresh keeps fl's cached state current
												' around these steps.
												fl.Refresh()
												fl.Delete()
												inf.MoveTo(fl)
												fl.Refresh()
											Catch

											End Try
										End If
										' The thumbnail is refreshed whenever the import
										' succeeded, whether the save worked or was rolled back.
										RefreshThumbnail(fl.FullName)
									End If
								Finally
									If IsNothing(p) = False Then p.Dispose()
								End Try
							End If
						End If
					Next
				End With

				MessageBox.Message.ShowPopup(mv_FileView, 5, String.Format(_Resources(120), cnt, files.Length), Application.ProductName, MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, StringCipher.Decode(""))
			Finally
				If IsNothing(prg) = False Then prg.ThreadingSave_Close()
				ResumeWatcher()
			End Try
		End Sub

		''' <summary>
		''' Same flow as the ImportMeta worker. In addition, after a successful save it deletes the
		''' three sidecar files.
		''' </summary>
		Private Sub ImportMetaAndDeleteExportFiles(ByVal Data As Object)
			Dim files() As File.FileInfo
			Dim cnt As Integer = 0
			Dim prg As dlgProgress = Nothing

			Try
				SuspendWatcher()

				Dim para As Dialoge.Progress.ProgressBar.ProgressBarParameter = TryCast(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
				If IsNothing(para) = True Then Exit Sub

				With CType(Data, Dialoge.Progress.ProgressBar.ProgressBarParameter)
					files = TryCast(.Parameter, File.FileInfo())
					If files.Length = 0 Then
						.ProgressDialog.ThreadingSave_Close()
						Exit Sub
					End If

					Dim thr As Thread = .Thread
					prg = .ProgressDialog
				End With

				With prg
					For Each fl As File.FileInfo In files
						If .IsStopped = True Then Exit For
						.ThreadingSave_PerformProgress()
						.ThreadingSave_SetStatusText(fl.DisplayName)
						Dim pth As String = fl.FullNameWithOutExtension
						Dim src As File.FileInfo = fl.Clone(pth & Picture.Picture.MetaFileXMP)
						Dim ret As File.FileInfo = fl.Clone(pth & Picture.Picture.MetaFileExif)
						Dim dlt As File.FileInfo = fl.Clone(pth & Picture.Picture.MetaFileIPTC)
						Dim iret As Boolean = src.Exists
						If ret.Exists = True OrElse dlt.Exists = True OrElse iret = True Then
							If Picture.Picture.IsFileTypeMetaWriteable(fl.DisplayName) = True OrElse iret = True Then
								Dim p As New Picture.Picture(fl, False, False)
								Try
									If p.ImportMetaFromFile(False) = True Then
										Dim tmp As File.FileInfo = fl.Clone(Nothing)
										Dim inf As File.FileInfo = fl.Clone(fl.FullName & StringCipher.Decode("*šɣͪ"))
										Try
											inf.Refresh()
											' The old backup is deleted without an Exists check.
											' If that throws, the Catch also skips moving the
											' original to the backup name.
											inf.Delete()
											tmp.MoveTo(inf)
										Catch ex As Exception

										End Try
										If p.Save(StringCipher.Decode("")) = True Then
											cnt += 1
											Try
												inf.Delete()
												Try
													' The sidecars are deleted in XMP, Exif, IPTC order
													' inside one Try, so an exception from one delete
													' skips the later ones. A failing backup delete
													' above skips all three.
													src.Delete()
													ret.Delete()
													dlt.Delete()
												Catch

												End Try
											Catch

											End Try
										Else
											Try
												fl.Refresh()
												fl.Delete()
												inf.MoveTo(fl)
												fl.Refresh()
											Catch

											End Try
										End If
										RefreshThumbnail(fl.FullName)
									End If
								Finally
									If IsNothing(p) = False Then p.Dispose()
								End Try
							End If
						End If
					Next
				End With

				MessageBox.Message.ShowPopup(mv_FileView, 5, String.Format(_Resources(120), cnt, files.Length), Application.ProductName, MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, StringCipher.Decode(""))
			Finally
				If IsNothing(prg) = False Then prg.ThreadingSave_Close()
				ResumeWatcher()
			End Try
		End Sub

#Region "Shown"
#End Region
#Region "SortName"

		''' <summary>
		''' The getter returns mv_SortName. The setter writes that field directly only before the
		''' view is shown; after that, the value goes to InstallSortRoutine with -1 and True.
		''' </summary>
		Public Property SortName As String
			Get
				Return mv_SortName
			End Get
			Set(value As String)
				If mv_Shown = True Then
					InstallSortRoutine(value, -1, True)
				Else
					mv_SortName = value
				End If
			End Set
		End Property
#End Region

#Region "ListView"
#Region "mv_FileView"
#End Region
		''' <summary>
		''' The getter reads the list view's own View. The setter assigns it first, and for
		''' SmallIcon it widens column 0 to the small image width plus 100, so 16-pixel images give
		''' 116. Any exception, such as from a missing first column or image list, is swallowed and
		''' leaves the new View in place.
		''' </summary>
		Public Property LV_View() As System.Windows.Forms.View
			Get
				Return mv_FileView.View
			End Get
			Set(value As System.Windows.Forms.View)
				Try
					mv_FileView.View = value
					Select Case value
						Case Windows.Forms.View.SmallIcon
							mv_FileView.Columns(0).Width = mv_FileView.SmallImageList.ImageSize.Width + 100
							If mv_Shown = True Then mv_FileView.Refresh()
					End Select
				Catch ex As Exception
				End Try
			End Set
		End Property
#End Region

#Region "Context Menu"
#Region "mv_ContextMenu"
#End Region
#End Region

#Region "Resources"
#End Region
	End Class
End Namespace
