Namespace Thumbnail
Partial Public Class View

#Region " Texte "
    ' Bausteine der Tooltips und Protokollzeilen der Dateiansicht
    Private Const sEMPTY_STRING As String = ""
    ''' <summary>
    ''' Holds the same text as sEMPTY_STRING and _Empty, but the three are separate constants, so
    ''' changing one leaves the other two as they are.
    ''' </summary>
    Private Const strEmpty As String = ""
    Private Const _Empty As String = ""
    Private Const strSpace As String = " "
    ''' <summary>
    ''' Same text as strProtMessage: a colon followed by a blank, so a label and its value are
    ''' joined as in "Name: value".
    ''' </summary>
    Private Const strDoublePointSpace As String = ": "
    ''' <summary>
    ''' Declared ReadOnly instead of Const because Environment.NewLine is read at run time, and a
    ''' Const needs a value the compiler already knows.
    ''' </summary>
    Private Shared ReadOnly strLineBreak As String = Environment.NewLine
    ''' <summary>
    ''' This is a custom .NET number format with group separators, no decimals and at least one
    ''' digit. 1234567 shows as 1,234,567 under an English culture and as 1.234.567 under a German
    ''' one, and 0 shows as 0.
    ''' </summary>
    Private Const strInt64Format As String = "#,##0"
    ''' <summary>
    ''' These are fixed unit texts and are not taken from the localized resources.
    ''' </summary>
    Private Const strByte As String = "Bytes"
    Private Const strPixel As String = "Pixel"
    ''' <summary>
    ''' Ends with a blank, so text appended directly after it is still separated by one space.
    ''' </summary>
    Private Const strProtError As String = "Fehler bei "
    Private Const strProtMessage As String = ": "
    ' Titel der Meldungen der Dateiansicht
    Private Shared ReadOnly UserInterfaceTitle As String = Application.ProductName
    ' Ordner unter den Dokumenten für die Dateien einer Mail, mit Zeitstempel
    Private Const cFOLDER_TEMP As String = "Temp"
    ''' <summary>
    ''' Custom DateTime format: four-digit year, two-digit month and day, an underscore, then hour
    ''' (00 to 23), minute and second. Because every part has a fixed width, names built with it
    ''' sort by time when sorted as text.
    ''' </summary>
    Private Const sFOLDERFORMAT As String = "yyyyMMdd_HHmmss"
    ' Tondatei zu einem Bild (gleicher Name)
    Private Const AlbumCoverFilenameExt As String = ".wav"
    ' Zeichen des Tastenkürzels in Menütexten
    Private Const FIELD_DELIMITER As String = "&"
    ' Dateitypen, die außer den Bildtypen zu einer Dateigruppe gehören können
    Private Const ValidFiles As String = ".xmp,.thm,.wav,"
#End Region

#Region " Menünamen "
    ' Einträge, die FillMenus in das Dateimenü des Hauptfensters einfügt
    Private Const ID_SORT_NAME_FILE As String = "ID_SORT_NAME_FILE"
    ''' <summary>
    ''' Each ID holds exactly its own constant name as text.
    ''' </summary>
    Private Const ID_SORT_DIM_IMAGES As String = "ID_SORT_DIM_IMAGES"
    Private Const ID_SORT_FILESIZE As String = "ID_SORT_FILESIZE"
    Private Const ID_MOVE_TO_CLIPBOARD As String = "ID_MOVE_TO_CLIPBOARD"
    Private Const ID_DELETE_SELECTION As String = "ID_DELETE_SELECTION"
    Private Const ID_RENAME_SELECTION As String = "ID_RENAME_SELECTION"
    Private Const ID_RENAME_SELECTION_SLOWER As String = "ID_RENAME_SELECTION_SLOWER"
    Private Const ID_MAIL As String = "ID_MAIL"
    Private Const ID_SEARCH_SUBDIRS As String = "ID_SEARCH_SUBDIRS"
    Private Const ID_MAX_ICON_COUNT As String = "ID_MAX_ICON_COUNT"
    Private Const ID_METADATA_MANAGER_Write As String = "ID_METADATA_MANAGER_Write"
    Private Const ID_DETAIL_ICON As String = "ID_DETAIL_ICON"
    Private Const ID_DETAIL_NAME As String = "ID_DETAIL_NAME"

    ' Befehle, nach deren Namen ContextMenu_ItemClicked die Einträge des Auswahlmenüs (IniMenu) und des
    ' Dateimenüs (FillMenus) ausführt
    Private Const _sCopyClipboardCmd As String = "mv_Copy"
    ''' <summary>
    ''' Same text as mv_Copy below, so a comparison by name cannot tell this command from the
    ''' context menu entry of that name.
    ''' </summary>
    Private Const _sMoveToCmd As String = "mv_Cut"
    Private Const _sInsertFromClipboardCmd As String = "mv_PasteClipboard"
    ''' <summary>
    ''' Holds "mv_Paste", the same text as mv_Paste, while the clipboard insert above uses
    ''' "mv_PasteClipboard". The two paste commands differ only by that suffix.
    ''' </summary>
    Private Const _sCopyToCmd As String = "mv_Paste"
    Private Const _sDeleteFileCmd As String = "mv_Delete"
    ''' <summary>
    ''' The mass rename carries "mv_MassRename" and the direct rename below carries "mv_Rename".
    ''' Both texts equal entries of the context menu names.
    ''' </summary>
    Private Const _sRenameFileCmd As String = "mv_MassRename"
    Private Const _sRenameFileDirectCmd As String = "mv_Rename"
    ''' <summary>
    ''' Same text as mv_Email.
    ''' </summary>
    Private Const _sSendMail As String = "mv_Email"
    ''' <summary>
    ''' The rotate, flip, sound and extension commands from here on have no entry with the same text
    ''' among the context menu names below.
    ''' </summary>
    Private Const _sRotate90Cmd As String = "mv_Rotate90"
    Private Const _sRotate270Cmd As String = "mv_Rotate270"
    Private Const _sFlipHorizontally As String = "mv_FlipHorizontally"
    Private Const _sFlipVertically As String = "mv_FlipVertically"
    Private Const _sPlaySoundCmd As String = "mv_PlaySound"
    Private Const _sAddRemoveExtensionCmd As String = "mv_AddRemoveExtension"
#End Region

#Region " Namen der Einträge des Kontextmenüs (IniMenu) "
    ' Detailspalten (Name, Pfad, Größe, Änderungszeit, Typ, Bildgröße, Megapixel, Breite, Höhe, Aufnahmezeit,
    ' Hersteller, Modell, Fotograf, Belichtungszeit, Blende, Brennweite, ISO), Ansichten, Auswahl, Metadaten, Eigenschaften
    Private Const mv_NoDetails As String = "mv_NoDetails"
    ''' <summary>
    ''' Each value equals its constant name. The entries from mv_Copy to mv_Email hold the same
    ''' texts as the command constants above.
    ''' </summary>
    Private Const mv_MoreDetails As String = "mv_MoreDetails"
    Private Const mv_ANSIHexView As String = "mv_ANSIHexView"
    Private Const mv_USCIHexView As String = "mv_USCIHexView"
    Private Const mv_Wordsearch As String = "mv_Wordsearch"
    Private Const mv_HashMD5 As String = "mv_HashMD5"
    Private Const mv_Hash256 As String = "mv_Hash256"
    Private Const mv_HashSHA512 As String = "mv_HashSHA512"
    Private Const mv_HashSHA1257 As String = "mv_HashSHA1257"
    Private Const mv_Itunes As String = "mv_Itunes"
    Private Const mv_Type As String = "mv_Type"
    Private Const mv_Exif As String = "mv_Exif"
    Private Const mv_KnownExtensions As String = "mv_KnownExtensions"
    Private Const mv_WordsAll As String = "mv_WordsAll"
    Private Const mv_Preview As String = "mv_Preview"
    Private Const mv_Advanced As String = "mv_Advanced"
    Private Const mv_FreeSpace As String = "mv_FreeSpace"
    Private Const mv_ThumbView As String = "mv_ThumbView"
    Private Const mv_TypeView As String = "mv_TypeView"
    Private Const mv_SmallIcons As String = "mv_SmallIcons"
    Private Const mv_List As String = "mv_List"
    Private Const mv_Tiles As String = "mv_Tiles"
    Private Const mv_Copy As String = "mv_Copy"
    Private Const mv_Cut As String = "mv_Cut"
    Private Const mv_Paste As String = "mv_Paste"
    Private Const mv_PasteClipboard As String = "mv_PasteClipboard"
    Private Const mv_Delete As String = "mv_Delete"
    Private Const mv_Rename As String = "mv_Rename"
    Private Const mv_MassRename As String = "mv_MassRename"
    Private Const mv_Email As String = "mv_Email"
    Private Const mv_SelectAll As String = "mv_SelectAll"
    Private Const mv_UnselectAll As String = "mv_UnselectAll"
    Private Const mv_InvertSelection As String = "mv_InvertSelection"
    Private Const mv_SelectByWildcard As String = "mv_SelectByWildcard"
    Private Const mv_ExportFileInfo As String = "mv_ExportFileInfo"
    Private Const mv_CreateCustomParts As String = "mv_CreateCustomParts"
    ''' <summary>
    ''' The metadata entries run from mv_MetaOutput to mv_MetaWrite. mv_MetaWrite is a different
    ''' text from ID_METADATA_MANAGER_Write among the file menu IDs.
    ''' </summary>
    Private Const mv_MetaOutput As String = "mv_MetaOutput"
    Private Const mv_MetaCopy As String = "mv_MetaCopy"
    Private Const mv_MetaMove As String = "mv_MetaMove"
    Private Const mv_MetaUnwanted As String = "mv_MetaUnwanted"
    Private Const mv_MetaInitials As String = "mv_MetaInitials"
    Private Const mv_MetaExportDB As String = "mv_MetaExportDB"
    Private Const mv_MetaExportClipboard As String = "mv_MetaExportClipboard"
    Private Const mv_MetaReset As String = "mv_MetaReset"
    Private Const mv_MetaWrite As String = "mv_MetaWrite"
    Private Const mv_Properties As String = "mv_Properties"
#End Region

End Class
End Namespace
