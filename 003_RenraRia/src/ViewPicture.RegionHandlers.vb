Imports System.Drawing.Drawing2D
Imports System.Text
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Picture.IPTC
Imports RenraRia.Picture.XMP

Partial Public Class ViewPicture
	Inherits System.Windows.Forms.Form
	Implements ILocalizationResource

	''' <summary>
	''' Acts only when the selected figure's name starts with "MWG" and its linked region is a Face.
	''' Both the linked MWG figure and the selected figure are removed, and the picture is then
	''' marked as changed in both IPTC and XMP.
	''' </summary>
	Private Sub ViewMWGFaceFieldsToolStrip(sender As Object, e As EventArgs) Handles mnuFaceAreaXMPDelete.Click
		Dim FigureItem = ImageView.SelectedFigure()

		If FigureItem IsNot Nothing Then
			If FigureItem.Name.StartsWith("MWG") Then
				Dim MWGFigure = _GetMWGFigure(FigureItem)
				Select Case MWGFigure.Region.Type
					Case MWGRegionType.Face
						ImageView.RemoveFigure(MWGFigure, False)
						ImageView.RemoveFigure(FigureItem, False)

						SetDirty(ChangeType.IPTC Or ChangeType.XMP)
				End Select
			End If
		End If
	End Sub

	''' <summary>
	''' Both view options are switched on first so that the new pet figure is visible. _DrawElement
	''' is cleared and SaveTimer is stopped before the empty rectangle is handed to ImageView.
	''' </summary>
	Private Sub ViewMWGPetFieldsToolStripButton(sender As Object, e As EventArgs) Handles mnuMWGPetDrawRect.Click
		If Not mnuViewSelection.Checked Then mnuViewSelection.Checked = True
		If Not mnuViewMWGPetFields.Checked Then mnuViewMWGPetFields.Checked = True

		_DrawElement = ""
		SaveTimer.Stop()

		ImageView.DrawFigure(New WPImage.RectangleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen(), "MWG Pet", False))
	End Sub

	Private Sub ViewMWGPetFieldsToolStripCircleButton(sender As Object, e As EventArgs) Handles mnuMWGPetDrawCircle.Click
		If Not mnuViewSelection.Checked Then mnuViewSelection.Checked = True
		If Not mnuViewMWGPetFields.Checked Then mnuViewMWGPetFields.Checked = True

		_DrawElement = ""
		SaveTimer.Stop()

		ImageView.DrawFigure(New WPImage.CircleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen(), "MWG Pet", False))
		' Relies on DrawFigure having made the new circle the selected figure; if any other kind
		' of figure were selected, this CType would throw.
		CType(ImageView.SelectedFigure(), WPImage.CircleFigure).IsCircle = True
	End Sub

	''' <summary>
	''' Same flow as the face delete, but it reacts only to Pet regions, so the Pet menu cannot
	''' remove a face or barcode area.
	''' </summary>
	Private Sub ViewMWGPetFieldsToolStripDelete(sender As Object, e As EventArgs) Handles mnuPetAreaXMPDelete.Click
		Dim FigureItem = ImageView.SelectedFigure()

		If FigureItem IsNot Nothing Then
			If FigureItem.Name.StartsWith("MWG") Then
				Dim MWGFigure = _GetMWGFigure(FigureItem)
				Select Case MWGFigure.Region.Type
					Case MWGRegionType.Pet
						ImageView.RemoveFigure(MWGFigure, False)
						ImageView.RemoveFigure(FigureItem, False)

						SetDirty(ChangeType.IPTC Or ChangeType.XMP)
				End Select
			End If
		End If
	End Sub

	''' <summary>
	''' Follows the same steps as the pet rectangle, but switches on the barcode field view instead.
	''' </summary>
	Private Sub ViewMWGBarCodeFieldsToolStripButton(sender As Object, e As EventArgs) Handles mnuMWGBarCodeDrawRect.Click
		If Not mnuViewSelection.Checked Then mnuViewSelection.Checked = True
		If Not mnuViewMWGBarCodeFields.Checked Then mnuViewMWGBarCodeFields.Checked = True

		_DrawElement = ""
		SaveTimer.Stop()

		ImageView.DrawFigure(New WPImage.RectangleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen(), "MWG Pet", False))
	End Sub

	''' <summary>
	''' Removes the selected area only when its linked region is a BarCode.
	''' </summary>
	Private Sub ViewMWGBarCodeFieldsToolStripDelete(sender As Object, e As EventArgs) Handles mnuBarCodeXMPDelete.Click
		Dim FigureItem = ImageView.SelectedFigure()

		If FigureItem IsNot Nothing Then
			If FigureItem.Name.StartsWith("MWG") Then
				Dim MWGFigure = _GetMWGFigure(FigureItem)
				Select Case MWGFigure.Region.Type
					Case MWGRegionType.BarCode
						ImageView.RemoveFigure(MWGFigure, False)
						ImageView.RemoveFigure(FigureItem, False)

						SetDirty(ChangeType.IPTC Or ChangeType.XMP)
				End Select
			End If
		End If
	End Sub

	''' <summary>
	''' Rebuilds _Sequences with one entry for every key matching "Escape.*" in the "INI" section.
	''' When _INIProperty is Nothing, the null-conditional call yields Nothing, which If treats as
	''' False, so _Sequences is left unchanged.
	''' </summary>
	Private Sub _INIUpdate()
		If _INIProperty?.SectionExists("INI") Then
			Dim objSection As INI.Section = _INIProperty.Item("INI", True)
			Dim objKey() As INI.Key
			objKey = objSection.KeyFind("Escape.*", False)
			Dim UBKey As Integer = objKey.GetUpperBound(0)
			' If KeyFind returns an empty array, UBKey is -1. ReDim then gives a zero-length array
			' and the loop does not run.
			ReDim _Sequences(UBKey)
			For Index As Integer = 0 To UBKey
				' The "Escape." prefix is stripped and the keys matching the rest of the name are
				' looked up. At least three matches are needed, because they are passed to
				' EscapeSequence in reverse order, Key(2) first.
				Dim Key() As INI.Key = objSection.KeyFind(Replace(objKey(Index).Name, "Escape.", ""), False)
				_Sequences(Index) = New EscapeSequence(Key(2).Value, Key(1).Value, Key(0).Value, _ComposeEsc(objKey(Index).Value))
			Next Index
		End If
	End Sub

	''' <summary>
	''' Converts a list like "2.0,4.1" into an ESC character followed by one character per item.
	''' Each "a.b" item gives a*16+b, so "2.0" gives 32 (a space) and "4.1" gives 65 ("A"). Every
	''' item must contain a dot, or strItem(1) throws.
	''' </summary>
	Private Function _ComposeEsc(Value As String) As String
		If String.IsNullOrEmpty(Value) Then Return ""
		Dim strParts() As String = Value.Split(","c)
		Dim strItem() As String
		Dim sb As New StringBuilder

		sb.Append(Chr(27))
		For Index As Integer = 0 To strParts.GetUpperBound(0)
			strItem = Split(strParts(Index), ".")
			sb.Append(Chr((Val(strItem(0)) * 16) + Val(strItem(1))))
		Next
		Return sb.ToString
	End Function

	''' <summary>
	''' Saves the edits first, then writes the current view image to a file named with the "WIP"
	''' suffix. Any error is shown to the user instead of being thrown.
	''' </summary>
	Private Sub EditSave(sender As Object, e As EventArgs)
		Save()

		Try
			Dim BackupFileName As String = If(_Picture IsNot Nothing, _Picture.FileName, "")
			If String.IsNullOrEmpty(BackupFileName) Then BackupFileName = ""
			SaveImageAs(TryCast(ImageView.Image, Bitmap), GetSuffixedFileName(BackupFileName, "WIP"), Nothing)
		Catch ex As Exception
			RenraRia.MessageBox.Message.Show(ex.Message, "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
		End Try
	End Sub

	''' <summary>
	''' The dialog starts with the current work font, size and pen width. OK copies the new values
	''' back before the worked image is saved. Cancel leaves the method without writing anything.
	''' </summary>
	Private Sub FilePrcImage(sender As Object, e As EventArgs)
		Save()

		Try
			Using dlg As New dlgWorkFigure
				dlg.FontName = ImageView.WorkFont
				dlg.FontSize = ImageView.WorkFontSize
				dlg.LineWidth = ImageView.WorkPenWidth

				Select Case dlg.ShowDialog(Me)
					Case DialogResult.OK
						ImageView.WorkFont = dlg.FontName
						ImageView.WorkFontSize = dlg.FontSize
						ImageView.WorkPenWidth = dlg.LineWidth
					Case DialogResult.Cancel
						Exit Sub
				End Select
			End Using

			SaveImageAs(ImageView.WorkedImage(), GetSuffixedFileName(_Picture.FileName, ""), Nothing)
		Catch ex As Exception
			RenraRia.MessageBox.Message.Show(ex.Message, "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
		End Try
	End Sub

	''' <summary>
	''' Exports the selected figure as a 32-bit ARGB crop. Any exception, including one from a name
	''' shorter than three characters at Substring, is swallowed.
	''' </summary>
	Private Sub ViewMWGFaceFieldsToolStripExport(sender As Object, e As EventArgs)
		Save()
		Dim Data As Rectangle
		Dim ImageFigure As WPImage.FigureItem
		Try
			ImageFigure = ImageView.SelectedFigure()
			' Group figures and figures with empty dimensions cannot be cropped, so nothing is
			' exported for them.
			If ImageFigure Is Nothing OrElse TypeOf ImageFigure Is WPImage.GroupFigure OrElse ImageFigure.Dimensions.IsEmpty Then Return

			Dim ImageSource = CType(ImageView.Image, Bitmap)
			Dim ImageBounds As New Rectangle(Point.Empty, ImageSource.Size)
			Data = Rectangle.Intersect(ImageBounds, Rectangle.Ceiling(ImageFigure.ActionBounds))
			If Data.Size.IsEmpty Then Return

			Dim FileName As String = ""
			Dim objIPTC As IPTC = Nothing

			' Keywords equal to the trimmed Name or Title of any MWG region are removed, so that
			' only this crop's own labels are added back further down.
			If _Picture.HasIPTC Then ' Export the original Iptc, excluding "MWG Area..." tags
				objIPTC = New IPTC(_Picture.IPTCObject, _Sequences)
				Dim Figures = ImageView.GetFiguresByType(GetType(MWGFigureItem), False)
				Dim Tags As New List(Of IPTCTag)
				Tags.AddRange(objIPTC.Tag(IPTCApplicationTag.Keywords))
				For Index As Integer = Tags.Count - 1 To 0 Step -1
					Dim TagText As String = CType(Tags(Index).Value, Binary).getASCIIZ(0, 0).Trim
					For Index2 As Integer = 0 To Figures.Count - 1
						With CType(Figures(Index2), MWGFigureItem).Region
							If TagText.Equals(.Name.Trim) Then
								Tags.RemoveAt(Index)
								Exit For
							End If
							If TagText.Equals(.Title.Trim) Then
								Tags.RemoveAt(Index)
								Exit For
							End If
						End With
					Next
				Next
				objIPTC.TagDelete(IPTCApplicationTag.Keywords)
				For Index As Integer = 0 To Tags.Count - 1
					objIPTC.TagAdd(Tags(Index))
				Next
			End If

			Select Case ImageFigure.Name.Substring(0, 3)
				Case "MWG"
					Dim FigureMWG = _GetMWGFigure(ImageFigure)
					If FigureMWG IsNot Nothing Then
						With FigureMWG.Region
							Select Case .Type
								Case MWGRegionType.Face
									' Face regions stop the export at this point, after the IPTC
									' set has already been built, so no file is written for them.
									Return
							End Select
							' The file suffix is "^" followed by the Name, Title or BarCodeValue,
							' in that order of preference, and the figure name when all three are
							' blank.
							If String.IsNullOrWhiteSpace(.Name) = False Then
								FileName = GetSuffixedFileName(_Picture.FileName, "^" & .Name)
							ElseIf String.IsNullOrWhiteSpace(.Title) = False Then
								FileName = GetSuffixedFileName(_Picture.FileName, "^" & .Title)
							ElseIf String.IsNullOrWhiteSpace(.BarCodeValue) = False Then
								FileName = GetSuffixedFileName(_Picture.FileName, "^" & .BarCodeValue)
							Else
								FileName = GetSuffixedFileName(_Picture.FileName, "^" & ImageFigure.Name)
							End If
							If objIPTC IsNot Nothing Then
								If String.IsNullOrWhiteSpace(.Title) = False Then objIPTC.TagAdd(IPTCApplicationTag.Keywords, .Title)
								If String.IsNullOrWhiteSpace(.Name) = False Then objIPTC.TagAdd(IPTCApplicationTag.Keywords, .Name)
							End If
						End With
					Else
						FileName = GetSuffixedFileName(_Picture.FileName, "^" & ImageFigure.Name)
					End If
				Case Else
					FileName = GetSuffixedFileName(_Picture.FileName, "^" & ImageFigure.Name)
			End Select

			' A new 32bppArgb bitmap starts fully transparent. Pixels outside the ellipse, and the
			' whole bitmap for figure types other than rectangle and circle, therefore stay
			' transparent.
			Dim bmp As New Bitmap(Data.Width, Data.Height, Imaging.PixelFormat.Format32bppArgb)
			Using grxBmp As Graphics = Graphics.FromImage(bmp)
				grxBmp.CompositingMode = CompositingMode.SourceOver
				Select Case True
					Case TypeOf ImageFigure Is WPImage.RectangleFigure
						grxBmp.DrawImage(ImageSource, New Rectangle(Point.Empty, bmp.Size), Data, GraphicsUnit.Pixel)
					Case TypeOf ImageFigure Is WPImage.CircleFigure
						Using grxPath As New GraphicsPath()
							grxPath.AddEllipse(New Rectangle(Point.Empty, bmp.Size))
							Using reg As New Region(grxPath)
								grxBmp.Clip = reg
								grxBmp.DrawImage(ImageSource, New Rectangle(Point.Empty, bmp.Size), Data, GraphicsUnit.Pixel)
								grxBmp.Clip.MakeInfinite()
							End Using
						End Using
				End Select
			End Using

			SaveImageAs(bmp, FileName, objIPTC)
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Keeps only Face regions by removing every other type, walking backwards so that RemoveAt
	''' leaves the indices still to be visited valid. The export is skipped when none remain.
	''' </summary>
	Private Sub ViewMWGFaceFieldsToolStripExptAndDeleteAll(sender As Object, e As EventArgs)
		Save()
		Dim Figures = ImageView.GetFiguresByType(GetType(MWGFigureItem), True)
		If Figures.Count = 0 Then Exit Sub

		For Index2 As Integer = Figures.Count - 1 To 0 Step -1
			With CType(Figures(Index2), MWGFigureItem)
				Select Case .Region.Type
					Case MWGRegionType.Face
					Case Else
						Figures.RemoveAt(Index2)
				End Select
			End With
		Next

		If Figures.Count <= 0 Then Exit Sub
		SaveRegionsAsPictures(Figures)
	End Sub

	''' <summary>
	''' Same filtering as the face variant, but keeping only Pet regions before they are passed to
	''' SaveRegionsAsPictures.
	''' </summary>
	Private Sub ViewMWGPetFieldsToolStripeExptAndDeleteAll(sender As Object, e As EventArgs)
		Save()
		Dim Figures = ImageView.GetFiguresByType(GetType(MWGFigureItem), True)
		If Figures.Count = 0 Then Exit Sub

		For Index2 As Integer = Figures.Count - 1 To 0 Step -1
			With CType(Figures(Index2), MWGFigureItem)
				Select Case .Region.Type
					Case MWGRegionType.Pet
					Case Else
						Figures.RemoveAt(Index2)
				End Select
			End With
		Next

		If Figures.Count <= 0 Then Exit Sub
		SaveRegionsAsPictures(Figures)
	End Sub

End Class
