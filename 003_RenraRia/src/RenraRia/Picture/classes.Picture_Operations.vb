' Counts how many distinct pixel values a bitmap holds, with one branch per pixel format so each
' branch reads pixels at that format's own width. Each counting branch locks the whole bitmap
' read-only and copies one scanline at a time from unmanaged memory into a managed buffer. It
' marks each pixel value in a presence table and adds to a running count the first time a value is
' marked. Packed RGB formats use a bitset with one bit per possible value, while indexed formats
' use one Boolean per palette index and stop once every index has appeared. The unlock sits in a
' Finally block, so early returns and failures still release the lock.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture
    Public Class PictureOperations

        ''' <summary>
        ''' Returns 0 for Nothing or an empty size, -1 for an unhandled pixel format or any
        ''' exception during the scan, and otherwise the number of distinct stored values. Indexed
        ''' formats count palette indices, not the colors they map to, so two indices with the same
        ''' palette entry count as two.
        ''' </summary>
        Public Shared Function CountColors(ByVal Source As Bitmap) As Integer
            If Source Is Nothing
                Return 0
            End If
            Dim m As BitmapData = Nothing
            ' The rectangle covers the full bitmap so LockBits exposes every row. A zero width or
            ' height makes it empty, and the method returns 0 without locking.
            Dim r As Rectangle = New Rectangle(System.Drawing.Point.Empty, Source.Size)
            ' q is the running count shared by whichever branch runs; it starts at 0, and each
            ' counting branch returns it at the end.
            Dim q As Integer
            If r.IsEmpty
                Return 0
            End If
            Select Case Source.PixelFormat
                ' Only pixels with the top alpha bit set are counted, so fully transparent pixels
                ' are ignored. The remaining 15 color bits index a 32768-bit set held in 4096
                ' bytes.
                Case PixelFormat.Format16bppArgb1555
                    Dim b(4096 - 1) As Byte
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        ' Stride is in bytes and may be negative for bottom-up bitmaps, so its
                        ' absolute value halved gives the number of 16-bit words per row, padding
                        ' included.
                        Dim s = Math.Abs(m.Stride) >> 1
                        Dim a(s - 1) As Short
                        Dim im As IntPtr = m.Scan0
                        Dim w As Integer = r.Width - 1
                        For k = 0 To r.Height - 1
                            ' Copies the whole padded row; the inner loop reads only the first
                            ' Width words.
                            System.Runtime.InteropServices.Marshal.Copy(im, a, 0, s)
                            ' Adding the signed stride moves to the next scanline in whichever
                            ' direction the bitmap stores its rows.
                            im += m.Stride
                            Dim i As Integer = 0
                            For j = 0 To w
                                Dim p As Integer = a(i)
                                i += 1
                                ' a(i) is a Short, so a pixel with the alpha bit set becomes a
                                ' negative Integer whose bit 15 is still set; the test works for
                                ' either sign.
                                If (p And 32768) <> 0 Then
                                    p = p And 32767
                                    ' Bitset addressing: the byte index is the value divided by 8,
                                    ' and the bit is counted from the high end of that byte. For
                                    ' value 4660, bi is 582 and p And 7 is 4, so the mask is 1 <<
                                    ' 3 = 8.
                                    Dim bi = p >> 3
                                    Dim ba = CByte(1 << (7 - (p And 7)))
                                    ' A clear bit means the value is new. Setting it stops later
                                    ' duplicates from being counted again.
                                    If ((b(bi) And ba) = 0) Then
                                        b(bi) = b(bi) Or ba
                                        q += 1
                                    End If
                                End If
                            Next
                        Next
                        b = Nothing
                    Catch ex As Exception
                        ' Any failure, including LockBits rejecting the format, returns -1 instead
                        ' of a partial count; the Finally block still runs.
                        Return -1
                    Finally
                        ' m stays Nothing if LockBits threw, so UnlockBits is called only after a
                        ' successful lock.
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                ' Uses the same 32768-bit table as the ARGB1555 branch, but every pixel counts
                ' regardless of the top bit.
                Case PixelFormat.Format16bppRgb555
                    Dim b(4096 - 1) As Byte
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        Dim s = Math.Abs(m.Stride) >> 1
                        Dim a(s - 1) As Short
                        Dim im As IntPtr = m.Scan0
                        Dim w As Integer = r.Width - 1
                        For k = 0 To r.Height - 1
                            System.Runtime.InteropServices.Marshal.Copy(im, a, 0, s)
                            im += m.Stride
                            Dim i As Integer = 0
                            For j = 0 To w
                                ' Bit 15 is masked off, so values range from 0 to 32767 and bi
                                ' stays within the 4096-byte set.
                                Dim p = (a(i) And 32767)
                                i += 1
                                Dim bi = p >> 3
                                Dim ba = CByte(1 << (7 - (p And 7)))
                                If ((b(bi) And ba) = 0) Then
                                    b(bi) = b(bi) Or ba
                                    q += 1
                                End If
                            Next
                        Next
                        b = Nothing
                    Catch ex As Exception
                        Return -1
                    Finally
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                Case PixelFormat.Format16bppRgb565
                    ' All 16 bits carry color here, so the set needs 65536 bits, which is 8192
                    ' bytes.
                    Dim b(8192 - 1) As Byte
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        Dim s = Math.Abs(m.Stride) >> 1
                        Dim a(s - 1) As UShort
                        ' Marshal.Copy has no overload for UShort arrays, so the row is copied as
                        ' bytes and then reinterpreted with Buffer.BlockCopy.
                        Dim by(Math.Abs(m.Stride) - 1) As Byte
                        Dim im As IntPtr = m.Scan0
                        Dim w As Integer = r.Width - 1
                        For k = 0 To r.Height - 1
                            Runtime.InteropServices.Marshal.Copy(im, by, 0, by.Length)
                            Buffer.BlockCopy(by, 0, a, 0, by.Length)
                            im += m.Stride
                            Dim i As Integer = 0
                            For j = 0 To w
                                Dim p = a(i)
                                i += 1
                                ' Values from 0 to 65535 give bi from 0 to 8191, covering the
                                ' whole table.
                                Dim bi = p >> 3
                                Dim ba = CByte(1 << (7 - (p And 7)))
                                If ((b(bi) And ba) = 0) Then
                                    b(bi) = b(bi) Or ba
                                    q += 1
                                End If
                            Next
                        Next
                        b = Nothing
                    Catch ex As Exception
                        Return -1
                    Finally
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                Case PixelFormat.Format16bppGrayScale
                    ' 16-bit grayscale is reported as unsupported with -1.
                    Return -1
                Case PixelFormat.Format1bppIndexed  ' mono
                    ' One flag for index 0 and one for index 1.
                    Dim b(2 - 1) As Boolean
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        Dim stride = Math.Abs(m.Stride)
                        Dim a(stride - 1) As Byte
                        Dim im As IntPtr = m.Scan0
                        For k = 0 To r.Height - 1
                            Runtime.InteropServices.Marshal.Copy(im, a, 0, stride)
                            im += m.Stride
                            Dim i As Integer = 0
                            ' Each byte holds eight pixels, most significant bit first, so j
                            ' advances by 8 for every byte read.
                            For j = 0 To r.Width - 1 Step 8
                                Dim t As Byte = a(i)
                                i += 1
                                ' v masks only the real pixels in this byte. For a width of 10,
                                ' the second byte has j = 8 and two pixels remain, so v is &HFF
                                ' And (&HFF << 6) = &HC0 and the six padding bits are ignored.
                                ' Full bytes give &HFF.
                                Dim v As Integer = &HFF And (&HFF << (8 - Math.Min(8, r.Width - j)))
                                ' If any masked bit is clear, some pixel uses index 0.
                                If ((t And v) <> v) Then
                                    If Not (b(0)) Then
                                        b(0) = True
                                        q = q + 1
                                    End If
                                End If
                                ' If any masked bit is set, some pixel uses index 1.
                                If ((t And v) <> 0) Then
                                    If Not (b(1)) Then
                                        b(1) = True
                                        q = q + 1
                                    End If
                                End If
                                ' Both indices are found, so the remaining rows cannot change the
                                ' answer. Returning inside Try still unlocks the bitmap.
                                If (q >= 2) Then
                                    Return 2
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        Return -1
                    Finally
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                Case PixelFormat.Format4bppIndexed  ' 16 color
                    ' One flag per palette index, 0 to 15.
                    Dim b(16 - 1) As Boolean
                    ' With an odd width, the last byte of each row holds one real pixel in its
                    ' high nibble and padding in its low nibble; step records that case.
                    Dim [step] = (r.Width And 1) > 0
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        Dim stride = Math.Abs(m.Stride)
                        Dim a(stride - 1) As Byte
                        Dim im As IntPtr = m.Scan0
                        Dim w As Integer = r.Width - 1
                        For k = 0 To r.Height - 1
                            Runtime.InteropServices.Marshal.Copy(im, a, 0, stride)
                            im += m.Stride
                            Dim i = 0
                            ' Two pixels share each byte, so j steps by 2 while i steps by 1.
                            For j = 0 To w Step 2
                                Dim l = a(i)
                                i += 1
                                ' Bytes 0 and 255 hold the same index in both nibbles, so they are
                                ' marked without being split.
                                Select Case l
                                    Case 0
                                        If Not b(0) Then
                                            b(0) = True
                                            q += 1
                                        End If
                                    Case 255
                                        If Not (b(15)) Then
                                            b(15) = True
                                            q += 1
                                        End If
                                    Case Else
                                        Dim t As Byte
                                        For cnt = 0 To 1
                                            ' The high nibble is the left pixel. For byte &H3A,
                                            ' the first pass gives t = 3 and the shift leaves
                                            ' &HA0, so the second pass gives t = 10.
                                            t = l >> 4
                                            ' Shifting a Byte keeps the Byte type and drops the
                                            ' bits shifted out, which moves the low nibble up for
                                            ' the next pass.
                                            l = l << 4
                                            If Not (b(t)) Then
                                                b(t) = True
                                                q += 1
                                            End If
                                            ' On the last pixel of an odd-width row, the loop
                                            ' stops after the high nibble so the padding nibble is
                                            ' not counted.
                                            If (j = w) Then
                                                If ([step]) Then
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                End Select
                                ' All 16 indices have been seen, so the scan stops early.
                                If (q >= 16) Then
                                    Return 16
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        Return -1
                    Finally
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                Case PixelFormat.Format8bppIndexed  ' 256 indexed
                    ' One flag for each possible index byte.
                    Dim b(256 - 1) As Boolean
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        Dim stride = Math.Abs(m.Stride)
                        Dim a(stride - 1) As Byte
                        Dim im As IntPtr = m.Scan0
                        For k = 0 To r.Height - 1
                            Runtime.InteropServices.Marshal.Copy(im, a, 0, stride)
                            im += m.Stride
                            Dim i As Integer = 0
                            For j = 0 To r.Width - 1
                                Dim p As Byte = a(i)
                                i += 1
                                If Not (b(p)) Then
                                    b(p) = True
                                    q += 1
                                End If
                                ' All 256 indices are present, so no further pixel can add one.
                                If (q >= 256) Then
                                    Return 256
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        Return -1
                    Finally
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                Case PixelFormat.Format24bppRgb
                    ' 2097152 bytes give 16777216 bits, one for each 24-bit color.
                    Dim b(2097152 - 1) As Byte
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        Dim s = Math.Abs(m.Stride)
                        Dim a(s - 1) As Byte
                        Dim im As IntPtr = m.Scan0
                        Dim w As Integer = r.Width - 1
                        For k = 0 To r.Height - 1
                            Runtime.InteropServices.Marshal.Copy(im, a, 0, s)
                            im += m.Stride
                            Dim i As Integer = 0
                            For j = 0 To w
                                ' Pixels are stored blue, green, red in memory, so the first byte
                                ' becomes the low byte. Bytes &H10, &H20, &H30 give p = &H302010.
                                Dim p = a(i) Or (CInt(a(i + 1)) << 8) Or (CInt(a(i + 2)) << 16)
                                i += 3
                                Dim bi = p >> 3
                                Dim ba = CByte(1 << (7 - (p And 7)))
                                If ((b(bi) And ba) = 0) Then
                                    b(bi) = b(bi) Or ba
                                    q += 1
                                End If
                            Next
                        Next
                        b = Nothing
                    Catch ex As Exception
                        Return -1
                    Finally
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                Case PixelFormat.Format32bppRgb
                    Dim b(2097152 - 1) As Byte
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        ' The byte stride divided by 4 gives the number of 32-bit pixels per row.
                        Dim s = Math.Abs(m.Stride) >> 2
                        Dim a(s - 1) As Integer
                        Dim im As IntPtr = m.Scan0
                        Dim w As Integer = r.Width - 1
                        For k = 0 To r.Height - 1
                            Runtime.InteropServices.Marshal.Copy(im, a, 0, s)
                            im += m.Stride
                            Dim i As Integer = 0
                            For j = 0 To w
                                ' The top byte is unused in this format and is masked off, so
                                ' pixels that differ only there count as one color.
                                Dim p = a(i) And 16777215
                                i += 1
                                Dim bi = p >> 3
                                Dim ba = CByte(1 << (7 - (p And 7)))
                                If ((b(bi) And ba) = 0) Then
                                    b(bi) = b(bi) Or ba
                                    q += 1
                                End If
                            Next
                        Next
                        b = Nothing
                    Catch ex As Exception
                        Return -1
                    Finally
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                ' Straight and premultiplied ARGB share this branch. The stored RGB bits are
                ' counted as they are, without undoing premultiplication.
                Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb
                    Dim b(2097152 - 1) As Byte
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        Dim s = Math.Abs(m.Stride) >> 2
                        Dim a(s - 1) As Integer
                        Dim im As IntPtr = m.Scan0
                        Dim w As Integer = r.Width - 1
                        For k = 0 To r.Height - 1
                            Runtime.InteropServices.Marshal.Copy(im, a, 0, s)
                            im += m.Stride
                            Dim i = 0
                            For j = 0 To w
                                Dim p = a(i)
                                i += 1
                                ' &HFF000000 is an Integer literal that selects the alpha byte.
                                ' Pixels with zero alpha are skipped, and any other alpha is
                                ' dropped before the lookup, so one RGB value at different nonzero
                                ' alphas counts once.
                                If (p And &HFF000000) <> 0 Then
                                    p = p And 16777215
                                    Dim bi = p >> 3
                                    Dim ba = CByte(1 << (7 - (p And 7)))
                                    If ((b(bi) And ba) = 0) Then
                                        b(bi) = b(bi) Or ba
                                        q += 1
                                    End If
                                End If
                            Next
                        Next
                        b = Nothing
                    Catch ex As Exception
                        Return -1
                    Finally
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                ' For this format value, each pixel is read as a full 32-bit unsigned value with
                ' no masking.
                Case CType(8207, PixelFormat)
                    ' 536870912 bytes give 2^32 bits, one for every UInteger value, and the array
                    ' is allocated before the bitmap is locked.
                    Dim b(536870912 - 1) As Byte
                    Try
                        m = Source.LockBits(r, ImageLockMode.ReadOnly, Source.PixelFormat)
                        Dim s = Math.Abs(m.Stride) >> 2
                        Dim n = Math.Abs(m.Stride) - 1
                        Dim by(n) As Byte
                        Dim a(s - 1) As UInteger
                        Dim im As IntPtr = m.Scan0
                        Dim w As Integer = r.Width - 1
                        For k = 0 To r.Height - 1
                            Runtime.InteropServices.Marshal.Copy(im, by, 0, by.Length)
                            ' Marshal.Copy has no UInteger overload, so the raw row bytes are
                            ' reinterpreted with Buffer.BlockCopy.
                            Buffer.BlockCopy(by, 0, a, 0, by.Length)
                            im += m.Stride
                            Dim i As Integer = 0
                            For j = 0 To w
                                Dim p = a(i)
                                i += 1
                                ' p is a UInteger, so bi can reach 536870911, the last byte of the
                                ' set.
                                Dim bi = p >> 3
                                Dim ba = CByte(1 << (7 - (p And 7)))
                                If ((b(bi) And ba) = 0) Then
                                    b(bi) = b(bi) Or ba
                                    q += 1
                                End If
                            Next
                        Next
                        b = Nothing
                    Catch ex As Exception
                        Return -1
                    Finally
                        If Not m Is Nothing Then Source.UnlockBits(m)
                    End Try
                    Return q
                ' Any other pixel format returns -1 without locking.
                Case Else
                    Return -1
            End Select
        End Function

    End Class
End Namespace
