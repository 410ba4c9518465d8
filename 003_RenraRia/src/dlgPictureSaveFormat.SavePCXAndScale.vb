#Region "Imports"

Imports System.IO
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Picture.ImageConvert
Imports RenraRia.Picture.ImageConvert.ResourceHelper
Imports RenraRia.Picture.ColorProfile
Imports RenraRia.Picture.ColorProfile.ICC
Imports RenraRia.Picture.ColorProfile.Color
Imports RenraRia.Picture.ColorProfile.CMS
Imports RenraRia.File
Imports RenraRia.MessageBox

#End Region

Partial Public Class dlgPictureSaveFormat
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    ''' <summary>
    ''' _Picture is the fallback source when a save method gets none, and _BitmapData takes
    ''' precedence over it when both are set. _FileName supplies the target when none is passed.
    ''' When _FormatDialog is True, the OK button closes the dialog without saving.
    ''' </summary>
    Protected _Picture As Picture,
              _BitmapData As CMSBitmapData,
              _FileName As String,
              _FormatDialog As Boolean

    ''' <summary>
    ''' _ScaleType selects which spinner the slider drives. _Aspect is width divided by height, so
    ''' width 300 with _Aspect 1.5 gives height 200, and height 200 gives width 300. _InternScale is
    ''' raised while one handler sets the linked controls, so their ValueChanged handlers return at
    ''' once instead of recursing.
    ''' </summary>
    Private _ScaleType As bScaleType,
            _Aspect As Double,
            _InternScale As Boolean
    ''' <summary>
    ''' These are the preset stops for the slider: arrow keys and the wheel step between
    ''' neighbouring entries, and GetScaleValue snaps a free value to the nearest one. The lookups
    ''' need exact matches, so a slider value that is not in the array gets no preset stepping.
    ''' </summary>
    Protected _ScaleValues() As Integer
    ''' <summary>
    ''' One-shot flag set by Shift with an arrow key or the wheel. The next GetScaleValue call
    ''' clears it and returns the value capped only at the maximum, so that move is not snapped.
    ''' </summary>
    Private _NoScaleChange As Boolean

    ''' <summary>
    ''' Saves as PCX and returns False on any refusal or failure. The order is: resolve source and
    ''' target, confirm the two warnings, build a bitmap from _BitmapData if present (else from the
    ''' source picture), verify its pixel format, then wrap it in a Picture and save.
    ''' </summary>
    Public Function SavePCX(Optional ByVal SourcePicture As Picture = Nothing, Optional ByVal TargetFile As RenraRia.File.FileInfo = Nothing, Optional ByVal Scale As Boolean = True) As Boolean
        If SourcePicture Is Nothing Then SourcePicture = _Picture
        ' With both the argument and _Picture missing, the method can only continue if _BitmapData
        ' is set.
        If SourcePicture Is Nothing AndAlso _BitmapData Is Nothing Then Return False
        If TargetFile Is Nothing Then
            If String.IsNullOrWhiteSpace(_FileName) Then Return False
            ' Without an explicit target and without a usable _FileName there is nowhere to write,
            ' so the save is refused.
            TargetFile = New RenraRia.File.IOFileInfo(_FileName)
        End If
        ' Compression index 0 triggers a warning where only Yes continues; No, the default button,
        ' or Cancel aborts without writing. The same index is later passed to the PCX constructor
        ' as the compression setting.
        If cmbPCXCompression.SelectedIndex = 0 Then
            Select Case RenraRia.MessageBox.Message.Show(String.Format(Resource(ResourceIndex.MsgPCXNoCompressionWarning), vbCrLf & vbCrLf), Resource(ResourceIndex.MsgTitleNoCompressionWarning), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.No, vbCrLf)
                Case RenraRia.MessageBox.eButton.No, RenraRia.MessageBox.eButton.Cancel
                    Return False
            End Select
        End If
        ' Transparency also asks for confirmation, with the same Yes-only rule as the compression
        ' warning.
        If chkPCXTransparency.Checked Then
            Select Case RenraRia.MessageBox.Message.Show(String.Format(Resource(ResourceIndex.MsgPCXTransparencyWarning), vbCrLf & vbCrLf), Resource(ResourceIndex.MsgTitleTransparencyWarning), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.No, vbCrLf)
                Case RenraRia.MessageBox.eButton.No, RenraRia.MessageBox.eButton.Cancel
                    Return False
            End Select
        End If
        Dim bmpTemp As Bitmap = Nothing,
            PCXObject As PCX = Nothing
        ' The colour-managed bitmap data wins over the picture object. Its pixel format is checked
        ' before any conversion, so an unsupported source is rejected before any scaling work.
        If _BitmapData IsNot Nothing Then
            '--------------------------------------------------------------------------------------------------------------------
            ' Check for a supported pixel format...
            '--------------------------------------------------------------------------------------------------------------------
            If Not PCX.SupportedPixelFormats().Contains(_BitmapData.BitmapPixelFormat()) Then
                RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), vbCrLf & vbCrLf), "Save picture failed", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, vbCrLf)
                Return False
            End If
            ' Scaling runs only when requested and the stored width differs from the width
            ' spinner; a change in height alone is not detected here. The scaled copy is disposed
            ' by Using once it has been turned into a Bitmap.
            If Scale AndAlso _BitmapData.Width <> CInt(numWidth.Value) Then
                Using bdScaled As CMSBitmapData = _BitmapData.ScaledClientData(System.Drawing.Rectangle.Empty, New Size(numWidth.Value, numHeight.Value))
                    ' ConvertBitmap may yield Nothing, in which case the raw conversion of the
                    ' same data is used instead.
                    bmpTemp = ConvertBitmap(bdScaled)
                    If bmpTemp Is Nothing Then bmpTemp = bdScaled.toBitmap
                End Using
            Else
                bmpTemp = ConvertBitmap(_BitmapData)
                If bmpTemp Is Nothing Then bmpTemp = _BitmapData.toBitmap
            End If
        Else
            '--------------------------------------------------------------------------------------------------------------------
            ' Scale and/or convert the bitmap/imageattributes...
            '--------------------------------------------------------------------------------------------------------------------
            Dim bmpScaled As Bitmap = Nothing
            If Scale Then
                ' ScaleBitmap and SplitImage fill bmpTemp with the image and bmpScaled with a
                ' second bitmap, and either returning False ends the save. Only bmpTemp goes into
                ' the PCX file.
                If Not ScaleBitmap(SourcePicture, bmpTemp, bmpScaled, chkPCXTransparency.Checked) Then Return False
            Else
                If Not SplitImage(SourcePicture, bmpTemp, bmpScaled) Then Return False
            End If
        End If
        ' Both branches can leave bmpTemp empty, so this guard comes before any use of it.
        If bmpTemp Is Nothing Then Return False
        '--------------------------------------------------------------------------------------------------------------------
        ' Check for a supported pixel format...
        '--------------------------------------------------------------------------------------------------------------------
        If Not PCX.SupportedPixelFormats().Contains(bmpTemp.PixelFormat) Then
            ' The format is checked again after conversion, because ConvertBitmap or the scaling
            ' helpers can produce a pixel format other than the source's.
            RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), vbCrLf & vbCrLf), "Save picture failed", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, vbCrLf)
            Return False
        End If
        '--------------------------------------------------------------------------------------------------------------------
        ' Create a new image...
        '--------------------------------------------------------------------------------------------------------------------
        PCXObject = New PCX(bmpTemp, cmbPCXCompression.SelectedIndex, chkPCXTransparency.Checked)
        '--------------------------------------------------------------------------------------------------------------------
        ' Set the image resolution...
        '--------------------------------------------------------------------------------------------------------------------
        If SourcePicture IsNot Nothing Then PCXObject.DPI = SourcePicture.DPI
        '--------------------------------------------------------------------------------------------------------------------
        ' Save the image...
        '--------------------------------------------------------------------------------------------------------------------
        Using NewPicture As New Picture(PCXObject, RenraRia.Picture.Type.PCX)
            ' DPI is copied only from a source picture, so the _BitmapData path without one keeps
            ' whatever the PCX object holds. The Picture wrapper is disposed after Save, and the
            ' result of Save becomes the method's result.
            Return NewPicture.Save(TargetFile)
        End Using
    End Function

#Region "Scale-/Zoomevents"

    ''' <summary>
    ''' When _FormatDialog is False, a failed Save returns early and keeps the dialog open. As the
    ''' format dialog, it closes with OK and does not save.
    ''' </summary>
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        ' Save Image
        If Not _FormatDialog AndAlso Not Save() Then Return 'Close the dialog after saving only if this dialog is not the format dialog...
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub numWidth_ValueChanged(sender As Object, e As EventArgs) Handles numWidth.ValueChanged
        ' Calls triggered by this handler's own updates, or by the slider and height handlers, are
        ' ignored here.
        If _InternScale Then Exit Sub
        Try
            _InternScale = True
            ' The slider follows the width only when width is the driving dimension. Height is
            ' derived through the aspect ratio and never drops below its spinner minimum; for
            ' example, width 300 with _Aspect 1.5 gives 200.
            If _ScaleType = bScaleType.Width Then trkScale.Value = numWidth.Value
            numHeight.Value = Math.Max(CDec(numWidth.Value / _Aspect), numHeight.Minimum)
        Finally
            ' The flag is reset in Finally, so an exception from a value assignment cannot leave
            ' the handlers permanently muted.
            _InternScale = False
        End Try
    End Sub

    Private Sub numHeight_ValueChanged(sender As Object, e As EventArgs) Handles numHeight.ValueChanged
        If _InternScale Then Exit Sub
        Try
            _InternScale = True
            ' This mirrors the width handler: the slider follows height when height drives, and
            ' width becomes height times _Aspect. For example, 200 times 1.5 gives 300, floored at
            ' the width minimum.
            If _ScaleType = bScaleType.Height Then trkScale.Value = numHeight.Value
            numWidth.Value = Math.Max(CDec(numHeight.Value * _Aspect), numWidth.Minimum)
        Finally
            _InternScale = False
        End Try
    End Sub

    ''' <summary>
    ''' Snaps a slider value to a preset. It finds the first entry above intValue (returning
    ''' intValue if an entry matches), takes that entry and its lower neighbour, or intMaxValue as
    ''' the upper candidate when no entry is larger, and picks the closer one, with ties going up if
    ''' blnScaleToNextValue. If that distance exceeds intMinValue, the value is instead rounded down
    ''' to a multiple of intSteps. With presets 320, 640, 800, the value 700 is 60 from 640 and 100
    ''' from 800, giving 640. With presets 100, 900, the value 500 is 400 from both, giving 500 \ 16
    ''' * 16 = 496.
    ''' </summary>
    Private Function GetScaleValue(intValue As Integer, intMaxValue As Integer, Optional intMinValue As Integer = 100, Optional intSteps As Integer = 16, Optional blnScaleToNextValue As Boolean = True) As Integer
        If _NoScaleChange Then
            _NoScaleChange = False
            Return Math.Min(intValue, intMaxValue)
        End If
        ' The maximum is returned unchanged, so the slider can always reach its end.
        If intValue = intMaxValue Then Return intMaxValue
        Dim intCatch As Integer = -1
        Dim intNext, intPrev, intCurValue As Integer
        For intX As Integer = 0 To _ScaleValues.GetUpperBound(0)
            If intValue <= _ScaleValues(intX) Then
                If intValue = _ScaleValues(intX) Then Return intValue
                If intValue < _ScaleValues(intX) Then
                    intCatch = intX
                    Exit For
                End If
            End If
        Next intX
        ' With no larger preset, the upper candidate is the maximum and the lower one is the last
        ' entry.
        If intCatch = -1 Then
            intPrev = intMaxValue
        Else
            intPrev = _ScaleValues(intCatch)
        End If
        ' At index 0 there is no lower entry, so the first preset serves as both candidates.
        If intCatch = 0 Then
            intNext = _ScaleValues(0)
        ElseIf intCatch = -1 Then
            intNext = _ScaleValues(_ScaleValues.GetUpperBound(0))
        Else
            intNext = _ScaleValues(intCatch - 1)
        End If
        Dim intDistancePrev As Integer = Math.Abs(intValue - intNext),
            intDistanceNext As Integer = Math.Abs(intPrev - intValue)
        ' intDistancePrev measures the distance to the lower candidate intNext, and
        ' intDistanceNext the distance to the upper candidate intPrev. Whichever side wins ends up
        ' in intPrev.
        Select Case True
            Case intDistancePrev = intDistanceNext
                If blnScaleToNextValue Then
                    intCurValue = intDistanceNext
                Else
                    intCurValue = intDistancePrev
                    intPrev = intNext
                End If
            Case intDistancePrev < intDistanceNext
                intCurValue = intDistancePrev
                intPrev = intNext
            Case Else
                intCurValue = intDistanceNext
        End Select
        ' A candidate farther than intMinValue away is not snapped to; the value is only aligned
        ' to the intSteps grid. With the defaults 100 and 16, such a value moves down by at most
        ' 15.
        If intCurValue > intMinValue Then
            Return intValue \ intSteps * intSteps
        Else
            Return intPrev
        End If
    End Function

    ''' <summary>
    ''' While the slider has focus, the spinner it does not drive is shown in the control colour;
    ''' Leave restores the window colour.
    ''' </summary>
    Private Sub trkScale_Enter(sender As Object, e As EventArgs) Handles trkScale.Enter
        Select Case _ScaleType
            Case bScaleType.Width
                numHeight.BackColor = SystemColors.Control
            Case Else
                numWidth.BackColor = SystemColors.Control
        End Select
    End Sub

    Private Sub trkScale_Leave(sender As Object, e As EventArgs) Handles trkScale.Leave
        Select Case _ScaleType
            Case bScaleType.Width
                numHeight.BackColor = SystemColors.Window
            Case Else
                numWidth.BackColor = SystemColors.Window
        End Select
    End Sub

    Private Sub trkScale_KeyDown(sender As Object, e As KeyEventArgs) Handles trkScale.KeyDown
        Select Case e.KeyData
            Case Keys.Left
                ' Left steps to the previous preset only when the current value is itself a preset
                ' above the first. Otherwise the key is left to the slider's own handling, whose
                ' new value then passes through GetScaleValue.
                Dim intIndex As Integer = Array.IndexOf(_ScaleValues, trkScale.Value)
                If intIndex > 0 Then
                    trkScale.Value = _ScaleValues(intIndex - 1)
                    e.Handled = True : e.SuppressKeyPress = True
                End If
            Case Keys.Right
                ' At the maximum, Right is swallowed so the slider does not move.
                If trkScale.Value = trkScale.Maximum Then
                    e.Handled = True : e.SuppressKeyPress = True
                    Exit Sub
                End If
                Dim intIndex As Integer = Array.IndexOf(_ScaleValues, trkScale.Value)
                ' From a preset below the last one, Right goes to the next preset, capped at
                ' Maximum. Otherwise it adds 16 when that stays within range. The key is marked
                ' handled in both cases.
                If intIndex >= 0 AndAlso intIndex < _ScaleValues.GetUpperBound(0) Then
                    trkScale.Value = Math.Min(_ScaleValues(intIndex + 1), trkScale.Maximum)
                    e.Handled = True : e.SuppressKeyPress = True
                Else
                    If trkScale.Value <= trkScale.Maximum - 16 Then trkScale.Value += 16
                    e.Handled = True : e.SuppressKeyPress = True
                End If
            ' Shift with an arrow leaves the move to the slider but marks the next snap to be
            ' skipped, which allows fine positioning.
            Case Keys.Shift Or Keys.Left, Keys.Shift Or Keys.Right
                _NoScaleChange = True
        End Select
    End Sub

    Private Sub trkScale_MouseWheel(sender As Object, e As MouseEventArgs) Handles trkScale.MouseWheel
        ' With Shift, the wheel moves by 1 when Ctrl is also held and by 16 otherwise, without
        ' snapping. An assignment outside the slider range throws and is replaced by clamping to
        ' Minimum or Maximum.
        If (CInt(Control.ModifierKeys) And CInt(Keys.Shift)) Then
            Select Case Math.Sign(e.Delta)
                Case -1
                    _NoScaleChange = True
                    Try
                        If (CInt(Control.ModifierKeys) And CInt(Keys.Control)) Then
                            trkScale.Value -= 1
                        Else
                            trkScale.Value -= 16
                        End If
                    Catch ex As Exception
                        trkScale.Value = trkScale.Minimum
                    End Try
                Case Else
                    _NoScaleChange = True
                    Try
                        If (CInt(Control.ModifierKeys) And CInt(Keys.Control)) Then
                            trkScale.Value += 1
                        Else
                            trkScale.Value += 16
                        End If
                    Catch ex As Exception
                        trkScale.Value = trkScale.Maximum
                    End Try
            End Select
            Exit Sub
        End If
        ' Without Shift, the wheel steps between presets like the arrow keys. Turning down from a
        ' value that is not a preset changes nothing here.
        Select Case Math.Sign(e.Delta)
            Case -1
                Dim intIndex As Integer = Array.IndexOf(_ScaleValues, trkScale.Value)
                If intIndex > 0 Then
                    trkScale.Value = _ScaleValues(intIndex - 1)
                End If
            Case Else
                Dim intIndex As Integer = Array.IndexOf(_ScaleValues, trkScale.Value)
                If intIndex >= 0 AndAlso intIndex < _ScaleValues.GetUpperBound(0) Then
                    trkScale.Value = Math.Min(_ScaleValues(intIndex + 1), trkScale.Maximum)
                ElseIf trkScale.Value <= trkScale.Maximum - 16 Then
                    trkScale.Value += 16
                End If
        End Select
    End Sub

    Private Sub trkScale_ValueChanged(sender As Object, e As EventArgs) Handles trkScale.ValueChanged
        If _InternScale Then Exit Sub
        Try
            _InternScale = True
            ' The raw value is snapped first, then written to the driving spinner, and the other
            ' spinner is derived through _Aspect. For width scaling, 640 with _Aspect 1.6 gives
            ' height 400. An exception from any assignment is discarded, and the remaining
            ' assignments are skipped.
            trkScale.Value = GetScaleValue(trkScale.Value, trkScale.Maximum)
            Select Case _ScaleType
                Case bScaleType.Width
                    numWidth.Value = trkScale.Value
                    numHeight.Value = Math.Max(CInt(CDec(trkScale.Value / _Aspect)), numHeight.Minimum)
                Case Else
                    numHeight.Value = trkScale.Value
                    numWidth.Value = Math.Max(CInt(CDec(trkScale.Value * _Aspect)), numWidth.Minimum)
            End Select
        Catch
        Finally
            _InternScale = False
        End Try
    End Sub

    Private Sub cmbTIFFCompression_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTIFFCompression.SelectedIndexChanged
        With CType(sender, WPComboBox)
            ' The compression is recognised by the item text containing the localized CCITT 2D
            ' name, compared without case. That choice enables the quality controls and clears
            ' transparency. Any other choice disables quality and re-enables transparency only
            ' when the checkbox Tag converts to True; a Tag of Nothing counts as False.
            If .GetItemText(.Items(.SelectedIndex)).ToUpper.Contains(Resource(ResourceIndex.CompressionCCITT2D).ToUpper) Then
                labTIFFQuality.Enabled = True
                numTIFFQuality.Enabled = True
                chkTIFFTransparency.Enabled = False
                chkTIFFTransparency.Checked = False
            Else
                labTIFFQuality.Enabled = False
                numTIFFQuality.Enabled = False
                If CBool(chkTIFFTransparency.Tag) Then
                    chkTIFFTransparency.Checked = True
                    chkTIFFTransparency.Enabled = True
                End If
            End If
        End With
    End Sub

#End Region

#Region "Export EXIF/TIFF/IPTC (XMP)"

    ''' <summary>
    ''' The EXIF and TIFF thumbnail options exclude each other: checking one clears the other.
    ''' </summary>
    Private Sub chkTIFFEXIFThumb_CheckedChanged(sender As Object, e As EventArgs) Handles chkTIFFEXIFThumb.CheckedChanged
        If chkTIFFEXIFThumb.Checked Then
            chkTIFFTiffThumb.Checked = False
        End If
    End Sub

    Private Sub chkTIFFTiffThumb_CheckedChanged(sender As Object, e As EventArgs) Handles chkTIFFTiffThumb.CheckedChanged
        If chkTIFFTiffThumb.Checked Then
            chkTIFFEXIFThumb.Checked = False
        End If
    End Sub

    Private Sub chkTIFFExif_CheckedChanged(sender As Object, e As EventArgs) Handles chkTIFFExif.CheckedChanged
        ' The EXIF thumbnail is available only with EXIF export, and turning EXIF on checks it by
        ' default.
        If chkTIFFExif.Checked Then
            chkTIFFEXIFThumb.Checked = True
            chkTIFFEXIFThumb.Enabled = True
        Else
            chkTIFFEXIFThumb.Checked = False
            chkTIFFEXIFThumb.Enabled = False
        End If
    End Sub

    Private Sub cmbPNGFormatExif_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPNGFormatExif.SelectedIndexChanged
        ' Format index 1 for Exif forces XMP on. The empty branch keeps XMP as it is while IPTC
        ' still needs it; otherwise XMP is cleared only when its checkbox is disabled. The IPTC
        ' and checkbox handlers repeat this three-way rule.
        If chkPNGExif.Checked AndAlso cmbPNGFormatExif.SelectedIndex = 1 Then
            chkPNGXMP.Checked = True
        ElseIf chkPNGIPTC.Checked AndAlso cmbPNGFormatIPTC.SelectedIndex = 1 Then
        ElseIf Not chkPNGXMP.Enabled Then
            chkPNGXMP.Checked = False
        End If
    End Sub

    Private Sub cmbPNGFormatIPTC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPNGFormatIPTC.SelectedIndexChanged
        If chkPNGIPTC.Checked AndAlso cmbPNGFormatIPTC.SelectedIndex = 1 Then
            chkPNGXMP.Checked = True
        ElseIf chkPNGExif.Checked AndAlso cmbPNGFormatExif.SelectedIndex = 1 Then
        ElseIf Not chkPNGXMP.Enabled Then
            chkPNGXMP.Checked = False
        End If
    End Sub

    Private Sub chkPNGExif_CheckedChanged(sender As Object, e As EventArgs) Handles chkPNGExif.CheckedChanged
        If chkPNGExif.Checked AndAlso cmbPNGFormatExif.SelectedIndex = 1 Then
            chkPNGXMP.Checked = True
        ElseIf chkPNGIPTC.Checked AndAlso cmbPNGFormatIPTC.SelectedIndex = 1 Then
        ElseIf Not chkPNGXMP.Enabled Then
            chkPNGXMP.Checked = False
        End If
        ' The Exif format combo can only be changed while Exif export is checked.
        If chkPNGExif.Checked Then
            cmbPNGFormatExif.Enabled = True
        Else
            cmbPNGFormatExif.Enabled = False
        End If
    End Sub

    Private Sub chkPNGIPTC_CheckedChanged(sender As Object, e As EventArgs) Handles chkPNGIPTC.CheckedChanged
        If chkPNGIPTC.Checked AndAlso cmbPNGFormatIPTC.SelectedIndex = 1 Then
            chkPNGXMP.Checked = True
        ElseIf chkPNGExif.Checked AndAlso cmbPNGFormatExif.SelectedIndex = 1 Then
        ElseIf Not chkPNGXMP.Enabled Then
            chkPNGXMP.Checked = False
        End If
        If chkPNGIPTC.Checked Then
            cmbPNGFormatIPTC.Enabled = True
        Else
            cmbPNGFormatIPTC.Enabled = False
        End If
    End Sub

    Private Sub chkPNGXMP_CheckedChanged(sender As Object, e As EventArgs) Handles chkPNGXMP.CheckedChanged

    End Sub

    Private Sub chkWebPIPTC_CheckedChanged(sender As Object, e As EventArgs) Handles chkWebPIPTC.CheckedChanged
        ' IPTC for WebP needs XMP, so checking IPTC checks XMP, and clearing XMP clears IPTC.
        If chkWebPIPTC.Checked AndAlso Not chkWebPXMP.Checked Then chkWebPXMP.Checked = True
    End Sub

    Private Sub chkWebPXMP_CheckedChanged(sender As Object, e As EventArgs) Handles chkWebPXMP.CheckedChanged
        If Not chkWebPXMP.Checked AndAlso chkWebPIPTC.Checked Then chkWebPIPTC.Checked = False
    End Sub

    Private Sub chkWebPExif_CheckedChanged(sender As Object, e As EventArgs) Handles chkWebPExif.CheckedChanged
        ' Without Exif there is no Exif thumbnail to write.
        If Not chkWebPExif.Checked Then chkWebPExifThumbnail.Checked = False
    End Sub

#End Region

End Class
