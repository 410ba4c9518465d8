Namespace RenraRia.Picture.MetaData.JUMBF
  ''' <summary>
  ''' Box ISO/IEC 19566-5: base of the superbox, the description box and the content boxes.
  ''' </summary>
  ''' <remarks>
  ''' A box is LBox (4 bytes, length of the whole box), TBox (4 characters) and its contents.
  ''' </remarks>
  Public MustInherit Class JUMBFBox

    ''' <summary>
    ''' Toggles of a description box (jumd).
    ''' </summary>
    <Flags()>
    Public Enum eToggles As Byte
      None = 0
      Requestable = 1
      Label = 2
      ID = 4
      Signature = 8
      PrivateField = 16
    End Enum

    Protected _LBox As Integer
    Protected _TBox As String = ""
    Protected _Data As Binary
    Protected _Toggles As eToggles
    Protected _Label As String
    Protected _Type As Guid
    Protected _ID As Integer
    Protected _Signature As Byte()

    ''' <summary>
    ''' Type of the box (four characters).
    ''' </summary>
    Public ReadOnly Property TBox As String
      Get
        Return _TBox
      End Get
    End Property

    ''' <summary>
    ''' Length of the box as written in the file.
    ''' </summary>
    Public MustOverride ReadOnly Property Length As Integer

    ''' <summary>
    ''' Reads the box at 'Offset' of 'Data' and sets 'Offset' after its end.
    ''' </summary>
    Public Overridable Sub Read(ByVal Data As Binary, ByRef Offset As Integer)
      Dim s As Integer = Offset
      _LBox = Data.getInteger(Offset)
      _TBox = Data.getString(Offset + 4, 4)
      Dim p As Integer = Offset + 8
      Dim e As Integer = s + _LBox
      If _LBox < 8 OrElse e > Data.Count Then e = Data.Count

      Select Case _TBox
        Case "jumd"
          _Type = New Guid(Data.getByteArray(p, 16))
          p += 16
          _Toggles = CType(Data.getByte(p), eToggles)
          p += 1
          If (_Toggles And eToggles.Label) <> 0 Then
            Dim z As Integer = p
            While z < e AndAlso Data.getByte(z) <> 0
              z += 1
            End While
            _Label = If(z > p, System.Text.Encoding.UTF8.GetString(Data.getByteArray(p, z - p)), "")
            p = z + 1
          End If
          If (_Toggles And eToggles.ID) <> 0 AndAlso p + 4 <= e Then
            _ID = Data.getInteger(p)
            p += 4
          End If
          If (_Toggles And eToggles.Signature) <> 0 AndAlso p + 32 <= e Then
            _Signature = Data.getByteArray(p, 32)
          End If
        Case Else
          _Data = New Binary(Nothing, Data.ByteOrder, "", BinaryCharSet.UTF8, -1)
          If e > p Then
            _Data.Resize(e - p)
            _Data.setByteArray(0, Data.getByteArray(p, e - p), 0, e - p)
          End If
      End Select

      Offset = If(_LBox >= 8, s + _LBox, Data.Count)
    End Sub

  End Class
End Namespace
