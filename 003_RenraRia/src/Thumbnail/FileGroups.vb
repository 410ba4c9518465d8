''' <summary>
''' Dateigruppen: Endungen, deren Dateien mit gleichem Namen zusammengehören (z. B. ein RAW-Bild mit seinem
''' JPEG und seiner XMP-Datei). Die Dateiansicht nimmt beim Kopieren, Verschieben, Exportieren und Löschen
''' die übrigen Dateien der Gruppe mit.
''' </summary>
Public Class FileGroups

    Public Class FileGroup
        ''' <summary>
        ''' Endungen der Gruppe, klein und mit Punkt (".cr2")
        ''' </summary>
        Public Group As New List(Of String)
    End Class

    Private ReadOnly _Groups As New List(Of FileGroup)

    ''' <summary>
    ''' Gibt an, ob die Gruppen seit dem letzten Speichern geändert wurden
    ''' </summary>
    Public Property Dirty As Boolean

    Public ReadOnly Property Count As Integer
        Get
            Return _Groups.Count
        End Get
    End Property

    Public ReadOnly Property Groups As List(Of FileGroup)
        Get
            Return _Groups
        End Get
    End Property

    Private Shared Function NormExtension(ByVal Extension As String) As String
        Extension = If(Extension, "").Trim.ToLower
        If Extension.Length > 0 AndAlso Not Extension.StartsWith(".") Then Extension = "." & Extension
        Return Extension
    End Function

    ''' <summary>
    ''' Eine Gruppe aus den angegebenen Endungen anlegen
    ''' </summary>
    Public Sub Add(ByVal Extensions() As String)
        Dim Group As New FileGroup
        For Each Extension As String In Extensions
            Dim e As String = NormExtension(Extension)
            If e.Length > 0 AndAlso Not Group.Group.Contains(e) Then Group.Group.Add(e)
        Next
        If Group.Group.Count > 1 Then _Groups.Add(Group) : Dirty = True
    End Sub

    ''' <summary>
    ''' Die Gruppe, zu der die Endung der Datei gehört, sonst Nothing
    ''' </summary>
    Public Function GetGroupOfFile(ByVal FileName As String) As FileGroup
        Dim e As String = NormExtension(IO.Path.GetExtension(FileName))
        If e.Length = 0 Then Return Nothing
        For Each Group As FileGroup In _Groups
            If Group.Group.Contains(e) Then Return Group
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Die vorhandenen übrigen Dateien der Gruppe mit dem gleichen Namen im gleichen Ordner, sonst Nothing
    ''' </summary>
    Public Function GetGroupFileNamesOfFile(ByVal File As RenraRia.File.FileInfo) As RenraRia.File.FileInfo()
        If File Is Nothing Then Return Nothing
        Dim Group As FileGroup = GetGroupOfFile(File.FullName)
        If Group Is Nothing Then Return Nothing
        Dim Own As String = NormExtension(IO.Path.GetExtension(File.FullName))
        Dim Found As New List(Of RenraRia.File.FileInfo)
        For Each Extension As String In Group.Group
            If Extension = Own Then Continue For
            Dim Other As String = IO.Path.ChangeExtension(File.FullName, Extension)
            If IO.File.Exists(Other) Then
                Found.Add(RenraRia.File.FileInfo.Create(Other))
            Else
                Dim Upper As String = IO.Path.ChangeExtension(File.FullName, Extension.ToUpper)
                If IO.File.Exists(Upper) Then Found.Add(RenraRia.File.FileInfo.Create(Upper))
            End If
        Next
        If Found.Count = 0 Then Return Nothing
        Return Found.ToArray
    End Function

    ''' <summary>
    ''' Die Endung gehört danach zu einer Gruppe mit den angegebenen Endungen (keine: zu keiner Gruppe)
    ''' </summary>
    Public Sub ChangeExtension(ByVal Extension As String, ByVal Extensions() As String)
        Dim e As String = NormExtension(Extension)
        Dim Old As FileGroup = GetGroupOfFile("x" & e)
        If Old IsNot Nothing Then
            _Groups.Remove(Old)
            Dirty = True
        End If
        If Extensions Is Nothing OrElse Extensions.Length = 0 Then Return
        Dim All As New List(Of String) From {e}
        All.AddRange(Extensions)
        Add(All.ToArray)
    End Sub

    ''' <summary>Abschnitt der Einstellungsdatei mit den Gruppen, je Gruppe ein Schlüssel (".cr2,.jpg,.xmp")</summary>
    Private Const SectionName As String = "FileGroups"

    ''' <summary>
    ''' Die Gruppen aus der Einstellungsdatei lesen
    ''' </summary>
    Public Sub Load(ByVal File As INI.FileBase)
        _Groups.Clear()
        If File IsNot Nothing AndAlso File.SectionExists(SectionName) Then
            For Each Value As String In File.Item(SectionName, True).Values()
                Add(Value.Split(","c))
            Next
        End If
        Dirty = False
    End Sub

    ''' <summary>
    ''' Die Gruppen in die Einstellungsdatei schreiben
    ''' </summary>
    Public Sub Save(ByVal File As INI.FileBase)
        If File Is Nothing Then Return
        If Not File.SectionExists(SectionName) Then File.SectionAdd(SectionName, True)
        With File.Item(SectionName, True)
            .Clear()
            For i As Integer = 0 To _Groups.Count - 1
                .Key("Group" & i.ToString) = String.Join(",", _Groups(i).Group)
            Next
        End With
        File.Save(False)
        Dirty = False
    End Sub

End Class
