#Region "Imports"

Option Explicit On
Option Strict On
Option Infer Off

Imports RenraRia.Types

#End Region

Namespace RenraRia.Picture

  ''' <summary>
  ''' Represents an Image File Directory (IFD)
  ''' </summary>
  ''' <seealso cref="T:RenraRia.Picture.UNI_IFD" />
  ''' <seealso cref="T:RenraRia.Localization.ILocalizationResource" />
  Partial Public Class IFD
    Implements UNI_IFD, Localization.ILocalizationResource

#Region "Public Variables"

#End Region

#Region "Private Variables"

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Adds a specified TIFF-Tag (identified by its address value) to the list of tags or updates it.
    ''' </summary>
    ''' <remarks>if the tag already exists, its values get overwritten</remarks>
    Public Overloads Function TagAdd(NewTag As IFDTag) As IFDTag
      NewTag.Root = Root
      NewTag.Parent = Me
      Dim up As Integer = mv_Tags.GetUpperBound(0)
      Dim i As Integer, j As Integer
      If up = -1 Then ' new Tags
        ReDim mv_Tags(0)
        mv_Tags(0) = NewTag
        Root.Dirty = True
        Return NewTag
      Else
        For i = 0 To up
          If mv_Tags(i).Tag = NewTag.Tag Then ' if the Tag already exists
            mv_Tags(i) = Nothing
            mv_Tags(i) = NewTag
            Root.Dirty = True
            Return mv_Tags(i) ' if tag exists replace values and return it.
          ElseIf mv_Tags(i).Tag > NewTag.Tag Then ' insert the tag at the right place to have a sorted list
            up += 1
            ReDim Preserve mv_Tags(up)
            For j = up - 1 To i Step -1 ' move tags
              mv_Tags(j + 1) = mv_Tags(j)
            Next
            mv_Tags(i) = NewTag
            Root.Dirty = True
            Return NewTag
          ElseIf i = up Then ' append the tag at the end
            up += 1
            ReDim Preserve mv_Tags(up)
            mv_Tags(up) = NewTag
            Root.Dirty = True
            Return NewTag
          End If
        Next
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' Compare two <see cref="IFDTag"/>s. 
    ''' </summary>
    Private Function CompareTags(First As IFDTag, Second As IFDTag) As Integer
      If First.Tag > Second.Tag Then
        Return 1
      ElseIf First.Tag = Second.Tag Then
        Return 0
      Else
        Return -1
      End If
    End Function

    ''' <summary>
    ''' Reading the Tags from the IFD
    ''' </summary>
    ''' <remarks> 
    ''' Sorted Tags
    ''' </remarks>
    ''' <param name="Type"></param>
    ''' <returns></returns>
    Public Function Tags(Optional Type As VariantType = VariantType.Integer) As Object
      Select Case Type
        Case VariantType.Integer ' Return all Tag IDs
          Dim tg(mv_Tags.GetUpperBound(0)) As Integer
          For i As Integer = 0 To mv_Tags.GetUpperBound(0)
            tg(i) = CUShort(mv_Tags(i).Tag)
          Next i
          Return tg
        Case VariantType.Short ' Return all Tag IDs
          Dim tg(mv_Tags.GetUpperBound(0)) As UShort
          For i As Integer = 0 To mv_Tags.GetUpperBound(0)
            tg(i) = CUShort(mv_Tags(i).Tag)
          Next
          Return tg
        Case VariantType.String
          Dim tg(mv_Tags.GetUpperBound(0)) As String
          For i As Integer = 0 To mv_Tags.GetUpperBound(0)
            tg(i) = mv_Tags(i).Tag.ToString
          Next
          Return tg
        Case VariantType.Object
          Return mv_Tags ' return sorted tags
        Case Else
          Return Nothing ' Invalid return value used
      End Select
    End Function

    ''' <summary>
    ''' Used to calculate the offset of the following IFD
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function DataLength() As UInt32
      Dim i As Integer, ifdLength As UInt32 = 6UI, partLength As UInt32 = 0UI

      ifdLength += CUInt(mv_ID.Count)
      If (CULng(ifdLength) And 1UL) = 1UL Then ' even size justification
        ifdLength += 1UI
      End If
      ' IFD Count Length (2) + Next IFD Offset(4) Length = 6 + already calculated ID size
      For i = 0 To mv_Tags.GetUpperBound(0)
        ifdLength += mv_Tags(i).DataLength + 12UI
      Next
      For i = 0 To mv_Strips.GetUpperBound(0) ' add strip length
        partLength = CUInt(mv_Strips(i).Count)
        If (CULng(partLength) And 1UL) = 1UL Then ' even length 
          partLength += 1UI
        End If
        ifdLength += partLength
      Next
      For i = 0 To mv_Tiles.GetUpperBound(0) ' add tiles length
        partLength = CUInt(mv_Tiles(i).Count)
        If (CULng(partLength) And 1UL) = 1UL Then ' even length 
          partLength += 1UI
        End If
        ifdLength += partLength
      Next
      If TypeOf mv_JPEGThumbnail Is Binary Then ' if we have thumbnail data add it too
        i = mv_JPEGThumbnail.Count
        ifdLength += CUInt(i)
        ifdLength += CUInt(i And 1) ' even length
      End If

      If TypeOf Child Is IFD Then
        ifdLength += Child.DataLength ' to calculate the offset to a thumbnail if it is in Exif IFD1 Structure.
      End If

      Return ifdLength
    End Function

    ''' <summary>
    ''' Writes the structure to the stream. And anything necessary that isn't written yet!
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <param name="Offset"></param>
    Public Overridable Sub Write(Data As TiffStruct, Offset As UInt32)
      Dim i As Integer, ch As Integer = -1, sb As UInt32, ms As UInt32, tm As String, LastPosition As UInt32
      Dim comment As String
      Dim tl As UInt32, tp As UInt32, bc As UInt32, o As IFDTag
      sb = Offset 'save begin of the IFD to calculate relative addresses if needed

      If mv_LocalByteOrder Is Nothing Then
        tm = Nothing
      Else
        tm = Data.ByteOrder ' Save localByteOrder
        Data.ByteOrder = mv_LocalByteOrder
      End If

      If Name = "" AndAlso TagExists(ExifTag.UserComment) Then
        With Tag(ExifTag.UserComment)
          comment = ""
          If .ValueType <> TIFF_IFDType.UNDEFINED Then
            Select Case VarType(.Value)
              Case VariantType.Object
                If TypeOf .Value Is Binary Then
                  comment = DirectCast(.Value, Binary).getString(0, -1)
                Else
                  comment = ""
                End If
              Case VariantType.Null
                comment = ""
              Case VariantType.Array
                If TypeOf .Value Is Byte() Then
                  comment = (New Binary(CType(.Value, Byte()), Nothing, "", BinaryCharSet.Default, -1)).getString(0, -1)
                End If
              Case Else
                comment = CStr(.Value)
            End Select
            .ValueType = TIFF_IFDType.UNDEFINED
            .Value = (New Binary(comment, Nothing, "", BinaryCharSet.Default, -1)).getByteArray(0, -1)
          End If
        End With
      End If

      If mv_ID.Count > 0 Then ' write the Identification if needed
        Data.Write(TIFF_IFDType.BYTE, Offset, mv_ID.getByteArray(0, -1), CUInt(mv_ID.Count))
        Offset += CUInt(mv_ID.Count)
      End If

      Data.WriteSHORT(Offset, CUShort(mv_Tags.Length))  ' Write the number of following IFDEntries
      Offset += 2UI

      For i = 0 To mv_Tags.GetUpperBound(0) ' Write all IFD TAGs at once
        With mv_Tags(i)
          Data.WriteSHORT(Offset, CUShort(.Tag)) ' Write Tag id
          Offset += 2UI
          Data.WriteSHORT(Offset, CUShort(.ValueType)) ' Write Value Type
          Offset += 2UI
          Data.WriteLONG(Offset, .Length())
          Offset += 4UI
          .ValueOffset = Offset
          Select Case .Tag ' Check special properties
            Case ExifTag.OffsetSchema ' the offset of the MakerNotes is corrected later
              ch = i
          End Select
          If Not .IsOffset() AndAlso
               Not (TypeOf .InternValue Is IFD OrElse TypeOf .InternValue Is MakerNotes) Then
            ms = .Length()
            If ms > 0UI Then ' Write Value Data directly into the IFD entry
              Data.Write(.ValueType, Offset, .InternValue, ms)
            End If
          End If
          Offset += 4UI
        End With
      Next

      LastPosition = Offset
      Offset += 4UI
      For i = 0 To mv_Tags.GetUpperBound(0) ' Write all other Value Data at once to the file stream in IFD sequence
        With mv_Tags(i)
          If TypeOf .InternValue Is MakerNotes Then
            If Not DirectCast(.InternValue, MakerNotes).ClearMSOffset AndAlso ch > -1 Then ' Correct MakerNotes offsets and negative offsets
              Data.WriteSLONG(mv_Tags(ch).ValueOffset, mv_MakerNotesOffset + CInt(Offset - mv_MakerNotesAbsolutOffset))
            End If
            Data.WriteLONG(.ValueOffset, Offset)
            .Write(Data, Offset)
            Offset += .DataLength()
            Offset += Offset And 1UI
          ElseIf .IsOffset() OrElse TypeOf .InternValue Is IFD Then
            If _bAbsoluteAddress Then
              Data.WriteLONG(.ValueOffset, Offset)
            Else
              Data.WriteLONG(.ValueOffset, Offset - sb)
            End If
            .Write(Data, Offset)
            Offset += .DataLength()
            Offset += Offset And 1UI
          End If
        End With
      Next

      If TypeOf mv_JPEGThumbnail Is Binary Then ' Write Thumbnail to stream if it exists
        tl = CUInt(mv_JPEGThumbnail.Count)
        Data.WriteLONG(Tag(ExifTag.JPEGInterchangeFormatLength).ValueOffset, tl)
        Data.WriteLONG(Tag(ExifTag.JPEGInterchangeFormat).ValueOffset, Offset)
        Data.Write(TIFF_IFDType.BYTE, Offset, mv_JPEGThumbnail.getByteArray(0, -1), tl)
        Offset += tl
        Offset += Offset And 1UI
      End If

      ch = mv_Strips.GetUpperBound(0)
      If ch > -1 Then ' Strip Data to Write
        tp = Tag(ExifTag.StripOffsets).ValueOffset
        o = Tag(ExifTag.StripByteCounts)
        bc = CUInt(mv_Strips(0).Count)
        If o IsNot Nothing Then
          bc = Tag(ExifTag.StripByteCounts).ValueOffset
        End If
        If TagExists(ExifTag.RowsPerStrip) Then
          Data.WriteLONG(Tag(ExifTag.RowsPerStrip).ValueOffset, CUInt(mv_RowsPerStrip))
        End If
        If ch = 0 Then ' a single strip, the values are stored in the IFD entries
          tl = CUInt(mv_Strips(0).Count)
          If o IsNot Nothing Then
            Data.WriteLONG(Tag(ExifTag.StripByteCounts).ValueOffset, tl)
          End If
          Data.WriteLONG(Tag(ExifTag.StripOffsets).ValueOffset, Offset)
          Data.Write(TIFF_IFDType.BYTE, Offset, mv_Strips(0).getByteArray(0, -1), tl)
          Offset += tl
          Offset += Offset And 1UI
        ElseIf ch > 0 Then
          tp = Data.ReadLONG(tp) ' tp is the start of the StripOffsets
          bc = Data.ReadLONG(bc) ' bc is the start of the StripByteCounts
          For i = 0 To mv_Strips.GetUpperBound(0)
            tl = CUInt(mv_Strips(i).Count)
            Data.WriteLONG(tp, Offset)
            tp += 4UI
            Data.WriteLONG(bc, tl)
            bc += 4UI
            Data.Write(TIFF_IFDType.BYTE, Offset, mv_Strips(i).getByteArray(0, -1), tl)
            Offset += tl
            Offset += Offset And 1UI
          Next
        End If
      End If

      ch = mv_Tiles.GetUpperBound(0)
      If ch > -1 Then ' Tile Data to Write
        tp = Tag(ExifTag.TileOffsets).ValueOffset
        bc = Tag(ExifTag.TileByteCounts).ValueOffset
        Data.WriteLONG(Tag(ExifTag.TileLength).ValueOffset, CUInt(mv_RowsPerTile))
        Data.WriteLONG(Tag(ExifTag.TileWidth).ValueOffset, CUInt(mv_ColsPerTile))
        If ch = 0 Then ' a single tile, the values are stored in the IFD entries
          tl = CUInt(mv_Tiles(0).Count)
          Data.WriteLONG(Tag(ExifTag.TileByteCounts).ValueOffset, tl)
          Data.WriteLONG(Tag(ExifTag.TileOffsets).ValueOffset, Offset)
          Data.Write(TIFF_IFDType.BYTE, Offset, mv_Tiles(0).getByteArray(0, -1), tl)
          Offset += tl
          Offset += Offset And 1UI
        ElseIf ch > 0 Then
          tp = Data.ReadLONG(tp) ' tp is the start of the TileOffsets
          bc = Data.ReadLONG(bc) ' bc is the start of the TileByteCounts
          For i = 0 To ch
            tl = CUInt(mv_Tiles(i).Count)
            Data.WriteLONG(tp, Offset)
            tp += 4UI
            Data.WriteLONG(bc, tl)
            bc += 4UI
            Data.Write(TIFF_IFDType.BYTE, Offset, mv_Tiles(i).getByteArray(0, -1), tl)
            Offset += tl
            Offset += Offset And 1UI
          Next
        End If
      End If

      If TypeOf Child Is IFD Then ' writes next IFD
        Data.WriteLONG(LastPosition, Offset) ' Next IFD Offset to this Adress
        Child.Write(Data, Offset) ' Write Next IFD
        Offset += Child.DataLength ' to calculate the offset of the thumbnail.
      Else
        Data.WriteLONG(LastPosition, 0UI)
      End If

      If Not tm Is Nothing Then Data.ByteOrder = tm ' Restore localByteOrder

    End Sub

#End Region

#Region "Shared Methods"

    Public Shared Function fromDate(Value As System.DateTime) As String
      Return Format(Value, "yyyy:MM:dd HH:mm:ss")
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Checks if a JPEG thumbnail exists.
    ''' </summary>
    ''' <returns></returns>
    Public Function ThumbNailExists() As Boolean
      ThumbNailExists = TypeOf mv_JPEGThumbnail Is Binary AndAlso mv_JPEGThumbnail.Count > 0
    End Function

    ''' <summary>
    ''' Adds a thumbnail. It can only set an jpeg thumbnail.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property ThumbNail As Binary
      Get
        Return mv_JPEGThumbnail
      End Get
      Set(value As Binary)
        mv_JPEGThumbnail = value
        TagAdd(ExifTag.JPEGInterchangeFormat, 0, TIFF_IFDType.NONE)
        TagAdd(ExifTag.JPEGInterchangeFormatLength, value.Count, TIFF_IFDType.NONE)
        TagAdd(ExifTag.Compression, 6, TIFF_IFDType.NONE)
        TagAdd(ExifTag.XResolution, New Bruch_UINT(72UI, 1UI), TIFF_IFDType.NONE)
        TagAdd(ExifTag.YResolution, New Bruch_UINT(72UI, 1UI), TIFF_IFDType.NONE)
        TagAdd(ExifTag.ResolutionUnit, 2, TIFF_IFDType.NONE)
        Root.Dirty = True
      End Set
    End Property

    ''' <summary>
    ''' Deletes the <see cref="ThumbNail"/>
    ''' </summary>
    Public Sub ThumbNailDelete()
      Dim i As Integer
      If TypeOf mv_JPEGThumbnail Is Binary Then
        Root.Dirty = True
      End If
      mv_JPEGThumbnail = Nothing
      TagDelete(ExifTag.JPEGInterchangeFormat)
      TagDelete(ExifTag.JPEGInterchangeFormatLength)
      TagDelete(ExifTag.Compression)
      TagDelete(ExifTag.XResolution)
      TagDelete(ExifTag.YResolution)
      TagDelete(ExifTag.ResolutionUnit)
      Try
        i = mv_Tags.Length
        If i = 0 AndAlso Child Is Nothing AndAlso TypeOf Parent Is Object AndAlso TypeOf Parent Is IFD Then
          CType(Parent, IFD).PageDelete()
        End If
      Catch ex As Exception
        If TypeOf Root Is TiffContainer AndAlso TypeOf Root Is Tiff Then
          CType(Root, Tiff).Error.Raise(-2147221484, Me.GetType.Name & "", Me.GetType.Name & "", Name)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Adds a new page with the specified Name to the end of this IFD.
    ''' </summary>
    ''' <param name="PageName">Name of the new Page/IFD</param>
    ''' <remarks>It is not posible to add a Page in the middle of the TIFF/IFD. (But it is posible to change pages. -> rename pages)</remarks>
    Public Function PageAdd(Optional PageName As String = "") As Boolean
      Dim i As IFD = Child, Prefix As String, li As String, ln As String, a As Integer
      If i Is Nothing Then
        If String.IsNullOrEmpty(PageName) Then
          Prefix = Left(mv_Name, 4)
          li = Mid(mv_Name, 5)
          ln = li
          a = 0
          If IsNumeric(ln) Then a = CInt(ln)
          PageName = Prefix & "" & ln.ToString
        End If
        Child = New IFD(Root, Me, PageName)
        If _PageNr > -1 Then
          Child.PageNr = _PageNr + 1
        End If
        Root.Dirty = True
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Deletes the following Page/IFD specified in the <see cref="Child"/> member.
    ''' </summary>
    ''' <returns></returns>
    Public Function PageDelete() As Boolean
      Dim i As IFD = Child
      If i IsNot Nothing Then
        Child.PageDelete()
        Child = Nothing
        Root.Dirty = True
        Return True
      End If
      Return False
    End Function

#End Region

  End Class

End Namespace
