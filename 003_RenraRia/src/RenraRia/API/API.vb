Imports System.Runtime.InteropServices

Namespace RenraRia.API

    ''' <summary>
    ''' Aufrufe der Windows-Shell, die das Programm braucht: die Liste der zuletzt verwendeten
    ''' Dokumente (Datei-Verbinder, zuletzt geöffnete Dateien).
    ''' </summary>
    Public NotInheritable Class API

        Private Const SHARD_PATHW As UInteger = &H3UI

        <DllImport("shell32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Sub SHAddToRecentDocs(ByVal Flags As UInteger, ByVal Path As String)
        End Sub

        Private Sub New()
        End Sub

        ''' <summary>Nimmt eine Datei in die Liste der zuletzt verwendeten Dokumente der Shell auf.</summary>
        Public Shared Sub RecentDocsAdd(ByVal FileName As String)
            SHAddToRecentDocs(SHARD_PATHW, FileName)
        End Sub

    End Class

End Namespace
