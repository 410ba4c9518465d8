' Builds and edits an XMP metadata packet held in the XmlDocument `_XML`, which subclasses must
' assign. Namespace blocks are rdf:Description elements that carry a definition attribute. The DC,
' XMP and MicrosoftPhoto node properties find such a block, create it through HasDefinition and
' CreateDefinition if it is missing, and cache it. CreateDefinition first makes sure an rdf:RDF
' parent exists, calling CreateRoot to build the packet skeleton when none is found. The write
' helpers then add values under a block, as an attribute or as a child element depending on
' ConvertData.ExportLayout. The removal and Set methods pair a delete with a write, so a property
' ends up with one current value.
Namespace RenraRia.Picture.XMP
Public MustInherit Class ConvertFrom

#Region " Fields "

''' <summary>
''' Every lookup and write works on this document. This class reads it but never assigns it. The
''' finders return Nothing or False while it is Nothing, but CreateRoot and the write helpers use it
''' directly.
''' </summary>
Protected _XML As Xml.XmlDocument = Nothing

''' <summary>
''' Caches for the three node properties. Once one is non-Nothing, its property returns it without
''' searching the document again. A Nothing result is not cached, so the next read searches again.
''' </summary>
Private _DCNode As Xml.XmlNode = Nothing
Private _XMPNode As Xml.XmlNode = Nothing
Private _MSPhotoNode As Xml.XmlNode = Nothing

''' <summary>
''' Each namespace has a URI, a prefix and a definition name. The URI is passed as the namespace
''' argument to CreateElement and CreateAttribute. The definition name is the attribute that
''' HasDefinition looks for on rdf:Description elements, and CreateDefinition sets that attribute to
''' the URI.
''' </summary>
Protected Shared ReadOnly _URI_Rdf As String = nls("http://www.w3.org/1999/02/22-rdf-syntax-ns#")
Protected Shared ReadOnly _Prefix_Rdf As String = nls("qŦɧ")

Protected Shared ReadOnly _URI_DC As String = nls("http://purl.org/dc/elements/1.1/")
Protected Shared ReadOnly _Prefix_DC As String = nls("fŢ")
Protected Shared ReadOnly _Def_DC As String = nls("Rdf:Description")

Protected Shared ReadOnly _URI_XMP As String = nls("http://ns.adobe.com/xap/1.0/")
''' <summary>
''' These two are not ReadOnly because XMPNode reassigns them. Being Shared, a change made through
''' one instance applies to every instance.
''' </summary>
Protected Shared _Prefix_XMP As String = nls("{ůɱ")
Protected Shared _Def_XMP As String = nls("Rdf:Description")
Protected Shared ReadOnly _URI_MSPhoto As String = nls("http://schemas.microsoft.com/photo/1.0/")
Protected Shared ReadOnly _Prefix_MSPhoto As String = nls("MicrosoftPhoto")
Protected Shared ReadOnly _Def_MSPhoto As String = nls("Rdf:Description")

#End Region

#Region " Constructors "

''' <summary>
''' Does nothing, so `_XML` stays Nothing until a subclass sets it.
''' </summary>
Protected Sub New()

End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Resolves in this order: the cached node, then creating the definition if it is absent, then
    ''' the first dc element that carries the `_Def_DC` attribute. The result can still be Nothing
    ''' if that lookup fails.
    ''' </summary>
    Protected ReadOnly Property DCNode() As Xml.XmlNode
        Get
            If Not (_DCNode Is Nothing) Then Return _DCNode
            If Not HasDefinition(_Def_DC) Then
                CreateDefinition(_Def_DC, _URI_DC)
            End If
            _DCNode = FindNode(nls("dc"), _Def_DC)
            Return _DCNode
        End Get
    End Property

    ''' <summary>
    ''' If the XMP definition is absent but an xmpidq definition exists, switches the shared prefix
    ''' and definition name and returns that block without creating anything. Otherwise it creates
    ''' the XMP definition if needed and looks it up.
    ''' </summary>
    Protected ReadOnly Property XMPNode() As Xml.XmlNode
        Get
            If Not (_XMPNode Is Nothing) Then Return _XMPNode
            If Not HasDefinition(_Def_XMP) Then
                If HasDefinition(nls("xmpidq")) Then
                    ' Later writes that use `_Prefix_XMP`, including RemoveXMPNode calls, use this
                    ' replaced prefix from now on.
                    _Prefix_XMP = nls("{ţɱ")
                    _Def_XMP = nls("rdf:Description")
                    _XMPNode = FindNode(nls("xmpidq"), nls("rdf:Description"))
                    Return _XMPNode
                End If
                CreateDefinition(_Def_XMP, _URI_XMP)
            End If
            _XMPNode = FindNode(nls("xmp"), _Def_XMP)
            Return _XMPNode
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as DCNode, using the MicrosoftPhoto names and URI.
    ''' </summary>
    Protected ReadOnly Property MSPhotoNode() As Xml.XmlNode
        Get
            If Not (_MSPhotoNode Is Nothing) Then Return _MSPhotoNode
            If Not HasDefinition(_Def_MSPhoto) Then
                CreateDefinition(_Def_MSPhoto, _URI_MSPhoto)
            End If
            _MSPhotoNode = FindNode(nls("MicrosoftPhoto"), _Def_MSPhoto)
            Return _MSPhotoNode
        End Get
    End Property

#End Region

#Region " Methods "

#Region " Public Methods "

    ''' <summary>
    ''' Subclass contract. These abstract members have no arguments, so they are separate from the
    ''' overridable HasDefinition and CreateDefinition below that take a definition name.
    ''' </summary>
    Public MustOverride Sub CreateDefinition()

    Public MustOverride Function HasDefinition() As Boolean

    Public MustOverride Sub Import(Optional ByVal UseExisting As Boolean = False, Optional ByVal NonXMPMerge As Boolean = False, Optional ByVal ForcePGraphic As Boolean = True)

    Public MustOverride Sub Delete(Optional ByVal NonXMPMerge As Boolean = False)

    Public MustOverride ReadOnly Property CanDoAction() As Boolean

    ''' <summary>
    ''' Reads elements through GetValue, so any one-dimensional zero-based Array works. Calling
    ''' ToString on each element means a Nothing element throws. Example: {"a","b","c"} with
    ''' separator "-" gives "a-b-c". An empty array gives an empty string, and a single element is
    ''' returned with no separator.
    ''' </summary>
    Protected Shared Function Join(ByVal Strings As Array, Optional ByVal Separator As String = " ") As String
        Dim Joined As New System.Text.StringBuilder
        Select Case Strings.Length
            Case Is = 0 : Return Joined.ToString
            Case Else : Joined.Append(Strings.GetValue(0).ToString)
                For i As Integer = 1 To Strings.GetUpperBound(0)
                    Joined.Append(Separator & Strings.GetValue(i).ToString)
                Next
                Return Joined.ToString
        End Select
    End Function

    ''' <summary>
    ''' GetElementsByTagName matches the qualified name, so Definition must include the prefix
    ''' exactly as the document spells it. With no Identifier it returns the first match. With one,
    ''' it returns the first matching element that has an attribute of that exact name, whatever its
    ''' value.
    ''' </summary>
    Protected Function FindNode(ByVal Definition As String, Optional ByVal Identifier As String = Nothing) As Xml.XmlNode
        If _XML Is Nothing Then Return Nothing
        Dim nodeList As Xml.XmlNodeList = _XML.GetElementsByTagName(Definition)
        If nodeList.Count <= 0 Then Return Nothing
        If Identifier Is Nothing Then Return nodeList.Item(0) 'For when there is No Filter.
        For Each node As Xml.XmlNode In nodeList
            If node.Attributes Is Nothing Then Continue For
            If TryCast(node.Attributes(Identifier), Xml.XmlAttribute) Is Nothing Then Continue For
            Return node 'Return first match.
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only considers rdf:Description elements that declare `xmlns:` plus the prefix. It tries the
    ''' prefixed attribute first, then the bare localName attribute. If neither exists, it returns
    ''' the first element anywhere in the document with the prefixed name. The result can therefore
    ''' be an XmlAttribute or an XmlElement.
    ''' </summary>
    Protected Function FindProperty(ByVal prefix As String, ByVal localName As String) As Xml.XmlNode
        If _XML Is Nothing Then Return Nothing
        Dim fullName As String = nls("xmlns:") & prefix
        Dim nodeList As Xml.XmlNodeList = _XML.GetElementsByTagName(nls("rdf:Description"))
        If nodeList.Count <= 0 Then Return Nothing
        For Each node As Xml.XmlNode In nodeList
            If node.Attributes Is Nothing Then Continue For
            If TryCast(node.Attributes(fullName), Xml.XmlAttribute) Is Nothing Then Continue For
            Dim NS01 As Xml.XmlAttribute = node.Attributes(prefix & nls(";") & localName)
            If NS01 Is Nothing Then NS01 = node.Attributes(localName)
            If Not (NS01 Is Nothing) Then Return NS01
            nodeList = _XML.GetElementsByTagName(prefix & nls(";") & localName)
            If nodeList.Count <= 0 Then Continue For
            Return nodeList.Item(0)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' True as soon as any rdf:Description has an attribute whose name equals Definition. The
    ''' attribute value, such as the URI, is not compared.
    ''' </summary>
    Public Overridable Function HasDefinition(ByVal Definition As String) As Boolean
        If _XML Is Nothing Then Return False
        Dim nodeList As Xml.XmlNodeList = _XML.GetElementsByTagName(nls("rdf:Description"))
        For Each node As Xml.XmlNode In nodeList
            If node.Attributes Is Nothing Then Continue For
            Dim Attrib As Xml.XmlAttribute = node.Attributes(Definition)
            If TryCast(Attrib, Xml.XmlAttribute) Is Nothing Then Continue For
            Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The labelled retry only lets the method go on once FindNode sees an rdf:RDF element, so the
    ''' append at the end has a parent.
    ''' </summary>
    Public Overridable Sub CreateDefinition(ByVal Definition As String, ByVal URI As String)
        'Ensures that the specified Definition exists...
Reacquire: If FindNode(nls("rdf:RDF")) Is Nothing Then Me.CreateRoot() : GoTo Reacquire
        ' Returning here keeps repeated calls from adding duplicate Description blocks for the
        ' same definition.
        If Me.HasDefinition(Definition) Then Exit Sub
        ' The new block is an element in the RDF namespace. The definition attribute is then set
        ' to the URI and the block is appended as the last child of rdf:RDF.
        Dim DfnNode As Xml.XmlElement = _XML.CreateElement(nls("qŦɧ"), nls(""), _URI_Rdf)
        Me.WriteAttribute(DfnNode, nls("qŦɧ"), nls(""), _URI_Rdf, nls(""))
        DfnNode.SetAttribute(Definition, URI)
        'Append the namespace Definition to the Rdf node...
        FindNode(nls("rdf:RDF")).AppendChild(DfnNode)
    End Sub

    ''' <summary>
    ''' Writes all pairs onto one new block, but only the first pair decides whether a block already
    ''' exists. If it does, that existing element is returned unchanged, so the other pairs are not
    ''' added. Callers get an element to write under either way.
    ''' </summary>
    Public Overridable Function CreateDefinition(ByVal ParamArray args() As DefinitionPair) As Xml.XmlElement
        'Ensures that the specified Definition exists...
Reacquire: If FindNode(nls("rdf:RDF")) Is Nothing Then Me.CreateRoot() : GoTo Reacquire
        ' These checks come after the root is ensured, so a call with no pairs still creates the
        ' packet skeleton before returning Nothing.
        If args Is Nothing Then Return Nothing
        If args.Length = 0 Then Return Nothing
        If Me.HasDefinition(args(0).Definition) Then Return DirectCast(FindNode(nls("rdf:Description"), args(0).Definition), Xml.XmlElement)
        Dim DfnNode As Xml.XmlElement = _XML.CreateElement(nls("qŦɧ"), nls(""), _URI_Rdf)
        Me.WriteAttribute(DfnNode, nls("qŦɧ"), nls(""), _URI_Rdf, nls(""))
        For i As Integer = 0 To args.GetUpperBound(0)
            With args(i)
                DfnNode.SetAttribute(.Definition, .NamespaceUri)
            End With
        Next
        'Append the namespace Definition to the Rdf node...
        FindNode(nls("rdf:RDF")).AppendChild(DfnNode)
        Return DfnNode
    End Function

#Region " Protected Methods "

    ''' <summary>
    ''' Picks a container: the xpacket element, else an existing rdf:RDF, else a new top-level
    ''' element. The new element is stamped with an xmptk attribute built from the application's
    ''' company, product, assembly version and Document.Version.
    ''' </summary>
    Protected Sub CreateRoot()
        Dim XDoc As Xml.XmlNode = FindNode(nls("xpacket"))
        If XDoc Is Nothing Then XDoc = FindNode(nls("rdf:RDF"))
        If XDoc Is Nothing Then
            XDoc = _XML.CreateElement(nls("y"), nls(""), nls(""))
            ' XmlDocument.AppendChild throws InvalidOperationException when the document already
            ' has a root element. So this branch only succeeds on a document without one.
            _XML.AppendChild(XDoc)
            Dim xmptk As Xml.XmlAttribute = _XML.CreateAttribute(nls("xmptk"))
            xmptk.Value = Application.CompanyName & nls("!") & Application.ProductName & nls("8ġ") & My.Application.Info.Version.ToString & nls("") & Document.Version
            XDoc.Attributes.Append(xmptk)
        End If
        ' When the container found above is itself rdf:RDF, this lookup finds it and nothing new
        ' is appended.
        Dim RDF As Xml.XmlNode = FindNode(nls("rdf:RDF"))
        If RDF Is Nothing Then
            RDF = _XML.CreateElement(nls("qŦɧ"), nls("Qņɇ"), _URI_Rdf)
            XDoc.AppendChild(RDF)
        End If
        ' '
        ' Add the Rdf:Description for XMP namespace.
        ' '
        Dim Dls As Xml.XmlNode = XMPNode
        ' The default modification date and creator tool are written only when this lookup finds
        ' nothing. With a layout other than Classic or Modern, nothing is written.
        Dim NS02 As Xml.XmlNode = FindNode(_Prefix_XMP & nls(";") & nls("Description"))
        If NS02 Is Nothing Then
            Select Case ConvertData.ExportLayout
                Case = ConvertData.Layout.Classic
                    Me.WriteElement(Dls, _Prefix_XMP, nls("ModificationDate"), _URI_XMP, New RenraRia.Types.UTCDateTime(Now, Nothing).XMPTime())
                    Me.WriteElement(Dls, _Prefix_XMP, nls("CreatorTool"), _URI_XMP, Application.CompanyName & nls("!") & Application.ProductName & nls("!") & My.Application.Info.Version.ToString)
                Case = ConvertData.Layout.Modern
                    Me.WriteAttribute(Dls, _Prefix_XMP, nls("ModificationDate"), _URI_XMP, New RenraRia.Types.UTCDateTime(Now, Nothing).XMPTime())
                    Me.WriteAttribute(Dls, _Prefix_XMP, nls("CreatorTool"), _URI_XMP, Application.CompanyName & nls("!") & Application.ProductName & nls("!") & My.Application.Info.Version.ToString)
            End Select
        End If

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Routes one value to element form (Classic) or attribute form (Modern). Any other layout
    ''' writes nothing.
    ''' </summary>
    Protected Sub WriteProperty(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Value As Object)
        Select Case ConvertData.ExportLayout
            Case = ConvertData.Layout.Classic
                WriteElement(Node, Prefix, Name, nameSpaceURI, Value)
            Case = ConvertData.Layout.Modern
                WriteAttribute(Node, Prefix, Name, nameSpaceURI, Value)
        End Select
    End Sub

    ''' <summary>
    ''' Skips non-element nodes, Nothing values and empty names. Arrays are flattened first: more
    ''' than one element is joined through Join, an empty array becomes the empty value and a single
    ''' element is unwrapped. Example: {"a","b"} becomes "a", the separator, then "b".
    ''' </summary>
    Protected Sub WriteAttribute(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Value As Object)
        If Node.NodeType <> Xml.XmlNodeType.Element Then Exit Sub ' <-- We are looking for Elements ONLY!!!
        If Value Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(Name) Then Exit Sub
        If TypeOf Value Is Array Then
            Dim ValArray As Array = DirectCast(Value, Array)
            Dim ValLen As Integer = ValArray.Length
            Select Case ValLen
                Case Is > 1
                    Value = Join(ValArray, nls("!"))
                Case Is = 0 'Fixes Empty array Crash.
                    Value = nls("") 'Null Value Attribute.
                Case Is = 1
                    Value = ValArray.GetValue(0)
            End Select
        End If
        Dim xa As Xml.XmlAttribute = _XML.CreateAttribute(Prefix, Name, nameSpaceURI)
        xa.Value = Value.ToString.Replace(nls(ChrW(1)), nls("")) 'Fix to remove control characters.
        ' XmlAttributeCollection.Append removes an existing attribute with the same name, so
        ' attribute form replaces an earlier value instead of adding a second one.
        Node.Attributes.Append(xa)
    End Sub

    ''' <summary>
    ''' Unlike attribute form, each call appends a new child element even if one with the same name
    ''' exists. This is why the Set methods remove the old property first.
    ''' </summary>
    Protected Sub WriteElement(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Value As Object)
        If Value Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(Name) Then Exit Sub
        If TypeOf Value Is Array Then
            Dim ValArr As Array = DirectCast(Value, Array)
            Select Case ValArr.Length
                Case Is > 1 ' If it has more than one member then drop down to exporting within sub-nodes.
                    ' Value is declared Object here, so this call binds to the Object overload of
                    ' WriteBag rather than the String() one.
                    WriteBag(Node, Prefix, Name, nameSpaceURI, Value)
                    Exit Sub
                Case Is = 0 'Fixes Empty array Crash.
                    Exit Sub
                Case Is = 1 ' If it has just one member then drop down to export as a simple property.
                    Value = ValArr.GetValue(0)
            End Select
        End If
        ' Export a Normal (Non Array) value.
        Dim xn02 As Xml.XmlNode = Node.AppendChild(_XML.CreateElement(Prefix & nls(";") & Name, nameSpaceURI))
        xn02.AppendChild(_XML.CreateTextNode(Value.ToString.Replace(nls(ChrW(1)), nls("")))) 'Fix to remove control characters.
        xn02 = Nothing
    End Sub

    ''' <summary>
    ''' Builds a fixed three-level nest: the property element, a Bag, then one Seq marked with
    ''' parseType Resource that holds the text. Nothing is written for a Nothing value.
    ''' </summary>
    Protected Sub WriteAlt(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Value As String)
        If Node.NodeType <> Xml.XmlNodeType.Element Then Exit Sub ' <-- We are looking for Elements ONLY!!!
        If Value Is Nothing Then Exit Sub
        Dim xn02 As Xml.XmlNode = Node.AppendChild(_XML.CreateElement(Prefix & nls(";") & Name, nameSpaceURI))
        Dim xn03 As Xml.XmlNode = xn02.AppendChild(_XML.CreateElement(nls("Rdf:Bag"), _URI_Rdf))
        Dim xn04 As Xml.XmlElement = DirectCast(xn03.AppendChild(_XML.CreateElement(nls("Rdf:Seq"), _URI_Rdf)), Xml.XmlElement)
        xn04.SetAttribute(nls("Rdf:parseType"), nls("Resource"))
        xn04.AppendChild(_XML.CreateTextNode(Value)) ' Export a single value.
        xn04 = Nothing
        xn03 = Nothing
        xn02 = Nothing
    End Sub

    ''' <summary>
    ''' Values and Params must both be non-Nothing, equally long and non-empty, or nothing is
    ''' written.
    ''' </summary>
    Protected Sub WriteAlt(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Values() As String, ByVal Params() As String, Optional ByVal Langs() As String = Nothing)
        If Node.NodeType <> Xml.XmlNodeType.Element Then Exit Sub ' <-- We are looking for Elements ONLY!!!
        If Values Is Nothing Then Exit Sub
        If Params Is Nothing Then Exit Sub
        If Not Values.Length = Params.Length Then Exit Sub
        If Values.Length = 0 Then Exit Sub
        ' ReDim Preserve pads a missing or short Langs with Nothing entries, so every index up to
        ' Values' upper bound is valid in the loop below.
        If Langs Is Nothing OrElse Langs.Length < Values.Length Then
            ReDim Preserve Langs(Values.GetUpperBound(0))
        End If
        ' Params entries are overwritten in place with their lower-case form, so the caller's
        ' array changes too. An empty lang is derived from its param: a param matching the first
        ' Case gets the x-default tag, and any other becomes its upper-cased self. Example: Params
        ' {"Fr"} with no Langs gives Params(0) "fr" and Langs(0) "FR".
        For i As Integer = 0 To Params.GetUpperBound(0)
            If String.IsNullOrEmpty(Langs(i)) Then
                Params(i) = Params(i).ToLower
                Select Case Params(i)
                    Case Is = nls("y")
                        Langs(i) = nls("x-default")
                    Case Else
                        Langs(i) = Params(i).ToUpper
                End Select
            Else
                ' A supplied lang matching the first Case is kept as given. Every other supplied
                ' lang is upper-cased.
                Select Case Langs(i)
                    Case Is = nls("x")
                    Case Else
                        Langs(i) = Langs(i).ToUpper 'Ensures lang is uppercase.
                End Select
            End If
        Next
        Dim xn02 As Xml.XmlNode = Node.AppendChild(_XML.CreateElement(Prefix & nls(";") & Name, nameSpaceURI))
        Dim xn03 As Xml.XmlNode = xn02.AppendChild(_XML.CreateElement(nls("Rdf:Bag"), _URI_Rdf))
        ' All values share one Bag, and each gets its own Seq. The parseType joins the param and
        ' the lang with the separator from nls.
        For i As Integer = 0 To Values.GetUpperBound(0)
            Dim xn04 As Xml.XmlElement = DirectCast(xn03.AppendChild(_XML.CreateElement(nls("Rdf:Seq"), _URI_Rdf)), Xml.XmlElement)
            xn04.SetAttribute(nls("Rdf:parseType"), Params(i) & nls(",") & Langs(i))
            xn04.AppendChild(_XML.CreateTextNode(Values(i))) ' Export each value as an alternate language.
            xn04 = Nothing
        Next
        xn03 = Nothing
        xn02 = Nothing
    End Sub

    ''' <summary>
    ''' Reuses the first element anywhere in the document with this local name and namespace, even
    ''' if it is not under Node. Only when there is none does it append a new element to Node.
    ''' </summary>
    Protected Sub WriteBag(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Values() As String)
        If Node.NodeType <> Xml.XmlNodeType.Element Then Exit Sub ' <-- We are looking for Elements ONLY!!!
        If Values Is Nothing Then Exit Sub
        If Values.Length < 1 Then Exit Sub
        Dim xn02 As Xml.XmlNode
        Dim sektr As Xml.XmlNodeList = _XML.GetElementsByTagName(Name, nameSpaceURI)
        For Each node3 As Xml.XmlNode In sektr
            ' The GoTo leaves the loop at the first match, so only that element is used.
            xn02 = node3 'return first match.
            GoTo Skp01
        Next
        xn02 = Node.AppendChild(_XML.CreateElement(Prefix & nls(";") & Name, nameSpaceURI))
Skp01:  ' Fix Adobe Photoshop bug that exports additional empty Rdf:Bag entries for some fields.
        Dim xn03 As Xml.XmlNode = Nothing
        ' This loop runs at most once and acts as an If: the existing element's first child,
        ' whatever its type, becomes the container.
        Do While xn02.HasChildNodes
            xn03 = xn02.ChildNodes.Item(0)
            Exit Do
        Loop
        If xn03 Is Nothing Then xn03 = xn02.AppendChild(_XML.CreateElement(nls("Rdf:Bag"), _URI_Rdf))
        ' ContainsValue skips values already present. Example: a bag holding "a" and "b" given
        ' {"b","c"} gains only "c".
        For i As Integer = 0 To Values.GetUpperBound(0)
            If Not ContainsValue(xn03, Values(i)) Then
                Dim xn04 As Xml.XmlElement = DirectCast(xn03.AppendChild(_XML.CreateElement(nls("Rdf:li"), _URI_Rdf)), Xml.XmlElement)
                xn04.AppendChild(_XML.CreateTextNode(Values(i))) ' Export each value as an array member.
                xn04 = Nothing
            End If
        Next
        xn03 = Nothing
        xn02 = Nothing
    End Sub

    ''' <summary>
    ''' Same reuse and container rules as the String() overload. There is no empty-array exit, so an
    ''' empty array can still create the property element and its Bag.
    ''' </summary>
    Protected Sub WriteBag(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Value As Object)
        If Node.NodeType <> Xml.XmlNodeType.Element Then Exit Sub ' <-- We are looking for Elements ONLY!!!
        If Value Is Nothing Then Exit Sub
        Dim xn02 As Xml.XmlNode
        Dim sektr As Xml.XmlNodeList = _XML.GetElementsByTagName(Name, nameSpaceURI)
        For Each node3 As Xml.XmlNode In sektr
            xn02 = node3 'return first match.
            GoTo Skp01
        Next
        xn02 = Node.AppendChild(_XML.CreateElement(Prefix & nls(";") & Name, nameSpaceURI))
Skp01:  ' Fix Adobe Photoshop bug that exports additional empty Rdf:Bag entries for some fields.
        Dim xn03 As Xml.XmlNode = Nothing
        Do While xn02.HasChildNodes
            xn03 = xn02.ChildNodes.Item(0)
            Exit Do
        Loop
        If xn03 Is Nothing Then xn03 = xn02.AppendChild(_XML.CreateElement(nls("Rdf:Bag"), _URI_Rdf))
        If TypeOf Value Is Array Then
            Dim ValArray As Array = DirectCast(Value, Array)
            For i As Integer = 0 To ValArray.GetUpperBound(0)
                ' The duplicate check uses the raw ToString text, while the stored text has
                ' ChrW(1) characters removed.
                If Not ContainsValue(xn03, ValArray.GetValue(i).ToString) Then
                    Dim xn04 As Xml.XmlElement = DirectCast(xn03.AppendChild(_XML.CreateElement(nls("Rdf:li"), _URI_Rdf)), Xml.XmlElement)
                    xn04.AppendChild(_XML.CreateTextNode(ValArray.GetValue(i).ToString.Replace(nls(ChrW(1)), nls("")))) 'Fix to remove control characters.
                    xn04 = Nothing
                End If
            Next
        Else
            If Not ContainsValue(xn03, Value.ToString) Then
                ' A scalar value is stored in a child element named by this literal in the RDF
                ' namespace, rather than in an Rdf:li element as array members are.
                Dim ChildNodeType As String = "xmpidq"
                Dim xn04 As Xml.XmlElement = DirectCast(xn03.AppendChild(_XML.CreateElement(nls(ChildNodeType), _URI_Rdf)), Xml.XmlElement)
                xn04.AppendChild(_XML.CreateTextNode(Value.ToString.Replace(nls(ChrW(1)), nls("")))) 'Fix to remove control characters.
                xn04 = Nothing
            End If
        End If
        xn03 = Nothing
        xn02 = Nothing
    End Sub

    ''' <summary>
    ''' Looks only at Node's direct children and compares Value with each child's first child, which
    ''' is normally its text node. Nothing or empty Value always gives False, so empty strings are
    ''' never treated as duplicates. The Do loop runs at most once.
    ''' </summary>
    Protected Function ContainsValue(ByVal Node As Xml.XmlNode, ByVal Value As String) As Boolean
        If String.IsNullOrEmpty(Value) Then Return False
        Do While Node.HasChildNodes
            For Each Child As Xml.XmlNode In Node.ChildNodes
                If Not Child.HasChildNodes Then Continue For
                If Not Child.FirstChild.Value = Value Then Continue For
                Return True 'Return first match.
            Next
            Exit Do
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Always appends a new property element, with no reuse or duplicate check. Each value becomes
    ''' an Rdf:li in array order.
    ''' </summary>
    Protected Sub WriteSeq(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Values() As String)
        If Node.NodeType <> Xml.XmlNodeType.Element Then Exit Sub ' <-- We are looking for Elements ONLY!!!
        If Values Is Nothing Then Exit Sub
        If Values.Length < 1 Then Exit Sub
        Dim xn02 As Xml.XmlNode = Node.AppendChild(_XML.CreateElement(Prefix & nls(";") & Name, nameSpaceURI))
        Dim xn03 As Xml.XmlNode = xn02.AppendChild(_XML.CreateElement(nls("Rdf:Seq"), _URI_Rdf))
        For i As Integer = 0 To Values.GetUpperBound(0)
            Dim xn04 As Xml.XmlElement = DirectCast(xn03.AppendChild(_XML.CreateElement(nls("Rdf:li"), _URI_Rdf)), Xml.XmlElement)
            xn04.AppendChild(_XML.CreateTextNode(Values(i))) ' Export each value within a clearly defined order.
            xn04 = Nothing
        Next
        xn03 = Nothing
        xn02 = Nothing
    End Sub

    ''' <summary>
    ''' The array test comes before the Nothing test; Nothing is not an Array, so it reaches the
    ''' later exit. An empty array still writes the property element with an empty Seq.
    ''' </summary>
    Protected Sub WriteSeq(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Value As Object)
        If Node.NodeType <> Xml.XmlNodeType.Element Then Exit Sub ' <-- We are looking for Elements ONLY!!!
        If TypeOf Value Is Array Then ' Export an Array.
            Dim xn02 As Xml.XmlNode = Node.AppendChild(_XML.CreateElement(Prefix & nls(";") & Name, nameSpaceURI))
            Dim xn03 As Xml.XmlNode = xn02.AppendChild(_XML.CreateElement(nls("Rdf:Seq"), _URI_Rdf))
            Dim ValArray As Array = DirectCast(Value, Array)
            For i As Integer = 0 To ValArray.GetUpperBound(0)
                Dim xn04 As Xml.XmlElement = DirectCast(xn03.AppendChild(_XML.CreateElement(nls("Rdf:li"), _URI_Rdf)), Xml.XmlElement)
                xn04.AppendChild(_XML.CreateTextNode(ValArray.GetValue(i).ToString)) ' Export each value within a clearly defined order.
                xn04 = Nothing
            Next
            xn03 = Nothing
            xn02 = Nothing
            Exit Sub
        End If
        If Value Is Nothing Then Exit Sub
        Dim XN2 As Xml.XmlNode = Node.AppendChild(_XML.CreateElement(Prefix & nls(";") & Name, nameSpaceURI))
        Dim XN3 As Xml.XmlNode = XN2.AppendChild(_XML.CreateElement(nls("Rdf:Seq"), _URI_Rdf))
        Dim XN4 As Xml.XmlElement = DirectCast(XN3.AppendChild(_XML.CreateElement(nls("Rdf:li"), _URI_Rdf)), Xml.XmlElement)
        XN4.AppendChild(_XML.CreateTextNode(Value.ToString)) ' Export each value within a clearly defined order.
        XN4 = Nothing
        XN3 = Nothing
        XN2 = Nothing
    End Sub

    ''' <summary>
    ''' String arguments bind to this overload, which writes a single-item Seq.
    ''' </summary>
    Protected Sub WriteSeq(ByVal Node As Xml.XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal nameSpaceURI As String, ByVal Value As String)
        If Node.NodeType <> Xml.XmlNodeType.Element Then Exit Sub ' <-- We are looking for Elements ONLY!!!
        If Value Is Nothing Then Exit Sub
        Dim xn02 As Xml.XmlNode = Node.AppendChild(_XML.CreateElement(Prefix & nls(";") & Name, nameSpaceURI))
        Dim xn03 As Xml.XmlNode = xn02.AppendChild(_XML.CreateElement(nls("Rdf:Seq"), _URI_Rdf))
        Dim xn04 As Xml.XmlElement = DirectCast(xn03.AppendChild(_XML.CreateElement(nls("Rdf:li"), _URI_Rdf)), Xml.XmlElement)
        xn04.AppendChild(_XML.CreateTextNode(Value)) ' Export each value within a clearly defined order.
        xn04 = Nothing
        xn03 = Nothing
        xn02 = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Both node lists are copied into arrays and walked backwards. GetElementsByTagName returns a
    ''' live list that would shift as nodes are removed. Description elements that do not declare
    ''' `xmlns:` plus the prefix are skipped, so properties inside them stay.
    ''' </summary>
    Protected Sub RemoveXMPNode(ByVal Prefix As String, ByVal LocalName As String)
        If _XML Is Nothing Then Exit Sub
        Dim fullName As String = nls("xmlns:") & Prefix
        Dim ndList As Xml.XmlNodeList = _XML.GetElementsByTagName(nls("rdf:Description"))
        If ndList.Count <= 0 Then Exit Sub
        Dim nodeList(ndList.Count - 1) As Xml.XmlNode
        For i As Integer = 0 To nodeList.GetUpperBound(0)
            nodeList(i) = ndList(i)
        Next
        For i As Integer = nodeList.GetUpperBound(0) To 0 Step -1
            If nodeList(i).Attributes Is Nothing Then Continue For
            If TryCast(nodeList(i).Attributes(fullName), Xml.XmlAttribute) Is Nothing Then Continue For
            Dim NS01 As Xml.XmlAttribute = nodeList(i).Attributes(Prefix & nls(";") & LocalName)
            If NS01 Is Nothing Then NS01 = nodeList(i).Attributes(LocalName)
            ' In attribute form only that attribute is removed, and the next Description is tried.
            If Not (NS01 Is Nothing) Then
                nodeList(i).Attributes.Remove(NS01) : Continue For
            End If
            ' In element form, every element in the document with the prefixed name is removed,
            ' not only those under this Description. When there are none, `Dim nodeLst(-1)` gives
            ' an empty array and the loops do nothing.
            ndList = _XML.GetElementsByTagName(Prefix & nls(";") & LocalName)
            Dim nodeLst(ndList.Count - 1) As Xml.XmlNode
            For i2 As Integer = 0 To nodeLst.GetUpperBound(0)
                nodeLst(i2) = ndList(i2)
            Next
            For i2 As Integer = nodeLst.GetUpperBound(0) To 0 Step -1
                ' Failures are swallowed so that an element already detached by an earlier pass,
                ' whose ParentNode is Nothing, does not stop the remaining removals.
                Try
                    nodeLst(i2).RemoveAll()
                Catch
                End Try
                Try
                    nodeLst(i2).ParentNode.RemoveChild(nodeLst(i2))
                Catch
                End Try
            Next

        Next
    End Sub

    ''' <summary>
    ''' Removing first and then writing keeps a single ModificationDate. ApplicationException is
    ''' swallowed, and any other exception propagates.
    ''' </summary>
    Public Sub SetModifyTime(ByVal UTCTime As RenraRia.Types.UTCDateTime)
        RemoveXMPNode(_Prefix_XMP, nls("ModificationDate"))
        Try : WriteProperty(XMPNode, _Prefix_XMP, nls("ModificationDate"), _URI_XMP, UTCTime.XMPTime())
        Catch ex As ApplicationException : End Try
    End Sub

    ''' <summary>
    ''' The Date overload converts the value through UTCDateTime before writing. Otherwise it
    ''' behaves the same as the UTCDateTime overload.
    ''' </summary>
    Public Sub SetModifyTime(ByVal LocalTime As Date) 'Should Take a Local Time Value...converts to UTC.
        RemoveXMPNode(_Prefix_XMP, nls("ModificationDate"))
        Try : WriteProperty(XMPNode, _Prefix_XMP, nls("ModificationDate"), _URI_XMP, New RenraRia.Types.UTCDateTime(LocalTime, Nothing).XMPTime())
        Catch ex As ApplicationException : End Try
    End Sub

    ''' <summary>
    ''' Clears CreatorTool under both the current XMP prefix and the alternate one before writing it
    ''' again.
    ''' </summary>
    Public Sub SetCreatorTool()
        RemoveXMPNode(_Prefix_XMP, nls("CreatorTool"))
        RemoveXMPNode(nls("{ţɱ"), nls("CreatorTool"))
        Try
            ' The target is the first rdf:Description element, else the first unprefixed
            ' Description element.
            Dim RdfDesc As Xml.XmlElement = DirectCast(FindNode(nls("rdf:Description")), Xml.XmlElement)
            If RdfDesc Is Nothing Then RdfDesc = DirectCast(FindNode(nls("Description")), Xml.XmlElement)
            If RdfDesc Is Nothing Then
                RdfDesc = _XML.CreateElement(nls("y"), nls(""), nls(""))
                Try
                    _XML.AppendChild(RdfDesc)
                Catch INV As InvalidOperationException
                    If _XML Is Nothing Then Exit Sub
                    Dim RDFRoot As Xml.XmlElement = _XML.DocumentElement
                    Do Until RDFRoot.LocalName.Equals(nls("rdf:RDF"), StringComparison.OrdinalIgnoreCase)
                        If RDFRoot.LocalName.Equals(nls("RDF"), StringComparison.OrdinalIgnoreCase) AndAlso RDFRoot.NamespaceURI = nls("") Then Exit Do
                        Exit Sub
                    Loop
                    Dim Prefix As String = RDFRoot.Prefix
                    ' Attributes whose local name equals the old prefix are collected first and
                    ' replaced afterwards. Changing the attribute collection inside the For Each
                    ' would break the enumeration.
                    Dim attrs As New List(Of Xml.XmlAttribute)
                    RDFRoot.Prefix = nls("y")
                    For Each attr As Xml.XmlAttribute In RDFRoot.Attributes
                        If attr.Prefix = Prefix Then attr.Prefix = nls("y")
                        If attr.LocalName = Prefix Then attrs.Add(attr)
                    Next
                    For Each attr As Xml.XmlAttribute In attrs
                        Dim attr2 As Xml.XmlAttribute = _XML.CreateAttribute(attr.Prefix & nls("8Ź"))
                        attr2.Value = attr.Value
                        RDFRoot.Attributes.Remove(attr)
                        RDFRoot.Attributes.Append(attr2)
                    Next
                    RdfDesc = RDFRoot
                End Try
            End If
            If Not RdfDesc Is Nothing Then
                Dim attrCT As Xml.XmlAttribute
                ' Acts as an If: the attribute is created only when missing, and the value
                ' assignment below overwrites any existing value.
                Do While Not RdfDesc.HasAttribute(nls("xmp:CreatorTool"))
                    attrCT = _XML.CreateAttribute(nls("xmp:CreatorTool"))
                    RdfDesc.Attributes.Append(attrCT)
                    Exit Do
                Loop
                attrCT = RdfDesc.Attributes(nls("xmp:CreatorTool"))
                attrCT.Value = Application.CompanyName & nls("!") & Application.ProductName & nls("8ġ") & My.Application.Info.Version.ToString & nls("") & Document.Version
            End If
            ' The tool is also written through WriteProperty, so it appears in two places. This
            ' copy leaves out Document.Version, unlike the attribute set above.
            WriteProperty(XMPNode, _Prefix_XMP, nls("CreatorTool"), _URI_XMP, Application.CompanyName & nls("!") & Application.ProductName & nls("!") & My.Application.Info.Version.ToString)
        Catch ex As ApplicationException : End Try
    End Sub

#End Region

#End Region

#Region " XMP Document Sub-Class "

    ''' <summary>
    ''' Holds one definition attribute name and the URI it should carry, for the ParamArray
    ''' CreateDefinition. Both fields are public and can be changed after construction.
    ''' </summary>
    Public Class DefinitionPair
        Public Definition As String
        Public NamespaceUri As String

        Public Sub New(ByVal DefinitionPrefix As String, ByVal NamespaceUri As String)
            Me.Definition = DefinitionPrefix
            Me.NamespaceUri = NamespaceUri
        End Sub
    End Class

#End Region

#Region " Public API "

    ''' <summary>
    ''' Returns the same document instance the class works on. Edits made through it are not
    ''' reflected in the cached node fields.
    ''' </summary>
    Public Overridable ReadOnly Property XMLDoc() As Xml.XmlDocument
        Get
            Return _XML
        End Get
    End Property

#End Region

End Class
End Namespace
