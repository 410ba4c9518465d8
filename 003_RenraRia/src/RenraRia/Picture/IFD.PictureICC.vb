#Region "Imports Statements"

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices
Imports RenraRia.Picture.ColorProfile
Imports RenraRia.Picture.ColorProfile.CMS
Imports RenraRia.Localization
Imports ZLibNet

#End Region

Namespace RenraRia.Picture

    Partial Public Class IFD
        Implements UNI_IFD, ILocalizationResource

#Region "Picture/Thumbnail Functions"

        ''' <summary>
        ''' Returns this IFD's image scaled to fit MaxSize, decoded according to the Compression
        ''' tag. Uncompressed data is turned into a GDI+ bitmap here, JPEG thumbnails and strips go
        ''' through Bitmap or the JPEG class, and other compressions are decoded by GDI+ from a
        ''' temporary Tiff built around this IFD. HasAlpha receives whether the decoded pixel format
        ''' has alpha.
        ''' </summary>
        Public Function Picture(ByVal MaxSize As Size, Optional ByRef HasAlpha As Boolean = False) As Bitmap
            Dim TargetSize As Size
            Try
                ' For ThumbJpeg, TargetSize stays empty here and is taken from the decoded bitmap
                ' later.
                If CInt(Tag(ExifTag.Compression).Value) <> TIFF_Compression.ThumbJpeg Then _
                    TargetSize = New Size(CInt(Tag(ExifTag.ImageWidth).Value), CInt(Tag(ExifTag.ImageLength).Value))
            Catch ex As NullReferenceException
                ' A missing Compression, ImageWidth or ImageLength tag surfaces as a
                ' NullReferenceException; it is raised through Root.Error and the result is
                ' Nothing.
                Root.Error.Raise(-2147221474, "", "", MaxSize.ToString)
                Return Nothing
            End Try
            Dim sourceFormat As IFDTag = TryCast(Tag(ExifTag.Compression), IFDTag)
            Dim tb As Bitmap = Nothing
            If sourceFormat IsNot Nothing Then
                Select Case CType(sourceFormat.Value, TIFF_Compression)
                    Case TIFF_Compression.None
                        ' If MaxSize is at least as wide or at least as tall as the image, the
                        ' parameterless Picture overload's full-size image is returned. This path
                        ' skips the ICC and resize steps at the end, and HasAlpha comes from the
                        ' pixel format of the first call.
                        If MaxSize.Width >= TargetSize.Width OrElse MaxSize.Height >= TargetSize.Height Then
                            tb = Picture()
                            HasAlpha = IsAlphaFormat(tb.PixelFormat)
                            Return Picture()
                        End If
                        Dim SourceRatio As New SizeF
                        ' Per-axis reduction factors, e.g. a 4000×3000 image with a 500×500
                        ' MaxSize gives 8 and 6.
                        SourceRatio.Width = CSng(TargetSize.Width / MaxSize.Width)
                        SourceRatio.Height = CSng(TargetSize.Height / MaxSize.Height)
                        Dim IFDData() As Byte = {}
                        Dim SampleFormat As Integer
                        Dim bpp As Integer = GetBitsPerPixel(SampleFormat)
                        ' 32- and 40-bit pixels are not converted here; they are encoded into a
                        ' Tiff and decoded by GDI+.
                        If bpp = 32 OrElse bpp = 40 Then GoTo ConvertWithTiff
                        Dim Palette() As Color = {}
                        Dim DestSize As Size
                        Dim FMT As PixelFormat
                        Dim lLeft As Integer
                        ' When one axis must shrink by 8 or more and pixels have 16 or more bits,
                        ' only every ScaleRatio-th pixel and row is read. ScaleRatio is half the
                        ' smaller factor: for 8 and 6, CInt(6) >> 1 = 3, giving a 1333×1000
                        ' destination.
                        If (SourceRatio.Width >= 8 OrElse SourceRatio.Height >= 8) AndAlso bpp > 15 Then
                            Dim ScaleRatio As Integer = CInt(IIf(SourceRatio.Width < SourceRatio.Height, SourceRatio.Width, SourceRatio.Height)) >> 1
                            DestSize = New Size(TargetSize.Width \ ScaleRatio, TargetSize.Height \ ScaleRatio)
                            Dim DestScanLineWidth As Integer = GetScanLineWidth(DestSize.Width, bpp)
                            Dim SourceScanLineWidth As Integer = GetScanLineWidth(TargetSize.Width, bpp)
                            Array.Resize(IFDData, DestScanLineWidth * DestSize.Height)
                            ' Bytes per pixel, e.g. 3 for 24 bits. GSSLStride steps over
                            ' ScaleRatio source pixels, and StripByteOffset over ScaleRatio source
                            ' rows.
                            Dim SampleBytes As Integer = (bpp + 7) >> 3
                            Dim GSSLStride As Integer = ScaleRatio * SampleBytes
                            Dim StripByteOffset As Integer = ScaleRatio * SourceScanLineWidth
                            ' Each destination row is filled by addStripPart from the source
                            ' position lLeft, which then advances by ScaleRatio unpadded source
                            ' scan lines.
                            For DestScanLine As Integer = 0 To IFDData.GetUpperBound(0) Step DestScanLineWidth
                                addStripPart(lLeft, IFDData, DestScanLine, SampleBytes, GSSLStride, SourceScanLineWidth)
                                lLeft += StripByteOffset
                            Next
                        Else
                            ' Without subsampling, the whole strip data is used at full size.
                            IFDData = GetStripData.getByteArray(-1, -1)
                            DestSize = TargetSize
                        End If
                        ' bottomUp1 marks buffers that were reversed byte by byte and must be
                        ' turned 180° after copying.
                        Dim isAlpha1 As Boolean = False, bottomUp1 As Boolean = False
                        Select Case bpp
                            Case 1
                                ' Bilevel images get a two-entry palette from the photometric
                                ' interpretation. With Palette interpretation the ColorMap tag is
                                ' used; otherwise no palette is set.
                                If TagExists(ExifTag.PhotometricInterpretation) Then
                                    Select Case CType(Tag(ExifTag.PhotometricInterpretation).Value,
                                                TIFF_PhotoMetricInterpretation)
                                        Case TIFF_PhotoMetricInterpretation.BlackIsNull
                                            ReDim Palette(1)
                                            Palette(0) = Color.Black
                                            Palette(1) = Color.White
                                        Case TIFF_PhotoMetricInterpretation.WhiteIsNull
                                            ReDim Palette(1)
                                            Palette(0) = Color.White
                                            Palette(1) = Color.Black
                                        Case TIFF_PhotoMetricInterpretation.Palette
                                            Palette = ColorMap()
                                    End Select
                                End If
                                FMT = PixelFormat.Format1bppIndexed
                            Case 4
                                If TagExists(ExifTag.PhotometricInterpretation) Then
                                    Select Case CType(Tag(ExifTag.PhotometricInterpretation).Value,
                                                TIFF_PhotoMetricInterpretation)
                                        Case TIFF_PhotoMetricInterpretation.BlackIsNull
                                            ReDim Palette(15)
                                            For i = 0 To Palette.GetUpperBound(0)
                                                ' i*17 spreads the 16 levels evenly from 0 to 255
                                                ' (15*17 = 255).
                                                Palette(i) = Color.FromArgb(255, i * 17, i * 17, i * 17)
                                            Next
                                        Case TIFF_PhotoMetricInterpretation.WhiteIsNull
                                            ReDim Palette(15)
                                            For i = 0 To Palette.GetUpperBound(0)
                                                Palette(i) = Color.FromArgb(255, 255 - (i * 17), 255 - (i * 17),
                                                                            255 - (i * 17))
                                            Next
                                        Case TIFF_PhotoMetricInterpretation.Palette
                                            Palette = ColorMap()
                                    End Select
                                End If
                                FMT = PixelFormat.Format4bppIndexed
                            Case 8
                                If TagExists(ExifTag.PhotometricInterpretation) Then
                                    Select Case CType(Tag(ExifTag.PhotometricInterpretation).Value,
                                                TIFF_PhotoMetricInterpretation)
                                        Case TIFF_PhotoMetricInterpretation.BlackIsNull
                                            ReDim Palette(255)
                                            For i = 0 To Palette.GetUpperBound(0)
                                                Palette(i) = Color.FromArgb(255, i, i, i)
                                            Next
                                        Case TIFF_PhotoMetricInterpretation.WhiteIsNull
                                            ReDim Palette(255)
                                            For i = 0 To Palette.GetUpperBound(0)
                                                Palette(i) = Color.FromArgb(255, 255 - i, 255 - i, 255 - i)
                                            Next
                                        Case TIFF_PhotoMetricInterpretation.Palette
                                            Palette = ColorMap()
                                    End Select
                                End If
                                FMT = PixelFormat.Format8bppIndexed
                            Case 15
                                FMT = PixelFormat.Format16bppRgb555
                            Case 16
                                Select Case SampleFormat
                                    ' Unsigned 16-bit grey is reduced to 8 bits by keeping the
                                    ' high byte of each sample. That byte is the second of each
                                    ' pair in LSBFIRST order and the first otherwise; e.g. bytes
                                    ' 34 12 keep 12.
                                    Case 1
                                        Dim u As Integer = IFDData.Length
                                        If u Mod 1 <> 0 Then u -= u Mod 2
                                        Dim i = 0
                                        Dim c, s As Integer
                                        If Root.ByteOrder = "LSBFIRST" Then
                                            c = u - 1
                                            s = 1
                                        Else
                                            c = u - 2
                                            s = 0
                                        End If
                                        For j As Integer = s To c Step 2
                                            IFDData(i) = IFDData(j)
                                            i += 1
                                        Next
                                        ' The kept bytes fill the first half of the buffer, so the
                                        ' rest is cut off and the image is treated as 8-bit
                                        ' greyscale.
                                        Array.Resize(IFDData, IFDData.Length >> 1)
                                        bpp = 8
                                        ReDim Palette(255)
                                        For c = 0 To Palette.GetUpperBound(0)
                                            Palette(c) = Color.FromArgb(255, c, c, c)
                                        Next
                                        FMT = PixelFormat.Format8bppIndexed
                                    Case Else
                                        ' 16 bits with any other sample format are taken as RGB
                                        ' 5-6-5.
                                        FMT = PixelFormat.Format16bppRgb565
                                End Select
                            Case 24
                                bottomUp1 = True
                                ' Reversing the whole buffer turns each RGB triple into the BGR
                                ' order GDI+ expects. It also reverses pixel and row order, which
                                ' the 180° turn at the end undoes.
                                Array.Reverse(IFDData, 0, IFDData.Length)
                                FMT = PixelFormat.Format24bppRgb
                            Case 32
                                bottomUp1 = True
                                Array.Reverse(IFDData, 0, IFDData.Length)
                                FMT = PixelFormat.Format32bppRgb
                            Case 48
                                ' 48-bit RGB keeps the high byte of each 16-bit sample, starting
                                ' at byte 1 for LSBFIRST and byte 0 otherwise. The buffer is
                                ' halved to 24-bit data, then reversed like the 24-bit case.
                                If Root.ByteOrder = "LSBFIRST" Then
                                    Dim u As Integer = IFDData.Length
                                    If u Mod 6 <> 0 Then u -= u Mod 6
                                    Dim i = 0
                                    For j As Integer = 1 To u Step 2
                                        IFDData(i) = IFDData(j)
                                        i += 1
                                    Next
                                    Array.Resize(IFDData, IFDData.Length >> 1)
                                    Array.Reverse(IFDData, 0, IFDData.Length)
                                    bottomUp1 = True
                                Else
                                    Dim u As Integer = IFDData.Length
                                    If u Mod 6 <> 0 Then u -= u Mod 6
                                    Dim i = 0
                                    For j As Integer = 0 To u - 1 Step 2
                                        IFDData(i) = IFDData(j)
                                        i += 1
                                    Next
                                    Array.Resize(IFDData, IFDData.Length >> 1)
                                    Array.Reverse(IFDData, 0, IFDData.Length)
                                    bottomUp1 = True
                                End If
                                bpp = 24
                                FMT = PixelFormat.Format24bppRgb
                        End Select
                        ' TIFF rows are unpadded but bitmap rows are padded to 4 bytes, e.g. 10
                        ' pixels at 24 bits are 30 bytes stored and 32 in the bitmap. The buffer
                        ' is grown and rows are moved from last to first, so no row is overwritten
                        ' before it has been copied.
                        Dim IFDSSLW As Integer = GetScanLineWidth(DestSize.Width, bpp)
                        Dim ScanLineWidth As Integer = GetPaddedScanLineWidth(DestSize.Width, bpp)
                        Try
                            If IFDSSLW <> ScanLineWidth Then
                                Array.Resize(IFDData, ScanLineWidth * DestSize.Height)
                                Dim lPosData As Integer = ScanLineWidth * DestSize.Height - ScanLineWidth
                                Dim lPosDest As Integer = IFDSSLW * DestSize.Height - IFDSSLW
                                For i As Integer = lPosData To 0 Step -ScanLineWidth
                                    Array.Copy(IFDData, lPosDest, IFDData, i, IFDSSLW)
                                    lPosDest -= IFDSSLW
                                Next
                            End If
                        Catch ex As Exception
                            Return Nothing
                        End Try
                        tb = New Bitmap(DestSize.Width, DestSize.Height, FMT)
                        ' Palette entries are copied up to the shorter of the bitmap's palette and
                        ' the built one.
                        If Palette IsNot Nothing AndAlso Palette.Length <> 0 Then
                            Dim NewPalette As ColorPalette = tb.Palette
                            For i = 0 To Math.Min(NewPalette.Entries.GetUpperBound(0), Palette.GetUpperBound(0))
                                NewPalette.Entries(i) = Palette(i)
                            Next
                            tb.Palette = NewPalette
                            Palette = Nothing
                        End If
                        Dim bmd As BitmapData = tb.LockBits(New Rectangle(0, 0, tb.Width, tb.Height),
                                                            ImageLockMode.ReadWrite, tb.PixelFormat)
                        Dim sPtr As IntPtr = bmd.Scan0
                        Try
                            ' At most the bitmap's own byte count is copied. Stride can be
                            ' negative, hence Math.Abs.
                            Marshal.Copy(IFDData, 0, sPtr, Math.Min(IFDData.Length, Math.Abs(bmd.Stride) * bmd.Height))
                        Catch ex As Exception
                            tb.UnlockBits(bmd)
                            tb.Dispose()
                            tb = Nothing
                            bmd = Nothing
                            Return Nothing
                        End Try
                        tb.UnlockBits(bmd)
                        If bottomUp1 Then tb.RotateFlip(RotateFlipType.Rotate180FlipNone)
                        If isAlpha1 Then tb.RotateFlip(RotateFlipType.Rotate180FlipX)
                        bmd = Nothing
                    Case TIFF_Compression.ThumbJpeg
                        ' A stored thumbnail is decoded first, otherwise the strip data is decoded
                        ' as JPEG. TargetSize becomes the decoded size either way.
                        If ThumbNailExists() Then
                            tb = New Bitmap(New MemoryStream(ThumbNail.getByteArray(-1, -1), False), Root.UseICCProfile)
                            TargetSize = tb.Size
                        Else
                            Dim ms As Binary = GetStripData()
                            Try
                                If ms IsNot Nothing AndAlso ms.Count <> 0 Then _
                                    tb = New Bitmap(New MemoryStream(ms.getByteArray(-1, -1), False))
                                TargetSize = tb.Size
                            Finally
                                ms = Nothing
                            End Try
                        End If
                    Case TIFF_Compression.Jpeg
                        sourceFormat = Tag(ExifTag.BitsPerSample)
                        ' Only JPEG with three 8-bit samples is decoded here, via the JPEG class
                        ' with this IFD's ICC data, and returned without the resize below. Other
                        ' JPEG layouts leave tb Nothing, so the method returns Nothing.
                        If sourceFormat IsNot Nothing AndAlso sourceFormat.Length = 3 AndAlso
                           CInt(CType(sourceFormat.Value, Array).GetValue(0)) = 8 Then
                            Dim JH As New JPEG(GetStripData) With {.UseICCProfile = Root.UseICCProfile}
                            If ICCExists() Then JH.ICCData = ICCData
                            HasAlpha = False
                            Return JH.Picture
                        End If
                    Case Else
' Other compressions: a new Tiff gets this IFD as its root in the local byte order if one is set,
' else the container's. SubfileType 0 is added, and GDI+ decodes the resulting stream.
ConvertWithTiff:
                        Try
                            Dim v As New Tiff
                            Dim endian As String
                            If String.IsNullOrEmpty(mv_LocalByteOrder) Then
                                endian = ByteOrder()
                            Else
                                endian = mv_LocalByteOrder
                            End If
                            v.ReplaceRootIFD(Me, endian)
                            v.Page(0).TagAdd(ExifTag.SubfileType, 0, Nothing)
                            Using s = v.Data.Stream
                                Try
                                    tb = CType(Image.FromStream(s, False), Bitmap)
                                Catch ex As Exception
                                    Return Nothing
                                Finally
                                    v = Nothing
                                    s.Close()
                                End Try
                            End Using
                        Catch ex As Exception
                            Return Nothing
                        End Try
                End Select
            End If
            ' Common end for the bitmaps built above: HasAlpha is read from the bitmap, and the
            ' ICC profile is applied when the root enables it and a profile exists. The image is
            ' then resized to MaxSize, and tb is disposed whether or not resizing succeeds.
            If tb Is Nothing Then Return Nothing
            Try
                HasAlpha = IsAlphaFormat(tb.PixelFormat)
                If Root.UseICCProfile AndAlso ICCExists() Then
                    ApplyICCProfile(tb, ICCData,
                                    CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                End If
                Return Tiff.FastResize(tb, MaxSize, True)
            Finally
                tb.Dispose()
            End Try
        End Function

#End Region

#Region "ICC Profile Functions"

        ''' <summary>
        ''' A profile counts as present whenever the InterColorProfileOffset tag exists, whatever
        ''' its length.
        ''' </summary>
        Public Overridable Function ICCExists() As Boolean
            Return TagExists(ExifTag.InterColorProfileOffset)
        End Function

        Public Overridable Property ICCData() As Binary
            Get
                ' The profile bytes are the tag's value, wrapped in a Binary. A length of 0 gives
                ' Nothing; a length of 1 is read as a single byte, not an array.
                If TagExists(ExifTag.InterColorProfileOffset) Then
                    Dim t As IFDTag = Tag(ExifTag.InterColorProfileOffset)
                    Select Case t.Length
                        Case 0
                            Return Nothing
                        Case 1
                            REM If length is 1, data might not be at offset. Try using byte as data.
                            Dim _tag_Data(0) As Byte
                            _tag_Data(0) = DirectCast(t.Value, Byte)
                            Return New Binary(_tag_Data, "LSBFIRST", "", BinaryCharSet.Default, -1)
                        Case Else
                            Return New Binary(CType(t.Value, Byte()), "LSBFIRST", "", BinaryCharSet.Default, -1)
                    End Select
                End If
                Return Nothing
            End Get
            Set(value As Binary)
                ' Setting replaces the tag's value or adds the tag, then marks the root dirty so
                ' the change is written.
                If TagExists(ExifTag.InterColorProfileOffset) Then
                    Tag(ExifTag.InterColorProfileOffset).Value = value
                Else
                    TagAdd(ExifTag.InterColorProfileOffset, value, Nothing)
                End If
                If Root IsNot Nothing Then Root.Dirty = True
            End Set
        End Property

#End Region

    End Class

End Namespace
