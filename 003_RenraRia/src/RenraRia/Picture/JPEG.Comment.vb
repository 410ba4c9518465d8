Imports System.Text

Namespace RenraRia.Picture
Partial Public Class JPEG
    Implements MetaPicture, RenraRia.Localization.ILocalizationResource

#Region "Public Functions"
    ''' <summary>
    ''' Gets a thumbnail from this MPO.
    ''' </summary>
    ''' <param name="Type">Type of thumbnail to return.</param>
    ''' <returns>If nothing was found, Nothing is returned.</returns>
    Public Function GetMPOThumbnail(ByVal Type As MPOThumbnailType) As JPEG
        If (_MPEntries.Count = 0) Then Return Nothing 'No MPO data
        For X As Integer = 0 To _MPEntries.Count - 1
            Select Case Type
                Case MPOThumbnailType.Any
                    Dim MPE As MPEntry = _MPEntries(X)
                    Select Case MPE.MPTypeCode
                        Case MPTypeCode.JPEG_Baseline, MPTypeCode.JPEG_Large_Thumbnail
                            Return _MPOJPEGs(X)
                    End Select
                Case MPOThumbnailType.VGA
                    If (_MPEntries(X).MPTypeCode = MPTypeCode.JPEG_Baseline) Then Return _MPOJPEGs(X)
                Case MPOThumbnailType.FullHD
                    If (_MPEntries(X).MPTypeCode = MPTypeCode.JPEG_Large_Thumbnail) Then Return _MPOJPEGs(X)
            End Select
        Next
        Return Nothing 'No thumbnail found of the required type
    End Function
    ''' <summary>
    ''' Gets, adds, updates or removes comments.
    ''' </summary>
    ''' <param name="Type">Which comment(s) to read or modify.</param>
    ''' <value>If set to <strong>Nothing</strong>, the comment or comments are removed as indicated by the <paramref name="Type"/> parameter; else add or update the comment.</value>
    ''' <returns>The comments found, separated by line breaks; <strong>Nothing</strong> if no comment exists.</returns>
    ''' <remarks>
    ''' <strong>CommentType.ImageFormat:</strong> All existing COM markers are removed and a single one is written.<br/>
    ''' Deletion (value is <strong>Nothing</strong>) removes all image format COM markers.<br/>
    ''' <strong>CommentType.UserComment:</strong> If EXIF data does not exist, it is created on-the-fly.<br/>
    ''' <strong>CommentType.XPComment:</strong> Stored as UTF-16 in the first IFD.<br/>
    ''' </remarks>
    Public Overloads Property Comment(ByVal Type As CommentType) As String
        Get
            Dim sReturn As String = ""
            If (CBool(Type And CommentType.UserComment) AndAlso _Tiff IsNot Nothing AndAlso _Tiff.ExifExists) Then
                Dim Entry As UNI_Tag = _Tiff.GetIFDByDef(IFDPos.ExifIFD).Tag(ExifTag.UserComment)
                If Entry IsNot Nothing Then sReturn &= vbCrLf & Global.RenraRia.Picture.Picture.ConvertUserCommentTagToString(Entry, _Tiff.ByteOrder)
            End If
            If CBool(Type And CommentType.ImageFormat) Then
                Dim Entry As JPEGMarker = Me(JPEG_Marker.COM, 0)
                If Entry IsNot Nothing Then
                    With Entry.Data
                        .CharSet = BinaryCharSet.Default
                        sReturn &= vbCrLf & .getASCIIZ(0, 0)
                    End With
                End If
            End If
            If CBool(Type And CommentType.XPComment) AndAlso _Tiff IsNot Nothing Then
                Dim Data As Byte() = CType(_Tiff.Page(0).TagValue(ExifTag.XPComment), Byte())
                If Data IsNot Nothing Then
                    Dim TempStr() As String = System.Text.Encoding.Unicode.GetString(Data).Split(New Char() {ControlChars.NullChar})
                    sReturn &= vbCrLf & TempStr(0)
                End If
            End If
            Try
                Return sReturn.Substring(2)
            Catch ex As ArgumentOutOfRangeException
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As String)
            If CBool(Type And CommentType.UserComment) Then
                If Value IsNot Nothing AndAlso _Tiff Is Nothing Then ExifCreate()
                If _Tiff IsNot Nothing Then
                    If Value IsNot Nothing Then
                        If TypeOf _Tiff Is SmartTIFF Then ReadExifMarker(_ExifMarker)
                        If _Tiff.ExifExists = False Then CType(_Tiff, Tiff).ExifCreate()
                        CType(_Tiff, Tiff).GetIFDByDef(IFDPos.ExifIFD).TagAdd(Global.RenraRia.Picture.Picture.ConvertStringToUserCommentTag(Value, Global.RenraRia.Picture.Picture.UserCommentType.Unicode, _Tiff.ByteOrder))
                        mv_bDirty = True
                    ElseIf _Tiff.ExifExists Then
                        If TypeOf _Tiff Is SmartTIFF Then ReadExifMarker(_ExifMarker)
                        With CType(_Tiff, Tiff).GetIFDByDef(IFDPos.ExifIFD)
                            If .TagExists(ExifTag.UserComment) Then
                                .TagDelete(ExifTag.UserComment)
                                mv_bDirty = True
                            End If
                        End With
                    End If
                End If
            End If
            If CBool(Type And CommentType.ImageFormat) Then
                If Value IsNot Nothing Then
                    MarkerDelete(JPEG_Marker.COM, 0, -1)
                    Dim tmpMarker As New JPEGMarker(JPEG_Marker.COM, New Binary(Value, "shift_jis", "", BinaryCharSet.Default, -1))
                    MarkerAdd(tmpMarker)
                    mv_bDirty = True
                Else
                    If Me.MarkerExists(JPEG_Marker.COM) Then
                        MarkerDelete(JPEG_Marker.COM, 0, -1)
                        mv_bDirty = True
                    End If
                End If
            End If
            If CBool(Type And CommentType.XPComment) Then
                If TypeOf _Tiff Is SmartTIFF Then ReadExifMarker(_ExifMarker)
                If Value IsNot Nothing Then
                    If _Tiff Is Nothing Then ExifCreate()
                    With CType(Me._Tiff, Tiff).Page(0)
                        .TagAdd(ExifTag.XPComment, System.Text.Encoding.Unicode.GetBytes(Value), TIFF_IFDType.Byte)
                        mv_bDirty = True
                    End With
                ElseIf _Tiff IsNot Nothing Then
                    With CType(_Tiff, Tiff).Page(0)
                        If .TagExists(ExifTag.XPComment) Then
                            .TagDelete(ExifTag.XPComment)
                            mv_bDirty = True
                        End If
                    End With
                End If
            End If
        End Set
    End Property
#End Region
#Region "Protected Functions"
    ''' <summary>
    ''' Converts the first <paramref name="MaxBytes"/> bytes to their hexadecimal equivalent.
    ''' </summary>
    ''' <param name="Data">Data to convert to hexadecimal.</param>
    ''' <param name="MaxBytes">Maximum number of bytes to convert; -1 converts all bytes.</param>
    ''' <returns>String sequence of bytes represented in hexadecimal.</returns>
    Public Shared Function HexCode(ByVal Data As Binary, ByVal MaxBytes As Integer) As String
        Dim oReturn As New StringBuilder
        If MaxBytes = -1 Then MaxBytes = Data.Count
        If Data.Count < MaxBytes Then MaxBytes = Data.Count
        If MaxBytes = 0 Then Return ""
        'Write the data
        For X As Integer = 0 To MaxBytes - 1
            oReturn.Append(Data.getByte(X).ToString("x2") & "h")
        Next
        Return oReturn.ToString(0, oReturn.Length - 1)
    End Function
    ''' <summary>
    ''' Converts the first <paramref name="MaxBytes"/> bytes to their hexadecimal equivalent.
    ''' </summary>
    ''' <param name="Data">Data to convert to hexadecimal.</param>
    ''' <param name="MaxBytes">Maximum number of bytes to convert; -1 converts all bytes.</param>
    ''' <returns>String sequence of bytes represented in hexadecimal.</returns>
    Public Shared Function HexCode(ByVal Data As Byte(), ByVal MaxBytes As Integer) As String
        Dim oReturn As New StringBuilder
        If MaxBytes = -1 Then MaxBytes = Data.Length
        If Data.Length < MaxBytes Then MaxBytes = Data.Length
        If MaxBytes = 0 Then Return ""
        'Write the data
        For X As Integer = 0 To MaxBytes - 1
            oReturn.Append(Data(X).ToString("x2") & "h")
        Next
        Return oReturn.ToString(0, oReturn.Length - 1)
    End Function
    ''' <summary>
    ''' Repeats <paramref name="Text"/> <paramref name="Char"/> times.
    ''' </summary>
    ''' <param name="Char">Number of repetitions.</param>
    ''' <param name="Text">Text to repeat, for example a tab (vbTab).</param>
    ''' <returns>The repeated text, or <strong>Empty String</strong> if <paramref name="Char"/> is not positive or <paramref name="Text"/> is empty.</returns>
    Public Shared Function Indent(ByVal [Char] As Integer, ByVal [Text] As String) As String
        If [Char] <= 0 OrElse String.IsNullOrEmpty([Text]) Then Return ""
        Dim tmpVal As New StringBuilder([Char] * [Text].Length)
        For tmpChar = 0 To [Char] - 1
            tmpVal.Append([Text])
        Next
        Return tmpVal.ToString()
    End Function
    ''' <summary>
    ''' Shortens the value of a too long string for a Comment value in a measurment table.
    ''' </summary>
    ''' <param name="Text">String to shorten.</param>
    ''' <returns>Shortened string if necessary, a maximum of 80 chars.<br/>Returns <strong>Empty String</strong> if <paramref name="Text"/> is <strong>Nothing</strong> or does not contain any chars.</returns>
    Public Shared Function ShortenData(ByVal Text As Binary) As String
        If Text Is Nothing Then Return ""
        ShortenData = Text.getASCIIZ(0, 0)
        If String.IsNullOrEmpty(ShortenData) Then Return ""
        If ShortenData.Length > 80 Then ShortenData = ShortenData.Substring(0, 76) & ChrW(&H1F50) & ChrW(&H1F44) & ChrW(&H1F46) & ChrW(&H1F62)
    End Function
    ''' <summary>
    ''' Makes read textual data from markers readable for textboxes.
    ''' </summary>
    ''' <param name="Text">Text to be made readable.</param>
    ''' <param name="Indentation">Number of times <paramref name="IndentText"/> prefixes each line.</param>
    ''' <param name="IndentText">Text used for one indentation level.</param>
    ''' <param name="IndentChar">Char that follows the indentation of each line.</param>
    ''' <param name="TrimFirstLine">True to remove the indentation from the first line.</param>
    ''' <returns>The lines of <paramref name="Text"/> with control chars escaped, joined by line breaks.</returns>
    ''' <remarks>
    ''' Use ShortenData() for string > 80 chars.
    ''' </remarks>
    Public Shared Function MakeBinaryReadable(ByVal Text As String, Optional ByVal Indentation As Integer = Nothing, Optional ByVal IndentText As String = "", Optional ByVal IndentChar As Char = ControlChars.Tab, Optional ByVal TrimFirstLine As Boolean = False) As String
        If Text Is Nothing Then Return Indent(Indentation, IndentText)
        Dim sIndent As String = CStr(IndentChar)
        Dim as_Data() As String = Text.Replace(ChrW(&H1), ChrW(&HB1)).Split(New String() {ChrW(0), ChrW(&HC), ChrW(&HB)}, StringSplitOptions.None) 'Split into lines at null, form feed and vertical tab chars
        If IndentChar.ToString() = IndentText AndAlso IndentChar = ControlChars.Tab Then sIndent = vbTab
        Static as_Chars() As String
        Static as_Escapes() As String
        If as_Chars Is Nothing Then
            ReDim as_Chars(31) '&H00-&H1F
            For X As Integer = 0 To 31
                as_Chars(X) = CStr(Chr(X))
            Next
            ReDim as_Escapes(31)
            as_Escapes(0) = ChrW(&HB1)
            For X As Integer = 1 To 31
                as_Escapes(X) = "\" & X.ToString("x2")
            Next
        End If
        For X As Integer = 0 To as_Data.GetUpperBound(0)
            Dim X2 As String = as_Data(X)
            For Y As Integer = 0 To as_Chars.Length - 1
                If X2.Contains(as_Chars(Y)) Then X2 = X2.Replace(as_Chars(Y), as_Escapes(Y))
            Next
            as_Data(X) = Indent(Indentation, IndentText) & sIndent & X2
        Next
        If TrimFirstLine Then as_Data(0) = as_Data(0).Substring(Indentation * IndentText.Length)
        Return String.Join(vbNewLine, as_Data)
    End Function
#End Region
End Class
End Namespace
