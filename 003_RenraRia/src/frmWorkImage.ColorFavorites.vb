#Region "Imports"

Imports System.Globalization
Imports System.IO
Imports RenraRia.ComboBox
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Picture
Imports RenraRia.UI.Imaging

#End Region

Partial Public Class frmWorkImage
    Inherits Form
    Implements ILocalizationResource

#Region "Declarations"

#Region "Configuration"
#End Region

#Region "Controls"
#End Region

#End Region

#Region "Histogramm with Events"

    ''' <summary>
    ''' Draws the histogram when the group is expanded. A clone is used so the colour profile and
    ''' conversion do not change the stored source, and Using disposes it.
    ''' </summary>
    Private Sub grpHistogramm_AfterExpand(sender As Object, e As EventArgs) Handles grpHistogramm.AfterExpand
        Try
            Using bmp As ColorProfile.CMS.CMSBitmapData = _HistogrammImageSrc.Clone
                Me.applyColorProfile(bmp)

                ' The histogram works on 8 bits per channel. 48-bit data is reduced to BGR with 8
                ' bits per channel, and 64-bit data to BGRA with 8 bits per channel. Other depths
                ' are measured as they are.
                Select Case bmp.BitsPerPixel
                    Case 48
                        bmp.ConvertToPixelFormat(ColorProfile.CMS.CMSEnum.LCMSPixelFormat.BGR_8)

                    Case 64
                        bmp.ConvertToPixelFormat(ColorProfile.CMS.CMSEnum.LCMSPixelFormat.BGRA_8)
                End Select

                _Histogramm.MeasureBitmap(bmp.toBitmap)
                ' The bitmap is sized to the control's client area on a gray background, covering
                ' all channels over the value range 0 to 255. Any failure leaves the previous
                ' image, because the catch is empty.
                Me.imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(Me.imgHistogramm.ClientRectangle.Width, Me.imgHistogramm.ClientRectangle.Height, Color.Gray, Histogram.HistogrammType.All, 0, 255)
            End Using
        Catch
        End Try
    End Sub

#End Region

#Region "Color Favorites"

#Region "Color Favorites - INI"

    ''' <summary>
    ''' Saves the current slider settings as a named favourite in the "Favoriten" section of the
    ''' INI. The name must not be empty, an INI must be loaded, and the name must pass
    ''' INI.Key.TestName.
    ''' </summary>
    Private Sub btnColorFavoriteAdd_Click(sender As Object, e As EventArgs) Handles btnColorFavoriteAdd.Click
        If Me.cmbColorFavorites.TextLength = 0 Then
            RenraRia.MessageBox.Message.Show(String.Format("FavoritesTextNotEmpty", "Favorites"), "Favorites", eIcon.Information, eButton.Ok, eButton.None, "Caption")

            Return
        ElseIf _INI Is Nothing Then
            RenraRia.MessageBox.Message.Show(String.Format("FavoritesNoINI", "Favorites"), "Favorites", eIcon.Information, eButton.Ok, eButton.None, "Caption")

            Return
        End If

        ' Favoriten hinzufügen
        _INI.SectionAddIfNotExist("Favoriten", True)

        With _INI.Item("Favoriten", True)
            If Not INI.Key.TestName(Me.cmbColorFavorites.Text) Then
                RenraRia.MessageBox.Message.Show(String.Format("FavoritesNameMissMatch", "Favorite", "FavoritesName"), "Favorites", eIcon.Information, eButton.Ok, eButton.None, "Caption")

                Return
            End If

            ' Overwrite question
            Dim key As String = Me.cmbColorFavorites.Text.Trim(" "c, Chr(9))

            ' The message only informs; the code goes on to KeyAdd, and the key object is added to
            ' the combo box again.
            If .KeyExists(key) Then
                RenraRia.MessageBox.Message.Show(String.Format("FavoritesExistAlready", "Favorite"), "Favorites", eIcon.Information, eButton.Ok, eButton.None, "Caption")
            End If

            .KeyAdd(key, Color_Favorite_Value_Get, "")
            Me.cmbColorFavorites.Items.Add(.Key(key))
        End With
    End Sub

    ''' <summary>
    ''' Writes the nine settings as comma-separated text in the en-US number format, so the decimal
    ''' point is "." and cannot clash with the comma separator. Defaults give
    ''' "6000,6000,0,1,0,0,2.2,2.2,0". The order must match Color_Favorite_Value_Set.
    ''' </summary>
    Protected Function Color_Favorite_Value_Get() As String
        With New CultureInfo("en-US")
            Return String.Concat(numSrcTemperature.Value.ToString(.NumberFormat),
                                 ",",
                                 numDestTemperature.Value.ToString(.NumberFormat),
                                 ",",
                                 numBrightness.Value.ToString(.NumberFormat),
                                 ",",
                                 numContrast.Value.ToString(.NumberFormat),
                                 ",",
                                 numSaturation.Value.ToString(.NumberFormat),
                                 ",",
                                 numHue.Value.ToString(.NumberFormat),
                                 ",",
                                 numSrcGamma.Value.ToString(.NumberFormat),
                                 ",",
                                 numDestGamma.Value.ToString(.NumberFormat),
                                 ",",
                                 numFactorBrightnessContrast.Value.ToString(.NumberFormat))
        End With
    End Function

    ''' <summary>
    ''' Reads what Color_Favorite_Value_Get writes. Seven fields are the format without the two
    ''' gamma values, which then stay unchanged; nine fields fill every control. Any other count is
    ''' ignored.
    ''' </summary>
    Protected Sub Color_Favorite_Value_Set(ByVal value As String)
        Dim values() As String = value.Split(","c)

        Try
            If values.Length = 7 Then ' old
                ' Val parses with "." as the decimal point whatever the current culture. A value
                ' outside a control's range throws, and the empty catch leaves the controls set
                ' before it as they are.
                numSrcTemperature.Value = Val(values(0))
                numDestTemperature.Value = Val(values(1))
                numBrightness.Value = Val(values(2))
                numContrast.Value = Val(values(3))
                numSaturation.Value = Val(values(4))
                numHue.Value = Val(values(5))
                numFactorBrightnessContrast.Value = Val(values(6))
            ElseIf values.Length = 9 Then ' new
                numSrcTemperature.Value = Val(values(0))
                numDestTemperature.Value = Val(values(1))
                numBrightness.Value = Val(values(2))
                numContrast.Value = Val(values(3))
                numSaturation.Value = Val(values(4))
                numHue.Value = Val(values(5))
                numSrcGamma.Value = Val(values(6))
                numDestGamma.Value = Val(values(7))
                numFactorBrightnessContrast.Value = Val(values(8))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Neutral settings: equal source and target temperature and gamma, contrast 1, everything else
    ''' 0. These are the same values used for index -1 in cmbColorFavoritesSelectionChangeCommitted.
    ''' </summary>
    Protected Sub Color_Favorite_Value_Reset()
        Me.numSrcTemperature.Value = 6000
        Me.numDestTemperature.Value = 6000
        Me.numBrightness.Value = 0
        Me.numContrast.Value = 1
        Me.numSaturation.Value = 0
        Me.numHue.Value = 0
        Me.numSrcGamma.Value = 2.2
        Me.numDestGamma.Value = 2.2
        Me.numFactorBrightnessContrast.Value = 0
    End Sub

    ''' <summary>
    ''' Temperatures and gammas count as changed only when source and target differ. For example,
    ''' 5000/5000 is unchanged but 5000/6000 is changed. The other settings are compared with their
    ''' neutral values.
    ''' </summary>
    Protected Function Color_Favorite_Value_IsChanged() As Boolean
        If Me.numSrcTemperature.Value <> Me.numDestTemperature.Value Then Return True
        If Me.numBrightness.Value <> 0 Then Return True
        If Me.numContrast.Value <> 1 Then Return True
        If Me.numSaturation.Value <> 0 Then Return True
        If Me.numHue.Value <> 0 Then Return True
        If Me.numSrcGamma.Value <> Me.numDestGamma.Value Then Return True

        Return False
    End Function

    ''' <summary>
    ''' The entry leaves the combo box before anything else is checked. If it is not an INI key, or
    ''' no INI is loaded, only the list entry goes.
    ''' </summary>
    Private Sub btnColorFavoritesDel_Click(sender As Object, e As EventArgs) Handles btnColorFavoritesDel.Click
        If Me.cmbColorFavorites.SelectedIndex = -1 Then
            Return
        End If

        Dim item As INI.Key = TryCast(Me.cmbColorFavorites.Items(Me.cmbColorFavorites.SelectedIndex), INI.Key)

        Me.cmbColorFavorites.Items.RemoveAt(Me.cmbColorFavorites.SelectedIndex)

        If item Is Nothing Then
            Return
        End If

        If _INI Is Nothing Then
            Return
        End If

        _INI.SectionAddIfNotExist("Favoriten", True)
        _INI.Item("Favoriten", True).KeyDelete(item)
    End Sub

#End Region

#Region "Color Favorites - KeyUp"

    ''' <summary>
    ''' Enter applies the current selection only while the list is closed; when it is open, the
    ''' combo box commits the choice itself. Escape clears the text and restores neutral settings.
    ''' Both keys are marked handled so no key press reaches the control.
    ''' </summary>
    Private Sub Favoriten_KeyUp(sender As Object, e As KeyEventArgs) Handles cmbColorFavorites.KeyUp
        Dim key As Keys = e.KeyData
        Select Case key
            Case Keys.Enter
                With Me.cmbColorFavorites
                    Dim dropped As Boolean = .DroppedDown

                    If dropped = False Then
                        Me.cmbColorFavoritesSelectionChangeCommitted(Me.cmbColorFavorites.SelectedIndex)

                        e.Handled = True
                        e.SuppressKeyPress = True
                    End If
                End With

            Case Keys.Escape
                If Me.cmbColorFavorites.DroppedDown = True Then Return

                Me.cmbColorFavorites.Text = ""

                Me.cmbColorFavoritesSelectionChangeCommitted(-1)

                e.Handled = True
                e.SuppressKeyPress = True
        End Select
    End Sub

#End Region

#Region "Color Favorites - SelectionChangeCommitted"

    Private Sub cmbColorFavorites_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbColorFavorites.SelectionChangeCommitted
        cmbColorFavoritesSelectionChangeCommitted(Me.cmbColorFavorites.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Applies favourite number index to the controls; -1 means neutral settings. The stored value
    ''' is parsed with the same 7- or 9-field rule as Color_Favorite_Value_Set.
    ''' </summary>
    Private Sub cmbColorFavoritesSelectionChangeCommitted(ByVal index As Integer)
        Try
            ' Set for the time the controls are being written, and cleared in Finally, so it never
            ' stays set after an exception.
            _Intern = True

            Select Case index
                Case -1
                    Me.numSrcTemperature.Value = 6000
                    Me.numDestTemperature.Value = 6000
                    Me.numBrightness.Value = 0
                    Me.numContrast.Value = 1
                    Me.numSaturation.Value = 0
                    Me.numHue.Value = 0
                    Me.numSrcGamma.Value = 2.2
                    Me.numDestGamma.Value = 2.2
                    Me.numFactorBrightnessContrast.Value = 0

                Case Else
                    Dim Values() As String = CType(Me.cmbColorFavorites.Items(index), INI.Key).Value.Split(","c)

                    Try
                        If Values.Length = 7 Then ' old
                            Me.numSrcTemperature.Value = Val(Values(0))
                            Me.numDestTemperature.Value = Val(Values(1))
                            Me.numBrightness.Value = Val(Values(2))
                            Me.numContrast.Value = Val(Values(3))
                            Me.numSaturation.Value = Val(Values(4))
                            Me.numHue.Value = Val(Values(5))
                            Me.numFactorBrightnessContrast.Value = Val(Values(6))
                        ElseIf Values.Length = 9 Then ' new
                            Me.numSrcTemperature.Value = Val(Values(0))
                            Me.numDestTemperature.Value = Val(Values(1))
                            Me.numBrightness.Value = Val(Values(2))
                            Me.numContrast.Value = Val(Values(3))
                            Me.numSaturation.Value = Val(Values(4))
                            Me.numHue.Value = Val(Values(5))
                            Me.numSrcGamma.Value = Val(Values(6))
                            Me.numDestGamma.Value = Val(Values(7))
                            Me.numFactorBrightnessContrast.Value = Val(Values(8))
                        End If
                    Catch
                    End Try
            End Select
        Finally
            _Intern = False
        End Try
    End Sub

#End Region

#End Region

#Region "Save as"

    ''' <summary>
    ''' The toolbar button reuses the menu handler, so both run the same code.
    ''' </summary>
    Private Sub tsbSaveAs_Click(sender As Object, e As EventArgs) Handles tsbSaveAs.Click
        Me.tsmSaveAs.PerformClick()
    End Sub

    Private Sub tsmSaveAs_Click(sender As Object, e As EventArgs) Handles tsmSaveAs.Click
        ' Static, so the folder last used in the dialog is kept between calls for the life of the
        ' form instance.
        Static s_Path As String = Nothing

        Try
            ' Stays raised for the whole save dialog and is always cleared in Finally.
            _SuspendLoad = True

            ' Without a picture, the suggested file "Neues Bild.png" is built from the remembered
            ' folder or, the first time, from My Pictures.
            Dim f As RenraRia.File.FileInfo = If(_Picture Is Nothing, New RenraRia.File.IOFileInfo(If(s_Path Is Nothing, Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), s_Path) & "Neues Bild.png"), _Picture.FileInfo)

            Using sfdDialog As New SaveFileDialog
                If f IsNot Nothing Then
                    With sfdDialog
                        .AddExtension = True
                        .CheckPathExists = False
                        .CheckFileExists = False

                        Try
                            ' A local file suggests its own folder, any other access type suggests
                            ' My Pictures; a folder remembered from an earlier save takes priority
                            ' in both cases.
                            Select Case f.AccessType
                                Case RenraRia.File.AccessType.Local
                                    If s_Path Is Nothing Then
                                        .InitialDirectory = f.DirectoryName
                                    Else
                                        .InitialDirectory = s_Path
                                    End If

                                Case Else
                                    If s_Path Is Nothing Then
                                        .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
                                    Else
                                        .InitialDirectory = s_Path
                                    End If
                            End Select
                        Catch
                        End Try

                        Dim lst_Filter As String = ""
                        Dim FilterIndex As Integer = 1

                        ' For one of these known extensions, an "Original" entry with the file's
                        ' own extension goes first, and the local FilterIndex becomes 0 to record
                        ' that the list was shifted.
                        If {"*.BMP", "*.CUR", "*.CUT", "*.GIF", "*.ICO", "*.JPG", "*.PCX", "*.PNG"}.Contains(f.Extension.ToUpper) Then
                            lst_Filter = "EN-Original|" & f.Extension & "|"

                            FilterIndex = 0
                        End If

                        lst_Filter &= "EN-Bitmap (*.bmp)|*.bmp|EN-Dr. Halo Bitmap (*.cut)|*.cut|EN-Original Windows Icon (*.ico)|*.ico|EN-ZSoft Paintbrush (*.pcx)|*.pcx|EN-Portable Network Graphics (*.png)|*.png|EN-JPEG File Interchange Format (*.jpg)|*.jpg|EN-Official Windows Cursor (*.ani)|*.ani|EN-Windows Metafile Format (*.wmf)|*.wmf|EN-Encapsulated Metafile Format (*.emf)|*.emf|EN-Graphics Interchange Format (*.gif)|*.gif"

                        .Filter = lst_Filter

                        Dim fpath As String = f.Extension

                        Select Case FilterIndex
                            Case 0
                                .FilterIndex = 1

                            Case Else
                                If _SourceBitmap.BitsPerPixel <= 24 Then
                                    .FilterIndex = 1

                                    fpath = "*.ani"
                                Else
                                    .FilterIndex = 2

                                    fpath = "*.bmp"
                                End If
                        End Select

                        ' save as
                        Dim indx As Integer = 2
                        Dim fname As String = f.FullName

                        If IO.File.Exists(fname) Then
                            ' Tries the suffixes 2, 3 and upward until a name is found that does
                            ' not exist, so an existing file is not suggested as the target.
                            Do
                                fname = .InitialDirectory & "\" & Path.GetFileNameWithoutExtension(f.DisplayName) & " " & indx & "\" & fpath

                                If Not IO.File.Exists(fname) Then Exit Do

                                indx += 1
                            Loop
                        End If

                        .FileName = Path.GetFileName(fname)
                        .CheckFileExists = False
                        .RestoreDirectory = True

                        Select Case sfdDialog.ShowDialog(Me)
                            Case System.Windows.Forms.DialogResult.OK
                                ' Set new Save-Extension
                                Select Case .FilterIndex + FilterIndex
                                    Case 1
                                        fpath = f.Extension

                                    Case 2
                                        fpath = "*.ani"

                                    Case 3
                                        fpath = "*.bmp"

                                    Case 4
                                        fpath = "*.cur"

                                    Case 5
                                        fpath = "*.cut"

                                    Case 6
                                        fpath = "*.gif"

                                    Case 7
                                        fpath = "*.ico"

                                    Case 8
                                        fpath = "*.jpg"

                                    Case 9
                                        fpath = ""

                                    Case 10
                                        fpath = "*.pcx"

                                    Case 11
                                        fpath = "*.png"

                                    Case 12
                                        fpath = "*.tmp"

                                    Case 13
                                        fpath = "*.wmf"
                                End Select

                                Try
                                    ' When SavePicture reports failure, the method returns at
                                    ' once, so s_Path keeps the previous folder.
                                    If Not SavePicture(.FileName, _Picture, fpath) Then
                                        Return
                                    End If
                                Finally
                                End Try
                        End Select

                        ' Runs after OK and after Cancel alike. It stores the folder of the chosen
                        ' file, or the initial folder if no file name is set.
                        s_Path = If(String.IsNullOrEmpty(.FileName), .InitialDirectory, Path.GetDirectoryName(.FileName))
                    End With
                End If
            End Using
        Finally
            _SuspendLoad = False
        End Try
    End Sub

#End Region

End Class
