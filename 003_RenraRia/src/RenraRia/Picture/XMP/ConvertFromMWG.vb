' Writes an array of region records into an XMP XmlDocument as a block of regions, and can also
' find that block or remove it. Import is the entry point. It makes sure the regions definition
' and node exist, writes the picture dimensions through WriteAppliedToDimensions, gets the region
' container from GetRegionList, and then appends one entry per region in one of three layouts.
' ImportType and ConvertData.ExportLayout choose the layout. WriteAppliedToDimensions must run
' before any AddRegion call because it sets _PicSize, the size every region is scaled to.
' Coordinates are written either as whole pixels or as fractions of the picture size, always
' through the shared en-US culture.
Imports System.Globalization
Imports System.Xml

Namespace RenraRia.Picture.XMP

''' <summary>
''' Every writing member works on _XML, the document set in the constructor. It only creates
''' elements in the regions, area and dimension namespaces declared below, plus RDF-namespace
''' wrapper elements.
''' </summary>
Public Class ConvertFromMWG
    Inherits ConvertFrom

#Region " Variables "
    ''' <summary>
    ''' Regions to write, in output order; the first entry also supplies the picture size used for
    ''' all of them. The array is held by reference, so changes the caller makes to its items show
    ''' up in the next Import.
    ''' </summary>
    Protected _Data As MWGRegion()
    ''' <summary>
    ''' Shared by all instances, and every number this class writes goes through it, so the decimal
    ''' separator is always a point: a fraction of one half is written as "0.500000".
    ''' </summary>
    Protected Shared _ConvertCulture As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")     ' Need to make sure that float values are stores as en-US because Schema validation only likes that format

    ''' <summary>
    ''' Namespace URIs, each paired below with its prefix. The three _Def_ names go to
    ''' CreateDefinition with these URIs, and they are also the attribute names Delete strips from
    ''' the parent node.
    ''' </summary>
    Protected Shared ReadOnly _URI_Regions As String = "http://www.metadataworkinggroup.com/schemas/regions/"
    Protected Shared ReadOnly _URI_stArea As String = "http://ns.adobe.com/xmp/sType/Area#"
    Protected Shared ReadOnly _URI_stDim As String = "http://ns.adobe.com/xmp/sType/Dimensions#"
    ''' <summary>
    ''' Also used as the tag name when HasDefinition and FindNode look up the regions element, and
    ''' as the qualified name of every regions-namespace element this class creates.
    ''' </summary>
    Protected Shared ReadOnly _Prefix_Regions As String = "mwg-rs"
    Protected Shared ReadOnly _Prefix_stArea As String = "stArea"
    Protected Shared ReadOnly _Prefix_stDim As String = "stDim"
    Protected Shared ReadOnly _Def_Regions As String = "Regions"
    Protected Shared ReadOnly _Def_stArea As String = "RegionList"
    Protected Shared ReadOnly _Def_stDim As String = "AppliedToDimensions"

    Protected _MWGNode As XmlNode = Nothing
    ''' <summary>
    ''' Set to Adobe to select the Adobe layout. Nothing in this class assigns it after this
    ''' initializer, and because it is Protected, only this class or a derived one can change it.
    ''' </summary>
    Protected ImportType As eImportType = eImportType.MWG
    Public Enum eImportType
        MWG = 0
        Adobe = 1
    End Enum

    ''' <summary>
    ''' Set only in WriteAppliedToDimensions, from the first region's picture size; until then it is
    ''' an empty Size. Every AddRegion method scales its region to this size.
    ''' </summary>
    Private _PicSize As Size
#End Region

#Region " Constructor "
    ''' <summary>
    ''' A null document is replaced by a new empty XmlDocument, so after construction _XML is never
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal MWG As MWGRegion(), ByVal xmp As XmlDocument)
        _Data = MWG
        If xmp IsNot Nothing Then _XML = xmp Else _XML = New XmlDocument
    End Sub
#End Region 'Constructor

#Region " Properties "
    ''' <summary>
    ''' False when there is no array or it is empty. Import itself still runs with an empty array
    ''' and then removes an existing regions node rather than doing nothing.
    ''' </summary>
    Public Overrides ReadOnly Property CanDoAction As Boolean
        Get
            If _Data Is Nothing OrElse _Data.Length = 0 Then Return False
            Return True
        End Get
    End Property
#End Region 'Properties

#Region " Methods "

    ''' <summary>
    ''' Asks the base CreateDefinition overload for the element that declares the three namespace
    ''' pairs. It then appends a regions element with rdf:parseType Resource unless a child with
    ''' that name already exists, so calling it twice does not add a second regions node.
    ''' </summary>
    Public Overrides Sub CreateDefinition()
        Dim Node As XmlElement = CreateDefinition(New DefinitionPair(_Def_Regions, _URI_Regions),
                                                  New DefinitionPair(_Def_stArea, _URI_stArea),
                                                  New DefinitionPair(_Def_stDim, _URI_stDim))
        Dim XMPNode As XmlElement = Nothing
        If Node.HasChildNodes Then
            For Each XMPNode In Node.ChildNodes
                Select Case XMPNode.Name
                    ' An existing regions child means the definition is complete; leaving here
                    ' skips the append below.
                    Case _Prefix_Regions : Exit Sub
                End Select
            Next
        End If
        XMPNode = Node.AppendChild(_XML.CreateElement(_Prefix_Regions, _URI_Regions))
        ' HasDefinition only recognises a regions element that carries this attribute, so it must
        ' be set for later calls to find the node.
        XMPNode.SetAttribute("rdf:parseType", _URI_Rdf, "Resource")
        XMPNode = Nothing
    End Sub

    ''' <summary>
    ''' Removes the region data from the XMP. If the parent node is left empty it is removed as well.
    ''' </summary>
    ''' <param name="removeAll">Not used by ConvertFromMWG</param>
    Public Overrides Sub Delete(Optional removeAll As Boolean = False)
        ' Returns early when HasDefinition finds no regions element with rdf:parseType, so nothing
        ' below runs on a document without region data.
        If Not HasDefinition() Then Exit Sub

        Dim XMPNode As XmlElement = FindNode(_Prefix_Regions)
        ' The parent is captured before RemoveXMPNode so it can still be cleaned up once the
        ' regions element is gone.
        Dim ParentNode As XmlElement = XMPNode.ParentNode
        RemoveXMPNode(_Prefix_Regions, "xmlns")
        ' RemoveNamedItem returns Nothing and changes nothing when an attribute is absent, so each
        ' of these three lines is harmless on a partial definition.
        ParentNode.Attributes.RemoveNamedItem(_Def_Regions)
        ParentNode.Attributes.RemoveNamedItem(_Def_stArea)
        ParentNode.Attributes.RemoveNamedItem(_Def_stDim)
        Dim List As XmlNodeList = ParentNode.ChildNodes
        ' A parent with no remaining children is removed from its own parent, so the XMP keeps no
        ' empty description element. Attributes alone do not keep it.
        If List Is Nothing OrElse (ParentNode.ChildNodes.Count = 0) Then
            ParentNode.ParentNode.RemoveChild(ParentNode)
        End If
    End Sub

    ''' <summary>
    ''' True only when some element named by _Prefix_Regions carries an rdf:parseType attribute. A
    ''' null document, or a regions element without that attribute, counts as no definition. The
    ''' lookup is by qualified name across the whole document.
    ''' </summary>
    Public Overrides Function HasDefinition() As Boolean
        If _XML Is Nothing Then Return False
        Dim List As XmlNodeList = _XML.GetElementsByTagName(_Prefix_Regions)
        For Each Node As XmlNode In List
            If Not Node.Attributes Is Nothing Then
                Dim Att As XmlAttribute = Node.Attributes("rdf:parseType")
                ' The indexer returns Nothing for a missing attribute, and TypeOf Nothing is
                ' False, so this succeeds only when the attribute exists.
                If TypeOf Att Is XmlAttribute Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' removeAll and metaDataList are not read here. createThumb decides whether the existing
    ''' region list is cleared before the new regions are appended.
    ''' </summary>
    Public Overrides Sub Import(Optional removeAll As Boolean = False, Optional metaDataList As Boolean = False, Optional createThumb As Boolean = True)
        If _XML Is Nothing OrElse _Data Is Nothing OrElse (_XML Is Nothing AndAlso _Data.Length = 0) Then Exit Sub

        Dim RNode As XmlElement          ' Regions node of the XMP
        ' Four cases. No definition and no regions exits untouched. No definition with regions
        ' creates the definition. A definition with no regions removes the regions node and exits.
        ' A definition with regions reuses it.
        Dim HasDef As Boolean = HasDefinition()
        If Not HasDef Then
            If _Data.Length = 0 Then Exit Sub
            CreateDefinition()
        Else
            If _Data.Length = 0 Then
                RemoveXMPNode(_Prefix_Regions, "xmlns")
                Exit Sub
            End If
        End If
        ' CreateDefinition can return early without appending when a regions child already exists,
        ' so the node is looked up again here rather than taken from that call.
        RNode = FindNode(_Prefix_Regions)
        If RNode Is Nothing Then
            ' Fallback for when no regions element is found. A new one is appended to the
            ' description node that FindNode locates for the Regions definition, with
            ' rdf:parseType Resource as in CreateDefinition.
            RNode = FindNode("rdf:Description", _Def_Regions).AppendChild(_XML.CreateElement(_Prefix_Regions, _URI_Regions))
            RNode.SetAttribute("rdf:parseType", _URI_Rdf, "Resource")
        End If
        ' Adobe always writes the dimensions as attributes (Modern); the MWG type passes Auto, so
        ' ConvertData.ExportLayout decides. This call also sets _PicSize, which the AddRegion
        ' calls below depend on.
        If ImportType = eImportType.Adobe Then
            WriteAppliedToDimensions(RNode, ConvertData.Layout.Modern)
        Else
            WriteAppliedToDimensions(RNode)
        End If
        Dim li As XmlElement = GetRegionList(RNode)
        ' With createThumb set, RemoveAll drops every child and attribute of the list element, so
        ' earlier regions are replaced. With it clear, new entries follow the existing ones.
        If createThumb Then li.RemoveAll()
        Select Case ImportType
            Case eImportType.MWG
                ' Only the Modern and Classic layouts add regions. For any other ExportLayout
                ' value the list stays as it is after the clearing above.
                Select Case ConvertData.ExportLayout
                    Case ConvertData.Layout.Modern
                        For DataNum As Integer = 0 To _Data.GetUpperBound(0)
                            AddRegionModern(li, _Data(DataNum))
                        Next
                    Case ConvertData.Layout.Classic
                        For DataNum As Integer = 0 To _Data.GetUpperBound(0)
                            AddRegionClassic(li, _Data(DataNum))
                        Next
                End Select

            Case eImportType.Adobe
                For DataNum As Integer = 0 To _Data.GetUpperBound(0)
                    AddRegionAdobe(li, _Data(DataNum))
                Next

        End Select
    End Sub

    ''' <summary>
    ''' Builds one region entry in the Modern layout: an RDF element with rdf:parseType Resource
    ''' holding an area element whose x, y, d, w, h and unit are attributes. Name, Description,
    ''' Type, FocusUsage, BarCodeValue and Extensions follow as child elements when they have
    ''' content. The finished entry is appended to RDF and returned.
    ''' </summary>
    Private Function AddRegionModern(ByVal RDF As XmlElement, ByVal MWG As MWGRegion) As XmlElement
        Dim RDFR As XmlElement = _XML.CreateElement(_Prefix_Rdf, _URI_Rdf)
        RDFR.SetAttribute("rdf:parseType", _URI_Rdf, "Resource")
        Dim XMP As XmlElement = _XML.CreateElement(_Prefix_Regions, _URI_Regions)
        RDFR.AppendChild(XMP)

        ' Convert the data to the resolution of the full size image
        Dim tData As Tiff.AFData = MWG.Data
        ' Scale converts the region to _PicSize. If the scaled region still has an empty picture
        ' size, values are written as whole pixels; otherwise they are six-decimal fractions of
        ' the picture size. For example, center X 1500 in a 3000-wide picture gives "0.500000".
        ' The diameter is divided by the width, and a Point region writes only x and y.
        Dim iData As Tiff.AFData = tData.Scale(_PicSize)

        ' Area
        If iData.PictureSize.IsEmpty Then
            ' Area Dimensions
            XMP.SetAttribute("stArea:x", _URI_stArea, iData.AFCenter.X.ToString("0", _ConvertCulture))
            XMP.SetAttribute("stArea:y", _URI_stArea, iData.AFCenter.Y.ToString("0", _ConvertCulture))
            Select Case iData.Type
                Case Tiff.AFData.DrawType.Circle
                    ' Area D
                    XMP.SetAttribute("stArea:d", _URI_stArea, iData.Diameter.ToString("0", _ConvertCulture))
                Case Tiff.AFData.DrawType.Rectangle
                    ' Area Width,Height
                    XMP.SetAttribute("stArea:w", _URI_stArea, iData.AFSize.Width.ToString("0", _ConvertCulture))
                    XMP.SetAttribute("stArea:h", _URI_stArea, iData.AFSize.Height.ToString("0", _ConvertCulture))
                Case Tiff.AFData.DrawType.Point
                    ' Do nothing.
            End Select
            ' Area Unit
            XMP.SetAttribute("stArea:unit", _URI_stArea, "pixel")

        Else
            ' Area Dimensions
            XMP.SetAttribute("stArea:x", _URI_stArea, (iData.AFCenter.X / iData.PictureSize.Width).ToString("0.000000", _ConvertCulture))
            XMP.SetAttribute("stArea:y", _URI_stArea, (iData.AFCenter.Y / iData.PictureSize.Height).ToString("0.000000", _ConvertCulture))
            Select Case iData.Type
                Case Tiff.AFData.DrawType.Circle
                    ' Area D
                    XMP.SetAttribute("stArea:d", _URI_stArea, (iData.Diameter / iData.PictureSize.Width).ToString("0.000000", _ConvertCulture))
                Case Tiff.AFData.DrawType.Rectangle
                    ' Area Width,Height
                    XMP.SetAttribute("stArea:w", _URI_stArea, (iData.AFSize.Width / iData.PictureSize.Width).ToString("0.000000", _ConvertCulture))
                    XMP.SetAttribute("stArea:h", _URI_stArea, (iData.AFSize.Height / iData.PictureSize.Height).ToString("0.000000", _ConvertCulture))
                Case Tiff.AFData.DrawType.Point
                    ' Do nothing.
            End Select
            ' Area Unit
            XMP.SetAttribute("stArea:unit", _URI_stArea, "normalized")
        End If

        ' Name
        If Not String.IsNullOrWhiteSpace(MWG.Name) Then
            ' Name and Description are children of the RDF entry, not of the area element, and
            ' blank or whitespace-only values are left out.
            RDFR.AppendChild(_XML.CreateElement("Name", _URI_Regions)).InnerText = MWG.Name
        End If

        ' Description
        If Not String.IsNullOrWhiteSpace(MWG.Description) Then
            RDFR.AppendChild(_XML.CreateElement("Description", _URI_Regions)).InnerText = MWG.Description
        End If

        ' Type
        Select Case MWG.Type
            Case MWGRegionType.Nothing       ' Not known what the region is for
                ' Do nothing

            Case MWGRegionType.Face          ' Region contains a face
                RDFR.AppendChild(_XML.CreateElement("Type", _URI_Regions)).InnerText = "Face"

            Case MWGRegionType.Focus         ' Region was used for AutoFocus
                RDFR.AppendChild(_XML.CreateElement("Type", _URI_Regions)).InnerText = "Focus"
                Dim AF As Tiff.AFData = MWG.Data
                ' Active is tested before Preference, so a region with both flags set is written
                ' as EvaluatedUsed. The flags are read from the unscaled MWG.Data.
                Select Case True
                    Case AF.Active
                        RDFR.AppendChild(_XML.CreateElement("FocusUsage", _URI_Regions)).InnerText = "EvaluatedUsed"
                    Case AF.Preference
                        RDFR.AppendChild(_XML.CreateElement("FocusUsage", _URI_Regions)).InnerText = "EvaluatedNotUsed"
                    Case Else
                        RDFR.AppendChild(_XML.CreateElement("FocusUsage", _URI_Regions)).InnerText = "NotEvaluatedNotUsed"
                End Select

            Case MWGRegionType.Pet           ' Region contains a pet face
                RDFR.AppendChild(_XML.CreateElement("Type", _URI_Regions)).InnerText = "Pet"

            Case MWGRegionType.BarCode       ' Region is a bar code
                RDFR.AppendChild(_XML.CreateElement("Type", _URI_Regions)).InnerText = "BarCode"
                If Not String.IsNullOrWhiteSpace(MWG.BarCodeValue) Then
                    RDFR.AppendChild(_XML.CreateElement("BarCodeValue", _URI_Regions)).InnerText = MWG.BarCodeValue
                End If

            Case Else
                ' Do nothing
        End Select

        ' Add an Extensions node to the RDFR node if there is any extra data.
        Select Case True
            ' Extensions is skipped when it is Nothing or an empty String. Anything else goes
            ' through ToString into InnerXml, which parses it as markup, so the text must be a
            ' well-formed XML fragment or the setter throws an XmlException.
            Case MWG.Extensions Is Nothing
                ' No extra data
            Case TypeOf MWG.Extensions Is String AndAlso DirectCast(MWG.Extensions, String).Length = 0
                ' No extra data
            Case Else
                ' Found some extra data, add it.
                RDFR.AppendChild(_XML.CreateElement("Extensions", _URI_Regions)).InnerXml = MWG.Extensions.ToString
        End Select

        ' Appended only after it is fully built, so an exception above leaves RDF without a
        ' partial entry.
        RDF.AppendChild(RDFR)
        Return RDFR
    End Function

    ''' <summary>
    ''' Classic layout: the same content as AddRegionModern, with two differences. The area element
    ''' carries rdf:parseType Resource and holds x, y, d, w, h and unit as child elements instead of
    ''' attributes. A non-blank Title is also added as a dc:title element before Name.
    ''' </summary>
    Private Function AddRegionClassic(ByVal RDF As XmlElement, ByVal MWG As MWGRegion) As XmlElement
        Dim RDFR As XmlElement = _XML.CreateElement(_Prefix_Rdf, _URI_Rdf)
        RDFR.SetAttribute("rdf:parseType", _URI_Rdf, "Resource")
        Dim XMP As XmlElement = _XML.CreateElement(_Prefix_Regions, _URI_Regions)
        XMP.SetAttribute("rdf:parseType", _URI_Rdf, "Resource")
        RDFR.AppendChild(XMP)

        ' Convert the data to the resolution of the full size image
        Dim tData As Tiff.AFData = MWG.Data
        Dim iData As Tiff.AFData = tData.Scale(_PicSize)

        ' Same pixel-or-fraction rule as the Modern layout: whole pixels when the scaled picture
        ' size is empty, otherwise six-decimal fractions of the width (x, d, w) or the height (y,
        ' h).
        If iData.PictureSize.IsEmpty Then
            ' Center X
            Dim node As XmlNode = XMP.AppendChild(_XML.CreateElement("stArea:x", _URI_stArea))
            node.InnerText = iData.AFCenter.X.ToString("0", _ConvertCulture)
            ' Center Y
            node = XMP.AppendChild(_XML.CreateElement("stArea:y", _URI_stArea))
            node.InnerText = iData.AFCenter.Y.ToString("0", _ConvertCulture)
            Select Case iData.Type
                Case Tiff.AFData.DrawType.Circle
                    ' Diameter
                    node = XMP.AppendChild(_XML.CreateElement("stArea:d", _URI_stArea))
                    node.InnerText = iData.Diameter.ToString("0", _ConvertCulture)
                Case Tiff.AFData.DrawType.Rectangle
                    ' Width
                    node = XMP.AppendChild(_XML.CreateElement("stArea:w", _URI_stArea))
                    node.InnerText = iData.AFSize.Width.ToString("0", _ConvertCulture)
                    ' Height
                    node = XMP.AppendChild(_XML.CreateElement("stArea:h", _URI_stArea))
                    node.InnerText = iData.AFSize.Height.ToString("0", _ConvertCulture)
                Case Tiff.AFData.DrawType.Point
                    ' Do nothing.
            End Select
            ' Area Unit
            XMP.AppendChild(_XML.CreateElement("stArea:unit", _URI_stArea)).InnerText = "pixel"

        Else
            ' Center X
            Dim node As XmlNode = XMP.AppendChild(_XML.CreateElement("stArea:x", _URI_stArea))
            node.InnerText = (iData.AFCenter.X / iData.PictureSize.Width).ToString("0.000000", _ConvertCulture)
            ' Center Y
            node = XMP.AppendChild(_XML.CreateElement("stArea:y", _URI_stArea))
            node.InnerText = (iData.AFCenter.Y / iData.PictureSize.Height).ToString("0.000000", _ConvertCulture)
            Select Case iData.Type
                Case Tiff.AFData.DrawType.Circle
                    ' Diameter
                    node = XMP.AppendChild(_XML.CreateElement("stArea:d", _URI_stArea))
                    node.InnerText = (iData.Diameter / iData.PictureSize.Width).ToString("0.000000", _ConvertCulture)
                Case Tiff.AFData.DrawType.Rectangle
                    ' Width
                    node = XMP.AppendChild(_XML.CreateElement("stArea:w", _URI_stArea))
                    node.InnerText = (iData.AFSize.Width / iData.PictureSize.Width).ToString("0.000000", _ConvertCulture)
                    ' Height
                    node = XMP.AppendChild(_XML.CreateElement("stArea:h", _URI_stArea))
                    node.InnerText = (iData.AFSize.Height / iData.PictureSize.Height).ToString("0.000000", _ConvertCulture)
                Case Tiff.AFData.DrawType.Point
                    ' Do nothing.
            End Select
            ' Area Unit
            XMP.AppendChild(_XML.CreateElement("stArea:unit", _URI_stArea)).InnerText = "normalized"
        End If

        If Not String.IsNullOrWhiteSpace(MWG.Title) Then
            RDFR.AppendChild(_XML.CreateElement("dc:title", _URI_Regions)).InnerText = MWG.Title
        End If

        If Not String.IsNullOrWhiteSpace(MWG.Name) Then
            RDFR.AppendChild(_XML.CreateElement("Name", _URI_Regions)).InnerText = MWG.Name
        End If

        If Not String.IsNullOrWhiteSpace(MWG.Description) Then
            RDFR.AppendChild(_XML.CreateElement("Description", _URI_Regions)).InnerText = MWG.Description
        End If

        Select Case MWG.Type
            Case MWGRegionType.Nothing       ' Not known what the region is for
                ' Do nothing

            Case MWGRegionType.Focus         ' Region was used for AutoFocus
                RDFR.AppendChild(_XML.CreateElement("Type", _URI_Regions)).InnerText = "Focus"
                Dim AF As Tiff.AFData = MWG.Data
                ' As in the Modern layout, Active takes priority over Preference, and neither flag
                ' set gives NotEvaluatedNotUsed.
                Select Case True
                    Case AF.Active
                        RDFR.AppendChild(_XML.CreateElement("FocusUsage", _URI_Regions)).InnerText = "EvaluatedUsed"
                    Case AF.Preference
                        RDFR.AppendChild(_XML.CreateElement("FocusUsage", _URI_Regions)).InnerText = "EvaluatedNotUsed"
                    Case Else
                        RDFR.AppendChild(_XML.CreateElement("FocusUsage", _URI_Regions)).InnerText = "NotEvaluatedNotUsed"
                End Select

            Case MWGRegionType.Face          ' Region contains a face
                RDFR.AppendChild(_XML.CreateElement("Type", _URI_Regions)).InnerText = "Face"

            Case MWGRegionType.Pet           ' Region contains a pet face
                RDFR.AppendChild(_XML.CreateElement("Type", _URI_Regions)).InnerText = "Pet"

            Case MWGRegionType.BarCode       ' Region is a bar code
                RDFR.AppendChild(_XML.CreateElement("Type", _URI_Regions)).InnerText = "BarCode"
                If Not String.IsNullOrWhiteSpace(MWG.BarCodeValue) Then
                    RDFR.AppendChild(_XML.CreateElement("BarCodeValue", _URI_Regions)).InnerText = MWG.BarCodeValue
                End If

            Case Else
                ' Do nothing
        End Select

        ' Add an Extensions node to the RDFR node if there is any extra data.
        Select Case True
            Case MWG.Extensions Is Nothing
                ' No extra data
            Case TypeOf MWG.Extensions Is String AndAlso DirectCast(MWG.Extensions, String).Length = 0
                ' No extra data
            Case Else
                ' Found some extra data, add it.
                RDFR.AppendChild(_XML.CreateElement("Extensions", _URI_Regions)).InnerXml = MWG.Extensions.ToString
        End Select

        ' Attached last, so a failure in the Extensions step leaves RDF unchanged.
        RDF.AppendChild(RDFR)
        Return RDFR
    End Function

    ''' <summary>
    ''' Adobe layout: an outer RDF element wraps an inner RDF element. The inner one takes Name,
    ''' Title, Description, Type, FocusUsage and BarCodeValue as regions-namespace attributes, and
    ''' the area element and any Extensions are its children. Unlike the other two layouts, neither
    ''' wrapper gets rdf:parseType.
    ''' </summary>
    Private Function AddRegionAdobe(ByVal RDF As XmlElement, ByVal MWG As MWGRegion) As XmlElement
        Dim RDFR As XmlElement = _XML.CreateElement(_Prefix_Rdf, _URI_Rdf)
        Dim LI As XmlElement = _XML.CreateElement(_Prefix_Rdf, _URI_Rdf)
        RDFR.AppendChild(LI)

        If Not String.IsNullOrWhiteSpace(MWG.Name) Then
            LI.SetAttribute("mwg-rs:Name", _URI_Regions, MWG.Name)
        End If

        If Not String.IsNullOrWhiteSpace(MWG.Title) Then
            LI.SetAttribute("mwg-rs:Title", _URI_Regions, MWG.Title)
        End If

        If Not String.IsNullOrWhiteSpace(MWG.Description) Then
            LI.SetAttribute("mwg-rs:Description", _URI_Regions, MWG.Description)
        End If

        Select Case MWG.Type
            Case MWGRegionType.Nothing       ' Not known what the region is for
                ' Do nothing

            Case MWGRegionType.Focus         ' Region used for AutoFocus
                LI.SetAttribute("mwg-rs:Type", _URI_Regions, "Focus")
                Dim AF As Tiff.AFData = MWG.Data
                ' Active wins over Preference here too, so both flags set still gives
                ' EvaluatedUsed.
                Select Case True
                    Case AF.Active
                        LI.SetAttribute("mwg-rs:FocusUsage", _URI_Regions, "EvaluatedUsed")
                    Case AF.Preference
                        LI.SetAttribute("mwg-rs:FocusUsage", _URI_Regions, "EvaluatedNotUsed")
                    Case Else
                        LI.SetAttribute("mwg-rs:FocusUsage", _URI_Regions, "NotEvaluatedNotUsed")
                End Select

            Case MWGRegionType.Face          ' Region contains a face
                LI.SetAttribute("mwg-rs:Type", _URI_Regions, "Face")

            Case MWGRegionType.Pet           ' Region contains a pet face
                LI.SetAttribute("mwg-rs:Type", _URI_Regions, "Pet")

            Case MWGRegionType.BarCode       ' Region is a bar code
                LI.SetAttribute("mwg-rs:Type", _URI_Regions, "BarCode")
                If Not String.IsNullOrWhiteSpace(MWG.BarCodeValue) Then
                    LI.SetAttribute("mwg-rs:BarCodeValue", _URI_Regions, MWG.BarCodeValue)
                End If

            Case Else
                ' Do nothing
        End Select

        ' Area
        Dim XMP As XmlElement = _XML.CreateElement(_Prefix_Regions, _URI_Regions)
        ' The area element is created before the region is scaled; its values are written as
        ' attributes with the same pixel-or-fraction rule as AddRegionModern.
        LI.AppendChild(XMP)
        Dim tData As Tiff.AFData = MWG.Data

        ' Convert the data to the resolution of the full size image
        Dim iData As Tiff.AFData = tData.Scale(_PicSize)

        ' Area
        If iData.PictureSize.IsEmpty Then
            ' Area Dimensions
            XMP.SetAttribute("stArea:x", _URI_stArea, iData.AFCenter.X.ToString("0", _ConvertCulture))
            XMP.SetAttribute("stArea:y", _URI_stArea, iData.AFCenter.Y.ToString("0", _ConvertCulture))
            Select Case iData.Type
                Case Tiff.AFData.DrawType.Circle
                    ' Area D
                    XMP.SetAttribute("stArea:d", _URI_stArea, iData.Diameter.ToString("0", _ConvertCulture))
                Case Tiff.AFData.DrawType.Rectangle
                    ' Area Width,Height
                    XMP.SetAttribute("stArea:w", _URI_stArea, iData.AFSize.Width.ToString("0", _ConvertCulture))
                    XMP.SetAttribute("stArea:h", _URI_stArea, iData.AFSize.Height.ToString("0", _ConvertCulture))
                Case Tiff.AFData.DrawType.Point
                    ' Do nothing.
            End Select
            ' Area Unit
            XMP.SetAttribute("stArea:unit", _URI_stArea, "pixel")

        Else
            ' Area Dimensions
            XMP.SetAttribute("stArea:x", _URI_stArea, (iData.AFCenter.X / iData.PictureSize.Width).ToString("0.000000", _ConvertCulture))
            XMP.SetAttribute("stArea:y", _URI_stArea, (iData.AFCenter.Y / iData.PictureSize.Height).ToString("0.000000", _ConvertCulture))
            Select Case iData.Type
                Case Tiff.AFData.DrawType.Circle
                    ' Area D
                    XMP.SetAttribute("stArea:d", _URI_stArea, (iData.Diameter / iData.PictureSize.Width).ToString("0.000000", _ConvertCulture))
                Case Tiff.AFData.DrawType.Rectangle
                    ' Area Width,Height
                    XMP.SetAttribute("stArea:w", _URI_stArea, (iData.AFSize.Width / iData.PictureSize.Width).ToString("0.000000", _ConvertCulture))
                    XMP.SetAttribute("stArea:h", _URI_stArea, (iData.AFSize.Height / iData.PictureSize.Height).ToString("0.000000", _ConvertCulture))
                Case Tiff.AFData.DrawType.Point
                    ' Do nothing.
            End Select
            ' Area Unit
            XMP.SetAttribute("stArea:unit", _URI_stArea, "normalized")
        End If

        ' Add an Extensions node to the LI node if there is any extra data.
        Select Case True
            ' Extensions go under the inner element after the area, and the same well-formed
            ' markup rule as in AddRegionModern applies.
            Case MWG.Extensions Is Nothing
                ' No extra data
            Case TypeOf MWG.Extensions Is String AndAlso DirectCast(MWG.Extensions, String).Length = 0
                ' No extra data
            Case Else
                ' Found some extra data, add it.
                LI.AppendChild(_XML.CreateElement("Extensions", _URI_Regions)).InnerXml = MWG.Extensions.ToString
        End Select

        ' Only the outer element is returned; the inner element holding the attributes is its
        ' first child.
        RDF.AppendChild(RDFR)
        Return RDFR
    End Function

    ''' <summary>
    ''' Finds or creates the element that holds the picture dimensions inside the regions node,
    ''' records the first region's picture size in _PicSize, and rewrites that element. sized picks
    ''' Classic (child elements) or Modern (attributes), and Auto defers to
    ''' ConvertData.ExportLayout. Returns the dimensions element.
    ''' </summary>
    Private Function WriteAppliedToDimensions(ByVal RegionsNode As XmlElement, Optional ByVal sized As ConvertData.Layout = ConvertData.Layout.Auto) As XmlElement
        Dim XMPNode As XmlElement = Nothing
        ' Find the node that holds the picture dimensions
        If RegionsNode.HasChildNodes Then
            ' Reuses the first descendant whose qualified name is stArea:d; when there is none, or
            ' the regions node has no children, a new regions-namespace element is appended.
            Dim nodeList As XmlNodeList = RegionsNode.GetElementsByTagName("stArea:d")
            If nodeList.Count <> 0 Then
                XMPNode = nodeList(0)
            Else
                XMPNode = RegionsNode.AppendChild(_XML.CreateElement(_Prefix_Regions, _URI_Regions))
            End If
        Else
            XMPNode = RegionsNode.AppendChild(_XML.CreateElement(_Prefix_Regions, _URI_Regions))
        End If

        ' With no regions, the element is returned as found and _PicSize keeps its previous value.
        If _Data.Length = 0 Then Return XMPNode

        ' Use the picture size of the first region
        _PicSize = _Data(0).Data.PictureSize
        ' The size comes from the first region only, so all regions are scaled to it. RemoveAll
        ' clears both children and attributes before the layout check, so if no layout case
        ' matches, the element is left empty.
        XMPNode.RemoveAll()

        If sized = ConvertData.Layout.Auto Then sized = ConvertData.ExportLayout
        Select Case sized
            ' Classic writes w, h and unit as child elements under rdf:parseType Resource. A 3000
            ' by 2000 picture gives stDim:w 3000, stDim:h 2000 and unit pixel.
            Case ConvertData.Layout.Classic
                ' Picture size has been set in this XMP node. So use it for all size values
                XMPNode.SetAttribute("rdf:parseType", _URI_Rdf, "Resource")
                ' Area Dimensions
                '<stDim:w>
                Dim XMPAs As XmlNode = XMPNode.AppendChild(_XML.CreateElement("stDim:w", _URI_stDim))
                XMPAs.InnerText = _PicSize.Width.ToString("0", _ConvertCulture)
                XMPAs = Nothing
                '<stDim:h>
                XMPAs = XMPNode.AppendChild(_XML.CreateElement("stDim:h", _URI_stDim))
                XMPAs.InnerText = _PicSize.Height.ToString("0", _ConvertCulture)
                XMPAs = Nothing
                '<stDim:unit>
                XMPAs = XMPNode.AppendChild(_XML.CreateElement("stDim:unit", _URI_stDim))
                XMPAs.InnerText = "pixel"
                XMPAs = Nothing
            ' Modern writes the same three values as attributes on the element itself, with no
            ' rdf:parseType.
            Case ConvertData.Layout.Modern
                ' Picture size has been set in this XMP node. So use it for all size values
                ' Area Dimensions
                XMPNode.SetAttribute("stDim:w", _URI_stDim, _PicSize.Width.ToString("0", _ConvertCulture))
                XMPNode.SetAttribute("stDim:h", _URI_stDim, _PicSize.Height.ToString("0", _ConvertCulture))
                ' Area Unit
                XMPNode.SetAttribute("stDim:unit", _URI_stDim, "pixel")
        End Select

        Return XMPNode
    End Function

    ''' <summary>
    ''' Returns the element that region entries are appended to. This is the first child of the
    ''' first descendant whose qualified name is li, or of a newly appended regions-namespace
    ''' element when there is none.
    ''' </summary>
    Private Function GetRegionList(ByVal RegionsNode As XmlElement) As XmlElement
        Dim li As XmlElement = Nothing
        If RegionsNode.HasChildNodes Then
            Dim nodeList As XmlNodeList = RegionsNode.GetElementsByTagName("li")
            If nodeList.Count > 0 Then
                li = nodeList(0)
            End If
        End If
        If li Is Nothing Then
            li = RegionsNode.AppendChild(_XML.CreateElement(_Prefix_Regions, _URI_Regions))
            ' A new container gets rdf:parseType Resource only for the MWG import type; the Adobe
            ' type leaves it without attributes.
            Select Case ImportType
                Case eImportType.MWG
                    li.SetAttribute("rdf:parseType", _URI_Rdf, "Resource")

                Case eImportType.Adobe
            End Select
        End If
        ' An empty container gets an RDF-namespace child, so the FirstChild returned below is not
        ' Nothing.
        If li.HasChildNodes = False Then
            li.AppendChild(_XML.CreateElement(_Prefix_Rdf, _URI_Rdf))
        End If
        ' Import clears this returned element, not the container, when createThumb is set, and
        ' every AddRegion call appends its entry to it.
        Return li.FirstChild
    End Function

#End Region 'Methods

End Class

End Namespace
