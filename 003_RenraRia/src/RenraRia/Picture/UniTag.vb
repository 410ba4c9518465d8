' Declares two interfaces for reading TIFF-style metadata: UNI_Tiff exposes the container with its
' Exif, GPS, IPTC and XMP parts and its pages, and UNI_IFD exposes the tags of one directory.
' UNI_Tiff hands out UNI_IFD instances through ExifIFD, GPSIFD, Page and GetIFDByDef, and callers
' then query tags on those.
Imports RenraRia.Picture.MetaWrap24

Namespace RenraRia.Picture
    Public Interface UNI_Tiff
        Function ExifObject() As UNI_Tiff
        Function IPTCExists() As Boolean
        Function IPTCObject() As Binary
        Function ExifExists() As Boolean
        Function ExifIFD() As UNI_IFD
        Function GPSExists() As Boolean
        Function GPSIFD() As UNI_IFD
        Function XMPExists() As Boolean
        Function Page(Index As Int32) As UNI_IFD
        Property ByteOrder As String
        Function GetIFDByDef(Position As IFDPos) As UNI_IFD
        Property UseEXIF3UTFTagTypes As Boolean
        Property Orientation As TiffOrientation
    End Interface
    ''' <summary>
    ''' Each tag query is overloaded to take either an ExifTag member or a raw integer tag number.
    ''' </summary>
    Public Interface UNI_IFD
        Function TagExists(ByVal TagNr As ExifTag) As Boolean
        Function TagExists(ByVal TagNr As Integer) As Boolean
        Function TagValue(ByVal TagNr As ExifTag) As Object
        Function TagValue(ByVal TagNr As Integer) As Object
        Function TagType(ByVal TagNr As ExifTag) As TIFF_IFDType
        Function TagType(ByVal TagNr As Integer) As TIFF_IFDType
        Function TagLength(ByVal TagNr As ExifTag) As Integer
        Function TagLength(ByVal TagNr As Integer) As Integer
        Function Tag(ByVal TagNr As ExifTag) As UNI_Tag
        Function Tag(ByVal TagNr As Integer) As UNI_Tag
    End Interface
End Namespace
