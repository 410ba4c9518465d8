' Encodes a System.Drawing image or a WPF BitmapSource as a baseline sequential JPEG with
' unsubsampled YCbCr. It can write a complete stream to a BinaryWriter, or put header markers and
' scan data into a JPEG container object. The shared constructor builds the standard quantization
' and Huffman tables, fixed-point colour conversion tables, and lookup tables for coefficient
' categories and bit patterns. The EncodeImage overloads turn a quality or scale into those tables
' and pass the image to JPEGCodingData, which converts each 8x8 block, transforms and quantizes
' it, and Huffman-codes it through a bit buffer it owns. Writer streams the header segments, while
' Marker builds the same segments as container markers. Both read the per-encode quantization
' tables, so those must be set before either runs.
Imports System.IO
Imports System.Windows.Media.Imaging

Namespace RenraRia.Picture.Encoding

    ''' <summary>
    ''' Every table here is shared and built once by the shared constructor; only the
    ''' quality-dependent quantization tables are built per encode, inside a JPEGCodingData
    ''' instance.
    ''' </summary>
    Public Class JPEGEncoder
        Inherits Encoder

#Region "JPEG Encode Huffman Tables & Constants"

        ''' <summary>
        ''' Quantization tables are held in natural row-major order. Each NRCodes array has 17
        ''' entries: index 0 is unused and index k (1..16) counts the codes of length k bits. The
        ''' matching Values array lists the symbols in code order.
        ''' </summary>
        Private Shared Category(), Standard_Luminance_Quantization_Table(), Standard_Chromiance_Quantization_Table(), Standard_DC_Luminance_NRCodes(),
                   Standard_DC_Luminance_Values(), Standard_DC_Chromiance_NRCodes(), Standard_DC_Chromiance_Values(), Standard_AC_Luminance_NRCodes(),
                   Standard_AC_Luminance_Values(), Standard_AC_Chromiance_NRCodes(), Standard_AC_Chromiance_Values(), ZigZag() As Byte
        ''' <summary>
        ''' Indexed by 32767 + value for values -32767..32767, giving the extra bits written after a
        ''' Huffman symbol, just as Category gives their count.
        ''' </summary>
        Private Shared BitCode() As BitString

        ''' <summary>
        ''' Fixed-point colour conversion: each entry is coefficient * 65536 * channel value, so the
        ''' sum of three entries shifted right by 16 gives one component.
        ''' </summary>
        Private Shared Y_Red_Table(), Y_Green_Table(), Y_Blue_Table(), Cb_Red_Table(), Cb_Green_Table(), Cb_Blue_Table(), Cr_Red_Table(), Cr_Green_Table(), Cr_Blue_Table() As Integer
        ''' <summary>
        ''' Indexed directly by Huffman symbol: DC tables by category 0..11, AC tables by (run
        ''' &lt;&lt; 4) + category. The Cb tables also code Cr blocks, matching the single chroma
        ''' table id declared in SOF0 and SOS.
        ''' </summary>
        Private Shared Y_DC_Huffman_Table(), Y_AC_Huffman_Table(), Cb_DC_Huffman_Table(), Cb_AC_Huffman_Table() As BitString

        Shared Sub New()
            ' Init the CategoryNumber tables
            Category = CreateCategoryNumberTable()
            ' Category and BitCode do not depend on quality, so they are built once here and must
            ' exist before any data unit is coded.
            BitCode = CreateBitCodeTable()

            ' Have to configure the following tables to what they are in the JPEG standard.
            Standard_Luminance_Quantization_Table = New Byte() {16, 11, 10, 16, 24, 40, 51, 61, 12, 12, 14, 19, 26, 58, 60,
                                                                55, 14, 13, 16, 24, 40, 57, 69, 56, 14, 17, 22, 29, 51, 87,
                                                                80, 62, 18, 22, 37, 56, 68, 109, 103, 77, 24, 35, 55, 64, 81,
                                                                104, 113, 92, 49, 64, 78, 87, 103, 121, 120, 101, 72, 92, 95,
                                                                98, 112, 100, 103, 99}

            Standard_Chromiance_Quantization_Table = New Byte() {17, 18, 24, 47, 99, 99, 99, 99, 18, 21, 26, 66, 99, 99, 99, 99,
                                                                 24, 26, 56, 99, 99, 99, 99, 99, 47, 66, 99, 99, 99, 99, 99, 99,
                                                                 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99,
                                                                 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99, 99}

            ' After the unused leading 0, the counts sum to 12, one code for each DC category
            ' 0..11.
            Standard_DC_Luminance_NRCodes = New Byte() {0, 0, 1, 5, 1, 1, 1, 1, 1, 1, 0, 0, 0, 0, 0, 0, 0}
            Standard_DC_Luminance_Values = New Byte() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11}

            Standard_DC_Chromiance_NRCodes = New Byte() {0, 0, 3, 1, 1, 1, 1, 1, 1, 1, 1, 1, 0, 0, 0, 0, 0}
            Standard_DC_Chromiance_Values = New Byte() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11}

            ' The AC counts sum to 162, the length of the values array; the DHT lengths 418 and
            ' 416 used below depend on these array sizes.
            Standard_AC_Luminance_NRCodes = New Byte() {0, 0, 2, 1, 3, 3, 2, 4, 3, 5, 5, 4, 4, 0, 0, 1, 125}
            Standard_AC_Luminance_Values = New Byte() {1, 2, 3, 0, 4, 17, 5, 18, 33, 49, 65, 6, 19, 81, 97, 7, 34, 113, 20, 50,
                                                       129, 145, 161, 8, 35, 66, 177, 193, 21, 82, 209, 240, 36, 51, 98, 114,
                                                       130, 9, 10, 22, 23, 24, 25, 26, 37, 38, 39, 40, 41, 42, 52, 53, 54,
                                                       55, 56, 57, 58, 67, 68, 69, 70, 71, 72, 73, 74, 83, 84, 85, 86, 87,
                                                       88, 89, 90, 99, 100, 101, 102, 103, 104, 105, 106, 115, 116, 117,
                                                       118, 119, 120, 121, 122, 131, 132, 133, 134, 135, 136, 137, 138,
                                                       146, 147, 148, 149, 150, 151, 152, 153, 154, 162, 163, 164, 165,
                                                       166, 167, 168, 169, 170, 178, 179, 180, 181, 182, 183, 184, 185,
                                                       186, 194, 195, 196, 197, 198, 199, 200, 201, 202, 210, 211, 212,
                                                       213, 214, 215, 216, 217, 218, 225, 226, 227, 228, 229, 230, 231,
                                                       232, 233, 234, 241, 242, 243, 244, 245, 246, 247, 248, 249, 250}

            Standard_AC_Chromiance_NRCodes = New Byte() {0, 0, 2, 1, 2, 4, 4, 3, 4, 7, 5, 4, 4, 0, 1, 2, 119}
            Standard_AC_Chromiance_Values = New Byte() {0, 1, 2, 3, 17, 4, 5, 33, 49, 6, 18, 65, 81, 7, 97, 113, 19, 34, 50, 129,
                                                         8, 20, 66, 145, 161, 177, 193, 9, 35, 51, 82, 240, 21, 98, 114, 209,
                                                         10, 22, 36, 52, 225, 37, 241, 23, 24, 25, 26, 38, 39, 40, 41, 42, 53,
                                                         54, 55, 56, 57, 58, 67, 68, 69, 70, 71, 72, 73, 74, 83, 84, 85, 86,
                                                         87, 88, 89, 90, 99, 100, 101, 102, 103, 104, 105, 106, 115, 116, 117,
                                                         118, 119, 120, 121, 122, 130, 131, 132, 133, 134, 135, 136, 137,
                                                         138, 146, 147, 148, 149, 150, 151, 152, 153, 154, 162, 163, 164,
                                                         165, 166, 167, 168, 169, 170, 178, 179, 180, 181, 182, 183, 184,
                                                         185, 186, 194, 195, 196, 197, 198, 199, 200, 201, 202, 210, 211,
                                                         212, 213, 214, 215, 216, 217, 218, 226, 227, 228, 229, 230, 231,
                                                         232, 233, 234, 242, 243, 244, 245, 246, 247, 248, 249, 250}

            ' ZigZag(n) is the zigzag sequence position of natural index n (row * 8 + column). For
            ' example, ZigZag(8) = 2 because row 1, column 0 is the third coefficient in zigzag
            ' order. The quantization tables and the FDCT output both use it to go from natural to
            ' zigzag order.
            ZigZag = New Byte() {0, 1, 5, 6, 14, 15, 27, 28, 2, 4, 7, 13, 16, 26, 29, 42, 3, 8, 12, 17, 25, 30, 41, 43, 9, 11,
                                 18, 24, 31, 40, 44, 53, 10, 19, 23, 32, 39, 45, 52, 54, 20, 22, 33, 38, 46, 51, 55, 60, 21,
                                 34, 37, 47, 50, 56, 59, 61, 35, 36, 48, 49, 57, 58, 62, 63}

            ' We need to create the following tables that are used to return the YUV values
            Y_Red_Table = CreateYTable(19595.764)   ' 0.299 * 65536
            Y_Green_Table = CreateYTable(38470.132) ' 0.587 * 65536
            Y_Blue_Table = CreateYTable(7471.604)   ' 0.114 * 65536
            ' The chroma tables carry no +128 offset, so Cb and Cr come out centred on zero, while
            ' Load_YCbCr subtracts 128 from Y to centre it.
            Cb_Red_Table = CreateYTable(-11058.04464)  ' -0.168736 * 65536
            Cb_Green_Table = CreateYTable(-21708.95536) ' -0.331264 * 65536
            Cb_Blue_Table = CreateYTable(32768) ' 0.5 * 65536
            Cr_Red_Table = CreateYTable(32768) ' 0.5 * 65536
            Cr_Green_Table = CreateYTable(-27438.76784) ' -0.418688 * 65536
            Cr_Blue_Table = CreateYTable(-5328.23216) ' -0.081216 * 65536

            'Generate the tables necessary for this JPEG encoder to run
            Y_DC_Huffman_Table = CreateHuffmanTable(Standard_DC_Luminance_NRCodes, Standard_DC_Luminance_Values, 11)
            ' The third argument is the highest symbol, so the DC tables get 12 entries and the AC
            ' tables 256; symbols absent from the values list keep a default BitString.
            Y_AC_Huffman_Table = CreateHuffmanTable(Standard_AC_Luminance_NRCodes, Standard_AC_Luminance_Values, 255)

            Cb_DC_Huffman_Table = CreateHuffmanTable(Standard_DC_Chromiance_NRCodes, Standard_DC_Chromiance_Values, 11)
            Cb_AC_Huffman_Table = CreateHuffmanTable(Standard_AC_Chromiance_NRCodes, Standard_AC_Chromiance_Values, 255)
        End Sub

#End Region

        ''' <summary>
        ''' This overload and the matching BitmapSource one pass Scale straight through as the
        ''' percentage scale of the standard tables, where 100 keeps them unchanged. The overloads
        ''' taking Quality before the writer treat it as a 1..100 quality.
        ''' </summary>
        Public Shared Sub EncodeImage(ByVal Image As Drawing.Image, ByVal Writer As BinaryWriter, ByVal Scale As Single, Optional ByVal IsThumbnail As Boolean = False)
            Using JPEGData As New JPEGCodingData(Image)
                JPEGData.Encode(Scale, Writer, IsThumbnail)
            End Using
        End Sub

        Public Shared Sub EncodeImage(ByVal Image As Drawing.Image, ByVal Quality As Single, ByVal Writer As BinaryWriter, Optional ByVal IsThumbnail As Boolean = False)
            Using JPEGData As New JPEGCodingData(Image)
                JPEGData.Encode(GetRealQuality(Quality), Writer, IsThumbnail)
            End Using
        End Sub

        ''' <summary>
        ''' Returns False only when Image is Nothing; otherwise returns what JPEGCodingData.Encode
        ''' reports.
        ''' </summary>
        Public Shared Function EncodeImage(ByVal Image As Drawing.Image, ByVal Quality As Integer, ByVal Container As JPEG, Optional ByVal IsThumbnail As Boolean = False) As Boolean
            If Image Is Nothing Then Return False
            Using JPEGData As New JPEGCodingData(Image)
                Return JPEGData.Encode(GetRealQuality(Quality), Container, IsThumbnail)
            End Using
        End Function

        Public Shared Sub EncodeImage(ByVal Image As BitmapSource, ByVal Writer As BinaryWriter, ByVal Scale As Single, Optional ByVal IsThumbnail As Boolean = False)
            Using JPEGData As New JPEGCodingData(Image)
                JPEGData.Encode(Scale, Writer, IsThumbnail)
            End Using
        End Sub

        Public Shared Sub EncodeImage(ByVal Image As BitmapSource, ByVal Quality As Single, ByVal Writer As BinaryWriter, Optional ByVal IsThumbnail As Boolean = False)
            Using JPEGData As New JPEGCodingData(Image)
                JPEGData.Encode(GetRealQuality(Quality), Writer, IsThumbnail)
            End Using
        End Sub

        Public Shared Function EncodeImage(ByVal Image As BitmapSource, ByVal Quality As Integer, ByVal Container As JPEG, Optional ByVal IsThumbnail As Boolean = False) As Boolean
            If Image Is Nothing Then Return False
            Using JPEGData As New JPEGCodingData(Image)
                Return JPEGData.Encode(GetRealQuality(Quality), Container, IsThumbnail)
            End Using
        End Function

        ''' <summary>
        ''' Maps quality onto the percentage scale used by CreateQuantizationTable. Values at or
        ''' below 0 become 1 and values above 100 become 100. Below 50 the scale is 5000 / Quality,
        ''' otherwise 200 - 2 * Quality. Examples: 25 gives 200 (tables doubled), 50 gives 100
        ''' (unchanged), 75 gives 50, and 100 gives 0.
        ''' </summary>
        Private Shared Function GetRealQuality(ByVal Quality As Single) As Single
            If Quality <= 0 Then Quality = 1
            If Quality > 100 Then Quality = 100
            If Quality < 50 Then
                Quality = 5000 / Quality
            Else
                Quality = 200 - (Quality * 2)
            End If
            Return Quality
        End Function

        ''' <summary>
        ''' Builds canonical Huffman codes: within each length the codes count up, and the next
        ''' length starts from the doubled value. Example with the DC luminance counts: length 2
        ''' holds symbol 0 as 00. The counter 1 is doubled to 2, so length 3 gives symbols 1..5 the
        ''' codes 010..110. Then 7 is doubled to 14, giving symbol 6 the code 1110. The result is
        ''' indexed by symbol, not by code.
        ''' </summary>
        Private Shared Function CreateHuffmanTable(ByVal huffnrcodes() As Byte, ByVal huffvalues() As Byte, ByVal HufffValuesLen As Integer) As BitString()
            Dim HuffT(HufffValuesLen) As BitString
            Dim Tmp, Codevalue, Pos_In_Table As Integer
            Codevalue = 0 : Pos_In_Table = 0
            For k As Byte = 1 To 16
                For j As Integer = 1 To huffnrcodes(k)
                    Tmp = huffvalues(Pos_In_Table)
                    HuffT(Tmp).length = k
                    HuffT(Tmp).value = CUShort(Codevalue)
                    Pos_In_Table += 1 : Codevalue += 1
                Next
                Codevalue <<= 1
            Next
            Return HuffT
        End Function

        ''' <summary>
        ''' Entry 32767 + v holds the number of bits in |v| for v from -32767 to 32767, with v = 0
        ''' left at 0. Each pass fills the range nrlower..nrupper-1 and its negative; for example
        ''' 4..7 and -7..-4 get 3, so 5 and -5 both have category 3.
        ''' </summary>
        Private Shared Function CreateCategoryNumberTable() As Byte()
            Dim nrlower As Integer = 1, nrupper As Integer = 2
            Dim cat(65534) As Byte
            For nr As Byte = 1 To 15
                For pos As Integer = nrlower To nrupper - 1 : cat(32767 + pos) = nr : Next
                For pos As Integer = -(nrupper - 1) To -nrlower : cat(32767 + pos) = nr : Next
                nrlower <<= 1 : nrupper <<= 1
            Next
            Return cat
        End Function

        ''' <summary>
        ''' Entry 32767 + v holds the extra bits for v: the value itself when positive, and nrupper
        ''' - 1 + v when negative, which is the ones' complement of |v| in category bits. Example:
        ''' -5 is category 3 with nrupper 8, so 7 - 5 = 2, bits 010, the complement of 101.
        ''' </summary>
        Private Shared Function CreateBitCodeTable() As BitString()
            Dim nrlower As Integer = 1, nrupper As Integer = 2
            Dim cat(65534) As BitString
            Dim pos As Integer
            For nr As Byte = 1 To 15
                For pos = nrlower To nrupper - 1 : cat(32767 + pos).length = nr : cat(32767 + pos).value = CUShort(pos) : Next
                For pos = -(nrupper - 1) To -nrlower : cat(32767 + pos).length = nr : cat(32767 + pos).value = CUShort(nrupper - 1 + pos) : Next
                nrlower <<= 1 : nrupper <<= 1
            Next
            Return cat
        End Function

        ''' <summary>
        ''' Entry i is Truncate(val * i), so negative products truncate toward zero. Example: for
        ''' the Y red table, i = 255 gives Truncate(4996919.82) = 4996919.
        ''' </summary>
        Private Shared Function CreateYTable(ByVal val As Double) As Integer()
            Dim tmp(255) As Integer
            For i As Integer = 0 To 255 : tmp(i) = CInt(Math.Truncate(val * i)) : Next
            Return tmp
        End Function

        ''' <summary>
        ''' Reads sf in natural order but stores each scaled entry at res(ZigZag(p)), so the result
        ''' is in zigzag order, the order a DQT segment carries.
        ''' </summary>
        Private Shared Function CreateQuantizationTable(ByVal sf() As Byte, ByVal Scale As Single) As Byte()
            Dim res(63) As Byte : Dim ts As Integer
            Dim p As Byte = 0
            Do
                ' Scales the entry by Scale percent, rounding half up, then clamps to 1..255. A
                ' baseline DQT holds 8-bit values, and the FDCT tables divide by each entry.
                ' Example: 16 at Scale=50 gives (800+50)\100 = 8; at Scale=0 every entry becomes 1.
                ts = CInt(Math.Truncate(sf(p) * Scale + 50.0F)) \ 100
                If ts > 0 AndAlso ts < 256 Then
                    res(CInt(ZigZag(p))) = CByte(ts)
                Else
                    If ts <= 0 Then
                        res(CInt(ZigZag(p))) = CByte(1)
                    Else
                        res(CInt(ZigZag(p))) = CByte(255)
                    End If
                End If
                p += CByte(1)
            Loop While p < 64
            Return res
        End Function

        ''' <summary>
        ''' Per-encode state: the image held through the base WPBitmapData, the current block's
        ''' three component arrays, the quantization tables for one quality, and the Huffman bit
        ''' buffer. All of it is reused from block to block, so two Encode calls running at once on
        ''' one instance would interleave it.
        ''' </summary>
        Public Class JPEGCodingData
            Inherits WPBitmapData

#Region "Properties"

            ''' <summary>
            ''' One 8x8 block per component in natural row-major order, overwritten by Load_YCbCr
            ''' for every block.
            ''' </summary>
            Public Y_Data(63), Cb_Data(63), Cr_Data(63) As SByte
            ''' <summary>
            ''' Byte quantization tables in zigzag order, as written to DQT, set by
            ''' Set_Standard_Quantization_Tables.
            ''' </summary>
            Public Y_Table(63), CbCr_Table(63) As Byte
            ''' <summary>
            ''' Reciprocal divisors in natural order, derived from Y_Table and CbCr_Table and
            ''' multiplied into the FDCT output.
            ''' </summary>
            Public FDCT_Y_Quantization_Table(63), FDCT_CbCr_Quantization_Table(63) As Single
            ''' <summary>
            ''' Bit buffer for the entropy-coded scan: HuffByteNew gathers bits from bit 7 downward
            ''' and HuffBytePos is the next free bit. Flush_Huffman_Bits leaves them at 7 and 0, so
            ''' a later Encode starts on a fresh byte.
            ''' </summary>
            Public HuffBytePos As Integer = 7, HuffByteNew As Integer = 0

#End Region

#Region "Constructors"

            Public Sub New()
            End Sub

            ''' <summary>
            ''' A Bitmap is used as given; any other Image is copied into a new Bitmap, so the base
            ''' class gets a Bitmap either way.
            ''' </summary>
            Public Sub New(ByVal Image As Drawing.Image)
                Dim tmpBitmap As Drawing.Bitmap : tmpBitmap = TryCast(Image, Drawing.Bitmap)
                If tmpBitmap IsNot Nothing Then
                    Me.Bitmap = CType(Image, Drawing.Bitmap)
                Else
                    Me.Bitmap = New Drawing.Bitmap(Image)
                End If
            End Sub

            Public Sub New(ByVal Image As BitmapSource)
                Me.BitmapSource = Image
            End Sub

#End Region

#Region "Private Functions"

            ''' <summary>
            ''' Scaled float forward DCT in the Arai-Agui-Nakajima form. A row pass and then a
            ''' column pass work in place on a float copy of the block. The per-coefficient output
            ''' scale factors of that form stay in the result and are cancelled by the table passed
            ''' as Y_Table, which is either FDCT quantization table despite the parameter name.
            ''' </summary>
            Private Shared Function FDCT(ByVal Y_Data() As SByte, ByVal Y_Table() As Single) As Short()
                Dim tmp(63), t1, t2, t3, t4, t5, t6, t7, t8, t10, t11, t12, t13, z11, z13, s1, s2, s3, s4 As Single
                Dim row, k, i, pos As Integer
                For pos = 0 To 63 : tmp(pos) = CSng(Y_Data(pos)) : Next
                row = 0 : k = 0
                ' Perform the 1D FDCT on each row
                Do
                    ' Butterflies pair element n with element 7 - n of the same row: the sums feed
                    ' the even coefficients 0, 2, 4 and 6, and the differences feed the odd ones.
                    t1 = tmp(0 + row) + tmp(7 + row) : t4 = tmp(0 + row) - tmp(7 + row)
                    t2 = tmp(1 + row) + tmp(6 + row) : t3 = tmp(1 + row) - tmp(6 + row)
                    t5 = tmp(2 + row) + tmp(5 + row) : t6 = tmp(2 + row) - tmp(5 + row)
                    t7 = tmp(3 + row) + tmp(4 + row) : t8 = tmp(3 + row) - tmp(4 + row)

                    s1 = t1 + t7 : s3 = t1 - t7
                    s2 = t2 + t5 : s4 = t2 - t5
                    tmp(0 + row) = s1 + s2 : tmp(4 + row) = s1 - s2

                    ' Even part: 0.70710677 is cos(pi/4), and coefficients 0 and 4 need no
                    ' multiply.
                    t10 = CSng((s4 + s3) * 0.70710677F)
                    tmp(2 + row) = s3 + t10 : tmp(6 + row) = s3 - t10

                    s2 = t8 + t6 : s4 = t6 + t3 : s3 = t3 + t4
                    ' Odd-part rotation: 0.38268343 is cos(3pi/8), 0.5411961 is cos(pi/8) -
                    ' cos(3pi/8), and 1.306563 is cos(pi/8) + cos(3pi/8).
                    s1 = CSng((s2 - s3) * 0.38268343F)

                    t11 = CSng(0.5411961F * s2 + s1) : t13 = CSng(1.306563F * s3 + s1)
                    t12 = CSng(s4 * 0.70710677F)

                    z11 = t4 + t12 : z13 = t4 - t12

                    tmp(5 + row) = z13 + t11 : tmp(3 + row) = z13 - t11
                    tmp(1 + row) = z11 + t13 : tmp(7 + row) = z11 - t13
                    ' row advances by 8, so the eight passes cover the eight rows.
                    row += 8
                    k += 1
                Loop While k < 8

                k = 0 : row = 0
                ' Perform the 1D FDCT on each col
                Do
                    ' The same butterflies run down a column: offsets 0..56 in steps of 8 pick the
                    ' column's elements, and row here is the column index 0..7.
                    t1 = tmp(0 + row) + tmp(56 + row) : t4 = tmp(0 + row) - tmp(56 + row)
                    t2 = tmp(8 + row) + tmp(48 + row) : t3 = tmp(8 + row) - tmp(48 + row)
                    t5 = tmp(16 + row) + tmp(40 + row) : t6 = tmp(16 + row) - tmp(40 + row)
                    t7 = tmp(24 + row) + tmp(32 + row) : t8 = tmp(24 + row) - tmp(32 + row)

                    s1 = t1 + t7 : s3 = t1 - t7
                    s2 = t2 + t5 : s4 = t2 - t5
                    tmp(0 + row) = s1 + s2 : tmp(32 + row) = s1 - s2

                    t10 = CSng((s4 + s3) * 0.70710677F)

                    tmp(16 + row) = s3 + t10 : tmp(48 + row) = s3 - t10

                    s2 = t8 + t6 : s4 = t6 + t3 : s3 = t3 + t4
                    s1 = CSng((s2 - s3) * 0.38268343F)

                    t11 = CSng(0.5411961F * s2 + s1) : t13 = 1.306563F * s3 + s1
                    t12 = CSng(s4 * 0.70710677F)

                    z11 = t4 + t12 : z13 = t4 - t12

                    tmp(40 + row) = z13 + t11 : tmp(24 + row) = z13 - t11
                    tmp(8 + row) = z11 + t13 : tmp(56 + row) = z11 - t13

                    k += 1 : row += 1
                Loop While k < 8

                Dim RetVal(63) As Short
                For i = 0 To 63
                    ' Quantizes and rounds half up. Adding 16384.5 makes any coefficient above
                    ' -16384.5 positive, so Truncate acts as floor. For example, -2.3 gives 16382
                    ' - 16384 = -2 and 2.5 gives 3. Each result is stored at its zigzag position
                    ' for Huffman coding.
                    RetVal(ZigZag(i)) = CShort(Math.Truncate(tmp(i) * Y_Table(i) + 16384.5)) - 16384S
                Next i
                Return RetVal
            End Function

            ''' <summary>
            ''' Entropy-codes one block whose coefficients are in zigzag order: the DC coefficient
            ''' as a difference from the previous block of the same component, then the ACs as
            ''' run/size symbols. PrevDC is ByRef so each component keeps its own predictor across
            ''' the scan, and the caller must pass the same variable for every block of one
            ''' component.
            ''' </summary>
            Private Sub Write_Huffman_Data_Unit(ByVal UnitData() As Short, ByRef PrevDC As Short, ByVal DC_Huff_Table() As BitString, ByVal AC_Huff_Table() As BitString, ByVal Sw As BinaryWriter)
                Dim i, k As Integer
                Dim Star_Pos, LastNonZeroPos As Integer
                Dim EOB, M16zeros As BitString
                Dim Diff As Short = UnitData(0) - PrevDC : PrevDC = UnitData(0)
                ' A zero difference is category 0: it is coded with the Huffman code alone and no
                ' extra bits.
                If Diff = 0 Then
                    Write_Single_Huffman_Bit(DC_Huff_Table(0), Sw)
                Else
                    ' Example: Diff = -5 is category 3, so the DC code for symbol 3 is followed by
                    ' the three bits 010 from BitCode.
                    Write_Single_Huffman_Bit(DC_Huff_Table(CInt(Category(32767 + Diff))), Sw)
                    Write_Single_Huffman_Bit(BitCode(32767 + Diff), Sw)
                End If
                'Encode ACs
                EOB = AC_Huff_Table(&H0)
                M16zeros = AC_Huff_Table(&HF0)

                ' Finds the last nonzero AC so the trailing zeros can be replaced by one EOB; i
                ' stops at 0 when every AC is zero, and the loop below is then skipped.
                i = 63

                While UnitData(i) = 0 AndAlso i > 0
                    i -= 1
                End While
                k = 1
                While k <= i
                    Star_Pos = k
                    While UnitData(k) = 0 AndAlso k <= i : k += 1 : End While
                    ' Holds the number of zeros before UnitData(k), which is nonzero because k
                    ' cannot pass i, the last nonzero position.
                    LastNonZeroPos = k - Star_Pos
                    ' A run of 16 or more emits one ZRL symbol (0xF0) per 16 zeros and keeps the
                    ' remainder. Example: 20 zeros before a 3 give one ZRL, then symbol 0x42 (run
                    ' 4, category 2) followed by the bits 11.
                    If LastNonZeroPos >= 16 Then
                        For j As Integer = 1 To LastNonZeroPos >> 4 : Write_Single_Huffman_Bit(M16zeros, Sw) : Next
                        LastNonZeroPos = LastNonZeroPos And &HF
                    End If
                    Write_Single_Huffman_Bit(AC_Huff_Table((LastNonZeroPos << 4) + CInt(Category(32767 + UnitData(k)))), Sw)
                    Write_Single_Huffman_Bit(BitCode(32767 + UnitData(k)), Sw)
                    k += 1
                End While
                ' When coefficient 63 is nonzero the block ends on its last coefficient, so no EOB
                ' is written.
                If i = 63 Then Exit Sub
                Write_Single_Huffman_Bit(EOB, Sw)
            End Sub

            ''' <summary>
            ''' Appends the low Length bits of the code, most significant first, to the shared bit
            ''' buffer, writing out each byte as soon as it fills. A full byte of 255 is followed by
            ''' a 0 byte so a decoder does not take it for the start of a marker.
            ''' </summary>
            Private Sub Write_Single_Huffman_Bit(ByVal HuffBits As BitString, ByVal Sw As BinaryWriter)
                Dim BitsValue As Integer = CType(HuffBits.Value, Integer)
                Dim Count As Integer = HuffBits.Length - 1
                While Count >= 0
                    If (BitsValue And Encoder.BitMask(Count)) <> 0 Then
                        HuffByteNew = HuffByteNew Or Encoder.BitMask(HuffBytePos)
                    End If
                    Count -= 1 : HuffBytePos -= 1
                    If HuffBytePos < 0 Then
                        If HuffByteNew = 255 Then
                            Sw.Write(CType(255, Byte)) : Sw.Write(CType(0, Byte))
                        Else
                            Sw.Write(CType(HuffByteNew, Byte))
                        End If
                        HuffBytePos = 7 : HuffByteNew = 0
                    End If
                End While
            End Sub

            Private Sub Flush_Huffman_Bits(ByVal Sw As BinaryWriter)
                ' Pads the pending partial byte with 1 bits so the scan ends on a byte boundary.
                If HuffBytePos < 7 Then
                    Dim Pad As New BitString
                    Pad.length = CByte(HuffBytePos + 1)
                    ' Example: with HuffBytePos = 2, three bits are free and the pad is 111, which
                    ' completes the byte and resets the buffer.
                    Pad.value = CUShort((1 << (HuffBytePos + 1)) - 1)
                    Write_Single_Huffman_Bit(Pad, Sw)
                End If
            End Sub

            ''' <summary>
            ''' Must run before the header or marker writers, because DQT output reads Y_Table and
            ''' CbCr_Table, and before any FDCT call, which reads the divisor tables filled here.
            ''' </summary>
            Private Sub Set_Quantization_Tables(ByVal Quality_Factor As Single)
                Set_Standard_Quantization_Tables(Quality_Factor)
                'Fill the Fdct tables
                Fill_FDCT_Quantization_Tables()
            End Sub

            Private Sub Set_Standard_Quantization_Tables(ByVal Quality_Factor As Single)
                'Create Quantization tables w/ quality factor
                Y_Table = CreateQuantizationTable(CType(Standard_Luminance_Quantization_Table.Clone, Byte()), Quality_Factor)
                CbCr_Table = CreateQuantizationTable(CType(Standard_Chromiance_Quantization_Table.Clone, Byte()), Quality_Factor)
            End Sub

            ''' <summary>
            ''' For natural index row = k1 * 8 + k2, the divisor is 1 / (q * aasf(k1) * aasf(k2) *
            ''' 8), where q is fetched through ZigZag and aasf(k) = cos(k*pi/16) * sqrt 2 for k &gt;
            ''' 0. This cancels the FDCT scaling, so the product in FDCT is the quantized
            ''' coefficient. Example: a DC entry of 16 gives 1 / 128.
            ''' </summary>
            Private Sub Fill_FDCT_Quantization_Tables()
                Dim row As Integer = 0, k1, k2 As Byte
                ' Static, so one array serves every call and instance.
                Static aasf() As Double = New Double() {1.0, 1.387039845, 1.306562965, 1.175875602, 1.0, 0.785694958, 0.5411961, 0.275899379}
                k1 = 0
                While k1 < 8
                    k2 = 0
                    While k2 < 8
                        FDCT_Y_Quantization_Table(row) = CSng(CDbl(1.0F / (CDbl(Y_Table(ZigZag(row))) * aasf(k1) * aasf(k2) * 8.0F)))
                        FDCT_CbCr_Quantization_Table(row) = CSng(CDbl(1.0F / (CDbl(CbCr_Table(ZigZag(row))) * aasf(k1) * aasf(k2) * 8.0F)))
                        row += 1 : k2 += CByte(1)
                    End While : k1 += CByte(1)
                End While
            End Sub

            ''' <summary>
            ''' Fills the three component blocks for the 8x8 block whose top-left pixel is InPt. The
            ''' outer loop moves across columns, with start advancing 4 bytes each time. The inner
            ''' loop moves down rows, one Stride each. k = i + j * 8 therefore places column i of
            ''' row j at its natural index.
            ''' </summary>
            Private Sub Load_YCbCr(ByVal InPt As Drawing.Point)
                Dim r, g, b As Byte
                Dim k, Pos1 As Integer
                Dim start As Integer = GetPixelOffset(InPt)
                For i As Integer = 0 To 7
                    Pos1 = start
                    For j As Integer = 0 To 7
                        GetPixel(Pos1, r, g, b)
                        k = i + (j << 3)
                        ' Example: white sums to 16712061, which shifts to 255 and is stored as
                        ' 127 after the 128 offset.
                        Y_Data(k) = CType((Y_Red_Table(r) + Y_Green_Table(g) + Y_Blue_Table(b) >> 16) - 128, SByte)
                        ' For white the Cb entries sum to 256, which shifts to 0. The right shift
                        ' is arithmetic, so negative sums round toward minus infinity.
                        Cb_Data(k) = CType(Cb_Red_Table(r) + Cb_Green_Table(g) + Cb_Blue_Table(b) >> 16, SByte)
                        Cr_Data(k) = CType(Cr_Red_Table(r) + Cr_Green_Table(g) + Cr_Blue_Table(b) >> 16, SByte)
                        Pos1 += Stride
                    Next j
                    start = start + 4
                Next i
            End Sub

            ''' <summary>
            ''' Releases the block and table arrays only if the instance is not yet disposed, then
            ''' always passes on to the base Dispose.
            ''' </summary>
            Protected Overrides Sub Dispose(ByVal disposing As Boolean)
                If Not _Disposed Then
                    Y_Data = Nothing : Cb_Data = Nothing : Cr_Data = Nothing
                    Y_Table = Nothing : CbCr_Table = Nothing
                    FDCT_Y_Quantization_Table = Nothing : FDCT_CbCr_Quantization_Table = Nothing
                End If
                MyBase.Dispose(disposing)
            End Sub

#End Region

#Region "Public Functions"

            ''' <summary>
            ''' Writes a full JPEG stream. Quantization tables come first because WriteJpegHeader
            ''' copies them into DQT. Then the header follows, then one MCU per 8x8 block in Y, Cb,
            ''' Cr order, then padding to a byte boundary, and finally the EOI marker FF D9. Blocks
            ''' go left to right and top to bottom, and all three DC predictors start at 0 for the
            ''' scan.
            ''' </summary>
            Public Sub Encode(ByVal Scale As Single, ByVal Writer As BinaryWriter, Optional ByVal IsThumbnail As Boolean = False)
                Dim CurPos As Drawing.Point = Drawing.Point.Empty

                Set_Quantization_Tables(Scale)

                Call JPEGEncoder.Writer.WriteJpegHeader(Writer, Me, IsThumbnail)

                Dim PrevDCY, PrevDCCb, PrevDCCr As Short : PrevDCY = 0 : PrevDCCb = 0 : PrevDCCr = 0

                ' Each MCU holds exactly one block per component, matching the 1x1 sampling
                ' factors written in SOF0.
                For y As Integer = 0 To Size.Height - 1 Step 8
                    CurPos.Y = y
                    For x As Integer = 0 To Size.Width - 1 Step 8
                        CurPos.X = x
                        Load_YCbCr(CurPos)
                        Write_Huffman_Data_Unit(FDCT(Y_Data, FDCT_Y_Quantization_Table), PrevDCY, Y_DC_Huffman_Table, Y_AC_Huffman_Table, Writer)
                        Write_Huffman_Data_Unit(FDCT(Cb_Data, FDCT_CbCr_Quantization_Table), PrevDCCb, Cb_DC_Huffman_Table, Cb_AC_Huffman_Table, Writer)
                        Write_Huffman_Data_Unit(FDCT(Cr_Data, FDCT_CbCr_Quantization_Table), PrevDCCr, Cb_DC_Huffman_Table, Cb_AC_Huffman_Table, Writer)
                    Next x
                Next y
                Flush_Huffman_Bits(Writer)

                Writer.Write(CType(&HFF, Byte))
                Writer.Write(CType(&HD9, Byte))
            End Sub

            ''' <summary>
            ''' Encodes into a JPEG container instead of a stream. Header markers are replaced
            ''' through Marker.WriteJpegMarker, and the scan bytes are built in memory and stored as
            ''' a marker with code 0. WriteJpegMarker is always called with IsThumbnail False here,
            ''' and thumbnail conversion runs only after the scan is stored. Returns True whenever
            ''' it completes.
            ''' </summary>
            Public Function Encode(ByVal Scale As Single, ByVal Container As JPEG, Optional ByVal IsThumbnail As Boolean = False) As Boolean
                Dim CurPos As Drawing.Point = Drawing.Point.Empty

                Set_Quantization_Tables(Scale)

                Call JPEGEncoder.Marker.WriteJpegMarker(Container, Me, False)

                Using mStream As New MemoryStream()
                    Using Writer As New BinaryWriter(mStream)
                        Dim PrevDCY, PrevDCCb, PrevDCCr As Short : PrevDCY = 0 : PrevDCCb = 0 : PrevDCCr = 0
                        For y As Integer = 0 To Size.Height - 1 Step 8
                            CurPos.Y = y
                            For x As Integer = 0 To Size.Width - 1 Step 8
                                CurPos.X = x
                                Load_YCbCr(CurPos)
                                Write_Huffman_Data_Unit(FDCT(Y_Data, FDCT_Y_Quantization_Table), PrevDCY, Y_DC_Huffman_Table, Y_AC_Huffman_Table, Writer)
                                Write_Huffman_Data_Unit(FDCT(Cb_Data, FDCT_CbCr_Quantization_Table), PrevDCCb, Cb_DC_Huffman_Table, Cb_AC_Huffman_Table, Writer)
                                Write_Huffman_Data_Unit(FDCT(Cr_Data, FDCT_CbCr_Quantization_Table), PrevDCCr, Cb_DC_Huffman_Table, Cb_AC_Huffman_Table, Writer)
                            Next x
                        Next y
                        Flush_Huffman_Bits(Writer)
                        Writer.Flush()
                        ' Any restart-interval marker (0xDD) is removed because this scan contains
                        ' no restart markers, and the previous scan entry with code 0 is removed
                        ' before the new one is added.
                        Container.MarkerDelete(&HDDS, &H0S, -1)
                        Container.MarkerDelete(&H0S, &H0S, -1)

                        Container.MarkerAdd(New JPEGMarker(&H0S, New Binary(mStream.ToArray(), "", "", BinaryCharSet.Default, -1)))

                        Writer.Close() : mStream.Close()
                    End Using
                End Using
                If IsThumbnail Then
                    Container.ConvertToThumbnail()
                End If
                Return True
            End Function

#End Region

        End Class

#Region "Writer Class"

        ''' <summary>
        ''' Streams the header segments in a fixed order: SOI, APP0 (omitted for thumbnails), DQT,
        ''' SOF0, DHT, SOS. The scan Encode writes next must use the tables and component ids
        ''' declared here.
        ''' </summary>
        Private Class Writer

            Public Shared Sub WriteJpegHeader(ByVal s As BinaryWriter, ByVal CodingData As JPEGCodingData, Optional ByVal IsThumbnail As Boolean = False)
                s.Write(CType(&HFF, Byte)) : s.Write(CType(&HD8, Byte)) 'Write the SOI marker
                If Not IsThumbnail Then
                    Dim APP01 As New APP0infotype
                    APP01.write_APP0info(s)
                End If
                Dim DHT1 As New DHTinfotype, DQT1 As New DQTinfotype, SOF1 As New SOF0infotype, SOS1 As New SOSinfotype
                DQT1.write_DQT(s, CodingData)
                SOF1.write_S0FInfo(s, CodingData.Size.Width, CodingData.Size.Height)
                DHT1.write_DHT(s)
                SOS1.write_S0S(s)
            End Sub

            ''' <summary>
            ''' Writes a 16-bit value high byte first, as JPEG lengths and dimensions require.
            ''' </summary>
            Public Shared Sub WriteUShort(ByVal Sw As BinaryWriter, ByVal Data As Integer)
                Sw.Write(CType(Data >> 8, Byte)) : Sw.Write(CType(Data And &HFF, Byte))
            End Sub

#Region "WriterClass"

            ''' <summary>
            ''' JFIF APP0 segment. Length 16 counts the length field, JFIF plus its terminator,
            ''' version 1.1, units, two densities and two thumbnail sizes. Units 0 with densities 1
            ''' and 1 states only a square pixel aspect.
            ''' </summary>
            Public Class APP0infotype
                'The JFIF information (Default values set)
                Private length As UShort = 16
                Private versionhi As Byte = 1
                Private versionlo As Byte = 1
                Private xyunits As Byte = 0
                Private xdensity As UShort = 1
                Private ydensity As UShort = 1
                Private thumbnwidth As Byte = 0
                Private thumbnheight As Byte = 0

                Sub write_APP0info(ByVal SW As BinaryWriter)
                    SW.Write(CType(&HFF, Byte)) : SW.Write(CType(&HE0, Byte))
                    WriteUShort(SW, length)
                    SW.Write("JFIF".ToCharArray) : SW.Write(CType(0, Byte)) : SW.Write(versionhi) : SW.Write(versionlo)
                    SW.Write(xyunits) : WriteUShort(SW, xdensity) : WriteUShort(SW, ydensity) : SW.Write(thumbnheight) : SW.Write(thumbnwidth)
                End Sub
            End Class

            ''' <summary>
            ''' Baseline SOF0: 8-bit precision, height before width, and three components. Each HV
            ''' of 0x11 means no subsampling. Y uses quantization table 0 and both chroma components
            ''' use table 1. Length 17 = 2 + 6 + 3 * 3.
            ''' </summary>
            Public Class SOF0infotype
                'The StartOfFrameinfo (Default values set)
                Private length As UShort = 17
                Private precision As Byte = 8
                Private nrofcomponents As Byte = 3
                'For each component, reserve one byte ID, one byte HV, and one byte QT
                Private IdY As Byte = 1
                Private HVY As Byte = &H11
                Private QTY As Byte = 0
                Private IdCb As Byte = 2
                Private HVCb As Byte = &H11
                Private QTCb As Byte = 1
                Private IdCr As Byte = 3
                Private HVCr As Byte = &H11
                Private QTCr As Byte = 1

                Sub write_S0FInfo(ByVal SW As BinaryWriter, ByVal width As Integer, ByVal height As Integer)
                    SW.Write(CType(&HFF, Byte)) : SW.Write(CType(&HC0, Byte)) : WriteUShort(SW, length)
                    SW.Write(precision) : WriteUShort(SW, height) : WriteUShort(SW, width) : SW.Write(nrofcomponents)
                    SW.Write(IdY) : SW.Write(HVY) : SW.Write(QTY)
                    SW.Write(IdCb) : SW.Write(HVCb) : SW.Write(QTCb)
                    SW.Write(IdCr) : SW.Write(HVCr) : SW.Write(QTCr)
                End Sub
            End Class

            ''' <summary>
            ''' Length 132 = 2 plus two tables of one id byte and 64 entries each; the id byte's
            ''' high nibble 0 marks 8-bit entries. The tables go out in the zigzag order
            ''' CreateQuantizationTable produced.
            ''' </summary>
            Public Class DQTinfotype
                Private length As UShort = 132 ' Length
                Private QTYinfo As Byte = 0
                Private QTCbinfo As Byte = 1

                Sub write_DQT(ByVal SW As BinaryWriter, ByVal CodingData As JPEGCodingData)
                    'Writes the Quantization table
                    SW.Write(CType(&HFF, Byte)) : SW.Write(CType(&HDB, Byte))
                    WriteUShort(SW, length)
                    SW.Write(QTYinfo) : SW.Write(CodingData.Y_Table)
                    SW.Write(QTCbinfo) : SW.Write(CodingData.CbCr_Table)
                End Sub
            End Class

            ''' <summary>
            ''' Length 418 = 2 + 4 id bytes + 4 * 16 counts + 12 + 162 + 12 + 162 symbols. Each
            ''' counts array is written from index 1, skipping its unused entry 0, and the ids with
            ''' the AC class bit 0x10 declare the same tables the encoder codes with.
            ''' </summary>
            Public Class DHTinfotype
                Private length As UShort = 418 ' Length
                Private HTYDCinfo As Byte = 0 ' bit 0..3 number of HT (0..3), bit 4 type of HT, 0=DC, 1=AC
                Private YDC_nrcodes() As Byte = Standard_DC_Luminance_NRCodes
                Private YDC_values() As Byte = Standard_DC_Luminance_Values
                Private HTYACinfo As Byte = &H10
                Private YAC_nrcodes() As Byte = Standard_AC_Luminance_NRCodes
                Private YAC_values() As Byte = Standard_AC_Luminance_Values
                Private HTCbDCinfo As Byte = &H1
                Private CbDC_nrcodes() As Byte = Standard_DC_Chromiance_NRCodes
                Private CbDC_values() As Byte = Standard_DC_Chromiance_Values
                Private HTCbACinfo As Byte = &H11
                Private CbAC_nrcodes() As Byte = Standard_AC_Chromiance_NRCodes
                Private CbAC_values() As Byte = Standard_AC_Chromiance_Values

                Sub write_DHT(ByVal SW As BinaryWriter)
                    'Writes the Huffman Tables
                    SW.Write(CType(&HFF, Byte)) : SW.Write(CType(&HC4, Byte))
                    WriteUShort(SW, length)
                    SW.Write(HTYDCinfo) : SW.Write(YDC_nrcodes, 1, YDC_nrcodes.Length - 1) : SW.Write(YDC_values)
                    SW.Write(HTYACinfo) : SW.Write(YAC_nrcodes, 1, YAC_nrcodes.Length - 1) : SW.Write(YAC_values)
                    SW.Write(HTCbDCinfo) : SW.Write(CbDC_nrcodes, 1, CbDC_nrcodes.Length - 1) : SW.Write(CbDC_values)
                    SW.Write(HTCbACinfo) : SW.Write(CbAC_nrcodes, 1, CbAC_nrcodes.Length - 1) : SW.Write(CbAC_values)
                End Sub
            End Class

            ''' <summary>
            ''' Baseline SOS: Y uses DC and AC table 0, while Cb and Cr use table 1 (0x11). Ss 0, Se
            ''' 63 and zero approximation bits cover every coefficient in one pass. Length 12 = 2 +
            ''' 1 + 3 * 2 + 3.
            ''' </summary>
            Public Class SOSinfotype
                ' Default values to write ImageStruct
                Private length As UShort = 12
                Private nrofcomponents As Byte = 3
                Private IdY As Byte = 1
                Private HTY As Byte = 0
                Private IdCb As Byte = 2
                Private HTCb As Byte = &H11
                Private IdCr As Byte = 3
                Private HTCr As Byte = &H11
                Private Ss As Byte = 0
                Private Se As Byte = &H3F
                Private Bf As Byte = 0

                Sub write_S0S(ByVal SW As BinaryWriter)
                    SW.Write(CType(&HFF, Byte)) : SW.Write(CType(&HDA, Byte))
                    WriteUShort(SW, length)
                    SW.Write(nrofcomponents) : SW.Write(IdY) : SW.Write(HTY) : SW.Write(IdCb)
                    SW.Write(HTCb) : SW.Write(IdCr) : SW.Write(HTCr) : SW.Write(Ss) : SW.Write(Se) : SW.Write(Bf)
                End Sub
            End Class

#End Region

        End Class

#End Region

#Region "Marker Class"

        ''' <summary>
        ''' Builds the same segments as Writer, but as JPEGMarker payloads held in a Binary for the
        ''' container. Each payload is sized without the 2-byte length field, giving 14, 15, 130,
        ''' 416 and 10 bytes.
        ''' </summary>
        Private Class Marker

            Public Shared Function App0Marker() As JPEGMarker
                ' APP0 payload: JFIF at offset 0, version bytes 1 and 2 at offsets 5 and 6, units
                ' 0 at 7, and densities of 1 at 8 and 10. Offsets 4, 12 and 13 are not set here.
                Dim nBinary As New Binary(Nothing, "MM", "JFIF", BinaryCharSet.Default, -1) : nBinary.Resize(14)
                Dim mRetVal As New JPEGMarker(&HE0S, nBinary)
                With nBinary
                    .setString(0, "JFIF".ToCharArray, -1) : .setByte(5, 1) : .setByte(6, 2) : .setByte(7, 0)
                    .setUShort(8, 1) : .setUShort(10, 1)
                End With
                Return mRetVal
            End Function

            Public Shared Function SOF0Marker(ByVal Width As Integer, ByVal Height As Integer) As JPEGMarker
                ' Offsets follow write_S0FInfo: precision, height, width and component count, then
                ' id, sampling and table for each of the three components.
                Dim nBinary As New Binary(Nothing, "MM", "", BinaryCharSet.Default, -1) : nBinary.Resize(15)
                Dim mRetVal As New JPEGMarker(&HC0S, nBinary)
                With nBinary
                    .setByte(0, 8) : .setUShort(1, CUShort(Height)) : .setUShort(3, CUShort(Width))
                    .setByte(5, 3) : .setByte(6, 1) : .setByte(7, &H11) : .setByte(8, 0)
                    .setByte(9, 2) : .setByte(10, &H11) : .setByte(11, 1)
                    .setByte(12, 3) : .setByte(13, &H11) : .setByte(14, 1)
                End With
                Return mRetVal
            End Function

            Public Shared Function DQTMarker(ByVal Image As JPEGCodingData) As JPEGMarker
                ' Offset 0, the Y table's id byte, is not set here. The Y table starts at offset
                ' 1, and offset 65 carries id 1 before the CbCr table.
                Dim nBinary As New Binary(Nothing, "MM", "", BinaryCharSet.Default, -1) : nBinary.Resize(130)
                Dim mRetVal As New JPEGMarker(&HDBS, nBinary)
                Dim Pos As Integer
                With nBinary
                    Pos = 1 : .setByteArray(Pos, Image.Y_Table, -1)
                    Pos += Image.Y_Table.Length : .setByte(Pos, 1) : Pos += 1
                    .setByteArray(Pos, Image.CbCr_Table, -1)
                End With
                Return mRetVal
            End Function

            Public Shared Function DHTMarker() As JPEGMarker
                Dim Pos, Len As Integer
                ' Mirrors write_DHT without the length field. The DC luminance id at offset 0 is
                ' left unset, and each later table is preceded by its class and id byte (0x10,
                ' 0x01, 0x11). Counts are copied from index 1, 16 bytes each.
                Dim nBinary As New Binary(Nothing, "MM", "", BinaryCharSet.Default, -1) : nBinary.Resize(416)
                Dim mRetVal As New JPEGMarker(&HC4S, nBinary)
                With nBinary
                    Pos = 1
                    Len = Standard_DC_Luminance_NRCodes.Length - 1
                    .setByteArray(Pos, Standard_DC_Luminance_NRCodes, 1, Len) : Pos += Len
                    .setByteArray(Pos, Standard_DC_Luminance_Values, -1) : Pos += Standard_DC_Luminance_Values.Length
                    .setByte(Pos, &H10) : Pos += 1

                    Len = Standard_AC_Luminance_NRCodes.Length - 1
                    .setByteArray(Pos, Standard_AC_Luminance_NRCodes, 1, Len) : Pos += Len
                    .setByteArray(Pos, Standard_AC_Luminance_Values, -1) : Pos += Standard_AC_Luminance_Values.Length
                    .setByte(Pos, &H1) : Pos += 1

                    Len = Standard_DC_Chromiance_NRCodes.Length - 1
                    .setByteArray(Pos, Standard_DC_Chromiance_NRCodes, 1, Len) : Pos += Len
                    .setByteArray(Pos, Standard_DC_Chromiance_Values, -1) : Pos += Standard_DC_Chromiance_Values.Length
                    .setByte(Pos, &H11) : Pos += 1

                    Len = Standard_AC_Chromiance_NRCodes.Length - 1
                    .setByteArray(Pos, Standard_AC_Chromiance_NRCodes, 1, Len) : Pos += Len
                    .setByteArray(Pos, Standard_AC_Chromiance_Values, -1)
                End With
                Return mRetVal
            End Function

            Public Shared Function SOSMarker() As JPEGMarker
                ' Offsets: count 3, then id and table pairs for Y (1, table byte at 2 unset), Cb
                ' (2, 0x11) and Cr (3, 0x11). Ss at 7 is unset, Se 63 is at 8, and the
                ' approximation byte at 9 is unset.
                Dim nBinary As New Binary(Nothing, "MM", "", BinaryCharSet.Default, -1) : nBinary.Resize(10)
                Dim mRetVal As New JPEGMarker(&HDAS, nBinary)
                With nBinary
                    .setByte(0, 3) : .setByte(1, 1) : .setByte(3, 2) : .setByte(4, &H11) : .setByte(5, 3)
                    .setByte(6, &H11) : .setByte(8, &H3F)
                End With
                Return mRetVal
            End Function

            ''' <summary>
            ''' Brings the container's header markers in line with CodingData. SOI and EOI are added
            ''' only when missing. APP0 is added when missing, or removed for thumbnails. DQT, SOF,
            ''' DHT and SOS are deleted and added again, so tables or sizes from an earlier image do
            ''' not remain.
            ''' </summary>
            Public Shared Sub WriteJpegMarker(ByVal Image As JPEG, ByVal CodingData As JPEGCodingData, Optional ByVal IsThumbnail As Boolean = False)
                If Not Image.MarkerExists(JPEG_Marker.SOI) Then
                    Dim mMarker As New JPEGMarker : mMarker.Marker = JPEG_Marker.SOI
                    Image.MarkerAdd(mMarker)
                End If
                If Not IsThumbnail Then
                    If Not Image.MarkerExists(JPEG_Marker.APP0) Then
                        Image.MarkerAdd(App0Marker)
                    End If
                Else
                    Image.MarkerDelete(&HE0S, &H0S, -1)
                End If
                Image.MarkerDelete(&HDBS, &H0S, -1)
                Image.MarkerAdd(DQTMarker(CodingData))
                Image.MarkerDelete(&HC0S, &HCFS, -1)
                Image.MarkerAdd(SOF0Marker(CodingData.Size.Width, CodingData.Size.Height))
                Image.MarkerDelete(&HC4S, &H0S, -1)
                Image.MarkerAdd(DHTMarker)
                Image.MarkerDelete(&HDAS, &H0S, -1)
                Image.MarkerAdd(SOSMarker)
                If Not Image.MarkerExists(JPEG_Marker.EOI) Then
                    Dim mMarker As New JPEGMarker : mMarker.Marker = JPEG_Marker.EOI
                    Dim Rtn As Boolean = Image.MarkerAdd(mMarker)
                End If
            End Sub

        End Class

#End Region

    End Class

End Namespace
