Imports System.Text
Imports RenraRia.Classes
Imports RenraRia.Attributes
Imports RenraRia.Types
Imports RenraRia.Enums.MetaData
Imports RenraRia.Enums
Imports RenraRia.Localization
Imports RenraRia.Picture

Partial Public Class BASICResult
  Implements ILocalizationResource

#Region "Member Objects"
  ' Token (BASIC)
  Partial Private Class Token

    ''' <summary>
    ''' GetByteTagValue reads one value out of the byte array of a BYTE or UNDEFINED tag. The
    ''' argument list keeps its Separator tokens, so the tag number, byte offset and type code sit
    ''' at Child(0), Child(2) and Child(4). The type code decides how many bytes are read, whether
    ''' they are signed and whether text is decoded; any other tag type or an unmatched code gives
    ''' Nothing.
    ''' </summary>
    Private Function GetByteTagValue() As Object
      Dim data() As Byte
      Dim conv As Convert
      Dim offset As Integer
      Dim typeCode As String
      Dim tagId As Integer = CInt(Child(0).Result())
      offset = CInt(Child(2).Result())
      typeCode = CStr(Child(4).Result()).Trim().ToUpper()
      Dim i, j, k As Integer

      With _Parent._IFD
        ' A recognised leading prefix forces IConvert or MConvert, and one character is cut off so
        ' that the rest is matched below; with no prefix, the IFD's byte order picks the
        ' converter.
        If typeCode.StartsWith(qi.gdo("H")) Then
          conv = New IConvert()
          typeCode = typeCode.Substring(1)
        ElseIf typeCode.StartsWith(qi.gdo("L")) Then
          conv = New MConvert()
          typeCode = typeCode.Substring(1)
        ElseIf CObj(_Parent._IFD).ByteOrder() = qi.gdo("OŌ") Then ' ByteOrder stands on each UNI_IFD class (IFD, BIN), not on the interface
          conv = New MConvert()
        Else
          conv = New IConvert()
        End If

        ' The tag type is checked before the code is used, so a tag of any other type returns
        ' Nothing even when the code is valid.
        Select Case .TagType(tagId)
          Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
            data = CType(.TagValue(tagId), Byte())
          Case Else
            Return Nothing
        End Select
      End With

      ' Offset counts bytes into data; the single-byte cases index data directly, so an offset
      ' outside the array raises IndexOutOfRangeException.
      Select Case typeCode
        Case qi.gdo("2")
          Return conv.getUShort(data, offset)
        Case qi.gdo("5")
          Return conv.getUInteger(data, offset)
        Case qi.gdo("0")
          Return data(offset)
        Case qi.gdo("3")
          If offset < 0 OrElse offset >= data.Length Then Return Nothing
          ' Text ends at the first zero byte or at the end of the array. Example: data 65, 66, 0,
          ' 67 with offset 0 stops at index 2 and decodes two bytes. An offset outside the array
          ' returns Nothing before this point.
          For i = offset To data.Length - 1
            If CByte(data.GetValue(i)) = 0 Then Return Encoding.Default.GetString(data, offset, i - offset)
          Next
          Return Encoding.Default.GetString(data, offset, data.Length - offset)
        Case qi.gdo("4")
          ' Fractions are built from two conv reads, one at offset and one at offset + 1.
          Return New Bruch_UINT(conv.getUInteger(data, offset), conv.getUInteger(data, offset + 1))
        Case qi.gdo("7")
          Return CSByte(data(offset))
        Case qi.gdo("6")
          Return data(offset)
        Case qi.gdo("9")
          Return conv.getShort(data, offset)
        Case qi.gdo("8")
          Return conv.getInteger(data, offset)
        Case qi.gdo("3ı")
          Return New Bruch_INT(conv.getInteger(data, offset), conv.getInteger(data, offset + 1))
        Case qi.gdo("FŚɖ̈́")
          Return data(offset)
        Case qi.gdo("GŖɇ͊ы՛")
          If offset < 0 OrElse offset >= data.Length Then Return Nothing
          For j = offset To data.Length - 1
            If CByte(data.GetValue(j)) = 0 Then Return Encoding.Default.GetString(data, offset, j - offset)
          Next
          Return Encoding.Default.GetString(data, offset, data.Length - offset)
        Case qi.gdo("VŌɌ͐ѕ")
          Return conv.getUShort(data, offset)
        Case qi.gdo("HŌɌ͆")
          Return conv.getUInteger(data, offset)
        Case qi.gdo("")
          Return New Bruch_UINT(conv.getUInteger(data, offset), conv.getUInteger(data, offset + 1))
        Case qi.gdo("Vņɚ͖ф")
          Return CSByte(data(offset))
        Case qi.gdo("")
          Return data(offset)
        Case qi.gdo("")
          Return conv.getShort(data, offset)
        Case qi.gdo("VňɌ͌ц")
          Return conv.getInteger(data, offset)
        Case qi.gdo("")
          Return New Bruch_INT(conv.getInteger(data, offset), conv.getInteger(data, offset + 1))
        ' Both codes here decode as UTF-8, whereas the earlier text cases use Encoding.Default.
        Case qi.gdo("QŗɄ̹"), qi.gdo("2İȸ")
          If offset < 0 OrElse offset >= data.Length Then Return Nothing
          For k = offset To data.Length - 1
            If CByte(data.GetValue(k)) = 0 Then Return Encoding.UTF8.GetString(data, offset, k - offset)
          Next
          Return Encoding.UTF8.GetString(data, offset, data.Length - offset)
        Case Else
          Return Nothing
      End Select
    End Function

    ''' <summary>
    ''' GetMakerNoteArray returns Count values, starting at index Offset, from a maker-notes IFD
    ''' tag, as an array of the tag's element type. Failures become an ApplicationException with a
    ''' _Resources text: 9 for a non-numeric tag number, 10 when the tag cannot be had, 11 when the
    ''' range passes the tag's length, and 12 for a value type with no case.
    ''' </summary>
    Private Function GetMakerNoteArray(TiffTag As Object, Offset As Object, Count As Object) As Array
      If Not IsNumeric(TiffTag) Then
        Throw New ApplicationException(qi.gdo("") & _Resources(9))
      End If

      Dim number, first As Integer
      Dim tag As IFDTag = Nothing
      Dim [single] As Array
      Dim bytes() As Byte
      Dim ushorts() As UShort
      Dim shorts() As Short
      Dim uints() As UInteger
      Dim ints() As Integer
      Dim fractions() As Bruch_UINT
      Dim signedFractions() As Bruch_INT

      With _Parent.mv_ExifTranslateTags
        Try
          ' Any exception in the lookup, including a tag number too large for CUShort, becomes the
          ' _Resources(10) error; a lookup that returns Nothing gets the same text below.
          tag = .Root.GetIFDByDef(IFDPos.MakerNotesIFD).Tag(CType(CUShort(TiffTag), ExifTag))
        Catch ex As Exception
          Throw New ApplicationException(qi.gdo("") & _Resources(10))
        End Try
      End With

      If tag Is Nothing Then
        Throw New ApplicationException(qi.gdo("") & _Resources(10))
      End If

      first = CInt(Offset)
      number = CInt(Count)
      ' Offset plus Count may not exceed tag.Length(). Example: length 5 allows Offset 3 with
      ' Count 2 but not with Count 3.
      If first + number > tag.Length() Then
        Throw New ApplicationException(qi.gdo("") & _Resources(11))
      End If

      ' For ASCIIZ tags, Offset and Count are character positions, and the slice comes back as a
      ' Char array.
      If tag.ValueType = TIFF_IFDType.ASCIIZ Then
        Return CStr(tag.Value).Substring(first, number).ToCharArray()
      End If

      ' Length 0 or 1 returns before any slicing: length 1 always gives a one-element array
      ' holding the value, so Offset 1 with Count 0 passes the check above and still returns it.
      Select Case tag.Length()
        Case 0
          Return Array.CreateInstance(tag.Value.GetType(), 0)
        Case 1
          [single] = Array.CreateInstance(tag.Value.GetType(), 1)
          [single].SetValue(tag.Value, 0)
          Return [single]
      End Select

      ' Longer tags copy the slice into a new array of Count elements; Count 0 gives an empty
      ' array.
      Select Case tag.ValueType
        Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
          bytes = New Byte(number - 1) {}
          Array.Copy(CType(tag.Value, Byte()), first, bytes, 0, number)
          Return bytes
        Case TIFF_IFDType.SHORT
          ushorts = New UShort(number - 1) {}
          Array.Copy(CType(tag.Value, UShort()), first, ushorts, 0, number)
          Return ushorts
        Case TIFF_IFDType.SSHORT
          shorts = New Short(number - 1) {}
          Array.Copy(CType(tag.Value, Short()), first, shorts, 0, number)
          Return shorts
        Case TIFF_IFDType.LONG
          uints = New UInteger(number - 1) {}
          Array.Copy(CType(tag.Value, Integer()), first, uints, 0, number)
          Return uints
        Case TIFF_IFDType.SLONG
          ints = New Integer(number - 1) {}
          Array.Copy(CType(tag.Value, Integer()), first, ints, 0, number)
          Return ints
        Case TIFF_IFDType.RATIONAL
          fractions = New Bruch_UINT(number - 1) {}
          Array.Copy(CType(tag.Value, Bruch_UINT()), first, fractions, 0, number)
          Return fractions
        Case TIFF_IFDType.SRATIONAL
          signedFractions = New Bruch_INT(number - 1) {}
          Array.Copy(CType(tag.Value, Bruch_INT()), first, signedFractions, 0, number)
          Return signedFractions
      End Select

      Throw New ApplicationException(qi.gdo("") & _Resources(12))
    End Function

    ''' <summary>
    ''' JoinMakerNoteValues finds and range-checks the tag as GetMakerNoteArray does, with the same
    ''' _Resources messages, but returns the slice as text: each element becomes a string and the
    ''' parts are joined with Separator. Example: a BYTE tag holding 1, 2, 3 with Offset 1, Count 2
    ''' and Separator "," gives "2,3".
    ''' </summary>
    Private Function JoinMakerNoteValues(TiffTag As Object, Offset As Object, Count As Object, Separator As Object) As String
      If Not IsNumeric(TiffTag) Then
        Throw New ApplicationException(qi.gdo("") & _Resources(9))
      End If

      Dim result As String
      Dim number, first As Integer
      Dim tag As IFDTag = Nothing
      Dim bytes() As Byte
      Dim byteTexts() As String
      Dim byteIndex As Integer
      Dim ushorts() As UShort
      Dim ushortTexts() As String
      Dim ushortIndex As Integer
      Dim shorts() As Short
      Dim shortTexts() As String
      Dim shortIndex As Integer
      Dim uints() As UInteger
      Dim uintTexts() As String
      Dim uintIndex As Integer
      Dim ints() As Integer
      Dim intTexts() As String
      Dim intIndex As Integer
      Dim fractions() As Bruch
      Dim fractionTexts() As String
      Dim fractionIndex As Integer

      With _Parent.mv_ExifTranslateTags
        Try
          tag = .Root.GetIFDByDef(IFDPos.MakerNotesIFD).Tag(CType(CUShort(TiffTag), ExifTag))
        Catch ex As Exception
          Throw New ApplicationException(qi.gdo("") & _Resources(10))
        End Try
      End With

      If tag Is Nothing Then
        Throw New ApplicationException(qi.gdo("") & _Resources(10))
      End If

      first = CInt(Offset)
      number = CInt(Count)
      If first + number > tag.Length() Then
        Throw New ApplicationException(qi.gdo("") & _Resources(11))
      End If

      ' An ASCIIZ slice comes back as the substring itself, with Separator not applied.
      If tag.ValueType = TIFF_IFDType.ASCIIZ Then
        Return CStr(tag.Value).Substring(first, number)
      End If

      ' A single value comes back whole, without Offset, Count or Separator; rationals use
      ' Bruch.ToString, and other types use CStr.
      Select Case tag.Length()
        Case 0
          Return qi.gdo("")
        Case 1
          Select Case tag.ValueType
            Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
              Return CType(tag.Value, Bruch).ToString()
          End Select
          Return CStr(tag.Value)
      End Select

      Select Case tag.ValueType
        Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
          bytes = New Byte(number - 1) {}
          Array.Copy(CType(tag.Value, Byte()), first, bytes, 0, number)
          ' The text array gets one slot per copied element; with Count 0 both arrays are empty
          ' and Join returns an empty string.
          byteTexts = New String(bytes.GetUpperBound(0)) {}
          For byteIndex = 0 To bytes.GetUpperBound(0)
            byteTexts(byteIndex) = CStr(bytes(byteIndex))
          Next
          Try
            result = Join(byteTexts, CStr(Separator))
          Finally
            bytes = Nothing
            byteTexts = Nothing
          End Try
        Case TIFF_IFDType.SHORT
          ushorts = New UShort(number - 1) {}
          Array.Copy(CType(tag.Value, UShort()), first, ushorts, 0, number)
          ushortTexts = New String(ushorts.GetUpperBound(0)) {}
          For ushortIndex = 0 To ushorts.GetUpperBound(0)
            ushortTexts(ushortIndex) = CStr(ushorts(ushortIndex))
          Next
          Try
            result = Join(ushortTexts, CStr(Separator))
          Finally
            ushorts = Nothing
            ushortTexts = Nothing
          End Try
        Case TIFF_IFDType.SSHORT
          shorts = New Short(number - 1) {}
          Array.Copy(CType(tag.Value, Short()), first, shorts, 0, number)
          shortTexts = New String(shorts.GetUpperBound(0)) {}
          For shortIndex = 0 To shorts.GetUpperBound(0)
            shortTexts(shortIndex) = CStr(shorts(shortIndex))
          Next
          Try
            result = Join(shortTexts, CStr(Separator))
          Finally
            shorts = Nothing
            shortTexts = Nothing
          End Try
        Case TIFF_IFDType.LONG
          uints = New UInteger(number - 1) {}
          Array.Copy(CType(tag.Value, Integer()), first, uints, 0, number)
          uintTexts = New String(uints.GetUpperBound(0)) {}
          For uintIndex = 0 To uints.GetUpperBound(0)
            uintTexts(uintIndex) = CStr(uints(uintIndex))
          Next
          Try
            result = Join(uintTexts, CStr(Separator))
          Finally
            uints = Nothing
            uintTexts = Nothing
          End Try
        Case TIFF_IFDType.SLONG
          ints = New Integer(number - 1) {}
          Array.Copy(CType(tag.Value, Integer()), first, ints, 0, number)
          intTexts = New String(ints.GetUpperBound(0)) {}
          For intIndex = 0 To ints.GetUpperBound(0)
            intTexts(intIndex) = CStr(ints(intIndex))
          Next
          Try
            result = Join(intTexts, CStr(Separator))
          Finally
            ints = Nothing
            intTexts = Nothing
          End Try
        ' Signed and unsigned rationals share this branch: the value is cast to a Bruch array, and
        ' each element is formatted by its own ToString.
        Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
          fractions = New Bruch(number - 1) {}
          Array.Copy(CType(tag.Value, Bruch()), first, fractions, 0, number)
          fractionTexts = New String(fractions.GetUpperBound(0)) {}
          For fractionIndex = 0 To fractions.GetUpperBound(0)
            fractionTexts(fractionIndex) = fractions(fractionIndex).ToString()
          Next
          Try
            result = Join(fractionTexts, CStr(Separator))
          Finally
            fractions = Nothing
            fractionTexts = Nothing
          End Try
        Case Else
          Throw New ApplicationException(qi.gdo("") & _Resources(12))
      End Select

      Return result
    End Function
  End Class

#End Region

End Class
