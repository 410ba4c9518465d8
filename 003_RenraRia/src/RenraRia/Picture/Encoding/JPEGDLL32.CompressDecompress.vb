' Wraps the native JPEG routines inherited from JPEGDLL to encode a GDI+ Bitmap into a byte array
' or a file, and to decode JPEG bytes or a JPEG file back into a 24bpp Bitmap. Each entry point
' runs the same sequence: check the input, enter a thread critical region, create a native
' compressor or decompressor handle, and work on locked bitmap memory. It then frees native
' buffers, unlocks bits and destroys the handle in nested Finally blocks. Failures come back as
' Nothing, with the reason in the ByRef errorMessage, taken from GetErrorStr for native errors or
' from exception text.
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture.Encoding
    Public Class JPEGDLL32
        Inherits JPEGDLL
        ''' <summary>
        ''' Declares no members; the attribute only fixes sequential layout with 2-byte packing for
        ''' marshalling.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=2)>
        Public Class TJTransforms
        End Class
        ''' <summary>
        ''' Shadows the base version and turns the native error pointer into a managed string, or
        ''' Nothing when the library returns a null pointer.
        ''' </summary>
        Public Shared Shadows Function GetErrorStr() As String
            Dim errorStrPtr = tjGetErrorStr()
            If errorStrPtr = IntPtr.Zero Then
                Return Nothing
            Else
                ' A fixed 200-byte window is copied, so any message longer than that is cut at 200
                ' bytes.
                Dim sourceBuffer(199) As Byte
                Marshal.Copy(errorStrPtr, sourceBuffer, 0, 200)
                ' Bytes are decoded with the system default code page, and everything from the
                ' first NUL on is dropped; for example, bytes "bad\0" followed by leftovers give
                ' "bad".
                Dim resultStr = System.Text.Encoding.Default.GetString(sourceBuffer)
                Dim term = resultStr.IndexOf(ChrW(0))
                If term > -1 Then
                    resultStr = resultStr.Substring(0, term)
                End If
                Return resultStr
            End If
        End Function
        ''' <summary>
        ''' Encodes the bitmap into a native buffer and copies it into a managed array, returning
        ''' Nothing on any failure with errorMessage filled where a reason is known.
        ''' </summary>
        Public Overrides Function Compress(bmp As System.Drawing.Bitmap, quality As Integer, Optional subSampling As RenraRia.Picture.Encoding.JPEGDLL.TJSamp = RenraRia.Picture.Encoding.JPEGDLL.TJSamp.SubSampling_444, Optional ByRef errorMessage As String = "") As Byte()
            If bmp Is Nothing Then
                errorMessage = My.Application.Translate.GetTranslation("NothingToCompress")
                Return Nothing
            End If
            Dim jpegComp As IntPtr
            Try
                ' Paired with EndCriticalRegion in the outer Finally, so every exit path after
                ' this point leaves the region.
                Threading.Thread.BeginCriticalRegion()
                jpegComp = tjInitCompress()
                If jpegComp = IntPtr.Zero Then
                    errorMessage = GetErrorStr()
                    Return Nothing
                Else
                    Dim bmpData As Imaging.BitmapData = Nothing
                    ' The buffer is never smaller than 620000 bytes; if tjBufSize reports 90000
                    ' for a small image, 620000 is allocated and later copied out in full.
                    Dim outBufSize As UInteger = Math.Max(tjBufSize(bmp.Width, bmp.Height, subSampling), 620000UI)
                    Dim jpegBuf, outBuf As IntPtr
                    Try
                        jpegBuf = tjAlloc(outBufSize)
                        If jpegBuf = IntPtr.Zero Then
                            errorMessage = My.Application.Translate.GetTranslation("JPEGMemoryAllocationFailed")
                            Return Nothing
                        Else
                            ' 32bpp layouts are passed as BGRX so the native side skips the fourth
                            ' byte, and 24bpp is passed as BGR, which matches GDI+'s byte order in
                            ' memory. Any other pixel format returns Nothing without setting
                            ' errorMessage.
                            Dim fmt As JPEGDLL.TJPF = JPEGDLL.TJPF.BGR
                            Select Case bmp.PixelFormat
                                Case Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppPArgb, _
                                Imaging.PixelFormat.Format32bppRgb, Imaging.PixelFormat.Canonical
                                    fmt = JPEGDLL.TJPF.BGRX
                                Case Imaging.PixelFormat.Format24bppRgb
                                    fmt = JPEGDLL.TJPF.BGR
                                Case Else
                                    Return Nothing
                            End Select
                            Dim bmpRect As New Rectangle(Point.Empty, bmp.Size)
                            ' Locked in the bitmap's own format so Scan0 and Stride describe
                            ' exactly the layout that fmt announces to the encoder.
                            bmpData = bmp.LockBits(bmpRect, Imaging.ImageLockMode.[ReadOnly], bmp.PixelFormat)
                            ' A result of -1 is the native failure signal; any other value is
                            ' treated as success.
                            Dim ret As Integer = tjCompress2(jpegComp, bmpData.Scan0, bmp.Width, bmpData.Stride, bmp.Height, fmt, jpegBuf, outBufSize, subSampling, quality, Flags)
                            If ret = -1 Then
                                errorMessage = GetErrorStr()
                                Return Nothing
                            End If
                            Dim destBuffer(CInt(outBufSize) - 1) As Byte
                            ' Reads a pointer stored at the start of jpegBuf and copies outBufSize
                            ' bytes from the address it holds, so the array length is always
                            ' outBufSize.
                            outBuf = Marshal.ReadIntPtr(jpegBuf)
                            Marshal.Copy(outBuf, destBuffer, 0, CInt(outBufSize))
                            Return destBuffer
                        End If
                    Finally
                        ' Runs before the outer Finally, so the buffer is freed and the bits
                        ' unlocked before the compressor handle is destroyed.
                        If jpegBuf <> IntPtr.Zero Then
                            tjFree(jpegBuf)
                        End If
                        If bmpData IsNot Nothing Then bmp.UnlockBits(bmpData)
                    End Try
                End If
            Catch ex As Exception
                errorMessage = ex.Message
                Return Nothing
            Finally
                If jpegComp <> IntPtr.Zero Then
                    tjDestroy(jpegComp)
                End If
                Threading.Thread.EndCriticalRegion()
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Same encoding path as the array overload, but it streams the result to fileName; the
        ''' Return Nothing branches yield False in this Boolean function.
        ''' </summary>
        Public Overrides Function Compress(bmp As System.Drawing.Bitmap, fileName As String, quality As Integer, Optional subSampling As RenraRia.Picture.Encoding.JPEGDLL.TJSamp = RenraRia.Picture.Encoding.JPEGDLL.TJSamp.SubSampling_444, Optional ByRef errorMessage As String = "") As Boolean
            If bmp Is Nothing Then
                errorMessage = My.Application.Translate.GetTranslation("NothingToCompress")
                Return Nothing
            End If
            Dim jpegComp As IntPtr
            Try
                Threading.Thread.BeginCriticalRegion()
                jpegComp = tjInitCompress()
                If jpegComp = IntPtr.Zero Then
                    errorMessage = GetErrorStr()
                    Return Nothing
                Else
                    Dim bmpData As Imaging.BitmapData = Nothing
                    Dim outBufSize As UInteger = Math.Max(tjBufSize(bmp.Width, bmp.Height, subSampling), 620000UI)
                    Dim dcd As Boolean = False
                    Dim jpegBuf, outBuf As IntPtr
                    Try
                        jpegBuf = tjAlloc(outBufSize)
                        If jpegBuf = IntPtr.Zero Then
                            errorMessage = My.Application.Translate.GetTranslation("JPEGMemoryAllocationFailed")
                            Return Nothing
                        Else
                            Dim fmt As JPEGDLL.TJPF = JPEGDLL.TJPF.BGR
                            Select Case bmp.PixelFormat
                                Case Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppPArgb, _
                                Imaging.PixelFormat.Format32bppRgb, Imaging.PixelFormat.Canonical
                                    fmt = JPEGDLL.TJPF.BGRX
                                Case Imaging.PixelFormat.Format24bppRgb
                                    fmt = JPEGDLL.TJPF.BGR
                                Case Else : Return Nothing
                            End Select
                            Dim bmpRect As New Rectangle(Point.Empty, bmp.Size)
                            bmpData = bmp.LockBits(bmpRect, Imaging.ImageLockMode.[ReadOnly], bmp.PixelFormat)
                            Dim ret As Integer = tjCompress2(jpegComp, bmpData.Scan0, bmp.Width, bmpData.Stride, bmp.Height, fmt, jpegBuf, outBufSize, subSampling, quality, Flags)
                            If ret = -1 Then
                                errorMessage = GetErrorStr()
                                Return Nothing
                            End If
                            'Save data to destination file
                            Using srcStream As New IO.FileStream(fileName, IO.FileMode.Create)
                                Try
                                    ' Copies out in 4096-byte chunks; with outBufSize 620000 there
                                    ' are 151 full chunks (618496 bytes), and then a final chunk
                                    ' of 1504 bytes ends the loop because nRemaining is below
                                    ' 4096.
                                    Dim srcBuffer((4095)) As Byte, chunkSize As Integer = 4096, nRemaining As Integer = CInt(outBufSize), csize As Integer
                                    outBuf = Marshal.ReadIntPtr(jpegBuf)
                                    Do
                                        csize = Math.Min(nRemaining, chunkSize)
                                        Marshal.Copy(outBuf, srcBuffer, 0, csize)
                                        srcStream.Write(srcBuffer, 0, csize)
                                        ' When the size is an exact multiple of 4096, nRemaining
                                        ' reaches 0 and the next pass copies and writes zero bytes
                                        ' before exiting.
                                        If nRemaining < 4096 Then Exit Do
                                        nRemaining -= 4096
                                        outBuf += 4096
                                    Loop Until csize = 0
                                Finally
                                    ' The stream is flushed and closed even if a copy or write
                                    ' throws; the exception then reaches the outer Catch as
                                    ' errorMessage.
                                    srcStream.Flush()
                                    srcStream.Close()
                                End Try
                            End Using
                            Return True
                        End If
                    Finally
                        If jpegBuf <> IntPtr.Zero Then
                            tjFree(jpegBuf)
                        End If
                        If bmpData IsNot Nothing Then bmp.UnlockBits(bmpData)
                        ' Disposes the caller's bitmap only if dcd is True.
                        If dcd Then bmp.Dispose()
                    End Try
                End If
            Catch ex As Exception
                errorMessage = ex.Message
                Return Nothing
            Finally
                If jpegComp <> IntPtr.Zero Then
                    tjDestroy(jpegComp)
                End If
                Threading.Thread.EndCriticalRegion()
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Reads the JPEG header first to learn the size and subsampling, then decodes into a new
        ''' 24bpp bitmap that the caller owns.
        ''' </summary>
        Public Overrides Function DeCompress(data() As Byte, Optional ByRef Width As Integer = 0, Optional ByRef Height As Integer = 0, Optional ByRef subSampling As RenraRia.Picture.Encoding.JPEGDLL.TJSamp = RenraRia.Picture.Encoding.JPEGDLL.TJSamp.SubSampling_444, Optional ByRef errorMessage As String = "") As System.Drawing.Bitmap
            If data Is Nothing Then
                errorMessage = My.Application.Translate.GetTranslation("NothingToDeCompress")
                Return Nothing
            End If
            Dim haserror As Boolean
            Dim jpegDec As IntPtr
            Try
                Threading.Thread.BeginCriticalRegion()
                jpegDec = tjInitDecompress()
                If jpegDec = IntPtr.Zero Then
                    errorMessage = GetErrorStr()
                    Return Nothing
                Else
                    ' Width, Height and subSampling are ByRef, so the caller sees the header
                    ' values even when the later decode fails.
                    Dim Res As Integer = tjDecompressHeader2(jpegDec, data, CUInt(data.Length), Width, Height, subSampling)
                    If Res = -1 Then
                        errorMessage = GetErrorStr()
                        Return Nothing
                    Else
                        ' There is no outer Catch, so an exception here, for example from a zero
                        ' width, propagates to the caller after the handle is destroyed.
                        Dim Bmp As New Bitmap(Width, Height, Imaging.PixelFormat.Format24bppRgb)
                        Dim bmpdata As Imaging.BitmapData = Nothing
                        Try
                            bmpdata = Bmp.LockBits(New Rectangle(0, 0, Width, Height), Imaging.ImageLockMode.ReadWrite, Bmp.PixelFormat)
                            ' BGR output fits Format24bppRgb, and passing the locked Stride lets
                            ' the decoder honour GDI+ row padding.
                            If tjDecompress2(jpegDec, data, CUInt(data.Length), bmpdata.Scan0, Width, bmpdata.Stride, Height, JPEGDLL.TJPF.BGR, Flags) = -1 Then
                                errorMessage = GetErrorStr()
                                Return Nothing
                            End If
                        Catch ex As Exception
                            errorMessage = ex.Message
                            haserror = True
                        Finally
                            ' Errors from unlocking or disposing are swallowed so that they cannot
                            ' replace the error already recorded.
                            Try
                                If Bmp IsNot Nothing Then Bmp.UnlockBits(bmpdata)
                                If haserror Then If Bmp IsNot Nothing Then Bmp.Dispose()
                            Catch
                            End Try
                        End Try
                        If Not haserror Then Return Bmp
                    End If
                End If
            Finally
                If jpegDec <> IntPtr.Zero Then
                    tjDestroy(jpegDec)
                End If
                Threading.Thread.EndCriticalRegion()
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' File version of DeCompress: it reads the whole file into memory and then follows the
        ''' same header-then-decode path as the byte-array overload.
        ''' </summary>
        Public Overrides Function DeCompress(fileName As String, Optional ByRef Width As Integer = 0, Optional ByRef Height As Integer = 0, Optional ByRef subSampling As RenraRia.Picture.Encoding.JPEGDLL.TJSamp = RenraRia.Picture.Encoding.JPEGDLL.TJSamp.SubSampling_444, Optional ByRef errorMessage As String = "") As System.Drawing.Bitmap
            ' Empty or whitespace-only names are rejected before any file access.
            If String.IsNullOrWhiteSpace(fileName) Then
                errorMessage = My.Application.Translate.GetTranslation("NothingToDeCompress")
                Return Nothing
            End If
            Dim data() As Byte = Nothing
            Try
                ' Read failures such as a missing file or denied access are returned as
                ' errorMessage rather than thrown.
                data = IO.File.ReadAllBytes(fileName)
            Catch ex As Exception
                errorMessage = ex.Message
                Return Nothing
            End Try
            Dim haserror As Boolean
            Dim jpegDec As IntPtr
            Try
                Threading.Thread.BeginCriticalRegion()
                jpegDec = tjInitDecompress()
                If jpegDec = IntPtr.Zero Then
                    errorMessage = GetErrorStr()
                    Return Nothing
                Else
                    Dim Res As Integer = tjDecompressHeader2(jpegDec, data, CUInt(data.Length), Width, Height, subSampling)
                    If Res = -1 Then
                        errorMessage = GetErrorStr()
                        Return Nothing
                    Else
                        ' As in the byte version, exceptions from the header call or this
                        ' constructor are not caught here and reach the caller.
                        Dim Bmp As New Bitmap(Width, Height, Imaging.PixelFormat.Format24bppRgb)
                        Dim bmpdata As Imaging.BitmapData = Nothing
                        Try
                            bmpdata = Bmp.LockBits(New Rectangle(0, 0, Width, Height), Imaging.ImageLockMode.ReadWrite, Bmp.PixelFormat)
                            If tjDecompress2(jpegDec, data, CUInt(data.Length), bmpdata.Scan0, Width, bmpdata.Stride, Height, JPEGDLL.TJPF.BGR, Flags) = -1 Then
                                errorMessage = GetErrorStr()
                                Return Nothing
                            End If
                        Catch ex As Exception
                            errorMessage = ex.Message
                            haserror = True
                        Finally
                            Try
                                If Bmp IsNot Nothing Then Bmp.UnlockBits(bmpdata)
                                If haserror Then If Bmp IsNot Nothing Then Bmp.Dispose()
                            Catch
                            End Try
                        End Try
                        ' The bitmap is returned only when no exception was recorded; every other
                        ' path falls through to Nothing.
                        If Not haserror Then Return Bmp
                    End If
                End If
            Finally
                If jpegDec <> IntPtr.Zero Then
                    tjDestroy(jpegDec)
                End If
                Threading.Thread.EndCriticalRegion()
            End Try
            Return Nothing
        End Function
    End Class
End Namespace
