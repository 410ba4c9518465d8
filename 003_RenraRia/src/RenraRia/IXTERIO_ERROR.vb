Namespace RenraRia

''' <summary>Texte der Fehlermeldungen (wie Binary sie setzt: Fehlernummer, Trenner, Meldung)</summary>
Public Module IXTERIO_ERROR
    Public Const E_PROG_ERROR As String = "; "
End Module

End Namespace
