' Builds Windows BMP files from a file header, an info header, an optional palette, the pixel
' bytes and an optional ICC profile, and can also fill those parts from a System.Drawing bitmap.
' The constructors either parse supplied bytes through Parse and keep the result in _Init, or set
' the JPEG quality and subsampling before assigning a picture through properties indexed by
' compression mode. LoadFromBitmap fills _FileHeader, _InfoHeader, _Palette and _ImageData from a
' locked GDI+ bitmap. Data later reads those same fields, may replace _InfoHeader with another
' header variant, recomputes offsets and sizes, and writes every part into one buffer, so calling
' Data changes the stored headers.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Media.Imaging
#If Not NoSystemDrawing Then
Imports System.Drawing.Imaging
#End If

Namespace RenraRia.Picture
Partial Public Class BMP
    Implements MetaPicture
#Region "Public Events"
#If False Then ' repeat: declared in another file of this class
    Public Event DataChanged As DataChangedEventHandler
#End If
    Public Event ValueChanged As ValueChangedEventHandler
#End Region
#Region "Public Fields"
    ''' <summary>
    ''' LoadFromBitmap resets this to None once every part has been rebuilt from a bitmap.
    ''' </summary>
    Protected _Dirty As DirtyFlags = DirtyFlags.None
#If False Then ' repeat: declared in another file of this class
    Protected _FileHeader As FileHeader
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _InfoHeader As BitmapInfoHeaderCore
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _ImageData As Binary
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _Palette As Integer()
#End If
    ''' <summary>
    ''' When set, LoadFromBitmap takes the resolution from here instead of from the bitmap, and
    ''' converts this object to DPCM in place.
    ''' </summary>
    Protected _DPI As DPI = Nothing
    ''' <summary>
    ''' When not Nothing, both Data and LoadFromBitmap use a V5 header and place the profile
    ''' directly after the pixel data.
    ''' </summary>
    Public Property _ICCData As Binary = Nothing
    ''' <summary>
    ''' True only when a byte-source constructor's Parse call succeeded; the other constructors
    ''' leave it False.
    ''' </summary>
    Protected _Init As Boolean = False
    Protected _UseEXIF3UTFTagTypes As Boolean = False
    Public [Error] As New ErrorContainer(qi.gdo("Aŏɑ"))
    Protected _UseICCProfile As Boolean = True
#End Region
#Region "BMP Constructors"
    ''' <summary>
    ''' Creates a new instance of the class.
    ''' </summary>
    Public Sub New()
    End Sub
#If Not NoSystemDrawing Then
    ''' <summary>
    ''' Creates a new instance of the class and sets the image object and metadata.
    ''' </summary>
    ''' <param name="Pic">Sets the image object and metadata.</param>
    ''' <param name="CompressionMode">Sets the compression method for saving the raw image data.</param>
    Public Sub New(Pic As Bitmap, Optional CompressionMode As BitmapCompressionMode = BitmapCompressionMode.RGB, Optional Quality As Integer = 97, Optional JPEGSubSampling As SubSampling = SubSampling.Sampling_4_4_4)
        ' Quality and subsampling are assigned first so they are already in place when the Picture
        ' setter runs with the chosen compression mode.
        JPEGQuality = Quality
        Me.JPEGSubsampling = JPEGSubSampling
        Picture(CompressionMode) = Pic
    End Sub
    ''' <summary>
    ''' Creates a new instance of the class and sets the image object and metadata.
    ''' </summary>
    ''' <param name="Pic">Sets the image object and metadata.</param>
    ''' <param name="CompressionMode">Sets the compression method for saving the raw image data.</param>
    Public Sub New(Pic As BitmapSource, Optional CompressionMode As BitmapCompressionMode = BitmapCompressionMode.RGB, Optional Quality As Integer = 97, Optional JPEGSubSampling As SubSampling = SubSampling.Sampling_4_4_4)
        JPEGQuality = Quality
        Me.JPEGSubsampling = JPEGSubSampling
        BitmapSource(CompressionMode) = Pic
    End Sub
#End If
    ''' <summary>
    ''' Creates a new instance of the class and attempts to parse the src as BMP data.
    ''' </summary>
    ''' <param name="src">Specifies the source to parse as BMP data.</param>
    Public Sub New(src As Binary)
        _Init = Parse(src)
    End Sub
    ''' <summary>
    ''' Creates a new instance of the class and attempts to parse the src as BMP data.
    ''' </summary>
    ''' <param name="src">Specifies the source to parse as BMP data.</param>
    Public Sub New(src As Byte())
        ' Wraps the array in a Binary and then takes the same parsing path as the Binary
        ' constructor.
        _Init = Parse(New Binary(src, Nothing))
    End Sub
#End Region
#Region "JPEG"
    Public Property JPEGQuality As Integer = 97
    Public Property JPEGSubsampling As SubSampling = SubSampling.Sampling_4_4_4
#End Region
#Region "Data generation"
    ''' <summary>
    '''     Returns the complete BMP file as a Binary object; or NULL when the header or the image data is missing.
    ''' </summary>
    Public Function Data() As Binary
        ' Returns Nothing when either the header or the pixel data is absent, or when the header
        ' Type is -1.
        If _InfoHeader Is Nothing OrElse _ImageData Is Nothing OrElse _InfoHeader.Type = -1 Then Return Nothing
        ' pos accumulates the byte offset of each part, starting just past the 14-byte file
        ' header, and ends as the total file size.
        Dim pos As Integer = 14 'sizeof(BITMAPFILEHEADER)
        If _FileHeader Is Nothing Then _FileHeader = New FileHeader()
        If _ICCData IsNot Nothing Then
            ' An embedded profile needs the profile offset and size fields, which only the
            ' Windows5 header has, so any other header is converted first.
            If _InfoHeader.Type <> BitmapInfoHeaderCore.InfoType.Windows5 Then _InfoHeader = _InfoHeader.ConvertTo(BitmapInfoHeaderCore.InfoType.Windows5)
            pos += _InfoHeader.DefaultSize
            ' Each palette entry takes 4 bytes here, so 256 entries add 1024.
            If _Palette IsNot Nothing Then pos += _Palette.Length << 2
            Dim IH5 As BitmapInfoHeaderV5 = DirectCast(_InfoHeader, BitmapInfoHeaderV5)
            With IH5
                ' The profile offset is counted from the start of the info header (hence the −14)
                ' and lands just after the pixel data. If header and palette bring pos to 1162 and
                ' the pixels are 10000 bytes, the offset is 11148.
                .ICCProfileOffset = pos + _ImageData.Count - 14
                .ICCProfileSize = _ICCData.Count
                .ColorSpaceType2 = qi.gdo("@ņɀ͌")
            End With
            ' The pixels start right after header and palette, before the profile. pos then moves
            ' past the profile so that adding the pixel count later gives the total size.
            _FileHeader.Offset = pos
            pos += _ICCData.Count
        Else
            ' Without a profile, a V5 header is downgraded to a smaller variant chosen by which
            ' fields it still needs.
            If _InfoHeader.Type = BitmapInfoHeaderCore.InfoType.Windows5 Then
                With DirectCast(_InfoHeader, BitmapInfoHeaderV5)
                    ' A color space beyond calibrated RGB or any nonzero gamma needs the V4
                    ' fields, so the header goes to Windows4.
                    If .ColorSpaceType > BitmapInfoHeaderCore.eColorSpaceType.LCS_CALIBRATED_RGB OrElse .GammaForRedChannel <> 0 OrElse .GammaForGreenChannel <> 0 OrElse .GammaForBlueChannel <> 0 Then
                        _InfoHeader = _InfoHeader.ConvertTo(BitmapInfoHeaderCore.InfoType.Windows4)
                    Else
                        Select Case .Compression
                            ' Bitfield compressions keep their channel masks in Adobe headers
                            ' marked for compatibility. RGB and RLE go to Windows3, while JPEG and
                            ' PNG keep V5.
                            Case BitmapCompressionMode.AlphaBitFields
                                _InfoHeader = _InfoHeader.ConvertTo(BitmapInfoHeaderCore.InfoType.Adobe3)
                                DirectCast(_InfoHeader, BitmapInfoHeaderAdobe3).CompatibilityMode = True
                                Exit Select
                            Case BitmapCompressionMode.BitFields
                                _InfoHeader = _InfoHeader.ConvertTo(BitmapInfoHeaderCore.InfoType.Adobe2)
                                DirectCast(_InfoHeader, BitmapInfoHeaderAdobe2).CompatibilityMode = True
                                Exit Select
                            Case BitmapCompressionMode.RGB, BitmapCompressionMode.RLE8, BitmapCompressionMode.RLE4
                                _InfoHeader = _InfoHeader.ConvertTo(BitmapInfoHeaderCore.InfoType.Windows3)
                                Exit Select
                            Case BitmapCompressionMode.JPEG, BitmapCompressionMode.PNG
                                Exit Select
                        End Select
                    End If
                End With
            End If
            pos += _InfoHeader.DefaultSize
            If _Palette IsNot Nothing Then
                Select Case _InfoHeader.Type
                    Case BitmapInfoHeaderCore.InfoType.OS2v1
                        ' OS/2 v1 palettes use 3 bytes per entry, so 16 entries add 48 bytes.
                        pos += _Palette.Length * 3
                        Exit Select
                    Case Else
                        pos += _Palette.Length << 2
                        Exit Select
                End Select
            End If
            _FileHeader.Offset = pos
        End If
        pos += _ImageData.Count
        _FileHeader.FileSize = pos
        ' Only header types above OS2v1 are treated as BitmapInfoHeader and get ImageSize set to
        ' the pixel byte count.
        If _InfoHeader.Type > BitmapInfoHeaderCore.InfoType.OS2v1 Then
            With DirectCast(_InfoHeader, BitmapInfoHeader)
                .ImageSize = _ImageData.Count
            End With
        End If
        ' The buffer is sized to the full file, then filled in this order: file header at 0, info
        ' header at 14, palette after the info header, the profile, and the pixels at the stored
        ' offset.
        Dim buffer As New Binary(Nothing, qi.gdo("Kň"), qi.gdo("Aŏɑ"))
        buffer.Resize(pos)
        _FileHeader.Write(buffer)
        _InfoHeader.Write(buffer, 14)
        If _Palette IsNot Nothing Then
            Select Case _InfoHeader.Type
                Case BitmapInfoHeaderCore.InfoType.OS2v1
                    ' Each palette Integer is split with BitConverter and only its first three
                    ' bytes are kept. On a little-endian host this drops the top byte.
                    Dim _col(_Palette.Length * 3 - 1) As Byte
                    Dim _col_bytes() As Byte
                    Dim i As Integer, j As Integer = 0
                    For i = 0 To _Palette.GetUpperBound(0)
                        _col_bytes = BitConverter.GetBytes(_Palette(i))
                        Array.Copy(_col_bytes, 0, _col, j, 3)
                        j += 3
                    Next i
                    buffer.setByteArray(CInt(_InfoHeader.DefaultSize) + 14, _col, _col.Length)
                    Exit Select
                Case Else
                    buffer.setIntegerArray(CInt(_InfoHeader.DefaultSize) + 14, _Palette, _Palette.Length)
                    Exit Select
            End Select
        End If
        ' The profile offset is relative to the info header, so 14 is added back to get its
        ' position in the file.
        If _ICCData IsNot Nothing Then _ICCData.WriteToByteArray(buffer.toArray(), DirectCast(_InfoHeader, BitmapInfoHeaderV5).ICCProfileOffset + 14, 0, _ICCData.Count)
        ' The pixels go at the offset computed above, which is the one written into the file
        ' header.
        _ImageData.WriteToByteArray(buffer.toArray(), _FileHeader.Offset, 0, _ImageData.Count)
        Return buffer
    End Function
    ''' <summary>
    ''' Picks a header variant and bit depth from the pixel format, returning False for unlisted
    ''' formats before any field is touched, then copies the pixel rows and commits all parts
    ''' together.
    ''' </summary>
    Private Function LoadFromBitmap(Pic As Bitmap) As Boolean
        Dim FH As New FileHeader()
        Dim IH As BitmapInfoHeader = Nothing
        Dim disposePic As Boolean = False
        Dim rect As New Rectangle(0, 0, Pic.Width, Pic.Height)
        ' A profile forces a V5 header up front; the format cases below create a header only when
        ' none exists yet.
        If _ICCData IsNot Nothing Then
            IH = New BitmapInfoHeaderV5()
        End If
        Select Case Pic.PixelFormat
            Case PixelFormat.Format24bppRgb
                If IH Is Nothing Then
                    IH = New BitmapInfoHeader()
                End If
                IH.BitsPerPixel = 24
                Exit Select
            ' Both 32-bit ARGB formats are stored with explicit alpha/red/green/blue masks and
            ' alpha bitfield compression.
            Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb
                If IH Is Nothing Then
                    IH = New BitmapInfoHeaderV4()
                End If
                IH.BitsPerPixel = 32
                IH.Compression = BitmapCompressionMode.AlphaBitFields
                With DirectCast(IH, BitmapInfoHeaderV4)
                    .AlphaChannelBitMask = &HFF000000UI
                    .RedChannelBitMask = &HFF0000UI
                    .GreenChannelBitMask = &HFF00UI
                    .BlueChannelBitMask = &HFFUI
                End With
                Exit Select
            Case PixelFormat.Format32bppRgb
                ' 32bppRgb is redrawn into a 24bpp copy at the same resolution. The copy replaces
                ' Pic and is disposed in the Finally block through disposePic.
                Dim BMPTemp As Bitmap = New Bitmap(Pic.Width, Pic.Height, PixelFormat.Format24bppRgb)
                BMPTemp.SetResolution(Pic.HorizontalResolution, Pic.VerticalResolution)
                Using G As Graphics = Graphics.FromImage(BMPTemp)
                    G.DrawImage(Pic, rect, rect, GraphicsUnit.Pixel)
                End Using
                If IH Is Nothing Then
                    IH = New BitmapInfoHeader()
                End If
                Pic = BMPTemp
                IH.BitsPerPixel = 24
                disposePic = True
                Exit Select
            Case PixelFormat.Format16bppRgb555
                If IH Is Nothing Then
                    IH = New BitmapInfoHeader()
                End If
                IH.BitsPerPixel = 16
                IH.Compression = BitmapCompressionMode.RGB
                Exit Select
            Case PixelFormat.Format16bppRgb565
                If IH Is Nothing Then
                    ' 565 needs explicit channel masks, so a bitfield-capable Adobe2 header is
                    ' used.
                    Dim IH2 As New BitmapInfoHeaderAdobe2()
                    IH2.CompatibilityMode = True
                    IH = IH2
                End If
                IH.BitsPerPixel = 16
                IH.Compression = BitmapCompressionMode.BitFields
                With DirectCast(IH, BitmapInfoHeaderAdobe2)
                    .RedChannelBitMask = &HF800
                    .GreenChannelBitMask = &H7E0
                    .BlueChannelBitMask = &H1F
                End With
                Exit Select
            Case PixelFormat.Format16bppGrayScale
                If IH Is Nothing Then
                    IH = New BitmapInfoHeader()
                End If
                IH.BitsPerPixel = 16
                Exit Select
            Case PixelFormat.Format1bppIndexed
                If IH Is Nothing Then
                    IH = New BitmapInfoHeader()
                End If
                IH.BitsPerPixel = 1
                ' For indexed formats, the palette size equals 2 to the bit depth: 2, 16 or 256
                ' entries.
                IH.PaletteColorCount = 2
                IH.PaletteColorImportant = 2
                Exit Select
            Case PixelFormat.Format4bppIndexed
                If IH Is Nothing Then
                    IH = New BitmapInfoHeader()
                End If
                IH.BitsPerPixel = 4
                IH.PaletteColorCount = 16
                IH.PaletteColorImportant = 16
                Exit Select
            Case PixelFormat.Format8bppIndexed
                If IH Is Nothing Then
                    IH = New BitmapInfoHeader()
                End If
                IH.BitsPerPixel = 8
                IH.PaletteColorCount = 256
                IH.PaletteColorImportant = 256
                Exit Select
            Case PixelFormat.Format48bppRgb
                If IH Is Nothing Then
                    IH = New BitmapInfoHeader()
                End If
                IH.BitsPerPixel = 48
                Exit Select
            Case PixelFormat.Format64bppArgb, PixelFormat.Format64bppPArgb
                If IH Is Nothing Then
                    IH = New BitmapInfoHeader()
                End If
                IH.BitsPerPixel = 64
                Exit Select
            Case Else
                Return False
        End Select
        With IH
            .Width = Pic.Width
            .Height = Pic.Height
            ' Pixels per meter equal DPCM times 100, so 28.35 DPCM gives 2835. Without _DPI, 96
            ' dpi / 0.0254 ≈ 3779.53, which CInt rounds to 3780.
            If _DPI IsNot Nothing Then
                _DPI.ConvertTo(DPIUnit.DPCM)
                .XPixelPerMeter = CInt(_DPI.XResolution.ToDouble() * 100)
                .YPixelPerMeter = CInt(_DPI.YResolution.ToDouble() * 100)
            Else
                .XPixelPerMeter = CInt(Pic.HorizontalResolution / 0.0254)
                .YPixelPerMeter = CInt(Pic.VerticalResolution / 0.0254)
            End If
            .Planes = 1
        End With
        ' The palette array is sized from PaletteColorCount; a count of 0 gives an empty array
        ' rather than Nothing.
        Dim Palet(IH.PaletteColorCount - 1) As Integer
        Dim ColorCount As Integer = 0
        If Pic.Palette IsNot Nothing Then
            With Pic.Palette
                For index As Integer = 0 To IH.PaletteColorCount - 1
                    ' Alpha is forced to 0 in every stored palette entry.
                    Dim c As Color = Color.FromArgb(0, .Entries(index))
                    Palet(index) = c.ToArgb()
                Next index
            End With
        End If
        ' Pixel data starts after the file header, the info header and 4 bytes per palette entry.
        Dim Offset As Integer = Marshal.SizeOf(FH) + CInt(IH.DefaultSize) + Palet.Length * 4
        FH.Offset = Offset
        Dim bmData As BitmapData = Nothing
        Dim data() As Byte
        Dim id As Integer, s As Integer, ad As IntPtr, offadd As Integer
        Try
            Thread.BeginCriticalRegion()
            bmData = Pic.LockBits(rect, ImageLockMode.ReadOnly, Pic.PixelFormat)
            ' The size is based on the absolute stride, which includes row padding. A 10-pixel
            ' 24bpp row is 30 bytes padded to 32, so 5 rows give 160.
            s = Math.Abs(bmData.Stride * Pic.Height)
            IH.ImageSize = s
            Offset += s
            If _ICCData IsNot Nothing Then
                With DirectCast(IH, BitmapInfoHeaderV5)
                    .ICCProfileSize = CInt(_ICCData.Count)
                    ' As in Data, the profile offset is relative to the info header and follows
                    ' the pixels.
                    .ICCProfileOffset = Offset - 14
                End With
                Offset += _ICCData.Count
            End If
            FH.FileSize = Offset
            data = New Byte(s - 1) {}
            ad = bmData.Scan0
            offadd = Math.Abs(bmData.Stride)
            ' Rows are written from the end of the array backwards, so the first scan line ends up
            ' last, giving BMP's bottom-up order. Stepping ad by the signed stride follows the
            ' source rows in memory.
            Dim o As Integer = s - offadd
            For id = 0 To Pic.Height - 1
                Marshal.Copy(ad, data, o, offadd)
                o -= offadd
                ad += bmData.Stride
            Next id
        Finally
            ' Unlocking, leaving the critical region and disposing a temporary copy happen even if
            ' the copy fails.
            Pic.UnlockBits(bmData)
            Thread.EndCriticalRegion()
            If disposePic Then Pic.Dispose()
        End Try
        ' Fields are assigned only after the pixel copy completes, so a failure partway leaves the
        ' previous parts in place.
        _Palette = Palet
        _FileHeader = FH
        _InfoHeader = IH
        _ImageData = New Binary(data, qi.gdo("Kň"), qi.gdo("Aŏɑ"))
        _Dirty = DirtyFlags.None
        Return True
    End Function
#End Region
#Region "Metadata value modifiers"
#End Region
End Class
End Namespace
