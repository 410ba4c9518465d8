Imports System.Runtime.InteropServices

Namespace RenraRia.Picture.ColorProfile
    Partial Public Class CMS

        ''' <summary>
        ''' Constants of the LittleCMS 2 interface (lcms2.h) as the CMS methods hand them on.
        ''' </summary>
        Public Class CMSEnum

            ''' <summary>
            ''' Pixel layouts: COLORSPACE_SH(s) = s &lt;&lt; 16, SWAPFIRST_SH = &lt;&lt; 14, FLAVOR_SH = &lt;&lt; 13,
            ''' PLANAR_SH = &lt;&lt; 12, ENDIAN16_SH = &lt;&lt; 11, DOSWAP_SH = &lt;&lt; 10, EXTRA_SH = &lt;&lt; 7,
            ''' CHANNELS_SH = &lt;&lt; 3, BYTES_SH = bytes per channel. PT_GRAY = 3, PT_RGB = 4, PT_CMYK = 6, PT_YUV = 8.
            ''' </summary>
            Public Enum LCMSPixelFormat As UInteger
                GRAY_8 = (3UI << 16) Or (1UI << 3) Or 1UI
                GRAY_16 = (3UI << 16) Or (1UI << 3) Or 2UI
                RGB_8 = (4UI << 16) Or (3UI << 3) Or 1UI
                RGB_16 = (4UI << 16) Or (3UI << 3) Or 2UI
                BGR_8 = (4UI << 16) Or (3UI << 3) Or 1UI Or (1UI << 10)
                BGR_16 = (4UI << 16) Or (3UI << 3) Or 2UI Or (1UI << 10)
                RGBA_8 = (4UI << 16) Or (1UI << 7) Or (3UI << 3) Or 1UI
                RGBA_16 = (4UI << 16) Or (1UI << 7) Or (3UI << 3) Or 2UI
                BGRA_8 = (4UI << 16) Or (1UI << 7) Or (3UI << 3) Or 1UI Or (1UI << 10) Or (1UI << 14)
                BGRA_8_PLANAR = BGRA_8 Or (1UI << 12)
                BGRA_16 = (4UI << 16) Or (1UI << 7) Or (3UI << 3) Or 2UI Or (1UI << 10) Or (1UI << 14)
                BGRA_16_SE = BGRA_16 Or (1UI << 11)
                CMYK_8 = (6UI << 16) Or (4UI << 3) Or 1UI
                CMYK_8_REV = CMYK_8 Or (1UI << 13)
                CMYK_16 = (6UI << 16) Or (4UI << 3) Or 2UI
                CMYK_16_REV = CMYK_16 Or (1UI << 13)
                YUV_8 = (8UI << 16) Or (3UI << 3) Or 1UI
                YUV_16 = (8UI << 16) Or (3UI << 3) Or 2UI

                ' The same layouts under their lcms2.h names
                TYPE_GRAY_8 = GRAY_8
                TYPE_GRAY_16 = GRAY_16
                TYPE_RGB_8 = RGB_8
                TYPE_RGB_16 = RGB_16
                TYPE_BGR_8 = BGR_8
                TYPE_BGR_16 = BGR_16
                TYPE_RGBA_8 = RGBA_8
                TYPE_RGBA_16 = RGBA_16
                TYPE_BGRA_8 = BGRA_8
                TYPE_BGRA_16 = BGRA_16
                TYPE_CMYK_8 = CMYK_8
                TYPE_CMYK_8_REV = CMYK_8_REV
                TYPE_CMYK_16 = CMYK_16
                TYPE_CMYK_16_REV = CMYK_16_REV
            End Enum

            ''' <summary>
            ''' dwFlags of cmsCreateTransform and cmsCreateProofingTransform.
            ''' </summary>
            <Flags>
            Public Enum LCMSdwFlags As UInteger
                NOWHITEONWHITEFIXUP = &H4UI
                GUESSDEVICECLASS = &H20UI
                NOCACHE = &H40UI
                NOOPTIMIZE = &H100UI
                NULLTRANSFORM = &H200UI
                HIGHRESPRECALC = &H400UI
                LOWRESPRECALC = &H800UI
                GAMUTCHECK = &H1000UI
                BLACKPOINTCOMPENSATION = &H2000UI
                SOFTPROOFING = &H4000UI
                ''' <summary> LittleCMS 1 value; LittleCMS 2 reads this bit as NONEGATIVES. </summary>
                PRESERVEBLACK = &H8000UI
                NODEFAULTRESOURCEDEF = &H1000000UI
                COPY_ALPHA = &H4000000UI

                cmsFLAGS_HIGHRESPRECALC = HIGHRESPRECALC
                cmsFLAGS_SOFTPROOFING = SOFTPROOFING
            End Enum

            ''' <summary>
            ''' Rendering intents (ICC).
            ''' </summary>
            Public Enum ICCIntent As UInteger
                PERCEPTUAL = 0
                RELATIVE_COLORIMETRIC = 1
                SATURATION = 2
                ABSOLUTE_COLORIMETRIC = 3
            End Enum

        End Class

        ''' <summary>
        ''' CIE xyY colour (cmsCIExyY). _Y stands for the capital Y, which Visual Basic cannot tell from y.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure cmsCIExyY
            Public x As Double
            Public y As Double
            Public _Y As Double
        End Structure

        ''' <summary>
        ''' The three primaries of an RGB space (cmsCIExyYTRIPLE).
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure cmsCIExyYTRIPLE
            Public Red As cmsCIExyY
            Public Green As cmsCIExyY
            Public Blue As cmsCIExyY
        End Structure

    End Class
End Namespace
