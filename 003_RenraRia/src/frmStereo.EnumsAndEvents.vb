Imports RenraRia.File
Imports RenraRia.Picture
Imports RenraRia.Localization

Partial Public Class frmStereo : Inherits Form : Implements ILocalizationResource

#Region "Members"

#Region "Fields"

#End Region

#Region "Controls"

#End Region

#Region "Delegates"

    Private Delegate Sub BooleanDelegate(ByVal value As Boolean)
    Private Delegate Sub ImageDelegate(ByVal image As System.Drawing.Image)
    Private Delegate Sub TwoImagesDelegate(ByVal leftImage As System.Drawing.Image, ByVal rightImage As System.Drawing.Image)
    Private Delegate Sub ImagePointDelegate(ByVal image As System.Drawing.Image, ByVal location As System.Drawing.Point)

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Item values follow the order of the entries in cmb3DView, because SetView3D receives
    ''' CType(cmb3DView.SelectedIndex, View3DFaktor). A combo with no selection (index -1) therefore
    ''' arrives as None, and SetView3D leaves the current view untouched. AdjustEdge and Adjust have
    ''' no converter of their own and end in the overlay view of SetView3D.
    ''' </summary>
    Private Enum View3DFaktor
        None = -1
        Spezial3D = 0
        Optimize3D = 1
        HalfColor3D = 2
        Color3D = 3
        Gray3D = 4
        Real3D = 5
        Cross3D = 6
        Parallel3D = 7
        SideBySide3D = 8
        Left2D = 9
        Right2D = 10
        AdjustEdge = 11
        Adjust = 12
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so a Format3D variable left at its default value 0 matches none of
    ''' the named formats.
    ''' </summary>
    Private Enum Format3D
        MPO = 1
        JPS = 2
        JPEGSBS = 3
        JPEGSBSHDTV = 4
        PNS = 5
        SSI = 6
        JPEGAnaglpyh = 7
        PNGAnaglyph = 8
        TIFFAnaglyph = 9
        PPMAnaglyph = 10
    End Enum

    ''' <summary>
    ''' Each value is the index of its text in the _Resources array. SetCultureData writes
    ''' Resources(Key) by the parsed value, and the dialogs read _Resources(2) to _Resources(8)
    ''' directly. Values must therefore stay 0, 1, 2 and so on in declaration order, with new texts
    ''' appended at the end.
    ''' </summary>
    Private Enum LocalText
        MsgBoxOutputOccupied = 0
        MsgBoxError = 1
        OFDTitle = 2
        OFDFilter = 3
        SFDTitle = 4
        SFDUnTitledName = 5
        SFDJPEGFilter = 6
        SFDFilter = 7
        MsgBoxErrorLoadSingleImage = 8
        MsgBoxSaveImageNotPossible = 9
        SFDTitle3D = 10
        MsgBoxErrorSaveFailed = 11
    End Enum

#End Region

#End Region


#Region "Private Events"

#Region "btnLeftZoom_ZoomFactorChanged"

    ''' <summary>
    ''' A ZoomFactor of -1 only unchecks btnLeftZoom and keeps the last remembered factor. Any other
    ''' factor checks the button and is stored, so _LeftZoomFaktor holds either -1 or the latest
    ''' real zoom of the left view.
    ''' </summary>
    Private Sub btnLeftZoom_ZoomFactorChanged(ByVal sender As Object, ByVal e As WPImage.WPImageEventArgs) Handles imgLeft.ZoomFactorChanged
        Dim zoom As Double = imgLeft.ZoomFactor
        Select Case zoom
            Case -1
                btnLeftZoom.Checked = False
            Case Else
                If Not btnLeftZoom.Checked Then btnLeftZoom.Checked = True
                _LeftZoomFaktor = zoom
        End Select
    End Sub

    ''' <summary>
    ''' A new left image resets the remembered zoom to -1, so a factor from the previous picture is
    ''' not carried over; imgRight_ImageChanged does the same for the right side.
    ''' </summary>
    Private Sub imgLeft_ImageChanged(ByVal sender As Object, ByVal e As WPImage.WPImageEventArgs) Handles imgLeft.ImageChanged
        _LeftZoomFaktor = -1
    End Sub

#End Region

#Region "btnRightZoom_ZoomFactorChanged"

    Private Sub btnRightZoom_ZoomFactorChanged(ByVal sender As Object, ByVal e As WPImage.WPImageEventArgs) Handles imgRight.ZoomFactorChanged
        Dim zoom As Double = imgRight.ZoomFactor
        Select Case zoom
            Case -1
                btnRightZoom.Checked = False
            Case Else
                If Not btnRightZoom.Checked Then btnRightZoom.Checked = True
                _RightZoomFaktor = zoom
        End Select
    End Sub

    Private Sub imgRight_ImageChanged(ByVal sender As Object, ByVal e As WPImage.WPImageEventArgs) Handles imgRight.ImageChanged
        _RightZoomFaktor = -1
    End Sub

#End Region

#Region "btnSideBySide_CheckedChanged"

    ''' <summary>
    ''' Shared by clicks on btnSideBySide and btnHalfSide and by orientation changes. When
    ''' side-by-side is checked, the one loaded picture is split into halves that fill both views,
    ''' and both fields point to the same Picture. When it is unchecked, the right side is cleared
    ''' and the left picture is reloaded from its file name. A click on btnHalfSide while
    ''' side-by-side is unchecked also takes the reload branch.
    ''' </summary>
    Private Sub btnSideBySide_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        btnSideBySide.Click,
        cmbOrientation.SelectedIndexChanged,
        btnHalfSide.Click
        Dim type As RenraRia.Picture.Type
        If imgLeft.Image Is Nothing Then Exit Sub
        ' An orientation change only matters while side-by-side is both available and checked; for
        ' 3D files LoadFromSource disables the button, so changing the combo then does nothing.
        If sender Is cmbOrientation Then
            If Not btnSideBySide.Enabled Then Exit Sub
            If Not btnSideBySide.Checked Then Exit Sub
        End If
        If btnSideBySide.Checked Then
            _RightImage = _LeftImage
            _RightImageNr = _LeftImageNr
            Dim LeftImage As Bitmap = Nothing, RightImage As Bitmap = Nothing
            Dim divide As Integer = 1
            If btnHalfSide.Checked Then divide = 2
            ' Index 0 splits as parallel and index 1 as cross view; any other index leaves type at
            ' the default value of the enumeration.
            Select Case cmbOrientation.SelectedIndex
                Case 0 : type = RenraRia.Picture.Type.StereoSBSParallel
                Case 1 : type = RenraRia.Picture.Type.StereoSBSCross
            End Select
            ' LeftImage and RightImage go in as Nothing and come back as the two halves shown in
            ' the views; divide is 2 for half-size halves, else 1.
            _LeftImage.Get3DSingleImages(LeftImage, RightImage, _LeftImageNr, _RightImageNr, type, divide)
            imgLeft.Image = LeftImage : imgRight.Image = RightImage
        Else
            imgRight.Image = Nothing
            _RightImage = Nothing
            _RightImageNr = -1
            ' Given a file, LoadFromSource skips the thumbnail source and shows the whole picture
            ' on the left.
            LoadFromSource(FileInfo.Create(_LeftImage.FileName))
        End If
        CaptionPicture()
        SetView3D(CType(cmb3DView.SelectedIndex, View3DFaktor))
    End Sub

#End Region

#Region "NumericUpAndDown_KeyDown"

    Private Sub NumericUpAndDown_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles numLeftAngle.KeyDown, numRightAngle.KeyDown, numDistance.KeyDown,
                                                                                                                       numSeparation.KeyDown, numQuality.KeyDown, numAdjustX.KeyDown, numAdjustY.KeyDown, numCropX.KeyDown, numCropY.KeyDown,
                                                                                                                       numCropWidth.KeyDown, numCropHeight.KeyDown
        ' Enter is swallowed in every numeric box: Handled and SuppressKeyPress stop it from going
        ' on as a key press.
        Select Case e.KeyData
            Case Keys.Enter : e.Handled = True : e.SuppressKeyPress = True
        End Select
    End Sub

#End Region

#Region "NumericUpAndDown_Enter"

    Private Sub NumericUpAndDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles numLeftAngle.Enter, numRightAngle.Enter, numDistance.Enter,
        numSeparation.Enter, numQuality.Enter, numAdjustX.Enter, numAdjustY.Enter, numCropX.Enter, numCropY.Enter, numCropWidth.Enter, numCropHeight.Enter
        ' The NumericUpDown shows its value in an inner edit control derived from TextBox.
        ' Selecting all its text on entry lets typing replace the value, and the loop stops at the
        ' first TextBox found.
        Dim num As NumericUpDown = sender
        For Each ctrl As Control In num.Controls
            If TypeOf ctrl Is TextBox Then CType(ctrl, TextBox).SelectAll() : Exit Sub
        Next ctrl
        num = Nothing
    End Sub

#End Region

#Region "numAdjust_ValueChanged"

    Private Sub numAdjust_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numAdjustX.ValueChanged, numAdjustY.ValueChanged
        Dim align As ContentAlignment
        Dim fig As WPImage.FigureItem = img3DView.SelectedFigure()
        Select Case True
            Case fig Is Nothing : Exit Sub
            Case fig.Name <> "Fig_Adjust" : Exit Sub
        End Select
        'Urpsrungsposition ändern
        align = fig.OriginPosition
        ' Origin is read against OriginPosition, so the alignment is switched to TopLeft to place
        ' the figure's top-left corner at the typed numbers and is then put back. UpdateAnaglyph
        ' runs after the restore, with the figure in its final state; with no selection or another
        ' figure, nothing changes.
        fig.OriginPosition = ContentAlignment.TopLeft
        fig.Origin = New PointF(CSng(numAdjustX.Value), CSng(numAdjustY.Value))
        fig.OriginPosition = align : UpdateAnaglyph(fig)
        img3DView.Invalidate() : img3DView.Update()
    End Sub

#End Region

#Region "cmbCropFormat_SelectionChangeCommitted"

    ''' <summary>
    ''' Resizes the selected crop figure to the chosen aspect ratio and copies the result into
    ''' numCropWidth and numCropHeight. The combo acts as a one-shot command and is cleared at the
    ''' end.
    ''' </summary>
    Private Sub cmbCropFormat_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCropFormat.SelectionChangeCommitted
        Dim cropSize As SizeF
        Dim fig As WPImage.FigureItem = img3DView.SelectedFigure()
        Select Case True
            Case fig Is Nothing : Exit Sub
            Case fig.Name <> "Fig_Crop" : Exit Sub
            Case cmbCropFormat.SelectedIndex = -1 'Zurückstellen der ComboBox
        End Select
        'Größe anpassen
        Select Case cmbCropFormat.SelectedIndex
            Case 0 : 'Ratio 16/9
                cropSize = New SizeF(fig.Dimensions.Width, fig.Dimensions.Width / 16 * 9)
            Case 1 : 'Ratio 3/2
                cropSize = New SizeF(fig.Dimensions.Width, fig.Dimensions.Width / 3 * 2)
            Case 2 : 'Ratio 4/3
                cropSize = New SizeF(fig.Dimensions.Width, fig.Dimensions.Width / 4 * 3)
            Case 3 : 'Ratio 1.414
                cropSize = New SizeF(fig.Dimensions.Width, CSng(fig.Dimensions.Width / Math.Sqrt(2)))
            Case 4 : 'Ratio 1
                cropSize = New SizeF(fig.Dimensions.Width, fig.Dimensions.Width)

            Case 5 : 'Ratio 9/16
                cropSize = New SizeF(fig.Dimensions.Height / 16 * 9, fig.Dimensions.Height)
            Case 6 : 'Ratio 2/3
                cropSize = New SizeF(fig.Dimensions.Height / 3 * 2, fig.Dimensions.Height)
            Case 7 : 'Ratio 3/4
                cropSize = New SizeF(fig.Dimensions.Height / 4 * 3, fig.Dimensions.Height)
            Case 8 : 'Ratio 1.414
                cropSize = New SizeF(CSng(fig.Dimensions.Height / Math.Sqrt(2)), fig.Dimensions.Height)
            Case 9 : 'Ratio 1
                cropSize = New SizeF(fig.Dimensions.Height, fig.Dimensions.Height)
        End Select
        ' Assigns only on a real change. For indices 0 to 9 the second selection below finds no
        ' match, so cropSize still equals the new dimensions and its assignment does nothing.
        If fig.Dimensions <> cropSize Then fig.Dimensions = cropSize
        Select Case cmbCropFormat.SelectedIndex
            Case 10 : 'Orientation Landscape
                cropSize = New SizeF(fig.Dimensions.Height * 16 / 9, fig.Dimensions.Height)
            Case 11 : 'Orientation Landscape
                cropSize = New SizeF(fig.Dimensions.Height * 3 / 2, fig.Dimensions.Height)
            Case 12 : 'Orientation Landscape
                cropSize = New SizeF(fig.Dimensions.Height * 4 / 3, fig.Dimensions.Height)
            Case 13 : 'Orientation Landscape
                cropSize = New SizeF(CSng(fig.Dimensions.Height * Math.Sqrt(2)), fig.Dimensions.Height)
            Case 14 : 'Orientation Landscape
                cropSize = New SizeF(fig.Dimensions.Height, fig.Dimensions.Height)

            Case 15 : 'Orientation Portrait
                cropSize = New SizeF(fig.Dimensions.Width, fig.Dimensions.Width * 16 / 9)
            Case 16 : 'Orientation Portrait
                cropSize = New SizeF(fig.Dimensions.Width, fig.Dimensions.Width * 3 / 2)
            Case 17 : 'Orientation Portrait
                cropSize = New SizeF(fig.Dimensions.Width, fig.Dimensions.Width * 4 / 3)
            Case 18 : 'Orientation Portrait
                cropSize = New SizeF(fig.Dimensions.Width, CSng(fig.Dimensions.Width * Math.Sqrt(2)))
            Case 19 : 'Orientation Portrait
        End Select
        If fig.Dimensions <> cropSize Then fig.Dimensions = cropSize
        'Einstellen Größe in NumericUpDown
        With fig.Dimensions
            numCropWidth.Value = CDec(.Width)
            numCropHeight.Value = CDec(.Height)
        End With
        img3DView.Invalidate() : img3DView.Update()
        ' SelectionChangeCommitted is raised only by user choices, so clearing the selection here
        ' does not call the handler again, and the same format can be picked next time.
        cmbCropFormat.SelectedIndex = -1
    End Sub

#End Region

#End Region

End Class
