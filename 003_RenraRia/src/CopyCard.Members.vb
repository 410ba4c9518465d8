Imports Microsoft.WindowsAPICodePack.Taskbar

''' <summary>
''' Namen, Einstellungsschlüssel und kleine Hilfen des Karten-Imports, die StartDownload und die Seiten des Dialogs
''' verwenden.
''' </summary>
Partial Public Class CopyCard

#Region "Arten"
    ''' <summary>
    ''' Einträge der Sprachressourcen (GetLocalResources); die meisten werden über ihre Nummer gelesen
    ''' </summary>
    Public Enum ResourceIndex
        DeleteFile
        DeleteQuery
        Text02
        Text03
        Text04
        Text05
        Text06
        Text07
        Text08
        Text09
        Text10
        Text11
        Text12
        Text13
        Text14
        Text15
        Text16
        Text17
        Text18
        Text19
        NoSelection
        Text21
        Text22
        Text23
        Text24
        Text25
        Text26
        Text27
        Text28
        Text29
        Text30
        Text31
        Text32
        Text33
        Text34
        Text35
        Text36
        Text37
        Text38
        Text39
        Text40
        Text41
        Text42
        Text43
        Text44
        Text45
        Text46
        Text47
        Text48
        Text49
        Text50
        Text51
        Text52
        Text53
        Text54
        Text55
        Text56
        Text57
        Text58
        Text59
    End Enum

    ''' <summary>Schlüssel der zuletzt vergebenen Nummern in der Einstellungssektion</summary>
    Private NotInheritable Class cKey
        ' dieselben Schlüssel, aus denen StartDownload die nächste Nummer liest
        Public Const cDefLastIndex As String = KEY_DEST_INDEX
        Public Const cLastIndex As String = KEY_DESTYEARKEYPRE
    End Class

    ''' <summary>Vorgaben: erste Nummer, Zielpfad für die HTML-Ausgabe</summary>
    Private NotInheritable Class cDef
        Public Const cLastIndex As String = "1"
        Public Const cHTML As String = ".htm"
    End Class

    ''' <summary>Laufwerk und Meldungsempfänger für das Auswerfen im eigenen Thread</summary>
    Private NotInheritable Class EjectParam
        Public Drive As String
        Public State As RenraRia.Hardware.DriveController.ActiveMessage
    End Class

    ''' <summary>Leerer Titel und Hilfeschlüssel der Meldungen</summary>
    Private NotInheritable Class cText
        Public Const cEmpty As String = ""
    End Class

    ''' <summary>Reihenfolge, in der die Bilder der Karte übernommen werden</summary>
    Private Enum LinkMode
        ' nach der gewählten Sortierung
        Sorted
        ' in der Reihenfolge der letzten Übernahme
        Range
        ' jedes Bild in den Ordner, den sein Zielpfad angibt
        OwnPath
    End Enum

    ''' <summary>Nummerierung der Zielordner</summary>
    Private Enum DirectoryMode
        ' fortlaufende Nummer
        Index
        ' Nummer je Jahr
        Year
        ' Ordner des Zielpfades
        Directory
    End Enum

    ''' <summary>Anzeige der Laufwerksliste: die Einträge sind DictionaryEntry, ihr Key ist der angezeigte Text</summary>
    Private NotInheritable Class DisplayText
        Public Const DisplayMember As String = "Key"
    End Class
#End Region

#Region "Texte und Schlüssel"
    ' leerer Text (Titel und Hilfeschlüssel der Meldungen, Anfangswerte)
    Private Const KEY_PLACEHOLDERS As String = ""
    Private Const KEY_PLACEHOLDERS1 As String = ""
    ' Klammern um die Nummer einer doppelten Datei: Name(2).jpg
    Private Const KEY_NARROWBRACING As String = "("
    Private Const KEY_WIDEBRACING As String = ")"
    ' Trenner in den Namen der Importordner und -dateien
    Private Const KEY_EXTREMENARROWBRACING As String = "_"
    Private Const KEY_EXTREMERARROWBRACING As String = "_"
    ' Schlüssel in der Einstellungssektion des Dialogs
    Private Const KEY_DEST_INDEX As String = "IndexNumber"
    Private Const KEY_DEST_YEAR As String = "Year"
    Private Const KEY_DESTYEARKEYPRE As String = KEY_DEST_YEAR & "/"
    Private Const KEY_DEST_DEFAULTDIRPATTERN As String = "DefaultDirPattern"
    Private Const KEY_DEST_DEFAULTDIR As String = "{0:yyyy-MM-dd}"
    Private Const KEY_DEST_EXIF_CREATE_DATE As String = "UseExifDate"
    Private Const KEY_DEST_EXIF_CREATE_DATE_DEFAULT As String = "1"
    ' Parameter eines Zielpfades "=only:jpg,cr2 deny:thm>Pfad"
    Private Const KEY_IMEX_ONLYEXT As String = "only"
    Private Const KEY_IMEX_DENYEXT As String = "deny"
    ' Dateiname, wenn ein Zielpfad mit einem Ordnertrenner endet: der Name der Datei auf der Karte
    Private Const KEY_IMEXDATE_PICTURETAKE As String = "%filename%"
#End Region

#Region "Ablauf"
    ''' <summary>
    ''' Soll weitergearbeitet werden? (Nein, wenn der Anwender den Abbruch bestätigt hat)
    ''' </summary>
    Private Function CheckContinue() As Boolean
        Return Not DoEvents()
    End Function

    ''' <summary>
    ''' Die Schaltfläche Übernehmen nur mit einer gewählten Karte
    ''' </summary>
    Private Sub UpdateButtons()
        OK_Button.Enabled = lstDrives.SelectedIndices.Count > 0
    End Sub

    ''' <summary>
    ''' Die Sortierung gilt nur für die Übernahme nach Sortierung
    ''' </summary>
    Private Sub radbtn()
        cmbSort.Enabled = radSort.Checked
    End Sub

    Private Sub radSort_CheckedChanged(sender As Object, e As EventArgs) Handles radSort.CheckedChanged, radPriorCopy.CheckedChanged, radOwnPath.CheckedChanged
        radbtn()
    End Sub

    ''' <summary>
    ''' Fortschrittsanzeige zurücksetzen
    ''' </summary>
    Private Sub HideProgress()
        ProgressBar.Value = 0
        If _tba IsNot Nothing Then
            Try
                _tba.SetProgressState(TaskbarProgressBarState.NoProgress, Me.Handle)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Meldung des Laufwerks beim Auswerfen in der Statuszeile
    ''' </summary>
    Private Sub ActiveMessageEvent(ByVal Message As String)
        If InvokeRequired Then
            BeginInvoke(New StatusDelegate(AddressOf UpdateStatus), Message)
        Else
            UpdateStatus(Message)
        End If
    End Sub

    ''' <summary>
    ''' Statusmeldung aus dem Arbeitsthread
    ''' </summary>
    Private Sub WorkingDo(ByVal Message As String)
        ActiveMessageEvent(Message)
    End Sub

    ''' <summary>
    ''' Die Datei eines Bildes auf der Karte, aus der die Umbenennung liest (voller Pfad): die erste Bilddatei
    ''' der Gruppe (JPG, RAW, ...), sonst die erste Datei
    ''' </summary>
    Private Function GetFileNameRoot(ByVal Card As FileInfoCard) As String
        If Card Is Nothing OrElse Card.FileNames.Count = 0 Then Return ""
        For Each fp As FilePositions In Card.FileNames
            If RenraRia.Picture.Picture.TestFileType(fp.Source.FullName) Then Return fp.Source.FullName
        Next
        Return Card.FileNames(0).Source.FullName
    End Function

    ''' <summary>
    ''' Verwenden die Zielpfade Variablen (zwischen %), die aus dem Bild gelesen werden müssen?
    ''' </summary>
    Private Function UsesDateTime(ByVal Params As List(Of PathParam)) As Boolean
        Return Params.Any(Function(p) p.Path IsNot Nothing AndAlso p.Path.Split("%"c).Length > 2)
    End Function

    ''' <summary>
    ''' Zeigt die Dateien, die zu einem Bild gehören, aber nicht übernommen wurden.
    ''' </summary>
    Private Sub ShowMissingOtherFiles(ByVal Files As List(Of String))
        If Files Is Nothing OrElse Files.Count = 0 Then Exit Sub
        TopMost = False
        RenraRia.MessageBox.Message.Show(Me, String.Join(Environment.NewLine, Files), _Resources(2), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        TopMost = True
    End Sub
#End Region

    Partial Public Class ScanDrive
        ''' <summary>
        ''' Texte des Durchsuchens: Trenner vor der Fehlermeldung, Hilfeschlüssel, Endungen der Bilddateien
        ''' </summary>
        Private Shared Function _Str(ByVal Index As Integer) As String
            Select Case Index
                Case 99 : Return Environment.NewLine
                Case 101 : Return ".jpeg"
                Case 102 : Return ".thm"
                Case 103 : Return ".jpg"
                Case 104 : Return ".mov"
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' Wartezeiger im Dialog, solange durchsucht wird
        ''' </summary>
        Protected Sub SetWaitCursor(ByVal Wait As Boolean)
            _Form.UseWaitCursor = Wait
        End Sub
    End Class

End Class
