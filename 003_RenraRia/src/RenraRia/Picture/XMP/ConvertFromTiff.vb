' Copies tags from a Tiff object's first page and its Exif and GPS IFDs into an XMP XmlDocument,
' and removes the matching XMP properties again. The node properties find or create one
' rdf:Description per namespace on first use and cache it. ImportTiffTag and ImportGPSTag each
' read one tag, remove any XMP property of the same prefix and name, then write the new value
' under the matching node, so importing a tag twice leaves one value. Delete walks the tag lists
' in ConvertData and removes the same names the imports write. The shared state is _XML, the
' cached node fields, and the _bExif/_bTiff flags that HasDefinition and the node properties set
' and the parameterless CreateDefinition reads.
Imports RenraRia.Types
Imports RenraRia.Picture
Imports RenraRia.Picture.TiffExtension
Imports RenraRia.Picture.TextExtension
Imports System.Xml

Namespace RenraRia.Picture.XMP
    Partial Public Class ConvertFromTiff
        Inherits ConvertFrom

        ''' <summary>
        ''' Returns the cached exif description. On first access it makes sure the definition named
        ''' by _Def_Exif exists, looks up its rdf:Description, caches it and sets _bExif so the
        ''' parameterless CreateDefinition adds no second exif description. If FindNode returns
        ''' Nothing, the field stays Nothing and the lookup runs again on the next access.
        ''' </summary>
        Protected ReadOnly Property ExifNode As XmlNode
            Get
                If _ExifNode IsNot Nothing Then
                    Return _ExifNode
                Else
                    If Not HasDefinition(_Def_Exif) Then CreateDefinition(_Def_Exif, _URI_Exif)
                    _ExifNode = FindNode("rdf:Description", _Def_Exif)
                    _bExif = True
                    Return _ExifNode
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same lazy pattern as ExifNode, but creates the definition with the ExifEX namespace URI.
        ''' _Def_ExifEX holds the same definition name as _Def_Exif and _Def_aux.
        ''' </summary>
        Protected ReadOnly Property ExifEXNode As XmlNode
            Get
                If _ExifEXNode IsNot Nothing Then
                    Return _ExifEXNode
                Else
                    If Not HasDefinition(_Def_ExifEX) Then CreateDefinition(_Def_ExifEX, _URI_ExifEX)
                    _ExifEXNode = FindNode("rdf:Description", _Def_ExifEX)
                    ' Sets the same _bExif flag that ExifNode sets; there is no separate flag for
                    ' this namespace.
                    _bExif = True
                    Return _ExifEXNode
                End If
            End Get
        End Property

        ''' <summary>
        ''' Lazily finds or creates the tiff description, caches it and sets _bTiff. ImportTiffTag
        ''' reads this property at its start, so the tiff description exists after any import call,
        ''' even when the tag turns out to be absent.
        ''' </summary>
        Protected ReadOnly Property TiffNode As XmlNode
            Get
                If _TiffNode IsNot Nothing Then
                    Return _TiffNode
                Else
                    If Not HasDefinition(_Def_Tiff) Then CreateDefinition(_Def_Tiff, _URI_Tiff)
                    _TiffNode = FindNode("rdf:Description", _Def_Tiff)
                    _bTiff = True
                    Return _TiffNode
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same lazy pattern for the aux namespace. ImportTiffTag uses it for the ImageNumber
        ''' property.
        ''' </summary>
        Protected ReadOnly Property auxNode As XmlNode
            Get
                If _auxNode IsNot Nothing Then
                    Return _auxNode
                Else
                    If Not HasDefinition(_Def_aux) Then CreateDefinition(_Def_aux, _URI_aux)
                    _auxNode = FindNode("rdf:Description", _Def_aux)
                    _bExif = True
                    Return _auxNode
                End If
            End Get
        End Property

        ''' <summary>
        ''' Default property that searches the whole document for an element with local name Name in
        ''' the ExifEX namespace and returns the first match. Only when none exists does it append a
        ''' new exifEX:Name element, with an empty rdf:about attribute, under ExifEXNode. For
        ''' example, the first call with "LensModel" creates the element, and a second call returns
        ''' that same element instead of adding another.
        ''' </summary>
        Default Protected ReadOnly Property NamedEXNode(Name As String) As XmlNode
            Get
                Dim EXNodeList As XmlNodeList = _XML.GetElementsByTagName(Name, _URI_ExifEX)
                Dim EXNodeListCount As Integer = EXNodeList.Count
                Dim iEX As Integer = 0
                ' The body returns element 0 on its first pass, so this works as a single If on a
                ' non-empty list and iEX is never advanced.
                While EXNodeListCount > iEX
                    Return EXNodeList(0)
                End While
                Dim ExEXNode As XmlNode = (ExifEXNode.AppendChild(_XML.CreateElement(_Prefix_ExifEX, Name, _URI_ExifEX)))
                WriteAttribute(ExEXNode, _Prefix_Rdf, "about", _URI_Rdf, "")
                Return ExEXNode
            End Get
        End Property

        ''' <summary>
        ''' Namespace URIs for the XMP schemas this class writes. Only some of them are referenced
        ''' in this class.
        ''' </summary>
        Shared ReadOnly _URI_Exif As String = "http://ns.adobe.com/exif/1.0/"
        Shared ReadOnly _URI_Exif_2_3 As String = "http://ns.adobe.com/exif/2.3/"
        Shared ReadOnly _URI_Exif_2_3_2 As String = "http://cipa.jp/exif/1.0/"
        Shared ReadOnly _URI_Exif_3 As String = "http://ns.adobe.com/exif/3.0/"
        Shared ReadOnly _URI_Tiff As String = "http://ns.adobe.com/tiff/1.0/"
        Shared ReadOnly _URI_aux As String = "http://ns.adobe.com/exif/1.0/aux/"
        ''' <summary>
        ''' The exifEX prefix is bound to the CIPA namespace.
        ''' </summary>
        Shared ReadOnly _URI_ExifEX As String = _URI_Exif_2_3_2
        Shared ReadOnly _Prefix_Exif As String = "exif"
        Shared ReadOnly _Prefix_Tiff As String = "tiff"
        Shared ReadOnly _Prefix_aux As String = "aux"
        Shared ReadOnly _Prefix_ExifEX As String = "exifEX"
        ''' <summary>
        ''' Definition names passed to HasDefinition and CreateDefinition. The exif, exifEX and aux
        ''' entries use the same name string.
        ''' </summary>
        Shared ReadOnly _Def_Exif As String = "exif.xmp"
        Shared ReadOnly _Def_ExifEX As String = "exif.xmp"
        Shared ReadOnly _Def_Tiff As String = "tiff.xmp"
        Shared ReadOnly _Def_aux As String = "exif.xmp"

        ''' <summary>
        ''' Source image. It is set only by the constructor, and CanDoAction reports whether it is
        ''' present; both import methods dereference it without a check.
        ''' </summary>
        Protected _Tiff As Tiff
        ''' <summary>
        ''' True once an exif-style description is known to exist. HasDefinition resets both flags
        ''' and recomputes them, and CreateDefinition skips a namespace whose flag is set.
        ''' </summary>
        Private _bExif As Boolean = False
        Private _bTiff As Boolean = False
        ''' <summary>
        ''' Cached description nodes filled on first access of the matching property; Nothing means
        ''' not looked up yet.
        ''' </summary>
        Private _ExifEXNode As XmlNode = Nothing
        Private _ExifNode As XmlNode = Nothing
        Private _TiffNode As XmlNode = Nothing
        Private _auxNode As XmlNode = Nothing

        ''' <summary>
        ''' A supplied document is kept by reference and edited in place. Passing Nothing starts
        ''' from an empty XmlDocument.
        ''' </summary>
        Public Sub New(ByVal tiffFile As Tiff, ByVal xml As XmlDocument)
            _Tiff = tiffFile
            If xml IsNot Nothing Then _XML = xml Else _XML = New XmlDocument
        End Sub
        ''' <summary>
        ''' Callers should check this before importing: ImportTiffTag and ImportGPSTag would throw a
        ''' NullReferenceException with no Tiff.
        ''' </summary>
        Public Overrides ReadOnly Property CanDoAction As Boolean
            Get
                If _Tiff Is Nothing Then Return False Else Return True
            End Get
        End Property

        ''' <summary>
        ''' Resets both flags and scans every rdf:Description element for xmlns:tiff and xmlns:exif
        ''' declarations. It returns True if either one is found, so a document with only a tiff
        ''' declaration still returns True; CreateDefinition then adds only the part whose flag is
        ''' still False. Any flag set earlier by a node property is overwritten by this scan.
        ''' </summary>
        Public Overrides Function HasDefinition() As Boolean
            _bExif = False
            _bTiff = False
            If _XML IsNot Nothing Then
                For Each node As XmlNode In _XML.GetElementsByTagName("rdf:Description")
                    If node.Attributes IsNot Nothing Then
                        ' The indexer returns Nothing for a missing attribute, and TypeOf Nothing
                        ' Is XmlAttribute is False, so absent declarations leave the flags
                        ' unchanged.
                        If TypeOf (node.Attributes("xmlns:tiff")) Is XmlAttribute Then _bTiff = True
                        If TypeOf (node.Attributes("xmlns:exif")) Is XmlAttribute Then _bExif = True
                    End If
                Next
                Return (_bExif Or _bTiff)
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Adds the tiff and exif descriptions that the flags mark as missing. Call HasDefinition
        ''' first so the flags describe the current document; with both flags set, nothing is done.
        ''' </summary>
        Public Overrides Sub CreateDefinition()
            If _bTiff AndAlso _bExif Then Exit Sub
            Dim rdfNode As XmlNode = FindNode("rdf:RDF")
            ' CreateRoot is called until rdf:RDF can be found, so it must produce that element or
            ' this loop does not end.
            Do While rdfNode Is Nothing
                CreateRoot()
                rdfNode = FindNode("rdf:RDF")
            Loop
            If Not _bTiff Then
                ' The description gets an empty rdf:about (SetAttribute with the rdf namespace
                ' URI) and an xmlns:tiff declaration so tiff-prefixed children resolve.
                Dim DescriptionNode As XmlElement = _XML.CreateElement("rdf:Description", _URI_Rdf)
                DescriptionNode.SetAttribute("about", _URI_Rdf, "")
                DescriptionNode.SetAttribute("xmlns:tiff", _URI_Tiff)
                rdfNode.AppendChild(DescriptionNode)
            End If
            If Not _bExif Then
                Dim ExifNode As XmlElement = _XML.CreateElement("rdf:Description", _URI_Rdf)
                ExifNode.SetAttribute("about", _URI_Rdf, "")
                ExifNode.SetAttribute("xmlns:exif", _URI_Exif)
                rdfNode.AppendChild(ExifNode)
                Dim rdfNodeNode As XmlElement = _XML.CreateElement("rdf:node", _URI_Rdf)
                rdfNodeNode.SetAttribute("about", _URI_Rdf, "")
                rdfNodeNode.SetAttribute("xmlns:exif", _URI_Exif_3)
                rdfNodeNode.AppendChild(ExifNode)
            End If
        End Sub
        ''' <summary>
        ''' Removes every XMP property that the imports would write for the tags in the chosen
        ''' lists: ExifAll and GPSAll when DeleteAllMetaData is True, otherwise Exif and GPS. Each
        ''' case uses the same prefix and name as ImportTiffTag or ImportGPSTag. Tags with no case
        ''' of their own are removed under both the exif and exifEX prefixes.
        ''' </summary>
        Public Overrides Sub Delete(Optional ByVal DeleteAllMetaData As Boolean = False)
            Dim tags As Convert(Of ExifTag)
            If DeleteAllMetaData Then tags = ConvertData.ExifAll Else tags = ConvertData.Exif
            For Each XPTag As ExifTag In tags.ConvertableItems
                ' Tags are matched by their numeric value, so each Case list is a set of tag
                ' numbers.
                Select Case CUShort(XPTag)
                    Case 315
                        RemoveXMPNode(_Prefix_DC, "creator")
                    Case 256, 257, 274, 296, 282, 283, 531, 284, 277, 262, 259
                        RemoveXMPNode(_Prefix_Tiff, XPTag.ToString)
                    Case 258, 319, 532, 318, 529, 530
                        RemoveXMPNode(_Prefix_Tiff, XPTag.ToString)
                    Case 33432
                        RemoveXMPNode(_Prefix_DC, "rights")
                    Case 306
                        RemoveXMPNode(_Prefix_XMP, "CreateDate")
                    Case 270
                        RemoveXMPNode(_Prefix_DC, "description")
                    Case 271, 272
                        RemoveXMPNode(_Prefix_Tiff, XPTag.ToString)
                    ' These two tags are never written by ImportTiffTag, so there is nothing to
                    ' remove.
                    Case 305
                    Case 301
                    Case 18246
                        RemoveXMPNode(_Prefix_XMP, XPTag.ToString)
                    Case 18249
                        RemoveXMPNode(_Prefix_MSPhoto, "Rating")
                    Case 40093
                        RemoveXMPNode(_Prefix_Tiff, XPTag.ToString)
                    Case 40092
                        RemoveXMPNode(_Prefix_Exif, "UserComment")
                    Case 40094
                        RemoveXMPNode(_Prefix_DC, "subject")
                    Case 40095
                        RemoveXMPNode(_Prefix_DC, "title")
                    Case 40091
                        RemoveXMPNode(_Prefix_DC, "XPAuthor")
                    Case 37393 '0x9211
                        RemoveXMPNode(_Prefix_aux, "ImageNumber")
                    Case 42034
                        RemoveXMPNode(_Prefix_aux, "Lens")
                        RemoveXMPNode(_Prefix_aux, "LensInfo")
                        RemoveXMPNode(_Prefix_ExifEX, "LensSpecification")
                    Case 42036
                        RemoveXMPNode(_Prefix_aux, "LensModel")
                        RemoveXMPNode(_Prefix_MSPhoto, "LensModel")
                        RemoveXMPNode(_Prefix_ExifEX, "LensModel")
                    Case 42033
                        RemoveXMPNode(_Prefix_aux, "LensSerialNumber")
                        RemoveXMPNode(_Prefix_MSPhoto, "LensSerialNumber")
                        RemoveXMPNode(_Prefix_ExifEX, "LensSerialNumber")
                    Case 42035
                        RemoveXMPNode(_Prefix_MSPhoto, "LensManufacturer")
                        RemoveXMPNode(_Prefix_ExifEX, "LensMake")
                    Case 37393 '0x9211
                        RemoveXMPNode(_Prefix_aux, "ImageNumber")
                    Case 37387 '0x920B
                        RemoveXMPNode(_Prefix_aux, "FlashCompensation")
                    Case 37382 '0x9206
                        RemoveXMPNode(_Prefix_aux, "SubjectDistance")
                    Case 42032 '42032
                        RemoveXMPNode(_Prefix_aux, "BodySerialNumber")
                        RemoveXMPNode(_Prefix_ExifEX, "BodySerialNumber")
                    Case 40960, 36864 '0xa000, 0x9000
                        RemoveXMPNode(_Prefix_Exif, XPTag.ToString)
                    Case 37385 '0x9209
                        RemoveXMPNode(_Prefix_Exif, XPTag.ToString)
                    Case 37121 '0x9101
                        RemoveXMPNode(_Prefix_Exif, XPTag.ToString)
                    Case 37510 '0x9286
                        RemoveXMPNode(_Prefix_Exif, XPTag.ToString)
                    Case 36867 '0x9003
                        RemoveXMPNode(_Prefix_Exif, XPTag.ToString)
                    Case 36868 '0x9004
                        RemoveXMPNode(_Prefix_Exif, XPTag.ToString)
                    Case 34855 '0x8827
                        RemoveXMPNode(_Prefix_Exif, "ISOSpeedRatings")
                        RemoveXMPNode(_Prefix_Exif, "ISOSpeedRatings")
                    ' These are removed from both the exif and exifEX namespaces.
                    Case 34868, 34869, 34867, 34865, 34866, 34864 '0x8834, 0x8835, 0x8833, 0x8831, 0x8832, 0x8830
                        RemoveXMPNode(_Prefix_Exif, XPTag.ToString)
                        RemoveXMPNode(_Prefix_ExifEX, XPTag.ToString)
                    Case 37500, 59932, 59933 '0x927c, 0xEA1C, 0xEA1D
                        RemoveXMPNode(_Prefix_Exif, XPTag.ToString)
                    Case Else
                        RemoveXMPNode(_Prefix_Exif, XPTag.ToString)
                        RemoveXMPNode(_Prefix_ExifEX, XPTag.ToString)
                End Select
            Next
            Dim gps As Convert(Of GPSTag)
            If DeleteAllMetaData Then gps = ConvertData.GPSAll Else gps = ConvertData.GPS
            For Each XPTag As GPSTag In gps.ConvertableItems
                ' Every GPS tag except the four Ref tags and DateStamp ends in the same removal of
                ' "GPS" plus the tag name. The listed group and Case Else do the same thing.
                Select Case XPTag
                    ' Reference tags have no property of their own: ImportGPSTag folds them into
                    ' the coordinate strings.
                    Case GPSTag.LatitudeRef, _
                    GPSTag.LongitudeRef, _
                    GPSTag.DestLatitudeRef, _
                    GPSTag.DestLongitudeRef
                    ' The date and the time are stored together under GPSTimeStamp, so this one
                    ' removal covers both.
                    Case GPSTag.DateStamp
                        RemoveXMPNode(_Prefix_Exif, "GPSTimeStamp")
                    Case GPSTag.VersionID, _
                    GPSTag.Latitude, _
                    GPSTag.Longitude, _
                    GPSTag.DestLatitude, _
                    GPSTag.DestLongitude, _
                    GPSTag.TimeStamp, _
                    GPSTag.AltitudeRef, _
                    GPSTag.Altitude, _
                    GPSTag.Satellites, GPSTag.Status, _
                    GPSTag.MeasureMode, GPSTag.DOP, _
                    GPSTag.SpeedRef, GPSTag.Speed, _
                    GPSTag.TrackRef, GPSTag.Track, _
                    GPSTag.ImgDirectionRef, GPSTag.ImgDirection, _
                    GPSTag.MapDate, _
                    GPSTag.DestBearingRef, GPSTag.DestBearing, _
                    GPSTag.DestDistanceRef, GPSTag.DestDistance, _
                    GPSTag.ProcessingMethod, GPSTag.AreaInformation
                        RemoveXMPNode(_Prefix_Exif, "GPS" & XPTag.ToString)
                    Case Else
                        RemoveXMPNode(_Prefix_Exif, "GPS" & XPTag.ToString)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Returns a String for a single value, or a String() of the same length for an array. Each
        ''' string is kept as is when it is 7-bit ASCII or cannot be converted from the default code
        ''' page. It is passed through ConvertUTF82Ansi when it is UTF-8, and kept as is otherwise.
        ''' Non-string values become their ToString. A Nothing value, or a Nothing array element,
        ''' throws a NullReferenceException.
        ''' </summary>
        Public Function TestUTF8AndConvert(Value As Object) As Object
            Dim Tags As Array
            If TypeOf (Value) Is Array Then
                Tags = CType(Value, Array)
                Dim Values(Tags.Length - 1) As String
                For i As Integer = 0 To Values.Length - 1
                    Dim Tag As Object = CType(Value, Array).GetValue(i)
                    If Tag.GetType Is GetType(String) Then
                        ' bdef never changes from True, so each test below is a plain check of the
                        ' helper's result.
                        Dim bdef As Boolean = True
                        If bdef = IsCharSetASCII7(Tag.ToString) Then
                            Values(i) = Tag.ToString
                        ElseIf bdef = (Not CanConvertFromDefault(Tag.ToString)) Then
                            Values(i) = Tag.ToString
                        ElseIf bdef = IsCharSetUTF8(Tag.ToString) Then
                            Values(i) = ConvertUTF82Ansi(Tag.ToString)
                        Else
                            Values(i) = Tag.ToString
                        End If
                    Else
                        Values(i) = Tag.ToString
                    End If
                    Tag = Nothing
                Next
                Return Values
            Else
                Dim Tag As String
                If TypeOf (Value) Is String Then
                    Tag = CType(Value, String)
                    If True = IsCharSetASCII7(Tag.ToString) Then
                        Return Tag.ToString
                    ElseIf True = (Not CanConvertFromDefault(Tag.ToString)) Then
                        Return Tag.ToString
                    ElseIf True = IsCharSetUTF8(Tag.ToString) Then
                        Return ConvertUTF82Ansi(Tag.ToString)
                    Else
                        Return Tag.ToString
                    End If
                Else
                    Return Value.ToString
                End If
            End If
        End Function

        ''' <summary>
        ''' Reads the tag from page 0 only and returns quietly if it is absent. Each case removes
        ''' the existing property first, so an import replaces the old value rather than adding a
        ''' second one.
        ''' </summary>
        Public Sub ImportTiffTag(ByVal Tag As ExifTag)
            Dim TiffNode As XmlNode = Me.TiffNode
            Dim iTag = _Tiff.Page(0).Tag(Tag)
            If iTag Is Nothing Then Exit Sub
            With iTag
                Select Case CType(Tag, ExifTag)
                    Case 315
                        RemoveXMPNode(_Prefix_DC, "creator")
                        WriteElement(DCNode, _Prefix_DC, "creator", _URI_DC, .Value)
                    ' Written with WriteProperty under the tiff prefix, using the enum name of the
                    ' tag as the property name.
                    Case 256, 257, 274, 296, 282, 283, 531, 284, 277, 262, 259
                        RemoveXMPNode(_Prefix_Tiff, CType(.Tag, ExifTag).ToString)
                        WriteProperty(TiffNode, _Prefix_Tiff, CType(.Tag, ExifTag).ToString, _URI_Tiff, .Value)
                    ' Same naming as the group above, but written with WriteElement.
                    Case 258, 319, 532, 318, 529, 530
                        RemoveXMPNode(_Prefix_Tiff, CType(.Tag, ExifTag).ToString)
                        WriteElement(TiffNode, _Prefix_Tiff, CType(.Tag, ExifTag).ToString, _URI_Tiff, .Value)
                    Case 33432
                        RemoveXMPNode(_Prefix_DC, "rights")
                        ' The value is trimmed of NUL and space characters at both ends, then
                        ' split on NUL. With two or more parts, the second part replaces the
                        ' first. For example, "Photographer\0Editor" yields rights "Editor", while
                        ' "Photographer" alone yields "Photographer".
                        Dim strArr() As String = CStr(.Value).Trim(New Char() {Chr(0), Chr(32)}).Split(New Char() {Chr(0)})
                        WriteAlt(DCNode, _Prefix_DC, "rights", _URI_DC, strArr(0))
                        If strArr.Length >= 2 Then
                            RemoveXMPNode(_Prefix_DC, "rights")
                            WriteAlt(DCNode, _Prefix_DC, "rights", _URI_DC, strArr(1))
                        End If
                    ' CreateDate combines this tag with SubSecTime from the Exif IFD. The
                    ' sub-second text is parsed as an integer and added as milliseconds, so "25"
                    ' adds 25 ms, and text that does not parse adds 0. If the date conversion
                    ' throws an ApplicationException, it is swallowed and CreateDate stays
                    ' removed.
                    Case 306
                        RemoveXMPNode(_Prefix_XMP, "CreateDate")
                        Dim subSec As Integer
                        Dim exifIFD As IFD = _Tiff.GetIFDByDef(IFDPos.ExifIFD)
                        If exifIFD IsNot Nothing Then
                            Dim subSecTag = exifIFD.Tag(ExifTag.SubSecTime)
                            If subSecTag IsNot Nothing Then
                                If Integer.TryParse(subSecTag.Value, subSec) = False Then subSec = 0
                            End If
                        End If
                        Try
                            Dim date_time As Date = Picture.ConvertExifDateTimeToDate(CStr(iTag.Value))
                            WriteProperty(XMPNode, _Prefix_XMP, "CreateDate", _URI_XMP, _
                                                  New UTCDateTime(date_time.AddMilliseconds(subSec)).XMPTime)
                        Catch appEx As ApplicationException

                        End Try
                    Case 270
                        RemoveXMPNode(_Prefix_DC, "description")
                        WriteAlt(DCNode, _Prefix_DC, "description", _URI_DC, CStr(.Value))
                    Case 271, 272
                        RemoveXMPNode(_Prefix_Tiff, CType(.Tag, ExifTag).ToString)
                        WriteProperty(Me.TiffNode, _Prefix_Tiff, CType(.Tag, ExifTag).ToString, _URI_Tiff, CStr(.Value))
                    ' These two tags are not mapped to XMP.
                    Case 305
                    Case 301
                    Case 18246
                        RemoveXMPNode(_Prefix_XMP, CType(.Tag, ExifTag).ToString)
                        WriteProperty(XMPNode, _Prefix_XMP, CType(.Tag, ExifTag).ToString, _URI_XMP, .Value)
                    Case 18249
                        RemoveXMPNode(_Prefix_MSPhoto, "Rating")
                        WriteProperty(MSPhotoNode, _Prefix_MSPhoto, "Rating", _URI_MSPhoto, .Value)
                    ' The tiff property of this tag's name is removed only when page 0 has no
                    ' Artist tag. The decoded text then goes to dc:title through WriteElement.
                    Case 40093
                        If _Tiff.GetIFDByDef(IFDPos.Page0).TagExists(ExifTag.Artist) = False Then
                            RemoveXMPNode(_Prefix_Tiff, CType(.Tag, ExifTag).ToString)
                        End If
                        WriteElement(DCNode, _Prefix_DC, "title", _URI_DC, Picture.ConvertXPTagToString(iTag))
                    Case 40092
                        RemoveXMPNode(_Prefix_Exif, "UserComment")
                        WriteAlt(ExifNode, _Prefix_Exif, "UserComment", _URI_Exif, Picture.ConvertXPTagToString(iTag))
                    ' The decoded text is split on semicolons into a bag, so "a;b" becomes the two
                    ' entries "a" and "b".
                    Case 40094
                        Dim strArr() As String = Picture.ConvertXPTagToString(iTag).Split(New Char() {";"c})
                        WriteBag(DCNode, _Prefix_DC, "subject", _URI_DC, strArr)
                    Case 40095
                        RemoveXMPNode(_Prefix_DC, "title")
                        WriteAlt(DCNode, _Prefix_DC, "title", _URI_DC, Picture.ConvertXPTagToString(iTag))
                    Case 40091
                        RemoveXMPNode(_Prefix_DC, "XPAuthor")
                        WriteAlt(DCNode, _Prefix_DC, "XPAuthor", _URI_DC, Picture.ConvertXPTagToString(iTag))
                    Case 37393 '0x9211
                        RemoveXMPNode(_Prefix_aux, "ImageNumber")
                        WriteProperty(auxNode, _Prefix_aux, "ImageNumber", _URI_aux, .Value)
                    Case Else
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Reads the tag from the GPS IFD and returns quietly if that IFD or the tag is missing.
        ''' Reading ExifNode first creates the exif description even when the import then exits.
        ''' Cases mix ExifTag and GPSTag members and match on their numeric values.
        ''' </summary>
        Public Sub ImportGPSTag(ByVal Tag As GPSTag)
            Dim gps_ifd As IFD = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
            If gps_ifd Is Nothing Then Exit Sub
            Dim ExifNode As XmlNode = Me.ExifNode
            Dim gpsIfdTag = gps_ifd.Tag(Tag)
            If gpsIfdTag Is Nothing Then Exit Sub
            With gpsIfdTag
                Select Case CType(.Tag, ExifTag)
                    Case ExifTag.VersionID
                        RemoveXMPNode(_Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString)
                        ' The version bytes are joined with "/" into a single property value.
                        WriteProperty(ExifNode, _Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString, _URI_Exif, Join(CType(.Value, Byte()), "/"))
                    ' Builds a latitude from three values. Degrees and minutes are truncated to
                    ' Integer, seconds stay a Double, and the reference comes from the
                    ' InterOperabilityIndex tag, or "" when that tag is absent. The removal runs
                    ' after the cast, so a value of the wrong type or with fewer than three
                    ' elements throws inside the Try, is swallowed, and keeps the old property.
                    Case ExifTag.InterOperabilityVersion
                        Dim ref As String = ""
                        Dim refTag = gps_ifd.Tag(ExifTag.InterOperabilityIndex)
                        If refTag IsNot Nothing Then ref = refTag.Value
                        Try
                            Dim x As Bruch() = CType(.Value, Bruch())
                            RemoveXMPNode(_Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString)
                            Dim gps_coord = New Latitude(CInt(x(0).toInteger), CInt(x(1).toInteger), x(2).ToDouble, ref)
                            WriteProperty(ExifNode, _Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString, _URI_Exif, gps_coord.ToString(GeoCoordinate.ViewFormat.XMP))
                        Catch ex As Exception

                        End Try
                    ' Same as the latitude case, using LongitudeRef and a Longitude built from the
                    ' three values.
                    Case GPSTag.Longitude
                        Dim ref As String = ""
                        Dim refTag = gps_ifd.Tag(GPSTag.LongitudeRef)
                        If refTag IsNot Nothing Then ref = refTag.Value
                        Try
                            Dim x As Bruch() = CType(.Value, Bruch())
                            RemoveXMPNode(_Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString)
                            Dim gps_coord = New Longitude(CInt(x(0).toInteger), CInt(x(1).toInteger), x(2).ToDouble, ref)
                            WriteProperty(ExifNode, _Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString, _URI_Exif, gps_coord.ToString(GeoCoordinate.ViewFormat.XMP))
                        Catch ex As Exception

                        End Try
                    ' Destination latitude, with its reference taken from DestLatitudeRef.
                    Case GPSTag.DestLatitude
                        Dim ref As String = ""
                        Dim refTag = gps_ifd.Tag(GPSTag.DestLatitudeRef)
                        If refTag IsNot Nothing Then ref = refTag.Value
                        Try
                            Dim x As Bruch() = CType(.Value, Bruch())
                            RemoveXMPNode(_Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString)
                            Dim gps_coord = New Latitude(CInt(x(0).toInteger), CInt(x(1).toInteger), x(2).ToDouble, ref)
                            WriteProperty(ExifNode, _Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString, _URI_Exif, gps_coord.ToString(GeoCoordinate.ViewFormat.XMP))
                        Catch ex As Exception

                        End Try
                    ' Destination longitude, with its reference taken from DestLongitudeRef.
                    Case GPSTag.DestLongitude
                        Dim ref As String = ""
                        Dim refTag = gps_ifd.Tag(GPSTag.DestLongitudeRef)
                        If refTag IsNot Nothing Then ref = refTag.Value
                        Try
                            Dim x As Bruch() = CType(.Value, Bruch())
                            RemoveXMPNode(_Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString)
                            Dim gps_coord = New Longitude(CInt(x(0).toInteger), CInt(x(1).toInteger), x(2).ToDouble, ref)
                            WriteProperty(ExifNode, _Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString, _URI_Exif, gps_coord.ToString(GeoCoordinate.ViewFormat.XMP))
                        Catch ex As Exception

                        End Try
                    ' Reference tags write nothing themselves; the coordinate cases above read
                    ' them.
                    Case GPSTag.LatitudeRef, GPSTag.LongitudeRef, GPSTag.DestLatitudeRef, GPSTag.DestLongitudeRef
                    ' The date's colons become dashes, so "YYYY:MM:DD" becomes "YYYY-MM-DD". When
                    ' a TimeStamp tag exists, "U" and the time follow. Hours and minutes are
                    ' padded to two digits and seconds are written as 00.000, so the values 9, 5
                    ' and 7.5 give "U09;05;07.500". A "[" always ends the string.
                    Case GPSTag.DateStamp
                        Dim gpsDate As String = .Value.ToString.Replace(":"c, "-"c)
                        Dim timeStampTag = gps_ifd.Tag(GPSTag.TimeStamp)
                        If timeStampTag Is Nothing Then
                            gpsDate = gpsDate & "["
                        Else
                            gpsDate = gpsDate & "U"
                            Dim valarr() As Bruch = timeStampTag.Value
                            gpsDate = gpsDate & valarr(0).toInteger.ToString("00") & ";" & _
                                                 valarr(1).toInteger.ToString("00") & ";" & _
                                                 valarr(2).ToDouble.ToString("00.000").Replace(","c, "."c) & "["
                        End If
                        RemoveXMPNode(_Prefix_Exif, "GPSTimeStamp")
                        WriteProperty(ExifNode, _Prefix_Exif, "GPSTimeStamp", _URI_Exif, gpsDate)
                    ' The time is already folded into GPSTimeStamp by the DateStamp case, so
                    ' nothing is written here.
                    Case GPSTag.TimeStamp
                    ' Any other GPS tag is written with its raw value as exif:"GPS" plus the tag
                    ' name.
                    Case Else
                        RemoveXMPNode(_Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString)
                        WriteProperty(ExifNode, _Prefix_Exif, "GPS" & CType(.Tag, GPSTag).ToString, _URI_Exif, .Value)
                        Exit Select
                End Select
            End With
        End Sub

#Region "Protected Function"

        ''' <summary>
        ''' Formats a GPS value by element count: an empty string for zero elements, the value's
        ''' ToString for one, and all elements joined with "!" for more than one.
        ''' </summary>
        Private Function ConvertExifGPSBruch(ByVal gpsTag As IFDTag) As String
            Select Case gpsTag.Length
                Case 0
                    Return ""
                Case 1
                    Return gpsTag.Value.ToString
                Case Else
                    Return Join(CType(gpsTag.Value, Array), "!")
            End Select
        End Function

        ''' <summary>
        ''' Formats one to four rational values with one decimal place each, joined by "°". Decimal
        ''' commas become points, so {48, 8, 30.5} gives "48.0°8.0°30.5". A single value gets "ª"
        ''' appended. With three values where the first two are equal, the second is left out, so
        ''' {5, 5, 30} gives "5.0°30.0".
        ''' </summary>
        Private Function ConvertExifGPSCoord(ByVal gpsTag As IFDTag) As String
            Select Case gpsTag.Length
                Case 0
                    Return ""
                Case 1
                    Dim x As Bruch = CType(gpsTag.Value, Bruch)
                    Return (FormatNumber(x, 1, TriState.True) & "ª").Replace(","c, "."c)
                Case Else
                    Dim x As Bruch() = CType(gpsTag.Value, Bruch())
                    Select Case gpsTag.Length
                        Case 2
                            Return (FormatNumber(CDbl(x(0)), 1, TriState.True) & "°" & FormatNumber(CDbl(x(1)), 1, TriState.True)).Replace(","c, "."c)
                        Case 3
                            If x(0) = x(1) Then
                                Return (FormatNumber(CDbl(x(0)), 1, TriState.True) & "°" & FormatNumber(CDbl(x(2)), 1, TriState.True)).Replace(","c, "."c)
                            Else
                                Return (FormatNumber(CDbl(x(0)), 1, TriState.True) & "°" & FormatNumber(CDbl(x(1)), 1, TriState.True) & "°" & FormatNumber(CDbl(x(2)), 1, TriState.True)).Replace(","c, "."c)
                            End If
                        ' With four or more values, only x(0) through x(3) are used. x(1) and x(3)
                        ' are both dropped when x(0) equals x(1), so {1, 1, 2, 3} gives "1.0°2.0".
                        Case Else
                            Dim coord As String = ""
                            If x(0) = x(1) Then
                                coord = FormatNumber(CDbl(x(0)), 1, TriState.True)
                            Else
                                coord = FormatNumber(CDbl(x(0)), 1, TriState.True) & "°" & FormatNumber(CDbl(x(1)), 1, TriState.True)
                            End If
                            If x(0) = x(1) Then
                                Return (coord & "°" & FormatNumber(CDbl(x(2)), 1, TriState.True)).Replace(","c, "."c)
                            Else
                                Return (coord & "°" & FormatNumber(CDbl(x(2)), 1, TriState.True) & "°" & FormatNumber(CDbl(x(3)), 1, TriState.True)).Replace(","c, "."c)
                            End If
                    End Select
            End Select
        End Function
#End Region

    End Class
End Namespace
