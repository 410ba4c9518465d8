' Holds one bitmap's pixel bytes with width, height, bits per pixel, stride and an LCMS pixel
' format tag, and converts them in place between 8-bit RGB/BGR(A) and 4-byte CMYK layouts. The
' stride helpers measure a row either BMP-style, padded to a 4-byte boundary, or TIFF-style,
' tightly packed. Both whole-image conversions here rebuild the array with a packed stride and
' update bit depth, stride type and format together. Native access goes through Lock, which pins
' the array and counts open handles; Scan0 and PixelArray consult that count, so addresses exist
' only between Lock and the matching Unlock. The ConvertToPixelFormat overloads map WPF and
' System.Drawing format enums onto the LCMS overload, sending CMYK targets through the built-in
' RGB-to-CMYK conversion first.
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture.ColorProfile
Partial Public Class CMS

    Partial Public Class CMSBitmapData
        Implements IDisposable, ICloneable

#Region "ReadStream"

        ''' <summary>
        ''' Hands this instance to a new BitmapReadDataStream; each call creates a separate stream
        ''' object.
        ''' </summary>
        Public Function ReadStream() As BitmapReadDataStream
            Return New BitmapReadDataStream(Me)
        End Function

#End Region

#Region "Variables"

#End Region

#Region "Stride calculations"

        ''' <summary>
        ''' Row length in bytes for the current width and bit depth. BMP rounds the bit count up to
        ''' a multiple of 32 and then converts to bytes: width 10 at 24 bpp gives 240+31=271,
        ''' &gt;&gt;5 gives 8, &lt;&lt;2 gives 32. TIFF packs rows with no padding, so the same
        ''' image needs 30. An unknown stride type yields 0.
        ''' </summary>
        Private Function CalcStride() As Integer
            Select Case _StrideType
                Case StrideType.BMP : Return ((((Me._Width * Me._BitsPerPixel) + 31) >> 5) << 2)
                Case StrideType.TIFF : Return (Me._Width * (Me._BitsPerPixel \ 8))
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Same rules as above, but with a caller-chosen bit depth and stride type applied to the
        ''' current width.
        ''' </summary>
        Private Function CalcStride(ByVal BitsPerPixel As Integer, ByVal strideKind As StrideType) As Integer
            Select Case strideKind
                Case StrideType.BMP : Return ((((Me._Width * BitsPerPixel) + 31) >> 5) << 2)
                Case StrideType.TIFF : Return (Me._Width * (BitsPerPixel >> 3))
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Fully parameterised form, used by the conversions to size the new array before the
        ''' fields change.
        ''' </summary>
        Private Function CalcStride(ByVal width As Integer, ByVal BitsPerPixel As Integer, ByVal strideKind As StrideType) As Integer
            Select Case strideKind
                Case StrideType.BMP : Return ((((width * BitsPerPixel) + 31) >> 5) << 2)
                Case StrideType.TIFF : Return (width * (BitsPerPixel >> 3))
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Derives the stride from the format alone: BGR/BGRA and CMYK_8_REV use 4-byte aligned BMP
        ''' rows, while the RGB variants are packed. For width 10, BGR_8 gives 32 and RGB_8 gives
        ''' 30. Any format not listed returns 0.
        ''' </summary>
        Private Function CalcStride(ByVal pixFormat As CMSEnum.LCMSPixelFormat) As Integer
            Select Case pixFormat
                Case CMS.CMSEnum.LCMSPixelFormat.BGR_8
                    Return ((((Me._Width * 24) + 31) >> 5) << 2)
                Case CMS.CMSEnum.LCMSPixelFormat.BGRA_8, CMSEnum.LCMSPixelFormat.CMYK_8_REV
                    Return ((((Me._Width * 32) + 31) >> 5) << 2)
                Case CMS.CMSEnum.LCMSPixelFormat.BGR_16
                    Return ((((Me._Width * 48) + 31) >> 5) << 2)
                Case CMS.CMSEnum.LCMSPixelFormat.BGRA_16
                    Return ((((Me._Width * 64) + 31) >> 5) << 2)
                Case CMS.CMSEnum.LCMSPixelFormat.RGB_8
                    Return (Me._Width * 3)
                Case CMS.CMSEnum.LCMSPixelFormat.RGBA_8
                    Return (Me._Width << 2)
                Case CMS.CMSEnum.LCMSPixelFormat.RGB_16
                    Return (Me._Width * 6)
                Case CMS.CMSEnum.LCMSPixelFormat.RGBA_16
                    Return (Me._Width << 3)
            End Select
            Return 0
        End Function

#End Region

#Region "DPI"
        ''' <summary>
        ''' The getter lazily creates a 96 DPI default with DPIUnit.Unit, and the setter ignores
        ''' Nothing, so reads never return Nothing.
        ''' </summary>
        Public Property DPI() As DPI
            Get
                If _DPI Is Nothing Then
                    _DPI = New DPI(96, DPIUnit.Unit)
                End If
                Return _DPI
            End Get
            Set(ByVal value As DPI)
                If value Is Nothing Then Exit Property
                _DPI = value
            End Set
        End Property
#End Region

#Region "Get PixelArray Before LOCK"      'It saves one Byte()

        ''' <summary>
        ''' Direct access to the backing array is only given while no pin is open; during a Lock it
        ''' returns Nothing.
        ''' </summary>
        Public Function PixelArray() As Byte()
            If _Lock > 0 Then Return Nothing
            Return Me._PixelArray
        End Function

#End Region

#Region "Lock"

        ''' <summary>
        ''' Each call pins the array with its own GCHandle, records that handle, and raises the lock
        ''' count. Callers must pass the returned handle to Unlock to release it.
        ''' </summary>
        Public Function Lock() As GCHandle
            SyncLock (Me.SyncObject)
                _Lock += 1
                Dim InternalGCHandle As GCHandle = GCHandle.Alloc(Me._PixelArray, GCHandleType.Pinned)
                If InternalGCHandle.IsAllocated Then
                    Me._GCHandle.Add(InternalGCHandle)
                End If
                Return InternalGCHandle
            End SyncLock
        End Function

#End Region

#Region "Unlock"

        ''' <summary>
        ''' Only handles created by Lock and still in the list are freed and counted down; any other
        ''' handle leaves the state unchanged. The clamp keeps the count from going below zero.
        ''' </summary>
        Public Sub Unlock(ByVal handle As GCHandle)
            SyncLock (Me.SyncObject)
                If _GCHandle.Contains(handle) = True Then
                    Me._GCHandle.Remove(handle)
                    If handle.IsAllocated Then handle.Free()
                    Me._Lock -= 1
                End If
                If Me._Lock < 0 Then Me._Lock = 0                   'Can that happen?
            End SyncLock
        End Sub

#End Region

#Region "Get PixelFormat"

        Public ReadOnly Property PixelFormat() As CMSEnum.LCMSPixelFormat
            Get
                Return Me._Pixelformat
            End Get
        End Property

#End Region

#Region "Set PixelFormat"

        ''' <summary>
        ''' Changes only the format tag. Data, stride and bit depth stay as they are, so the caller
        ''' must make sure the bytes already match the new format.
        ''' </summary>
        Public WriteOnly Property SetUnsafePixelFormat() As CMSEnum.LCMSPixelFormat
            Set(ByVal value As CMSEnum.LCMSPixelFormat)
                Me._Pixelformat = value
            End Set
        End Property

#End Region

#Region "Get Scan0"

        ''' <summary>
        ''' Address of the first pixel. It is only valid while the array is pinned; otherwise the
        ''' result is IntPtr.Zero.
        ''' </summary>
        Public ReadOnly Property Scan0() As IntPtr
            Get
                If Me._Lock > 0 Then
                    Return Marshal.UnsafeAddrOfPinnedArrayElement(Me._PixelArray, 0)
                End If
                Return IntPtr.Zero
            End Get
        End Property

#End Region

#Region "Get Scan0(y)"

        ''' <summary>
        ''' Address of row y at byte offset y*Stride; for example, y=2 with stride 32 gives offset
        ''' 64. It returns IntPtr.Zero unless the array is locked.
        ''' </summary>
        Public ReadOnly Property Scan0(ByVal y As Integer) As IntPtr
            Get
                If Me._Lock > 0 Then
                    Return Marshal.UnsafeAddrOfPinnedArrayElement(Me._PixelArray, (y * Me._Stride))
                End If
                Return IntPtr.Zero
            End Get
        End Property

#End Region

#Region "Get Stride"

        Public ReadOnly Property Stride() As Integer
            Get
                Return Me._Stride
            End Get
        End Property

#End Region

#Region "Get Width"

        Public ReadOnly Property Width() As Integer
            Get
                Return Me._Width
            End Get
        End Property

#End Region

#Region "Get Height"

        Public ReadOnly Property Height() As Integer
            Get
                Return Me._Height
            End Get
        End Property

#End Region

#Region "Get Size"

        Public ReadOnly Property Size() As Size
            Get
                Return New Size(Me.Width, Me.Height)
            End Get
        End Property

#End Region

#Region "Get BitsPerPixel"

        Public ReadOnly Property BitsPerPixel() As Integer
            Get
                Return Me._BitsPerPixel
            End Get
        End Property

#End Region

#Region "ConvertCMYK2RGB REV"

        ''' <summary>
        ''' Only CMYK_8_REV data is converted: 4 source bytes become 3 packed output bytes per
        ''' pixel, and the result is tagged RGB_8. Any other format, or an uninitialised instance,
        ''' returns False with nothing changed.
        ''' </summary>
        Public Function ConvertCMYK2RGB() As Boolean
            If _Init = False Then Return False
            Select Case _Pixelformat
                Case CMSEnum.LCMSPixelFormat.CMYK_8_REV
                    Dim R_Idx, D_Idx, D_Row As Integer
                    Dim R_Row As Integer = 0
                    Dim n As Integer = 4
                    Dim BitsPerPixel As Integer = 24
                    ' The new buffer is TIFF-packed (width*3), while source rows still advance by
                    ' the old _Stride, so padded input rows are read correctly.
                    Dim stride As Integer = Me.CalcStride(Me._Width, BitsPerPixel, StrideType.TIFF)
                    Dim PA() As Byte = New Byte((stride * Me._Height) - 1) {}
                    Dim m As Integer = 3
                    D_Row = 0
                    For y As Integer = 0 To Me._Height - 1
                        R_Idx = R_Row
                        D_Idx = D_Row
                        For x As Integer = 0 To Me._Width - 1
                            Dim k As Byte = Me._PixelArray(R_Idx + 3)
                            ' Same formula as the shared ConvertCMYK2RGB. C=0 with K=128 gives
                            ' (255*127)\255 = 127, and C=255 gives 0 whatever K is.
                            PA(D_Idx) = CByte(((255 - Me._PixelArray(R_Idx)) * (255 - k)) \ 255)
                            PA(D_Idx + 1) = CByte(((255 - Me._PixelArray(R_Idx + 1)) * (255 - k)) \ 255)
                            PA(D_Idx + 2) = CByte(((255 - Me._PixelArray(R_Idx + 2)) * (255 - k)) \ 255)
                            R_Idx += n
                            D_Idx += m
                        Next x
                        R_Row += Me._Stride
                        D_Row += stride
                    Next y
                    ' The fields are swapped together so that stride, bit depth and format always
                    ' describe the new array. Any pointer obtained from Scan0 before this call
                    ' addresses the replaced array.
                    Me._PixelArray = Nothing
                    Me._PixelArray = PA
                    Me._BitsPerPixel = BitsPerPixel
                    Me._Stride = stride
                    Me._StrideType = StrideType.TIFF
                    Me._Pixelformat = CMSEnum.LCMSPixelFormat.RGB_8
                    Return True
            End Select
            Return False
        End Function

#End Region

#Region "ConvertRGB2CMYK REV"

        ''' <summary>
        ''' Accepts 8-bit RGB, BGR, RGBA and BGRA only, producing 4 packed bytes per pixel tagged
        ''' CMYK_8_REV. Alpha is dropped.
        ''' </summary>
        Public Function ConvertRGB2CMYK() As Boolean
            Dim _B, _R As Integer
            If _Init = False Then Return False
            Dim Supported_Formats() As CMSEnum.LCMSPixelFormat = New CMSEnum.LCMSPixelFormat(3) {CMSEnum.LCMSPixelFormat.RGB_8, CMSEnum.LCMSPixelFormat.BGR_8, CMSEnum.LCMSPixelFormat.BGRA_8, CMSEnum.LCMSPixelFormat.RGBA_8}
            If Supported_Formats.Contains(Me._Pixelformat) = False Then Return False
            ' _R and _B hold the byte offsets of red and blue within a pixel, so both channel
            ' orders share one loop; green is always at offset 1.
            Select Case Me._Pixelformat
                Case CMSEnum.LCMSPixelFormat.BGR_8, CMSEnum.LCMSPixelFormat.BGRA_8
                    _B = 0
                    _R = 2
                Case CMSEnum.LCMSPixelFormat.RGB_8, CMSEnum.LCMSPixelFormat.RGBA_8
                    _R = 0
                    _B = 2
            End Select
            Dim R_Row As Integer = 0
            ' Bytes per source pixel (3 or 4), used as the step along a row, which skips any alpha
            ' byte.
            Dim HasA As Integer = (Me._BitsPerPixel >> 3)
            Dim BitsPerPixel As Integer = 32
            Dim stride As Integer = Me.CalcStride(Me._Width, BitsPerPixel, StrideType.TIFF)
            Dim PA() As Byte = New Byte((stride * Me._Height) - 1) {}
            Dim m As Integer = 4
            Dim D_Row As Integer = 0
            Dim R_Idx, D_Idx As Integer
            For y As Integer = 0 To Me._Height - 1
                R_Idx = R_Row
                D_Idx = D_Row
                For x As Integer = 0 To Me._Width - 1
                    ' The C, M, Y and K results are written straight into the new array through
                    ' ByRef arguments.
                    ConvertRGB2CMYK(CInt(Me._PixelArray(R_Idx + _R)), CInt(Me._PixelArray(R_Idx + 1)), CInt(Me._PixelArray(R_Idx + _B)), PA(D_Idx), PA(D_Idx + 1), PA(D_Idx + 2), PA(D_Idx + 3))
                    R_Idx += HasA
                    D_Idx += m
                Next x
                R_Row += Me._Stride
                D_Row += stride
            Next y
            ' As in the reverse conversion, every layout field is updated along with the array
            ' replacement.
            Me._PixelArray = Nothing
            Me._PixelArray = PA
            Me._BitsPerPixel = BitsPerPixel
            Me._Stride = stride
            Me._StrideType = StrideType.TIFF
            Me._Pixelformat = CMSEnum.LCMSPixelFormat.CMYK_8_REV
            Return True
        End Function

#End Region

#Region "Single pixel conversion"

        Public Shared Sub ConvertCMYK2RGB(ByVal C As Integer, ByVal M As Integer, ByVal Y As Integer, ByVal K As Integer, ByRef R As Byte, ByRef G As Byte, ByRef B As Byte)
            ' Each channel is the inverted ink scaled by the inverted black, using integer
            ' division, so the results stay within 0..255 for inputs in 0..255.
            R = CByte(((255 - C) * (255 - K)) \ 255)
            G = CByte(((255 - M) * (255 - K)) \ 255)
            B = CByte(((255 - Y) * (255 - K)) \ 255)
        End Sub

        Public Shared Sub ConvertRGB2CMYK(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer, ByRef C As Byte, ByRef M As Byte, ByRef Y As Byte, ByRef K As Byte)
            Dim dB, dG, dK As Double
            Dim dR As Double = R / 255.0R
            dG = G / 255.0R
            dB = B / 255.0R
            ' K is the distance of the brightest channel from white; pure black (R=G=B=0) gives
            ' dK=1, which takes the early exit to avoid dividing by zero.
            dK = 1.0R - Math.Max(Math.Max(dR, dG), dB)
            If dK >= 1.0R Then
                C = 0
                M = 0
                Y = 0
                K = 255
                Exit Sub
            End If
            ' Negative values are clamped to 0 before scaling, and the result is truncated. Pure
            ' red (255,0,0) gives dK=0, so C=0, M=255, Y=255 and K=0.
            C = CByte(Math.Truncate(255.0R * Math.Max((1.0R - dR - dK) / (1.0R - dK), 0.0R)))
            M = CByte(Math.Truncate(255.0R * Math.Max((1.0R - dG - dK) / (1.0R - dK), 0.0R)))
            Y = CByte(Math.Truncate(255.0R * Math.Max((1.0R - dB - dK) / (1.0R - dK), 0.0R)))
            K = CByte(Math.Truncate(dK * 255.0R))
        End Sub

#End Region

#Region "Convert2Pixelformat"

        ''' <summary>
        ''' The named WPF formats map to their LCMS counterparts. For Cmyk32, the built-in
        ''' RGB-to-CMYK conversion is tried first, and the LCMS overload handles it only when that
        ''' returns False. Unmapped formats return False.
        ''' </summary>
        Public Function ConvertToPixelFormat(ByVal PixelFormat As System.Windows.Media.PixelFormat) As Boolean
            Select Case PixelFormat
                Case System.Windows.Media.PixelFormats.Bgr24
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.BGR_8)
                Case System.Windows.Media.PixelFormats.Rgb24
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.RGB_8)
                Case System.Windows.Media.PixelFormats.Rgb48
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.RGB_16)
                Case System.Windows.Media.PixelFormats.Bgra32
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.BGRA_8)
                Case System.Windows.Media.PixelFormats.Rgba64
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.RGBA_16)
                Case System.Windows.Media.PixelFormats.Cmyk32
                    Dim _Result As Boolean = Me.ConvertRGB2CMYK
                    If _Result = False Then
                        Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.CMYK_8_REV)
                    End If
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Format32bppRgb maps to BGR_8 just like the 24-bit format, and the premultiplied formats
        ''' share the non-premultiplied targets.
        ''' </summary>
        Public Function ConvertToPixelFormat(ByVal PixelFormat As Imaging.PixelFormat) As Boolean

            Select Case PixelFormat
                Case Imaging.PixelFormat.Format24bppRgb, Imaging.PixelFormat.Format32bppRgb
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.BGR_8)
                Case Imaging.PixelFormat.Format48bppRgb
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.RGB_16)
                Case Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppPArgb
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.BGRA_8)
                Case Imaging.PixelFormat.Format64bppArgb, Imaging.PixelFormat.Format64bppPArgb
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.RGBA_16)
                Case Imaging.PixelFormat.Format16bppGrayScale
                    Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.GRAY_16)
                ' This raw numeric format value has no named member here; it follows the same CMYK
                ' path as Cmyk32 above.
                Case (15 Or (32 << 8))
                    Dim _Result As Boolean = Me.ConvertRGB2CMYK
                    If _Result = False Then
                        Return ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.CMYK_8_REV)
                    End If
                    Return True
                Case Else
                    Return False
            End Select

        End Function

#End Region

    End Class

End Class
End Namespace
