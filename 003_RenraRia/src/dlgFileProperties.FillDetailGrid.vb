Imports Accord.Imaging
Imports Microsoft.Win32
Imports System.IO
Imports RenraRia.Classes
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.Controls.Grid
Imports RenraRia.Grid
Imports RenraRia.Localization
Imports RenraRia.Structures
Imports wplib = RenraRia.Localization.Language
Imports RenraRia.Dialog.Routinen.Graphics
Imports RenraRia

Partial Public Class dlgFileProperties
  Inherits System.Windows.Forms.Form
  Implements ILocalizationResource

  Partial Private Class DetailReader

#Region " Private Methods "

    ''' <summary>
    ''' Fills the details grid with six coloured sections: general, document, image, photo, extras
    ''' and file. Each row is a localized label from _Resources next to the matching
    ''' _DetailProperties entry. Most values use their Display text. For Contrast, ExposureProgramm,
    ''' Saturation and Sharpness, a value shared by every item is looked up in a comma-separated
    ''' resource list. A shared LightSource value is mapped through a Select Case to a Picture
    ''' resource string. If a lookup throws, the row falls back to Display. Layout is suspended
    ''' while rows are added. Row heights are fitted afterwards. The Finally block always resumes
    ''' layout, clears the wait cursor on _Form and drops the _Form reference.
    ''' </summary>
    Private Sub FillDetailGrid()

      Try

        ' Layout stays suspended while every section and row is rebuilt, so the grid lays out once
        ' in the Finally block instead of after each Add.
        _Grid.SuspendLayout()
        ' Clearing first means repeated calls rebuild the grid instead of appending duplicate
        ' sections.
        _Grid.Sections.Clear()

        Dim r As New DataGridViewRow
        Dim s As Section
        Dim sr As SectionRow

        s = _Grid.Sections.Add("", (_Resources(13))) ' Allgemein
        sr = s.HeaderRow
        sr.ForeColor = Color.White : sr.BackColor = Color.ForestGreen : sr.Text3D = Text3DDirection.UpperLeft
        With s.Rows
          .Add({_Resources(15), _DetailProperties.Title.Display}) ' Titel
          .Add({_Resources(16), _DetailProperties.Theme.Display}) ' Thema
          ' A mixed rating cannot be a single star value, so the row is built by hand. Add with a
          ' string array only makes text cells, while this row needs a RatingCell (5, False,
          ' yellow) as its second cell.
          If _DetailProperties.Rating.DifferentValues Then
            r = New DataGridViewRow : r.Cells.Add(New DataGridViewTextBoxCell With {.Value = _Resources(14)}) : r.Cells.Add(New RatingCell(5, False, Color.Yellow) With {.Value = _DetailProperties.Rating.Value})
            .Add(r)
          Else
            ' When all items agree, the rating is shown as plain Display text.
            .Add({_Resources(14), _DetailProperties.Rating.Display}) ' Bewertung
          End If
          .Add({_Resources(17), _DetailProperties.KeyWords.Display}) ' Stichwörter
          .Add({_Resources(18), _DetailProperties.Comment.Display}) ' Kommentar
        End With

        s = _Grid.Sections.Add("Orga", _Resources(19)) ' Dokument
        sr = s.HeaderRow
        sr.ForeColor = Color.White : sr.BackColor = Color.DeepSkyBlue : sr.Text3D = Text3DDirection.UpperLeft
        With s.Rows
          .Add({_Resources(20), _DetailProperties.Author.Display}) ' Autor
          .Add({_Resources(21), _DetailProperties.CreationDate.Display}) ' Erstellungsdatum
          .Add({_Resources(22), _DetailProperties.Software.Display}).ReadOnly = True ' Erstellt mit
          .Add({_Resources(23), _DetailProperties.Copyright.Display}) ' Copyright
        End With

        s = _Grid.Sections.Add("", _Resources(11)) ' Bild
        sr = s.HeaderRow
        sr.BackColor = Color.White : sr.ForeColor = Color.Black : sr.Text3D = Text3DDirection.LowerRight
        With s.Rows
          ' Every row in the image section is read-only.
          .Add({_Resources(24), _DetailProperties.ID.Display}).ReadOnly = True ' ID
          .Add({_Resources(25), _DetailProperties.Dimension.Display}).ReadOnly = True ' Abmessung (Breite x Höhe)
          .Add({_Resources(26), _DetailProperties.Width.Display}).ReadOnly = True ' Breite
          .Add({_Resources(27), _DetailProperties.Heigth.Display}).ReadOnly = True ' Höhe
          .Add({_Resources(28), _DetailProperties.XResolution.Display}).ReadOnly = True ' Horizontale Auflösung
          .Add({_Resources(29), _DetailProperties.YResolution.Display}).ReadOnly = True ' Vertikale Auflösung
          .Add({_Resources(30), _DetailProperties.Depth.Display}).ReadOnly = True ' Farbtiefe
          .Add({_Resources(31), _DetailProperties.Compression.Display}).ReadOnly = True ' Komprimierung
          .Add({_Resources(32), _DetailProperties.ResolutionUnit.Display}).ReadOnly = True ' Auflösungseinheit
          .Add({_Resources(33), _DetailProperties.ColorSpace.Display}).ReadOnly = True ' Farbraum
        End With

        s = _Grid.Sections.Add("", _Resources(34)) ' Foto
        sr = s.HeaderRow
        sr.BackColor = Color.Black : sr.ForeColor = Color.White : sr.Text3D = Text3DDirection.UpperLeft
        With s.Rows
          .Add({_Resources(35), _DetailProperties.Manufactor.Display}) ' Hersteller
          .Add({_Resources(36), _DetailProperties.Model.Display}) ' Modell
          .Add({_Resources(37), _DetailProperties.FNumber.Display}).ReadOnly = True ' Blendenöffnung
          .Add({_Resources(38), _DetailProperties.ExposureTime.Display}).ReadOnly = True ' Belichtungszeit
          .Add({_Resources(39), _DetailProperties.ISO.Display}) ' ISO-Geschwindigkeit
          .Add({_Resources(40), _DetailProperties.ExposureBiasValue.Display}).ReadOnly = True ' Belichtungswert
          .Add({_Resources(41), _DetailProperties.FocalLength.Display}).ReadOnly = True ' Brennweite
          .Add({_Resources(42), _DetailProperties.MaxApertureValue.Display}).ReadOnly = True ' Max. Blendenöffnung
          .Add({_Resources(43), _DetailProperties.MeteringMode.Display}).ReadOnly = True ' Belichtungsmessverfahren
          .Add({_Resources(44), _DetailProperties.SubjectDistance.Display}).ReadOnly = True ' Aufnahmeentfernung
          .Add({_Resources(45), _DetailProperties.FlashMode.Display}).ReadOnly = True ' Blitz verwendet
          .Add({_Resources(46), _DetailProperties.FlashEnergie.Display}).ReadOnly = True ' Blitzleistung
          .Add({_Resources(47), _DetailProperties.FocalLengthAt35mmFilm.Display}).ReadOnly = True ' Brennweite in 35mm
        End With

        s = _Grid.Sections.Add("", _Resources(48)) ' Extras
        sr = s.HeaderRow
        sr.BackColor = Color.Yellow : sr.ForeColor = Color.Black : sr.Text3D = Text3DDirection.LowerRight
        With s.Rows
          .Add({_Resources(49), _DetailProperties.LensManufactor.Display}) ' Objektiv Hersteller
          .Add({_Resources(50), _DetailProperties.LensModel.Display}) ' Objektiv Modell
          .Add({_Resources(51), _DetailProperties.CameraSerialNumber.Display}) ' Kamera Seriennummer
          ' With mixed values, Display is shown as is. Only a single shared Value is turned into a
          ' named level.
          If _DetailProperties.Contrast.DifferentValues Then
            .Add({_Resources(52), _DetailProperties.Contrast.Display}) ' Kontrast
          Else
            Try
              ' Value is used as an index into the comma-separated list in _Resources(53). For
              ' example, with three entries and Value 1 the second entry is shown. Value 5 or a
              ' negative value throws, and the Catch falls back to Display.
              .Add({_Resources(52), _Resources(53).Split(","c)(_DetailProperties.Contrast.Value)}) ' Kontrast
            Catch
              .Add({_Resources(52), _DetailProperties.Contrast.Display}) ' Kontrast
            End Try
          End If
          .Add({_Resources(54), _DetailProperties.Light.Display}).ReadOnly = True ' Lichtreflexion
          If _DetailProperties.LightSource.DifferentValues Then
            .Add({_Resources(55), _DetailProperties.LightSource.Display}).ReadOnly = True ' Lichtquelle
          Else
            Try
              ' s5 starts as the unknown light source, so any value not listed below keeps that
              ' text. This covers 5 to 8, 16 and 25 to 254.
              Dim s5 As String = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceUnknown)
              ' Each listed code maps to one Picture resource string. For example, Value 21
              ' selects LightSourceD65, and 255 selects LightSourceOther.
              Select Case _DetailProperties.LightSource.Value
                Case 0
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceUnknown)
                Case 1
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceDaylight)
                Case 2
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceFluorescent)
                Case 3
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceTungsten)
                Case 4
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceFlashLight)
                Case 9
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceSunny)
                Case 10
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceCloudy)
                Case 11
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceShade)
                Case 12
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceDaylightFluorescent)
                Case 13
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceWarmLightFluorescent)
                Case 14
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceColdLightFluorescent)
                Case 15
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceWhiteLightFluorescent)
                Case 17
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceStandardLightA)
                Case 18
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceStandardLightB)
                Case 19
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceStandardLightC)
                Case 20
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceD55)
                Case 21
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceD65)
                Case 22
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceD75)
                Case 23
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceD50)
                Case 24
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceISOStudioTungsten)
                Case 255
                  s5 = Picture.Picture.ResourceString(Picture.Picture.ResourceIndex.LightSourceOther)
              End Select
              .Add({_Resources(55), s5}).ReadOnly = True ' Lichtquelle
            Catch ex As Exception
              ' If the lookup or the conversion of Value fails, the row shows the raw Display text
              ' instead.
              .Add({_Resources(55), _DetailProperties.LightSource.Display}).ReadOnly = True ' Lichtquelle
            End Try
          End If
          If _DetailProperties.ExposureProgramm.DifferentValues Then
            .Add({_Resources(56), _DetailProperties.ExposureProgramm.Display}).ReadOnly = True ' Belichtungsprogramm
          Else
            Try
              ' This works like Contrast, but the list comes from _Resources(57). An index outside
              ' that list falls back to Display.
              .Add({_Resources(56), _Resources(57).Split(","c)(_DetailProperties.ExposureProgramm.Value)}).ReadOnly = True ' Belichtungsprogramm
            Catch
              .Add({_Resources(56), _DetailProperties.ExposureProgramm.Display}).ReadOnly = True ' Belichtungsprogramm
            End Try
          End If
          If _DetailProperties.Saturation.DifferentValues Then
            .Add({_Resources(58), _DetailProperties.Saturation.Display}) ' Farbsättigung
          Else
            Try
              ' Saturation uses its own list, _Resources(59), with the same index-or-fallback
              ' rule.
              .Add({_Resources(58), _Resources(59).Split(","c)(_DetailProperties.Saturation.Value)}) ' Farbsättigung
            Catch
              .Add({_Resources(58), _DetailProperties.Saturation.Display}) ' Farbsättigung
            End Try
          End If
          If _DetailProperties.Sharpness.DifferentValues Then
            .Add({_Resources(60), _DetailProperties.Sharpness.Display}) ' Schärfe
          Else
            Try
              ' Sharpness reuses the same list, _Resources(53), as Contrast, so both show the same
              ' level names for equal values.
              .Add({_Resources(60), _Resources(53).Split(","c)(_DetailProperties.Sharpness.Value)}) ' Schärfe
            Catch
              .Add({_Resources(60), _DetailProperties.Sharpness.Display}) ' Schärfe
            End Try
          End If
          .Add({_Resources(61), _DetailProperties.WhiteBalance.Display}) ' Weissabgleich
          .Add({_Resources(62), _DetailProperties.DigitalZoom.Display}).ReadOnly = True ' Digitaler Zoom
          .Add({_Resources(63), _DetailProperties.ExifVersion.Display}).ReadOnly = True ' Exifversion
        End With

        s = _Grid.Sections.Add("Datei", _Resources(12)) ' Datei
        sr = s.HeaderRow
        sr.BackColor = Color.LightGray : sr.ForeColor = Color.Black : sr.Text3D = Text3DDirection.LowerRight
        With s.Rows
          .Add({_Resources(64), _DetailProperties.FileName.Display}).ReadOnly = True ' Dateiname
          .Add({_Resources(65), _DetailProperties.FilePath.Display}).ReadOnly = True ' Dateipfad
          .Add({_Resources(66), _DetailProperties.FileCreationDate.Display}).ReadOnly = True ' Erstellungsdatum
          .Add({_Resources(67), _DetailProperties.FileChangeDate.Display}).ReadOnly = True ' Änderungsdatum
          ' Size is shown twice: as FormatBytes text, then as an exact count in parentheses. For
          ' example, 1234567 is grouped as 1,234,567 in an en-US culture.
          .Add({_Resources(68), RenraRia.File.FileSystemInfo.FormatBytes(_DetailProperties.FileSize) + " (" + _DetailProperties.FileSize.ToString("#,0") + "Bytes)"}).ReadOnly = True ' Dateigröße
          .Add({_Resources(69), _DetailProperties.FileAttributes.Display}).ReadOnly = True ' Attribute
        End With

        ' Heights are fitted after all rows exist. AllCells measures every cell in the row, so
        ' wrapped long values such as paths or comments get a tall enough row.
        For i As Int32 = 0 To _Grid.RowCount - 1
          With _Grid.Rows(i)
            .Height = .GetPreferredHeight(i, DataGridViewAutoSizeRowMode.AllCells, False)
          End With
        Next i

      Finally

        ' This runs even if building the grid throws, so the grid is never left with layout
        ' suspended and the wait cursor is always cleared.
        _Grid.ResumeLayout()
        _Form.UseWaitCursor = False
        ' _Form is set to Nothing here. Any later use of _Form in this object must expect Nothing.
        _Form = Nothing

      End Try

    End Sub

#End Region

  End Class

End Class
