Option Explicit On
Option Infer On
Option Strict On
Imports RenraRia.Types
Imports System.Drawing.Drawing2D

Namespace RenraRia.Picture
    Partial Public Class JPEG
        Implements MetaPicture, Localization.ILocalizationResource

#Region "EXIF, ICC Management"

        ''' <summary>
        ''' Returns False for a missing source; otherwise it makes sure a parsed EXIF Tiff exists,
        ''' creating an empty one when the JPEG has none, and hands the import to that Tiff. When
        ''' the EXIF data is still held as a SmartTIFF, ReadExifMarker is run on the EXIF marker
        ''' first, the same preparation that THMExport and ExifObject do.
        ''' </summary>
        Public Function ExifImport(ByVal Source As Tiff) As Boolean
            If Source Is Nothing Then Return False
            If TryCast(_Tiff, SmartTIFF) IsNot Nothing Then ReadExifMarker(_ExifMarker)
            If Not HasExif() Then ExifCreate()
            ' The UTF tag-type setting is copied into the Tiff before the import, so imported text
            ' tags are written with this JPEG's current choice.
            CType(_Tiff, Tiff).UseEXIF3UTFTagTypes = Me.UseEXIF3UTFTagTypes
            Return CType(_Tiff, Tiff).ExifImport(Source, 42, "EXIF", True)
        End Function

        ''' <summary>
        ''' Delegates to the EXIF Tiff, passing this JPEG along; returns Nothing when no Tiff object
        ''' is available after the SmartTIFF step.
        ''' </summary>
        Public Function THMExport() As Binary
            If TryCast(_Tiff, SmartTIFF) IsNot Nothing Then ReadExifMarker(_ExifMarker)
            If TryCast(_Tiff, Tiff) IsNot Nothing Then Return CType(_Tiff, Tiff).THMExport(Me)
            Return Nothing
        End Function

        ''' <summary>
        ''' HasExif
        ''' </summary>
        ''' <returns>Returns TRUE if EXIF data is present, FALSE otherwise</returns>
        Public Function HasExif() As Boolean Implements MetaPicture.HasExif
            ' Either a parsed Tiff or the raw EXIF marker counts, so this is True before the
            ' marker has been read into a Tiff.
            Return _Tiff IsNot Nothing OrElse _ExifMarker IsNot Nothing
        End Function

        Public Function HasICC() As Boolean
            Return _ICCExists
        End Function

        Public Function IsMPO() As Boolean
            Return _MPOMarker IsNot Nothing
        End Function

        Public Function IsSSI() As Boolean
            Return _StimMarker IsNot Nothing
        End Function

        Public Function IsJPS() As Boolean
            Return _JPSMarker IsNot Nothing
        End Function

        ''' <summary>
        ''' Returns a Binary containing the JPS data.
        ''' </summary>
        ''' <returns></returns>
        Public Function JPSData() As Binary
            ' A cached JPS marker is answered directly. Otherwise each APP3 marker is checked for
            ' the zero-terminated identifier "_JPS_0100" at offset 0. The first match is cached in
            ' _JPSMarker, so IsJPS turns True only after this search has found one.
            If _JPSMarker IsNot Nothing Then Return _JPSMarker.Data
            If MarkerExists(JPEG_Marker.APP3) Then
                Dim a() As JPEGMarker = Markers(JPEG_Marker.APP3)
                If a Is Nothing Then Return Nothing
                For Each h As JPEGMarker In a
                    If h.Data.getASCIIZ(0, 0) = "_JPS_0100" Then
                        _JPSMarker = h
                        Return _JPSMarker.Data
                    End If
                Next
            End If
            Return Nothing
        End Function

        Public Function HasIPTC() As Boolean Implements MetaPicture.HasIPTC
            ' TryCast also turns a Nothing result from App13Read into False. The IPTC check is
            ' then the presence of the tag named by mv_strIPTCTag inside APP13.
            Dim a As App13 = App13Read()
            If TryCast(a, App13) IsNot Nothing Then Return a.TagExists(mv_strIPTCTag)
            Return False
        End Function

        Public Function HasXMP() As Boolean Implements MetaPicture.HasXMP
            ' XMP is recognised by the XMP namespace identifier at the start of an APP1 payload,
            ' compared case-insensitively, so an EXIF APP1 marker does not match.
            For Each m As JPEGMarker In Markers(JPEG_Marker.APP1)
                If "http://ns.adobe.com/xap/1.0/".Equals(m.Data.getASCIIZ(0, 0), StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Deletes the EXIF part of the JPEG
        ''' </summary>
        ''' <returns></returns>
        Public Function ExifDelete() As Boolean
            ' The marker is removed from the JPEG's marker list as well as from the field. The
            ' result reports only whether a parsed Tiff was dropped, so deleting a marker that was
            ' never parsed still returns False.
            If _ExifMarker IsNot Nothing Then
                MarkerDelete(_ExifMarker)
                _ExifMarker = Nothing
            End If
            If _Tiff IsNot Nothing Then
                _Tiff = Nothing
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the Tiff object of the JPEG's EXIF data
        ''' </summary>
        ''' <returns></returns>
        Public Function ExifObject() As Tiff
            ' Runs the same SmartTIFF preparation as ExifImport. Assigning the property its own
            ' stored value then runs its setter again on the Tiff now in place.
            If TryCast(_Tiff, SmartTIFF) IsNot Nothing Then ReadExifMarker(_ExifMarker)
            UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
            Return CType(_Tiff, Tiff)
        End Function

#End Region

#Region "MPO-Additions"

        Public Function MPOStructure() As Tiff
            Return _MPF
        End Function

        Public Function MPOPropertyIFD() As IFD
            ' The property IFD is the last page of the MPF Tiff. After CreateMPO with Main that is
            ' the child page added there; with Property it is page 0.
            If _MPF IsNot Nothing Then Return _MPF.Page(CUInt(_MPF.Pages() - 1))
            Return Nothing
        End Function

        Public Function MPOEntries() As List(Of MPEntry)
            Return _MPEntries
        End Function

        ''' <summary>
        ''' Creates the main Tiff structure of a MPO object.
        ''' </summary>
        ''' <param name="Type">MPO structure type of the Tiff object</param>
        ''' <param name="Index">Index for EntryNo when MPOStructureType.Property is selected.</param>
        ''' <returns></returns>
        Public Function CreateMPO(Type As MPOStructureType, Optional Index As Integer = 0) As Boolean
            ' Refuses to run while an MPF structure exists, so a caller that wants a fresh one
            ' must clear it first, as MPOAddStereoPicture does through ClearAll3DData. Page 0
            ' always receives tag &HB000 with the MPF version value.
            If _MPF IsNot Nothing Then Return False
            _MPF = New Tiff("MPF", 42US, "MMC_Extradata")
            _MPF.IsMakerNotes = True
            Dim p As IFD = _MPF.Page(0UI)
            With p
                .TagAdd(CType(&HB000US, ExifTag), Tiff.IFDTagVersionValue("MPF"), TIFF_IFDType.uNDEFINED)
            End With
            Select Case Type
                ' Main: page 0 gets tag &HB001 set to 0 and a single JPEG entry, written out by
                ' WriteMPEntries. A child page carries the version and tag &HB101 = 1. The image
                ' list restarts with this JPEG as its first frame.
                Case MPOStructureType.Main
                    With p
                        .TagAdd(CType(&HB001US, ExifTag), 0, TIFF_IFDType.ssLONG)
                        Dim e As New MPEntry With {.ImageDataFormat = MPFileFormat.JPEG}
                        _MPEntries.Clear()
                        _MPEntries.Add(e)
                        WriteMPEntries()
                    End With
                    If p.PageAdd("") Then
                        With p.Child
                            .TagAdd(CType(&HB000US, ExifTag), Tiff.IFDTagVersionValue("MPF"), TIFF_IFDType.uNDEFINED)
                            .TagAdd(CType(&HB101US, ExifTag), 1, TIFF_IFDType.ssLONG)
                        End With
                    End If
                    _MPOJPEGs.Clear()
                    _MPOJPEGs.Add(Me)
                ' Property: page 0 only gets tag &HB101 with the caller's Index, the number later
                ' images use to refer to this frame.
                Case MPOStructureType.Property
                    With p
                        .TagAdd(CType(&HB101US, ExifTag), Index, TIFF_IFDType.ssLONG)
                    End With
            End Select
            ' In both cases a new APP2 marker is added and kept in _MPOMarker, which is what makes
            ' IsMPO return True.
            Dim m As New JPEGMarker(JPEG_Marker.APP2, New Binary("MPF", "MMC_Extradata", "", BinaryCharSet.Default, -1))
            _MPOMarker = m
            MarkerAdd(m)
            Return True
        End Function

        ''' <summary>
        ''' Returns the MPEntry of the EXIF MPO rows Index-th row. 
        ''' </summary>
        ''' <param name="Index"></param>
        ''' <returns>Returns the MPEntry to Index or Nothing (null, none) if there is no such entry.</returns>
        Public Function MPOProperty(Index As Integer) As MPEntry
            ' Returns Nothing when the index is at or past the end. For example, with three
            ' entries Index 2 yields the third entry and Index 3 yields Nothing.
            Return If(_MPEntries.Count <> 0 AndAlso Index < _MPEntries.Count, _MPEntries(Index), CType(Nothing, MPEntry))
        End Function

        ''' <summary>
        ''' Creates the thumbnails for an MPO file.
        ''' </summary>
        ''' <param name="Binary">True: Add large thumbnails of class 2 (up to 1920x1080). False: Add large thumbnails of class 1 (up to 640x480).</param>
        ''' <returns></returns>
        Public Function MPOCreateThumbnail(Binary As Boolean) As Boolean
            ' For an existing MPO, earlier thumbnails of the requested class are first removed
            ' from pages 1 onward. The indices are sorted and deleted from the highest down, so
            ' each deletion leaves the lower indices still valid. A plain JPEG first becomes a
            ' Main MPO whose entry 0 is marked as the primary image.
            Dim a As New List(Of Integer)
            Dim b As MPEntry, c, z As Integer, bm As Bitmap
            If IsMPO() Then
                For i As Integer = 1 To Pages() - 1
                    With MPOProperty(i)
                        If (Binary AndAlso .MPTypeCode = MPTypeCode.LargeThumbnailClass2) OrElse (Not Binary AndAlso .MPTypeCode = MPTypeCode.LargeThumbnailClass1) Then a.Add(i)
                    End With
                Next
                a.Sort()
                For i As Integer = a.Count - 1 To 0 Step -1
                    PageDelete(a(i))
                Next
            Else
                CreateMPO(MPOStructureType.Main, 0)
                With MPOProperty(0)
                    .MPTypeCode = MPTypeCode.Baseline_MP_PrimaryImage
                End With
            End If
            ' Both bounds are fixed before the loop. Thumbnail entries added inside the loop are
            ' therefore never visited themselves. z starts just past the current page count and
            ' grows by one per page, either at the Else branch or at the loop end, never both.
            c = Pages() - 1
            z = Pages() + 1
            For i As Integer = 0 To c
                With MPOProperty(i)
                    Select Case .MPTypeCode
                        Case MPTypeCode.Baseline_MP_PrimaryImage, MPTypeCode.MultiFrameImageDisparity, MPTypeCode.MultiFrameImageMultiAngle, MPTypeCode.MultiFrameImagePanorama
                            ' Each primary or multi-frame image links its new thumbnail through
                            ' the first free dependent slot. Example: with 2 pages, z starts at 3,
                            ' so page 0 links entry 3 and page 1 links entry 4. When both slots
                            ' are taken, no thumbnail is made for that page.
                            If .DependentImage1EntryNo = 0 Then
                                .DependentImage1EntryNo = z
                                .DependentParentImageFlag = True
                            ElseIf .DependentImage2EntryNo = 0 Then
                                .DependentImage2EntryNo = z
                                .DependentParentImageFlag = True
                            Else
                                z += 1
                                Continue For
                            End If
                            b = New MPEntry With {.DependentChildImageFlag = True, .ImageDataFormat = MPFileFormat.JPEG}
                            If Binary Then
                                bm = MPOCreateLargeThumb2(Page(i).Picture)
                                With b
                                    .MPTypeCode = MPTypeCode.LargeThumbnailClass2
                                End With
                            Else
                                bm = MPOCreateLargeThumb(Page(i).Picture)
                                With b
                                    .MPTypeCode = MPTypeCode.LargeThumbnailClass1
                                End With
                            End If

                            ' The thumbnail is encoded as its own JPEG at quality 90 with 4:2:2
                            ' subsampling. It is given a Property MPF structure whose tag &HB101
                            ' holds its entry number z.
                            Dim MPOJPEG As New JPEG(bm, 90L, SubSampling.YCbCr422, True)
                            _MPOJPEGs.Add(MPOJPEG)
                            MPOJPEG.CreateMPO(MPOStructureType.Property, z)
                            With MPOJPEG.MPOPropertyIFD
                                .TagAdd(CType(&HB101US, ExifTag), z, TIFF_IFDType.ssLONG)
                            End With
                            _MPEntries.Add(b)
                    End Select
                End With
                z += 1
            Next
            ' Writes the updated entry list, including the thumbnail entries added above, back
            ' into the MPF structure.
            WriteMPEntries()
            Return True
        End Function

        ''' <summary>
        ''' Scales the source to fit 640x480 while keeping its aspect ratio. Landscape example:
        ''' 1920x1080 gives ratio 1.778 and height 360, so 640x360. A square 1000x1000 gives 640 for
        ''' the height, which exceeds 480, so the size becomes 480x480. Portrait 3000x4000 gives
        ''' width 360, so 360x480.
        ''' </summary>
        Private Function MPOCreateLargeThumb(Source As Bitmap) As Bitmap
            If Source Is Nothing Then Return Nothing
            Try
                Dim s As New Size(640, 480), Ratio As Double, i2 As Integer
                Ratio = Source.Width / Source.Height
                If Source.Width >= Source.Height Then
                    i2 = CInt(640 / Ratio)
                    If i2 <= 480 Then
                        s.Height = i2
                    Else
                        s.Width = CInt(480 * Ratio)
                    End If
                Else
                    s.Width = CInt(480 * Ratio)
                End If
                ' The 24-bit target has no alpha channel. SourceCopy with bicubic interpolation
                ' draws the whole source rectangle over the whole target.
                Dim bmp As New Bitmap(s.Width, s.Height, Imaging.PixelFormat.Format24bppRgb)
                Using g As Graphics = Graphics.FromImage(bmp)
                    With g
                        .CompositingMode = CompositingMode.SourceCopy
                        .CompositingQuality = CompositingQuality.GammaCorrected
                        .InterpolationMode = InterpolationMode.HighQualityBicubic
                        .DrawImage(Source, New Rectangle(Point.Empty, s), New Rectangle(Point.Empty, Source.Size), GraphicsUnit.Pixel)
                    End With
                End Using
                Return bmp
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Same fitting as MPOCreateLargeThumb but into 1920x1080. Example: 4000x3000 gives 1440
        ''' for the height, which exceeds 1080, so the size becomes 1440x1080. 3840x2160 gives
        ''' height 1080, so 1920x1080.
        ''' </summary>
        Private Function MPOCreateLargeThumb2(Source As Bitmap) As Bitmap
            If Source Is Nothing Then Return Nothing
            Try
                Dim s As New Size(1920, 1080), Ratio As Double, i2 As Integer
                Ratio = Source.Width / Source.Height
                If Source.Width >= Source.Height Then
                    i2 = CInt(1920 / Ratio)
                    If i2 <= 1080 Then
                        s.Height = i2
                    Else
                        s.Width = CInt(1080 * Ratio)
                    End If
                Else
                    s.Width = CInt(1080 * Ratio)
                End If
                Dim bmp As New Bitmap(s.Width, s.Height, Imaging.PixelFormat.Format24bppRgb)
                Using g As Graphics = Graphics.FromImage(bmp)
                    With g
                        .CompositingMode = CompositingMode.SourceCopy
                        .CompositingQuality = CompositingQuality.GammaCorrected
                        .InterpolationMode = InterpolationMode.HighQualityBicubic
                        .DrawImage(Source, New Rectangle(Point.Empty, s), New Rectangle(Point.Empty, Source.Size), GraphicsUnit.Pixel)
                    End With
                End Using
                Return bmp
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The second view must match this image's width and height, otherwise nothing changes and
        ''' False is returned. Rotation and Convergence fall back to the defaults below, while
        ''' Distance gets no default.
        ''' </summary>
        Public Function MPOAddStereoPicture(StereoPicture As JPEG, Rotation As Bruch_INT, Convergence As Bruch_INT, Distance As Bruch_UINT) As Boolean
            If StereoPicture.Width() <> Width() OrElse StereoPicture.Height() <> Height() Then Return False
            If Rotation Is Nothing Then Rotation = New Bruch_INT(0, 1) 'Default
            If Convergence Is Nothing Then Convergence = New Bruch_INT(22, 10) 'Default (edge of picture)
            If _MPF Is Nothing Then
                CreateMPO(MPOStructureType.Main, 0)
            End If
            ' The primary entry is marked as a disparity frame and as the representative image.
            With MPOProperty(0)
                .MPTypeCode = MPTypeCode.MultiFrameImageDisparity
                .FlagRepresentativeImage = True
            End With
            With _MPF.Page(0UI)
                ' The count is taken before the stereo picture is added to the list, so the +1
                ' already includes it. Example: a fresh MPO holding only this JPEG writes 2.
                .TagAdd(CType(&HB001US, ExifTag), _MPOJPEGs.Count + 1, TIFF_IFDType.ssLONG)
            End With
            ' The main image's property IFD stores Distance as a signed rational using a clone.
            ' The second image below receives the Distance object itself as an unsigned rational.
            With MPOPropertyIFD()
                .TagAdd(CType(&HB204US, ExifTag), 1, TIFF_IFDType.ssLONG)
                .TagAdd(CType(&HB205US, ExifTag), Rotation, TIFF_IFDType.ssRATIONAL)
                .TagAdd(CType(&HB206US, ExifTag), Distance.Clone, TIFF_IFDType.ssRATIONAL)
            End With
            _MPOJPEGs.Add(StereoPicture)

            Dim m As New MPEntry With {.MPTypeCode = MPTypeCode.MultiFrameImageDisparity, .ImageDataFormat = MPFileFormat.JPEG}
            _MPEntries.Add(m)
            ' Clearing first removes any MPO, Stim or JPS data the second picture carried. Without
            ' this, its CreateMPO call would return False when an MPF structure already exists.
            StereoPicture.ClearAll3DData()
            StereoPicture.CreateMPO(MPOStructureType.Property, 0)
            With StereoPicture.MPOPropertyIFD()
                ' Tag &HB101 is the entry count after the new entry was appended, which is the
                ' second image's position in the list, 2 for a fresh pair.
                .TagAdd(CType(&HB101US, ExifTag), MPOEntries.Count, TIFF_IFDType.ssLONG)
                .TagAdd(CType(&HB204US, ExifTag), 1, TIFF_IFDType.ssLONG)
                .TagAdd(CType(&HB205US, ExifTag), Convergence, TIFF_IFDType.ssRATIONAL)
                .TagAdd(CType(&HB206US, ExifTag), Distance, TIFF_IFDType.uuRATIONAL) 'Eigenartigerweise soll der Abstand bei MP3D bei niederem Wert ein großes Objekt zeigen - bei AMVideo verhält es sich andersrum (wie erwartet)
            End With
            WriteMPEntries()
            Return True
        End Function

        ''' <summary>
        ''' Resets all MPO state and removes its APP2 marker, which lets CreateMPO build a new
        ''' structure afterwards.
        ''' </summary>
        Private Sub ClearMPO()
            _MPF = Nothing
            If _MPOMarker IsNot Nothing Then
                MarkerDelete(_MPOMarker)
            End If
            _MPOMarker = Nothing
            _MPEntries.Clear()
            _MPOJPEGs.Clear()
        End Sub

#End Region

#Region "3D-functions"

        ''' <summary>
        ''' After this IsMPO and IsSSI return False. IsJPS stays False until JPSData finds another
        ''' APP3 JPS marker.
        ''' </summary>
        Public Sub ClearAll3DData()
            ClearMPO()
            If _StimMarker IsNot Nothing Then
                MarkerDelete(_StimMarker)
                _StimMarker = Nothing
            End If
            If _JPSMarker IsNot Nothing Then
                MarkerDelete(_JPSMarker)
                _JPSMarker = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Returns the IStructure (partial Tiff structure) of the JPEG->APP3->Stim object
        ''' </summary>
        ''' <returns></returns>
        Public Property SSIStructure As Tiff
            Get
                ' Each read parses the marker payload after its 6-byte "Stim" header into a new
                ' Tiff object. Edits to the returned object reach the marker only when it is
                ' assigned back through this property.
                If _StimMarker IsNot Nothing Then
                    With _StimMarker.Data
                        Dim t As New Tiff(.getSubBinary(6, -1, "", Nothing), 42US, "EPSON", True, Nothing, Nothing, Nothing)
                        t.IsMakerNotes = True
                        Return t
                    End With
                End If
                Return Nothing
            End Get
            Set(value As Tiff)
                ' Assigning Nothing removes the Stim marker; doing so when none exists has no
                ' effect.
                If value Is Nothing Then
                    If _StimMarker Is Nothing Then Return
                    MarkerDelete(_StimMarker)
                    _StimMarker = Nothing
                    Return
                End If
                If _StimMarker Is Nothing Then
                    Dim m As New JPEGMarker(JPEG_Marker.APP3, New Binary("Stim" & StrDup(2, ChrW(0)), Nothing, "", BinaryCharSet.Default, -1))
                    MarkerAdd(m)
                    _StimMarker = m
                End If
                ' The payload is sized to the Tiff data plus the 6-byte header. The header is
                ' rewritten before the Tiff bytes are placed at offset 6.
                With _StimMarker.Data
                    .Resize(value.DataLength + 6)
                    .setString(0, "Stim" & New String(ChrW(0), 2), -1)
                    .setByteArray(6, value.Data.toArray, -1)
                End With
            End Set
        End Property

        ''' <summary>
        ''' Creates a new Stim structure in APP3 and returns its Tiff object.
        ''' </summary>
        ''' <returns></returns>
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining Or Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
        Public Function CreateStimStructure() As Tiff
            ' Any existing Stim marker is replaced by a new APP3 marker. Its initial Binary
            ' already holds the 6-byte header that the Tiff data follows.
            If _StimMarker IsNot Nothing Then MarkerDelete(_StimMarker)
            Dim m As New JPEGMarker(JPEG_Marker.APP3, New Binary("Stim" & StrDup(2, ChrW(0)), Nothing, "", BinaryCharSet.Default, -1))
            MarkerAdd(m)
            _StimMarker = m
            Dim k1 As New Tiff("MM", 42US, "Stim")
            k1.IsMakerNotes = True
            ' The initial Stim IFD declares a parallel-view arrangement with the left view first,
            ' rotation 1 and a 1/1 scaling factor. It also names this application and its version.
            With k1.Page(0UI)
                .TagAdd(StimFunctions.CreateTag(StimTag.StimVersion, Tiff.IFDTagVersionValue("Stim")))
                .TagAdd(StimFunctions.CreateTag(StimTag.ApplicationData, My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString))
                .TagAdd(StimFunctions.CreateTag(StimTag.ImageArrangement, StimFunctions.ImageArrangement.ParallelView))
                .TagAdd(StimFunctions.CreateTag(StimTag.ImageRotation, 1))
                .TagAdd(StimFunctions.CreateTag(StimTag.ScalingFactor, New Bruch_UINT(1UI, 1UI)))
                .TagAdd(StimFunctions.CreateTag(StimTag.ViewPointImage, StimFunctions.ViewPointImage.LeftViewPointImage))
            End With
            With _StimMarker.Data
                ' Stores the serialised Tiff after the header. The returned Tiff can be changed
                ' and stored again by assigning it to SSIStructure.
                .Resize(k1.DataLength + 6)
                .setByteArray(6, k1.Data.toArray, -1)
            End With
            Return k1
        End Function

#End Region

    End Class

End Namespace
