Namespace My.Resources
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module gf
    
    Private resourceMan As Global.System.Resources.ResourceManager
    
    Private resourceCulture As Global.System.Globalization.CultureInfo
    
    '<summary>
    '  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(qi.gdo("gd0B7EmYyZ4ja6KM8kZ2xaai7LGfWsV")&qi.gdo("IHqmK815C02_78u8RTZzJsa5N91tb2jBaGbU0tRnpaVt"), GetType(gf).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '<summary>
    '  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
    '  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
    '</summary>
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
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmYyZ3KT7F"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property AddExif() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmHgXIjGlMjh1JULJWbLsW"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property AddYellow() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmKKo81Z6kiX2uiLEAEhlNE"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Apply() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmTO9i56M"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property arrowdown() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmTO510bSV7x"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ArrowGreenRight() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmTO6M4qDo068k"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ArrowYellow() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmTO76_ViLFQ45IQ"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Back() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmW"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property BatchAdd() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmXL9odo5dfsowuwjS"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Bild() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmXaJc"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property BlackDn() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmXbtj0o12l1nq4"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property BlackUp() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmXbtj0oPy28"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property btnIxteRio() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmXwGN8sH8apzQ"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Clipboard() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Close() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property CodePages() As String
        Get
            Return ResourceManager.GetString(qi.gdo(""), resourceCulture)
        End Get
    End Property
    
    Friend ReadOnly Property Collapse() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Configurator() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmeH040YVU"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Copy() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property CopyDetail() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emfe4i2no1TMzj0kyOaXp"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property CopyMain() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmjJqz73h"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Cut() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property del() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmyiM"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Delete() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmyiYjofs0hGuv0"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property DialogReset() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Durchschreiben() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmCYZUPkLx3f3OIx86"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property EMail() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emq4kBdSc0NjXbvzlMcJvZlNEhRSLa"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property eMail16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Expand() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Em"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ExpandTile() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emty24Ph4vVx2"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Explore() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmQkuVWHjh34kjll788oOL"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ExploreExif() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmlzUnzPU31Qwox4z"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ExploreXMP() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmtXjzeQ1NO"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Export() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmD3lW2BQhL"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ExportDoc() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmD3lXWJToMv2"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property FaceCopy() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmJcgi8Es7PlH"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Folder() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmRw_1V3i7zLlI2rB0"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property FolderDel16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property FolderNew16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property FolderRen16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Forward() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmVPy4PY"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property FTP24Connect() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmV1D2S4OVVgLYfjtIZO016GE8_1vB98uwdLU"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property FTP24DisConnect() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Em"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property GPSImport() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emy7bnW2_JLOmnCKc"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property GPSWork() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmJXVGg"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property GPSWork2() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmThN1fSn6AzlTI8"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property GreenDn() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Em1Oy9jJ6OHHIy8myPTI"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property GreenUp() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Em1Oy9jJ6OV3HtucbXC"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Grid() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmhM3Y"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Help() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Em"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property HelpBook() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmiQW9"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property HelpBook16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmiQU2zBhLTmpht3xeX"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ICCProfileDelete() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmjJ0fxqd_mDciBhleJwsQ"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ICCProfileOpen() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmjJ1NPknYdIub_keorX"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ICCProfileSave() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmjJ2_O3V2JwClB1LX5ao"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Import() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmpFnB0VTHVgDny9"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Import1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmpFnB0C"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Import2() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmpFnC0F"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ImportLeft() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmpFo9ANEznQTiXJS"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Info() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmP4mSFE_zc2s"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Info16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property InfoGold() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmP4mSFEk"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property invert_colors() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmJgWVp"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property IPTCCountries() As String
        Get
            Return ResourceManager.GetString(qi.gdo(""), resourceCulture)
        End Get
    End Property
    
    Friend ReadOnly Property Key() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmbTjDs0SnE"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property KreuzRot() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmbqS06_v27mni2IMM"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property LensAdd() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmoS1idPMclM7c"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ListMinus() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmrLRXPmA"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property ListPlus() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmrLRXPOGiy1S"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Lock() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmqO0N"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Lock12() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emy40OXNsWivPgW"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Minus() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emq_mKm577"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Monitor() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emq_laM2"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property New_file() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmQv1YVESM7_dT4"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property New_imagelist() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmQv09ODKjz0rCaXhEe"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Open_file() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Em7WwqnIdCXfZFpCCs4OopX"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property OpenFile12() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmJ2AQiRrCKzbxtJB"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Padlock() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Em9EQJ"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Padlock16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Em9EQJw2"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PageSetup() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Em3DooiX"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Paste() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emasow"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Pause() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emat_9xdvFzp"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PetCopy() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvI6d6Uhc916"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PicCopy() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvI5UOoccfGBApo"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Picture_List() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvNN3iZWG5qxAzXEpNJz"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Picture_List_Delete() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvNN3iZWG5qxAzXEpNJzGVUEwy2LI_"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PictureListAdd() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvNN3iZWG5SXJM1"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PictureListEdit() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvNN3iZWG5_0efvI0LT3buT_OXv"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PictureListMinus() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvNN3iZWG7rxx"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PictureListOpen() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvNN3iZWG5tczt5MKO"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PictureListSave() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvNN3iZWGB"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PictureListWork() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmvNN3iZWG6oRcq"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Play() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Emb20PNdJ7R"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Preview() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Embjc3_7H0"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Print() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmmUAL4YNP"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PrinterSetup() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmwRotAMylbj"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PrintTemplate() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmwoEFCBt4pC42k886xZsoyWjo"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property PrintTemplateFavorite() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmwoEFCBt4pC42k888pWxc0aYR3rc0HH1"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Properties() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmU"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property rechtsgruen() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmTO3U1Gx0JdzT1ewyIL"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property RectCopy() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7ElkciJ8Plq3bHEOn5p8yfU7"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property RedPin() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EmlUGwnOiq432rD5RlMc"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Rename() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7ElPNcJwBhxnopCI1rjwt4"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Rename16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7ElPNcJwB"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Reset12() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EloyYUFIpXKyrzCKihN"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Reset16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7ElKoBf2c"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property RotateLeft() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7ElwkNSvojsdmbmctNa53"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property RotateRight() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7ElwkNS013"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Save() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnIDxlgU_LCmC"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Save12() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnIDxlgU_vDm9sKyRx1"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Save16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnIDxlgU"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SaveAs() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnIDxlgWLCi4WEPx"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SaveAs16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnIDxlgWLCK_0LfYPHGE"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SaveAs2Folder() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnIDxlgWLCcDn6q2h0fH6A"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SaveAs2FolderHierarchical() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnIDxlgWLCcDn6q2h0fH6A5tGzq8oJv2O"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SaveAsAll() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnIDxlgWLCm472z2"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Scenario() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnmfCoUOQw"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Scenario_Clear() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EnmfCoUOQwIQboo"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Search() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EoUVQ"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Search1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EoUVQX"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SearchAdd() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EoUVQ_QoyAk8"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SearchAdd16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EoUVQ_QoyA"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SearchGrGruppe() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EoUVQ_J8Tok45M"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SearchGruppe() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EoUVQ_JUZ9T1ZL1U"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SearchKlGruppe() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EoUVQ_KUZ9T1ZL1U"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SearchPaar() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EoUVQ_NLyx8NURiL"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SearchPerson() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EoUVQ_IP2LWb1qsy69"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SortASC() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7ErYx_5U_2B"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SortDSC() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7ErYx_5U_23s"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property SortSort() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7ErYx_5U"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property StopPlaying() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EstjYJjYxA"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Text() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EtCA1"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Text24() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EtCA1lD"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property TextTool() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Et_O4_o1Ox"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Time() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EvkOd"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property TimeZoneTranslationInfo() As String
        Get
            Return ResourceManager.GetString(qi.gdo("gd0B7EvkOdybCsHIOvS0OE6H9"), resourceCulture)
        End Get
    End Property
    
    Friend ReadOnly Property TransparentCircle() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Et_UGiXyLT3S1mgXD1"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property TransparentRectangle() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Et_UGiXyLT3StPvyVg"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Undo() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo(""), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Unlock12() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EaveEN1VcZE_cC_qhczlkXIABJzl4skxK1"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Variable() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7EvI5UOoccfGBApoWwsyz"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property VCardAdd() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Evlp03tX5Sv-c2scQjDnY"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property VCardDel() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Evlp03tX5S4trkyC"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property WPInfo() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7DkWt_r6n6cEA2aS"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property WPInfo16() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7DkWt_r6n6cEA2aSJ5Hw"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property WPInfo24() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7DkWt_r6n6cEA2aSJ5HwYqufbDshgB"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property write() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Ella0HpD"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property XMPFragment() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7DC38991MZdBU"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property YellowPin() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7Ek4z7uW31OTkk"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Zoom() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject(qi.gdo("gd0B7E5qosix4"), resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
End Module
End Namespace
