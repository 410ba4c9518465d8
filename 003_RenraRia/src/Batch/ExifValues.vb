''' <summary>
''' Liest den Wert eines Exif-Tags als Text (Datumsangaben als Datum), als Gegenstück zu
''' frmProcess.TranslateString2Exif; gebraucht von der Stapelverarbeitung und den Kameraprofilen.
''' </summary>
Public Module ExifValues

    ' Verweise der ersten Seite auf das Exif- und das GPS-Verzeichnis
    Private Const ExifIFDPointer As Integer = &H8769
    Private Const GPSIFDPointer As Integer = &H8825

    ''' <summary>
    ''' Wert eines Exif-Tags
    ''' </summary>
    ''' <param name="Exif">Exif-Daten des Bildes</param>
    ''' <param name="Tag">Name des Tags (ExifTag oder GPSTag) oder <see cref="Batch.ExifTagInfo"/></param>
    ''' <param name="Index">Stelle in einem Tag mit mehreren Werten; -1: alle Werte, durch ; getrennt</param>
    ''' <returns>Text des Wertes, bei Datumsangaben ein Datum; Nothing, wenn das Bild den Tag nicht hat.</returns>
    Public Function TranslateExif2String(ByVal Exif As RenraRia.Picture.Tiff, ByVal Tag As Object, Optional ByVal Index As Integer = -1) As Object
        If Exif Is Nothing OrElse Tag Is Nothing Then Return Nothing
        Dim TagID As Integer
        Dim GPS As Boolean = False
        If TypeOf Tag Is Batch.ExifTagInfo Then
            With DirectCast(Tag, Batch.ExifTagInfo)
                TagID = CInt(.Tag)
                If Index < 0 Then Index = .ArrayPos
            End With
        Else
            Dim Name As String = CStr(Tag)
            If String.IsNullOrEmpty(Name) Then Return Nothing
            Dim ExifID As RenraRia.Picture.ExifTag
            Dim GPSID As RenraRia.Picture.GPSTag
            If [Enum].TryParse(Name, True, ExifID) Then
                TagID = CInt(ExifID)
            ElseIf [Enum].TryParse(Name, True, GPSID) Then
                TagID = CInt(GPSID)
                GPS = True
            Else
                Return Nothing
            End If
        End If

        Dim Page As RenraRia.Picture.IFD = Exif.Page(0)
        If Page Is Nothing Then Return Nothing
        Dim Dir As RenraRia.Picture.IFD = Nothing
        If GPS Then
            Dir = SubIFD(Page, GPSIFDPointer)
        ElseIf Page.TagExists(TagID) Then
            Dir = Page
        Else
            Dir = SubIFD(Page, ExifIFDPointer)
            If Dir Is Nothing OrElse Not Dir.TagExists(TagID) Then Dir = SubIFD(Page, GPSIFDPointer)
        End If
        If Dir Is Nothing OrElse Not Dir.TagExists(TagID) Then Return Nothing

        Dim Value As Object = Dir.Tag(TagID).Value
        If Value Is Nothing Then Return Nothing
        If TypeOf Value Is String Then
            Dim Text As String = CStr(Value).TrimEnd(ChrW(0), " "c)
            ' Exif-Datum "yyyy:MM:dd HH:mm:ss"
            Dim d As Date
            If Text.Length = 19 AndAlso Date.TryParseExact(Text, "yyyy:MM:dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
            Return Text
        End If
        If TypeOf Value Is Byte() Then
            Return System.Text.Encoding.Default.GetString(DirectCast(Value, Byte())).TrimEnd(ChrW(0), " "c)
        End If
        If TypeOf Value Is Array Then
            Dim Items As Array = DirectCast(Value, Array)
            If Index >= 0 Then
                If Index >= Items.Length Then Return Nothing
                Return System.Convert.ToString(Items.GetValue(Index), Globalization.CultureInfo.InvariantCulture)
            End If
            Dim Texts(Items.Length - 1) As String
            For i As Integer = 0 To Items.Length - 1
                Texts(i) = System.Convert.ToString(Items.GetValue(i), Globalization.CultureInfo.InvariantCulture)
            Next
            Return String.Join(";", Texts)
        End If
        Return System.Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function SubIFD(ByVal Page As RenraRia.Picture.IFD, ByVal Pointer As Integer) As RenraRia.Picture.IFD
        If Not Page.TagExists(Pointer) Then Return Nothing
        Return TryCast(Page.Tag(Pointer).Value, RenraRia.Picture.IFD)
    End Function

End Module
