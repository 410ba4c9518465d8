Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports RenraRia.Localization
Imports RenraRia.Picture.ColorProfile

Namespace RenraRia.Picture

    Partial Public Class IFD
        Implements UNI_IFD, ILocalizationResource

#Region "TIFF: Private fields"

#End Region

#Region "TIFF: Public Functions"

        ''' <summary>
        ''' Gets the Bitmap for the current IFD.
        ''' </summary>
        Public Function Picture() As Bitmap
            ' Decodes this directory's image into a Bitmap, choosing the path by the Compression
            ' tag. Uncompressed strips are copied straight into a GDI+ bitmap, and old-style JPEG
            ' prefers an embedded thumbnail. JPEG strips go through the JPEG class, tiles are
            ' painted onto one canvas, and other cases are rewritten as a one-page TIFF for the
            ' framework decoder. Most failures return Nothing rather than throwing.
            Dim mvarPicture As Bitmap = Nothing
            Dim Compression As TIFF_Compression = 0


            Dim mvarCompression As IFDTag = Me.Tag(ExifTag.Compression)
            ' Without a Compression tag the data is treated as uncompressed.
            Compression = TIFF_Compression.None
            If (mvarCompression IsNot Nothing) Then
                If (TypeOf mvarCompression Is IFDTag) Then
                    Compression = DirectCast(mvarCompression.Value, TIFF_Compression)
                End If
            End If
            Dim mvarPixelFormat As PixelFormat
            Dim BitsUsed As Integer
            Select Case Compression
                Case TIFF_Compression.None
                    If (Me.mv_Strips.Length <= 0) Then
                        Return Nothing
                    End If

                    Dim SData() As Byte = {}
                    Dim ImageSize As Size
                    Dim BitsPerPixel As Integer
                    Dim FlipHorizontal, FlipVertical As Boolean
                    Dim Palette() As Color = {}
                    Try
                        ImageSize = New Size(CInt(Me.Tag(ExifTag.ImageWidth).Value), CInt(Me.Tag(ExifTag.ImageHeight).Value))
                        ' BitsPerPixel also fills BitsUsed through ByRef, and the 16-bit branch
                        ' below relies on that value.
                        BitsPerPixel = Me.BitsPerPixel(BitsUsed)

                        ' 32- and 48-bit images leave the raw path for the general decoder before
                        ' any strip data is read.
                        Select Case BitsPerPixel
                            Case 32, 48
                                GoTo DecodeAsTiff
                            Case Else

                        End Select
                    Catch
                        Return Nothing
                    End Try

                    Dim Data As Binary
                    Try
                        ' All strips are read as one byte array; the padding step below treats
                        ' rows as following each other ScanWidth bytes apart.
                        Data = Me.GetStripData
                        SData = Data.getByteArray(0, -1)
                    Catch ex As Exception
                        If SData IsNot Nothing Then
                            If SData.Length > 0 Then
                                SData = Nothing
                            End If
                        End If
                        Return Nothing
                    Finally
                        Data = Nothing
                    End Try

                    FlipHorizontal = False
                    FlipVertical = False

                    Select Case BitsPerPixel
                        Case 1
                            If (Me.TagExists(ExifTag.PhotometricInterpretation)) Then
                                ' BlackIsNull and WhiteIsNull decide whether index 0 is black or
                                ' white, and Palette takes its colors from ColorMap. Any other
                                ' interpretation leaves Palette empty, so the bitmap keeps its
                                ' default palette.
                                Select Case DirectCast(Me.Tag(ExifTag.PhotometricInterpretation).Value, TIFF_PhotoMetricInterpretation)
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
                            mvarPixelFormat = PixelFormat.Format1bppIndexed
                        Case 4
                            If (Me.TagExists(ExifTag.PhotometricInterpretation)) Then
                                Select Case DirectCast(Me.Tag(ExifTag.PhotometricInterpretation).Value, TIFF_PhotoMetricInterpretation)
                                    Case TIFF_PhotoMetricInterpretation.BlackIsNull
                                        ReDim Palette(15)
                                        For I As Integer = 0 To Palette.GetUpperBound(0)
                                            ' Multiplying by 17 spreads indexes 0..15 evenly over
                                            ' 0..255; for example, 15 * 17 = 255.
                                            Palette(I) = Color.FromArgb(255, I * 17, I * 17, I * 17)
                                        Next
                                    Case TIFF_PhotoMetricInterpretation.WhiteIsNull
                                        ReDim Palette(15)
                                        For I As Integer = 0 To Palette.GetUpperBound(0)
                                            Palette(I) = Color.FromArgb(255, 255 - (I * 17), 255 - (I * 17), 255 - (I * 17))
                                        Next
                                    Case TIFF_PhotoMetricInterpretation.Palette
                                        Palette = ColorMap()
                                End Select
                            End If
                            mvarPixelFormat = PixelFormat.Format4bppIndexed
                        Case 8
                            If (Me.TagExists(ExifTag.PhotometricInterpretation)) Then
                                Select Case DirectCast(Me.Tag(ExifTag.PhotometricInterpretation).Value, TIFF_PhotoMetricInterpretation)
                                    Case TIFF_PhotoMetricInterpretation.BlackIsNull
                                        ReDim Palette(255)
                                        For I As Integer = 0 To Palette.GetUpperBound(0)
                                            Palette(I) = Color.FromArgb(255, I, I, I)
                                        Next
                                    Case TIFF_PhotoMetricInterpretation.WhiteIsNull
                                        ReDim Palette(255)
                                        For I As Integer = 0 To Palette.GetUpperBound(0)
                                            Palette(I) = Color.FromArgb(255, 255 - I, 255 - I, 255 - I)
                                        Next
                                    Case TIFF_PhotoMetricInterpretation.Palette
                                        Palette = ColorMap()
                                    Case TIFF_PhotoMetricInterpretation.RGB

                                End Select
                            End If
                            mvarPixelFormat = PixelFormat.Format8bppIndexed
                        Case 15
                            ' 15 bits per pixel is stored as 5-5-5 RGB.
                            mvarPixelFormat = PixelFormat.Format16bppRgb555
                        Case 16
                            ' A BitsUsed of 1 is handled as 16-bit greyscale reduced to 8 bits;
                            ' any other value is read as 5-6-5 RGB.
                            Select Case BitsUsed
                                Case 1
                                    Dim tlength As Integer = SData.Length
                                    If tlength Mod 1 <> 0 Then
                                        tlength -= (tlength Mod 2)
                                    End If
                                    Dim addrs As Integer = 0
                                    Dim startaddr, endaddr, CopyAddr As Integer
                                    ' Keeps the high byte of each 16-bit sample. In "II" order
                                    ' that is the second byte of each pair, so reading starts at
                                    ' 1; otherwise it is the first, starting at 0. Example:
                                    ' little-endian bytes 34 12 keep 12. Kept bytes are packed to
                                    ' the front of the same array, and the write index never
                                    ' passes the read index.
                                    If Me.Root.ByteOrder = "II" Then
                                        endaddr = tlength - 1
                                        startaddr = 1
                                    Else
                                        endaddr = tlength - 2
                                        startaddr = 0
                                    End If
                                    CopyAddr = 0
                                    For x As Integer = startaddr To endaddr Step 2
                                        SData(CopyAddr) = SData(x)
                                        CopyAddr += 1
                                    Next
                                    Array.Resize(SData, SData.Length >> 1)
                                    ' After halving there is one byte per pixel, so the rest of
                                    ' the method proceeds as 8-bit greyscale with a linear
                                    ' palette.
                                    BitsPerPixel = 8
                                    ReDim Palette(255)
                                    For I As Integer = 0 To Palette.GetUpperBound(0)
                                        Palette(I) = Color.FromArgb(255, I, I, I)
                                    Next
                                    mvarPixelFormat = PixelFormat.Format8bppIndexed
                                Case Else
                                    mvarPixelFormat = PixelFormat.Format16bppRgb565
                            End Select
                        Case 24
                            ' GDI+ stores 24-bit pixels as B,G,R. Reversing the whole buffer swaps
                            ' R and B in every pixel but also reverses pixel and row order, and
                            ' the 180-degree rotation after the copy restores the order. Example:
                            ' the first pixel's R,G,B ends as B,G,R in the last slot, then rotates
                            ' back to the first.
                            FlipHorizontal = True
                            Array.Reverse(SData)
                            mvarPixelFormat = PixelFormat.Format24bppRgb
                        Case 32
                            GoTo DecodeAsTiff
                        Case 48
                            GoTo DecodeAsTiff
                        ' 64-bit samples also go to the general decoder.
                        Case 64
                            GoTo DecodeAsTiff
                    End Select


                    ' When the packed row width differs from the padded width, the buffer is
                    ' enlarged and each row is moved to a Pitch-spaced offset. Copying starts at
                    ' the last row because every row moves to a higher offset, and working upward
                    ' would overwrite rows not yet moved. Example: ScanWidth 3, Pitch 4 and height
                    ' 2 grow the buffer to 8, move row 1 from 3 to 4, and leave row 0 at 0.
                    Dim ScanWidth As UInteger = CUInt(GetScanLineWidth(ImageSize.Width, BitsPerPixel))
                    Dim Pitch As UInteger = CUInt(GetPaddedScanLineWidth(ImageSize.Width, BitsPerPixel))
                    Dim Length, SOffset, DOffset As Integer
                    Try

                        If (ScanWidth <> Pitch) Then
                            Array.Resize(SData, CInt(Pitch * ImageSize.Height))
                            Length = CInt((Pitch * ImageSize.Height) - Pitch)
                            SOffset = CInt((ScanWidth * ImageSize.Height) - ScanWidth)
                            For DOffset = Length To 0 Step -Pitch
                                Array.Copy(SData, SOffset, SData, DOffset, ScanWidth)
                                SOffset -= ScanWidth
                            Next
                        End If
                    Catch ex As Exception
                        Return Nothing
                    End Try

                    mvarPicture = New Bitmap(ImageSize.Width, ImageSize.Height, mvarPixelFormat)
                    ' The palette is read, edited and assigned back because the Palette property
                    ' returns a copy. Only as many entries as both palettes hold are copied, and
                    ' the rest keep their defaults.
                    If (Palette IsNot Nothing) Then
                        If (Palette.Length > 0) Then
                            Dim PalNew As ColorPalette = mvarPicture.Palette
                            For I As Integer = 0 To Math.Min(PalNew.Entries.GetUpperBound(0), Palette.GetUpperBound(0))
                                PalNew.Entries(I) = Palette(I)
                            Next
                            mvarPicture.Palette = PalNew
                            Palette = Nothing
                        End If
                    End If
                    Dim bmpData As BitmapData
                    Dim Area As New Rectangle(0, 0, mvarPicture.Width, mvarPicture.Height)
                    ' Locking with the bitmap's own format makes the raw bytes land without
                    ' conversion.
                    bmpData = mvarPicture.LockBits(Area, ImageLockMode.ReadWrite, mvarPicture.PixelFormat)

                    Dim scan0 As IntPtr = bmpData.Scan0
                    Try
                        ' Stride is negative for bottom-up bitmaps, hence Abs. Copying the smaller
                        ' of data size and buffer size keeps the write inside the locked memory
                        ' when the data is longer.
                        Dim BufferSize As Long = CLng(Math.Abs(bmpData.Stride)) * CLng(bmpData.Height)
                        Dim CopyLength As Integer = CInt(Math.Min(CLng(SData.Length), BufferSize))
                        Marshal.Copy(SData, 0, scan0, CopyLength)
                    Catch ex As Exception
                        ' Unlocks before disposing, then reports the failure as Nothing.
                        mvarPicture.UnlockBits(bmpData)
                        mvarPicture.Dispose()
                        mvarPicture = Nothing
                        bmpData = Nothing
                        Return Nothing
                    End Try
                    mvarPicture.UnlockBits(bmpData)
                    If (FlipHorizontal = True) Then
                        mvarPicture.RotateFlip(RotateFlipType.Rotate180FlipNone)
                    End If
                    If (FlipVertical = True) Then
                        mvarPicture.RotateFlip(RotateFlipType.Rotate180FlipX)
                    End If
                    bmpData = Nothing

                    ' The ICC profile is applied after decoding, and only when the root enables
                    ' profiles and this directory carries one.
                    If (Me.Root.UseICCProfile = True) Then
                        If (Me.ICCExists = True) Then
                            CMS.ApplyICCProfile(mvarPicture, Me.ICCData, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                        End If
                    End If
                    Return mvarPicture
                Case TIFF_Compression.OldJPEG
                    ' An embedded thumbnail is preferred over the strips. With profiles enabled
                    ' and ICC data present, the thumbnail is decoded without the decoder's color
                    ' management and the profile is applied explicitly. With profiles enabled but
                    ' no ICC data, the decoder's own color management is requested instead.
                    If (ThumbNailExists() = True) Then

                        If (Me.Root.UseICCProfile = True) Then
                            If (Me.ICCExists = True) Then
                                Dim bmpThumb As New Bitmap(New System.IO.MemoryStream(Me.ThumbNail.getByteArray(-1, -1), False), False)
                                CMS.ApplyICCProfile(bmpThumb, Me.ICCData, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                                Return bmpThumb
                            End If
                        End If

                        If (Me.Root.UseICCProfile = True) Then
                            Return New Bitmap(New System.IO.MemoryStream(Me.ThumbNail.getByteArray(-1, -1), False), True)
                        Else
                            Return New Bitmap(New System.IO.MemoryStream(Me.ThumbNail.getByteArray(-1, -1), False))
                        End If

                    Else
                        If (Me.mv_Strips.Length <= 0) Then
                            Return Nothing
                        Else
                            ' Without a thumbnail, the strip bytes are handed to the framework
                            ' decoder as one complete image stream; empty data falls through to
                            ' the final Return Nothing.
                            Dim data As Binary = Me.GetStripData()
                            Try
                                If (data IsNot Nothing) Then
                                    If (data.Count > 0) Then
                                        Dim bmpTemp As New Bitmap(New System.IO.MemoryStream(data.getByteArray(-1, -1), False), False)

                                        If (Me.Root.UseICCProfile = True) Then
                                            If (Me.ICCExists = True) Then
                                                CMS.ApplyICCProfile(bmpTemp, Me.ICCData, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                                            End If
                                        End If

                                        Return bmpTemp
                                    End If
                                End If
                            Finally
                                data = Nothing
                            End Try
                        End If
                    End If
                ' Decodes only when BitsPerSample has three values and the first is 8; other
                ' layouts leave the Select and return Nothing. The ICC data comes from Root, not
                ' from this directory.
                Case TIFF_Compression.Jpeg
                    If (Me.mv_Strips.Length <= 0) Then
                        Return Nothing
                    End If
                    Dim mvarBitmap As IFDTag = Me.Tag(ExifTag.BitsPerSample)
                    If mvarBitmap IsNot Nothing Then
                        If (mvarBitmap.Length = 3 AndAlso CInt(DirectCast(mvarBitmap.Value, Array).GetValue(0)) = 8) Then
                            Dim JpegImage As New JPEG(Me.GetStripData)
                            JpegImage.UseICCProfile = Me.Root.UseICCProfile
                            If (Me.Root.ICCExists = True) Then
                                JpegImage.ICCData = Me.Root.ICCData
                            End If
                            Return JpegImage.Picture
                        End If
                    End If
                ' Has the same sample requirement as above. Each tile is decoded as a stand-alone
                ' image stream and painted onto a 24-bit canvas the size of the full image.
                Case TIFF_Compression.Tiled
                    If (Me.mv_Tiles.Length <= 0) Then
                        Return Nothing
                    End If
                    Dim mvarBitmap As IFDTag = Me.Tag(ExifTag.BitsPerSample)
                    If mvarBitmap IsNot Nothing Then
                        If (mvarBitmap.Length = 3 AndAlso CInt(DirectCast(mvarBitmap.Value, Array).GetValue(0)) = 8) Then
                            Dim TileWidth As Integer = CInt(Me.Tag(ExifTag.TileWidth).Value)
                            Dim TileHeight As Integer = CInt(Me.Tag(ExifTag.TileLength).Value)
                            Dim FullWidth As Integer = CInt(Me.Tag(ExifTag.ImageWidth).Value)
                            Dim FullHeight As Integer = CInt(Me.Tag(ExifTag.ImageHeight).Value)
                            Dim TiledBitmap As Bitmap = Nothing
                            Try
                                TiledBitmap = New Bitmap(FullWidth, FullHeight, PixelFormat.Format24bppRgb)
                                Using gfx As Graphics = Graphics.FromImage(TiledBitmap)
                                    Dim PosX As Integer = 0
                                    Dim PosY As Integer = 0
                                    Dim SourceRect As New Rectangle(0, 0, TileWidth, TileHeight)
                                    Dim DestRect As New Rectangle(0, 0, TileWidth, TileHeight)
                                    For TileIndex As Integer = 0 To Me.mv_Tiles.Length - 1
                                        Using TileBitmap As Bitmap = DirectCast(Image.FromStream(Me.mv_Tiles(TileIndex).Stream(), Me.Root.UseICCProfile), Bitmap)
                                            gfx.DrawImageUnscaled(TileBitmap, PosX, PosY)
                                        End Using
                                        ' Tiles are placed left to right and wrap to a new row
                                        ' once PosX reaches the full width. Example: with width
                                        ' 300 and 256-wide tiles, tile 0 goes at x 0 and tile 1 at
                                        ' x 256, clipped at the edge. PosX then becomes 512 and
                                        ' wraps to the next row.
                                        PosX += TileWidth
                                        If (PosX >= FullWidth) Then
                                            PosY += TileHeight
                                            PosX = 0
                                        End If
                                        DestRect.X = PosX
                                        DestRect.Y = PosY
                                    Next
                                End Using
                                Return TiledBitmap
                            Catch ex As Exception
                                ' A partly built canvas is disposed before Nothing is returned.
                                If (TiledBitmap IsNot Nothing) Then
                                    TiledBitmap.Dispose()
                                End If
                                Return Nothing
                            End Try
                        End If
                    End If
                Case Else
' Reached for other compression values and by GoTo from bit depths the raw path leaves alone. This
' IFD becomes the root page of a new Tiff, written with the local byte order or the root's, and
' decoded by Image.FromStream.
DecodeAsTiff:
                    Try
                        Dim x As Tiff = New Tiff()
                        x.ReplaceRootIFD(Me, If(String.IsNullOrEmpty(Me.mv_LocalByteOrder), Me.ByteOrder, Me.mv_LocalByteOrder))
                        ' Page 0 gets NewSubFileType 0, the TIFF value for an ordinary
                        ' full-resolution image.
                        x.Page(0).TagAdd(ExifTag.NewSubFileType, 0, TIFF_IFDType.Unknown)
                        Using memStream As Stream = x.Data().Stream
                            Try
                                Using newImage As Image = Image.FromStream(memStream, Me.Root.UseICCProfile)
                                    ' Copying into a new Bitmap detaches the result from the
                                    ' stream, which closes when the Using block ends; an image
                                    ' from FromStream needs its stream to stay open.
                                    Return New Bitmap(newImage)
                                End Using
                            Catch ex As Exception
                                Return Nothing
                            Finally
                                x = Nothing
                                memStream.Close()
                            End Try
                        End Using
                    Catch
                        Return Nothing
                    End Try

            End Select
            ' Reached when a branch finds data it does not decode, such as an unsupported sample
            ' layout.
            Return Nothing
        End Function


#End Region

    End Class

End Namespace
