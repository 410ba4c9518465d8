' Crops a rectangle out of the bitmap's pixel data and resamples it to a requested size, using
' nearest-neighbour, bilinear, bicubic or WPF-based paths. Every public entry first clamps the
' crop to the image, with an empty crop meaning the whole image. When the requested height is -1,
' each entry derives the height from the width so the crop's aspect ratio is kept. The bilinear
' and bicubic entries return a plain ClientData crop when nothing needs scaling, and hand strong
' reductions to CropDownScaleMultiCore. The multi-core variants give each destination row to its
' own Parallel.For iteration.
#If DEBUG Then
#Disable Warning IDE0059 ' Unnecessary assignment of a value
#Disable Warning IDE0060 ' Remove unused parameter
#Disable Warning IDE0051 ' Remove unused private members
#Disable Warning IDE0052 ' Remove unused private members
#End If
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading.Tasks
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports RenraRia.Picture.ColorProfile.CMS
Namespace RenraRia.Picture.ColorProfile
Partial Public Class CMS
    Partial Public Class CMSBitmapData
        Implements IDisposable, ICloneable

#Region "Cropping and Scaling"
        ''' <summary>
        ''' Shrinks the crop with the BMPData NearestNeighbor routine, one Parallel.For iteration
        ''' per destination row. A crop that already matches the target size returns
        ''' ClientData(crop), and an empty crop or target size returns Nothing.
        ''' </summary>
        Public Function CropDownScaleMultiCore(ByVal crop As Rectangle, ByVal desiredsize As Size) As CMSBitmapData
            Dim rect = New Rectangle(0, 0, _Width, _Height)
            If crop.IsEmpty Then crop = rect
            crop = Rectangle.Intersect(crop, rect)
            If crop.Size.IsEmpty Then Return Nothing
            ' Height -1 asks for an aspect-preserving height. For a portrait crop the given width
            ' becomes the height and the width is scaled down: crop 300x600 with width 200 gives
            ' 100x200. A landscape crop 400x300 with width 200 gives 200x150. The Double results
            ' are converted back to Integer on assignment.
            If desiredsize.Height = -1 Then
                If (crop.Height > crop.Width) Then
                    desiredsize.Height = desiredsize.Width
                    desiredsize.Width = (desiredsize.Height / crop.Height) * crop.Width
                Else
                    desiredsize.Height = (desiredsize.Width / crop.Width) * crop.Height
                End If

            End If
            If desiredsize.IsEmpty Then Return Nothing
            If (crop.Size = desiredsize) Then Return ClientData(crop)
            ' Samples are 2 bytes wide once a pixel exceeds 4 bytes (48 and 64 bpp). So a 48 bpp
            ' pixel yields 3 samples of 2 bytes, and a 32 bpp pixel yields 4 samples of 1 byte.
            Dim bytesPerPixel = (_BitsPerPixel >> 3)
            Dim szInBytes = 1I
            If bytesPerPixel > 4 Then szInBytes = 2I
            Dim nSamples = (bytesPerPixel \ szInBytes)
            ' Adding just under 1 before truncating rounds the ratio up: 1000/300 = 3.33 gives 4,
            ' while an exact 2.0 stays 2.
            Dim xscale = CInt(Math.Truncate((crop.Width / desiredsize.Width) + 0.9999999999999999))
            Dim yscale = CInt(Math.Truncate((crop.Height / desiredsize.Height) + 0.9999999999999999))
            Dim iscalex = (xscale >> 1)
            Dim iscaley = (yscale >> 1)
            ' Source pixels per destination pixel, kept as fractions and passed to NearestNeighbor
            ' together with the crop origin.
            Dim hy = (crop.Height / desiredsize.Height)
            Dim hx = (crop.Width / desiredsize.Width)
            Dim newbmpdata As New CMSBitmapData(desiredsize.Width, desiredsize.Height, -1, _Pixelformat)

            Dim i As Integer = 0 'index for pixeldata
            Dim calcx, calcy As Double
            calcy = (0.5 + iscaley) + crop.Y
            calcx = (0.5 + iscalex) + crop.X
            ' Describes the source buffer layout to the interop routine; this one descriptor is
            ' shared by every row of the parallel loop.
            Dim bmpdata As New RenraRia.InteropServices.ValteVel.BMPData
            bmpdata.Width = _Width
            bmpdata.Height = _Height
            bmpdata.Stride = _Stride
            bmpdata.BPP = _BitsPerPixel
            bmpdata.SampleByteSize = szInBytes
            bmpdata.SampleCount = nSamples
            ' Both buffers are locked before Scan0 is read. The Finally releases them even if the
            ' loop throws, and also after the Return inside Try.
            Dim bih1 = Lock()
            Dim bih2 = newbmpdata.Lock()
            Try
                Dim sp = Scan0
                Dim dp = newbmpdata.Scan0
                bmpdata.ImageBuffer = sp
                ' Each iteration handles destination row l.
                Parallel.For(0, desiredsize.Height, Sub(l As Integer)
                                                        bmpdata.NearestNeighbor(_PixelArray, crop.X, crop.Y, hx, hy, newbmpdata._PixelArray, desiredsize.Width, l, i)
                                                    End Sub)
                Return newbmpdata
            Finally
                Unlock(bih1)
                newbmpdata.Unlock(bih2)
            End Try
        End Function
        ''' <summary>
        ''' Bicubic resampling of the crop, done row by row in parallel. If the factor on either
        ''' axis is above 0.25 (enlargements, and reductions down to a quarter), BiCubic runs. When
        ''' both axes shrink to a quarter or less, e.g. 1000x800 to 200x160 (0.2 and 0.2), the work
        ''' goes to CropDownScaleMultiCore instead.
        ''' </summary>
        Public Function CropScaleBiCubic(ByVal crop As Rectangle, ByVal desiredsize As Size) As CMSBitmapData
            Dim rect = New Rectangle(0, 0, _Width, _Height)
            If crop.IsEmpty Then crop = rect
            crop = Rectangle.Intersect(crop, rect)
            If crop.Size.IsEmpty Then Return Nothing
            If desiredsize.Height = -1 Then
                If (crop.Height > crop.Width) Then
                    desiredsize.Height = desiredsize.Width
                    desiredsize.Width = (desiredsize.Height / crop.Height) * crop.Width
                Else
                    desiredsize.Height = (desiredsize.Width / crop.Width) * crop.Height
                End If

            End If
            If desiredsize.IsEmpty Then Return Nothing
            Dim hFactor = desiredsize.Width / crop.Width
            Dim vFactor = desiredsize.Height / crop.Height
            If hFactor = 1.0R AndAlso vFactor = 1.0R Then 'Not scaled at all so what do we do? simply return a crop
                Return ClientData(crop)
            End If
            If hFactor > 0.25R OrElse vFactor > 0.25R Then
                ' Declared before Try so that the Finally can reach them.
                Dim bih1, bih2 As GCHandle
                Dim newbmpdata As New CMSBitmapData(desiredsize.Width, desiredsize.Height, -1, _Pixelformat)
                ' Descriptors are sized from the full source image and from the target; their
                ' strides and buffer pointers are filled in only after locking.
                Dim srcbmp = RenraRia.InteropServices.ValteVel.BMPDataFromPixelFormat(Width, Height, _Pixelformat)
                Dim dstbmp = RenraRia.InteropServices.ValteVel.BMPDataFromPixelFormat(desiredsize.Width, desiredsize.Height, _Pixelformat)
                Try
                    bih1 = Lock()
                    bih2 = newbmpdata.Lock()
                    srcbmp.Stride = Stride
                    srcbmp.ImageBuffer = Scan0
                    dstbmp.Stride = newbmpdata.Stride
                    dstbmp.ImageBuffer = newbmpdata.Scan0
                    ' BiCubic receives the crop rectangle and writes the destination row given by
                    ' row.
                    Parallel.For(0, newbmpdata.Height, Sub(row As Integer)
                                                           srcbmp.BiCubic(dstbmp, crop, row)
                                                       End Sub)
                Finally
                    Unlock(bih1)
                    newbmpdata.Unlock(bih2)
                End Try
                Return newbmpdata
            End If
            Return CropDownScaleMultiCore(crop, desiredsize)
        End Function
        ''' <summary>
        ''' Bilinear resampling with the same normalisation as the bicubic path, but with a 0.5
        ''' threshold. If either axis keeps more than half its size, the blend routines run; when
        ''' both shrink to half or less, CropDownScaleMultiCore does the reduction. Pixel depths
        ''' other than 8, 16, 24, 32, 48 and 64 bits give Nothing.
        ''' </summary>
        Public Function CropScaleBiLinear(ByVal crop As Rectangle, ByVal desiredsize As Size) As CMSBitmapData
            Dim rect = New Rectangle(0, 0, _Width, _Height)
            If crop.IsEmpty Then crop = rect
            crop = Rectangle.Intersect(crop, rect)
            If crop.Size.IsEmpty Then Return Nothing
            If desiredsize.Height = -1 Then
                If (crop.Height > crop.Width) Then
                    desiredsize.Height = desiredsize.Width
                    desiredsize.Width = (desiredsize.Height / crop.Height) * crop.Width
                Else
                    desiredsize.Height = (desiredsize.Width / crop.Width) * crop.Height
                End If

            End If
            If desiredsize.IsEmpty Then Return Nothing
            Dim hFactor = desiredsize.Width / crop.Width
            Dim vFactor = desiredsize.Height / crop.Height
            If hFactor = 1.0R AndAlso vFactor = 1.0R Then 'Not scaled at all so what do we do? simply return a crop
                Return ClientData(crop)
            End If
            If hFactor > 0.5R OrElse vFactor > 0.5R Then
                ' 8, 24 and 32 bpp have one byte per sample. 16, 48 and 64 bpp have two-byte
                ' samples and need the UInt16 blend.
                Select Case _BitsPerPixel
                    Case 8, 24, 32
                        Return croppuresizebl(crop, desiredsize)
                    Case 16, 48, 64
                        Return croppuresizebl16(crop, desiredsize)
                End Select
                Return Nothing
            End If
            Return CropDownScaleMultiCore(crop, desiredsize)
        End Function
        ''' <summary>
        ''' Builds byte-offset lookup tables for the whole source image, then fills each destination
        ''' pixel through DPILinearScaleCrop, with rows running in parallel.
        ''' </summary>
        Private Function croppuresizebl(ByVal crop As Rectangle, ByVal desiredsize As Size) As CMSBitmapData
            Dim NewBitmapData As New CMSBitmapData(desiredsize.Width, desiredsize.Height, -1, _Pixelformat)
            ' Both tables get two entries past the last column or row, copied from the last real
            ' one. At the right or bottom edge, the +1 neighbour lookup then lands on the edge
            ' pixel instead of running past the table.
            Dim PixelDataColumnIndex(_Width + 1) As Integer
            Dim PixelDataIndex(_Height + 1) As Integer
            Dim bytesPerPixel = (_BitsPerPixel >> 3)
            Dim PixelDataRowIndex As Integer = 0
            Dim i As Integer
            ' Row starts: row y begins at y*_Stride bytes.
            For i = 0 To _Height - 1
                PixelDataIndex(i) = PixelDataRowIndex
                PixelDataRowIndex += _Stride
            Next
            For i = _Height To _Height + 1
                PixelDataIndex(i) = PixelDataIndex(i - 1)
            Next
            PixelDataRowIndex = 0
            ' Column offsets: column x begins at x*bytesPerPixel bytes within a row.
            For i = 0 To _Width - 1
                PixelDataColumnIndex(i) = PixelDataRowIndex
                PixelDataRowIndex += bytesPerPixel
            Next
            For i = _Width To _Width + 1
                PixelDataColumnIndex(i) = PixelDataColumnIndex(i - 1)
            Next
            ' Destination positions are passed as fractions of the output size (k/Width and
            ' j/Height), and the blend routine maps them onto the crop.
            Dim xstep As Double = 1.0R / NewBitmapData.Width
            Parallel.For(0, NewBitmapData.Height, Sub(j As Integer)
                                                      ' Each row starts at its own stride offset, so
                                                      ' parallel rows write disjoint parts of the output
                                                      ' array.
                                                      Dim index As Integer = j * NewBitmapData.Stride
                                                      For k As Integer = 0 To NewBitmapData.Width - 1
                                                          DPILinearScaleCrop(k * xstep, j / NewBitmapData.Height, NewBitmapData, index, PixelDataColumnIndex, PixelDataIndex, crop)
                                                          index += bytesPerPixel
                                                      Next
                                                  End Sub)
            Return NewBitmapData
        End Function
        ''' <summary>
        ''' Same table setup and row loop as croppuresizebl, but each pixel is blended by
        ''' DPILinearScaleCrop48BPP on two-byte samples.
        ''' </summary>
        Private Function croppuresizebl16(ByVal crop As Rectangle, ByVal desiredsize As Size) As CMSBitmapData
            Dim NewBitmapData As New CMSBitmapData(desiredsize.Width, desiredsize.Height, -1, _Pixelformat)
            Dim PixelDataRowIndex As Integer = 0
            Dim PixelDataColumnIndex(_Width + 1) As Integer
            Dim PixelDataIndex(_Height + 1) As Integer
            Dim bytesPerPixel = (_BitsPerPixel >> 3)
            Dim i As Integer
            For i = 0 To _Height - 1
                PixelDataIndex(i) = PixelDataRowIndex
                PixelDataRowIndex += _Stride
            Next
            For i = _Height To _Height + 1
                PixelDataIndex(i) = PixelDataIndex(i - 1)
            Next
            PixelDataRowIndex = 0
            For i = 0 To _Width - 1
                PixelDataColumnIndex(i) = PixelDataRowIndex
                PixelDataRowIndex += bytesPerPixel
            Next
            For i = _Width To _Width + 1
                PixelDataColumnIndex(i) = PixelDataColumnIndex(i - 1)
            Next
            Dim xstep As Double = 1.0R / NewBitmapData.Width
            Parallel.For(0, NewBitmapData.Height, Sub(j As Integer)
                                                      Dim index As Integer = j * NewBitmapData.Stride
                                                      For k As Integer = 0 To NewBitmapData.Width - 1
                                                          DPILinearScaleCrop48BPP(k * xstep, j / NewBitmapData.Height, NewBitmapData, index, PixelDataColumnIndex, PixelDataIndex, crop)
                                                          index += bytesPerPixel
                                                      Next
                                                  End Sub)
            Return NewBitmapData
        End Function
        ''' <summary>
        ''' Bilinear blend for one destination pixel with one-byte samples, written at index in
        ''' newBmp.
        ''' </summary>
        Private Sub DPILinearScaleCrop(ByVal fracx#, ByVal fracy#, ByVal newBmp As CMSBitmapData, ByVal index As Integer, ByVal PixelDataColumnIndex() As Integer, ByVal PixelDataIndex() As Integer, ByVal whichpart As Rectangle)
            Dim bytesPerPixel = (_BitsPerPixel >> 3)
            Dim destPixIndex, i As Integer
            Dim Amount1Array(bytesPerPixel - 1) As Byte, Amount2Array(bytesPerPixel - 1) As Byte, Amount3Array(bytesPerPixel - 1) As Byte, Amount4Array(bytesPerPixel - 1) As Byte
            Dim xCalc, FracXDiff As Double ' store the fraction lost by Int-ing the calc
            Dim xInt As Integer 'The left pixel
            ' Maps the fraction onto the crop in absolute source coordinates, shifted back half a
            ' pixel and clamped at 0. For example, crop X=10, Width=100 and fracx=0.06 give 15.5:
            ' left pixel 15, with weight 0.5 on pixel 16.
            xCalc = Math.Max((whichpart.X + (fracx * whichpart.Width)) - 0.5, 0.0R)
            xInt = CInt(Math.Truncate(xCalc))
            FracXDiff = xCalc - xInt
            Dim yInt As Integer 'The top pixel
            Dim yCalc, FracYDiff As Double ' store the fraction lost by Int-ing the calc
            yCalc = Math.Max((whichpart.Y + (fracy * whichpart.Height)) - 0.5, 0.0R)
            yInt = CInt(Math.Truncate(yCalc))
            FracYDiff = yCalc - yInt
            destPixIndex = (yInt * _Stride) + (xInt * bytesPerPixel)
            ' Copies the four neighbours in order: top-left, top-right, bottom-left, bottom-right.
            ' The +1 lookups rely on the padded tables at the image edges.
            Array.Copy(_PixelArray, PixelDataColumnIndex(xInt) + PixelDataIndex(yInt), Amount1Array, 0, bytesPerPixel)
            Array.Copy(_PixelArray, PixelDataColumnIndex(xInt + 1) + PixelDataIndex(yInt), Amount2Array, 0, bytesPerPixel)
            Array.Copy(_PixelArray, PixelDataColumnIndex(xInt) + PixelDataIndex(yInt + 1), Amount3Array, 0, bytesPerPixel)
            Array.Copy(_PixelArray, PixelDataColumnIndex(xInt + 1) + PixelDataIndex(yInt + 1), Amount4Array, 0, bytesPerPixel)
            ' For each channel: blend horizontally within each of the two rows, then vertically by
            ' FracYDiff, clamp to 0..255 and store as a byte.
            For i = 0 To bytesPerPixel - 1
                newBmp.PixelArray()(index + i) = Math.Min(Math.Max(((1.0R - FracYDiff) * ((1.0R - FracXDiff) * CDbl(Amount1Array(i)) + FracXDiff * CDbl(Amount2Array(i)))) + FracYDiff * ((1.0R - FracXDiff) * CDbl(Amount3Array(i)) + FracXDiff * CDbl(Amount4Array(i))), 0.0R), 255.0R)
            Next
        End Sub
        ''' <summary>
        ''' Sixteen-bit-per-sample counterpart of DPILinearScaleCrop. bt is the number of UInt16
        ''' samples per pixel, e.g. 3 for 48 bpp.
        ''' </summary>
        Private Sub DPILinearScaleCrop48BPP(ByVal fracx#, ByVal fracy#, ByVal newBmp As CMSBitmapData, ByVal index As Integer, ByVal PixelDataColumnIndex() As Integer, ByVal PixelDataIndex() As Integer, ByVal whichpart As Rectangle)
            Dim bytesPerPixel = (BitsPerPixel >> 3)
            Dim destPixIndex, i As Integer
            Dim bt As Integer = (bytesPerPixel >> 1)
            Dim xCalc, FracXDiff As Double ' store the fraction lost by Int-ing the calc
            Dim xInt As Integer 'The left pixel

            xCalc = Math.Max((whichpart.X + (fracx * whichpart.Width)) - 0.5, 0.0R)
            xInt = CInt(Math.Truncate(xCalc))
            FracXDiff = xCalc - xInt
            Dim yInt As Integer 'The top pixel
            Dim yCalc, FracYDiff As Double ' store the fraction lost by Int-ing the calc
            yCalc = Math.Max((whichpart.Y + (fracy * whichpart.Height)) - 0.5, 0.0R)
            yInt = CInt(Math.Truncate(yCalc))
            FracYDiff = yCalc - yInt
            destPixIndex = (yInt * _Stride) + (xInt * bytesPerPixel)
            ' Buffer.BlockCopy counts bytes, so copying bytesPerPixel bytes fills exactly bt
            ' UInt16 elements.
            Dim Amount1Array(bt - 1) As UInt16, Amount2Array(bt - 1) As UInt16, Amount3Array(bt - 1) As UInt16, Amount4Array(bt - 1) As UInt16
            Buffer.BlockCopy(_PixelArray, PixelDataColumnIndex(xInt) + PixelDataIndex(yInt), Amount1Array, 0, bytesPerPixel)
            Buffer.BlockCopy(_PixelArray, PixelDataColumnIndex(xInt + 1) + PixelDataIndex(yInt), Amount2Array, 0, bytesPerPixel)
            Buffer.BlockCopy(_PixelArray, PixelDataColumnIndex(xInt) + PixelDataIndex(yInt + 1), Amount3Array, 0, bytesPerPixel)
            Buffer.BlockCopy(_PixelArray, PixelDataColumnIndex(xInt + 1) + PixelDataIndex(yInt + 1), Amount4Array, 0, bytesPerPixel)
            ' Same two-step blend, clamped to 0..65535. index is a local copy, so advancing it by
            ' 2 per sample does not affect the caller, which steps by bytesPerPixel itself.
            For i = 0 To bt - 1
                IConvert.setUShort(newBmp.PixelArray(), index, CUShort(Math.Min(Math.Max(((1.0R - FracYDiff) * ((1.0R - FracXDiff) * CDbl(Amount1Array(i)) + FracXDiff * CDbl(Amount2Array(i)))) + FracYDiff * ((1.0R - FracXDiff) * CDbl(Amount3Array(i)) + FracXDiff * CDbl(Amount4Array(i))), 0.0R), 65535.0R)))
                index += 2
            Next
        End Sub
        ''' <summary>
        ''' Single-threaded nearest-neighbour crop and scale. When sizes match, rows are copied
        ''' directly; otherwise each destination pixel takes the source pixel at its rounded
        ''' position. The result records this bitmap and the crop as its parent and area.
        ''' </summary>
        Public Function CropScaleNearestNeighbor(ByVal crop As Rectangle, ByVal desiredsize As Size) As CMSBitmapData
            Dim bytesPerPixel, num5, j As Integer
            Dim dx, dy, num8 As Double
            Dim rect As New Rectangle(0, 0, _Width, _Height)
            If crop.IsEmpty Then crop = rect
            crop = Rectangle.Intersect(crop, rect)
            If crop.Size.IsEmpty Then Return Nothing
            If desiredsize.Height = -1 Then
                If (crop.Height > crop.Width) Then
                    desiredsize.Height = desiredsize.Width
                    desiredsize.Width = (desiredsize.Height / crop.Height) * crop.Width
                Else
                    desiredsize.Height = (desiredsize.Width / crop.Width) * crop.Height
                End If

            End If
            Dim newBitmapData As New CMSBitmapData(desiredsize.Width, desiredsize.Height, -1, _Pixelformat)
            bytesPerPixel = (_BitsPerPixel >> 3)

            Dim index As Integer = 0
            Dim rowstart As Integer = 0
            ' Byte offset of the crop's top-left pixel in the source array.
            Dim t = crop.Y * _Stride + crop.X * bytesPerPixel
            Dim cw As Integer = crop.Width
            Dim ch As Integer = crop.Height
            Dim s = newBitmapData.Stride
            Dim dw As Integer = desiredsize.Width
            Dim dh As Integer = desiredsize.Height
            Dim d = newBitmapData.PixelArray()
            ' Same size: copy dw*bytesPerPixel bytes per row. The source advances by its own
            ' stride and the destination by its own, since the two strides can differ.
            If crop.Size = desiredsize Then
                num5 = dw * bytesPerPixel
                For j = 0 To dh - 1
                    Array.Copy(_PixelArray, t, d, index, num5)
                    t += _Stride
                    index += s
                Next
            Else
                dy = CDbl(ch) / dh
                dx = CDbl(cw) / dw
                ' w maps a crop column to its byte offset from the crop's left edge. The extra
                ' entry w(cw) repeats the last column, so an index one past the crop still reads
                ' the last column.
                Dim w(cw) As Integer
                For num6 As Integer = 0 To cw - 1
                    w(num6) = num6 * bytesPerPixel
                Next
                w(cw) = w(cw - 1)
                ' Positions start half a pixel back and are rounded by CInt, which rounds halves
                ' to even. With crop width 100 and target 40, dx is 2.5: colpos -0.5, 2.0, 4.5,
                ' 7.0 reads columns 0, 2, 4, 7.
                num8 = -0.5
                For j = 0 To dh - 1
                    index = rowstart
                    Dim colpos As Double = -0.5
                    ' Source row for this destination row, clamped to the crop's last row.
                    Dim num10 As Integer = t + (Math.Min(CInt(num8), ch - 1) * _Stride)
                    For num6 As Integer = 0 To dw - 1
                        Array.Copy(_PixelArray, num10 + w(CInt(colpos)), d, index, bytesPerPixel)
                        index += bytesPerPixel
                        colpos += dx
                    Next
                    ' The row position is accumulated, so each row depends on the one before it.
                    num8 = num8 + dy
                    rowstart += s
                Next
                w = Nothing
            End If
            ' Records this bitmap and the clamped crop as the origin of the result.
            newBitmapData._Parent = Me
            newBitmapData._ParentArea = crop
            Return newBitmapData
        End Function
        ''' <summary>
        ''' Parallel form of CropScaleNearestNeighbor with the same sampling; only the resize case
        ''' runs in parallel, and the equal-size copy stays sequential.
        ''' </summary>
        Public Function CropScaleNearestNeighborMultiCore(ByVal crop As Rectangle, ByVal desiredsize As Size) As CMSBitmapData
            Dim rect As New Rectangle(0, 0, _Width, _Height)
            If crop.IsEmpty Then crop = rect
            crop = Rectangle.Intersect(crop, rect)
            If crop.Size.IsEmpty Then Return Nothing
            If desiredsize.Height = -1 Then
                If (crop.Height > crop.Width) Then
                    desiredsize.Height = desiredsize.Width
                    desiredsize.Width = (desiredsize.Height / crop.Height) * crop.Width
                Else
                    desiredsize.Height = (desiredsize.Width / crop.Width) * crop.Height
                End If

            End If
            Dim newBitmapData As New CMSBitmapData(desiredsize.Width, desiredsize.Height, -1, _Pixelformat)
            Dim bytesPerPixel = (_BitsPerPixel >> 3)

            Dim index As Integer = 0
            Dim t = crop.Y * _Stride + crop.X * bytesPerPixel
            Dim cw As Integer = crop.Width
            Dim ch As Integer = crop.Height
            Dim s = newBitmapData.Stride
            Dim dw As Integer = desiredsize.Width
            Dim dh As Integer = desiredsize.Height
            Dim d = newBitmapData.PixelArray()
            If crop.Size = desiredsize Then
                Dim num5 As Integer = dw * bytesPerPixel
                For j As Integer = 0 To dh - 1
                    Array.Copy(_PixelArray, t, d, index, num5)
                    t += _Stride
                    index += s
                Next
            Else
                Dim dy = CDbl(ch) / dh
                Dim dx = CDbl(cw) / dw
                Dim w(cw) As Integer
                For num6 As Integer = 0 To cw - 1
                    w(num6) = num6 * bytesPerPixel
                Next

                w(cw) = w(cw - 1)
                Parallel.For(0, newBitmapData.Height, Sub(num4 As Integer)
                                                          'num4 is the y from top of desired image
                                                          Dim num8 As Double = (-0.5R + (num4 * dy))
                                                          Dim colpos As Double = -0.5R
                                                          ' The row position above is computed from num4
                                                          ' rather than accumulated, so rows are independent
                                                          ' and can run in any order. Each row writes only
                                                          ' from its own offset num4*s.
                                                          Dim rowindex = num4 * s
                                                          Dim num10 As Integer = t + (Math.Min(CInt(num8), ch - 1) * _Stride)
                                                          For num6 As Integer = 0 To dw - 1
                                                              Array.Copy(_PixelArray, num10 + w(CInt(colpos)), d, rowindex, bytesPerPixel)

                                                              rowindex += bytesPerPixel
                                                              colpos += dx
                                                          Next
                                                      End Sub)
                w = Nothing
            End If
            newBitmapData._Parent = Me
            newBitmapData._ParentArea = crop
            Return newBitmapData
        End Function
        ''' <summary>
        ''' Crops Area and scales it to SCSize through WPF. The bytes are wrapped in a BitmapSource,
        ''' scaled by a TransformedBitmap, and converted back to the source pixel format if the
        ''' transform changed it.
        ''' </summary>
        Public Function ScaledClientData(ByVal Area As Rectangle, ByVal SCSize As Size) As CMSBitmapData
            Dim rect As New Rectangle(0, 0, _Width, _Height)
            If Area.IsEmpty Then Area = rect
            Area = Rectangle.Intersect(Area, rect)
            If Area.Size.IsEmpty Then Return Nothing
            If SCSize.Height = -1 Then
                If (Area.Height > Area.Width) Then
                    SCSize.Height = SCSize.Width
                    SCSize.Width = (SCSize.Height / Area.Height) * Area.Width
                Else
                    SCSize.Height = (SCSize.Width / Area.Width) * Area.Height
                End If

            End If
            ' Pixel formats that WPF cannot represent are first passed through
            ' ConvertToPixelFormat; if that returns False, the method gives Nothing.
            Dim CanMdaPxFmt As Boolean = CanMediaPixelFormat(_Pixelformat)
            If Not CanMdaPxFmt Then
                If Not ConvertToPixelFormat(GetCompatibleFormat4MediaPixelFormat(_Pixelformat)) Then Return Nothing
            End If
            Dim pixstride As Integer
            ' pixstride receives the row stride of the returned Area bytes, which
            ' BitmapSource.Create needs.
            Dim pixels = GetClientDataBytes(Area, pixstride)
            Dim st As New TransformedBitmap()
            ' TransformedBitmap properties must be set between BeginInit and EndInit.
            st.BeginInit()
            ' Read after any conversion above, so it reflects the current _Pixelformat.
            Dim mdapxfrmt = GetMediaPixelFormat(_Pixelformat)
            Dim bm As BitmapSource = BitmapSource.Create(Area.Width, Area.Height, DPI.CalcDPIX, DPI.CalcDPIY, mdapxfrmt, Nothing, pixels, pixstride)
            st.Source = bm
            ' Independent x and y ratios; for example, Area 400x300 scaled to 200x150 gives 0.5 on
            ' both axes.
            st.Transform = New ScaleTransform(SCSize.Width / Area.Width, SCSize.Height / Area.Height)
            st.EndInit()
            Dim result As CMSBitmapData
            ' The scaled image may come out in a different format, so FormatConvertedBitmap
            ' converts it to mdapxfrmt before it is wrapped.
            If st.Format <> mdapxfrmt Then
                result = New CMSBitmapData(New FormatConvertedBitmap(st, mdapxfrmt, Nothing, 0.0))
            Else
                result = New CMSBitmapData(st)
            End If
            result._Parent = Me
            result._ParentArea = Area
            Return result
        End Function

#End Region 'Cropping and Scaling

    End Class

End Class
End Namespace
#If DEBUG Then
#Enable Warning IDE0059 ' Unnecessary assignment of a value
#Enable Warning IDE0060 ' Remove unused parameter
#Enable Warning IDE0051 ' Remove unused private members
#Enable Warning IDE0052 ' Remove unused private members
#End If
