' Converts bitmap pixels between color spaces by sending every native call through one shared
' processor object, which is chosen once from the process pointer width. Each public routine
' follows the same path. It builds or opens a source and a destination profile, either from raw
' ICC bytes, from the built-in sRGB profile, or from gamma tone curves with a white point taken
' from a color temperature. It then creates a transform, locks the pixel buffer and runs the
' transform one scan line at a time. Finally it releases the lock, the transform, the profiles and
' the curves in Finally blocks, skipping any handle that is still zero. The System.Drawing.Bitmap
' overloads convert in place and return a success flag. The CMSBitmapData overloads return either
' the input object or a newly allocated working copy.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Reflection
Imports System.Security
Imports System.Threading

Imports LCMSHANDLE = System.IntPtr
Imports LPLUT = System.IntPtr
Imports LPMLU = System.IntPtr
Imports LPCMSNAMEDCOLORLIST = System.IntPtr

Imports cmsContext = System.IntPtr
Imports cmsHPROFILE = System.IntPtr
Imports cmsHTRANSFORM = System.IntPtr
Imports cmsHANDLE = System.IntPtr
Imports cmsToneCurveList = System.IntPtr
Imports cmsToneCurve = System.IntPtr
Imports cmsUInt32Number = System.UInt32
Imports cmsUInt8Number = System.Byte
Imports cmsSignature = System.Int32
Imports cmsSigTag = System.UInt32
Imports cmsTagSignature = System.UInt32
Imports cmsIntentNumber = System.UInt32
Imports cmsTagTypeSignature = System.UInt32
Imports cmsUInt16Number = System.UInt16
Imports cmsFloat64Number = System.Double
Imports cmsMLU = System.IntPtr
Imports cmsBool = System.SByte
Imports wchar_t = System.Char
Imports cmsFloat32Number = System.Single
Imports cmsStage = System.IntPtr
Imports cmsPipeline = System.IntPtr
Imports cmsMAT3 = System.IntPtr
Imports cmsVEC3 = System.IntPtr
Imports cmsInt32Number = System.Int32
Imports cmsInt16Number = System.Int16

Imports FILE = System.IO.FileStream

Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Media

Namespace RenraRia.Picture.ColorProfile
Partial Public Class CMS
    ''' <summary>
    ''' Created by the shared initializer, so a throw in SetCMSProcessor surfaces as a
    ''' TypeInitializationException the first time any member of CMS is used, and no method can run
    ''' without a processor.
    ''' </summary>
    Private Shared _CMS As CMS_Processor = SetCMSProcessor()

    Public Shared Sub Test(Optional Value As Double = 0)
    End Sub

    ''' <summary>
    ''' The IntPtr size tells the process bitness: 4 bytes selects CMS32 and 8 bytes selects CMS64.
    ''' Any other size throws, with the size appended to the resource message.
    ''' </summary>
    Private Shared Function SetCMSProcessor() As CMS_Processor
        Select Case SizeOf(GetType(System.IntPtr))
            Case 4
                Return New CMS32
            Case 8
                Return New CMS64
            Case Else
                Throw New System.NotSupportedException(My.Resources.UnsupportedCPUArch & SizeOf(GetType(System.IntPtr)).ToString)
        End Select
    End Function

#Region "ApplyICCProfile"

    ''' <summary>
    ''' Applies an inverse of an ICC Profile to the bitmap.
    ''' </summary>
    Public Shared Function ApplyInverseICCProfile(ByVal bm As System.Drawing.Bitmap, ByVal Profile As Binary, Optional ByVal Settings As CMSEnum.LCMSdwFlags = CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.HIGHRESPRECALC) As Boolean
        ' A missing profile fails before the bitmap is locked or any native handle is opened.
        If Profile Is Nothing Then Return False

        Dim ProfileData() As Byte, hlcms As System.Runtime.InteropServices.GCHandle
        Dim srgb As System.IntPtr, hProfile As System.IntPtr, hTransform As System.IntPtr
        Dim pf As CMSEnum.LCMSPixelFormat

        ' Convert Bitmap pixel format to LCMS pixel format
        Select Case bm.PixelFormat
            ' The Case values are the numeric GDI+ PixelFormat codes named in the trailing
            ' comments. The 24-bit format maps to 3-byte BGR, and all three 32-bit formats map to
            ' 4-byte BGRA, because GDI+ lays pixels out as blue, green, red, then alpha.
            Case 137224 'PixelFormat.Format24bppRgb
                pf = CMSEnum.LCMSPixelFormat.BGR_8
            Case 139273 'PixelFormat.Format32bppRgb
                pf = CMSEnum.LCMSPixelFormat.BGRA_8
            Case 2498570 'PixelFormat.Format32bppPArgb
                pf = CMSEnum.LCMSPixelFormat.BGRA_8
            Case 925707 'PixelFormat.Format32bppArgb
                pf = CMSEnum.LCMSPixelFormat.BGRA_8
            Case Else 'Unsupported Pixel Formats
                Return False
        End Select

        ProfileData = Profile.toArray
        Dim bmData As BitmapData = Nothing

        Try
            ' Paired with EndCriticalRegion in the outer Finally, so every exit from this block
            ' closes the region, including the early Return False paths.
            Thread.BeginCriticalRegion()

            ' Open the profile as LCMSHPROFILE
            Try
                ' Pinning stops the garbage collector from moving the array while its address is
                ' handed to native code. The pin lasts only for the open call, and the IsAllocated
                ' check keeps Free from running when Alloc itself failed.
                hlcms = GCHandle.Alloc(ProfileData, GCHandleType.Pinned)
                hProfile = _CMS.OpenProfileFromMem(UnsafeAddrOfPinnedArrayElement(ProfileData, 0), ProfileData.Length)
            Finally
                If hlcms.IsAllocated Then
                    hlcms.Free()
                End If
            End Try
            ' A zero handle means the bytes could not be opened as a profile. The outer Finally
            ' still runs and skips every handle that is still zero.
            If hProfile = System.IntPtr.Zero Then Return False

            ' Open the sRGB ICC Profile
            srgb = _CMS.Create_sRGBProfile()
            If srgb = System.IntPtr.Zero Then Return False

            ' This is the inverse direction: sRGB is the source and the supplied profile is the
            ' destination, so sRGB pixels are mapped into the profile's space. ApplyICCProfile
            ' uses the same steps with the two profiles swapped.
            Try
                ' Create LCMS transform
                hTransform = _CMS.CreateTransform(srgb, pf, hProfile, pf, CMSEnum.ICCIntent.PERCEPTUAL, Settings)
                If hTransform = System.IntPtr.Zero Then Return False

                ' Lock bitmap bits into system memory
                bmData = bm.LockBits(New Rectangle(Point.Empty, bm.Size), ImageLockMode.ReadWrite, bm.PixelFormat)
                If bmData Is Nothing Then Return False

                ' Retrieve the pixel data start
                Dim pscan As System.IntPtr = bmData.Scan0
                ' The length is a pixel count, not a byte count. The byte step between rows comes
                ' from Stride, which includes row padding; for example, 3 pixels at 24 bpp use 9
                ' bytes but sit in a 12-byte stride.
                Dim len As UInteger = bmData.Width
                Dim y As Integer
                ' Retrieve each scan (Y) and apply the profile to the bitmap
                For y = 0 To bm.Height - 1
                    ' Input and output point to the same row, so the row is converted in place.
                    ' This works only because input and output use the same format pf and every
                    ' pixel keeps its size.
                    _CMS.DoTransform(hTransform, pscan, pscan, len)
                    ' Move pointer to next scan line
                    pscan += bmData.Stride
                Next
            Finally
                ' Unlock the bitmap data
                If Not bmData Is Nothing Then
                    ' Runs even after an early Return False inside the Try, so the bitmap is never
                    ' left locked.
                    bm.UnlockBits(bmData)
                End If
                If hTransform <> System.IntPtr.Zero Then
                    _CMS.DeleteTransform(hTransform)
                End If
            End Try
        Finally
            ' The inner Finally has already deleted the transform by now, so the profiles it was
            ' built from are closed only after it is gone.
            If hProfile <> System.IntPtr.Zero Then
                ' Close the profile
                _CMS.CloseProfile(hProfile)
            End If
            If srgb <> System.IntPtr.Zero Then
                _CMS.CloseProfile(srgb)
            End If
            Thread.EndCriticalRegion()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Applies an ICC Profile to the bitmap.
    ''' </summary>
    Public Shared Function ApplyICCProfile(ByVal bm As System.Drawing.Bitmap, ByVal Profile As Binary, Optional ByVal Settings As CMSEnum.LCMSdwFlags = CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.HIGHRESPRECALC) As Boolean
        ' Same flow as ApplyInverseICCProfile, but in the forward direction.
        If Profile Is Nothing Then Return False

        Dim ProfileData() As Byte, hlcms As System.Runtime.InteropServices.GCHandle
        Dim srgb As System.IntPtr, hProfile As System.IntPtr, hTransform As System.IntPtr
        Dim pf As CMSEnum.LCMSPixelFormat

        ' Convert Bitmap pixel format to LCMS pixel format
        Select Case bm.PixelFormat
            Case 137224 'PixelFormat.Format24bppRgb
                pf = CMSEnum.LCMSPixelFormat.BGR_8
            Case 139273 'PixelFormat.Format32bppRgb
                pf = CMSEnum.LCMSPixelFormat.BGRA_8
            Case 2498570 'PixelFormat.Format32bppPArgb
                pf = CMSEnum.LCMSPixelFormat.BGRA_8
            Case 925707 'PixelFormat.Format32bppArgb
                pf = CMSEnum.LCMSPixelFormat.BGRA_8
            Case Else 'Unsupported Pixel Formats
                Return False
        End Select

        ProfileData = Profile.toArray
        Dim bmData As BitmapData = Nothing

        Try
            Thread.BeginCriticalRegion()

            ' Open the profile as LCMSHPROFILE
            Try
                hlcms = GCHandle.Alloc(ProfileData, GCHandleType.Pinned)
                hProfile = _CMS.OpenProfileFromMem(UnsafeAddrOfPinnedArrayElement(ProfileData, 0), ProfileData.Length)
            Finally
                If hlcms.IsAllocated Then
                    hlcms.Free()
                End If
            End Try
            If hProfile = System.IntPtr.Zero Then Return False

            ' Open the sRGB ICC Profile
            srgb = _CMS.Create_sRGBProfile()
            If srgb = System.IntPtr.Zero Then Return False

            ' The supplied profile is the source and sRGB is the destination, so pixels encoded in
            ' that profile become sRGB.
            Try
                ' Create LCMS transform
                hTransform = _CMS.CreateTransform(hProfile, pf, srgb, pf, CMSEnum.ICCIntent.PERCEPTUAL, Settings)
                If hTransform = System.IntPtr.Zero Then Return False

                ' Lock bitmap bits into system memory
                bmData = bm.LockBits(New Rectangle(Point.Empty, bm.Size), ImageLockMode.ReadWrite, bm.PixelFormat)
                If bmData Is Nothing Then Return False

                ' Retrieve the pixel data start
                Dim pscan As System.IntPtr = bmData.Scan0
                Dim len As UInteger = bmData.Width
                Dim y As Integer
                ' Retrieve each scan (Y) and apply the profile to the bitmap
                For y = 0 To bm.Height - 1
                    _CMS.DoTransform(hTransform, pscan, pscan, len)
                    ' Move pointer to next scan line
                    pscan += bmData.Stride
                Next
            Finally
                ' Unlock the bitmap data
                If Not bmData Is Nothing Then
                    bm.UnlockBits(bmData)
                End If
                If hTransform <> System.IntPtr.Zero Then
                    _CMS.DeleteTransform(hTransform)
                End If
            End Try
        Finally
            If hProfile <> System.IntPtr.Zero Then
                ' Close the profile
                _CMS.CloseProfile(hProfile)
            End If
            If srgb <> System.IntPtr.Zero Then
                _CMS.CloseProfile(srgb)
            End If
            Thread.EndCriticalRegion()
        End Try

        Return True
    End Function
#End Region

#Region "Adjustment ICC Profile"

    ''' <summary>
    ''' Rounds the row's bit count up to a whole number of 32-bit words, then converts to bytes. For
    ''' example, width 3 at 24 bpp is 72 bits; adding 31 gives 103, shifting right by 5 gives 3
    ''' words, and shifting left by 2 gives 12 bytes.
    ''' </summary>
    Public Shared Function CalcStride(ByVal Width As Integer, ByVal Format As System.Windows.Media.PixelFormat) As Integer
        Return ((Width * Format.BitsPerPixel + 31) >> 5) << 2
    End Function

    ''' <summary>
    ''' Adjust the bitmap color.
    ''' </summary>
    Public Shared Function AdjustBitmap(ByVal bm As CMSBitmapData, ByVal gamma_i As Double, ByVal gamma_o As Double, ByVal LCT As Double, ByVal LCS As Double, ByVal LCH As Double, ByVal LCB As Double, Optional ByVal Temp As Integer = 0, Optional ByVal Temp_P As Integer = 0) As Boolean
        ' Builds an input RGB profile and an output RGB profile, both with sRGB primaries, links
        ' them through an abstract profile that carries LCT, LCS, LCH, LCB and both temperatures,
        ' and converts the pixels in place.
        If bm Is Nothing Then Return False
        Dim hProfile_in As System.IntPtr, hProfile_out As System.IntPtr, hProfile_P As System.IntPtr, hTransform As System.IntPtr
        Dim tones_in(2) As System.IntPtr
        Dim tones_out(2) As System.IntPtr

        Try
            Thread.BeginCriticalRegion()

            Dim wp As New cmsCIExyY
            Dim wp_p As New cmsCIExyY

            ' If no white point can be made from the requested temperature, 6500 K is used
            ' instead. Temp sets the input white point and Temp_P sets the output white point.
            If Not _CMS.WhitePointFromTemp(wp, Temp) Then _CMS.WhitePointFromTemp(wp, 6500)
            If Not _CMS.WhitePointFromTemp(wp_p, Temp_P) Then _CMS.WhitePointFromTemp(wp_p, 6500)

            ' Build New RGB Profile
            tones_in(0) = _CMS.BuildGammaToneCurve(IntPtr.Zero, gamma_i)
            ' Each channel gets its own curve handle with the same gamma, and the outer Finally
            ' frees each of the three separately.
            tones_in(1) = _CMS.BuildGammaToneCurve(IntPtr.Zero, gamma_i)
            tones_in(2) = _CMS.BuildGammaToneCurve(IntPtr.Zero, gamma_i)
            hProfile_in = _CMS.CreateRGBProfile(wp, CMS.cmsPrimeries.sRGB, tones_in)

            tones_out(0) = _CMS.BuildGammaToneCurve(IntPtr.Zero, gamma_o)
            tones_out(1) = _CMS.BuildGammaToneCurve(IntPtr.Zero, gamma_o)
            tones_out(2) = _CMS.BuildGammaToneCurve(IntPtr.Zero, gamma_o)
            ' The two profiles differ only in white point and gamma, so the transform shifts both
            ' of them from the input settings to the output settings.
            hProfile_out = _CMS.CreateRGBProfile(wp_p, CMS.cmsPrimeries.sRGB, tones_out)

            ' Build New BCHS profile
            hProfile_P = _CMS.CreateBCHSWabstractProfile(32, LCT, LCS, LCH, LCB, Temp, Temp_P)
            ' 32 is the first argument to CreateBCHSWabstractProfile. A zero handle here ends the
            ' method through the outer Finally, which releases whatever was built so far.
            If hProfile_P = System.IntPtr.Zero Then Return False

            ' The same format is used for input and output, which lets rows be rewritten in place.
            Dim pf As CMSEnum.LCMSPixelFormat = bm.PixelFormat
            Dim obt As GCHandle

            Try
                ' Create LCMS transform
                hTransform = _CMS.CreateProofingTransform(hProfile_in, pf, hProfile_out, pf, hProfile_P, CMSEnum.ICCIntent.PERCEPTUAL, CMSEnum.ICCIntent.RELATIVE_COLORIMETRIC, CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.COPY_ALPHA)
                ' This is a proofing transform from hProfile_in to hProfile_out through
                ' hProfile_P. It uses perceptual intent for the main conversion and relative
                ' colorimetric intent for the proofing step, with SOFTPROOFING and COPY_ALPHA set.
                If hTransform = System.IntPtr.Zero Then Return False

                ' Lock bitmap bits into system memory
                obt = bm.Lock

                ' Retrieve the pixel data start
                Dim pscan As System.IntPtr = bm.Scan0
                Dim len As UInteger = bm.Width
                Dim y As Integer
                ' Retrieve each scan (Y) and apply the profile to the bitmap
                For y = 0 To bm.Height - 1
                    ' Each row is converted in place, then the pointer advances by the
                    ' CMSBitmapData stride.
                    _CMS.DoTransform(hTransform, pscan, pscan, len)
                    ' Move pointer to next scan line
                    pscan += bm.Stride
                Next
            Finally
                ' Unlock the bitmap data
                bm.Unlock(obt)
                If Not hTransform = System.IntPtr.Zero Then
                    _CMS.DeleteTransform(hTransform)
                End If
            End Try
        Finally
            ' Profiles are closed before the tone curves they were built from are freed.
            If Not hProfile_P = System.IntPtr.Zero Then
                _CMS.CloseProfile(hProfile_P)
            End If
            If Not hProfile_out = System.IntPtr.Zero Then
                _CMS.CloseProfile(hProfile_out)
            End If
            If Not hProfile_in = System.IntPtr.Zero Then
                _CMS.CloseProfile(hProfile_in)
            End If

            If Not tones_in(0) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_in(0))
            End If
            If Not tones_in(1) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_in(1))
            End If
            If Not tones_in(2) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_in(2))
            End If
            If Not tones_out(0) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_out(0))
            End If
            If Not tones_out(1) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_out(1))
            End If
            If Not tones_out(2) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_out(2))
            End If
            Thread.EndCriticalRegion()
        End Try

        Return True
    End Function
#End Region

#Region "Apply sRGB Curve"
    ''' <summary>
    ''' Adjust the sRGB Gamma of the bitmap.
    ''' </summary>
    Public Shared Function AdjustGamma(ByVal bm As CMSBitmapData, ByVal Kelvin As Integer, ByVal GammaValue_in As Double, ByVal GammaValue_out As Double, Optional ByRef WorkingCopy As Boolean = False, Optional ByVal outPixelFormat As CMSEnum.LCMSPixelFormat = 0, Optional ByRef WorkingCopyDisposed As Boolean = False) As CMSBitmapData
        ' Unlike AdjustBitmap, an unusable temperature gives no fallback; the method returns
        ' Nothing.
        Dim wp As New cmsCIExyY
        If Not _CMS.WhitePointFromTemp(wp, Kelvin) Then Return Nothing

        Dim tones_in(2) As System.IntPtr
        Dim tones_out(2) As System.IntPtr
        Dim hProfile_in As System.IntPtr = Nothing
        Dim hProfile_out As System.IntPtr = Nothing
        Dim hTransform As System.IntPtr = Nothing

        Try
            ' Generate a tone curve
            tones_in(0) = _CMS.BuildGammaToneCurve(IntPtr.Zero, GammaValue_out)
            tones_in(1) = _CMS.BuildGammaToneCurve(IntPtr.Zero, GammaValue_out)
            tones_in(2) = _CMS.BuildGammaToneCurve(IntPtr.Zero, GammaValue_out)
            ' GammaValue_out builds the source profile and GammaValue_in builds the destination
            ' profile. With the same white point and primaries on both sides, only the curves
            ' differ, so a channel value x becomes about x^(GammaValue_out/GammaValue_in); for
            ' example, 0.5 with 2.2 and 1.0 gives about 0.22.
            hProfile_in = _CMS.CreateRGBProfile(wp, CMS.cmsPrimeries.sRGB, tones_in)

            tones_out(0) = _CMS.BuildGammaToneCurve(IntPtr.Zero, GammaValue_in)
            tones_out(1) = _CMS.BuildGammaToneCurve(IntPtr.Zero, GammaValue_in)
            tones_out(2) = _CMS.BuildGammaToneCurve(IntPtr.Zero, GammaValue_in)
            hProfile_out = _CMS.CreateRGBProfile(wp, CMS.cmsPrimeries.sRGB, tones_out)

            ' ApplyProfile creates and deletes its own transform. This method still owns both
            ' profiles and all six curves, and releases them after the call returns, whether it
            ' returned a result or Nothing.
            Return ApplyProfile(bm, hProfile_in, hProfile_out, CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.HIGHRESPRECALC Or CMSEnum.LCMSdwFlags.COPY_ALPHA, WorkingCopy, outPixelFormat, WorkingCopyDisposed)
        Finally
            If Not hTransform = System.IntPtr.Zero Then
                _CMS.DeleteTransform(hTransform)
            End If
            If Not hProfile_out = System.IntPtr.Zero Then
                _CMS.CloseProfile(hProfile_out)
            End If
            If Not hProfile_in = System.IntPtr.Zero Then
                _CMS.CloseProfile(hProfile_in)
            End If

            If Not tones_in(0) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_in(0))
            End If
            If Not tones_in(1) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_in(1))
            End If
            If Not tones_in(2) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_in(2))
            End If
            If Not tones_out(0) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_out(0))
            End If
            If Not tones_out(1) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_out(1))
            End If
            If Not tones_out(2) = System.IntPtr.Zero Then
                _CMS.FreeToneCurve(tones_out(2))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Applies the Source and Destination ICC Profile to the bitmap.
    ''' </summary>
    Public Shared Function ApplyProfile(ByVal bm As CMSBitmapData, ByVal hSource As cmsHPROFILE, ByVal hDestination As cmsHPROFILE, Optional ByVal Settings As CMSEnum.LCMSdwFlags = CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.HIGHRESPRECALC, Optional ByVal WorkingCopy As Boolean = False, Optional ByVal outPixelFormat As CMSEnum.LCMSPixelFormat = 0, Optional ByRef WorkingCopyDisposed As Boolean = False) As CMSBitmapData
        ' The caller keeps ownership of both profile handles; this method only reads them and
        ' never closes them.
        If hSource = IntPtr.Zero OrElse hDestination = IntPtr.Zero Then Return Nothing

        Dim inPixelFormat As CMSEnum.LCMSPixelFormat = bm.PixelFormat
        ' A format of 0 means the output uses the input format. Any other value forces a working
        ' copy, because the output pixel size can differ from the input's. WorkingCopy is passed
        ' ByVal here, so forcing it is not seen by the caller.
        If outPixelFormat = 0 Then
            outPixelFormat = bm.PixelFormat
        Else
            WorkingCopy = True
        End If
        Dim result As CMSBitmapData = bm

        If WorkingCopy = True Then
            result = New CMSBitmapData(bm.Width, bm.Height, -1, outPixelFormat)
            ' Reported through the ByRef flag, so the caller knows the result is a new object
            ' rather than bm.
            WorkingCopyDisposed = True
        End If

        Try
            Thread.BeginCriticalRegion()
            Dim hTransform As IntPtr
            Dim dataObject As GCHandle
            Dim dataObject2 As GCHandle

            Try
                ' Create LCMS transform
                hTransform = _CMS.CreateTransform(hSource, inPixelFormat, hDestination, outPixelFormat, CMSEnum.ICCIntent.PERCEPTUAL, Settings)
                If hTransform = IntPtr.Zero Then Return Nothing

                ' Lock bitmap bits into system memory
                dataObject = result.Lock
                ' When no copy exists, the one lock on result covers both reading and writing.
                If Not bm Is result Then dataObject2 = bm.Lock

                Dim scan_src As IntPtr = bm.Scan0
                Dim scan_dst As IntPtr = result.Scan0
                Dim stride_src As Integer = bm.Stride
                Dim stride_dst As Integer = result.Stride
                ' Rows run concurrently through Parallel.For on the one transform handle. Each row
                ' address is computed from y and the stride instead of by advancing a shared
                ' pointer, so no iteration changes state another one uses; for example, row 2 with
                ' stride 12 starts 24 bytes past Scan0.
                Dim len As UInteger = bm.Width

                ' Retrieve each scan (Y) and apply the profile to the bitmap
                Parallel.For(0, result.Height, Sub(y As Integer) _CMS.DoTransform(hTransform, scan_src + y * stride_src, scan_dst + y * stride_dst, len))
            Finally
                ' Unlock the bitmap data
                result.Unlock(dataObject)
                ' The source is unlocked only when it was locked separately.
                If Not bm Is result Then bm.Unlock(dataObject2)
                If hTransform <> IntPtr.Zero Then
                    _CMS.DeleteTransform(hTransform)
                End If
            End Try
        Finally
            Thread.EndCriticalRegion()
        End Try
        ' This is either bm itself, converted in place, or the new working copy in outPixelFormat.
        Return result
    End Function

#End Region

#Region "Apply ICC Profile"
    ''' <summary>
    ''' Applies an ICC Profile to the bitmap.
    ''' </summary>
    Public Shared Function ApplyICCProfile(ByVal bm As CMSBitmapData, ByVal Profile As Binary, Optional ByVal Settings As CMSEnum.LCMSdwFlags = CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.HIGHRESPRECALC, Optional ByVal WorkingCopy As Boolean = False, Optional ByVal outPixelFormat As CMSEnum.LCMSPixelFormat = 0, Optional ByRef WorkingCopyDisposed As Boolean = False) As CMSBitmapData
        ' An empty profile is rejected as well as a missing one, so element 0 of the array always
        ' exists when its address is taken.
        If Profile Is Nothing OrElse Profile.Count = 0 Then Return Nothing

        Dim hProfile As IntPtr
        Dim ProfileData() As Byte = Profile.toArray
        Dim hlcms As GCHandle
        Try
            hlcms = GCHandle.Alloc(ProfileData, GCHandleType.Pinned)
            hProfile = _CMS.OpenProfileFromMem(UnsafeAddrOfPinnedArrayElement(ProfileData, 0), ProfileData.Length)
        Finally
            If hlcms.IsAllocated Then
                hlcms.Free()
            End If
        End Try
        If hProfile = IntPtr.Zero Then Return Nothing

        Try
            ' Hands off to the handle overload, which never closes hProfile. This overload opened
            ' the handle, so it closes it after the call.
            Return ApplyICCProfile(bm, hProfile, Settings, WorkingCopy, outPixelFormat, WorkingCopyDisposed)
        Finally
            If hProfile <> System.IntPtr.Zero Then
                ' Close the profile
                _CMS.CloseProfile(hProfile)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Applies an ICC Profile to the bitmap.
    ''' </summary>
    Public Shared Function ApplyICCProfile(ByVal bm As CMSBitmapData, ByVal hProfile As cmsHPROFILE, Optional ByVal Settings As CMSEnum.LCMSdwFlags = CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMSEnum.LCMSdwFlags.HIGHRESPRECALC, Optional ByVal WorkingCopy As Boolean = False, Optional ByVal outPixelFormat As CMSEnum.LCMSPixelFormat = 0, Optional ByRef WorkingCopyDisposed As Boolean = False) As CMSBitmapData
        ' Same output-format and working-copy rules as ApplyProfile, but the destination is always
        ' the sRGB profile created below.
        If hProfile = System.IntPtr.Zero Then Return Nothing

        Dim srgb As System.IntPtr, hTransform As System.IntPtr
        Dim inPixelFormat As CMSEnum.LCMSPixelFormat = bm.PixelFormat

        If outPixelFormat = 0 Then
            outPixelFormat = bm.PixelFormat
        Else
            WorkingCopy = True
        End If

        Dim result As CMSBitmapData = bm
        If WorkingCopy = True Then
            result = New CMSBitmapData(bm.Width, bm.Height, -1, outPixelFormat)
            WorkingCopyDisposed = True
        End If

        Try
            Thread.BeginCriticalRegion()

            ' Open the sRGB ICC Profile
            srgb = _CMS.Create_sRGBProfile()
            ' The sRGB profile is created per call and closed in the outer Finally.
            If srgb = System.IntPtr.Zero Then Return Nothing

            Dim dataObject As GCHandle
            Dim dataObject2 As GCHandle

            Try
                ' Create LCMS transform
                hTransform = _CMS.CreateTransform(hProfile, inPixelFormat, srgb, outPixelFormat, CMSEnum.ICCIntent.PERCEPTUAL, Settings)
                If hTransform = System.IntPtr.Zero Then Return Nothing

                ' Lock bitmap bits into system memory
                dataObject = result.Lock
                If Not bm Is result Then dataObject2 = bm.Lock

                Dim scan_src As System.IntPtr = bm.Scan0
                Dim scan_dst As System.IntPtr = result.Scan0
                Dim stride_src As Integer = bm.Stride
                Dim stride_dst As Integer = result.Stride
                Dim len As UInteger = bm.Width

                ' Retrieve each scan (Y) and apply the profile to the bitmap
                For y As Integer = 0 To result.Height - 1
                    ' Unlike ApplyProfile, rows are processed one after another, with both
                    ' pointers advanced by their own strides, so source and destination can have
                    ' different row layouts.
                    _CMS.DoTransform(hTransform, scan_src, scan_dst, len)
                    ' Move pointer to next scan line
                    scan_src += stride_src
                    scan_dst += stride_dst
                Next

            Finally
                ' Unlock the bitmap data
                result.Unlock(dataObject)
                If Not bm Is result Then bm.Unlock(dataObject2)
                If hTransform <> System.IntPtr.Zero Then
                    _CMS.DeleteTransform(hTransform)
                End If
            End Try
        Finally
            If srgb <> System.IntPtr.Zero Then
                _CMS.CloseProfile(srgb)
            End If
            Thread.EndCriticalRegion()
        End Try
        ' As in ApplyProfile, this is bm when converted in place, or the new copy otherwise.
        Return result
    End Function
#End Region

End Class
End Namespace
