''' <summary>
''' Die Programmfunktionen, die Dateiansicht, Stapelverarbeitung und Bilderlisten aufrufen: Ordner anlegen
''' mit Prüfergebnis, Datenordner (Dokumentenordner, Statuszeile: AppFunctions.Image.vb); aktueller IPTC-Zeichensatz
''' und das Speichern der Dateigruppen in AppFunctions.Browse.Window.vb.
''' </summary>
Partial Public Module AppFunctions

#Region "Ordner anlegen"

    ''' <summary>Ergebnis der Prüfung beim Anlegen eines Ordners.</summary>
    Public Enum CheckResult
        CheckOk
        [False]
        UnauthorizedAccess
        NotSupported
        PathToLong
        Security
        NotFound
        IOError
    End Enum

    ''' <summary>Ergebnis, Fehlertext und geprüfter Pfad.</summary>
    Public Structure CheckValues
        Public Result As CheckResult
        Public ErrorMessage As String
        Public Value As String
    End Structure

    ''' <summary>
    ''' Legt den Ordner (mit allen fehlenden übergeordneten Ordnern) an und meldet, ob das gelang.
    ''' </summary>
    Public Function CreateDirectory(ByVal Path As String) As CheckValues
        Dim Check As New CheckValues With {.Result = CheckResult.CheckOk, .ErrorMessage = "", .Value = Path}
        Try
            If String.IsNullOrWhiteSpace(Path) Then
                Check.Result = CheckResult.False
            ElseIf Not IO.Directory.Exists(Path) Then
                IO.Directory.CreateDirectory(Path)
            End If
        Catch ex As UnauthorizedAccessException
            Check.Result = CheckResult.UnauthorizedAccess : Check.ErrorMessage = ex.Message
        Catch ex As IO.PathTooLongException
            Check.Result = CheckResult.PathToLong : Check.ErrorMessage = ex.Message
        Catch ex As IO.DirectoryNotFoundException
            Check.Result = CheckResult.NotFound : Check.ErrorMessage = ex.Message
        Catch ex As IO.IOException
            Check.Result = CheckResult.IOError : Check.ErrorMessage = ex.Message
        Catch ex As NotSupportedException
            Check.Result = CheckResult.NotSupported : Check.ErrorMessage = ex.Message
        Catch ex As Security.SecurityException
            Check.Result = CheckResult.Security : Check.ErrorMessage = ex.Message
        Catch ex As ArgumentException
            Check.Result = CheckResult.False : Check.ErrorMessage = ex.Message
        End Try
        Return Check
    End Function

#End Region

#Region "Ordner des Programms"

    ''' <summary>Der Datenordner des Programms (Kameradaten, GPS-Datenbank, Bilderlisten): der Einstellungsordner.</summary>
    Public Function DataPath() As String
        Return PropertyPath()
    End Function

#End Region


End Module
