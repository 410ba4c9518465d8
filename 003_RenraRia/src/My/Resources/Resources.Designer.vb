Namespace My.Resources

    '''<summary>
    '''  Stark typisierte Ressourcenklasse: liest die Bilder und Texte aus My\Resources\Resources.resx.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Add() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Add", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AddYellow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AddYellow", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ArrowGreenRight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ArrowGreenRight", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ArrowYellow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ArrowYellow", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Back() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Back", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BatchAdd() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BatchAdd", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Bild() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bild", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BlackDn() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BlackDn", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BlackUp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BlackUp", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BracketClose() As String
            Get
                Return ResourceManager.GetString("BracketClose", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BracketOpen() As String
            Get
                Return ResourceManager.GetString("BracketOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cancel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cancel", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Clipboard() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Clipboard", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Close() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Close", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clsInfo_Byte() As String
            Get
                Return ResourceManager.GetString("clsInfo_Byte", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property clsInfo_FileSizeGByte() As String
            Get
                Return ResourceManager.GetString("clsInfo_FileSizeGByte", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property clsInfo_FileSizeKByte() As String
            Get
                Return ResourceManager.GetString("clsInfo_FileSizeKByte", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property clsInfo_FileSizeMByte() As String
            Get
                Return ResourceManager.GetString("clsInfo_FileSizeMByte", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Collapse() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Collapse", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Copy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Copy", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CopyDetail() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CopyDetail", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cut() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cut", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property del() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("del", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Delete", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eMail16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eMail16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>Die Zeichensätze der IPTC-Daten, die der Optionen-Dialog als Standard wiederherstellt (Zeilen Schlüssel=Wert).</summary>
        Friend ReadOnly Property CodePages() As String
            Get
                Return ResourceManager.GetString("CodePages", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrNoAVG() As String
            Get
                Return ResourceManager.GetString("ErrNoAVG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property error_BitmapIsNull() As String
            Get
                Return ResourceManager.GetString("error_BitmapIsNull", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property error_OutOfMemory() As String
            Get
                Return ResourceManager.GetString("error_OutOfMemory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Expand() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Expand", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ExpandTile() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ExpandTile", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Export() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Export", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FaceCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FaceCopy", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Folder() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Folder", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FolderDel16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderDel16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FolderNew16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderNew16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FolderRen16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderRen16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Forward() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Forward", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FreeOfTotal() As String
            Get
                Return ResourceManager.GetString("FreeOfTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FTP24Connect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FTP24Connect", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GreenUp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GreenUp", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Grid() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grid", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImageFileNameSeparator() As String
            Get
                Return ResourceManager.GetString("ImageFileNameSeparator", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Import1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Import1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Import2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Import2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImportLeft() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ImportLeft", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property InfoGold() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("InfoGold", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property IniKeyAlsoDeleteMediaReadOnly() As String
            Get
                Return ResourceManager.GetString("IniKeyAlsoDeleteMediaReadOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyAutomaticBatch() As String
            Get
                Return ResourceManager.GetString("IniKeyAutomaticBatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyBackup() As String
            Get
                Return ResourceManager.GetString("IniKeyBackup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyBackupPath() As String
            Get
                Return ResourceManager.GetString("IniKeyBackupPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyCacheAndWait() As String
            Get
                Return ResourceManager.GetString("IniKeyCacheAndWait", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyCopieToList() As String
            Get
                Return ResourceManager.GetString("IniKeyCopieToList", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyCreateThumbnailImage() As String
            Get
                Return ResourceManager.GetString("IniKeyCreateThumbnailImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyDefaultBatch() As String
            Get
                Return ResourceManager.GetString("IniKeyDefaultBatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyDefaultCopyPath() As String
            Get
                Return ResourceManager.GetString("IniKeyDefaultCopyPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyDefaultSortFormat() As String
            Get
                Return ResourceManager.GetString("IniKeyDefaultSortFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyDoEject() As String
            Get
                Return ResourceManager.GetString("IniKeyDoEject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyEscSeq() As String
            Get
                Return ResourceManager.GetString("IniKeyEscSeq", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyExcludePaths() As String
            Get
                Return ResourceManager.GetString("IniKeyExcludePaths", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyFavorit() As String
            Get
                Return ResourceManager.GetString("IniKeyFavorit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyIfXMPFileExistsReplaceMetaImportTag() As String
            Get
                Return ResourceManager.GetString("IniKeyIfXMPFileExistsReplaceMetaImportTag", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyIPTCEncode() As String
            Get
                Return ResourceManager.GetString("IniKeyIPTCEncode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyOnlyProcessArchivedFiles() As String
            Get
                Return ResourceManager.GetString("IniKeyOnlyProcessArchivedFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyRepairDB() As String
            Get
                Return ResourceManager.GetString("IniKeyRepairDB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeySetFileAttributes() As String
            Get
                Return ResourceManager.GetString("IniKeySetFileAttributes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyShowOwnEntry() As String
            Get
                Return ResourceManager.GetString("IniKeyShowOwnEntry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeyShowThumbnailImage() As String
            Get
                Return ResourceManager.GetString("IniKeyShowThumbnailImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniKeySuggestionLast() As String
            Get
                Return ResourceManager.GetString("IniKeySuggestionLast", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniSecBatch() As String
            Get
                Return ResourceManager.GetString("IniSecBatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniSecCopyCard() As String
            Get
                Return ResourceManager.GetString("IniSecCopyCard", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniSecIPTC() As String
            Get
                Return ResourceManager.GetString("IniSecIPTC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IniSecRename() As String
            Get
                Return ResourceManager.GetString("IniSecRename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property invert_colors() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("invert_colors", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Key() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Key", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property KreuzRot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("KreuzRot", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ListBoxAlphaSort_Text() As String
            Get
                Return ResourceManager.GetString("ListBoxAlphaSort_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ListMinus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ListMinus", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ListPlus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ListPlus", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lock() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Lock", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lock12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Lock12", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Minus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Minus", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Monitor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Monitor", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MsgNotSupported() As String
            Get
                Return ResourceManager.GetString("MsgNotSupported", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Open_file() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Open_file", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenFile12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OpenFile12", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PageSetup() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PageSetup", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Paste() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Paste", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PathSeparator() As String
            Get
                Return ResourceManager.GetString("PathSeparator", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Pause() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Pause", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PetCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PetCopy", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PicCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PicCopy", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PictureListAdd() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PictureListAdd", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PictureListEdit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PictureListEdit", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PictureListMinus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PictureListMinus", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PictureListOpen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PictureListOpen", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PictureListSave() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PictureListSave", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Pixel() As String
            Get
                Return ResourceManager.GetString("Pixel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Play() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Play", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Preview() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Preview", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Print() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Print", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PrinterSetup() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PrinterSetup", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Properties() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Properties", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rechtsgruen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rechtsgruen", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RectCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RectCopy", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Rename16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Rename16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Reset12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Reset12", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RotateLeft() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RotateLeft", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RotateRight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RotateRight", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save12", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SaveAs() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SaveAs", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SaveAs16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SaveAs16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SaveAsAll() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SaveAsAll", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Search", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SearchAdd() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SearchAdd", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SearchGrGruppe() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SearchGrGruppe", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SearchGruppe() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SearchGruppe", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SearchKlGruppe() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SearchKlGruppe", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SearchPaar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SearchPaar", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SearchPerson() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SearchPerson", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sMPTypeCodeBaselineMPIndex() As String
            Get
                Return ResourceManager.GetString("sMPTypeCodeBaselineMPIndex", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMPTypeCodeLargeThumbnailClass1() As String
            Get
                Return ResourceManager.GetString("sMPTypeCodeLargeThumbnailClass1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMPTypeCodeLargeThumbnailClass2() As String
            Get
                Return ResourceManager.GetString("sMPTypeCodeLargeThumbnailClass2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMPTypeCodeMultiFrameDisparity() As String
            Get
                Return ResourceManager.GetString("sMPTypeCodeMultiFrameDisparity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMPTypeCodeMultiFramePanorama() As String
            Get
                Return ResourceManager.GetString("sMPTypeCodeMultiFramePanorama", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMPTypeCodeMultiFrameSeparate() As String
            Get
                Return ResourceManager.GetString("sMPTypeCodeMultiFrameSeparate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMPTypeCodeUndefined() As String
            Get
                Return ResourceManager.GetString("sMPTypeCodeUndefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatusDeviation() As String
            Get
                Return ResourceManager.GetString("StatusDeviation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StopPlaying() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StopPlaying", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property strDATE_AND_SIZE_ARE_IDENTICAL() As String
            Get
                Return ResourceManager.GetString("strDATE_AND_SIZE_ARE_IDENTICAL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TextTool() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextTool", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TimeZoneTranslationInfo() As String
            Get
                Return ResourceManager.GetString("TimeZoneTranslationInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransparentCircle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TransparentCircle", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TransparentRectangle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TransparentRectangle", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Unlock12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Unlock12", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UnsupportedCPUArch() As String
            Get
                Return ResourceManager.GetString("UnsupportedCPUArch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Variable() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Variable", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property VolumeSerialNumberDeviation() As String
            Get
                Return ResourceManager.GetString("VolumeSerialNumberDeviation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WPInfo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WPInfo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WPInfo16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WPInfo16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WPInfo24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WPInfo24", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property write() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("write", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property YellowPin() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("YellowPin", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Zoom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Zoom", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>Texte der Meldungsfenster, nach Nummer; Nr. 236 ist das Copyright-Zeichen, das die Stapelverarbeitung einfügt.</summary>
        Friend ReadOnly Property Strings_MessageBox() As String()
            Get
                Dim s(236) As String
                s(236) = ChrW(169)
                Return s
            End Get
        End Property
        Friend ReadOnly Property Invalid_value_in_command_parameter() As String
            Get
                Return ResourceManager.GetString("Invalid_value_in_command_parameter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Item_not_found() As String
            Get
                Return ResourceManager.GetString("Item_not_found", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Invalid_array_index() As String
            Get
                Return ResourceManager.GetString("Invalid_array_index", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Unsupported_format() As String
            Get
                Return ResourceManager.GetString("Unsupported_format", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
