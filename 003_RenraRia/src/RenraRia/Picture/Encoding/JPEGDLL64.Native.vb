Imports System.Runtime.InteropServices

Namespace RenraRia.Picture.Encoding
    ''' <summary>
    ''' The TurboJPEG calls of the 64-bit wrapper (LP64: unsigned long is 64 bits wide). The library name is the
    ''' one the 32-bit wrapper uses; the program's .config maps it to the system's libturbojpeg.
    ''' </summary>
    Partial Public Class JPEGDLL64
        Private Const TurboJPEG As String = "turbojpeg.dll"

        <DllImport(TurboJPEG, EntryPoint:="tjInitCompress", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function tjInitCompress() As IntPtr
        End Function

        <DllImport(TurboJPEG, EntryPoint:="tjBufSize", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function tjBufSize(ByVal width As Integer, ByVal height As Integer, ByVal jpegSubsamp As TJSamp) As ULong
        End Function

        <DllImport(TurboJPEG, EntryPoint:="tjCompress2", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function tjCompress2(ByVal handle As IntPtr, ByVal srcBuf As IntPtr, ByVal width As Integer, ByVal pitch As Integer, ByVal height As Integer, ByVal pixelFormat As TJPF,
                                            ByVal jpegBuf As IntPtr, ByRef jpegSize As ULong, ByVal jpegSubsamp As TJSamp, ByVal jpegQual As Integer, ByVal flags As Integer) As Integer
        End Function

        <DllImport(TurboJPEG, EntryPoint:="tjDestroy", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function tjDestroy(ByVal handle As IntPtr) As Integer
        End Function

        <DllImport(TurboJPEG, EntryPoint:="tjAlloc", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function tjAlloc(ByVal bytes As Integer) As IntPtr
        End Function

        <DllImport(TurboJPEG, EntryPoint:="tjFree", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub tjFree(ByVal buffer As IntPtr)
        End Sub

        <DllImport(TurboJPEG, EntryPoint:="tjInitDecompress", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function tjInitDecompress() As IntPtr
        End Function

        <DllImport(TurboJPEG, EntryPoint:="tjDecompressHeader2", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function tjDecompressHeader2(ByVal handle As IntPtr, ByVal jpegBuf As Byte(), ByVal jpegSize As ULong,
                                                    <Out()> ByRef width As Integer, <Out()> ByRef height As Integer, <Out()> ByRef jpegSubsamp As TJSamp) As Integer
        End Function

        <DllImport(TurboJPEG, EntryPoint:="tjDecompress2", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function tjDecompress2(ByVal handle As IntPtr, ByVal jpegBuf As Byte(), ByVal jpegSize As ULong, ByVal dstBuf As IntPtr,
                                              ByVal width As Integer, ByVal pitch As Integer, ByVal height As Integer, ByVal pixelFormat As TJPF, ByVal flags As Integer) As Integer
        End Function

        <DllImport(TurboJPEG, EntryPoint:="tjGetErrorStr", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function tjGetErrorStr() As IntPtr
        End Function
    End Class
End Namespace
