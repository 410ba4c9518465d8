' Encodes GDI+ Bitmaps and WPF BitmapSources as JPEG data in memory or in a file, and decodes JPEG
' bytes or files back into 24-bit BGR images, through native TurboJPEG tj calls. Each method takes
' the same path: check the argument, enter a thread critical region, create a compressor or
' decompressor handle, lock the pixel memory, call the native routine with the Flags value, copy
' the result out, and release everything in nested Finally blocks. Failures return Nothing or
' False and put a message in the ByRef ErrStr, taken either from GetErrorStr or from a caught
' exception. Each call creates and destroys its own handle, so calls share no native state.
Imports System.Runtime.InteropServices
Imports System.Windows.Media.Imaging
Imports System.Drawing.Imaging
Imports PixelFormats = System.Windows.Media.PixelFormats

Namespace RenraRia.Picture.Encoding
    ''' <summary>
    ''' A wrapper class for accessing libjpeg-turbo's JPEG encoding and decoding functions.
    ''' </summary>
    Public Class JPEGDLL64
        Inherits JPEGDLL

        ''' <summary>
        ''' Returns the last TurboJPEG error message as a .NET string, or Nothing when the native
        ''' call gives a null pointer.
        ''' </summary>
        Public Function GetErrorStr() As String
            Dim ErrPtr As IntPtr = tjGetErrorStr()
            If ErrPtr = IntPtr.Zero Then Return Nothing

            ' A fixed window of 200 bytes is copied, so a longer message is cut to its first 200
            ' bytes.
            Dim ErrBytes(199) As Byte
            Marshal.Copy(ErrPtr, ErrBytes, 0, 200)
            ' The bytes are decoded with the system default ANSI code page, and the terminating
            ' NUL and anything after it come through as characters.
            Dim ErrMsg As String = System.Text.Encoding.Default.GetString(ErrBytes)
            ' Text is cut at the first NUL, so "No error" followed by a NUL and leftover bytes
            ' becomes just "No error"; with no NUL, all 200 decoded characters are kept.
            Dim NullPos As Integer = ErrMsg.IndexOf(ControlChars.NullChar)
            If NullPos > -1 Then ErrMsg = ErrMsg.Substring(0, NullPos)

            Return ErrMsg
        End Function

        ''' <summary>
        ''' Compresses a GDI+ Bitmap to JPEG and returns the bytes. Quality and Subsamp go straight
        ''' to tjCompress2. Errors leave ErrStr set and return Nothing.
        ''' </summary>
        Public Overrides Function Compress(Image As System.Drawing.Bitmap, Quality As Integer, Optional Subsamp As JPEGDLL.TJSamp = JPEGDLL.TJSamp.SubSampling_444, Optional ByRef ErrStr As String = "") As Byte()
            If Image Is Nothing Then
                ErrStr = "Image argument is a Nothing reference. It must refer to a valid Bitmap object."
                Return Nothing
            End If

            Dim bmpHand, mPtr As IntPtr
            Try
                ' Marks the native work as a critical region for the host; the outer Finally
                ' always ends it, including on early returns.
                System.Threading.Thread.BeginCriticalRegion()
                bmpHand = tjInitCompress()
                If bmpHand = IntPtr.Zero Then
                    ErrStr = GetErrorStr()
                    Return Nothing
                End If

                Dim mData As BitmapData = Nothing
                ' The output buffer is the larger of TurboJPEG's worst-case size and 1,200,000
                ' bytes, so a small thumbnail still gets a 1,200,000-byte buffer.
                Dim ImageSize As UInt32 = Math.Max(tjBufSize(Image.Width, Image.Height, Subsamp), 1200000)

                Try
#Disable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                    ' The buffer comes from TurboJPEG's own allocator, so it has to be released
                    ' with tjFree, never with a Marshal free call.
                    mPtr = tjAlloc(ImageSize)
#Enable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                    If mPtr = IntPtr.Zero Then
                        ErrStr = "Unable to allocate needed memory."
                        Return Nothing
                    End If

                    ' 32-bit GDI+ formats are stored as B, G, R, X bytes in memory, so they map to
                    ' BGRX; the alpha byte is passed but ignored, and 24bpp maps to BGR.
                    Dim PixelFmt As TJPF = TJPF.BGR
                    Select Case Image.PixelFormat
                        Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb, PixelFormat.Format32bppRgb, PixelFormat.Canonical
                            PixelFmt = TJPF.BGRX
                        Case PixelFormat.Format24bppRgb
                            PixelFmt = TJPF.BGR
                        ' The format with value 8207 is sent to the encoder as CMYK pixels.
                        Case CType(8207, PixelFormat)
                            PixelFmt = TJPF.CMYK
                        ' Any other format, for example an indexed 8bpp bitmap, returns Nothing
                        ' without setting ErrStr; the Finally blocks still free the buffer and the
                        ' handle.
                        Case Else
                            Return Nothing
                    End Select

                    ' The bits are locked in the bitmap's own format, so GDI+ does no conversion
                    ' and Scan0 and Stride describe the real pixel layout the encoder reads.
                    mData = Image.LockBits(New Rectangle(Point.Empty, Image.Size), ImageLockMode.ReadOnly, Image.PixelFormat)

#Disable Warning BC42017 ' Conversion from 'UInteger' to 'UInt32' may lose significant digits.
                    ' A return value of -1 means failure, and the native message is picked up
                    ' right away before the handle is destroyed.
                    If tjCompress2(bmpHand, mData.Scan0, Image.Width, mData.Stride, Image.Height, PixelFmt, mPtr, ImageSize, Subsamp, Quality, Flags) = -1 Then
                        ErrStr = GetErrorStr()
                        Return Nothing
                    End If
#Enable Warning BC42017 ' Conversion from 'UInteger' to 'UInt32' may lose significant digits.

#Disable Warning BC42016 ' Conversion from 'UInteger' to 'Integer' may lose significant digits.
                    ' VB array bounds are upper bounds, so this array holds ImageSize + 1 bytes;
                    ' its length follows the buffer size, not the length of the encoded JPEG.
                    Dim BufferArr(ImageSize) As Byte

                    'We use Marshal.Copy() instead of CopyMemory() because CopyMemory() is marked for call on every compress/decompress which results in slower application performance.
                    Dim Ptr1 As IntPtr = Marshal.ReadIntPtr(mPtr)
                    ' Reads the pointer stored at the start of the native buffer and copies
                    ' ImageSize bytes from that address into the managed array.
                    Marshal.Copy(Ptr1, BufferArr, 0, ImageSize)

                    Return BufferArr
#Enable Warning BC42016 ' Conversion from 'UInteger' to 'Integer' may lose significant digits.
                Finally
                    ' The inner Finally runs before the outer one, so the buffer is freed and the
                    ' bitmap unlocked before the compressor handle is destroyed.
                    If mPtr <> IntPtr.Zero Then
#Disable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                        tjFree(mPtr)
#Enable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                    End If

                    If mData IsNot Nothing Then Image.UnlockBits(mData)
                End Try
            Catch ex As Exception
                ' Any managed exception, such as from LockBits, is turned into an ErrStr message
                ' and the method falls through to return Nothing.
                ErrStr = ex.Message
            Finally
                ' The handle is destroyed only if tjInitCompress returned one, so a failed init
                ' does not pass a zero handle to tjDestroy.
                If bmpHand <> IntPtr.Zero Then tjDestroy(bmpHand)
                System.Threading.Thread.EndCriticalRegion()
            End Try

            ' Reached only when an exception was caught.
            Return Nothing
        End Function

        ''' <summary>
        ''' The same compression for a WPF BitmapSource; formats the encoder cannot read directly
        ''' are first converted to Bgr24.
        ''' </summary>
        Public Overrides Function Compress(Image As BitmapSource, Quality As Integer, Optional Subsamp As JPEGDLL.TJSamp = JPEGDLL.TJSamp.SubSampling_444, Optional ByRef ErrStr As String = "") As Byte()
            If Image Is Nothing Then
                ErrStr = "Image argument is a Nothing reference. It must refer to a valid BitmapSource object."
                Return Nothing
            End If

            Dim bmpHand, bmpPtr As IntPtr
            Try
                System.Threading.Thread.BeginCriticalRegion()
                bmpHand = tjInitCompress()
                If bmpHand = IntPtr.Zero Then
                    ErrStr = GetErrorStr()
                    Return Nothing
                Else
                    Dim ImageSize As UInt32 = Math.Max(tjBufSize(Image.PixelWidth, Image.PixelHeight, Subsamp), 1200000)

                    Try
#Disable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                        bmpPtr = tjAlloc(ImageSize)
#Enable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                        If bmpPtr = IntPtr.Zero Then
                            ErrStr = "Unable to allocate needed memory."
                            Return Nothing
                        Else
                            Dim PixelFmt As TJPF = TJPF.BGR
                            ' Unlike the GDI+ overload, Rgb24 is accepted here and sent as RGB,
                            ' and no format is rejected, because every other format takes the
                            ' conversion branch.
                            Select Case Image.Format
                                Case PixelFormats.Bgr32, PixelFormats.Bgra32, PixelFormats.Pbgra32
                                    PixelFmt = TJPF.BGRX
                                Case PixelFormats.Bgr24
                                    PixelFmt = TJPF.BGR
                                Case PixelFormats.Cmyk32
                                    PixelFmt = TJPF.CMYK
                                Case PixelFormats.Rgb24
                                    PixelFmt = TJPF.RGB
                                Case Else
                                    ' Converts the source to Bgr24 with no palette and no alpha
                                    ' threshold; the converted source replaces Image, so later
                                    ' width, height and pixel reads use it.
                                    Dim fmt As New FormatConvertedBitmap(Image, PixelFormats.Bgr24, Nothing, 0)
                                    PixelFmt = TJPF.BGR
                                    If Image Is Nothing Then Return Nothing Else Image = fmt
                            End Select

                            ' A WriteableBitmap copy of the source gives a pinned BackBuffer
                            ' pointer and stride that can be passed to native code.
                            Dim bmpData As New WriteableBitmap(Image)
                            Try
                                ' Lock keeps the back buffer stable while tjCompress2 reads it,
                                ' and the Finally below always pairs it with Unlock.
                                bmpData.Lock()

                                If tjCompress2(bmpHand, bmpData.BackBuffer, Image.PixelWidth, bmpData.BackBufferStride, Image.PixelHeight, PixelFmt, bmpPtr, ImageSize, Subsamp, Quality, Flags) = -1 Then
                                    ErrStr = GetErrorStr()
                                    Return Nothing
                                End If
                            Finally
                                bmpData.Unlock()
                            End Try

                            ' As in the Bitmap overload, the array holds ImageSize + 1 bytes
                            ' filled from the pointer stored in the native buffer.
                            Dim ImageBuffer(ImageSize) As Byte
                            Dim Ptr1 As IntPtr = System.Runtime.InteropServices.Marshal.ReadIntPtr(bmpPtr)
                            Marshal.Copy(Ptr1, ImageBuffer, 0, ImageSize)
                            Return ImageBuffer
                        End If
                    Finally
                        ' Frees the TurboJPEG buffer on every path once it has been allocated,
                        ' including early returns and exceptions.
                        If bmpPtr <> IntPtr.Zero Then
#Disable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                            tjFree(bmpPtr)
#Enable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                        End If
                    End Try
                End If
            Catch ex As Exception
                ErrStr = ex.Message
            Finally
                If bmpHand <> IntPtr.Zero Then tjDestroy(bmpHand)
                System.Threading.Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Compresses a GDI+ Bitmap and writes the encoded buffer to FileName; returns True on
        ''' success.
        ''' </summary>
        Public Overrides Function Compress(Image As System.Drawing.Bitmap, FileName As String, Quality As Integer, Optional Subsamp As JPEGDLL.TJSamp = JPEGDLL.TJSamp.SubSampling_444, Optional ByRef ErrStr As String = "") As Boolean
            If Image Is Nothing Then
                ErrStr = "Image argument is a Nothing reference. It must refer to a valid Bitmap object."
                ' Returning Nothing from a Boolean function gives False.
                Return Nothing
            End If

            Dim bmpHand, mPtr As IntPtr
            Try
                System.Threading.Thread.BeginCriticalRegion()
                bmpHand = tjInitCompress()
                If bmpHand = IntPtr.Zero Then
                    ErrStr = GetErrorStr()
                    Return False
                End If

                Dim mData As BitmapData = Nothing
                Dim ImageSize As UInt32 = Math.Max(tjBufSize(Image.Width, Image.Height, Subsamp), 1200000)

                Try
#Disable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                    mPtr = tjAlloc(ImageSize)
#Enable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                    If mPtr = IntPtr.Zero Then
                        ErrStr = "Unable to allocate needed memory."
                        Return False
                    End If

                    Dim PixelFmt As TJPF = TJPF.BGR
                    ' Unlike the byte-array overload, this one has no CMYK case, so that format,
                    ' like any other unlisted one, returns False.
                    Select Case Image.PixelFormat
                        Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb, PixelFormat.Format32bppRgb, PixelFormat.Canonical
                            PixelFmt = TJPF.BGRX
                        Case PixelFormat.Format24bppRgb
                            PixelFmt = TJPF.BGR
                        Case Else
                            Return False
                    End Select

                    mData = Image.LockBits(New Rectangle(Point.Empty, Image.Size), ImageLockMode.ReadOnly, Image.PixelFormat)
                    If tjCompress2(bmpHand, mData.Scan0, Image.Width, mData.Stride, Image.Height, PixelFmt, mPtr, ImageSize, Subsamp, Quality, Flags) = -1 Then
                        ErrStr = GetErrorStr()
                        Return False
                    End If

                    ' FileMode.Create replaces any existing file, so a failure partway through can
                    ' leave a truncated file behind.
                    Using filen As New IO.FileStream(FileName, IO.FileMode.Create)
                        Try
                            ' Writes in 4096-byte chunks, ImageSize bytes in all: with 1,200,000
                            ' bytes there are 292 full chunks, leaving 3,968 bytes, and the 293rd
                            ' write copies those 3,968 and exits because fewer than 4096 remain.
                            Dim bVal(4095) As Byte
                            Dim len As Integer = 4096
                            Dim bytes As Integer = ImageSize
                            Dim ptrVal As IntPtr = Marshal.ReadIntPtr(mPtr)
                            Dim num As Integer

                            Do While True
                                num = Math.Min(bytes, len)
                                Marshal.Copy(ptrVal, bVal, 0, num)
                                filen.Write(bVal, 0, num)

                                If bytes < 4096 Then
                                    Exit Do
                                End If

                                bytes -= 4096
                                ptrVal += 4096

                                ' When ImageSize is an exact multiple of 4096, bytes reaches 0,
                                ' the next pass writes zero bytes, and the bytes < 4096 test ends
                                ' the loop.
                                If num = 0 Then Exit Do
                            Loop
                        Finally
                            filen.Flush()
                            filen.Close()
                        End Try
                    End Using

                    ' The Finally blocks still free the native buffer, unlock the bits and destroy
                    ' the handle after this return.
                    Return True
                Finally
                    If mPtr <> IntPtr.Zero Then
#Disable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                        tjFree(mPtr)
#Enable Warning BC42016 ' Conversion from 'IntPtr' to 'UInteger' may lose significant digits.
                    End If

                    If mData IsNot Nothing Then Image.UnlockBits(mData)
                End Try
            Catch ex As Exception
                ErrStr = ex.Message
            Finally
                If bmpHand <> IntPtr.Zero Then tjDestroy(bmpHand)
                System.Threading.Thread.EndCriticalRegion()
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Decodes JPEG bytes into a new 24bpp GDI+ Bitmap. Width, Height and SubSamp are
        ''' overwritten with the values read from the JPEG header, and any values passed in are
        ''' ignored.
        ''' </summary>
        Public Overrides Function DeCompress(ImgBuffer As Byte(),
                                             Optional ByRef Width As Integer = 0,
                                             Optional ByRef Height As Integer = 0,
                                             Optional ByRef SubSamp As JPEGDLL.TJSamp = JPEGDLL.TJSamp.SubSampling_444,
                                             Optional ByRef ErrStr As String = "") As Drawing.Bitmap

            If ImgBuffer Is Nothing Then
                ErrStr = "Image argument is a Nothing reference. It must refer to a valid Bitmap object."
                Return Nothing
            End If

            Dim HasError As Boolean
            Dim bmpHand As IntPtr
            Try
                System.Threading.Thread.BeginCriticalRegion()
                bmpHand = tjInitDecompress()

                If bmpHand = IntPtr.Zero Then
                    ErrStr = GetErrorStr()
                    Return Nothing
                Else
                    ' Reading the header first gives the size needed for the target bitmap; the
                    ' ByRef outputs are already set even if decoding fails later.
                    If tjDecompressHeader2(bmpHand, ImgBuffer, ImgBuffer.Length, Width, Height, SubSamp) = -1 Then
                        ErrStr = GetErrorStr()
                        Return Nothing
                    Else
                        ' Format24bppRgb stores pixels as B, G, R bytes in memory, which matches
                        ' the TJPF.BGR output requested below.
                        Dim Bmp As New Drawing.Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                        Dim mData As BitmapData = Nothing
                        Try
                            mData = Bmp.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, Bmp.PixelFormat)

                            ' Passing the locked stride lets the decoder write rows padded to
                            ' GDI+'s 4-byte row alignment.
                            If tjDecompress2(bmpHand, ImgBuffer, ImgBuffer.Length, mData.Scan0, Width, mData.Stride, Height, TJPF.BGR, Flags) = -1 Then
                                ErrStr = GetErrorStr()
                                Return Nothing
                            End If
                        Catch ex As Exception
                            ErrStr = ex.Message
                            HasError = True
                        Finally
                            ' Unlock and dispose failures are swallowed so they cannot hide the
                            ' first error or stop the handle cleanup.
                            Try
                                If Bmp IsNot Nothing Then Bmp.UnlockBits(mData)
                                If HasError Then
                                    If Bmp IsNot Nothing Then Bmp.Dispose()
                                End If
                            Catch
                            End Try
                        End Try

                        ' With HasError false, the caller owns the returned Bitmap and must
                        ' dispose it.
                        If HasError = False Then Return Bmp
                    End If
                End If
            Finally
                If bmpHand <> IntPtr.Zero Then tjDestroy(bmpHand)
                System.Threading.Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Reads the whole file into memory and decodes it exactly as the byte-array overload does.
        ''' </summary>
        Public Overrides Function DeCompress(FileName As String,
                                             Optional ByRef Width As Integer = 0,
                                             Optional ByRef Height As Integer = 0,
                                             Optional ByRef SubSamp As JPEGDLL.TJSamp = JPEGDLL.TJSamp.SubSampling_444,
                                             Optional ByRef ErrStr As String = "") As Drawing.Bitmap
            If String.IsNullOrWhiteSpace(FileName) Then
                ErrStr = "FileName argument is a null reference or an empty string. It must refer to a valid full path and filename of an existing JPEG file."
                Return Nothing
            End If

            Dim JpgBuffer() As Byte = Nothing
            Try
                ' A read failure returns Nothing with the exception message before any native
                ' handle is created or critical region entered.
                JpgBuffer = IO.File.ReadAllBytes(FileName)
            Catch ex As Exception
                ErrStr = ex.Message
                Return Nothing
            End Try

            Dim HasError As Boolean
            Dim bmpHand As IntPtr
            Try
                System.Threading.Thread.BeginCriticalRegion()
                bmpHand = tjInitDecompress()

                If bmpHand = IntPtr.Zero Then
                    ErrStr = GetErrorStr()
                    Return Nothing
                Else
                    ' From here the steps match the byte-array overload, using the file's bytes.
                    If tjDecompressHeader2(bmpHand, JpgBuffer, JpgBuffer.Length, Width, Height, SubSamp) = -1 Then
                        ErrStr = GetErrorStr()
                        Return Nothing
                    Else
                        Dim Bmp As New Drawing.Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                        Dim mData As BitmapData = Nothing
                        Try
                            mData = Bmp.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, Bmp.PixelFormat)

                            If tjDecompress2(bmpHand, JpgBuffer, JpgBuffer.Length, mData.Scan0, Width, mData.Stride, Height, TJPF.BGR, Flags) = -1 Then
                                ErrStr = GetErrorStr()
                                Return Nothing
                            End If
                        Catch ex As Exception
                            ErrStr = ex.Message
                            HasError = True
                        Finally
                            Try
                                If Bmp IsNot Nothing Then Bmp.UnlockBits(mData)
                                If HasError Then
                                    If Bmp IsNot Nothing Then Bmp.Dispose()
                                End If
                            Catch
                            End Try
                        End Try

                        If HasError = False Then Return Bmp
                    End If
                End If
            Finally
                If bmpHand <> IntPtr.Zero Then tjDestroy(bmpHand)
                System.Threading.Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Decodes JPEG bytes into a WPF WriteableBitmap rather than a GDI+ Bitmap; the outputs and
        ''' error handling are the same as in DeCompress.
        ''' </summary>
        Public Overrides Function DeCompressBitmapSource(ImgBuffer() As Byte,
                                                         Optional ByRef Width As Integer = 0,
                                                         Optional ByRef Height As Integer = 0,
                                                         Optional ByRef SubSamp As JPEGDLL.TJSamp = JPEGDLL.TJSamp.SubSampling_444,
                                                         Optional ByRef ErrStr As String = "") As BitmapSource
            If ImgBuffer Is Nothing Then
                ErrStr = "Image argument is a Nothing reference. It must refer to a valid Bitmap object."
                Return Nothing
            End If

            Dim HasError As Boolean
            Dim bmpHand As IntPtr
            Try
                System.Threading.Thread.BeginCriticalRegion()
                bmpHand = tjInitDecompress()

                If bmpHand = IntPtr.Zero Then
                    ErrStr = GetErrorStr()
                    Return Nothing
                Else
                    If tjDecompressHeader2(bmpHand, ImgBuffer, ImgBuffer.Length, Width, Height, SubSamp) = -1 Then
                        ErrStr = GetErrorStr()
                        Return Nothing
                    Else
                        ' The target is 96 DPI Bgr24, whose B, G, R byte order matches the
                        ' TJPF.BGR output.
                        Dim Bmp As New WriteableBitmap(Width, Height, 96, 96, PixelFormats.Bgr24, Nothing)

                        Try
                            Bmp.Lock()

                            ' The decoder writes straight into the locked back buffer, using its
                            ' own stride for row padding.
                            If tjDecompress2(bmpHand, ImgBuffer, ImgBuffer.Length, Bmp.BackBuffer, Width, Bmp.BackBufferStride, Height, TJPF.BGR, Flags) = -1 Then
                                ErrStr = GetErrorStr()
                                Return Nothing
                            Else
                                ' Marking the whole image dirty while still locked makes WPF
                                ' publish the new pixels when Unlock is called.
                                Bmp.AddDirtyRect(New System.Windows.Int32Rect(0, 0, Width, Height))
                            End If
                        Catch ex As Exception
                            ErrStr = ex.Message
                            HasError = True
                        Finally
                            Try
                                ' The returned WriteableBitmap is not frozen, so it stays tied to
                                ' the thread that called this method.
                                If Bmp IsNot Nothing Then Bmp.Unlock()
                            Catch
                            End Try
                        End Try

                        ' On success the returned bitmap holds the decoded pixels.
                        If HasError = False Then Return Bmp
                    End If
                End If
            Finally
                If bmpHand <> IntPtr.Zero Then tjDestroy(bmpHand)
                System.Threading.Thread.EndCriticalRegion()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' A class with sequential layout packed on 2-byte boundaries; with no fields, the layout
        ''' has no members to arrange.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=2)>
        Public Class TJTransforms
        End Class

    End Class
End Namespace
