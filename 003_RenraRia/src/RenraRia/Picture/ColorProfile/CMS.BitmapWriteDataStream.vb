Imports System.IO

Namespace RenraRia.Picture.ColorProfile
    Partial Public Class CMS

        Partial Public Class CMSBitmapData
            Implements IDisposable, ICloneable

            ''' <summary>
            ''' Row layout of _PixelArray: BMP rows are padded to a multiple of 4 bytes, TIFF rows are not.
            ''' </summary>
            Public Enum StrideType
                BMP = 0
                TIFF = 1
            End Enum

            ''' <summary>
            ''' Method of ScaledClientDataEx; any other value scales by nearest neighbour.
            ''' </summary>
            Public Enum ScaleType
                NearestNeighbor = 0
                Bilinear = 1
                Bicubic = 2
            End Enum

            ''' <summary>
            ''' Brings CMYK_8 data into the CMYK layout that <see cref="TiffStreamHeader"/> writes (CMYK_8_REV).
            ''' </summary>
            Private Sub AdvancedNativeBitmapData()
                If _Pixelformat = CMSEnum.LCMSPixelFormat.CMYK_8 Then ConvertToPixelFormat(CMSEnum.LCMSPixelFormat.CMYK_8_REV)
            End Sub

            ''' <summary>
            ''' Reads the bitmap data as an uncompressed TIFF file: the header that
            ''' <see cref="TiffStreamHeader"/> builds, then one strip per row at its LineOffsets.
            ''' </summary>
            Public Class BitmapWriteDataStream
                Inherits Stream

                ''' <summary>
                ''' Held by reference: Read copies from this object's current _PixelArray on every
                ''' call, so the row sizes fixed in the constructor must still match that array when
                ''' reading.
                ''' </summary>
                Protected _BitmapData As CMSBitmapData
                Protected _HeaderData As Byte()
                ''' <summary>
                ''' _LineSize is the pixel bytes in one row; _PaddedLineSize is that count rounded
                ''' up to even, the length of each row in the stream.
                ''' </summary>
                Protected _LineSize As Integer
                Protected _PaddedLineSize As Integer
                ''' <summary>
                ''' Offset into the virtual file. Seek and the Position setter accept any value
                ''' without a range check.
                ''' </summary>
                Protected _Position As Long = 0

                Public Sub New(ByVal bitmapData As CMSBitmapData)
                    _BitmapData = bitmapData
                    ' The header may first convert the pixels (BGR to RGB), so the row sizes are read after it.
                    _HeaderData = New TiffStreamHeader(bitmapData).Data
                    ' Whole bytes per pixel times width: 24 bits per pixel and width 3 give 9.
                    _LineSize = bitmapData._Width * (bitmapData._BitsPerPixel >> 3)
                    ' Adding one, then shifting right and back left, rounds up to an even count: 9
                    ' becomes 10 and 12 stays 12.
                    _PaddedLineSize = (_LineSize + 1) >> 1 << 1
                End Sub

                Public Overrides ReadOnly Property CanRead As Boolean
                    Get
                        Return True
                    End Get
                End Property

                Public Overrides ReadOnly Property CanSeek As Boolean
                    Get
                        Return True
                    End Get
                End Property

                Public Overrides ReadOnly Property CanWrite As Boolean
                    Get
                        Return False
                    End Get
                End Property

                Public Overrides ReadOnly Property Length As Long
                    Get
                        ' The header plus one padded row per image row. CLng makes the product a
                        ' Long, so large images do not overflow Integer.
                        Return _HeaderData.Length + CLng(_PaddedLineSize) * _BitmapData._Height
                    End Get
                End Property

                Public Overrides Property Position As Long
                    Get
                        Return _Position
                    End Get
                    Set(ByVal value As Long)
                        ' A position at or past Length makes Read return 0.
                        _Position = value
                    End Set
                End Property

                ''' <summary>
                ''' Nothing is buffered, so there is nothing to flush.
                ''' </summary>
                Public Overrides Sub Flush()
                End Sub

                ''' <summary>
                ''' One call can cross from the header into the pixel rows. Each pass copies from
                ''' whichever part holds _Position, stopping at the end of the header or of the
                ''' current row, then advances.
                ''' </summary>
                Public Overrides Function Read(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer
                    Dim Done As Integer = 0
                    ' Taken once per call. The loop stops when count is used up or the end is
                    ' reached, so a read at the end returns 0.
                    Dim Total As Long = Length
                    While count > 0 AndAlso _Position < Total
                        Dim Part As Integer
                        If _Position < _HeaderData.Length Then
                            ' Capped at the header bytes that remain, so the next pass starts on
                            ' the first row.
                            Part = CInt(Math.Min(count, _HeaderData.Length - _Position))
                            Array.Copy(_HeaderData, CInt(_Position), buffer, offset, Part)
                        Else
                            Dim Rel As Long = _Position - _HeaderData.Length
                            ' The offset past the header splits into a row and a byte within that
                            ' row, using the padded row length. With line size 9 and padded size
                            ' 10, offset 25 past the header is row 2, byte 5.
                            Dim Row As Integer = CInt(Rel \ _PaddedLineSize)
                            Dim Col As Integer = CInt(Rel Mod _PaddedLineSize)
                            Part = Math.Min(count, _PaddedLineSize - Col)
                            ' The bytes of this part that hold real pixel data; the rest is
                            ' padding. At byte 9 of a 9-byte row, Pixels is 0 and Part is 1.
                            Dim Pixels As Integer = Math.Max(0, Math.Min(Part, _LineSize - Col))
                            ' The source steps by _Stride, the in-memory row length, which can be
                            ' longer than the row written to the stream.
                            If Pixels > 0 Then Array.Copy(_BitmapData._PixelArray, Row * _BitmapData._Stride + Col, buffer, offset, Pixels)
                            ' Padding bytes are written as zeros.
                            If Part > Pixels Then Array.Clear(buffer, offset + Pixels, Part - Pixels)
                        End If
                        _Position += Part
                        offset += Part
                        count -= Part
                        Done += Part
                    End While
                    Return Done
                End Function

                Public Overrides Function Seek(ByVal offset As Long, ByVal origin As SeekOrigin) As Long
                    Select Case origin
                        Case SeekOrigin.Begin : _Position = offset
                        Case SeekOrigin.Current : _Position += offset
                        Case SeekOrigin.End : _Position = Length + offset
                    End Select
                    Return _Position
                End Function

                ''' <summary>
                ''' The stream only reads, so its length is fixed by the header and the image size.
                ''' </summary>
                Public Overrides Sub SetLength(ByVal value As Long)
                    Throw New NotSupportedException()
                End Sub

                Public Overrides Sub Write(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer)
                    Throw New NotSupportedException()
                End Sub

            End Class

            Partial Public Class BitmapReadDataStream
                Inherits Stream

                ''' <summary>
                ''' Which parts of the TIFF data written so far have been taken over (_ProcessProgress).
                ''' </summary>
                <Flags>
                Protected Enum ProcessData As Integer
                    ''' <summary>
                    ''' Each member is a separate bit, so several can be combined in one value.
                    ''' </summary>
                    None = 0
                    ByteOrder = 1
                    IFD0Delta = 2
                    IFDCount = 4
                    ImageType = 8
                    Width = 16
                    Height = 32
                    PhotometricInterpretation = 64
                    StripOffsets = 128
                    SamplesPerPixel = 256
                    RowsPerStrip = 512
                    StripByteCounts = 1024
                    XResolution = 2048
                    YResolution = 4096
                    PlanarConfiguration = 8192
                    ResolutionUnit = 16384
                    DateTime = 32768
                    BitsPerPixel = 65536
                    PixelData = 131072
                End Enum

            End Class

        End Class

    End Class
End Namespace
