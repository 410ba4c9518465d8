Imports RenraRia.Picture.MetaData.ExifTagCollection
Namespace RenraRia.Picture
  ''' <summary>
  ''' JPEG XR IFD has it own unique TIFF tags, the all documented here:
  ''' https://docs.microsoft.com/en-us/windows/win32/wmformat/photoasset-wmp-attributes?source=recommendations
  ''' </summary>
  <DebuggerDisplay("JPEGXRIFDTag({Tag}): Type={ValueType}, Length={Length}, OffsetType={IsOffset}")> Public Class JPEGXRIFDTag
    Inherits IFDTag
#Region "Shared functions"

    ''' <summary> Get the TIFF value type for a given TIFF tag </summary>
    ''' <param name="TagNr">The TIFF tag for which the type is to be retrieved</param>
    ''' <returns>The TIFF type for the <paramref name="TagNr"/></returns>
    Public Shared Function JPEXXRValueType(ByVal TagNr As JPEGXRTAG) As TIFF_IFDType
      Select Case TagNr
        Case JPEGXRTAG.Unknown : Return TIFF_IFDType.UNDEFINED
        Case JPEGXRTAG.DocumentName : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.ImageDescription : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Make : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Model : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Software : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.DateTime : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Artist : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.HostComputer : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.PageName : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.PageNumber : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Copyright : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.XMPMetadata : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.ExifIFDOffset : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.ICCProfile : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.GPSInfoIFDOffset : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
        Case JPEGXRTAG.PixelFormat : Return TIFF_IFDType.BYTE
        Case JPEGXRTAG.Transformation : Return TIFF_IFDType.LONG
        Case JPEGXRTAG.Uncompressed : Return TIFF_IFDType.LONG
        Case JPEGXRTAG.ImageType : Return TIFF_IFDType.LONG
        Case JPEGXRTAG.ImageWidth : Return TIFF_IFDType.LONG
        Case JPEGXRTAG.ImageHeight : Return TIFF_IFDType.LONG
        Case JPEGXRTAG.WidthResolution : Return TIFF_IFDType.FLOAT
        Case JPEGXRTAG.HeightResolution : Return TIFF_IFDType.FLOAT
        Case JPEGXRTAG.ImageOffset : Return TIFF_IFDType.LONG
        Case JPEGXRTAG.ImageByteCount : Return TIFF_IFDType.LONG
        Case JPEGXRTAG.AlphaOffset : Return TIFF_IFDType.LONG
        Case JPEGXRTAG.AlphaByteCount : Return TIFF_IFDType.LONG
        Case JPEGXRTAG.ImageDataDiscard : Return TIFF_IFDType.BYTE
        Case JPEGXRTAG.AlphaDataDiscard : Return TIFF_IFDType.BYTE
        Case JPEGXRTAG.Padding : Return TIFF_IFDType.UNDEFINED
        Case Else : Return IFDTag.TiffValueType(CType(TagNr, ExifTag))
      End Select
    End Function

    ''' <summary> Get the parent IFD for a given TIFF tag </summary>
    ''' <param name="TagNr">The TIFF tag for which the parent IFD is to be retrieved</param>
    ''' <returns>The parent IFD for this <paramref name="TagNr"/></returns>
    Public Shared Function ParentIFD(ByVal TagNr As JPEGXRTAG) As IFDPos
      Select Case TagNr
        Case JPEGXRTAG.Unknown : Return IFDPos.Unknown
        Case JPEGXRTAG.DocumentName : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.ImageDescription : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Make : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Model : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Software : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.DateTime : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Artist : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.HostComputer : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.PageName : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.PageNumber : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.Copyright : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.XMPMetadata : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.ExifIFDOffset : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.ICCProfile : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.GPSInfoIFDOffset : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
        Case JPEGXRTAG.PixelFormat : Return IFDPos.Page
        Case JPEGXRTAG.Transformation : Return IFDPos.Page
        Case JPEGXRTAG.Uncompressed : Return IFDPos.Page
        Case JPEGXRTAG.ImageType : Return IFDPos.Page
        Case JPEGXRTAG.ImageWidth : Return IFDPos.Page
        Case JPEGXRTAG.ImageHeight : Return IFDPos.Page
        Case JPEGXRTAG.WidthResolution : Return IFDPos.Page
        Case JPEGXRTAG.HeightResolution : Return IFDPos.Page
        Case JPEGXRTAG.ImageOffset : Return IFDPos.Page
        Case JPEGXRTAG.ImageByteCount : Return IFDPos.Page
        Case JPEGXRTAG.AlphaOffset : Return IFDPos.Page
        Case JPEGXRTAG.AlphaByteCount : Return IFDPos.Page
        Case JPEGXRTAG.ImageDataDiscard : Return IFDPos.Page
        Case JPEGXRTAG.AlphaDataDiscard : Return IFDPos.Page
        Case JPEGXRTAG.Padding : Return IFDPos.Page
        Case Else : Return IFDTag.ParentIFD(CType(TagNr, ExifTag))
      End Select
    End Function

#End Region

    ''' <summary> Create an instance of the object </summary>
    Public Sub New()
      MyBase.New
    End Sub

    ''' <summary> Create an instance of the object with given value </summary>
    ''' <param name="Tag">The tag number</param>
    ''' <param name="Value">The value (optional)</param>
    ''' <param name="RootDir">The root directory of the metadata container (optional)</param>
    ''' <param name="Parent">The parent IFD (optional)</param>
    ''' <param name="IFDType">The type of value (optional, default: use default type for tag)</param>
    Public Sub New(ByVal Tag As JPEGXRTAG, Optional Value As Object = Nothing, Optional RootDir As TiffContainer = Nothing, Optional Parent As IFD = Nothing, Optional ByVal IFDType As TIFF_IFDType = TIFF_IFDType.Unknown)
      Me.Tag = CType(Tag, ExifTag)
      Me.Root = RootDir
      Me.Parent = Parent
      Dim oIFD = TryCast(Value, IFD)
      If oIFD IsNot Nothing Then
        Dim oTag As IFD = CType(Value, IFD)
        Dim oTiff = TryCast(RootDir, TiffContainer)
        If oTiff IsNot Nothing Then
          oTag.Root = RootDir
        End If
        oTag.Parent = Me
      End If
      If [IFDType] > 0 And [IFDType] < 14 Then
        Me.ValueType = [IFDType]
      Else
        Me.ValueType = JPEXXRValueType(Tag)
        If Me.ValueType = TIFF_IFDType.Unknown AndAlso Me.Root IsNot Nothing Then
          Me.Root.Error.Raise(-2147221484, IFD.ResourceString(IFD.ResourceIndex.TagNoNotKnown), "", "Qťɤ̸С" & Me.Tag.ToString)
        End If
      End If
      mv_Value = ConvertValue(Value)
    End Sub

    ''' <summary> Get/Set the TIFF_TAG Tag number </summary>
    ''' <value>The TIFF tag number</value>
    ''' <returns>The current TIFF tag number</returns>
    ''' <remarks>The Tag number will automatically convert to a TIFF tag number</remarks>
    Public Property XRTag As JPEGXRTAG
      Get
        Return CType(Tag, JPEGXRTAG)
      End Get
      Set
        Tag = CType(Value, ExifTag)
      End Set
    End Property

    ''' <summary> Make a copy of this IFDTag object </summary>
    Public Overrides Function Clone() As Object
      Dim oJPEGXRIFDTag As New JPEGXRIFDTag() With {.Tag = Me.Tag, .ValueType = Me.ValueType, .Value = Me.mv_Value}

      Return oJPEGXRIFDTag
    End Function

  End Class
End Namespace
