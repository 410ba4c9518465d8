Partial Public Class frmWorkImage
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Eigenschaften"

    ''' <summary>
    ''' Stellt das Bild zur Bearbeitung dar anhand der Picture Klasse
    ''' </summary>
    ''' <value>Zu bearbeitendes Image</value>
    ''' <returns>Das Image in der Picture Klasse</returns>
    Public Property Picture As RenraRia.Picture.Picture
        Get
            Return _Picture
        End Get
        Set(ByVal value As RenraRia.Picture.Picture)
            ' While _SuspendLoad is set, the assignment is dropped completely, so _Picture and
            ' every image derived from it keep their previous values.
            If _SuspendLoad Then Exit Property
            ' Thread stays True unless the background raw decode below is started. It decides
            ' whether the color profile is applied to the view here or later by LoadProcLoading.
            Dim Thread As Boolean = True

            ' A decode still running for the previous picture is aborted before the shared fields
            ' are replaced, so it cannot later write its result over the new picture.
            If _LoadThread IsNot Nothing AndAlso _LoadThread.IsAlive Then
                _LoadThread.Abort() : _LoadThread = Nothing
            End If
            _LoadThread = Nothing

            ' Both the field and the property are reset, because the property also clears the
            ' changed marker in the status strip.
            _Dirty = False : Dirty = False
            ' value must not be Nothing, because its ImageType is read right away inside the Try.
            _Picture = value
            tsbSaveAs.Enabled = True
            ' The Finally below switches the wait cursor off again even when decoding throws; the
            ' exception still leaves the setter.
            _WaitCursor.On()

            Try
                ' For PCD pictures, the source class is first asked for the Kodak64Base
                ' resolution, and its raw bitmap then becomes the source.
                If _Picture.ImageType = RenraRia.Picture.Type.PCD Then
                    Dim PCD As RenraRia.Picture.PCD = _Picture.SourceClass
                    PCD.Info(RenraRia.Picture.PCD.PCDResolutions.Kodak64Base)
                    _SourceBitmapSource = PCD.BitmapRAW
                    PCD = Nothing
                    _SourceBitmap = New RenraRia.Picture.ColorProfile.CMS.CMSBitmapData(_SourceBitmapSource)
                ElseIf _Picture.FileInfo.AccessType = RenraRia.File.AccessType.ZIPCollection AndAlso Not AppFunctions.dcRAWPath() Is Nothing AndAlso RenraRia.Picture.Picture.IsFileRaw(_Picture.FileInfo.FullName) AndAlso _Picture.ImageType <> RenraRia.Picture.Type.RAW Then
                    _LoadThread = New Threading.Thread(AddressOf LoadProc)
                    _LoadThread.Priority = Threading.ThreadPriority.Highest
                    _LoadThread.Start()
                    _SourceImage = _Picture.Bitmap(0)
                    _SourceBitmap = New RenraRia.Picture.ColorProfile.CMS.CMSBitmapData(_SourceImage)
                    Thread = False
                ElseIf _Picture.CanBitmapSource Then
                    _SourceBitmapSource = _Picture.BitmapSource(0)
                    _SourceBitmap = New RenraRia.Picture.ColorProfile.CMS.CMSBitmapData(_SourceBitmapSource)
                Else
                    _SourceImage = _Picture.Bitmap(0)
                    _SourceBitmap = New RenraRia.Picture.ColorProfile.CMS.CMSBitmapData(_SourceImage)
                End If

                ' The histogram works on a copy scaled bicubically to a width of 320 pixels. The
                ' copy is taken before the source's own CMYK conversion, so it needs the separate
                ' conversion just below.
                _HistogrammImageSrc = _SourceBitmap.ScaledClientDataEx(Rectangle.Empty, New Size(320, -1), RenraRia.Picture.ColorProfile.CMS.CMSBitmapData.ScaleType.Bicubic)
                If _HistogrammImageSrc IsNot Nothing AndAlso _HistogrammImageSrc.PixelFormat = RenraRia.Picture.ColorProfile.CMS.CMSEnum.LCMSPixelFormat.CMYK_8 Then
                    _HistogrammImageSrc.ConvertCMYK2RGB()
                End If

                ' The original pixel format is recorded before the CMYK conversion, so DestImage
                ' can convert back to it. From here on, a CMYK_8 source is held as RGB.
                _SourcePixelFormat = _SourceBitmap.PixelFormat
                If _SourcePixelFormat = RenraRia.Picture.ColorProfile.CMS.CMSEnum.LCMSPixelFormat.CMYK_8 Then _SourceBitmap.ConvertCMYK2RGB()
                ' _WorkImage is the editing base and _ViewImage is a clone of it, so the color
                ' profile changes only what is shown, never the data the work list is applied to.
                _WorkImage = _SourceBitmap.ClientData(Rectangle.Empty)
                _ViewImage = _WorkImage.Clone()
                ' While LoadProc runs, the profile is skipped here, because LoadProcLoading
                ' rebuilds _ViewImage from the full decode and applies the profile there.
                If Thread Then
                    applyColorProfile(_ViewImage)
                End If
            Finally
                _WaitCursor.Off()
            End Try

            ' The histogram is measured on a profiled clone, so it matches the display without
            ' changing _HistogrammImageSrc. Images of 48 and 64 bits are first reduced to 8 bits
            ' per channel, matching the 0 to 255 range that is drawn.
            If imgHistogramm.Enabled Then
                Using Clp = _HistogrammImageSrc.Clone()
                    applyColorProfile(Clp) 'Color Profile
                    Select Case Clp.BitsPerPixel
                        Case 48
                            Clp.ConvertToPixelFormat(RenraRia.Picture.ColorProfile.CMS.CMSEnum.LCMSPixelFormat.BGR_8)
                        Case 64
                            Clp.ConvertToPixelFormat(RenraRia.Picture.ColorProfile.CMS.CMSEnum.LCMSPixelFormat.BGRA_8)
                    End Select
                    _Histogramm.MeasureBitmap(Clp.toBitmap)
                    imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(imgHistogramm.ClientRectangle.Width, imgHistogramm.ClientRectangle.Height, Color.Gray, RenraRia.Picture.Histogram.HistogrammType.All, 0, 255)
                End Using
            End If

            ' The figure gets the source size in pixels and loses any crop frame left from the
            ' previous picture. BeginUpdate and EndUpdate bracket these changes, and the control
            ' is then repainted at once.
            Image.BeginUpdate()
            _WorkFigure.Dimensions = New SizeF(_SourceBitmap.Width, _SourceBitmap.Height)
            _WorkFigure.Image = _ViewImage.toBitmap()
            _WorkFigure.CropImage = Nothing
            Image.ValidateBounds()
            Image.EndUpdate(True)
            Image.Invalidate()
            Image.Refresh()

            ' For a 4000 by 3000 picture at 24 bits, the status line reads "4000 x 3000 Pixel, 24
            ' Bit".
            Status.Text = _SourceBitmap.Width & RenraRia.Localization.Language.str_Aufloesung & _SourceBitmap.Height & RenraRia.Localization.Language.str_Pixel & _SourceBitmap.BitsPerPixel & RenraRia.Localization.Language.str_Farbtiefe
            AppFunctions.StatusLine().Update()
        End Set
    End Property

    ''' <summary>
    ''' Runs on the thread started by the Picture setter. The slow external decode and the histogram
    ''' copy happen here, and only the control updates in LoadProcLoading are handed to the UI
    ''' thread.
    ''' </summary>
    Private Sub LoadProc()
        _SourceBitmapSource = WorkRawBitmapSource(_Picture.FileName)
        ' If no converter is configured or its output cannot be decoded, the thread ends and the
        ' embedded preview stays on screen.
        If _SourceBitmapSource Is Nothing Then Exit Sub
        _SourceBitmap = New RenraRia.Picture.ColorProfile.CMS.CMSBitmapData(_SourceBitmapSource)
        _HistogrammImageSrc = _SourceBitmap.ScaledClientDataEx(Rectangle.Empty, New Size(320, -1), RenraRia.Picture.ColorProfile.CMS.CMSBitmapData.ScaleType.Bicubic)
        ' Invoke needs a window handle. Without one, the update is tried directly, and if that
        ' throws it is retried through Invoke.
        If Me.IsHandleCreated Then
            Me.Invoke(New Action(AddressOf LoadProcLoading))
        Else
            Try
                LoadProcLoading()
            Catch
                Me.Invoke(New Action(AddressOf LoadProcLoading))
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Repeats the end of the Picture setter for the fully decoded raw image. It always applies the
    ''' color profile, because the setter skipped that step when it started the thread.
    ''' </summary>
    Private Sub LoadProcLoading()
        _WorkImage = _SourceBitmap.ClientData(Rectangle.Empty)
        _SourcePixelFormat = _SourceBitmap.PixelFormat
        _ViewImage = _WorkImage.Clone()

        applyColorProfile(_ViewImage)

        Image.BeginUpdate()
        _WorkFigure.Dimensions = New SizeF(_SourceBitmap.Width, _SourceBitmap.Height)
        _WorkFigure.Image = _ViewImage.toBitmap()
        Image.ValidateBounds()
        Image.Invalidate(New Rectangle(Point.Empty, Image.Size))
        Image.EndUpdate(True)
        Image.Refresh()

        If imgHistogramm.Enabled Then
            Using Clp = _HistogrammImageSrc.Clone
                applyColorProfile(Clp) 'Color Profile
                Select Case Clp.BitsPerPixel
                    Case 48
                        Clp.ConvertToPixelFormat(RenraRia.Picture.ColorProfile.CMS.CMSEnum.LCMSPixelFormat.BGR_8)
                    Case 64
                        Clp.ConvertToPixelFormat(RenraRia.Picture.ColorProfile.CMS.CMSEnum.LCMSPixelFormat.BGRA_8)
                End Select
                _Histogramm.MeasureBitmap(Clp.toBitmap)
                imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(imgHistogramm.ClientRectangle.Width, imgHistogramm.ClientRectangle.Height, Color.Gray, RenraRia.Picture.Histogram.HistogrammType.All, 0, 255)
            End Using
        End If

        ' The status comes from the decoded BitmapSource, so a 48-bit decode of 6000 by 4000
        ' pixels reads "6000 x 4000 Pixel, 48 Bit".
        Status.Text = _SourceBitmapSource.PixelWidth & RenraRia.Localization.Language.str_Aufloesung & _SourceBitmapSource.PixelHeight & RenraRia.Localization.Language.str_Pixel & _SourceBitmapSource.Format.BitsPerPixel & RenraRia.Localization.Language.str_Farbtiefe
        AppFunctions.StatusLine().Update()
    End Sub

    ''' <summary>
    ''' Starts the converter with the quoted file name and reads its standard output as a TIFF
    ''' stream. Nothing is returned when no converter path is set or when decoding throws.
    ''' </summary>
    Private Function WorkRawBitmapSource(ByVal Filename As String) As System.Windows.Media.Imaging.BitmapSource
        Dim ConverterPath As String = AppFunctions.dcRAWPath()
        If String.IsNullOrEmpty(ConverterPath) Then Return Nothing

        Dim Process As New Process()

        With Process.StartInfo
            .FileName = ConverterPath
            .Arguments = Chr(34) & Filename & Chr(34)
            .Arguments = Chr(34) & Filename & Chr(34)
            .CreateNoWindow = True
            .RedirectStandardInput = False
            .RedirectStandardOutput = True   ' Umleitung des Standardausgabestroms
            .RedirectStandardError = False
            .UseShellExecute = False
        End With

        Process.Start()

        Try
            ' OnLoad makes the decoder read all image data now, so the returned frame stays usable
            ' after the Finally closes the process and its output stream. PreservePixelFormat
            ' keeps deep formats such as 48 bit instead of converting them.
            Dim tbd As New System.Windows.Media.Imaging.TiffBitmapDecoder(Process.StandardOutput.BaseStream, System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat Or System.Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache, System.Windows.Media.Imaging.BitmapCacheOption.OnLoad)
            Return tbd.Frames(0)
        Catch ex As Exception
            Return Nothing
        Finally
            Process.Close()
            Process.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Copies the file into the temp folder under the extension .tif, runs the LibRaw program on
    ''' that copy, waits for it to exit, and decodes the TIFF named after the copy. For IMG_1.CR2,
    ''' the copy is IMG_1.tif and the result is read from IMG_1.tif.tif.
    ''' </summary>
    Private Function WorkRawBitmap(ByVal Filename As String) As System.Windows.Media.Imaging.BitmapSource
        Dim libPath As String = AppFunctions.LibRawPath()
        If String.IsNullOrEmpty(libPath) Then Return Nothing

        Dim NTFSFilename As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, IO.Path.GetFileNameWithoutExtension(Filename) & ".tif")
        ' File.Copy is called without overwrite, so it throws when that name already exists in the
        ' temp folder. This happens before the Try, so the exception leaves the function.
        IO.File.Copy(Filename, NTFSFilename)
        Dim Process As New Process()

        With Process.StartInfo
            .FileName = libPath
            .Arguments = Chr(34) & NTFSFilename & Chr(34)
            .CreateNoWindow = True
            .RedirectStandardInput = False
            .RedirectStandardOutput = True   ' Umleitung des Standardausgabestroms
            .RedirectStandardError = False
            .UseShellExecute = False
        End With

        Process.Start()
        Process.WaitForExit()
        Try
            Dim b As Binary = New Binary(NTFSFilename & ".tif", Nothing, "", BinaryCharSet.Default, -1)
            Dim p As RenraRia.Picture.Picture = New RenraRia.Picture.Picture(b.Stream, RenraRia.Picture.Type.TIFF)

            Return p.BitmapSource(0)
        Catch ex As Exception
            Return Nothing
        Finally
            ' Each delete has its own Try, so a missing file does not stop the remaining cleanup
            ' or the disposal of the process.
            Try
                IO.File.Delete(NTFSFilename)
            Catch
            End Try
            Try
                IO.File.Delete(NTFSFilename & ".tmp")
            Catch
            End Try
            Process.Close()
            Process.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Kompletten Bitmapsource, nicht auf Bedienerinteraktion reagieren (z.B. ohne Farbmanagement etc)
    ''' </summary>
    ''' <value>Bild Zuweisen</value>
    ''' <returns>Geladenes Bild</returns>
    Public Property SourceImage() As Bitmap
        Get
            Return _SourceImage
        End Get
        Set(ByVal value As Bitmap)
            ' Unlike the Picture setter, this neither stops a running LoadProc nor changes
            ' _Picture, so the color profile applied is still the one of the current picture.
            _Dirty = False : Dirty = False
            tsbSaveAs.Enabled = True
            _SourceImage = value
            _SourceBitmap = New RenraRia.Picture.ColorProfile.CMS.CMSBitmapData(value)
            _SourcePixelFormat = _SourceBitmap.PixelFormat

            Select Case _SourcePixelFormat
                Case RenraRia.Picture.ColorProfile.CMS.CMSEnum.LCMSPixelFormat.CMYK_8 : Call _SourceBitmap.ConvertCMYK2RGB()
            End Select

            _WorkImage = _SourceBitmap.ClientData(Rectangle.Empty)
            _ViewImage = _WorkImage.Clone()
            applyColorProfile(_ViewImage)

            Image.BeginUpdate()
            _WorkFigure.Dimensions = New SizeF(value.Width, value.Height)
            _WorkFigure.Image = _ViewImage.toBitmap()
            Image.ValidateBounds()
            Image.Invalidate(New Rectangle(Point.Empty, Image.Size))
            Image.EndUpdate(True)
            Image.Refresh()

            Status.Text = _ViewImage.Width & RenraRia.Localization.Language.str_Aufloesung & _ViewImage.Height & RenraRia.Localization.Language.str_Pixel & _SourceBitmap.BitsPerPixel & RenraRia.Localization.Language.str_Farbtiefe
            AppFunctions.StatusLine().Update()

        End Set
    End Property

    Public Property SourceBitmapSource() As System.Windows.Media.Imaging.BitmapSource
        Get
            Return _SourceBitmapSource
        End Get
        Set(ByVal value As System.Windows.Media.Imaging.BitmapSource)
            ' Follows the same sequence as SourceImage, for a WPF source. The figure size is taken
            ' from PixelWidth and PixelHeight, so the image DPI does not affect it.
            _Dirty = False : Dirty = False
            tsbSaveAs.Enabled = True
            _SourceBitmapSource = value
            _SourceBitmap = New RenraRia.Picture.ColorProfile.CMS.CMSBitmapData(value)
            _SourcePixelFormat = _SourceBitmap.PixelFormat

            Select Case _SourcePixelFormat
                Case RenraRia.Picture.ColorProfile.CMS.CMSEnum.LCMSPixelFormat.CMYK_8 : Call _SourceBitmap.ConvertCMYK2RGB()
            End Select

            _WorkImage = _SourceBitmap.ClientData(Rectangle.Empty)
            _ViewImage = _WorkImage.Clone()
            applyColorProfile(_ViewImage)

            Image.BeginUpdate()
            _WorkFigure.Dimensions = New SizeF(value.PixelWidth, value.PixelHeight)
            _WorkFigure.Image = _ViewImage.toBitmap()
            Image.ValidateBounds()
            Image.Invalidate(New Rectangle(Point.Empty, Image.Size))
            Image.EndUpdate(True)
            Image.Refresh()

            Status.Text = _ViewImage.Width & RenraRia.Localization.Language.str_Aufloesung & _ViewImage.Height & RenraRia.Localization.Language.str_Pixel & _SourceBitmap.BitsPerPixel & RenraRia.Localization.Language.str_Farbtiefe
            AppFunctions.StatusLine().Update()
        End Set
    End Property

    ''' <summary>
    '''Zu Bearbeitendes und Angezeigtes Bild
    ''' </summary>
    ''' <returns>Bearbeitetes Bild</returns>
    Public ReadOnly Property DestImage As Bitmap
        Get
            ' Built from a clone of _SourceBitmap rather than _WorkImage, with the profile applied
            ' and the format recorded at load restored. A CMYK_8 picture, held as RGB while
            ' editing, comes out as CMYK_8 again.
            Dim bitmapData As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData = _SourceBitmap.Clone
            applyColorProfile(bitmapData) 'Color Profile
            If bitmapData.PixelFormat <> _SourcePixelFormat Then bitmapData.ConvertToPixelFormat(_SourcePixelFormat)
            Try
                Return bitmapData.toBitmap
            Finally
                bitmapData.Dispose()
            End Try

        End Get
    End Property

    Public Property Dirty() As Boolean
        Get
            Return _Dirty
        End Get
        Set(ByVal value As Boolean)
            ' Case True1 is the True branch. The label text is only touched, and its strip only
            ' repainted, when the marker actually changes.
            Const True1 As Boolean = True

            _Dirty = value
            Select Case value
                Case False
                    If Not String.IsNullOrEmpty(staDirty.Text) Then
                        staDirty.Text = ""
                        staDirty.GetCurrentParent.Invalidate(True)
                    End If

                Case True1
                    If String.IsNullOrEmpty(staDirty.Text) Then
                        staDirty.Text = RenraRia.Localization.Language.str_Geaendert
                        staDirty.GetCurrentParent.Invalidate(True)
                    End If
            End Select
        End Set
    End Property

#End Region

#Region "Geschützte Methoden"

    ''' <summary>
    ''' Aufrufen, dass sich das Bild verändert hat und erneuert werden soll
    ''' </summary>
    Protected Sub _DirtyBeenden()
        ' Only the first change after a reset marks the picture and raises Changed with
        ' _WorkImage. Later calls do nothing until Dirty is set back to False, as every source
        ' setter does.
        If _Dirty Then Exit Sub
        _Dirty = True
        staDirty.Text = RenraRia.Localization.Language.str_Geaendert
        staDirty.GetCurrentParent.Invalidate(True)
        RaiseEvent Changed(Me, _WorkImage)
    End Sub

    ''' <summary>
    ''' Liste der Arbeiten erweitern, den Text dazu nicht in Fußzeile
    ''' </summary>
    ''' <param name="Aktion">Aktion setzen</param>
    ''' <param name="Parameter">Parameter Setzen</param>
    Protected Sub _WorkListBoxAppend(ByVal Aktion As WorkType, ByVal Parameter As String)
        Dim Intern As Boolean

        Dim wlbi As New WorkListBoxItem
        wlbi.Action = Aktion
        wlbi.Parameter = Parameter
        lstWork.BeginUpdate()
        ' _Intern is set for the add and the check, so code reading it can see these as internal
        ' changes. The previous value is restored in the Finally, so a caller already running with
        ' _Intern set keeps that state.
        Intern = _Intern
        Try
            _Intern = True
            lstWork.Items.Add(wlbi)
            ' The new step is appended last and checked at once, so the next rebuild applies it
            ' after all earlier steps.
            lstWork.SetItemChecked(lstWork.Items.Count - 1, True)
        Finally
            lstWork.EndUpdate()
            _Intern = Intern
        End Try
    End Sub

    Protected Sub _AdjustBitmap(ByVal Bm As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData, ByVal Parameter As String)
        If String.IsNullOrEmpty(Parameter) Then Exit Sub
        ' Parameter is a comma list read with FormatProvider. Items 0 and 1 are integers, items 2
        ' to 5 are doubles, and items 6 and 7 are gamma values. Gamma is applied only when items 6
        ' and 7 differ as text, and AdjustBitmap receives items 2, 3, 5 and 4 in that order.
        Dim Values As String() = Parameter.Split(","c)
        ' Each call has its own Try, so a bad gamma part is logged and the adjustment still runs.
        ' A list with fewer than eight items throws on index 6, which is only logged.
        Try
            If Values(6) <> Values(7) Then
                RenraRia.Picture.ColorProfile.CMS.AdjustGamma(Bm, Integer.Parse(Values(0), FormatProvider), Double.Parse(Values(6), FormatProvider), Double.Parse(Values(7), FormatProvider), False, Nothing, False)
            End If
        Catch ex As Exception
            AppFunctions.ProtokollAppendText(Parameter & RenraRia.Localization.Language.str_Pixel & ex.Message)
        End Try

        Try
            RenraRia.Picture.ColorProfile.CMS.AdjustBitmap(Bm, Double.Parse(Values(2), FormatProvider), Double.Parse(Values(3), FormatProvider), Double.Parse(Values(5), FormatProvider), Double.Parse(Values(4), FormatProvider), _
            Integer.Parse(Values(0), FormatProvider), Integer.Parse(Values(1), FormatProvider))
        Catch ex As Exception
            AppFunctions.ProtokollAppendText(Parameter & RenraRia.Localization.Language.str_Pixel & ex.Message)
        End Try
    End Sub

    Protected Sub _CropIt(ByRef Bm As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData, ByVal Parameter As String)
        Dim BmCrop As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData
        If String.IsNullOrEmpty(Parameter) Then Exit Sub

        ' Parentheses, commas and x all act as separators, and empty parts are dropped. For
        ' example, "(10,20)(300x200)" gives a rectangle at 10,20 that is 300 by 200.
        Dim Values As String() = Parameter.Split("(),x".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        Try
            BmCrop = Bm.ClientData(New Rectangle(CInt(Values(0)), CInt(Values(1)), CInt(Values(2)), CInt(Values(3))))
            ' Bm is ByRef, so the caller's variable receives the cropped bitmap. The old one is
            ' disposed only after the crop succeeded; on failure, Bm stays unchanged and the error
            ' is logged.
            Bm.Dispose()
            Bm = BmCrop
        Catch ex As Exception
            AppFunctions.ProtokollAppendText(Parameter & RenraRia.Localization.Language.str_Pixel & ex.Message)
        End Try
    End Sub


#End Region

''' <summary>
    ''' Baut das Arbeitsbild neu aus dem Quellbild: die angehakten Schritte der Arbeitsliste werden der
    ''' Reihe nach angewandt (Farbe, Ausschnitt, Filter); Index/NewValue ist die Änderung, die gerade
    ''' an einem Haken geschieht (Index -1: keine).
    ''' </summary>
    Private Sub RebuildWork(ByVal Index As Integer, ByVal NewValue As CheckState)
        If _SourceBitmap Is Nothing Then Exit Sub
        ' Every rebuild starts again from _SourceBitmap, so unchecking a step removes its effect.
        ' Checked steps run in list order, so every step after a crop works only on the cut area.
        Dim Work As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData = _SourceBitmap.ClientData(Rectangle.Empty)
        For i As Integer = 0 To lstWork.Items.Count - 1
            ' For the item at Index, the check state comes from NewValue, because the caller is
            ' changing that box and the list may not report the new state yet. An Index of -1
            ' matches no item.
            Dim Active As Boolean = If(i = Index, NewValue = CheckState.Checked, lstWork.GetItemChecked(i))
            If Not Active Then Continue For
            Dim Item As WorkListBoxItem = CType(lstWork.Items(i), WorkListBoxItem)
            Select Case Item.Action
                Case WorkType.ColorAdjustment : _AdjustBitmap(Work, Item.Parameter)
                Case WorkType.Crop : _CropIt(Work, Item.Parameter)
                Case WorkType.FilterMatrix : FilterBild(Work, Item.Parameter)
            End Select
        Next
        ' The previous work and view images are disposed before being replaced. The figure size
        ' follows _WorkImage, so a crop changes it.
        If _WorkImage IsNot Nothing Then _WorkImage.Dispose()
        _WorkImage = Work
        If _ViewImage IsNot Nothing Then _ViewImage.Dispose()
        _ViewImage = _WorkImage.Clone()
        applyColorProfile(_ViewImage)
        Image.BeginUpdate()
        _WorkFigure.Dimensions = New SizeF(_WorkImage.Width, _WorkImage.Height)
        _WorkFigure.Image = _ViewImage.toBitmap()
        _WorkFigure.CropImage = Nothing
        Image.ValidateBounds()
        Image.EndUpdate(True)
        Image.Invalidate()
        ' Marks the picture as changed. Changed is raised only if the picture was not already
        ' marked.
        _DirtyBeenden()
    End Sub

    ''' <summary>
    ''' Nach einem Filter: das Bild gilt als geändert.
    ''' </summary>
    Private Sub RebuildImage()
        _DirtyBeenden()
    End Sub

    ''' <summary>
    ''' Wendet das eingebettete Farbprofil des Bildes auf die Anzeige an (ohne Profil bleibt sie, wie sie ist).
    ''' </summary>
    Private Sub applyColorProfile(ByVal Bm As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData)
        ' Works in place on Bm. It does nothing without a bitmap, a picture or an embedded ICC
        ' profile, and a failed profile conversion is only logged.
        If Bm Is Nothing OrElse _Picture Is Nothing OrElse Not _Picture.HasICC() Then Exit Sub
        Try
            RenraRia.Picture.ColorProfile.CMS.ApplyICCProfile(Bm, _Picture.ICCObject)
        Catch ex As Exception
            AppFunctions.ProtokollAppendText(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Schaltflächen nach dem Stand des Dialogs.
    ''' </summary>
    Private Sub UpdateControlStates()
        ' Save As needs a loaded picture, and clearing the work list needs at least one step.
        tsbSaveAs.Enabled = _Picture IsNot Nothing
        btnDeleteWorkList.Enabled = lstWork.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Texte außerhalb der Sprachdateien: ohne Übersetzungstabelle bleibt der Text, wie er ist.
    ''' </summary>
    Private NotInheritable Class Internationalization
        Public Shared Function Translate(ByVal Text As String) As String
            Return Text
        End Function
    End Class

#Region "component Visuell"

#End Region

End Class
