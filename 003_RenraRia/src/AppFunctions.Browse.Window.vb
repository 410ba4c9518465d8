' AppFunctions of the file view that need the main window's AppFunctions.Window.vb (IPTC escape sequences, file groups).
Partial Public Module AppFunctions

#Region "IPTC-Zeichensatz, Dateigruppen"

    ''' <summary>Der Zeichensatz, mit dem neue IPTC-Daten geschrieben werden: der erste eingerichtete.</summary>
    Public Function IPTCCurrentEscape() As EscapeSequence
        Dim Sequences As EscapeSequence() = IPTCEscapeSequences()
        If Sequences Is Nothing OrElse Sequences.Length = 0 Then Return Nothing
        Return Sequences(0)
    End Function

    ''' <summary>Schreibt die Dateigruppen der Dateiansicht in die Einstellungsdatei.</summary>
    Public Sub SaveFileGroups()
        FileGroups().Save(PropertyFile())
    End Sub

#End Region

End Module
