Imports System.ComponentModel
Imports RenraRia.Picture.XMP
Imports RenraRia.Picture
Imports RenraRia.MetaWorkingGroup.dialogs

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Fields"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Keeps the MWG regions in the picture's XMP in step with the figures drawn on ImageView, and
    ''' handles figure selection, grouping and the region dialog. Each region is an MWGFigureItem
    ''' whose ParentFigure is the drawn shape; the lookups here find that item, or a shape's label,
    ''' by scanning the view's figures for that parent. A mouse selection with Ctrl held moves
    ''' shapes, together with their MWG items, into a GroupFigure. Deselecting a group dissolves it:
    ''' every member goes back on the view, changed region geometry is rewritten for the picture's
    ''' orientation, and IPTC and XMP are marked dirty. The _InternGroup flag mutes the selection
    ''' handler while it selects a group itself.
    ''' </summary>
    Private Sub _ChangeMeta_RotateMirror(fig As WPImage.FigureItem, ByVal picSize As Size, ByVal rot As JPEG.RotateDegrees)
        For Each item As MWGFigureItem In ImageView.GetFiguresByType(GetType(MWGFigureItem), False)
            If item.ParentFigure IsNot fig Then Continue For

            ' Only the first MWG item whose parent is fig is examined; the loop returns or exits
            ' right after it.
            Dim p As Boolean
            Dim dt As Tiff.AFData = item.Region.Data

            p = False
            ' p records whether center, size or picture size differ; centers and sizes are rounded
            ' up with Ceiling to fit the integer region data.
            If dt.AFCenter <> Point.Ceiling(fig.Center) Then
                dt.AFCenter = Point.Ceiling(fig.Center)
                p = True
            End If
            If dt.AFSize <> Size.Ceiling(fig.Dimensions) Then
                dt.AFSize = Size.Ceiling(fig.Dimensions)
                p = True
            End If
            If dt.PictureSize <> picSize Then
                dt.PictureSize = picSize
                p = True
            End If

            ' The rotated data is stored only when something changed; otherwise it is dropped, and
            ' the region keeps its old data and dirty state.
            dt = dt.Rotate(rot)

            If p = True Then
                item.Region.Data = dt
                SetDirty(ChangeType.IPTC Or ChangeType.XMP)
                Return
            End If

            Exit For
        Next
    End Sub

    ''' <summary>
    ''' Derives the rotation and stored picture size from the picture's TIFF orientation, then
    ''' updates fig's MWG region the same way as the overload that takes them as arguments.
    ''' </summary>
    Private Sub _ChangeMeta_RotateMirror(fig As WPImage.FigureItem)
        Dim Rotation As JPEG.RotateDegrees = JPEG.RotateDegrees.Rotate_0
        Dim PictureSize As Size

        ' Rotate90 stores regions rotated by 270 and Rotate270 by 90, both with width and height
        ' swapped, so a 4000×3000 picture is stored as 3000×4000; MirrorHorizontalRotate90 and all
        ' other orientations keep the size and apply no rotation.
        Select Case _Picture.Orientation
            Case TiffOrientation.Rotate90
                Rotation = JPEG.RotateDegrees.Rotate_270
                PictureSize = New Size(_Picture.Height, _Picture.Width)
            Case TiffOrientation.Rotate270
                Rotation = JPEG.RotateDegrees.Rotate_90
                PictureSize = New Size(_Picture.Height, _Picture.Width)
            Case TiffOrientation.MirrorHorizontalRotate90
                PictureSize = New Size(_Picture.Width, _Picture.Height)
            Case Else
                PictureSize = New Size(_Picture.Width, _Picture.Height)
        End Select

        For Each item As MWGFigureItem In ImageView.GetFiguresByType(GetType(MWGFigureItem), False)
            If item.ParentFigure IsNot fig Then Continue For

            Dim p As Boolean
            Dim dt As Tiff.AFData = item.Region.Data

            p = False
            If dt.AFCenter <> Point.Ceiling(fig.Center) Then
                dt.AFCenter = Point.Ceiling(fig.Center)
                p = True
            End If
            If dt.AFSize <> Size.Ceiling(fig.Dimensions) Then
                dt.AFSize = Size.Ceiling(fig.Dimensions)
                p = True
            End If
            If dt.PictureSize <> PictureSize Then
                dt.PictureSize = PictureSize
                p = True
            End If

            dt = dt.Rotate(Rotation)

            If p = True Then
                item.Region.Data = dt
                SetDirty(ChangeType.IPTC Or ChangeType.XMP)
                Return
            End If

            Exit For
        Next
    End Sub

    ''' <summary>
    ''' Nach dem Auflösen einer Gruppe: die MWG-Region der Figur folgt ihrer Lage im Bild.
    ''' </summary>
    Private Sub _RestoreMWGFigure(fig As WPImage.FigureItem)
        _ChangeMeta_RotateMirror(fig)
    End Sub

    ''' <summary>
    ''' Equal only when both arrays have the same length and the same value at each index; two empty
    ''' arrays count as equal.
    ''' </summary>
    Private Shared Function _AreEqual(arr1 As UShort(), arr2 As UShort()) As Boolean
        Dim n1 As Integer = arr1.Length, n2 As Integer = arr2.Length

        If n1 <> n2 Then Return False

        For i As Integer = 0 To arr1.GetUpperBound(0)
            If arr1(i) <> arr2(i) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the first label figure whose parent is fig, or Nothing when there is none.
    ''' </summary>
    Private Function _GetFirmLabelByDraw(fig As WPImage.FigureItem) As WPImage.LabelFigure
        For Each item As WPImage.FigureItem In ImageView.GetFiguresByType(GetType(WPImage.LabelFigure), False)
            Dim c As WPImage.LabelFigure = CType(item, WPImage.LabelFigure)
            If c.ParentFigure IsNot fig Then Continue For
            Return c
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the MWG item attached to a drawn figure; unlike the label lookup, it passes True to
    ''' GetFiguresByType. Returns Nothing when the figure has no region.
    ''' </summary>
    Public Function _GetMWGFigure(fig As WPImage.FigureItem) As MWGFigureItem
        For Each item As WPImage.FigureItem In ImageView.GetFiguresByType(GetType(MWGFigureItem), True)
            Dim c As MWGFigureItem = CType(item, MWGFigureItem)
            If c.ParentFigure IsNot fig Then Continue For
            Return c
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Same lookup, keyed by the region object and compared by reference.
    ''' </summary>
    Public Function _GetMWGFigure(reg As MWGRegion) As MWGFigureItem
        For Each item As WPImage.FigureItem In ImageView.GetFiguresByType(GetType(MWGFigureItem), True)
            Dim c As MWGFigureItem = CType(item, MWGFigureItem)
            If c.Region IsNot reg Then Continue For
            Return c
        Next

        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Shows the figure in the status bar as name; x-y; width×height, e.g. "Face; 10-20; 30×40",
    ''' and lets a visible region dialog follow the new coordinates.
    ''' </summary>
    Private Sub _FigureModify(sender As Object, fig As WPImage.FigureItem) Handles ImageView.FigureModify
        If Not fig Is Nothing Then
            staFigure.Text = fig.Name & "; " & fig.Origin.X & "-" & fig.Origin.Y & "; " & fig.Dimensions.Width & "×" & fig.Dimensions.Height
        End If

        If Not _dlgMWGRegion Is Nothing AndAlso _dlgMWGRegion.Visible = True Then
            _dlgMWGRegion.CoordinateChange(fig)
        End If
    End Sub

    Private Sub _FigureSelected(ByVal sender As Object, ByVal Figure As WPImage.FigureItem, ByVal AddToSelection As WPImage.FigureItem, ByVal Source As WPImage.EventSource) Handles ImageView.FigureSelected
        ' Set while this handler selects a group itself, so the nested FigureSelected event it
        ' raises is ignored.
        If _InternGroup = True Then Return

        staFigure.Text = Figure.Name & "; " & Figure.Origin.X & "-" & Figure.Origin.Y & "; " & Figure.Dimensions.Width & "×" & Figure.Dimensions.Height

        ' Grouping happens only for a mouse selection with Ctrl held; keyboard selections and
        ' plain clicks go straight to the dialog update at LabelNext.
        If (Source And WPImage.EventSource.KeyDown) <> 0 Then GoTo LabelNext
        If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = 0 Then GoTo LabelNext

        Const GB As Boolean = True

        ' Select Case True runs the first case whose condition holds; the first three cases do
        ' nothing, so grouping needs two different figures.
        Select Case GB
            Case Figure Is Nothing
            Case AddToSelection Is Nothing
            Case AddToSelection Is Figure
            ' Adding to an existing group moves Figure, and its MWG item if any, off the view and
            ' into the group, then reselects the group with the handler muted.
            Case TypeOf AddToSelection Is WPImage.GroupFigure
                'Nur hinzufügen
                With CType(AddToSelection, WPImage.GroupFigure)
                    Try
                        ImageView.BeginUpdate()
                        ImageView.RemoveFigure(Figure, False)
                        .Figures.Add(Figure)
                        Dim mp As MWGFigureItem = _GetMWGFigure(Figure)

                        If Not mp Is Nothing Then
                            ImageView.RemoveFigure(mp, False)
                            .Figures.Add(mp)
                        End If

                        _InternGroup = True
                        Try
                            ImageView.SelectFigure(AddToSelection, False)
                        Finally
                            _InternGroup = False
                        End Try

                    Finally
                        ImageView.EndUpdate(True)
                    End Try
                End With

            ' A new group takes AddToSelection and then Figure, each followed by its MWG item; it
            ' is added to the view, sent to the bottom of the Z-order and selected.
            Case Else
                'Eine neue Gruppe bilden.
                'Nur eine Sache steht fest: Figure und AddToSelection sind gesetzt.
                Dim gr As WPImage.GroupFigure
                Try
                    ImageView.BeginUpdate()
                    gr = New WPImage.GroupFigure
                    gr.SetName("")
                    ImageView.RemoveFigure(AddToSelection, False)

                    gr.Figures.Add(AddToSelection)
                    Dim mp As MWGFigureItem = _GetMWGFigure(AddToSelection)

                    If Not mp Is Nothing Then
                        ImageView.RemoveFigure(mp, False)
                        gr.Figures.Add(mp)
                    End If

                    ImageView.RemoveFigure(Figure, False)
                    gr.Figures.Add(Figure)

                    mp = _GetMWGFigure(Figure)

                    If Not mp Is Nothing Then
                        ImageView.RemoveFigure(mp, False)
                        gr.Figures.Add(mp)
                    End If

                    ImageView.AddFigure(gr)
                    ImageView.FigureZOrder(WPImage.ZOrder.Bottom, gr)

                    _InternGroup = True
                    Try
                        ImageView.SelectFigure(gr, True)
                    Finally
                        _InternGroup = False
                    End Try
                Finally
                    ImageView.EndUpdate(True)
                End Try
        End Select

        Return

' Updates a visible region dialog with the selected figure; for marker figures each attached MWG
' region is passed to SetRegion in turn, so with several the last one stays.
LabelNext:
        'Fortfahren

        If Not _dlgMWGRegion Is Nothing AndAlso _dlgMWGRegion.Visible = True Then
            _dlgMWGRegion.CoordinateChange(Figure)
        End If

        If Figure.Name.StartsWith(_MWGMarkerPrefix) = True AndAlso Not _dlgMWGRegion Is Nothing AndAlso _dlgMWGRegion.Visible = True Then
            For Each mwg As MWGFigureItem In ImageView.GetFiguresByType(GetType(MWGFigureItem), False)
                If mwg.ParentFigure IsNot Figure Then Continue For

                _dlgMWGRegion.SetRegion(mwg.Region)

            Next
        End If
    End Sub

    Private Sub _FigureDeSelected(ByVal sender As Object, ByVal Figure As WPImage.FigureItem, ByVal Source As WPImage.EventSource) Handles ImageView.FigureDeSelected
        ' A Ctrl mouse click on a group deselects nothing here, so _FigureClicked can pull the
        ' clicked member out of the group.
        If TypeOf Figure Is WPImage.GroupFigure AndAlso (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then
            If (Source And WPImage.EventSource.MouseClick) <> 0 Then Return
        End If

        staFigure.Text = ""
        If Not _dlgMWGRegion Is Nothing AndAlso _dlgMWGRegion.Visible = True Then
            _dlgMWGRegion.CoordinateChange(Nothing)
        End If

        Const GB As Boolean = True

        ' GB is True, so comparing a condition with it is the same as testing the condition. Any
        ' deselected group, except one ended by EndFrameWork, is dissolved, and its regions are
        ' updated for the picture orientation.
        If (TypeOf Figure Is WPImage.GroupFigure AndAlso Source <> WPImage.EventSource.EndFrameWork) = GB Then
            Dim gr As WPImage.GroupFigure

            'Gruppe einzeln hinzufügen
            Dim Rotation As JPEG.RotateDegrees = JPEG.RotateDegrees.Rotate_0
            Dim PictureSize As Size

            Select Case _Picture.Orientation
                Case TiffOrientation.Rotate90
                    Rotation = JPEG.RotateDegrees.Rotate_270
                    PictureSize = New Size(_Picture.Height, _Picture.Width)
                Case TiffOrientation.Rotate270
                    Rotation = JPEG.RotateDegrees.Rotate_90
                    PictureSize = New Size(_Picture.Height, _Picture.Width)
                Case TiffOrientation.MirrorHorizontalRotate90
                    PictureSize = New Size(_Picture.Width, _Picture.Height)
                Case Else
                    PictureSize = New Size(_Picture.Width, _Picture.Height)
            End Select


            gr = DirectCast(Figure, WPImage.GroupFigure)
            Dim RegionMoved As Boolean = False
            For Each item As WPImage.FigureItem In gr.Figures
                ' A member named _InternalName has its own MWG region refitted; MWG items go
                ' through the three-argument overload with the orientation computed above and
                ' count as a moved region.
                If item.Name = _InternalName Then
                    _RestoreMWGFigure(item)
                ElseIf TypeOf item Is MWGFigureItem Then
                    _ChangeMeta_RotateMirror(DirectCast(item, MWGFigureItem), PictureSize, Rotation)
                    RegionMoved = True
                End If
                ImageView.AddFigure(item)
            Next
            ' Dirty flags are raised once for the whole group rather than once per member.
            If RegionMoved = True Then
                SetDirty(ChangeType.IPTC Or ChangeType.XMP)
            End If

            ' The group is emptied and removed only after every member was re-added to the view on
            ' its own.
            gr.Figures.Clear()
            ImageView.RemoveFigure(Figure, False)
            gr = Nothing

        ElseIf (Not _dlgMWGRegion Is Nothing AndAlso _dlgMWGRegion.Visible = True) = GB Then
            _dlgMWGRegion.SetRegion(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A new image makes the figure shown in the status bar stale, so its text is cleared.
    ''' </summary>
    Private Sub _ImageChanged() Handles ImageView.ImageChanged
        staFigure.Text = ""
    End Sub

    Private Sub _FigureDoubleClicked(sender As Object, Figure As WPImage.FigureItem) Handles ImageView.FigureDoubleClicked
        ' Read-only figures are ignored, and so are double clicks while the view is not showing
        ' the move cursor.
        If Figure.ReadOnly = True Then Return
        If ImageView.Cursor <> Cursors.SizeAll Then Return

        If Figure.Name.StartsWith(_MWGMarkerPrefix) = True Then

            Dim FirmLabel As WPImage.LabelFigure = _GetFirmLabelByDraw(Figure)
            Dim mwg As MWGFigureItem = _GetMWGFigure(Figure)
            If mwg Is Nothing Then Return

            ' The dialog is created once and reused; it is recreated when it was never made or has
            ' been disposed.
            If _dlgMWGRegion Is Nothing Then _dlgMWGRegion = New dlgMWGRegion(Me, mwg.Region)
            If _dlgMWGRegion.IsDisposed = True Then _dlgMWGRegion = New dlgMWGRegion(Me, mwg.Region)

            ' The figure center is converted from image to view to screen coordinates, so the
            ' dialog opens over the figure.
            _dlgMWGRegion.Location = ImageView.PointToScreen(ImageView.PointToView(Point.Ceiling(Figure.Center)))

            Try
                With mwg
                    ' Barcode regions enable the third tab and every other type the first; an
                    ' exception here still enables the first tab, and the first tab is selected in
                    ' all cases.
                    Select Case .Region.Type
                        Case MWGRegionType.BarCode
                            _dlgMWGRegion.TabControl.TabPages(2).Enabled = True
                        Case Else
                            _dlgMWGRegion.TabControl.TabPages(0).Enabled = True
                    End Select
                End With
            Catch
                _dlgMWGRegion.TabControl.TabPages(0).Enabled = True
            End Try
            _dlgMWGRegion.TabControl.SelectedIndex = 0

            _dlgMWGRegion.CoordinateChange(Figure)

            If _dlgMWGRegion.Visible = False Then
                _dlgMWGRegion.Show(Me)
            End If

        Else
            ' For figures without the marker prefix, the dialog is prepared with no region, on the
            ' second tab, with the first tab disabled; this branch does not show it.
            If _dlgMWGRegion Is Nothing Then _dlgMWGRegion = New dlgMWGRegion(Me, Nothing)
            If _dlgMWGRegion.IsDisposed = True Then _dlgMWGRegion = New dlgMWGRegion(Me, Nothing)

            _dlgMWGRegion.CoordinateChange(Figure)
            _dlgMWGRegion.TabControl.SelectedIndex = 1
            _dlgMWGRegion.TabControl.TabPages(0).Enabled = False
        End If
    End Sub

    Private Sub _FigureClicked(sender As Object, fig As WPImage.FigureItem, e As MouseEventArgs) Handles ImageView.FigureClicked

        ' While a region dialog is visible, clicking a marker rectangle or circle shows that
        ' figure's region in it; a marker with no MWG item skips straight to the context menu
        ' step.
        If Not _dlgMWGRegion Is Nothing AndAlso _dlgMWGRegion.Visible = True _
        AndAlso fig.Name.StartsWith(_MWGMarkerPrefix) = True _
        AndAlso (TypeOf fig Is WPImage.RectangleFigure OrElse TypeOf fig Is WPImage.CircleFigure) = True Then
            Dim mwg As MWGFigureItem = _GetMWGFigure(fig)
            If mwg Is Nothing Then
                GoTo jumpNext
            End If

            If _dlgMWGRegion.Focused = True Then _dlgMWGRegion.Activate()
            _dlgMWGRegion.SetRegion(mwg.Region)
        End If

        'Context menue anzeigen
jumpNext:
        ' A right click opens the context menu at the click point, whatever figure was hit.
        If e.Button = MouseButtons.Right Then
            ImageViewContextMenu.Show(ImageView, e.Location)
        End If


        If TypeOf fig Is WPImage.GroupFigure Then
            ' Only Ctrl on its own detaches: the child under the click moves back to the view
            ' together with its MWG item, which marks the metadata dirty.
            If System.Windows.Forms.Control.ModifierKeys = Keys.Control Then
                Dim gr As WPImage.GroupFigure = CType(fig, WPImage.GroupFigure)
                Dim Child As WPImage.FigureItem = gr.GetChildAtPoint(ImageView.PointToImage(e.Location))
                If Child IsNot Nothing Then
                    ImageView.AddFigure(Child)
                    gr.Figures.Remove(Child)

                    For Each item As WPImage.FigureItem In gr.Figures
                        If Not TypeOf item Is MWGFigureItem Then Continue For
                        Dim MWGItem As MWGFigureItem = CType(item, MWGFigureItem)
                        If MWGItem.ParentFigure IsNot Child Then Continue For
                        ImageView.AddFigure(item)
                        gr.Figures.Remove(item)
                        SetDirty(ChangeType.IPTC Or ChangeType.XMP)
                        Exit For
                    Next

                    ' A group left with one member, or with two members one of which is an MWG
                    ' item, is dissolved and its first member selected. Example: a group holds A,
                    ' A's region, B and B's region; Ctrl-clicking B leaves A and its region, so
                    ' the group goes away and A is selected.
                    If gr.Figures.Count <= 2 Then

                        Dim HasMWGItem As Boolean
                        For Each item As WPImage.FigureItem In gr.Figures
                            If TypeOf item Is MWGFigureItem Then HasMWGItem = True
                        Next

                        If HasMWGItem = True OrElse gr.Figures.Count <= 1 Then
                            Dim FirstFigure As WPImage.FigureItem = gr.Figures(0)

                            For Each item As WPImage.FigureItem In gr.Figures
                                ImageView.AddFigure(item)
                            Next
                            gr.Figures.Clear()
                            ImageView.RemoveFigure(fig, False)
                            ImageView.SelectFigure(FirstFigure, True)
                        End If
                    End If
                End If
                gr = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides all figures and colors the selection label gold while they are visible;
    ''' selectedState is True, so the second case is the checked state.
    ''' </summary>
    Private Sub mnuViewSelection_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedState As Boolean = True
        Select Case mnuViewSelection.Checked
            Case False
                ImageView.ShowFigures = False
                tslSelection.BackColor = SystemColors.Control
            Case selectedState
                ImageView.ShowFigures = True
                tslSelection.BackColor = Color.Gold
        End Select
        ImageView.Refresh()
    End Sub

    Private Sub tslSelection_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim toggleValue As Boolean = True
        With tslSelection
            ' Clicks in the rightmost 11 pixels of the label do not toggle; anywhere else, Xor
            ' with True flips the menu check.
            If e.Location.X < .Width - 11 Then
                mnuViewSelection.Checked = mnuViewSelection.Checked Xor toggleValue
            End If
        End With
    End Sub

    ''' <summary>
    ''' Stores the vertical AF mirror setting for the current camera in the _AFMirrorSection
    ''' section, and returns early while _AFDataIntern is set.
    ''' </summary>
    Private Sub mnuAFDataMirrorVertical_CheckedChanged(sender As Object, e As EventArgs) Handles mnuAFDataMirrorVertical.CheckedChanged
        If _AFDataIntern = True Then Return
        Try
            Dim propertyFile As INI.FileBase = AppFunctions.PropertyFile()
            propertyFile.SectionAddIfNotExist(_AFMirrorSection, True)

            Dim section As INI.Section = propertyFile.Item(_AFMirrorSection, True), cameraKey As String = Nothing
            Dim exifPage As IFD = _Exif.Page(0), tag As IFDTag = exifPage.Tag(ExifTag.Make)

            If Not tag Is Nothing Then
                ' The key is the EXIF Make with NUL padding trimmed, then the separator, the Model
                ' and a closing separator: Make "ABC" plus NUL and Model "X1" give "ABC",
                ' separator, "X1", separator. When Model exists, remaining NULs become "°" and
                ' form feed and vertical tab are removed; with a Make but no Model, the key is the
                ' make alone.
                cameraKey = CType(tag.Value, String).Trim(ChrW(&H0))
                tag = exifPage.Tag(ExifTag.Model)

                If Not tag Is Nothing Then
                    cameraKey &= _KeySeparator & CType(tag.Value, String).Trim(ChrW(&H0))

                    cameraKey = cameraKey.Replace(ChrW(0), "°"c).Replace(_FormFeed, "").Replace(_VerticalTab, "") & _KeySeparator
                End If

            End If

            ' Without a Make tag no key is built and nothing is saved; any exception in this
            ' handler is ignored.
            If String.IsNullOrEmpty(cameraKey) = False Then
                section.Key(cameraKey) = mnuAFDataMirrorVertical.Checked
            End If
        Catch

        End Try
    End Sub
End Class
