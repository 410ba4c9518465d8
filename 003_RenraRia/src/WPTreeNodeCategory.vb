''' <summary>
''' Knoten der Favoritenliste (WPCheckTreeView): eine Kategorie, die ihre INI-Sektion trägt.
''' </summary>
Public Class WPTreeNodeCategory
    Inherits WPCheckTreeView.WPTreeNodeCheckEx

    Public Sub New(ByVal text As String)
        MyBase.New(text)
        Name = text
    End Sub

    ''' <summary>
    ''' Die Sektion der Favoriten-INI, in der die Favoriten dieser Kategorie stehen.
    ''' </summary>
    Public Property INISection As INI.Section
End Class

''' <summary>
''' Knoten der Favoritenliste: ein Favorit einer Kategorie, der seinen INI-Schlüssel trägt.
''' </summary>
Public Class WPTreeNodeFavorit
    Inherits WPCheckTreeView.WPTreeNodeCheckEx

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal text As String)
        MyBase.New(text)
        Name = text
    End Sub

    ''' <summary>
    ''' Der Schlüssel des Favoriten in der Sektion seiner Kategorie.
    ''' </summary>
    Public Property INIKey As INI.Key
End Class

''' <summary>
''' Knoten der Favoritenliste: ein Eintrag der ersten Kategorie (der Einträge ohne Favoriten-Schlüssel).
''' </summary>
Public Class WPTreeNodeEntry
    Inherits WPCheckTreeView.WPTreeNodeCheckEx

    Public Sub New(ByVal text As String)
        MyBase.New(text)
        Name = text
    End Sub
End Class
