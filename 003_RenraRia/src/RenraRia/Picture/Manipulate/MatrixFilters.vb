' Applies square convolution kernels to bitmaps by handing each pixel row to ValteVel line-filter
' routines that work on unmanaged pointers. The Bitmap overload gets a kernel and its FilterMatrix
' from FilterMatrizen. It locks both bitmaps, fills BMPData descriptors with their buffers and
' strides, and calls the pointer-level MatrixFilter. That overload packs the kernel, FilterMatrix
' and both descriptors into one unmanaged block and picks a row routine by comparing the two pixel
' layouts. It then runs that routine over all rows in parallel and merges their results. Both
' bitmaps stay locked until every row has finished.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports RenraRia.InteropServices
Imports System.Threading

Namespace RenraRia.Picture.Manipulate
    Module MatrixFilters

        ''' <summary>
        ''' The block holds the kernel values at offset 0, then FilterMatrix, then the source and
        ''' then the destination descriptor, each slot padded by 4 bytes. For a 9-value kernel
        ''' memMatrix is 9*4+4 = 40, and the 16-byte FilterMatrix takes 20, so pGlobal sits at 40
        ''' and pSrc at 60.
        ''' </summary>
        Function MatrixFilter(src As ValteVel.BMPData, dst As ValteVel.BMPData, matrix As Integer(), mtx As FilterMatrix) As Boolean
            Dim membuf As IntPtr
            Try
                ' Tells the host that an abort or unhandled exception here, while unmanaged memory
                ' is held, could affect other work in the application domain.
                Thread.BeginCriticalRegion()
                Dim memMatrix = matrix.Length * Marshal.SizeOf(GetType(Integer)) + 4
                Dim memSrc = Marshal.SizeOf(src) + 4
                Dim memDst = Marshal.SizeOf(dst) + 4
                Dim memGlobal = Marshal.SizeOf(mtx) + 4
                membuf = Marshal.AllocHGlobal(memMatrix + memSrc + memDst + memGlobal)
                If membuf = IntPtr.Zero Then Return False
                Marshal.Copy(matrix, 0, membuf, matrix.Length)

                Dim pGlobal As IntPtr = IntPtr.Add(membuf, memMatrix)
                Dim pSrc As IntPtr = IntPtr.Add(pGlobal, memGlobal)
                Dim pDst As IntPtr = IntPtr.Add(pSrc, memSrc)
                ' fDeleteOld is False because the block is freshly allocated and holds no earlier
                ' structures to release.
                Marshal.StructureToPtr(mtx, pGlobal, False)
                Marshal.StructureToPtr(src, pSrc, False)
                Marshal.StructureToPtr(dst, pDst, False)

                Dim fnFilter As ValteVel.DLLDefinitions._FilterLine = Nothing
                ' A matching depth and red position selects a same-format routine sized by
                ' SampleByteSize. Otherwise, a green channel on both sides selects the mixing
                ' routine. If neither applies, fnFilter stays Nothing, every row call throws, and
                ' the Catch marks TestFailed.
                If src.BPP = dst.BPP AndAlso src.RedPos = dst.RedPos Then
                    If src.SampleByteSize = 8 Then
                        fnFilter = ValteVel.FilterLine_8
                    Else
                        fnFilter = ValteVel.FilterLine_16
                    End If
                ElseIf src.GreenPos > -1 AndAlso dst.GreenPos > -1 Then
                    fnFilter = ValteVel.FilterLine_8Mix16
                End If
                Dim res As ValteVel.LibResult = 0
                Dim resLock As New Object()
                ' Rows run concurrently and all read the same block; membuf is passed as the
                ' pointer to the kernel values at its start.
                Parallel.For(0, src.Height, Sub(i As Integer)
                                                Try
                                                    Dim rowRes = fnFilter(i, pGlobal, pSrc, pDst, membuf)
                                                    SyncLock resLock
                                                        ' res is shared by all row threads, so it is OR-ed
                                                        ' under the lock; a single nonzero row result is
                                                        ' enough to make the function return False.
                                                        res = res Or rowRes
                                                    End SyncLock
                                                Catch
                                                    SyncLock resLock
                                                        res = ValteVel.LibResult.TestFailed
                                                    End SyncLock
                                                End Try
                                            End Sub)
                If res > 0 Then Return False
            Catch ex As AccessViolationException
                Return False
            Catch ex As Exception
                Return False
            Finally
                ' Runs on every exit path, including the early Returns inside the Try; FreeHGlobal
                ' does nothing for IntPtr.Zero.
                Marshal.FreeHGlobal(membuf)
                Thread.EndCriticalRegion()
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Sequential with Pack 1, so the four Int32 fields occupy exactly 16 bytes in declaration
        ''' order when copied into the shared block.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)>
        Public Structure FilterMatrix
            <MarshalAs(UnmanagedType.I4)>
            Public FilterWidth As Integer
            <MarshalAs(UnmanagedType.I4)>
            Public FilterHeight As Integer
            <MarshalAs(UnmanagedType.I4)>
            Public Divisor As Integer
            <MarshalAs(UnmanagedType.I4)>
            Public Bias As Integer


            ''' <summary>
            ''' Divisor is the sum of the weights, forced to 1 when it is zero; the side is the
            ''' rounded square root of the length. {1,2,1,2,4,2,1,2,1} gives Divisor 16 and a 3x3
            ''' size. An 8-value array rounds to 3, but 9 &lt;&gt; 8, so both sizes become 0.
            ''' </summary>
            Public Sub New(fm As Integer())
                Divisor = 0
                For i As Integer = 0 To fm.Length - 1
                    Divisor += fm(i)
                Next
                If Divisor = 0 Then Divisor = 1

                FilterWidth = Math.Sqrt(CDbl(fm.Length))
                FilterHeight = FilterWidth

                If Math.Pow(CDbl(FilterWidth), 2) <> fm.Length Then
                    FilterWidth = 0
                    FilterHeight = 0
                End If
            End Sub
        End Structure


        Public Function MatrixFilter(src As Bitmap, filter As FilterMatrixType, Optional destFormat As PixelFormat = PixelFormat.Undefined, Optional dpi As Double = -1) As Bitmap
            If src Is Nothing Then Return Nothing
            ' PixelFormat.Undefined is 0, so comparing with Nothing catches the default and reuses
            ' the source format.
            Dim df As PixelFormat = destFormat : If df = Nothing Then df = src.PixelFormat
            Dim dst As New Bitmap(src.Width, src.Height, df)
            dst.SetResolution(src.HorizontalResolution, src.VerticalResolution)
            Dim bmpSrc As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(src.Width, src.Height, src.PixelFormat, Nothing)
            Dim bmpDst As ValteVel.BMPData = ValteVel.BMPDataFromPixelFormat(dst.Width, dst.Height, dst.PixelFormat, Nothing)
            Dim bmpDataSrc As BitmapData = Nothing, bmpDataDst As BitmapData = Nothing
            Dim rec As Rectangle = New Rectangle(0, 0, src.Width, src.Height)
            Dim mtx As FilterMatrix = Nothing, matrixValues As Integer()
            With FilterMatrizen(filter)
                mtx = .Item1 : matrixValues = .Item2
            End With
            Dim hasresult As Boolean = False
            Try
                ' The BMPData buffer pointers are valid only while both bitmaps are locked, so the
                ' filter call must stay inside this Try, before the Finally unlocks them.
                bmpDataSrc = src.LockBits(rec, ImageLockMode.ReadWrite, src.PixelFormat)
                bmpDataDst = dst.LockBits(rec, ImageLockMode.ReadWrite, dst.PixelFormat)

                bmpSrc.ImageBuffer = bmpDataSrc.Scan0
                bmpSrc.Stride = bmpDataSrc.Stride
                bmpDst.ImageBuffer = bmpDataDst.Scan0
                bmpDst.Stride = bmpDataDst.Stride

                ' hasresult decides the outcome in Finally: on success dst is returned after
                ' unlocking, on failure dst is disposed and Nothing is returned.
                hasresult = MatrixFilter(bmpSrc, bmpDst, matrixValues, mtx)
                If hasresult Then Return dst
            Finally
                If Not bmpDataSrc Is Nothing Then src.UnlockBits(bmpDataSrc)
                If Not bmpDataDst Is Nothing Then dst.UnlockBits(bmpDataDst)
                If Not hasresult Then dst.Dispose()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Soften maps to the same kernel as LowPassFilter3. An integer outside the enum matches no
        ''' Case and yields a Nothing array. That makes matrix.Length throw inside MatrixFilter,
        ''' which then returns False.
        ''' </summary>
        Function FilterMatrizen(filter As FilterMatrixType) As Tuple(Of FilterMatrix, Integer())
            Dim mtx As FilterMatrix = Nothing, values As Integer() = Nothing
            Select Case filter
                Case FilterMatrixType.LowPassFilter1
                    values = {1, 1, 1, 1, 1, 1, 1, 1, 1}
                    mtx = New FilterMatrix(values)
                Case FilterMatrixType.LowPassFilter2
                    values = {1, 1, 1, 1, 2, 1, 1, 1, 1}
                    mtx = New FilterMatrix(values)
                Case FilterMatrixType.LowPassFilter3, FilterMatrixType.Soften
                    values = {1, 2, 1, 2, 4, 2, 1, 2, 1}
                    mtx = New FilterMatrix(values)
                Case FilterMatrixType.LowPassFilter4
                    ' 5x5 weights summing to 273, which becomes the divisor.
                    values = {1, 4, 7, 4, 1, 4, 16, 26, 16, 4, 7, 26, 41, 26, 7, 4, 16, 26, 16, 4, 1, 4, 7, 4, 1}
                    mtx = New FilterMatrix(values)

                Case FilterMatrixType.HighPassFilter1
                    values = {-1, -1, -1, -1, 9, -1, -1, -1, -1}
                    mtx = New FilterMatrix(values)
                Case FilterMatrixType.HighPassFilter2
                    values = {0, -1, 0, -1, 5, -1, 0, -1, 0}
                    mtx = New FilterMatrix(values)
                Case FilterMatrixType.HighPassFilter3
                    values = {1, -2, 1, -2, 5, -2, 1, -2, 1}
                    mtx = New FilterMatrix(values)
                Case FilterMatrixType.HighPassFilter4
                    ' The centre 25 minus 24 neighbours gives a divisor of 1.
                    values = {-1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, 25, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1}
                    mtx = New FilterMatrix(values)
                Case FilterMatrixType.Sharpen2
                    ' The rows sum to -4, -10, 38, -10 and -4, giving a divisor of 10.
                    values = {0, -1, -2, -1, 0, -1, -2, -4, -2, -1, -2, -4, 50, -4, -2, -1, -2, -4, -2, -1, 0, -1, -2, -1, 0}
                    mtx = New FilterMatrix(values)

                Case FilterMatrixType.GaussianFilter1
                    values = {1, 2, 1, 2, 4, 2, 1, 2, 1}
                    mtx = New FilterMatrix(values)
                Case FilterMatrixType.GaussianFilter2
                    values = {1, 1, 2, 1, 1, 1, 2, 4, 2, 1, 2, 4, 8, 4, 2, 1, 2, 4, 2, 1, 1, 1, 2, 1, 1}
                    mtx = New FilterMatrix(values)
                Case FilterMatrixType.GaussianFilter3
                    ' 49 values make a 7x7 kernel whose rows sum to 10, 14, 24, 44, 24, 14 and 10,
                    ' giving a divisor of 140.
                    values = {1, 1, 2, 2, 2, 1, 1, 1, 2, 2, 4, 2, 2, 1, 2, 2, 4, 8, 4, 2, 2, 2, 4, 8, 16, 8, 4, 2, 2, 2, 4, 8, 4, 2, 2, 1, 2, 2, 4, 2, 2, 1, 1, 1, 2, 2, 2, 1, 1}
                    mtx = New FilterMatrix(values)

                Case FilterMatrixType.Sharpen
                    ' 11 minus 8 gives a divisor of 3.
                    values = {0, -2, 0, -2, 11, -2, 0, -2, 0}
                    mtx = New FilterMatrix(values)

                Case FilterMatrixType.EmbossLaplascian
                    values = {-1, 0, -1, 0, 4, 0, -1, 0, -1}
                    ' The weights sum to 0, so the constructor sets the divisor to 1; the
                    ' initializer then sets Bias to 127.
                    mtx = New FilterMatrix(values) With {.Bias = 127}

                Case FilterMatrixType.EdgeDetection
                    values = {1, 1, 1, 0, 0, 0, -1, -1, -1}
                    ' Also sums to 0, so the divisor is 1, and Bias is set to 127 after
                    ' construction.
                    mtx = New FilterMatrix(values) With {.Bias = 127}
            End Select
            Return New Tuple(Of FilterMatrix, Integer())(mtx, values)
        End Function

        ''' <summary>
        ''' GaussianFilter1 uses the same weights as LowPassFilter3 and Soften.
        ''' </summary>
        Public Enum FilterMatrixType
            LowPassFilter1
            LowPassFilter2
            LowPassFilter3
            LowPassFilter4
            HighPassFilter1
            HighPassFilter2
            HighPassFilter3
            HighPassFilter4
            GaussianFilter1
            GaussianFilter2
            GaussianFilter3
            Soften
            Sharpen
            Sharpen2
            EmbossLaplascian
            EdgeDetection
        End Enum
    End Module
End Namespace
