' Reads named regions, such as faces, from the Metadata Working Group region block of an XMP
' document and turns them into MWGRegion objects, then can cut those regions out of a picture as
' separate bitmaps. An instance wraps one XmlDocument, taken either from an XMP Document's
' DataBase or passed in directly. ExportRegions walks that document on each call, and Export
' returns the same result as an array. The shared ExportBitmaps builds its own instance and calls
' ExportRegions. It then maps each matching region's area through the picture's orientation and
' pixel size and draws the covered pixels into a new Bitmap per region, returned as
' ImageRegionInfo pairs. Apart from the wrapped document and the shared parsing culture, no state
' is kept between calls.
Imports RenraRia.Picture

Namespace RenraRia.Picture.XMP
    Public Class XMP_MWG_ExportRegions
        Inherits ConvertTo

#Region "Local Data Members"

        ''' <summary>
        ''' The XMP tree that ExportRegions reads; it may be Nothing, in which case every export
        ''' yields no regions.
        ''' </summary>
        Protected _XMLDocument As Xml.XmlDocument
        ''' <summary>
        ''' Shared by all instances so that fractions such as "0.28" parse with '.' as the decimal
        ''' separator, whatever the thread culture is.
        ''' </summary>
        Protected Shared _ConvertCulture As Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("en-US")

#End Region

#Region "Class Constructors"

        ''' <summary>
        ''' Takes the XmlDocument exposed by the XMP Document's DataBase; nothing is parsed until
        ''' ExportRegions runs.
        ''' </summary>
        Public Sub New(ByVal Picture As RenraRia.Picture.XMP.Document)

            _XMLDocument = Picture.DataBase

        End Sub

        ''' <summary>
        ''' Uses the given XmlDocument as it stands; Nothing is accepted and makes ExportRegions
        ''' return an empty list.
        ''' </summary>
        Public Sub New(ByVal Picture As Xml.XmlDocument)

            _XMLDocument = Picture

        End Sub

#End Region

#Region "Methods"

#Region "Public Methods"

        ''' <summary>
        ''' Runs a full parse on every call and copies the resulting list into a new array, so an
        ''' empty array comes back when no usable region is found.
        ''' </summary>
        Public Function Export() As MWGRegion()

            Return ExportRegions().ToArray

        End Function

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Builds one MWGRegion per rdf:li entry that carries an mwg-rs:Area, scaling fractional
        ''' area values by the image size read from AppliedToDimensions. Every early exit returns
        ''' the same empty list, so callers never receive Nothing.
        ''' </summary>
        Protected Function ExportRegions() As Generic.List(Of MWGRegion)

            Dim Region As Generic.List(Of MWGRegion) = New Generic.List(Of MWGRegion)

            ' Stays 0x0 unless AppliedToDimensions supplies a parsable width or height; a 0x0 size
            ' later stops the region list from being read at all.
            Dim ImageSize As Drawing.Size

            If _XMLDocument Is Nothing Then Return Region

            ' Matching is on the qualified name, so the mwg-rs prefix must appear literally; only
            ' the first RegionInfo found anywhere in the document is read.
            Dim NodeList As Xml.XmlNodeList = _XMLDocument.GetElementsByTagName("mwg-rs:RegionInfo")
            If NodeList.Count = 0 Then Return Region

            Dim NodeRegions As Xml.XmlNode = NodeList.Item(0)
            If NodeRegions Is Nothing Then Return Region

            ' Item returns the first child element with this name, or Nothing when there is none.
            Dim NodeDimensions As Xml.XmlNode = NodeRegions.Item("mwg-rs:AppliedToDimensions")
            If NodeDimensions IsNot Nothing AndAlso TypeOf NodeDimensions Is Xml.XmlElement Then

                Dim AppliedToDimensions As Xml.XmlElement = NodeDimensions
                ' Width comes from the stDim:w attribute when present, parsed with the current
                ' culture's default integer rules.
                Dim NodeAttribute As Xml.XmlAttribute = AppliedToDimensions.Attributes.ItemOf("stDim:w")
                If NodeAttribute IsNot Nothing Then
                    Integer.TryParse(NodeAttribute.Value, ImageSize.Width)
                Else
                    ' Without the attribute, the text of the first rdf:li below
                    ' AppliedToDimensions is used; AllowDecimalPoint with en-US accepts "4000" or
                    ' "4000.0" but rejects "4000.5", which leaves Width at 0.
                    Dim NodeList2 As Xml.XmlNodeList = AppliedToDimensions.GetElementsByTagName("rdf:li")
                    If NodeList2.Count > 0 Then Integer.TryParse(NodeList2.Item(0).FirstChild.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, ImageSize.Width)
                    NodeList2 = Nothing
                End If

                ' Height follows the same rules; when both attributes are missing, width and
                ' height are both read from that same first rdf:li.
                NodeAttribute = AppliedToDimensions.Attributes.ItemOf("stDim:h")
                If NodeAttribute IsNot Nothing Then
                    Integer.TryParse(NodeAttribute.Value, ImageSize.Height)
                Else
                    Dim NodeList2 As Xml.XmlNodeList = AppliedToDimensions.GetElementsByTagName("rdf:li")
                    If NodeList2.Count > 0 Then Integer.TryParse(NodeList2.Item(0).FirstChild.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, ImageSize.Height)
                    NodeList2 = Nothing
                End If

                AppliedToDimensions = Nothing

            End If

            NodeDimensions = NodeRegions.Item("mwg-rs:RegionList")
            ' The list is read only when a RegionList exists and at least one dimension is
            ' nonzero, because Size.IsEmpty is true only for 0x0; otherwise the empty list is
            ' returned at the end.
            If NodeDimensions IsNot Nothing AndAlso Not ImageSize.IsEmpty Then

                ' The container may be a Seq, Bag or Alt, tried in that order, and the first one
                ' found is used.
                Dim analysis As Xml.XmlNode = NodeDimensions.Item("rdf:Seq")
                If analysis Is Nothing Then analysis = NodeDimensions.Item("rdf:Bag")
                If analysis Is Nothing Then analysis = NodeDimensions.Item("rdf:Alt")
                NodeDimensions = analysis

                If NodeDimensions Is Nothing Then Return Region

                ' GetElementsByTagName searches all descendants, so rdf:li elements at any depth
                ' under the container are each treated as a region, in document order.
                Dim xmpRegions As Xml.XmlNodeList = DirectCast(NodeDimensions, Xml.XmlElement).GetElementsByTagName("rdf:li")

                If xmpRegions.Count = 0 Then Return Region

                Dim RegionData As String
                Dim AFData As Tiff.AFData
                Dim Dimensions As Double
                Dim PixelValue As Integer
                Dim value As String
                Dim Description As String
                Dim Name As String
                Dim BarCodeValue As String
                Dim Type As String
                Dim Extensions As String
                Dim title As String
                Dim NamedArea As MWGRegion

                For RegionIndex As Integer = 0 To xmpRegions.Count - 1

                    Dim NodeRegion As Xml.XmlElement = xmpRegions(RegionIndex)

                    ' All per-region values are reset here so nothing from the previous entry
                    ' carries over; because NamedArea starts as Nothing, an entry without an Area
                    ' yields no region.
                    Name = String.Empty
                    Description = String.Empty
                    AFData = Nothing
                    NamedArea = Nothing
                    Type = String.Empty
                    value = String.Empty
                    BarCodeValue = String.Empty
                    Extensions = String.Empty
                    title = String.Empty

                    ' Each direct child of the entry is examined, and then each of that child's
                    ' own children by the same rules, so properties wrapped one level deeper, for
                    ' instance inside an rdf:Description, are also picked up. When a property
                    ' appears more than once, the last one read wins.
                    For Each child As Xml.XmlNode In NodeRegion.ChildNodes

                        ' An exception while reading this child is swallowed, and the scan moves
                        ' on to its children and then the next child, keeping whatever values were
                        ' set before the failure.
                        Try

                            Select Case child.Name
                                Case "mwg-rs:Description" : Description = child.InnerText
                                Case "mwg-rs:Name" : Name = child.InnerText
                                Case "mwg-rs:Type" : Type = child.InnerText
                                Case "mwg-rs:Area"

                                    Dim rdfParseType As Xml.XmlAttribute = child.Attributes.ItemOf("rdf:parseType")
                                    Dim attributeFound As Boolean = True

                                    ' Select Case on True runs the first Case whose expression is
                                    ' True; an Area whose parseType is neither missing nor
                                    ' "Resource" matches no branch and leaves AFData as it was.
                                    Select Case attributeFound

                                        Case rdfParseType Is Nothing OrElse rdfParseType.Value = "Resource"

                                            ' With no child nodes the values sit in attributes;
                                            ' otherwise they are read from child elements.
                                            If child.ChildNodes.Count <= 0 Then

                                                ' For Example:
                                                ' <rdf:li rdf:parseType="Resource">
                                                '   <mwg-rs:Area stArea:x="0.28" stArea:y="0.21" stArea:w="0.25" stArea:h="0.13"/>

                                                For Each Attribute As Xml.XmlAttribute In child.Attributes
                                                    ' Each stArea value is a fraction of the image. For
                                                    ' a 4000x3000 image, x="0.28" gives AFCenter.X =
                                                    ' CInt(1120.0) = 1120 and h="0.13" gives
                                                    ' AFSize.Height = 390. CInt rounds halves to even,
                                                    ' and a value with a sign, exponent or surrounding
                                                    ' space fails to parse and is ignored.
                                                    Select Case Attribute.Name
                                                        Case "stArea:x" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFCenter.X = CInt(ImageSize.Width * Dimensions)
                                                        Case "stArea:y" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFCenter.Y = CInt(ImageSize.Height * Dimensions)
                                                        Case "stArea:w" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFSize.Width = CInt(ImageSize.Width * Dimensions)
                                                        Case "stArea:h" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFSize.Height = CInt(ImageSize.Height * Dimensions)
                                                        ' stArea:d sets a square size from one value, and
                                                        ' both sides are scaled by the image width, so
                                                        ' d="0.1" on a 4000x3000 image gives 400x400.
                                                        Case "stArea:d" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFSize = New Size(CInt(ImageSize.Width * Dimensions), CInt(ImageSize.Width * Dimensions))
                                                    End Select
                                                Next

                                            Else

                                                ' For Example:
                                                '<rdf:li rdf:parseType="Resource">
                                                '  <mwg-rs:Area>
                                                '    <stArea:x>0.112</stArea:x>
                                                '    <stArea:y>0.156</stArea:y>
                                                '    <stArea:w>0.073</stArea:w>
                                                '    <stArea:h>0.125</stArea:h>
                                                '  </mwg-rs:Area>
                                                '</rdf:li>

                                                For Each child2 As Xml.XmlElement In child.ChildNodes

                                                    ' Child elements carry the same fractions as text;
                                                    ' for a 4000x3000 image, <stArea:x>0.112</stArea:x>
                                                    ' gives AFCenter.X = 448.
                                                    RegionData = child2.Name
                                                    Select Case RegionData
                                                        Case "stArea:x" : If Double.TryParse(child2.InnerText, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFCenter.X = CInt(ImageSize.Width * Dimensions)
                                                        Case "stArea:y" : If Double.TryParse(child2.InnerText, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFCenter.Y = CInt(ImageSize.Height * Dimensions)
                                                        Case "stArea:w" : If Double.TryParse(child2.InnerText, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFSize.Width = CInt(ImageSize.Width * Dimensions)
                                                        Case "stArea:h" : If Double.TryParse(child2.InnerText, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFSize.Height = CInt(ImageSize.Height * Dimensions)
                                                        Case "stArea:d" : If Double.TryParse(child2.InnerText, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFSize = New Size(CInt(ImageSize.Width * Dimensions), CInt(ImageSize.Width * Dimensions))
                                                    End Select

                                                Next

                                            End If

                                        Case rdfParseType.Value = "Resource"

                                            ' For Example:
                                            ' <rdf:li rdf:parseType="Resource">
                                            '   <mwg-pdf:Area stArea:h="0.46125" stArea:w="0.302" stArea:x="0.69275" stArea:y="0.24275"/>

                                            For Each Attribute As Xml.XmlAttribute In child.Attributes

                                                RegionData = Attribute.Name
                                                Select Case RegionData
                                                    Case "stArea:x" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFCenter.X = PixelValue
                                                    Case "stArea:y" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFCenter.Y = PixelValue
                                                    Case "stArea:w" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFSize.Width = PixelValue
                                                    Case "stArea:h" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFSize.Height = PixelValue
                                                    Case "stArea:d" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFSize = New Size(PixelValue, PixelValue)
                                                End Select
                                            Next

                                    End Select

                                    ' PictureSize records the dimensions the area was scaled
                                    ' against. AFData is not reset between Areas of one entry, so
                                    ' a later Area only overwrites the fields it sets and replaces
                                    ' NamedArea.
                                    AFData.PictureSize = ImageSize

                                    NamedArea = New MWGRegion(AFData)

                                Case "mwg-rs:Value" : value = child.InnerText
                                Case "mwg-rs:BarCodeValue" : BarCodeValue = child.InnerText
                                Case "mwg-rs:Extensions" : Extensions = child.InnerText
                                Case "dc:title" : title = child.InnerText
                            End Select

                            ' Region properties may also be written as rdf-prefixed attributes on
                            ' the child; these are applied after the element text and so override
                            ' it.
                            If child.Attributes IsNot Nothing Then
                                For Each attrib As Xml.XmlAttribute In child.Attributes
                                    Select Case attrib.Name
                                        Case "rdf:Description" : Description = attrib.Value
                                        Case "rdf:Name" : Name = attrib.Value
                                        Case "rdf:Type" : Type = attrib.Value
                                        Case "rdf:Value" : value = attrib.Value
                                        Case "rdf:BarCodeValue" : BarCodeValue = attrib.Value
                                        Case "rdf:Extensions" : Extensions = attrib.Value
                                        Case "rdf:title" : title = attrib.Value
                                    End Select
                                Next
                            End If

                        Catch
                        End Try

                        ' The same rules are applied one level down, to the children of this
                        ' child, and values found here override those taken from the child itself.
                        For Each child2 As Xml.XmlNode In child.ChildNodes

                            Try

                                Select Case child2.Name
                                    Case "mwg-rs:Description" : Description = child2.InnerText
                                    Case "mwg-rs:Name" : Name = child2.InnerText
                                    Case "mwg-rs:Type" : Type = child2.InnerText
                                    Case "mwg-rs:Area"

                                        Dim rdfParseType As Xml.XmlAttribute = child2.Attributes.ItemOf("rdf:parseType")
                                        Dim attributeFound As Boolean = True

                                        Select Case attributeFound

                                            ' At this depth only the attribute form is read; an
                                            ' Area here whose values are in child elements sets no
                                            ' coordinates, but a region is still created from
                                            ' whatever AFData holds.
                                            Case rdfParseType Is Nothing OrElse rdfParseType.Value = "Resource"

                                                ' For Example:
                                                '<rdf:li rdf:parseType="Resource">
                                                '  <mwg-rs:Area stArea:x="0.177" stArea:y="0.672" stArea:w="0.245" stArea:h="0.29"/>
                                                '</rdf:li>

                                                For Each Attribute As Xml.XmlAttribute In child2.Attributes

                                                    RegionData = Attribute.Name
                                                    Select Case RegionData
                                                        ' For a 4000x3000 image, x="0.177" and w="0.245"
                                                        ' give AFCenter.X = 708 and AFSize.Width = 980.
                                                        Case "stArea:x" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFCenter.X = CInt(ImageSize.Width * Dimensions)
                                                        Case "stArea:y" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFCenter.Y = CInt(ImageSize.Height * Dimensions)
                                                        Case "stArea:w" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFSize.Width = CInt(ImageSize.Width * Dimensions)
                                                        Case "stArea:h" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFSize.Height = CInt(ImageSize.Height * Dimensions)
                                                        Case "stArea:d" : If Double.TryParse(Attribute.Value, Globalization.NumberStyles.AllowDecimalPoint, _ConvertCulture, Dimensions) Then AFData.AFSize = New Size(CInt(ImageSize.Width * Dimensions), CInt(ImageSize.Width * Dimensions))
                                                    End Select
                                                Next

                                            Case rdfParseType.Value = "Resource"

                                                ' For Example:
                                                ' <rdf:li rdf:parseType="Resource">
                                                '   <mwg-pdf:Area stArea:h="0.46125" stArea:w="0.302" stArea:x="0.69275" stArea:y="0.24275"/>

                                                For Each Attribute As Xml.XmlAttribute In child2.Attributes

                                                    RegionData = Attribute.Name
                                                    Select Case RegionData
                                                        Case "stArea:x" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFCenter.X = PixelValue
                                                        Case "stArea:y" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFCenter.Y = PixelValue
                                                        Case "stArea:w" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFSize.Width = PixelValue
                                                        Case "stArea:h" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFSize.Height = PixelValue
                                                        Case "stArea:d" : If Integer.TryParse(Attribute.Value, PixelValue) Then AFData.AFSize = New Size(PixelValue, PixelValue)
                                                    End Select
                                                Next

                                        End Select

                                        AFData.PictureSize = ImageSize

                                        NamedArea = New MWGRegion(AFData)

                                    Case "mwg-rs:Value" : value = child2.InnerText
                                    Case "mwg-rs:BarCodeValue" : BarCodeValue = child2.InnerText
                                    Case "mwg-rs:Extensions" : Extensions = child2.InnerText
                                    Case "dc:title" : title = child2.InnerText
                                End Select

                                If child2.Attributes IsNot Nothing Then
                                    For Each attrib As Xml.XmlAttribute In child2.Attributes
                                        Select Case attrib.Name
                                            Case "rdf:Description" : Description = attrib.Value
                                            Case "rdf:Name" : Name = attrib.Value
                                            Case "rdf:Type" : Type = attrib.Value
                                            Case "rdf:Value" : value = attrib.Value
                                            Case "rdf:BarCodeValue" : BarCodeValue = attrib.Value
                                            Case "rdf:Extensions" : Extensions = attrib.Value
                                            Case "rdf:title" : title = attrib.Value
                                        End Select
                                    Next
                                End If

                            Catch
                            End Try

                        Next

                    Next

                    ' Only entries that produced an Area become regions; a Name, Description or
                    ' Value with no Area is dropped.
                    If NamedArea IsNot Nothing Then

                        NamedArea.Description = Description
                        NamedArea.Name = Name

                        ' The generic Enum.TryParse used here is case-sensitive, so Type must
                        ' match an MWGRegionType member name exactly or be a number; an empty or
                        ' unknown Type falls back to MWGRegionType.Nothing.
                        If Not [Enum].TryParse(Of MWGRegionType)(Type, NamedArea.Type) Then
                            NamedArea.Type = MWGRegionType.Nothing
                        End If

                        ' Value sets flags on the area. "face" sets Active and Preference, "blur"
                        ' sets only Preference, and "pixel" or any other text changes no flag.
                        ' Spaces are trimmed but case must match, and Data is reassigned from
                        ' AFData only when Value is non-blank.
                        If Not String.IsNullOrWhiteSpace(value) Then

                            Select Case value.Trim

                                Case "face"
                                    AFData.Active = True
                                    AFData.Preference = True

                                Case "blur"
                                    AFData.Preference = True

                                Case "pixel"

                            End Select

                            NamedArea.Data = AFData

                        End If

                        NamedArea.Extensions = Extensions
                        NamedArea.BarCodeValue = BarCodeValue
                        NamedArea.Title = title
                        ' Regions are added in the order their rdf:li entries appear.
                        Region.Add(NamedArea)

                    End If

                    NodeRegion = Nothing

                Next

            End If

            Return Region

        End Function

#End Region

        ''' <summary>
        ''' Exports Sub-Images from a Picture based on the passed Regions List from an XMP Document.
        ''' </summary>
        ''' <param name="Picture">The Picture to obtain the Sub-Images from.</param>
        ''' <param name="Type">Only export the Regions with this type.</param>
        ''' <param name="blnKeepTransparency">Indicates whether to keep the transparent areas of a TIFF, by setting this to true; otherwise transparent areas are converted to white.</param>
        ''' <param name="XMPDoc">The XMP Document to extract the Regions Info from. If not passed and this argument is Nothing, then the XMP Data will be read from the Picture (the Picture must be first loaded).</param>
        ''' <param name="AreaNames">Optional. A List of all the Area Names within the XMP Document. If the Names List = Nothing, then no names will be added to the list.</param>
        ''' <param name="AreaTitles">Optional. A List of all the Area Titles within the XMP Document. If the Titles List = Nothing, then no titles will be added to the list.</param>
        ''' <returns>MWG Namespace, Regions (RegionAppliedToDimensions): A list of type ImageRegionInfo containing the region Bitmap, Image(s), and the MWGRegion object with the Area Type, Name, and Title.</returns>
        Public Shared Function ExportBitmaps(ByVal Picture As Picture,
                                             ByVal Type As MWGRegionType,
                                             Optional ByVal blnKeepTransparency As Boolean = False,
                                             Optional ByVal XMPDoc As Xml.XmlDocument = Nothing,
                                             Optional ByRef AreaNames As Generic.List(Of String) = Nothing,
                                             Optional ByRef AreaTitles As Generic.List(Of String) = Nothing) As List(Of ImageRegionInfo)

            ' Returns a list of the Bitmap regions and a list of Bitmap region names and titles

            Dim lst As New Generic.List(Of ImageRegionInfo)

            ' Missing lists are created here and, being ByRef, handed back to the caller; lists
            ' passed in are appended to, never cleared.
            If AreaNames Is Nothing Then AreaNames = New Generic.List(Of String)
            If AreaTitles Is Nothing Then AreaTitles = New Generic.List(Of String)

            ' A filter of Nothing returns an empty result before any metadata or pixels are read.
            If Type = MWGRegionType.Nothing Then Return lst

            ' Without an explicit XMP document the picture's own XMP is used; a picture without
            ' XMP, or a failure while reading it, gives an empty result rather than an exception.
            If XMPDoc Is Nothing Then

                If Picture.HasXMP Then
                    Try
                        XMPDoc = Picture.XMPDocument.DataBase
                    Catch
                        Return lst
                    End Try
                Else
                    Return lst
                End If

            End If

            ' Parsing goes through an instance built on the chosen document, which lets this
            ' shared method reach the protected ExportRegions.
            Dim mwgRegionInfo As New XMP_MWG_ExportRegions(XMPDoc)
            Dim regions As List(Of MWGRegion) = mwgRegionInfo.ExportRegions()
            mwgRegionInfo = Nothing

            If regions.Count = 0 Then Return lst

            Dim originalImage As Drawing.Bitmap
            Dim fullsizeImage As New Drawing.Rectangle

            Try

                ' Frame 0 is the source; if it cannot be obtained, the exception is passed to the
                ' caller after the parsed regions are cleared.
                originalImage = Picture.Bitmap(0UI)

            Catch ex As Exception
                Try
                    Throw ex
                Finally
                    mwgRegionInfo = Nothing
                    regions.Clear()
                End Try
            End Try

            ' fullsizeImage is anchored at (0,0) with the frame's size, and each region is clipped
            ' to it.
            fullsizeImage.Size = originalImage.Size

            Dim PixelFormat As Drawing.Imaging.PixelFormat

            ' 32bppArgb keeps an alpha channel in the cut-outs; 24bppRgb has none.
            If blnKeepTransparency Then
                PixelFormat = Drawing.Imaging.PixelFormat.Format32bppArgb
            Else
                PixelFormat = Drawing.Imaging.PixelFormat.Format24bppRgb
            End If

            Dim Rotation As JPEG.RotateDegrees = JPEG.RotateDegrees.Rotate_0

            ' Stored areas are turned by the picture's orientation before scaling; the mirror
            ' orientations and any value not listed keep Rotate_0.
            Select Case Picture.Orientation
                Case TiffOrientation.Rotate180
                    Rotation = JPEG.RotateDegrees.Rotate_180
                Case TiffOrientation.Rotate90
                    Rotation = JPEG.RotateDegrees.Rotate_90
                Case TiffOrientation.Rotate270
                    Rotation = JPEG.RotateDegrees.Rotate_270
                Case TiffOrientation.MirrorVertical, TiffOrientation.MirrorHorizontalRotate270, TiffOrientation.MirrorHorizontalRotate90
            End Select

            For indexBitmap As Integer = 0 To regions.Count - 1

                Dim XMPRegionInfo As MWGRegion = regions(indexBitmap)

                ' Names and titles are collected for every region, including those the type filter
                ' below skips; blank ones are left out.
                If Not String.IsNullOrWhiteSpace(XMPRegionInfo.Name) Then
                    AreaNames.Add(XMPRegionInfo.Name)
                End If
                If Not String.IsNullOrWhiteSpace(XMPRegionInfo.Title) Then
                    AreaTitles.Add(XMPRegionInfo.Title)
                End If

                ' Types are combined as bit flags, so a region is extracted when it shares any bit
                ' with the filter; a filter holding two types picks regions of either.
                If (XMPRegionInfo.Type And Type) <> 0 Then

                    Dim areaF As Tiff.AFData = XMPRegionInfo.Data
                    ' Rotate and then Scale turn the stored area into a rectangle on the actual
                    ' frame, whose size may differ from the AppliedToDimensions the area was
                    ' measured against.
                    Dim AFData As Tiff.AFData = areaF.Rotate(Rotation)
                    Dim afD As Tiff.AFData = AFData.Scale(originalImage.Size)

                    Dim region As Drawing.Rectangle = afD.Bounds

                    If region.Size.IsEmpty = False Then ' Make sure region size is not = 0 (prevents a new Bitmap from being created if the region size = 0)

                        ' Make sure region is within the bounds of the original Image
                        region = Drawing.Rectangle.Intersect(region, fullsizeImage)

                        ' The local reference is dropped here, and the region is read again
                        ' through regions(indexBitmap) below.
                        XMPRegionInfo = Nothing

                        ' Create a new Bitmap with dimensions to be the same as the current region size
                        Dim bitmap As New Drawing.Bitmap(region.Width, region.Height, PixelFormat)
                        ' The bitmap has the clipped size. For example, a region at X=3900 with
                        ' width 300 on a 4000-pixel-wide frame is clipped to width 100, and the
                        ' drawing below maps that source rectangle onto the whole bitmap at 1:1.
                        Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(bitmap)

                        Try

                            ' SourceOver blends the drawn pixels onto the new bitmap's existing
                            ' content.
                            g.CompositingMode = Drawing.Drawing2D.CompositingMode.SourceOver

                            ' The stored draw type decides the shape. Rectangle copies the whole
                            ' source rectangle, Circle copies only inside the ellipse inscribed in
                            ' the bitmap, and Point draws nothing, which leaves the bitmap as
                            ' created.
                            Select Case regions(indexBitmap).Data.Type

                                Case RenraRia.Picture.Tiff.AFData.DrawType.Rectangle : g.DrawImage(originalImage, New Drawing.Rectangle(Drawing.Point.Empty, bitmap.Size), region, Drawing.GraphicsUnit.Pixel)

                                Case RenraRia.Picture.Tiff.AFData.DrawType.Circle

                                    Using path As New Drawing.Drawing2D.GraphicsPath ' Create an ellipse. 
                                        path.AddEllipse(New Drawing.Rectangle(Drawing.Point.Empty, bitmap.Size))
                                        Using rg As New Drawing.Region(path) ' Clip a region based on the ellipse path.
                                            ' Pixels outside the ellipse are excluded by the clip
                                            ' and keep the bitmap's initial content.
                                            g.Clip = rg
                                            g.DrawImage(originalImage, New Drawing.Rectangle(Drawing.Point.Empty, bitmap.Size), region, Drawing.GraphicsUnit.Pixel) ' Draw something into the g.Clip.
                                            g.Clip.MakeInfinite()
                                        End Using
                                    End Using

                                Case RenraRia.Picture.Tiff.AFData.DrawType.Point

                            End Select

                        Finally
                            ' The Graphics is disposed even if drawing fails, while the bitmap
                            ' itself is handed on in the result.
                            g.Dispose()
                        End Try

                        ' Each entry pairs the cut-out with its region, so Point regions also
                        ' produce an entry holding an undrawn bitmap.
                        lst.Add(New ImageRegionInfo() With {.Image = bitmap, .Region = regions(indexBitmap)})

                    Else
                        ' If the area size is = 0, then no point creating a Bitmap of size 0
                    End If

                End If

            Next

            Return lst

        End Function

#End Region

        ''' <summary>
        ''' A result record for ExportBitmaps that holds a cut-out bitmap together with the
        ''' MWGRegion it was taken from. The bitmap is created by ExportBitmaps and not disposed
        ''' there, so the caller holds the only reference to it.
        ''' </summary>
        Public Class ImageRegionInfo

            ''' <summary>
            ''' Contains a region Bitmap (Image).
            ''' </summary>
            Public Image As Drawing.Bitmap
            ''' <summary>
            ''' Contains the MWGRegion: (An XMP MWG Region {RegionAppliedToDimensions}) containing Type, Name, Title, etc.
            ''' </summary>
            Public Region As MWGRegion

            Public Sub New()
            End Sub

        End Class

    End Class
End Namespace
