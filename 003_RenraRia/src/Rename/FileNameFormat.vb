Imports RenraRia.Picture

Namespace Rename

    ''' <summary>
    ''' Was <see cref="FileNameFormat.ProcessFile"/> zurückgibt: den vollen Pfad oder nur den Dateinamen.
    ''' </summary>
    Public Enum RenReturn
        FullName
        FileName
    End Enum

    ''' <summary>
    ''' Aufruf des Umbenennen-Dialogs aus der Dateiansicht
    ''' </summary>
    Public Module RenameDialog
        ''' <summary>
        ''' Zeigt den Dialog <see cref="dlgRename"/> für die Dateien.
        ''' </summary>
        ''' <returns>Die neuen vollen Namen der umbenannten Dateien, Nothing bei Abbruch.</returns>
        Public Function Dialog(ByVal Files() As RenraRia.File.FileInfo, ByVal Owner As Control, ByVal Manager As Thumbnail.Manager) As String()
            Dim Renamed As String() = Nothing
            Using dlg As New dlgRename(Manager)
                AddHandler dlg.RenamedFiles, Sub(Names As String()) Renamed = Names
                dlg.FillFiles(Files)
                If dlg.ShowDialog(If(Owner Is Nothing, Nothing, Owner.FindForm)) <> DialogResult.OK Then Return Nothing
            End Using
            Return Renamed
        End Function
    End Module

    ''' <summary>
    ''' Bildet die neuen Namen einer Reihe von Dateien nach einer Umbenennungsvorschrift. Die Vorschrift selbst wertet
    ''' das Bild aus (<see cref="Picture.GetRenamedFileName"/>, für andere Dateien
    ''' <see cref="Picture.GetRenamedFileName4All"/>); hier werden die laufende Nummer weitergezählt und die Namen
    ''' geprüft: ein Name ist fehlerhaft, wenn er leer ist, unzulässige Zeichen enthält oder schon vergeben ist (an eine
    ''' andere Datei der Reihe oder an eine Datei im Ordner, die nicht umbenannt wird). Eine Warnung gibt es für Dateien,
    ''' deren Änderungszeit in der Zukunft liegt.
    ''' </summary>
    Public Class FileNameFormat
        Implements IDisposable

        Private _SourceFileName As String
        Private _RenameCommands As String
        Private _Return As RenReturn
        Private _Index As Integer
        Private _Counter As Integer
        Private _Errors As Integer
        Private _Warnings As Integer
        ' Dateien in den Ordnern der Reihe, die nicht umbenannt werden
        Private ReadOnly _Existing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' die umzubenennenden Dateien
        Private ReadOnly _Active As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' seit Reset vergebene neue Namen
        Private ReadOnly _Given As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(Optional ByVal SourceFileName As String = "", Optional ByVal RenameCommands As String = "",
                       Optional ByVal Returns As RenReturn = RenReturn.FullName, Optional ByVal Index As Integer = 1)
            _SourceFileName = SourceFileName
            _RenameCommands = RenameCommands
            _Return = Returns
            _Index = Index
            Reset()
        End Sub

        ''' <summary>Name der Datei, auf deren Text sich die Textbefehle der Vorschrift beziehen</summary>
        Public Property SourceFileName As String
            Get
                Return _SourceFileName
            End Get
            Set(value As String)
                _SourceFileName = value
            End Set
        End Property

        ''' <summary>Die Umbenennungsvorschrift</summary>
        Public Property RenameCommands As String
            Get
                Return _RenameCommands
            End Get
            Set(value As String)
                _RenameCommands = value
            End Set
        End Property

        ''' <summary>Laufende Nummer der ersten Datei</summary>
        Public Property Index As Integer
            Get
                Return _Index
            End Get
            Set(value As Integer)
                _Index = value
            End Set
        End Property

        ''' <summary>Fehlerhafte Namen seit dem letzten <see cref="Reset"/></summary>
        Public ReadOnly Property Errors As Integer
            Get
                Return _Errors
            End Get
        End Property

        ''' <summary>Dateien mit einer Änderungszeit in der Zukunft seit dem letzten <see cref="Reset"/></summary>
        Public ReadOnly Property Warnings As Integer
            Get
                Return _Warnings
            End Get
        End Property

        ''' <summary>
        ''' Beginnt eine neue Reihe: Nummer, Fehler, Warnungen und vergebene Namen zurücksetzen.
        ''' </summary>
        Public Sub Reset()
            _Counter = _Index
            _Errors = 0
            _Warnings = 0
            _Given.Clear()
        End Sub

        ''' <summary>
        ''' Merkt sich die umzubenennenden Dateien und liest die anderen Dateien ihrer Ordner, mit deren Namen die neuen
        ''' Namen nicht zusammenfallen dürfen.
        ''' </summary>
        Public Sub ReadDirectoriesByActiveFiles(ByVal Files() As RenraRia.File.FileInfo)
            _Active.Clear()
            _Existing.Clear()
            If Files Is Nothing Then Exit Sub
            For Each FI As RenraRia.File.FileInfo In Files
                _Active.Add(FI.FullName)
            Next
            For Each Folder As String In Files.Select(Function(FI) FI.DirectoryName).Distinct(StringComparer.OrdinalIgnoreCase)
                If Not System.IO.Directory.Exists(Folder) Then Continue For
                For Each Name As String In System.IO.Directory.GetFiles(Folder)
                    If Not _Active.Contains(Name) Then _Existing.Add(Name)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Prüft einen gegebenen neuen Namen (voller Pfad) und vergibt ihn.
        ''' </summary>
        ''' <returns>True, wenn der Name fehlerhaft ist.</returns>
        Public Function TestFile(ByVal FI As RenraRia.File.FileInfo) As Boolean
            Dim Failed As Boolean = TestName(FI.FullName)
            _Given.Add(FI.FullName)
            If Failed Then _Errors += 1
            Return Failed
        End Function

        ''' <summary>
        ''' Bildet den neuen Namen einer Datei mit der nächsten laufenden Nummer.
        ''' </summary>
        ''' <param name="FI">Die umzubenennende Datei</param>
        ''' <param name="Test">Rückgabe: True, wenn der neue Name fehlerhaft ist</param>
        ''' <param name="Warning">Rückgabe: True, wenn die Änderungszeit der Datei in der Zukunft liegt</param>
        ''' <returns>Neuer Dateiname oder voller Pfad (<see cref="RenReturn"/>)</returns>
        Public Function ProcessFile(ByVal FI As RenraRia.File.FileInfo, ByRef Test As Boolean, ByRef Warning As Boolean) As String
            Test = False
            Warning = False
            If FI Is Nothing Then
                Test = True
                _Errors += 1
                Return ""
            End If

            Dim AllCaps As Casing = Casing.None, AllCapsExt As Casing = Casing.None
            Dim Commands As String = If(_RenameCommands, "").Replace(Environment.NewLine, "")
            Select Case True
                Case Commands.ToLower.Contains("case=upper") : AllCaps = Casing.Upper
                Case Commands.ToLower.Contains("case=lower") : AllCaps = Casing.Lower
            End Select
            Select Case True
                Case Commands.ToLower.Contains("caseext=upper") : AllCapsExt = Casing.Upper
                Case Commands.ToLower.Contains("caseext=lower") : AllCapsExt = Casing.Lower
            End Select

            Dim NewName As String = Nothing
            Try
                If Picture.TestFileType(FI.FullName) Then
                    Using Pic As New Picture(FI.FullName, True, False)
                        NewName = Pic.GetRenamedFileName(Commands, _Counter, True, AllCaps, AllCapsExt)
                    End Using
                Else
                    NewName = Picture.GetRenamedFileName4All(FI.FullName, Commands, _Counter, True, AllCaps, AllCapsExt, False)
                End If
            Catch
                NewName = Nothing
            End Try
            _Counter += 1

            If String.IsNullOrEmpty(NewName) Then
                Test = True
                _Errors += 1
                Return ""
            End If

            ' ohne Endung in der Vorschrift bleibt die Endung der Datei
            If System.IO.Path.GetExtension(NewName).Length = 0 Then NewName &= FI.Extension
            Dim FullName As String = If(System.IO.Path.IsPathRooted(NewName), NewName, System.IO.Path.Combine(FI.DirectoryName, NewName))

            Test = TestName(FullName)
            _Given.Add(FullName)
            If Test Then _Errors += 1

            If FI.LastWriteTime > Date.Now Then
                Warning = True
                _Warnings += 1
            End If

            If _Return = RenReturn.FileName Then Return System.IO.Path.GetFileName(FullName)
            Return FullName
        End Function

        ''' <summary>
        ''' Fehlerhaft ist ein Name, der leer ist, unzulässige Zeichen enthält, schon vergeben ist oder einer Datei
        ''' gehört, die nicht umbenannt wird.
        ''' </summary>
        Private Function TestName(ByVal FullName As String) As Boolean
            Dim Name As String = System.IO.Path.GetFileName(FullName)
            If String.IsNullOrEmpty(Name) OrElse Name.Trim.Length = 0 Then Return True
            If Name.IndexOfAny(System.IO.Path.GetInvalidFileNameChars) > -1 OrElse Name.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) > -1 Then Return True
            If _Given.Contains(FullName) Then Return True
            If _Existing.Contains(FullName) Then Return True
            Return False
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Existing.Clear()
            _Active.Clear()
            _Given.Clear()
        End Sub
    End Class

End Namespace
