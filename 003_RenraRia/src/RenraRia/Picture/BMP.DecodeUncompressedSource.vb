Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports RenraRia.InteropServices

Namespace RenraRia.Picture

    Partial Public Class BMP
        Implements MetaPicture

        ''' <summary>
        ''' Builds a WPF bitmap from the parsed BMP. The header's bit depth and compression pick a
        ''' WPF pixel format, and the stored rows are then copied into the back buffer. Any
        ''' combination with no matching format is handed to WPF's own decoder instead.
        ''' </summary>
        Public Function DecodeUncompressedSource() As BitmapSource
            Dim rc, rb As Integer, rp As IntPtr
            Dim dst As WriteableBitmap = Nothing
            ' Read once so that every constructor call below uses the same horizontal and vertical
            ' resolution.
            Dim DPI As DPI = Me.DPI
            Dim rect As System.Windows.Int32Rect
            ' A bit depth not listed here, or a header and mask combination not matched inside a
            ' case, leaves dst as Nothing and sends the picture to the decoder fallback below.
            Select Case _InfoHeader.BPP
                Case 1
                    ' With a palette, the 1-bit picture is indexed through it; without one, it is
                    ' taken as plain black and white.
                    Dim f As BitmapPalette = GetWPFPalette()
                    If f IsNot Nothing Then
                        Dim da As PixelFormat = PixelFormats.Indexed1
                        dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, da, f)
                    Else
                        Dim da As PixelFormat = PixelFormats.BlackWhite
                        dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, da, f)
                    End If
                Case 4
                    dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Indexed4, GetWPFPalette())
                Case 8
                    dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Indexed8, GetWPFPalette())
                Case 16
                    If TypeOf _InfoHeader Is BitmapInfoHeaderAdobe2 Then
                        Dim InfoHeader As BitmapInfoHeaderAdobe2 = DirectCast(_InfoHeader, BitmapInfoHeaderAdobe2)
                        Select Case InfoHeader.Compression
                            Case BitmapCompressionMode.BI_BITFIELDS
                                ' Only the two standard 16-bit layouts are mapped: masks
                                ' 7C00/3E0/1F give 5-5-5 and F800/7E0/1F give 5-6-5. Any other
                                ' masks leave dst unset.
                                If InfoHeader.RedChannelBitMask = &H7C00 AndAlso InfoHeader.GreenChannelBitMask = &H3E0 _
                                    AndAlso InfoHeader.BlueChannelBitMask = &H1F Then
                                    dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgr555, GetWPFPalette())
                                ElseIf InfoHeader.RedChannelBitMask = &HF800 AndAlso InfoHeader.GreenChannelBitMask = &H7E0 _
                                    AndAlso InfoHeader.BlueChannelBitMask = &H1F Then
                                    dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgr565, GetWPFPalette())
                                End If
                            ' Uncompressed 16-bit BMP data is 5-5-5, so it maps to Bgr555 with no
                            ' masks to check.
                            Case BitmapCompressionMode.BI_RGB
                                dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgr555, GetWPFPalette())
                        End Select
                    ElseIf TypeOf _InfoHeader Is BitmapInfoHeader Then
                        Dim InfoHeader As BitmapInfoHeader = DirectCast(_InfoHeader, BitmapInfoHeader)
                        Select Case InfoHeader.Compression
                            Case BitmapCompressionMode.BI_RGB
                                dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgr555, GetWPFPalette())
                        End Select
                    End If
                Case 24
                    dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgr24, GetWPFPalette())
                Case 32
                    If TypeOf _InfoHeader Is BitmapInfoHeaderAdobe2 Then
                        Dim InfoHeader As BitmapInfoHeaderAdobe2 = DirectCast(_InfoHeader, BitmapInfoHeaderAdobe2)
                        Select Case InfoHeader.Compression
                            Case BitmapCompressionMode.BI_BITFIELDS, BitmapCompressionMode.BI_ALPHABITFIELDS
                                ' Only these byte-aligned masks are taken as a direct 32-bit
                                ' layout: red in the third byte, green in the second and blue in
                                ' the lowest.
                                If InfoHeader.RedChannelBitMask = &HFF0000 AndAlso InfoHeader.GreenChannelBitMask = &HFF00 _
                                                                    AndAlso InfoHeader.BlueChannelBitMask = &HFF Then
                                    ' For headers that carry an alpha mask, FF000000 gives
                                    ' straight alpha (Bgra32) and zero gives no alpha (Bgr32). Any
                                    ' other alpha mask leaves dst unset.
                                    If TypeOf _InfoHeader Is BitmapInfoHeaderAdobe3 Then
                                        Dim InfoHeaderAdobe3 As BitmapInfoHeaderAdobe3 = DirectCast(_InfoHeader, BitmapInfoHeaderAdobe3)
                                        If InfoHeaderAdobe3.AlphaChannelBitMask = &HFF000000UI Then
                                            dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgra32, GetWPFPalette())
                                        ElseIf InfoHeaderAdobe3.AlphaChannelBitMask = &H0 Then
                                            dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgr32, GetWPFPalette())
                                        End If
                                    Else
                                        dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgr32, GetWPFPalette())
                                    End If
                                End If
                            Case BitmapCompressionMode.BI_RGB
                                dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgr32, GetWPFPalette())
                            Case BitmapCompressionMode.BI_CMYK
                                dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Cmyk32, GetWPFPalette())
                        End Select
                    Else
                        ' For other headers, CMYK compression on a BitmapInfoHeader gives Cmyk32.
                        ' Everything else is read as Bgr32, with the fourth byte unused.
                        If TypeOf _InfoHeader Is BitmapInfoHeader AndAlso DirectCast(_InfoHeader, BitmapInfoHeader).Compression = BitmapCompressionMode.BI_CMYK Then
                            dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Cmyk32, GetWPFPalette())
                        Else
                            dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Bgr32, GetWPFPalette())
                        End If
                    End If
                ' Formats of 48 bits or more take the separate copy path below, which adds a
                ' per-line step.
                Case 48
                    dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Rgb48, GetWPFPalette())
                Case 64
                    dst = New WriteableBitmap(_InfoHeader.Width, _InfoHeader.Height, DPI.CalcDPIX, DPI.CalcDPIY, PixelFormats.Rgba64, GetWPFPalette())
            End Select
            ' As a fallback, WPF's BitmapImage decodes the whole file from the stream returned by
            ' Data(). It keeps the file's pixel format and skips colour profiles and the image
            ' cache.
            If dst Is Nothing Then

                Try

                    Using stream As IO.Stream = Data().Stream()

                        ' Rewound because decoding must begin at the file header.
                        stream.Position = 0
                        Try

                            Dim bmp As BitmapImage = New BitmapImage()
                            bmp.BeginInit()
                            ' OnLoad makes EndInit read all pixels at once, so the stream can be
                            ' closed straight after. Freeze then makes the result immutable and
                            ' usable from other threads.
                            bmp.CacheOption = BitmapCacheOption.OnLoad
                            bmp.CreateOptions = BitmapCreateOptions.PreservePixelFormat Or BitmapCreateOptions.IgnoreColorProfile Or BitmapCreateOptions.IgnoreImageCache
                            bmp.StreamSource = stream
                            bmp.EndInit()
                            bmp.Freeze()
                            Return bmp

                        Finally
                            stream.Close()
                        End Try

                    End Using

                Catch ex As Exception
                    ' A decoding failure is reported as error 2, with the header's size, type,
                    ' depth and compression in the detail text, and the method returns Nothing.
                    [Error].Raise(2, ex.Message, "The image could not be decoded", "Dimensions " & _InfoHeader.Width &
                                "x" & _InfoHeader.Height & " " & _InfoHeader.Type.ToString() & " " & _InfoHeader.BPP.ToString() & "bpp " &
                                _InfoHeader.CompressionType.ToString())
                    Return Nothing

                End Try

            End If
            ' Covers the whole picture, so the full back buffer is marked as changed before it is
            ' unlocked.
            rect = New System.Windows.Int32Rect(0, 0, _InfoHeader.Width, _InfoHeader.Height)
            Try
                ' Lock, the copying and Unlock are paired through the Finally block, so the buffer
                ' is released even when a row fails.
                Thread.BeginCriticalRegion()
                dst.Lock()
                rp = dst.BackBuffer
                ' rb is used as the row length in both the stored data and the back buffer. rc is
                ' the source offset of the row being read, and it starts at the last stored row
                ' because BMP rows run bottom-up. With rb = 12 and a height of 3, rows are read
                ' from offsets 24, 12 and 0 and written top to bottom.
                rb = Math.Abs(dst.BackBufferStride)
                rc = rb * (dst.PixelHeight - 1)
                Dim BMPData As ValteVel.BMPData
                Dim pixf = dst.Format
                Select Case pixf.BitsPerPixel
                    Case Is < 48

                        ' One row buffer is reused throughout: each row is read from _ImageData
                        ' into it and then copied to the back buffer.
                        Dim pixbuf(rb - 1) As Byte
                        For line = 0 To dst.PixelHeight - 1
                            _ImageData.WriteToByteArray(pixbuf, 0, rc, rb)
                            Marshal.Copy(pixbuf, 0, rp, rb)
                            rp += rb
                            rc -= rb
                            ' The error list of _ImageData is checked after each row. On the first
                            ' error the loop stops, and the rows copied so far stay in the
                            ' returned picture.
                            If _ImageData.Error.Count() = 0 Then Continue For
                            GoTo ImgError
                        Next
                    Case Else

                        ' Describes a single row of the picture's width, so the per-line call
                        ' below works on just the row buffer.
                        BMPData = ValteVel.BMPDataFromPixelFormat(dst.PixelWidth, 1, dst.Format, Nothing)
                        With BMPData
                            Dim pixbuf(rb - 1) As Byte, gch As GCHandle = New GCHandle
                            Try
                                ' The row buffer is pinned so that its address stays valid while
                                ' ValteVel._SwitchRGBLine works on it through BMPData.ImageBuffer.
                                gch = GCHandle.Alloc(pixbuf, GCHandleType.Pinned)
                                .ImageBuffer = Marshal.UnsafeAddrOfPinnedArrayElement(pixbuf, 0)
                                .Stride = rb
                                For line = 0 To dst.PixelHeight - 1
                                    _ImageData.WriteToByteArray(pixbuf, 0, rc, rb)
                                    ' Each row passes through this call between reading and
                                    ' copying, unlike rows on the path for fewer than 48 bits.
                                    ValteVel._SwitchRGBLine.Invoke(BMPData, 0)
                                    Marshal.Copy(pixbuf, 0, rp, rb)
                                    rp += rb
                                    rc -= rb
                                    If _ImageData.Error.Count() = 0 Then Continue For
                                    GoTo ImgError
                                Next
                            Finally
                                ' gch is freed in every case, including a jump to ImgError.
                                gch.Free()
                            End Try
                        End With
                End Select

' Jump target for a row error; the Finally block still marks the rectangle, unlocks and leaves the
' critical region.
ImgError:
            Finally
                ' AddDirtyRect must be called while the bitmap is locked, so it comes before
                ' Unlock.
                dst.AddDirtyRect(rect)
                dst.Unlock()
                Thread.EndCriticalRegion()
            End Try
            ' Returned even when copying stopped early at a row error.
            Return dst
        End Function

    End Class

End Namespace
