Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture
    ''' <summary>
    ''' Reads the sensor data of a RAW picture (a Bayer mosaic, red-green/green-blue, stored row by row with a fixed
    ''' number of bits per sample) into a picture: each 2x2 cell gives one pixel (half size, the "fast" way), scaled to
    ''' 8 bits and white-balanced with the camera's multipliers.
    ''' </summary>
    Public Class RawRoutines

        Public Enum ByteOrder
            II = 0
            MM = 1
        End Enum

        Public Enum RawType
            [Nothing] = 0
            Panasonic = 1
            Leica = 2
            Leaf = 3
        End Enum

        Private ReadOnly _Data As Byte()
        Private ReadOnly _Bits As Integer
        Private ReadOnly _Width As Integer
        Private ReadOnly _RowLength As Integer
        Private ReadOnly _Order As ByteOrder
        Private ReadOnly _Type As RawType
        Private _Red As Double = 1, _Green As Double = 1, _Blue As Double = 1

        ''' <param name="Data">The sensor data as stored (strips or tiles).</param>
        ''' <param name="Bits">Bits per sample (8, 10, 12, 14 or 16).</param>
        ''' <param name="Width">Samples per row.</param>
        ''' <param name="RowLength">Bytes per row.</param>
        Public Sub New(ByVal Data As Byte(), ByVal Bits As Integer, ByVal Width As Integer, ByVal RowLength As Integer, ByVal Order As ByteOrder, ByVal Type As RawType)
            _Data = Data
            _Bits = If(Bits <= 0 OrElse Bits > 16, 16, Bits)
            _Width = Width
            _RowLength = RowLength
            _Order = Order
            _Type = Type
        End Sub

        ''' <summary>
        ''' Sets the white balance from the camera's red, green and blue levels (red and blue are taken relative to green).
        ''' </summary>
        Public Sub WhiteAdjustment(ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer, ByVal Compression As Integer)
            If Red <= 0 OrElse Green <= 0 OrElse Blue <= 0 Then
                _Red = 1 : _Green = 1 : _Blue = 1
            Else
                _Red = Red / Green : _Green = 1 : _Blue = Blue / Green
            End If
        End Sub

        Private ReadOnly Property Height As Integer
            Get
                If _RowLength <= 0 Then Return 0
                Return _Data.Length \ _RowLength
            End Get
        End Property

        Private Function Sample(ByVal Row As Integer, ByVal Col As Integer) As Integer
            Dim rowStart As Integer = Row * _RowLength
            Select Case _Bits
                Case 16
                    Dim p As Integer = rowStart + Col * 2
                    If p + 1 >= _Data.Length Then Return 0
                    Return If(_Order = ByteOrder.MM, (CInt(_Data(p)) << 8) Or _Data(p + 1), (CInt(_Data(p + 1)) << 8) Or _Data(p))
                Case 8
                    Dim p As Integer = rowStart + Col
                    Return If(p < _Data.Length, _Data(p), 0)
                Case Else
                    ' Packed samples: Motorola order reads the bits from the high end, Intel order from the low end.
                    Dim bitPos As Long = CLng(Col) * _Bits
                    Dim value As Integer = 0
                    For i As Integer = 0 To _Bits - 1
                        Dim b As Long = bitPos + i
                        Dim p As Long = rowStart + (b >> 3)
                        If p >= _Data.Length Then Return value
                        If _Order = ByteOrder.MM Then
                            value = (value << 1) Or ((_Data(CInt(p)) >> (7 - CInt(b And 7))) And 1)
                        Else
                            value = value Or (((_Data(CInt(p)) >> CInt(b And 7)) And 1) << i)
                        End If
                    Next
                    Return value
            End Select
        End Function

        ''' <summary>
        ''' The picture at half size (one pixel for each 2x2 cell of the mosaic), 24 bits per pixel.
        ''' </summary>
        Public Function GetFastRawPicture() As Bitmap
            Dim w As Integer = _Width \ 2, h As Integer = Height \ 2
            If w <= 0 OrElse h <= 0 Then Return Nothing
            Dim maxValue As Double = (1 << _Bits) - 1
            Dim bmp As New Bitmap(w, h, PixelFormat.Format24bppRgb)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, bmp.PixelFormat)
            Try
                Dim line(bd.Stride - 1) As Byte
                For y As Integer = 0 To h - 1
                    For x As Integer = 0 To w - 1
                        Dim r As Double = Sample(2 * y, 2 * x) * _Red
                        Dim g As Double = (Sample(2 * y, 2 * x + 1) + Sample(2 * y + 1, 2 * x)) / 2 * _Green
                        Dim b As Double = Sample(2 * y + 1, 2 * x + 1) * _Blue
                        line(3 * x) = ToByte(b / maxValue)
                        line(3 * x + 1) = ToByte(g / maxValue)
                        line(3 * x + 2) = ToByte(r / maxValue)
                    Next
                    Marshal.Copy(line, 0, bd.Scan0 + y * bd.Stride, bd.Stride)
                Next
            Finally
                bmp.UnlockBits(bd)
            End Try
            Return bmp
        End Function

        Private Shared Function ToByte(ByVal Value As Double) As Byte
            ' A gamma of 1/2.2 turns the linear sensor values into viewable ones.
            If Value <= 0 Then Return 0
            If Value >= 1 Then Return 255
            Return CByte(255 * System.Math.Pow(Value, 1 / 2.2))
        End Function

        Public Function GetFastRawBitmapSource() As Windows.Media.Imaging.BitmapSource
            Return ToBitmapSource(GetFastRawPicture())
        End Function

        ''' <summary>
        ''' The picture scaled to fit into the given size.
        ''' </summary>
        Public Function ReadThumbnail(ByVal Size As Size) As Bitmap
            Dim full As Bitmap = GetFastRawPicture()
            If full Is Nothing Then Return Nothing
            Dim f As Double = System.Math.Min(Size.Width / full.Width, Size.Height / full.Height)
            If f >= 1 Then Return full
            Dim thumb As New Bitmap(System.Math.Max(1, CInt(full.Width * f)), System.Math.Max(1, CInt(full.Height * f)), PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(thumb)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
                g.DrawImage(full, 0, 0, thumb.Width, thumb.Height)
            End Using
            full.Dispose()
            Return thumb
        End Function

        Public Function ReadThumbnailBitmapSource(ByVal Size As Size) As Windows.Media.Imaging.BitmapSource
            Return ToBitmapSource(ReadThumbnail(Size))
        End Function

        Private Shared Function ToBitmapSource(ByVal Bmp As Bitmap) As Windows.Media.Imaging.BitmapSource
            If Bmp Is Nothing Then Return Nothing
            Dim bd As BitmapData = Bmp.LockBits(New Rectangle(0, 0, Bmp.Width, Bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            Try
                Dim pixels(bd.Stride * Bmp.Height - 1) As Byte
                Marshal.Copy(bd.Scan0, pixels, 0, pixels.Length)
                Return Windows.Media.Imaging.BitmapSource.Create(Bmp.Width, Bmp.Height, 96, 96, Windows.Media.PixelFormats.Bgr24, Nothing, pixels, bd.Stride)
            Finally
                Bmp.UnlockBits(bd)
                Bmp.Dispose()
            End Try
        End Function
    End Class
End Namespace
