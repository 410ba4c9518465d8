Namespace RenraRia.AppGeneral

    ''' <summary>
    ''' Namen der Abschnitte und Schlüssel, unter denen der Umbenennen-Dialog seine letzte Eingabe und seine Favoriten
    ''' in seiner INI-Datei ablegt.
    ''' </summary>
    Public NotInheritable Class Constants
        ''' <summary>Abschnitt der letzten Eingaben des Dialogs</summary>
        Public Const DialogName As String = "Dialog"
        ''' <summary>Abschnitt der Favoriten (Name = Umbenennungsvorschrift)</summary>
        Public Const FavoriteName As String = "Favorites"
        ''' <summary>Kennung der Statuszeile, deren Hintergrundbild gezeichnet wird</summary>
        Public Const BackgroundImageStatus As String = "BackgroundImageStatus"

        ''' <summary>
        ''' Schlüssel im Abschnitt <see cref="DialogName"/>
        ''' </summary>
        Public NotInheritable Class Generaly
            ''' <summary>Die zuletzt eingegebene Umbenennungsvorschrift</summary>
            Public Const SettingKey As String = "RenameString"
            ''' <summary>Die zuletzt eingegebene erste laufende Nummer</summary>
            Public Const Number As String = "Number"
        End Class
    End Class

End Namespace
