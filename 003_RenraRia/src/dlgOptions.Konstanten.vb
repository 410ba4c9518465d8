''' <summary>
''' Die Namen der Abschnitte und Schlüssel der Einstellungsdatei, die der Optionen-Dialog liest und
''' schreibt, die Kulturnamen seiner eigenen Texte, die Beschriftung der Auswahlschaltfläche und
''' das Laden der Texte beim Öffnen.
''' </summary>
Partial Public Class dlgOptions

#Region "Kulturen"
    ''' <summary>
    ''' This constant and the next are the two cultures that GetLocalCultureNames reports as having
    ''' texts for this dialog.
    ''' </summary>
    Private Const lngfrFrench As String = "fr"
    Private Const lngluxLuxembourgish As String = "lb"
    ''' <summary>
    ''' GetCurrentCultureName returns this name before any culture is loaded, unless the application
    ''' culture starts with the French name. SetCurrentCultureName also passes it to get the
    ''' built-in default texts whenever a section is found.
    ''' </summary>
    Private Const lngenGB As String = "en-GB"
#End Region

#Region "Abschnitte"
    ''' <summary>
    ''' These are the section names, written as the bracketed headers of the settings file. The key
    ''' constants in the regions below are looked up inside one of these sections.
    ''' </summary>
    Private Const INI_SECTION_GENERAL As String = "General"
    Private Const INI_SECTION_COLORCODING As String = "ColorCoding"
    Private Const INI_SECTION_SETTINGS As String = "Settings"
    Private Const INI_SECTION_LOCATION As String = "Location"
    Private Const INI_SECTION_FAVORITE As String = "Favorites"
    Private Const INI_SECTION_HISTORY As String = "History"
    Private Const INI_SECTION_SERVER As String = "Server"
    Private Const INI_SECTION_THUMBNAIL As String = "Thumbnail"
    Private Const INI_SECTION_IMPORT As String = "Import"
    Private Const INI_SECTION_ENCODE As String = "Encode"
    Private Const INI_SECTION_PROGRAMS As String = "Programs"
    Private Const INI_SECTION_QUERY As String = "Query"
    ''' <summary>
    ''' It has the same text as the key INI_GENERAL_FTPIMG below, so this name appears both as a
    ''' section and as a key.
    ''' </summary>
    Private Const INI_SECTION_GENERAL_FTPIMG As String = "FTPImage"
#End Region

#Region "Allgemein, Farben, Einstellungen"
    ''' <summary>
    ''' These values are the names that settings are stored under. Changing one makes entries in
    ''' existing settings files go unread under the new name, so stored values would fall back to
    ''' their defaults.
    ''' </summary>
    Private Const INI_GENERAL_RemSelAfterExec As String = "RemoveSelectionAfterExecute"
    Private Const INI_GENERAL_UpdateModifiedDateTime As String = "UpdateModifiedDateTime"
    Private Const INI_GENERAL_Interval As String = "Interval"
    Private Const INI_GENERAL_FTPIMG As String = "FTPImage"
    Private Const INI_GENERAL_THUMBNAILCPUCPUCOUNT As String = "CPUCount"
    Private Const INI_SECTION_ICONSIZELIMIT As String = "IconSizeLimit"
    Private Const INI_COLORCODING_CheckedOut As String = "CheckedOut"
    Private Const INI_COLORCODING_CheckedOutDays As String = "CheckedOutDays"
    Private Const INI_COLORCODING_Modified As String = "Modified"
    Private Const INI_COLORCODING_CheckedIn As String = "CheckedIn"
    Private Const INI_COLORCODING_KeptFromMerge As String = "KeptFromMerge"
    Private Const INI_COLORCODING_ColorFullRow As String = "ColorFullRow"
    Private Const INI_COLORCODING_ColorFullRowOneColor As String = "ColorFullRowOneColor"
    Private Const INI_SETTINGS_SkipFilePattern As String = "SkipFilePattern"
    Private Const INI_SETTINGS_SkipExifNotSupported As String = "SkipExifNotSupported"
    Private Const INI_SETTINGS_Overwrite_DB As String = "OverwriteDB"
    Private Const INI_SETTINGS_DB_Path As String = "DBPath"
    ''' <summary>
    ''' This is the value used for the DBPath key above it when none is stored; the HTML pair below
    ''' works the same way.
    ''' </summary>
    Private Const INI_SETTINGS_DB_Path_Default As String = "DB"
    Private Const INI_SETTINGS_HTML_Path As String = "HTMLPath"
    Private Const INI_SETTINGS_HTML_Path_Default As String = "HTML"
    Private Const INI_SETTINGS_HTML_ToFile As String = "HTMLToFile"
    Private Const INI_IMPORT_BLOCKSIZE As String = "BlockSize"
    Private Const INI_ENCODE_JPEGCODEC As String = "JPEGCodec"
    Private Const INI_ENCODE_OVERWRITE As String = "Overwrite"
    Private Const INI_ENCODE_RENAME As String = "Rename"
#End Region

#Region "Orte und Favoriten"
    Private Const INI_SECTION_LOCATION_MAXLIST As String = "LocationMaxList"
    Private Const INI_SECTION_LOCATION_EXCLUDED As String = "LocationExcluded"
    Private Const INI_SECTION_LOCATION_EXCLUDED_Default As String = ""
    Private Const INI_SECTION_LOCATION_EXCLUDED_Array As String = ""
    Private Const INI_SECTION_LOCATION_SEARCHWITPATTERN As String = "LocationSearchWithPattern"
    Private Const INI_SECTION_LOCATION_SORT As String = "LocationSort"
    ''' <summary>
    ''' The default sort is the first of the comma-separated choices in the next constant.
    ''' </summary>
    Private Const INI_SECTION_LOCATION_SORT_Default As String = "Name"
    ''' <summary>
    ''' This is one string, not an array; splitting it at the commas gives four choices: Name, Date,
    ''' Size and Type.
    ''' </summary>
    Private Const INI_SECTION_GENERAL_SORT_Array As String = "Name,Date,Size,Type"
    Private Const INI_SECTION_LOCATION_ACTSAVEADDTOFAVORITE As String = "SaveAddToFavorite"
    Private Const INI_SECTION_FAVORITE_NOTE As String = "Note"
    Private Const INI_SECTION_FAVORITE_STATION As String = "Station"
    Private Const INI_SECTION_FAVORITE_PASSWORD As String = "Password"
    Private Const INI_SECTION_SERVER_Type As String = "Type"
    Private Const INI_SECTION_SERVER_Server_IP As String = "Server"
#End Region

#Region "Zeichensätze, Programme, Abfragen, IPTC-Ersetzungen"
    Private Const INI_EncodePrefix As String = "Encode"
    Private Const INI_Key As String = "key"
    Private Const INI_Encode As String = "encode"
    Private Const INI_Caption As String = "caption"
    Private Const INI_DefaultParams As String = "defaultparams"
    ''' <summary>
    ''' Values that begin with a dot, here and in the query keys below, are suffixes to be joined
    ''' after a prefix, not whole key names.
    ''' </summary>
    Private Const INI_SECTION_PROGRAMS_METACODEID As String = ".ID"
    Private Const INI_SECTION_METACODEID_INT As String = "int"
    Private Const INI_SECTION_METACODEID_PERC As String = "perc"
    Private Const INI_SECTION_METACODEID_STR As String = "str"
    Private Const INI_SECTION_METACODEID_CODENAME As String = "codename"
    ''' <summary>
    ''' This is the prefix for query entries; the dotted constants after it supply the part that
    ''' follows.
    ''' </summary>
    Private Const INI_SECTION_QUERY_PREFIX As String = "Query"
    Private Const INI_SECTION_QUERY_NAME As String = ".Name"
    Private Const INI_SECTION_QUERY_ASSIGNEDNAME As String = ".AssignedName"
    Private Const INI_SECTION_QUERY_SCRIPT As String = "..."
    Private Const INI_SECTION_QUERY_SEARCH_METAID As String = ".MetaID"
    Private Const INI_SECTION_QUERY_SEARCH_META As String = ".Meta"
    Private Const INI_SECTION_QUERY_SEARCH_EXTERN As String = ".Extern"
    Private Const INI_SECTION_QUERY_SEARCH_JUST_DIR As String = ".JustDir"
    Private Const INI_SECTION_QUERY_SEARCH_BACKSIDE As String = ".Backside"
    ''' <summary>
    ''' The path starts with a backslash and is relative, so it names a file only after it is
    ''' appended to a directory path.
    ''' </summary>
    Private Const INI_FILE_IPTCREPLACEMENT As String = "\Replace\ReplaceDefault.txt"
#End Region

    ''' <summary>Beschriftung der Schaltfläche, die das Programm einer Zeile auswählen lässt.</summary>
    Private Const CSLDefEx As String = "..."

    ''' <summary>Die Klammern um die Nummer der Schlüssel des Abschnitts Server.</summary>
    Private NotInheritable Class TheKey
        ''' <summary>
        ''' The opening and closing brackets must change together, or Server keys written with one
        ''' pair will no longer match keys read with the other.
        ''' </summary>
        Public Const _OpenKlammer As String = "("
        Public Const _CloseKlammer As String = ")"
    End Class

    ''' <summary>
    ''' Holt die Texte des Dialogs für die Kultur, die beim Öffnen gilt (sie kann sich seit dem
    ''' ersten Laden der Klasse geändert haben).
    ''' </summary>
    Private Sub InitialLanguage()
        ' This must run before the texts are put on the controls. It replaces _Resources, which
        ' GetCultureData hands out as a copy when the requested culture is the current one.
        _Resources = GetLocalResources()
    End Sub

End Class
