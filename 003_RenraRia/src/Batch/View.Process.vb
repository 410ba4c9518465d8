Namespace Batch

    Partial Public Class View

        ''' <summary>
        ''' Stapelverarbeitung ohne Arbeitsfläche (Start mit Schalter -6, automatische Übernahme der
        ''' Metadaten): liest die Arbeitsliste SectionName aus der Batch-INI im Einstellungsordner
        ''' ("" ist die Liste, die die Arbeitsfläche beim Start lädt) und startet den
        ''' Fortschrittsdialog, der sie an den Dateien abarbeitet.
        ''' </summary>
        Public Shared Function CreateProcessInstance(ByVal SectionName As String, ByVal Files() As RenraRia.File.FileInfo) As frmProcess
            Dim Work As New List(Of BatchListItem)
            Dim BatchINI As New INI.FileBase(AppFunctions.PropertyPath & cBatchININame)
            If BatchINI.SectionExists(SectionName) Then
                Dim Section As INI.Section = BatchINI.Item(SectionName, True)
                For i As Integer = 0 To Section.Count - 1
                    Dim Item As BatchListItem = CreateBatchListItem(CType(Section.Key(CStr(i)), INI.Key).Value)
                    If Item IsNot Nothing Then Work.Add(Item)
                Next
            End If
            Return New frmProcess(Files, Work.ToArray(), AppFunctions.DefinitionFile, Nothing, AppFunctions.IPTCCurrentEscape)
        End Function

    End Class

End Namespace
