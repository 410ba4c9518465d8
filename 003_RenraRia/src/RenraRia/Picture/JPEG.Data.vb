Imports System.IO
Imports RenraRia.Types

Namespace RenraRia.Picture
    Partial Public Class JPEG
        Implements MetaPicture, RenraRia.Localization.ILocalizationResource

#Region " Methods "

#Region "Data"

        ''' <summary>
        ''' Serialises the marker list into one Binary. SOI and EOI become two bytes, BYTE_FILL
        ''' becomes raw bytes, and every other marker becomes FF, its code, a 16-bit length and its
        ''' payload. The further images of a multi picture file are then copied in at their MP entry
        ''' offsets.
        ''' </summary>
        Public Function Data() As Binary
            Static DebugPrefix As String = CLASS_NAME & "::Data: "
            Dim bData As Binary
            Dim iLen As Integer
            Dim j As Integer
            Dim Start As Integer
            Dim Marker As JPEG_Marker
            Dim b As Boolean
            Dim iX As Integer

            bData = New Binary(Nothing, qi.gdo("OŌ"), qi.gdo("Nœɇ͆"), BinaryCharSet.Default, -1)

            'Get the length of the file
            iLen = 0
            b = False

            'If we have no markers, then return with an error
            If mv_aMarkers.Count = 0 Then
                ' An empty marker list cannot form a file, so an error is raised and Nothing is
                ' returned.
                [Error].Raise(&H80040004, _Resources(5), DebugPrefix, 0)
                Return Nothing
            End If

            ' DataLength(False) updates Exif, APP0 and the marker offsets, and returns the size of
            ' this image plus the MPF data, without the other images.
            iLen = DataLength(False)

            'Patch up the ImageOffsets
            If _MPEntries.Count > 0 Then
                ' The first MP entry describes this image itself: offset 0 and the size just
                ' computed.
                With _MPEntries(0)
                    .ImageOffset = 0
                    .ImageSize = iLen
                End With
                ' Offsets of the further images are relative to a point 8 bytes after the MPO
                ' marker's TemporaryOffset. Example: a marker at 100 gives Start 108; with iLen
                ' 5000, image 1 gets ImageOffset 4892 and is written at 4892 + 108 = 5000, right
                ' after the first image.
                Start = _MPOMarker.TemporaryOffset + 8 'Points to the JPEG data (offset 4 == MPEntries offset)

                ' Each further image follows the previous one. Its offset comes from the running
                ' length, and iLen then grows by its size, which is DataLength(True) and so
                ' includes any nested images.
                For j = 1 To _MPEntries.Count - 1
                    With _MPEntries(j)
                        .ImageSize = _MPOJPEGs(j).DataLength(True)
                        .ImageOffset = iLen - Start
                        iLen += .ImageSize
                    End With
                Next

                ' WriteMPEntries runs only after every offset and size has been set.
                WriteMPEntries()
            End If

            'We need to fix the MPF Marker
            If Not _MPF Is Nothing AndAlso Not _MPOMarker Is Nothing Then
                ' The MPO marker payload is resized to the MPF length plus 4, and the MPF bytes
                ' are copied in from offset 4, so the first 4 bytes are kept.
                With _MPOMarker.Data
                    .Resize(_MPF.DataLength() + 4)
                    .setByteArray(4, _MPF.Data().toArray(), -1)
                End With
            End If

            ' Sizing to the full length keeps the cursor writes and the offset writes for the
            ' other images inside the buffer.
            bData.Resize(iLen)

            'Use the _Markers Array
            For j = 0 To mv_aMarkers.Count - 1
                Marker = mv_aMarkers(j).Marker

                Select Case Marker
                    Case JPEG_Marker.SOI, JPEG_Marker.EOI
                        ' SOI and EOI have no length field, only the FF prefix and the code.
                        bData.setByte(CByte(&HFF))
                        bData.setByte(mv_aMarkers(j).Marker)

                    Case JPEG_Marker.BYTE_FILL
                        ' BYTE_FILL data is written as it is, without a prefix or length.
                        bData.setByteArrayByCursor(mv_aMarkers(j).Data.getByteArray(-1, -1), -1)

                    Case Else
                        bData.setByte(CByte(&HFF))
                        bData.setByte(mv_aMarkers(j).Marker)
                        ' A segment length must fit in 16 bits. At &H10000 or more the whole call
                        ' fails with an error naming the marker and its length.
                        iX = mv_aMarkers(j).Length
                        If iX < &H10000 Then
                            bData.setUShort(mv_aMarkers(j).Length)
                            bData.setByteArrayByCursor(mv_aMarkers(j).Data.getByteArray(-1, -1), -1)
                        Else
                            [Error].Raise(&H80040003, _Resources(11), DebugPrefix, mv_aMarkers(j).Name & qi.gdo("8ġ") & iX.ToString())
                            Return Nothing
                        End If
                End Select
            Next

            'Merge the images again
            For j = 1 To _MPOJPEGs.Count - 1
                With _MPEntries(j)
                    ' Each further image lands at its entry offset plus Start, the absolute
                    ' position reserved for it above, and ImageSize limits the bytes copied.
                    bData.setByteArray(.ImageOffset + Start, _MPOJPEGs(j).Data().toArray(), .ImageSize)
                End With
            Next

            'Capture any Errors
            If bData.Error.Count() > 0 Then
                ' Errors gathered by the buffer are moved to this object's Error list and cleared
                ' in the buffer.
                [Error].Add(bData.Error)
                bData.Error.Clear()
            End If

            Return bData
        End Function

#End Region

#Region "DataLength"

        ''' <summary>
        ''' Prepares the markers for writing and returns the byte count. It refreshes Exif, adjusts
        ''' APP0 for the Web type, moves the JPS and Stim markers to APP3, merges the tables, adds a
        ''' missing EOI and records each marker's TemporaryOffset. Because it changes the marker
        ''' list, Data and the MP entry code rely on it having run first.
        ''' </summary>
        Public Function DataLength(Optional bValidate As Boolean = True) As Integer
            Dim oApp0 As App0 = App0Read()
            Dim bAdded As Boolean = False
            Dim iStart As Integer
            Dim i As Integer

            '***Resize EXIF data
            'Update the Size of the EXIF
            If TypeOf _Tiff Is SmartTIFF Then
                bAdded = True
                Dim oSmartIFD As SmartTIFF.SmartIFD = CType(_Tiff, SmartTIFF).Page(0)
                If oSmartIFD.TagExists(ExifTag.PixelXDimension) Then
                    oSmartIFD(ExifTag.PixelXDimension, 0) = Width()
                End If
                If oSmartIFD.TagExists(ExifTag.PixelYDimension) Then
                    oSmartIFD(ExifTag.PixelYDimension, 0) = Height()
                End If
                oSmartIFD = Nothing
            ElseIf TypeOf _Tiff Is Tiff Then
                bAdded = True
                If _Tiff.ExifExists() Then
                    ' TryCast yields Nothing if the tag value is not an IFD, and the TypeOf test
                    ' then skips the update.
                    Dim oIFD As IFD = TryCast(CType(_Tiff, Tiff).Page(0).Tag(ExifTag.ExifIFD).Value, IFD)
                    If TypeOf oIFD Is IFD Then
                        'Update the size data
                        oIFD.TagAdd(ExifTag.PixelXDimension, Width(), Nothing)
                        oIFD.TagAdd(ExifTag.PixelYDimension, Height(), Nothing)
                        oIFD.TagDelete(ExifTag.YCbCrSubSampling)
                        oIFD = Nothing
                    End If
                End If

                'Create the EXIF header
                Dim b As Binary = CType(_Tiff, Tiff).Data()
                ' The APP1 payload is the 6-byte header written by setString followed by the TIFF
                ' bytes, so the buffer is 6 bytes longer than the TIFF data.
                Dim _bExif As Binary = New Binary(Nothing, _Tiff.ByteOrder, qi.gdo("AŻɫͧ"), BinaryCharSet.Default, -1)
                With _bExif
                    .Resize(b.Count + 6)
                    .setString(0, qi.gdo("AŻɫͧ"), -1)
                    .setByteArray(6, b.getByteArray(0, -1), -1)
                End With
                b = Nothing

                ' Without an Exif marker, a new APP1 is added; otherwise the existing marker keeps
                ' its place and only its data is replaced.
                If _ExifMarker Is Nothing Then
                    MarkerAdd(New JPEGMarker(JPEG_Marker.APP1, _bExif))
                Else
                    _ExifMarker.Data = _bExif
                End If

                _bExif = Nothing
            End If
            '***End of Resizing EXIF data

            Select Case [Type]
                ' For the Web type, APP0 is kept or created when IPTC, XMP or a COM marker exists,
                ' taking its resolution from the first TIFF page when possible. Otherwise APP0 is
                ' removed when Exif exists, or created when neither exists.
                Case JPEGType.Web
                    If HasIPTC() Or HasXMP() Or MarkerExists(JPEG_Marker.COM) Then
                        If oApp0 Is Nothing Then oApp0 = New App0(Nothing)

                        'XResolution and YResolution
                        If bAdded Then
                            If _Tiff.Page(0).TagExists(ExifTag.XResolution) Then
                                Dim oTagX As UNI_Tag = _Tiff.Page(0).Tag(ExifTag.XResolution)
                                Select Case oTagX.ValueType
                                    Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                                        oApp0.XResolution = Math.Abs(CType(oTagX.Value, Bruch).ToDouble())
                                    Case TIFF_IFDType.SHORT, TIFF_IFDType.LONG, TIFF_IFDType.SSHORT, TIFF_IFDType.SLONG
                                        oApp0.XResolution = Math.Abs(CShort(oTagX.Value))
                                End Select
                                If oApp0.XResolution = 0 Then oApp0.XResolution = 1
                            End If
                            If _Tiff.Page(0).TagExists(ExifTag.YResolution) Then
                                Dim oTagY As UNI_Tag = _Tiff.Page(0).Tag(ExifTag.YResolution)
                                Select Case oTagY.ValueType
                                    Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                                        oApp0.YResolution = Math.Abs(CType(oTagY.Value, Bruch).ToDouble())
                                    Case TIFF_IFDType.SHORT, TIFF_IFDType.LONG, TIFF_IFDType.SSHORT, TIFF_IFDType.SLONG
                                        oApp0.YResolution = Math.Abs(CShort(oTagY.Value))
                                End Select
                                If oApp0.YResolution = 0 Then oApp0.YResolution = 1
                            End If
                        End If
                        ' Minor version 2 is set on the APP0 written on this path.
                        oApp0.VersionMinor = 2
                        App0Write(oApp0)
                    Else
                        'Detect if we have EXIF
                        If HasExif() Then
                            'If we have exif, the APP0 marker is not needed
                            If TypeOf oApp0 Is App0 Then
                                ' When Exif is present, the APP0 markers are deleted and the local
                                ' reference is cleared.
                                MarkerDelete(JPEG_Marker.APP0, JPEG_Marker.BYTE_FILL, -1)
                                oApp0 = Nothing
                            End If
                        Else
                            ' With neither Exif nor APP0, a default APP0 is created with minor
                            ' version 2.
                            If oApp0 Is Nothing Then
                                oApp0 = New App0(Nothing)
                                oApp0.VersionMinor = 2
                                App0Write(oApp0)
                            End If
                        End If
                    End If
            End Select

            'Move the JPS marker from APP2 to APP3
            If Not _JPSMarker Is Nothing AndAlso _JPSMarker.Marker = JPEG_Marker.APP2 Then
                ' The marker code changes to APP3, and the payload is rebuilt by passing the old
                ' data through JPSMarker.
                _JPSMarker.Marker = JPEG_Marker.APP3
                _JPSMarker.Data = New JPSMarker(_JPSMarker.Data).Data()
            End If
            If Not _StimMarker Is Nothing AndAlso _StimMarker.Marker = JPEG_Marker.APP2 Then
                _StimMarker.Marker = JPEG_Marker.APP3
            End If

            'Merge the DHT and the DQT markers into one marker
            MergeDHTDQT()

            'Make sure the JPEG is valid by checking for the EOI marker
            If Not MarkerExists(JPEG_Marker.EOI) Then
                ' A missing EOI is added before the offsets are computed, so its size is counted.
                MarkerAdd(New JPEGMarker(JPEG_Marker.EOI, New Binary(Nothing, Nothing, Nothing, BinaryCharSet.Default, -1)))
            End If

            'Patch up the markers internal positions and determine where the compressed data begins
            iStart = 0
            ' Each TemporaryOffset is the sum of the Size of all earlier markers; Data uses the
            ' MPO marker's offset to place the further images. Example: sizes 2 and 1000 put the
            ' third marker at 1002.
            For i = 0 To mv_aMarkers.Count - 1
                With mv_aMarkers(i)
                    .TemporaryOffset = iStart
                    iStart += .Size
                End With
            Next

            ' The MPF data is counted on top of the markers.
            If Not _MPF Is Nothing Then iStart += _MPF.DataLength()

            If bValidate Then
                'Add the length of the other images
                For i = 1 To _MPOJPEGs.Count - 1
                    ' Each further image counts with its own DataLength(True), which includes any
                    ' nested images.
                    iStart += _MPOJPEGs(i).DataLength(True)
                Next
            End If

            Return iStart
        End Function

#End Region

#Region "DataMemoryStream (Private) Data for Files Methods"

        ''' <summary>
        ''' Returns the file as a stream at position 0. With bValidate False it is just Data().
        ''' Otherwise a reduced file is written: SOI, a newly built APP0, only frame, scan, DQT,
        ''' DHT, DRI, APP14 and matching APP2 markers, BYTE_FILL bytes and EOI. Markers such as
        ''' APP0, APP1, APP13 and COM from the list are left out.
        ''' </summary>
        Private Function DataMemoryStream(Optional bValidate As Boolean = True) As MemoryStream
            Static DebugPrefix As String = CLASS_NAME & "::DataMemoryStream: "
            Dim iLen As Integer
            Dim i As Integer
            Dim dps As MemoryStream

            If bValidate = False Then
                Return New MemoryStream(Data().getByteArray(0, -1))
            End If

            'Get the length of the file
            iLen = 0

            'If we have no markers, then return with an error
            If mv_aMarkers.Count = 0 Then
                ' Same empty-list check as in Data.
                [Error].Raise(&H80040004, _Resources(5), DebugPrefix, 0)
                Return Nothing
            End If

            Dim bDirty As Boolean = mv_bDirty
            mv_bDirty = bDirty

            ' EOI is added to the marker list itself, so this call changes the object.
            If Not MarkerExists(JPEG_Marker.EOI) Then
                MarkerAdd(New JPEGMarker(JPEG_Marker.EOI, New Binary(Nothing, Nothing, Nothing, BinaryCharSet.Default, -1)))
            End If

            ' Each marker counts its Length plus 2 for FF and code; the result is only the initial
            ' capacity, and the MemoryStream grows if it is exceeded.
            For i = 0 To mv_aMarkers.Count - 1
                iLen += mv_aMarkers(i).Length + 2
            Next
            iLen -= 2

            dps = New MemoryStream(iLen + 20)
            'Use the _Markers Array
            For i = 0 To mv_aMarkers.Count - 1
                'Write the application supplied markers out
                Dim Marker As JPEG_Marker = mv_aMarkers(i).Marker

                Select Case Marker
                    Case JPEG_Marker.SOI
                        dps.WriteByte(&HFF)
                        dps.WriteByte(mv_aMarkers(i).Marker)

                        'Density of image
                        Dim d As New App0(Nothing)
                        ' The density comes from DPI when it is set. An X resolution of exactly 1
                        ' is written with units 0, otherwise DPI.Unit is used. Without DPI, 96 by
                        ' 96 with units 1 is written, which in JFIF means dots per inch.
                        Dim ds As DPI = DPI
                        If Not ds Is Nothing Then
                            d.XResolution = DPI.XResolution.ToDouble()
                            d.YResolution = DPI.YResolution.ToDouble()
                            Select Case d.XResolution
                                Case 1
                                    d.Units = 0
                                Case Else
                                    d.Units = DPI.Unit
                            End Select
                        Else
                            d.XResolution = 96
                            d.YResolution = 96
                            d.Units = 1
                        End If

                        d.VersionMajor = 1
                        d.VersionMinor = 2

                        dps.WriteByte(&HFF)
                        dps.WriteByte(JPEG_Marker.APP0)

                        ' The length field counts its own two bytes and is written high byte
                        ' first, and exactly sLen - 2 payload bytes follow. Example: 14 data bytes
                        ' give length 16, written as 00 10.
                        Dim sLen As UShort = d.Length() + 2
                        'Length stored as Motorola
                        dps.WriteByte((sLen >> 8) And &HFF)
                        dps.WriteByte(sLen And &HFF)
                        dps.Write(d.Data().toArray(), 0, sLen - 2)

                    Case JPEG_Marker.EOI
                        dps.WriteByte(&HFF)
                        dps.WriteByte(mv_aMarkers(i).Marker)

                    Case JPEG_Marker.BYTE_FILL
                        Dim bData As Binary = mv_aMarkers(i).Data
                        If TypeOf bData Is Binary Then
                            dps.Write(bData.getByteArray(0, -1), 0, bData.Count)
                        End If

                    Case JPEG_Marker.APP2, JPEG_Marker.SOF0 To JPEG_Marker.SOF15, JPEG_Marker.SOS, JPEG_Marker.DQT, JPEG_Marker.DHT, JPEG_Marker.DRI, JPEG_Marker.APP14
                        ' An APP2 marker is written only if its leading ASCIIZ text matches the
                        ' compared value. The other listed markers are always written, each with a
                        ' length high byte first.
                        If Marker <> JPEG_Marker.APP2 OrElse mv_aMarkers(i).Data.getASCIIZ(0, 0) = qi.gdo("") Then
                            dps.WriteByte(&HFF)
                            dps.WriteByte(mv_aMarkers(i).Marker)
                            Dim usLen As UShort = mv_aMarkers(i).Length
                            'Length stored as Motorola
                            dps.WriteByte((usLen >> 8) And &HFF)
                            dps.WriteByte(usLen And &HFF)
                            Dim bData As Binary = mv_aMarkers(i).Data
                            If TypeOf bData Is Binary Then
                                dps.Write(bData.getByteArray(0, -1), 0, bData.Count)
                            End If
                        End If
                End Select
            Next
            ' Rewinding lets a decoder read from the start.
            dps.Flush()
            dps.Position = 0

            Return dps
        End Function
#End Region

#Region "GetEncoderInfo"
        ''' <summary>
        ''' Looks up the GDI+ encoder for a MIME type. The last MIME type and its result are kept in
        ''' Static locals shared by every call, so a repeat request returns the cached codec, even a
        ''' cached Nothing.
        ''' </summary>
        Public Shared Function GetEncoderInfo(sMimeType As String) As System.Drawing.Imaging.ImageCodecInfo
            Static sLastMime As String = qi.gdo("")
            Static iiCodec As System.Drawing.Imaging.ImageCodecInfo = Nothing
            Dim i As Integer
            Dim j() As System.Drawing.Imaging.ImageCodecInfo

            If sMimeType = sLastMime Then Return iiCodec
            sLastMime = sMimeType

            j = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
            For i = 0 To j.Length - 1
                If j(i).MimeType = sMimeType Then
                    iiCodec = j(i)
                    Return iiCodec
                End If
            Next

            iiCodec = Nothing
            Return iiCodec
        End Function

        ''' <summary>
        ''' Only a found encoder is cached. If none matches, Nothing is not stored, and each later
        ''' call scans the encoders again.
        ''' </summary>
        Public Shared Function GetEncoderInfo() As System.Drawing.Imaging.ImageCodecInfo
            Static ImageCodecInfos As System.Drawing.Imaging.ImageCodecInfo = Nothing
            Dim i As Integer
            Dim j() As System.Drawing.Imaging.ImageCodecInfo

            If Not ImageCodecInfos Is Nothing Then
                Return ImageCodecInfos
            End If
            j = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
            For i = 0 To j.Length - 1
                If j(i).MimeType = qi.gdo("") Then
                    ImageCodecInfos = j(i)
                    Return ImageCodecInfos
                End If
            Next

            Return ImageCodecInfos
        End Function
#End Region

#Region "JPEGSizeFromByteArray"
        ''' <summary>
        ''' Walks the segments from the start until a frame header and returns its width and height.
        ''' Truncated or malformed input, or reaching SOS first, returns Nothing, which for the Size
        ''' structure is 0 by 0.
        ''' </summary>
        Public Shared Function JPEGSizeFromByteArray(ByVal data() As Byte) As System.Drawing.Size
            Dim m_C As New MConvert
            Dim _Len As Integer = data.Length
            Dim _pos As Integer = 0

            Do While _pos < _Len
                'Every marker begins with an FF (255), skip it
                If data(_pos) = &HFF Then _pos += 1

                If _pos >= _Len Then Return Nothing

                Select Case data(_pos)
                    Case JPEG_Marker.SOI, JPEG_Marker.EOI
                        'There is NO LENGTH
                        _pos += 1
                    ' The 16-bit value read after the SOF code must be at least 8 and must stay
                    ' inside the array before SOFx parses the header.
                    Case JPEG_Marker.SOF0 To JPEG_Marker.SOF15
                        _pos += 1
                        If _pos + 2 >= _Len Then Return Nothing
                        Dim iSofLen As Integer = m_C.getUShort(data, _pos + 1)
                        If iSofLen < 8 OrElse _pos + 1 + iSofLen > _Len Then Return Nothing
                        Dim ss As New SOFx(data(_pos), data, _pos + 2)
                        Return New System.Drawing.Size(ss.Width, ss.Height)
                    ' Reaching SOS means no frame header came before the scan.
                    Case JPEG_Marker.SOS
                        'Everything from this point on must be the image data
                        Return Nothing
                    Case Else
                        _pos += 1
                        If _pos + 1 >= _Len Then Return Nothing
                        ' Other segments are skipped by their 16-bit length, which includes its
                        ' own two bytes, and a value below 2 is rejected. Example: with the length
                        ' at 20 and a value of 16, the next marker is expected at 36.
                        Dim iSegLen As Integer = m_C.getUShort(data, _pos)
                        If iSegLen < 2 Then Return Nothing
                        _pos += iSegLen
                End Select
            Loop

            Return Nothing
        End Function
#End Region

#Region "AlwaysTrue"
        Private Function AlwaysTrue() As Boolean
            Return True
        End Function
#End Region

#Region "ExifRotate"
        ''' <summary>
        ''' Turns the pixels to match the Exif orientation and resets the tag to Normal after each
        ''' handled rotation, so the image is not rotated twice. Normal counts as success, and any
        ''' other orientation value leaves bRotated False. The result is True if this image or any
        ''' further image reports True.
        ''' </summary>
        Public Function ExifRotate() As Boolean
            Dim bRotated As Boolean = False
            Dim i As Integer

            If Not _Tiff Is Nothing Then
                Select Case _Tiff.Orientation
                    Case TiffOrientation.Normal
                        bRotated = True
                    Case TiffOrientation.Rotate90
                        bRotated = Rotate(RotateDegrees.Rotate_90)
                        _Tiff.Orientation = TiffOrientation.Normal
                    Case TiffOrientation.Rotate270
                        bRotated = Rotate(RotateDegrees.Rotate_270)
                        _Tiff.Orientation = TiffOrientation.Normal
                    Case TiffOrientation.Rotate180
                        bRotated = Rotate(RotateDegrees.Rotate_180)
                        _Tiff.Orientation = TiffOrientation.Normal
                End Select
            End If

            'Rotate the other images of a multi picture file as well
            If _MPOJPEGs.Count > 1 Then
                ' Index 0 is skipped because the first MP entry is this image, as Data treats it.
                For i = 1 To _MPOJPEGs.Count - 1
                    bRotated = bRotated Or _MPOJPEGs(i).ExifRotate()
                Next
            End If

            Return bRotated
        End Function
#End Region

#Region "Flip"
        ''' <summary>
        ''' Delegates to the JPEG returned by Page(Page), and returns False when no such page
        ''' exists.
        ''' </summary>
        Public Function Flip(Page As Integer, eFlip As Flip) As Boolean
            Dim oJPEG As JPEG = Me.Page(Page)
            If oJPEG Is Nothing Then
                Return False
            End If
            Return oJPEG.Flip(eFlip)
        End Function
#End Region

#End Region

    End Class
End Namespace
