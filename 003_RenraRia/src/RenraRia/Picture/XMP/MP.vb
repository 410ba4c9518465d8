' Maps face regions between an XMP XML document and MPRegion objects. ConvertToMP starts at the
' first System.ApplicationName element and walks its rdf:Description children. It parses each
' region's comma-separated Area fractions into pixel coordinates for a given picture size and
' returns the results typed as Face. ConvertFromMP goes the other way: it makes sure a y:xmpmeta,
' rdf:RDF, rdf:Description chain exists, then writes one rdf:li with an mpReg:Region per region
' into an rdf:Seq, turning pixels back into three-decimal fractions. Both directions parse and
' format numbers with the en-US culture, so the stored text does not depend on the machine's
' locale.
Imports System.Drawing
Imports System.Globalization
Imports System.Text
Imports System.Xml

Namespace RenraRia.Picture.XMP
    ''' <summary>
    ''' Adds the EmailDigest and LiveIdCID strings to a MWGRegion; besides Area and Name, these are
    ''' the only region fields the writer and reader below carry.
    ''' </summary>
    Public Class MPRegion
        Inherits MWGRegion

#Region "ConstructorsS"
        Public Sub New(ByVal regionData As Tiff.AFData)
            MyBase.New(regionData)
        End Sub
        ''' <summary>
        ''' The implicit base constructor has already made and parented an AFData; it is replaced
        ''' here by a fresh one that is again parented to this region.
        ''' </summary>
        Public Sub New()
            _Data = New Tiff.AFData
            _Data.Parent = Me
        End Sub

#End Region

#Region "Subs & Functions"

        ''' <summary>
        ''' The clone gets the same AFData object, not a copy, and the base constructor repoints
        ''' that object's Parent at the clone, so edits to the area show up in both regions.
        ''' </summary>
        Public Overrides Function Clone() As MWGRegion
            Dim _NewRegion As New MPRegion(_Data)

            _NewRegion.Name = Name
            _NewRegion.Description = Description
            _NewRegion.Type = Type
            _NewRegion.BarCodeValue = BarCodeValue
            _NewRegion.Title = Title
            _NewRegion.Extensions = Extensions
            _NewRegion.EmailDigest = EmailDigest
            _NewRegion.LiveIdCID = LiveIdCID

            Return _NewRegion
        End Function

        ''' <summary>
        ''' Only the data, a name and the Face type carry over; Description, Title, BarCodeValue,
        ''' Extensions and the extra strings keep their defaults. A region with an empty Name and
        ''' Title "Door" becomes an MPRegion named "Door".
        ''' </summary>
        Public Shared Function Convert(ByVal region As MWGRegion) As MPRegion
            Dim _NewRegion As New MPRegion(region.Data)

            If String.IsNullOrEmpty(region.Name) Then
                _NewRegion.Name = region.Title
            Else
                _NewRegion.Name = region.Name
            End If
            _NewRegion.Type = MWGRegionType.Face

            Return _NewRegion
        End Function
#End Region

#Region "Properties"
        Public EmailDigest, LiveIdCID As String
#End Region

    End Class

    ''' <summary>
    ''' Reads regions only; the XML document is taken as given and is not modified.
    ''' </summary>
    Public Class ConvertToMP
        Inherits ConvertTo

#Region "Constructors"
        Public Sub New(ByVal doc As Document)
            _XMLDocument = doc.DataBase
        End Sub
        Public Sub New(ByVal xml As XmlDocument)
            _XMLDocument = xml
        End Sub

#End Region

        ''' <summary>
        ''' Width and Height are the picture's pixel size; every fractional Area value read is
        ''' multiplied by them.
        ''' </summary>
        Public Function Export(ByVal Width As Integer, ByVal Height As Integer) As MPRegion()
            Return ReadRegions(Width, Height).ToArray()
        End Function

#Region "Internal"
        Protected _XMLDocument As XmlDocument
        ''' <summary>
        ''' A fixed culture keeps the period as the decimal separator, so "0.25" parses the same on
        ''' a machine whose locale uses a comma.
        ''' </summary>
        Protected Shared _ConvertCulture As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")

        ''' <summary>
        ''' Returns an empty list, never Nothing, when the document, the anchor element or its
        ''' rdf:Description is missing.
        ''' </summary>
        Protected Function ReadRegions(ByVal Width As Integer, ByVal Height As Integer) As List(Of MPRegion)
            Dim _NewRegions As New List(Of MPRegion)
            Dim _Nodes As XmlNodeList = Nothing
            Dim _ContentNode As XmlNode = Nothing

            If _XMLDocument Is Nothing Then Return _NewRegions

            ' Only the first match is used; GetElementsByTagName searches the whole document by
            ' qualified name.
            _Nodes = _XMLDocument.GetElementsByTagName("System.ApplicationName")
            If _Nodes.Count = 0 Then Return _NewRegions

            _ContentNode = _Nodes(0)
            If _ContentNode Is Nothing Then Return _NewRegions

            ' The element indexer returns the first child with this qualified name, or Nothing.
            Dim _rdfNode As XmlNode = _ContentNode("rdf:Description")

            If _rdfNode Is Nothing OrElse Not _rdfNode.HasChildNodes Then Return _NewRegions

            ' Each child with content is taken as one region container; its first child holds the
            ' region's fields and is skipped when it has none.
            For Each _Child As XmlNode In _rdfNode.ChildNodes
                If _Child.HasChildNodes() Then
                    Dim _ChildNode As XmlNode = _Child.FirstChild()
                    If _ChildNode.HasChildNodes() = False Then Continue For

                    Dim _NewRegion As New MPRegion
                    Dim _Data As New Tiff.AFData
                    Dim tmpArray() As String
                    Dim tmpValue As Double

                    ' Each region gets its own AFData carrying the picture size passed in.
                    _Data.PictureSize.Width = Width
                    _Data.PictureSize.Height = Height
                    For Each _ChildChild As XmlElement In _ChildNode.ChildNodes
                        Select Case _ChildChild.LocalName
                            Case "Area"
                                If String.IsNullOrWhiteSpace(_ChildChild.InnerText) Then Continue For
                                ' Area holds x,y,w,h as fractions of the picture. With Width 1000
                                ' and Height 800, "0.25,0.5,0.1" gives AFCenter (250,400) and
                                ' AFSize.Width 100; with no fourth value, Height copies Width, so
                                ' it is 100 as well.
                                tmpArray = _ChildChild.InnerText.Split(New Char() {","c})
                                ' A single value makes tmpArray(1) throw; the catch keeps whatever
                                ' was already set, and the data is still attached below.
                                Try
                                    ' Unlike the other parts, the first value allows no
                                    ' surrounding white space, and none of them allow a sign, so a
                                    ' leading space or minus leaves X unchanged.
                                    If Double.TryParse(tmpArray(0), NumberStyles.AllowDecimalPoint, _ConvertCulture, tmpValue) Then _Data.AFCenter.X = CInt(tmpValue * Width)
                                    If Double.TryParse(tmpArray(1), NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingWhite Or NumberStyles.AllowDecimalPoint, _ConvertCulture, tmpValue) Then _Data.AFCenter.Y = CInt(tmpValue * Height)
                                    If tmpArray.Length > 2 AndAlso Double.TryParse(tmpArray(2), NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingWhite Or NumberStyles.AllowDecimalPoint, _ConvertCulture, tmpValue) Then _Data.AFSize.Width = CInt(tmpValue * Width)
                                    If tmpArray.Length > 3 AndAlso Double.TryParse(tmpArray(3), NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingWhite Or NumberStyles.AllowDecimalPoint, _ConvertCulture, tmpValue) Then
                                        _Data.AFSize.Height = CInt(tmpValue * Height)
                                    Else
                                        _Data.AFSize.Height = _Data.AFSize.Width
                                    End If
                                Catch
                                End Try
                                ' Regions without an Area element keep the constructor's default
                                ' AFData, which has no picture size set.
                                _NewRegion.Data = _Data
                            Case "Name"
                                _NewRegion.Name = _ChildChild.InnerText
                            Case "EmailDigest"
                                _NewRegion.EmailDigest = _ChildChild.InnerText
                            Case "LiveIDCID"
                                _NewRegion.LiveIdCID = _ChildChild.InnerText
                        End Select
                    Next
                    ' Every region read is typed Face, whatever its content.
                    _NewRegion.Type = MWGRegionType.Face
                    _NewRegions.Add(_NewRegion)
                End If
            Next

            Return _NewRegions
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Writes MPRegion data into an XML document, creating a new one when none is given;
    ''' CanDoAction reports whether there is anything to write.
    ''' </summary>
    Public Class ConvertFromMP
        Inherits ConvertFrom

#Region "Constructors"
        ''' <summary>
        ''' The array is kept as given, not copied.
        ''' </summary>
        Public Sub New(ByVal regions() As MPRegion, ByVal xml As XmlDocument, ByVal Width As Integer, ByVal Height As Integer)
            _Data = regions
            If xml IsNot Nothing Then
                _XML = xml
            Else
                _XML = New XmlDocument
            End If
            _PicSize.Width = Width
            _PicSize.Height = Height
        End Sub

        ''' <summary>
        ''' Only Face regions are converted. Each keeps just its name and shares, and reparents, the
        ''' source's AFData. When regions is Nothing the method returns early, leaving _Data Nothing
        ''' and the picture size 0x0, so CanDoAction is False.
        ''' </summary>
        Public Sub New(ByVal regions() As MWGRegion, ByVal xml As XmlDocument, ByVal Width As Integer, ByVal Height As Integer)
            If xml IsNot Nothing Then
                _XML = xml
            Else
                _XML = New XmlDocument
            End If
            If regions Is Nothing Then Return

            Dim _ConvertedRegions As New List(Of MPRegion)

            For tmpI As Integer = 0 To regions.GetUpperBound(0)
                Select Case regions(tmpI).Type
                    Case MWGRegionType.Face
                        Dim _NewRegion As New MPRegion(regions(tmpI).Data)
                        _NewRegion.Name = regions(tmpI).Name
                        _ConvertedRegions.Add(_NewRegion)
                    Case Else
                End Select
            Next
            _Data = _ConvertedRegions.ToArray
            _PicSize.Width = Width : _PicSize.Height = Height
        End Sub
#End Region

#Region "Create, Delete, Check & Import"
        Public Overrides ReadOnly Property CanDoAction As Boolean
            Get
                If _Data Is Nothing OrElse _Data.Length = 0 Then Return False
                Return True
            End Get
        End Property

        Protected _MPNode As XmlNode = Nothing
        ''' <summary>
        ''' Reuses or builds the chain root, y:xmpmeta, rdf:RDF (carrying the Iptc4xmpCore
        ''' declaration), rdf:Description. It appends only the levels that are missing, so repeated
        ''' calls don't duplicate nodes.
        ''' </summary>
        Public Overrides Sub CreateDefinition()
            Dim _Root As XmlElement = CreateDefinition({New DefinitionPair(_Def_MP, _URI_MP)})
            Dim _Node As XmlElement

            ' Seach for "<y:xmpmeta"
            _Node = Nothing
            If _Root.HasChildNodes Then
                For Each _Child As XmlElement In _Root.ChildNodes
                    If _Child.Name = "y:xmpmeta" Then : _Node = _Child
                        Exit For
                    End If
                Next
            End If
            ' append "<y:xmpmeta" if not existing
            If _Node Is Nothing Then _Node = _Root.AppendChild(_XML.CreateElement("y:xmpmeta", _URI_MP))

            ' Seach for <rdf:RDF
            _Root = Nothing ' Used as temp var for next action
            If _Node.HasChildNodes Then
                For Each _Child As XmlElement In _Node.ChildNodes
                    ' An rdf:RDF without the Iptc4xmpCore declaration is not reused; a new one is
                    ' appended beside it.
                    If _Child.Name = "rdf:RDF" AndAlso _Child.HasAttribute(_Def_MPRI) Then : _Root = _Child
                        Exit For
                    End If
                Next
            End If
            ' append "<rdf:RDF" if not existing
            If _Root Is Nothing Then _Root = _Node.AppendChild(_XML.CreateElement("rdf:RDF")) : _Root.SetAttribute(_Def_MPRI, _URI_MPRI)

            ' Seach for <rdf:Description
            _Node = Nothing
            If _Root.HasChildNodes Then
                For Each _Child As XmlElement In _Root.ChildNodes
                    ' There is no Exit For here, so with several rdf:Description children the last
                    ' one wins.
                    If _Child.Name = "rdf:Description" Then _Node = _Child
                Next
            End If
            ' append "<rdf:Description" if not existing
            If _Node Is Nothing Then _Node = _Root.AppendChild(_XML.CreateElement("rdf:Description", _URI_MPRI))
        End Sub

        ''' <summary>
        ''' Does nothing unless HasDefinition finds a y:xmpmeta carrying xmlns:x.
        ''' </summary>
        Public Overrides Sub Delete(Optional ByVal Force As Boolean = False)
            If Not HasDefinition() Then Return

            ' Find reference node
            Dim _Node As XmlElement = FindNode("y:xmpmeta")
            ' The parent is captured first because the removal below detaches the node from it.
            Dim _Root As XmlElement = _Node.ParentNode

            ' Remove Node and empty Parent Node
            RemoveXMPNode(_Prefix_MP, "y:xmpmeta")
            ' The three namespace declarations are stripped from that parent; RemoveNamedItem
            ' returns Nothing without error when an attribute is absent.
            _Root.Attributes.RemoveNamedItem(_Def_MP)
            _Root.Attributes.RemoveNamedItem(_Def_MPRI)
            _Root.Attributes.RemoveNamedItem(_Def_MPReg)
            ' The parent itself is removed only when no child is left in it.
            Dim _Nodes As XmlNodeList = _Root.ChildNodes
            ' Remove empty Parent Nodes
            If _Nodes Is Nothing OrElse _Root.ChildNodes.Count = 0 Then _Root.ParentNode.RemoveChild(_Root)
        End Sub

        ''' <summary>
        ''' Caches the first qualifying y:xmpmeta in _MPNode as a side effect; elements with that
        ''' tag but no xmlns:x attribute are skipped.
        ''' </summary>
        Public Overrides Function HasDefinition() As Boolean
            Dim _Nodes As XmlNodeList

            If _XML Is Nothing Then Return False

            ' Find reference node
            _Nodes = _XML.GetElementsByTagName("y:xmpmeta")
            For Each _Node As XmlNode In _Nodes
                Dim _Attributes As XmlAttributeCollection = _Node.Attributes
                If _Attributes Is Nothing Then Continue For
                Dim _Attribute As XmlAttribute = _Node.Attributes("xmlns:x")
                If _Attribute Is Nothing Then Continue For
                _MPNode = _Node
                Return True
            Next
            Return False
        End Function

        Public Overrides Sub Import(Optional ByVal FaceDetect As Boolean = False, Optional ByVal MWG As Boolean = False, Optional ByVal Anon As Boolean = True)
            ' Preparation
            If _XML Is Nothing OrElse _Data Is Nothing OrElse (_XML Is Nothing AndAlso _Data.Length = 0) Then Exit Sub
            ' An existing definition goes through Delete. A missing one is created only when there
            ' are regions to write. After either, the regions are appended under the rdf:Seq of
            ' rdf:Description.
            If HasDefinition() Then
                Delete(False)
            ElseIf _Data.Length = 0 Then
                Exit Sub
            Else
                CreateDefinition()
            End If

            ' FindNode is given the Iptc4xmpCore declaration name together with the element name.
            Dim _Node As XmlElement = FindNode("rdf:Description", _Def_MPRI)

            ' Seach for <rdf:Seq
            Dim _ContentNode As XmlElement = Nothing
            ' The indexer takes the first rdf:Seq child; a new one is appended only when none
            ' exists.
            If _Node.HasChildNodes Then _ContentNode = _Node("rdf:Seq")
            ' append <rdf:Seq> if not existing
            If _ContentNode Is Nothing Then _ContentNode = _Node.AppendChild(_XML.CreateElement("rdf:Seq", _URI_Rdf))

            ' Remove all existing MP Regions
            If Anon Then _ContentNode.RemoveAll()

            ' Write new region values
            For tmpI As Integer = 0 To _Data.GetUpperBound(0)
                ' With Anon False, existing items stay and new ones are appended after them, so a
                ' second call repeats the regions.
                WriteDataNode(_ContentNode, _Data(tmpI))
            Next
        End Sub
#End Region

#Region "Internals"
        Protected Shared _ConvertCulture As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")
        Protected _Data() As MPRegion
        ''' <summary>
        ''' The pixel size the Area values are divided by; it stays 0x0 when the MWGRegion
        ''' constructor receives Nothing.
        ''' </summary>
        Private _PicSize As Size
        Protected Shared ReadOnly _URI_MP As String = "adobe:ns:meta/"
        Protected Shared ReadOnly _URI_MPRI As String = "http://www.microsoft.com/photo/1.2/"
        Protected Shared ReadOnly _URI_MPReg As String = "http://www.microsoft.com/photo/1.2/t/Region#"
        Protected Shared ReadOnly _Prefix_MP As String = "x"
        Protected Shared ReadOnly _Prefix_MPRI As String = "Iptc4xmpCore"
        Protected Shared ReadOnly _Prefix_MPReg As String = "mpReg"
        ''' <summary>
        ''' Each _Def_ string is the attribute name of a namespace declaration pairing a _Prefix_
        ''' with its _URI_; the MPRI pair uses the Iptc4xmpCore prefix.
        ''' </summary>
        Protected Shared ReadOnly _Def_MP As String = "xmlns:x"
        Protected Shared ReadOnly _Def_MPRI As String = "xmlns:Iptc4xmpCore"
        Protected Shared ReadOnly _Def_MPReg As String = "xmlns:mpReg"

        ''' <summary>
        ''' Appends one rdf:li holding an mpReg:Region. Its children are Area and, when not blank,
        ''' Name, EmailDigest and LiveIDCID, the same element names ReadRegions looks for.
        ''' </summary>
        Public Sub WriteDataNode(ByVal parent As XmlElement, ByVal region As MPRegion)
            ' Start new MP Region <rdf:li>
            Dim _ElementContent As XmlElement = parent.AppendChild(_XML.CreateElement("rdf:li", _URI_Rdf))

            ' Append <mpReg:Region> with its namespace to <rdf:li>
            _ElementContent = _ElementContent.AppendChild(_XML.CreateElement("mpReg:Region"))
            ' The mpReg namespace is declared on every Region element, so each item carries its
            ' own declaration.
            _ElementContent.SetAttribute(_Def_MPReg, _URI_MPReg)

            Dim tmpData As Tiff.AFData = region.Data, tmpStr As New StringBuilder
            ' Pixels become fractions with three decimals: in a 1000x800 picture, a center at
            ' (250,400) gives "0.250,0.500,". Integer / Integer yields Double in VB, so nothing is
            ' truncated, but a zero picture size gives non-finite values.
            tmpStr.Append((tmpData.AFCenter.X / _PicSize.Width).ToString("#0.000", _ConvertCulture) & ",")
            tmpStr.Append((tmpData.AFCenter.Y / _PicSize.Height).ToString("#0.000", _ConvertCulture) & ",")
            ' The size part depends on the draw type: a Circle uses its diameter on both axes, a
            ' Point a fixed 10 pixels, and a Rectangle its own width and height. In a 1000x500
            ' picture a Point gives "0.010,0.020" and a 100-pixel Circle "0.100,0.200". Any other
            ' type leaves only the center and a trailing comma.
            Select Case tmpData.Type
                Case Tiff.AFData.DrawType.Circle
                    tmpStr.Append((tmpData.Diameter / _PicSize.Width).ToString("#0.000", _ConvertCulture) & ",")
                    tmpStr.Append((tmpData.Diameter / _PicSize.Height).ToString("#0.000", _ConvertCulture))
                Case Tiff.AFData.DrawType.Point
                    tmpStr.Append((10 / _PicSize.Width).ToString("#0.000", _ConvertCulture) & ",")
                    tmpStr.Append((10 / _PicSize.Height).ToString("#0.000", _ConvertCulture))
                Case Tiff.AFData.DrawType.Rectangle
                    tmpStr.Append((tmpData.AFSize.Width / _PicSize.Width).ToString("#0.000", _ConvertCulture) & ",")
                    tmpStr.Append((tmpData.AFSize.Height / _PicSize.Height).ToString("#0.000", _ConvertCulture))
            End Select
            ' Prefix, local name and URI are passed so the element lands in the mpReg namespace
            ' declared on its parent.
            _ElementContent.AppendChild(_XML.CreateElement(_Prefix_MPReg, "Area", _URI_MPReg)).InnerText = tmpStr.ToString

            ' Write name variables
            If Not String.IsNullOrWhiteSpace(region.Name) Then _ElementContent.AppendChild(_XML.CreateElement(_Prefix_MPReg, "Name", _URI_MPReg)).InnerText = region.Name
            If Not String.IsNullOrWhiteSpace(region.EmailDigest) Then _ElementContent.AppendChild(_XML.CreateElement(_Prefix_MPReg, "EmailDigest", _URI_MPReg)).InnerText = region.EmailDigest
            If Not String.IsNullOrWhiteSpace(region.LiveIdCID) Then _ElementContent.AppendChild(_XML.CreateElement(_Prefix_MPReg, "LiveIDCID", _URI_MPReg)).InnerText = region.LiveIdCID
        End Sub
#End Region

    End Class

End Namespace
