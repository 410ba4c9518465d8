Imports System.Threading
Imports RenraRia.MessageBox

Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form

    ' Dateiendungen und Texte der Dialoge "Konvertieren" und "Speichern unter"
    Private Const ExtBMP As String = ".bmp"
    Private Const ExtDIB As String = ".dib"
    Private Const ExtJPG As String = ".jpg"
    Private Const ExtJPE As String = ".jxr"
    Private Const ExtMNG As String = ".jng"
    Private Const ExtPNG As String = ".png"
    Private Const ExtTIF As String = ".tif"
    Private Const ExtWEBP As String = ".webp"
    Private Const ExtMeta As String = ".xmp"
    Private Const ExtDDS As String = ".dds"
    Private Const ExtEXR As String = ".exr"
    ''' <summary>Endungen der 3D-Bilder, deren Umwandlung die 3D-Endung des Speicherparameters erhält.</summary>
    Private Const SupportFileSearchStringMeta As String = ".mpo .jps .pns"
    ''' <summary>Anführungszeichen um einen Titel in den Texten der Ordnerauswahl.</summary>
    Private Const MsgTitleMarkChar As String = """"
    ''' <summary>Muster vor der Endung im Dateifilter (*.endung).</summary>
    Private Const MsgFilterSelectFile As String = "*"

    ''' <summary>
    ''' Beendet das Programm sofort (wie die Anweisung End), etwa wenn ein Start mit Schaltern nichts
    ''' zu tun findet oder der Benutzer ihn abbricht.
    ''' </summary>
    Private Sub [End]()
        End
    End Sub

    ''' <summary>
    ''' Funktion, die eine Zusatzinformation anzeigt; auch aus einem anderen Thread über Invoke.
    ''' </summary>
    Private Delegate Sub SubInfoDelegate(ByVal Text As String)

    ''' <summary>Zeigt eine Zusatzinformation in der Statuszeile.</summary>
    Private Sub ShowSubInfo(ByVal Text As String)
        staFile.Text = Text
    End Sub

    ''' <summary>
    ''' Bereitet die Lizenzverwaltung vor: beim ersten Start wird der Tag festgehalten, von dem an
    ''' die Testzeit läuft (AppFunctions.InstallDate); danach prüft der Start die Testzeit.
    ''' </summary>
    Private Sub InitializeLizenz()
        Dim FirstStart As Date = AppFunctions.InstallDate
        AppFunctions.ProtokollAppendText("InstallDate " & FirstStart.ToShortDateString())
    End Sub

    ''' <summary>
    ''' Läuft im eigenen Thread, sobald das Fenster gezeigt ist, und lässt den Verzeichnisbaum im
    ''' Thread der Oberfläche starten. First = True: der Baum wählt den Startordner an (Start ohne
    ''' übergebene Dateien); False: die übergebenen Dateien bleiben in der Dateiliste.
    ''' </summary>
    Private Sub ThreadDirectory(ByVal First As Object)
        Try
            Me.Invoke(New BooleanDelegate(AddressOf ViewFolder.Shown), CBool(First))
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.StartDirInvokeFailed), "%LB") & ex.Message, "%ST", eIcon.Information, eButton.Ok, eButton.None, "")
        End Try
    End Sub

    ''' <summary>
    ''' Übernimmt die Metadaten automatisch für die Bilder, die die übergebene Datei nennt (ein Pfad
    ''' je Zeile): die Stapelverarbeitung läuft wie beim Schalter -6 ohne Dialog über diese Bilder.
    ''' </summary>
    Private Sub LoadMetaDatenAuto(ByVal FileName As String, ByVal ShowMessages As Boolean)
        Dim Files As New List(Of RenraRia.File.FileInfo)
        For Each Line As String In IO.File.ReadAllLines(FileName)
            If IO.File.Exists(Line) Then
                Dim Item As RenraRia.File.FileInfo = RenraRia.File.FileInfo.Create(Line)
                If Item IsNot Nothing Then Files.Add(Item)
            End If
        Next
        If Files.Count = 0 Then
            If ShowMessages Then RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.CommandLineNoFilesFound), _Resources(ResourceIndex.CommandLineTitle), eIcon.Information, eButton.Ok, eButton.None, "")
            Return
        End If
        Using Process As frmProcess = Batch.View.CreateProcessInstance("", Files.ToArray)
            Do
                Application.DoEvents()
                Thread.Sleep(100)
            Loop Until Process.IsReady
        End Using
    End Sub

    ''' <summary>
    ''' Arbeitsthread des Konvertierens (ConvertPicture): wandelt jede Datei des Auftrags mit den
    ''' gewählten Parametern um und speichert sie unter ihrem Zielnamen; der Fortschrittsdialog
    ''' zeigt den Stand und kann abbrechen.
    ''' </summary>
    Private Sub ConvertFilesProc(ByVal Parameter As Object)
        Dim Job As ConvertProgressParameter = DirectCast(Parameter, ConvertProgressParameter)
        Dim Files() As RenraRia.File.FileInfo = DirectCast(Job.Parameter, RenraRia.File.FileInfo())
        Dim Progress As dlgProgress = Job.ProgressDialog
        Dim Converted As Integer = 0
        For i As Integer = 0 To Files.GetUpperBound(0)
            If Progress.IsStopped Then Exit For
            Progress.ThreadingSave_SetStatusText(Files(i).DisplayName)
            Try
                Using Source As New RenraRia.Picture.Picture(Files(i), True, False), Result As RenraRia.Picture.Picture = Job.Param.Convert(Source)
                    If Result IsNot Nothing AndAlso Result.SaveWithXMP(Job.DestFiles(i).FullName) Then
                        Converted += 1
                    Else
                        Me.Invoke(New TextDelegate(AddressOf ChangeConvertButton), _Resources(ResourceIndex.MessageSaveFailed) & Job.DestFiles(i).FullName)
                    End If
                End Using
            Catch ex As Exception
                Me.Invoke(New TextDelegate(AddressOf ChangeConvertButton), _Resources(ResourceIndex.Error) & ex.Message)
            End Try
            Progress.ThreadingSave_PerformProgress()
        Next
        Me.Invoke(New TextDelegate(AddressOf ChangeConvertButton), String.Format(_Resources(ResourceIndex.MessageConvertedImages), Converted, Files.Length))
        Progress.ThreadingSave_Close()
    End Sub

End Class
