' Holds the state of one maker-note block in an image's metadata. The constructor stores the
' caller's ID, raw data, IFD, make text and manufacturer value. _Make later turns the manufacturer
' value into a name, using the stored make text as a fallback. Most other fields start at fixed
' defaults or empty arrays until other members of the class fill them.
Namespace RenraRia.Picture
Partial Public Class MakerNotes

  Private mv_ID As Binary
  Private mv_Make As String = qi.gdo ("")
  Private mv_Model As String = qi.gdo ("")
  Private mv_Parent As Object

  ''' <summary>
  ''' Stays None until the constructor assigns the caller's value.
  ''' </summary>
  Private _Manufactor As MakerNoteManufaktor = MakerNoteManufaktor.None
  Private mv_IFD As IFD
  Private WithEvents mv_xTiff As Tiff
  Private mv_Offset As UInteger = 0
  Private mv_bFixOffset As Boolean = False
  Private mv_ByteOrder As String = qi.gdo ("Kň")
  Private mv_Start As UInteger
  Private mv_bIFD As Boolean = False
  Private mv_Data As Binary
  Private mv_MSOffset As Integer
  ''' <summary>
  ''' Starts as an empty array rather than Nothing, so its Length can be read before any thumbnail
  ''' is added.
  ''' </summary>
  Private mv_ThumbNail () As Binary = New Binary () {}
  Private mv_xIFD As IFD
  Private mv_bxIFD As Boolean = False

  Public Dirty As Boolean = False
  Public ClearMSOffset As Boolean = False

  Private mv_xSaveID () As Byte
  Private mv_SubIFDTags () As ExifTag = New ExifTag () {}
  Private mv_SubIFDStarts () As UInteger = New UInteger () {}

  Private _bDNG As Boolean = False
  Private _DNGAdobeData () As Byte
  Private _DNGAdobeByteOrder As String = Nothing
  Private _DNGAdobeMakerNotesAdress As Integer
  Private _DNGData As Binary
  Private _Root As TiffContainer = Nothing

  ''' <summary>
  ''' Shared, so a single array serves every MakerNotes instance.
  ''' </summary>
  Protected Shared _SonyDecipherCode () As Byte = New Byte () {}

  Public Sub New (Container As TiffContainer, Parent As Object, ID As Binary, Data As Binary, MakerIFD As IFD, Make As String, Manufactor As MakerNoteManufaktor)

    _Manufactor = Manufactor
    mv_Parent = Parent
    mv_ID = ID
    mv_Data = Data
    mv_IFD = MakerIFD
    ' mv_xIFD starts as the same IFD reference as mv_IFD.
    mv_xIFD = MakerIFD
    ' mv_bIFD is True only when a non-Nothing IFD was passed.
    If mv_IFD IsNot Nothing Then mv_bIFD = True
    ' The make text stored here is what _Make returns for DJI, Motorola and any unlisted value.
    mv_Make = Make

  End Sub

  ''' <summary>
  ''' Returns a manufacturer name for Value, or mv_Make when Value has no fixed mapping.
  ''' </summary>
  Private Function _Make (Value As MakerNoteManufaktor) As String

    Select Case Value
      Case MakerNoteManufaktor.Camera, MakerNoteManufaktor.Canon, MakerNoteManufaktor.Casio, MakerNoteManufaktor.Epson, MakerNoteManufaktor.Hasselblad, MakerNoteManufaktor.JVC, MakerNoteManufaktor.Leica, MakerNoteManufaktor.Mamiya, MakerNoteManufaktor.Minox, MakerNoteManufaktor.Nikon, MakerNoteManufaktor.Olympus, MakerNoteManufaktor.Panasonic, MakerNoteManufaktor.Pentax, MakerNoteManufaktor.Ricoh, MakerNoteManufaktor.Rollei, MakerNoteManufaktor.Samsung, MakerNoteManufaktor.Sanyo, MakerNoteManufaktor.Supra, MakerNoteManufaktor.Sony, MakerNoteManufaktor.Sylkypix, MakerNoteManufaktor.Yakumo, MakerNoteManufaktor.Apple
        ' ToString on an enum gives the member name, so MakerNoteManufaktor.Nikon returns "Nikon".
        Return Value.ToString ()

      Case MakerNoteManufaktor.Casio2 : Return qi.gdo ("EŤɷͪѭԡ")
      Case MakerNoteManufaktor.FujiFilm : Return qi.gdo ("BŶɨͨ")
      Case MakerNoteManufaktor.GeneralImaging : Return qi.gdo ("G[ƔʗΘҕ")
      Case MakerNoteManufaktor.Kodak : Return qi.gdo ("D\\ũʊ")
      Case MakerNoteManufaktor.KonikaMinolta : Return qi.gdo ("D`ƀʆΉэں")
      Case MakerNoteManufaktor.OM : Return qi.gdo ("T\×")
      Case MakerNoteManufaktor.SonyEricsson : Return qi.gdo ("Sz")
      Case MakerNoteManufaktor.JKKodak : Return qi.gdo ("R~ƀʉΈэڝݼࡨ")
      Case MakerNoteManufaktor.Sigma : Return qi.gdo ("VōɄ" & ChrW (&H34F) & "р")
      Case MakerNoteManufaktor.DSCMaker : Return qi.gdo ("DPã")
      ' DJI and Motorola take the same path as Case Else and return the constructor's make text.
      Case MakerNoteManufaktor.DJI, MakerNoteManufaktor.Motorola
        Return mv_Make

      Case Else
        Return mv_Make

    End Select

  End Function

End Class
End Namespace
