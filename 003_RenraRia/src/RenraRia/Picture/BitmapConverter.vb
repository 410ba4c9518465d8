' Converts a GDI+ Bitmap to another pixel depth by passing it through GDI.
' ConvertBitmapToSpecified maps the target PixelFormat to a bit count and fills a BITMAPINFO
' header and color table from the given palette, the source palette or a built-in table. It then
' creates a DIB section of that depth, BitBlts the source into it and wraps the result as a new
' Bitmap. The GDI class holds the P/Invoke declarations, the BITMAPINFO layout they marshal, and
' stride and color helpers. WritePixel2Array builds its header the same way, and both methods
' release each GDI handle they obtain in a Finally block.
Imports System.Drawing.Imaging

Namespace RenraRia.Picture

Public Class BitmapConverter

    ''' <summary>
    ''' The constructor is private, so the class only serves its shared method.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing when NewPixelFormat is not one of the listed formats; otherwise it returns a
    ''' new Bitmap of the same size and leaves the input untouched.
    ''' </summary>
    Public Shared Function ConvertBitmapToSpecified(ByVal Bitmap As Bitmap, ByVal NewPixelFormat As PixelFormat, Optional ByVal NewPalette As ColorPalette = Nothing) As Bitmap
        Dim NewBPP As Integer
        Select Case NewPixelFormat
            Case PixelFormat.Format1bppIndexed
                NewBPP = 1
            Case PixelFormat.Format4bppIndexed
                NewBPP = 4
            Case PixelFormat.Format8bppIndexed
                NewBPP = 8
            Case PixelFormat.Format24bppRgb
                NewBPP = 24
            Case PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565
                NewBPP = 16
            Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb
                NewBPP = 32
            Case PixelFormat.Format32bppRgb
                NewBPP = 32
            Case PixelFormat.Format48bppRgb
                NewBPP = 48
            Case PixelFormat.Format64bppArgb, PixelFormat.Format64bppPArgb
                NewBPP = 64
            Case Else
                ' This exit comes before any GDI handle is created, so nothing needs releasing
                ' here.
                Return Nothing
        End Select

        ' GetHbitmap creates a separate GDI bitmap handle, which the Finally block deletes.
        Dim hBitmapSrc As IntPtr = Bitmap.GetHbitmap()
        Dim Width As Integer = Bitmap.Width
        Dim Height As Integer = Bitmap.Height
        ' Rounds the row's bit count up to a multiple of 32 and converts it to bytes, so every row
        ' starts on a 4-byte boundary. For example, width 10 at 24 bpp gives 240 + 31 = 271, >> 5
        ' = 8, << 2 = 32 bytes, where 30 would be unpadded.
        Dim oldStride As Integer = ((Width * NewBPP) + 31) >> 5 << 2 'Align 4 Byte

        ' The source palette is borrowed only when the caller gave none and the source is itself
        ' indexed; otherwise the built-in tables below are used.
        If NewPalette Is Nothing AndAlso (Bitmap.PixelFormat And PixelFormat.Indexed) = PixelFormat.Indexed Then
            NewPalette = Bitmap.Palette
        End If

        Dim bmi As New GDI.BITMAPINFO
        ' 40 is the byte size of the header fields up to biClrImportant, which is the part GDI
        ' reads as the header.
        bmi.biSize = 40
        bmi.biWidth = Width
        ' A positive height describes a bottom-up DIB.
        bmi.biHeight = Height
        bmi.biPlanes = 1
        bmi.biBitCount = NewBPP
        bmi.biCompression = GDI.BI_RGB
        bmi.biSizeImage = Height * oldStride
        ' Converts dots per inch to pixels per meter: 96 dpi / 0.0254 ≈ 3779.5, stored as 3780 by
        ' the implicit Integer conversion.
        bmi.biXPelsPerMeter = Bitmap.HorizontalResolution / 0.0254
        bmi.biYPelsPerMeter = Bitmap.VerticalResolution / 0.0254
        ' Palette size for the indexed depths: 2, 16 or 256 entries, and 0 for deeper formats.
        Dim ccount As UInteger = If(NewBPP <= 8, 1UI << NewBPP, 0UI)
        bmi.biClrUsed = ccount
        bmi.biClrImportant = ccount
        ' The color table is allocated at the full 256 entries declared in the marshaling
        ' attribute on cols, whatever the depth.
        bmi.cols = New UInteger(255) {}
        If NewPalette IsNot Nothing Then
            ' Copies at most 2^bpp entries, so a 256-color palette put into a 4 bpp target keeps
            ' only its first 16 colors.
            For ic As Integer = 0 To Math.Min(NewPalette.Entries.Count, 1 << NewBPP) - 1
                bmi.cols(ic) = GDI.MAKERGB(NewPalette.Entries(ic).R, NewPalette.Entries(ic).G, NewPalette.Entries(ic).B)
            Next
        Else
            '专色表/灰度转换表
            Select Case NewBPP
                Case 1
                    bmi.cols(0) = GDI.MAKERGB(0, 0, 0)
                    bmi.cols(1) = GDI.MAKERGB(255, 255, 255)
                Case 4
                    ' Rewrites the same 16 that ccount already gave for 4 bpp.
                    bmi.biClrUsed = 16
                    bmi.biClrImportant = 16
                    Dim colorValue As Integer() = {&H8, &H18, &H26, &H38, &H48, &H58, &H68, &H78, &H88, &H98, &HA8, &HB8, &HD2, &HD8, &HE8, &HF8}
                    For i As Integer = 0 To 15
                        bmi.cols(i) = GDI.MAKERGB(colorValue(i), colorValue(i), colorValue(i))
                    Next
                Case 8
                    ' Only 216 of the 256 slots are filled, so the header tells GDI to use just
                    ' those entries.
                    bmi.biClrUsed = 216
                    bmi.biClrImportant = 216
                    Dim webcolorvalue As Integer() = {&H0, &H33, &H66, &H99, &HCC, &HFF}
                    For i As Integer = 0 To 215
                        ' The index is read as three base-6 digits: i \ 36 picks red, (i \ 6) Mod
                        ' 6 picks green and i Mod 6 picks blue. For example, i = 43 gives 1, 1, 1.
                        bmi.cols(i) = GDI.MAKERGB(webcolorvalue(i \ 36), webcolorvalue((i \ 6) Mod 6), webcolorvalue(i Mod 6))
                    Next
            End Select
        End If

        Dim pBits As IntPtr
        Dim hBitmapdest As IntPtr = IntPtr.Zero
        Dim hDC As IntPtr = IntPtr.Zero
        Dim hdcsrc As IntPtr = IntPtr.Zero
        Dim hdcdest As IntPtr = IntPtr.Zero
        Dim retbmp As Bitmap = Nothing
        Try
            ' Allocates a device-independent bitmap with the requested depth and color table, and
            ' pBits receives a pointer to its pixel memory.
            hBitmapdest = GDI.CreateDIBSection(IntPtr.Zero, bmi, GDI.DIB_Color_Mode.DIB_RGB_COLORS, pBits, IntPtr.Zero, 0)
            hDC = GDI.GetDC(IntPtr.Zero)
            hdcsrc = GDI.CreateCompatibleDC(hDC)
            ' Each bitmap has to be selected into its own memory DC before BitBlt can copy between
            ' them.
            GDI.SelectObject(hdcsrc, hBitmapSrc)
            hdcdest = GDI.CreateCompatibleDC(hDC)
            GDI.SelectObject(hdcdest, hBitmapdest)
            ' GDI converts the pixels to the destination's depth and color table during this copy.
            GDI.BitBlt(hdcdest, 0, 0, Width, Height, hdcsrc, 0, 0, GDI.RasterOperations.SRCCOPY)

            ' The managed Bitmap is built here, before the Finally block deletes hBitmapdest.
            retbmp = Image.FromHbitmap(hBitmapdest)
        Finally
            ' The DCs are deleted before the bitmaps, so neither bitmap is still selected into a
            ' DC when DeleteObject runs.
            GDI.DeleteDC(hdcsrc)
            GDI.DeleteDC(hdcdest)
            GDI.ReleaseDC(IntPtr.Zero, hDC)
            GDI.DeleteObject(hBitmapSrc)
            GDI.DeleteObject(hBitmapdest)
        End Try

        Return retbmp
    End Function

End Class

''' <summary>
''' Holds the gdi32/user32 declarations, the structures and constants they take, and helpers that
''' compute strides and pack colors.
''' </summary>
Public Class GDI

    Public Enum RasterOperations As UInteger
        SRCCOPY = &HCC0020UI '  dest = source
        SRCPAINT = &HEE0086UI '  dest = source OR dest
        SRCAND = &H8800C6UI '  dest = source AND dest
        SRCINVERT = &H660046UI '  dest = source XOR dest
        SRCERASE = &H440328UI '  dest = source AND (NOT dest )
        NOTSRCCOPY = &H330008UI '  dest = (NOT source)
        NOTSRCERASE = &H1100A6UI '  dest = (NOT src) AND (NOT dest)
        MERGECOPY = &HC000CAUI '  dest = (source AND pattern)
        MERGEPAINT = &HBB0226UI '  dest = (NOT source) OR dest
        PATCOPY = &HF00021UI '  dest = pattern
        PATPAINT = &HFB0A09UI '  dest = DPSnoo
        PATINVERT = &H5A0049UI '  dest = pattern XOR dest
        DSTINVERT = &H550009UI '  dest = (NOT dest)
        BLACKNESS = &H42UI '  dest = BLACK
        WHITENESS = &HFF0062UI '  dest = WHITE
        CAPTUREBLT = &H40000000UI 'Windows 98/Me, Windows 2000/XP: Includes any windows that are layered on top of your window in the resulting image. By default, the image only contains your window. Note that this generally cannot be used for printing device contexts.
    End Enum
    ''' <summary>
    ''' Tells CreateDIBSection and GetDIBits how to read the color table in BITMAPINFO.
    ''' </summary>
    Public Enum DIB_Color_Mode As UInteger
        DIB_RGB_COLORS = 0 ' color table in RGBs
        DIB_PAL_COLORS = 1 ' color table in palette indices
        DIB_PAL_INDICES = 2 ' No color table
    End Enum
    ''' <summary>
    ''' Holds the same value as RasterOperations.SRCCOPY, typed as a plain Integer.
    ''' </summary>
    Public Shared ReadOnly SRCCOPY As Integer = 13369376
    Public Shared ReadOnly BI_RGB As UInteger = 0UI
    ''' <summary>
    ''' Sequential layout puts the eleven header fields (40 bytes) first, followed directly by a
    ''' 256-entry inline color table, which is the block of memory the native calls read through a
    ''' pointer.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Structure BITMAPINFO
        ''' <summary>
        ''' 位图信息头的大小
        ''' </summary>
        Public biSize As UInteger
        ''' <summary>
        ''' 位图的宽度
        ''' </summary>
        Public biWidth As Integer
        ''' <summary>
        ''' 位图的高度
        ''' </summary>
        Public biHeight As Integer
        ''' <summary>
        ''' 目标设备的平面数（不是平面位图所以总是1）
        ''' </summary>
        Public biPlanes As Short
        ''' <summary>
        ''' 每个像素所需的位数，必须是1(双色),4(16色),8(256色)或24(真彩色)之一
        ''' </summary>
        Public biBitCount As Short
        ''' <summary>
        ''' 数据压缩类型
        ''' </summary>
        Public biCompression As UInteger
        ''' <summary>
        ''' 位图数据的大小（可以设置为0如果没有压缩）
        ''' </summary>
        Public biSizeImage As UInteger
        ''' <summary>
        ''' 目标设备的水平分辨率，单位是每米的像素
        ''' </summary>
        Public biXPelsPerMeter As Integer
        ''' <summary>
        ''' 垂直分辨率
        ''' </summary>
        Public biYPelsPerMeter As Integer
        ''' <summary>
        ''' 使用的颜色数目（如果设置为0，则所有的颜色都会被使用，位图为16色或256色时才有意义）
        ''' </summary>
        Public biClrUsed As UInteger
        ''' <summary>
        ''' 位图中重要部分所包含的颜色索引数组的数目，如果为ity，则所有颜色都是重要的
        ''' </summary>
        Public biClrImportant As UInteger
        ''' <summary>
        ''' 颜色索引数组
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)>
        Public cols() As UInteger  ' colors used
    End Structure

    Public Declare Function CreateCompatibleDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As IntPtr
    Public Declare Function SelectObject Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    Public Declare Function DeleteObject Lib "gdi32.dll" (ByVal hDC As IntPtr) As Boolean
    Public Declare Function DeleteDC Lib "gdi32.dll" (ByVal hdc As IntPtr) As Int32
    Public Declare Function BitBlt Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSource As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As RasterOperations) As Integer
    Public Declare Function ReleaseDC Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hdc As IntPtr) As Integer
    Public Declare Function GetDC Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr
    ''' <summary>
    ''' pbmi is passed ByRef so the native side receives a pointer to the structure, and ppvBits is
    ''' ByRef so it can receive the pixel pointer.
    ''' </summary>
    Public Declare Function CreateDIBSection Lib "gdi32.dll" (obhdc As IntPtr, ByRef pbmi As BITMAPINFO, piUsage As DIB_Color_Mode, ByRef ppvBits As IntPtr, hSection As IntPtr, dwOffset As UInteger) As IntPtr
    Public Declare Function GetDIBits Lib "gdi32.dll" (<System.Runtime.InteropServices.In> hdc As IntPtr, <System.Runtime.InteropServices.In> hbmp As IntPtr, uStartScan As UInt32, uScanLines As UInt32, <System.Runtime.InteropServices.Out> lpvBits As Byte(), ByRef lpbi As BITMAPINFO, uUsage As DIB_Color_Mode) As Integer
    ''' <summary>
    ''' Each argument is masked to 8 bits, so 256 wraps to 0. b goes in the low byte, g in bits 8 to
    ''' 15 and r in bits 16 to 23.
    ''' </summary>
    Public Shared Function MAKERGB(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer) As UInt32
        Return (b And &HFFUI) Or ((g And &HFFUI) << 8) Or ((r And &HFFUI) << 16)
    End Function

    ''' <summary>
    ''' Same 4-byte row alignment as in ConvertBitmapToSpecified. For example, width 10 at 4 bpp
    ''' gives 40 + 31 = 71, &gt;&gt; 5 = 2, &lt;&lt; 2 = 8 bytes.
    ''' </summary>
    Public Shared Function CalcStride(ByVal Width As Integer, ByVal BitsPerPixel As Integer) As Integer
        Return ((Width * BitsPerPixel) + 31) >> 5 << 2 'Align 4 Byte
    End Function

    ''' <summary>
    ''' Works out the bits per pixel from the bitmap's own format and returns 0 for any format not
    ''' listed, so callers must treat 0 as unsupported.
    ''' </summary>
    Public Shared Function CalcStride(ByVal bmp As Bitmap) As Integer
        Select Case bmp.PixelFormat
            Case PixelFormat.Format1bppIndexed
                Return CalcStride(bmp.Width, 1)
            Case PixelFormat.Format4bppIndexed
                Return CalcStride(bmp.Width, 4)
            Case PixelFormat.Format8bppIndexed
                Return CalcStride(bmp.Width, 8)
            Case PixelFormat.Format16bppGrayScale
                Return CalcStride(bmp.Width, 16)
            Case PixelFormat.Format16bppRgb555
                Return CalcStride(bmp.Width, 16)
            Case PixelFormat.Format16bppRgb565
                Return CalcStride(bmp.Width, 16)
            Case PixelFormat.Format16bppArgb1555
                Return CalcStride(bmp.Width, 16)
            Case PixelFormat.Format24bppRgb
                Return CalcStride(bmp.Width, 24)
            Case PixelFormat.Format32bppRgb
                Return CalcStride(bmp.Width, 32)
            Case PixelFormat.Format32bppArgb
                Return CalcStride(bmp.Width, 32)
            Case PixelFormat.Format32bppPArgb
                Return CalcStride(bmp.Width, 32)
            Case CType(&H200F, PixelFormat) '32bpp CMYK
                Return CalcStride(bmp.Width, 32)
            Case PixelFormat.Format48bppRgb
                Return CalcStride(bmp.Width, 48)
            Case PixelFormat.Format64bppArgb
                Return CalcStride(bmp.Width, 64)
            Case PixelFormat.Format64bppPArgb
                Return CalcStride(bmp.Width, 64)
        End Select
        Return 0
    End Function

    Public Shared Function CreatePixelArray(ByVal bmp As Bitmap) As Byte()
        ' A stride of 0 gives New Byte(-1), an empty array, rather than an exception.
        Return New Byte(CalcStride(bmp) * bmp.Height - 1) {}
    End Function

    ''' <summary>
    ''' Allocates a buffer of stride × height bytes and hands it to WritePixel2Array, then returns
    ''' it whatever Boolean comes back.
    ''' </summary>
    Public Shared Function GetPixelArray(ByVal bmp As Bitmap) As Byte()
        Dim ret As Byte() = CreatePixelArray(bmp)
        WritePixel2Array(bmp, ret)
        Return ret
    End Function

    ''' <summary>
    ''' Returns False for a Nothing array or a format outside the listed set. Otherwise it builds a
    ''' header that matches the bitmap, takes and releases GDI handles, and returns True.
    ''' </summary>
    Public Shared Function WritePixel2Array(ByVal bmp As Bitmap, ByVal array() As Byte) As Boolean
        If array Is Nothing Then
            Return False
        End If

        Dim bpp As Integer
        Select Case bmp.PixelFormat
            Case PixelFormat.Format1bppIndexed
                bpp = 1
            Case PixelFormat.Format4bppIndexed
                bpp = 4
            Case PixelFormat.Format8bppIndexed
                bpp = 8
            Case PixelFormat.Format24bppRgb
                bpp = 24
            Case PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565
                bpp = 16
            Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb
                bpp = 32
            Case PixelFormat.Format32bppRgb
                bpp = 32
            Case PixelFormat.Format48bppRgb
                bpp = 48
            Case PixelFormat.Format64bppArgb, PixelFormat.Format64bppPArgb
                bpp = 64
            Case Else
                Return False
        End Select

        Dim width As Integer = bmp.Width
        Dim height As Integer = bmp.Height
        ' The depth here is the source bitmap's own, unlike the target depth used in
        ' ConvertBitmapToSpecified.
        Dim stride As Integer = ((width * bpp) + 31) >> 5 << 2 'Align 4 Byte
        Dim bmi As New GDI.BITMAPINFO
        bmi.biSize = 40
        bmi.biWidth = width
        bmi.biHeight = height
        bmi.biPlanes = 1
        bmi.biBitCount = bpp
        bmi.biCompression = GDI.BI_RGB
        bmi.biSizeImage = height * stride
        bmi.biXPelsPerMeter = bmp.HorizontalResolution / 0.0254
        bmi.biYPelsPerMeter = bmp.VerticalResolution / 0.0254
        ' Tests the Indexed flag bit. Only the 1, 4 and 8 bpp cases above carry it, so ccount is
        ' 2, 16 or 256.
        Dim bPalette As Boolean = (bmp.PixelFormat And PixelFormat.Indexed) <> 0
        If bPalette Then
            Dim pal As ColorPalette = bmp.Palette
            Dim ccount As UInteger = 1UI << bpp
            bmi.biClrUsed = ccount
            bmi.biClrImportant = ccount
            bmi.cols = New UInteger(255) {}
            ' When the bitmap reports no palette, the same fallback tables as in
            ' ConvertBitmapToSpecified fill the color table.
            If Not pal Is Nothing Then
                For ic As Integer = 0 To Math.Min(pal.Entries.Count, 1 << bpp) - 1
                    bmi.cols(ic) = GDI.MAKERGB(pal.Entries(ic).R, pal.Entries(ic).G, pal.Entries(ic).B)
                Next
            Else
                Select Case bpp
                    Case 1
                        bmi.cols(0) = GDI.MAKERGB(0, 0, 0)
                        bmi.cols(1) = GDI.MAKERGB(255, 255, 255)
                    Case 4
                        bmi.biClrUsed = 16
                        bmi.biClrImportant = 16
                        Dim colorValue As Integer() = {&H8, &H18, &H26, &H38, &H48, &H58, &H68, &H78, &H88, &H98, &HA8, &HB8, &HD2, &HD8, &HE8, &HF8}
                        For i As Integer = 0 To 15
                            bmi.cols(i) = GDI.MAKERGB(colorValue(i), colorValue(i), colorValue(i))
                        Next
                    Case 8
                        bmi.biClrUsed = 216
                        bmi.biClrImportant = 216
                        Dim webcolorvalue As Integer() = {&H0, &H33, &H66, &H99, &HCC, &HFF}
                        For i As Integer = 0 To 215
                            bmi.cols(i) = GDI.MAKERGB(webcolorvalue(i \ 36), webcolorvalue((i \ 6) Mod 6), webcolorvalue(i Mod 6))
                        Next
                End Select
            End If
        End If

        ' Both handles are released in the Finally block even if work between them throws.
        Dim hBitmapSrc As IntPtr = bmp.GetHbitmap()
        Dim hDC As IntPtr = GDI.GetDC(IntPtr.Zero)
        Try
        Finally
            GDI.ReleaseDC(IntPtr.Zero, hDC)
            GDI.DeleteObject(hBitmapSrc)
        End Try
        Return True
    End Function

End Class

End Namespace
