' Builds stereo output images from a left bitmap (Image1) and a right bitmap (Image2) of equal
' size. Some outputs are anaglyphs that mix the channels of matching pixels; others are layouts
' that draw the two images next to each other. Every public function first checks both inputs for
' Nothing and for equal size, and throws Exception3D with an ErrorType that names the failing
' input. The anaglyph functions come in pairs: one locks three bitmaps and hands each row to a
' ValteVel per-row routine through Parallel.For, and the "Old" one converts the 32-bit BGRA bytes
' of a copy of Image1 row by row itself. The layout functions draw through GDI+ into a new 24-bit
' bitmap, and no call keeps any state between calls.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Threading
Imports RenraRia.InteropServices
Imports RenraRia.Picture.MainFile
Imports RenraRia.Picture.MainFile.EXIF
Imports RenraRia.Picture.Routinen
Imports RenraRia.Picture.Routinen.Resize
Imports RenraRia.Picture.Variable.IxteRio

Namespace RenraRia.Picture.Routinen.Drawing

    ''' <summary>
    ''' Groups stateless Shared conversions. Each takes the left image as Image1 and the right image
    ''' as Image2, which is what the LeftImageMissing and RightImageMissing error types refer to.
    ''' </summary>
    Public Class Work3D

        ''' <summary>
        ''' Produces the red/blue anaglyph on the parallel path. ValteVel.StereoRedBlueViewLine does
        ''' the per-row work, while this method only validates, clones, locks and unlocks. The
        ''' result is a clone of Image1 in Image1's own pixel format, returned as Image.
        ''' </summary>
        Public Shared Function Convert2RedBlueView(Image1 As Bitmap, Image2 As Bitmap) As Image
            ' Anaglyphbild erzeugen
            If Image1 Is Nothing Then
                ' The Nothing checks run before any cloning or locking, so a call that fails here
                ' leaves no bitmap locked and allocates nothing.
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            ' The sizes must match exactly because one row loop over Image1.Height drives all
            ' three locked bitmaps. The message gets both sizes as format arguments.
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            ' The destination is a full-size copy of the left image in its own format. The output
            ' therefore keeps the left image's dimensions and pixel format, and any byte not
            ' overwritten keeps the left image's value.
            Dim DestinationImageClone As Bitmap = Image1.Clone(New Rectangle(Point.Empty, Image1.Size), Image1.PixelFormat)
            ' The three descriptors are created without a buffer. Their ImageBuffer and Stride are
            ' filled in only after LockBits below, because Scan0 and Stride exist only while a
            ' bitmap is locked.
            Dim bmpDataDestinationImage As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image1.Width, Image1.Height, Image1.PixelFormat, Nothing)
            Dim bmpDataSourceImage2 As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image2.Width, Image2.Height, Image2.PixelFormat, Nothing)
            Dim bmpDataDestinationImageClone As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(DestinationImageClone.Width, DestinationImageClone.Height, DestinationImageClone.PixelFormat, Nothing)
            Dim bmpLDataSource As BitmapData
            Dim bmpRDataSource As BitmapData
            Dim bmpDataDestination As BitmapData
            Try
                ' BeginCriticalRegion is paired with EndCriticalRegion in the outer Finally, so
                ' the region is closed on every path, including exceptions from LockBits or from
                ' the parallel loop.
                Thread.BeginCriticalRegion()
                ' Each bitmap is locked in its own pixel format, so no conversion happens here.
                ' The row routine gets the bytes as stored, with the stride of that lock.
                bmpLDataSource = Image1.LockBits(New Rectangle(0, 0, Image1.Width, Image1.Height), ImageLockMode.ReadWrite, Image1.PixelFormat)
                bmpRDataSource = Image2.LockBits(New Rectangle(0, 0, Image2.Width, Image2.Height), ImageLockMode.ReadWrite, Image2.PixelFormat)
                bmpDataDestination = Nothing
                bmpDataDestination = DestinationImageClone.LockBits(New Rectangle(0, 0, DestinationImageClone.Width, DestinationImageClone.Height), ImageLockMode.ReadWrite, DestinationImageClone.PixelFormat)
                Try
                    ' Scan0 and Stride are copied into the descriptors only after all three locks
                    ' have succeeded. The pointers are valid from here until the inner Finally and
                    ' must not be used after UnlockBits.
                    bmpDataDestinationImage.ImageBuffer = bmpLDataSource.Scan0
                    bmpDataDestinationImage.Stride = bmpLDataSource.Stride
                    bmpDataSourceImage2.ImageBuffer = bmpRDataSource.Scan0
                    bmpDataSourceImage2.Stride = bmpRDataSource.Stride
                    bmpDataDestinationImageClone.ImageBuffer = bmpDataDestination.Scan0
                    bmpDataDestinationImageClone.Stride = bmpDataDestination.Stride
                    ' Parallel.For runs rows 0 to Height - 1 concurrently, and the lambda
                    ' parameter named x is the row index. Parallel.For returns only after every
                    ' row call has finished, or rethrows their exceptions as an
                    ' AggregateException, so the locks released in the Finally are no longer in
                    ' use.
                    Parallel.For(0, Image1.Height, Sub(x) ValteVel.StereoRedBlueViewLine(bmpDataDestinationImage, bmpDataSourceImage2, bmpDataDestinationImageClone, x))
                Finally
                    ' All three bitmaps are unlocked before the clone is handed back, since a
                    ' bitmap left locked would make later GDI+ calls on it fail.
                    If Not bmpLDataSource Is Nothing Then Image1.UnlockBits(bmpLDataSource)
                    If Not bmpRDataSource Is Nothing Then Image2.UnlockBits(bmpRDataSource)
                    If Not bmpDataDestination Is Nothing Then DestinationImageClone.UnlockBits(bmpDataDestination)
                End Try
                ' The result is assigned through the function name rather than with Return, so the
                ' outer Finally still runs EndCriticalRegion before control leaves the function.
                Convert2RedBlueView = DestinationImageClone
            Finally
                Thread.EndCriticalRegion()
            End Try
        End Function

        ''' <summary>
        ''' Sequential red/blue anaglyph: the left pixel's luminance goes into red, the right
        ''' pixel's luminance goes into blue, green is cleared, and alpha stays as in the left
        ''' image. It works on a clone of Image1, so the caller's bitmap is only read, and it
        ''' returns that clone.
        ''' </summary>
        Public Shared Function Convert2RedBlueViewOld(Image1 As Bitmap, Image2 As Bitmap) As Image
            ' Anaglyphbild erzeugen
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            ' Rebinding the parameter to a clone means every write below lands in the copy. The
            ' caller's Image1 is touched only by Clone.
            Image1 = CType(Image1.Clone, Bitmap)
            Dim bmpLDataSource As BitmapData = Nothing
            Dim rectangle1 As New Rectangle(Point.Empty, Image1.Size)
            ' The Locked flags record which LockBits calls succeeded, so the Finally unlocks only
            ' those. If locking the right image throws, the left one is still released.
            Dim bmpLDataLocked As Boolean = False
            Dim bmpRDataSource As BitmapData = Nothing
            Dim bmpRDataLocked As Boolean = False
            Thread.BeginCriticalRegion()
            Try
                ' Both locks request Format32bppArgb, so GDI+ presents every pixel as 4 bytes in
                ' the order blue, green, red, alpha, whatever the stored format, and each row is
                ' width times 4 bytes. The right image is only read, so ReadOnly suffices, and one
                ' rectangle fits both because the sizes were checked equal.
                bmpLDataSource = Image1.LockBits(rectangle1, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                bmpLDataLocked = True
                bmpRDataSource = Image2.LockBits(rectangle1, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                bmpRDataLocked = True
                Dim lRowSourceStride As Integer = bmpLDataSource.Stride
                Dim rRowSourceStride As Integer = bmpRDataSource.Stride
                ' The row addresses are advanced as Int64 values and turned back into an IntPtr
                ' for each row, so moving to the next row is a plain addition of the stride.
                Dim lRowSourcePtrCopy As Int64 = bmpLDataSource.Scan0.ToInt64
                Dim rRowSourcePtrCopy As Int64 = bmpRDataSource.Scan0.ToInt64
                ' Lookup tables for the 256 byte values hold the channel weights 0.299, 0.587 and
                ' 0.114. These sum to 1, so a weighted sum of three bytes stays within 255 and the
                ' Math.Min below only guards rounding.
                Const ColorMatrixCount As Integer = &H100
                Dim ColorMatrixLRed(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixLGreen(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixLBlue(0 To ColorMatrixCount - 1) As Double
                For i1 As Integer = 0 To ColorMatrixCount - 1
                    ColorMatrixLRed(i1) = i1 * 0.299
                    ColorMatrixLGreen(i1) = i1 * 0.587
                    ColorMatrixLBlue(i1) = i1 * 0.114
                Next
                ' One reusable buffer per image holds exactly one row, so each row costs two
                ' copies in and one copy out, with no allocation inside the loop.
                Dim RowSourceLBuffer(0 To lRowSourceStride - 1) As Byte
                Dim RowSourceRBuffer(0 To rRowSourceStride - 1) As Byte
                For y As Integer = 0 To bmpLDataSource.Height - 1
                    Dim rowLSource As New IntPtr(lRowSourcePtrCopy)
                    Dim rowRSource As New IntPtr(rRowSourcePtrCopy)
                    ' Bilddaten kopieren je Zeile
                    Marshal.Copy(rowLSource, RowSourceLBuffer, 0, lRowSourceStride)
                    ' The right row is copied in full but never written back; only the left buffer
                    ' returns to the locked bitmap.
                    Marshal.Copy(rowRSource, RowSourceRBuffer, 0, rRowSourceStride)

                    ' Stepping by 4 visits each pixel once. With 32-bit pixels the stride is a
                    ' multiple of 4, so x + 3 never leaves the buffer.
                    For x As Integer = 0 To RowSourceLBuffer.GetUpperBound(0) Step 4
                        ' Red is written first because it is computed from the left pixel's own
                        ' blue, green and red. If blue were overwritten first, the left luminance
                        ' would use the right image's blue. Example: left B=100, G=150, R=200
                        ' gives 11.4 + 88.05 + 59.8 = 159.25, which is stored as 159.
                        RowSourceLBuffer(x + 2) = CByte(Math.Min(CInt(ColorMatrixLBlue(RowSourceLBuffer(x)) + ColorMatrixLGreen(RowSourceLBuffer(x + 1)) + ColorMatrixLRed(RowSourceLBuffer(x + 2))), 255))
                        ' Blue takes the right pixel's luminance from the separate right buffer,
                        ' so this line is not affected by the red write above. Green is then set
                        ' to 0, leaving only red and blue.
                        RowSourceLBuffer(x) = CByte(Math.Min(CInt(ColorMatrixLBlue(RowSourceRBuffer(x)) + ColorMatrixLGreen(RowSourceRBuffer(x + 1)) + ColorMatrixLRed(RowSourceRBuffer(x + 2))), 255))
                        RowSourceLBuffer(x + 1) = 0
                    Next

                    ' gefilterte Zeile zurückkopieren
                    Marshal.Copy(RowSourceLBuffer, 0, rowLSource, lRowSourceStride)

                    ' Both pointers advance by their own stride, so the next iteration starts
                    ' exactly at the next row of each bitmap.
                    lRowSourcePtrCopy += lRowSourceStride
                    rRowSourcePtrCopy += rRowSourceStride
                Next
            Catch
            Finally
                ' Unlocking and EndCriticalRegion run whether or not the row loop completed.
                If bmpLDataLocked Then Image1.UnlockBits(bmpLDataSource)
                If bmpRDataLocked Then Image2.UnlockBits(bmpRDataSource)
                Thread.EndCriticalRegion()
            End Try

            Convert2RedBlueViewOld = Image1
        End Function

        ''' <summary>
        ''' Parallel counterpart of Convert2GrayViewOld, with the same validation and locking
        ''' sequence as Convert2RedBlueView. ValteVel.StereoGrayViewLine does the per-row mixing,
        ''' and the result is a clone of Image1 in its own pixel format.
        ''' </summary>
        Public Shared Function Convert2GrayView(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            ' The clone is the only bitmap returned. Image1 and Image2 stay locked only while the
            ' rows run and are unlocked before the function returns.
            Dim DestinationImageClone As Bitmap = Image1.Clone(New Rectangle(Point.Empty, Image1.Size), Image1.PixelFormat)
            Dim bmpDataDestinationImage As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image1.Width, Image1.Height, Image1.PixelFormat, Nothing)
            Dim bmpDataSourceImage2 As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image2.Width, Image2.Height, Image2.PixelFormat, Nothing)
            Dim bmpDataDestinationImageClone As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(DestinationImageClone.Width, DestinationImageClone.Height, DestinationImageClone.PixelFormat, Nothing)
            Dim bmpLDataSource As BitmapData
            Dim bmpRDataSource As BitmapData
            Dim bmpDataDestination As BitmapData
            Try
                Thread.BeginCriticalRegion()
                bmpLDataSource = Image1.LockBits(New Rectangle(0, 0, Image1.Width, Image1.Height), ImageLockMode.ReadWrite, Image1.PixelFormat)
                bmpRDataSource = Image2.LockBits(New Rectangle(0, 0, Image2.Width, Image2.Height), ImageLockMode.ReadWrite, Image2.PixelFormat)
                bmpDataDestination = Nothing
                bmpDataDestination = DestinationImageClone.LockBits(New Rectangle(0, 0, DestinationImageClone.Width, DestinationImageClone.Height), ImageLockMode.ReadWrite, DestinationImageClone.PixelFormat)
                Try
                    bmpDataDestinationImage.ImageBuffer = bmpLDataSource.Scan0
                    bmpDataDestinationImage.Stride = bmpLDataSource.Stride
                    bmpDataSourceImage2.ImageBuffer = bmpRDataSource.Scan0
                    bmpDataSourceImage2.Stride = bmpRDataSource.Stride
                    bmpDataDestinationImageClone.ImageBuffer = bmpDataDestination.Scan0
                    bmpDataDestinationImageClone.Stride = bmpDataDestination.Stride
                    ' Each row index is passed together with the left, right and destination
                    ' descriptors, and the loop finishes before the inner Finally unlocks.
                    Parallel.For(0, Image1.Height, Sub(x) ValteVel.StereoGrayViewLine(bmpDataDestinationImage, bmpDataSourceImage2, bmpDataDestinationImageClone, x))
                Finally
                    If Not bmpLDataSource Is Nothing Then Image1.UnlockBits(bmpLDataSource)
                    If Not bmpRDataSource Is Nothing Then Image2.UnlockBits(bmpRDataSource)
                    If Not bmpDataDestination Is Nothing Then DestinationImageClone.UnlockBits(bmpDataDestination)
                End Try
                Convert2GrayView = DestinationImageClone
            Finally
                Thread.EndCriticalRegion()
            End Try
        End Function

        ''' <summary>
        ''' Sequential gray anaglyph on a clone of Image1: red takes the left pixel's luminance,
        ''' while blue and green both take the right pixel's luminance, giving a gray
        ''' red-versus-cyan pair. Alpha comes from the left image.
        ''' </summary>
        Public Shared Function Convert2GrayViewOld(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Image1 = CType(Image1.Clone, Bitmap)
            Dim bmpLDataSource As BitmapData = Nothing
            Dim rectangle1 As New Rectangle(Point.Empty, Image1.Size)
            Dim bmpLDataLocked As Boolean = False
            Dim bmpRDataSource As BitmapData = Nothing
            Dim bmpRDataLocked As Boolean = False
            Thread.BeginCriticalRegion()
            Try
                bmpLDataSource = Image1.LockBits(rectangle1, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                bmpLDataLocked = True
                bmpRDataSource = Image2.LockBits(rectangle1, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                bmpRDataLocked = True
                Dim lRowSourceStride As Integer = bmpLDataSource.Stride
                Dim rRowSourceStride As Integer = bmpRDataSource.Stride
                ' Here the row pointers stay IntPtr values and are advanced with the IntPtr plus
                ' Integer operator, which moves them by one stride just as the Int64 arithmetic
                ' does in the red/blue variant.
                Dim lRowSourcePtrCopy As IntPtr = bmpLDataSource.Scan0
                Dim rRowSourcePtrCopy As IntPtr = bmpRDataSource.Scan0
                Const ColorMatrixCount As Integer = &H100
                Dim ColorMatrixLRed(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixLGreen(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixLBlue(0 To ColorMatrixCount - 1) As Double
                For i As Integer = 0 To ColorMatrixCount - 1
                    ColorMatrixLRed(i) = i * 0.299
                    ColorMatrixLGreen(i) = i * 0.587
                    ColorMatrixLBlue(i) = i * 0.114
                Next
                Dim RowSourceLBuffer(0 To lRowSourceStride - 1) As Byte
                Dim RowSourceRBuffer(0 To rRowSourceStride - 1) As Byte
                For y As Integer = 0 To bmpLDataSource.Height - 1
                    ' Bilddaten kopieren je Zeile
                    Marshal.Copy(lRowSourcePtrCopy, RowSourceLBuffer, 0, lRowSourceStride)
                    Marshal.Copy(rRowSourcePtrCopy, RowSourceRBuffer, 0, rRowSourceStride)

                    For x As Integer = 0 To RowSourceLBuffer.GetUpperBound(0) Step 4
                        ' Only red comes from the left row, so writing it before blue and green
                        ' are replaced keeps its three inputs intact. Example: left R=200, G=150,
                        ' B=100 gives 159.
                        RowSourceLBuffer(x + 2) = CByte(Math.Min(CInt(ColorMatrixLRed(RowSourceLBuffer(x + 2)) + ColorMatrixLGreen(RowSourceLBuffer(x + 1)) + ColorMatrixLBlue(RowSourceLBuffer(x))), 255))
                        ' Blue and the green line below get the identical right luminance,
                        ' computed twice from the unchanged right buffer. Example: right R=0,
                        ' G=255, B=0 gives 149.685, stored as 150 in both channels.
                        RowSourceLBuffer(x) = CByte(Math.Min(CInt(ColorMatrixLRed(RowSourceRBuffer(x + 2)) + ColorMatrixLGreen(RowSourceRBuffer(x + 1)) + ColorMatrixLBlue(RowSourceRBuffer(x))), 255))
                        RowSourceLBuffer(x + 1) = CByte(Math.Min(CInt(ColorMatrixLRed(RowSourceRBuffer(x + 2)) + ColorMatrixLGreen(RowSourceRBuffer(x + 1)) + ColorMatrixLBlue(RowSourceRBuffer(x))), 255))
                    Next

                    ' gefilterte Zeile zurückkopieren
                    Marshal.Copy(RowSourceLBuffer, 0, lRowSourcePtrCopy, lRowSourceStride)

                    lRowSourcePtrCopy += lRowSourceStride
                    rRowSourcePtrCopy += rRowSourceStride
                Next
            Catch
            Finally
                If bmpLDataLocked Then Image1.UnlockBits(bmpLDataSource)
                If bmpRDataLocked Then Image2.UnlockBits(bmpRDataSource)
                Thread.EndCriticalRegion()
            End Try

            Convert2GrayViewOld = Image1
        End Function

        ''' <summary>
        ''' Parallel full-color anaglyph built by ValteVel.StereoColorViewLine. Validation, cloning,
        ''' locking and unlocking follow the same order as in Convert2RedBlueView.
        ''' </summary>
        Public Shared Function Convert2ColorView(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If

            ' The destination clone keeps Image1's pixel format. The two sources are locked in
            ' their own formats, which may differ from each other because only their sizes are
            ' compared.
            Dim DestinationImageClone As Bitmap = Image1.Clone(New Rectangle(Point.Empty, Image1.Size), Image1.PixelFormat)
            Dim bmpDataDestinationImage As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image1.Width, Image1.Height, Image1.PixelFormat, Nothing)
            Dim bmpDataSourceImage2 As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image2.Width, Image2.Height, Image2.PixelFormat, Nothing)
            Dim bmpDataDestinationImageClone As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(DestinationImageClone.Width, DestinationImageClone.Height, DestinationImageClone.PixelFormat, Nothing)
            Dim bmpLDataSource As BitmapData
            Dim bmpRDataSource As BitmapData
            Dim bmpDataDestination As BitmapData
            Try
                Thread.BeginCriticalRegion()
                bmpLDataSource = Image1.LockBits(New Rectangle(0, 0, Image1.Width, Image1.Height), ImageLockMode.ReadWrite, Image1.PixelFormat)
                bmpRDataSource = Image2.LockBits(New Rectangle(0, 0, Image2.Width, Image2.Height), ImageLockMode.ReadWrite, Image2.PixelFormat)
                bmpDataDestination = Nothing
                bmpDataDestination = DestinationImageClone.LockBits(New Rectangle(0, 0, DestinationImageClone.Width, DestinationImageClone.Height), ImageLockMode.ReadWrite, DestinationImageClone.PixelFormat)
                Try
                    bmpDataDestinationImage.ImageBuffer = bmpLDataSource.Scan0
                    bmpDataDestinationImage.Stride = bmpLDataSource.Stride
                    bmpDataSourceImage2.ImageBuffer = bmpRDataSource.Scan0
                    bmpDataSourceImage2.Stride = bmpRDataSource.Stride
                    bmpDataDestinationImageClone.ImageBuffer = bmpDataDestination.Scan0
                    bmpDataDestinationImageClone.Stride = bmpDataDestination.Stride
                    Parallel.For(0, Image1.Height, Sub(x) ValteVel.StereoColorViewLine(bmpDataDestinationImage, bmpDataSourceImage2, bmpDataDestinationImageClone, x))
                Finally
                    If Not bmpLDataSource Is Nothing Then Image1.UnlockBits(bmpLDataSource)
                    If Not bmpRDataSource Is Nothing Then Image2.UnlockBits(bmpRDataSource)
                    If Not bmpDataDestination Is Nothing Then DestinationImageClone.UnlockBits(bmpDataDestination)
                End Try
                Convert2ColorView = DestinationImageClone
            Finally
                Thread.EndCriticalRegion()
            End Try
        End Function

        ''' <summary>
        ''' Sequential full-color anaglyph on a clone of Image1: red stays the left pixel's red,
        ''' blue and green are copied from the right pixel, and alpha stays the left's. Channels are
        ''' copied unchanged, so no lookup table is built.
        ''' </summary>
        Public Shared Function Convert2ColorViewOld(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Image1 = CType(Image1.Clone, Bitmap)
            Dim bmpLDataSource As BitmapData = Nothing
            Dim rectangle1 As New Rectangle(Point.Empty, Image1.Size)
            Dim bmpLDataLocked As Boolean = False
            Dim bmpRDataSource As BitmapData = Nothing
            Dim bmpRDataLocked As Boolean = False
            Thread.BeginCriticalRegion()
            Try
                bmpLDataSource = Image1.LockBits(rectangle1, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                bmpLDataLocked = True
                bmpRDataSource = Image2.LockBits(rectangle1, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                bmpRDataLocked = True
                Dim lRowSourceStride As Integer = bmpLDataSource.Stride
                Dim rRowSourceStride As Integer = bmpRDataSource.Stride
                Dim lRowSourcePtrCopy As IntPtr = bmpLDataSource.Scan0
                Dim rRowSourcePtrCopy As IntPtr = bmpRDataSource.Scan0
                Dim RowSourceLBuffer(0 To lRowSourceStride - 1) As Byte
                Dim RowSourceRBuffer(0 To rRowSourceStride - 1) As Byte
                For y As Integer = 0 To bmpLDataSource.Height - 1
                    ' Bilddaten kopieren je Zeile
                    Marshal.Copy(lRowSourcePtrCopy, RowSourceLBuffer, 0, lRowSourceStride)
                    Marshal.Copy(rRowSourcePtrCopy, RowSourceRBuffer, 0, rRowSourceStride)
                    For x As Integer = 0 To RowSourceLBuffer.GetUpperBound(0) Step 4
                        ' Only bytes 0 and 1 of each 4-byte pixel are replaced, so byte 2 (red)
                        ' and byte 3 (alpha) remain those of the left image. Example: left
                        ' (B,G,R)=(10,20,30) and right (B,G,R)=(40,50,60) give (40,50,30).
                        RowSourceLBuffer(x) = RowSourceRBuffer(x)
                        RowSourceLBuffer(x + 1) = RowSourceRBuffer(x + 1)
                    Next
                    ' gefilterte Zeile zurückkopieren
                    Marshal.Copy(RowSourceLBuffer, 0, lRowSourcePtrCopy, lRowSourceStride)
                    lRowSourcePtrCopy += lRowSourceStride
                    rRowSourcePtrCopy += rRowSourceStride
                Next
            Catch
            Finally
                If bmpLDataLocked Then Image1.UnlockBits(bmpLDataSource)
                If bmpRDataLocked Then Image2.UnlockBits(bmpRDataSource)
                Thread.EndCriticalRegion()
            End Try

            Convert2ColorViewOld = Image1
        End Function

        ''' <summary>
        ''' Parallel half-color anaglyph built by ValteVel.StereoHalfColorViewLine. Its validation,
        ''' lock order and returned clone match Convert2ColorView.
        ''' </summary>
        Public Shared Function Convert2HalfColorView(Image1 As Bitmap, Image2 As Bitmap) As Image
            ' 3D Farbbild erzeugen
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If

            Dim DestinationImageClone As Bitmap = Image1.Clone(New Rectangle(Point.Empty, Image1.Size), Image1.PixelFormat)
            Dim bmpDataDestinationImage As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image1.Width, Image1.Height, Image1.PixelFormat, Nothing)
            Dim bmpDataSourceImage2 As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image2.Width, Image2.Height, Image2.PixelFormat, Nothing)
            Dim bmpDataDestinationImageClone As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(DestinationImageClone.Width, DestinationImageClone.Height, DestinationImageClone.PixelFormat, Nothing)
            Dim bmpLDataSource As BitmapData
            Dim bmpRDataSource As BitmapData
            Dim bmpDataDestination As BitmapData
            Try
                Thread.BeginCriticalRegion()
                bmpLDataSource = Image1.LockBits(New Rectangle(0, 0, Image1.Width, Image1.Height), ImageLockMode.ReadWrite, Image1.PixelFormat)
                bmpRDataSource = Image2.LockBits(New Rectangle(0, 0, Image2.Width, Image2.Height), ImageLockMode.ReadWrite, Image2.PixelFormat)
                bmpDataDestination = Nothing
                bmpDataDestination = DestinationImageClone.LockBits(New Rectangle(0, 0, DestinationImageClone.Width, DestinationImageClone.Height), ImageLockMode.ReadWrite, DestinationImageClone.PixelFormat)
                Try
                    bmpDataDestinationImage.ImageBuffer = bmpLDataSource.Scan0
                    bmpDataDestinationImage.Stride = bmpLDataSource.Stride
                    bmpDataSourceImage2.ImageBuffer = bmpRDataSource.Scan0
                    bmpDataSourceImage2.Stride = bmpRDataSource.Stride
                    bmpDataDestinationImageClone.ImageBuffer = bmpDataDestination.Scan0
                    bmpDataDestinationImageClone.Stride = bmpDataDestination.Stride
                    Parallel.For(0, Image1.Height, Sub(x) ValteVel.StereoHalfColorViewLine(bmpDataDestinationImage, bmpDataSourceImage2, bmpDataDestinationImageClone, x))
                Finally
                    If Not bmpLDataSource Is Nothing Then Image1.UnlockBits(bmpLDataSource)
                    If Not bmpRDataSource Is Nothing Then Image2.UnlockBits(bmpRDataSource)
                    If Not bmpDataDestination Is Nothing Then DestinationImageClone.UnlockBits(bmpDataDestination)
                End Try
                Convert2HalfColorView = DestinationImageClone
            Finally
                Thread.EndCriticalRegion()
            End Try
        End Function

        ''' <summary>
        ''' Sequential half-color anaglyph: the left pixel is reduced to its luminance and stored in
        ''' red, while blue and green are the right pixel's own values. The image from Image2
        ''' therefore keeps its color and the one from Image1 becomes gray.
        ''' </summary>
        Public Shared Function Convert2HalfColorViewOld(Image1 As Bitmap, Image2 As Bitmap) As Image
            ' 3D Farbbild erzeugen
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Image1 = CType(Image1.Clone, Bitmap)
            Dim bmpLDataSource As BitmapData = Nothing
            Dim rectangle1 As New Rectangle(Point.Empty, Image1.Size)
            Dim bmpLDataLocked As Boolean = False
            Dim bmpRDataSource As BitmapData = Nothing
            Dim bmpRDataLocked As Boolean = False
            Thread.BeginCriticalRegion()
            Try
                bmpLDataSource = Image1.LockBits(rectangle1, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                bmpLDataLocked = True
                bmpRDataSource = Image2.LockBits(rectangle1, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                bmpRDataLocked = True
                Dim lRowSourceStride As Integer = bmpLDataSource.Stride
                Dim rRowSourceStride As Integer = bmpRDataSource.Stride
                Dim lRowSourcePtrCopy As IntPtr = bmpLDataSource.Scan0
                Dim rRowSourcePtrCopy As IntPtr = bmpRDataSource.Scan0
                Const ColorMatrixCount As Integer = &H100
                Dim ColorMatrixLRed(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixLGreen(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixLBlue(0 To ColorMatrixCount - 1) As Double
                For i As Integer = 0 To ColorMatrixCount - 1
                    ColorMatrixLRed(i) = i * 0.299
                    ColorMatrixLGreen(i) = i * 0.587
                    ColorMatrixLBlue(i) = i * 0.114
                Next
                Dim RowSourceLBuffer(0 To lRowSourceStride - 1) As Byte
                Dim RowSourceRBuffer(0 To rRowSourceStride - 1) As Byte
                For y As Integer = 0 To bmpLDataSource.Height - 1
                    ' Bilddaten kopieren je Zeile
                    Marshal.Copy(lRowSourcePtrCopy, RowSourceLBuffer, 0, lRowSourceStride)
                    Marshal.Copy(rRowSourcePtrCopy, RowSourceRBuffer, 0, rRowSourceStride)
                    For x As Integer = 0 To RowSourceLBuffer.GetUpperBound(0) Step 4
                        ' Red is computed first from the left pixel's own channels, before the two
                        ' lines below overwrite blue and green from the right row. Example: left
                        ' B=100, G=150, R=200 gives red 159, and with right B=40, G=50 the pixel
                        ' becomes (40,50,159).
                        RowSourceLBuffer(x + 2) = CByte(Math.Min(CInt(ColorMatrixLRed(RowSourceLBuffer(x + 2)) + ColorMatrixLGreen(RowSourceLBuffer(x + 1)) + ColorMatrixLBlue(RowSourceLBuffer(x))), 255))
                        RowSourceLBuffer(x) = RowSourceRBuffer(x)
                        RowSourceLBuffer(x + 1) = RowSourceRBuffer(x + 1)
                    Next
                    ' gefilterte Zeile zurückkopieren
                    Marshal.Copy(RowSourceLBuffer, 0, lRowSourcePtrCopy, lRowSourceStride)
                    lRowSourcePtrCopy += lRowSourceStride
                    rRowSourcePtrCopy += rRowSourceStride
                Next
            Catch
            Finally
                If bmpLDataLocked Then Image1.UnlockBits(bmpLDataSource)
                If bmpRDataLocked Then Image2.UnlockBits(bmpRDataSource)
                Thread.EndCriticalRegion()
            End Try

            Convert2HalfColorViewOld = Image1
        End Function

        ''' <summary>
        ''' Parallel variant that hands each row to ValteVel.StereoOptimizeViewLine, with the same
        ''' validation, clone and lock handling as the other parallel functions.
        ''' </summary>
        Public Shared Function Convert2OptimizeColorView(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If

            Dim DestinationImageClone As Bitmap = Image1.Clone(New Rectangle(Point.Empty, Image1.Size), Image1.PixelFormat)
            Dim bmpDataDestinationImage As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image1.Width, Image1.Height, Image1.PixelFormat, Nothing)
            Dim bmpDataSourceImage2 As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image2.Width, Image2.Height, Image2.PixelFormat, Nothing)
            Dim bmpDataDestinationImageClone As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(DestinationImageClone.Width, DestinationImageClone.Height, DestinationImageClone.PixelFormat, Nothing)
            Dim bmpLDataSource As BitmapData
            Dim bmpRDataSource As BitmapData
            Dim bmpDataDestination As BitmapData
            Try
                Thread.BeginCriticalRegion()
                bmpLDataSource = Image1.LockBits(New Rectangle(0, 0, Image1.Width, Image1.Height), ImageLockMode.ReadWrite, Image1.PixelFormat)
                bmpRDataSource = Image2.LockBits(New Rectangle(0, 0, Image2.Width, Image2.Height), ImageLockMode.ReadWrite, Image2.PixelFormat)
                bmpDataDestination = Nothing
                bmpDataDestination = DestinationImageClone.LockBits(New Rectangle(0, 0, DestinationImageClone.Width, DestinationImageClone.Height), ImageLockMode.ReadWrite, DestinationImageClone.PixelFormat)
                Try
                    bmpDataDestinationImage.ImageBuffer = bmpLDataSource.Scan0
                    bmpDataDestinationImage.Stride = bmpLDataSource.Stride
                    bmpDataSourceImage2.ImageBuffer = bmpRDataSource.Scan0
                    bmpDataSourceImage2.Stride = bmpRDataSource.Stride
                    bmpDataDestinationImageClone.ImageBuffer = bmpDataDestination.Scan0
                    bmpDataDestinationImageClone.Stride = bmpDataDestination.Stride
                    Parallel.For(0, Image1.Height, Sub(x) ValteVel.StereoOptimizeViewLine(bmpDataDestinationImage, bmpDataSourceImage2, bmpDataDestinationImageClone, x))
                Finally
                    If Not bmpLDataSource Is Nothing Then Image1.UnlockBits(bmpLDataSource)
                    If Not bmpRDataSource Is Nothing Then Image2.UnlockBits(bmpRDataSource)
                    If Not bmpDataDestination Is Nothing Then DestinationImageClone.UnlockBits(bmpDataDestination)
                End Try
                Convert2OptimizeColorView = DestinationImageClone
            Finally
                Thread.EndCriticalRegion()
            End Try
        End Function

        ''' <summary>
        ''' Sequential anaglyph that ignores the left red channel. Red is built from 0.3 of the left
        ''' blue plus 0.7 of the left green and then passed through a brightening curve, while blue
        ''' and green come unchanged from the right pixel.
        ''' </summary>
        Public Shared Function Convert2OptimizeColorViewOld(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Image1 = CType(Image1.Clone, Bitmap)
            Dim bmpLDataSource As BitmapData = Nothing
            Dim rectangle1 As New Rectangle(Point.Empty, Image1.Size)
            Dim bmpLDataLocked As Boolean = False
            Dim bmpRDataSource As BitmapData = Nothing
            Dim bmpRDataLocked As Boolean = False
            Thread.BeginCriticalRegion()
            Try
                bmpLDataSource = Image1.LockBits(rectangle1, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                bmpLDataLocked = True
                bmpRDataSource = Image2.LockBits(rectangle1, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                bmpRDataLocked = True
                Dim lRowSourceStride As Integer = bmpLDataSource.Stride
                Dim rRowSourceStride As Integer = bmpRDataSource.Stride
                Dim lRowSourcePtrCopy As IntPtr = bmpLDataSource.Scan0
                Dim rRowSourcePtrCopy As IntPtr = bmpRDataSource.Scan0
                Const ColorMatrixCount As Integer = &H100
                ' ColorMatrixConst maps a byte v to 255 times (v / 255) raised to 2/3. This lifts
                ' dark and middle values, keeps 0 at 0 and 255 at 255, and maps 170 to 195, for
                ' example.
                Dim ColorMatrixConst(0 To ColorMatrixCount - 1) As Byte
                Dim ColorMatrixLGreen(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixLBlue(0 To ColorMatrixCount - 1) As Double
                For i As Integer = 0 To ColorMatrixCount - 1
                    ColorMatrixConst(i) = CByte(Math.Min(CInt((i / 255.0) ^ (2.0 / 3.0) * 255.0), 255))
                    ColorMatrixLGreen(i) = i * 0.7
                    ColorMatrixLBlue(i) = i * 0.3
                Next
                Dim RowSourceLBuffer(0 To lRowSourceStride - 1) As Byte
                Dim RowSourceRBuffer(0 To rRowSourceStride - 1) As Byte
                For y As Integer = 0 To bmpLDataSource.Height - 1
                    ' Bilddaten kopieren je Zeile
                    Marshal.Copy(lRowSourcePtrCopy, RowSourceLBuffer, 0, lRowSourceStride)
                    Marshal.Copy(rRowSourcePtrCopy, RowSourceRBuffer, 0, rRowSourceStride)
                    For x As Integer = 0 To RowSourceLBuffer.GetUpperBound(0) Step 4
                        ' The weights 0.3 and 0.7 sum to 1, so the mix stays within 0 to 255, and
                        ' Math.Min still keeps the index inside the table. Example: left B=100,
                        ' G=200 gives 30 + 140 = 170, which the curve turns into 195.
                        RowSourceLBuffer(x + 2) = ColorMatrixConst(Math.Min(CInt(ColorMatrixLBlue(RowSourceLBuffer(x)) + ColorMatrixLGreen(RowSourceLBuffer(x + 1))), 255))
                        ' Blue and green are overwritten only after red has been computed from
                        ' them, so the left values were still the inputs.
                        RowSourceLBuffer(x) = RowSourceRBuffer(x)
                        RowSourceLBuffer(x + 1) = RowSourceRBuffer(x + 1)
                    Next
                    ' gefilterte Zeile zurückkopieren
                    Marshal.Copy(RowSourceLBuffer, 0, lRowSourcePtrCopy, lRowSourceStride)
                    lRowSourcePtrCopy += lRowSourceStride
                    rRowSourcePtrCopy += rRowSourceStride
                Next
            Catch
            Finally
                If bmpLDataLocked Then Image1.UnlockBits(bmpLDataSource)
                If bmpRDataLocked Then Image2.UnlockBits(bmpRDataSource)
                Thread.EndCriticalRegion()
            End Try

            Convert2OptimizeColorViewOld = Image1
        End Function

        ''' <summary>
        ''' Parallel variant that hands each row to ValteVel.StereoMyOptimizeViewLine. Its
        ''' validation, clone and lock sequence is the same as in Convert2RedBlueView.
        ''' </summary>
        Public Shared Function Convert2MyOptimizeColorView(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If

            Dim DestinationImageClone As Bitmap = Image1.Clone(New Rectangle(Point.Empty, Image1.Size), Image1.PixelFormat)
            Dim bmpDataDestinationImage As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image1.Width, Image1.Height, Image1.PixelFormat, Nothing)
            Dim bmpDataSourceImage2 As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(Image2.Width, Image2.Height, Image2.PixelFormat, Nothing)
            Dim bmpDataDestinationImageClone As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(DestinationImageClone.Width, DestinationImageClone.Height, DestinationImageClone.PixelFormat, Nothing)
            Dim bmpLDataSource As BitmapData
            Dim bmpRDataSource As BitmapData
            Dim bmpDataDestination As BitmapData
            Try
                Thread.BeginCriticalRegion()
                bmpLDataSource = Image1.LockBits(New Rectangle(0, 0, Image1.Width, Image1.Height), ImageLockMode.ReadWrite, Image1.PixelFormat)
                bmpRDataSource = Image2.LockBits(New Rectangle(0, 0, Image2.Width, Image2.Height), ImageLockMode.ReadWrite, Image2.PixelFormat)
                bmpDataDestination = Nothing
                bmpDataDestination = DestinationImageClone.LockBits(New Rectangle(0, 0, DestinationImageClone.Width, DestinationImageClone.Height), ImageLockMode.ReadWrite, DestinationImageClone.PixelFormat)
                Try
                    bmpDataDestinationImage.ImageBuffer = bmpLDataSource.Scan0
                    bmpDataDestinationImage.Stride = bmpLDataSource.Stride
                    bmpDataSourceImage2.ImageBuffer = bmpRDataSource.Scan0
                    bmpDataSourceImage2.Stride = bmpRDataSource.Stride
                    bmpDataDestinationImageClone.ImageBuffer = bmpDataDestination.Scan0
                    bmpDataDestinationImageClone.Stride = bmpDataDestination.Stride
                    Parallel.For(0, Image1.Height, Sub(x) ValteVel.StereoMyOptimizeViewLine(bmpDataDestinationImage, bmpDataSourceImage2, bmpDataDestinationImageClone, x))
                Finally
                    If Not bmpLDataSource Is Nothing Then Image1.UnlockBits(bmpLDataSource)
                    If Not bmpRDataSource Is Nothing Then Image2.UnlockBits(bmpRDataSource)
                    If Not bmpDataDestination Is Nothing Then DestinationImageClone.UnlockBits(bmpDataDestination)
                End Try
                Convert2MyOptimizeColorView = DestinationImageClone
            Finally
                Thread.EndCriticalRegion()
            End Try
        End Function

        ''' <summary>
        ''' Sequential color anaglyph with mixed weights. Red is the curved value of 0.25B + 0.6G +
        ''' 0.15R from the left pixel, and blue and green are each 0.95 of the right pixel's own
        ''' channel plus 0.05 of the right red.
        ''' </summary>
        Public Shared Function Convert2MyOptimizeColorViewOld(Image1 As Bitmap, Image2 As Bitmap) As Image
            ' anaglyphenfarbbild erzeugen
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Image1 = CType(Image1.Clone, Bitmap)
            Dim bmpLDataSource As BitmapData = Nothing
            Dim rectangle1 As New Rectangle(Point.Empty, Image1.Size)
            Dim bmpLDataLocked As Boolean = False
            Dim bmpRDataSource As BitmapData = Nothing
            Dim bmpRDataLocked As Boolean = False
            Thread.BeginCriticalRegion()
            Try
                bmpLDataSource = Image1.LockBits(rectangle1, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
                bmpLDataLocked = True
                bmpRDataSource = Image2.LockBits(rectangle1, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                bmpRDataLocked = True
                Dim lRowSourceStride As Integer = bmpLDataSource.Stride
                Dim rRowSourceStride As Integer = bmpRDataSource.Stride
                Dim lRowSourcePtrCopy As IntPtr = bmpLDataSource.Scan0
                Dim rRowSourcePtrCopy As IntPtr = bmpRDataSource.Scan0
                Const ColorMatrixCount As Integer = &H100
                ' The left weights 0.25, 0.6 and 0.15 sum to 1, as do the right weights 0.95 and
                ' 0.05, so neither mix goes past 255 beyond rounding. ColorMatrixConst is the same
                ' 2/3-exponent curve as in Convert2OptimizeColorViewOld.
                Dim ColorMatrixConst(0 To ColorMatrixCount - 1) As Byte
                Dim ColorMatrixLRed(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixRRed(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixLGreen(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixLBlue(0 To ColorMatrixCount - 1) As Double
                Dim ColorMatrixRGreen(0 To ColorMatrixCount - 1) As Double
                For i As Integer = 0 To ColorMatrixCount - 1
                    ColorMatrixConst(i) = CByte(Math.Min(CInt((i / 255.0) ^ (2.0 / 3.0) * 255.0), 255))
                    ColorMatrixLRed(i) = i * 0.15
                    ColorMatrixLGreen(i) = i * 0.6
                    ColorMatrixLBlue(i) = i * 0.25
                    ColorMatrixRRed(i) = i * 0.05
                    ColorMatrixRGreen(i) = i * 0.95
                Next
                Dim RowSourceLBuffer(0 To lRowSourceStride - 1) As Byte
                Dim RowSourceRBuffer(0 To rRowSourceStride - 1) As Byte
                For y As Integer = 0 To bmpLDataSource.Height - 1
                    ' Bilddaten kopieren je Zeile
                    Marshal.Copy(lRowSourcePtrCopy, RowSourceLBuffer, 0, lRowSourceStride)
                    Marshal.Copy(rRowSourcePtrCopy, RowSourceRBuffer, 0, rRowSourceStride)
                    For x As Integer = 0 To RowSourceLBuffer.GetUpperBound(0) Step 4
                        ' The left sum is clamped to 255, converted to Byte and used as the index
                        ' into the curve table. Example: left B=100, G=200, R=60 gives 25 + 120 +
                        ' 9 = 154, which the curve maps to 182.
                        RowSourceLBuffer(x + 2) = ColorMatrixConst(CByte(Math.Min(CInt(ColorMatrixLBlue(RowSourceLBuffer(x)) + ColorMatrixLGreen(RowSourceLBuffer(x + 1)) + ColorMatrixLRed(RowSourceLBuffer(x + 2))), 255)))
                        ' Blue uses 0.95 of the right blue plus 0.05 of the right red, and CByte
                        ' rounds the Double to the nearest byte. Example: right B=200, R=100 gives
                        ' 190 + 5 = 195.
                        RowSourceLBuffer(x) = CByte(Math.Min(ColorMatrixRGreen(RowSourceRBuffer(x)) + ColorMatrixRRed(RowSourceRBuffer(x + 2)), 255.0))
                        ' Green follows the same rule with the right green and shares the red
                        ' contribution. The right buffer is only read, so the order of this line
                        ' and the one above does not matter.
                        RowSourceLBuffer(x + 1) = CByte(Math.Min(ColorMatrixRGreen(RowSourceRBuffer(x + 1)) + ColorMatrixRRed(RowSourceRBuffer(x + 2)), 255.0))
                    Next
                    ' gefilterte Zeile zurückkopieren
                    Marshal.Copy(RowSourceLBuffer, 0, lRowSourcePtrCopy, lRowSourceStride)
                    lRowSourcePtrCopy += lRowSourceStride
                    rRowSourcePtrCopy += rRowSourceStride
                Next
            Catch
            Finally
                If bmpLDataLocked Then Image1.UnlockBits(bmpLDataSource)
                If bmpRDataLocked Then Image2.UnlockBits(bmpRDataSource)
                Thread.EndCriticalRegion()
            End Try

            Convert2MyOptimizeColorViewOld = Image1
        End Function

        ''' <summary>
        ''' Places Image1 on the left and Image2 on the right of a new image twice as wide, without
        ''' scaling, for parallel viewing. The output is 24-bit RGB, so alpha in the inputs is not
        ''' carried over.
        ''' </summary>
        Public Shared Function Convert2ParallelView(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Dim newSize As Size = Image1.Size
            ' Shifting left by 1 doubles the width, so an 800 x 600 pair produces a 1600 x 600
            ' image.
            newSize.Width <<= 1
            Dim newImage As New Bitmap(newSize.Width, newSize.Height, PixelFormat.Format24bppRgb)
            ' The target and source start as the same rectangle at the origin with the image size,
            ' so each DrawImage copies pixels one to one.
            Dim targetRectangle As New Rectangle(Point.Empty, Image2.Size)
            Dim sourceRectangle As Rectangle = targetRectangle
            Using graph As Graphics = Graphics.FromImage(newImage)

                With graph
                    ' SourceCopy writes source pixels over the destination instead of blending
                    ' them with what is already there.
                    .CompositingMode = CompositingMode.SourceCopy
                    .DrawImage(Image1, targetRectangle, sourceRectangle, GraphicsUnit.Pixel)
                    ' Moving the target by one image width puts the second image directly next to
                    ' the first; in the 800-wide example it starts at X = 800.
                    targetRectangle.X += sourceRectangle.Width
                    .DrawImage(Image2, targetRectangle, sourceRectangle, GraphicsUnit.Pixel)
                End With

            End Using

            Convert2ParallelView = newImage
        End Function

        ''' <summary>
        ''' Same layout as Convert2ParallelView with the images swapped: Image2 fills the left half
        ''' and Image1 the right half, for cross viewing.
        ''' </summary>
        Public Shared Function Convert2CrossView(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Dim newSize As Size = Image1.Size
            newSize.Width <<= 1
            Dim newImage As New Bitmap(newSize.Width, newSize.Height, PixelFormat.Format24bppRgb)
            Dim targetRectangle As New Rectangle(Point.Empty, Image2.Size)
            Dim sourceRectangle As Rectangle = targetRectangle
            Using graph As Graphics = Graphics.FromImage(newImage)

                With graph
                    .CompositingMode = CompositingMode.SourceCopy
                    ' The first DrawImage fills the area from X = 0, and the second fills the
                    ' rectangle shifted by one image width, which is what puts Image2 on the left.
                    .DrawImage(Image2, targetRectangle, sourceRectangle, GraphicsUnit.Pixel)
                    targetRectangle.X += sourceRectangle.Width
                    .DrawImage(Image1, targetRectangle, sourceRectangle, GraphicsUnit.Pixel)
                End With

            End Using

            Convert2CrossView = newImage
        End Function

        ''' <summary>
        ''' Packs both images into one frame of the original size, each squeezed to half the width.
        ''' For an 800 x 600 pair, each image is drawn into a 400 x 600 half.
        ''' </summary>
        Public Shared Function Convert2SideBySideView(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Dim newSize As Size = Image1.Size
            Dim newImage As New Bitmap(newSize.Width, newSize.Height, PixelFormat.Format24bppRgb)
            Dim targetRectangle As New Rectangle(Point.Empty, Image2.Size)
            Dim sourceRectangle As Rectangle = targetRectangle
            ' Halving only the target width while keeping the full source rectangle makes
            ' DrawImage scale horizontally by one half. With an odd width such as 801, each half
            ' is 400 pixels wide and the last column is not drawn.
            targetRectangle.Width >>= 1
            Using graph As Graphics = Graphics.FromImage(newImage)

                With graph
                    .CompositingMode = CompositingMode.SourceCopy
                    ' HighQuality compositing matters here because this path resamples, unlike the
                    ' unscaled parallel and cross layouts.
                    .CompositingQuality = CompositingQuality.HighQuality
                    .DrawImage(Image1, targetRectangle, sourceRectangle, GraphicsUnit.Pixel)
                    ' The offset uses the halved target width, so the second image starts exactly
                    ' where the first one ends.
                    targetRectangle.X += targetRectangle.Width
                    .DrawImage(Image2, targetRectangle, sourceRectangle, GraphicsUnit.Pixel)
                End With

            End Using

            Convert2SideBySideView = newImage
        End Function

        ''' <summary>
        ''' Crops both images to the 16:9 shape of an HDTV frame around their center and packs them
        ''' side by side, each squeezed into half the frame width. The crop rectangle is computed
        ''' from Image1 and reused for Image2, which the size check makes valid.
        ''' </summary>
        Public Shared Function Convert2SideBySideViewHDTVCut(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Dim DestinationHDTVSize As Size
            ' Inputs at least 1920 pixels wide get a 1920 x 1080 frame. Every narrower input,
            ' including widths from 1280 up, gets 1280 x 720, so smaller images are scaled up.
            Select Case Image1.Width
                Case Is >= 1920
                    DestinationHDTVSize.Width = 1920
                    DestinationHDTVSize.Height = 1080
                Case Is >= 1280
                    DestinationHDTVSize.Width = 1280
                    DestinationHDTVSize.Height = 720
                Case Else
                    DestinationHDTVSize.Width = 1280
                    DestinationHDTVSize.Height = 720
            End Select
            ' Both frame sizes give the same ratio, 16 / 9, about 1.778.
            Dim DestinationHDTVRatio As Double = DestinationHDTVSize.Width / DestinationHDTVSize.Height
            Dim newImage As New Bitmap(DestinationHDTVSize.Width, DestinationHDTVSize.Height, PixelFormat.Format24bppRgb)
            Dim imgRatio As Double = Image1.Width / Image1.Height
            Dim SourceTargetRectangle As Rectangle
            ' The first Case compares Doubles for exact equality, so only sizes whose division
            ' yields the identical Double, such as 1920 x 1080, take the no-crop branch. A ratio
            ' that differs only in the last bits goes to a crop branch, where the rounded width or
            ' height comes out at nearly the full image.
            Select Case imgRatio
                Case DestinationHDTVRatio
                    SourceTargetRectangle = New Rectangle(0, 0, Image1.Width, Image1.Height)
                ' For an image that is too wide, the full height is kept and the width is cut to
                ' height times 16/9. Example: 3000 x 1000 gives iw = 1778.
                Case Is > DestinationHDTVRatio
                    ' Quellbild zu breit
                    Dim iw As Integer = CInt(Image1.Height * DestinationHDTVRatio)
                    ' VB evaluates the subtraction before the shift, so X is (Width - iw) >> 1,
                    ' which centers the crop: (3000 - 1778) >> 1 = 611.
                    SourceTargetRectangle = New Rectangle(Image1.Width - iw >> 1, 0, iw, Image1.Height)
                ' For an image that is too tall, the full width is kept and the height is cut to
                ' width divided by 16/9. Example: 2000 x 1500 gives ih = 1125 and Y = (1500 -
                ' 1125) >> 1 = 187.
                Case Is < DestinationHDTVRatio
                    ' Quellbild zu hoch
                    Dim ih As Integer = CInt(Image1.Width / DestinationHDTVRatio)
                    SourceTargetRectangle = New Rectangle(0, Image1.Height - ih >> 1, Image1.Width, ih)
            End Select
            ' Each image gets one half of the frame at full height, 960 x 1080 or 640 x 720, so
            ' the 16:9 crop is squeezed horizontally by two.
            Dim DestinationTargetRectangle As New Rectangle(0, 0, DestinationHDTVSize.Width >> 1, DestinationHDTVSize.Height)
            Using graph As Graphics = Graphics.FromImage(newImage)

                With graph
                    .CompositingMode = CompositingMode.SourceCopy
                    .CompositingQuality = CompositingQuality.HighQuality
                    ' PixelOffsetMode HighQuality shifts pixel centers by half a pixel while the
                    ' crop is scaled into each half.
                    .PixelOffsetMode = PixelOffsetMode.HighQuality
                    .DrawImage(Image1, DestinationTargetRectangle, SourceTargetRectangle, GraphicsUnit.Pixel)
                    DestinationTargetRectangle.X += DestinationTargetRectangle.Width
                    .DrawImage(Image2, DestinationTargetRectangle, SourceTargetRectangle, GraphicsUnit.Pixel)
                    ' Flush pushes any pending drawing into the bitmap before the Graphics is
                    ' disposed and the bitmap is returned.
                    .Flush()
                End With

            End Using

            Convert2SideBySideViewHDTVCut = newImage
        End Function

        ''' <summary>
        ''' Uses the same frame selection and side-by-side placement as
        ''' Convert2SideBySideViewHDTVCut, but with other formulas for the source rectangle when the
        ''' input is not 16:9. It does not set PixelOffsetMode or call Flush.
        ''' </summary>
        Public Shared Function Convert2SideBySideViewHDTVFill(Image1 As Bitmap, Image2 As Bitmap) As Image
            If Image1 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1010")), Exception3D.ErrorType.LeftImageMissing)
            End If
            If Image2 Is Nothing Then
                Throw New Exception3D(String.Format(qi.gdo("1011")), Exception3D.ErrorType.RightImageMissing)
            End If
            If Not Image1.Size = Image2.Size Then
                Throw New Exception3D(String.Format(qi.gdo("1012"), Image1.Size.ToString, Image2.Size.ToString), Exception3D.ErrorType.ImageSize)
            End If
            Dim DestinationHDTVSize As Size
            Select Case Image1.Width
                Case Is >= 1920
                    DestinationHDTVSize.Width = 1920
                    DestinationHDTVSize.Height = 1080
                Case Is >= 1280
                    DestinationHDTVSize.Width = 1280
                    DestinationHDTVSize.Height = 720
                Case Else
                    DestinationHDTVSize.Width = 1280
                    DestinationHDTVSize.Height = 720
            End Select
            Dim DestinationHDTVRatio As Double = DestinationHDTVSize.Width / DestinationHDTVSize.Height
            Dim newImage As New Bitmap(DestinationHDTVSize.Width, DestinationHDTVSize.Height, PixelFormat.Format24bppRgb)
            ' The target is again half the frame width at full height. It is built before the
            ' source rectangle here, which does not change the result.
            Dim DestinationTargetRectangle As New Rectangle(0, 0, DestinationHDTVSize.Width >> 1, DestinationHDTVSize.Height)
            Dim imgRatio As Double = Image1.Width / Image1.Height
            Dim SourceTargetRectangle As Rectangle
            Select Case imgRatio
                Case DestinationHDTVRatio
                    SourceTargetRectangle = New Rectangle(0, 0, Image1.Width, Image1.Height)
                Case Is > DestinationHDTVRatio
                    ' Quellbild zu breit
                    Dim iw As Integer = CInt(Image1.Width / DestinationHDTVRatio * 2)
                    ' The source rectangle is offset by half the size difference, shifted right by
                    ' 1 after the subtraction as in the cut variant, and is applied unchanged to
                    ' both images.
                    SourceTargetRectangle = New Rectangle(Image1.Width - iw >> 1, 0, iw, Image1.Height)
                Case Is < DestinationHDTVRatio
                    ' Quellbild zu hoch
                    Dim ih As Integer = CInt(DestinationHDTVRatio * Image1.Width * 2)
                    SourceTargetRectangle = New Rectangle(0, Image1.Height - ih >> 1, Image1.Width, ih)
            End Select
            Using graph As Graphics = Graphics.FromImage(newImage)

                With graph
                    .CompositingMode = CompositingMode.SourceCopy
                    .CompositingQuality = CompositingQuality.HighQuality
                    .DrawImage(Image1, DestinationTargetRectangle, SourceTargetRectangle, GraphicsUnit.Pixel)
                    DestinationTargetRectangle.X += DestinationTargetRectangle.Width
                    .DrawImage(Image2, DestinationTargetRectangle, SourceTargetRectangle, GraphicsUnit.Pixel)
                End With

            End Using

            Convert2SideBySideViewHDTVFill = newImage
        End Function
    End Class

End Namespace
