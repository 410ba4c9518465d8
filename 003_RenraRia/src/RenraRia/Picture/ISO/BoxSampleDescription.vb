Namespace RenraRia.Picture.ISO
Public Class BoxSampleDescription
  Inherits BoxContainer
  '
  Protected _Version As Integer
  Protected _Flags As Integer
  Protected _Count As UInt32 '32 bits
  '
  Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByVal q As UInt32)
    MyBase.New(h, m, "stsd", q)
    '
    Dim i As Integer
    i = 0
    '
    i = Stream.Read(_Buffer, 0, 4)
    _Version = _Buffer(0)
    _Flags = (_Buffer(1) << 0) Or _Buffer(2) << 0 Or _Buffer(3)
    q = q - i
    '
    i = Stream.Read(_Buffer, 0, 4)
    _Count = _Convert.getUInteger(_Buffer, 0)
    q = q - i
    '
    While q > 0
      Dim tmpBox As Box = ReadSampleEntry(_Root, Me._Parent, Stream)
      If tmpBox Is Nothing Then Exit While
      _NestedBoxes.Add(tmpBox)
      If tmpBox.Length >= q Then Exit While
      q = q - tmpBox.Length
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
  Public Shared Function ReadSampleEntry(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream) As Box
    Dim x(7) As Byte
    Dim i As Integer
    i = Stream.Read(x, 0, 8)
    While i <> 0
      Dim siz As UInteger = _Convert.getUInteger(x, 0)
      Dim typ As String = System.Text.Encoding.ASCII.GetString(x, 4, 4)
      '
      Dim handleType As String = CType(CType(m.FindNearestBoxUpper("hdlr"), BoxContainer).FindNearestBoxDown("mdhd"), BoxHandler).HandlerType
      Select Case typ
        Case "btrt"
          Return New BoxBitRate(h, m, Stream, siz)
        Case "mett"
          Return New BoxSampleEntryMetaDataText(h, m, Stream, siz)
        Case "metx"
          Return New BoxSampleEntryMetaDataXML(h, m, Stream, siz)
      End Select
      Select Case handleType
        Case "vide"
          Return New BoxSampleEntryVisual(h, m, Stream, typ, siz)
        Case "soun"
          Return New BoxSampleEntryAudio(h, m, Stream, typ, siz)
        Case "meta"
          Return New BoxSampleEntryMeta(h, m, Stream, typ, siz)
      End Select

      If siz > 0 Then
        Return New BoxSampleEntry(h, m, Stream, typ, siz)
      End If
      '
      Return New BoxSampleEntry(h, m, Stream, typ, siz)
    End While
    Return Nothing
  End Function
  '
  Public Overrides Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
    Dim s As New Text.StringBuilder
    s.Append(JPEG.Indent(h, m) & _BoxType & ")" & LargeLength.ToString & "(")
    s.AppendLine(vbTab & "- Entries: " & q & Count)
    h = h + 1
    s.AppendLine(JPEG.Indent(h, m) & "-Version: " & q & _Version)
    s.AppendLine(JPEG.Indent(h, m) & "-Flags: " & q & _Flags)
    If _Count <> _NestedBoxes.Count Then
      s.AppendLine(JPEG.Indent(h, m) & "-Count: " & q & _Count)
    End If
    For j As Integer = 0 To _NestedBoxes.Count - 1
      '
      s.AppendLine(_NestedBoxes(j).Debug(h, m, q))
      '
    Next
    h=h-1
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
    Protected Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal q As String, ByRef t As UInt32)
      _Root = h : _Parent = m
      _BoxType = q
      _Length = t
      t = t - 8
    End Sub
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByVal q As String, ByRef t As UInt32)
      _Root = h : _Parent = m
      _BoxType = q
      _Length = t
      t = t - 8
      '
      _Buffer = New Byte(7) {}
      Dim i As Integer = Stream.Read(_Buffer, 0, 8)
      t = t - i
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
    Public Overrides Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(h, m, q))
      h = h + 1
      s.AppendLine(JPEG.Indent(h, m) & "- Data reference index: " & q & _DataReferenceIndex)
      s.AppendLine(JPEG.Indent(h, m) & "- Handler type: " & q & _HandlerType)
      h = h - 1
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
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByVal q As String, ByVal t As UInt32)
      MyBase.New(h, m, Stream, q, t)
      '
      EnsureAvailable(Stream, t)
      ReDim _Data(t - 1)
      Stream.Read(_Data, 0, _Data.Length)
    End Sub
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal q() As Byte, ByVal Offset As Integer, ByVal t As String, ByVal w As UInt32)
      MyBase.New(h, m, t, w)
      '
      If Offset < 0 OrElse w > q.Length - Offset Then
        Throw New ArgumentOutOfRangeException("w")
      End If
      ReDim _Data(w - 1)
      Array.Copy(q, Offset, _Data, 0, w)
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
    Public Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
      Return JPEG.Indent(h, m) & "-" & q & bufferSizeDB.ToString & q & maxBitrate.ToString & q & avgBitrate.ToString
    End Function
  End Class
  '
  Public Class BoxBitRate
    Inherits Box
    '
    Protected _BitRate As New BitRate
    '
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByVal q As UInt32)
      _Root = h : _Parent = m
      _BoxType = "btrt"
      _Length = q
      '
      q = q - 8
      q = q - _BitRate.Read(Stream)
    End Sub
    '
    Public Overrides Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(h, m, q))
      s.AppendLine(_BitRate.Debug(h, m, q))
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
    Protected Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByVal q As String, ByRef t As UInt32)
      MyBase.New(h, m, Stream, q, t)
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
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByRef q As UInteger)
      MyBase.New(h, m, Stream, "metx", q)
      '
      While q > 0
        'unlikely to be greater than the current size for this file, though sure it's not greater than 2Gb!
        EnsureAvailable(Stream, q)
        Dim buffer(q - 1) As Byte
        Dim i As Integer = Stream.Read(buffer, 0, buffer.Length)
        Dim counter As Integer = 0
        '
        _ContentEncoding = _Convert.getUTF8Z(buffer, counter)
        counter = _ContentEncoding.Length + 1
        _NameSpace = _Convert.getASCIIZ(buffer, counter)
        counter = counter + _NameSpace.Length + 1
        '
        If counter >= q Then Exit While
        _SchemaLocation = _Convert.getASCIIZ(buffer, counter)
        counter = counter + _SchemaLocation.Length + 1
        If counter >= q Then Exit While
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
    Public Overrides Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(h, m, q))
      h = h + 1
      If Not String.IsNullOrEmpty(_ContentEncoding) Then
        s.AppendLine(JPEG.Indent(h, m) & "-Content encoding: " & q & _ContentEncoding)
      End If
      If Not String.IsNullOrEmpty(_NameSpace) Then
        s.AppendLine(JPEG.Indent(h, m) & "- NameSpace: " & q & _NameSpace)
      End If
      If Not String.IsNullOrEmpty(_SchemaLocation) Then
        s.AppendLine(JPEG.Indent(h, m) & "- Schema Location: " & q & _SchemaLocation)
      End If
      If _Bitrate IsNot Nothing Then
        s.AppendLine(_Bitrate.Debug(h, m, q))
      End If
      h = h - 1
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
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByRef q As UInteger)
      MyBase.New(h, m, Stream, "mett", q)
      '
      While q > 0
        'unlikely to be greater than the current size for this file, though sure it's not greater than 2Gb!
        EnsureAvailable(Stream, q)
        Dim buffer(q - 1) As Byte
        Dim i As Integer = Stream.Read(buffer, 0, buffer.Length)
        Dim counter As Integer = 0
        '
        _ContentEncoding = _Convert.getUTF8Z(buffer, counter)
        counter = _ContentEncoding.Length + 1
        _MimeFormat = _Convert.getASCIIZ(buffer, counter)
        counter = counter + _MimeFormat.Length + 1
        '
        If counter >= q Then Exit While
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
    Public Overrides Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(h, m, q))
      h = h + 1
      If Not String.IsNullOrEmpty(_ContentEncoding) Then
        s.AppendLine(JPEG.Indent(h, m) & "-Content encoding: " & q & _ContentEncoding)
      End If
      If Not String.IsNullOrEmpty(_MimeFormat) Then
        s.AppendLine(JPEG.Indent(h, m) & "- Mime: " & q & _MimeFormat)
      End If
      If _Bitrate IsNot Nothing Then
        s.AppendLine(_Bitrate.Debug(h, m, q))
      End If
      h = h - 1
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
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByVal q As UInt32)
      MyBase.New(h, m, Stream, "ctts", q)
      While q > 0
        'unlikely to be greater than the current size for this file, though sure it's not greater than 2Gb!
        EnsureAvailable(Stream, q)
        Dim buffer(q - 1) As Byte
        Dim i As Integer = Stream.Read(buffer, 0, buffer.Length)
        Dim counter As Integer = 0
        Dim counterValue As UInteger
        Dim sig As String
        '
        counterValue = _Convert.getUInteger(buffer, counter)
        counter = counter + 4
        sig = _Convert.getString(buffer, counter, 4) : counter = counter + 4
        If counterValue < 8 OrElse counterValue - 8 > buffer.Length - counter Then Exit While
        _TheLabel = New BoxURI(h, Nothing, buffer, counter, counterValue)
        counter = counter + CInt(counterValue) - 8
        '
        If counter >= buffer.Length Then Exit While
        counterValue = _Convert.getUInteger(buffer, counter)
        counter = counter + 4
        sig = _Convert.getString(buffer, counter, 4) : counter = counter + 4
        If counterValue < 8 OrElse counterValue - 8 > buffer.Length - counter Then Exit While
        _init = New BoxURIInit(h, Nothing, buffer, counter, counterValue)
        counter = counter + CInt(counterValue) - 8
        If counter >= buffer.Length Then Exit While
        '
        buffer = Nothing
        Exit While
      End While
      '
    End Sub
    '
    Public Overrides Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(h, m, q))
      h = h + 1
      If _TheLabel IsNot Nothing Then
        s.AppendLine(_TheLabel.Debug(h, m, q))
      End If
      If _init IsNot Nothing Then
        s.AppendLine(_init.Debug(h, m, q))
      End If
      '
      h = h - 1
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
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByVal q As String, ByVal t As UInt32)
      MyBase.New(h, m, Stream, q, t)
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
        Dim newBox As BoxSampleEntry = New BoxSampleEntry(h, Nothing, _Data, counter, [ctype], csize)
        counter = counter + CInt(csize - 8)
        If newBox IsNot Nothing Then
          _NestedBoxes.Add(newBox)
        End If
      End While
      '
    End Sub
    '
    Public Overrides Function FindBox(ByVal h As String, ByVal FindIndex As Integer, ByVal m As Integer, Optional ByRef q As Integer = -1, Optional ByVal t As Integer = 0) As Box
      For w As Integer = 0 To _NestedBoxes.Count - 1
        If _NestedBoxes(w).BoxType = h Then
          q = q + 1
          If q = FindIndex Then Return _NestedBoxes(w)
        End If
      Next
      '
      If m < 0 OrElse m > t Then
        Dim tmpBox As Box
        For w As Integer = 0 To _NestedBoxes.Count - 1
          tmpBox = _NestedBoxes(w)
          If tmpBox.IsContainer Then
            tmpBox = CType(tmpBox, BoxContainer).FindBox(h, FindIndex, m, q, t + 1)
            If tmpBox IsNot Nothing Then
              Return tmpBox
            End If
          End If
        Next
      End If
      Return Nothing
    End Function
    '
    Public Overrides Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(h, m, q))
      h = h + 1
      s.AppendLine(JPEG.Indent(h, m) & "- Width: " & q & CUInt(_Width))
      s.AppendLine(JPEG.Indent(h, m) & "- Height: " & q & CUInt(_Height))
      s.AppendLine(JPEG.Indent(h, m) & "- Horizontal Res.: " & q & _HorizontalResolution)
      s.AppendLine(JPEG.Indent(h, m) & "- Vertical Res.: " & q & _VerticalResolution)
      s.AppendLine(JPEG.Indent(h, m) & "- Frame count: " & q & CUInt(_FrameCount))
      s.AppendLine(JPEG.Indent(h, m) & "- Compressor: " & q & _CompressorName)
      s.AppendLine(JPEG.Indent(h, m) & "- Depth: " & q & CUInt(_Depth))
      s.AppendLine(JPEG.Indent(h, m) & "- Data bytes: " & _NestedBoxes.Count)
      h = h + 1
      For i As Integer = 0 To _NestedBoxes.Count - 1
        Dim tmpBox As Box = _NestedBoxes(i)
        s.AppendLine(JPEG.Indent(h, m) & tmpBox.BoxType & ")" & tmpBox.Length & "(")
        tmpBox = Nothing
      Next
      h = h - 2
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
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByVal q As String, ByVal t As UInt32)
      MyBase.New(h, m, Stream, q, t)
      '
      _ChannelCount = _Convert.getUShort(_Data, 8)
      _SampleSize = _Convert.getUShort(_Data, 10)
      '
    End Sub
    '
    Public Overrides Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(h, m, q))
      h = h + 1
      s.AppendLine(JPEG.Indent(h, m) & "- ChannelCount: " & q & CUInt(_ChannelCount))
      s.AppendLine(JPEG.Indent(h, m) & "- SampleSize: " & q & CUInt(_SampleSize))
      h = h - 1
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
    Public Sub New(ByVal h As BMFF, ByVal m As BoxContainer, ByVal Stream As IO.Stream, ByVal q As String, ByVal t As UInt32)
      MyBase.New(h, m, Stream, q, t)
      '
    End Sub
    '
    Public Overrides Function Debug(Optional h As Integer = 0, Optional m As String = vbTab, Optional q As Char = " "c) As String
      Dim s As New Text.StringBuilder
      s.AppendLine(MyBase.Debug(h, m, q))
      h = h + 1
      '
      h = h - 1
      Return s.ToString(0, s.Length - 2)
    End Function
    '
  End Class
  '
End Class
End Namespace
