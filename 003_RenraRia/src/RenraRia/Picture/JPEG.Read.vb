Imports System.ComponentModel

Namespace RenraRia.Picture
    Partial Public Class JPEG

        Protected Const CLASS_NAME As String = "JPEG"
        ''' <summary>Name of the APP13 resource that holds the MD5 digest of the IPTC data.</summary>
        Protected Const mv_strIPTCHash As String = App13.NameResoursesName
        ''' <summary>Name of the APP13 resource that holds the IPTC-NAA record.</summary>
        Protected Const mv_strIPTCTag As String = "0404"
        ''' <summary>Header of an APP2 segment with a piece of an ICC profile (then sequence number and count).</summary>
        Protected Const mv_strICCMarker As String = "ICC_PROFILE" & vbNullChar
        ''' <summary>Header of an APP1 segment with an XMP packet.</summary>
        Protected Const strNamespace_Adobe_xap As String = "http://ns.adobe.com/xap/1.0/"
        ''' <summary>Signatures of the APP0 (JFIF) and APP13 (Photoshop) segments, upper case.</summary>
        Protected Const strSig_app0 As String = "JFIF"
        Protected Const strSig_app13 As String = "PHOTOSHOP 3.0"
        ''' <summary>Header of an APP13 segment (Photoshop image resources).</summary>
        Public Const JPEG_App13_ID As String = "Photoshop 3.0"

        ''' <summary>The Multi-Picture Format structure (APP2 "MPF") of an MPO.</summary>
        Protected _MPF As Tiff = Nothing

        ''' <summary>
        ''' Reads the segments of a JPEG stream into the marker list: the Exif (APP1) segment is read as Tiff, the frame
        ''' header (SOFx) gives size and subsampling, and the entropy-coded data after each SOS is kept as a DATA marker.
        ''' </summary>
        Protected Sub Create(ByVal Data As Binary)
            Static DebugPrefix As String = CLASS_NAME & "::Create: "
            mv_aMarkers.Clear()
            mv_bInit = False
            If Data Is Nothing OrElse Data.Count < 4 Then
                [Error].Raise(&H80040001, _Resources(ResourceIndex.EmptyStream), DebugPrefix, 0)
                Exit Sub
            End If

            Dim buf() As Byte = Data.getByteArray(0, -1)
            Dim len As Integer = buf.Length
            If buf(0) <> &HFF OrElse buf(1) <> JPEG_Marker.SOI Then
                [Error].Raise(&H80040001, _Resources(ResourceIndex.NoJPEG), DebugPrefix, 0)
                Exit Sub
            End If
            mv_aMarkers.Add(New JPEGMarker(JPEG_Marker.SOI, New Binary(Nothing, ByteOrder.BigEndian, "SOI", BinaryCharSet.Default, -1)))

            Dim pos As Integer = 2
            Do While pos + 1 < len
                If buf(pos) <> &HFF Then
                    [Error].Raise(&H80040002, _Resources(ResourceIndex.NoValidMarker), DebugPrefix, pos)
                    Exit Do
                End If
                While pos + 1 < len AndAlso buf(pos + 1) = &HFF
                    pos += 1 ' fill bytes
                End While
                If pos + 1 >= len Then Exit Do
                Dim mk As JPEG_Marker = CType(buf(pos + 1), JPEG_Marker)
                pos += 2

                Select Case mk
                    Case JPEG_Marker.EOI
                        mv_aMarkers.Add(New JPEGMarker(JPEG_Marker.EOI, New Binary(Nothing, ByteOrder.BigEndian, "EOI", BinaryCharSet.Default, -1)))
                        Exit Do
                    Case JPEG_Marker.TEM, JPEG_Marker.RST0 To JPEG_Marker.RST7
                        Continue Do
                End Select

                If pos + 2 > len Then Exit Do
                Dim segLen As Integer = (CInt(buf(pos)) << 8) Or buf(pos + 1)
                If segLen < 2 OrElse pos + segLen > len Then
                    [Error].Raise(&H80040003, _Resources(ResourceIndex.DataIncomplete), DebugPrefix, mk.ToString & ";" & pos.ToString)
                    Exit Do
                End If
                Dim seg(segLen - 3) As Byte
                Array.Copy(buf, pos + 2, seg, 0, segLen - 2)
                Dim m As New JPEGMarker(mk, New Binary(seg, ByteOrder.BigEndian, mk.ToString, BinaryCharSet.Default, -1))
                mv_aMarkers.Add(m)
                pos += segLen

                Select Case mk
                    Case JPEG_Marker.APP1
                        ' An Exif segment: 6 bytes of header ("Exif" and two zero bytes), then a TIFF header (II or MM, 42).
                        If _ExifMarker Is Nothing AndAlso seg.Length > 14 AndAlso IsTiffHeader(seg, 6) Then
                            _ExifMarker = m
                            ReadExifMarker(m)
                        End If
                    Case JPEG_Marker.APP2
                        If seg.Length > mv_strICCMarker.Length AndAlso System.Text.Encoding.ASCII.GetString(seg, 0, mv_strICCMarker.Length) = mv_strICCMarker Then
                            _ICCExists = True
                        End If
                    Case JPEG_Marker.SOF0 To JPEG_Marker.SOF3, JPEG_Marker.SOF5 To JPEG_Marker.SOF7, JPEG_Marker.SOF9 To JPEG_Marker.SOF11, JPEG_Marker.SOF13 To JPEG_Marker.SOF15
                        If mv_oSOF Is Nothing Then
                            mv_oSOF = New SOFx(mk, m.Data)
                            _SOFType = mk
                            _SubSampling = mv_oSOF.YSampling
                        End If
                    Case JPEG_Marker.SOS
                        ' The entropy-coded data runs up to the next marker that is neither a stuffed 00 nor a restart marker.
                        Dim start As Integer = pos
                        Do While pos + 1 < len
                            If buf(pos) = &HFF Then
                                Dim nx As Byte = buf(pos + 1)
                                If nx <> 0 AndAlso Not (nx >= JPEG_Marker.RST0 AndAlso nx <= JPEG_Marker.RST7) AndAlso nx <> &HFF Then Exit Do
                            End If
                            pos += 1
                        Loop
                        If pos + 1 >= len Then pos = len
                        Dim scan(pos - start - 1) As Byte
                        Array.Copy(buf, start, scan, 0, pos - start)
                        mv_aMarkers.Add(New JPEGMarker(JPEG_Marker.DATA, New Binary(scan, ByteOrder.BigEndian, "DATA", BinaryCharSet.Default, -1)))
                End Select
            Loop

            mv_bInit = mv_oSOF IsNot Nothing
            If Not mv_bInit Then [Error].Raise(&H80040004, _Resources(ResourceIndex.NoMarker), DebugPrefix, 0)
            mv_bDirty = False
        End Sub

        Private Shared Function IsTiffHeader(ByVal b As Byte(), ByVal p As Integer) As Boolean
            If b(p) = &H49 AndAlso b(p + 1) = &H49 Then Return b(p + 2) = 42 AndAlso b(p + 3) = 0
            If b(p) = &H4D AndAlso b(p + 1) = &H4D Then Return b(p + 2) = 0 AndAlso b(p + 3) = 42
            Return False
        End Function

        ''' <summary>
        ''' Writes the MP entries (tag MPEntry) and their number (tag NumberOfImages) into the MPF structure.
        ''' </summary>
        Protected Sub WriteMPEntries()
            If _MPF Is Nothing Then Exit Sub
            Dim d As New Binary(Nothing, _MPF.ByteOrder, "MPEntry", BinaryCharSet.Default, -1)
            For Each e As MPEntry In _MPEntries
                d.Add(e.Data(_MPF.ByteOrder))
            Next
            With _MPF.Page(0)
                .TagAdd(ExifTag.MPFNumberOfImages, CUInt(_MPEntries.Count), TIFF_IFDType.LONG)
                .TagAdd(ExifTag.MPFEntry, d.toArray, TIFF_IFDType.UNDEFINED)
            End With
        End Sub

        ''' <summary>
        ''' Deletes a page (an image of the MPO) with its MP entry.
        ''' </summary>
        Public Function PageDelete(ByVal Index As Integer) As Boolean
            If Index <= 0 OrElse Index >= _MPEntries.Count Then Return False
            _MPEntries.RemoveAt(Index)
            If Index < _MPOJPEGs.Count Then _MPOJPEGs.RemoveAt(Index)
            WriteMPEntries()
            mv_bDirty = True
            Return True
        End Function

        ''' <summary>
        ''' Makes a picture into an Exif (DCF) thumbnail: 160 x 120 pixels, the picture fitted in and the rest black.
        ''' </summary>
        Public Shared Sub MakeExifThumb(ByRef Img As Image)
            If Img Is Nothing Then Exit Sub
            Dim thumb As New Bitmap(160, 120, Imaging.PixelFormat.Format24bppRgb)
            Dim f As Double = System.Math.Min(160 / Img.Width, 120 / Img.Height)
            Dim w As Integer = CInt(Img.Width * f), h As Integer = CInt(Img.Height * f)
            Using g As Graphics = Graphics.FromImage(thumb)
                g.Clear(Color.Black)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.DrawImage(Img, (160 - w) \ 2, (120 - h) \ 2, w, h)
            End Using
            Img.Dispose()
            Img = thumb
        End Sub

        ''' <summary>
        ''' Puts a thumbnail of the picture (at most 160 pixels) into the Exif data (ThumbType.Exif) or an APP0 JFXX
        ''' segment (ThumbType.JPEG); IfNotExist keeps a thumbnail the picture has.
        ''' </summary>
        Public Function ThumbnailCreate(ByVal Kind As ThumbType, ByVal Method As ThumbCreate) As Boolean
            If Method = ThumbCreate.IfNotExist AndAlso ThumbnailExists() <> ThumbType.NoThumb Then Return False
            Dim full As Bitmap = Picture
            If full Is Nothing Then Return False
            Dim thumb As Image = RenraRia.Picture.Picture.FastResize(full, New Size(160, 160))
            If Kind = ThumbType.Exif AndAlso Not HasExif() Then ExifCreate()
            Return MakeThumb(thumb, If(Kind = ThumbType.JPEG, ThumbType.JPEG, ThumbType.Exif))
        End Function

        Private Function ThumbnailCallback() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' The description of an arrangement type (its Description attribute).
        ''' </summary>
        Private Shared Function Attributes(ByVal T As System.Type) As DescriptionAttribute
            Return CType(System.Attribute.GetCustomAttribute(T, GetType(DescriptionAttribute)), DescriptionAttribute)
        End Function

        <Description("Side by side, parallel view")> Private NotInheritable Class SideBySideArrangementParallel
        End Class
        <Description("Side by side, cross view")> Private NotInheritable Class SideBySideArrangementCrossview
        End Class
        <Description("Over/under, parallel view")> Private NotInheritable Class OverUnderArrangementParallel
        End Class
        <Description("Over/under, cross view")> Private NotInheritable Class OverUnderArrangementCrossview
        End Class
        <Description("Interleaved")> Private NotInheritable Class InterleavedArrangement
        End Class

    End Class
End Namespace

Namespace RenraRia.IxteRio
    Friend Module JPEGTexts
        Friend Const StrJPEGNewCommentIndexInfo As String = "A new comment must take the index after the last comment."
    End Module
End Namespace
