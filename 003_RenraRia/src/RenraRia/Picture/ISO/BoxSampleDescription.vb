Namespace RenraRia.Picture.ISO
Public Class BoxSampleDescription
  Inherits BoxContainer
  '
  Protected _Version As Integer
  Protected _Flags As Integer
  Protected _Count As UInt32 '32 bits
  '
  Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Length As UInt32)
    MyBase.New(Root, Parent, "stsd", Length)
    '
    Dim i As Integer
    i = 0
    '
    i = Stream.Read(_Buffer, 0, 4)
    _Version = _Buffer(0)
    _Flags = (_Buffer(1) << 0) Or _Buffer(2) << 0 Or _Buffer(3)
    Length = Length - i
    '
    i = Stream.Read(_Buffer, 0, 4)
    _Count = _Convert.getUInteger(_Buffer, 0)
    Length = Length - i
    '
    While Length > 0
      Dim tmpBox As Box = ReadSampleEntry(_Root, Me._Parent, Stream)
      If tmpBox Is Nothing Then Exit While
      _NestedBoxes.Add(tmpBox)
      If tmpBox.Length >= Length Then Exit While
      Length = Length - tmpBox.Length
    End While
    _NestedBoxes.TrimExcess()
  End Sub
  '
  Private Shared Sub EnsureAvailable(ByVal Stream As IO.Stream, ByVal Count As UInt32)
    If Stream.CanSeek AndAlso Count > Stream.Length - Stream.Position Then
      Throw New IO.EndOfStreamException()
    End If
  End Sub
  '
  Public Shared Function ReadSampleEntry(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream) As Box
    Dim x(7) As Byte
    Dim i As Integer
    i = Stream.Read(x, 0, 8)
    While i <> 0
      Dim siz As UInteger = _Convert.getUInteger(x, 0)
      Dim typ As String = System.Text.Encoding.ASCII.GetString(x, 4, 4)
      '
      Dim handleType As String = CType(CType(Parent.FindNearestBoxUpper("hdlr"), BoxContainer).FindNearestBoxDown("mdhd"), BoxHandler).HandlerType
      Select Case typ
        Case "btrt"
          Return New BoxBitRate(Root, Parent, Stream, siz)
        Case "mett"
          Return New BoxSampleEntryMetaDataText(Root, Parent, Stream, siz)
        Case "metx"
          Return New BoxSampleEntryMetaDataXML(Root, Parent, Stream, siz)
      End Select
      Select Case handleType
        Case "vide"
          Return New BoxSampleEntryVisual(Root, Parent, Stream, typ, siz)
        Case "soun"
          Return New BoxSampleEntryAudio(Root, Parent, Stream, typ, siz)
        Case "meta"
          Return New BoxSampleEntryMeta(Root, Parent, Stream, typ, siz)
      End Select

      If siz > 0 Then
        Return New BoxSampleEntry(Root, Parent, Stream, typ, siz)
      End If
      '
      Return New BoxSampleEntry(Root, Parent, Stream, typ, siz)
    End While
    Return Nothing
  End Function
  '
  Public Overrides Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
    Dim s As New Text.StringBuilder
    s.Append(JPEG.Indent(Indent, IndentString) & _BoxType & ")" & LargeLength.ToString & "(")
    s.AppendLine(vbTab & "- Entries: " & PaddChar & Count)
    Indent = Indent + 1
    s.AppendLine(JPEG.Indent(Indent, IndentString) & "-Version: " & PaddChar & _Version)
    s.AppendLine(JPEG.Indent(Indent, IndentString) & "-Flags: " & PaddChar & _Flags)
    If _Count <> _NestedBoxes.Count Then
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "-Count: " & PaddChar & _Count)
    End If
    For j As Integer = 0 To _NestedBoxes.Count - 1
      '
      s.AppendLine(_NestedBoxes(j).Debug(Indent, IndentString, PaddChar))
      '
    Next
    Indent=Indent-1
    Return s.ToString(0, s.Length - 2)
  End Function
  '
  Public ReadOnly Property KnownCount() As UInt32
    Get
      Return _Count
    End Get
  End Property
  '
  Public MustInherit Class _BoxSampleEntry
    Inherits Box
    '
    '6 bytes: Reserved
    Protected _HandlerType As String
    Protected _HType As HandlerType
    Protected _Reserved(5) As Byte
    Protected _DataReferenceIndex As UInt16 '16 bits
    '
    Protected Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal BoxType As String, ByRef Length As UInt32)
      _Root = Root : _Parent = Parent
      _BoxType = BoxType
      _Length = Length
      Length = Length - 8
    End Sub
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal BoxType As String, ByRef Length As UInt32)
      _Root = Root : _Parent = Parent
      _BoxType = BoxType
      _Length = Length
      Length = Length - 8
      '
      _Buffer = New Byte(7) {}
      Dim i As Integer = Stream.Read(_Buffer, 0, 8)
      Length = Length - i
      '
      Array.Copy(_Buffer, _Reserved, 6)
      _DataReferenceIndex = _Convert.getUShort(_Buffer, 6)
      '
      '
      Dim tmpBoxContainer As BoxContainer = TryCast(Me.FindNearestBoxUpper("hdlr"), BoxContainer)
      If tmpBoxContainer IsNot Nothing Then
        Dim tmpBoxHandler As BoxHandler = CType(tmpBoxContainer.FindNearestBoxDown("mdhd"), BoxHandler)
        If tmpBoxHandler IsNot Nothing Then
          _HandlerType = tmpBoxHandler.HandlerType
          Me._HType = tmpBoxHandler.HType
          tmpBoxHandler = Nothing
        End If
        tmpBoxContainer = Nothing
      End If
    End Sub
    '
    Public Overridable ReadOnly Property DataReferenceIndex() As UInt16
      Get
        Return _DataReferenceIndex
      End Get
    End Property
    '
    Public Overrides Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar))
      Indent = Indent + 1
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Data reference index: " & PaddChar & _DataReferenceIndex)
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Handler type: " & PaddChar & _HandlerType)
      Indent = Indent - 1
      Return s.ToString(0, s.Length - 2)
    End Function
    '
    Public Overridable ReadOnly Property HandlerType() As String
      Get
        Return _HandlerType
      End Get
    End Property
    '
    Public Overridable ReadOnly Property HType() As HandlerType
      Get
        Return _HType
      End Get
    End Property
    '
    Public Overrides ReadOnly Property IsContainer() As Boolean
      Get
        Return False
      End Get
    End Property
    '
  End Class
  '
  Public Class BoxSampleEntry
    Inherits _BoxSampleEntry
    '
    Protected _Data() As Byte
    '
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal BoxType As String, ByVal Length As UInt32)
      MyBase.New(Root, Parent, Stream, BoxType, Length)
      '
      EnsureAvailable(Stream, Length)
      ReDim _Data(Length - 1)
      Stream.Read(_Data, 0, _Data.Length)
    End Sub
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Data() As Byte, ByVal Offset As Integer, ByVal BoxType As String, ByVal Length As UInt32)
      MyBase.New(Root, Parent, BoxType, Length)
      '
      If Offset < 0 OrElse Length > Data.Length - Offset Then
        Throw New ArgumentOutOfRangeException("w")
      End If
      ReDim _Data(Length - 1)
      Array.Copy(Data, Offset, _Data, 0, Length)
    End Sub
    '
  End Class
  '
  Public Class BitRate
    Public bufferSizeDB As UInteger
    Public maxBitrate As UInteger
    Public avgBitrate As UInteger
    '
    Public Sub New()
      '
    End Sub
    '
    Public Function Read(ByVal Stream As IO.Stream) As UInteger
      Dim buffer(11) As Byte
      Stream.Read(buffer, 0, 12)
      bufferSizeDB = _Convert.getUInteger(buffer, 0)
      maxBitrate = _Convert.getUInteger(buffer, 4)
      avgBitrate = _Convert.getUInteger(buffer, 8)
      Return 12
    End Function
    Public Function Read(ByVal Data() As Byte, ByVal Offset As Integer) As UInteger
      bufferSizeDB = _Convert.getUInteger(Data, Offset)
      maxBitrate = _Convert.getUInteger(Data, Offset + 4)
      avgBitrate = _Convert.getUInteger(Data, Offset + 8)
      Return 12
    End Function
    '
    Public Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
      Return JPEG.Indent(Indent, IndentString) & "-" & PaddChar & bufferSizeDB.ToString & PaddChar & maxBitrate.ToString & PaddChar & avgBitrate.ToString
    End Function
  End Class
  '
  Public Class BoxBitRate
    Inherits Box
    '
    Protected _BitRate As New BitRate
    '
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Length As UInt32)
      _Root = Root : _Parent = Parent
      _BoxType = "btrt"
      _Length = Length
      '
      Length = Length - 8
      Length = Length - _BitRate.Read(Stream)
    End Sub
    '
    Public Overrides Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar))
      s.AppendLine(_BitRate.Debug(Indent, IndentString, PaddChar))
      Return s.ToString(0, s.Length - 2)
    End Function
    Public Overrides ReadOnly Property IsContainer() As Boolean
      Get
        Return False
      End Get
    End Property
  End Class
  '
  Public MustInherit Class BoxSampleEntryMetaData
    Inherits _BoxSampleEntry
    '
    Protected Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal BoxType As String, ByRef Length As UInt32)
      MyBase.New(Root, Parent, Stream, BoxType, Length)
    End Sub
    '
  End Class
  '
  Public Class BoxSampleEntryMetaDataXML
    Inherits BoxSampleEntryMetaData
    Protected _ContentEncoding As String 'UTF-8 characters, terminated with a zero
    Protected _NameSpace As String
    '(zero or one instance of this box as defined below)
    Protected _SchemaLocation As String 'UTF-8 characters, terminated with a zero
    'a URL that provides assistance in locating the schema for this data. It is only a hint, and need not directly point to a schema document. 
    '(zero or one instance of this box as defined below)
    Protected _Bitrate As BitRate '(JPEG 2000 only, zero or one instance of this box)
    '
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByRef Length As UInteger)
      MyBase.New(Root, Parent, Stream, "metx", Length)
      '
      While Length > 0
        'unlikely to be greater than the current size for this file, though sure it's not greater than 2Gb!
        EnsureAvailable(Stream, Length)
        Dim buffer(Length - 1) As Byte
        Dim i As Integer = Stream.Read(buffer, 0, buffer.Length)
        Dim counter As Integer = 0
        '
        _ContentEncoding = _Convert.getUTF8Z(buffer, counter)
        counter = _ContentEncoding.Length + 1
        _NameSpace = _Convert.getASCIIZ(buffer, counter)
        counter = counter + _NameSpace.Length + 1
        '
        If counter >= Length Then Exit While
        _SchemaLocation = _Convert.getASCIIZ(buffer, counter)
        counter = counter + _SchemaLocation.Length + 1
        If counter >= Length Then Exit While
        '
        Try
          _Bitrate = New BitRate
          _Bitrate.Read(buffer, counter)
        Catch ex As Exception
          _Bitrate = Nothing
        End Try
        buffer = Nothing
        Exit While
      End While
    End Sub
    '
    Public Overrides Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar))
      Indent = Indent + 1
      If Not String.IsNullOrEmpty(_ContentEncoding) Then
        s.AppendLine(JPEG.Indent(Indent, IndentString) & "-Content encoding: " & PaddChar & _ContentEncoding)
      End If
      If Not String.IsNullOrEmpty(_NameSpace) Then
        s.AppendLine(JPEG.Indent(Indent, IndentString) & "- NameSpace: " & PaddChar & _NameSpace)
      End If
      If Not String.IsNullOrEmpty(_SchemaLocation) Then
        s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Schema Location: " & PaddChar & _SchemaLocation)
      End If
      If _Bitrate IsNot Nothing Then
        s.AppendLine(_Bitrate.Debug(Indent, IndentString, PaddChar))
      End If
      Indent = Indent - 1
      Return s.ToString(0, s.Length - 2)
    End Function
    '
    Public ReadOnly Property ContentEncoding() As String
      Get
        Return _ContentEncoding
      End Get
    End Property
    Public ReadOnly Property [NameSpace]() As String
      Get
        Return _NameSpace
      End Get
    End Property
    Public ReadOnly Property SchemaLocation() As String
      Get
        Return _SchemaLocation
      End Get
    End Property
    '
  End Class
  '
  Public Class BoxSampleEntryMetaDataText
    Inherits BoxSampleEntryMetaData
    '
    Protected _ContentEncoding As String 'UTF-8 characters, terminated with a zero
    Protected _MimeFormat As String 'The Mime type of the media metadata, represented in UTF-8 characters, terminated with a zero. Should follow the IETF standard RFC 6381. And This will allow more mime type...
    Protected _Bitrate As BitRate '(JPEG 2000 only, zero or one instance of this box)
    '
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByRef Length As UInteger)
      MyBase.New(Root, Parent, Stream, "mett", Length)
      '
      While Length > 0
        'unlikely to be greater than the current size for this file, though sure it's not greater than 2Gb!
        EnsureAvailable(Stream, Length)
        Dim buffer(Length - 1) As Byte
        Dim i As Integer = Stream.Read(buffer, 0, buffer.Length)
        Dim counter As Integer = 0
        '
        _ContentEncoding = _Convert.getUTF8Z(buffer, counter)
        counter = _ContentEncoding.Length + 1
        _MimeFormat = _Convert.getASCIIZ(buffer, counter)
        counter = counter + _MimeFormat.Length + 1
        '
        If counter >= Length Then Exit While
        Try
          _Bitrate = New BitRate
          _Bitrate.Read(buffer, counter)
        Catch ex As Exception
          _Bitrate = Nothing
        End Try
        buffer = Nothing
        Exit While
      End While
    End Sub
    '
    Public Overrides Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar))
      Indent = Indent + 1
      If Not String.IsNullOrEmpty(_ContentEncoding) Then
        s.AppendLine(JPEG.Indent(Indent, IndentString) & "-Content encoding: " & PaddChar & _ContentEncoding)
      End If
      If Not String.IsNullOrEmpty(_MimeFormat) Then
        s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Mime: " & PaddChar & _MimeFormat)
      End If
      If _Bitrate IsNot Nothing Then
        s.AppendLine(_Bitrate.Debug(Indent, IndentString, PaddChar))
      End If
      Indent = Indent - 1
      Return s.ToString(0, s.Length - 2)
    End Function
    '
    Public ReadOnly Property ContentEncoding() As String
      Get
        Return _ContentEncoding
      End Get
    End Property
    Public ReadOnly Property Mime() As String
      Get
        Return _MimeFormat
      End Get
    End Property
    '
  End Class
  '
  Public Class BoxSampleEntryMetaURI
    Inherits BoxSampleEntryMetaData
    '
    Protected _TheLabel As BoxURI
    Protected _init As BoxURIInit
    '
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Length As UInt32)
      MyBase.New(Root, Parent, Stream, "ctts", Length)
      While Length > 0
        'unlikely to be greater than the current size for this file, though sure it's not greater than 2Gb!
        EnsureAvailable(Stream, Length)
        Dim buffer(Length - 1) As Byte
        Dim i As Integer = Stream.Read(buffer, 0, buffer.Length)
        Dim counter As Integer = 0
        Dim counterValue As UInteger
        Dim sig As String
        '
        counterValue = _Convert.getUInteger(buffer, counter)
        counter = counter + 4
        sig = _Convert.getString(buffer, counter, 4) : counter = counter + 4
        If counterValue < 8 OrElse counterValue - 8 > buffer.Length - counter Then Exit While
        _TheLabel = New BoxURI(Root, Nothing, buffer, counter, counterValue)
        counter = counter + CInt(counterValue) - 8
        '
        If counter >= buffer.Length Then Exit While
        counterValue = _Convert.getUInteger(buffer, counter)
        counter = counter + 4
        sig = _Convert.getString(buffer, counter, 4) : counter = counter + 4
        If counterValue < 8 OrElse counterValue - 8 > buffer.Length - counter Then Exit While
        _init = New BoxURIInit(Root, Nothing, buffer, counter, counterValue)
        counter = counter + CInt(counterValue) - 8
        If counter >= buffer.Length Then Exit While
        '
        buffer = Nothing
        Exit While
      End While
      '
    End Sub
    '
    Public Overrides Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar))
      Indent = Indent + 1
      If _TheLabel IsNot Nothing Then
        s.AppendLine(_TheLabel.Debug(Indent, IndentString, PaddChar))
      End If
      If _init IsNot Nothing Then
        s.AppendLine(_init.Debug(Indent, IndentString, PaddChar))
      End If
      '
      Indent = Indent - 1
      Return s.ToString(0, s.Length - 2)
    End Function
    '
    Public ReadOnly Property TheLabel() As BoxURI
      Get
        Return _TheLabel
      End Get
    End Property
    Public ReadOnly Property Init() As BoxURIInit
      Get
        Return _init
      End Get
    End Property
    '
  End Class
  '
  Public Class BoxSampleEntryVisual
    Inherits BoxSampleEntry
    '
    Protected _Width As UInt16
    Protected _Height As UInt16
    Protected _HorizontalResolution As Double '32.32 bits; default = 0x00480000;
    Protected _VerticalResolution As Double '32.32 bits; default = 0x00480000;
    'reserved bytes, 32 bits = 0
    Protected _FrameCount As UInt16 'default = 1, indicating the number of frames of video stored in each sample (i.e. video samples do not need to correspond to individual frames of video). In the future, hybrid codecs may store more than one frame per sample. For example, a code may group pictures into "chunks" of temporally adjacent pictures (that are not necessarily consecutive in presentation order) together with appropriate information. Authoring hints for optimum chunk size should be placed in a 'hint'  track.
    'Compressorname
    '(32 bytes; a fixed-width field containing a pascal-style string giving the name of the compressor, with compressor name displayable first then a byte giving the number of actual bytes to be displayed (the remaining bytes are added to bring the fixed-width field to 32 bytes in total); 'null' (0x00) is an acceptable terminator for the displayable text, but the declared number of displayed bytes shall be honoured; 'null' is also an acceptable string to indicate no compressor name has been set (with the pascal byte being zero).)
    Protected _CompressorName As String
    Protected _Depth As UInt16 'uncommpressed format: 0x18 = images with 24 bit color; compressed format: 0x00 = color image
    '
    Protected _NestedBoxes As New List(Of Box)
    '
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal BoxType As String, ByVal Length As UInt32)
      MyBase.New(Root, Parent, Stream, BoxType, Length)
      '
      _Width = _Convert.getUShort(_Data, 16)
      _Height = _Convert.getUShort(_Data, 18)
      '
      Dim tmpA As UShort 'Integer part
      Dim tmpB As UShort 'fractional part
      tmpA = _Convert.getUShort(_Data, 20)
      tmpB = _Convert.getUShort(_Data, 22)
      _HorizontalResolution = tmpA + tmpB / (10 ^ BMFF.GetDigitCount(tmpB)) '0x00480000;
      tmpA = _Convert.getUShort(_Data, 24)
      tmpB = _Convert.getUShort(_Data, 26)
      _VerticalResolution = tmpA + tmpB / (10 ^ BMFF.GetDigitCount(tmpB)) '0x00480000;
      '
      _FrameCount = _Convert.getUShort(_Data, 32)
      _CompressorName = System.Text.Encoding.Default.GetString(_Data, 35, _Data(34))
      _Depth = _Convert.getUShort(_Data, 66)
      'a bitrate box is added to indicates the average size of one frame (a layered frame consists of all layers to be composed for display 
      '.. a Descriptive or Informative Boxes 
      'Colour Info Boxes 
      'Pixel Aspect Info Boxes 
      'Clean Aperture Info Boxes 
      'Mastering Display Colour Volume Info Boxes 
      'Content light Info Boxes 
      'Others may be encountered, and all boxes that have a definition in the QuickTime file format should be assumed to be permitted, if their definition does not restrict them to other containers. 
      'Decoders should skip boxes they do not recognise. See the 'format' field in the visual sample entry, and values of lsr1 indicate the use of the scalability extension boxes. 
      'For JPEG 2000 coding of video, the J2KHeaderBox is required in the VisualSampleEntry, after the required colour and pixel aspect ratio information
      'For details, see Sub-clause 9.5.7.3 – Visual/High Dynamic Range Sample Entries HDR enabled decoders should parse the boxes contained by HDR10SampleEntry or "hev1" and "hvc1" sample entries to obtain SMPTE_ST2086 and CLLI information
      Dim counter As Integer = 70
      Dim csize As UInteger = _Convert.getUInteger(_Data, counter)
      If csize > _Data.Length Then
        counter = counter + 4
      End If
      While counter < _Data.Length - 8
        csize = _Convert.getUInteger(_Data, counter)
        counter = counter + 4
        Dim [ctype] As String = System.Text.Encoding.ASCII.GetString(_Data, counter, 4)
        counter = counter + 4
        If csize < 8 OrElse csize - 8 > _Data.Length - counter Then Exit While
        Dim newBox As BoxSampleEntry = New BoxSampleEntry(Root, Nothing, _Data, counter, [ctype], csize)
        counter = counter + CInt(csize - 8)
        If newBox IsNot Nothing Then
          _NestedBoxes.Add(newBox)
        End If
      End While
      '
    End Sub
    '
    Public Overrides Function FindBox(ByVal BoxID As String, ByVal FindIndex As Integer, ByVal ToDepth As Integer, Optional ByRef _BoxIndex As Integer = -1, Optional ByVal _CurrentDepth As Integer = 0) As Box
      For w As Integer = 0 To _NestedBoxes.Count - 1
        If _NestedBoxes(w).BoxType = BoxID Then
          _BoxIndex = _BoxIndex + 1
          If _BoxIndex = FindIndex Then Return _NestedBoxes(w)
        End If
      Next
      '
      If ToDepth < 0 OrElse ToDepth > _CurrentDepth Then
        Dim tmpBox As Box
        For w As Integer = 0 To _NestedBoxes.Count - 1
          tmpBox = _NestedBoxes(w)
          If tmpBox.IsContainer Then
            tmpBox = CType(tmpBox, BoxContainer).FindBox(BoxID, FindIndex, ToDepth, _BoxIndex, _CurrentDepth + 1)
            If tmpBox IsNot Nothing Then
              Return tmpBox
            End If
          End If
        Next
      End If
      Return Nothing
    End Function
    '
    Public Overrides Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar))
      Indent = Indent + 1
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Width: " & PaddChar & CUInt(_Width))
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Height: " & PaddChar & CUInt(_Height))
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Horizontal Res.: " & PaddChar & _HorizontalResolution)
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Vertical Res.: " & PaddChar & _VerticalResolution)
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Frame count: " & PaddChar & CUInt(_FrameCount))
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Compressor: " & PaddChar & _CompressorName)
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Depth: " & PaddChar & CUInt(_Depth))
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- Data bytes: " & _NestedBoxes.Count)
      Indent = Indent + 1
      For i As Integer = 0 To _NestedBoxes.Count - 1
        Dim tmpBox As Box = _NestedBoxes(i)
        s.AppendLine(JPEG.Indent(Indent, IndentString) & tmpBox.BoxType & ")" & tmpBox.Length & "(")
        tmpBox = Nothing
      Next
      Indent = Indent - 2
      Return s.ToString(0, s.Length - 2)
    End Function
    '
    Public Overridable ReadOnly Property Width() As UInt16
      Get
        Return _Width
      End Get
    End Property
    Public Overridable ReadOnly Property Height() As UInt16
      Get
        Return _Height
      End Get
    End Property
    Public Overridable ReadOnly Property HorizontalResolution() As Double
      Get
        Return _HorizontalResolution
      End Get
    End Property
    Public Overridable ReadOnly Property VerticalResolution() As Double
      Get
        Return _VerticalResolution
      End Get
    End Property
    Public Overridable ReadOnly Property FrameCount() As UInt16
      Get
        Return _FrameCount
      End Get
    End Property
    Public Overridable ReadOnly Property CompressorName() As String
      Get
        Return _CompressorName
      End Get
    End Property
    Public Overridable ReadOnly Property Depth() As UInt16
      Get
        Return _Depth
      End Get
    End Property
    '
  End Class
  '
  Public Class BoxSampleEntryAudio
    Inherits BoxSampleEntry
    '
    Protected _ChannelCount As UInt16
    Protected _SampleSize As UInt16
    'depends on the codec, The Codec Specific Box (for example the Elementary Stream Descriptor, 'esds') is mandatory.. 
    'In the future, audio samples may represent more than one frame, in the same way as may video samples. 
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal BoxType As String, ByVal Length As UInt32)
      MyBase.New(Root, Parent, Stream, BoxType, Length)
      '
      _ChannelCount = _Convert.getUShort(_Data, 8)
      _SampleSize = _Convert.getUShort(_Data, 10)
      '
    End Sub
    '
    Public Overrides Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar))
      Indent = Indent + 1
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- ChannelCount: " & PaddChar & CUInt(_ChannelCount))
      s.AppendLine(JPEG.Indent(Indent, IndentString) & "- SampleSize: " & PaddChar & CUInt(_SampleSize))
      Indent = Indent - 1
      Return s.ToString(0, s.Length - 2)
    End Function
    '
    Public ReadOnly Property ChannelCount() As UInt16
      Get
        Return _ChannelCount
      End Get
    End Property
    Public ReadOnly Property SampleSize() As UInt16
      Get
        Return _SampleSize
      End Get
    End Property
    '
  End Class
  '
  Public Class BoxSampleEntryMeta
    Inherits BoxSampleEntry
    '
    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal BoxType As String, ByVal Length As UInt32)
      MyBase.New(Root, Parent, Stream, BoxType, Length)
      '
    End Sub
    '
    Public Overrides Function Debug(Optional Indent As Integer = 0, Optional IndentString As String = vbTab, Optional PaddChar As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar))
      Indent = Indent + 1
      '
      Indent = Indent - 1
      Return s.ToString(0, s.Length - 2)
    End Function
    '
  End Class
  '
End Class
End Namespace
