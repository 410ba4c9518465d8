''' <summary>
''' Knotenarten des Ordnerbaums für Netzwerk, Bibliotheken, Geräte und Suche, die die Teile des
''' Baums unterscheiden; jede ist ein Sonderknoten mit den Konstruktoren, mit denen sie angelegt wird.
''' </summary>
Partial Public Class DirView

    ''' <summary>Knoten mit Ladeanzeige, solange er gelesen wird (Netzwerk)</summary>
    Public Class SeekingNode
        Inherits SpezialNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Der Netzwerkknoten des Baums</summary>
    Public Class NetNode
        Inherits SeekingNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Eine Domäne oder Arbeitsgruppe im Netzwerk</summary>
    Public Class NetWorkNode
        Inherits SeekingNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Knoten der selbst eingegebenen Server</summary>
    Public Class LocalNetNode
        Inherits SeekingNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Ein Server im Netzwerk; seine Freigaben werden beim Aufklappen gelesen</summary>
    Public Class ServerNode
        Inherits SeekingNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Eine Freigabe eines Servers</summary>
    Public Class ShareNode
        Inherits SpezialNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Eine Bibliothek (oder der Bibliotheksknoten)</summary>
    Public Class LibraryNode
        Inherits SpezialNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Ein Suchergebnis-Knoten (liest keine Unterordner)</summary>
    Public Class SearchNode
        Inherits SpezialNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Ein tragbares Gerät (MTP); seine Inhalte liest der Gerätezugriff</summary>
    Public Class MTPFileGroup
        Inherits SpezialNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Der Favoritenknoten</summary>
    Public Class FavoritesNode
        Inherits SpezialNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

    ''' <summary>Ein Online-Speicher-Knoten</summary>
    Public Class WindowsLiveNode
        Inherits SpezialNode

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
    End Class

End Class
Partial Public Class DirView

    Partial Public Class BaseNode
        ''' <summary>Bits der WorkFlags, nach denen das Kontextmenü des Baums seine Einträge zeigt</summary>
        Public Enum RESULTFLAGS
            Favorite = DirFlags.AllowDrop
            [Shared] = DirFlags.AllowNetAccount
            Copy = DirFlags.AllowDrag
            Cut = DirFlags.AllowDelete
            Create = DirFlags.AllowNewFolder
        End Enum

        ''' <summary>Bits der WorkFlags für Ziehen und Ablegen: Filled (der Knoten darf gezogen werden), StopDraggingTo (auf ihm darf abgelegt werden)</summary>
        Public Enum BaseNodeWorkFlags
            Filled = DirFlags.AllowDrag
            StopDraggingTo = DirFlags.AllowDrop
        End Enum
    End Class

    ''' <summary>Den Netzwerkknoten neu lesen (Menü "vom Server lesen", im eigenen Thread gestartet)</summary>
    Private Sub ReadNodesFromWebserver()
        If Not IsHandleCreated Then Exit Sub
        Invoke(New Action(Sub() RefreshNetwork(True)))
    End Sub

End Class
