Namespace RenraRia.Picture.ColorProfile
''' <summary>
''' One entry of the tag table of an ICC profile and the values read from its data.
''' </summary>
Public Class TagStructure
    Public Name As ICCTag
    Public DataOffset As Integer
    Public DataLength As Integer
    Public Type As ICCTagType
    Public Value As New List(Of ICCData)
End Class
''' <summary>
''' A value read from the data of an ICC tag; Image holds a drawn curve.
''' </summary>
Public Class ICCData
    Public Description As String = ""
    Public Value As Object = ""
    Public Image As Bitmap
End Class
''' <summary>
''' Who applies the embedded ICC profile of a JPEG XR picture.
''' </summary>
Public Enum ICCHandling
    Manuell = 0
    System = 1
    WIC = 2
    WPS = 3
End Enum
End Namespace
