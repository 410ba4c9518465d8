Imports System.Drawing
Imports Accord.Vision.Detection
Imports IxteRio.Win32.WinAPI
Imports RenraRia.Picture.Tiff

Namespace RenraRia.Picture
  Partial Public Class MakerNotes
#Region "Private Declarations"
#End Region
#Region "Private Methods"
    Private Function IsIgnoredError(ByVal ErrorItem As ErrorSingle) As Boolean
    End Function
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Returns the byte size of the maker note as it would be written. With mv_bIFD set, it is the
    ''' header bytes in mv_ID (if any) plus the header IFD. After an edit (Dirty) with a parsed
    ''' sub-structure, it is recomputed from mv_xTiff or mv_xIFD plus a fixed header length per
    ''' manufacturer. In every other case it is the original byte count in mv_Data.
    ''' </summary>
    Public Function DataLength() As UInteger
      ' Größe inklusiv MakerNote-Header und Header-IFD!
      If mv_bIFD Then
        If mv_ID IsNot Nothing Then
          Return CUInt(mv_ID.Count) + mv_IFD.DataLength
        Else
          Return mv_IFD.DataLength
        End If
      ElseIf Dirty AndAlso mv_bxIFD Then
        Select Case _Manufactor
          Case MakerNoteManufaktor.Apple, MakerNoteManufaktor.FujiFilm, MakerNoteManufaktor.Leica, MakerNoteManufaktor.Minox, MakerNoteManufaktor.Olympus, MakerNoteManufaktor.OM
            Return mv_xTiff.DataLength
          Case MakerNoteManufaktor.Nikon
            Return mv_xTiff.DataLength + 10
          Case MakerNoteManufaktor.Pentax
            Return mv_xTiff.DataLength
          Case MakerNoteManufaktor.Sylkypix
            Return mv_xTiff.DataLength + 16
          Case MakerNoteManufaktor.Samsung
            Return mv_xIFD.DataLength
          Case MakerNoteManufaktor.Kodak
            Return mv_xTiff.DataLength
          Case MakerNoteManufaktor.GeneralImaging
            Return mv_xTiff.DataLength + 10
          Case MakerNoteManufaktor.SonyEricsson
            ' For example, an xTiff of 1000 bytes with two thumbnails of 100 and 50 bytes gives
            ' 1000 + 12 + 150 = 1162.
            If mv_ThumbNail.Length > 0 Then
              Dim t_i As Integer = 0
              For i As Integer = 0 To mv_ThumbNail.GetUpperBound(0)
                t_i += mv_ThumbNail(i).Count
              Next
              Return mv_xTiff.DataLength + 12 + t_i
            Else
              Return mv_xTiff.DataLength + 12
            End If
          Case MakerNoteManufaktor.JKKodak
            Return mv_xTiff.DataLength
          Case MakerNoteManufaktor.Motorola
            Return mv_xTiff.DataLength
          Case Else
            ' Manufacturers without a recomputable layout fall back to the unchanged raw bytes.
            Return mv_Data.Count
        End Select
      Else
        Return mv_Data.Count
      End If
    End Function
    ''' <summary>
    ''' Returns True only when mv_xIFD holds an IFD. Otherwise the function ends without a Return
    ''' and yields the Boolean default, False.
    ''' </summary>
    Public Function Accessable() As Boolean
      ' For Reading/Writing (only)
      Dim t = TryCast(mv_xIFD, IFD)
      If t IsNot Nothing Then Return True
    End Function
    Public Function IFD() As IFD
      Return mv_xIFD
    End Function
    Public Function Manufactor() As String
      Return _Make(_Manufactor)
    End Function
    Public Property ByteOrder() As String
      Get
        Return mv_ByteOrder
      End Get
      Set(ByVal value As String)
        ' Only the two accepted byte-order markers are stored. Any other value is ignored and the
        ' previous byte order stays.
        If value = qi.gdo("Kň") Or value = qi.gdo("OŌ") Then mv_ByteOrder = value
      End Set
    End Property
    Public ReadOnly Property ID As Binary
      Get
        Return mv_ID
      End Get
    End Property
    ''' <summary>
    ''' Raised by the parsed TIFF structure, so any change to it switches DataLength over to the
    ''' recomputed size.
    ''' </summary>
    Private Sub mv_xTiff_IsChanged() Handles mv_xTiff.IsChanged
      Dirty = True
    End Sub
    ''' <summary>
    ''' Reads the camera orientation from manufacturer-specific maker note tags, mapped onto
    ''' TiffOrientation. Without a parsed IFD the result is None. Any exception (failed cast, index
    ''' past the end of a tag value) also gives None. If no branch decides, the result is Normal.
    ''' </summary>
    Public ReadOnly Property Orientation As TiffOrientation
      Get
        If mv_xIFD Is Nothing Then Return TiffOrientation.None
        Try
          Dim t_Tag As IFDTag = Nothing
          Select Case _Manufactor
            Case MakerNoteManufaktor.Canon
              t_Tag = mv_xIFD.Tag(4)
              If t_Tag IsNot Nothing Then
                ' Canon keeps the orientation as element 27 of the UShort array in tag 4.
                Select Case DirectCast(t_Tag.Value, UShort())(27)
                  Case 0
                    Return TiffOrientation.Normal
                  Case 1
                    Return TiffOrientation.Rotate90
                  Case 2
                    Return TiffOrientation.Rotate180
                  Case 3
                    Return TiffOrientation.Rotate270
                  ' MaxValue means no stored rotation. The value is then looked up in tag 13 at a
                  ' byte offset chosen by the camera model.
                  Case UShort.MaxValue
                    ' Kameraorientierung ermitteln
                    t_Tag = mv_xIFD.Tag(13)
                    If t_Tag IsNot Nothing Then
                      Dim t_off As Integer = 0
                      ' Select Case True takes the first condition that matches, so the order of
                      ' these model endings decides the offset. Models not listed return Normal.
                      Select Case True ' For Compare with ending of Model
                        Case mv_Model.EndsWith(qi.gdo("")), mv_Model.EndsWith(qi.gdo(""), StringComparison.OrdinalIgnoreCase) : t_off = 48
                        Case mv_Model.EndsWith(qi.gdo("")) : t_off = 125 ' DO NOT MERGE!! (06.02.2019)
                        Case mv_Model.EndsWith(qi.gdo("7Ņ")) : t_off = 39
                        Case mv_Model.EndsWith(qi.gdo("")) : t_off = 49
                        Case mv_Model.EndsWith(qi.gdo("")) : t_off = 125
                        Case mv_Model.EndsWith(qi.gdo("4Ņ")) : t_off = 125
                        Case mv_Model.EndsWith(qi.gdo("5Ņ")) : t_off = 53
                        Case mv_Model.EndsWith(qi.gdo("7ĲɅ")) : t_off = 48
                        Case mv_Model.EndsWith(qi.gdo("$ĶȲͅ")) : t_off = 49
                        Case mv_Model.EndsWith(qi.gdo("5ĲɅ")) : t_off = 54
                        Case mv_Model.EndsWith(qi.gdo("4ĲɅ")) : t_off = 132
                        Case mv_Model.EndsWith(qi.gdo("0ĶȲͅ")), mv_Model.EndsWith(qi.gdo("")), mv_Model.EndsWith(qi.gdo(""))
                          t_off = 48
                        Case mv_Model.EndsWith(qi.gdo("1ĳȲͅ")), mv_Model.EndsWith(qi.gdo("")), mv_Model.EndsWith(qi.gdo(""))
                          t_off = 49
                        Case mv_Model.EndsWith(qi.gdo("1ĶȲͅ")), mv_Model.EndsWith(qi.gdo("")), mv_Model.EndsWith(qi.gdo(""))
                          t_off = 53
                        Case mv_Model.EndsWith(qi.gdo("2ĳȲͅ"))
                          t_off = 56
                        Case mv_Model.EndsWith(qi.gdo("2ĶȲͅ"))
                          t_off = 125
                        Case mv_Model.EndsWith(qi.gdo("3ĳȲͅ"))
                          t_off = 125
                        Case mv_Model.EndsWith(qi.gdo("4Ĵȳ̲х")), mv_Model.EndsWith(qi.gdo("")), mv_Model.EndsWith(qi.gdo(""))
                          t_off = 48
                        Case Else
                          Return TiffOrientation.Normal
                      End Select
                      ' In this byte, 2 means Rotate270, unlike tag 4, where 2 means Rotate180.
                      ' Any other value falls through to the final Normal.
                      Select Case DirectCast(t_Tag.Value, Byte())(t_off)
                        Case 0 ' Landscape (normal)
                          Return TiffOrientation.Normal
                        Case 1 ' Rotate 90 CW
                          Return TiffOrientation.Rotate90
                        Case 2 ' Rotate 270 CW
                          Return TiffOrientation.Rotate270
                      End Select
                    End If
                End Select
              End If
            ' Tag &H30 uses the same codes 1, 3, 6 and 8 as the standard TIFF/EXIF Orientation
            ' tag.
            Case MakerNoteManufaktor.Panasonic
              t_Tag = mv_xIFD.Tag(&H30)
              If t_Tag IsNot Nothing Then
                Select Case CInt(t_Tag.Value)
                  Case 1
                    Return TiffOrientation.Normal
                  Case 3
                    Return TiffOrientation.Rotate180
                  Case 6
                    Return TiffOrientation.Rotate90
                  Case 8
                    Return TiffOrientation.Rotate270
                End Select
              End If
            Case MakerNoteManufaktor.KonikaMinolta
              Dim t_Flag As Boolean = True
              ' t_Flag is True, so each branch is taken when the model contains the given text.
              ' The two model groups read different tags at different offsets.
              If t_Flag = mv_Model.Contains(qi.gdo("")) Then
                t_Tag = mv_xIFD.Tag(&H114) ' (276)
                If t_Tag IsNot Nothing Then
                  ' The UShort at offset 160 is compared with character codes, here 72, 76 and 82
                  ' for H, L and R.
                  Select Case Convert.CreateInstance(mv_ByteOrder).getUShort(t_Tag.Value, 160)
                    Case AscW("H")
                      Return TiffOrientation.Normal
                    Case AscW("L")
                      Return TiffOrientation.Rotate90
                    Case AscW("R")
                      Return TiffOrientation.Rotate270
                  End Select
                End If
              ElseIf t_Flag = mv_Model.Contains(qi.gdo("")) Then
                t_Tag = mv_xIFD.Tag(&H4)
                If t_Tag IsNot Nothing Then
                  Select Case Convert.CreateInstance(mv_ByteOrder).getUShort(t_Tag.Value, 140)
                    Case AscW("H")
                      Return TiffOrientation.Normal
                    Case AscW("L")
                      Return TiffOrientation.Rotate90
                    Case AscW("R")
                      Return TiffOrientation.Rotate270
                  End Select
                End If
              End If
            Case MakerNoteManufaktor.Pentax
              t_Tag = mv_xIFD.Tag(&H22B)
              If t_Tag IsNot Nothing Then
                ' Only the low four bits count. For example, a byte of &H1A gives 10 and so
                ' Rotate180, the same as 2.
                Select Case DirectCast(t_Tag.Value, Byte())(0) And 15
                  Case 1, 9
                    Return TiffOrientation.Normal
                  Case 2, 10
                    Return TiffOrientation.Rotate180
                  Case 3, 11
                    Return TiffOrientation.Rotate90
                  Case 4, 12
                    Return TiffOrientation.Rotate270
                  Case 13, 14 ' 13 = Automatic no rotation
                    ' 14 = Detected on external monitor
                    Return TiffOrientation.Normal
                End Select
              End If
            ' The Sony tags are tried in order: the sub-IFD in &HB028, then &H20, then &H114, then
            ' &H9400. Each step returns as soon as it yields a result.
            Case MakerNoteManufaktor.Sony
              t_Tag = mv_xIFD.Tag(&HB028) ' 45096
              If t_Tag IsNot Nothing Then
                ' If &HB028 holds a sub-IFD, the getter always returns here, Normal when the
                ' sub-IFD has no recognised value.
                Dim t_IFD = TryCast(t_Tag.Value, IFD)
                If t_IFD IsNot Nothing Then
                  t_Tag = t_IFD.Tag(&H114) ' 276
                  If t_Tag IsNot Nothing Then
                    Select Case Convert.CreateInstance(mv_ByteOrder).getUShort(t_Tag.Value, 180)
                      Case 0 ' normal
                        Return TiffOrientation.Normal
                      Case 1 ' Rotated 90 CCW
                        Return TiffOrientation.Rotate270
                      Case 2 ' Rotated 90 CW
                        Return TiffOrientation.Rotate90
                    End Select
                  End If
                  Return TiffOrientation.Normal
                End If
              End If
              t_Tag = mv_xIFD.Tag(&H20) ' 32
              If t_Tag IsNot Nothing Then
                Try
                  Dim t_data As Byte() = t_Tag.Value
                  ' S_FindDataOffset returns a position. X is used as the start index and Y must
                  ' be at least 48 before the byte at X + 48 is read.
                  Dim t_Position As Point = S_FindDataOffset(t_data, 1)
                  If t_Position <> Point.Empty Then
                    If t_Position.Y >= 48 Then
                      Select Case t_data(t_Position.X + 48)
                        Case 1 ' Normal
                          Return TiffOrientation.Normal
                        Case 2 ' Rotated 180
                          Return TiffOrientation.Rotate180
                        Case 6 ' Rotated 90 CW
                          Return TiffOrientation.Rotate90
                        Case 8 ' Rotated 270 CW
                          Return TiffOrientation.Rotate270
                      End Select
                    End If
                  Else
                    ' With no position found, byte 16 of the tag holds the orientation, where 1
                    ' means Rotate270 and 2 means Rotate90.
                    Select Case t_data(16)
                      Case 0
                        Return TiffOrientation.Normal
                      Case 1
                        Return TiffOrientation.Rotate270
                      Case 2
                        Return TiffOrientation.Rotate90
                    End Select
                  End If
                Catch
                End Try
              End If
              ' Unlike the other Sony branches, this read uses a converter created without
              ' mv_ByteOrder. Any present &H114 tag ends the getter, so &H9400 is only consulted
              ' when &H114 is absent.
              t_Tag = mv_xIFD.Tag(&H114) ' (276)
              If t_Tag IsNot Nothing Then
                Select Case MConvert.CreateInstance().getUShort(t_Tag.Value, 126)
                  Case 0
                    Return TiffOrientation.Normal
                  Case 1
                    Return TiffOrientation.Rotate270
                  Case 2
                    Return TiffOrientation.Rotate90
                End Select
                Return TiffOrientation.Normal
              End If
              ' The orientation byte in tag &H9400 is enciphered. Its offset depends on the model,
              ' and it stays 0 when no model group matches.
              t_Tag = mv_xIFD.Tag(37888) ' &H9400
              If t_Tag IsNot Nothing Then
                Dim t_off As Integer = 0
                Select Case True ' do not use compatible modus !!!!!!!!!!!!!!
                  Case MatchesAny(mv_Model, qi.gdo("").Split(","c))
                    t_off = 36
                  Case MatchesAny(mv_Model, qi.gdo("").Split(","c))
                    t_off = 41
                  Case ContainsAny(mv_Model, qi.gdo("").Split(","c))
                    t_off = 40
                End Select
                ' Only the first byte is deciphered. Codes 1, 3, 6 and 8 follow the TIFF
                ' orientation values, and anything else gives None.
                Select Case SonyDecipher(t_Tag.Value, t_off, 1)(0)
                  Case 1
                    Return TiffOrientation.Normal
                  Case 3
                    Return TiffOrientation.Rotate180
                  Case 6
                    Return TiffOrientation.Rotate90
                  Case 8
                    Return TiffOrientation.Rotate270
                End Select
                Return TiffOrientation.None
              End If
          End Select
        Catch
          Return TiffOrientation.None
        End Try
        ' Reached when the manufacturer has no branch or a branch found no matching tag or value.
        Return TiffOrientation.Normal

      End Get
    End Property
    ''' <summary>
    ''' Case-sensitive whole-string match against each item. Returns False for an empty array.
    ''' </summary>
    Private Function MatchesAny(ByVal TestString As String, ByVal Items() As String) As Boolean
      For i = 0 To Items.GetUpperBound(0)
        If TestString.Equals(Items(i), StringComparison.Ordinal) Then Return True
      Next
      Return False
    End Function
    ''' <summary>
    ''' Case-sensitive substring test: True as soon as TestString contains any item.
    ''' </summary>
    Private Function ContainsAny(ByVal TestString As String, ByVal Items() As String) As Boolean
      For i = 0 To Items.GetUpperBound(0)
        If TestString.Contains(Items(i)) Then Return True
      Next
      Return False
    End Function
    ''' <summary>
    ''' Finds the enclosing TIFF container once and caches it in _Root. The parent can be an IFD, a
    ''' tag whose parent is an IFD or Tiff, or a Tiff directly. Any other parent leaves _Root
    ''' Nothing, and the search is repeated on the next call.
    ''' </summary>
    Private Function GetRoot() As TiffContainer
      If _Root Is Nothing Then
        If TypeOf mv_Parent Is IFD Then
          _Root = DirectCast(mv_Parent, IFD).Root
        ElseIf TypeOf mv_Parent Is IFDTag Then
          Dim t_Tag = DirectCast(mv_Parent, IFDTag)
          If TypeOf t_Tag.Parent Is IFD Then
            _Root = DirectCast(t_Tag.Parent, IFD).Root
          ElseIf TypeOf t_Tag.Parent Is Tiff Then
            _Root = DirectCast(t_Tag.Parent, Tiff)
          End If
          t_Tag = Nothing
        ElseIf TypeOf mv_Parent Is Tiff Then
          _Root = DirectCast(mv_Parent, Tiff)
        End If
      End If
      Return _Root
    End Function
    ''' <summary>
    ''' Uses the root's Width and Height. Only when both are zero does it fall back to
    ''' PixelXDimension and PixelYDimension from the EXIF IFD.
    ''' </summary>
    Private Function GetImageSize() As Size
      Dim t_Root = GetRoot()
      If t_Root IsNot Nothing Then
        Dim t_Result As New Size(t_Root.Width, t_Root.Height)
        If t_Result.IsEmpty Then
          ' Dimension Info aus EXIF-IFD
          Dim t_Exif = t_Root.GetIFDByDef(IFDPos.ExifIFD)
          If t_Exif IsNot Nothing Then
            Try
              ' If either EXIF tag cannot be read or converted, the exception is swallowed and the
              ' empty size is returned.
              t_Result = New Size(CInt(t_Exif.Tag(ExifTag.PixelXDimension).Value), CInt(t_Exif.Tag(ExifTag.PixelYDimension).Value))
            Catch ex As Exception

            End Try
          End If
        End If
        ' When there is no root, the function ends without a Return and gives the default, empty
        ' Size.
        Return t_Result
      End If
    End Function
    ''' <summary>
    ''' Clears the cached root, so the next GetRoot call walks the parent chain again.
    ''' </summary>
    Private Sub ResetRoot()
      _Root = Nothing
    End Sub
    ''' <summary>
    ''' Orders two AF data entries with their &lt; and &gt; operators, returning -1, 1 or 0 in the
    ''' form expected of a Comparison delegate.
    ''' </summary>
    Private Function CompareAFData(ByVal First As Tiff.AFData, ByVal Second As Tiff.AFData) As Integer
      ' Für einen Vergleich des IFDs mit AF-Points
      If First < Second Then
        Return -1
      ElseIf First > Second Then
        Return 1
      Else
        Return 0
      End If
    End Function
#End Region
  End Class
End Namespace
