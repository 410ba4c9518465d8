Namespace Thumbnail
Partial Public Class View

#Region " Texte "
    ' Bausteine der Tooltips und Protokollzeilen der Dateiansicht
    Private Const sEMPTY_STRING As String = ""
    Private Const strEmpty As String = ""
    Private Const _Empty As String = ""
    Private Const strSpace As String = " "
    Private Const strDoublePointSpace As String = ": "
    Private Shared ReadOnly strLineBreak As String = Environment.NewLine
    Private Const strInt64Format As String = "#,##0"
    Private Const strByte As String = "Bytes"
    Private Const strPixel As String = "Pixel"
    Private Const strProtError As String = "Fehler bei "
    Private Const strProtMessage As String = ": "
    ' Titel der Meldungen der Dateiansicht
    Private Shared ReadOnly UserInterfaceTitle As String = Application.ProductName
    ' Ordner unter den Dokumenten für die Dateien einer Mail, mit Zeitstempel
    Private Const cFOLDER_TEMP As String = "Temp"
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
    Private Const _sMoveToCmd As String = "mv_Cut"
    Private Const _sInsertFromClipboardCmd As String = "mv_PasteClipboard"
    Private Const _sCopyToCmd As String = "mv_Paste"
    Private Const _sDeleteFileCmd As String = "mv_Delete"
    Private Const _sRenameFileCmd As String = "mv_MassRename"
    Private Const _sRenameFileDirectCmd As String = "mv_Rename"
    Private Const _sSendMail As String = "mv_Email"
    Private Const _sRotate90Cmd As String = "mv_Rotate90"
    Private Const _sRotate270Cmd As String = "mv_Rotate270"
    Private Const _sFlipHorizontally As String = "mv_FlipHorizontally"
    Private Const _sFlipVertically As String = "mv_FlipVertically"
    Private Const _sPlaySoundCmd As String = "mv_PlaySound"
    Private Const _sAddRemoveExtensionCmd As String = "mv_AddRemoveExtension"
#End Region

End Class
End Namespace
