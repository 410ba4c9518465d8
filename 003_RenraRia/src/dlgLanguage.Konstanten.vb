''' <summary>
''' Der Ordner der eigenen Übersetzungen (unter Eigene Dateien\Programmname) und der Schlüssel der
''' Einstellungsdatei, unter dem der Sprachdialog die zuletzt bearbeitete Kultur festhält.
''' </summary>
Partial Public Class dlgLanguage

    Private Const LANGPATH As String = "Languages"
    Private Const gs_INICultureName As String = "LanguageCulture"

End Class
