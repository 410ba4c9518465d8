' Each LittleCMS 2 function the program uses is declared once as a private native import and
' exposed through a public instance method, so callers never touch the imports directly. Profile,
' transform and tone-curve handles come back as IntPtr and belong to the caller: profiles go back
' through CloseProfile, transforms through DeleteTransform and curves through FreeToneCurve. A
' conversion opens or builds profiles, makes a transform from them, runs DoTransform over pixel
' buffers and then deletes the transform. Native results that are C booleans are turned into
' Boolean by testing for nonzero.
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture.ColorProfile

    ''' <summary>
    ''' Hands the colour-management calls of <see cref="CMS"/> on to LittleCMS 2 ("lcms2.dll"; under
    ''' Mono the program's .config maps it to liblcms2.so.2).
    ''' </summary>
    Public Class CMS_Processor

        ''' <summary>
        ''' Every import names this one constant, so a single library name has to be found or
        ''' remapped for all of them.
        ''' </summary>
        Private Const LCMS As String = "lcms2.dll"

        ''' <summary>
        ''' The calling convention has to match the library's exports; a mismatch leaves the stack
        ''' unbalanced in a 32-bit process.
        ''' </summary>
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsOpenProfileFromMem(MemPtr As IntPtr, dwSize As UInteger) As IntPtr
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsCreate_sRGBProfile() As IntPtr
        End Function
        ''' <summary>
        ''' Both structures go by reference, so the native side gets pointers to their sequential
        ''' layouts; the IntPtr array is passed as a pointer to its first tone-curve handle.
        ''' </summary>
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsCreateRGBProfile(ByRef WhitePoint As CMS.cmsCIExyY, ByRef Primaries As CMS.cmsCIExyYTRIPLE, TransferFunction As IntPtr()) As IntPtr
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsCreateBCHSWabstractProfile(nLUTPoints As Integer, Bright As Double, Contrast As Double, Hue As Double, Saturation As Double, TempSrc As Integer, TempDest As Integer) As IntPtr
        End Function
        ''' <summary>
        ''' Same as the call above but with an explicit context; IntPtr.Zero selects the library's
        ''' default context.
        ''' </summary>
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsCreateBCHSWabstractProfileTHR(ContextID As IntPtr, nLUTPoints As Integer, Bright As Double, Contrast As Double, Hue As Double, Saturation As Double, TempSrc As Integer, TempDest As Integer) As IntPtr
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsCloseProfile(hProfile As IntPtr) As Integer
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsCreateTransform(Input As IntPtr, InputFormat As UInteger, Output As IntPtr, OutputFormat As UInteger, Intent As UInteger, dwFlags As UInteger) As IntPtr
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsCreateProofingTransform(Input As IntPtr, InputFormat As UInteger, Output As IntPtr, OutputFormat As UInteger, Proofing As IntPtr, Intent As UInteger, ProofingIntent As UInteger, dwFlags As UInteger) As IntPtr
        End Function
        ''' <summary>
        ''' Size counts pixels, not bytes; both buffers must hold that many pixels in the formats
        ''' the transform was created with.
        ''' </summary>
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub cmsDoTransform(Transform As IntPtr, InputBuffer As IntPtr, OutputBuffer As IntPtr, Size As UInteger)
        End Sub
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub cmsDeleteTransform(hTransform As IntPtr)
        End Sub
        ''' <summary>
        ''' Fills WhitePoint in place for the given temperature in kelvin and returns zero when it
        ''' cannot.
        ''' </summary>
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsWhitePointFromTemp(ByRef WhitePoint As CMS.cmsCIExyY, TempK As Double) As Integer
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsBuildGamma(ContextID As IntPtr, Gamma As Double) As IntPtr
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub cmsFreeToneCurve(Curve As IntPtr)
        End Sub

        Public Function OpenProfileFromMem(MemPtr As IntPtr, dwSize As UInteger) As IntPtr
            Return cmsOpenProfileFromMem(MemPtr, dwSize)
        End Function

        Public Function Create_sRGBProfile() As IntPtr
            Return cmsCreate_sRGBProfile()
        End Function

        ''' <summary>
        ''' Primaries arrives by value, so the import gets the address of this method's copy and the
        ''' caller's structure stays unchanged, while WhitePoint stays by reference all the way
        ''' through.
        ''' </summary>
        Public Function CreateRGBProfile(ByRef WhitePoint As CMS.cmsCIExyY, ByVal Primaries As CMS.cmsCIExyYTRIPLE, TransferFunction As IntPtr()) As IntPtr
            Return cmsCreateRGBProfile(WhitePoint, Primaries, TransferFunction)
        End Function

        Public Function CreateBCHSWabstractProfile(nLUTPoints As Integer, Bright As Double, Contrast As Double, Hue As Double, Saturation As Double, TempSrc As Integer, TempDest As Integer) As IntPtr
            Return cmsCreateBCHSWabstractProfile(nLUTPoints, Bright, Contrast, Hue, Saturation, TempSrc, TempDest)
        End Function

        Public Function CreateBCHSWabstractProfileTHR(ContextID As IntPtr, nLUTPoints As Integer, Bright As Double, Contrast As Double, Hue As Double, Saturation As Double, TempSrc As Integer, TempDest As Integer) As IntPtr
            Return cmsCreateBCHSWabstractProfileTHR(ContextID, nLUTPoints, Bright, Contrast, Hue, Saturation, TempSrc, TempDest)
        End Function

        Public Function CloseProfile(hProfile As IntPtr) As Boolean
            ' Any nonzero result means the profile was closed without error.
            Return cmsCloseProfile(hProfile) <> 0
        End Function

        ''' <summary>
        ''' The enum arguments widen to their UInteger values, which are the lcms2 bit patterns
        ''' themselves; the result is IntPtr.Zero when the library cannot build the transform.
        ''' </summary>
        Public Function CreateTransform(Input As IntPtr, InputFormat As CMS.CMSEnum.LCMSPixelFormat, Output As IntPtr, OutputFormat As CMS.CMSEnum.LCMSPixelFormat, Intent As CMS.CMSEnum.ICCIntent, dwFlags As CMS.CMSEnum.LCMSdwFlags) As IntPtr
            Return cmsCreateTransform(Input, InputFormat, Output, OutputFormat, Intent, dwFlags)
        End Function

        ''' <summary>
        ''' Proofing is the profile of the device being simulated, with its own intent in
        ''' ProofingIntent.
        ''' </summary>
        Public Function CreateProofingTransform(Input As IntPtr, InputFormat As CMS.CMSEnum.LCMSPixelFormat, Output As IntPtr, OutputFormat As CMS.CMSEnum.LCMSPixelFormat, Proofing As IntPtr, Intent As CMS.CMSEnum.ICCIntent, ProofingIntent As CMS.CMSEnum.ICCIntent, dwFlags As CMS.CMSEnum.LCMSdwFlags) As IntPtr
            Return cmsCreateProofingTransform(Input, InputFormat, Output, OutputFormat, Proofing, Intent, ProofingIntent, dwFlags)
        End Function

        Public Sub DoTransform(Transform As IntPtr, InputBuffer As IntPtr, OutputBuffer As IntPtr, Size As UInteger)
            cmsDoTransform(Transform, InputBuffer, OutputBuffer, Size)
        End Sub

        Public Sub DeleteTransform(hTransform As IntPtr)
            cmsDeleteTransform(hTransform)
        End Sub

        ''' <summary>
        ''' The parameter is passed by reference, so the computed white point is written back into
        ''' the caller's structure.
        ''' </summary>
        Public Function WhitePointFromTemp(ByRef WhitePoint As CMS.cmsCIExyY, TempK As Double) As Boolean
            Return cmsWhitePointFromTemp(WhitePoint, TempK) <> 0
        End Function

        ''' <summary>
        ''' Builds a pure power curve with the given exponent; the handle must later go to
        ''' FreeToneCurve.
        ''' </summary>
        Public Function BuildGammaToneCurve(ContextID As IntPtr, Gamma As Double) As IntPtr
            Return cmsBuildGamma(ContextID, Gamma)
        End Function

        Public Sub FreeToneCurve(Curve As IntPtr)
            cmsFreeToneCurve(Curve)
        End Sub

    End Class

    ''' <summary> The processor a 32-bit process takes (see CMS.SetCMSProcessor). </summary>
    Public Class CMS32 : Inherits CMS_Processor
    End Class

    ''' <summary> The processor a 64-bit process takes (see CMS.SetCMSProcessor). </summary>
    Public Class CMS64 : Inherits CMS_Processor
    End Class

End Namespace
