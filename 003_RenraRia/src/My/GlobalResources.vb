' Namen der Menüpunkte, die andere Klassen über den Namen im Kontextmenü der Miniaturansicht suchen.
Namespace My.GlobalResources

    Friend NotInheritable Class GlobalResources
        ''' <summary>Name des Menüpunkts "Umbenennen" (Thumbnail.View legt ihn als mv_Rename an).</summary>
        Friend Const Rename As String = "mv_Rename"
    End Class
End Namespace
