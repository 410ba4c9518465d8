' Parses an APP13 block into an ordered list of Adobe 8BIM resource items. Callers can look items
' up, replace, add or delete them by number or by hex name, and write the list back to bytes. Both
' constructors pass the byte source to Adobe8BIM.Read at a start offset. A JPEG segment is read
' after a 14-byte header, while the offset form sets IsJPEG False so Data later writes the items
' without that header. Lookups go through the nested TagFilter, whose name form throws
' ApplicationException on text that isn't hex; every caller catches it and answers Nothing, -1 or
' False.
Imports RenraRia.Picture.JPEG

Namespace RenraRia.Picture

#Region "APP13 section"

  ''' <summary>
  ''' Holds the items in mv_a8BIM; IsJPEG decides whether Data prepends the segment header.
  ''' </summary>
  Public Class App13 ' APP13 segment
    ''' <summary>Name (hex resource number) of the resource with the MD5 digest of the IPTC data.</summary>
    Public Const NameResoursesName As String = "0425"
    ''' <summary>
    ''' Re-sorted by TagSort after every TagAdd; all lookups scan it for the first item whose TagNr
    ''' matches.
    ''' </summary>
    Private mv_a8BIM As New List(Of Adobe8BIM) ' List of actual items
    Private mv_Dirty As Boolean = False ' True if IPTC content has changed

    ''' <summary>
    ''' When True, Data reserves the first 14 bytes for the segment id before the items.
    ''' </summary>
    Public Property IsJPEG As Boolean = True

    Public Sub New()
      ' Do nothing
    End Sub

    ''' <summary>
    ''' Reads items only when the zero-terminated text at offset 0 matches JPEG_App13_ID ignoring
    ''' case; any other header leaves the list empty. Byte order is set to big-endian before
    ''' Adobe8BIM.Read consumes the bytes.
    ''' </summary>
    Public Sub New(ByVal bin As Binary)
      Dim iRef As Integer, iLen As Integer, i As Integer

      IsJPEG = True
      ' i = 14 skips the segment header, so the first item is read at offset 14.
      iLen = bin.Count : i = 14 : iRef = 0 : bin.ByteOrder = ByteOrder.BigEndian ' Initialize the data
      Select Case bin.getASCIIZ(0, 0).ToLower
        Case JPEG_App13_ID.ToLower ' JPEG APP13 segment header
          mv_a8BIM = Adobe8BIM.Read(bin, i)
      End Select
    End Sub

    ' Constructor 2 : to setup a 8BIM list declared in an ExifIFD (.udd subfield).
    Public Sub New(ByVal bin As Binary, ByVal iOffset As Integer)
      ' Reads from iOffset with no header check, and IsJPEG ends False so Data writes the items
      ' from offset 0.
      Dim iRef As Integer, iLen As Integer

      IsJPEG = True
      iLen = bin.Count : iRef = 0 : bin.ByteOrder = ByteOrder.BigEndian ' Initialize the data
      mv_a8BIM = Adobe8BIM.Read(bin, iOffset)
      IsJPEG = False
    End Sub

    Public Property Dirty As Boolean
      Get
        Return mv_Dirty
      End Get
      Set(value As Boolean)
        mv_Dirty = value
      End Set
    End Property

    ''' <summary>
    ''' Name form: TagName is hex text, so "0425" finds the item with TagNr 1061. Get returns
    ''' Nothing when no item matches or the name isn't hex.
    ''' </summary>
    Default Public Property Tag(ByVal TagName As String) As Adobe8BIM
      Get
        Try
          With New TagFilter(TagName)
            Tag = mv_a8BIM.Find(AddressOf .Search)
          End With
        Catch oApp As ApplicationException
          Tag = Nothing
        Catch oEx As Exception
          ' Do nothing
          Tag = Nothing
        End Try
      End Get
      Set(value As Adobe8BIM)
        Dim iIndex As Integer
        Try
          With New TagFilter(TagName)
            iIndex = mv_a8BIM.FindIndex(AddressOf .Search)
          End With
        Catch oApp As ApplicationException
          iIndex = -1
        Catch oEx As Exception
          ' Do nothing
          iIndex = -1
        End Try
        ' A missing item and a bad name both reach here with -1, so value is appended through
        ' TagAdd, which also sorts and marks dirty.
        If iIndex < 0 Then
          TagAdd(value)
        Else
          mv_a8BIM(iIndex) = value : mv_Dirty = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' Same as the name form but matches TagNr directly, so the filter itself has no text to
    ''' reject.
    ''' </summary>
    Default Public Property Tag(ByVal TagNr As Integer) As Adobe8BIM
      Get
        Try
          With New TagFilter(TagNr)
            Tag = mv_a8BIM.Find(AddressOf .Search)
          End With
        Catch oApp As ApplicationException
          Tag = Nothing
        Catch oEx As Exception
          ' Do nothing
          Tag = Nothing
        End Try
      End Get
      Set(value As Adobe8BIM)
        Dim iIndex As Integer
        Try
          With New TagFilter(TagNr)
            iIndex = mv_a8BIM.FindIndex(AddressOf .Search)
          End With
        Catch oApp As ApplicationException
          iIndex = -1
        Catch oEx As Exception
          ' Do nothing
          iIndex = -1
        End Try
        If iIndex < 0 Then
          TagAdd(value)
        Else
          ' Replacing keeps the slot position; the list is not re-sorted here.
          mv_a8BIM(iIndex) = value : mv_Dirty = True
        End If
      End Set
    End Property

    Public Function Count() As Integer
      Return mv_a8BIM.Count
    End Function

    ''' <summary>
    ''' Size is the header (14 or 0) plus each item's Length(); for example, a JPEG block with items
    ''' of 20 and 30 bytes gives 64 bytes. Items are copied one after another in list order.
    ''' </summary>
    Public Function Data() As Binary
      Dim bin As New Binary(Nothing, ByteOrder.BigEndian, "APP13", BinaryCharSet.Default, -1), iPos As Integer

      If IsJPEG Then
        iPos = 14
      Else
        iPos = 0
      End If
      ' With no items nothing is sized or written, so the header id is absent too.
      If mv_a8BIM.Count > 0 Then
        For i As Integer = 0 To mv_a8BIM.Count - 1
          iPos += mv_a8BIM(i).Length()
        Next i
        bin.Resize(iPos) : If IsJPEG Then bin.setString(0, JPEG_App13_ID, -1) ' Add JPEG APP13 segment id if necessary
        ' The cursor starts past the header so the id at offset 0 isn't overwritten.
        bin.Cursor = If(IsJPEG, 14, 0)
        For i As Integer = 0 To mv_a8BIM.Count - 1
          bin.setByteArrayByCursor(mv_a8BIM(i).Data8BIM().getByteArray(0, -1), -1) ' Store the 8BIM data items into the JPEG APP13 segment
        Next i
      End If
      Return bin
    End Function

    ''' <summary>
    ''' Creates an empty item for TagName, adds it, marks dirty and sorts; the returned reference
    ''' stays valid because sorting only moves positions.
    ''' </summary>
    Public Function TagAdd(ByVal TagName As String) As Adobe8BIM
      Dim oItem As New Adobe8BIM With {.Tag = TagName}

      TagAdd = oItem : mv_a8BIM.Add(TagAdd) : mv_Dirty = True : TagSort()
    End Function

    Public Function TagAdd(ByVal TagNr As Integer) As Adobe8BIM
      Dim oItem As New Adobe8BIM With {.TagNr = TagNr}

      TagAdd = oItem : mv_a8BIM.Add(TagAdd) : mv_Dirty = True : TagSort()
    End Function

    ''' <summary>
    ''' Adds the item as given; several items may share a TagNr, and since the sort swaps only on
    ''' strictly greater numbers, lookups find the earlier-added one.
    ''' </summary>
    Public Function TagAdd(ByVal oItem As Adobe8BIM) As Adobe8BIM
      mv_a8BIM.Add(oItem) : mv_Dirty = True : TagSort()
      TagAdd = oItem
    End Function

    ''' <summary>
    ''' Removes only the first matching item and returns True; returns False when nothing matches.
    ''' </summary>
    Public Function TagDelete(ByVal TagNr As Integer) As Boolean
      Try
        With New TagFilter(TagNr)
          Dim iIndex As Integer = mv_a8BIM.FindIndex(AddressOf .Search)

          If iIndex >= 0 Then
            mv_a8BIM.RemoveAt(iIndex) : Return True
          End If
        End With
      Catch oApp As ApplicationException
        Return False
      Catch oEx As Exception
        ' Do nothing
      End Try
      Return False
    End Function

    ''' <summary>
    ''' A name that isn't hex makes the filter throw ApplicationException, reported as False.
    ''' </summary>
    Public Function TagDelete(ByVal TagName As String) As Boolean
      Try
        With New TagFilter(TagName)
          Dim iIndex As Integer = mv_a8BIM.FindIndex(AddressOf .Search)

          If iIndex >= 0 Then
            mv_a8BIM.RemoveAt(iIndex) : Return True
          End If
        End With
      Catch oApp As ApplicationException
        Return False
      Catch oEx As Exception
        ' Do nothing
      End Try
      Return False
    End Function

    ''' <summary>
    ''' True when any item has the number parsed from TagName; a bad name gives False.
    ''' </summary>
    Public Function TagExists(ByVal TagName As String) As Boolean
      Try
        With New TagFilter(TagName)
          Return mv_a8BIM.FindIndex(AddressOf .Search) > -1
        End With
      Catch oApp As ApplicationException
        Return False
      Catch oEx As Exception
        ' Do nothing
      End Try
      Return False
    End Function

    Public Function TagExists(ByVal TagNr As Integer) As Boolean
      Try
        With New TagFilter(TagNr)
          Return mv_a8BIM.FindIndex(AddressOf .Search) > -1
        End With
      Catch oApp As ApplicationException
        Return False
      Catch oEx As Exception
        ' Do nothing
      End Try
      Return False
    End Function

    ''' <summary>
    ''' Returns each item's Tag in list order; an empty list gives a zero-length array because the
    ''' upper bound is -1.
    ''' </summary>
    Public Function Tags() As String()
      Dim sJunk(mv_a8BIM.Count - 1) As String

      For i As Integer = 0 To sJunk.Length - 1
        sJunk(i) = mv_a8BIM(i).Tag
      Next i
      Return sJunk
    End Function

    ''' <summary>
    ''' ToArray copies the list, so changing the array's order doesn't affect this object, though
    ''' the items themselves are shared.
    ''' </summary>
    Public Function Items() As Adobe8BIM()
      Return mv_a8BIM.ToArray
    End Function

    ''' <summary>
    ''' The list throws ArgumentOutOfRangeException when iIndex is outside 0 to Count-1.
    ''' </summary>
    Public ReadOnly Property Item(ByVal iIndex As Integer) As Adobe8BIM
      Get
        Return mv_a8BIM(iIndex)
      End Get
    End Property

    ''' <summary>
    ''' Repeats bubble passes until one pass makes no swap. For [1061, 1028, 1036], the first pass
    ''' gives [1028, 1061, 1036] and then [1028, 1036, 1061], and the second pass confirms it.
    ''' </summary>
    Private Sub TagSort()
      Dim bFinished As Boolean = False

      If mv_a8BIM.Count > 0 Then
        Do
          bFinished = True
          For i As Integer = 0 To mv_a8BIM.Count - 2
            Dim oTemp As Adobe8BIM
            ' An item numbered 1028 moves forward past any other item.
            If mv_a8BIM(i + 1).TagNr = 1028 AndAlso mv_a8BIM(i).TagNr <> 1028 Then
              oTemp = mv_a8BIM(i) : mv_a8BIM(i) = mv_a8BIM(i + 1) : mv_a8BIM(i + 1) = oTemp
              bFinished = False
            ElseIf mv_a8BIM(i).TagNr > mv_a8BIM(i + 1).TagNr AndAlso mv_a8BIM(i).TagNr <> 1028 Then
              oTemp = mv_a8BIM(i) : mv_a8BIM(i) = mv_a8BIM(i + 1) : mv_a8BIM(i + 1) = oTemp
              bFinished = False
            End If
          Next i
        Loop Until bFinished
      End If
    End Sub

    ''' <summary>
    ''' Builds indented text: a title, the item count, then one line per item with Tag, Length and a
    ''' type label. Known tags add deeper lines read from the item's data at fixed offsets. iPos is
    ''' the indent depth, raised for each nested block and lowered after it.
    ''' </summary>
    Public Function [Structure](Optional ByVal iPos As Integer = 0, Optional ByVal sIndent As String = vbTab, Optional ByVal cPrefix As Char = " ") As String
      Dim oText As New System.Text.StringBuilder

      oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13)) : iPos += 1
      oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13Items) & cPrefix & CStr(Count())) : iPos += 1
      For Each oTag As Adobe8BIM In mv_a8BIM
        oText.Append(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13Item) & oTag.Tag & ResourceString(ResourceIndex.StructureApp13ItemLen) & CStr(oTag.Length()) & ResourceString(ResourceIndex.StructureApp13Type))
        Select Case oTag.Tag
          Case "Adobe_Photoshop2.5:Indexed_Slices"
            oText.AppendLine(ResourceString(ResourceIndex.StructureApp13ISVersion)) : iPos += 1
            oTag.Data.ByteOrder = ByteOrder.BigEndian ' Refresh the byte order
            ' The 32-bit value is divided by 0x10000 and rounded to two places, so 0x00018000
            ' shows as 1.5.
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13ISGroupID) & CStr(Math.Round(oTag.Data.getUInteger(&H0&) / &H10000&, 2).ToString))
            ' The singular label is chosen only when the count equals 1.
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13ISNumGroups) & CStr(oTag.Data.getUShort(&H4&)) & If(oTag.Data.getUShort(&H4&) = 1, ResourceString(ResourceIndex.StructureApp12Group), ResourceString(ResourceIndex.StructureApp12Groups)))
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13ISGroupCT) & CStr(oTag.Data.getUShort(&H6&)) & If(oTag.Data.getUShort(&H6&) = 1, ResourceString(ResourceIndex.StructureApp12Slice), ResourceString(ResourceIndex.StructureApp12Slices)))
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13ISImgSize) & CStr(Math.Round(oTag.Data.getUInteger(&H8&) / &H10000&, 2).ToString))
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13ISSliceSize) & CStr(oTag.Data.getUShort(&HC&)) & If(oTag.Data.getUShort(&HC&) = 1, ResourceString(ResourceIndex.StructureApp12Slice), ResourceString(ResourceIndex.StructureApp12Slices)))
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13ISSliceGroup) & CStr(oTag.Data.getUShort(&HE&)) & If(oTag.Data.getUShort(&HE&) = 1, ResourceString(ResourceIndex.StructureApp12Group), ResourceString(ResourceIndex.StructureApp12Groups))) : iPos -= 1
          Case "Adobe_Photoshop2.5:ThumbnailResource"
            Dim oIPTC As IPTC
            oText.AppendLine(ResourceString(ResourceIndex.StructureApp13IPTC)) : iPos += 1
            ' The item's data is parsed as IPTC with the default escape sequences, and its own
            ' Structure text is nested one level deeper.
            oIPTC = New RenraRia.Metadata.IPTC(oTag.Data, RenraRia.Metadata.IPTC.DefaultEscapeSequences())
            oText.AppendLine(oIPTC.Structure(iPos, sIndent, cPrefix))
            iPos -= 1
          Case "Adobe_Photoshop2.5:DisplayInfoOld"
            oText.AppendLine(ResourceString(ResourceIndex.StructureApp13DisplayInfoOld)) : iPos += 1
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13VersionNr) & cPrefix & CStr(oTag.Data.getUShort(&H0&)))
            oText.Append(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13Rectangle) & cPrefix & CStr(oTag.Data.getUShort(&H2&)))
            ' Values 0, 1 and 257 get their own endings; any other value just ends the line.
            Dim i As UShort = oTag.Data.getUShort(&H2&)
            Select Case i
              Case 0
                oText.AppendLine(ResourceString(ResourceIndex.StructureApp13Rectangle_0))
              Case 1
                oText.AppendLine(vbCrLf)
              Case 257
                oText.AppendLine(ResourceString(ResourceIndex.StructureApp13Rectangle_2))
              Case Else
                oText.AppendLine()
            End Select
            oText.Append(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13CSpaceDI) & cPrefix & CStr(oTag.Data.getUShort(&H4&)))
            Select Case oTag.Data.getUShort(&H4&)
              Case 0
                oText.AppendLine(ResourceString(ResourceIndex.StructureApp13CSpaceDI_0))
              Case 1
                oText.AppendLine(ResourceString(ResourceIndex.StructureApp13CSpaceDI_1))
              Case 2
                oText.AppendLine(ResourceString(ResourceIndex.StructureApp13CSpaceDI_2))
              Case 3
                oText.AppendLine(ResourceString(ResourceIndex.StructureApp13CSpaceDI_3))
              Case Else
                ' Values outside 0 to 3 are shown as a number after the UnknownTag text, closed
                ' with a parenthesis.
                oText.AppendLine(ResourceString(ResourceIndex.UnknownTag) & CStr(CUInt(oTag.Data.getUShort(&H4&))) & ")")
            End Select
            iPos -= 1
          Case "Adobe_Photoshop2.5:ThumbnailResource4"
            oText.AppendLine(ResourceString(ResourceIndex.StructureApp13ThumResource)) : iPos += 1
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13Stamp) & cPrefix & ResourceString(ResourceIndex.StructureApp13Boolean) & If(oTag.Data.getByte(&H0&) = 0, ResourceString(ResourceIndex.StructureApp13BooleanFalse), ResourceString(ResourceIndex.StructureApp13BooleanTrue))) : iPos -= 1
          Case "Adobe_Photoshop2.5:DocumentSpecificIDs1"
            oText.AppendLine(ResourceString(ResourceIndex.StructureApp13IDForDocSet)) : iPos += 1
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13Type) & cPrefix & oTag.Data.getASCIIZ(&H0&, 0)) : iPos -= 1
          Case "Adobe_Photoshop2.5:DocumentSpecificIDs2"
            oText.AppendLine(ResourceString(ResourceIndex.StructureApp13ClippingPath)) : iPos += 1
            Dim i As Integer = 0, iLen As Integer
            ' Fields are read in sequence with i as the running offset: a 4-byte count, a 1-byte
            ' selector, two length-prefixed strings, then a final 4-byte value.
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13PathNumber) & cPrefix & (oTag.Data.getInteger(i)).ToString) : i += 4 ' Number of paths
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13PathSelector) & cPrefix & CStr(oTag.Data.getByte(i))) : i += 1
            ' The prefix counts UTF-16 characters; shifting left by 1 gives bytes, so 5 characters
            ' read 10 bytes of big-endian Unicode.
            iLen = oTag.Data.getInteger(i) << 1 : i += 4
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13PathName) & cPrefix & (System.Text.Encoding.BigEndianUnicode.GetString(oTag.Data.getByteArray(i, iLen)))) : i += iLen
            iLen = oTag.Data.getInteger(i) << 1 : i += 4
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13PathInfo) & cPrefix & (System.Text.Encoding.BigEndianUnicode.GetString(oTag.Data.getByteArray(i, iLen)))) : i += iLen
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13AntiAliase) & cPrefix & CStr(oTag.Data.getInteger(i))) : iPos -= 1
          Case "Adobe_Photoshop2.5:ImgGroupgridColGui"
            oText.AppendLine(ResourceString(ResourceIndex.StructureApp13FullProgressive)) : iPos += 1
            ' The whole data block is shown as hex.
            oText.AppendLine(JPEG.Indent(iPos, sIndent) & ResourceString(ResourceIndex.StructureApp13Array) & cPrefix & CStr(JPEG.HexCode(oTag.Data, oTag.Data.Count))) ' Add a "byte array".
            iPos -= 1
          Case Else
            ' We don't need a sublist
            oText.AppendLine()
        End Select
      Next

      iPos -= 1

      ' Drops the last two characters, the trailing line break written by the final AppendLine, so
      ' the text doesn't end with an empty line.
      Return oText.ToString(0, oText.Length - 2)
    End Function

    ''' <summary>
    ''' Holds one tag number and supplies Search as the predicate for List.Find and FindIndex.
    ''' </summary>
    Private Class TagFilter
      Public TagNr As Integer

      Public Sub New()
        ' Do nothing
      End Sub

      Public Sub New(ByVal TagNr As Integer)
        Me.TagNr = TagNr
      End Sub

      ''' <summary>
      ''' CInt on "&amp;H" plus the name parses it as hex, so "0425" becomes 1061. Any parse
      ''' failure, including Nothing, becomes an ApplicationException whose message ends with the
      ''' name.
      ''' </summary>
      Public Sub New(ByVal TagName As String)
        Try
          TagNr = CInt("&H" + TagName)
        Catch oEx As Exception
          If TagName Is Nothing Then TagName = ""
          Throw New ApplicationException(ResourceString(ResourceIndex.InCorrect8BIMTagName) & TagName)
        End Try
      End Sub

      ''' <summary>
      ''' Matches on TagNr only; names aren't compared.
      ''' </summary>
      Public Function Search(ByVal oTag As Adobe8BIM) As Boolean
        Return TagNr = oTag.TagNr
      End Function
    End Class
  End Class

#End Region

End Namespace
