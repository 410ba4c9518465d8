Imports WPImage
Imports RenraRia
Imports RenraRia.Picture.XMP

Partial Public Class ViewPicture
	Inherits Form
	Implements Localization.ILocalizationResource

#Region "Events"
    ''' <summary>
    ''' Runs face detection on the displayed bitmap and turns each hit into a pair of figures: a
    ''' drawn rectangle and an MWG face region. Also carries the view's highlight setting, deletion
    ''' of selected figures and copying a selection to the clipboard. Detection starts from the
    ''' split button tsbFaceDetectMaster, whose Tag remembers the last chosen mode menu item so that
    ''' a plain click repeats it. Each mode handler copies its caption, tooltip and image onto the
    ''' button, then calls tslSelectionAdd_DoFaceDetection either with no settings or, via
    ''' tsmFaceAutomatic, with a settings string read from the application property file. The
    ''' automatic-search submenu is rebuilt from the FaceSearchAutomatic section each time it opens,
    ''' and its checked entry is saved back under the Plus1 key. The _Intern flag is shared by the
    ''' highlight drop-down's opening handler and its index handler, so syncing the combo box from
    ''' the view does not write a value back.
    ''' </summary>
    Private Sub ImageView_ImageChanged(ByVal sender As Object, ByVal e As WPImage.WPImageEventArgs) Handles ImageView.ImageChanged
    End Sub

    Private Sub tsmHighlightingSelectedFigure_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tsmHighlightingSelectedFigure.CheckedChanged
        ' The view highlights the selected figure exactly while this menu item is checked.
        ImageView.HighLightingSelectedFigure = tsmHighlightingSelectedFigure.Checked
    End Sub
    ''' <summary>
    ''' Maps the nine combo entries to alpha values in steps of about 25.5, a tenth of 255, rounded:
    ''' index 0 gives 25, index 4 gives 128 (5 × 25.5 = 127.5), index 8 gives 230.
    ''' </summary>
    Private Sub tscHighLightingValue_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Set while the drop-down opening handler moves the selection to match the view; without
        ' it, that sync would push the rounded table value back and overwrite the view's exact
        ' transparency.
        If _Intern Then Exit Sub
        Select Case tscHighLightingValue.SelectedIndex
            Case 0 : ImageView.HighLightingSelectedFigureTransparency = 25
            Case 1 : ImageView.HighLightingSelectedFigureTransparency = 51
            Case 2 : ImageView.HighLightingSelectedFigureTransparency = 76
            Case 3 : ImageView.HighLightingSelectedFigureTransparency = 102
            ' No selection (-1) falls back to the middle value 128, the same as index 4.
            Case -1, 4 : ImageView.HighLightingSelectedFigureTransparency = 128
            Case 5 : ImageView.HighLightingSelectedFigureTransparency = 153
            Case 6 : ImageView.HighLightingSelectedFigureTransparency = 179
            Case 7 : ImageView.HighLightingSelectedFigureTransparency = 204
            Case 8 : ImageView.HighLightingSelectedFigureTransparency = 230
        End Select
    End Sub
    ''' <summary>
    ''' Picks the combo entry nearest to the view's current transparency before the menu shows.
    ''' </summary>
    Private Sub tsmHighlightingSelectedFigure_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles tsmHighlightingSelectedFigure.DropDownOpening
        _Intern = True
        Try
            Dim value As Integer = ImageView.HighLightingSelectedFigureTransparency
            ' Branches are tried in order and the first match wins, so in effect only the upper
            ' bounds count; each upper bound lies about halfway between two table values (25 and
            ' 51 give 38). Example: 100 fails 38, 64 and 89 and lands in index 3, which maps back
            ' to 102. A value below 0 or above 255 matches no branch and leaves the selection as
            ' it was.
            If value >= 0 AndAlso value <= 38 Then
                tscHighLightingValue.SelectedIndex = 0
            ElseIf value >= 18 AndAlso value <= 64 Then
                tscHighLightingValue.SelectedIndex = 1
            ElseIf value >= 11 AndAlso value <= 89 Then
                tscHighLightingValue.SelectedIndex = 2
            ElseIf value >= 8 AndAlso value <= 115 Then
                tscHighLightingValue.SelectedIndex = 3
            ElseIf value >= 6 AndAlso value <= 140 Then
                tscHighLightingValue.SelectedIndex = 4
            ElseIf value >= 5 AndAlso value <= 166 Then
                tscHighLightingValue.SelectedIndex = 5
            ElseIf value >= 4 AndAlso value <= 192 Then
                tscHighLightingValue.SelectedIndex = 6
            ElseIf value >= 4 AndAlso value <= 217 Then
                tscHighLightingValue.SelectedIndex = 7
            ElseIf value >= 4 AndAlso value <= 255 Then
                tscHighLightingValue.SelectedIndex = 8
            End If
        Finally
            ' Cleared in Finally so that an exception while setting SelectedIndex cannot leave the
            ' index handler muted for good.
            _Intern = False
        End Try
    End Sub

    Private Sub tsmViewAllFiguresInfo_CheckedChanged(sender As Object, e As EventArgs)
        ImageView.FullFigureView = tsmViewAllFiguresInfo.Checked
    End Sub

    ''' <summary>
    ''' Repeats the mode chosen last: the Tag holds the menu item that was clicked, and before any
    ''' choice the standard mode is used.
    ''' </summary>
    Private Sub tsbFaceDetectMaster_ButtonClick(sender As Object, e As EventArgs) Handles tsbFaceDetectMaster.ButtonClick
        If tsbFaceDetectMaster.Tag Is Nothing Then
            tsmFDStandard.PerformClick()
        Else
            DirectCast(tsbFaceDetectMaster.Tag, ToolStripMenuItem).PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Each mode handler first makes the split button mirror the clicked item, so the next plain
    ''' button click reuses it through Tag.
    ''' </summary>
    Private Sub tsmFDStandard_Click(sender As Object, e As EventArgs) Handles tsmFDStandard.Click
        tsbFaceDetectMaster.Tag = sender
        With DirectCast(sender, ToolStripMenuItem)
            tsbFaceDetectMaster.ToolTipText = .ToolTipText
            tsbFaceDetectMaster.Text = .Text
            tsbFaceDetectMaster.Image = .Image
        End With
        ' Standard mode also triggers tsmFaceDefault before detecting; the group modes skip that
        ' step.
        tsmFaceDefault.PerformClick()
        ' An empty settings string makes the detector use its parameterless constructor, that is,
        ' its default parameters.
        tslSelectionAdd_DoFaceDetection("")
    End Sub
    Private Sub tsmFDSmallGroup_Click(sender As Object, e As EventArgs) Handles tsmFDSmallGroup.Click
        tsbFaceDetectMaster.Tag = sender
        With DirectCast(sender, ToolStripMenuItem)
            tsbFaceDetectMaster.ToolTipText = .ToolTipText
            tsbFaceDetectMaster.Text = .Text
            tsbFaceDetectMaster.Image = .Image
        End With
        ' Runs detection with default parameters, the same call the standard mode ends with but
        ' without the tsmFaceDefault step.
        tslSelectionAdd_DoFaceDetection("")
    End Sub

    Private Sub tsmFDLargeGroup_Click(sender As Object, e As EventArgs) Handles tsmFDLargeGroup.Click
        tsbFaceDetectMaster.Tag = sender
        With DirectCast(sender, ToolStripMenuItem)
            tsbFaceDetectMaster.ToolTipText = .ToolTipText
            tsbFaceDetectMaster.Text = .Text
            tsbFaceDetectMaster.Image = .Image
        End With
        tslSelectionAdd_DoFaceDetection("")
    End Sub

    Private Sub tsmFDBigGroup_Click(sender As Object, e As EventArgs) Handles tsmFDBigGroup.Click
        tsbFaceDetectMaster.Tag = sender
        With DirectCast(sender, ToolStripMenuItem)
            tsbFaceDetectMaster.ToolTipText = .ToolTipText
            tsbFaceDetectMaster.Text = .Text
            tsbFaceDetectMaster.Image = .Image
        End With
        tslSelectionAdd_DoFaceDetection("")
    End Sub

    Private Sub tsmFDIndividual_Click(sender As Object, e As EventArgs) Handles tsmFDIndividual.Click
        tsbFaceDetectMaster.Tag = sender
        With DirectCast(sender, ToolStripMenuItem)
            tsbFaceDetectMaster.ToolTipText = .ToolTipText
            tsbFaceDetectMaster.Text = .Text
            tsbFaceDetectMaster.Image = .Image
        End With
        ' Individual mode does not call the detector itself; the automatic-search item reads the
        ' stored settings and runs detection with them.
        tsmFaceAutomatic.PerformClick()
    End Sub

    ''' <summary>
    ''' Sucht Gesichter im angezeigten Bild (Settings: gespeicherte Suchparameter, "" = Vorgabe) und
    ''' legt für jedes gefundene eine MWG-Gesichtsregion an.
    ''' </summary>
    Private Sub tslSelectionAdd_DoFaceDetection(ByVal Settings As String)
        ' Only a Bitmap can be searched; with no image, or an Image of another type, the method
        ' returns before anything is saved.
        Dim Source As Bitmap = TryCast(ImageView.Image, Bitmap)
        If Source Is Nothing Then Return
        ' Save is called before the wait cursor is switched on and before any figure is added.
        Save()
        Try
            ' The cursor is reset in the outer Finally, which also runs on the early Return when
            ' nothing is found.
            ThreadSaveUseWaitCursor(True)
            Dim Detector As RenraRia.Picture.FaceDetection.FaceDetection
            ' Null or empty settings select the parameterless constructor; anything else goes to
            ' the constructor that takes a settings string.
            If String.IsNullOrEmpty(Settings) Then
                Detector = New RenraRia.Picture.FaceDetection.FaceDetection()
            Else
                Detector = New RenraRia.Picture.FaceDetection.FaceDetection(Settings)
            End If
            Dim Faces As Rectangle() = Detector.Detect(Source)
            ' With no faces, no XMP document is created and nothing is marked dirty.
            If Faces.Length = 0 Then Return
            ' Regions need an XMP document; when the picture has none yet, one is created with
            ' hasXMPHeader set and attached to the picture, so the new regions are stored with it.
            If _XMP Is Nothing AndAlso _Picture IsNot Nothing Then
                _XMP = New RenraRia.Picture.XMP.Document
                _XMP.hasXMPHeader = True
                _Picture.XMPDocument = _XMP
            End If
            ' BeginUpdate/EndUpdate batch all added figures into one update; EndUpdate sits in a
            ' Finally, so a failure on one face still ends the update.
            ImageView.BeginUpdate()
            Dim SavedPosition As ContentAlignment = ImageView.OriginPosition
            ' The rectangle figures are built from their center point, so the origin is switched
            ' to MiddleCenter while they are added and restored afterwards, leaving the user's
            ' origin setting unchanged.
            ImageView.OriginPosition = ContentAlignment.MiddleCenter
            Try
                For Each Face As Rectangle In Faces
                    ' Integer division gives the center, e.g. a face at (100, 40) sized 61×80
                    ' yields (130, 80).
                    Dim Center As New Point(Face.X + Face.Width \ 2, Face.Y + Face.Height \ 2)
                    ' Each face yields two figures: the visible rectangle drawn with the MWG pen
                    ' and marker prefix, and an MWGFigureItem that ties that rectangle to a new
                    ' face region built from the same center and size plus the full picture size.
                    Dim Figure As New WPImage.RectangleFigure(Center, Face.Size, _FacePenMWG, _MWGMarkerPrefix, False)
                    Dim Region As New RenraRia.Picture.XMP.MWGRegion(New RenraRia.Picture.Tiff.AFData With {.PictureSize = Source.Size, .AFCenter = Center, .AFSize = Face.Size, ._Type = RenraRia.Picture.Tiff.AFData.DrawType.Rectangle})
                    Region.Type = RenraRia.Picture.XMP.MWGRegionType.Face
                    ImageView.AddFigure(Figure)
                    ImageView.AddFigure(New MWGFigureItem(Me, Figure, Region, _MWGMarkerPrefix & "1", _XMLRegionUpdateMethod))
                Next
            Finally
                ImageView.OriginPosition = SavedPosition
                ImageView.EndUpdate(True)
            End Try
            ' The IPTC and XMP flags are raised once, after all faces were added.
            SetDirty(ChangeType.IPTC Or ChangeType.XMP)
        Finally
            ThreadSaveUseWaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the drop-down button show the clicked item's image and remember it; the reference
    ''' check skips the reassignment when the item is already the current one.
    ''' </summary>
    Private Sub tsmFaceAutomatic_Click(sender As Object, e As EventArgs) Handles tsmFaceAutomatic.Click
        If tslSelectionAdd.Tag IsNot sender Then
            tslSelectionAdd.Tag = sender
            tslSelectionAdd.Image = DirectCast(sender, ToolStripMenuItem).Image
        End If
        Dim mySection As INI.Section
        Dim myKeyName As String = ""
        ' Reads a key name from the property file, then the settings string stored under it, and
        ' hands that string to the detection routine, which treats an empty string as a request
        ' for default parameters.
        With AppFunctions.PropertyFile()
            .SectionAddIfNotExist("", True)
            mySection = .Item("", True)
            myKeyName = mySection.KeyExt("", "")
        End With
        tslSelectionAdd_DoFaceDetection(mySection.KeyExt(myKeyName, ""))
    End Sub
    ''' <summary>
    ''' Makes the clicked entry the only checked one and persists the choice: the first entry is the
    ''' default and is stored by removing Plus1; any later entry is stored by saving its text under
    ''' Plus1.
    ''' </summary>
    Private Sub tsmFaceAutomaticProperties_DropDownItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles tsmFaceAutomaticProperties.DropDownItemClicked
        Dim clickedMenuItem As ToolStripMenuItem = TryCast(e.ClickedItem, ToolStripMenuItem)

        If clickedMenuItem IsNot Nothing Then

            Dim myItemIndex As Integer = -1

			Dim myMenuitem As ToolStripMenuItem = DirectCast(e.ClickedItem, ToolStripMenuItem)
			Dim myMenu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

			' Finding the index of the clicked item from drop down items
			myItemIndex = myMenu.DropDownItems.IndexOf(e.ClickedItem)

			' Separators and other non-menu items fail the TryCast, so only menu items lose their
			' check.
			For myIndex As Integer = 0 To myMenu.DropDownItems.Count - 1
				Dim myItemToCheck As ToolStripMenuItem = TryCast(myMenu.DropDownItems(myIndex), ToolStripMenuItem)

				If myItemToCheck IsNot Nothing Then
					myItemToCheck.Checked = False
				End If
			Next

			'Now make the menu item checked
			myMenuitem.Checked = True

			'Save settings
			AppFunctions.PropertyFile().SectionAddIfNotExist("FaceSearchAutomatic", True)
			With AppFunctions.PropertyFile().Item("FaceSearchAutomatic", True)
				' Index 0 is the default entry, so a missing Plus1 key restores it the next time
				' the menu opens.
				If myItemIndex > 0 Then
					.Key("Plus1") = e.ClickedItem.Text
				Else
					.KeyDelete("Plus1")
				End If
			End With
		End If

    End Sub
    ''' <summary>
    ''' Rebuilds the entries below SepFaceSplitStart from the FaceSearchAutomatic section on every
    ''' opening, then checks the saved choice.
    ''' </summary>
    Private Sub tsmFaceAutomaticProperties_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles tsmFaceAutomaticProperties.DropDownOpening
        With tsmFaceAutomaticProperties
            ' Removes items from the end back to just after the separator, so each RemoveAt leaves
            ' the indices still to visit unchanged; items above the separator stay fixed.
            For i As Integer = (.DropDownItems.Count - 1) To (.DropDownItems.IndexOf(SepFaceSplitStart) + 1) Step -1
                .DropDownItems.RemoveAt(i)
            Next
        End With
        'load settings
        With AppFunctions.PropertyFile()
            If Not .SectionExists("FaceSearchAutomatic") Then .SectionAdd("FaceSearchAutomatic", True)
            With .Item("FaceSearchAutomatic", True)
                Dim myKeys As INI.Key() = .Keys
                For keysIdx As Integer = 0 To myKeys.GetUpperBound(0)
                    Dim myKey As INI.Key = myKeys(keysIdx)
                    With myKey
                        ' Empty keys and the Plus1 key itself produce no entry; every other key
                        ' becomes an item whose Name and Text are both the key name.
                        If Not .IsEmpty Then
                            Select Case .Name
                                Case "Plus1"
                                Case Else
                                    tsmFaceAutomaticProperties.DropDownItems.Add(New ToolStripMenuItem With {.Name = myKey.Name, .Text = myKey.Name})
                            End Select
                        End If
                    End With
                Next

				' The click handler saves an item's Text, and rebuilt items use the same string as
				' Name, so the stored value can find the item by name. If the lookup fails, for
				' example because that key is gone, the resulting exception falls back to checking
				' the first entry.
				If .KeyExists("Plus1") Then
					'check based on settings
					DirectCast(tsmFaceAutomaticProperties.DropDownItems(0), ToolStripMenuItem).Checked = False
					Try
						DirectCast(tsmFaceAutomaticProperties.DropDownItems(DirectCast(.Key("Plus1"), INI.Key).Value), ToolStripMenuItem).Checked = True
					Catch
						DirectCast(tsmFaceAutomaticProperties.DropDownItems(0), ToolStripMenuItem).Checked = True
					End Try
				Else
					DirectCast(tsmFaceAutomaticProperties.DropDownItems(0), ToolStripMenuItem).Checked = True
				End If
			End With
		End With
    End Sub
    Private Sub tsmFaceAutomaticProperties_Click(sender As Object, e As EventArgs) Handles tsmFaceAutomaticProperties.Click
		' The drop-down is closed first so it does not stay open behind the modal dialog.
		tslSelectionAdd.DropDown.Close()
		AppFunctions.PropertyFile().SectionAddIfNotExist("FaceSearchAutomatic", True)
		' The dialog receives the FaceSearchAutomatic section itself, which is created first if
		' missing.
		Using myDlg As New dlgFaceSearchProperties(AppFunctions.PropertyFile().Item("FaceSearchAutomatic", True))
            myDlg.ShowDialog(Me)
        End Using
    End Sub

	Private Sub tsbInverse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbInverse.Click
		ImageView.Inverse = tsbInverse.Checked
	End Sub
#End Region

#Region ""

    ''' <summary>
    ''' Deletes the selected figure after a confirmation that holding Ctrl skips, then moves the
    ''' selection to the nearest editable figure.
    ''' </summary>
    Private Sub cmnuDeleteSelection_Click(sender As Object, e As EventArgs)
        ' The context menu is hidden first so it does not stay over the confirmation box.
        If ImageViewContextMenu.Visible Then ImageViewContextMenu.Hide()
        Dim CurrentFigure = ImageView.SelectedFigure
        If CurrentFigure Is Nothing Then
            ' With nothing selected, only the copy-to marker figure is handled, and the deletion
            ' itself is left to mnuDeleteSelection.
            If ImageView.ExistFigureByName("##ItemActionCopyTo", False) Then
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = 0 Then
                    ' Only a Yes answer continues; any other button returns without deleting.
                    If RenraRia.MessageBox.Message.Show(Me, _Resources(11), _Resources(10), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.No, "CopyTo") = RenraRia.MessageBox.eButton.Yes Then
                    Else
                        Exit Sub
                    End If
                End If
                mnuDeleteSelection.PerformClick()
            End If
        ElseIf CurrentFigure.Name = "##ItemActionCopyTo" Then
            If ImageView.ExistFigureByName("##ItemActionCopyTo", False) Then
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = 0 Then
                    If RenraRia.MessageBox.Message.Show(Me, _Resources(11), _Resources(10), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.No, "CopyTo") = RenraRia.MessageBox.eButton.Yes Then
                    Else
                        Exit Sub
                    End If
                End If
                mnuDeleteSelection.PerformClick()
            End If
        ElseIf CurrentFigure.Name.StartsWith("##ItemMWGXMPRegion:") Then
            ' The index is taken before removal so the selection can move to the figure that takes
            ' its place.
            Dim SelectDirection As Integer = ImageView.GetIndexOfFigure(CurrentFigure)
            Dim _XMPFigure As MWGFigureItem = _GetMWGFigure(CurrentFigure)
            If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = 0 Then
                If RenraRia.MessageBox.Message.Show(Me, _Resources(11) & " (" & (_XMPFigure.Region.Title & " " & _XMPFigure.Region.Name).Trim, _Resources(10), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "MWG") = RenraRia.MessageBox.eButton.Yes Then
                Else
                    Exit Sub
                End If
            End If
            ' Face, pet and barcode regions are removed through their own menu commands. Regions
            ' with no type, or of type Focus, are removed here, together with their drawn figure,
            ' only when the figure's name starts with ##ItemFace. Combined flag values match their
            ' own cases and delete nothing.
            Select Case _XMPFigure.Region.Type
                Case MWGRegionType.Nothing
                    If CurrentFigure Is Nothing Then Exit Sub
                    If CurrentFigure.Name.StartsWith("##ItemFace") Then
                        ImageView.RemoveFigure(_XMPFigure, False)
                        ImageView.RemoveFigure(CurrentFigure, False)
                        SetDirty(ChangeType.XMP)
                    End If
                Case MWGRegionType.Face
                    mnuFaceAreaXMPDelete.PerformClick()
                Case MWGRegionType.Pet
                    mnuPetAreaXMPDelete.PerformClick()
                Case MWGRegionType.BarCode
                    mnuBarCodeXMPDelete.PerformClick()
                Case MWGRegionType.Focus
                    If CurrentFigure Is Nothing Then Exit Sub
                    If CurrentFigure.Name.StartsWith("##ItemFace") Then
                        ImageView.RemoveFigure(_XMPFigure, False)
                        ImageView.RemoveFigure(CurrentFigure, False)
                        SetDirty(ChangeType.XMP)
                    End If
                Case MWGRegionType.Face Or MWGRegionType.Pet
                Case MWGRegionType.Face Or MWGRegionType.Focus
                Case MWGRegionType.Pet Or MWGRegionType.Focus
                Case MWGRegionType.Face Or MWGRegionType.Pet Or MWGRegionType.Focus
                Case MWGRegionType.Face Or MWGRegionType.BarCode
                Case MWGRegionType.Pet Or MWGRegionType.BarCode
                Case MWGRegionType.Face Or MWGRegionType.Pet Or MWGRegionType.BarCode
                Case MWGRegionType.Focus Or MWGRegionType.BarCode
                Case MWGRegionType.Face Or MWGRegionType.Focus Or MWGRegionType.BarCode
                Case MWGRegionType.Pet Or MWGRegionType.Focus Or MWGRegionType.BarCode
                Case MWGRegionType.Face Or MWGRegionType.Pet Or MWGRegionType.Focus Or MWGRegionType.BarCode
            End Select
            ' Clamps to the last index after removal, searches forward for the first figure that
            ' is not ReadOnly, then wraps round from 0. Example: deleting index 3 of 5 figures
            ' (both parts gone, 3 left) clamps to 2, tries 2, then 0 and 1. -1 means the list is
            ' empty, and nothing is selected.
            If SelectDirection >= ImageView.Figures.Count Then SelectDirection = ImageView.Figures.Count - 1
            If SelectDirection = -1 Then
            Else
                For i As Integer = SelectDirection To ImageView.Figures.Count - 1
                    If ImageView.Figures(i).ReadOnly Then
                    Else
                        ImageView.SelectFigure(ImageView.Figures(i), True)
                        Exit Sub
                    End If
                Next
                For i As Integer = 0 To SelectDirection - 1
                    If ImageView.Figures(i).ReadOnly Then
                    Else
                        ImageView.SelectFigure(ImageView.Figures(i), True)
                        Exit Sub
                    End If
                Next
            End If
        Else
            ' A group is confirmed like a region, and the XMP flag is raised when any member is an
            ' MWGFigureItem, since those regions belong to the group being removed.
            If TypeOf CurrentFigure Is GroupFigure Then
                Dim SelectDirection As Integer = ImageView.GetIndexOfFigure(CurrentFigure)
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = 0 Then
                    If RenraRia.MessageBox.Message.Show(Me, _Resources(11), _Resources(10), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "MWG") = RenraRia.MessageBox.eButton.Yes Then
                    Else
                        Exit Sub
                    End If
                End If
                With DirectCast(CurrentFigure, GroupFigure)
                    Dim Contained As Boolean = False

                    For Each figure In .Figures
                        If TypeOf figure Is MWGFigureItem Then
                            SetDirty(ChangeType.XMP)
                        End If
                    Next
                End With
                ImageView.RemoveFigure(CurrentFigure, True)
                If SelectDirection >= ImageView.Figures.Count Then SelectDirection = ImageView.Figures.Count - 1
                If SelectDirection = -1 Then
                Else
                    For i As Integer = SelectDirection To ImageView.Figures.Count - 1
                        If ImageView.Figures(i).ReadOnly Then
                        Else
                            ImageView.SelectFigure(ImageView.Figures(i), True)
                            Exit Sub
                        End If
                    Next
                    For i As Integer = 0 To SelectDirection - 1
                        If ImageView.Figures(i).ReadOnly Then
                        Else
                            ImageView.SelectFigure(ImageView.Figures(i), True)
                            Exit Sub
                        End If
                    Next
                End If
            Else
                ' Any other figure is removed at once, with no confirmation and no change of
                ' selection.
                ImageView.RemoveFigure(CurrentFigure, True)
            End If
        End If
    End Sub

	Private Sub mnuSelectionAsPicture_Click(sender As Object, e As EventArgs)
		mnuSaveSelectedAreaAsPicture.PerformClick()
	End Sub

	''' <summary>
	''' Copies the selected rectangle or circle area of the image to the clipboard as a 32-bit ARGB
	''' bitmap.
	''' </summary>
	Private Sub mnuCopyAsPicture_Click(ByVal sender As Object, ByVal e As EventArgs)
		Save()
		' Any exception in this block, clipboard errors included, is caught and ignored, so a
		' failed copy shows no message.
		Try
			Dim _Selection As FigureItem = ImageView.SelectedFigure
			If _Selection Is Nothing Then Exit Sub
			If _Selection.Dimensions.IsEmpty Then Exit Sub
			Dim _Image As Bitmap = ImageView.Image
			' Clips the figure's bounds, rounded outward, to the image: a selection at (-10, -10)
			' sized 50×50 gives (0, 0) sized 40×40, and one fully outside gives an empty size and
			' ends the method.
			Dim _Source As Rectangle = Rectangle.Intersect(New Rectangle(Point.Empty, _Image.Size), Rectangle.Ceiling(_Selection.ActionBounds))
			If _Source.Size.IsEmpty Then Exit Sub
			Dim _TargetImage As New Bitmap(_Source.Width, _Source.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
			Using _Graphics As Graphics = Graphics.FromImage(_TargetImage)
				_Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
				' Rectangles copy the whole clipped area, and circles draw through an ellipse clip
				' that fills the target, so the corners stay transparent. Any other figure type
				' leaves the bitmap transparent, but it is still copied.
				If TypeOf _Selection Is RectangleFigure Then
					_Graphics.DrawImage(_Image, New Rectangle(Point.Empty, _TargetImage.Size), _Source, GraphicsUnit.Pixel)
				ElseIf TypeOf _Selection Is CircleFigure Then
					Using _MyPath As New Drawing2D.GraphicsPath
						_MyPath.AddEllipse(New Rectangle(Point.Empty, _TargetImage.Size))
						Using _Region As New Region(_MyPath)
							_Graphics.Clip = _Region
							_Graphics.DrawImage(_Image, New Rectangle(Point.Empty, _TargetImage.Size), _Source, GraphicsUnit.Pixel)
							_Graphics.Clip.MakeInfinite()
						End Using
					End Using
				End If
			End Using
			Clipboard.SetImage(_TargetImage)
		Catch ex As Exception
		End Try
	End Sub
#End Region

End Class
