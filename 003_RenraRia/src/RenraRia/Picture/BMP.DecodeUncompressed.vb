Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.ConstrainedExecution
Imports System.Runtime.InteropServices
Imports System.Threading
Imports RenraRia.IO
Imports RenraRia.Media.Animation
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports RenraRia.Picture
Imports RenraRia.Picture.ColorProfile.CMS
Imports RenraRia.Picture.Simulation
Imports RenraRia.Shell
Imports RenraRia.InteropServices.ValteVel
Imports System.Drawing.Color

Namespace RenraRia.Picture
    Partial Public Class BMP
        Implements MetaPicture

#Region "Public Methods"

#End Region

#Region "Decode"

        ''' <summary>
        ''' Эффективное декодирование несжатых изображений
        ''' </summary>
        Public Function DecodeUncompressed() As Bitmap
            ' Stays Nothing for any depth or mask combination not handled below, which sends the
            ' file to the GDI+ stream fallback after the Select.
            Dim _Bitmap As Bitmap = Nothing
            ' Header values come from the instance's _InfoHeader and pixel rows from _ImageData,
            ' which is addressed from offset 0 both in the row loop and in the 48 and 64 bpp
            ' copies.
            Dim bitsPixel As Integer = _InfoHeader.BPP
            Select Case bitsPixel
                Case 1
                    '   Монохромные
                    '*   1 bit/pixel
                    _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format1bppIndexed)
                    ' Indexed depths get their palette from _SetGraysPalette8bppp before any row
                    ' is copied.
                    Me._SetGraysPalette8bppp(_Bitmap)
                Case 4
                    '   4 bit/pixel
                    _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format4bppIndexed)
                    Me._SetGraysPalette8bppp(_Bitmap)
                Case 8
                    '   8 bit/pixel
                    _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format8bppIndexed)
                    Me._SetGraysPalette8bppp(_Bitmap)
                Case 16
                    '   16 bit/pixel
                    If TypeOf _InfoHeader Is BitmapInfoHeaderAdobe2 Then
                        With CType(_InfoHeader, BitmapInfoHeaderAdobe2)
                            If (.Compression = BitmapCompressionMode.BI_BITFIELDS) AndAlso
                               (.RedChannelBitMask = &HF800) AndAlso (.GreenChannelBitMask = &H7E0) AndAlso (.BlueChannelBitMask = &H1F) Then
                                _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format16bppRgb565)
                            ElseIf (.Compression = BitmapCompressionMode.BI_BITFIELDS) AndAlso
                                   (.RedChannelBitMask = &H7C00) AndAlso (.GreenChannelBitMask = &H3E0) AndAlso (.BlueChannelBitMask = &H1F) Then
                                _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format16bppRgb555)
                            ElseIf .Compression = BitmapCompressionMode.BI_RGB Then
                                _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format16bppRgb555)
                            End If
                        End With
                    ElseIf TypeOf _InfoHeader Is BitmapInfoHeader Then
                        With CType(_InfoHeader, BitmapInfoHeader)
                            If .Compression = BitmapCompressionMode.BI_RGB Then
                                _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format16bppRgb555)
                            End If
                        End With
                    End If
                ' 24 bpp maps directly; rows are copied as stored.
                Case 24
                    '   24 bit/pixel
                    _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format24bppRgb)
                Case 32
                    '   32 bit/pixel
                    Dim isCmyk As Boolean = False
                    If TypeOf _InfoHeader Is BitmapInfoHeaderAdobe2 Then
                        With CType(_InfoHeader, BitmapInfoHeaderAdobe2)
                            If (.Compression = BitmapCompressionMode.BI_BITFIELDS OrElse
                                .Compression = BitmapCompressionMode.BI_ALPHABITFIELDS) AndAlso
                               (.RedChannelBitMask = &HFF0000) AndAlso (.GreenChannelBitMask = &HFF00) AndAlso (.BlueChannelBitMask = &HFF) Then
                                If TypeOf _InfoHeader Is BitmapInfoHeaderAdobe3 Then
                                    With CType(_InfoHeader, BitmapInfoHeaderAdobe3)
                                        ' An alpha mask of 0xFF000000 gives ARGB and 0 gives RGB;
                                        ' any other alpha mask leaves the bitmap Nothing.
                                        If .AlphaChannelBitMask = &HFF000000UI Then
                                            _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format32bppArgb)
                                        ElseIf .AlphaChannelBitMask = 0UL Then
                                            _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format32bppRgb)
                                        End If
                                    End With
                                Else
                                    _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format32bppRgb)
                                End If
                            ElseIf .Compression = BitmapCompressionMode.BI_CMYK Then
                                isCmyk = True
                            ElseIf .Compression = BitmapCompressionMode.BI_RGB Then
                                _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format32bppRgb)
                            End If
                        End With
                    ElseIf TypeOf _InfoHeader Is BitmapInfoHeader AndAlso
                           CType(_InfoHeader, BitmapInfoHeader).Compression = BitmapCompressionMode.BI_CMYK Then
                        isCmyk = True
                    Else
                        ' Any header that is neither BitmapInfoHeaderAdobe2 nor a BI_CMYK
                        ' BitmapInfoHeader gets 32bppRgb without a check of its compression.
                        _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format32bppRgb)
                    End If
                    If isCmyk Then
                        ' DecodeUncompressedSource decodes the CMYK pixels, WPF converts them to
                        ' Bgr24, and they are copied straight into the locked 24 bpp bitmap. The
                        ' buffer size passed is |stride| × height, e.g. 320 bytes for a stride of
                        ' 32 and 10 rows.
                        Dim convertedSource As BitmapSource = New FormatConvertedBitmap(DecodeUncompressedSource(), System.Windows.Media.PixelFormats.Bgr24, Nothing, 0.0)
                        _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format24bppRgb)
                        Dim convertedLock As BitmapData = _Bitmap.LockBits(New Rectangle(0, 0, _Bitmap.Width, _Bitmap.Height), ImageLockMode.ReadWrite, _Bitmap.PixelFormat)
                        Try
                            convertedSource.CopyPixels(New Int32Rect(0, 0, _Bitmap.Width, _Bitmap.Height), convertedLock.Scan0, Math.Abs(convertedLock.Stride) * convertedLock.Height, convertedLock.Stride)
                        Finally
                            If Not convertedLock Is Nothing Then _Bitmap.UnlockBits(convertedLock)
                        End Try
                        ' Returns at once, so CMYK images never get the resolution from the
                        ' header.
                        Return _Bitmap
                    End If
                ' InCopy reduces 16 bits per channel to a 24 bpp bitmap. The pixel buffer is
                ' checked first so that stride × height bytes are present for the rows addressed
                ' below.
                Case 48
                    '   48 bit/pixel
                    _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format24bppRgb)
                    ' The source descriptor describes 16-bit BGR samples and the target descriptor
                    ' the locked 24 bpp bitmap.
                    Dim sourceBmd As BMPData = BMPDataFromPixelFormat(_InfoHeader.Width, _InfoHeader.Height, CMSEnum.LCMSPixelFormat.BGR_16)
                    Dim targetBmd As BMPData = BMPDataFromPixelFormat(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format24bppRgb, Nothing)
                    Dim Pixels As Byte() = _ImageData.toArray()
                    If Not _HasPixelData(Pixels, bitsPixel) Then
                        _Bitmap.Dispose()
                        _Bitmap = Nothing
                        ' With too little data, the bitmap is dropped and Exit Select hands the
                        ' file to the stream fallback.
                        Exit Select
                    End If
                    Dim targetLock As BitmapData = Nothing
                    Dim targetRect As New Rectangle(0, 0, _InfoHeader.Width, _InfoHeader.Height)
                    Dim pineHandle As GCHandle
                    Try
                        Thread.BeginCriticalRegion()
                        ' Pinning keeps the garbage collector from moving Pixels while its raw
                        ' address is used; the handle is freed in Finally.
                        pineHandle = GCHandle.Alloc(Pixels, GCHandleType.Pinned)

                        ' The source descriptor starts at the last stored row with a negative
                        ' stride, so successive rows lie earlier in memory: for a stride of 60 and
                        ' height 3, it starts at byte 120, then 60, then 0.
                        sourceBmd.Stride = -GDI.CalcStride(_InfoHeader.Width, bitsPixel)
                        sourceBmd.ImageBuffer = Marshal.UnsafeAddrOfPinnedArrayElement(Pixels, 0) + (Math.Abs(sourceBmd.Stride) * (_InfoHeader.Height - 1))

                        targetLock = _Bitmap.LockBits(targetRect, ImageLockMode.ReadWrite, _Bitmap.PixelFormat)
                        targetBmd.Stride = targetLock.Stride
                        targetBmd.ImageBuffer = targetLock.Scan0

                        InCopy(targetBmd, targetRect, sourceBmd, targetRect, LayerType.Red Or LayerType.Green Or LayerType.Blue, PixelLink.SET)

                    Finally
                        pineHandle.Free()
                        If Not targetLock Is Nothing Then _Bitmap.UnlockBits(targetLock)
                        Thread.EndCriticalRegion()
                    End Try
                    ' Returns before the resolution step, as the 64 bpp and CMYK cases do.
                    Return _Bitmap
                ' 64 bpp is handled like 48 bpp, but into a 32 bpp ARGB bitmap with a 16-bit BGRA
                ' source descriptor.
                Case 64
                    '   64 bit/pixel
                    _Bitmap = New Bitmap(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format32bppArgb)
                    Dim sourceBmd As BMPData = BMPDataFromPixelFormat(_InfoHeader.Width, _InfoHeader.Height, CMSEnum.LCMSPixelFormat.BGRA_16)
                    Dim targetBmd As BMPData = BMPDataFromPixelFormat(_InfoHeader.Width, _InfoHeader.Height, PixelFormat.Format32bppArgb, Nothing)
                    Dim Pixels As Byte() = _ImageData.toArray()
                    If Not _HasPixelData(Pixels, bitsPixel) Then
                        _Bitmap.Dispose()
                        _Bitmap = Nothing
                        Exit Select
                    End If
                    Dim targetLock As BitmapData = Nothing
                    Dim targetRect As New Rectangle(0, 0, _InfoHeader.Width, _InfoHeader.Height)
                    Dim pineHandle As GCHandle
                    Try
                        Thread.BeginCriticalRegion()
                        pineHandle = GCHandle.Alloc(Pixels, GCHandleType.Pinned)

                        sourceBmd.Stride = -GDI.CalcStride(_InfoHeader.Width, bitsPixel)
                        sourceBmd.ImageBuffer = Marshal.UnsafeAddrOfPinnedArrayElement(Pixels, 0) + (Math.Abs(sourceBmd.Stride) * (_InfoHeader.Height - 1))

                        targetLock = _Bitmap.LockBits(targetRect, ImageLockMode.ReadWrite, _Bitmap.PixelFormat)
                        targetBmd.Stride = targetLock.Stride
                        targetBmd.ImageBuffer = targetLock.Scan0

                        InCopy(targetBmd, targetRect, sourceBmd, targetRect, LayerType.Red Or LayerType.Green Or LayerType.Blue, PixelLink.SET)

                    Finally
                        pineHandle.Free()
                        If Not targetLock Is Nothing Then _Bitmap.UnlockBits(targetLock)
                        Thread.EndCriticalRegion()
                    End Try
                    Return _Bitmap
            End Select
            '   Если изображение 16-битное и сжатое - декодирование в 16 битов недоступно.
            If _Bitmap Is Nothing Then
                Try
                    Using _Stream As Stream = Data.Stream
                        ' Rewound so GDI+ reads the whole file from its first byte, headers
                        ' included.
                        _Stream.Position = 0
                        Try
                            ' The bitmap reads from its stream as long as it lives: it gets a copy that stays open.
                            Dim copy As New MemoryStream()
                            _Stream.CopyTo(copy)
                            copy.Position = 0
                            _Bitmap = New Bitmap(copy, False)
                        Finally
                            _Stream.Close()
                        End Try
                    End Using
                    Return _Bitmap
                Catch ex As Exception
                    ' Any failure while building from the stream is reported through [Error].Raise
                    ' with code 2 and the header's size, type, depth and compression, and Nothing
                    ' is returned.
                    [Error].Raise(2, ex.Message, "",
                                "" & _InfoHeader.Width & "" & _InfoHeader.Height & "" & _InfoHeader.Type().ToString & "" & _InfoHeader.BPP.ToString & "" & _InfoHeader.CompressionType.ToString)
                    Return Nothing
                End Try
            Else
                Try
                    ' Only header types ordered after OS2_PRESENTATIONMANAGER_1X are cast to
                    ' BitmapInfoHeader for resolution. Pixels per metre times 0.0254 give dpi, so
                    ' 3780 px/m becomes about 96 dpi; a failure raises code 1 and decoding
                    ' continues.
                    If _InfoHeader.Type() > BitmapInfoHeaderCore.InfoType.OS2_PRESENTATIONMANAGER_1X Then
                        With CType(_InfoHeader, BitmapInfoHeader)
                            If .XPixelPerMeter > 0 OrElse .YPixelPerMeter > 0 Then
                                _Bitmap.SetResolution(CSng(.XPixelPerMeter * 0.0254),
                                                      CSng(.YPixelPerMeter * 0.0254))
                            End If
                        End With
                    End If
                Catch ex As Exception
                    [Error].Raise(1, ex.Message, "",
                                "" & _InfoHeader.HorizontalPixelPerMeter & "" & _InfoHeader.VerticalPixelPerMeter)
                End Try
                Dim _bmpData As BitmapData = Nothing
                Dim targetRect As New Rectangle(0, 0, _InfoHeader.Width, _InfoHeader.Height)
                Try
                    Thread.BeginCriticalRegion()
                    ' WriteOnly, because every row is overwritten and nothing is read from the new
                    ' bitmap.
                    _bmpData = _Bitmap.LockBits(targetRect, ImageLockMode.WriteOnly, _Bitmap.PixelFormat)

                    Dim y As Integer
                    Dim pixels As IntPtr = _bmpData.Scan0

                    Dim stride As Integer = _bmpData.Stride
                    ' Rows are stored bottom-up in _ImageData: diff starts at the last row and
                    ' drops one stride per pass while the target pointer rises. With stride 8 and
                    ' height 4, rows are read from 24, 16, 8 and 0.
                    Dim diff As Integer = (stride * (_Bitmap.Height - 1))

                    ' One stride-sized buffer is reused for every row.
                    Dim arr As Byte() = New Byte(stride - 1) {}

                    For y = 0 To _Bitmap.Height - 1
                        'Интерпретируем данные в массив

                        _ImageData.WriteToByteArray(arr, 0, diff, stride)

                        'определяем положение строки даных в соответствии с высотой изображения и записываем ее в изображение
                        System.Runtime.InteropServices.Marshal.Copy(arr, 0, pixels, stride)
                        pixels += stride
                        'переходим к следующей строке
                        diff -= stride
                        ' The loop stops at the first row after which _ImageData reports an error;
                        ' later rows keep the bitmap's initial content.
                        If _ImageData.Error.Count <= 0 Then
                        Else
                            Exit For
                        End If
                    Next
                Finally
                    ' Unlocking in Finally commits the copied rows even when a read throws.
                    _Bitmap.UnlockBits(_bmpData)
                    Thread.EndCriticalRegion()
                End Try
            End If

            Return _Bitmap
        End Function

        ''' <summary>
        ''' False for a missing array, a non-positive width or height, or fewer bytes than stride ×
        ''' height.
        ''' </summary>
        Private Function _HasPixelData(pixels As Byte(), bitsPixel As Integer) As Boolean
            If pixels Is Nothing OrElse _InfoHeader.Width <= 0 OrElse _InfoHeader.Height <= 0 Then Return False
            ' Long arithmetic avoids Integer overflow for large images: a stride of 40000 and a
            ' height of 60000 need 2,400,000,000 bytes, which is above Integer.MaxValue.
            Dim required As Long = CLng(GDI.CalcStride(_InfoHeader.Width, bitsPixel)) * CLng(_InfoHeader.Height)
            Return required > 0 AndAlso pixels.LongLength >= required
        End Function

#End Region
    End Class
End Namespace
