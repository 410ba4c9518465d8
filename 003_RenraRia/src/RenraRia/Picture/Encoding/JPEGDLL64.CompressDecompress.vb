' Wraps the native TurboJPEG entry points, inherited from JPEGDLL, to turn a GDI+ Bitmap into JPEG
' bytes or a file, and to turn JPEG bytes or a file back into a 24bpp Bitmap. Each public method
' creates its own native handle, works inside a thread critical region, and destroys the handle in
' a Finally, so no native state is shared between calls. Failures never throw to the caller: they
' come back as Nothing or False, with the reason in the ByRef ErrorMsg, which is often read
' through GetErrorStr.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace RenraRia.Picture.Encoding
    ''' <summary>
    ''' Adds the compress and decompress overrides to JPEGDLL, using its native functions and its
    ''' Flags value.
    ''' </summary>
    Public Class JPEGDLL64
        Inherits JPEGDLL

        ''' <summary>
        ''' Turns the library's last error message from a native pointer into a .NET string, or
        ''' returns Nothing when the library reports no message.
        ''' </summary>
        Public Function GetErrorStr() As String
            Const bufsiz As Integer = 200
            Dim buffer() As Byte
            Dim ptr As IntPtr = GetLastErrorMsgPtr()
            Dim str As String
            Dim pos As Integer

            If ptr = IntPtr.Zero Then Return Nothing

            buffer = New Byte(bufsiz - 1) {}
            ' A fixed 200 bytes are copied whatever the real message length, and then decoded with
            ' the system default ANSI code page.
            Marshal.Copy(ptr, buffer, 0, bufsiz)
            str = System.Text.Encoding.Default.GetString(buffer)
            ' The copy has no length, so the text is cut at the first NUL. For "bad header"
            ' followed by a NUL, pos is 10 and only those 10 characters are kept.
            pos = str.IndexOf(Chr(0))
            If pos > -1 Then str = str.Substring(0, pos)

            Return str
        End Function

        ''' <summary>
        ''' Encodes the bitmap in memory. A null bitmap, a failed init or alloc, an unsupported
        ''' pixel format or a native error all give Nothing.
        ''' </summary>
        Public Overrides Function Compress(ByVal bm As Bitmap, ByVal quality As Integer, Optional ByVal Subsampling As TJSamp = TJSamp.SubSampling_444, Optional ByRef ErrorMsg As String = "") As Byte()
            If bm Is Nothing Then
                ErrorMsg = My.Resources.error_BitmapIsNull
                Return Nothing
            End If

            Dim jpegcompress As IntPtr
            Try
                ' Paired with EndCriticalRegion in the outer Finally, so even the early Return
                ' paths leave the region they entered.
                Thread.BeginCriticalRegion()
                jpegcompress = tjInitCompress()
                If jpegcompress = IntPtr.Zero Then
                    ErrorMsg = GetErrorStr()
                    Return Nothing
                End If

                Dim bmData As System.Drawing.Imaging.BitmapData = Nothing
                ' The buffer is at least 1,200,000 bytes. If tjBufSize reports 300,000 for a small
                ' image, 1,200,000 is still allocated.
                Dim uncompressedSize As UInt32 = Math.Max(tjBufSize(bm.Width, bm.Height, Subsampling), 1200000UI)
                Dim jpegBuffer As IntPtr

                Try
                    jpegBuffer = tjAlloc(uncompressedSize)
                    If jpegBuffer = IntPtr.Zero Then
                        ErrorMsg = My.Resources.error_OutOfMemory
                        Return Nothing
                    End If

                    Dim SrcPixelFormat As TJPF = TJPF.BGR

                    ' GDI+ stores 32bpp pixels as B,G,R plus a fourth byte, and 24bpp pixels as
                    ' B,G,R, so these are mapped to BGRX and BGR. Any other format returns Nothing
                    ' without setting ErrorMsg.
                    Select Case bm.PixelFormat
                        Case PixelFormat.Canonical, PixelFormat.Format32bppPArgb, PixelFormat.Format32bppRgb, PixelFormat.Format32bppArgb
                            SrcPixelFormat = TJPF.BGRX

                        Case PixelFormat.Format24bppRgb
                            SrcPixelFormat = TJPF.BGR

                        Case Else
                            Return Nothing
                    End Select

                    ' Locks the bitmap in its own format, so the bytes at Scan0 match
                    ' SrcPixelFormat. The lock is released in the inner Finally.
                    bmData = bm.LockBits(New Rectangle(Point.Empty, bm.Size), System.Drawing.Imaging.ImageLockMode.ReadOnly, bm.PixelFormat)

                    ' Stride is passed so that row padding in the locked bitmap is skipped rather
                    ' than read as pixels. Flags is the same member used in every native call in
                    ' this class.
                    Dim r As Integer = tjCompress2(jpegcompress, bmData.Scan0, bm.Width, bmData.Stride, bm.Height, SrcPixelFormat, jpegBuffer, uncompressedSize, Subsampling, quality, Flags)

                    If r = -1 Then
                        ErrorMsg = GetErrorStr()
                        Return Nothing
                    Else
                        Dim ar(uncompressedSize) As Byte
                        ' The native buffer's first pointer-sized value is read as the address of
                        ' the JPEG data, and uncompressedSize bytes are copied from that address.
                        Dim jpegBufferValue As IntPtr = Marshal.ReadIntPtr(jpegBuffer)

                        Marshal.Copy(jpegBufferValue, ar, 0, CInt(uncompressedSize))
                        Return ar
                    End If
                Finally
                    ' Frees the native buffer before the bitmap is unlocked, while the handle is
                    ' still alive. The handle itself is destroyed in the outer Finally.
                    If jpegBuffer <> IntPtr.Zero Then tjFree(jpegBuffer)
                    If bmData IsNot Nothing Then bm.UnlockBits(bmData)
                End Try
            Catch ex As Exception
                ErrorMsg = ex.Message
            Finally
                If jpegcompress <> IntPtr.Zero Then tjDestroy(jpegcompress)
                Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Works as the in-memory overload does, but streams the encoded buffer to File, which is
        ''' created or overwritten. It returns True once the write completes.
        ''' </summary>
        Public Overrides Function Compress(ByVal bm As Bitmap, ByVal File As String, ByVal quality As Integer, Optional ByVal Subsampling As TJSamp = TJSamp.SubSampling_444, Optional ByRef ErrorMsg As String = "") As Boolean
            If bm Is Nothing Then
                ErrorMsg = My.Resources.error_BitmapIsNull
                Return False
            End If

            Dim jpegcompress As IntPtr
            Try
                Thread.BeginCriticalRegion()
                jpegcompress = tjInitCompress()
                If jpegcompress = IntPtr.Zero Then
                    ErrorMsg = GetErrorStr()
                    Return False
                End If

                Dim bmData As System.Drawing.Imaging.BitmapData = Nothing
                Dim uncompressedSize As UInt32 = Math.Max(tjBufSize(bm.Width, bm.Height, Subsampling), 1200000UI)
                Dim jpegBuffer As IntPtr

                Try
                    jpegBuffer = tjAlloc(uncompressedSize)
                    If jpegBuffer = IntPtr.Zero Then
                        ErrorMsg = My.Resources.error_OutOfMemory
                        Return False
                    End If

                    Dim SrcPixelFormat As TJPF = TJPF.BGR

                    Select Case bm.PixelFormat
                        Case PixelFormat.Canonical, PixelFormat.Format32bppPArgb, PixelFormat.Format32bppRgb, PixelFormat.Format32bppArgb
                            SrcPixelFormat = TJPF.BGRX

                        Case PixelFormat.Format24bppRgb
                            SrcPixelFormat = TJPF.BGR

                        Case Else
                            Return False
                    End Select

                    bmData = bm.LockBits(New Rectangle(Point.Empty, bm.Size), System.Drawing.Imaging.ImageLockMode.ReadOnly, bm.PixelFormat)

                    Dim r As Integer = tjCompress2(jpegcompress, bmData.Scan0, bm.Width, bmData.Stride, bm.Height, SrcPixelFormat, jpegBuffer, uncompressedSize, Subsampling, quality, Flags)

                    If r = -1 Then
                        ErrorMsg = GetErrorStr()
                        Return False
                    Else
                        ' FileMode.Create truncates an existing file, so a failed write can leave
                        ' a partial file behind. The stream error then reaches ErrorMsg through
                        ' the outer Catch.
                        Using fs As New FileStream(File, FileMode.Create)
                            Try
                                Dim buf(4096 - 1) As Byte
                                Dim bufsize As Integer = 4096
                                Dim CompressedSizeInt As Integer = CInt(uncompressedSize)
                                Dim jpegBufferValue As IntPtr = Marshal.ReadIntPtr(jpegBuffer)

                                ' Copies at most 4096 bytes per pass from the native address to
                                ' the file. With uncompressedSize at 1,200,000, 292 full chunks
                                ' are written, and the 293rd pass writes the remaining 3,968 bytes
                                ' and exits.
                                Do
                                    Dim writeSize As Integer = Math.Min(CompressedSizeInt, bufsize)
                                    Marshal.Copy(jpegBufferValue, buf, 0, writeSize)
                                    fs.Write(buf, 0, writeSize)
                                    ' When the remaining count is an exact multiple of 4096, it
                                    ' reaches 0. The next pass then writes 0 bytes and ends here.
                                    If CompressedSizeInt < 4096 Then Exit Do
                                    CompressedSizeInt -= 4096
                                    jpegBufferValue += 4096
                                    If writeSize = 0 Then Exit Do
                                Loop
                            Finally
                                fs.Flush()
                                fs.Close()
                            End Try
                        End Using

                        Return True
                    End If
                Finally
                    If jpegBuffer <> IntPtr.Zero Then tjFree(jpegBuffer)
                    If bmData IsNot Nothing Then bm.UnlockBits(bmData)
                End Try
            Catch ex As Exception
                ErrorMsg = ex.Message
            Finally
                If jpegcompress <> IntPtr.Zero Then tjDestroy(jpegcompress)
                Thread.EndCriticalRegion()
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Decodes an in-memory JPEG into a new 24bpp bitmap. The header pass fills the ByRef
        ''' Width, Height and Subsampling, so the caller gets them even if the pixel decode fails.
        ''' </summary>
        Public Overrides Function DeCompress(ByVal JPEG As Byte(), Optional ByRef Width As Integer = 0, Optional ByRef Height As Integer = 0, Optional ByRef Subsampling As TJSamp = TJSamp.SubSampling_444, Optional ByRef ErrorMsg As String = "") As Bitmap
            If JPEG Is Nothing Then
                ErrorMsg = My.Resources.error_BitmapIsNull
                Return Nothing
            End If

            Dim jpegdecompress As IntPtr

            'Use standard pixelformat and let the decompression function automatically
            'convert the pixelformat
            Dim OutPixelFormat As TJPF = TJPF.BGR

            Try
                Thread.BeginCriticalRegion()
                jpegdecompress = tjInitDecompress()
                If jpegdecompress = IntPtr.Zero Then
                    ErrorMsg = GetErrorStr()
                    Return Nothing
                End If

                ' Reads only the header to learn the dimensions before any bitmap is allocated.
                Dim r As Integer = tjDecompressHeader2(jpegdecompress, JPEG, CType(JPEG.Length, UInt32), Width, Height, Subsampling)

                If r = -1 Then
                    ErrorMsg = GetErrorStr()
                    Return Nothing
                End If

                ' Format24bppRgb matches OutPixelFormat BGR, which makes the decoded bytes line up
                ' with the GDI+ pixel layout.
                Dim bm2 As New Bitmap(Width, Height, PixelFormat.Format24bppRgb)
                Dim bmData As System.Drawing.Imaging.BitmapData = Nothing
                Dim HasFailed As Boolean = False

                Try
                    bmData = bm2.LockBits(New Rectangle(0, 0, Width, Height), System.Drawing.Imaging.ImageLockMode.ReadWrite, bm2.PixelFormat)

                    ' Decodes straight into the locked bitmap memory, using its stride for the row
                    ' spacing.
                    r = tjDecompress2(jpegdecompress, JPEG, CType(JPEG.Length, UInt32), bmData.Scan0, Width, bmData.Stride, Height, OutPixelFormat, Flags)

                    If r = -1 Then
                        ErrorMsg = GetErrorStr()
                        Return Nothing
                    End If
                Catch ex As Exception
                    ' An exception marks the bitmap as failed, so the Finally disposes it instead
                    ' of returning it.
                    ErrorMsg = ex.Message
                    HasFailed = True
                Finally
                    ' Unlocking is always attempted, and exceptions raised during cleanup are
                    ' swallowed so they cannot hide the first error.
                    Try
                        If bm2 IsNot Nothing Then bm2.UnlockBits(bmData)
                        If HasFailed Then
                            If bm2 IsNot Nothing Then bm2.Dispose()
                        End If
                    Catch
                    End Try
                End Try

                ' Only a bitmap that decoded without an exception leaves the method. The native
                ' handle is still destroyed by the Finally that follows.
                If Not HasFailed Then Return bm2
            Finally
                If jpegdecompress <> IntPtr.Zero Then tjDestroy(jpegdecompress)
                Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Loads the whole file into memory and then decodes it as the byte-array overload does. A
        ''' null or blank path returns Nothing at once.
        ''' </summary>
        Public Overrides Function DeCompress(ByVal File As String, Optional ByRef Width As Integer = 0, Optional ByRef Height As Integer = 0, Optional ByRef Subsampling As TJSamp = TJSamp.SubSampling_444, Optional ByRef ErrorMsg As String = "") As Bitmap
            If String.IsNullOrWhiteSpace(File) Then
                ErrorMsg = My.Resources.error_BitmapIsNull
                Return Nothing
            End If

            Dim jpegdecompress As IntPtr

            'Use standard pixelformat and let the decompression function automatically
            'convert the pixelformat
            Dim OutPixelFormat As TJPF = TJPF.BGR

            Dim JPEG As Byte() = Nothing

            Try
                ' The file is read before the critical region is entered, so an IO error returns
                ' here with no native handle created.
                JPEG = IO.File.ReadAllBytes(File)
            Catch ex As Exception
                ErrorMsg = ex.Message
                Return Nothing
            End Try

            Try
                Thread.BeginCriticalRegion()
                jpegdecompress = tjInitDecompress()
                If jpegdecompress = IntPtr.Zero Then
                    ErrorMsg = GetErrorStr()
                    Return Nothing
                End If

                ' From here on the steps match the byte-array overload: read the header, allocate
                ' a matching 24bpp bitmap, decode into it, and clean up on failure.
                Dim r As Integer = tjDecompressHeader2(jpegdecompress, JPEG, CType(JPEG.Length, UInt32), Width, Height, Subsampling)

                If r = -1 Then
                    ErrorMsg = GetErrorStr()
                    Return Nothing
                End If

                Dim bm2 As New Bitmap(Width, Height, PixelFormat.Format24bppRgb)
                Dim bmData As System.Drawing.Imaging.BitmapData = Nothing
                Dim HasFailed As Boolean = False

                Try
                    bmData = bm2.LockBits(New Rectangle(0, 0, Width, Height), System.Drawing.Imaging.ImageLockMode.ReadWrite, bm2.PixelFormat)

                    r = tjDecompress2(jpegdecompress, JPEG, CType(JPEG.Length, UInt32), bmData.Scan0, Width, bmData.Stride, Height, OutPixelFormat, Flags)

                    If r = -1 Then
                        ErrorMsg = GetErrorStr()
                        Return Nothing
                    End If
                Catch ex As Exception
                    ErrorMsg = ex.Message
                    HasFailed = True
                Finally
                    Try
                        If bm2 IsNot Nothing Then bm2.UnlockBits(bmData)
                        If HasFailed Then
                            If bm2 IsNot Nothing Then bm2.Dispose()
                        End If
                    Catch
                    End Try
                End Try

                If Not HasFailed Then Return bm2
            Finally
                If jpegdecompress <> IntPtr.Zero Then tjDestroy(jpegdecompress)
                Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Declared with sequential layout and 2-byte packing, but it holds no fields.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=2)> Public Class TJTransforms
        End Class
    End Class
End Namespace
