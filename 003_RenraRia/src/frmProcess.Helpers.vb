Partial Public Class frmProcess

    ''' <summary>
    ''' Lädt die Sprachressourcen und die Escape-Sequenzen der IPTC-Zeichensätze aus den Programmeinstellungen.
    ''' </summary>
    Private Sub LoadLanguage()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        LoadSequences()
    End Sub

    ''' <summary>
    ''' Arbeitet die Aufgaben der Liste an jeder Datei ab (im eigenen Thread): liest Exif, IPTC und XMP des Bildes,
    ''' führt Übertragungen, gesetzte und ersetzte Werte, XMP-Aktionen und sonstige Aktionen in der Reihenfolge der
    ''' Liste aus und speichert das Bild. Pause und Abbruch kommen von der Werkzeugleiste, Fehler ins Ausgabefeld.
    ''' </summary>
    Private Sub Run()
        For i As Integer = 0 To mv_Files.GetUpperBound(0)
            Do While mv_Wait AndAlso Not mv_Stop
                System.Threading.Thread.Sleep(100)
            Loop
            If mv_Stop Then Exit For

            Dim FileName As String = mv_Files(i).FullName
            Try
                Invoke(New InvokeAusgabe(AddressOf UpdateStatus), FileName)
                Using Pic As New RenraRia.Picture.Picture(FileName, False, True)
                    Dim Exif As RenraRia.Picture.Tiff = Pic.ExifObject
                    Dim IPTCData As IPTC = If(Pic.HasIPTC, New IPTC(Pic.IPTCObject, mv_Sequences), New IPTC(mv_Sequences))
                    Dim XMPDoc As RenraRia.Picture.XMP.Document = Pic.XMPDocument
                    Dim Converters() As RenraRia.Picture.XMP.ConvertFrom = {Nothing, Nothing}
                    If XMPDoc IsNot Nothing Then
                        If Exif IsNot Nothing Then Converters(0) = New RenraRia.Picture.XMP.ConvertFromTiff(Exif, XMPDoc.DataBase)
                        Converters(1) = New RenraRia.Picture.XMP.ConvertFromIPTC(IPTCData, XMPDoc.DataBase)
                    End If

                    For Each Task As Batch.BatchListItem In mv_aBatchTask
                        If mv_Stop Then Exit For
                        If TypeOf Task Is Batch.Misc Then
                            RunMiscAction(Pic, IPTCData, Exif, XMPDoc, DirectCast(Task, Batch.Misc))
                        ElseIf TypeOf Task Is Batch.ValueSet Then
                            ProcessValue(IPTCData, Exif, DirectCast(Task, Batch.ValueSet), FileName)
                        ElseIf TypeOf Task Is Batch.ValueReplace Then
                            Iptc_ReplaceValue(IPTCData, Exif, DirectCast(Task, Batch.ValueReplace), FileName)
                        ElseIf TypeOf Task Is Batch.Transfer Then
                            TagProc(IPTCData, Exif, DirectCast(Task, Batch.Transfer))
                        ElseIf TypeOf Task Is Batch.TransferXMP AndAlso XMPDoc IsNot Nothing Then
                            XMPTransfer(IPTCData, Exif, XMPDoc, Converters, DirectCast(Task, Batch.TransferXMP))
                        End If
                    Next

                    Pic.IPTCObject = IPTCData.Data
                    If Not Pic.Save(FileName) Then Ausgabe(FileName & ": " & String.Join(" ", Pic.Error.Errors().Select(Function(x) x.Description)))
                End Using
            Catch ex As Exception
                Ausgabe(FileName & ": " & ex.Message)
            End Try
            Invoke(New InvokeProgressValue(AddressOf UpdateProgress), i)
        Next

        _Ready = True
        RaiseEvent Ready()
        If [Error].Count = 0 AndAlso txtAusgabe.TextLength = 0 Then SaveClose()
    End Sub

    ''' <summary>
    ''' Platzhalter für den vorhandenen Wert eines Feldes in einem zu setzenden oder zu ersetzenden Wert (wie ihn die
    ''' Autovervollständigung der Wertfelder einsetzt und frmProcess beim Ersetzen prüft).
    ''' </summary>
    Private Const UnknownValue As String = "&ĨȤ"

    ''' <summary>
    ''' Namen der Variablen, die ReplaceTagVars zwischen zwei % ersetzt (klein geschrieben, wie ReplaceTagVars sie
    ''' vergleicht), und die Texte, die es einsetzt.
    ''' </summary>
    ''' <summary>Formate der Zeitteile, die ReplaceTagVars einsetzt</summary>
    Private NotInheritable Class FormatConstants
        Public Const Minute As String = "mm"
        Public Const Second As String = "ss"
    End Class

    Private NotInheritable Class VariableNames
        ' Text für einen fehlenden Wert und für einen leeren Wert
        Public Const NoTagValue As String = ""
        Public Const defaultBlank As String = " "
        ' Trenner der Teile einer Tag-Variablen (Bereich.Tag[.Position][.Kürzen])
        Public Const varSplitChar As String = "."
        ' Kürzen eines Wertes: Leerzeichen an beiden Enden, ab dem ersten Nullzeichen, am Ende, am Anfang
        Public Const trunc As String = "trim"
        Public Const truncComma As String = "trimnull"
        Public Const truncSpace As String = "trimend"
        Public Const truncLeadingSpace As String = "trimstart"
        ' Bereiche der Tag-Variablen
        Public Const exif As String = "exif"
        Public Const exifSub As String = "exifsub"
        Public Const gps As String = "gps"
        Public Const interop As String = "interop"
        Public Const iptc As String = "iptc"
        Public Const makerNote As String = "makernote"
        ' Exif
        Public Const exifMake As String = "make"
        Public Const exifModel As String = "model"
        Public Const exifSoftware As String = "software"
        Public Const exifArtist As String = "artist"
        Public Const exifOriginalName As String = "originalname"
        Public Const exifCameraOwner As String = "cameraowner"
        Public Const exifBodySerialNum As String = "bodyserialnumber"
        Public Const exifColorSpace As String = "colorspace"
        Public Const exifLensData As String = "lensdata"
        Public Const exifLensMake As String = "lensmake"
        Public Const exifLensModel As String = "lensmodel"
        Public Const exifLensSpec As String = "lensspecification"
        Public Const exifDate As String = "date"
        Public Const exifShortDate As String = "shortdate"
        Public Const exifShortTime As String = "shorttime"
        Public Const exifYear As String = "yyyy"
        Public Const exifYear2 As String = "yy"
        Public Const exifQuarter As String = "q"
        Public Const exifMonth As String = "mm"
        Public Const exifWeek As String = "ww"
        Public Const exifDay As String = "dd"
        Public Const exifHour As String = "hh"
        Public Const exifMinute As String = "nn"
        Public Const exifSecond As String = "ss"
        ' Datei und Programm
        Public Const fileParentName As String = "filename"
        Public Const fileParentNameNoExtension As String = "filenamenoext"
        Public Const fileParentExtension As String = "fileext"
        Public Const fileParentPath As String = "filepath"
        Public Const fileProductName As String = "productname"
        Public Const fileProductVersion As String = "productversion"
        Public Const fileBackslash As String = "backslash"
        Public Const fileVerticalBar As String = "bar"
        Public Const fileBlankValue As String = "blank"
        Public Const fileBlankValue2 As String = "space"
    End Class

    ''' <summary>
    ''' Schreibt eine Zeile in das Ausgabefeld (aus jedem Thread).
    ''' </summary>
    Private Sub Ausgabe(ByVal Text As String)
        If txtAusgabe.InvokeRequired Then
            txtAusgabe.BeginInvoke(New InvokeAusgabe(AddressOf Ausgabe), Text)
            Exit Sub
        End If
        txtAusgabe.AppendText(Text & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Datum eines Exif-Datumswertes ("yyyy:MM:dd HH:mm:ss"); ein Datum bleibt, wie es ist.
    ''' </summary>
    Private Shared Function exifDateFromString(ByVal Value As Object) As Date
        If TypeOf Value Is Date Then Return CDate(Value)
        Dim Text As String = CStr(Value).TrimEnd(ChrW(0), " "c)
        Return Date.ParseExact(Text, "yyyy:MM:dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Entfernt jedes Vorkommen eines Textes.
    ''' </summary>
    Private Shared Function RemoveString(ByVal Text As String, ByVal Remove As String, ByVal Compare As CompareMethod) As String
        If String.IsNullOrEmpty(Text) OrElse String.IsNullOrEmpty(Remove) Then Return Text
        Return Strings.Replace(Text, Remove, "", 1, -1, Compare)
    End Function

    ''' <summary>
    ''' Hängt die Werte an, die die Liste noch nicht enthält (Groß-/Kleinschreibung zählt nicht).
    ''' </summary>
    Private Sub AddToStringArray(ByRef Target() As String, ByVal Values() As String)
        If Values Is Nothing Then Exit Sub
        Dim Result As New List(Of String)
        If Target IsNot Nothing Then Result.AddRange(Target)
        For Each Value As String In Values
            If Value Is Nothing Then Continue For
            If Not Result.Contains(Value, StringComparer.CurrentCultureIgnoreCase) Then Result.Add(Value)
        Next
        Target = Result.ToArray
    End Sub

    ''' <summary>
    ''' Enthält die Liste alle gesuchten Werte?
    ''' </summary>
    Private Shared Function StringArrayContains(ByVal Source() As String, ByVal Values() As String) As Boolean
        If Source Is Nothing OrElse Values Is Nothing OrElse Values.Length = 0 Then Return False
        Return Values.All(Function(Value) Source.Contains(Value, StringComparer.CurrentCultureIgnoreCase))
    End Function

    ''' <summary>
    ''' Entfernt die Werte aus der Liste.
    ''' </summary>
    Private Shared Sub RemoveFromStringArray(ByRef Target() As String, ByVal Values() As String)
        If Target Is Nothing OrElse Values Is Nothing Then Exit Sub
        Target = Target.Where(Function(Item) Not Values.Contains(Item, StringComparer.CurrentCultureIgnoreCase)).ToArray
    End Sub

End Class
