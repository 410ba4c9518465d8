Imports System.IO

Namespace RenraRia.Picture
    ''' <summary>
    ''' Texte aus den Metadaten eines Bildes: Variablen wie %Artist% oder %IPTC_City% (die Liste von dlgExifVariable),
    ''' und die Umbenennungsvorschrift (Kopieren von der Karte, Umbenennen-Dialog).
    ''' </summary>
    Partial Public Class Picture

        ' Ersatz einer Variablen, deren Wert im Bild fehlt (wie CameraDefinition.ReplaceTagVars)
        Private Const VariableMissing As String = "?"

#Region "Shared: Variablen"

        ''' <summary>
        ''' Ersetzt die Metadaten-Variablen eines Textes (%Name%, die Namen von dlgExifVariable). Unbekannte Variablen
        ''' bleiben samt ihren %-Zeichen stehen, damit der Aufrufer eigene (%w%, %h%, ...) ersetzen kann.
        ''' </summary>
        ''' <param name="Text">Text mit Variablen</param>
        ''' <param name="Exif">Exif-Daten des Bildes oder Nothing</param>
        ''' <param name="IPTC">IPTC-Daten des Bildes oder Nothing</param>
        ''' <param name="FileName">Voller Name der Bilddatei</param>
        Public Shared Function FormattedTextByMetaData(ByVal Text As String, ByVal Exif As Tiff, ByVal IPTC As IPTC, ByVal FileName As String) As String
            If Text Is Nothing Then Return ""
            Dim parts As String() = Text.Split("%"c)
            If parts.Length < 3 Then Return Text
            Dim result As New System.Text.StringBuilder(parts(0))
            Dim i As Integer = 1
            While i < parts.Length
                If i = parts.Length - 1 Then
                    ' ein einzelnes % ohne Gegenstück
                    result.Append("%"c).Append(parts(i))
                    Exit While
                End If
                Dim value As String = VariableValue(parts(i), Exif, IPTC, FileName)
                If value Is Nothing Then
                    result.Append("%"c).Append(parts(i)).Append("%"c)
                Else
                    result.Append(value)
                End If
                result.Append(parts(i + 1))
                i += 2
            End While
            Return result.ToString
        End Function

        ''' <summary>
        ''' Wert einer Variablen; Nothing, wenn der Name keine Metadaten-Variable ist.
        ''' </summary>
        Protected Shared Function VariableValue(ByVal Name As String, ByVal Exif As Tiff, ByVal IPTC As IPTC, ByVal FileName As String) As String
            If String.IsNullOrEmpty(Name) Then Return Nothing
            If FileName Is Nothing Then FileName = ""

            If Name.StartsWith("IPTC_", StringComparison.OrdinalIgnoreCase) Then
                Dim tagName As String = Name.Substring(5)
                Dim appTag As IPTCApplicationTag
                Dim envTag As IPTCEnvelopeTag
                Dim tags As IPTCTag() = Nothing
                If [Enum].TryParse(tagName, True, appTag) Then
                    If IPTC IsNot Nothing Then tags = IPTC.Tag(appTag)
                ElseIf [Enum].TryParse(tagName, True, envTag) Then
                    If IPTC IsNot Nothing Then tags = IPTC.Tag(envTag)
                Else
                    Return Nothing
                End If
                If tags Is Nothing OrElse tags.Length = 0 Then Return VariableMissing
                Return String.Join(", ", (From t In tags Select ValueText(t.Value)).ToArray)
            End If

            Dim page0 As IFD = Nothing
            Dim exifIFD As IFD = Nothing
            If Exif IsNot Nothing Then
                Try
                    page0 = Exif.Page(0)
                    exifIFD = Exif.GetIFDByDef(IFDPos.ExifIFD)
                Catch
                End Try
            End If

            Select Case Name.ToLowerInvariant
                Case "software" : Return TagText(page0, ExifTag.Software)
                Case "artist" : Return TagText(page0, ExifTag.Artist)
                Case "imagedescription" : Return TagText(page0, ExifTag.ImageDescription)
                Case "copyright1", "copyright2"
                    ' Copyright: Fotograf NUL Redakteur
                    Dim t As IFDTag = If(page0 Is Nothing, Nothing, page0.Tag(ExifTag.Copyright))
                    If t Is Nothing OrElse t.Value Is Nothing Then Return VariableMissing
                    Dim c As String() = CStr(t.Value).Split(ChrW(0))
                    Dim n As Integer = If(Name.EndsWith("1"), 0, 1)
                    Return If(n < c.Length, c(n).Trim, "")
                Case "cameraownername" : Return TagText(exifIFD, ExifTag.CameraOwnerName)
                Case "bodyserialnumber" : Return TagText(exifIFD, ExifTag.BodySerialNumber)
                Case "lensspecification" : Return TagText(exifIFD, ExifTag.LensSpecification)
                Case "lensmake" : Return TagText(exifIFD, ExifTag.LensMake)
                Case "lensmodel" : Return TagText(exifIFD, ExifTag.LensModel)
                Case "lensserialnumber" : Return TagText(exifIFD, ExifTag.LensSerialNumber)
                Case "focallengthin35mmfilm" : Return TagText(exifIFD, ExifTag.FocalLengthIn35mmFilm)
                Case "datetimeoriginal", "date", "time", "ye", "ye2", "mo", "da", "nmo", "nda", "we", "y", "q"
                    Dim t As IFDTag = If(exifIFD Is Nothing, Nothing, exifIFD.Tag(ExifTag.DateTimeOriginal))
                    If t Is Nothing OrElse t.Value Is Nothing Then Return VariableMissing
                    Dim d As Date = ConvertExifDateTimeToDate(CStr(t.Value))
                    If d = Date.MinValue Then Return VariableMissing
                    Select Case Name.ToLowerInvariant
                        Case "datetimeoriginal" : Return FormatDateTime(d, DateFormat.GeneralDate)
                        Case "date" : Return FormatDateTime(d, DateFormat.ShortDate)
                        Case "time" : Return FormatDateTime(d, DateFormat.ShortTime)
                        Case "ye" : Return d.ToString("yyyy")
                        Case "ye2" : Return d.ToString("yy")
                        Case "mo" : Return d.ToString("MM")
                        Case "da" : Return d.ToString("dd")
                        Case "nmo" : Return Format(d, "MMMM")
                        Case "nda" : Return Format(d, "dddd")
                        Case "we" : Return DatePart(DateInterval.WeekOfYear, d, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString
                        Case "y" : Return DatePart(DateInterval.DayOfYear, d).ToString
                        Case Else : Return DatePart(DateInterval.Quarter, d).ToString
                    End Select
                Case "filename" : Return System.IO.Path.GetFileName(FileName)
                Case "file" : Return FileName
                Case "application" : Return Windows.Forms.Application.ProductName
                Case "version" : Return Windows.Forms.Application.ProductVersion
            End Select
            Return Nothing
        End Function

        ''' <summary>Text eines Exif-Eintrags (ohne NUL-Ende), "?" wenn er fehlt.</summary>
        Protected Shared Function TagText(ByVal Page As IFD, ByVal Tag As ExifTag) As String
            If Page Is Nothing Then Return VariableMissing
            Dim t As IFDTag = Page.Tag(Tag)
            If t Is Nothing OrElse t.Value Is Nothing Then Return VariableMissing
            Return ValueText(t.Value)
        End Function

        Protected Shared Function ValueText(ByVal Value As Object) As String
            If Value Is Nothing Then Return ""
            If TypeOf Value Is String Then Return CStr(Value).Split(ChrW(0))(0).Trim
            If TypeOf Value Is Array AndAlso Not TypeOf Value Is Byte() Then
                Return String.Join(" ", (From v As Object In CType(Value, Array) Select ValueText(v)).ToArray)
            End If
            If TypeOf Value Is Byte() Then Return System.Text.Encoding.UTF8.GetString(CType(Value, Byte())).Split(ChrW(0))(0).Trim
            ' IPTC-Texte (IPTCTag.Value) im Zeichensatz ihres Binary
            If TypeOf Value Is Binary Then Return ValueText(CType(Value, Binary).getString())
            Return Value.ToString
        End Function

        ''' <summary>Datum eines Exif-Datumstextes ("yyyy:MM:dd HH:mm:ss"); Default, wenn der Text keines ist.</summary>
        Public Shared Function ExifDateTimeToDate(ByVal Value As String, ByVal [Default] As Object) As Date
            Dim d As Date = ConvertExifDateTimeToDate(Value)
            If d = Date.MinValue AndAlso [Default] IsNot Nothing Then Return CDate([Default])
            Return d
        End Function

        ''' <summary>
        ''' Die Datei ist ein Bild, dessen Metadaten nicht neu geschrieben, nur an ihrer Stelle geändert werden
        ''' können (RAW-Dateien).
        ''' </summary>
        Public Shared Function IsFileRestrictedWritable(ByVal File As String) As Boolean
            Return IsFileRaw(File)
        End Function

#End Region

#Region "Umbenennen"

        ''' <summary>
        ''' Neuer Name des Bildes nach einer Umbenennungsvorschrift (siehe <see cref="RenameByCommands"/>).
        ''' </summary>
        ''' <param name="Commands">Die Vorschrift: Text mit Variablen und Befehlen</param>
        ''' <param name="Index">Laufende Nummer</param>
        ''' <param name="ForceIndex">True: die Nummer wird immer eingesetzt; False: erst ab 2 (bei einem Namen, der schon vergeben ist)</param>
        ''' <param name="AllCaps">Schreibweise des Namens; Rückgabe: die Schreibweise, die die Vorschrift verlangt</param>
        ''' <param name="AllCapsExt">Rückgabe: Schreibweise der Endung, die die Vorschrift verlangt</param>
        Public Function GetRenamedFileName(ByVal Commands As String, ByVal Index As Integer, ByVal ForceIndex As Boolean,
                                           ByRef AllCaps As Casing, ByRef AllCapsExt As Casing) As String
            Dim iptc As IPTC = Nothing
            Try
                If HasIPTC() Then iptc = New IPTC(IPTCObject)
            Catch
                iptc = Nothing
            End Try
            Dim exif As Tiff = Nothing
            Try
                exif = ExifObject
            Catch
                exif = Nothing
            End Try
            Return RenameByCommands(Commands, _FileName, exif, iptc, Index, ForceIndex, AllCaps, AllCapsExt)
        End Function

        ''' <summary>
        ''' Neuer Name einer beliebigen Datei (auch keines Bildes) nach einer Umbenennungsvorschrift; nur die
        ''' Datei-Variablen und Befehle wirken, Metadaten-Variablen geben "?".
        ''' </summary>
        ''' <param name="Example">True: nur Vorschau (die Datei muss nicht bestehen)</param>
        Public Shared Function GetRenamedFileName4All(ByVal FileName As String, ByVal Commands As String, ByVal Index As Integer, ByVal ForceIndex As Boolean,
                                                      ByRef AllCaps As Casing, ByRef AllCapsExt As Casing, ByVal Example As Boolean) As String
            Return RenameByCommands(Commands, FileName, Nothing, Nothing, Index, ForceIndex, AllCaps, AllCapsExt)
        End Function

        ''' <summary>
        ''' Wertet eine Umbenennungsvorschrift aus. Sie besteht aus Text, Variablen in %-Zeichen (die Metadaten-Variablen
        ''' von <see cref="FormattedTextByMetaData"/>, dazu die laufende Nummer %N% bis %NNNNNN% mit so vielen Stellen,
        ''' wie N dastehen) und Befehlen in _-Zeichen (die der Dialog dlgCopyCardVariable einfügt):
        ''' _SUB=Anfang,Länge,_ (Teil des alten Namens, das schließende _ kann fehlen), _REP=alt,neu_ (alter Name mit ersetztem Text),
        ''' _CASE=UPPER_/_CASE=LOWER_ und _CASEEXT=UPPER_/_CASEEXT=LOWER_ (Schreibweise von Name und Endung).
        ''' </summary>
        Protected Shared Function RenameByCommands(ByVal Commands As String, ByVal FileName As String, ByVal Exif As Tiff, ByVal IPTC As IPTC,
                                                   ByVal Index As Integer, ByVal ForceIndex As Boolean,
                                                   ByRef AllCaps As Casing, ByRef AllCapsExt As Casing) As String
            If String.IsNullOrEmpty(Commands) Then Return ""
            If FileName Is Nothing Then FileName = ""
            Dim oldName As String = System.IO.Path.GetFileNameWithoutExtension(FileName)
            Dim text As String = Commands

            ' Schreibweise
            Dim upper As String = text.ToUpperInvariant
            If upper.Contains("_CASE=UPPER_") Then AllCaps = Casing.Upper
            If upper.Contains("_CASE=LOWER_") Then AllCaps = Casing.Lower
            If upper.Contains("_CASEEXT=UPPER_") Then AllCapsExt = Casing.Upper
            If upper.Contains("_CASEEXT=LOWER_") Then AllCapsExt = Casing.Lower
            For Each c As String In {"_CASE=UPPER_", "_CASE=LOWER_", "_CASEEXT=UPPER_", "_CASEEXT=LOWER_"}
                text = Replace(text, c, "", , , CompareMethod.Text)
            Next

            ' Teile des alten Namens
            text = System.Text.RegularExpressions.Regex.Replace(text, "_SUB=(\d+),(\d+),_?",
                Function(m As System.Text.RegularExpressions.Match)
                    Dim start As Integer = CInt(m.Groups(1).Value), length As Integer = CInt(m.Groups(2).Value)
                    If start >= oldName.Length Then Return ""
                    Return oldName.Substring(start, Math.Min(length, oldName.Length - start))
                End Function, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            text = System.Text.RegularExpressions.Regex.Replace(text, "_REP=([^,_]+),([^_]*)_",
                Function(m As System.Text.RegularExpressions.Match) oldName.Replace(m.Groups(1).Value, m.Groups(2).Value),
                System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' laufende Nummer
            Dim parts As String() = text.Split("%"c)
            For i As Integer = 1 To parts.Length - 2 Step 2
                If parts(i).Length > 0 AndAlso parts(i).Trim("N"c, "n"c).Length = 0 Then
                    parts(i) = If(ForceIndex OrElse Index > 1, Index.ToString(New String("0"c, parts(i).Length)), "")
                Else
                    parts(i) = "%" & parts(i) & "%"
                End If
            Next
            text = String.Join("", parts)

            text = FormattedTextByMetaData(text, Exif, IPTC, FileName)

            Select Case AllCaps
                Case Casing.Upper : text = ChangeCase(text, True)
                Case Casing.Lower : text = ChangeCase(text, False)
            End Select
            Return text
        End Function

        ' Schreibweise nur des Dateinamens (nicht der Ordner davor)
        Private Shared Function ChangeCase(ByVal Text As String, ByVal Upper As Boolean) As String
            Dim pos As Integer = Text.LastIndexOfAny({System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar})
            Dim name As String = Text.Substring(pos + 1)
            Return Text.Substring(0, pos + 1) & If(Upper, name.ToUpper, name.ToLower)
        End Function

#End Region

    End Class
End Namespace
