' Wraps a native imaging library, shipped as separate 32-bit and 64-bit DLLs, behind one set of
' shared delegates, and describes pixel buffers to it through the BMPData structure. LoadLibraries
' runs during shared initialisation and binds each delegate field to the entry points that match a
' 4- or 8-byte pointer size. The managed wrappers build a BMPData with one of the
' BMPDataFromPixelFormat overloads, then pin an array or lock a bitmap. They store the buffer
' address and stride in the descriptor, and only then call the native routine, usually once per
' image row through Parallel.For. Where a wrapper pins or locks, it releases in a Finally block
' once the native work has returned.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Media
Imports RenraRia.Picture.ColorProfile.CMS.CMSEnum

Namespace RenraRia.InteropServices
    ''' <summary>
    ''' Holds the interop types, the shared native delegates and the wrappers together. Every
    ''' processing member is Shared, so an instance is needed only to read Init.
    ''' </summary>
    Public Class ValteVel

#Region "ValteVelMath"

        Public Enum FilterMatrixType
            LowPassFilter1 = 0
            LowPassFilter2 = 1
            LowPassFilter3 = 2
            LowPassFilter4 = 3
            HighPassFilter1 = 4
            HighPassFilter2 = 5
            HighPassFilter3 = 6
            HighPassFilter4 = 7
            GaussianFilter1 = 8
            GaussianFilter2 = 9
            GaussianFilter3 = 10
            Soften = 11
            Sharpen = 12
            EmbossLaplascian = 13
            EdgeDetection = 14
        End Enum

        ''' <summary>
        ''' Bit flags that name the channels for a native InCopy call. They combine with Or, so Red
        ''' Or Blue is 2 + 8 = 10, and None is 0 with no bit set.
        ''' </summary>
        <Flags>
        Public Enum LayerType
            None = 0
            Transparency = 1
            Red = 2
            Green = 4
            Blue = 8
            Cyan = 16
            Magenta = 32
            Yellow = 64
            Black = 128
        End Enum

        ''' <summary>
        ''' Status codes returned by the native entry points. Ok is 0 and the members after it count
        ''' up from 1, EmptySize 1 through ImageStrideZero 16, so any failure compares greater than
        ''' Ok. InCopy reduces the code to Ok or not, and MeasureColors returns it unchanged.
        ''' </summary>
        Public Enum LibResult
            Ok = 0
            EmptySize
            ArgumentNull
            TestOk
            TestFailed
            ArgumentAllCHannelNull
            ArgumentChannel3Null
            ArgumentBrightnessNull
            ImageBufferNull
            EmptyRectangle
            NoTransparencyChannel
            ImageSizeNotEqual
            ArgumentOutOfRange
            ColorPosError
            ImageSizeToSmall
            MemoryAllocationFailed
            ImageStrideZero
        End Enum

        ''' <summary>
        ''' Tells InCopy how to combine a source pixel with the destination; the integer value goes
        ''' to native code as it stands, and AND is 4, not 3.
        ''' </summary>
        Public Enum PixelLink
            [SET] = 0
            [OR] = 1
            [XOR] = 2
            [AND] = 4
        End Enum

        ''' <summary>
        ''' Pixel-buffer descriptor passed by value to the native routines. Sequential layout with
        ''' Pack 1 puts the fields in declaration order with no padding, so reordering, adding or
        ''' retyping a field changes what the native side reads. The BMPDataFromPixelFormat
        ''' overloads leave ImageBuffer and Stride zero, and these must be filled from a pinned
        ''' array or locked bitmap before any native call.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=1)>
        Public Structure BMPData
            Public Width As Int32
            Public Height As Int32
            Public ImageBuffer As IntPtr
            Public Stride As Int32
            Public BPP As Int32
            ''' <summary>
            ''' Holds bits per sample, not bytes: the factory overloads store 8 for one-byte
            ''' channels, 16 for two-byte channels, or 0 for an unlisted format.
            ''' </summary>
            Public SampleByteSize As Int32
            Public SampleCount As Int32
            ''' <summary>
            ''' The channel positions are byte offsets of each channel inside one pixel, and -1
            ''' marks an absent channel. For Format24bppRgb the memory order is blue, green, red, so
            ''' BluePos is 0 and RedPos is 2. Two-byte channels step by 2, giving 0, 2, 4 and 6.
            ''' </summary>
            Public RedPos As Int32
            Public GreenPos As Int32
            Public BluePos As Int32
            Public TransparencyPos As Int32
            Public CyanPos As Int32
            Public MagentaPos As Int32
            Public YellowPos As Int32
            Public BlackPos As Int32

            ''' <summary>
            ''' Number of valid entries in Palette: 256 for the generated grayscale table, or the
            ''' entry count of the palette that was passed in.
            ''' </summary>
            Public PaletteSize As Int32
            ''' <summary>
            ''' Marshalled inline as exactly 256 four-byte ColorRGB entries, so the descriptor
            ''' carries a 1024-byte palette block after PaletteSize; the indexed factory cases
            ''' allocate all 256 slots.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=256)>
            Public Palette As ColorRGB()

            ''' <summary>
            ''' Scales one destination row (Row) of Dest from the Crop area of this image by the
            ''' native bicubic line routine.
            ''' </summary>
            Public Function BiCubic(ByVal Dest As BMPData, ByVal Crop As System.Drawing.Rectangle, ByVal Row As Int32) As LibResult
                ' Passes Dest as the native ImageData argument, Crop as its DestRect, this
                ' descriptor as the source and Row as the line argument, through whichever
                ' CalcDestLineBicubic delegate LoadLibraries bound.
                Return CalcDestLineBicubic(Dest, Crop, Me, Row)
            End Function

            ''' <summary>
            ''' Fills destination row Line (DestWidth pixels) of Dest with the nearest source pixel of
            ''' Source, which has this image's layout; the crop starts at X, Y and a destination pixel
            ''' covers ScaleX by ScaleY source pixels. Dest has the row padding of the source.
            ''' </summary>
            Public Sub NearestNeighbor(ByVal Source As Byte(), ByVal X As Int32, ByVal Y As Int32, ByVal ScaleX As Double, ByVal ScaleY As Double, ByVal Dest As Byte(), ByVal DestWidth As Int32, ByVal Line As Int32, ByVal Index As Int32)
                ' Whole bytes per pixel: 24 bpp gives 3, 32 gives 4 and 48 gives 6.
                Dim BytesPerPixel As Int32 = BPP >> 3
                ' A stride larger than the tight row size means the source rows are padded, and
                ' the destination rows are then padded as well.
                Dim Padded As Boolean = (Stride <> Width * BytesPerPixel)
                ' Padded destination rows are rounded up to a multiple of four bytes: DestWidth 5
                ' at 24 bpp gives ((120 + 31) >> 5) << 2 = 16 bytes instead of 15. Otherwise the
                ' rows are packed tight.
                Dim DestStride As Int32 = If(Padded, ((DestWidth * BPP + 31) >> 5) << 2, DestWidth * BytesPerPixel)
                Dim sy As Int32 = Math.Min(Height - 1, Y + CInt(Math.Floor((Line + 0.5) * ScaleY)))
                Dim d As Int32 = Line * DestStride
                For dx As Int32 = 0 To DestWidth - 1
                    ' Uses the same centre sampling across the row: with ScaleX 2.0 and X 0, dx 0
                    ' reads column floor(0.5 * 2.0) = 1 and dx 4 reads column 9, capped at Width -
                    ' 1.
                    Dim sx As Int32 = Math.Min(Width - 1, X + CInt(Math.Floor((dx + 0.5) * ScaleX)))
                    ' Copies a whole pixel with all its channels, so Dest must be at least Line *
                    ' DestStride + DestWidth * BytesPerPixel bytes long, or Array.Copy throws.
                    Array.Copy(Source, sy * Stride + sx * BytesPerPixel, Dest, d, BytesPerPixel)
                    d += BytesPerPixel
                Next
            End Sub

        End Structure

        ''' <summary>
        ''' Raw P/Invoke declarations. Each native entry point appears twice, once from
        ''' ValteVel_32.dll and once from ValteVel_64.dll, with the same Cdecl signature. Beside
        ''' each pair is a delegate type that both declarations fit, so LoadLibraries can assign
        ''' either one to the same shared field.
        ''' </summary>
        Public Class DLLDefinitions

            ''' <summary>
            ''' The shared AveragePixel field exposes this signature directly, without a managed
            ''' wrapper, so callers pass the raw Pixel pointer themselves and must keep that memory
            ''' fixed during the call.
            ''' </summary>
            Public Delegate Function _AverangePixel(ByVal ImageData As BMPData, ByVal area As System.Drawing.Rectangle, ByVal AverageMode As Int32, ByVal Pixel As IntPtr) As LibResult
            <DllImport("ValteVel_32.dll", EntryPoint:="AveragePixel", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function AveragePixel32(ByVal ImageData As BMPData, ByVal area As System.Drawing.Rectangle, ByVal AverageMode As Int32, ByVal Pixel As IntPtr) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="AveragePixel", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function AveragePixel64(ByVal ImageData As BMPData, ByVal area As System.Drawing.Rectangle, ByVal AverageMode As Int32, ByVal Pixel As IntPtr) As LibResult
            End Function

            ''' <summary>
            ''' Each IntPtr output may be IntPtr.Zero; the MeasureColors wrapper passes Zero for
            ''' every array the caller leaves as Nothing.
            ''' </summary>
            Public Delegate Function _MeasureColors(ByVal ImageData As BMPData, ByVal Pixel As IntPtr, ByVal Mean As IntPtr, ByVal StdDev As IntPtr, ByVal Min As IntPtr, ByVal Max As IntPtr) As LibResult
            <DllImport("ValteVel_32.dll", EntryPoint:="MeasureColors", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function MeasureColors32(ByVal ImageData As BMPData, ByVal Pixel As IntPtr, ByVal Mean As IntPtr, ByVal StdDev As IntPtr, ByVal Min As IntPtr, ByVal Max As IntPtr) As LibResult
            End Function

            <DllImport("ValteVel_64.dll", EntryPoint:="MeasureColors", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function MeasureColors64(ByVal ImageData As BMPData, ByVal Pixel As IntPtr, ByVal Mean As IntPtr, ByVal StdDev As IntPtr, ByVal Min As IntPtr, ByVal Max As IntPtr) As LibResult
            End Function

#Region "InCopy"

            ''' <summary>
            ''' Both image descriptors travel by value and each has its own rectangle; LayerType and
            ''' PixelLink go through as their integer values.
            ''' </summary>
            Public Delegate Function _InCopy(ByVal DestImg As BMPData, ByVal DestRect As System.Drawing.Rectangle, ByVal SourceImg As BMPData, ByVal SourceRect As System.Drawing.Rectangle, ByVal LayerType As LayerType, ByVal PixelLink As PixelLink) As LibResult
            <DllImport("ValteVel_32.dll", EntryPoint:="InCopy", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function InCopy32(ByVal DestImg As BMPData, ByVal DestRect As System.Drawing.Rectangle, ByVal SourceImg As BMPData, ByVal SourceRect As System.Drawing.Rectangle, ByVal LayerType As LayerType, ByVal PixelLink As PixelLink) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="InCopy", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function InCopy64(ByVal DestImg As BMPData, ByVal DestRect As System.Drawing.Rectangle, ByVal SourceImg As BMPData, ByVal SourceRect As System.Drawing.Rectangle, ByVal LayerType As LayerType, ByVal PixelLink As PixelLink) As LibResult
            End Function

#End Region

#Region "Scale"

            ''' <summary>
            ''' Handles one line per call: available_lines carries the destination row that
            ''' BMPData.BiCubic passes in.
            ''' </summary>
            Public Delegate Function _CalcDestLineBicubic(ByVal ImageData As BMPData, ByVal DestRect As System.Drawing.Rectangle, ByVal ImageSource As BMPData, ByVal available_lines As Int32) As LibResult
            <DllImport("ValteVel_32.dll", EntryPoint:="CalcDestLineBicubic", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function CalcDestLineBicubic_32(ByVal ImageData As BMPData, ByVal DestRect As System.Drawing.Rectangle, ByVal ImageSource As BMPData, ByVal available_lines As Int32) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="CalcDestLineBicubic", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function CalcDestLineBicubic_64(ByVal ImageData As BMPData, ByVal DestRect As System.Drawing.Rectangle, ByVal ImageSource As BMPData, ByVal available_lines As Int32) As LibResult
            End Function

            ''' <summary>
            ''' LoadLibraries binds CalcDestLineBicubic to these CalcDestLineBicubic2 entry points,
            ''' not to the pair declared just above.
            ''' </summary>
            <DllImport("ValteVel_32.dll", EntryPoint:="CalcDestLineBicubic2", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function CalcDestLineBicubic2_32(ByVal ImageData As BMPData, ByVal DestRect As System.Drawing.Rectangle, ByVal ImageSource As BMPData, ByVal available_lines As Int32) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="CalcDestLineBicubic2", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function CalcDestLineBicubic2_64(ByVal ImageData As BMPData, ByVal DestRect As System.Drawing.Rectangle, ByVal ImageSource As BMPData, ByVal available_lines As Int32) As LibResult
            End Function

#End Region

#Region "Stereo"

            ''' <summary>
            ''' All six stereo entry points share this signature: an output descriptor, a left and a
            ''' right descriptor, and the row index to produce. Each has its own shared field.
            ''' </summary>
            Public Delegate Function _StereoViewLine(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            <DllImport("ValteVel_32.dll", EntryPoint:="StereoRedBlueViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoRedBlueViewLine_32(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="StereoRedBlueViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoRedBlueViewLine_64(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function

            <DllImport("ValteVel_32.dll", EntryPoint:="StereoGrayViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoGrayViewLine_32(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="StereoGrayViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoGrayViewLine_64(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function

            <DllImport("ValteVel_32.dll", EntryPoint:="StereoColorViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoColorViewLine_32(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="StereoColorViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoColorViewLine_64(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function

            <DllImport("ValteVel_32.dll", EntryPoint:="StereoHalfColorViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoHalfColorViewLine_32(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="StereoHalfColorViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoHalfColorViewLine_64(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function

            <DllImport("ValteVel_32.dll", EntryPoint:="StereoOptimizeViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoOptimizeViewLine_32(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="StereoOptimizeViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoOptimizeViewLine_64(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function

            <DllImport("ValteVel_32.dll", EntryPoint:="StereoMyOptimizeViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoMyOptimizeViewLine_32(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="StereoMyOptimizeViewLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function StereoMyOptimizeViewLine_64(ByVal ImageData As BMPData, ByVal left As BMPData, ByVal right As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function

#End Region

#Region "Filter"

            ''' <summary>
            ''' Every argument except the row is a raw pointer. ConvolutionFilter builds all four
            ''' pointed-to blocks in one unmanaged allocation and passes the same pointers for every
            ''' row.
            ''' </summary>
            Public Delegate Function _ConvolutionFilterLine(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            <DllImport("ValteVel_32.dll", EntryPoint:="ConvolutionFilterLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function ConvolutionFilterLine_32(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="ConvolutionFilterLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function ConvolutionFilterLine_64(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            End Function

#End Region

#Region "SwitchRGB"

            ''' <summary>
            ''' Works in place on one row of the buffer that ImageData points at; the SwitchRGB
            ''' wrappers call it for rows 0 to Height - 1.
            ''' </summary>
            Public Delegate Function _SwitchRGBLine(ByVal ImageData As BMPData, ByVal lineIndx As Int32) As LibResult
            <DllImport("ValteVel_32.dll", EntryPoint:="SwitchRGBLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function SwitchRGBLine_32(ByVal ImageData As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="SwitchRGBLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function SwitchRGBLine_64(ByVal ImageData As BMPData, ByVal lineIndx As Int32) As LibResult
            End Function

#End Region

#Region "MakeTransparent"

            ''' <summary>
            ''' Color is marshalled as the four-byte ColorRGB structure, and TranspType as its
            ''' integer value.
            ''' </summary>
            Public Delegate Function _MakeTransparentLine(ByVal LineIndex As Int32, ByVal ImageData As BMPData, ByVal Color As ColorRGB, ByVal brightness As Int32, ByVal TranspType As TransparentType) As LibResult
            <DllImport("ValteVel_32.dll", EntryPoint:="MakeTransparentLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function MakeTransparentLine_32(ByVal LineIndex As Int32, ByVal ImageData As BMPData, ByVal Color As ColorRGB, ByVal brightness As Int32, ByVal TranspType As TransparentType) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="MakeTransparentLine", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function MakeTransparentLine_64(ByVal LineIndex As Int32, ByVal ImageData As BMPData, ByVal Color As ColorRGB, ByVal brightness As Int32, ByVal TranspType As TransparentType) As LibResult
            End Function

#End Region

#Region "Filter2"

            ''' <summary>
            ''' The three filter-line variants share the convolution line signature and are exposed
            ''' directly as FilterLine_8, FilterLine_16 and FilterLine_8Mix16.
            ''' </summary>
            Public Delegate Function _FilterLine(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            <DllImport("ValteVel_32.dll", EntryPoint:="FilterLine_8", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function FilterLine_8_32(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            End Function
            <DllImport("ValteVel_32.dll", EntryPoint:="FilterLine_16", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function FilterLine_16_32(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            End Function
            <DllImport("ValteVel_32.dll", EntryPoint:="FilterLine_8Mix16", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function FilterLine_8Mix16_32(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            End Function

            <DllImport("ValteVel_64.dll", EntryPoint:="FilterLine_8", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function FilterLine_8_64(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="FilterLine_16", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function FilterLine_16_64(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            End Function
            <DllImport("ValteVel_64.dll", EntryPoint:="FilterLine_8Mix16", CallingConvention:=CallingConvention.Cdecl)>
            Public Shared Function FilterLine_8Mix16_64(ByVal y As Int32, ByVal filterMatrix As IntPtr, ByVal again As IntPtr, ByVal ImageData As IntPtr, ByVal ImageSource As IntPtr) As LibResult
            End Function

#End Region

        End Class

        ''' <summary>
        ''' Mode passed with each MakeTransparent call and sent to the native line routine as its
        ''' integer value, 0 to 3.
        ''' </summary>
        Public Enum TransparentType
            Full = 0
            [Not] = 1
            Brightness = 2
            BrightnessOrNot = 3
        End Enum

        ''' <summary>
        ''' Four bytes in the order Red, Green, Blue, Transparent. Size:=4 fixes the marshalled
        ''' size, which the 256-entry inline palette of BMPData depends on.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=1, Size:=4)>
        Public Structure ColorRGB

            Public Red As Byte
            Public Green As Byte
            Public Blue As Byte
            Public Transparent As Byte

            ''' <summary>
            ''' Alpha defaults to 255 when only the three colour bytes are given.
            ''' </summary>
            Public Sub New(ByVal RedValue As Byte, ByVal GreenValue As Byte, ByVal BlueValue As Byte, Optional ByVal AlphaChannelValue As Byte = 255)
                Red = RedValue
                Green = GreenValue
                Blue = BlueValue
                Transparent = AlphaChannelValue
            End Sub
            ''' <summary>
            ''' Copies all four channels of a GDI+ colour, putting its alpha into Transparent.
            ''' </summary>
            Public Sub New(ByVal color As System.Drawing.Color)
                Red = color.R
                Green = color.G
                Blue = color.B
                Transparent = color.A
            End Sub

            ''' <summary>
            ''' Uses the same mapping for a WPF colour, alpha included.
            ''' </summary>
            Public Sub New(ByVal color As System.Windows.Media.Color)
                Red = color.R
                Green = color.G
                Blue = color.B
                Transparent = color.A
            End Sub

        End Structure

        ''' <summary>
        ''' Header that the native convolution reads. It holds three Int32 sizes at offsets 0, 4 and
        ''' 8, the factor as eight bytes at 12 and bias at 20, for 24 bytes in all with Pack 1.
        ''' ConvolutionFilter writes these same offsets by hand, so a layout change must be made in
        ''' both places.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=1)>
        Public Structure ConvolutionMatrix
            <MarshalAs(UnmanagedType.I4)>
            Public CompassLength As Int32
            <MarshalAs(UnmanagedType.I4)>
            Public FilterLength As Int32
            <MarshalAs(UnmanagedType.I4)>
            Public FilterWidth As Int32
            ''' <summary>
            ''' Keeps the factor as its raw IEEE bit pattern in an Int64, so it marshals as exactly
            ''' eight bytes; read and write it through the factor property.
            ''' </summary>
            <MarshalAs(UnmanagedType.I8)>
            Public _factor As Int64
            <MarshalAs(UnmanagedType.I4)>
            Public bias As Int32

            ''' <summary>
            ''' Takes dimension 0 of the filter array as CompassLength, dimension 1 as FilterLength
            ''' and dimension 2 as FilterWidth; Double(0, 2, 2) gives 1, 3 and 3. factor and bias
            ''' stay zero.
            ''' </summary>
            Public Sub New(ByVal filter As Double(,,))
                CompassLength = filter.GetLength(0)
                FilterLength = filter.GetLength(1)
                FilterWidth = filter.GetLength(2)
            End Sub
            ''' <summary>
            ''' Converts between the stored bits and a Double without loss, so a factor of 1 / 9
            ''' reads back as exactly the same Double.
            ''' </summary>
            Public Property factor As Double
                Get
                    Return BitConverter.Int64BitsToDouble(_factor)
                End Get
                Set(value As Double)
                    _factor = BitConverter.DoubleToInt64Bits(value)
                End Set
            End Property

        End Structure

        ''' <summary>
        ''' Shared entry points filled in by LoadLibraries. The Public fields may be invoked
        ''' directly, while the Private ones are reached only through the MeasureColors, InCopy and
        ''' ConvolutionFilter wrappers. Every field is Nothing until it has been assigned.
        ''' </summary>
        Public Shared AveragePixel As DLLDefinitions._AverangePixel
        Private Shared _MeasureColors As DLLDefinitions._MeasureColors
        Private Shared _InCopy As DLLDefinitions._InCopy
        Public Shared CalcDestLineBicubic As DLLDefinitions._CalcDestLineBicubic
        Public Shared StereoRedBlueViewLine As DLLDefinitions._StereoViewLine
        Public Shared StereoGrayViewLine As DLLDefinitions._StereoViewLine
        Public Shared StereoColorViewLine As DLLDefinitions._StereoViewLine
        Public Shared StereoHalfColorViewLine As DLLDefinitions._StereoViewLine
        Public Shared StereoOptimizeViewLine As DLLDefinitions._StereoViewLine
        Public Shared StereoMyOptimizeViewLine As DLLDefinitions._StereoViewLine
        Private Shared _ConvolutionFilterLine As DLLDefinitions._ConvolutionFilterLine
        Public Shared FilterLine_8 As DLLDefinitions._FilterLine
        Public Shared FilterLine_16 As DLLDefinitions._FilterLine
        Public Shared FilterLine_8Mix16 As DLLDefinitions._FilterLine
        ''' <summary>
        ''' Friend, so it is visible across this assembly, unlike the other underscored fields.
        ''' </summary>
        Friend Shared _SwitchRGBLine As DLLDefinitions._SwitchRGBLine
        Public Shared MakeTransparentLine As DLLDefinitions._MakeTransparentLine

#End Region

#Region "ValteVelEffect"


        ''' <summary>
        ''' This runs once, when the shared fields of ValteVel are initialised, which happens before
        ''' any of the delegate fields below are used through this class.
        ''' </summary>
        Private Shared _Init As Boolean = LoadLibraries()
        ''' <summary>
        ''' This is an instance property over the shared result, so reading it requires a ValteVel
        ''' instance.
        ''' </summary>
        Public ReadOnly Property Init As Boolean
            Get
                Return _Init
            End Get
        End Property


        ''' <summary>
        ''' Chooses the DLL pair by pointer size: Marshal.SizeOf(IntPtr) is 4 in a 32-bit process
        ''' and 8 in a 64-bit one. Assigning AddressOf a DllImport method only creates the delegate.
        ''' The runtime loads the DLL and resolves the entry point on the first call, so a missing
        ''' DLL or entry point surfaces then, as DllNotFoundException or
        ''' EntryPointNotFoundException, and not here.
        ''' </summary>
        Private Shared Function LoadLibraries() As Boolean
            Try
                Select Case Marshal.SizeOf(GetType(IntPtr))
                    Case 4
                        AveragePixel = AddressOf DLLDefinitions.AveragePixel32
                        _MeasureColors = AddressOf DLLDefinitions.MeasureColors32
                        _InCopy = AddressOf DLLDefinitions.InCopy32
                        ' Both cases bind CalcDestLineBicubic to the CalcDestLineBicubic2 entry
                        ' point of the matching DLL.
                        CalcDestLineBicubic = AddressOf DLLDefinitions.CalcDestLineBicubic2_32
                        StereoRedBlueViewLine = AddressOf DLLDefinitions.StereoRedBlueViewLine_32
                        StereoGrayViewLine = AddressOf DLLDefinitions.StereoGrayViewLine_32
                        StereoColorViewLine = AddressOf DLLDefinitions.StereoColorViewLine_32
                        StereoHalfColorViewLine = AddressOf DLLDefinitions.StereoHalfColorViewLine_32
                        StereoOptimizeViewLine = AddressOf DLLDefinitions.StereoOptimizeViewLine_32
                        StereoMyOptimizeViewLine = AddressOf DLLDefinitions.StereoMyOptimizeViewLine_32
                        _ConvolutionFilterLine = AddressOf DLLDefinitions.ConvolutionFilterLine_32
                        _SwitchRGBLine = AddressOf DLLDefinitions.SwitchRGBLine_32
                        MakeTransparentLine = AddressOf DLLDefinitions.MakeTransparentLine_32
                        FilterLine_8 = AddressOf DLLDefinitions.FilterLine_8_32
                        FilterLine_16 = AddressOf DLLDefinitions.FilterLine_16_32
                        FilterLine_8Mix16 = AddressOf DLLDefinitions.FilterLine_8Mix16_32
                    Case 8
                        AveragePixel = AddressOf DLLDefinitions.AveragePixel64
                        _MeasureColors = AddressOf DLLDefinitions.MeasureColors64
                        _InCopy = AddressOf DLLDefinitions.InCopy64
                        CalcDestLineBicubic = AddressOf DLLDefinitions.CalcDestLineBicubic2_64

                        StereoRedBlueViewLine = AddressOf DLLDefinitions.StereoRedBlueViewLine_64
                        StereoGrayViewLine = AddressOf DLLDefinitions.StereoGrayViewLine_64
                        StereoColorViewLine = AddressOf DLLDefinitions.StereoColorViewLine_64
                        StereoHalfColorViewLine = AddressOf DLLDefinitions.StereoHalfColorViewLine_64

                        StereoOptimizeViewLine = AddressOf DLLDefinitions.StereoOptimizeViewLine_64
                        StereoMyOptimizeViewLine = AddressOf DLLDefinitions.StereoMyOptimizeViewLine_64

                        _ConvolutionFilterLine = AddressOf DLLDefinitions.ConvolutionFilterLine_64
                        _SwitchRGBLine = AddressOf DLLDefinitions.SwitchRGBLine_64
                        MakeTransparentLine = AddressOf DLLDefinitions.MakeTransparentLine_64
                        FilterLine_8 = AddressOf DLLDefinitions.FilterLine_8_64
                        FilterLine_16 = AddressOf DLLDefinitions.FilterLine_16_64
                        FilterLine_8Mix16 = AddressOf DLLDefinitions.FilterLine_8Mix16_64
                End Select
            Catch
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Pins each array that is not Nothing, so the collector cannot move it while native code
        ''' uses its address, and passes IntPtr.Zero for each array that is Nothing. The native
        ''' LibResult is returned unchanged.
        ''' </summary>
        Public Shared Function MeasureColors(ByVal ImageData As BMPData, ByVal Pixel As Int32(), ByVal Mean As Int32(), ByVal StdDev As Int32(), ByVal Min As Int32(), ByVal Max As Int32()) As LibResult
            Dim ppix As IntPtr = IntPtr.Zero
            Dim pmean As IntPtr = IntPtr.Zero
            Dim pstdDev As IntPtr = IntPtr.Zero
            Dim pmin As IntPtr = IntPtr.Zero
            Dim pmax As IntPtr = IntPtr.Zero
            Dim gcpix As GCHandle
            Dim gcmean As GCHandle
            Dim gcstdDev As GCHandle
            Dim gcmin As GCHandle
            Dim gcmax As GCHandle
            Try
                ' UnsafeAddrOfPinnedArrayElement gives a stable address only while the handle pins
                ' the array, so the address is taken right after Alloc.
                If Pixel IsNot Nothing Then
                    gcpix = GCHandle.Alloc(Pixel, GCHandleType.Pinned)
                    ppix = Marshal.UnsafeAddrOfPinnedArrayElement(Pixel, 0)
                End If
                If Mean IsNot Nothing Then
                    gcmean = GCHandle.Alloc(Mean, GCHandleType.Pinned)
                    pmean = Marshal.UnsafeAddrOfPinnedArrayElement(Mean, 0)
                End If
                If StdDev IsNot Nothing Then
                    gcstdDev = GCHandle.Alloc(StdDev, GCHandleType.Pinned)
                    pstdDev = Marshal.UnsafeAddrOfPinnedArrayElement(StdDev, 0)
                End If
                If Min IsNot Nothing Then
                    gcmin = GCHandle.Alloc(Min, GCHandleType.Pinned)
                    pmin = Marshal.UnsafeAddrOfPinnedArrayElement(Min, 0)
                End If
                If Max IsNot Nothing Then
                    gcmax = GCHandle.Alloc(Max, GCHandleType.Pinned)
                    pmax = Marshal.UnsafeAddrOfPinnedArrayElement(Max, 0)
                End If

                ' The call runs inside Try, so the Finally below unpins the arrays even when the
                ' native call throws.
                Return _MeasureColors(ImageData, ppix, pmean, pstdDev, pmin, pmax)

            Finally
                ' Frees the handles using the same null tests as the pinning steps, so each
                ' allocated handle is released once.
                If Pixel IsNot Nothing Then
                    gcpix.Free()
                End If
                If Mean IsNot Nothing Then
                    gcmean.Free()
                End If
                If StdDev IsNot Nothing Then
                    gcstdDev.Free()
                End If
                If Min IsNot Nothing Then
                    gcmin.Free()
                End If
                If Max IsNot Nothing Then
                    gcmax.Free()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Locks both bitmaps for the call and forwards to the native InCopy. img's descriptor is
        ''' passed as the native destination argument and ImageSource's as the source, so DestRect
        ''' applies to img and SourceRect to ImageSource, whatever the local variable names suggest.
        ''' Returns True only when the native result is Ok.
        ''' </summary>
        Public Shared Function InCopy(ByVal img As Bitmap, ByVal DestRect As System.Drawing.Rectangle, ByVal ImageSource As Bitmap, ByVal SourceRect As System.Drawing.Rectangle, ByVal LayerType As LayerType, ByVal PixelLink As PixelLink) As Boolean
            ' Each bitmap's palette goes into its own descriptor, which matters for
            ' Format8bppIndexed images.
            Dim DestImgD As BMPData = ValteVel.BMPDataFromPixelFormat(ImageSource.Width, ImageSource.Height, ImageSource.PixelFormat, ImageSource.Palette)
            Dim Srcd As BMPData = ValteVel.BMPDataFromPixelFormat(img.Width, img.Height, img.PixelFormat, img.Palette)

            Dim dataD As BitmapData = Nothing
            Dim data As BitmapData = Nothing
            Try
                ' Locking each bitmap with its own pixel format keeps the bytes in the layout the
                ' descriptors describe; Scan0 and Stride stay valid only until UnlockBits.
                dataD = ImageSource.LockBits(New System.Drawing.Rectangle(0, 0, ImageSource.Width, ImageSource.Height), ImageLockMode.ReadOnly, ImageSource.PixelFormat)
                data = img.LockBits(New System.Drawing.Rectangle(0, 0, img.Width, img.Height), ImageLockMode.ReadOnly, img.PixelFormat)
                DestImgD.ImageBuffer = dataD.Scan0
                DestImgD.Stride = dataD.Stride
                Srcd.ImageBuffer = data.Scan0
                Srcd.Stride = data.Stride

                Return LibResult.Ok = _InCopy(Srcd, DestRect, DestImgD, SourceRect, LayerType, PixelLink)
            Finally
                ' Only locks that succeeded are released, so a failure in the second LockBits
                ' still unlocks the first bitmap.
                If dataD IsNot Nothing Then
                    ImageSource.UnlockBits(dataD)
                End If
                If data IsNot Nothing Then
                    img.UnlockBits(data)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Descriptor form: the caller has already set ImageBuffer and Stride and must keep that
        ''' memory fixed for the whole call.
        ''' </summary>
        Public Shared Function InCopy(ByVal DestImg As BMPData, ByVal DestRect As System.Drawing.Rectangle, ByVal SourceImg As BMPData, ByVal SourceRect As System.Drawing.Rectangle, ByVal LayerType As LayerType, ByVal PixelLink As PixelLink) As Boolean
            Return LibResult.Ok = _InCopy(DestImg, DestRect, SourceImg, SourceRect, LayerType, PixelLink)
        End Function

        ''' <summary>
        ''' Pins data, points a copy of the descriptor at it and runs the native row routine over
        ''' rows 0 to Height - 1 with Parallel.For. The rows run concurrently, so each native call
        ''' must confine its writes to its own row. Returns True after all rows have run, whatever
        ''' the per-row codes were.
        ''' </summary>
        Public Shared Function SwitchRGB(ByVal data As Byte(), ByVal ImageData As BMPData) As Boolean
            Dim h As GCHandle
            ' A zero width, height or stride is rejected before anything is pinned; otherwise data
            ' must hold Height rows of Stride bytes.
            If ImageData.Width = 0 OrElse ImageData.Height = 0 Then
                Return False
            End If
            If ImageData.Stride = 0 Then
                Return False
            End If
            Try
                h = GCHandle.Alloc(data, GCHandleType.Pinned)
                ' ImageData is ByVal, so setting ImageBuffer changes only this copy and not the
                ' caller's descriptor.
                ImageData.ImageBuffer = Marshal.UnsafeAddrOfPinnedArrayElement(data, 0)
                Dim action As New Action(Of Integer)(Sub(lineIndx As Integer) _SwitchRGBLine(ImageData, lineIndx))
                ' Parallel.For returns only when every row is done, so the Finally cannot unpin
                ' data while a row is still running.
                Parallel.For(0, ImageData.Height, action)

            Finally
                ' IsAllocated guards the case where Alloc itself threw before the handle existed.
                If h.IsAllocated Then
                    h.Free()
                End If
            End Try
            Return True
        End Function


        ''' <summary>
        ''' Runs the same row loop without pinning, so ImageBuffer must already point at memory that
        ''' stays fixed until this returns.
        ''' </summary>
        Public Shared Function SwitchRGB(ByVal ImageData As BMPData) As Boolean
            If ImageData.Width = 0 OrElse ImageData.Height = 0 Then
                Return False
            End If
            If ImageData.Stride = 0 Then
                Return False
            End If

            Dim action As New Action(Of Integer)(Sub(lineIndx As Integer) _SwitchRGBLine(ImageData, lineIndx))
            Parallel.For(0, ImageData.Height, action)

            Return True
        End Function

        ''' <summary>
        ''' Packs the kernel, a matrix header and copies of both descriptors into one unmanaged
        ''' block, then filters rows in parallel with the native convolution line routine. Returns
        ''' False if allocation fails, if any row call throws or on any other exception. The block
        ''' is freed in Finally.
        ''' </summary>
        Public Shared Function ConvolutionFilter(ImageData As BMPData, ImageDataSource As BMPData, filter As Double(,,), factor As Double, Optional ByVal bias As Int32 = 0) As Boolean
            Dim filterBuffer As IntPtr
            Try
                Dim matrixPtr As IntPtr
                Dim lineResult As LibResult
                Dim imagePtr As IntPtr
                Dim sourcePtr As IntPtr
                ' Marks this as a region where a failure on this thread could affect other work in
                ' the application domain; the matching EndCriticalRegion call is in Finally.
                Thread.BeginCriticalRegion()

                Dim cma As New ConvolutionMatrix(filter)
                ' Each block is sized with four spare bytes after it. A 1 by 3 by 3 filter has 9
                ' doubles, so it takes 72 + 4 = 76 bytes, and the 24-byte matrix header takes 28.
                Dim lengthFilter As Int32 = (filter.Length * Marshal.SizeOf(GetType(Double))) + 4
                Dim lengthBmpData As Int32 = (Marshal.SizeOf(ImageData)) + 4
                Dim lengthBmpData2 As Int32 = (Marshal.SizeOf(ImageDataSource)) + 4
                Dim lengthConvMatrix As Int32 = (Marshal.SizeOf(cma)) + 4
                ' With Pack 1 a BMPData is 1088 bytes in a 32-bit process and 1092 in a 64-bit
                ' one, mostly the 1024-byte palette. The 3 by 3 example therefore allocates 76 +
                ' 28 + 2 * 1096 = 2296 bytes on 64-bit.
                filterBuffer = Marshal.AllocHGlobal(lengthFilter + lengthBmpData + lengthBmpData2 + lengthConvMatrix)
                If filterBuffer = IntPtr.Zero Then
                    Return False
                End If
                Dim workArray As Double() = New Double(filter.Length - 1) {}

                ' BlockCopy copies the multidimensional array's memory in row-major order, last
                ' index fastest, so element (c, r, x) lands at index (c * FilterLength + r) *
                ' FilterWidth + x; the byte count is Length * 8.
                Buffer.BlockCopy(filter, 0, workArray, 0, workArray.Length * 8)

                ' The coefficients go to the start of the block, at offset 0.
                Marshal.Copy(workArray, 0, filterBuffer, filter.Length)

                ' Offsets in the 3 by 3 example: the header is at 76, the destination descriptor
                ' at 104, and the source descriptor at 104 + SizeOf(BMPData) + 4.
                matrixPtr = IntPtr.Add(filterBuffer, lengthFilter)
                imagePtr = IntPtr.Add(matrixPtr, lengthConvMatrix)
                sourcePtr = IntPtr.Add(imagePtr, lengthBmpData)

                ' Writes the header field by field at the ConvolutionMatrix offsets 0, 4, 8, 12
                ' and 20. factor and bias come from the parameters, not from cma, whose own factor
                ' and bias are zero.
                Marshal.WriteInt32(matrixPtr, cma.CompassLength)
                Marshal.WriteInt32(IntPtr.Add(matrixPtr, 4), cma.FilterLength)
                Marshal.WriteInt32(IntPtr.Add(matrixPtr, 8), cma.FilterWidth)
                Marshal.Copy(BitConverter.GetBytes(factor), 0, IntPtr.Add(matrixPtr, 12), 8)
                Marshal.WriteInt32(IntPtr.Add(matrixPtr, 20), bias)

                ' fDeleteOld is False because the memory is freshly allocated and holds no earlier
                ' structure to release.
                Marshal.StructureToPtr(ImageData, imagePtr, False)
                Marshal.StructureToPtr(ImageDataSource, sourcePtr, False)

                ' Every row receives the same pointers in this order: the header, the ImageData
                ' copy, the ImageDataSource copy and the coefficient block, after the row number.
                ' An exception in a row sets lineResult instead of escaping, so the remaining rows
                ' still run.
                Dim action As New Action(Of Integer)(Sub(y As Integer)
                                                         Try
                                                             _ConvolutionFilterLine(y, matrixPtr, imagePtr, sourcePtr, filterBuffer)
                                                         Catch ex As Exception
                                                             lineResult = LibResult.TestFailed
                                                         End Try
                                                     End Sub)
                ' Rows closer than half of FilterWidth to the top or bottom edge are not passed to
                ' the native routine: FilterWidth 3 gives 1, so rows 1 to Height - 2 run.
                Dim filterWidth As Int32 = cma.FilterWidth >> 1
                Parallel.For(filterWidth, ImageData.Height - filterWidth, action)


                ' lineResult is either still Ok (0) or TestFailed (4), so this test is True only
                ' when some row threw.
                If lineResult > LibResult.Ok Then
                    Return False
                End If
            Catch ex As Exception
                Return False
            Finally
                ' Runs on every exit, including the early Return False paths. If AllocHGlobal
                ' threw, filterBuffer is still IntPtr.Zero and FreeHGlobal does nothing.
                Marshal.FreeHGlobal(filterBuffer)
                Thread.EndCriticalRegion()
            End Try
            Return True

        End Function

        ''' <summary>
        ''' Locks the image through its own Lock method, points a descriptor at its Scan0 with its
        ''' Stride, and runs the native transparency routine on every row in parallel. Any exception
        ''' returns False, and Unlock in Finally receives the handle that Lock returned.
        ''' </summary>
        Public Shared Function MakeTransparent(ByVal img As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData, ByVal Color As System.Drawing.Color, ByVal brightness As Int32, ByVal TranspType As TransparentType) As Boolean
            If img Is Nothing Then
                Return False
            End If
            Dim imageInfo As BMPData = BMPDataFromPixelFormat(img.Width, img.Height, img.PixelFormat)
            Dim data As GCHandle
            Try
                ' Scan0 and Stride are read only after Lock, so the descriptor points at the
                ' locked buffer.
                data = img.Lock
                imageInfo.ImageBuffer = img.Scan0
                imageInfo.Stride = img.Stride
                ' The ColorRGB is built inside the lambda, so each row call gets its own copy of
                ' the colour, with alpha taken from Color.A.
                Dim action As New Action(Of Integer)(Sub(lineIndex As Integer) MakeTransparentLine(lineIndex, imageInfo, New ColorRGB(Color), brightness, TranspType))
                Parallel.For(0, img.Height, action)
            Catch
                Return False
            Finally
                img.Unlock(data)
            End Try
            Return True

        End Function

        ''' <summary>
        ''' Runs the same row loop for a GDI+ bitmap, locked ReadWrite so that changes made in the
        ''' buffer are written back by UnlockBits. Only formats for which Image.IsAlphaPixelFormat
        ''' reports True are processed.
        ''' </summary>
        Public Shared Function MakeTransparent(ByVal img As Bitmap, ByVal Color As System.Drawing.Color, ByVal brightness As Int32, ByVal TranspType As TransparentType) As Boolean
            If img Is Nothing Then
                Return False
            End If

            ' A bitmap without an alpha channel, such as Format24bppRgb, returns False here before
            ' anything is locked.
            If Image.IsAlphaPixelFormat(img.PixelFormat) = False Then
                Return False
            End If
            Dim imageInfo As BMPData = BMPDataFromPixelFormat(img.Width, img.Height, img.PixelFormat)
            Dim data As BitmapData = Nothing
            Try
                data = img.LockBits(New System.Drawing.Rectangle(0, 0, img.Width, img.Height), ImageLockMode.ReadWrite, img.PixelFormat)
                imageInfo.ImageBuffer = data.Scan0
                imageInfo.Stride = data.Stride
                Dim action As New Action(Of Integer)(Sub(lineIndex As Integer) MakeTransparentLine(lineIndex, imageInfo, New ColorRGB(Color), brightness, TranspType))
                Parallel.For(0, img.Height, action)
            Catch
                Return False
            Finally
                If data IsNot Nothing Then
                    img.UnlockBits(data)
                End If
            End Try
            Return True

        End Function

        ''' <summary>
        ''' Builds a descriptor for a GDI+ pixel format, with ImageBuffer and Stride left zero for
        ''' the caller to fill. Formats not listed keep BPP, SampleCount and every position at 0,
        ''' not -1, and Palette stays Nothing.
        ''' </summary>
        Public Shared Function BMPDataFromPixelFormat(ByVal Width As Int32, ByVal Height As Int32, ByVal PixelFormat As System.Drawing.Imaging.PixelFormat, Optional ByVal Palette As ColorPalette = Nothing) As BMPData
            Dim bmpD As New BMPData
            bmpD.Width = Width
            bmpD.Height = Height

            Select Case PixelFormat
                ' GDI+ stores 24- and 32-bit pixels as blue, green, red and then alpha, hence
                ' BluePos 0 and RedPos 2.
                Case PixelFormat.Format24bppRgb
                    bmpD.BPP = 24
                    bmpD.SampleByteSize = 8
                    bmpD.SampleCount = 3
                    bmpD.RedPos = 2
                    bmpD.GreenPos = 1
                    bmpD.BluePos = 0
                    bmpD.TransparencyPos = -1
                    bmpD.CyanPos = -1
                    bmpD.MagentaPos = -1
                    bmpD.YellowPos = -1
                    bmpD.BlackPos = -1
                Case PixelFormat.Format32bppRgb
                    bmpD.BPP = 32
                    bmpD.SampleByteSize = 8
                    bmpD.SampleCount = 4
                    bmpD.RedPos = 2
                    bmpD.GreenPos = 1
                    bmpD.BluePos = 0
                    bmpD.TransparencyPos = -1
                    bmpD.CyanPos = -1
                    bmpD.MagentaPos = -1
                    bmpD.YellowPos = -1
                    bmpD.BlackPos = -1
                Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb
                    bmpD.BPP = 32
                    bmpD.SampleByteSize = 8
                    bmpD.SampleCount = 4
                    bmpD.RedPos = 2
                    bmpD.GreenPos = 1
                    bmpD.BluePos = 0
                    bmpD.TransparencyPos = 3
                    bmpD.CyanPos = -1
                    bmpD.MagentaPos = -1
                    bmpD.YellowPos = -1
                    bmpD.BlackPos = -1
                ' Six bytes per pixel with two-byte channels, so the positions step by 2 in the
                ' same blue-first order.
                Case PixelFormat.Format48bppRgb
                    bmpD.BPP = 48
                    bmpD.SampleByteSize = 16
                    bmpD.SampleCount = 3
                    bmpD.RedPos = 4
                    bmpD.GreenPos = 2
                    bmpD.BluePos = 0
                    bmpD.TransparencyPos = 6
                    bmpD.CyanPos = -1
                    bmpD.MagentaPos = -1
                    bmpD.YellowPos = -1
                    bmpD.BlackPos = -1
                Case PixelFormat.Format64bppArgb, PixelFormat.Format64bppPArgb
                    bmpD.BPP = 64
                    bmpD.SampleByteSize = 16
                    bmpD.SampleCount = 4
                    bmpD.RedPos = 4
                    bmpD.GreenPos = 2
                    bmpD.BluePos = 0
                    bmpD.TransparencyPos = 6
                    bmpD.CyanPos = -1
                    bmpD.MagentaPos = -1
                    bmpD.YellowPos = -1
                    bmpD.BlackPos = -1
                ' Format value 8207 maps to a four-channel layout with only the Cyan, Magenta,
                ' Yellow and Black positions set, at 0 to 3.
                Case CType(8207, System.Drawing.Imaging.PixelFormat)
                    bmpD.BPP = 32
                    bmpD.SampleByteSize = 8
                    bmpD.SampleCount = 4
                    bmpD.RedPos = -1
                    bmpD.GreenPos = -1
                    bmpD.BluePos = -1
                    bmpD.TransparencyPos = -1
                    bmpD.CyanPos = 0
                    bmpD.MagentaPos = 1
                    bmpD.YellowPos = 2
                    bmpD.BlackPos = 3
                ' One index byte per pixel; all three colour positions point at that byte.
                Case PixelFormat.Format8bppIndexed
                    bmpD.BPP = 8
                    bmpD.SampleByteSize = 8
                    bmpD.SampleCount = 1
                    bmpD.RedPos = 0
                    bmpD.GreenPos = 0
                    bmpD.BluePos = 0
                    bmpD.TransparencyPos = -1
                    bmpD.CyanPos = -1
                    bmpD.MagentaPos = -1
                    bmpD.YellowPos = -1
                    bmpD.BlackPos = -1
                    ' All 256 slots are allocated to fill the inline palette. Without a palette, a
                    ' grayscale ramp is built in which entry j is (j, j, j) and Transparent stays
                    ' 0.
                    bmpD.Palette = New ColorRGB(255) {}
                    If Palette Is Nothing Then
                        For j As Integer = 0 To 255
                            bmpD.Palette(j).Red = CByte(j)
                            bmpD.Palette(j).Green = CByte(j)
                            bmpD.Palette(j).Blue = CByte(j)
                        Next
                        bmpD.PaletteSize = 256
                    Else
                        ' A given palette is copied entry by entry with its alpha. It must have at
                        ' most 256 entries, and slots beyond its count stay zero.
                        Dim startIndex As Integer = 0
                        Dim endIndex As Integer = Palette.Entries.Count - 1
                        For j As Integer = startIndex To endIndex
                            bmpD.Palette(j).Red = Palette.Entries(j).R
                            bmpD.Palette(j).Green = Palette.Entries(j).G
                            bmpD.Palette(j).Blue = Palette.Entries(j).B
                            bmpD.Palette(j).Transparent = Palette.Entries(j).A
                        Next
                        bmpD.PaletteSize = Palette.Entries.Count
                    End If
            End Select
            Return bmpD
        End Function

        ''' <summary>
        ''' Builds the same descriptor for WPF formats, selected by PixelFormat equality. The Rgb
        ''' formats store red first, so Rgb24 gets RedPos 0 and BluePos 2, while the Bgr formats
        ''' match GDI+. Unlisted formats again keep zeros.
        ''' </summary>
        Public Shared Function BMPDataFromPixelFormat(ByVal Width As Int32, ByVal Height As Int32, ByVal PixelFormat As System.Windows.Media.PixelFormat, Optional ByVal Palette As System.Windows.Media.Color() = Nothing) As BMPData
            Dim BMPD As New BMPData
            BMPD.Width = Width
            BMPD.Height = Height


            Select Case PixelFormat
                Case PixelFormats.Bgr24
                    BMPD.BPP = 24
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 3
                    BMPD.RedPos = 2
                    BMPD.GreenPos = 1
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case PixelFormats.Rgb24
                    BMPD.BPP = 24
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 3
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 1
                    BMPD.BluePos = 2
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case PixelFormats.Bgr32
                    BMPD.BPP = 32
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 4
                    BMPD.RedPos = 2
                    BMPD.GreenPos = 1
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case PixelFormats.Bgra32, PixelFormats.Pbgra32
                    BMPD.BPP = 32
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 4
                    BMPD.RedPos = 2
                    BMPD.GreenPos = 1
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = 3
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                ' Rgb48 and Rgba64 use two-byte channels with red first, at positions 0, 2, 4 and
                ' 6.
                Case PixelFormats.Rgb48
                    BMPD.BPP = 48
                    BMPD.SampleByteSize = 16
                    BMPD.SampleCount = 3
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 2
                    BMPD.BluePos = 4
                    BMPD.TransparencyPos = 6
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case PixelFormats.Rgba64, PixelFormats.Prgba64
                    BMPD.BPP = 64
                    BMPD.SampleByteSize = 16
                    BMPD.SampleCount = 4
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 2
                    BMPD.BluePos = 4
                    BMPD.TransparencyPos = 6
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                ' Cmyk32 keeps one byte per ink in C, M, Y, K order.
                Case PixelFormats.Cmyk32
                    BMPD.BPP = 32
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 4
                    BMPD.RedPos = -1
                    BMPD.GreenPos = -1
                    BMPD.BluePos = -1
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = 0
                    BMPD.MagentaPos = 1
                    BMPD.YellowPos = 2
                    BMPD.BlackPos = 3
                Case PixelFormats.Indexed8
                    BMPD.BPP = 8
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 1
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 0
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                    BMPD.Palette = New ColorRGB(255) {}
                    ' Follows the same palette rule as the GDI+ overload: a grayscale ramp when
                    ' Palette is Nothing, otherwise up to 256 copied WPF colours.
                    If Palette Is Nothing Then
                        For j As Integer = 0 To 255
                            BMPD.Palette(j).Red = CByte(j)
                            BMPD.Palette(j).Green = CByte(j)
                            BMPD.Palette(j).Blue = CByte(j)
                        Next
                        BMPD.PaletteSize = 256
                    Else
                        Dim startIndex As Integer = 0
                        Dim endIndex As Integer = Palette.Length - 1
                        For j As Integer = startIndex To endIndex
                            BMPD.Palette(j).Red = Palette(j).R
                            BMPD.Palette(j).Green = Palette(j).G
                            BMPD.Palette(j).Blue = Palette(j).B
                            BMPD.Palette(j).Transparent = Palette(j).A
                        Next
                        BMPD.PaletteSize = Palette.Count
                    End If
            End Select

            Return BMPD
        End Function

        ''' <summary>
        ''' Builds a descriptor for LCMSPixelFormat values. There is no palette argument, so Palette
        ''' stays Nothing and PaletteSize stays 0. Unlike the other two overloads, an unknown format
        ''' goes through Case Else, which sets BPP 0 and every position to -1.
        ''' </summary>
        Public Shared Function BMPDataFromPixelFormat(ByVal Width As Int32, ByVal Height As Int32, ByVal PixelFormat As LCMSPixelFormat) As BMPData
            Dim BMPD As New BMPData
            BMPD.Width = Width
            BMPD.Height = Height

            Select Case PixelFormat
                ' The channel order follows the format name: BGR puts blue at offset 0, and RGB
                ' puts red at offset 0.
                Case LCMSPixelFormat.TYPE_BGR_8
                    BMPD.BPP = 24
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 3
                    BMPD.RedPos = 2
                    BMPD.GreenPos = 1
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case LCMSPixelFormat.TYPE_RGB_8
                    BMPD.BPP = 24
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 3
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 1
                    BMPD.BluePos = 2
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case LCMSPixelFormat.TYPE_BGRA_8
                    BMPD.BPP = 32
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 4
                    BMPD.RedPos = 2
                    BMPD.GreenPos = 1
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = 3
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case LCMSPixelFormat.TYPE_RGBA_8
                    BMPD.BPP = 32
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 4
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 1
                    BMPD.BluePos = 2
                    BMPD.TransparencyPos = 3
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case LCMSPixelFormat.TYPE_BGR_16
                    BMPD.BPP = 48
                    BMPD.SampleByteSize = 16
                    BMPD.SampleCount = 3
                    BMPD.RedPos = 4
                    BMPD.GreenPos = 2
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = 6
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case LCMSPixelFormat.TYPE_RGB_16
                    BMPD.BPP = 48
                    BMPD.SampleByteSize = 16
                    BMPD.SampleCount = 3
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 2
                    BMPD.BluePos = 4
                    BMPD.TransparencyPos = 6
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1

                Case LCMSPixelFormat.TYPE_RGBA_16
                    BMPD.BPP = 64
                    BMPD.SampleByteSize = 16
                    BMPD.SampleCount = 4
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 2
                    BMPD.BluePos = 4
                    BMPD.TransparencyPos = 6
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case LCMSPixelFormat.TYPE_BGRA_16
                    BMPD.BPP = 64
                    BMPD.SampleByteSize = 16
                    BMPD.SampleCount = 4
                    BMPD.RedPos = 4
                    BMPD.GreenPos = 2
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = 6
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1

                Case LCMSPixelFormat.TYPE_CMYK_8, LCMSPixelFormat.TYPE_CMYK_8_REV
                    BMPD.BPP = 32
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 4
                    BMPD.RedPos = -1
                    BMPD.GreenPos = -1
                    BMPD.BluePos = -1
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = 0
                    BMPD.MagentaPos = 1
                    BMPD.YellowPos = 2
                    BMPD.BlackPos = 3
                ' The 16-bit CMYK cases use two-byte samples, so the ink positions are 0, 2, 4 and
                ' 6.
                Case LCMSPixelFormat.TYPE_CMYK_16, LCMSPixelFormat.TYPE_CMYK_16_REV
                    BMPD.BPP = 32
                    BMPD.SampleByteSize = 16
                    BMPD.SampleCount = 4
                    BMPD.RedPos = -1
                    BMPD.GreenPos = -1
                    BMPD.BluePos = -1
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = 0
                    BMPD.MagentaPos = 2
                    BMPD.YellowPos = 4
                    BMPD.BlackPos = 6
                ' Gray formats map red, green and blue all to offset 0 of the single sample, as
                ' the indexed formats do.
                Case LCMSPixelFormat.TYPE_GRAY_8
                    BMPD.BPP = 8
                    BMPD.SampleByteSize = 8
                    BMPD.SampleCount = 1
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 0
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                Case LCMSPixelFormat.TYPE_GRAY_16
                    BMPD.BPP = 16
                    BMPD.SampleByteSize = 16
                    BMPD.SampleCount = 1
                    BMPD.RedPos = 0
                    BMPD.GreenPos = 0
                    BMPD.BluePos = 0
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
                ' Any other value, including reversed or gray variants not listed above, gets zero
                ' sizes and no channel positions.
                Case Else
                    BMPD.BPP = 0
                    BMPD.SampleByteSize = 0
                    BMPD.SampleCount = 0
                    BMPD.RedPos = -1
                    BMPD.GreenPos = -1
                    BMPD.BluePos = -1
                    BMPD.TransparencyPos = -1
                    BMPD.CyanPos = -1
                    BMPD.MagentaPos = -1
                    BMPD.YellowPos = -1
                    BMPD.BlackPos = -1
            End Select
            Return BMPD
        End Function

#End Region

    End Class

End Namespace
