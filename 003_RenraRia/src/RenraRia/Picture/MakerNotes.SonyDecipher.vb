Imports System.Drawing
Imports Accord.Vision.Detection.Cascades


Namespace RenraRia.Picture
Partial Public Class MakerNotes

   Public Enum OlyAspect As Byte
      Ratio_4_3 = 1 '4:3
      Ratio_3_2 = 2 '3:2
      Ratio_16_9 = 3 '16:9
      Ratio_6_6 = 4 '6:6
      Ratio_5_4 = 5 '5:4
      Ratio_7_6 = 6 '7:6
      Ratio_6_5 = 7 '6:5
      Ratio_7_5 = 8 '7:5
      Ratio_3_4 = 9 '3:4
   End Enum

   ''' <summary>
   ''' A frame passes only if its AF size is non-empty and non-negative and its centre is
   ''' non-negative. The centre is checked against the picture bounds only when the picture size is
   ''' known.
   ''' </summary>
   Private Function S_CheckValidity(Item As Tiff.AFData) As Boolean

      If Item.AFSize.IsEmpty Then Return False
      If Item.AFSize.Width < 0 OrElse Item.AFSize.Height < 0 Then Return False
      If Not Item.PictureSize.IsEmpty AndAlso (Item.AFCenter.X > Item.PictureSize.Width OrElse Item.AFCenter.Y > Item.PictureSize.Height) Then Return False
      If Item.AFCenter.X < 0 OrElse Item.AFCenter.Y < 0 Then Return False
      Return True

   End Function

#Region "SonyDecipher"

   ''' <summary>
   ''' Deciphers the buffer Sony MakerNote data starting from the Offset.
   ''' </summary>
   ''' <param name="buf">Byte array to be deciphered</param>
   ''' <param name="Offset">Start decipher from this point in the Byte array</param>
   ''' <param name="Length">Number of bytes to decipher. If length is less than zero then returns the buffer from Offset to end.</param>
   ''' <returns>Byte array</returns>
   Public Shared Function SonyDecipher(buf() As Byte, Optional Offset As Integer = 0, Optional Length As Integer = -1) As Byte()

      ' A negative offset, or one past the last index, gives an empty array. An empty buffer
      ' always does.
      If Offset < 0 OrElse Offset > buf.GetUpperBound(0) Then Return New Byte() {}

      ' A negative length means "to the end", and an overrun is cut short. For example, a length
      ' of 10 with offset 4 and length 20 deciphers 6 bytes.
      If Length < 0 Then
         Length = buf.Length - Offset
      ElseIf Offset + Length > buf.Length Then
         Length = buf.Length - Offset
      End If

      If Length < 0 Then Return New Byte() {}

      ' A length of zero gives a zero-element array and the loop below does not run.
      Dim b(Length - 1) As Byte
      Dim x As Integer = 0, ubnd As Integer = Offset + Length - 1

      For i As Integer = Offset To ubnd
         ' Each byte is replaced by the table entry at its own value, so the table must hold 256
         ' entries.
         b(x) = _SonyDecipherCode(buf(i))
         x += 1
      Next

      Return b

   End Function

   ''' <summary>
   ''' Returns the decipher code of the specified Byte.
   ''' </summary>
   ''' <param name="b">Provides the index of the decipher code to return.</param>
   Public Shared Function SonyDecipher(b As Integer) As Integer

      ' Masking keeps only the low 8 bits, so any Integer maps into 0..255. For example, 300 reads
      ' entry 44 and -1 reads entry 255.
      Return _SonyDecipherCode(b And 255)

   End Function

   ''' <summary>
   ''' Enciphers the buffer Sony MakerNote data starting from the Offset.
   ''' </summary>
   ''' <param name="buf">Byte array to be enciphered.</param>
   ''' <param name="Offset">Start encipher from this point in the Byte array.</param>
   ''' <param name="Length">Number of bytes to encipher. If length is less than zero then returns the buffer from Offset to end.</param>
   ''' <returns>Byte array</returns>
   Private Shared Function SonyEncipher(buf() As Byte, Optional Offset As Integer = 0, Optional Length As Integer = -1) As Byte()

      ' Static, so the table is built once and reused by every call. It has 256 entries indexed by
      ' the byte value being enciphered.
      Static EncipherCode() As Byte = {
         0, 1, 8, 27, 64, 125, 216, 94, 14, 231,
         4, 86, 234, 205, 5, 138, 112, 182, 105, 136,
         32, 48, 190, 215, 129, 187, 146, 12, 40, 236,
         108, 160, 149, 81, 211, 47, 93, 106, 92, 57,
         7, 197, 135, 76, 26, 240, 226, 239, 36, 121,
         2, 183, 172, 224, 96, 43, 71, 186, 145, 203,
         117, 142, 35, 51, 196, 227, 150, 220, 194, 78,
         127, 98, 246, 79, 101, 69, 238, 116, 207, 19,
         56, 75, 82, 83, 84, 91, 110, 147, 208, 50,
         177, 97, 65, 87, 169, 68, 39, 88, 221, 195,
         16, 188, 219, 115, 131, 24, 49, 212, 21, 229,
         95, 123, 70, 191, 243, 232, 164, 45, 130, 176,
         189, 175, 140, 90, 31, 218, 159, 109, 74, 60,
         73, 119, 204, 85, 17, 6, 58, 179, 126, 154,
         20, 228, 37, 200, 225, 118, 134, 30, 61, 233,
         54, 28, 161, 210, 181, 80, 162, 184, 152, 72,
         199, 41, 102, 139, 158, 165, 166, 167, 174, 193,
         230, 42, 133, 11, 180, 148, 170, 3, 151, 122,
         171, 55, 29, 99, 22, 53, 198, 214, 107, 132,
         46, 104, 63, 178, 206, 153, 25, 77, 66, 247,
         128, 213, 10, 23, 9, 223, 173, 114, 52, 242,
         192, 157, 143, 156, 202, 38, 168, 100, 89, 141,
         13, 209, 237, 103, 62, 120, 34, 59, 201, 217,
         113, 144, 67, 137, 111, 244, 44, 15, 163, 245,
         18, 235, 155, 33, 124, 185, 222, 241, 248, 249,
         250, 251, 252, 253, 254, 255}

      ' Offset and length rules match SonyDecipher, so both directions cut the same span from the
      ' same arguments.
      If Offset < 0 OrElse Offset > buf.GetUpperBound(0) Then Return New Byte() {}

      If Length < 0 Then
         Length = buf.Length - Offset
      ElseIf Offset + Length > buf.Length Then
         Length = buf.Length - Offset
      End If

      If Length < 0 Then Return New Byte() {}

      Dim b(Length - 1) As Byte
      Dim x As Integer = 0, ubnd As Integer = Offset + Length - 1

      For i As Integer = Offset To ubnd
         b(x) = EncipherCode(buf(i))
         x += 1
      Next

      Return b

   End Function

#End Region

   ''' <summary>
   ''' Looks up FocusOffset in the record list and returns X = data start and Y = data length.
   ''' Point.Empty means not found or unusable data.
   ''' </summary>
   Private Function S_FindDataOffset(FocusData() As Byte, FocusOffset As Integer) As Point

      Dim t() As UShort
      Dim SonySize, DataOffset As Integer
      Dim Conv As New IConvert

      SonySize = Conv.getShort(FocusData, 0)
      ' A record count of 174 or more is rejected outright.
      If SonySize >= 174 Then
         Return Point.Empty
      End If

      'Each record is 2 bytes long and the records follow a 4 byte header
      If (SonySize << 1) + 4 > FocusData.Length Then SonySize = (FocusData.Length - 4) >> 1
      ' Stops here when the buffer is too short to hold even one record.
      If SonySize < 1 Then Return Point.Empty

      ReDim t(SonySize - 1)
      DataOffset = -1
      t = Conv.getUShortArray(FocusData, 4, SonySize)
      ' Records are read in pairs: the even entry is the key and the odd entry is its data offset.
      For i As Integer = 0 To t.GetUpperBound(0) - 1 Step 2
         If Not t(i) = FocusOffset Then Continue For
         DataOffset = t(i + 1)
         If i + 3 <= t.GetUpperBound(0) Then
            ' The length runs up to the next pair's offset. For example, with {5, 100, 6, 140} and
            ' FocusOffset 5, the result is (100, 40).
            Return New Point(DataOffset, t(i + 3) - DataOffset)
         Else 'If there are no more, then assume all data
            Return New Point(DataOffset, FocusData.Length - DataOffset)
         End If
      Next

      Return Point.Empty

   End Function

   ''' <summary>
   ''' Lists the elements of an Array separated with commas in a line. Sixteen elements per line.
   ''' </summary>
   ''' <param name="Arr">The Array to list.</param>
   ''' <param name="Length">Length of the elements to list Array. If less than zero lists the entire Array.</param>
   ''' <param name="IsUnsigned">If True displays integer values as unsigned.</param>
   ''' <remarks>This method is used for trial and error testing.</remarks>
   Public Shared Function ListNumberArray(Arr As Array, Optional Length As Integer = -1, Optional IsUnsigned As Boolean = True) As String

      ' A negative or too large length lists the whole array.
      If Length < 0 OrElse Length > Arr.Length Then Length = Arr.Length

      Dim x As Integer = 0
      Dim sb As System.Text.StringBuilder
      Dim Padding As Integer = 3
      Dim IsNumber As Boolean

      ' Each numeric array type gets its own pad width. Any other element type keeps the width of
      ' 3.
      If TypeOf Arr Is Byte() Then
         IsNumber = True
         Padding = 3
      ElseIf TypeOf Arr Is SByte() Then
         IsNumber = True
         Padding = 4
      ElseIf TypeOf Arr Is Short() Then
         IsNumber = True
         Padding = 7
      ElseIf TypeOf Arr Is UShort() Then
         IsNumber = True
         Padding = 6
      ElseIf TypeOf Arr Is Integer() Then
         IsNumber = True
         Padding = 11
      ElseIf TypeOf Arr Is UInteger() Then
         IsNumber = True
         Padding = 10
      ElseIf TypeOf Arr Is Int64() Then
         IsNumber = True
         Padding = 21
      ElseIf TypeOf Arr Is UInt64() Then
         IsNumber = True
         Padding = 20
      Else
         'Array can contain Strings

      End If

      'Sometimes zeros are appended for proper alignment
      If Not IsUnsigned AndAlso IsNumber Then Padding = 0

      ' This is only an initial capacity guess, for example 422 characters for 100 elements, and
      ' the builder grows past it as needed.
      sb = New System.Text.StringBuilder((Length << 2) + (Length \ 5) + 2)
      For i As Integer = 0 To Length - 1

         sb.Append(Arr.GetValue(i).ToString.PadLeft(Padding))
         ' Items 1 to 15 of a line are followed by "!", and the 16th ends the line instead. A
         ' partial last line therefore ends with "!".
         If x < 15 Then
            sb.Append("!"c)
            x += 1
         Else
            sb.AppendLine()
            x = 0
         End If

      Next

      Return sb.ToString

   End Function
   ''' <summary>
   ''' Same layout as the overload above, but starts at Offset. A negative offset counts as 0, and
   ''' an offset past the end gives an empty string.
   ''' </summary>
   Public Shared Function ListNumberArray(Arr As Array, Offset As Integer, Length As Integer, Optional IsUnsigned As Boolean = True) As String

      If Offset < 0 Then Offset = 0
      If Offset >= Arr.Length Then Return ""

      If Length < 0 Then
         Length = Arr.Length - Offset
      ElseIf Offset + Length > Arr.Length Then
         Length = Arr.Length - Offset
      End If

      Dim x As Integer = 0
      Dim sb As System.Text.StringBuilder
      Dim Padding As Integer = 3
      Dim IsNumber As Boolean

      If TypeOf Arr Is Byte() Then
         IsNumber = True
         Padding = 3
      ElseIf TypeOf Arr Is SByte() Then
         IsNumber = True
         Padding = 4
      ElseIf TypeOf Arr Is Short() Then
         IsNumber = True
         Padding = 7
      ElseIf TypeOf Arr Is UShort() Then
         IsNumber = True
         Padding = 6
      ElseIf TypeOf Arr Is Integer() Then
         IsNumber = True
         Padding = 11
      ElseIf TypeOf Arr Is UInteger() Then
         IsNumber = True
         Padding = 10
      ElseIf TypeOf Arr Is Int64() Then
         IsNumber = True
         Padding = 21
      ElseIf TypeOf Arr Is UInt64() Then
         IsNumber = True
         Padding = 20
      Else
         'Array can contain Strings

      End If

      'Sometimes zeros are appended for proper alignment
      If Not IsUnsigned AndAlso IsNumber Then Padding = 0

      sb = New System.Text.StringBuilder((Length << 2) + (Length \ 5) + 2)
      For i As Integer = Offset To Offset + Length - 1

         sb.Append(Arr.GetValue(i).ToString.PadLeft(Padding))
         If x < 15 Then
            sb.Append("!"c)
            x += 1
         Else
            sb.AppendLine()
            x = 0
         End If

      Next

      Return sb.ToString

   End Function

End Class
End Namespace
