Imports System.IO
Imports RenraRia.InteropServices
Imports RenraRia.Picture.ColorProfile.CMS
Imports RenraRia.MessageBox
Imports RenraRia.Picture

Partial Public Class frmWorkImage
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Eigenschaften"
    '################################################################################
    ' Eigenschaften



#End Region

#Region "Anwendungs- und benutzerspezifischen Einstellungen"
    'Anwendungs- und benutzerspezifischen Einstellungen
#End Region

#Region "Bild Filtern (alt)"
    Protected Sub FilterBild(ByRef Bild As CMSBitmapData, ByVal MatrixType As String)
        ' Prüfen, ob wir was tun sollen
        If String.IsNullOrEmpty(MatrixType) Then Exit Sub

        ' Filtering works from the image into a copy of equal size and pixel format, so the matrix
        ' reads untouched neighbour pixels while the result is written elsewhere. The copy is what
        ' Bild becomes at the end.
        Dim clonedBild As CMSBitmapData = Bild.Clone()

        ' 1. Quell-/Zielstruktur kopieren -> wegen Breite und Höhe und so
        Dim BmpData As New ValteVel.BMPData
        Dim cBmpData As New ValteVel.BMPData

        ' These calls only set up the size and pixel-format fields of the two descriptors.
        ' ImageBuffer and Stride are filled in below, once both images are locked, because Scan0
        ' is only taken inside the lock.
        BmpData = ValteVel.BMPDataFromPixelFormat(Bild.Width, Bild.Height, Bild.PixelFormat)
        cBmpData = ValteVel.BMPDataFromPixelFormat(clonedBild.Width, clonedBild.Height, clonedBild.PixelFormat)

        Dim BmpDataLock As Runtime.InteropServices.GCHandle
        Dim cBmpDataLock As Runtime.InteropServices.GCHandle

        Try
            ' 3. Beides locken
            BmpDataLock = Bild.Lock()
            cBmpDataLock = clonedBild.Lock()

            ' 3.1 Quell- und Zielbild-Scan0 weiterreichen.
            BmpData.ImageBuffer = Bild.Scan0
            BmpData.Stride = Bild.Stride
            cBmpData.ImageBuffer = clonedBild.Scan0
            cBmpData.Stride = clonedBild.Stride

            ' 4. now call the PictureBox image-filter
            Dim FilterMatrix As RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrix
            Dim FilterMatrixOffset() As Integer

            Try
                Dim y As Tuple(Of RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrix, Integer())
                ' MatrixType must be the exact name of a FilterMatrixType member, because
                ' Enum.Parse is case-sensitive here and throws on any other text. The lookup
                ' returns the kernel together with its offset array, and the two are passed on as
                ' a pair.
                y = RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrizen(DirectCast(System.Enum.Parse(GetType(RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrixType), MatrixType), RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrixType))
                FilterMatrix = y.Item1
                FilterMatrixOffset = y.Item2
            Catch ex As Exception
                AppFunctions.ProtokollAppendText(Internationalization.Translate("Matrix konnte nicht geladen werden: ") & MatrixType & Internationalization.Translate("#įȡ") & ex.Message)
                ' Exit Sub inside the Try still runs the Finally below, and Bild has not been
                ' replaced at this point, so the caller keeps the image it passed in.
                Exit Sub
            End Try

            ' now filter-gods do the work... has to be done within un/locking
            Try
                ' A failure in the filter is only logged. Execution then falls through, so Bild is
                ' still swapped for the copy below.
                RenraRia.Picture.Manipulate.MatrixFilters.MatrixFilter(BmpData, cBmpData, FilterMatrixOffset, FilterMatrix)
            Catch ex As Exception
                AppFunctions.ProtokollAppendText(Internationalization.Translate("Matrix konnte nicht angewendet werden: ") & MatrixType & Internationalization.Translate("#įȡ") & ex.Message)
            End Try

            ' update ByRef
            Bild.Dispose()
            ' Bild is ByRef, so the caller's variable now refers to the filtered copy and the old
            ' image is disposed. A caller must not keep any other reference to the image it passed
            ' in.
            Bild = clonedBild

        Finally
            ' unlock
            Bild.Unlock(cBmpDataLock)
            clonedBild.Unlock(cBmpDataLock)
        End Try
    End Sub
#End Region

#Region "Arbeitsliste"
    ''' <summary>
    ''' ItemCheck fires before the list changes the checked state, so e.NewValue carries the state
    ''' being set. While _Intern is True, programmatic checks such as those in LoadWork do not
    ''' trigger a rebuild for each item.
    ''' </summary>
    Private Sub lstWork_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstWork.ItemCheck
        If _Intern Then Exit Sub

        RebuildWork(e.Index, e.NewValue)
    End Sub
    Private Sub btnDeleteWorkList_Click(sender As Object, e As EventArgs) Handles btnDeleteWorkList.Click

        If Not lstWork.SelectedIndex = -1 Then
            lstWork.Items.RemoveAt(lstWork.SelectedIndex)
            ' Index -1 with Indeterminate is the same pair LoadWork passes after replacing the
            ' whole list. Here it is used after one entry is removed, so that no single item
            ' stands for the change.
            RebuildWork(-1, CheckState.Indeterminate)
        End If

    End Sub
    ''' <summary>
    ''' The favourites file is created empty on first use. If it is missing and cannot be created, a
    ''' message is shown, the favourite controls are disabled and _WorkINI stays unset, so LoadWork
    ''' and SaveWork cannot be reached from the UI.
    ''' </summary>
    Private Sub InitWorkFavorites()
        ' Erst mal wo das INI liegen soll
        _WorkINIPath = AppFunctions.ExpandPropertyFileName(Internationalization.Translate("\IxteRio\IxteRio_Work.ini"))
        If Not File.Exists(_WorkINIPath) Then
            If Not INI.FileBase.CreateINI(_WorkINIPath) Then
                RenraRia.MessageBox.Message.Show(Internationalization.Translate("Die Datei konnte nicht erstellt werden:"),
                                        Internationalization.Translate("Fehler"),
                                        eIcon.None, eButton.Ok, eButton.None, Internationalization.Translate("Dateieigenschaften überprüfen. Programm neu starten"))

                cmbWorkFavorites.Enabled = False
                btnAddWorkFavorite.Enabled = False
                btnDeleteWorkFavorite.Enabled = False

                Exit Sub
            End If
        End If

        _WorkINI = New INI.FileBase(_WorkINIPath)

        With cmbWorkFavorites
            .BeginUpdate()
            .Items.Clear()

            ' Entries are read from index 1, so the item at index 0 never appears in the combo
            ' box.
            For i As Integer = 1 To _WorkINI.Count - 1
                .Items.Add(_WorkINI.Item(i).Name)
            Next i
            .EndUpdate()
        End With
    End Sub
    ''' <summary>
    ''' This returns False without touching the work list when the section does not exist, so typing
    ''' an unknown name and pressing Enter does nothing. On success the list is replaced with one
    ''' item per non-empty key, in file order.
    ''' </summary>
    Private Function LoadWork(Section As String) As Boolean
        Dim _Sec As INI.Section
        Dim _Keys() As INI.Key

        If Not _WorkINI.SectionExists(Section) Then Return False

        _Sec = _WorkINI.Item(Section, True)
        _Keys = _Sec.Keys

        Try
            ' _Intern is set for the whole fill and reset in Finally, even when Enum.Parse throws
            ' on a key name that is not a WorkType member. This keeps lstWork_ItemCheck from
            ' rebuilding after each SetItemChecked call.
            _Intern = True

            With lstWork
                .BeginUpdate()
                .Items.Clear()
                For Each _Key As INI.Key In _Keys
                    If Not _Key.IsEmpty Then
                        Dim x As New WorkListBoxItem With {
                            .Action = DirectCast(System.Enum.Parse(GetType(WorkType), _Key.Name), WorkType),
                            .Parameter = _Key.Value
                        }
                        .Items.Add(x)
                        ' The key comment holds the checked state written by SaveWork. "0" gives
                        ' unchecked, and any other number gives checked, for example the "-1"
                        ' written for True. A comment that is not numeric leaves the item
                        ' unchecked.
                        If IsNumeric(_Key.Comment) Then
                            .SetItemChecked(.Items.Count - 1, CBool(_Key.Comment))
                        End If
                    End If
                Next _Key
                .EndUpdate()
            End With
        Finally
            _Intern = False
        End Try

        ' Bild anpassen
        RebuildWork(-1, CheckState.Indeterminate)

        Return True
    End Function

    ''' <summary>
    ''' A blank or whitespace-only name is rejected with a message and returns False. Otherwise the
    ''' section is overwritten with the current work list, and the result is whether the file save
    ''' succeeded.
    ''' </summary>
    Private Function SaveWork(Section As String) As Boolean
        If String.IsNullOrWhiteSpace(Section) Then
            Dim Content As String = INI.FileBase.ResourceString(INI.FileBase.ResourceIndex.ErrorSectionNameEmpty)
            RenraRia.MessageBox.Message.Show(Content, Internationalization.Translate("Fehler"), eIcon.Exclamation, eButton.Ok, eButton.None, Internationalization.Translate(""))
            Return False
        Else
            Dim Content As String
            Dim Answer As eButton

            ' Spaces and tabs are trimmed before the existence check, so " Sepia" and "Sepia"
            ' refer to the same section. The delete handler trims the same characters.
            Section = Section.Trim(" "c, ChrW(9))
            If _WorkINI.SectionExists(Section) Then
                Content = INI.FileBase.ResourceString(INI.FileBase.ResourceIndex.ErrorSectionAlreadyExists)
                Content &= Internationalization.Translate(ChrW(9) & "ĉȏ̋")
                Content &= INI.FileBase.ResourceString(INI.FileBase.ResourceIndex.AskOverride)

                Answer = RenraRia.MessageBox.Message.Show(Content, Internationalization.Translate("Fehler"), eIcon.Question, eButton.YesNo, eButton.None, Internationalization.Translate(""))
                ' Only an explicit No cancels. Any other answer falls through and overwrites the
                ' section.
                Select Case Answer
                    Case eButton.No
                        Return False
                End Select
            Else
                ' The name is added to the combo box only when it is new, so overwriting an
                ' existing favourite does not list it twice.
                Me.cmbWorkFavorites.Items.Add(Section)
            End If

            _WorkINI.SectionAddIfNotExist(Section, True)

            With _WorkINI.Item(Section, True)
                Dim _Item As WorkListBoxItem

                ' The section is cleared before refilling, so keys of a longer earlier list do not
                ' survive the overwrite.
                .Clear()
                .INIType = INI.Typ.FixFoto
                For I As Integer = 0 To lstWork.Items.Count - 1
                    _Item = DirectCast(lstWork.Items(I), WorkListBoxItem)

                    ' Each key stores the action name, its parameter and the checked state as a
                    ' comment. CType(True, Integer) is -1 in Visual Basic, so a checked item is
                    ' written as "-1" and an unchecked one as "0". LoadWork reads both back
                    ' through CBool.
                    .KeyAdd(_Item.Action.ToString(), _Item.Parameter, CType(Me.lstWork.GetItemChecked(I), Integer).ToString())
                Next I
            End With

            Return _WorkINI.Save(False)
        End If
    End Function

    Private Sub btnDeleteWorkFavorite_Click(sender As Object, e As EventArgs) Handles btnDeleteWorkFavorite.Click
        Dim Section As String

        If cmbWorkFavorites.TextLength = 0 Then Exit Sub

        ' Favoritenliste anpassen
        Dim selected As Integer = -1
        ' A selected item takes precedence over the typed text. A name that is only typed removes
        ' its file section, but no combo entry is removed because selected stays -1.
        If cmbWorkFavorites.SelectedIndex > -1 Then
            Section = cmbWorkFavorites.SelectedItem.ToString
            selected = cmbWorkFavorites.SelectedIndex
        ElseIf cmbWorkFavorites.TextLength > 0 Then
            Section = cmbWorkFavorites.Text
        Else
            Exit Sub
        End If
        _WorkINI.SectionDelete(Section.Trim(" "c, ChrW(9)))

        If selected > -1 Then cmbWorkFavorites.Items.RemoveAt(selected)

        cmbWorkFavorites.Text = ""
    End Sub
    Private Sub cmbWorkFavorites_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbWorkFavorites.KeyDown
        Select Case e.KeyData
            Case Keys.Enter
                e.SuppressKeyPress = True
                e.Handled = True

                ' Enter is consumed so the combo box does not handle it further. The typed text is
                ' then loaded as a section name.
                LoadWork(cmbWorkFavorites.Text)
        End Select
    End Sub

    Private Sub cmbWorkFavorites_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbWorkFavorites.SelectionChangeCommitted
        ' This loads the item the user committed from the list, not the text, which may still show
        ' the previous entry at this point.
        LoadWork(cmbWorkFavorites.Items(cmbWorkFavorites.SelectedIndex).ToString)
    End Sub

    Private Sub btnAddWorkFavorite_Click(sender As Object, e As EventArgs) Handles btnAddWorkFavorite.Click
        SaveWork(cmbWorkFavorites.Text)
    End Sub
#End Region

#Region "Schließen"
    ''' <summary>
    ''' Bitmaps held by the work figure are disposed and cleared first, after the figure is detached
    ''' from the view, so nothing paints them after disposal.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Den worker stoppen
        Image.BaseFigure = Nothing
        If _WorkFigure.Image IsNot Nothing Then
            _WorkFigure.Image.Dispose()
            _WorkFigure.Image = Nothing
        End If
        If _WorkFigure.CropImage IsNot Nothing Then
            _WorkFigure.CropImage.Dispose()
            _WorkFigure.CropImage = Nothing
        End If

        ' Freigeben
        If _WorkImage IsNot Nothing Then
            ' The work image is disposed only when it is a different object from _SourceImage.
            ' When they are the same object, the reference is just dropped.
            If Not CObj(_WorkImage) Is CObj(_SourceImage) Then
                _WorkImage.Dispose()
            End If
            _WorkImage = Nothing
        End If
        _SourceImage = Nothing
        If _ViewImage IsNot Nothing Then
            _ViewImage.Dispose()
            _ViewImage = Nothing
        End If
        If _Init IsNot Nothing Then
            _Init.Save()
        End If

        ' The base call, which raises the FormClosing event, comes after the images are released
        ' and the settings are saved.
        MyBase.OnFormClosing(e)
    End Sub
#End Region

#Region "Helligkeit u. Kontrast"

    Private Sub numContrast_ValueChanged(sender As Object, e As EventArgs) Handles numContrast.ValueChanged
        If _Intern Then
            _LastContrastValue = numContrast.Value
        Else
            ' Outside internal updates, a contrast change is offset in brightness. For example,
            ' contrast going from 10 to 15 with a factor of 2 lowers brightness by 10. This
            ' brightness change triggers the shared debounce handler again.
            numBrightness.Value -= (numContrast.Value - _LastContrastValue) * numFactorBrightnessContrast.Value
            _LastContrastValue = numContrast.Value
        End If
    End Sub

    Protected WithEvents _Timer As System.Windows.Forms.Timer
    ''' <summary>
    ''' This debounces all color controls. Each change stops and restarts one 100 ms timer, so the
    ''' rebuild runs once, 100 ms after the last change. For example, spinning a value through five
    ''' steps within that time gives a single Tick.
    ''' </summary>
    Private Sub numHelligkeit_ContrastValueChanged(sender As Object, e As EventArgs) Handles numSrcTemperature.ValueChanged, numDestTemperature.ValueChanged, numBrightness.ValueChanged, numContrast.ValueChanged, numSaturation.ValueChanged, numHue.ValueChanged, numSrcGamma.ValueChanged, numDestGamma.ValueChanged
        If _Timer Is Nothing Then
            ' Assigning to a WithEvents field attaches the Handles _Timer.Tick handler, so each
            ' new timer raises _Timer_Tick.
            _Timer = New System.Windows.Forms.Timer
            _Timer.Interval = 100
        Else
            _Timer.Stop()
        End If

        _Timer.Start()
    End Sub
    Private Sub _Timer_Tick(sender As Object, e As EventArgs) Handles _Timer.Tick
        _Timer.Stop()
        ' The timer is dropped after each Tick, and the next value change creates a fresh one.
        _Timer = Nothing

        If _WorkImage IsNot Nothing Then
            If _ViewImage IsNot Nothing Then _ViewImage.Dispose()

            ' The view is rebuilt from the unadjusted work image each time, scaled to the visible
            ' area. Color settings are therefore applied to fresh pixels, not stacked on earlier
            ' results.
            _ViewImage = _WorkImage.ScaledClientDataEx(SourceRectangle, ViewRectangle.Size, CMSBitmapData.ScaleType.Bicubic)

            RebuildHelligkeit(_ViewImage)

            Dim oldImage As Bitmap

            ' The bitmap the view held before is taken first and disposed after the new crop image
            ' is assigned.
            oldImage = Image.Image
            _WorkFigure.CropImage = _ViewImage.toBitmap

            If oldImage IsNot Nothing Then oldImage.Dispose()

            Image.Invalidate()
            Image.Update()
        End If

        If _HistogrammImageSrc IsNot Nothing AndAlso imgHistogramm.Enabled Then
            ' Adjustments go to a clone, so the stored histogram source stays unadjusted for the
            ' next rebuild.
            Using histogramImage As CMSBitmapData = _HistogrammImageSrc.Clone()
                RebuildHelligkeit(histogramImage)

                _Histogramm.MeasureBitmap(histogramImage)

                imgHistogramm.BackgroundImage =
                                _Histogramm.CreateBitmap(imgHistogramm.ClientRectangle.Width,
                                                         imgHistogramm.ClientRectangle.Height,
                                                         Color.Gray,
                                                         Histogram.HistogrammType.All, 0, 255)
            End Using
        End If

        _DirtyBeenden()
    End Sub
    Private Sub RebuildHelligkeit(B As CMSBitmapData)
        ' When no color value differs from its neutral state, B is left as it is. Gamma is applied
        ' only when the source and target gamma differ, and before the other adjustments.
        If Not Color_Favorite_Value_IsChanged() Then Exit Sub

        ' Temperatur anpassen
        If numSrcGamma.Value <> numDestGamma.Value Then AdjustGamma(B, CInt(numSrcTemperature.Value), CDbl(numSrcGamma.Value), CDbl(numDestGamma.Value), False, 0, False)

        AdjustBitmap(B, CDbl(numBrightness.Value), CDbl(numContrast.Value), CDbl(numHue.Value), CDbl(numSaturation.Value), CInt(numSrcTemperature.Value), CInt(numDestTemperature.Value))
    End Sub
#End Region

#Region "Filtermatix"
    Private Sub tsbFilter_ButtonClick(sender As Object, e As EventArgs) Handles tsbFilter.ButtonClick
        tsbFilter.ShowDropDown()
    End Sub
    Private Sub tsbFilter_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles tsbFilter.DropDownItemClicked
        With e.ClickedItem
            ' Only items created in DropDownOpening carry a FilterMatrixType in Tag. Any other
            ' item is ignored.
            If .Tag Is Nothing Then Exit Sub

            ' Erst mal die Farbe anpassen, wenn sie nicht schon stimmt:
            RebuildHelligkeit(_WorkImage)
            ' Pending color settings are applied to the work image and logged as a work-list step
            ' before the filter. The filter then runs on adjusted pixels, and replaying the list
            ' keeps the same order.
            If Color_Favorite_Value_IsChanged() Then _WorkListBoxAppend(WorkType.ColorAdjustment, Color_Favorite_Value_Get())

            Dim clonedImage As CMSBitmapData = _WorkImage.Clone()
            Dim BmpData As New ValteVel.BMPData
            Dim cBmpData As New ValteVel.BMPData

            BmpData = ValteVel.BMPDataFromPixelFormat(_WorkImage.Width, _WorkImage.Height, _WorkImage.PixelFormat)
            cBmpData = ValteVel.BMPDataFromPixelFormat(clonedImage.Width, clonedImage.Height, clonedImage.PixelFormat)

            Dim BmpDataLock As Runtime.InteropServices.GCHandle
            Dim cBmpDataLock As Runtime.InteropServices.GCHandle
            Try
                ' 3. Beides locken
                BmpDataLock = _WorkImage.Lock()
                cBmpDataLock = clonedImage.Lock()

                ' 3.1 Quell- und Zielbild-Scan0 weiterreichen.
                BmpData.ImageBuffer = _WorkImage.Scan0
                BmpData.Stride = _WorkImage.Stride
                cBmpData.ImageBuffer = clonedImage.Scan0
                cBmpData.Stride = clonedImage.Stride

                ' The filter step is appended to the work list before the filter itself runs.
                _WorkListBoxAppend(WorkType.FilterMatrix, CType(.Tag, RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrixType).ToString())

                ' 4. now call the PictureBox image-filter
                Dim FilterMatrix As RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrix
                Dim FilterMatrixOffset() As Integer

                With RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrizen(CType(.Tag, RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrixType))
                    FilterMatrix = .Item1
                    FilterMatrixOffset = .Item2
                End With

                ' now filter-gods do the work... has to be done within un/locking
                RenraRia.Picture.Manipulate.MatrixFilters.MatrixFilter(BmpData, cBmpData, FilterMatrixOffset, FilterMatrix)
            Finally
                ' unlock
                _WorkImage.Unlock(cBmpDataLock)
                clonedImage.Unlock(cBmpDataLock)
            End Try

            ' update & toBitmap to viewers
            _WorkImage.Dispose()
            ' The filtered copy becomes the work image, and the histogram source and view are both
            ' rebuilt from it. Every later step then starts from the filtered pixels.
            _WorkImage = clonedImage

            ' Als Histogramm bereitstellen
            _HistogrammImageSrc.Dispose()
            ' The histogram works on a copy 320 pixels wide. Measuring it is cheaper than
            ' measuring the full work image.
            _HistogrammImageSrc = _WorkImage.ScaledClientDataEx(Rectangle.Empty, New Size(320, -1), CMSBitmapData.ScaleType.Bicubic)

            ' Als ViewImage einbinden
            If _ViewImage IsNot Nothing Then _ViewImage.Dispose()
            _ViewImage = _WorkImage.ScaledClientDataEx(SourceRectangle, ViewRectangle.Size, CMSBitmapData.ScaleType.Bicubic)

            ' Nachgeladene Werte
            RebuildImage()

            ' Temperatur anpassen
            RebuildHelligkeit(_ViewImage)

            Dim oldImage As Bitmap

            oldImage = Image.Image
            _WorkFigure.CropImage = _ViewImage.toBitmap
            If oldImage IsNot Nothing Then oldImage.Dispose()

            Image.Invalidate()
            Image.Update()

            ' Histogrammanzeige anpassen
            If imgHistogramm.Enabled Then
                Using histogramImage As CMSBitmapData = _HistogrammImageSrc.Clone()
                    ' Temperatur anpassen
                    RebuildHelligkeit(histogramImage)

                    ' Histogramm-Bild füllen ;)
                    Select Case histogramImage.BitsPerPixel
                        Case 48
                            histogramImage.ConvertToPixelFormat(CMSEnum.LCMSPixelFormat.BGR_8)
                        Case 64
                            histogramImage.ConvertToPixelFormat(CMSEnum.LCMSPixelFormat.BGRA_8)
                    End Select

                    _Histogramm.MeasureBitmap(histogramImage.toBitmap)

                    imgHistogramm.BackgroundImage =
                        _Histogramm.CreateBitmap(imgHistogramm.ClientRectangle.Width,
                                                 imgHistogramm.ClientRectangle.Height,
                                                 Color.Gray,
                                                 Histogram.HistogrammType.All, 0, 255)

                End Using
            End If
        End With
    End Sub
    Private Sub tsbFilter_DropDownOpening(sender As Object, e As EventArgs) Handles tsbFilter.DropDownOpening
        tsbFilter.DropDownItems.Clear()
        ' The menu is rebuilt from the enum on each opening. Name keeps the raw member name, the
        ' text is made readable, and Tag keeps the value the click handler casts back.
        Dim Names() As String = [Enum].GetNames(GetType(RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrixType))
        Dim Values() As RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrixType = CType([Enum].GetValues(GetType(RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrixType)), RenraRia.Picture.Manipulate.MatrixFilters.FilterMatrixType())

        For I As Integer = 0 To Names.Length - 1
            With tsbFilter.DropDownItems.Add(ConvertCamlCase(Names(I)))
                .Name = Names(I)
                .Tag = Values(I)
            End With
        Next I
    End Sub
    ''' <summary>
    ''' A separator, the translated form of a fixed string, is inserted before each capital that
    ''' follows a non-capital and before each digit that follows a non-digit. It is also inserted
    ''' before every underscore, which is kept. For example, "GaussBlur5" becomes Gauss, separator,
    ''' Blur, separator, 5. Runs of capitals stay together, so "RGBMix" is unchanged.
    ''' </summary>
    Private Shared Function ConvertCamlCase(ByVal S As String) As String
        Dim Sb As New Text.StringBuilder
        Dim C As Char

        ' CamlCase umwandeln
        For I As Integer = 0 To S.Length - 1
            C = S(I)
            Select Case True
                Case Char.IsUpper(C)
                    ' OrElse binds looser than AndAlso. The test therefore reads: buffer empty, or
                    ' the previous character is also uppercase.
                    If Sb.Length = 0 OrElse Sb.Length > 0 AndAlso Char.IsUpper(Sb.Chars(Sb.Length - 1)) Then
                        Sb.Append(C)
                    Else
                        Sb.Append(Internationalization.Translate("!") & C)
                    End If
                Case Char.IsDigit(C)
                    If Sb.Length = 0 OrElse Sb.Length > 0 AndAlso Char.IsDigit(Sb.Chars(Sb.Length - 1)) Then
                        Sb.Append(C)
                    Else
                        Sb.Append(Internationalization.Translate("!") & C)
                    End If
                Case C = "_"c
                    Sb.Append(Internationalization.Translate("!") & C)
                Case Else
                    Sb.Append(C)
            End Select
        Next I

        Return Sb.ToString()
    End Function
#End Region

#Region "HISTOGRAMM"
    Private Sub imgHistogramm_Resize(sender As Object, e As EventArgs) Handles imgHistogramm.Resize
        Try
            'füllt nur das Histogramm aus:
            If imgHistogramm.Enabled Then
                ' Any exception is swallowed, including the one Clone raises while
                ' _HistogrammImageSrc is still Nothing, so resizing does not raise.
                Using histogramImage As CMSBitmapData = _HistogrammImageSrc.Clone()
                    RebuildHelligkeit(histogramImage)

                    ' Histogramm-Bild füllen ;)
                    Select Case histogramImage.BitsPerPixel
                        Case 48
                            histogramImage.ConvertToPixelFormat(CMSEnum.LCMSPixelFormat.BGR_8)
                        Case 64
                            histogramImage.ConvertToPixelFormat(CMSEnum.LCMSPixelFormat.BGRA_8)
                    End Select

                    _Histogramm.MeasureBitmap(histogramImage.toBitmap)

                    imgHistogramm.BackgroundImage =
                        _Histogramm.CreateBitmap(imgHistogramm.ClientRectangle.Width,
                                                 imgHistogramm.ClientRectangle.Height,
                                                 Color.Gray,
                                                 Histogram.HistogrammType.All, 0, 255)
                End Using
            End If
        Catch
        End Try
    End Sub
#End Region
End Class
