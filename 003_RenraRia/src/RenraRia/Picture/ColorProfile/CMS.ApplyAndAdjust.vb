Imports System.Runtime.InteropServices

Namespace RenraRia.Picture.ColorProfile
    Partial Public Class CMS

#Region "Public Functions - Binary - Can be cancelled"

#Region "ApplyICCProfile - System.Windows.Media.Imaging.BitmapSource"

        ''' <summary>
        ''' Adjust colours in a bitmap using CMS ICC Profile
        ''' </summary>
        ''' <param name="Input">A Windows Media Imaging BitmapSource to be converted it must be either bgr24, bgr32, bgra32, pbgra32, rgb48 or rgba64</param>
        ''' <param name="ICC_Profile_Input">ICC Profile</param>
        ''' <param name="dwFlags">The optional flags parameter specifies the transformation flags.
        ''' The flags can be any practical combination of the following values paying attention to the notes up above regarding the cmsFLAGS_NULLTRANSFORM, cmsFLAGS_GAMUTCHECK, cmsFLAGS_SOFTPROOFING, and cmsFLAGS_PRESERVEBLACK flags.
        '''  Value        	Meaning
        '''  CMSEnum.LCMSdwFlags.NOCACHE	Inhibit the 1-pixel cache.
        '''  CMSEnum.LCMSdwFlags.NOOPTIMIZE	Inhibit optimizations. Optimization is the glue that gives LittleCMS astonishing performance. Basically, it implements a peep-hole optimizer for color transforms. However, at very rare cases it could be that an optimization fails for a given profile. This flag allows to inhibit the optimization and save the `day case.
        '''  CMSEnum.LCMSdwFlags.NULLTRANSFORM	Create a show nothing transform just duplicating input values into output.
        '''  CMSEnum.LCMSdwFlags.GAMUTCHECK	Create alarm codes for out-of-gamut colours. Output profile must contain a gamut tag. The transform then will write alarm codes to output for colours out-of-gamut. The alarm codes can be specified with the cmsSetAlarmCodes function.
        '''  CMSEnum.LCMSdwFlags.SOFTPROOFING	Create a transform for soft proofing, simulating the effect of the output profile on the colors. The simulation intent must be specified in the third parameter of the cmsCreateProofingTransform function.
        '''  CMSEnum.LCMSdwFlags.BLACKPOINTCOMPENSATION	Black point compensation is an algorithm that scales up or down the colorimetric values of an image such that the entire tonal range of the devices or media can be mapped into each other. This is particularly important for transforming device spaces with widely different blackpoints, such as paper and projectors. The algorithm is based on the model equation:
        '''  CMSEnum.LCMSdwFlags.NOWHITEONWHITEFIXUP	Disable a final fix-up step when white point on output profile is not preserved.
        '''  CMSEnum.LCMSdwFlags.HIGHRESPRECALC	Intentionally establish a higher accuracy on color space conversion by using 16 bits of precision instead of 8 bits. Note that this precalculated transform will consume four times more memory than usual. the memory consumption is the same regardless if the transform handles 8 or 16 bits. For a highres table-lookup-based precalculated transform, allocate 6*2^16*3 = 128K + (64K * channelspc * 2 ). So a CMYK -> CMYK transform would take something like 1M of memory.
        '''  CMSEnum.LCMSdwFlags.LOWRESPRECALC	Intentionally render the precalaculated transform in low resolution. It implies cmsFLAGS_NOCACHE, which means that no 1-pixel CLUT cache will be allocated, because it would result in CLUT evaluation which is slower than the conversion process. We want the transform in the RAM to be as light as possible, with minimum evaluation and which fits into L2 cache memory, this means no cache. This flag marks also CLUTs as low resolution.
        '''  CMSEnum.LCMSdwFlags.NOWHITEONWHITEFIXUP	Disable final fixup step when the destination profile does not preserve the white chromaticity.
        '''  CMSEnum.LCMSdwFlags.NODEFAULTRESOURCEDEF	Do not insert default context resources. This is handy for applications implementing resource switch and are not interested in performance penalty caused by loading resources on every CRD call. No resources injection means developer has his own implementation of resource switching.
        '''  CMSEnum.LCMSdwFlags.PRESERVEBLACK	This flag preserves black only if whole output CLUT is black, that is, in the last channel of the last MPE stage. Should be used with black channel at the end. (Warning, this extension has some issues when deviceLink profiles are embedded into other profiles. In this case, black preservation does not work and produces different results that with CMSFLAGS_HIGHRESPRECALC.)
        ''' </param>
        ''' <param name="PreserveCMYKOnly">If true then a new WriteableBitmap is always created and the input is left unchanged</param>
        ''' <param name="DestBitmapModified">This value is set to true if a new WriteableBitmap was created instead of converting the input in place.</param>
        ''' <returns></returns>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Shared Function ApplyICCProfile(ByVal Input As Windows.Media.Imaging.BitmapSource, ByVal ICC_Profile_Input As Binary, Optional ByVal dwFlags As CMSEnum.LCMSdwFlags = CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.HIGHRESPRECALC, Optional ByVal PreserveCMYKOnly As Boolean = False, Optional ByRef DestBitmapModified As Boolean = False) As Windows.Media.Imaging.BitmapSource
            ' The profile is checked before the pixel format, so a missing profile returns Nothing
            ' even for formats this method could not convert.
            Dim _ICC_Profile As Binary = ICC_Profile_Input
            If _ICC_Profile Is Nothing Then
                '- Return null as no profiles passed
                Return Nothing
            End If

            Dim hProfile As GCHandle
            Dim hProfilesRGB As IntPtr
            Dim hProfileInput As IntPtr
            Dim hTransform As IntPtr
            Dim ColorFormat As CMS.CMSEnum.LCMSPixelFormat
            ' Input and output use the same pixel format, so each row is transformed in place and
            ' keeps its byte length. Bgr32 is treated as four-channel so that each pixel still
            ' advances by 4 bytes; its unused byte passes through as the fourth channel.
            Select Case Input.Format
                Case Windows.Media.PixelFormats.Bgr24
                    '- 24bpp full colour
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGR_8
                Case Windows.Media.PixelFormats.Bgr32
                    '- 32bpp full colour where 4th byte is not used
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGRA_8
                Case Windows.Media.PixelFormats.Bgra32
                    '- 32bpp full colour where 4th byte is Alpha
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGRA_8
                Case Windows.Media.PixelFormats.Pbgra32
                    '- Pre-multiplied 32bpp full colour where 4th byte is Alpha
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGRA_8
                Case Windows.Media.PixelFormats.Rgba64
                    '- 64 ARGB with gamma = 1.0
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGRA_16
                Case Windows.Media.PixelFormats.Rgb48
                    '- 48 RGB
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGR_16
                ' Indexed, grey and CMYK formats return Nothing instead of being converted, unlike
                ' the System.Drawing overload.
                Case Else
                    '- Return null as format can't be processed
                    Return Nothing
            End Select
            ' The whole profile is copied into a managed array so that it can be pinned and passed
            ' to the native engine as one contiguous block.
            Dim InputBuff() As Byte = ICC_Profile_Input.toArray

            Dim DestinationBitmap As Windows.Media.Imaging.WriteableBitmap
            Dim bmpDest As Windows.Media.Imaging.WriteableBitmap = TryCast(Input, Windows.Media.Imaging.WriteableBitmap)
            ' A WriteableBitmap is changed in place and the same object is returned, so the
            ' caller's image is altered. Any other BitmapSource has no writable back buffer and is
            ' copied first. PreserveCMYKOnly forces the copy even for a WriteableBitmap.
            If bmpDest IsNot Nothing AndAlso PreserveCMYKOnly = False Then
                DestinationBitmap = bmpDest
            Else
                DestinationBitmap = New Windows.Media.Imaging.WriteableBitmap(Input)
                DestBitmapModified = True
            End If

            Try
                ' The critical region spans every native handle opened below and ends in the outer
                ' Finally. Every early Return inside it still passes through that Finally.
                System.Threading.Thread.BeginCriticalRegion()
                Try
                    ' The pin is released as soon as OpenProfileFromMem returns. The profile
                    ' handle must therefore not keep reading the managed array after this call,
                    ' because the GC may move or collect it.
                    hProfile = GCHandle.Alloc(InputBuff, GCHandleType.Pinned)
                    hProfileInput = _CMS.OpenProfileFromMem(Marshal.UnsafeAddrOfPinnedArrayElement(InputBuff, 0), CUInt(InputBuff.Length))
                Finally
                    If hProfile.IsAllocated = True Then
                        hProfile.Free()
                    End If
                End Try
                ' Returning here still runs the outer Finally, which closes any handle that was
                ' opened and ends the critical region.
                If hProfileInput = IntPtr.Zero Then Return Nothing

                hProfilesRGB = _CMS.Create_sRGBProfile
                If hProfilesRGB = IntPtr.Zero Then Return Nothing

                Try
                    ' Only the PERCEPTUAL intent is used for WPF images. dwFlags are passed
                    ' through unchanged, and their default adds SOFTPROOFING and HIGHRESPRECALC.
                    hTransform = _CMS.CreateTransform(hProfileInput, ColorFormat, hProfilesRGB, ColorFormat, CMSEnum.ICCIntent.PERCEPTUAL, dwFlags)
                    If hTransform = IntPtr.Zero Then Return Nothing

                    ' Lock is taken only after the transform exists. For that reason the Finally
                    ' unlocks only when hTransform is non-zero.
                    DestinationBitmap.Lock()

                    '- Now Process
                    Dim pDestScan0 As IntPtr
                    Dim stride As Integer
                    Dim sourceWidth As UInteger
                    pDestScan0 = DestinationBitmap.BackBuffer
                    stride = DestinationBitmap.BackBufferStride
                    sourceWidth = CUInt(Input.PixelWidth)
                    ' Rows are advanced by the back-buffer stride rather than by width times bytes
                    ' per pixel, because a row may be padded. The transform itself is told the
                    ' width in pixels.
                    For y As Integer = 0 To Input.PixelHeight - 1
                        '- Process row at a time
                        _CMS.DoTransform(hTransform, pDestScan0, pDestScan0, sourceWidth)
                        '- Next row
                        pDestScan0 += stride
                    Next
                    ' The Finally below still runs after this Return, so the bitmap is unlocked
                    ' and the transform deleted before the caller receives it.
                    Return DestinationBitmap
                Finally
                    ' DestinationBitmap is unlocked before the transform is deleted, so the buffer
                    ' is released while every handle it depends on still exists.
                    If hTransform <> IntPtr.Zero Then
                        DestinationBitmap.Unlock()
                        '- Free object
                        _CMS.DeleteTransform(hTransform)
                    End If
                End Try

            Finally
                '- Free object
                If hProfileInput <> IntPtr.Zero Then _CMS.CloseProfile(hProfileInput)
                If hProfilesRGB <> IntPtr.Zero Then _CMS.CloseProfile(hProfilesRGB)
                System.Threading.Thread.EndCriticalRegion()
            End Try

        End Function

#End Region

#Region "ApplyICCProfile - System.Drawing.Bitmap"


        ''' <summary>
        ''' Adjust colours in a bitmap using CMS ICC Profile
        ''' </summary>
        ''' <param name="Source">Color Profile Source</param>
        ''' <param name="Input">A Bitmap to be converted it must be either PixelFormat = Format24bppRgb, Format32bppArgb, Format32bppPArgb or Format32bppRgb, any other format is first converted to Format24bppRgb</param>
        ''' <param name="dwFlags">The optional flags parameter specifies the transformation flags.
        ''' The flags can be any practical combination of the following values paying attention to the notes up above regarding the cmsFLAGS_NULLTRANSFORM, cmsFLAGS_GAMUTCHECK, cmsFLAGS_SOFTPROOFING, and cmsFLAGS_PRESERVEBLACK flags.
        ''' Value        	Meaning
        ''' CMS.CMSEnum.LCMSdwFlags.NOCACHE	Inhibit the 1-pixel cache.
        ''' CMS.CMSEnum.LCMSdwFlags.NOOPTIMIZE	Inhibit optimizations. Optimization is the glue that gives LittleCMS astonishing performance. Basically, it implements a peep-hole optimizer for color transforms. However, at very rare cases it could be that an optimization fails for a given profile. This flag allows to inhibit the optimization and save the `day case.
        ''' CMS.CMSEnum.LCMSdwFlags.NULLTRANSFORM	Create a show nothing transform just duplicating input values into output.
        ''' CMS.CMSEnum.LCMSdwFlags.GAMUTCHECK	Create alarm codes for out-of-gamut colours. Output profile must contain a gamut tag. The transform then will write alarm codes to output for colours out-of-gamut. The alarm codes can be specified with the cmsSetAlarmCodes function.
        ''' CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING	Create a transform for soft proofing, simulating the effect of the output profile on the colors. The simulation intent must be specified in the third parameter of the cmsCreateProofingTransform function.
        ''' CMS.CMSEnum.LCMSdwFlags.BLACKPOINTCOMPENSATION	Black point compensation is an algorithm that scales up or down the colorimetric values of an image such that the entire tonal range of the devices or media can be mapped into each other. This is particularly important for transforming device spaces with widely different blackpoints, such as paper and projectors. The algorithm is based on the model equation:
        ''' CMS.CMSEnum.LCMSdwFlags.NOWHITEONWHITEFIXUP	Disable a final fix-up step when white point on output profile is not preserved.
        ''' CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC	Intentionally establish a higher accuracy on color space conversion by using 16 bits of precision instead of 8 bits. Note that this precalculated transform will consume four times more memory than usual. the memory consumption is the same regardless if the transform handles 8 or 16 bits. For a highres table-lookup-based precalculated transform, allocate 6*2^16*3 = 128K + (64K * channelspc * 2 ). So a CMYK -> CMYK transform would take something like 1M of memory.
        ''' CMS.CMSEnum.LCMSdwFlags.LOWRESPRECALC	Intentionally render the precalaculated transform in low resolution. It implies CMS.CMSEnum.LCMSdwFlags.NOCACHE, which means that no 1-pixel CLUT cache will be allocated, because it would result in CLUT evaluation which is slower than the conversion process. We want the transform in the RAM to be as light as possible, with minimum evaluation and which fits into L2 cache memory, this means no cache. This flag marks also CLUTs as low resolution.
        ''' CMS.CMSEnum.LCMSdwFlags.NOWHITEONWHITEFIXUP	Disable final fixup step when the destination profile does not preserve the white chromaticity.
        ''' CMS.CMSEnum.LCMSdwFlags.NODEFAULTRESOURCEDEF	Do not insert default context resources. This is handy for applications implementing resource switch and are not interested in performance penalty caused by loading resources on every CRD call. No resources injection means developer has his own implementation of resource switching.
        ''' CMS.CMSEnum.LCMSdwFlags.PRESERVEBLACK	This flag preserves black only if whole output CLUT is black, that is, in the last channel of the last MPE stage. Should be used with black channel at the end. (Warning, this extension has some issues when deviceLink profiles are embedded into other profiles. In this case, black preservation does not work and produces different results that with CMSFLAGS_HIGHRESPRECALC.)
        ''' </param>
        ''' <returns></returns>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Shared Function ApplyICCProfile(ByVal Source As Binary, ByVal Input As System.Drawing.Bitmap, Optional ByVal dwFlags As CMSEnum.LCMSdwFlags = CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.HIGHRESPRECALC) As System.Drawing.Bitmap
            Dim _ICC_Profile As Binary = Source
            ' Unlike the WPF overload, a missing profile yields an unchanged copy rather than
            ' Nothing, so the caller always owns a new bitmap.
            If _ICC_Profile Is Nothing Then
                '- Return a copy as no profile passed
                Return DirectCast(Input.Clone, Bitmap)
            End If

            Dim hProfile As GCHandle
            Dim hProfilesRGB As IntPtr
            Dim hProfileInput As IntPtr
            Dim hTransform As IntPtr
            Dim sourceData As System.Drawing.Imaging.BitmapData = Nothing
            Dim ColorFormat As CMS.CMSEnum.LCMSPixelFormat
            Dim output_Bitmap As Bitmap = Nothing
            Select Case Input.PixelFormat
                Case Global.System.Drawing.Imaging.PixelFormat.Format24bppRgb
                    '- 24bpp full colour
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGR_8
                Case Global.System.Drawing.Imaging.PixelFormat.Format32bppRgb
                    '- 32bpp full colour where 4th byte is not used
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGRA_8
                Case Global.System.Drawing.Imaging.PixelFormat.Format32bppArgb
                    '- 32bpp full colour where 4th byte is Alpha
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGRA_8
                Case Global.System.Drawing.Imaging.PixelFormat.Format32bppPArgb
                    '- 32bpp full colour where 4th byte is Alpha
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGRA_8
                ' Any format not listed, such as indexed, 16-bit or 48/64-bit, is redrawn into a
                ' 24bpp copy. The result is therefore always 8 bits per channel, and any alpha is
                ' lost.
                Case Else
                    '- Convert to 24bpp RGB bitmap if not already as need to modify stride for backbuffer
                    output_Bitmap = New Bitmap(Input.Width, Input.Height, Global.System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    ' The resolution is copied so that the converted image keeps the source DPI.
                    output_Bitmap.SetResolution(Input.HorizontalResolution, Input.VerticalResolution)
                    ' DrawImageUnscaledAndClipped draws at the source pixel size regardless of
                    ' DPI, so every pixel maps one-to-one into the copy.
                    Using g As Graphics = Graphics.FromImage(output_Bitmap)
                        '- Copy image draws faster than using bitmap.draw
                        g.DrawImageUnscaledAndClipped(Input, New Rectangle(Point.Empty, Input.Size))
                    End Using
                    '- Set pointers to converted bitmap
                    Input = output_Bitmap
                    ' From here on Input refers to the temporary copy, which the outer Finally
                    ' disposes.
                    ColorFormat = CMSEnum.LCMSPixelFormat.BGR_8
            End Select

            Dim InputBuff() As Byte = Source.toArray
            Dim destinationData As System.Drawing.Imaging.BitmapData
            ' The result is a separate bitmap, so Input is left unchanged. Disposing the temporary
            ' 24bpp copy later does not affect what is returned.
            Dim DestinationBitmap As New Bitmap(Input)
            Try
                System.Threading.Thread.BeginCriticalRegion()
                Try
                    ' The array is pinned only for the duration of the open call, as in the WPF
                    ' overload.
                    hProfile = GCHandle.Alloc(InputBuff, GCHandleType.Pinned)
                    hProfileInput = _CMS.OpenProfileFromMem(Marshal.UnsafeAddrOfPinnedArrayElement(InputBuff, 0), CUInt(InputBuff.Length))
                Finally
                    If hProfile.IsAllocated = True Then
                        hProfile.Free()
                    End If
                End Try
                If hProfileInput = IntPtr.Zero Then Return Nothing

                hProfilesRGB = _CMS.Create_sRGBProfile
                If hProfilesRGB = IntPtr.Zero Then Return Nothing

                destinationData = Nothing
                Try
                    '- Now Process
                    Dim pSourceScan0, pDestScan0 As IntPtr
                    Dim sourceWidth As UInteger

                    ' This overload uses the SATURATION intent, whereas the WPF overload uses
                    ' PERCEPTUAL for the same profile.
                    hTransform = _CMS.CreateTransform(hProfileInput, ColorFormat, hProfilesRGB, ColorFormat, CMSEnum.ICCIntent.SATURATION, dwFlags)

                    If hTransform = IntPtr.Zero Then Return Nothing

                    sourceData = Input.LockBits(New Rectangle(Point.Empty, Input.Size), Global.System.Drawing.Imaging.ImageLockMode.ReadWrite, Input.PixelFormat)
                    ' The destination is locked in the input's pixel format, not its own. Both
                    ' buffers then present the layout the transform was built for, whatever format
                    ' the copy holds internally.
                    destinationData = DestinationBitmap.LockBits(New Rectangle(Point.Empty, Input.Size), Global.System.Drawing.Imaging.ImageLockMode.ReadWrite, Input.PixelFormat)

                    If sourceData Is Nothing Then Return Nothing

                    pSourceScan0 = sourceData.Scan0
                    pDestScan0 = destinationData.Scan0
                    sourceWidth = CUInt(sourceData.Width)
                    ' Source and destination strides are advanced separately because each bitmap
                    ' may pad its rows differently. For example, a 101-pixel 24bpp row holds 303
                    ' bytes of pixels but has a 304-byte stride.
                    For y As Integer = 0 To Input.Height - 1
                        '- Process row at a time
                        _CMS.DoTransform(hTransform, pSourceScan0, pDestScan0, sourceWidth)
                        '- Next row
                        pSourceScan0 += sourceData.Stride
                        pDestScan0 += destinationData.Stride
                    Next
                    Return DestinationBitmap
                Finally
                    ' Both locks are released before the Finally that disposes the temporary copy
                    ' runs, so that copy is never disposed while locked.
                    If sourceData IsNot Nothing Then
                        '- Unlock the bits.
                        Input.UnlockBits(sourceData)
                    End If
                    If destinationData IsNot Nothing Then
                        DestinationBitmap.UnlockBits(destinationData)
                    End If
                    If hTransform <> IntPtr.Zero Then _CMS.DeleteTransform(hTransform)
                End Try

            Finally
                '- Free object
                If hProfileInput <> IntPtr.Zero Then _CMS.CloseProfile(hProfileInput)
                If hProfilesRGB <> IntPtr.Zero Then _CMS.CloseProfile(hProfilesRGB)
                ' The temporary bitmap exists only when the input format was converted.
                If output_Bitmap IsNot Nothing Then
                    output_Bitmap.Dispose()
                End If
                System.Threading.Thread.EndCriticalRegion()
            End Try

        End Function

#End Region

#Region "AdjustBitmap"

        ''' <summary>
        ''' Method to adjust the Brightness and/or Contrast and or Hue and/or Saturation in the image using the CMS ICC Profile for RGB (Must be RGB with bpp of either 24bpp/32bpp or 48bpp/64bpp)
        ''' </summary>
        ''' <param name="Image">The image to have its Brightness/Contrast/Hue/Saturation adjusted. Input parameter will be updated with the changes.</param>
        ''' <param name="Brightness">The brightness adjustment to be applied to the image. Value 1 means no change, 2 means maximum brightness. Valid value range is 0 to 2.</param>
        ''' <param name="Contrast">The contrast adjustment to be applied to the image. Value 1 means no change, 2 means maximum contrast. Valid value range is 0 to 2.</param>
        ''' <param name="Hue">The hue adjustment to be applied to the image. 0 means no change. Valid values range is -180 to +180.</param>
        ''' <param name="Saturation">The saturation adjustment to be applied to the image. 1 means no change, 0 minimum and 2 maximum saturation.</param>
        ''' <returns>True is successful otherwise false</returns>
        ''' <remarks>Uses LCMS ICC Engine</remarks>
        Public Shared Function AdjustBitmap(ByVal Image As CMSBitmapData, ByVal Brightness As Double, ByVal Contrast As Double, ByVal Hue As Double, ByVal Saturation As Double, Optional ByVal Alarm_Color_R As Integer = 0, Optional ByVal Alarm_Color_G As Integer = 0) As Boolean
            ' Returns False rather than throwing when there is no image. On success the pixels of
            ' Image itself are modified.
            If Image Is Nothing Then Return False
            Dim hProfile As IntPtr
            Dim hProfilesRGB As IntPtr
            Dim bmpData As System.Runtime.InteropServices.GCHandle
            Try
                Dim hTransform As IntPtr
                System.Threading.Thread.BeginCriticalRegion()
                ' The abstract profile carries the brightness, contrast, hue and saturation
                ' changes. It is applied as the proofing step of an sRGB-to-sRGB transform.
                hProfile = _CMS.CreateBCHSWabstractProfile(32, Brightness, Contrast, Hue, Saturation, Alarm_Color_R, Alarm_Color_G)
                If hProfile = IntPtr.Zero Then Return False
                hProfilesRGB = _CMS.Create_sRGBProfile
                If hProfilesRGB = IntPtr.Zero Then Return False
                ' The format is taken from CMSBitmapData as it stands, so it must describe the
                ' buffer's real layout; no conversion is made.
                Dim ColorFormat As CMS.CMSEnum.LCMSPixelFormat = Image.PixelFormat
                Try
                    '- Now Process
                    Dim pScan0 As IntPtr
                    Dim sourceWidth As UInteger
                    Dim stride As Integer

                    ' Input and output are both sRGB, so any change comes from the abstract
                    ' profile supplied as the proofing profile. The SOFTPROOFING flag is what
                    ' makes that profile take part in the transform.
                    hTransform = _CMS.CreateProofingTransform(hProfilesRGB, ColorFormat, hProfilesRGB, ColorFormat, hProfile, CMS.CMSEnum.ICCIntent.PERCEPTUAL, CMS.CMSEnum.ICCIntent.RELATIVE_COLORIMETRIC, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING)
                    If hTransform = IntPtr.Zero Then Return False
                    bmpData = Image.Lock

                    pScan0 = Image.Scan0
                    sourceWidth = CUInt(Image.Width)
                    ' Each row's address is computed from y and the stride rather than by
                    ' advancing a shared pointer. Parallel iterations therefore never share state,
                    ' and each touches only its own row. For example, with a stride of 400, row 3
                    ' starts 1200 bytes after Scan0.
                    stride = Image.Stride
                    '- Process the rows in parallel
                    Parallel.For(0, Image.Height, Sub(y As Integer) _CMS.DoTransform(hTransform, pScan0 + y * stride, pScan0 + y * stride, sourceWidth))
                Finally
                    ' Unlock is given the handle that Lock returned, which keeps the buffer in
                    ' place while native code writes to it.
                    Image.Unlock(bmpData)
                    '- Free object
                    If hTransform <> IntPtr.Zero Then _CMS.DeleteTransform(hTransform)
                End Try
            Finally
                '- Free object
                If hProfile <> IntPtr.Zero Then _CMS.CloseProfile(hProfile)
                If hProfilesRGB <> IntPtr.Zero Then _CMS.CloseProfile(hProfilesRGB)
                System.Threading.Thread.EndCriticalRegion()
            End Try
            ' True is reached only after every row has been transformed. Each failed native call
            ' returns False before this point.
            Return True
        End Function

        Public Shared Function AdjustBitmap(ByVal Image As System.Drawing.Bitmap, ByVal Brightness As Double, ByVal Contrast As Double, ByVal Hue As Double, ByVal Saturation As Double, Optional ByVal Alarm_Color_R As Integer = 0, Optional ByVal Alarm_Color_G As Integer = 0) As Boolean
            If Image Is Nothing Then Return False
            Dim hProfile As IntPtr
            Dim hProfilesRGB As IntPtr
            Dim hTransform As IntPtr
            Dim bmpData As System.Drawing.Imaging.BitmapData = Nothing
            Try
                System.Threading.Thread.BeginCriticalRegion()
                hProfile = _CMS.CreateBCHSWabstractProfile(32, Brightness, Contrast, Hue, Saturation, Alarm_Color_R, Alarm_Color_G)
                If hProfile = IntPtr.Zero Then Return False
                hProfilesRGB = _CMS.Create_sRGBProfile
                If hProfilesRGB = IntPtr.Zero Then Return False
                Dim ColorFormat As CMS.CMSEnum.LCMSPixelFormat

                ' 24bpp and all 32bpp RGB layouts are handled, 32bpp CMYK maps to reversed CMYK,
                ' and any other format leaves ColorFormat at its default value.
                Select Case Image.PixelFormat
                    Case Global.System.Drawing.Imaging.PixelFormat.Format24bppRgb
                        ColorFormat = CMS.CMSEnum.LCMSPixelFormat.BGR_8
                    Case Global.System.Drawing.Imaging.PixelFormat.Format32bppRgb
                        ColorFormat = CMS.CMSEnum.LCMSPixelFormat.BGRA_8
                    Case Global.System.Drawing.Imaging.PixelFormat.Format32bppArgb
                        ColorFormat = CMS.CMSEnum.LCMSPixelFormat.BGRA_8
                    Case Global.System.Drawing.Imaging.PixelFormat.Format32bppPArgb
                        ColorFormat = CMS.CMSEnum.LCMSPixelFormat.BGRA_8
                    Case CType(8207, Global.System.Drawing.Imaging.PixelFormat)
                        ColorFormat = CMS.CMSEnum.LCMSPixelFormat.CMYK_8_REV
                End Select
                Try
                    '- Now Process
                    Dim pScan0 As IntPtr
                    Dim sourceWidth As UInteger

                    ' This overload uses ABSOLUTE_COLORIMETRIC as the proofing intent, whereas the
                    ' CMSBitmapData overload uses RELATIVE_COLORIMETRIC.
                    hTransform = _CMS.CreateProofingTransform(hProfilesRGB, ColorFormat, hProfilesRGB, ColorFormat, hProfile, CMS.CMSEnum.ICCIntent.PERCEPTUAL, CMS.CMSEnum.ICCIntent.ABSOLUTE_COLORIMETRIC, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING)
                    If hTransform = IntPtr.Zero Then Return False
                    ' The image is locked in its own format and changed in place, so the caller's
                    ' bitmap receives the adjustment.
                    bmpData = Image.LockBits(New Rectangle(Point.Empty, Image.Size), Global.System.Drawing.Imaging.ImageLockMode.ReadWrite, Image.PixelFormat)

                    If bmpData Is Nothing Then Return False
                    '- Now Process
                    pScan0 = bmpData.Scan0
                    sourceWidth = CUInt(bmpData.Width)

                    ' Rows are processed one after another here, unlike the parallel CMSBitmapData
                    ' overload.
                    For y As Integer = 0 To Image.Height - 1
                        _CMS.DoTransform(hTransform, pScan0, pScan0, sourceWidth)
                        '- Next row
                        pScan0 += bmpData.Stride
                    Next
                Finally
                    If bmpData IsNot Nothing Then
                        '- Unlock the bits.
                        Image.UnlockBits(bmpData)
                    End If
                    '- Free object
                    If hTransform <> IntPtr.Zero Then _CMS.DeleteTransform(hTransform)
                End Try
            Finally
                '- Free object
                If hProfile <> IntPtr.Zero Then _CMS.CloseProfile(hProfile)
                If hProfilesRGB <> IntPtr.Zero Then _CMS.CloseProfile(hProfilesRGB)
                System.Threading.Thread.EndCriticalRegion()
            End Try
            Return True
        End Function

        Public Shared Function AdjustBitmap(ByVal Image As System.Windows.Media.Imaging.BitmapSource, ByVal Brightness As Double, ByVal Contrast As Double, ByVal Hue As Double, ByVal Saturation As Double, Optional ByVal Alarm_Color_R As Integer = 0, Optional ByVal Alarm_Color_G As Integer = 0) As Windows.Media.Imaging.BitmapSource
            ' This overload returns a new bitmap, or Nothing on any failure, instead of a Boolean,
            ' and never changes Image.
            If Image Is Nothing Then Return Nothing
            Dim hProfile As IntPtr
            Dim hProfilesRGB As IntPtr
            Dim hTransform As IntPtr
            Dim bmpData As Windows.Media.Imaging.WriteableBitmap

            Try
                System.Threading.Thread.BeginCriticalRegion()
                ' The threaded variant is called with a zero context.
                hProfile = _CMS.CreateBCHSWabstractProfileTHR(IntPtr.Zero, 32, Brightness, Contrast, Hue, Saturation, Alarm_Color_R, Alarm_Color_G)
                If hProfile = IntPtr.Zero Then Return Nothing
                hProfilesRGB = _CMS.Create_sRGBProfile
                If hProfilesRGB = IntPtr.Zero Then Return Nothing
                Dim ColorFormat As CMS.CMSEnum.LCMSPixelFormat

                ' Only 8-bit BGR and BGRA formats are accepted here. 48 and 64-bit images return
                ' Nothing, although ApplyICCProfile accepts them.
                Select Case Image.Format
                    Case Windows.Media.PixelFormats.Bgr24
                        ColorFormat = CMS.CMSEnum.LCMSPixelFormat.BGR_8
                    Case Windows.Media.PixelFormats.Bgr32
                        ColorFormat = CMS.CMSEnum.LCMSPixelFormat.BGRA_8
                    Case Windows.Media.PixelFormats.Bgra32
                        ColorFormat = CMS.CMSEnum.LCMSPixelFormat.BGRA_8
                    Case Windows.Media.PixelFormats.Pbgra32
                        ColorFormat = CMS.CMSEnum.LCMSPixelFormat.BGRA_8
                    Case Else
                        Return Nothing
                End Select
                ' A WriteableBitmap copy is always made, even when Image is already writable, so
                ' that the input stays untouched.
                bmpData = New Windows.Media.Imaging.WriteableBitmap(Image)
                Try
                    hTransform = _CMS.CreateProofingTransform(hProfilesRGB, ColorFormat, hProfilesRGB, ColorFormat, hProfile, CMS.CMSEnum.ICCIntent.PERCEPTUAL, CMS.CMSEnum.ICCIntent.ABSOLUTE_COLORIMETRIC, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING)
                    If hTransform = IntPtr.Zero Then Return Nothing
                    bmpData.Lock()

                    '- Now Process
                    Dim pScan0 As IntPtr
                    Dim sourceWidth As UInteger

                    pScan0 = bmpData.BackBuffer
                    sourceWidth = CUInt(bmpData.PixelWidth)

                    ' The loop runs over the copy's size and stride, which describe the buffer
                    ' being written.
                    For y As Integer = 0 To bmpData.PixelHeight - 1
                        _CMS.DoTransform(hTransform, pScan0, pScan0, sourceWidth)
                        '- Next row
                        pScan0 += bmpData.BackBufferStride
                    Next
                Finally
                    bmpData.Unlock()
                    '- Free object
                    If hTransform <> IntPtr.Zero Then _CMS.DeleteTransform(hTransform)
                End Try
            Finally
                '- Free object
                If hProfile <> IntPtr.Zero Then _CMS.CloseProfile(hProfile)
                If hProfilesRGB <> IntPtr.Zero Then _CMS.CloseProfile(hProfilesRGB)
                System.Threading.Thread.EndCriticalRegion()
            End Try
            ' The copy is returned only after the outer Finally has unlocked it and freed the
            ' native handles.
            Return bmpData
        End Function
#End Region

#End Region

    End Class

End Namespace
