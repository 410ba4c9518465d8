' Exposes a built-in Adobe RGB ICC profile as a byte array, created through LittleCMS on first
' access and then cached in a shared field for the rest of the process.
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture
    ''' <summary>
    ''' ICC profiles the program puts into a picture itself. AdobeRGB: the Adobe RGB (1998) primaries, D65 white and a
    ''' 2.2 gamma, built by LittleCMS (a JPEG whose Exif names Adobe RGB but holds no profile gets it).
    ''' </summary>
    Public NotInheritable Class ICCProfile
        Private Const LCMS As String = "lcms2.dll"

        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsBuildGamma(ByVal ContextID As IntPtr, ByVal Gamma As Double) As IntPtr
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsCreateRGBProfile(ByRef WhitePoint As ColorProfile.CMS.cmsCIExyY, ByRef Primaries As ColorProfile.CMS.cmsCIExyYTRIPLE, ByVal TransferFunction As IntPtr()) As IntPtr
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsSaveProfileToMem(ByVal hProfile As IntPtr, ByVal MemPtr As Byte(), ByRef BytesNeeded As UInteger) As Integer
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function cmsCloseProfile(ByVal hProfile As IntPtr) As Integer
        End Function
        <DllImport(LCMS, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub cmsFreeToneCurve(ByVal Curve As IntPtr)
        End Sub

        ''' <summary>
        ''' Stays Nothing until the first successful Get, so an empty cache means "not built yet".
        ''' </summary>
        Private Shared _AdobeRGB As Byte()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property AdobeRGB As Byte()
            Get
                ' Every later call returns this same array instance, so any change a caller makes
                ' to it is seen by all callers.
                If _AdobeRGB Is Nothing Then
                    Dim white As New ColorProfile.CMS.cmsCIExyY With {.x = 0.3127, .y = 0.329, ._Y = 1.0}
                    Dim primaries As ColorProfile.CMS.cmsCIExyYTRIPLE = ColorProfile.CMS.cmsPrimeries.AdobeRGB
                    ' 2.19921875 is 563/256, the nearest value to 2.2 in the ICC 8.8 fixed-point
                    ' gamma format.
                    Dim gamma As IntPtr = cmsBuildGamma(IntPtr.Zero, 2.19921875)
                    ' One tone-curve handle is shared by the red, green and blue channels.
                    Dim h As IntPtr = cmsCreateRGBProfile(white, primaries, New IntPtr() {gamma, gamma, gamma})
                    Try
                        Dim size As UInteger = 0
                        ' Passing Nothing as the buffer makes LittleCMS only write the required
                        ' byte count into size.
                        cmsSaveProfileToMem(h, Nothing, size)
                        Dim data(CInt(size) - 1) As Byte
                        cmsSaveProfileToMem(h, data, size)
                        ' The cache is set only after both save calls return, so an exception
                        ' leaves it Nothing and the next access rebuilds it.
                        _AdobeRGB = data
                    Finally
                        cmsCloseProfile(h)
                        cmsFreeToneCurve(gamma)
                    End Try
                End If
                Return _AdobeRGB
            End Get
        End Property
    End Class
End Namespace
