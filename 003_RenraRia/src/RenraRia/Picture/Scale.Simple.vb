Imports RenraRia.Picture.ColorProfile.CMS

Namespace RenraRia.Picture
    Partial Public Class Scale
        ''' <summary>
        ''' Shrinks by half or more on both axes: each new pixel is the mean of the source pixels its area covers.
        ''' </summary>
        Private Function _ResizeLinear_Simple(ByVal Size As Size) As CMSBitmapData
            ' The result has the requested size and the source's pixel format, so each output
            ' pixel uses the same byte layout as the source.
            Dim result As New CMSBitmapData(Size.Width, Size.Height, -1, Me._BitmapData.PixelFormat)
            Dim src As Byte() = Me._BitmapData.PixelArray
            Dim dst As Byte() = result.PixelArray
            Dim sw As Integer = Me._BitmapData.Width, sh As Integer = Me._BitmapData.Height
            ' Holds one running sum per sample of a pixel. The sums are Long so that large boxes
            ' of 16-bit values cannot overflow, and they are cleared for every output pixel.
            Dim sums(Me._SampleCount - 1) As Long
            For y As Integer = 0 To Size.Height - 1
                ' Output row y averages source rows y0 to y1-1. With 10 source rows and 4 output
                ' rows, row 0 takes rows 0-1 and row 1 takes rows 2-4, so boxes differ by one row.
                ' The Max keeps at least one row when the source is smaller.
                Dim y0 As Integer = y * sh \ Size.Height, y1 As Integer = System.Math.Max(y0 + 1, (y + 1) * sh \ Size.Height)
                For x As Integer = 0 To Size.Width - 1
                    Dim x0 As Integer = x * sw \ Size.Width, x1 As Integer = System.Math.Max(x0 + 1, (x + 1) * sw \ Size.Width)
                    Array.Clear(sums, 0, sums.Length)
                    For sy As Integer = y0 To y1 - 1
                        Dim p As Integer = sy * Me._BitmapData.Stride + x0 * Me._BytesPerSample
                        For sx As Integer = x0 To x1 - 1
                            For s As Integer = 0 To Me._SampleCount - 1
                                If Me._SampleWidth = 1 Then
                                    sums(s) += src(p + s)
                                Else
                                    ' Two-byte samples are read low byte first.
                                    sums(s) += src(p + 2 * s) Or (CInt(src(p + 2 * s + 1)) << 8)
                                End If
                            Next
                            p += Me._BytesPerSample
                        Next
                    Next
                    ' n is the number of source pixels in the box. The integer division below
                    ' truncates, so a sum of 7 over 2 pixels gives 3.
                    Dim n As Integer = (y1 - y0) * (x1 - x0)
                    Dim q As Integer = y * result.Stride + x * Me._BytesPerSample
                    For s As Integer = 0 To Me._SampleCount - 1
                        Dim v As Long = sums(s) \ n
                        If Me._SampleWidth = 1 Then
                            dst(q + s) = CByte(v)
                        Else
                            ' The mean is written back low byte first, matching the read above.
                            dst(q + 2 * s) = CByte(v And &HFF) : dst(q + 2 * s + 1) = CByte((v >> 8) And &HFF)
                        End If
                    Next
                Next
            Next
            Return result
        End Function
    End Class
End Namespace
