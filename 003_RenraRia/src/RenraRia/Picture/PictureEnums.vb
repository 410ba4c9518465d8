' Picture enums: text casing, JPEG frame coding types stored as Byte, and comment kinds.
Namespace RenraRia.Picture
  Public Enum Casing
    None
    Upper
    Lower
  End Enum

  Public Enum CodeType As Byte
    None = 0
    ''' <summary>
    ''' Each member holds the byte value of its JPEG frame code; 196 and 204 have no member.
    ''' </summary>
    Huffman_BaseLine_DCT = 192
    Huffman_Extended_sequential_DCT = 193
    Huffman_Progressive_DCT = 194
    Huffman_Lossless_sequential = 195
    Huffman_Differential_sequential_DCT = 197
    Huffman_Differential_progressiv_DCT = 198
    Huffman_Differential_lossless_sequential = 199
    Arithmetic_Extensions = 200
    Arithmetic_Extended_sequential_DCT = 201
    Arithmetic_Progressive_DCT = 202
    Arithmetic_Lossless_sequential = 203
    Arithmetic_Differential_sequential_DCT = 205
    Arithmetic_Differential_progressiv_DCT = 206
    Arithmetic_Differential_lossless_sequential = 207
  End Enum

  ''' <summary>
  ''' The Flags attribute lets comment kinds combine, so UserComment Or XPComment is 3.
  ''' </summary>
  <Flags()>
  Public Enum CommentType
    UserComment = 1
    XPComment = 2
    ImageFormat = 4
  End Enum

#If False Then ' repeat of DPIUnit in DPI.vb, which is built
  Public Enum DPIUnit
    Unit
    DPI
    DPCM
    Unknown
  End Enum
#End If
End Namespace
