Imports System.Runtime.CompilerServices
Imports RenraRia.Picture
Imports RenraRia.File
Imports RenraRia.Types
Imports RenraRia.Localization

Partial Public Class dlgFileProperties
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    Partial Private Class DetailReader
        ''' <summary>
        ''' Each property here is a list that grows by one entry per file when its branch runs;
        ''' picture entries depend on which EXIF pages exist, so list lengths can differ between
        ''' properties.
        ''' </summary>
        Private _DetailProperties As New _ManagedProperties
        Private WithEvents _Form As Form
        Private _Items As List(Of _ItemInfo)
        Private _Grid As WPSectionGrid
        ''' <summary>
        ''' Checked only at the top of each loop pass, so a stop takes effect between files, never
        ''' in the middle of one.
        ''' </summary>
        Private _Stop As Boolean = False

        ''' <summary>
        ''' Keeps the caller's list instance itself, so items added to it before Start runs are
        ''' still read.
        ''' </summary>
        Public Sub New(ByVal Form As Form, ByVal Grid As WPSectionGrid, ByVal Files As List(Of _ItemInfo))
            _Form = Form
            _Items = Files
            _Grid = Grid
        End Sub

        ''' <summary>
        ''' Collects metadata for every item into _DetailProperties, then hands the filling of the
        ''' grid to FillDetailGrid through the form's Invoke at the end.
        ''' </summary>
        Public Sub Start()
            ' With no items nothing is read and FillDetailGrid is never invoked.
            If _Items.Count = 0 Then Return
            For a As Integer = 0 To _Items.Count - 1
                ' On stop the wait cursor is cleared and both references are dropped, and the
                ' method exits without calling FillDetailGrid.
                If _Stop = True Then
                    _Form.UseWaitCursor = False
                    _Form = Nothing
                    _DetailProperties = Nothing
                    Exit Sub
                End If
                With _DetailProperties
                    ' Only files passing the picture test get EXIF, IPTC and image data; all
                    ' others receive only the file-system values further down.
                    If Picture.TestFileType(_Items(a).Info.DisplayName) = True Then
                        ' The Using block disposes the Picture after this file's values are read,
                        ' so nothing taken from p may be used after End Using.
                        Using p As New Picture(_Items(a).Info, True, False)
                            Dim UNIExifObject = p.UNIExifObject()
                            Dim IPTCObject As New IPTC(p.IPTCObject)
                            Dim Exif_Page_0 As UNI_IFD = Nothing
                            Dim Exif_Exif_Page As UNI_IFD = Nothing
                            Dim E_P0 As Boolean = False
                            Dim E_P As Boolean = False
                            Dim I_P As Boolean = False

                            ' Überprüfe die benötigen Tags
                            If UNIExifObject IsNot Nothing Then
                                ' E_P0 marks the main page (page 0) and E_P the EXIF
                                ' sub-directory; every tag read below is guarded by one of these
                                ' flags.
                                Exif_Page_0 = UNIExifObject.Page(0)
                                If Exif_Page_0 IsNot Nothing Then E_P0 = True
                                Exif_Exif_Page = UNIExifObject.ExifIFD
                                If Exif_Exif_Page IsNot Nothing Then E_P = True
                            End If
                            ' IPTC keywords are read only when the IPTC block holds at least one
                            ' entry.
                            If IPTCObject.Count() > 0 Then I_P = True

                            If E_P0 = True Then
                                ' Titel, Thema, Bewertung, Zusammenfassung
                                _DetailProperties.Title.Add(TagValueText(Exif_Page_0.TagValue(ExifTag.ImageDescription)))
                                _DetailProperties.Theme.Add(TagValueText(Exif_Page_0.TagValue(ExifTag.ImageDescription)))
                                _DetailProperties.Rating.Add(TagValueInteger(Exif_Page_0.TagValue(ExifTag.Rating)))
                            End If

                            If I_P = True Then
                                ' IPTCObjekt vorhanden, Abrufen der Stichworte
                                Dim Keywords = IPTCObject.Tag(IPTCRecord.Application, 25)
                                ' Each dataset-25 entry of the application record becomes its own
                                ' KeyWords entry, so one file can add several.
                                If Keywords.Length > 0 Then
                                    For b As Integer = 0 To Keywords.GetUpperBound(0)
                                        _DetailProperties.KeyWords.Add(DirectCast(Keywords(b).Value, Binary).getASCIIZ(0, 0))
                                    Next
                                End If
                            End If
                            ' Objektkomment
                            _DetailProperties.Comment.Add(p(CommentType.UserComment))
                            If E_P = True Then
                                ' Autorenname
                                _DetailProperties.Author.Add(TagValueText(Exif_Page_0.TagValue(ExifTag.Artist)))
                                ' Erstellungsdatum des Objekts abrufen
                                Try
                                    ' If the date text cannot be converted the exception is
                                    ' swallowed and this file adds no CreationDate entry at all.
                                    _DetailProperties.CreationDate.Add(Picture.ConvertExifDateTimeToDate(TagValueText(Exif_Exif_Page.TagValue(ExifTag.DateTimeOriginal))))
                                Catch
                                End Try
                            End If
                            If E_P0 = True Then
                                ' Name der Erstellungssoftware / OS
                                _DetailProperties.Software.Add(TagValueText(Exif_Page_0.TagValue(ExifTag.Software)))
                                ' Objekt Copyright
                                Dim cp As String = Exif_Page_0.TagValue(ExifTag.Copyright)
                                If String.IsNullOrEmpty(cp) = True Then
                                    _DetailProperties.Copyright.Add(Nothing)
                                Else
                                    ' Trailing and leading NUL characters and spaces are trimmed
                                    ' before a character replacement is applied to the text.
                                    _DetailProperties.Copyright.Add(cp.Trim(Chr(00), " ").Replace(qi.gdo(ChrW(1)), qi.gdo("9ġ")))
                                End If
                            End If
                            If E_P = True Then
                                ' ID / GUID
                                _DetailProperties.ID.Add(TagValueText(Exif_Exif_Page.TagValue(ExifTag.ImageUniqueID)))
                            End If
                            ' Größe abrufen
                            _DetailProperties.Dimension.Add(p.Width.ToString & qi.gdo("#źȡ") & p.Height.ToString)
                            ' Breite & Höhe
                            _DetailProperties.Width.Add(p.Width)
                            ' Width and Heigth take raw integers, alongside the combined text
                            ' added to Dimension.
                            _DetailProperties.Heigth.Add(p.Height)
                            ' Auflösung & Resolution Unit
                            Try
                                ' CType from Double to Int32 rounds to the nearest even number on
                                ' a tie, so 72.5 gives 72 and 300.0 gives 300; any failure, such
                                ' as a missing DPI, stores 0.
                                _DetailProperties.XResolution.Add(CType(p.DPI.XResolution.ToDouble, Int32))
                            Catch
                                _DetailProperties.XResolution.Add(0)
                            End Try

                            Try
                                _DetailProperties.YResolution.Add(CType(p.DPI.YResolution.ToDouble, Int32))
                            Catch
                                _DetailProperties.YResolution.Add(0)
                            End Try
                            ' Die Tiefe des RGB Bild ist immer 3 Bytes also 24 Bit pro Pixel
                            If TypeOf p.SourceClass Is JPEG OrElse TypeOf p.SourceClass Is FastJPEG Then
                                ' JPEG sources are given a fixed depth of 24 without reading any
                                ' tag.
                                _DetailProperties.Depth.Add(24)
                            ElseIf TypeOf p.SourceClass Is Tiff OrElse TypeOf p.SourceClass Is FastTIFF Then
                                ' Abrufen der Farbtiefe. Aufgrund der Zuordnung der
                                ' Datentypen, wir hier probiert ob ein Byte oder ein Array vorliegt.
                                If E_P0 Then
                                    ' For TIFF the depth is the sum of all BitsPerSample values,
                                    ' looked up on page 0 first and then in sub-directories.
                                    Dim val As System.Array
                                    Try
                                        ' A missing tag yields Nothing without an exception, which
                                        ' sends the code into the sub-directory search below.
                                        val = DirectCast(Exif_Page_0.TagValue(ExifTag.BitsPerSample), Array)
                                    Catch
                                        Dim bp(0) As UInt16
                                        ' A scalar value makes the Array cast throw, so it is
                                        ' wrapped in a one-element array and summed like the
                                        ' others.
                                        bp(0) = DirectCast(Exif_Page_0.TagValue(ExifTag.BitsPerSample), UInt16)
                                        val = bp
                                    End Try

                                    ' The sub-directory search runs only when page 0 has no value
                                    ' and a SubIFDS tag exists; otherwise Depth gets 0.
                                    If val Is Nothing Then
                                        If Exif_Page_0.TagExists(ExifTag.SubIFDS) = True Then
                                            Dim flag As Boolean = True
                                            ' Because flag is True, each comparison is just a type
                                            ' test, choosing the FastIFD or the IFD access path;
                                            ' if neither matches, val stays Nothing and Depth gets
                                            ' 0.
                                            If flag = TypeOf Exif_Page_0 Is FastIFD Then
                                                Dim di = DirectCast(Exif_Page_0, FastIFD)
                                                Dim st = di.Tag(ExifTag.SubIFDS)
                                                Dim do_ As FastIFD = Nothing
                                                ' Unterverzeichnis absuchen.
                                                If st.Length > 0 Then
                                                    ' Takes the first directory from the SubIFDS value
                                                    ' and reads its BitsPerSample.
                                                    do_ = di.Value(ExifTag.SubIFDS, True, -1)(0)
                                                    Try
                                                        val = DirectCast(do_.Value(ExifTag.BitsPerSample), Array)
                                                    Catch
                                                        ' Same scalar fallback as on page 0, but converted
                                                        ' with CInt.
                                                        Dim bp(0) As Integer
                                                        bp(0) = CInt(do_.Value(ExifTag.BitsPerSample))
                                                        val = bp
                                                    End Try
                                                End If
                                                ' If the first sub-directory had nothing, the Child
                                                ' chain is walked until a directory returns a value
                                                ' or the chain ends.
                                                If val Is Nothing Then
                                                    do_ = di.Child
                                                    Do
                                                        If do_ Is Nothing Then Exit Do
                                                        val = DirectCast(do_.Value(ExifTag.BitsPerSample), Array)
                                                        If val IsNot Nothing Then Exit Do
                                                        do_ = do_.Child
                                                    Loop
                                                End If
                                                di = Nothing
                                            ElseIf flag = TypeOf Exif_Page_0 Is IFD Then
                                                ' Plain IFD path: the SubIFDS tag object gives
                                                ' either one IFD or an array of them.
                                                Dim di = DirectCast(Exif_Page_0, IFD)
                                                Dim ifdt = di.Tag(ExifTag.SubIFDS)
                                                Dim do_ As IFD = Nothing
                                                ' Unterverzeichnis absuchen.
                                                If ifdt IsNot Nothing Then
                                                    Dim l As UInt32 = ifdt.Length
                                                    ' With a length of 1 the value is a single IFD;
                                                    ' otherwise it is an array and its first element is
                                                    ' used.
                                                    If l = 1 Then
                                                        do_ = DirectCast(ifdt.Value, IFD)
                                                    Else
                                                        do_ = DirectCast(ifdt.Value, IFD())(0)
                                                    End If
                                                    ' ifdt is reused for the BitsPerSample tag, so a
                                                    ' Nothing here also triggers the Child walk below.
                                                    ifdt = do_.Tag(ExifTag.BitsPerSample)
                                                    If ifdt IsNot Nothing Then val = DirectCast(ifdt.Value, Array)
                                                End If
                                                ' This also covers a SubIFDS tag object that was not
                                                ' returned at all, in which case the search starts
                                                ' from the Child chain.
                                                If ifdt Is Nothing Then
                                                    do_ = di.Child
                                                    Do
                                                        If do_ Is Nothing Then Exit Do
                                                        ifdt = do_.Tag(ExifTag.BitsPerSample)
                                                        If ifdt Is Nothing Then
                                                            do_ = do_.Child
                                                        Else
                                                            val = DirectCast(ifdt.Value, Array)
                                                            Exit Do
                                                        End If
                                                    Loop
                                                End If
                                                di = Nothing
                                            End If
                                            If val Is Nothing = False Then
                                                ' Teste auf Array
                                                ' Wenn das Array länger als 1 ist, 
                                                ' dann liegt ein RGBA Bild vor.

                                                Dim BitsPerPixel As Integer = 0
                                                ' Example: {8, 8, 8} gives 24, {8, 8, 8, 8} gives
                                                ' 32, and a single {16} gives 16.
                                                For n As Integer = 0 To val.GetUpperBound(0)
                                                    ' Farbtiefe abrufen
                                                    BitsPerPixel += CInt(val.GetValue(n))
                                                Next
                                                _DetailProperties.Depth.Add(BitsPerPixel)
                                            Else
                                                ' A sub-directory search that found nothing records
                                                ' 0 as the depth.
                                                _DetailProperties.Depth.Add(0)
                                            End If
                                        Else
                                            ' No SubIFDS tag on page 0 also records 0.
                                            _DetailProperties.Depth.Add(0)
                                        End If
                                    Else
                                        ' Wenn das Array länger als 1 ist, 
                                        ' dann liegt ein RGBA Bild vor.
                                        Dim BitsPerPixel As Integer = 0
                                        ' Same summing as the sub-directory case, applied to the
                                        ' value found on page 0.
                                        For n As Integer = 0 To val.GetUpperBound(0)
                                            ' Farbtiefe abrufen
                                            BitsPerPixel += CInt(val.GetValue(n))
                                        Next
                                        _DetailProperties.Depth.Add(BitsPerPixel)
                                    End If
                                End If
                            End If
                            ' Enum ToString gives the member name, or the number for an undefined
                            ' code; any failure is swallowed and no Compression entry is added.
                            Try
                                If E_P0 = True Then
                                    ' Komprimierung
                                    _DetailProperties.Compression.Add(DirectCast(Exif_Page_0.TagValue(ExifTag.Compression), TIFF_Compression).ToString)
                                End If
                            Catch
                            End Try
                            Try
                                ' If DPI or its unit cannot be read, a fixed fallback text is
                                ' stored so the list still gets an entry.
                                _DetailProperties.ResolutionUnit.Add(p.DPI.Unit.ToString)
                            Catch
                                _DetailProperties.ResolutionUnit.Add(qi.gdo(""))
                            End Try
                            If E_P = True Then
                                ' Farbraum
                                Dim i As Integer = Exif_Exif_Page.TagValue(ExifTag.ColorSpace)
                                ' Only codes 1, 2 and 65535 are handled; any other code adds no
                                ' ColorSpace entry.
                                Select Case i
                                    Case 1
                                        _DetailProperties.ColorSpace.Add(qi.gdo("wőɅ̓"))
                                    Case 2
                                        _DetailProperties.ColorSpace.Add(qi.gdo(ChrW(352) & ChrW(517)))
                                    ' For this code the interoperability index string decides the
                                    ' color space, through the same two texts used for codes 1 and
                                    ' 2.
                                    Case 65535
                                        ' Ist der Farbraum Unkalibriert muss es tiefergehend abgefragt werden.
                                        ' Kamerahersteller geben häufig den Farbraum im Hersteller InterOperabilityPack weiter. 
                                        If E_P = True Then
                                            ' Dient der Initilaisierung der Schleife
                                            Dim Colorspace As String = qi.gdo(ChrW(353))
                                            ' Colorspace starts non-null so that a failed lookup
                                            ' leaves a value that matches neither case below.
                                            Dim flag As Boolean = True
                                            If flag = TypeOf Exif_Exif_Page Is FastIFD Then
                                                Dim di = DirectCast(Exif_Exif_Page, FastIFD)
                                                ' FastIFD path: reads the interoperability index
                                                ' from the first interoperability sub-directory, if
                                                ' there is one.
                                                Dim Cs_Fast As FastIFD() = di.Value(ExifTag.InteroperabilityOffset, True, -1)
                                                If Cs_Fast Is Nothing = False Then
                                                    If Cs_Fast.Length > 0 Then Colorspace = CStr(Cs_Fast(0).Value(ExifTag.InteroperabilityIndex))
                                                End If
                                                di = Nothing
                                            ElseIf flag = TypeOf Exif_Exif_Page Is IFD Then
                                                ' The IFD path fetches the interoperability
                                                ' directory from the whole object cast to Tiff
                                                ' rather than from the EXIF page.
                                                Dim di = DirectCast(UNIExifObject, Tiff).GetIFDByDef(IFDPos.IOPIFD)
                                                Dim Cs_IFD = di.Tag(ExifTag.InteroperabilityIndex)
                                                If Cs_IFD Is Nothing = False Then
                                                    Colorspace = CStr(Cs_IFD.Value)
                                                End If
                                            End If
                                            ' A string that matches neither case adds nothing;
                                            ' only a null or empty string adds the fallback text.
                                            If String.IsNullOrEmpty(Colorspace) = False Then
                                                Select Case Colorspace
                                                    Case qi.gdo("QĻȹ")
                                                        _DetailProperties.ColorSpace.Add(qi.gdo("wőɅ̓"))
                                                        Exit Select
                                                    Case qi.gdo("QĲȲ")
                                                        _DetailProperties.ColorSpace.Add(qi.gdo(ChrW(352) & ChrW(517)))
                                                        Exit Select
                                                End Select
                                            Else
                                                _DetailProperties.ColorSpace.Add(qi.gdo(""))
                                            End If
                                        End If

                                End Select
                            End If

                            ' Make and model are read from page 0, not from the EXIF
                            ' sub-directory.
                            If E_P0 = True Then
                                ' Hersteller & Kameramodell
                                _DetailProperties.Manufactor.Add(TagValueText(Exif_Page_0.TagValue(ExifTag.Make)))
                                _DetailProperties.Model.Add(TagValueText(Exif_Page_0.TagValue(ExifTag.Model)))
                            End If

                            ' All camera-setting values below need the EXIF sub-directory.
                            If E_P = True Then
                                ' f-Nummer
                                _DetailProperties.FNumber.Add(TagValueDouble(Exif_Exif_Page.TagValue(ExifTag.FNumber)))

                                ' Belichtungszeit
                                _DetailProperties.ExposureTime.Add(CType(Exif_Exif_Page.TagValue(ExifTag.ExposureTime), Bruch))

                                ' ISO und ISO-Range
                                Dim ISO As Object = Exif_Exif_Page.TagValue(ExifTag.ISOSpeedRatings)
                                ' ISO falls back from ISOSpeedRatings to ISOSpeed to
                                ' RecommendedExposureIndex, and ISORange records which of the two
                                ' source texts applies.
                                If ISO Is Nothing Then
                                    ISO = Exif_Exif_Page.TagValue(ExifTag.ISOSpeed)
                                    If ISO Is Nothing Then
                                        ISO = Exif_Exif_Page.TagValue(ExifTag.RecommendedExposureIndex)
                                        If ISO Is Nothing Then
                                            ' When none of the three tags exists, ISO gets no
                                            ' entry while ISORange gets Nothing, so the two lists
                                            ' can differ in length.
                                            _DetailProperties.ISORange.Add(Nothing)
                                        Else
                                            _DetailProperties.ISO.Add(TagValueInteger(ISO))
                                            _DetailProperties.ISORange.Add(qi.gdo("QŇɈ"))
                                        End If
                                    Else
                                        _DetailProperties.ISO.Add(TagValueInteger(ISO))
                                        _DetailProperties.ISORange.Add(qi.gdo("JőɎ"))
                                    End If
                                Else
                                    _DetailProperties.ISO.Add(TagValueInteger(ISO))
                                    _DetailProperties.ISORange.Add(qi.gdo("JőɎ"))
                                End If

                                ' Belichtungskorrektur
                                _DetailProperties.ExposureBiasValue.Add(TagValueDouble(Exif_Exif_Page.TagValue(ExifTag.ExposureBiasValue)))

                                ' Brennweite
                                _DetailProperties.FocalLength.Add(TagValueDouble(Exif_Exif_Page.TagValue(ExifTag.FocalLength)))

                                ' max. Blende
                                _DetailProperties.MaxApertureValue.Add(TagValueDouble(Exif_Exif_Page.TagValue(ExifTag.MaxApertureValue)))

                                ' Belichtungsmesser
                                Dim i As Integer = TagValueInteger(Exif_Exif_Page.TagValue(ExifTag.MeteringMode))
                                ' Metering codes 0 to 6 and 255 map to localized texts from
                                ' Picture's resources.
                                Select Case i
                                    Case 0
                                        _DetailProperties.MeteringMode.Add(Picture.ResourceString(Picture.ResourceIndex.MeteringModeUnknown))
                                    Case 1
                                        _DetailProperties.MeteringMode.Add(Picture.ResourceString(Picture.ResourceIndex.MeteringModeAverage))
                                    Case 2
                                        _DetailProperties.MeteringMode.Add(Picture.ResourceString(Picture.ResourceIndex.MeteringModeCenterWeightedAverage))
                                    Case 3
                                        _DetailProperties.MeteringMode.Add(Picture.ResourceString(Picture.ResourceIndex.MeteringModeSpot))
                                    Case 4
                                        _DetailProperties.MeteringMode.Add(Picture.ResourceString(Picture.ResourceIndex.MeteringModeMultiSpot))
                                    Case 5
                                        _DetailProperties.MeteringMode.Add(Picture.ResourceString(Picture.ResourceIndex.MeteringModePattern))
                                    Case 6
                                        _DetailProperties.MeteringMode.Add(Picture.ResourceString(Picture.ResourceIndex.MeteringModePartial))
                                    Case 255
                                        _DetailProperties.MeteringMode.Add(Picture.ResourceString(Picture.ResourceIndex.MeteringModeOther))
                                    ' Unlisted codes still add an entry, Nothing, so the list
                                    ' keeps one entry per file with an EXIF page.
                                    Case Else
                                        _DetailProperties.MeteringMode.Add(Nothing)
                                End Select

                                ' Entfernung
                                Dim Sd As Bruch = Exif_Exif_Page.TagValue(ExifTag.SubjectDistance)
                                Dim flag As Boolean = True
                                ' Since flag is True this is an If/ElseIf chain on the fraction:
                                ' missing gives 0.0, a maximal denominator gives -1.0, and
                                ' anything else gives its value, for example 350/100 giving 3.5.
                                If flag = (Sd Is Nothing) Then
                                    _DetailProperties.SubjectDistance.Add(0.0)
                                ElseIf flag = Sd.IsDenominatorMax() Then
                                    _DetailProperties.SubjectDistance.Add(-1.0)
                                Else
                                    _DetailProperties.SubjectDistance.Add(Sd.ToDouble)
                                End If

                                ' Blitztechnik
                                If Exif_Exif_Page.TagExists(ExifTag.Flash) Then
                                    ' The flash bits are converted to text only when the tag
                                    ' exists; otherwise a fixed fallback text is stored.
                                    _DetailProperties.FlashMode.Add(Picture.ConvertFlashToString(TagValueInteger(Exif_Exif_Page.TagValue(ExifTag.Flash))))
                                Else
                                    _DetailProperties.FlashMode.Add(qi.gdo(""))
                                End If

                                ' Blitzenergie
                                If Exif_Exif_Page.TagExists(ExifTag.FlashEnergy) Then
                                    ' Flash energy is stored as text, with a fixed fallback when
                                    ' the tag is missing.
                                    _DetailProperties.FlashEnergie.Add(CStr(TagValueDouble(Exif_Exif_Page.TagValue(ExifTag.FlashEnergy))))
                                Else
                                    _DetailProperties.FlashEnergie.Add(qi.gdo(""))
                                End If

                                ' Brennweite umgerechnet
                                _DetailProperties.FocalLengthAt35mmFilm.Add(TagValueInteger(Exif_Exif_Page.TagValue(ExifTag.FocalLengthIn35mmFilm)))
                            End If

                            ' Lens make and model come from the EXIF sub-directory.
                            If E_P = True Then
                                ' Objektiv Hersteller, Model
                                _DetailProperties.LensManufactor.Add(TagValueText(Exif_Exif_Page.TagValue(ExifTag.LensMake)))
                                _DetailProperties.LensModel.Add(TagValueText(Exif_Exif_Page.TagValue(ExifTag.LensModel)))
                            End If

                            ' These settings are stored as their raw tag numbers, except
                            ' WhiteBalance (text), DigitalZoom (Double) and ExifVersion (formatted
                            ' by Picture.Version).
                            If E_P = True Then
                                ' Kameraseriennummer
                                _DetailProperties.CameraSerialNumber.Add(TagValueText(Exif_Exif_Page.TagValue(ExifTag.BodySerialNumber)))
                                ' Kontrast
                                _DetailProperties.Contrast.Add(TagValueInteger(Exif_Exif_Page.TagValue(ExifTag.Contrast)))
                                ' Helligkeit
                                _DetailProperties.Light.Add(TagValueInteger(Exif_Exif_Page.TagValue(ExifTag.BrightnessValue)))
                                ' Lichtquelle
                                _DetailProperties.LightSource.Add(TagValueInteger(Exif_Exif_Page.TagValue(ExifTag.LightSource)))
                                ' Belichtungssystem
                                _DetailProperties.ExposureProgramm.Add(TagValueInteger(Exif_Exif_Page.TagValue(ExifTag.ExposureProgram)))
                                ' Farbsättigung
                                _DetailProperties.Saturation.Add(TagValueInteger(Exif_Exif_Page.TagValue(ExifTag.Saturation)))
                                ' Scharfzeichnung
                                _DetailProperties.Sharpness.Add(TagValueInteger(Exif_Exif_Page.TagValue(ExifTag.Sharpness)))
                                ' Weißabgleich
                                _DetailProperties.WhiteBalance.Add(TagValueText(Exif_Exif_Page.TagValue(ExifTag.WhiteBalance)))
                                ' Digitaler Zoom
                                _DetailProperties.DigitalZoom.Add(TagValueDouble(Exif_Exif_Page.TagValue(ExifTag.DigitalZoomRatio)))
                                ' Exifverssion
                                _DetailProperties.ExifVersion.Add(Picture.Version(Exif_Exif_Page.TagValue(ExifTag.ExifVersion)))

                            End If
                        End Using
                    End If

                    ' Dateiname und Erweiterung der Datei abrufen
                    Dim File As FileInfo = _Items(a).Info
                    ' From here every item, picture or not, adds file name, type, path, dates and
                    ' attributes, while FileSize is a running total, for example 1,000 and 2,500
                    ' bytes giving 3,500.
                    _DetailProperties.FileName.Add(_Items(a).Info.DisplayName)

                    ' Dateityp ermitteln
                    Dim ext As String = File.Extension
                    ' This test uses the extension, while the metadata block above tested the
                    ' display name.
                    If Picture.TestFileType(ext) = True Then
                        ' Extension includes the leading dot, so ".jpg" becomes "jpg" before the
                        ' localized label at index 11 (index 12 when the test fails) is appended.
                        _DetailProperties.FileType.Add(ext.Substring(1) & qi.gdo(ChrW(44)) & _Resources(11))
                    Else
                        _DetailProperties.FileType.Add(ext.Substring(1) & qi.gdo(ChrW(44)) & _Resources(12))
                    End If

                    ' aktuellen Pfad der Datei abrufen
                    _DetailProperties.FilePath.Add(File.DirectoryName)

                    ' Erstellungsdatum abrufen
                    _DetailProperties.FileCreationDate.Add(File.CreationTime)

                    ' letztes Änderungsdatum abrufen
                    _DetailProperties.FileChangeDate.Add(File.LastWriteTime)

                    ' Dateiattribute abrufen
                    _DetailProperties.FileAttributes.Add(File.Attributes)

                    ' Dateiegröße abrufen
                    _DetailProperties.FileSize += File.Length

                End With
            Next

            ' Aufruf der Funktion, welches die Werte in die Liste eintragen wird
            _Form.Invoke(New MethodInvoker(AddressOf FillDetailGrid))
        End Sub
    End Class
End Class
