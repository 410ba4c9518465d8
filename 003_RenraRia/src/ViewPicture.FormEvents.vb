Imports WPImage
Imports WPImage.FigureItem
Imports WPImage.FigureRegion
Imports WPImage.FigureRegion.MouseTracker
Imports RenraRia.Dialog
Imports RenraRia.Dialog.Routinen
Imports RenraRia.INI
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Picture
Imports RenraRia.Picture.XMP

Partial Public Class ViewPicture
	Inherits Form
	Implements ILocalizationResource

#Region " Properties "

	''' <summary>
	''' The backing field _Active is set directly by OnActivated and OnDeactivate, so this value
	''' tracks whether the form currently holds activation.
	''' </summary>
	Public Property Active As Boolean

	''' <summary>
	''' Controls whether MWG focus regions can be edited. A change walks every figure in the view
	''' and sets ReadOnly on the parent figure of each MWGFigureItem whose region type is Focus; all
	''' other figures are left alone.
	''' </summary>
	Public Property MWG_AFFieldsEditable() As Boolean
		Get
			Return _MWG_AFFieldsEditable
		End Get
		Set(ByVal value As Boolean)
			' Assigning the value it already has skips the figure walk entirely.
			If Not (_MWG_AFFieldsEditable = value) Then
				_MWG_AFFieldsEditable = value

				For Each pFigure In ImageView.Figures
					Dim pMWGI = TryCast(pFigure, MWGFigureItem)
					If pMWGI Is Nothing OrElse Not (pMWGI.Region.Type = MWGRegionType.Focus) Then Continue For
					pMWGI.ParentFigure.ReadOnly = Not (value)
				Next pFigure
			End If
		End Set
	End Property

	Public Property SupportBitmapSource As Boolean

#End Region


#Region " Events "

	''' <summary>
	''' The flag is raised before the base call, so Activated handlers already see Active as True.
	''' </summary>
	Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
		_Active = True

		MyBase.OnActivated(e)
	End Sub

	''' <summary>
	''' The flag is cleared only after the base call, so Deactivate handlers, such as the one that
	''' calls Save, still see Active as True.
	''' </summary>
	Protected Overrides Sub OnDeactivate(ByVal e As System.EventArgs)
		MyBase.OnDeactivate(e)

		_Active = False
	End Sub

#Region " MessageBox "

	''' <summary>
	''' Reacts to the message box appearing and disappearing. While a message is visible the form
	''' drops TopMost so the message can appear above it, and afterwards the remembered TopMost
	''' value is restored.
	''' </summary>
	Private Sub Event_MessageShow(sender As dlgMessage, e As Message.MessageEventArgs)
		Select Case e.Visible
			Case True

				' The hide branch restores the value remembered here, so a show must come before
				' its matching hide.
				_TopMost = Me.TopMost

				Try
					If Not Me.IsHandleCreated Then
						SetTopMost(False)
					Else
						' Once a window handle exists, the change is marshalled onto the form's
						' thread with Invoke; without a handle the property is set directly.
						' Exceptions from either path are ignored.
						Me.Invoke(New Action(Of Boolean)(AddressOf SetTopMost), False)
					End If
				Catch

				End Try
			Case False

				Try
					If Not Me.IsHandleCreated Then
						SetTopMost(_TopMost)
					Else
						Me.Invoke(New Action(Of Boolean)(AddressOf SetTopMost), _TopMost)
					End If
				Catch

				End Try
		End Select
	End Sub

	Private Sub SetTopMost(ByVal value As Boolean)
		Me.TopMost = value
	End Sub

#End Region

#Region " ImageView "

	''' <summary>
	''' Copies the bitmap into the requested pixel format by painting the source onto a new bitmap
	''' of the same size. On failure it shows an information message naming the format and returns
	''' Nothing, so callers must check the result.
	''' </summary>
	Private Function ConvertTo(ByVal Image As Bitmap, ByVal pixelFormat As Imaging.PixelFormat) As Bitmap
		Dim newImage As New Bitmap(Image.Width, Image.Height, pixelFormat)

		Try
			Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(newImage)
				' Source and destination rectangles are both the full pixel bounds, so the image
				' is copied without scaling.
				gr.DrawImage(Image, newImage.GetBounds(GraphicsUnit.Pixel), Image.GetBounds(GraphicsUnit.Pixel), GraphicsUnit.Pixel)
			End Using

			Return newImage
		Catch ex As SystemException
			Message.Show(String.Format(_Resources(9), pixelFormat.ToString), CAPTION_INFORMATION, eIcon.Information, eButton.Ok, eButton.None, CAPTION_INFORMATION)
		Catch ex As Exception
			newImage.Dispose()
			Message.Show(String.Format(_Resources(9), pixelFormat.ToString), CAPTION_INFORMATION, eIcon.Information, eButton.Ok, eButton.None, CAPTION_INFORMATION)
		End Try

		Return Nothing
	End Function

#End Region

#Region " Menu-Ansicht "

	''' <summary>
	''' Throughout this class a zoom factor of -1 means fit to window.
	''' </summary>
	Private Sub tsmMenuZoomReset_Click(sender As Object, e As EventArgs)
		ImageView.ZoomFactor = -1
	End Sub

	Private Sub tsmMenuZoom_Click(sender As Object, e As EventArgs)
		' The factor comes from the menu item's name: an item named Zoom2 becomes "2" once "Zoom"
		' is removed, and Val turns that into 2, i.e. 200 percent.
		ImageView.ZoomFactor = Val(DirectCast(sender, ToolStripMenuItem).Name.ToString.Replace("Zoom", ""))

		' Every item is unchecked first, so only the clicked one ends up checked.
		ZoomFactor()

		DirectCast(sender, ToolStripMenuItem).Checked = True
	End Sub

	Private Sub tsmMenuZoom_DropDownOpening(sender As Object, e As EventArgs)
		ZoomFactor()

		' Only fit mode and the whole factors 1 to 5 have a menu item; any other factor leaves
		' every item unchecked.
		Select Case ImageView.ZoomFactor
			Case -1
				InFensterEinpassenToolStripMenuItem.Checked = True
			Case 1
				Zoom1.Checked = True
			Case 2
				Zoom2.Checked = True
			Case 3
				Zoom3.Checked = True
			Case 4
				Zoom4.Checked = True
			Case 5
				Zoom5.Checked = True
		End Select
	End Sub

	''' <summary>
	''' Clears the check mark of each menu item in the zoom drop-down. Entries that are not a
	''' ToolStripMenuItem, such as separators, are skipped by the TryCast.
	''' </summary>
	Private Sub ZoomFactor()
		With DropDownZoom.DropDownItems
			For iMenü = 0 To .Count - 1
				Dim MenuItem = TryCast(.Item(iMenü), ToolStripMenuItem)

				If MenuItem IsNot Nothing Then
					DirectCast(.Item(iMenü), System.Windows.Forms.ToolStripMenuItem).Checked = False
				End If
			Next iMenü
		End With
	End Sub

#End Region

#Region " MWG-Dialog "

	''' <summary>
	''' Writes the rating control's value into the first Exif page. A rating of 0 removes both
	''' rating tags instead of storing zero; any other rating stores the value and its percentage
	''' form. Either way, DataChanged then reports an Exif change. Nothing happens when no Exif data
	''' is loaded.
	''' </summary>
	Private Sub Event_MWGRatingChanged(sender As Object)
		If _Exif IsNot Nothing Then
			With _Exif.Page(0UI)
				If Me.Rating.Rating = 0 Then
					.TagDelete(ExifTag.Rating)
					.TagDelete(ExifTag.RatingPercent)
				Else
					.TagAdd(ExifTag.Rating, Me.Rating.Rating, Nothing)
					.TagAdd(ExifTag.RatingPercent, CInt(Me.Rating.RatingPercent), Nothing)
				End If

				RaiseEvent DataChanged(Me, ChangeType.Exif)
			End With
		End If
	End Sub

#End Region

#End Region

#Region " Form-Ereignisse "

	''' <summary>
	''' Losing activation saves pending changes.
	''' </summary>
	Private Sub Event_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
		Save()
	End Sub

	Private Sub Event_DisplaySettings(sender As Object, e As EventArgs) Handles Me.Shown
		Routinen.Graphics.GenerateBackgroundImageBarOS(ToolStripPicture, Color.Silver)
		Routinen.Graphics.GenerateBackgroundImageBarOS(StatusStrip, Color.Silver)
	End Sub

	''' <summary>
	''' On closing, the form deselects any figure, saves, and releases the shown image. It then
	''' writes the current pen width, font size and font back to the window settings and saves them.
	''' </summary>
	Private Sub Event_FormClosing_ImageView(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
		Dim pSelectedFigure = ImageView.SelectedFigure

		If pSelectedFigure IsNot Nothing Then
			ImageView.DeselectFigure(True)
		End If

		Save()
		ImageView.Image = Nothing

		If Not mv_WinProperty Is Nothing Then
			With mv_WinProperty.PropertySection
				.Key(_PenWidthKey) = ImageView.WorkPenWidth
				.Key(_FontSizeKey) = ImageView.WorkFontSize
				.Key(_FontKey) = ImageView.WorkFont
			End With

			mv_WinProperty.Save()
		End If

		' The message box event is not tied to this instance, so the handler is detached here;
		' otherwise the closed form would still be referenced and called.
		RemoveHandler Message.MessageShow, AddressOf Event_MessageShow

		' The region dialog is closed only while it is shown and disposed only if it is not
		' already disposed; then the reference is dropped.
		If Not _dlgMWGRegion Is Nothing Then
			If Not _dlgMWGRegion.IsDisposed AndAlso _dlgMWGRegion.Visible Then _dlgMWGRegion.Close()
			If Not _dlgMWGRegion.IsDisposed Then _dlgMWGRegion.Dispose()
			_dlgMWGRegion = Nothing
		End If
	End Sub

	''' <summary>
	''' Releases the drawing pens and the brush held by this form; any failure during this cleanup
	''' is ignored.
	''' </summary>
	Private Sub Event_FormClosed_ImageView(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
		Try
			If Not (_MarkPen Is Nothing) Then _MarkPen.Dispose()
			If Not (_MarkBrush Is Nothing) Then _MarkBrush.Dispose()
			If Not (_AFBadPen Is Nothing) Then _AFBadPen.Dispose()
			If Not (_AFGoodPen Is Nothing) Then _AFGoodPen.Dispose()
			If Not (_AFPreDefinedGoodPen Is Nothing) Then _AFPreDefinedGoodPen.Dispose()
			If Not (_AFPreDefinedBadPen Is Nothing) Then _AFPreDefinedBadPen.Dispose()
			If Not (_FacePen Is Nothing) Then _FacePen.Dispose()
			If Not (_PetPenMWG Is Nothing) Then _PetPenMWG.Dispose()
			If Not (_FacePenMWG Is Nothing) Then _FacePenMWG.Dispose()
			If Not (_BarCodePen Is Nothing) Then _BarCodePen.Dispose()
			If Not (_RegionPenMWG Is Nothing) Then _RegionPenMWG.Dispose()

			_INIProperty = Nothing
			_Sequences = Nothing
		Catch
		End Try
	End Sub

#Region " KeyDown "

	''' <summary>
	''' These keys act only while a figure frame is being resized. Delete, with or without Control,
	''' deletes the selection; Enter opens the selection dialog for the selected figure.
	''' </summary>
	Private Sub Event_KeyDown_ImageView(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ImageView.KeyDown
		Select Case ImageView.ActionType
			Case MouseActionType.FrameResize
				Select Case e.KeyData
					Case Keys.Delete
						ctsmDeleteSelection.PerformClick()
						Return
					Case Keys.Delete + Keys.Control
						ctsmDeleteSelection.PerformClick()
						Return

					Case Keys.Enter
						Dim pFigure = ImageView.SelectedFigure

						If Not (pFigure Is Nothing) Then
							Try
								tsmSelectionDialog.PerformClick()

								' Errors from opening or focusing the dialog are swallowed, but
								' the key is still marked as handled.
								_dlgMWGRegion.Focus()
							Catch

							End Try

							' Marking the key handled and suppressing the press keeps Enter from
							' reaching the view or the form once the dialog has opened.
							e.Handled = True
							e.SuppressKeyPress = True
						End If
				End Select
		End Select
	End Sub

#End Region

#Region " KeyUp "

	''' <summary>
	''' Handles clipboard shortcuts and select-all on key release, for both the view and the form.
	''' </summary>
	Private Sub Event_KeyUp_ImageView(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ImageView.KeyUp, Me.KeyUp
		Select Case e.KeyData
			Case Keys.V + Keys.Control, Keys.Insert + Keys.Shift
				tsbPaste.PerformClick()
			Case Keys.Insert + Keys.Control
				mnuCopySelectedAreas.PerformClick()
			' Ctrl+A does nothing when figures are hidden or when there are none.
			Case Keys.A + Keys.Control
				If Not ImageView.ShowFigures OrElse ImageView.Figures Is Nothing OrElse ImageView.Figures.Count <= 0 Then Return

				' A single figure is selected directly, unless it is already selected or is
				' read-only.
				If ImageView.Figures.Count = 1 Then
					If ImageView.SelectedFigure Is ImageView.Figures(0) Then Return

					If Not ImageView.Figures(0).ReadOnly Then ImageView.SelectFigure(ImageView.Figures(0), True)

					Return
				End If

				' With several figures, all of them are gathered into one unnamed group so they
				' can be selected together.
				Dim pFigureParent As New GroupFigure
				pFigureParent.SetName("")
				Dim FigureList = New List(Of FigureItem)

				For Each pFigure In ImageView.Figures
					Dim pFigureMWG = TryCast(pFigure, GroupFigure)

					' An existing group is dissolved into the new one: its children move over and
					' the group itself is queued for removal, whether or not it is read-only.
					If pFigureMWG IsNot Nothing Then
						pFigureParent.Figures.AddRange(DirectCast(pFigure, GroupFigure).Figures)
						FigureList.Add(pFigure)
						Continue For
					End If

					If pFigure.ReadOnly Then Continue For

					pFigureParent.Figures.Add(pFigure)
					FigureList.Add(pFigure)

					' Each editable figure is followed by its MWG companion, when _GetMWGFigure
					' returns one, so the two move as a unit.
					pFigure = _GetMWGFigure(pFigure)

					If pFigure Is Nothing Then Continue For

					pFigureParent.Figures.Add(pFigure)
					FigureList.Add(pFigure)
				Next pFigure

				' The swap runs inside BeginUpdate/EndUpdate so the view repaints only once. The
				' collected figures are removed, and the group is added at the bottom of the
				' z-order and selected.
				Try
					ImageView.BeginUpdate()
					ImageView.DeselectFigure(True)
					For iCount = 0 To FigureList.Count - 1
						ImageView.RemoveFigure(FigureList(iCount), False)
					Next iCount

					ImageView.AddFigure(pFigureParent)
					ImageView.FigureZOrder(ZOrder.Bottom, pFigureParent)
					ImageView.SelectFigure(pFigureParent, True)
				Finally
					ImageView.EndUpdate(True)
				End Try
		End Select
	End Sub

#End Region

	''' <summary>
	''' When no drawing or resizing is in progress (action type at most Move), Up and Down stop the
	''' delayed save, save at once and raise FocusChange, so the owner can move to a neighbouring
	''' picture.
	''' </summary>
	Private Sub Event_FocusChanged(sender As Object, e As PreviewKeyDownEventArgs) Handles ImageView.PreviewKeyDown, Me.PreviewKeyDown
		Select Case ImageView.ActionType
			Case Is <= MouseActionType.Move
				Select Case e.KeyData
					Case Keys.Up, Keys.Down
						SaveTimer.Stop()
						Save()
						RaiseEvent FocusChange(e.KeyData)
					Case Keys.Right
				End Select
		End Select
	End Sub

#Region " KeyPress "

	''' <summary>
	''' Escape closes the form in plain Move mode. In any other mode it cancels: marker figures are
	''' removed, Move mode is restored, and the view is repainted at once by Invalidate followed by
	''' Update.
	''' </summary>
	Private Sub Event_KeyPress_ImageView(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles ImageView.KeyPress, Me.KeyPress
		Select Case e.KeyChar
			Case ChrW(Keys.Escape)
				Select Case ImageView.ActionType
					Case MouseActionType.Move
						Me.Close()
					Case Else
						ImageView.RemoveFiguresByName(TAG_NAME_MARKER)
						ImageView.ActionType = MouseActionType.Move
						ImageView.Invalidate()
						ImageView.Update()
				End Select
			Case "c"c, ChrW(Keys.Add) 'Marker kreisen lassen
				Select Case ImageView.ActionType
					Case MouseActionType.Move
						' The pending save is stopped so it cannot run while the marker is being
						' drawn.
						SaveTimer.Stop()

						' The circle starts with an empty origin and size; the user then defines
						' it by dragging.
						ImageView.DrawFigure(New CircleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen, TAG_NAME_MARKER, False))
				End Select
			Case "r"c 'Marker als Rechteck anzeigen
				Select Case ImageView.ActionType
					Case MouseActionType.Move
						SaveTimer.Stop()

						ImageView.DrawFigure(New RectangleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen, TAG_NAME_MARKER, False))
				End Select
		End Select
	End Sub

#End Region

#End Region

#Region " Toolstrip-Ereignisse "

	''' <summary>
	''' The split button repeats whichever rotation was used last, as stored in its Tag; before any
	''' rotation it rotates right.
	''' </summary>
	Private Sub Event_ButtonClick_tsbRotate(sender As Object, e As EventArgs) Handles tsbRotate.ButtonClick
		Select Case True
			Case tsbRotate.Tag Is Nothing
				tsmRotateRight.PerformClick()
			Case tsbRotate.Tag Is tsmRotateRight
				tsmRotateRight.PerformClick()
			Case tsbRotate.Tag Is tsmRotateLeft
				tsmRotateLeft.PerformClick()
		End Select
	End Sub

	''' <summary>
	''' Turns figures and picture a quarter turn clockwise. The split button takes on this command's
	''' image, text and tooltip so that its next click repeats it.
	''' </summary>
	Private Sub Event_Click_tsmRotateRight(sender As Object, e As EventArgs) Handles tsmRotateRight.Click
		tsbRotate.Image = tsmRotateRight.Image
		tsbRotate.Text = tsmRotateRight.Text
		tsbRotate.ToolTipText = tsmRotateRight.ToolTipText
		tsbRotate.Tag = tsmRotateRight

		ImageView.RotateFigures(RotateFlipType.Rotate90FlipNone)
		ImageView.RotateBase(RotateFlipType.Rotate90FlipNone)

		' Adding 270 modulo 360 steps the angle through 0, 270, 180, 90 and back to 0; left
		' rotation adds 90 and runs the other way.
		_RotateAngle = (_RotateAngle + 270) Mod 360

		' Figures can be edited only in the unrotated view, and only when the picture is not
		' read-only; at any other angle the selection tools are disabled.
		Select Case _RotateAngle
			Case 0
				If Not _ReadOnly Then
					ImageView.WorkFigures = True

					mnuCircleSelection.Enabled = True
					mnuRectangleSelection.Enabled = True
				End If
			Case Else
				mnuCircleSelection.Enabled = False
				mnuRectangleSelection.Enabled = False

				ImageView.WorkFigures = False
		End Select

		' An empty size makes ResizeView fall back to the current image size, which now reflects
		' the rotation.
		Dim pSuper As Size

		ResizeView(pSuper, ResizeType.DiagonaleDefault)

		ImageView.UpdateView()
	End Sub

	''' <summary>
	''' Mirror of the right rotation: a quarter turn counter-clockwise, likewise remembered in the
	''' split button.
	''' </summary>
	Private Sub Event_Click_tmsRotateLeft(sender As Object, e As EventArgs) Handles tsmRotateLeft.Click
		tsbRotate.Image = tsmRotateLeft.Image
		tsbRotate.Text = tsmRotateLeft.Text
		tsbRotate.ToolTipText = tsmRotateLeft.ToolTipText
		tsbRotate.Tag = tsmRotateLeft

		ImageView.RotateFigures(RotateFlipType.Rotate270FlipNone)
		ImageView.RotateBase(RotateFlipType.Rotate270FlipNone)

		_RotateAngle = (_RotateAngle + 90) Mod 360

		Select Case _RotateAngle
			Case 0
				If Not _ReadOnly Then
					ImageView.WorkFigures = True

					mnuCircleSelection.Enabled = True
					mnuRectangleSelection.Enabled = True
				End If
			Case Else
				mnuCircleSelection.Enabled = False
				mnuRectangleSelection.Enabled = False

				ImageView.WorkFigures = False
		End Select

		Dim pSuper As Size

		ResizeView(pSuper, ResizeType.DiagonaleDefault)

		ImageView.UpdateView()
	End Sub

	''' <summary>
	''' Repeats the copy command remembered in the Tag; with no Tag set, it copies the whole
	''' picture.
	''' </summary>
	Private Sub Event_ButtonClick_tsbCopy(sender As Object, e As EventArgs) Handles tsbCopy.ButtonClick
		Select Case True
			Case tsbCopy.Tag Is Nothing
				mnuCopyPicture.PerformClick()
			Case tsbCopy.Tag Is mnuCopyPicture
				mnuCopyPicture.PerformClick()
			Case tsbCopy.Tag Is mnuCopyFigures
				mnuCopyFigures.PerformClick()
			Case tsbCopy.Tag Is mnuCopyFacialAreas
				mnuCopyFacialAreas.PerformClick()
			Case tsbCopy.Tag Is mnuCopyPetAreas
				mnuCopyPetAreas.PerformClick()
			Case tsbCopy.Tag Is mnuCopySelectedAreas
				mnuCopySelectedAreas.PerformClick()
		End Select
	End Sub

	''' <summary>
	''' Opening the drop-down resets the split button to copying the picture.
	''' </summary>
	Private Sub Event_DropDownOpening_tsbCopy(sender As Object, e As EventArgs) Handles tsbCopy.DropDownOpening
		If tsbCopy.Tag IsNot Nothing Then
			tsbCopy.Image = mnuCopyPicture.Image
			tsbCopy.Tag = Nothing
		End If
	End Sub

	''' <summary>
	''' Puts the shown image on the clipboard; does nothing when no image is shown.
	''' </summary>
	Private Sub Event_Click_mnuCopyPicture(sender As Object, e As EventArgs)
		Dim PictureImage = ImageView.Image

		If PictureImage Is Nothing Then Return

		Clipboard.SetImage(ImageView.Image)
	End Sub

#End Region

End Class
