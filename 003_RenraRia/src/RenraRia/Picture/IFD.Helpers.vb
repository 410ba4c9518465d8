Imports System.Drawing.Imaging

Namespace RenraRia.Picture

    Partial Public Class IFD
        ''' <summary>Cultures of the IFD's resource texts and their resource group.</summary>
        Protected Const BelarusianLanguageCode As String = "be"
        Protected Const RussianLanguageCode As String = "ru"
        Protected Const LanguageGroupClassName As String = "IFD"

        ''' <summary>
        ''' Collects the errors the data raises while this IFD reads it: they are counted and kept in mv_oErr, which
        ''' the reader then reports for the tag or the IFD; the error is not raised further.
        ''' </summary>
        Protected Function ErrorHandler(ByVal e As ErrorSingle) As Boolean
            mv_ErrCount += 1
            If mv_oErr Is Nothing Then
                mv_oErr = e
            Else
                mv_oErr.Description &= "; " & e.Description
            End If
            Return False
        End Function

        ''' <summary>Bits of one pixel: the bits of all samples (BitsPerSample); BitsUsed gets the bits of the first sample.</summary>
        Public Function BitsPerPixel(Optional ByRef BitsUsed As Integer = 0) As Integer
            Dim t As IFDTag = Tag(ExifTag.BitsPerSample)
            Dim samples As Integer = 1
            If TagExists(ExifTag.SamplesPerPixel) Then samples = CInt(Tag(ExifTag.SamplesPerPixel).Value)
            If t Is Nothing Then
                BitsUsed = 1
                Return samples
            End If
            Dim total As Integer = 0
            If TypeOf t.Value Is Array Then
                Dim a As Array = CType(t.Value, Array)
                For i As Integer = 0 To a.Length - 1
                    total += CInt(a.GetValue(i))
                Next
                BitsUsed = CInt(a.GetValue(0))
                If a.Length < samples Then total += (samples - a.Length) * BitsUsed
            Else
                BitsUsed = CInt(t.Value)
                total = BitsUsed * samples
            End If
            Return total
        End Function

        ''' <summary>Bits of one pixel; SampleFormat gets the tag SampleFormat (1: unsigned integer where it is missing).</summary>
        Protected Function GetBitsPerPixel(ByRef SampleFormat As Integer) As Integer
            SampleFormat = 1
            If TagExists(ExifTag.SampleFormat) Then
                Dim v As Object = Tag(ExifTag.SampleFormat).Value
                SampleFormat = If(TypeOf v Is Array, CInt(CType(v, Array).GetValue(0)), CInt(v))
            End If
            Return BitsPerPixel()
        End Function

        Protected Function GetBytesPerPixel(ByRef SampleFormat As Integer) As Integer
            Return (GetBitsPerPixel(SampleFormat) + 7) \ 8
        End Function

        ''' <summary>Bytes of a row of 'Count' pixels of 'BytesPerPixel' bytes.</summary>
        Protected Shared Function GetRowByteCount(ByVal Count As Integer, ByVal BytesPerPixel As Integer) As Integer
            Return Count * BytesPerPixel
        End Function

        ''' <summary>Bytes of a scan line as stored in TIFF (no padding).</summary>
        Protected Shared Function GetScanLineWidth(ByVal Width As Integer, ByVal BitsPerPixel As Integer) As Integer
            Return (Width * BitsPerPixel + 7) \ 8
        End Function

        ''' <summary>Bytes of a scan line of a bitmap (padded to four bytes).</summary>
        Protected Shared Function GetPaddedScanLineWidth(ByVal Width As Integer, ByVal BitsPerPixel As Integer) As Integer
            Return ((Width * BitsPerPixel + 31) \ 32) * 4
        End Function

        ''' <summary>Bits of one pixel of the first page: index 0 is the picture, the bits of all its samples.</summary>
        Private Function PictureBitsPerPixel(ByVal Index As Integer) As Integer
            Return BitsPerPixel()
        End Function

        ''' <summary>Bytes of an uncompressed row of 'Width' pixels.</summary>
        Private Shared Function UncompressedRowBytes(ByVal Width As Integer, ByVal BitsPerPixel As Integer) As Integer
            Return GetScanLineWidth(Width, BitsPerPixel)
        End Function
    End Class

    Partial Public Class IFDTag
        ''' <summary>The value does not fit into the 4 bytes of the entry and is stored at an offset.</summary>
        Public ReadOnly Property IsOffset As Boolean
            Get
                Return CLng(Width) * CLng(Length) > 4
            End Get
        End Property

        ''' <summary>The IFD is the GPS IFD: the value of a GPSInfo tag (its parent tag or a tag of its parent IFD).</summary>
        Protected Shared Function IsGPSIFD(ByVal d As IFD) As Boolean
            If d Is Nothing Then Return False
            Dim pt As IFDTag = TryCast(d.Parent, IFDTag)
            If pt IsNot Nothing Then Return pt.Tag = ExifTag.GPSInfoIFDPointer
            Dim pd As IFD = TryCast(d.Parent, IFD)
            If pd Is Nothing OrElse Not pd.TagExists(ExifTag.GPSInfoIFDPointer) Then Return False
            Return pd.Tag(ExifTag.GPSInfoIFDPointer).Value Is d
        End Function

        ''' <summary>UTF-8 text tags (Exif 3) may be written.</summary>
        Protected Function IsUTF8Allowed() As Boolean
            Return Root IsNot Nothing AndAlso Root.UseEXIF3UTFTagTypes
        End Function

        ''' <summary>A text value loses the terminator the writer puts after it (and NULs); other values stay as they are.</summary>
        Protected Shared Function CheckString(ByVal Value As Object) As Object
            If TypeOf Value Is String Then Return CStr(Value).TrimEnd(gdo(ChrW(1)).ToCharArray).TrimEnd(ChrW(0))
            Return Value
        End Function
    End Class

    Partial Public Class Tiff
        ''' <summary>IDName of RAW containers (see the Picture's type).</summary>
        Friend Const ID_FUJI As String = "RAF"
        Friend Const ID_OLYMPUS As String = "OLYMPUS"
        Friend Const ID_ORF As String = "ORF"
        Friend Const ID_CRW As String = "CRW"

        ''' <summary>
        ''' Takes over the metadata of another TIFF: the tags of its first page that do not describe the image data,
        ''' with the Exif, GPS and interoperability IFDs (copied); tags of the same number are replaced.
        ''' </summary>
        Public Function ExifImport(ByVal Source As Tiff, Optional ByVal ID As UShort = ID_TIFF, Optional ByVal Name As String = "EXIF", Optional ByVal MetaDataOnly As Boolean = True) As Boolean
            If Source Is Nothing OrElse Source.Pages = 0 Then Return False
            Dim src As IFD = Source.Page(0)
            If mv_IFD Is Nothing Then
                mv_IFD = New IFD(Me, Me, "")
                mv_IFD.PageNr = 0
            End If
            Dim tags As IFDTag() = CType(src.Tags(VariantType.Object), IFDTag())
            If tags Is Nothing Then Return False
            For Each t As IFDTag In tags
                If MetaDataOnly AndAlso IsImageDataTag(CType(t.Tag, ExifTag)) Then Continue For
                If TypeOf t.Value Is IFD Then
                    mv_IFD.TagAdd(CType(t.Tag, ExifTag), CType(t.Value, IFD).Clone(Me, mv_IFD), TIFF_IFDType.Auto)
                ElseIf TypeOf t.Value Is MakerNotes Then
                    Continue For
                Else
                    mv_IFD.TagAdd(CType(t.Clone(), IFDTag))
                End If
            Next
            Dirty = True
            Return True
        End Function

        Private Shared Function IsImageDataTag(ByVal T As ExifTag) As Boolean
            Select Case T
                Case ExifTag.NewSubfileType, ExifTag.SubfileType, ExifTag.ImageWidth, ExifTag.ImageLength, ExifTag.BitsPerSample,
                     ExifTag.Compression, ExifTag.PhotometricInterpretation, ExifTag.FillOrder, ExifTag.StripOffsets, ExifTag.SamplesPerPixel,
                     ExifTag.RowsPerStrip, ExifTag.StripByteCounts, ExifTag.PlanarConfiguration, ExifTag.Predictor, ExifTag.ColorMap,
                     ExifTag.TileWidth, ExifTag.TileLength, ExifTag.TileOffsets, ExifTag.TileByteCounts, ExifTag.SubIFDS,
                     ExifTag.ExtraSamples, ExifTag.SampleFormat, ExifTag.JPEGTables, ExifTag.JPEGInterchangeFormat,
                     ExifTag.JPEGInterchangeFormatLength, ExifTag.YCbCrSubSampling, ExifTag.YCbCrPositioning
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Brightness (added), contrast (factor) and gamma of a picture, e.g. for a RAW thumbnail.
        ''' </summary>
        Protected Shared Function AdjustImage(ByVal Source As Bitmap, ByVal Brightness As Single, ByVal Contrast As Single, ByVal Gamma As Single) As Bitmap
            If Source Is Nothing Then Return Nothing
            Dim result As New Bitmap(Source.Width, Source.Height, PixelFormat.Format24bppRgb)
            Dim t As Single = Brightness - (Contrast - 1.0F) / 2.0F
            Dim m As New ColorMatrix(New Single()() {
                New Single() {Contrast, 0, 0, 0, 0},
                New Single() {0, Contrast, 0, 0, 0},
                New Single() {0, 0, Contrast, 0, 0},
                New Single() {0, 0, 0, 1, 0},
                New Single() {t - 0.5F, t - 0.5F, t - 0.5F, 0, 1}})
            Using attr As New ImageAttributes()
                attr.SetColorMatrix(m)
                attr.SetGamma(1.0F / Gamma)
                Using g As Graphics = Graphics.FromImage(result)
                    g.DrawImage(Source, New Rectangle(0, 0, Source.Width, Source.Height), 0, 0, Source.Width, Source.Height, GraphicsUnit.Pixel, attr)
                End Using
            End Using
            Source.Dispose()
            Return result
        End Function

        ''' <summary>
        ''' Fills the Exif data of 'Target' from an XMP packet (the tags XMP knows).
        ''' </summary>
        Protected Shared Sub SmallFillExifFromXMP(ByVal Target As Tiff, ByVal XMPPacket As String)
            If Target Is Nothing OrElse String.IsNullOrEmpty(XMPPacket) Then Exit Sub
            Dim exported As Tiff = New XMP.ConvertToExif(New XMP.Document(XMPPacket)).Export()
            If exported IsNot Nothing Then Target.ExifImport(exported)
        End Sub
    End Class

    Partial Public Class MakerNotes
        ''' <summary>
        ''' The maker notes as read from a TIFF: their bytes are kept as they are and written back unchanged.
        ''' </summary>
        Public Sub New(ByVal Container As TiffContainer, ByVal Parent As Object, ByVal Data As TiffStruct, ByVal Start As UInteger, ByVal Length As Integer,
                       ByVal AbsoluteAddress As Boolean, ByVal MSOffset As Integer, ByVal IsDNG As Boolean)
            _Root = Container
            mv_Parent = Parent
            mv_Start = Start
            mv_MSOffset = MSOffset
            _bDNG = IsDNG
            If Data IsNot Nothing AndAlso Length > 0 Then
                mv_Data = New Binary(CType(Data.Read(TIFF_IFDType.UNDEFINED, Start, CUInt(Length)), Byte()), Data.ByteOrder, "MakerNotes", BinaryCharSet.Default, -1)
            Else
                mv_Data = New Binary(New Byte() {}, Nothing, "MakerNotes", BinaryCharSet.Default, -1)
            End If
            Try
                If Container IsNot Nothing AndAlso Container.GetIFDByDef(IFDPos.Page0) IsNot Nothing AndAlso Container.GetIFDByDef(IFDPos.Page0).TagExists(ExifTag.Make) Then
                    mv_Make = CStr(Container.GetIFDByDef(IFDPos.Page0).Tag(ExifTag.Make).Value).TrimEnd(ChrW(0))
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>Writes the maker notes at 'Offset' of the TIFF being written.</summary>
        Public Sub Write(ByVal Data As TiffStruct, ByVal Offset As UInteger)
            If mv_bIFD AndAlso mv_IFD IsNot Nothing Then
                If mv_ID IsNot Nothing AndAlso mv_ID.Count > 0 Then
                    Data.Write(TIFF_IFDType.UNDEFINED, Offset, mv_ID.toArray, CUInt(mv_ID.Count))
                    Offset += CUInt(mv_ID.Count)
                End If
                mv_IFD.Write(Data, Offset)
            ElseIf mv_Data IsNot Nothing AndAlso mv_Data.Count > 0 Then
                Data.Write(TIFF_IFDType.UNDEFINED, Offset, mv_Data.toArray, CUInt(mv_Data.Count))
            End If
        End Sub

        ''' <summary>Focus points the maker notes hold (none where they are kept only as bytes).</summary>
        Public ReadOnly Property AFData As Tiff.AFData()
            Get
                Return New Tiff.AFData() {}
            End Get
        End Property

        ''' <summary>Faces the maker notes hold (none where they are kept only as bytes).</summary>
        Public ReadOnly Property FaceData As Tiff.AFData()
            Get
                Return New Tiff.AFData() {}
            End Get
        End Property
    End Class

End Namespace
