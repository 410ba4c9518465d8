''' <summary>
''' Was die Teile der Eingabe mit kategorisierten Favoriten voneinander erwarten und keine Datei hält:
''' das Melden geänderter Favoriten, die Sektion eines Knotens, das Markieren der Favoriten der
''' Einträge und die Namen der Texte.
''' </summary>
Partial Public Class VelmeLixWithCategorizedFavorites

    ''' <summary>Meldet, dass sich die Favoriten einer Sektion geändert haben</summary>
    Protected Overridable Sub OnFavoritesChanged(ByVal Section As INI.Section)
        RaiseEvent FavoritesChanged(Me, Section)
    End Sub

    ''' <summary>Die Sektion der Favoriten-INI der Kategorie, zu der der Knoten gehört</summary>
    Private Function FromSectionOfNode(ByVal Node As TreeNode) As INI.Section
        Dim Category As WPTreeNodeCategory = FavoritesGetFromParent(Node)
        If Category Is Nothing Then Return Nothing
        Return Category.INISection
    End Function

    ''' <summary>Hakt den Favoriten an, der dem Text eines Eintrags entspricht (checked = False: nichts)</summary>
    Private Sub MarkFavorite(ByVal Text As String, ByVal Checked As Boolean)
        If Checked Then Favorites_NodeMarkModified(Text)
    End Sub

    ''' <summary>Nach dem Ablegen: die Favoriten der Einträge neu anhaken</summary>
    Private Sub MarkURL(ByVal Node As TreeNode)
        MarkAllFavorites(True)
    End Sub

    ''' <summary>Trennt mehrere abgelegte Texte</summary>
    Private Const FRAME_SEPARATOR As String = vbCrLf

    ''' <summary>Dateifilter-Hinweis der Texte zu Favoriten-INI-Dateien</summary>
    Private Const FILTER_INI As String = " (*.ini)"

    ''' <summary>Titel der Rückfragen</summary>
    Private NotInheritable Class cStrings
        Public Shared ReadOnly Question As String = Application.ProductName
    End Class

    ''' <summary>Sprachkennungen (die ersten zwei Buchstaben des Kulturnamens)</summary>
    Private NotInheritable Class LanguageID
        Public Const Englisch As String = "en"
        Public Const Deutsch As String = "de"
    End Class

    ''' <summary>Kulturnamen der eingebauten Texte</summary>
    Private NotInheritable Class WPCultureInfo
        Public Const English As String = "en"
        Public Const German As String = "de"
    End Class

End Class
