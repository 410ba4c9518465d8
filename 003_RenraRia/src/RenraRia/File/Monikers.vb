Namespace RenraRia.File

    ''' <summary>
    ''' Namensteile, die an Dateinamen angehängt werden: die Endung der Zwischendatei beim Ersetzen
    ''' einer Datei und der Zusatz der Endung einer mehrseitigen TIFF-Datei.
    ''' </summary>
    Public NotInheritable Class Monikers

        Public Const FileNameAddendTempFile As String = ".tmp"
        Public Const FileNameAddendMultiPage As String = "f"

        Private Sub New()
        End Sub

    End Class

End Namespace
