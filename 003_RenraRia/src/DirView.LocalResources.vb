Option Strict On

Imports RenraRia.Localization

Partial Public Class DirView
    Inherits UserControl
    Implements RenraRia.Initialization.Initable
    Implements ILocalizationResource

#Region "Favorites"

    Private Const MaxFavorites As Integer = 20

#End Region

#Region "Localizable Resources"
#Region "Resource IDs"

    'The resource class name of this control:

#End Region

    'The current culture name to load:
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' Chooses a built-in string table from the first two letters of the culture name. "en-US"
    ''' gives "en" and the English table. Every other prefix falls to the second table, including
    ''' "de" and "fr", and so does a name shorter than two letters such as "". The two tables list
    ''' their strings in the same order, because callers read them by index. A string added to one
    ''' table therefore needs its counterpart at the same position in the other.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef LocalCultureName As String) As String()
        Dim LocalResources As String()

        'Get the first two letters of the culture name:
        Dim ThisLanguage As String = Strings.Left(CultureName, 2)

        ' Strings.Left returns the whole string when it is shorter than two characters, so a short
        ' or empty name reaches Case Else instead of failing.
        Select Case ThisLanguage
            Case "en"
                'English language:

                'The returned local resources:
                LocalResources = New String() {"Browse for Folder", "Grid View", "Table Layout", "List", "Small Icons", "Medium Icons", "Large Icons", "Extra Large Icons", "Name", "Modified", "Changed", "Size", "Type", "Favorites", "Favorites...", "Add Current Folder to Favorites", "Root", "Recycle Bin", "Loading", "No items", "Only files larger than ", "Total Files", "Successfully Searched", "Unreadable Files", "Sub Folders and Files", "Files", "Large Files", " Items", "No specific folder selected", "No specific drive selected", "Root Directories", "Search Matched {0} Files. Total size of files is {1}", "Search Matched {0} Files. Total size unknown", "Search Only Viewed", "Search Results: {0} Items. Total size = {1}", "Get Properties of Items", "Tip: Click this button to paste the files, the files would be copied or moved into the new directory, Holding Shift would move them regardless of the cut/copied files, Holding ALT would create a shortcut instead, a shortcut would point to it's original location", "Tip: Click this button to paste the shortcut of any file/folder/drive which would create a shortcut to the selected file/folder/drive in the current directory", "Show Alternate Icons", "Time of some properties if calculation takes longer than ", " seconds", "Properties of the considered file/folder would be sheduled for calculation in the background every 300ms If the calculation of the properties takes longer than {0} seconds", "Time of Getting Properties of Files: ", "Get Name and Size of Files and Directories", "Get Size, Date Changed and Time Changed of the Folder", "Tip: Click this button to reset the modified list of file names to the original names", "Reset File names", "Add New Category", "New Category Name", "Matches Global Pattern", "Satisfies Filter Expression", "Title", "Authors", "Album", "Subtitle", "Comments", "Genre", "Copyright", "Year", "Track Number", "BPM", "Organization", "Application Used", "Composer", "Camera Model", "Camera Manufacturer", "Width", "Height", "Bit Depth", "Brightness", "Color Space", "Contrast", "Date Taken", "Horizontal Resolution", "Vertical Resolution", "Percentile 25th", "Percentile 50th", "Percentile 75th", "Bit Rate", "Average Bit Rate", "MPEG Bit Rate"}
                ' LocalCultureName is ByRef. Callers that pass _CurrentCultureName have that
                ' shared field reset to an empty string each time the built-in tables are used.
                LocalCultureName = ""
            Case Else
                'Any other language:

                'The returned local resources:
                LocalResources = New String() {"Ordner suchen", "Miniaturansichten", "Tabellenähnliche Anzeige", "Liste", "Kleine Symbole", "Mittlere Symbole", "Große Symbole", "Extragroße Symbole", "Name", "Datum geändert", "Änderungsdatum", "Größe", "Typ", "Favoriten", "Favoriten...", "Aktuellen Ordner zu Favoriten hinzufügen", "Stammverzeichnis", "Papierkorb", "Wird geladen", "Keine Elemente", "Nur Dateien größer als ", "Insgesamt Dateien", "Erfolgreich durchsucht", "Unlesbare Dateien", "Unterordner und Dateien", "Dateien", "Große Dateien", " Elemente", "Kein bestimmter Ordner ausgewählt", "Kein bestimmtes Laufwerk ausgewählt", "Stammverzeichnisse", "Suche entsprach {0} Dateien. Gesamtgröße der Dateien ist {1}", "Suche entsprach {0} Dateien. Gesamtgröße unbekannt", "Nur Angezeigte durchsuchen", "Suchergebnisse: {0} Elemente. Gesamtgröße = {1}", "Eigenschaften der Elemente auslesen", "Info: Klicken Sie auf diese Schaltfläche um die Dateien einzufügen, die Dateien werden kopiert oder verschoben in den neuen Ordner, die Festhaltung des Shift-Taste verschiebt sie unabhängig von den kopierten / ausgeschnittenen Dateien, die Festhaltung des ALT-Tasters erstellt stattdessen eine Verknüpfung, eine Verknüpfung wird auf den ursprünglichen Speicherort zu zeigen", "Tipp: Klicken Sie auf diese Schaltfläche um die Verknüpfung der gewünschten Datei / Ordner / Laufwerk (Es wird eine Verknüpfung dieser Datei/Ordner/Laufwerk auf den aktuellen Ordner erstellt)", "Ersatzsymbole anzeigen", "Zeit für einige Eigenschaften beträgt weniger als ", " Sekunden lang", "Eigenschaften des betrachteten Datei/Ordner wird im Hintergrund alle 300ms berechnet, wenn die Berechnung der Eigenschaften länger als {0} Sekunden dauert", "Zeit der Extrahierung der Dateieigenschaften: ", "Name und Größe der Dateien und Unterordner werden ermittelt", "Größe, Änderungsdatum und Uhrzeit des Ordners wird ermittelt", "Zurücksetzen Sie die Liste der geänderten Dateinamen auf die ursprünglichen Namen", "Dateinamen zurücksetzen", "Neue Kategorie hinzufügen", "Name der neuen Kategorie", "Stimmt mit globalem Muster überein", "Erfüllt Filterausdruck", "Titel", "Autoren", "Album", "Untertitel", "Kommentare", "Genre", "Urheberrecht", "Jahr", "Titelnummer", "BPM", "Organisation", "Programm", "Komponist", "Kameramodell", "Kamerahersteller", "Breite", "Höhe", "Farbtiefe", "Helligkeit", "Größerraum", "Kontrast", "Zeit genommen", "Horizontale Auflösung", "Vertikale Auflösung", "25. Perzentil", "50. Perzentil", "75. Perzentil", "Bitrate", "Durchschnittliche Bitrate", "MPEG-Bitrate"}
                ' This is the same ByRef reset as the English branch, so the result does not
                ' depend on which table was picked.
                LocalCultureName = ""
        End Select

        Return LocalResources
    End Function

    ''' <summary>
    ''' Sets the shared _LocalizationBase first; SetCurrentCultureName later depends on it. When the
    ''' language resource file has a section for the current UI culture and this class, the section
    ''' is read against the ResourceIndex names, with the built-in table passed alongside.
    ''' _CurrentCultureName records that culture only on this path. Without a resource base or a
    ''' matching section, the built-in table is returned and _CurrentCultureName is cleared through
    ''' the ByRef argument.
    ''' </summary>
    Private Shared Function LoadLocalCultureResources() As String()
        'Assign the LocalizationBase:
        _LocalizationBase = LocalizationBase.LanguageResource

        'Load the resources for the current culture name:
        Dim CurrentCultureName As String = My.Application.Culture.Name
        'Load the resource data section for the current culture name:
        If _LocalizationBase IsNot Nothing Then
            Dim ResourceSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CurrentCultureName, _ResourceClassName)

            ' Here the built-in table is fetched with a literal Nothing as the ByRef argument, so
            ' the reset inside GetLocalResources is discarded and the culture name set just above
            ' survives.
            If ResourceSection IsNot Nothing Then
                'Set the current culture name to the global value:
                _CurrentCultureName = CurrentCultureName

                'Return the local resources loaded from the language resource file:
                Return LanguageResourceBase.LoadLocalizationFromSection(ResourceSection, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(CurrentCultureName, Nothing))
            End If
        End If
        'Return the built-in language strings:
        Return GetLocalResources(CurrentCultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Enum.GetNames returns ResourceIndex names in the enum's value order. This is the same key
    ''' list used when a resource section is read.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Reports a two-element array whose entries are both empty strings.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"", ""}
    End Function

    ''' <summary>
    ''' Switches this instance's strings to the given culture, using the same two paths as
    ''' LoadLocalCultureResources. The result goes into the instance field _Resources, not a return
    ''' value. If LoadLocalCultureResources has not yet set _LocalizationBase, or the file has no
    ''' section for this culture and class, the built-in table is used.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim ResourceSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If ResourceSection IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(ResourceSection, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
                ' The culture is recorded only after its file section was found and loaded. The
                ' fallback below clears the field through the ByRef parameter instead.
                _CurrentCultureName = CultureName
                Return
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

#End Region

End Class
