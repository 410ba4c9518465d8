Option Strict On
Option Explicit On
Option Infer On

Namespace RenraRia.Picture

    Partial Public Class IFD

        ''' <summary>
        ''' Returns the sum of the bits per sample values of the image.
        ''' </summary>
        ''' <param name="SampleCount">Receives the number of samples stored in image data.</param>
        ''' <remarks>This function is TIFF specific.</remarks>
        Private Function ImageSize(Optional ByRef SampleCount As Integer = 0) As Integer
            ' The sample count comes from SamplesPerPixel. When that lookup throws a
            ' NullReferenceException, the count is estimated from CountStrips divided by the pixel
            ' count. 3 is used when there are no strips, zero pixels or another failure.
            Dim nCount As Integer
            Try
                nCount = CInt(Tag(ExifTag.SamplesPerPixel).Value)
            Catch ex As System.NullReferenceException
                Dim nDataSize As Integer = CountStrips()
                If nDataSize > 0 Then
                    Try
                        Dim nPixels As Integer = CInt(Tag(ExifTag.ImageWidth).Value) * CInt(Tag(ExifTag.ImageLength).Value)
                        If nPixels > 0 Then
                            ' Integer division, e.g. 30000 from CountStrips over a 100×100 image
                            ' gives 3.
                            nCount = nDataSize \ nPixels
                        Else
                            nCount = 3
                        End If
                    Catch ex2 As Exception
                        nCount = 3
                    End Try
                Else
                    nCount = 3
                End If
            Catch ex As System.OverflowException
                Root.Error.Raise(&H8004001F, Nothing, Nothing, Nothing)
                Return 0
            End Try
            ' A count outside 0..65535 cannot size the UShort table; it is raised through
            ' Root.Error and the result is 0.
            If nCount < 0 OrElse nCount > UShort.MaxValue Then
                Root.Error.Raise(&H8004001F, Nothing, Nothing, Nothing)
                Return 0
            End If
            Dim lStripLengths() As UShort
            ' One entry per sample; a count of 0 gives an empty table, so the result is 0 with
            ' SampleCount 0.
            ReDim lStripLengths(nCount - 1I)
            Dim dataT As IFDTag
            Try
                dataT = Tag(ExifTag.BitsPerSample)
                If dataT IsNot Nothing Then
                    ' A single BitsPerSample value is copied to every sample. A list is used only
                    ' when its length equals the sample count, otherwise the table stays all zero
                    ' and the result is 0.
                    Select Case Tag(ExifTag.BitsPerSample).Length()
                        Case 0
                            Return 0
                        Case 1
                            For nI As Integer = 0 To lStripLengths.GetUpperBound(0)
                                lStripLengths(nI) = DirectCast(dataT.Value, UShort)
                            Next
                        Case Else
                            If CLng(dataT.Length()) = nCount Then
                                lStripLengths = DirectCast(dataT.Value, UInt16())
                            End If
                    End Select
                End If
            Catch ex As System.NullReferenceException
                Root.Error.Raise(&H8004001F, Nothing, Nothing, Nothing)
                Return 0
            Catch ex As ApplicationException
                Root.Error.Raise(&H8004001F, Nothing, Nothing, Nothing)
                Return 0
            Finally
                dataT = Nothing
            End Try
            Dim dataSize As Integer = 0
            If lStripLengths.Length > 0 Then
                For nI As Integer = 0 To lStripLengths.GetUpperBound(0)
                    ' Samples of up to 16 bits add their width and wider ones add 8: {8,8,8} gives
                    ' 24, and {32,32,32} also gives 24.
                    If lStripLengths(nI) <= 16 Then
                        dataSize += lStripLengths(nI)
                    Else
                        dataSize += 8I
                    End If
                Next
            End If
            SampleCount = lStripLengths.Length
            Return dataSize
        End Function

        ''' <summary>
        ''' Bytes of a row of PixelWidth pixels of SampleBits bits, rounded up to whole bytes; e.g.
        ''' 10 pixels at 1 bit give 2. 15 counts as 16, and unlisted widths give 0.
        ''' </summary>
        Private Function SampleRowSize(ByVal PixelWidth As Integer, ByVal SampleBits As Integer) As Integer
            Select Case SampleBits
                Case 1 : Return (PixelWidth + 7I) >> 3I
                Case 2 : Return (PixelWidth + 3I) >> 2I
                Case 4 : Return (PixelWidth + 1I) >> 1I
                Case 8 : Return PixelWidth
                Case 16, 15 : Return PixelWidth << 1I
                Case 24 : Return PixelWidth * 3I
                Case 32 : Return PixelWidth << 2I
                Case 64 : Return PixelWidth << 3I
                Case 48 : Return PixelWidth * 6I
                Case Else : Return 0
            End Select
        End Function

        Private Function ScanlineSize(ByVal PixelWidth As Integer, ByVal SampleBits As Integer) As Integer
            ' Shifts bind weaker than +, so this rounds the row size up to a multiple of 4: 10
            ' pixels at 24 bits give 30, then 32.
            Return Me.SampleRowSize(PixelWidth, SampleBits) + 3I >> 2I << 2I
        End Function

        ''' <summary>
        ''' Returns the colour table associated with the indexed bitmap image.
        ''' </summary>
        ''' <returns>Array of Colour values.</returns>
        Public Function ColorMap() As Color()
            ' ColorMap holds all red values, then all green, then all blue, 16 bits each, and the
            ' high byte of each becomes the 8-bit channel. With 768 values, colour i reads red i,
            ' green i+256 and blue i+512.
            Dim t = Me.Tag(ExifTag.ColorMap)
            If t Is Nothing Then Return Nothing
            Dim lColors As Color()
            Dim lColorInfo As UInt16() = DirectCast(t.Value, UInt16())
            ' A value count that is not a multiple of 3 drops the remainder; fewer than three
            ' values give an empty array.
            ReDim lColors(lColorInfo.Length \ 3I - 1I)
            Dim nH As Int32
            Dim nLen As Integer = lColorInfo.Length \ 3I
            nH = nLen << 1I
            Try
                Try
                    For i As Integer = 0I To nLen - 1I
                        lColors(i) = Color.FromArgb(255, _
                                                    CInt(lColorInfo(i) >> 8I), _
                                                    CInt(lColorInfo(i + nLen) >> 8I), _
                                                    CInt(lColorInfo(i + nH) >> 8I))
                    Next
                    Return lColors
                Catch ex As IndexOutOfRangeException
                    Return Nothing
                End Try
            Finally
                lColorInfo = Nothing
            End Try
        End Function

    End Class

End Namespace
