' Wraps the 32-bit turbojpeg native library to turn GDI+ bitmaps and WPF bitmap sources into JPEG
' bytes or files, and JPEG bytes or files back into 24-bit images. Every public method follows the
' same order: create a native compressor or decompressor handle, then either allocate a native
' output buffer or read the JPEG header for dimensions, lock the image's pixel memory, call the
' native routine with a matching pixel layout, copy the result out, and release buffer, lock and
' handle in Finally blocks. Failures come back as Nothing or False, with the ByRef s string filled
' from the library's last error text or a caught exception message. No state is kept between calls
' except the Flags value passed to every native call.
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace RenraRia.Picture.Encoding

    ''' <summary>
    ''' Native entry points are redeclared with Shadows, so calls made inside this class bind to
    ''' these 32-bit declarations rather than to same-named base members.
    ''' </summary>
    Public Class JPEGDLL32
        Inherits JPEGDLL

#Region "32Bit DLLImport"
        ''' <summary>
        ''' Returns a compressor handle, or zero on failure; every Compress overload frees it with
        ''' tjDestroy in its outer Finally.
        ''' </summary>
        <DllImport("turbojpeg.dll", EntryPoint:="tjInitCompress", CallingConvention:=CallingConvention.StdCall)>
        Public Shared Shadows Function tjInitCompress() As IntPtr
        End Function

        ''' <summary>
        ''' Gives the worst-case JPEG size for the dimensions and subsampling; callers raise it to a
        ''' fixed floor before allocating.
        ''' </summary>
        <DllImport("turbojpeg.dll", EntryPoint:="tjBufSize", CallingConvention:=CallingConvention.StdCall)>
        Public Shared Shadows Function tjBufSize(ByVal width As Integer, ByVal height As Integer, ByVal jpegSubsamp As TJSamp) As UInteger
        End Function

        ''' <summary>
        ''' jpegSize is read as the capacity of jpegBuf and overwritten with the compressed length,
        ''' so after the call the callers' j holds the number of JPEG bytes to copy out.
        ''' </summary>
        <DllImport("turbojpeg.dll", EntryPoint:="tjCompress2", CallingConvention:=CallingConvention.StdCall)>
        Public Shared Shadows Function tjCompress2(ByVal hTurboJpegInstance As IntPtr, ByVal srcBuf As IntPtr, ByVal width As Integer, ByVal pitch As Integer, ByVal height As Integer, ByVal pixelFormat As TJPF, ByVal jpegBuf As IntPtr,
                                                   <Out()> ByRef jpegSize As UInteger, ByVal jpegSubsamp As TJSamp, ByVal jpegQual As Integer, ByVal flags As Integer) As Integer
        End Function

        <DllImport("turbojpeg.dll", EntryPoint:="tjDestroy", CallingConvention:=CallingConvention.StdCall)>
        Public Shared Shadows Function tjDestroy(ByVal hTurboJpegInstance As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Memory from tjAlloc must be released with tjFree, which each Compress does in its inner
        ''' Finally.
        ''' </summary>
        <DllImport("turbojpeg.dll", EntryPoint:="tjAlloc", CallingConvention:=CallingConvention.StdCall)>
        Public Shared Shadows Function tjAlloc(ByVal bytes As UInteger) As IntPtr
        End Function

        <DllImport("turbojpeg.dll", EntryPoint:="tjFree", CallingConvention:=CallingConvention.StdCall)>
        Public Shared Shadows Sub tjFree(ByVal buffer As IntPtr)
        End Sub

        ''' <summary>
        ''' Returns a decompressor handle, or zero on failure; each DeCompress variant destroys it
        ''' in its outer Finally.
        ''' </summary>
        <DllImport("turbojpeg.dll", EntryPoint:="tjInitDecompress", CallingConvention:=CallingConvention.StdCall)>
        Public Shared Shadows Function tjInitDecompress() As IntPtr
        End Function

        ''' <summary>
        ''' Reads only the header, filling width, height and subsampling without decoding pixels;
        ''' the DeCompress methods use it to size the target image.
        ''' </summary>
        <DllImport("turbojpeg.dll", EntryPoint:="tjDecompressHeader2", CallingConvention:=CallingConvention.StdCall)>
        Public Shared Shadows Function tjDecompressHeader2(ByVal hTurboJpegInstance As IntPtr, ByVal jpegBuf As Byte(), ByVal jpegSize As UInteger, <Out()> ByRef width As Integer, <Out()> ByRef height As Integer, <Out()> ByRef jpegSubsamp As TJSamp) As Integer
        End Function

        ''' <summary>
        ''' Decodes into dstBuf, where pitch is the byte length of one destination row, so padded
        ''' rows can be written directly.
        ''' </summary>
        <DllImport("turbojpeg.dll", EntryPoint:="tjDecompress2", CallingConvention:=CallingConvention.StdCall)>
        Public Shared Shadows Function tjDecompress2(ByVal hTurboJpegInstance As IntPtr, ByVal jpegBuf As Byte(), ByVal jpegSize As UInteger, ByVal dstBuf As IntPtr, ByVal desiredWidth As Integer, ByVal pitch As Integer, ByVal desiredHeight As Integer, ByVal pixelFormat As TJPF, ByVal flags As Integer) As Integer
        End Function

        ''' <summary>
        ''' With no EntryPoint given, the bound native name is the method name "error"; it returns a
        ''' pointer to NUL-terminated message text.
        ''' </summary>
        <DllImport("turbojpeg.dll")>
        Public Shared Shadows Function [error]() As IntPtr
        End Function
#End Region

        ''' <summary>
        ''' Turns the library's last error into a managed string, or Nothing when there is no
        ''' message pointer.
        ''' </summary>
        Public Shared Function GetErrorStr() As String
            Dim er As IntPtr = [error]()
            If er = IntPtr.Zero Then Return Nothing

            Dim b(199) As Byte
            ' Always copies a fixed 200 bytes, so only messages shorter than that keep their
            ' terminator inside the copy.
            Marshal.Copy(er, b, 0, 200)
            ' Bytes are decoded with the system default ANSI code page before the terminator is
            ' searched.
            Dim s As String = System.Text.Encoding.Default.GetString(b)
            Dim loc As Integer = s.IndexOf(Chr(0))
            ' The loop body runs at most once: with a NUL at index 5 the string is cut to 5
            ' characters; with no NUL, loc is -1, the loop is skipped and all 200 decoded
            ' characters are returned.
            For i As Integer = loc To 0 Step -1
                s = s.Substring(0, loc)
                Exit For
            Next

            Return s
        End Function

        ''' <summary>
        ''' Compresses a GDI+ bitmap to an in-memory JPEG at quality Q; on failure returns Nothing
        ''' and puts the reason in s.
        ''' </summary>
        Public Overrides Function Compress(ByVal Bmp As Bitmap, ByVal Q As Integer, Optional ByVal Ss As TJSamp = TJSamp.SubSampling_444, Optional ByRef s As String = "") As Byte()
            If Bmp Is Nothing Then
                s = ("")
                Return Nothing
            End If

            Dim h As IntPtr
            Dim b As IntPtr

            Try
                ' Marks the native work as a critical region so the host treats an abort or
                ' unhandled exception here as a risk to the whole application domain; the matching
                ' EndCriticalRegion is in the outer Finally.
                Thread.BeginCriticalRegion()
                h = tjInitCompress()
                If h = IntPtr.Zero Then
                    s = GetErrorStr()
                    Return Nothing
                End If

                Dim bmd As Imaging.BitmapData = Nothing
                ' The capacity is never below 620000 bytes; for a small image where tjBufSize
                ' reports less, 620000 is allocated anyway.
                Dim j As UInteger = Math.Max(tjBufSize(Bmp.Width, Bmp.Height, Ss), 620000UI)

                Try
                    b = tjAlloc(j)
                    If b = IntPtr.Zero Then
                        s = ("")
                        Return Nothing
                    End If
                    Dim Pf As TJPF = TJPF.BGR
                    ' Only 32-bit layouts, read as BGRX with the fourth byte ignored, and 24-bit
                    ' layouts, read as BGR, are accepted, each list including one raw numeric
                    ' format value; any other format returns Nothing and leaves s as the caller
                    ' passed it.
                    Select Case Bmp.PixelFormat 'BgraFormatEnforcement
                        Case Imaging.PixelFormat.Canonical, Imaging.PixelFormat.Format32bppPArgb, Imaging.PixelFormat.Format32bppRgb, 2498570
                            Pf = TJPF.BGRX
                        Case Imaging.PixelFormat.Format24bppRgb, 137224 'BgrFormatEnforcement
                            Pf = TJPF.BGR
                        Case Else 'NO PIXELFORMAT ENFORCEMENT!!
                            Return Nothing
                    End Select
                    ' Locking with the bitmap's own format avoids a conversion, so Scan0 points at
                    ' the real pixels and Stride includes any row padding passed to turbojpeg as
                    ' the pitch.
                    bmd = Bmp.LockBits(New Rectangle(Point.Empty, Bmp.Size), Imaging.ImageLockMode.ReadOnly, Bmp.PixelFormat)
                    Dim tjrslt As Integer = tjCompress2(h, bmd.Scan0, Bmp.Width, bmd.Stride, Bmp.Height, Pf, b, j, Ss, Q, Flags)
                    If tjrslt = -1 Then
                        s = GetErrorStr()
                        Return Nothing
                    Else
                        Dim buf(CInt(j)) As Byte
                        Marshal.Copy(Marshal.ReadIntPtr(b), buf, 0, buf.Length - 1)
                        Return buf
                    End If

                Finally
                    ' Runs on every exit, including the early Returns, releasing the native buffer
                    ' before the bitmap lock.
                    If b <> IntPtr.Zero Then tjFree(b)
                    If bmd IsNot Nothing Then Bmp.UnlockBits(bmd)
                End Try
            Catch ex As Exception
                s = ex.Message
            Finally
                ' The handle is destroyed last, after the inner Finally has freed the buffer, even
                ' when an exception was caught.
                If h <> IntPtr.Zero Then tjDestroy(h)
                Thread.EndCriticalRegion()
            End Try

            ' Reached only after the Catch has stored an exception message in s.
            Return Nothing
        End Function

        ''' <summary>
        ''' Compresses a WPF bitmap source; unlike the GDI+ version it converts unsupported formats
        ''' instead of rejecting them, and also accepts CMYK.
        ''' </summary>
        Public Overrides Function Compress(ByVal bmSrc As Windows.Media.Imaging.BitmapSource, ByVal Q As Integer, Optional ByVal Ss As TJSamp = TJSamp.SubSampling_444, Optional ByRef s As String = "") As Byte()
            If bmSrc Is Nothing Then
                s = ("")
                Return Nothing
            End If

            Dim h As IntPtr
            Dim b As IntPtr

            Try
                Thread.BeginCriticalRegion()
                h = tjInitCompress()
                If h = IntPtr.Zero Then
                    s = GetErrorStr()
                    Return Nothing
                End If

                ' The capacity floor here is 1200000 bytes rather than the 620000 used for GDI+
                ' bitmaps.
                Dim j As UInteger = Math.Max(tjBufSize(bmSrc.PixelWidth, bmSrc.PixelHeight, Ss), 1200000UI)
                Try
                    b = tjAlloc(j)
                    If b = IntPtr.Zero Then
                        s = ("")
                        Return Nothing
                    End If
                    Dim Pf As TJPF = TJPF.BGR
                    ' Bgr32, Bgra32 and Pbgra32 map to BGRX, Bgr24 to BGR and Cmyk32 to CMYK;
                    ' anything else is converted to Bgr24 and compressed as BGR.
                    Select Case bmSrc.Format
                        Case Windows.Media.PixelFormats.Bgr32, Windows.Media.PixelFormats.Bgra32, Windows.Media.PixelFormats.Pbgra32
                            Pf = TJPF.BGRX
                        Case Windows.Media.PixelFormats.Bgr24
                            Pf = TJPF.BGR
                        Case Windows.Media.PixelFormats.Cmyk32
                            Pf = TJPF.CMYK
                        Case Else
                            Dim bmConv As New Windows.Media.Imaging.FormatConvertedBitmap(bmSrc, Windows.Media.PixelFormats.Bgr24, Nothing, 0D)
                            Pf = TJPF.BGR
                            If bmSrc Is Nothing Then
                                Return Nothing
                            Else
                                bmSrc = bmConv
                            End If
                    End Select

                    ' Building a WriteableBitmap from the source gives a native back buffer whose
                    ' pointer and stride can be handed to turbojpeg.
                    Dim wbmp As New Windows.Media.Imaging.WriteableBitmap(bmSrc)

                    Try
                        ' BackBuffer may only be read between Lock and Unlock, so the native call
                        ' sits inside this Try.
                        wbmp.Lock()
                        Dim tjrslt As Integer = tjCompress2(h, wbmp.BackBuffer, bmSrc.PixelWidth, wbmp.BackBufferStride, bmSrc.PixelHeight, Pf, b, j, Ss, Q, Flags)
                        If tjrslt = -1 Then
                            s = GetErrorStr()
                            Return Nothing
                        End If
                    Finally
                        ' Release the back buffer and make it available for display.
                        wbmp.Unlock()
                    End Try

                    ' The copy happens after Unlock because it reads only the native JPEG buffer,
                    ' not the bitmap.
                    Dim buf(CInt(j)) As Byte
                    Marshal.Copy(Marshal.ReadIntPtr(b), buf, 0, buf.Length - 1)
                    Return buf

                Finally
                    If b <> IntPtr.Zero Then tjFree(b)
                End Try
            Catch ex As Exception
                s = ex.Message
            Finally
                If h <> IntPtr.Zero Then tjDestroy(h)
                Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Compresses a GDI+ bitmap with the same format rules as the byte-array overload, then
        ''' writes the JPEG to FilePath; returns True only when the file write completes.
        ''' </summary>
        Public Overrides Function Compress(ByVal Bmp As Bitmap, ByVal FilePath As String, ByVal Q As Integer, Optional ByVal Ss As TJSamp = TJSamp.SubSampling_444, Optional ByRef s As String = "") As Boolean
            If Bmp Is Nothing Then
                s = ("")
                Return False
            End If

            Dim h As IntPtr
            Dim b As IntPtr

            Try
                Thread.BeginCriticalRegion()
                h = tjInitCompress()
                If h = IntPtr.Zero Then
                    s = GetErrorStr()
                    Return False
                End If

                Dim bmd As Imaging.BitmapData = Nothing
                ' Same 620000-byte floor as the in-memory GDI+ overload.
                Dim j As UInteger = Math.Max(tjBufSize(Bmp.Width, Bmp.Height, Ss), 620000UI) 'JPEG Buffer Size (BGR).
                Dim sn As Boolean = False

                Try
                    b = tjAlloc(j)
                    If b = IntPtr.Zero Then
                        s = ("")
                        Return False
                    End If
                    Dim Pf As TJPF = TJPF.BGR
                    Select Case Bmp.PixelFormat 'BgraFormatEnforcement
                        Case Imaging.PixelFormat.Canonical, Imaging.PixelFormat.Format32bppPArgb, Imaging.PixelFormat.Format32bppRgb, 2498570
                            Pf = TJPF.BGRX
                        Case Imaging.PixelFormat.Format24bppRgb, 137224 'BgrFormatEnforcement
                            Pf = TJPF.BGR
                        Case Else 'NO PIXELFORMAT ENFORCEMENT!!
                            Return False
                    End Select
                    bmd = Bmp.LockBits(New Rectangle(Point.Empty, Bmp.Size), Imaging.ImageLockMode.ReadOnly, Bmp.PixelFormat)
                    Dim tjrslt As Integer = tjCompress2(h, bmd.Scan0, Bmp.Width, bmd.Stride, Bmp.Height, Pf, b, j, Ss, Q, Flags)
                    If tjrslt = -1 Then
                        s = GetErrorStr()
                        Return Nothing
                    End If
                    ' FileMode.Create makes a new file or truncates an existing one at FilePath.
                    Using fs As New IO.FileStream(FilePath, IO.FileMode.Create)
                        Try
                            ' The JPEG is streamed in 4096-byte chunks: for 10000 bytes the writes
                            ' are 4096, 4096 and 1808, and the loop exits when fewer than 4096
                            ' bytes remained before the last write.
                            Dim buf(4096 - 1) As Byte  'Write the data.
                            Const bufSize As Integer = 4096
                            Dim toRead As Integer = CInt(j) 'Write this much data.
                            Dim ptr As IntPtr = Marshal.ReadIntPtr(b) 'Locate pointer.
                            While True
                                Dim toWrite As Integer = CInt(Math.Min(toRead, bufSize))
                                Marshal.Copy(ptr, buf, 0, toWrite)
                                fs.Write(buf, 0, toWrite)
                                If toRead >= 4096 Then
                                    toRead -= 4096
                                    ptr += 4096
                                Else
                                    Exit While
                                End If
                                ' With a length that is an exact multiple of 4096, such as 8192,
                                ' the final pass copies and writes zero bytes before leaving.
                                If toWrite = 0 Then Exit While
                            End While
                        Finally
                            ' Flush and Close run even if a write throws; the exception then
                            ' reaches the outer Catch and the method returns False.
                            fs.Flush()
                            fs.Close()
                        End Try
                    End Using
                    Return True
                Finally
                    If b <> IntPtr.Zero Then tjFree(b)
                    If bmd IsNot Nothing Then Bmp.UnlockBits(bmd)
                    If sn Then Bmp.Dispose()
                End Try
            Catch ex As Exception
                s = ex.Message
            Finally
                If h <> IntPtr.Zero Then tjDestroy(h)
                Thread.EndCriticalRegion()
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Decodes JPEG bytes into a new 24-bit GDI+ bitmap, returning the image size and
        ''' subsampling through the ByRef Width, Height and Ss arguments.
        ''' </summary>
        Public Overrides Function DeCompress(ByVal buf() As Byte, Optional ByRef Width As Integer = Nothing, Optional ByRef Height As Integer = Nothing, Optional ByRef Ss As TJSamp = TJSamp.SubSampling_444, Optional ByRef s As String = "") As System.Drawing.Bitmap
            If buf Is Nothing Then
                s = ("")
                Return Nothing
            End If

            Dim errd As Boolean
            Dim h As IntPtr

            Try
                Thread.BeginCriticalRegion()
                h = tjInitDecompress()
                If h = IntPtr.Zero Then
                    s = GetErrorStr()
                    Return Nothing
                End If

                ' The header pass overwrites the caller's Width, Height and Ss, so those values
                ' are set even if pixel decoding later fails.
                Dim jerrstr As Integer = tjDecompressHeader2(h, buf, buf.Length, Width, Height, Ss)
                Select Case jerrstr
                    Case -1
                        s = GetErrorStr()
                        Return Nothing
                End Select

                ' Format24bppRgb stores bytes in blue, green, red order, which is why TJPF.BGR is
                ' requested below.
                Dim TempBmp As New Bitmap(Width, Height, Imaging.PixelFormat.Format24bppRgb)
                Dim bmd As Imaging.BitmapData = Nothing
                Try
                    bmd = TempBmp.LockBits(New Rectangle(0, 0, Width, Height), Imaging.ImageLockMode.ReadWrite, TempBmp.PixelFormat)
                    ' Passing the header's own width and height asks for a full-size decode, and
                    ' the locked stride lets rows land on GDI+'s padded boundaries.
                    Dim jerr As Integer = tjDecompress2(h, buf, buf.Length, bmd.Scan0, Width, bmd.Stride, Height, TJPF.BGR, Flags)
                    Select Case jerr
                        Case -1
                            s = GetErrorStr()
                            Return Nothing
                    End Select
                Catch ex As Exception
                    s = ex.Message
                    errd = True
                Finally
                    ' If LockBits threw, bmd is still Nothing and UnlockBits fails; the empty
                    ' Catch keeps that from hiding the original error.
                    Try
                        If TempBmp IsNot Nothing Then TempBmp.UnlockBits(bmd)
                        If errd AndAlso TempBmp IsNot Nothing Then TempBmp.Dispose()
                    Catch
                    End Try
                End Try
                If errd = True Then Return Nothing

                Return TempBmp
            Finally
                ' This outer Try has no Catch, so exceptions from the header call or from
                ' constructing the bitmap propagate to the caller after the handle is destroyed.
                If h <> IntPtr.Zero Then tjDestroy(h)
                Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Reads the whole file at ImgLoc and decodes it exactly as the byte-array overload does.
        ''' </summary>
        Public Overrides Function DeCompress(ByVal ImgLoc As String, Optional ByRef Width As Integer = Nothing, Optional ByRef Height As Integer = Nothing, Optional ByRef Ss As TJSamp = TJSamp.SubSampling_444, Optional ByRef s As String = "") As System.Drawing.Bitmap
            If String.IsNullOrWhiteSpace(ImgLoc) Then
                s = ("")
                Return Nothing
            End If

            Dim errd As Boolean
            Dim buf() As Byte = Nothing
            Try
                ' A read failure, such as a missing file, is reported through s before any native
                ' handle is created.
                buf = IO.File.ReadAllBytes(ImgLoc)
            Catch ex As Exception
                s = ex.Message
                Return Nothing
            End Try

            Dim h As IntPtr

            Try
                Thread.BeginCriticalRegion()
                h = tjInitDecompress()
                If h = IntPtr.Zero Then
                    s = GetErrorStr()
                    Return Nothing
                End If

                Dim jerrstr As Integer = tjDecompressHeader2(h, buf, buf.Length, Width, Height, Ss)
                Select Case jerrstr
                    Case -1
                        s = GetErrorStr()
                        Return Nothing
                End Select

                ' Same 24-bit BGR target as the byte-array overload.
                Dim TempBmp As New Bitmap(Width, Height, Imaging.PixelFormat.Format24bppRgb)
                Dim bmd As Imaging.BitmapData = Nothing
                Try
                    bmd = TempBmp.LockBits(New Rectangle(0, 0, Width, Height), Imaging.ImageLockMode.ReadWrite, TempBmp.PixelFormat)
                    Dim jerr As Integer = tjDecompress2(h, buf, buf.Length, bmd.Scan0, Width, bmd.Stride, Height, TJPF.BGR, Flags)
                    Select Case jerr
                        Case -1
                            s = GetErrorStr()
                            Return Nothing
                    End Select
                Catch ex As Exception
                    s = ex.Message
                    errd = True
                Finally
                    ' Swallows an UnlockBits failure when LockBits never succeeded.
                    Try
                        If TempBmp IsNot Nothing Then TempBmp.UnlockBits(bmd)
                        If errd AndAlso TempBmp IsNot Nothing Then TempBmp.Dispose()
                    Catch
                    End Try
                End Try
                If errd = True Then Return Nothing

                Return TempBmp
            Finally
                If h <> IntPtr.Zero Then tjDestroy(h)
                Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Decodes JPEG bytes into a WPF WriteableBitmap instead of a GDI+ bitmap, returning the
        ''' size and subsampling through the same ByRef arguments.
        ''' </summary>
        Public Overrides Function DeCompressBitmapSource(ByVal buf() As Byte, Optional ByRef Width As Integer = Nothing, Optional ByRef Height As Integer = Nothing, Optional ByRef Ss As TJSamp = TJSamp.SubSampling_444, Optional ByRef s As String = "") As Windows.Media.Imaging.BitmapSource
            If buf Is Nothing Then
                s = ("")
                Return Nothing
            End If

            Dim errd As Boolean
            Dim h As IntPtr

            Try
                Thread.BeginCriticalRegion()
                h = tjInitDecompress()
                If h = IntPtr.Zero Then
                    s = GetErrorStr()
                    Return Nothing
                End If

                Dim jerrstr As Integer = tjDecompressHeader2(h, buf, buf.Length, Width, Height, Ss)
                Select Case jerrstr
                    Case -1
                        s = GetErrorStr()
                        Return Nothing
                End Select

                ' Bgr24 at 96 DPI with no palette matches the BGR layout requested from turbojpeg.
                Dim TempBmp As New Windows.Media.Imaging.WriteableBitmap(Width, Height, 96D, 96D, Windows.Media.PixelFormats.Bgr24, Nothing)

                Try
                    ' Lock gives exclusive access to BackBuffer for the native write.
                    TempBmp.Lock()
                    Dim jerr As Integer = tjDecompress2(h, buf, buf.Length, TempBmp.BackBuffer, Width, TempBmp.BackBufferStride, Height, TJPF.BGR, Flags)
                    Select Case jerr
                        Case -1
                            s = GetErrorStr()
                            Return Nothing
                    End Select
                    ' Marking the whole image dirty before Unlock tells WPF that the back buffer
                    ' changed, so the decoded pixels are shown.
                    TempBmp.AddDirtyRect(New Windows.Int32Rect(0, 0, Width, Height))
                Catch ex As Exception
                    s = ex.Message
                    errd = True
                Finally
                    Try
                        ' Unlock runs even after an exception; a failure there is ignored so errd
                        ' still decides the result.
                        If TempBmp IsNot Nothing Then TempBmp.Unlock()
                    Catch
                    End Try
                End Try
                If errd = True Then Return Nothing

                Return TempBmp
            Finally
                If h <> IntPtr.Zero Then tjDestroy(h)
                Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>Transforms.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=2)>
        Public Class TJTransforms

        End Class

    End Class

End Namespace
