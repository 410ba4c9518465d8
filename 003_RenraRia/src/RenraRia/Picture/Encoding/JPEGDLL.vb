Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Windows.Media.Imaging

Namespace RenraRia.Picture.Encoding
    Public MustInherit Class JPEGDLL
        Public Shared Function CreateInstance() As JPEGDLL
            Select Case IntPtr.Size
                Case 8
                    Return New JPEGDLL64()
                Case Else ' 4
                    Return New JPEGDLL32()
            End Select
        End Function
        Public Enum TJPF As Integer
            ''' <summary>
            ''' RGB pixel format.  The red, green, and blue components in the image are stored in 3-byte pixels in the order R, G, B from lowest to highest byte address within each pixel.
            ''' </summary>
            RGB = 0
            ''' <summary>
            ''' BGR pixel format.  The red, green, and blue components in the image are stored in 3-byte pixels in the order B, G, R from lowest to highest byte address within each pixel.
            ''' </summary>
            BGR
            ''' <summary>
            ''' RGBX pixel format.  The red, green, and blue components in the image are stored in 4-byte pixels in the order R, G, B from lowest to highest byte address within each pixel.  The X component is ignored when compressing and undefined when decompressing.
            ''' </summary>
            RGBX
            ''' <summary>
            ''' BGRX pixel format.  The red, green, and blue components in the image are stored in 4-byte pixels in the order B, G, R from lowest to highest byte address within each pixel.  The X component is ignored when compressing and undefined when decompressing.
            ''' </summary>
            BGRX
            ''' <summary>
            ''' XBGR pixel format.  The red, green, and blue components in the image are stored in 4-byte pixels in the order R, G, B from highest to lowest byte address within each pixel.  The X component is ignored when compressing and undefined when decompressing.
            ''' </summary>
            XBGR
            ''' <summary>
            ''' XRGB pixel format.  The red, green, and blue components in the image are stored in 4-byte pixels in the order B, G, R from highest to lowest byte address within each pixel.  The X component is ignored when compressing and undefined when decompressing.
            ''' </summary>
            XRGB
            ''' <summary>
            ''' Grayscale pixel format.  Each 1-byte pixel represents a luminance (brightness) level from 0 to 255.
            ''' </summary>
            GRAY
            ''' <summary>
            ''' RGBA pixel format.  This is the same as <see cref="RGBX "/>, except that when decompressing, the X component is guaranteed to be the same as the X component of the output data, and when compressing, the X component of the input image is actually stored in the image.
            ''' </summary>
            RGBA
            ''' <summary>
            ''' BGRA pixel format.  This is the same as <see cref="BGRX "/>, except that when decompressing, the X component is guaranteed to be the same as the X component of the output data, and when compressing, the X component of the input image is actually stored in the image.
            ''' </summary>
            BGRA
            ''' <summary>
            ''' ABGR pixel format.  This is the same as <see cref="XBGR "/>, except that when decompressing, the X component is guaranteed to be the same as the X component of the output data, and when compressing, the X component of the input image is actually stored in the image.
            ''' </summary>
            ABGR
            ''' <summary>
            '''ARGB pixel format.  This is the same as <see cref="XRGB "/>, except that when decompressing, the X component is guaranteed to be the same as the X component of the output data, and when compressing, the X component of the input image is actually stored in the image.
            ''' </summary>
            ARGB
            ''' <summary>
            ''' CMYK pixel format.  Unlike RGB, which is an additive color model used primarily for display, CMYK (Cyan/Magenta/Yellow/Key) is a subtractive color model used primarily for printing.  In the CMYK color model, physical colorants of cyan, magenta, yellow, and black are combined in varying percentages to reproduce other colors.  tjCompress() only accepts the CMYK color format in the case of planar YUV input.  In other words, it is possible to compress a planar YUV CMYK image, but it is not possible to pass an packed-pixel CMYK image to tjCompress(), nor is it possible to tjDecompress() a JPEG image to a packed-pixel CMYK image.
            ''' </summary>
            CMYK
        End Enum
        <Flags()> _
        Public Enum TJFlags As Integer
            ''' <summary>
            ''' The uncompressed, RGB source/destination image is unserted, the JPEG image is encoded from the bottom up.
            ''' </summary>
            BottomUp = 2
            ''' <summary>
            ''' Use MMX code (x86 only)
            ''' </summary>
            ForceMMX = 8
            ''' <summary>
            ''' Use SSE code (x86 only)
            ''' </summary>
            ForceSSE = 16
            ''' <summary>
            ''' Use SSE2 code (x86 only)
            ''' </summary>
            ForceSSE2 = 32
            ''' <summary>
            '''The alpha component in the uncompressed, 32-bpp RGB source/destination image (that is {@link TurboJPEG#TJPF_BGRA}, {@link TurboJPEG#TJPF_RGBA}, {@link TurboJPEG#TJPF_ABGR}, or {@link TurboJPEG#TJPF_ARGB}) is the first byte of each pixel.  By default, the alpha component is the last byte of each pixel.
            ''' </summary>
            AlphaFirst = 64
            ''' <summary>
            ''' Use SSE3 code (x86 only)
            ''' </summary>
            ForceSSE3 = 128
            ''' <summary>
            ''' Use faster upsampling in decompression (can produce slightly different results)
            ''' </summary>
            FastUpSample = 256

            ''' <summary>
            ''' Create, but don't reallocate, the destination image if the existing destination image is too small.
            ''' </summary>
            NoReAlloc = 1024
            ''' <summary>
            ''' Fast compression.  This flags is currently not implemented.
            ''' </summary>
            FastDCT = 2048
            ''' <summary>
            ''' Accurate compression.  This flags is currently not implemented.
            ''' </summary>
            AccurateDCT = 4096

        End Enum
        Public Enum TJSamp As Integer
            ''' <summary>
            ''' Chrominance components will be sampled at full horizontal and vertical resolution (no subsampling.)
            ''' </summary>
            SubSampling_444 = 0
            ''' <summary>
            ''' Chrominance components will be sampled at 1/2 horizontal resolution and full vertical resolution.
            ''' </summary>
            SubSampling_422
            ''' <summary>
            ''' Chrominance components will be sampled at 1/2 horizontal and vertical resolution.  This is the most typical sampling pattern used in full-color, lossy image compression, and it yields the best tradeoff between size and quality.
            ''' </summary>
            SubSampling_420
            ''' <summary>
            ''' The JPEG image is grayscale (only luminance components are stored.)
            ''' </summary>
            SubSampling_Gray
            ''' <summary>
            ''' Chrominance components will be sampled at full horizontal resolution and 1/2 vertical resolution.
            ''' </summary>
            SubSampling_440
        End Enum

        ''' <summary>
        ''' Fractional scaling factor (used for decompression only)
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=2)> _
        Public Class TJScalingFactor
            Public Num As Integer
            Public Denom As Integer
        End Class

        <StructLayout(LayoutKind.Sequential, Pack:=2)> _
        Public Class TJRegion
            Public x As Integer
            Public y As Integer
            Public w As Integer
            Public h As Integer
        End Class

        Public Enum TJXOP As Integer
            NONE
            ''' <summary>
            ''' Flips horizontally (top now becomes bottom)
            ''' </summary>
            HFLIP
            ''' <summary>
            ''' Flips vertically (right now becomes left)
            ''' </summary>
            VFLIP
            ''' <summary>
            ''' Transpose (upper right now becomes lower left)
            ''' </summary>
            TRANSPOSE
            ''' <summary>
            ''' Transverse (upper right now becomes lower right)
            ''' </summary>
            TRANSVERSE
            ''' <summary>
            ''' Rotate 90 degrees clockwise
            ''' </summary>
            ROT90
            ''' <summary>
            ''' Rotate 180 degrees clockwise
            ''' </summary>
            ROT180
            ''' <summary>
            ''' Rotate 270 degrees clockwise
            ''' </summary>
            ROT270
        End Enum

        Public Shared Flags As TJFlags = TJFlags.ForceMMX Or TJFlags.ForceSSE Or TJFlags.ForceSSE2 Or TJFlags.ForceSSE3


        Public MustOverride Function Compress(pInBitmap As Bitmap, CompressQuality As Integer, Optional pSamp As TJSamp = TJSamp.SubSampling_444, Optional ByRef pErrorMsg As String = "") As Byte()
        Public MustOverride Function Compress(pInBitmap As Bitmap, DestinatioFile As String, CompressQuality As Integer, Optional pSamp As TJSamp = TJSamp.SubSampling_444, Optional ByRef pErrorMsg As String = "") As Boolean

        Public MustOverride Function DeCompress(pInBytes() As Byte, <Out()> Optional ByRef Width As Integer = 0, <Out()> Optional ByRef Height As Integer = 0, <Out()> Optional ByRef pSamp As TJSamp = TJSamp.SubSampling_444, Optional ByRef pErrorMsg As String = "") As Bitmap
        Public MustOverride Function DeCompress(SourceFile As String, <Out()> Optional ByRef Width As Integer = 0, <Out()> Optional ByRef Height As Integer = 0, <Out()> Optional ByRef pSamp As TJSamp = TJSamp.SubSampling_444, Optional ByRef pErrorMsg As String = "") As Bitmap

        Public MustOverride Function Compress(pInBitmap As BitmapSource, CompressQuality As Integer, Optional pSamp As TJSamp = TJSamp.SubSampling_444, Optional ByRef pErrorMsg As String = "") As Byte()
        Public MustOverride Function DeCompressBitmapSource(pInBytes() As Byte, <Out()> Optional ByRef Width As Integer = 0, <Out()> Optional ByRef Height As Integer = 0, <Out()> Optional ByRef pSamp As TJSamp = TJSamp.SubSampling_444, Optional ByRef pErrorMsg As String = "") As BitmapSource

    End Class
End Namespace 'RenraRia.Picture.Encoding
