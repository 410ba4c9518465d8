Namespace RenraRia.Picture
''' <summary>
''' See the standards at <a href="http://www.cipa.jp/english/std/std-sec.html">Japanese Standards Association (JSA)</a>.
''' </summary>
<DebuggerDisplay("MPEntry: ByteOrder={_ByteOrder}, ImageOffset={_ImageOffset}, ImageSize={_ImageSize}")>
Public Class MPEntry
   ''' <summary>Byte order an entry takes by default (little-endian).</summary>
   Public Const LE As String = "II"
   ''' <summary>The Attributes of the contained image.</summary>
   Public Property ImageAttribute() As UInteger
   ''' <summary>The size of the contained image in bytes.</summary>
   Public Property ImageSize() As Integer
   ''' <summary>The offset to the contained image.</summary>
   Public Property ImageOffset() As Integer
   ''' <summary>The number of the entry of the first dependent child image of this parent image. If there are no dependent images the value should be ZERO.</summary>
   Public Property DependentImage1EntryNo() As Integer
   ''' <summary>The number of the entry of the second dependent child image of this parent image. If there are no dependent images the value should be ZERO.</summary>
   Public Property DependentImage2EntryNo() As Integer
   ''' <summary>The byte order <c>II</c> or <c>MM</c>. The standard request the <c>II</c> but dependent on the camera this may be wrongly set.</summary>
   Public Property ByteOrder() As String = LE
   ''' <summary>The default constructor initialize the ByteOrder here with standard LE. All other values are initialized with default values.</summary>
   Sub New()
   End Sub
   ''' <summary>Constructor reading the data out of a <c>Binary</c>.</summary>
   Sub New(ByVal Data As Binary)
      _ByteOrder = Data.ByteOrder
      _ImageAttribute = Data.getUInteger(0) : _ImageSize = Data.getInteger(4) : _ImageOffset = Data.getInteger(8)
      _DependentImage1EntryNo = Data.getUShort(12) : _DependentImage2EntryNo = Data.getUShort(14)
   End Sub
   ''' <summary>Constructor reading the data out of a <c>Binary</c> with <c>IFDOffset</c> as starting position.</summary>
   Sub New(ByVal Data As Binary, ByRef IFDOffset As Integer)
      _ByteOrder = Data.ByteOrder
      _ImageAttribute = Data.getUInteger(IFDOffset) : _ImageSize = Data.getInteger(IFDOffset + 4) : _ImageOffset = Data.getInteger(IFDOffset + 8)
      _DependentImage1EntryNo = Data.getUShort(IFDOffset + 12) : _DependentImage2EntryNo = Data.getUShort(IFDOffset + 14)
      IFDOffset += &H10
   End Sub
   ''' <summary>
   ''' Returns the required data to be written into the file and Me.
   ''' I recommended because otherwise the fileformat standards always could change and you forgot to change your code here.
   ''' </summary>
   ''' <param name="ByteOrder">Optional; the byte order to use if differs from <c>Me.ByteOrder</c>.</param>
   Public Function Data(Optional ByVal ByteOrder As String = Nothing) As Binary
      If String.IsNullOrEmpty(ByteOrder) Then ByteOrder = _ByteOrder
      Dim lData As New Binary(, ByteOrder)
      With lData
         .Resize(&H10)
         .setUInteger(0, _ImageAttribute) : .setInteger(4, _ImageSize) : .setInteger(8, _ImageOffset)
         .setUShort(&HC, CUShort(_DependentImage1EntryNo)) : .setUShort(&HE, CUShort(_DependentImage2EntryNo))
      End With
      Return lData
   End Function
   ''' <summary>
   ''' Fills the content from Me into <c>Data</c> starting at offset <c>IFDOffset</c>.
   ''' Recommended to be used in place of <c>Data()</c> if you write directly to a file.
   ''' </summary>
   Public Sub Data(ByVal Data As Binary, ByRef IFDOffset As Integer)
      With Data
         Dim b As Boolean = .setUInteger(IFDOffset, _ImageAttribute) : .setInteger(IFDOffset + 4, _ImageSize) : .setInteger(IFDOffset + 8, _ImageOffset)
         .setUShort(IFDOffset + &HC, CUShort(_DependentImage1EntryNo)) : .setUShort(IFDOffset + &HE, CUShort(_DependentImage2EntryNo))
      End With
      IFDOffset += &H10
   End Sub
   ''' <summary>Save an explicit set and get for <c>ImageAttribute</c> in the class with bit <b>29</b> in the value.</summary>
   Public Property FlagRepresentativeImage() As Boolean
      Get
         Return (_ImageAttribute And &H20000000UI) <> 0UI
      End Get
      Set(ByVal Value As Boolean)
         If Value Then _ImageAttribute = _ImageAttribute Or &H20000000UI Else _ImageAttribute = _ImageAttribute And Not &H20000000UI
      End Set
   End Property
   ''' <summary>Save an explicit set and get for <c>ImageAttribute</c> in the class with bit <b>30</b> in the value.</summary>
   Public Property DependentChildImageFlag() As Boolean
      Get
         Return (_ImageAttribute And &H40000000UI) <> 0UI
      End Get
      Set(ByVal Value As Boolean)
         If Value Then _ImageAttribute = _ImageAttribute Or &H40000000UI Else _ImageAttribute = _ImageAttribute And Not &H40000000UI
      End Set
   End Property
   ''' <summary>Save an explicit set and get for <c>ImageAttribute</c> in the class with bit <b>31</b> in the value.</summary>
   Public Property DependentParentImageFlag() As Boolean
      Get
         Return (_ImageAttribute And &H80000000UI) <> 0UI
      End Get
      Set(ByVal Value As Boolean)
         If Value Then _ImageAttribute = _ImageAttribute Or &H80000000UI Else _ImageAttribute = _ImageAttribute And Not &H80000000UI
      End Set
   End Property
   ''' <summary>Save an explicit set and get for <c>ImageAttribute</c> in the class with bits <b>24-26</b> in the value.</summary>
   Public Property ImageDataFormat() As MPFileFormat
      Get
         Return CType((_ImageAttribute >> 24) And 7UI, MPFileFormat)
      End Get
      Set(ByVal Value As MPFileFormat)
         _ImageAttribute = (_ImageAttribute And Not &H7000000UI) Or (CUInt(Value) << 24)
      End Set
   End Property
   ''' <summary>Save an explicit set and get for <c>ImageAttribute</c> in the class with bits <b>0-23</b> in the value.</summary>
   Public Property MPTypeCode() As MPTypeCode
      Get
         Return CType(_ImageAttribute And &HFFFFFFUI, MPTypeCode)
      End Get
      Set(ByVal Value As MPTypeCode)
         _ImageAttribute = (_ImageAttribute And Not &HFFFFFFUI) Or (CUInt(Value) And &HFFFFFFUI)
      End Set
   End Property
   ''' <summary>
   ''' Returns the description of the MPTypeCode.
   ''' Should be used to display the MPTypeCode instead of myMPEntry.MPTypeCode.ToString().
   ''' </summary>
   ''' <param name="MPTypeCode">The <c>MPTypeCode</c> of <c>MPEntry</c> objects.</param>
   ''' <seealso cref="MPEntry"/>
   ''' <seealso cref="MPTypeCode"/>
   Public Shared Function MPTypeCodeDescription(ByVal MPTypeCode As MPTypeCode) As String
      Select Case MPTypeCode
         Case MPTypeCode.Undefined : Return My.Resources.sMPTypeCodeUndefined
         Case MPTypeCode.Baseline_MPIndex : Return My.Resources.sMPTypeCodeBaselineMPIndex
         Case MPTypeCode.LargeThumbnail_Class1 : Return My.Resources.sMPTypeCodeLargeThumbnailClass1
         Case MPTypeCode.LargeThumbnail_Class2 : Return My.Resources.sMPTypeCodeLargeThumbnailClass2
         Case MPTypeCode.MultiFrame_Panorama : Return My.Resources.sMPTypeCodeMultiFramePanorama
         Case MPTypeCode.MultiFrame_Disparity : Return My.Resources.sMPTypeCodeMultiFrameDisparity
         Case MPTypeCode.MultiFrame_Separate : Return My.Resources.sMPTypeCodeMultiFrameSeparate
         Case Else : Return MPTypeCode.ToString()
      End Select
   End Function
End Class
End Namespace
