' Describes a JUMBF description box through a type GUID, a label and toggle flags, which the
' two-argument constructor sets. Length computes the box size from whichever toggle bits are set.
' IsExif compares the stored type with a GUID built once from a fixed byte table.
Namespace RenraRia.Picture.MetaData.JUMBF
''' <summary>
''' Description Box ISO/IEC 19566-5
''' </summary>
Public Class JUMBFDescriptionBox : Inherits JUMBFBox
  Public Shared ReadOnly UUIDEXIF As Guid = CreateExifUuid()

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Sets only the Requestable and Label toggles, so Length counts the label but neither signature
  ''' nor ID.
  ''' </summary>
  Public Sub New(label As String, Type As Guid)
    _Toggles = eToggles.Requestable Or eToggles.Label
    _Label = label
    _Type = Type
  End Sub

  Protected Shared Function CreateExifUuid() As Guid
    Dim bytes(15) As Byte
    bytes(0) = &H45
    bytes(1) = &H78
    bytes(2) = &H69
    bytes(3) = &H66
    bytes(4) = 0
    bytes(5) = &H11
    bytes(6) = 0
    bytes(7) = &H10
    bytes(8) = &H80
    bytes(9) = 0
    bytes(10) = 0
    bytes(11) = &HAA
    bytes(12) = 0
    bytes(13) = &H38
    bytes(14) = &H9B
    bytes(15) = &H71
    ' The Guid(Byte()) constructor reads its first three fields little-endian, so the printed GUID
    ' text shows those bytes in a different order.
    Dim result As New Guid(bytes)
    Return result
  End Function

  Public ReadOnly Property IsExif As Boolean
    Get
      Return _Type = UUIDEXIF
    End Get
  End Property

  Public ReadOnly Property Label As String
    Get
      Return _Label
    End Get
  End Property

  Public ReadOnly Property Type As Guid
    Get
      Return _Type
    End Get
  End Property

  Public ReadOnly Property Toggles As eToggles
    Get
      Return _Toggles
    End Get
  End Property

  Public Overrides ReadOnly Property Length As Integer
    Get
      ' Example: label "abc" with Label set gives 9 + 3 + 1 = 13. A null or empty label still adds
      ' one for its terminator.
      Length = 9
      If (_Toggles And eToggles.Label) <> 0 Then
        With _Label
          If String.IsNullOrEmpty(_Label) Then
            Length += 1
          Else
            Length += _Label.Length + 1
          End If
        End With
      End If
      ' Signature and ID add fixed amounts only when their toggle bits are set.
      If (_Toggles And eToggles.Signature) <> 0 Then Length += 32
      If (_Toggles And eToggles.ID) <> 0 Then Length += 4
    End Get
  End Property

End Class
End Namespace
