' Converts pixel data between GDI+ bitmap layouts, or between raw byte lines, by running it
' through a colour-management transform whose input and output profiles are the same built-in sRGB
' profile. It also supplies fixed sets of red, green and blue chromaticity triples. The bitmap
' path works in three steps. It first redraws source layouts the engine cannot read into a
' temporary 24- or 32-bit copy. It then maps each side's PixelFormat to an engine pixel format,
' and finally locks both bitmaps and transforms them row by row. The byte-array path skips the
' mapping and pins the caller's arrays instead. Both paths create their profiles, transform and
' locks or pins inside a critical region and release them in Finally blocks.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace RenraRia.Picture.ColorProfile
Partial Public Class CMS

#Region "CMS -> Params..."
#End Region

    ''' <summary>
    ''' Returns False when either bitmap is Nothing, when the source format is Undefined, or when
    ''' the target is Undefined, indexed, 1555 or 555/565. It returns True after every source row
    ''' has been passed to DoTransform. Target must be at least as wide and as tall as Source,
    ''' because both the row count and the pixels per row are taken from the source.
    ''' </summary>
    Public Shared Function ApplyPixelFormat(Source As Bitmap, Target As Bitmap) As Boolean
        Dim TargetFormat, SourceFormat As CMSEnum.LCMSPixelFormat
        Dim Transform As IntPtr = IntPtr.Zero
        If Source Is Nothing OrElse Target Is Nothing Then Return False
        Dim Converted As Boolean = False
        ' Formats the engine cannot read are redrawn into a temporary bitmap, and Source is
        ' rebound to that copy. Converted records that the copy must be disposed in the outer
        ' Finally.
        Select Case Source.PixelFormat
            Case PixelFormat.Undefined
                Return False
            Case PixelFormat.Format1bppIndexed, PixelFormat.Format4bppIndexed, PixelFormat.Format8bppIndexed
                ' Indexed pixels hold palette indices rather than colours, so drawing them onto a
                ' 24bpp surface expands each one to its BGR value. SourceCopy writes the pixels
                ' without blending.
                Dim Temp As New Bitmap(Source.Width, Source.Height, PixelFormat.Format24bppRgb)
                Using G As Graphics = Graphics.FromImage(Temp)
                    G.CompositingMode = CompositingMode.SourceCopy
                    G.DrawImageUnscaled(Source, New Rectangle(Point.Empty, Source.Size))
                End Using
                Source = Temp
                Converted = True
                SourceFormat = CMSEnum.LCMSPixelFormat.BGR_8
            Case PixelFormat.Format16bppArgb1555
                Dim Temp As New Bitmap(Source.Width, Source.Height, PixelFormat.Format32bppArgb)
                Using G As Graphics = Graphics.FromImage(Temp)
                    ' Clearing to transparent and then drawing with SourceOver carries the single
                    ' alpha bit across. An opaque 1555 pixel lands with full alpha, and a
                    ' transparent one stays fully transparent in the 32bpp copy.
                    G.Clear(Color.Transparent)
                    G.CompositingMode = CompositingMode.SourceOver
                    G.DrawImageUnscaled(Source, New Rectangle(Point.Empty, Source.Size))
                End Using
                Source = Temp
                Converted = True
                SourceFormat = CMSEnum.LCMSPixelFormat.BGRA_8
            Case PixelFormat.Format16bppGrayScale
                SourceFormat = CMSEnum.LCMSPixelFormat.GRAY_16
            Case PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565
                ' 555 and 565 pixels pack each channel into five or six bits, so they are expanded
                ' into a 24bpp copy and described to the engine as BGR_8.
                Dim Temp As New Bitmap(Source.Width, Source.Height, PixelFormat.Format24bppRgb)
                Using G As Graphics = Graphics.FromImage(Temp)
                    G.CompositingMode = CompositingMode.SourceCopy
                    G.DrawImageUnscaled(Source, New Rectangle(Point.Empty, Source.Size))
                End Using
                Source = Temp
                Converted = True
                SourceFormat = CMSEnum.LCMSPixelFormat.BGR_8
            Case PixelFormat.Format24bppRgb
                ' GDI+ stores 24bpp pixels in blue, green, red byte order, hence the BGR mappings.
                ' All three 32bpp formats map to BGRA_8 whether the fourth byte is alpha,
                ' premultiplied alpha or unused.
                SourceFormat = CMSEnum.LCMSPixelFormat.BGR_8
            Case PixelFormat.Format32bppRgb
                SourceFormat = CMSEnum.LCMSPixelFormat.BGRA_8
            Case PixelFormat.Format32bppArgb
                SourceFormat = CMSEnum.LCMSPixelFormat.BGRA_8
            Case PixelFormat.Format32bppPArgb
                SourceFormat = CMSEnum.LCMSPixelFormat.BGRA_8
            Case PixelFormat.Format48bppRgb
                ' The 48bpp and 64bpp formats map to the 16-bit-per-channel engine formats, and no
                ' normalising copy is made for them.
                SourceFormat = CMSEnum.LCMSPixelFormat.BGR_16
            Case PixelFormat.Format64bppArgb
                SourceFormat = CMSEnum.LCMSPixelFormat.BGRA_16
            Case PixelFormat.Format64bppPArgb
                SourceFormat = CMSEnum.LCMSPixelFormat.BGRA_16
            ' A PixelFormat given by its raw number is matched here and described to the engine as
            ' CMYK_8_REV.
            Case CType(8207, PixelFormat)
                SourceFormat = CMSEnum.LCMSPixelFormat.CMYK_8_REV
        End Select
        ' The target is written in place, so unlike the source it cannot be swapped for a
        ' normalised copy. Formats the engine cannot write return False before any profile or
        ' transform is created.
        Select Case Target.PixelFormat
            Case PixelFormat.Undefined
                Return False
            Case PixelFormat.Format1bppIndexed, PixelFormat.Format4bppIndexed, PixelFormat.Format8bppIndexed
                Return False
            Case PixelFormat.Format16bppArgb1555
                Return False
            Case PixelFormat.Format16bppGrayScale
                TargetFormat = CMSEnum.LCMSPixelFormat.GRAY_16
            Case PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565
                Return False
            Case PixelFormat.Format24bppRgb
                TargetFormat = CMSEnum.LCMSPixelFormat.BGR_8
            Case PixelFormat.Format32bppRgb
                TargetFormat = CMSEnum.LCMSPixelFormat.BGRA_8
            Case PixelFormat.Format32bppArgb
                TargetFormat = CMSEnum.LCMSPixelFormat.BGRA_8
            Case PixelFormat.Format32bppPArgb
                TargetFormat = CMSEnum.LCMSPixelFormat.BGRA_8
            Case PixelFormat.Format48bppRgb
                TargetFormat = CMSEnum.LCMSPixelFormat.BGR_16
            Case PixelFormat.Format64bppArgb
                TargetFormat = CMSEnum.LCMSPixelFormat.BGRA_16
            Case PixelFormat.Format64bppPArgb
                TargetFormat = CMSEnum.LCMSPixelFormat.BGRA_16
            Case CType(8207, PixelFormat)
                TargetFormat = CMSEnum.LCMSPixelFormat.CMYK_8_REV
        End Select
        Try
            ' Marks the native work as a critical region, telling the runtime host that an abort
            ' or unhandled exception here could leave shared state damaged.
            Thread.BeginCriticalRegion()
            Dim TargetData As BitmapData = Nothing
            Dim SourceData As BitmapData = Nothing
            ' The abstract profile is built with fixed arguments and passed as the proofing
            ' profile. Using the same sRGB profile for both input and output keeps the colour
            ' space unchanged, so the call's effect is the change of layout from SourceFormat to
            ' TargetFormat.
            Dim AbstractProfile As IntPtr = _CMS.CreateBCHSWabstractProfileTHR(IntPtr.Zero, 32, 0, 1, 0, 0, 0, 0)
            Dim sRGBProfile As IntPtr = _CMS.Create_sRGBProfile()
            Try
                ' NULLTRANSFORM asks the engine to copy pixels between the two layouts without
                ' colour conversion, and GUESSDEVICECLASS is combined with it. A zero handle means
                ' creation failed.
                Transform = _CMS.CreateProofingTransform(sRGBProfile, SourceFormat, sRGBProfile, TargetFormat, AbstractProfile, CMSEnum.ICCIntent.PERCEPTUAL, CMSEnum.ICCIntent.ABSOLUTE_COLORIMETRIC, CMSEnum.LCMSdwFlags.NULLTRANSFORM Or CMSEnum.LCMSdwFlags.GUESSDEVICECLASS)
                ' Returning here still runs both Finally blocks, so the profiles are closed and
                ' any temporary copy is disposed.
                If Transform = IntPtr.Zero Then Return False
                ' Each bitmap is locked in its own format so that the engine sees exactly the raw
                ' layout that SourceFormat and TargetFormat describe.
                SourceData = Source.LockBits(New Rectangle(Point.Empty, Source.Size), ImageLockMode.ReadWrite, Source.PixelFormat)
                TargetData = Target.LockBits(New Rectangle(Point.Empty, Target.Size), ImageLockMode.ReadWrite, Target.PixelFormat)
                If SourceData Is Nothing OrElse TargetData Is Nothing Then Return False
                Dim SourcePtr As IntPtr = SourceData.Scan0
                Dim TargetPtr As IntPtr = TargetData.Scan0
                ' Rows are transformed one at a time because Stride can exceed the packed row
                ' length. A 3-pixel-wide 24bpp row holds 9 bytes of pixels but has a stride of 12,
                ' so the 3 padding bytes must be stepped over rather than read as pixels.
                Dim Pixels As UInteger = CUInt(SourceData.Width)
                For Row As Integer = 0 To Source.Height - 1
                    _CMS.DoTransform(Transform, SourcePtr, TargetPtr, Pixels)
                    ' Adding Stride, which GDI+ can report as negative for bottom-up bitmaps,
                    ' moves to the next row in either storage order. The source and target
                    ' pointers advance separately because their strides differ whenever their
                    ' formats differ in size.
                    SourcePtr += SourceData.Stride
                    TargetPtr += TargetData.Stride
                Next
            Finally
                ' Cleanup runs even when Return False is taken inside the Try. It closes the
                ' profiles, unlocks each bitmap only if it was locked, and deletes the transform.
                If AbstractProfile <> IntPtr.Zero Then _CMS.CloseProfile(AbstractProfile)
                If sRGBProfile <> IntPtr.Zero Then _CMS.CloseProfile(sRGBProfile)
                If SourceData IsNot Nothing Then Source.UnlockBits(SourceData)
                If TargetData IsNot Nothing Then Target.UnlockBits(TargetData)
                If Transform <> IntPtr.Zero Then _CMS.DeleteTransform(Transform)
            End Try
        Finally
            Thread.EndCriticalRegion()
            ' Only the private normalised copy is disposed; the caller's Source and Target bitmaps
            ' stay open.
            If Converted Then Source.Dispose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Transforms a single line of Width pixels from one caller-supplied byte array to another,
    ''' with the engine formats given directly rather than derived from a PixelFormat. Each array
    ''' must be long enough for Width pixels in its own format. For example, with Width 100, BGR_8
    ''' needs 300 source bytes and BGRA_8 needs 400 target bytes.
    ''' </summary>
    Public Shared Function ApplyPixelFormatLine(Source As Byte(), Target As Byte(), Width As Integer, SourceFormat As CMSEnum.LCMSPixelFormat, TargetFormat As CMSEnum.LCMSPixelFormat) As Boolean
        Dim Transform As IntPtr = IntPtr.Zero
        Try
            Thread.BeginCriticalRegion()
            Dim TargetHandle, SourceHandle As GCHandle
            Dim AbstractProfile As IntPtr = _CMS.CreateBCHSWabstractProfileTHR(IntPtr.Zero, 32, 0, 1, 0, 0, 0, 0)
            Dim sRGBProfile As IntPtr = _CMS.Create_sRGBProfile()
            ' Pinning stops the garbage collector from moving the arrays while native code holds
            ' their addresses. Both pins are released in the Finally below.
            SourceHandle = GCHandle.Alloc(Source, GCHandleType.Pinned)
            TargetHandle = GCHandle.Alloc(Target, GCHandleType.Pinned)
            Try
                ' The transform is built exactly as in ApplyPixelFormat, so a line converted here
                ' matches a bitmap row converted there for the same pair of formats.
                Transform = _CMS.CreateProofingTransform(sRGBProfile, SourceFormat, sRGBProfile, TargetFormat, AbstractProfile, CMSEnum.ICCIntent.PERCEPTUAL, CMSEnum.ICCIntent.ABSOLUTE_COLORIMETRIC, CMSEnum.LCMSdwFlags.NULLTRANSFORM Or CMSEnum.LCMSdwFlags.GUESSDEVICECLASS)
                If Transform = IntPtr.Zero Then Return False
                If Not SourceHandle.IsAllocated OrElse Not TargetHandle.IsAllocated Then Return False
                Dim TargetPtr As IntPtr
                Dim Pixels As UInteger
                Dim SourcePtr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(Source, 0)
                TargetPtr = Marshal.UnsafeAddrOfPinnedArrayElement(Target, 0)
                Pixels = CUInt(Width)
                ' A single call covers the whole line, since a byte array has no row padding to
                ' skip.
                _CMS.DoTransform(Transform, SourcePtr, TargetPtr, Pixels)
            Finally
                If AbstractProfile <> IntPtr.Zero Then _CMS.CloseProfile(AbstractProfile)
                If sRGBProfile <> IntPtr.Zero Then _CMS.CloseProfile(sRGBProfile)
                ' Each handle is freed only if it was allocated, and the transform is deleted
                ' last.
                If SourceHandle.IsAllocated Then SourceHandle.Free()
                If TargetHandle.IsAllocated Then TargetHandle.Free()
                If Transform <> IntPtr.Zero Then _CMS.DeleteTransform(Transform)
            End Try
        Finally
            Thread.EndCriticalRegion()
        End Try
        Return True
    End Function

#Region "LowLevel"
    ''' <summary>
    ''' Holds named sets of red, green and blue primaries as CIE xyY chromaticities. Each property
    ''' builds a new triple on every read, so a caller can change the returned value without
    ''' affecting later reads.
    ''' </summary>
    Public Class cmsPrimeries
        ''' <summary> NTSC <para/>
        ''' File: NTSC.icm 
        ''' </summary>
        Public Shared ReadOnly Property NTSC As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.67
                Temp.Red.y = 0.33
                ' Y is 1 for every primary in this class, so only x and y tell the sets apart. For
                ' a point with Y = 1, X = x / y and Z = (1 - x - y) / y, so this red gives X ≈
                ' 2.03 and Z = 0.
                Temp.Red._Y = 1
                Temp.Green.x = 0.21
                Temp.Green.y = 0.71
                Temp.Green._Y = 1
                Temp.Blue.x = 0.14
                Temp.Blue.y = 0.08
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary> PAL/SECAM <para/>
        ''' File: PAL_SECAM.icm 
        ''' </summary>
        Public Shared ReadOnly Property PAL_SECAM As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.64
                Temp.Red.y = 0.33
                Temp.Red._Y = 1
                Temp.Green.x = 0.29
                Temp.Green.y = 0.6
                Temp.Green._Y = 1
                Temp.Blue.x = 0.15
                Temp.Blue.y = 0.06
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary> SMPTE-C <para/>
        ''' File: SMPTE.icm 
        ''' </summary>
        Public Shared ReadOnly Property SMPTE As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.63
                Temp.Red.y = 0.34
                Temp.Red._Y = 1
                Temp.Green.x = 0.31
                Temp.Green.y = 0.595
                Temp.Green._Y = 1
                Temp.Blue.x = 0.155
                Temp.Blue.y = 0.07
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary> HDTV ITU-R BT.709 <para/>
        ''' ITU-R BT.709 / sRGB / SMPTE RP 177-1993 / ICC file: HDTV.icm 
        ''' </summary>
        Public Shared ReadOnly Property HDTV As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.64
                Temp.Red.y = 0.33
                Temp.Red._Y = 1
                Temp.Green.x = 0.3
                Temp.Green.y = 0.6
                Temp.Green._Y = 1
                Temp.Blue.x = 0.15
                Temp.Blue.y = 0.06
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary>
        ''' File: sRGB.icc 
        ''' </summary>
        Public Shared ReadOnly Property sRGB As cmsCIExyYTRIPLE
            Get
                ' Sets the same x and y values as HDTV.
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.64
                Temp.Red.y = 0.33
                Temp.Red._Y = 1
                Temp.Green.x = 0.3
                Temp.Green.y = 0.6
                Temp.Green._Y = 1
                Temp.Blue.x = 0.15
                Temp.Blue.y = 0.06
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary> CIE (E) <para/>
        ''' File: CIE.icm 
        ''' </summary>
        Public Shared ReadOnly Property CIE As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.7355
                Temp.Red.y = 0.2645
                Temp.Red._Y = 1.0
                Temp.Green.x = 0.2658
                Temp.Green.y = 0.7243
                Temp.Green._Y = 1.0
                Temp.Blue.x = 0.1669
                Temp.Blue.y = 0.0085
                Temp.Blue._Y = 1.0
                Return Temp
            End Get
        End Property
        ''' <summary> ColorMatch <para/>
        ''' File: adobergb_ColorMatch.icc 
        ''' </summary>
        Public Shared ReadOnly Property AdobeRGB As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.64
                Temp.Red.y = 0.33
                Temp.Red._Y = 1
                ' This green equals NTSC's green, while red and blue equal sRGB's.
                Temp.Green.x = 0.21
                Temp.Green.y = 0.71
                Temp.Green._Y = 1
                Temp.Blue.x = 0.15
                Temp.Blue.y = 0.06
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary>
        ''' File: AdobeWideGamutRGB.icc 
        ''' </summary>
        Public Shared ReadOnly Property AdobeWideGamutRGB As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.73469
                Temp.Red.y = 0.26531
                Temp.Red._Y = 1
                Temp.Green.x = 0.11416
                Temp.Green.y = 0.82621
                Temp.Green._Y = 1
                Temp.Blue.x = 0.15664
                Temp.Blue.y = 0.0177
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary>
        ''' File: DCI-P3.icc 
        ''' </summary>
        Public Shared ReadOnly Property DCI_P3 As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.68
                Temp.Red.y = 0.32
                Temp.Red._Y = 1
                Temp.Green.x = 0.265
                Temp.Green.y = 0.69
                Temp.Green._Y = 1
                Temp.Blue.x = 0.15
                Temp.Blue.y = 0.06
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary> ProPhotoRGB <para/>
        ''' File: ProPhotoRGB.icc 
        ''' </summary>
        Public Shared ReadOnly Property ProPhotoRGB As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.7347
                Temp.Red.y = 0.2653
                Temp.Red._Y = 1
                Temp.Green.x = 0.1596
                Temp.Green.y = 0.8404
                Temp.Green._Y = 1
                Temp.Blue.x = 0.0366
                ' A blue y of 0.0001 makes X = x / y about 366 for this primary, an extreme value
                ' that downstream conversions must be able to carry.
                Temp.Blue.y = 0.0001
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary> File: UHD.icc <para/> CIE-1931 BT.2020 primaries</summary>
        Public Shared ReadOnly Property UHD As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                ' UHD and OptimalRGB share their red and blue points and differ only in green.
                Temp.Red.x = 0.70792
                Temp.Red.y = 0.29203
                Temp.Red._Y = 1
                Temp.Green.x = 0.17024
                Temp.Green.y = 0.79652
                Temp.Green._Y = 1
                Temp.Blue.x = 0.13137
                Temp.Blue.y = 0.04588
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary> Ohta CIE-1913 primaries </summary>
        Public Shared ReadOnly Property OptimalRGB As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.70792
                Temp.Red.y = 0.29203
                Temp.Red._Y = 1
                Temp.Green.x = 0.13055
                Temp.Green.y = 0.81893
                Temp.Green._Y = 1
                Temp.Blue.x = 0.13137
                Temp.Blue.y = 0.04588
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary> Missing from Spec.... </summary>
        Public Shared ReadOnly Property MaximumAchievableColorGamut As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                ' This red is the same point as AdobeWideGamutRGB's red.
                Temp.Red.x = 0.73469
                Temp.Red.y = 0.26531
                Temp.Red._Y = 1
                Temp.Green.x = 0.05933
                Temp.Green.y = 0.82943
                Temp.Green._Y = 1
                Temp.Blue.x = 0.16775
                Temp.Blue.y = 0.00782
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
        ''' <summary> Developer: Academy of Motion Picture Arts &amp; Sciences <para/>
        ''' ACES RGB color space file: ACES_RGB.icm </summary>
        Public Shared ReadOnly Property ACES_RGB As cmsCIExyYTRIPLE
            Get
                Dim Temp As New cmsCIExyYTRIPLE
                Temp.Red.x = 0.7347
                Temp.Red.y = 0.2653
                Temp.Red._Y = 1
                Temp.Green.x = 0.0
                Temp.Green.y = 1.0
                Temp.Green._Y = 1
                Temp.Blue.x = 0.0001
                ' Green sits at exactly x 0 and y 1, and blue has a negative y. Code that consumes
                ' these triples must not assume every coordinate lies strictly between 0 and 1.
                Temp.Blue.y = -0.077
                Temp.Blue._Y = 1
                Return Temp
            End Get
        End Property
    End Class
#End Region

End Class
End Namespace
