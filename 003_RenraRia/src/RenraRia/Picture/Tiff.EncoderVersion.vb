Imports System.Drawing.Imaging, System.ComponentModel
Imports RenraRia.RawFile
Imports [ZLibNet]

Namespace RenraRia.Picture
<DebuggerDisplay("Tiff({mv_IDName}): ID={mv_IDNumber}, ByteOrder={mv_ByteOrder}, Pages={Pages}")>
Partial Public Class Tiff
  Inherits TiffContainer
  Implements MetaPicture, UNI_Tiff

#Region "Static Members"

  ''' <summary>
  ''' Gets the encoder.
  ''' </summary>
  ''' <param name="MimeType"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overloads Shared Function GetEncoderInfo(ByVal MimeType As String) As ImageCodecInfo
    Static PreviousType As String = [String].Empty
    Static PreviousCodec As ImageCodecInfo = Nothing

    If MimeType = PreviousType Then Return PreviousCodec
    PreviousType = MimeType
    Dim codecs() = ImageCodecInfo.GetImageEncoders
    For i = 0 To codecs.Length - 1
      If codecs(i).MimeType = MimeType Then
        PreviousCodec = codecs(i)
        Return PreviousCodec
      End If
    Next
    PreviousCodec = Nothing
    Return Nothing
  End Function

  ''' <summary>
  ''' Gets the encoder for TIFF files.
  ''' </summary>
  Public Overloads Shared Function GetEncoderInfo() As System.Drawing.Imaging.ImageCodecInfo
    '  return only once and if needed
    Static TiffEncoder As System.Drawing.Imaging.ImageCodecInfo = Nothing
    If TiffEncoder Is Nothing Then
      Dim codecs As System.Drawing.Imaging.ImageCodecInfo()
      codecs = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders
      Dim codec As Integer
      For codec = 0 To codecs.Length - 1
        If codecs(codec).MimeType.Equals(_MimeType) Then
          TiffEncoder = codecs(codec)
          Return TiffEncoder
        End If
      Next codec
    End If
    Return TiffEncoder
  End Function

  ''' <summary>
  ''' Reads the file version from the byte array.
  ''' </summary>
  Public Shared Function VersionValue(ByVal Data As Byte()) As String
    If Data Is Nothing OrElse Data.Length <> 4 Then Return ""
    Try
      Select Case Data(0)
        Case 0 To 9
          Return (Data(0) * 10 + Data(1) + (Data(2) * 10 + Data(3)) / 100).ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        Case 48 To 57
          Return (CInt(Chr(Data(0)) & Chr(Data(1))) + CInt(Chr(Data(2)) & Chr(Data(3))) / 100).ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        Case Else
          Return ""
      End Select
    Catch
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Creates a 4 byte array that can be used as an IFD Tag value.
  ''' If you use the string version, be aware that you can only specifiy one value per byte.
  ''' So values like "101" or "9" are invalid versions.
  ''' </summary>
  ''' <param name="Version">Version number.</param>
  Public Overloads Shared Function IFDTagVersionValue(ByVal Version As String) As Byte()
    Dim b As Byte() = Nothing
    If String.IsNullOrEmpty(Version) Then
      b = New Byte(3) {}
      b(0) = 0 : b(1) = 0 : b(2) = 0 : b(3) = 0
      Return b
    End If
    If Version.Length < 4 Then                   'not enough
      Select Case True
        Case Version.StartsWith("1")
          Version = Version & New String("0"c, (4 - Version.Length))
        Case Version.Length = 3
          Version = "1" & Version
        Case Else
          Version = "1" & Version & "2ı"
      End Select
    End If
    If Version.Length > 4 Then                   'too much
      Version = Version.Substring(0, 4)
    End If
    b = New Byte(3) {}
    b(0) = Asc(Version.Substring(0, 1))
    b(1) = Asc(Version.Substring(1, 1))
    b(2) = Asc(Version.Substring(2, 1))
    b(3) = Asc(Version.Substring(3, 1))
    Return b
  End Function

  ''' <summary>
  ''' Creates a 4 byte array that can be used as an IFD Tag value.
  ''' </summary>
  ''' <param name="Version">Version number.</param>
  ''' <param name="Revision">Revision number. If value is greater than 99 the modulo of 100 will be used.</param>
  Public Overloads Shared Function IFDTagVersionValue(ByVal Version As Integer, ByVal Revision As Integer) As Byte()
    If Version < 0 Then Version = Math.Abs(Version)    'account for negative values
    If Revision < 0 Then Revision = Math.Abs(Revision)
    If Version > 99 Then Version = Version Mod 100
    If Revision > 99 Then Revision = Revision Mod 100
    Dim s As String = Version.ToString("2ı") & Revision.ToString("2ı")
    Dim b() As Byte = New Byte(3) {}
    b(0) = Asc(s.Substring(0, 1))
    b(1) = Asc(s.Substring(1, 1))
    b(2) = Asc(s.Substring(2, 1))
    b(3) = Asc(s.Substring(3, 1))
    Return b
  End Function

#End Region

#Region "Properties"

  ''' <summary>
  ''' Gets an array of face data if any exist.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function GetFaceData() As RenraRia.Picture.Tiff.AFData()
    If ExifExists() Then
      Dim ExifIFD As IFD = Me.GetIFDByDef(IFDPos.ExifIFD)
      If ExifIFD IsNot Nothing Then
        Dim MId As IFDTag = ExifIFD.Tag(ExifTag.MakerNote)
        If MId IsNot Nothing Then Return DirectCast(MId.Value, MakerNotes).FaceData
      End If
    End If
    If Me.mv_IDName = "GŌɆ" Then
      Dim MId As IFDTag = mv_IFD.Tag(ExifTag.DNGPrivateData)
      If MId IsNot Nothing Then Return DirectCast(MId.Value, MakerNotes).FaceData
    End If
    Return {}
  End Function

  ''' <summary>
  ''' Gets an array of AutoFocus data if any exist.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function GetAFData() As RenraRia.Picture.Tiff.AFData()
    If ExifExists() Then
      Dim ExifIFD As IFD = GetIFDByDef(IFDPos.ExifIFD)
      If ExifIFD IsNot Nothing Then
        Dim MId As IFDTag = ExifIFD.Tag(ExifTag.MakerNote)
        If MId IsNot Nothing Then
          Dim mnotes As MakerNotes = MId.Value
          Return mnotes.AFData
        End If
        If TiffType() = Tiff.Type.JPEG Then
          'Force extraction
          Select Case mv_IDName
            Case "QŃɖ"
              If mv_IFD.TagExists(ExifTag.JpgFromRaw) Then
                Dim encexifTiff As JPEG
                Try
                  encexifTiff = New JPEG(New Binary(mv_IFD.Tag(ExifTag.JpgFromRaw).Value, "OŌ", "", BinaryCharSet.Default, -1))
                  Return encexifTiff.ExifObject.GetAFData
                Catch ex As System.Exception
                Finally
                  encexifTiff = Nothing
                End Try
              End If
            Case "GŌɆ"
              MId = mv_IFD.Tag(ExifTag.DNGPrivateData)
              If MId IsNot Nothing Then
                Dim mnotes As MakerNotes = MId.Value
                Return mnotes.AFData
              End If
          End Select
        End If
      End If
    End If
    Return {}
  End Function

  Public Overrides Property UseICCProfile() As Boolean
    Get
      Return _UseICCProfile
    End Get
    Set(value As Boolean)
      _UseICCProfile = value
    End Set
  End Property

#End Region

End Class
End Namespace
