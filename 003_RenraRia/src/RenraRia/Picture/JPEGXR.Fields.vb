Imports System.Runtime.InteropServices

Namespace RenraRia.Picture
    Partial Public Class JPEGXR
        ''' <summary>True once the object holds a JPEG XR picture.</summary>
        Protected _Init As Boolean = False

        ''' <summary>Frees the GDI bitmap handle a System.Drawing bitmap gave for WPF.</summary>
        <DllImport("gdi32.dll")>
        Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
        End Function
    End Class
End Namespace
