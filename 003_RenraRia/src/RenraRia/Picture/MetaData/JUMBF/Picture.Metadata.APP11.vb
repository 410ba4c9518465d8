Imports RenraRia.Picture.MetaData.JUMBF

Namespace RenraRia.Picture.MetaData.JUMBF
  ''' <summary> Class containing APP11 JUMBF data </summary>
  Public Class APP11
    Inherits JPEGMarker

    Protected _Box As JUMBFSuperBox

    ''' <summary> Testing procedure using test XMP file </summary>
    ''' <remarks>Only for testing</remarks>
    Public Shared Sub Test()
      Dim sXMP = IO.File.ReadAllText("\..\..\TestData\TestMeta.jxr").Replace("!", "")
      Dim aData(((sXMP.Length >> 1)) - 1) As Byte
      Dim iStart As Integer = 0

      For I = 0 To aData.Length - 1
        aData(I) = Byte.Parse(sXMP.Substring(iStart, 2), Globalization.NumberStyles.HexNumber)
        iStart += 2
      Next

      Dim oXMP As New APP11(aData)
    End Sub

#Region "New structure"

    ''' <summary> Create JPEG APP11 Marker with for JUMBF Box </summary>
    Public Sub New()
      Marker = JPEG_Marker.APP11
      mv_oData = New Binary(Nothing, "OŌ", "", BinaryCharSet.Default, -1)
      mv_oData.Resize(16)
      mv_oData.setString(0, "Hő", -1)
      mv_oData.setUShort(2, 1) ' Box Instance Number
      mv_oData.setInteger(4, 1) ' Packet Sequence Number
      mv_oData.setString(12, "nŶɯͣ", -1)
      Read()
    End Sub

    ''' <summary> Create this APP11 marker from JPEGMarker </summary>
    ''' <param name="Marker">JPEGMarker that is to be used to construct this marker</param>
    Public Sub New(ByVal Marker As JPEGMarker)
      MyBase.New(Marker.Marker, Marker.Data)
      Select Case Me.Marker
        Case JPEG_Marker.APP11
          If Signature <> "Hő" Then Throw New ApplicationException("Invalid APP11 data")
        Case Else
          Throw New ApplicationException("JPEGMarker is not a APP11 JPEGMarker")
      End Select
      Read()
    End Sub

    ''' <summary> Create this APP11 marker from Binary structure </summary>
    ''' <param name="Data">Binary data structure containing APP11 data</param>
    Public Sub New(ByVal Data As Binary)
      Marker = JPEG_Marker.APP11
      mv_oData = Data
      mv_oData.ByteOrder = "OŌ"
      If Signature <> "Hő" Then Throw New ApplicationException("Invalid APP11 data")
      Read()
    End Sub

    ''' <summary> Create this APP11 marker from an byte array with binary data </summary>
    ''' <param name="Marker">JPEG Marker to match against the actual APP11 marker</param>
    ''' <param name="Data">Byte array containing APP11 data</param>
    Public Sub New(ByVal Marker As JPEG_Marker, ByVal Data As Binary)
      MyBase.New(Marker, Data)
      mv_oData.ByteOrder = "OŌ"
      Select Case Marker
        Case JPEG_Marker.APP11
          If Signature <> "Hő" Then Throw New ApplicationException("Invalid APP11 data")
        Case Else
          Throw New ApplicationException("Marker is not a APP11 JPEG Marker")
      End Select
      Read()
    End Sub

    ''' <summary> Create this APP11 marker from an byte array with binary data </summary>
    ''' <param name="Data">Byte array containing APP11 data</param>
    Public Sub New(ByVal Data() As Byte)
      mv_oData.ByteOrder = "OŌ"
      Dim bMark As Byte = Data(0)

      Select Case bMark
        Case &HFF
          If Data.Length < 4 Then Throw New ApplicationException("Invalid APP11 data")
          Marker = CType(Data(1), JPEG_Marker)
          Dim iLen As UShort = MConvert.CreateInstance.getUShort(Data, 2)
          If iLen < 4 OrElse iLen > Data.Length Then Throw New ApplicationException("Invalid APP11 data")
          mv_oData.Resize(iLen - 2)
          mv_oData.setByteArray(0, Data, 4, iLen - 4)
          Select Case Me.Marker
            Case JPEG_Marker.APP11
              If Signature <> "Hő" Then Throw New ApplicationException("Invalid APP11 data")
            Case Else
              Throw New ApplicationException("Marker is not a APP11 JPEG Marker")
          End Select
        Case Else
          Throw New ApplicationException("JPEGMarker is not a APP11 JPEGMarker")
      End Select
      Read()
    End Sub

    ''' <summary> Read JUMBF root and find all required boxes </summary>
    Protected Sub Read()
      _Box = New JUMBFSuperBox(mv_oData, 8)
    End Sub

    ''' <summary> Get Signature for this APP11 JUMBF Marker </summary>
    Public ReadOnly Property Signature As String
      Get
        Return mv_oData.getString(0, 2)
      End Get
    End Property

    ''' <summary> Get the box instance number </summary>
    Public Property BoxInstanceNumber As UShort
      Get
        Return mv_oData.getUShort(2)
      End Get
      Set
        If mv_oData.Count < 16 Then
          mv_oData.Resize(16)
        End If
        mv_oData.setUShort(2, Value)
      End Set
    End Property

    ''' <summary> Get packet Sequence Number </summary>
    Public Property PacketSequenceNumber As Integer
      Get
        Return mv_oData.getInteger(4)
      End Get
      Set
        If mv_oData.Count < 16 Then
          mv_oData.Resize(16)
        End If
        mv_oData.setInteger(4, Value)
      End Set
    End Property

    ''' <summary> Get the Box length </summary>
    ''' <returns>Box length</returns>
    Public ReadOnly Property BoxLength As Integer
      Get
        Return _Box.Length
      End Get
    End Property

    Public ReadOnly Property Label As String
      Get
        While mv_oData.Count < 16
          Return ""
        End While
        Return mv_oData.getString(12, 4)
      End Get
    End Property

    Public ReadOnly Property Box As JUMBFSuperBox
      Get
        Return _Box
      End Get
    End Property

#End Region

    ''' <summary> Create a APP11 Marker object from a JPEGMarker object containing APP11 data </summary>
    ''' <param name="Marker">JPEGMarker to be used to construct the APP11 Marker from</param>
    ''' <returns>This object as APP11</returns>
    Public Shared Function From(ByVal Marker As JPEGMarker) As APP11
      Return New APP11(Marker.Marker, Marker.Data)
    End Function

    Public Shared Function IsAPP11Compatible(ByVal Marker As JPEGMarker) As Boolean
      Select Case Marker.Marker
        Case JPEG_Marker.APP11
          If Marker.Data.getString(0, 2) = "Hő" Then Return True
      End Select

      Return False
    End Function

    ''' <summary> Get extension for Exif data in the APP11 marker </summary>
    ''' <returns>The Exif JUMBF Extension Box when successfull, otherwise Nothing</returns>
    Public Function GetExifContentBox() As JUMBFContentBox
      If _Box Is Nothing Then Return Nothing
      Dim oBox As JUMBFSuperBox = _Box.FindSuperBoxByLabel("AŻɫͧ")
      Return If(oBox Is Nothing, Nothing, oBox.JUMBFContentBox)
    End Function

    ''' <summary> Create the root JUMBF Box with Exif extension </summary>
    ''' <returns>The Exif JUMBF Extension Box when successfull, otherwise Nothing</returns>
    Public Function CreateExifContentBox() As JUMBFContentBox
      If _Box IsNot Nothing Then
        Dim oBox As JUMBFSuperBox = _Box.FindSuperBoxByLabel("AŻɫͧ")
        If oBox IsNot Nothing Then Return oBox.JUMBFContentBox
      End If
      Dim oDesc As New JUMBFDescriptionBox("AŻɫͧ", JUMBFDescriptionBox.UUIDEXIF)
      Dim oContent As New JUMBFContentBoxXML()
      Dim oSuperBox As JUMBFSuperBox = JUMBFSuperBox.CreateSuperBox(oDesc, oContent)

      If _Box Is Nothing Then
        _Box = oSuperBox
      Else
        Select Case _Box.TypesOfChilds
          Case JUMBFSuperBox.ContentType.JUMBFSuperBox
            _Box.Add(oSuperBox)
          Case Else
            Dim oOld As JUMBFSuperBox = _Box
            _Box = New JUMBFSuperBox
            _Box.Add(oOld)
            _Box.Add(oSuperBox)
        End Select
      End If
      Return oContent
    End Function

  End Class

End Namespace
