' Parses PNG bytes into an ordered list of chunks and writes that list back out as a PNG file.
' While parsing, it keeps references to the chunks it recognises: header, physical size, ICC, XMP,
' Exif and IPTC text profiles, comment and 3D. Before writing, Data folds pending Exif edits into
' either the XMP packet or an Exif text chunk, then writes the signature and every chunk into a
' buffer sized by CalculateSize. StreamData writes the chunk list as it stands, and BaseStreamData
' does the same but leaves out all text chunks. Dirty and InternDirty raise IsChanged only on the
' change from clean to dirty, and they raise DataChanged for each update.
Imports System.Drawing.Imaging
Imports RenraRia.Picture.XMP

Namespace RenraRia.Picture
  ''' <summary>
  ''' Implements the support for the PNG picture format.
  ''' </summary>
  ''' <remarks>If this class used to save the arrangement of the chunks in the original PNG file,
  ''' then the ability of chunks will be limited to change their state to 'dirty'.
  ''' </remarks>
  Partial Public Class PNG
    Implements MetaPicture

    ''' <summary>
    ''' When true, Data sends Exif changes into the XMP packet if no Exif text chunk exists, and
    ''' EncodeXMP does nothing unless it is true.
    ''' </summary>
    Public Shared ConvertExifIPTC2XMP As Boolean = True

    ''' <summary>
    ''' The eight-byte PNG signature: Create compares the first eight bytes of the input with it,
    ''' and each writer puts it at offset 0 before the first chunk.
    ''' </summary>
    Protected Shared FileSignatur As String = Chr(137) & "PNG" &
      Chr(13) & Chr(10) & Chr(26) & Chr(10)

    ''' <summary>
    ''' Code page number of Latin-1, set on each buffer so that chunk keywords and text map one byte
    ''' to one character.
    ''' </summary>
    Protected Shared Latin1 As Integer = 28591

    Protected _HDR As ChunkHeader = Nothing
    Protected _DPI As ChunkDPI = Nothing
    Protected _XMP As Chunk = Nothing
    Protected _ICC As Chunk = Nothing
    Protected _3D As Chunk = Nothing
    Protected _ExifChunk As Chunk = Nothing
    Protected _ExifChunkCompatible As Chunk = Nothing
    ''' <summary>
    ''' Records which text layout holds the Exif profile, either as parsed in Create or as last
    ''' written by Data.
    ''' </summary>
    Protected _ExifCompatibility As ExifCompatibilityMode = ExifCompatibilityMode.None
    Protected WithEvents _Exif As Tiff = Nothing
    Protected _IPTCChunk As Chunk = Nothing
    Protected _IPTCChunkCompatible As Chunk = Nothing
    Protected _Comment As Chunk = Nothing
    ''' <summary>
    ''' Chunks in file order, which every writer follows, so by the PNG standard IHDR must stay
    ''' first and IEND last.
    ''' </summary>
    Protected _Chunks As List(Of Chunk) = New List(Of Chunk)
    ''' <summary>
    ''' Set only when the input started with the PNG signature.
    ''' </summary>
    Protected _Init As Boolean = False
    Protected _UseEXIF3UTFTagTypes As Boolean = False
    Protected _ConvertExif As ConvertFromTiff = Nothing
    Protected _ConvertIPTC As ConvertFromIPTC = Nothing
    Protected _XMPDoc As Document = Nothing
    Protected _Dirty As Boolean = False
    Private _UseICCProfile As Boolean

    Public Sub New()
      UseICCProfile = True
    End Sub

    Public Sub New(Picture As Bitmap)
      UseICCProfile = True
      Me.Picture = Picture
    End Sub

    Public Sub New(Data As Byte())
      UseICCProfile = True
      Create(New Binary(Data, Nothing, PNGLow))
    End Sub

    Public Sub New(Data As Binary)
      UseICCProfile = True
      Create(Data)
    End Sub

    Public Event IsChanged As IsChangedEventHandler
    Public Event DataChanged As DataChangedEventHandler

    Public Overridable Property Dirty As Boolean
      Get
        Return _Dirty
      End Get
      Set(Value As Boolean)
        ' Setting the current value raises nothing, and clearing Dirty never raises an event.
        If _Dirty = Value Then Exit Property
        _Dirty = Value
        If _Dirty Then
          RaiseEvent IsChanged(Me, New EventArgs())
          RaiseEvent DataChanged(Me, New PNGEventArgs(eUpdate.Manual))
        End If
      End Set
    End Property

    ''' <summary>
    ''' Unlike the Dirty setter, this raises DataChanged on every call, passing the chunk and its
    ''' prior value, while IsChanged fires only on the first change.
    ''' </summary>
    Protected Overridable Sub InternDirty(State As eUpdate, Optional cChunk As Chunk = Nothing, Optional ValueOrg As ChunkValue = Nothing)
      If Not _Dirty Then
        _Dirty = True
        RaiseEvent IsChanged(Me, New EventArgs())
      End If
      RaiseEvent DataChanged(Me, New PNGEventArgs(State, cChunk, ValueOrg))
    End Sub

    Public ReadOnly Property BitsPerPixel As Integer
      Get
        Dim gp As ChunkHeader = Nothing

        ' Bits per pixel is bit depth times the samples per pixel, e.g. RGBAlpha at depth 8 gives
        ' 8*4=32 and GrayScaleAlpha at depth 16 gives 32; _HDR must have been read, or this fails.
        Select Case _HDR.ColorType
          Case ChunkHeader.eColorType.GrayScale : gp = _HDR
          Case ChunkHeader.eColorType.GrayScaleAlpha : Return _HDR.BitDepth * 2
          Case ChunkHeader.eColorType.Palette : Return _HDR.BitDepth
          Case ChunkHeader.eColorType.RGB : Return _HDR.BitDepth * 3
          Case ChunkHeader.eColorType.RGBAlpha : Return _HDR.BitDepth * 4
          Case Else : Return _HDR.BitDepth
        End Select

        Return gp.BitDepth
      End Get
    End Property

    Private Sub Create(Data As Binary)
      Dim Cnt As Integer, SkipExifIO As Boolean = False

      If Data Is Nothing Then Exit Sub
      ' Cnt is the read offset after the signature; the loop ends at the end of the data, at IEND,
      ' or when a chunk fails to parse.
      Data.ByteOrder = LoHi

      If FileSignatur.Equals(Data.getASCIIZ(0, 8)) Then
        Data.CodePageNumber = Latin1
        Cnt = 8
        SkipExifIO = False
        Do While Cnt < Data.Count
          Try
            Dim ToAdd As New Chunk(Data, Cnt, Me)

            ' Each chunk is added before its type is examined, so unrecognised chunks are still
            ' kept and written back unchanged.
            _Chunks.Add(ToAdd)
            Select Case ToAdd.ChunkType
              Case "IHDR"
                _HDR = ToAdd.Value
              Case "pHYs"
                _DPI = ToAdd.Value
              Case "cHRM"
                _XMP = ToAdd
              Case "iCCP"
                _ICC = ToAdd
              Case "tEXt"
                ' For text chunks, the null-terminated keyword at the start of the data picks the
                ' role; a later chunk with the same keyword replaces the reference, though both
                ' stay in _Chunks.
                Select Case ToAdd.ChunkData.getASCIIZ(0, 0)
                  Case "Raw profile type APP1" : _IPTCChunk = ToAdd
                  Case "Raw profile type exif" : _ExifChunk = ToAdd : _ExifCompatibility = ExifCompatibilityMode.IxteRio
                End Select
              Case "zTXt", "eXIf"
                Select Case ToAdd.ChunkData.getASCIIZ(0, 0)
                  Case "Raw profile type exif" : _ExifChunkCompatible = ToAdd : _ExifCompatibility = ExifCompatibilityMode.ExifTool
                  Case "Raw profile type APP1" : _IPTCChunkCompatible = ToAdd
                  Case "Comment" : _Comment = ToAdd
                End Select
              Case "iTXt"
                Select Case ToAdd.ChunkData.getASCIIZ(0, 0)
                  Case "XML:com.adobe.xmp" : _XMP = ToAdd
                  Case "Comment" : _Comment = ToAdd
                End Select
              Case "3D\0"
                _3D = ToAdd
              Case "IEND"
                ' Bytes after IEND are ignored, and this flag stops a second IEND from being
                ' appended.
                SkipExifIO = True
                Exit Do
            End Select
          Catch
            ' A malformed chunk ends parsing, and the chunks already read are kept.
            Exit Do
          End Try
        Loop
        ' Input that ended without IEND, either at end of data or after a parse error, gets an
        ' empty IEND so written output is still terminated.
        If Not SkipExifIO Then _Chunks.Add(New Chunk("IEND", New Binary(Nothing, LoHi, "IEND", BinaryCharSet.Default, -1), Nothing))

        _Init = True
      End If
    End Sub

    Private Sub EncodeXMP()
      ' Runs only for a dirty Exif with conversion enabled and no tEXt-style Exif chunk, and the
      ' next branch also returns when a zTXt-style chunk exists.
      If _Exif Is Nothing OrElse Not _Exif.Dirty OrElse Not ConvertExifIPTC2XMP OrElse _ExifChunk IsNot Nothing Then Exit Sub

      If _ExifChunkCompatible Is Nothing Then
        ' The document is built from the current XMP packet, so entries not taken from Exif
        ' survive the conversion.
        _XMPDoc = New Document(XMPData)
      Else
        Exit Sub
      End If

      If _Exif IsNot Nothing Then
        _XMPDoc.SuspendEvents()
        With New ConvertFromTiff(_Exif, _XMPDoc.DataBase())
          ' Delete clears the previously imported Exif entries before Import adds the current
          ' ones, so stale tags do not remain.
          .Delete()
          .Import()
        End With
        _XMPDoc.ResumeEvents()
        XMPData = _XMPDoc.BuildXMP()
        ' Clearing Dirty stops the next Data call from converting the same changes again.
        _Exif.Dirty = False
      End If
    End Sub

    Public Function Data() As Binary
      Dim Idx As Integer, Ret As New Binary(Nothing, LoHi, SJPGC), cIFD As IFD, Profile As Binary

      ' The loop runs at most once because of the Exit While at its end, so it works as a guarded
      ' block.
      While _Exif IsNot Nothing AndAlso _Exif.Dirty
        cIFD = _Exif.GetIFDByDef(IFDPos.ExifIFD)
        If cIFD IsNot Nothing Then
          ' The Exif pixel dimensions are refreshed from the image, and the width and length tags
          ' are removed from page 0.
          cIFD.TagAdd(ExifTag.PixelXDimension, Width)
          cIFD.TagAdd(ExifTag.PixelYDimension, Height)
        End If

        With _Exif.Page(0)
          .TagDelete(ExifTag.ImageWidth)
          .TagDelete(ExifTag.ImageLength)
        End With

        _Exif.DPI = DPI

        ' XMP is used only when no Exif text chunk of either layout exists, and otherwise the
        ' profile is written in the layout chosen by PNGSettings.
        If _ExifChunk Is Nothing AndAlso _ExifChunkCompatible Is Nothing AndAlso ConvertExifIPTC2XMP Then
          EncodeXMP()
        Else

          Select Case PNGSettings.PNGPrivateDataCompatibility
            Case PNGSettings.PNGSettingsCompatibility.IxteRio

              ' IxteRio layout: any ExifTool-style chunk is dropped, and a tEXt chunk is created
              ' or updated in place so it keeps its position.
              If _ExifChunkCompatible IsNot Nothing Then
                If _Chunks.Contains(_ExifChunkCompatible) Then
                  _Chunks.Remove(_ExifChunkCompatible)
                End If
              End If

              If _ExifChunk Is Nothing Then
                _ExifChunk = New Chunk("tEXt", New ChunkBinaryMeta("Raw profile type exif", _Exif.Data()).Data(), Nothing)
                Me.AddChunk(_ExifChunk)
              Else
                _ExifChunk.Value = New ChunkBinaryMeta("Raw profile type exif", _Exif.Data())
              End If

              _ExifCompatibility = ExifCompatibilityMode.IxteRio

            Case PNGSettings.PNGSettingsCompatibility.ExifTool

              ' ExifTool layout: the tEXt chunk is removed, and the profile gets a newline-wrapped
              ' "Exif" header before it is packed into a compressed zTXt chunk.
              If _ExifChunk IsNot Nothing AndAlso _Chunks.Contains(_ExifChunk) Then _Chunks.Remove(_ExifChunk)
              Profile = _Exif.Data()
              Profile.insString(Chr(10) & Chr(10) & "Exif" & Chr(10) & Chr(10), 0)

              If _ExifChunkCompatible Is Nothing Then
                _ExifChunkCompatible = New Chunk("zTXt", New ChunkCompressedTextValue("Raw profile type APP1", ConvertToExifToolProfile("APP1", Profile.toArray())).Data(), Nothing)
                Me.AddChunk(_ExifChunkCompatible)
              Else
                _ExifChunkCompatible.Value = New ChunkCompressedTextValue("Raw profile type APP1", ConvertToExifToolProfile("APP1", Profile.toArray()))
              End If

              _ExifCompatibility = ExifCompatibilityMode.ExifTool

          End Select
        End If

        ' Dirty is cleared after either branch, so unchanged Exif is not written again.
        _Exif.Dirty = False

        Exit While
      End While

      With Ret
        ' The buffer is sized exactly, and Idx starts after the signature and is passed to each
        ' chunk's Write in list order.
        .Resize(CalculateSize())
        .setString(FileSignatur)
        .CodePageNumber = Latin1

        Idx = 8 ' File Signatur

        For Each chk As Chunk In _Chunks
          chk.Write(Ret, Idx)
        Next
      End With

      Return Ret
    End Function

    Public Function CalculateSize() As Integer
      ' The total is 8 for the signature plus each chunk's own size, and it must match what the
      ' writers emit, because they size their buffers from it.
      CalculateSize = 8

      For Each cc As Chunk In _Chunks
        CalculateSize += cc.CalculateSize()
      Next
    End Function

    ''' <summary>
    ''' Unlike Data, this skips the Exif step, so pending Exif edits do not reach the stream.
    ''' </summary>
    Public Function StreamData() As IO.MemoryStream
      Dim Idx As Integer, Ret As New Binary(Nothing, LoHi, SJPGC, BinaryCharSet.Default, -1)

      With Ret
        .Resize(CalculateSize())
        .setString(FileSignatur)
        .CodePageNumber = Latin1

        Idx = 8 ' File Signatur

        For Each chk As Chunk In _Chunks
          chk.Write(Ret, Idx)
        Next

        Return New IO.MemoryStream(.toArray())
      End With
    End Function

    ''' <summary>
    ''' Calculate the size for PNG file without private meta data.
    ''' </summary>
    Public Function CalculateBaseStreamData() As Integer
      CalculateBaseStreamData = 8 ' File Signatur

      For Each cc As Chunk In _Chunks
        ' The empty Case skips the three text chunk types, and this list must stay the same as the
        ' one in BaseStreamData, or the buffer size will not match.
        Select Case cc.Name
          Case "iTXt", "zTXt", "tEXt"
          Case Else : CalculateBaseStreamData += cc.CalculateSize()
        End Select
      Next
    End Function

    ''' <summary>
    ''' Creates a PNG File Data without any private meta data.
    ''' </summary>
    Public Function BaseStreamData() As IO.MemoryStream
      Dim Idx As Integer, Ret As New Binary(Nothing, LoHi, SJPGC, BinaryCharSet.Default, -1)

      With Ret
        .Resize(CalculateBaseStreamData())
        .setString(FileSignatur)
        .CodePageNumber = Latin1

        Idx = 8 ' File Signatur

        For Each Cur As Chunk In _Chunks
          ' Text chunks, which hold XMP, the Exif and IPTC profiles and comments, are skipped,
          ' while pHYs, iCCP and eXIf chunks are kept.
          Select Case Cur.Name
            Case "iTXt", "zTXt", "tEXt"
            Case Else : Cur.Write(Ret, Idx)
          End Select
        Next

        Return New IO.MemoryStream(.toArray())
      End With
    End Function

    Public Shared Function GetEncoderInfo(mimeType As String) As ImageCodecInfo
      ' Static locals cache the last lookup, so a repeated MIME type returns the stored encoder
      ' without scanning again.
      Static LastMimeType As String = SJPGC
      Static LastEncoder As ImageCodecInfo = Nothing

      If mimeType = LastMimeType Then Return LastEncoder

      LastMimeType = mimeType
      Dim j As Integer, encoders As ImageCodecInfo()

      encoders = ImageCodecInfo.GetImageEncoders()
      For j = 0 To encoders.Length - 1
        If encoders(j).MimeType = mimeType Then
          LastEncoder = encoders(j)
          Return LastEncoder
        End If
      Next j

      ' An unmatched MIME type caches Nothing, so repeated calls with it also return Nothing
      ' without scanning.
      LastEncoder = Nothing
      Return LastEncoder
    End Function

  End Class

End Namespace
