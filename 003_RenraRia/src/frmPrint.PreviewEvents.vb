Imports RenraRia

Partial Public Class frmPrint
	Inherits System.Windows.Forms.Form

#Region "Events - Handle"

	''' <summary>
	''' Gives a newly drawn figure a name that is unique among the preview's figures and refreshes
	''' the current page's tree. Rectangles also get a black pen 1 point wide converted to
	''' millimetres, with RelativePenWidth turned on.
	''' </summary>
	Private Sub _PrintPreview_FigureDrawed(sender As Object, figure As WPImage.FigureItem) _
	 Handles PrintPreview.FigureDrawed

		Dim mName As String
		Dim mInst As Integer
		Dim mNumber As Integer

		Select Case True
			Case TypeOf figure Is WPImage.RectangleFigure
				mName = "Rectangle"
				figure.Pen = New Pen(Brushes.Black, PointToMillimeter(1.0))
				With CType(figure, WPImage.RectangleFigure)
					.RelativePenWidth = True
				End With
			Case TypeOf figure Is WPImage.CircleFigure
				mName = "Ellipse"
			Case TypeOf figure Is WPImage.TextFigure
				mName = "Text"
			Case TypeOf figure Is WPImage.PictureFigure
				mName = "Picture"
			Case Else
				mName = _Resources(54) 'Figure
		End Select
		mInst = PrintPreview.Figures.FindIndex(Function(ByVal x) x.Name.Equals(mName))

		' When the base name is taken, numbered candidates are tried starting at 2, using
		' resources 56 and 57 around the number. If "Rectangle" and its variant with 2 both exist,
		' the figure gets the variant with 3. Uniqueness is only checked against
		' PrintPreview.Figures.
		If mInst >= 0 Then
			Dim name2 As String
			mNumber = 2
			While True
				name2 = mName & _Resources(56) & mNumber.ToString & _Resources(57)
				mInst = PrintPreview.Figures.FindIndex(Function(ByVal x) x.Name.Equals(name2))
				If mInst < 0 Then
					mName = name2
					Exit While
				End If
				mNumber += 1
			End While
		End If
		figure.SetName(mName)

		With treeElements
			Try
				.BeginUpdate()
				' A _CurrentPage of -1 means no page is active, so there is nothing to sync.
				' Otherwise the page's array is replaced with the preview's figures and the tree
				' node at the same index is rebuilt. This relies on tree node order matching
				' _Pages order.
				If _CurrentPage > -1 Then
					_Pages(_CurrentPage).Figures = PrintPreview.Figures.ToArray
					CType(.Nodes(_CurrentPage), PageTreeNode).Update()
				End If
			Finally
				.EndUpdate()
			End Try
		End With

		PrintPreview.SelectFigure(figure, True)
		PrintPreview.Invalidate()
		' Invalidate marks the control for repainting, and Update paints it immediately, so the
		' selection frame shows before the bounds are written to the controls.
		PrintPreview.Update()

		_ShowFigureBounds(figure)

	End Sub

	''' <summary>
	''' Copies a picture's scale factor into the numeric control. _ElementsIntern is set around the
	''' assignment so _numPictureScale_ValueChanged returns at once instead of writing the value
	''' back to the figure.
	''' </summary>
	Private Sub _PrintPreview_FigureScaled(sender As Object, figure As WPImage.FigureItem) _
	 Handles PrintPreview.FigureScaled

		Dim pic = TryCast(figure, WPImage.PictureFigure)
		If pic Is Nothing Then Return
		Try
			_ElementsIntern = True
			numPictureScale.Value = CType(pic.ScaleFactor, Decimal)
		Finally
			_ElementsIntern = False
		End Try

	End Sub

	''' <summary>
	''' Ignores changes that the form makes itself. For user edits it finds the picture to scale:
	''' either the selected figure itself, or, for a selected group, its primary figure when that
	''' figure is a PictureFigure. Anything else leaves the value unapplied.
	''' </summary>
	Private Sub _numPictureScale_ValueChanged(sender As Object, e As EventArgs) _
	 Handles numPictureScale.ValueChanged

		If _ElementsIntern Then Return
		Try
			_ElementsIntern = True
			Dim pic = TryCast(PrintPreview.SelectedFigure, WPImage.PictureFigure)
			If pic Is Nothing Then
				Dim selFig = PrintPreview.SelectedFigure
				If selFig IsNot Nothing Then
					Dim fig = PrintPreview.SelectedFigure
					Dim grp = TryCast(fig.Self, WPImage.GroupFigure)
					If grp IsNot Nothing Then pic = TryCast(CType(fig.Self, WPImage.GroupFigure).PrimaryFigureItem, WPImage.PictureFigure)
				End If
			End If
			If pic Is Nothing Then
				Dim selFig = PrintPreview.SelectedFigure
				If selFig IsNot Nothing Then
					Dim fig = PrintPreview.SelectedFigure
					Dim grp = TryCast(fig.Self, WPImage.GroupFigure)
					If grp IsNot Nothing Then pic = TryCast(CType(fig.Self, WPImage.GroupFigure).PrimaryFigureItem, WPImage.PictureFigure)
				End If
			End If
			If pic Is Nothing Then Return

			pic.ScaleFactor = CType(numPictureScale.Value, Single)
			PrintPreview.UpdateView()
		Finally
			_ElementsIntern = False
		End Try

	End Sub

	''' <summary>
	''' Double-clicking a selected group moves the selection to its primary figure. This gives
	''' direct access to that figure's properties. Groups without a primary figure keep the
	''' selection as it is.
	''' </summary>
	Private Sub _btnGroupPictureSelection_Click(sender As Object, e As EventArgs) _
	 Handles PrintPreview.DoubleClick

		Dim grp = TryCast(PrintPreview.SelectedFigure, WPImage.GroupFigure)
		If grp Is Nothing Then Return
		Dim primary = CType(PrintPreview.SelectedFigure, WPImage.GroupFigure).PrimaryFigureItem
		If primary IsNot Nothing Then PrintPreview.SelectFigure(primary, True)

	End Sub

	''' <summary>
	''' Fills the property panels from the selected figure. _ElementsIntern suppresses the controls'
	''' change handlers while their values are set, and layout stays suspended until Finally. For a
	''' group the loop runs a second pass with its primary figure, so the group's panel and the
	''' primary figure's panels are shown together. A missing primary figure ends the loop, because
	''' no type test matches Nothing.
	''' </summary>
	Private Sub _FigureSelected(ByVal sender As Object, ByVal figure As WPImage.FigureItem,
	 ByVal previous As WPImage.FigureItem, ByVal source As WPImage.EventSource) _
	 Handles PrintPreview.FigureSelected

		_ElementsIntern = True
		Try
			staFigureName.Text = figure.Name
			tlpMaster.SuspendLayout()
			tableCoordinates.Enabled = True
			labOrigin.Visible = True
			tblOrigin.Visible = True
			tblBoundRelevation.Visible = True

			chkReadOnly.Checked = figure.ReadOnly
			btnGroup.Checked = False

			grpPicture.Visible = False
			grpRectangle.Visible = False
			grpText.Visible = False

			Dim fig = figure
			Do
				Select Case True
					Case TypeOf fig Is WPImage.PictureFigure
						tablePicture.Visible = True
						grpPicture.Visible = True
						Dim pic = CType(fig, WPImage.PictureFigure)
						chkRectangleTemplate.Checked = pic.IsTemplate
						' Integer division turns the angle into quarter turns for the track bar.
						' For example, 270 gives 3.
						trkRotate.Value = (pic.Angle \ 90)
						Select Case True
							' The first flag present wins, in the order Fit, Fill, Scale, which
							' map to indices 0, 1 and 2. Only Scale shows the scale factor
							' controls.
							Case (pic.Flags And WPImage.FrameFlags.Fit) <> 0
								cmbViewStyle.SelectedIndex = 0
							Case (pic.Flags And WPImage.FrameFlags.Fill) <> 0
								cmbViewStyle.SelectedIndex = 1
							Case (pic.Flags And WPImage.FrameFlags.Scale) <> 0
								cmbViewStyle.SelectedIndex = 2
								labSkaleFactor.Visible = True
								numPictureScale.Visible = True
						End Select
					Case TypeOf fig Is WPImage.RectangleFigure
						tableRectangle.Visible = True
						grpRectangle.Visible = True
						Dim rect = CType(fig, WPImage.RectangleFigure)
						trkRectangleRotate.Value = rect.Angle \ 90
						If rect.PenProperties IsNot Nothing Then
							Dim penProps = rect.PenProperties
							' IndexOf returns -1 when the value is not among the items, and that
							' clears the combo's selection instead of failing.
							cmbRectangleFrameType.SelectedIndex = cmbRectangleFrameType.Items.IndexOf(penProps.Type)
							cmbForeColor.CurrentColor = penProps.ForeColor
							cmbBackColor.CurrentColor = penProps.BackColor
							cmbHatchType.SelectedIndex = cmbHatchType.Items.IndexOf(penProps.HatchStyle.ToString)
							cmbFillColor.CurrentColor = rect.FillColor
							cmbGradientType.SelectedIndex = cmbGradientType.Items.IndexOf(rect.FrameType)
						End If
					Case TypeOf fig Is WPImage.CircleFigure
					Case TypeOf fig Is WPImage.TextFigure
						grpText.Visible = True
						tableText.Visible = True
						Dim txtFig = CType(fig, WPImage.TextFigure)
						txtTextText.Text = txtFig.Text
						cmbTextTextColor.CurrentColor = txtFig.TextColor
						' The font size is clamped into the numeric control's range before it is
						' assigned. A size above Maximum is shown as Maximum rather than raising
						' an out-of-range exception.
						numTextFontSize.Value = CDec(Math.Max(Math.Min(txtFig.FontSize, CSng(numTextFontSize.Maximum)), CSng(numTextFontSize.Minimum)))
						cmbTextFont.SelectedIndex = cmbTextFont.FindStringExact(txtFig.FontFamilyName)
						' The track bar works in tenths of a degree. For example, an angle of 12.5
						' becomes 125.
						trkTextAngle.Value = CInt(txtFig.Angle * 10)
						labTextRotate.Text = CStr(txtFig.Angle) & _Resources(58) 'Winkel Unit (°)
						trkTextTransparency.Value = txtFig.Transparency
						labTextTransparency.Text = _Resources(13) & ": " & CStr(txtFig.Transparency)
						btnTextBold.Checked = txtFig.Bold
						btnTextItalic.Checked = txtFig.Italic
						btnTextUnderline.Checked = txtFig.Underline
						If txtFig.TextServer Is Nothing Then
							txtTextServerName.Text = String.Empty
						Else
							txtTextServerName.Text = txtFig.TextServer.Name
						End If
						Select Case txtFig.Alignment
							Case ContentAlignment.TopLeft
								radTextOL.Checked = True
							Case ContentAlignment.TopCenter
								radTextOM.Checked = True
							Case ContentAlignment.TopRight
								radTextOR.Checked = True
							Case ContentAlignment.MiddleLeft
								radTextL.Checked = True
							Case ContentAlignment.MiddleCenter
								radTextM.Checked = True
							Case ContentAlignment.MiddleRight
								radTextR.Checked = True
							Case ContentAlignment.BottomLeft
								radTextUL.Checked = True
							Case ContentAlignment.BottomCenter
								radTextUM.Checked = True
							Case ContentAlignment.BottomRight
								radTextUR.Checked = True
						End Select
					Case TypeOf fig Is WPImage.GroupFigure
						btnGroup.Checked = True
						With cmbPrimaryElement
							Try
								.BeginUpdate()
								.Items.Clear()
								.Items.Add(String.Empty)
								.Items.AddRange(CType(fig, WPImage.GroupFigure).Figures.ToArray)
								Dim group = CType(figure, WPImage.GroupFigure)
								If group.PrimaryFigureItem Is Nothing Then
									cmbPrimaryElement.SelectedIndex = -1
								Else
									cmbPrimaryElement.SelectedIndex = cmbPrimaryElement.Items.IndexOf(group.PrimaryFigureItem)
								End If
								chkPrintByEmptyElement.Checked = group.PrintByEmptyElement
							Finally
								.EndUpdate()
							End Try
						End With
						grpGroup.Visible = True
						labPerform.Visible = True
						cmbPrimaryElement.Visible = True
						chkPrintByEmptyElement.Visible = True
						grpGroup.PerformLayout()
						fig = CType(figure, WPImage.GroupFigure).PrimaryFigureItem : Continue Do
				End Select
				Exit Do
			Loop

			' The tree selection is assigned only when it differs, so a selection that came from
			' the tree is not set again.
			Dim node = FindTreeNodeOfFigure(figure)
			If treeElements.SelectedNode IsNot node Then treeElements.SelectedNode = node

			_ShowFigureBounds(figure)

		Finally
			_ElementsIntern = False
			tlpMaster.ResumeLayout(True)
		End Try

	End Sub

#End Region

#Region "Events - Handle - PrintPreview"

	''' <summary>
	''' Writes the figure's position and size, in the unit chosen in cmbUnit, into the numeric
	''' controls and the status text. _ElementsIntern keeps the controls' change handlers from
	''' treating these writes as user edits.
	''' </summary>
	Private Sub _ShowFigureBounds(ByVal figure As WPImage.FigureItem)

		Dim pos As PointF
		Dim figSize As SizeF
		If figure Is Nothing Then Return
		Try
			_ElementsIntern = True

			Select Case _BoundType
				Case BoundType.Origin
					pos = figure.Origin
					figSize = figure.Dimensions
				Case BoundType.Bounds
					pos = figure.OriginOfBounds
					figSize = figure.Bounds.Size
				Case BoundType.Client
					pos = figure.ClientOrigin
					figSize = figure.ClientRectangle.Size
			End Select

			Select Case cmbUnit.SelectedIndex
				Case 0 'Inch
					pos = MillimeterToInch(pos)
					figSize = MillimeterToInch(figSize)
					If figure.Pen IsNot Nothing Then numRectanlgeThickness.Value = CDec(MillimeterToInch(CDbl(figure.Pen.Width)))
				Case 1 'Millimeter
					pos = MillimeterToInch(pos)
					pos.X = pos.X / 10.0F
					pos.Y = pos.Y / 10.0F
					figSize = MillimeterToInch(figSize)
					figSize.Width = figSize.Width / 10.0F
					figSize.Height = figSize.Height / 10.0F
					If figure.Pen IsNot Nothing Then numRectanlgeThickness.Value = CDec(MillimeterToInch(CDbl(figure.Pen.Width)) / 10.0F)
				Case 2 'Point
					pos = MillimeterToPoint(pos)
					figSize = MillimeterToPoint(figSize)
					staFigureSize.Text = String.Format(_Resources(59), pos.X, pos.Y, figSize.Width, figSize.Height)
					If figure.Pen IsNot Nothing Then numRectanlgeThickness.Value = CDec(MillimeterToPoint(CDbl(figure.Pen.Width)))
				Case 3 'Pixel
					' The position is truncated and the size rounded up to whole numbers. For
					' example, an X of 12.7 becomes 12 and a width of 3.2 becomes 4.
					pos = Point.Truncate(pos) : figSize = Size.Ceiling(figSize)
					staFigureSize.Text = String.Format(_Resources(59), pos.X, pos.Y, figure.Dimensions.Width, figure.Dimensions.Height)
					If figure.Pen IsNot Nothing Then numRectanlgeThickness.Value = Math.Max(CDec(figure.Pen.Width), 0D)
			End Select

			numPosX.Value = CDec(pos.X)
			numPosY.Value = CDec(pos.Y)
			' Negative sizes are shown as 0, so a value below zero is never assigned to the
			' numeric controls.
			numWidth.Value = CDec(Math.Max(figSize.Width, 0F))
			numHeight.Value = CDec(Math.Max(figSize.Height, 0F))
			staFigureSize.Text = String.Format(_Resources(59), pos.X, pos.Y, figSize.Width, figSize.Height)
			' The status strip is repainted immediately, so the values follow the figure while it
			' is dragged or resized.
			staFigureSize.GetCurrentParent.Update()
		Finally
			_ElementsIntern = False
		End Try

	End Sub

	''' <summary>
	''' Runs once after a deselection. If nothing has been selected in the tree in the meantime, and
	''' the user is not drawing a frame, it selects the remembered page node. A figure selected
	''' before the tick sets SelectedNode first, so the page is not chosen.
	''' </summary>
	Private Sub _FigureDeSelectTimer_Tick(sender As Object, e As EventArgs) _
	  Handles _FigureDeSelectTimer.Tick

		_FigureDeSelectTimer.Stop()
		If treeElements.SelectedNode Is Nothing AndAlso PrintPreview.ActionType <> WPImage.MouseActionType.FrameDraw Then treeElements.SelectedNode = _FigureDeSelectPage
		_FigureDeSelectPage = Nothing

	End Sub

	''' <summary>
	''' Clears the status texts and hides the panels for the figure and any chain of primary figures
	''' below a group. It then remembers the figure's page node, clears the tree selection and
	''' starts the timer. A selection that follows immediately takes priority over falling back to
	''' the page.
	''' </summary>
	Private Sub _FigureDeSelected(ByVal sender As Object, ByVal figure As WPImage.FigureItem, ByVal source As WPImage.EventSource) _
	 Handles PrintPreview.FigureDeSelected

		staFigureName.Text = String.Empty
		staFigureSize.Text = String.Empty

		' A figure no longer in the preview, for example one just deleted, only has its status
		' texts cleared. The panel and tree handling below is skipped.
		If PrintPreview.ContainsFigure(figure) = False Then Return

		tableCoordinates.Enabled = False 'Figure Deaktiviert

		Dim fig = figure
		Do
			Select Case True
				Case TypeOf fig Is WPImage.PictureFigure
					labSkaleFactor.Visible = False
					numPictureScale.Visible = False
					grpPicture.Visible = False
				Case TypeOf fig Is WPImage.RectangleFigure
					grpRectangle.Visible = False
				Case TypeOf fig Is WPImage.TextFigure
					grpText.Visible = False
				Case TypeOf fig Is WPImage.GroupFigure
					btnGroup.Checked = False
					grpGroup.Visible = False
					cmbPrimaryElement.Items.Clear()
					Dim group = CType(fig, WPImage.GroupFigure)
					If group.PrimaryFigureItem IsNot Nothing Then fig = group.PrimaryFigureItem : Continue Do
			End Select
			Exit Do
		Loop

		Try
			_ElementsIntern = True
			_FigureDeSelectPage = FindPageNodeOfNode(FindTreeNodeOfFigure(figure))
			treeElements.SelectedNode = Nothing
			_FigureDeSelectTimer.Start()
		Finally
			_ElementsIntern = False
		End Try

	End Sub

	Private Sub _PrintPreview_FigureMove(ByVal sender As Object, ByVal figure As WPImage.FigureItem, ByVal moved As Boolean) _
	 Handles PrintPreview.FigureMove

		_ShowFigureBounds(figure)

	End Sub

	Private Sub _GraphicControl_FigureResize(ByVal sender As Object, ByVal figure As WPImage.FigureItem) _
	 Handles PrintPreview.FigureResize

		_ShowFigureBounds(figure)

	End Sub

	Private Sub _PrintPreview_FigureModify(ByVal sender As Object, ByVal figure As WPImage.FigureItem) _
	 Handles PrintPreview.FigureModify

	End Sub

	Private Sub _PrintPreview_FigureReady(ByVal sender As Object, ByVal figure As WPImage.FigureItem) _
	 Handles PrintPreview.FigureReady

	End Sub

	Private Sub _PrintPreview_MousePositionAtPicture(sender As Object, e As MouseEventArgs) _
	 Handles PrintPreview.MousePositionAtPicture

		Dim pos = CStr(e.Location.X) & _Resources(18) & CStr(e.Location.Y)
		' The label is only assigned when the text changes, so moving within the same coordinate
		' does not repaint the status strip.
		If staMousePos.Text.Equals(pos) Then Return
		staMousePos.Text = pos

	End Sub

	Private Sub _PrintPreview_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) _
	 Handles PrintPreview.MouseLeave

		staMousePos.Text = String.Empty 'Position löschen

	End Sub

	Private Sub _PrintPreview_ZoomFactorChanged(ByVal sender As Object, ByVal e As WPImage.WPImageEventArgs) _
	 Handles PrintPreview.ZoomFactorChanged

		_SetZoomFactor()

	End Sub

	Private Sub _SetZoomFactor()

		Try
			Dim zf = PrintPreview.ZoomFactor
			' A ZoomFactor of -1 is displayed using the value from GetZoomFactor, framed by
			' resources 21 and 22. Other values are shown directly. For example, 0.755 is
			' displayed as 75.5. Exceptions are discarded.
			Select Case zf
				Case -1
					staZoom.Text = _Resources(21) & CStr(Math.Round(PrintPreview.GetZoomFactor * 100, 1)) & _Resources(22)
				Case Else
					staZoom.Text = CStr(Math.Round(zf * 100, 1)) & _Resources(19)
			End Select
		Catch ex As Exception
		End Try

	End Sub

#End Region

#Region "Events - Drag&Drop - PrintPreview"

	''' <summary>
	''' The drop is accepted as soon as one dragged file passes TestFileType. The effect is the
	''' source's allowed effects limited to Copy, Link and Scroll: a source allowing Copy and Move
	''' gets Copy. Otherwise the effect stays None.
	''' </summary>
	Private Sub _PrintPreview_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) _
	 Handles PrintPreview.DragEnter

		Dim strFiles = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
		Dim eff = DragDropEffects.None
		For index As Integer = 0 To strFiles.GetUpperBound(0)
			If Picture.Picture.TestFileType(strFiles(index)) = False Then Continue For
			eff = (e.AllowedEffect And (DragDropEffects.Copy Or DragDropEffects.Link Or DragDropEffects.Scroll)) : Exit For
		Next
		e.Effect = eff

	End Sub

	Private Sub _PrintPreview_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) _
	 Handles PrintPreview.DragOver

		' The file check is only repeated while the effect is still None. Once DragEnter or an
		' earlier DragOver has accepted the drop, the effect is left unchanged.
		Select Case e.Effect
			Case DragDropEffects.None
				Dim strFiles = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
				Dim eff = DragDropEffects.None
				For index As Integer = 0 To strFiles.GetUpperBound(0)
					If Picture.Picture.TestFileType(strFiles(index)) = False Then Continue For
					eff = (e.AllowedEffect And (DragDropEffects.Copy Or DragDropEffects.Link Or DragDropEffects.Scroll)) : Exit For
				Next
				e.Effect = eff
		End Select

	End Sub

	Private Sub _PrintPreview_DragLeave(ByVal sender As Object, ByVal e As EventArgs) _
	  Handles PrintPreview.DragLeave

	End Sub

#End Region

#Region "Functions"

	''' <summary>
	''' Collects every page's figures into one flat list in page order, using the per-page overload.
	''' </summary>
	Public Function GetAllFigures() As List(Of WPImage.FigureItem)

		Dim tFigures As New List(Of WPImage.FigureItem)
		For lPageIndex As Integer = 0 To _Pages.Count - 1
			tFigures.AddRange(GetAllFigures(_Pages(lPageIndex)))
		Next
		Return tFigures

	End Function

	''' <summary>
	''' Walks the page's top-level figures in array order. Containers are expanded recursively, and
	''' other figures are added directly.
	''' </summary>
	Public Function GetAllFigures(ByVal Page As WPImage.Page) As List(Of WPImage.FigureItem)

		Dim tFigures As New List(Of WPImage.FigureItem)
		With Page
			For lFiguresIndex As Integer = 0 To Page.Figures.GetUpperBound(0)
				Dim fContainer = TryCast(.Figures(lFiguresIndex), WPImage.FigureContainer)
				If fContainer IsNot Nothing Then
					_GetAllFigures(CType(.Figures(lFiguresIndex), WPImage.FigureContainer), tFigures)
				Else
					tFigures.Add(.Figures(lFiguresIndex))
				End If
			Next
		End With
		Return tFigures

	End Function

	Private Sub _GetAllFigures(ByVal Figure As WPImage.FigureContainer, ByVal Figures As List(Of WPImage.FigureItem))

		' The container's own figure is added before its children, so the result is a depth-first
		' list with each container followed by its contents.
		Figures.Add(Figure.Figure)
		With Figure.Figures
			For lFiguresIndex As Integer = 0 To .Count - 1
				Dim fContainer = TryCast(.Item(lFiguresIndex), WPImage.FigureContainer)
				If fContainer IsNot Nothing Then
					_GetAllFigures(CType(.Item(lFiguresIndex), WPImage.FigureContainer), Figures)
				Else
					Figures.Add(.Item(lFiguresIndex))
				End If
			Next
		End With

	End Sub

	''' <summary>
	''' Collects figures marked IsTemplate from all pages. GroupFigure items are skipped even when
	''' flagged, while template figures inside groups are still collected because the flattened list
	''' includes them.
	''' </summary>
	Private Function GetAllTemplateFigures() As List(Of WPImage.FigureItem)

		Dim tFigures As New List(Of WPImage.FigureItem)
		For lPageIndex As Integer = 0 To _Pages.Count - 1
			Dim tPage = GetAllFigures(_Pages(lPageIndex))
			For Each itm In tPage
				Dim fig = TryCast(itm, WPImage.GroupFigure)
				If fig IsNot Nothing Then Continue For
				If itm.IsTemplate = False Then Continue For
				tFigures.Add(itm)
			Next
		Next
		Return tFigures

	End Function

#End Region

End Class
