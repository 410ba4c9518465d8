' Holds the module-wide settings and tag selections used when XMP metadata is read or written, and
' the generic set type that stores those selections. Exif, GPS and IPTC hold the caller's chosen
' tags. ExifAll, GPSAll and IPTCAll are filled with every value of their enum on first read and
' then reused. Convert(Of oType) keeps items distinct and sorted when they are added through
' Item2ConvertAdd. It can be saved to and restored from a dash-separated string through its shared
' Join and Split helpers.
Imports RenraRia.Data.Address

Namespace RenraRia.Picture.XMP
    Public Module ConvertData
        Enum XMPType
            InPicture
            SideCar
        End Enum
        Enum XMPNameSpaceType
            Auto
            xap
            xmp
        End Enum
        ''' <summary>
        ''' Auto is explicitly -1, which keeps it apart from the 0 and 1 of the concrete layouts.
        ''' </summary>
        Enum Layout
            Classic = 0
            Modern = 1
            Auto = -1
        End Enum
        ''' <summary>
        ''' Starts empty; callers add the Exif tags they want converted.
        ''' </summary>
        Public Exif As New Convert(Of ExifTag)
        Private _ExifAll As Convert(Of ExifTag)
        Public GPS As New Convert(Of GPSTag)
        Private _GPSAll As Convert(Of GPSTag)
        Public ReadOnly Property GPSAll As Convert(Of GPSTag)
            Get
                ' Built once and cached, so later reads return the same instance and any change
                ' made through it is seen by later readers.
                If _GPSAll Is Nothing Then
                    _GPSAll = New Convert(Of GPSTag)
                    With _GPSAll
                        .Item2ConvertAdd(CType(System.Enum.GetValues(GetType(GPSTag)), GPSTag()))
                    End With
                End If
                Return _GPSAll
            End Get
        End Property
#Disable Warning CA1051 ' Do not declare visible instance fields
        ''' <summary>
        ''' These module fields are shared state that any caller can read and set; the defaults here
        ''' apply until they are changed.
        ''' </summary>
        Public ImportExif As Boolean = False
        Public ImportIPTC As Boolean = False
        Public ReadWriteType As XMPType = XMPType.InPicture
        Public XMPNameSpaceConversion As XMPNameSpaceType = XMPNameSpaceType.Auto
        Public ExportLayout As Layout = Layout.Modern
        Public ImportAddress As Boolean = False
        Public Address As New Contact
        Public AddressContainer As Container = Nothing
        Public IPTC As New Convert(Of IPTCApplicationTag)
        Private _IPTCAll As Convert(Of IPTCApplicationTag)
        Public ReadOnly Property IPTCAll As Convert(Of IPTCApplicationTag)
            Get
                If _IPTCAll Is Nothing Then
                    _IPTCAll = New Convert(Of IPTCApplicationTag)
                    With _IPTCAll
                        .Item2ConvertAdd(CType(System.Enum.GetValues(GetType(IPTCApplicationTag)), IPTCApplicationTag()))
                    End With
                End If
                Return _IPTCAll
            End Get
        End Property
        ''' <summary>
        ''' Every ExifTag value, built on first read like IPTCAll (the tags ConvertFromTiff takes or removes with its "all" switch).
        ''' </summary>
        Public ReadOnly Property ExifAll As Convert(Of ExifTag)
            Get
                If _ExifAll Is Nothing Then
                    _ExifAll = New Convert(Of ExifTag)
                    _ExifAll.Item2ConvertAdd(CType(System.Enum.GetValues(GetType(ExifTag)), ExifTag()))
                End If
                Return _ExifAll
            End Get
        End Property
#Enable Warning CA1051 ' Do not declare visible instance fields
    End Module
    Public Class Convert(Of oType)
        ''' <summary>
        ''' Stays free of duplicates and sorted by the default comparer of oType when filled through
        ''' Item2ConvertAdd.
        ''' </summary>
        Private ReadOnly _Items As New List(Of oType)
        Public Sub Item2ConvertAdd(ByVal Item As oType)
            If Not _Items.Contains(Item) Then
                _Items.Add(Item)
                ' Each single add re-sorts the list; for enums the default comparer orders by
                ' underlying value.
                _Items.Sort()
            End If
        End Sub
        Public Sub Item2ConvertAdd(ByVal Items() As oType)
            For Each Item As oType In Items
                ' Contains is checked against the growing list, so repeats inside Items are
                ' skipped too, and one sort follows the loop instead of one per item.
                If Not _Items.Contains(Item) Then _Items.Add(Item)
            Next
            _Items.Sort()
        End Sub
        Public Function Contains(ByVal Item As oType) As Boolean
            Return _Items.Contains(Item)
        End Function
        Public Function Count() As Integer
            Return _Items.Count
        End Function
        Public Sub Clear()
            _Items.Clear()
        End Sub
        Public Function ConvertableItems() As oType()
            Return _Items.ToArray
        End Function
        Public Function SaveConvertListToString() As String
            ' Example: items A, B and C give "A-B-C", and an empty list gives "".
            Return Join(_Items.ToArray, "-")
        End Function
        Public Sub LoadConvertListFromString(ByVal ListText As String)
            ' Replaces the whole list with the parsed items in string order, without the duplicate
            ' check or sort that Item2ConvertAdd applies.
            _Items.Clear()
            _Items.AddRange(Split(ListText, "-"))
        End Sub
        Private Shared Function Join(ByVal Values() As oType, Optional ByVal nDelim As String = " ") As String
            Dim sb As New Text.StringBuilder()
            If Values Is Nothing Then
                Return sb.ToString
            End If
            Dim i As Integer
            Dim Length As Integer = Values.Length
            If Length = 0 Then
                Return sb.ToString
            End If
            ' The first value is written alone so that the delimiter falls only between values;
            ' Nothing or an empty array has already returned an empty string.
            sb.Append(CStr(Values.GetValue(0)))
            For i = 1 To Values.GetUpperBound(0)
                sb.Append(nDelim & CStr(Values.GetValue(i)))
            Next
            Return sb.ToString
        End Function
        Public Shared Function Split(ByVal str As String, Optional ByVal delim As String = " ") As oType()
            ' Nothing or "" yields an empty array, so loading it just empties the list.
            If String.IsNullOrEmpty(str) Then Return New oType() {}
            ' StringSplitOptions.None keeps empty parts, so "a--b" splits into three pieces.
            Dim srtArray() As String = str.Split(New String() {delim}, StringSplitOptions.None)
            Dim res(srtArray.GetUpperBound(0)) As oType
            For intIndex As Integer = 0 To srtArray.GetUpperBound(0)
                ' Each piece is assigned to oType by implicit conversion from String.
                res(intIndex) = srtArray.GetValue(intIndex)
            Next
            Return res
        End Function
    End Class
End Namespace
