Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports RenraRia.InteropServices
Imports System.Runtime.CompilerServices

Namespace RenraRia.Picture.ColorProfile
Partial Public Class CMS

#Region "CMSBitmapData"

    Partial Public Class CMSBitmapData
        Implements ICloneable, IDisposable

        ''' <summary>
        ''' Set on some scaled results to the image and clamped area they came from.
        ''' </summary>
        Protected _Parent As CMSBitmapData
        Protected _ParentArea As Rectangle

        ''' <summary>
        ''' Converts the CMSBitmapData instance to a Bitmap.
        ''' </summary>
        ''' <returns>System.Drawing.Bitmap.</returns>
        Public Function toBitmap() As Bitmap
            ' Formats without a case here return Nothing. For the stream-decoded formats, a
            ' failure in Image.FromStream is swallowed and Nothing is returned as well.
            Dim RtnBmp As Bitmap = Nothing

            Select Case _Pixelformat
                Case CMSEnum.LCMSPixelFormat.BGR_8
                    RtnBmp = New Bitmap(_Width, _Height, Imaging.PixelFormat.Format24bppRgb)
                    Dim boundsRect As New Rectangle(0, 0, _Width, _Height)
                    Dim bmpData As BitmapData = RtnBmp.LockBits(boundsRect, ImageLockMode.ReadWrite, RtnBmp.PixelFormat)

                    Try
                        Dim SourceIndex As Integer = 0
                        Dim DestPointer As IntPtr = bmpData.Scan0
                        ' Copies only the bytes both rows hold, so a source stride wider than the
                        ' GDI+ stride cannot overrun a destination row. Abs covers a negative
                        ' bottom-up stride.
                        Dim Count As Integer = Math.Min(_Stride, Math.Abs(bmpData.Stride))
                        Dim Y As Integer

                        For Y = 0 To bmpData.Height - 1
                            ' Copy data from byte array to Bitmap Scan0
                            Marshal.Copy(_PixelArray, SourceIndex, DestPointer, Count)
                            SourceIndex += _Stride
                            ' Adding the signed bitmap stride walks rows in the bitmap's own
                            ' order, while the source always steps forward by _Stride.
                            DestPointer += bmpData.Stride
                        Next
                    Finally
                        If bmpData IsNot Nothing Then RtnBmp.UnlockBits(bmpData)
                    End Try
                Case CMSEnum.LCMSPixelFormat.RGB_8

                    Using ms As Stream = WriteStream()
                        Try
                            RtnBmp = ImageFromStreamCopy(ms)
                        Catch ex As Exception

                        End Try
                        ms.Close()
                    End Using

                Case CMSEnum.LCMSPixelFormat.BGRA_8
                    RtnBmp = New Bitmap(_Width, _Height, Imaging.PixelFormat.Format32bppArgb)
                    Dim boundsRect As New Rectangle(0, 0, _Width, _Height)
                    Dim bmpData As BitmapData = RtnBmp.LockBits(boundsRect, ImageLockMode.ReadWrite, RtnBmp.PixelFormat)

                    Try
                        Dim Y As Integer
                        Dim SourceIndex As Integer = 0
                        Dim DestPointer As IntPtr = bmpData.Scan0
                        Dim Count As Integer = Math.Min(_Stride, Math.Abs(bmpData.Stride))

                        For Y = 0 To bmpData.Height - 1
                            ' Copy data from byte array to Bitmap Scan0
                            Marshal.Copy(_PixelArray, SourceIndex, DestPointer, Count)
                            DestPointer += bmpData.Stride
                            SourceIndex += _Stride
                        Next
                    Finally
                        If bmpData IsNot Nothing Then RtnBmp.UnlockBits(bmpData)
                    End Try
                Case CMSEnum.LCMSPixelFormat.RGBA_8

                    Using ms As Stream = WriteStream()
                        Try
                            RtnBmp = ImageFromStreamCopy(ms)
                        Catch ex As Exception

                        End Try
                        ms.Close()
                    End Using

                Case CMSEnum.LCMSPixelFormat.RGB_16

                    Using ms As Stream = WriteStream()
                        Try
                            RtnBmp = ImageFromStreamCopy(ms)
                        Catch ex As Exception

                        End Try
                        ms.Close()
                    End Using

                Case CMSEnum.LCMSPixelFormat.BGR_16

                    Using ms As Stream = WriteStream()
                        Try
                            RtnBmp = ImageFromStreamCopy(ms)
                        Catch ex As Exception

                        End Try
                        ms.Close()
                    End Using

                Case CMSEnum.LCMSPixelFormat.RGBA_16
                    Using ms As Stream = WriteStream()
                        Try
                            RtnBmp = ImageFromStreamCopy(ms)
                        Catch ex As Exception

                        End Try
                        ms.Close()
                    End Using
                Case CMSEnum.LCMSPixelFormat.BGRA_16

                    Using ms As Stream = WriteStream()
                        Try
                            RtnBmp = ImageFromStreamCopy(ms)
                        Catch ex As Exception

                        End Try
                        ms.Close()
                    End Using
                Case CMSEnum.LCMSPixelFormat.CMYK_8_REV
                    Using ms As Stream = WriteStream()
                        Try
                            RtnBmp = ImageFromStreamCopy(ms)
                        Catch ex As Exception

                        End Try
                        ms.Close()
                    End Using
                Case CMSEnum.LCMSPixelFormat.CMYK_8
                    ' Only CMYK_8 calls AdvancedNativeBitmapData before the stream is written; the
                    ' other stream-decoded formats do not.
                    AdvancedNativeBitmapData()

                    Using ms As Stream = WriteStream()
                        Try
                            RtnBmp = ImageFromStreamCopy(ms)
                        Catch ex As Exception

                        End Try
                        ms.Close()
                    End Using
                Case CMSEnum.LCMSPixelFormat.GRAY_8
                    RtnBmp = New Bitmap(_Width, _Height, Imaging.PixelFormat.Format8bppIndexed)
                    Dim boundsRect As New Rectangle(0, 0, _Width, _Height)
                    ' Palette returns a copy, so the gray ramp only takes effect once it is
                    ' assigned back to RtnBmp.Palette. That assignment happens before LockBits.
                    Dim imgPalette As ColorPalette = RtnBmp.Palette

                    With imgPalette
                        ' An 8bpp indexed palette has 256 entries, so x stays within 0 to 255 and
                        ' index i maps to gray level i.
                        For x As Integer = 0 To .Entries.Count - 1
                            .Entries(x) = Color.FromArgb(x, x, x)
                        Next
                    End With

                    RtnBmp.Palette = imgPalette
                    Dim bmpData As BitmapData = RtnBmp.LockBits(boundsRect, ImageLockMode.ReadWrite, RtnBmp.PixelFormat)

                    Try
                        Dim Y As Integer
                        Dim SourceIndex As Integer = 0
                        Dim DestPointer As IntPtr = bmpData.Scan0
                        Dim Count As Integer = Math.Min(_Stride, Math.Abs(bmpData.Stride))

                        For Y = 0 To bmpData.Height - 1

                            ' Copy data from byte array to Bitmap Scan0
                            Marshal.Copy(_PixelArray, SourceIndex, DestPointer, Count)
                            DestPointer += bmpData.Stride
                            SourceIndex += _Stride
                        Next
                    Finally
                        If bmpData IsNot Nothing Then RtnBmp.UnlockBits(bmpData)
                    End Try
                Case CMSEnum.LCMSPixelFormat.GRAY_16

                    RtnBmp = New Bitmap(_Width, _Height, Imaging.PixelFormat.Format16bppGrayScale)
                    Dim boundsRect As New Rectangle(0, 0, _Width, _Height)
                    Dim bmpData As BitmapData = RtnBmp.LockBits(boundsRect, ImageLockMode.ReadWrite, RtnBmp.PixelFormat)

                    Try
                        Dim Y As Integer
                        Dim SourceIndex As Integer = 0
                        Dim DestPointer As IntPtr = bmpData.Scan0
                        Dim Count As Integer = Math.Min(_Stride, Math.Abs(bmpData.Stride))

                        For Y = 0 To bmpData.Height - 1
                            ' Copy data from byte array to Bitmap Scan0
                            Marshal.Copy(_PixelArray, SourceIndex, DestPointer, Count)
                            DestPointer += bmpData.Stride
                            SourceIndex += _Stride
                        Next
                    Finally
                        If bmpData IsNot Nothing Then RtnBmp.UnlockBits(bmpData)
                    End Try
            End Select

            Return RtnBmp

        End Function

        Private Shared Function ImageFromStreamCopy(source As Stream) As Bitmap
            ' The image reads from its stream for its whole lifetime, so it is given a copy
            ' that stays open rather than the stream that the caller closes.
            Dim copy As New MemoryStream()
            source.CopyTo(copy)
            copy.Position = 0
            Return CType(Image.FromStream(copy), Bitmap)
        End Function

#Region "ClientData Methods"

        ''' <summary>
        ''' Gets a new CMSBitmapData object as specfied by the rectangle within your object's pixel data.
        ''' The original object's pixel data will be unmodified. The new object will reference this instance
        ''' This prevents the pixel data from being modified when invalid areas are passed.
        ''' </summary>
        ''' <param name="rect">A Rectangle structure that specifies the portion of your object's pixel data that needs to be returned.</param>
        ''' <returns>A CMSBitmapData object with the same pixel format as your object and a size as specified by rect.</returns>
        Public Function ClientData(ByRef rect As Rectangle) As [CMSBitmapData]

            Dim objClientData As CMSBitmapData
            Dim oBoundsRect As New Rectangle(0, 0, _Width, _Height)

            ' An empty rectangle selects the whole image. Because rect is ByRef, the caller's
            ' rectangle is replaced by the clamped area that is actually copied.
            If rect.IsEmpty Then rect = oBoundsRect

            rect = Rectangle.Intersect(rect, oBoundsRect)

            With rect
                ' Returns Nothing when rect does not overlap the image.
                If rect.Size.IsEmpty Then Return Nothing

                ' Create a new CMSBitmapData object with the pixel format of this object
                objClientData = New CMSBitmapData()
                objClientData._Pixelformat = _Pixelformat
                objClientData._StrideType = _StrideType
                objClientData._BitsPerPixel = _BitsPerPixel
                objClientData._Init = _Init
                ' The copy records its source and the clamped area. Pixel bytes are always copied,
                ' so edits to the copy do not reach this instance.
                objClientData._Parent = Me
                objClientData._ParentArea = rect

                If rect.Size = oBoundsRect.Size Then
                    With objClientData
                        ._Width = _Width
                        ._Height = _Height
                        ._Stride = _Stride
                    End With

                    Dim ptr As Byte() = _PixelArray

                    If ptr IsNot Nothing Then
                        With objClientData
                            ' GetUpperBound gives the last index, so the new array has the same
                            ' length as the source.
                            ._PixelArray = New Byte(ptr.GetUpperBound(0)) {}

                            Array.Copy(_PixelArray, ._PixelArray, _PixelArray.Length)
                        End With
                    End If
                Else
                    objClientData._Width = rect.Width
                    objClientData._Height = rect.Height
                    objClientData._Stride = objClientData.CalcStride()

                    ' A new array is zero-filled, so any row padding beyond BytesPerRow stays
                    ' zero.
                    objClientData._PixelArray = New Byte((objClientData._Stride * rect.Height) - 1) {}

                    ' Example at 24 bits per pixel (3 bytes), _Stride 3000 and rect at (10, 5):
                    ' the first source byte is 3000 * 5 + 10 * 3 = 15030.
                    Dim StartOffset As Integer = (_Stride * rect.Y)
                    ' The shift drops partial bytes, so these offsets assume each pixel is a whole
                    ' number of bytes.
                    Dim XOffset As Integer = (rect.X * (_BitsPerPixel >> 3))
                    Dim BytesPerRow As Integer = (rect.Width * (_BitsPerPixel >> 3))

                    Dim SourceIndex As Integer = StartOffset + XOffset
                    Dim DestIndex As Integer = 0

                    For Y As Integer = 0 To rect.Height - 1
                        Array.Copy(_PixelArray, SourceIndex, objClientData._PixelArray, DestIndex, BytesPerRow)
                        ' Source and destination advance by their own strides because the cropped
                        ' row is narrower than the source row.
                        SourceIndex += _Stride
                        DestIndex += objClientData._Stride
                    Next
                End If
            End With

            Return objClientData

        End Function

        ''' <summary>
        ''' Uses the same clamping as ClientData but returns only the bytes. stride receives the row
        ''' pitch of the returned array, which is the source _Stride for a full-size request.
        ''' </summary>
        Private Function GetClientDataBytes(ByRef rect As Rectangle, Optional ByRef stride As Integer = 0) As Byte()

            Dim oBoundsRect As Rectangle = New Rectangle(0, 0, _Width, _Height)

            If rect.IsEmpty Then rect = oBoundsRect

            rect = Rectangle.Intersect(rect, oBoundsRect)

            With rect
                ' Returns Nothing when there is no overlap, and also when the full-size path finds
                ' no pixel array.
                If rect.Size.IsEmpty Then Return Nothing

                If rect.Size = oBoundsRect.Size Then
                    stride = Me._Stride

                    If _PixelArray IsNot Nothing Then
                        Dim length As Integer = _PixelArray.GetUpperBound(0)
                        Dim ClientData As Byte() = New Byte(length) {}

                        Array.Copy(_PixelArray, ClientData, _PixelArray.Length)
                        Return ClientData
                    Else
                        Return Nothing
                    End If
                Else
                    ' Calculate the stride for the requested rectangle. This is used
                    ' to determine the size of the data array and to compute the starting
                    ' offset into this objects byte array.
                    stride = CalcStride(rect.Width, _BitsPerPixel, _StrideType)

                    ' Allocate a new byte array for the client data
                    Dim ClientData As Byte() = New Byte((stride * rect.Height) - 1) {}

                    ' This is the offset into this objects pixel data array for the given row.
                    ' This assumes the objects stride calculation is byte aligned for the current pixel format
                    Dim StartOffset As Integer = (_Stride * rect.Y)
                    Dim XOffset As Integer = (rect.X * (_BitsPerPixel >> 3))
                    Dim BytesPerRow As Integer = (rect.Width * (_BitsPerPixel >> 3))

                    ' Reassign StartOffset to include the row and column offset. This new offset will serve as the source 
                    ' pixel offset for the given area specified by the Rectangle.
                    StartOffset += XOffset
                    Dim DestIndex As Integer = 0

                    For y As Integer = 0 To rect.Height - 1
                        Array.Copy(_PixelArray, StartOffset, ClientData, DestIndex, BytesPerRow)

                        StartOffset += _Stride
                        DestIndex += stride
                    Next

                    Return ClientData
                End If
            End With

        End Function

#End Region

#Region "Pixel Format Methods"

        ''' <summary>
        ''' Gets the System.Windows.Media.PixelFormat that matches an LCMSPixelFormat value.
        ''' </summary>
        ''' <param name="PixelFormat">The LCMSPixelFormat.</param>
        ''' <returns>The matching MediaPixelFormat, or the default value if there is none.</returns>
        Public Shared Function GetMediaPixelFormat(PixelFormat As CMSEnum.LCMSPixelFormat) As System.Windows.Media.PixelFormat
            ' Formats not listed fall out of the Select and return the default PixelFormat value.
            Select Case PixelFormat
                Case CMSEnum.LCMSPixelFormat.BGR_8
                    Return Windows.Media.PixelFormats.Bgr24
                Case CMSEnum.LCMSPixelFormat.RGB_8
                    Return Windows.Media.PixelFormats.Rgb24
                Case CMSEnum.LCMSPixelFormat.RGB_16
                    Return Windows.Media.PixelFormats.Rgb48
                Case CMSEnum.LCMSPixelFormat.BGRA_8
                    Return Windows.Media.PixelFormats.Bgra32
                Case CMSEnum.LCMSPixelFormat.RGBA_16
                    Return Windows.Media.PixelFormats.Rgba64
                Case CMSEnum.LCMSPixelFormat.CMYK_8_REV
                    Return Windows.Media.PixelFormats.Cmyk32
                Case CMSEnum.LCMSPixelFormat.GRAY_16
                    Return Windows.Media.PixelFormats.Gray16
            End Select
        End Function

        ''' <summary>
        ''' Determines whether or not an LCMSPixelFormat value can be valid MediaPixelFormat value.
        ''' </summary>
        ''' <param name="PixelFormat">The LCMSPixelFormat.</param>
        ''' <returns>Is this a compatible LCMSPixelFormat value.</returns>
        Public Shared Function CanMediaPixelFormat(PixelFormat As CMSEnum.LCMSPixelFormat) As Boolean
            ' True only for the seven listed formats; every other value, including GRAY_8,
            ' gives False.
            Select Case PixelFormat
                Case CMSEnum.LCMSPixelFormat.BGR_8
                    Return True
                Case CMSEnum.LCMSPixelFormat.RGB_8
                    Return True
                Case CMSEnum.LCMSPixelFormat.RGB_16
                    Return True
                Case CMSEnum.LCMSPixelFormat.BGRA_8
                    Return True
                Case CMSEnum.LCMSPixelFormat.RGBA_16
                    Return True
                Case CMSEnum.LCMSPixelFormat.CMYK_8_REV
                    Return True
                Case CMSEnum.LCMSPixelFormat.GRAY_16
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Gets the associated MediaPixelFormat compatible pixel format or itself if it is already compatible.
        ''' </summary>
        ''' <param name="PixelFormat">The pixel format to get the associated compatible pixel format.</param>
        ''' <returns>An LCMSPixelFormat capable of being used as a MediaPixelFormat</returns>
        Public Shared Function GetCompatibleFormat4MediaPixelFormat(PixelFormat As CMSEnum.LCMSPixelFormat) As CMSEnum.LCMSPixelFormat
            ' Swapped channel orders map to a listed format of the same depth: BGR_16 to RGB_16,
            ' RGBA_8 to BGRA_8, and BGRA_16 to RGBA_16.
            Select Case PixelFormat
                Case CMSEnum.LCMSPixelFormat.BGR_8, CMSEnum.LCMSPixelFormat.RGB_8, CMSEnum.LCMSPixelFormat.RGB_16, CMSEnum.LCMSPixelFormat.BGRA_8, CMSEnum.LCMSPixelFormat.RGBA_16, CMSEnum.LCMSPixelFormat.CMYK_8_REV
                    Return PixelFormat
                Case CMSEnum.LCMSPixelFormat.BGR_16
                    Return CMSEnum.LCMSPixelFormat.RGB_16
                Case CMSEnum.LCMSPixelFormat.RGBA_8
                    Return CMSEnum.LCMSPixelFormat.BGRA_8
                Case CMSEnum.LCMSPixelFormat.BGRA_16
                    Return CMSEnum.LCMSPixelFormat.RGBA_16
                Case CMSEnum.LCMSPixelFormat.GRAY_16
                    Return CMSEnum.LCMSPixelFormat.GRAY_16
                Case Else
                    ' Nothing here yields the enum's zero value, not a null.
                    Return Nothing
            End Select
        End Function

#End Region

#Region "Basic Crop / Scale Functions"

        ''' <summary>
        ''' Creates a new cloned CMSBitmapData from the current instance with the bitmap data properly scaled and cropped
        ''' according to the arguments passed.
        ''' </summary>
        ''' <param name="CropRectangle">Rectangle to crop this instance's bitmap data to.</param>
        ''' <param name="ScaleSize">Size that the bitmap needs to be scaled to.</param>
        ''' <returns>The CMSBitmapData instance resulting from the operation, null on failure</returns>
        Public Function ScaledClientDataEx(CropRectangle As Rectangle, ScaleSize As Size, Optional Type As ScaleType = ScaleType.Bicubic) As CMSBitmapData
            Select Case Type
                Case ScaleType.Bilinear
                    Return CropScaleBiLinear(CropRectangle, ScaleSize)
                Case ScaleType.Bicubic
                    Return CropScaleBiCubic(CropRectangle, ScaleSize)
                ' Any value other than Bilinear or Bicubic falls through to nearest neighbour.
                Case Else
                    Return CropScaleNearestNeighbor(CropRectangle, ScaleSize)
            End Select
        End Function

        ''' <summary>
        ''' Returns a scaled and cropped section of the current instance's bit data
        ''' </summary>
        ''' <param name="rect">A Rectangle contains the area to sample.</param>
        ''' <param name="Size">A Size that specifies bounds.</param>
        ''' <returns>Shrinked CMSBitmapData or in heigth-width proportional of the original</returns>
        Public Function CropDownScale(rect As Rectangle, ByVal Size As Size) As CMSBitmapData
            Dim oBoundsRect As Rectangle = New Rectangle(0, 0, _Width, _Height)

            ' An empty rectangle means the whole image. The result is then clamped to the bounds,
            ' and Nothing is returned when nothing overlaps.
            If rect.IsEmpty Then rect = oBoundsRect

            ' Intersect the clientdata rectangle with the bounds rectangle.
            rect = Rectangle.Intersect(rect, oBoundsRect)

            If rect.Size.IsEmpty Then Return Nothing

            ' A height of -1 means the size is calculated from the proportions of the clientdata
            If Size.Height = -1 Then
                ' Example: a 400x300 crop with Size(100, -1) becomes 100x75, and a 300x400 crop
                ' becomes 75x100. Size.Width therefore bounds the longer side.
                If rect.Height > rect.Width Then
                    ' If the height of the clientdata is greater than the width, use the width
                    ' as the height and scale the width based on the height of clientdata
                    Size.Height = Size.Width
                    Size.Width = CInt(Size.Height / rect.Height * rect.Width)
                Else
                    ' Else calculate the height based on the width
                    Size.Height = CInt(Size.Width / rect.Width * rect.Height)
                End If
            End If

            ' Nothing is returned when either dimension is zero.
            If Size.Width = 0 OrElse Size.Height = 0 Then Return Nothing

            ' If the rect size match Size, return the clientdata for the given rectangle
            If rect.Size = Size Then Return Me.ClientData(rect)

            Dim pixeldataSize As Integer = Me._BitsPerPixel >> 3
            Dim sampleByteSize As Integer = 1

            ' Pixels wider than 4 bytes are treated as 16-bit channels. At 48 bpp, 6 bytes become
            ' three 2-byte samples; at 32 bpp, 4 bytes become four 1-byte samples.
            If pixeldataSize > 4 Then sampleByteSize = 2

            Dim sampleCount As Integer = (pixeldataSize \ sampleByteSize)
            ' Rounds the ratio up without Math.Ceiling. 1000 / 300 = 3.33 gives a window of 4,
            ' while an exact 600 / 300 = 2 stays 2. Each averaging window therefore spans at least
            ' the source pixels that map to one output pixel.
            Dim sampleWidth As Integer = CInt(Fix(rect.Width / Size.Width + 0.9999999999999999))
            Dim sampleHeight As Integer = CInt(Fix(rect.Height / Size.Height + 0.9999999999999999))

            Dim avgPixelIndex As Integer = sampleWidth >> 1
            Dim avgPixelIndex2 As Integer = sampleHeight >> 1
            Dim destXSample As Double
            Dim destYSample As Double

            ' The steps are fractional and accumulate as Double, so sample positions follow the
            ' true ratio rather than the rounded-up window size.
            Dim yScale As Double = rect.Height / Size.Height
            Dim xScale As Double = rect.Width / Size.Width
            Dim sourceOffset As Integer = 0

            ' The result has the requested size and the source pixel format, so each output pixel
            ' takes pixeldataSize bytes.
            Dim ScaledClientData As New CMSBitmapData(Size.Width, Size.Height, -1, _Pixelformat)

            ' This value is used to increment the destinition pointer below.
            Dim destinationIndex As Integer = 0

            ' Sample positions start half a window past the crop origin, so the first window
            ' starts at the crop origin.
            destYSample = avgPixelIndex2 + rect.Y
            Dim DataStruct As New ValteVel.BMPData
            DataStruct.Width = _Width
            DataStruct.Height = _Height
            DataStruct.Stride = _Stride
            DataStruct.BPP = _BitsPerPixel
            DataStruct.SampleByteSize = sampleByteSize
            DataStruct.SampleCount = sampleCount
            ' Both buffers are locked before Scan0 is read and unlocked in Finally, so an
            ' exception from AveragePixel does not leave them locked.
            Dim GHandle As GCHandle = Lock()
            Dim destGHandle As GCHandle = ScaledClientData.Lock()

            Try
                Dim AccumulatorPointer As IntPtr = Scan0
                Dim destinationPointer As IntPtr = ScaledClientData.Scan0
                DataStruct.ImageBuffer = AccumulatorPointer

                For y As Integer = 0 To Size.Height - 1
                    destXSample = avgPixelIndex + rect.X

                    ' Start at the beginning of the destination row.
                    sourceOffset = destinationIndex

                    For x As Integer = 0 To Size.Width - 1
                        ' The window is in source image coordinates and centred on the current
                        ' sample position, because DataStruct describes the whole source buffer
                        ' rather than the crop.
                        Dim SampleRectangle As New Rectangle(CInt(destXSample) - avgPixelIndex, CInt(destYSample) - avgPixelIndex2, sampleWidth, sampleHeight)
                        ' AveragePixel is given the address of the current output pixel, computed
                        ' from the locked destination Scan0 plus the byte offset within the
                        ' destination.
                        ValteVel.AveragePixel.Invoke(DataStruct, SampleRectangle, -1, IntPtr.Add(destinationPointer, sourceOffset))

                        ' Increment destXSample based on the clientdata scaling value.
                        destXSample += xScale
                        sourceOffset += pixeldataSize
                    Next

                    ' Increment destYSample based on the clientdata scaling value.
                    destYSample += yScale
                    ' Advancing by the destination Stride rather than Width times pixel size skips
                    ' each row's padding.
                    destinationIndex += ScaledClientData.Stride
                Next

            Finally
                Unlock(GHandle)
                ScaledClientData.Unlock(destGHandle)
            End Try

            Return ScaledClientData
        End Function


#End Region

    End Class

#End Region

End Class
End Namespace
