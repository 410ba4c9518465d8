Imports RenraRia.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture

    Partial Public Class BMP
        Implements MetaPicture

        ''' <summary>
        ''' Builds a complete BMP file in memory from a GDI+ bitmap. The pixel format picks the info
        ''' header type and masks. The file header, info header, palette, bottom-up pixel rows and
        ''' any ICC profile are then laid out in one buffer, and the headers become this object's
        ''' state. An unsupported pixel format returns Nothing.
        ''' </summary>
        Function EncodeUncompressedFull(Source As Bitmap) As Binary

            Dim FH As New FileHeader
            Dim IH As BitmapInfoHeader = Nothing
            Dim Palette() As Byte
            Dim PIdx As Integer
            Dim nb As Binary
            Dim R As New Rectangle(0, 0, Source.Width, Source.Height)
            Dim Data As Imaging.BitmapData = Nothing
            Dim BMi As Bitmap
            Dim GR As Graphics
            Dim I As Integer
            Dim F As Byte()
            Dim IP As IntPtr
            Dim ST As Integer
            Dim dPos As Integer
            Dim LinePos As Integer
            Dim S As Integer
            Dim E As Boolean = False

            ' With an ICC profile, a V5 header is created first. Each case below creates its own
            ' header only while IH is still Nothing, so the V5 header, which holds the profile
            ' fields, is kept.
            If _ICCData IsNot Nothing Then
                IH = New BitmapInfoHeaderV5
            End If
            Select Case Source.PixelFormat
                Case PixelFormat.Format24bppRgb
                    If IH Is Nothing Then IH = New BitmapInfoHeader
                    IH.BitsPerPixel = 24
                Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb
                    If IH Is Nothing Then IH = New BitmapInfoHeaderV4
                    IH.BitsPerPixel = 32
                    ' 32-bit pixels with alpha are written with explicit masks: alpha in the top
                    ' byte, then red, green and blue. This matches GDI+'s BGRA byte order in
                    ' memory.
                    IH.Compression = BitmapCompressionMode.AlphaBitFields
                    With CType(IH, BitmapInfoHeaderV4)
                        .AlphaChannelBitMask = &HFF000000UI
                        .RedChannelBitMask = &HFF0000UI
                        .GreenChannelBitMask = &HFF00UI
                        .BlueChannelBitMask = &HFFUI
                    End With
                ' 32-bit pixels without alpha are redrawn into a temporary 24-bit bitmap at the
                ' same resolution, which replaces Source. E marks that bitmap for disposal in the
                ' Finally block.
                Case PixelFormat.Format32bppRgb
                    BMi = New Bitmap(Source.Width, Source.Height, PixelFormat.Format24bppRgb)
                    BMi.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)
                    GR = Graphics.FromImage(BMi)
                    Try
                        GR.DrawImage(Source, R, R, GraphicsUnit.Pixel)
                    Finally
                        If GR IsNot Nothing Then GR.Dispose()
                    End Try
                    If IH Is Nothing Then IH = New BitmapInfoHeader
                    Source = BMi
                    IH.BitsPerPixel = 24
                    E = True
                Case PixelFormat.Format16bppRgb555
                    If IH Is Nothing Then IH = New BitmapInfoHeader
                    IH.BitsPerPixel = 16
                    ' 5-5-5 is the default 16-bit layout, so plain RGB compression needs no masks.
                    IH.Compression = BitmapCompressionMode.RGB
                Case PixelFormat.Format16bppRgb565
                    If IH Is Nothing Then IH = New BitmapInfoHeaderAdobe2 With {.CompatibilityMode = True}
                    IH.BitsPerPixel = 16
                    IH.Compression = BitmapCompressionMode.BitFields
                    With CType(IH, BitmapInfoHeaderAdobe2)
                        .RedChannelBitMask = &HF800UI
                        .GreenChannelBitMask = &H7E0UI
                        .BlueChannelBitMask = &H1FUI
                    End With
                Case PixelFormat.Format16bppGrayScale
                    If IH Is Nothing Then IH = New BitmapInfoHeader
                    IH.BitsPerPixel = 16
                Case PixelFormat.Format1bppIndexed
                    If IH Is Nothing Then IH = New BitmapInfoHeader
                    IH.BitsPerPixel = 1
                    ' Indexed formats declare a full palette of 2, 16 or 256 entries, all marked
                    ' important.
                    IH.PaletteColorCount = 2
                    IH.PaletteColorImportant = 2
                Case PixelFormat.Format4bppIndexed
                    If IH Is Nothing Then IH = New BitmapInfoHeader
                    IH.BitsPerPixel = 4
                    IH.PaletteColorCount = 16
                    IH.PaletteColorImportant = 16
                Case PixelFormat.Format8bppIndexed
                    If IH Is Nothing Then IH = New BitmapInfoHeader
                    IH.BitsPerPixel = 8
                    IH.PaletteColorCount = 256
                    IH.PaletteColorImportant = 256
                Case PixelFormat.Format48bppRgb
                    If IH Is Nothing Then IH = New BitmapInfoHeader
                    IH.BitsPerPixel = 48
                Case PixelFormat.Format64bppArgb, PixelFormat.Format64bppPArgb
                    If IH Is Nothing Then IH = New BitmapInfoHeader
                    IH.BitsPerPixel = 64
                Case Else
                    Return Nothing
            End Select

            IH.Width = Source.Width
            IH.Height = Source.Height
            ' A stored DPI is converted to dots per centimetre and multiplied by 100 to get pixels
            ' per metre, so 37.8 becomes 3780; this also leaves _DPI in that unit. Otherwise
            ' GDI+'s dots per inch are divided by 0.0254, so 96 becomes 3780 after rounding.
            If _DPI IsNot Nothing Then
                _DPI.ConvertTo(DPIUnit.DPCM)
                IH.XPixelPerMeter = CInt(_DPI.XResolution.ToDouble * 100)
                IH.YPixelPerMeter = CInt(_DPI.YResolution.ToDouble * 100)
            Else
                IH.XPixelPerMeter = CInt(Source.HorizontalResolution / 0.0254)
                IH.YPixelPerMeter = CInt(Source.VerticalResolution / 0.0254)
            End If
            IH.Planes = 1

            ' Each palette entry takes four bytes, so 256 colours take 1024 bytes; a count of zero
            ' gives an empty array.
            ReDim Palette((IH.PaletteColorCount << 2) - 1)
            PIdx = 0
            If Source.Palette IsNot Nothing Then
                With Source.Palette
                    For I = 0 To IH.PaletteColorCount - 1
                        ' The lowest three bytes of the ARGB value are blue, green and red in
                        ' memory order. The fourth byte of each entry stays zero.
                        Array.Copy(BitConverter.GetBytes(.Entries(I).ToArgb), 0, Palette, PIdx, 3)
                        PIdx += 4
                    Next
                End With
            End If

            ' S starts as the offset of the pixel data, after the file header, info header and
            ' palette. It then grows by the pixel data and the profile until it is the full file
            ' size.
            S = Marshal.SizeOf(FH) + CInt(IH.DefaultSize) + Palette.Length
            FH.Offset = S
            Data = Nothing

            nb = New Binary(Nothing)
            Try
                System.Threading.Thread.BeginCriticalRegion()
                Data = Source.LockBits(R, ImageLockMode.ReadOnly, Source.PixelFormat)
                ' The locked stride is used as the BMP row length, so each row keeps the padding
                ' GDI+ gives it.
                ST = Data.Stride * Math.Abs(Source.Height)
                IH.ImageSize = ST
                S += ST

                If _ICCData IsNot Nothing Then
                    With CType(IH, BitmapInfoHeaderV5)
                        .ICCProfileSize = _ICCData.Count
                        ' The profile follows the pixel data. Its offset is counted from the info
                        ' header, which starts at byte 14, hence S - 14.
                        .ICCProfileOffset = S - 14
                    End With
                    S += _ICCData.Count
                End If

                FH.FileSize = S
                nb.Resize(S)
                F = nb.toArray

                'Get File Header
                Dim PinHandle As GCHandle
                Try
                    ' Pinned so that StructureToPtr can write the file header into the first bytes
                    ' of the buffer.
                    PinHandle = GCHandle.Alloc(F, GCHandleType.Pinned)
                    IP = Marshal.UnsafeAddrOfPinnedArrayElement(F, 0)
                    Marshal.StructureToPtr(FH, IP, False)
                Finally
                    If PinHandle.IsAllocated Then
                        PinHandle.Free()
                    End If
                End Try

                'Get Info Header
                IH.Write(nb, 14)

                'Get Palette
                dPos = 14 + CInt(IH.DefaultSize)
                If Palette.Length > 0 Then
                    Array.Copy(Palette, 0, F, dPos, Palette.Length)
                End If
                dPos += Palette.Length

                'Get ImageData - this writes the scanlines upside down
                IP = Data.Scan0
                S = Data.Stride
                ' BMP rows with a positive height run bottom-up. The first GDI+ row therefore goes
                ' to the last row slot, and each following row goes one stride earlier. With dPos
                ' 54, stride 8 and height 2, the rows land at 62 and then at 54.
                LinePos = dPos + ST - S
                For PIdx = 0 To Source.Height - 1
                    Marshal.Copy(IP, F, LinePos, S)
                    LinePos -= S
                    IP += S
                Next

                dPos += ST

                If _ICCData IsNot Nothing Then
                    _ICCData.WriteToByteArray(F, dPos, 0, _ICCData.Count)
                End If
            Finally
                ' The bits are unlocked, and a temporary 24-bit copy is disposed, even when
                ' writing fails.
                Source.UnlockBits(Data)
                System.Threading.Thread.EndCriticalRegion()
                If E Then
                    Source.Dispose()
                End If
            End Try

            ' The written headers become the object's headers, and the dirty flags are cleared.
            _FileHeader = FH
            _InfoHeader = IH
            _Dirty = DirtyFlags.None

            Return nb
        End Function

        ''' <summary>
        ''' Reads a BMP, with or without its 14-byte file header, into the header, palette, ICC
        ''' profile and pixel data fields. The decode method reads _InfoHeader, _Palette and
        ''' _ImageData as set here. A failed file header read is reported through Error.Raise, and
        ''' every return in the method gives True.
        ''' </summary>
        Public Function Parse(Data As Binary) As Boolean

            Dim w As Integer = 0
            Dim P As Integer = 0
            Dim V As Integer = 0
            Dim Val As Integer = 0
            Dim IP As IntPtr
            Dim Ar As Byte()
            Dim PinHandle As GCHandle

            Val = 0
            ' Val is the offset of the info header: 14 when the data starts with the BM signature,
            ' 0 for a bare info header.
            If Data.getString(0, 2) = "BM" Then
                Val = 14
            End If

            ' The file header is the first 14 bytes; the info header follows it.
            Ar = Data.getByteArray(0, 14)

            Try
                PinHandle = GCHandle.Alloc(Ar, GCHandleType.Pinned)
                IP = Marshal.UnsafeAddrOfPinnedArrayElement(Ar, 0)
                _FileHeader = CType(Marshal.PtrToStructure(IP, GetType(FileHeader)), FileHeader)
            Catch ex As Exception
                [Error].Raise(0, ex.Message)
            Finally
                If PinHandle.IsAllocated Then
                    PinHandle.Free()
                End If
            End Try

            ' A core header is used only to hold the size field at Val. Its Type, which depends on
            ' that size, then selects the header class that reads the full structure.
            _InfoHeader = New BitmapInfoHeaderCore
            _InfoHeader.InfoHeaderSize = Data.getUInteger(Val)

            Select Case _InfoHeader.Type
                Case BitmapInfoHeaderCore.InfoType.Windows2
                    _InfoHeader = New BitmapInfoHeaderV2
                Case BitmapInfoHeaderCore.InfoType.Windows3
                    _InfoHeader = New BitmapInfoHeader
                Case BitmapInfoHeaderCore.InfoType.OS2
                    _InfoHeader = New BitmapInfoHeaderOS2V2
                Case BitmapInfoHeaderCore.InfoType.Adobe2
                    _InfoHeader = New BitmapInfoHeaderAdobe2
                Case BitmapInfoHeaderCore.InfoType.Adobe3
                    _InfoHeader = New BitmapInfoHeaderAdobe3
                Case BitmapInfoHeaderCore.InfoType.Windows4
                    _InfoHeader = New BitmapInfoHeaderV4
                Case BitmapInfoHeaderCore.InfoType.Windows5
                    _InfoHeader = New BitmapInfoHeaderV5
            End Select

            _InfoHeader.Read(Data, Val)

            ' A Windows 3 header with bit-field compression is read again as an Adobe2 or Adobe3
            ' header, so that the channel masks after it are loaded too.
            If _InfoHeader.Type = BitmapInfoHeaderCore.InfoType.Windows3 Then
                Select Case CType(_InfoHeader, BitmapInfoHeader).Compression
                    Case BitmapCompressionMode.BitFields
                        _InfoHeader = New BitmapInfoHeaderAdobe2
                        _InfoHeader.Read(Data, Val)
                    Case BitmapCompressionMode.AlphaBitFields
                        _InfoHeader = New BitmapInfoHeaderAdobe3
                        _InfoHeader.Read(Data, Val)
                End Select
            End If

            Select Case _InfoHeader.Type
                Case BitmapInfoHeaderCore.InfoType.Windows2
                    With CType(_InfoHeader, BitmapInfoHeaderV2)
                        w = .BitsPerPixel
                    End With
                ' This case takes every header type above Windows2 in the enum order as a
                ' BitmapInfoHeader. Windows2 headers have no palette count, so P stays 0 for them.
                Case Is > BitmapInfoHeaderCore.InfoType.Windows2
                    With CType(_InfoHeader, BitmapInfoHeader)
                        w = .BitsPerPixel
                        P = .PaletteColorCount
                    End With
            End Select

            Select Case w
                Case 1
                    ' A 1-bit header with a count of 0 gets two entries only when the pixel data
                    ' starts exactly 8 bytes after the info header. For example, with Val 14 and a
                    ' DefaultSize of 40, the offset must be 62.
                    If P = 0 AndAlso (_FileHeader.Offset = _InfoHeader.DefaultSize + Val + 8) Then
                        P = 2
                    End If
                Case 4
                    If P = 0 Then
                        P = 16
                    End If
                Case 8
                    If P = 0 Then
                        P = 256
                    End If
            End Select

            Dim PaletteEntrySize As Integer = If(_InfoHeader.Type = BitmapInfoHeaderCore.InfoType.Windows2, 3, 4)
            ' The count is clamped to the whole entries that fit between the end of the info
            ' header and the end of the data. With 100 bytes, Val 14 and a 40-byte header, that is
            ' at most 11 four-byte entries.
            Dim PaletteEntriesAvailable As Long = Math.Max(0L, (CLng(Data.Count) - (CLng(Val) + CLng(_InfoHeader.DefaultSize))) \ PaletteEntrySize)
            If P < 0 Then
                P = 0
            ElseIf P > PaletteEntriesAvailable Then
                P = CInt(PaletteEntriesAvailable)
            End If

            ' Windows2 palettes have 3-byte entries. Each one is read into a 4-byte buffer whose
            ' top byte stays zero, which gives the same integer form as the 4-byte entries.
            If _InfoHeader.Type = BitmapInfoHeaderCore.InfoType.Windows2 Then
                ReDim _Palette(P - 1)
                Dim Buff(3) As Byte
                Dim offset As Integer = Val + CInt(_InfoHeader.DefaultSize)
                Dim A As Integer
                For A = 0 To P - 1
                    Data.WriteToByteArray(Buff, 0, offset, 3)
                    offset += 3
                    _Palette(A) = BitConverter.ToInt32(Buff, 0)
                Next
            Else
                _Palette = Data.getIntegerArray(Val + CInt(_InfoHeader.DefaultSize), P)
            End If

            V = 0

            If TryCast(_InfoHeader, BitmapInfoHeaderV5) IsNot Nothing Then
                With CType(_InfoHeader, BitmapInfoHeaderV5)
                    If .ICCProfileSize > 0 Then
                        ' The profile offset is counted from the info header, so Val is added. The
                        ' profile is taken only when it lies wholly inside the data, and V keeps
                        ' its start.
                        Dim ICCStart As Long = CLng(.ICCProfileOffset) + Val
                        If ICCStart >= 0 AndAlso ICCStart + CLng(.ICCProfileSize) <= CLng(Data.Count) Then
                            V = CInt(ICCStart)
                            _ICCData = Data.getSubBinary(V, .ICCProfileSize)
                        End If
                    End If
                End With
            End If

            ' An offset outside the data gives empty pixel data. A profile stored after the pixels
            ' cuts the pixel data off where the profile starts. Otherwise the pixel data runs to
            ' the end.
            If CLng(_FileHeader.Offset) < 0 OrElse CLng(_FileHeader.Offset) > CLng(Data.Count) Then
                _ImageData = New Binary(Nothing)
            ElseIf V > _FileHeader.Offset Then
                _ImageData = Data.getSubBinary(_FileHeader.Offset, V - _FileHeader.Offset)
            Else
                _ImageData = Data.getSubBinary(_FileHeader.Offset)
            End If

            ' V is the expected size of uncompressed pixel data; a zero or negative result skips
            ' all the size checks.
            V = _InfoHeader.Stride * _InfoHeader.Height
            If V > 0 Then
                Select Case _InfoHeader.CompressionType
                    ' Run-length data has no fixed size. It is only cut to the declared ImageSize
                    ' when it is longer, and it is returned without padding.
                    Case BitmapCompressionMode.RLE4, BitmapCompressionMode.RLE8, BitmapCompressionMode.CMYKRLE4, BitmapCompressionMode.CMYKRLE8
                        With CType(_InfoHeader, BitmapInfoHeader)
                            If .ImageSize > 0 Then
                                If _ImageData.Count > .ImageSize Then
                                    _ImageData.Resize(.ImageSize)
                                End If
                            End If
                        End With
                        Return True
                    Case Else
                        If _ImageData.Count = V Then
                            Return True
                        End If
                End Select

                ' Uncompressed data of any other length is resized to exactly stride times height.
                _ImageData.Resize(V)
            End If

            Return True
        End Function

    End Class
End Namespace
