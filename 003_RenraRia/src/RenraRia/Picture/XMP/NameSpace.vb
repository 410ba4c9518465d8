Namespace RenraRia.Picture.XMP.[NameSpace]

    ''' <summary>
    ''' Prefixes of the XMP schemas; Document.XMPItems names its sections after them.
    ''' </summary>
    Public NotInheritable Class NameSpaceNames
        Public Const XMP As String = "xmp"
        Public Const IPTC4XMP As String = "Iptc4xmpCore"
        Public Const Iptc4xmpExt As String = "Iptc4xmpExt"
    End Class

    ''' <summary>
    ''' Property names of the XMP basic schema, in lower case as ConvertToIPTC compares them.
    ''' </summary>
    Public NotInheritable Class BasicSchemaPropertiesProp
        Public NotInheritable Class BasicSchemaProp
            Public Const CreateDate As String = "createdate"
            Public Const Rating As String = "rating"
        End Class
    End Class

    ''' <summary>
    ''' Property names of the IPTC Core schema, in lower case.
    ''' </summary>
    Public NotInheritable Class IptcCoreProp
        Public Const CountryCodeProp As String = "countrycode"
        Public Const DescriptionWriterProp As String = "descriptionwriter"
        Public Const LocationProp As String = "location"
    End Class

    ''' <summary>
    ''' Property names of the IPTC Extension schema, in lower case.
    ''' </summary>
    Public NotInheritable Class Iptc4xmpExtProp
        Public Const EditorialUpdateProp As String = "editorialupdate"
        Public Const JobIDProp As String = "jobid"
        Public Const OrganisationInImageNameProp As String = "organisationinimagename"
    End Class

    ''' <summary>
    ''' Key names and helpers for the XMP items of a Document.
    ''' </summary>
    Public Module NamespaceHelpLib
        ''' <summary> Ending of the key of a bag (rdf:Bag) item. </summary>
        Public Const BagAdd As String = "Bag"
        ''' <summary> Ending of the key of a sequence (rdf:Seq) item. </summary>
        Public Const SeqAdd As String = "Seq"
        Public Const AddressMode As String = "addressmode"
        Public Const EncodingMode As String = "encodingmode"

        ''' <summary>
        ''' Splits the given keyword texts at ";" and ",", trims the parts and drops empty ones;
        ''' with Unique, a keyword given twice (ignoring case) is kept once.
        ''' </summary>
        Public Function SplitKeywords(ByVal Values() As String, Optional ByVal Unique As Boolean = True) As String()
            Dim Result As New List(Of String)
            If Values Is Nothing Then Return Result.ToArray
            For Each Value As String In Values
                If Value Is Nothing Then Continue For
                For Each Part As String In Value.Split(New Char() {";"c, ","c})
                    Dim Word As String = Part.Trim
                    If Word.Length = 0 Then Continue For
                    If Unique AndAlso Result.Exists(Function(w) String.Equals(w, Word, StringComparison.OrdinalIgnoreCase)) Then Continue For
                    Result.Add(Word)
                Next
            Next
            Return Result.ToArray
        End Function
    End Module

End Namespace
