Imports System.Text

Namespace RenraRia.Picture.MetaData.JUMBF
''' <summary>
''' Content Box ISO/IEC 19566-5
''' </summary>
''' <remarks>
''' A content box is designated as one of the content box types defined in this Part of ISO/IEC 19566, or any content box type defined by different entities. Any type of content box can be utilized as the content source for a superbox definition.
''' </remarks>
Public Class JUMBFContentBox : Inherits JUMBFBox
  Public Property UTF8 As String
    Get
      If _Data Is Nothing Then Return ""
      Return TextExtension.ASCIIZ(_Data.getString(System.Text.Encoding.UTF8, 0, -1))
    End Get
    Set(value As String)
      If _Data Is Nothing Then
        _Data = New Binary(Nothing, "OŌ", "", BinaryCharSet.UTF8, -1)
      End If
      If value IsNot Nothing Then
        _Data.Resize(_Data.GetCodedStringLen(value) + 1)
        _Data.setString(0, value & ChrW(0), -1)
      Else
        _Data.Resize(1)
        _Data.setString(ChrW(0))
      End If
    End Set
  End Property

  Public Property Data As Binary
    Get
      Return _Data
    End Get
    Set(value As Binary)
      _Data = value
    End Set
  End Property

  Public Overrides ReadOnly Property Length As Integer
    Get
      Return If(_Data Is Nothing, 8, _Data.Count + 8)
    End Get
  End Property
End Class

Public Class JUMBFContentBoxXML : Inherits JUMBFContentBox
End Class

Public Class JUMBFContentBoxJSON : Inherits JUMBFContentBox
End Class
End Namespace
