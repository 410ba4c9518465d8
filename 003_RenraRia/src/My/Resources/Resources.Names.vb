' Weitere Namen, unter denen die Dateien dieselben Ressourcen ansprechen (Graphics, Icons_16x16, ...):
' jede Eigenschaft liest aus My.Resources.Resources.
Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend NotInheritable Class GraphicAssets
        Friend Shared ReadOnly Property Add() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Add
            End Get
        End Property
        Friend Shared ReadOnly Property ArrowGreenRight() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.ArrowGreenRight
            End Get
        End Property
    End Class

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend NotInheritable Class GraphicFiles
        Friend Shared ReadOnly Property ArrowGreenRight() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.ArrowGreenRight
            End Get
        End Property
        Friend Shared ReadOnly Property Folder() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Folder
            End Get
        End Property
        Friend Shared ReadOnly Property OpenFile12() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.OpenFile12
            End Get
        End Property
    End Class

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend NotInheritable Class Graphics
        Friend Shared ReadOnly Property Add() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Add
            End Get
        End Property
        Friend Shared ReadOnly Property CopyDetail() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.CopyDetail
            End Get
        End Property
        Friend Shared ReadOnly Property del() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.del
            End Get
        End Property
        Friend Shared ReadOnly Property FaceCopy() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.FaceCopy
            End Get
        End Property
        Friend Shared ReadOnly Property invert_colors() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.invert_colors
            End Get
        End Property
        Friend Shared ReadOnly Property Paste() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Paste
            End Get
        End Property
        Friend Shared ReadOnly Property PetCopy() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.PetCopy
            End Get
        End Property
        Friend Shared ReadOnly Property PicCopy() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.PicCopy
            End Get
        End Property
        Friend Shared ReadOnly Property RectCopy() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.RectCopy
            End Get
        End Property
        Friend Shared ReadOnly Property RotateLeft() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.RotateLeft
            End Get
        End Property
        Friend Shared ReadOnly Property RotateRight() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.RotateRight
            End Get
        End Property
        Friend Shared ReadOnly Property Save12() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Save12
            End Get
        End Property
        Friend Shared ReadOnly Property SaveAs() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.SaveAs
            End Get
        End Property
        Friend Shared ReadOnly Property SearchGrGruppe() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.SearchGrGruppe
            End Get
        End Property
        Friend Shared ReadOnly Property SearchGruppe() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.SearchGruppe
            End Get
        End Property
        Friend Shared ReadOnly Property SearchKlGruppe() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.SearchKlGruppe
            End Get
        End Property
        Friend Shared ReadOnly Property SearchPaar() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.SearchPaar
            End Get
        End Property
        Friend Shared ReadOnly Property SearchPerson() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.SearchPerson
            End Get
        End Property
        Friend Shared ReadOnly Property TransparentCircle() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.TransparentCircle
            End Get
        End Property
        Friend Shared ReadOnly Property TransparentRectangle() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.TransparentRectangle
            End Get
        End Property
        Friend Shared ReadOnly Property YellowPin() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.YellowPin
            End Get
        End Property
        Friend Shared ReadOnly Property Zoom() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Zoom
            End Get
        End Property
    End Class

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend NotInheritable Class Icons_16x16
        Friend Shared ReadOnly Property Add() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Add
            End Get
        End Property
        Friend Shared ReadOnly Property Back() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Back
            End Get
        End Property
        Friend Shared ReadOnly Property Bild() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Bild
            End Get
        End Property
        Friend Shared ReadOnly Property BlackDn() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.BlackDn
            End Get
        End Property
        Friend Shared ReadOnly Property BlackUp() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.BlackUp
            End Get
        End Property
        Friend Shared ReadOnly Property del() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.del
            End Get
        End Property
        Friend Shared ReadOnly Property Delete() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Delete
            End Get
        End Property
        Friend Shared ReadOnly Property Forward() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Forward
            End Get
        End Property
        Friend Shared ReadOnly Property Grid() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Grid
            End Get
        End Property
        Friend Shared ReadOnly Property Lock12() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Lock12
            End Get
        End Property
        Friend Shared ReadOnly Property Open_file() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Open_file
            End Get
        End Property
        Friend Shared ReadOnly Property PageSetup() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.PageSetup
            End Get
        End Property
        Friend Shared ReadOnly Property Preview() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Preview
            End Get
        End Property
        Friend Shared ReadOnly Property Print() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Print
            End Get
        End Property
        Friend Shared ReadOnly Property PrinterSetup() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.PrinterSetup
            End Get
        End Property
        Friend Shared ReadOnly Property RotateLeft() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.RotateLeft
            End Get
        End Property
        Friend Shared ReadOnly Property RotateRight() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.RotateRight
            End Get
        End Property
        Friend Shared ReadOnly Property Save() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Save
            End Get
        End Property
        Friend Shared ReadOnly Property SaveAsAll() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.SaveAsAll
            End Get
        End Property
        Friend Shared ReadOnly Property TextTool() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.TextTool
            End Get
        End Property
        Friend Shared ReadOnly Property Variable() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Variable
            End Get
        End Property
        Friend Shared ReadOnly Property write() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.write
            End Get
        End Property
    End Class

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend NotInheritable Class ImagesToolBar
        Friend Shared ReadOnly Property InfoGold() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.InfoGold
            End Get
        End Property
        Friend Shared ReadOnly Property Minus() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Minus
            End Get
        End Property
        Friend Shared ReadOnly Property PictureListAdd() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.PictureListAdd
            End Get
        End Property
        Friend Shared ReadOnly Property PictureListEdit() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.PictureListEdit
            End Get
        End Property
        Friend Shared ReadOnly Property PictureListMinus() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.PictureListMinus
            End Get
        End Property
        Friend Shared ReadOnly Property PictureListOpen() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.PictureListOpen
            End Get
        End Property
        Friend Shared ReadOnly Property PictureListSave() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.PictureListSave
            End Get
        End Property
        Friend Shared ReadOnly Property WPInfo24() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.WPInfo24
            End Get
        End Property
    End Class

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend NotInheritable Class Pics
        Friend Shared ReadOnly Property Delete() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Delete
            End Get
        End Property
        Friend Shared ReadOnly Property FTP24Connect() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.FTP24Connect
            End Get
        End Property
        Friend Shared ReadOnly Property rechtsgruen() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.rechtsgruen
            End Get
        End Property
    End Class

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend NotInheritable Class ListworksImages
        Friend Shared ReadOnly Property Add() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Add
            End Get
        End Property
        Friend Shared ReadOnly Property BlackDn() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.BlackDn
            End Get
        End Property
        Friend Shared ReadOnly Property BlackUp() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.BlackUp
            End Get
        End Property
        Friend Shared ReadOnly Property GreenUp() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.GreenUp
            End Get
        End Property
        Friend Shared ReadOnly Property KreuzRot() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.KreuzRot
            End Get
        End Property
    End Class

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend NotInheritable Class ResEN
        Friend Shared ReadOnly Property Copy() As System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.Copy
            End Get
        End Property
        Friend Shared ReadOnly Property INIFiles_Dialog_Compare_INIOptions_Version_New() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("ResEN_INIFiles_Dialog_Compare_INIOptions_Version_New", Global.My.Resources.Resources.Culture)
            End Get
        End Property
        Friend Shared ReadOnly Property INIFiles_Dialog_Compare_INIOptions_Version_Old() As String
            Get
                Return Global.My.Resources.Resources.ResourceManager.GetString("ResEN_INIFiles_Dialog_Compare_INIOptions_Version_Old", Global.My.Resources.Resources.Culture)
            End Get
        End Property
    End Class

    ''' <summary>Name des Abschnitts der Sprachdatei, der die Texte von EditTiffTags hält.</summary>
    Friend NotInheritable Class EditTiffTags
        Friend Const ResourceClassName As String = "EditTiffTags"
    End Class

    ''' <summary>Endungen und Filterteile des Datei-Dialogs von Import2INI.</summary>
    Friend NotInheritable Class qSquare
        Friend Const cls_Property As String = ""
        Friend Const cls_Text As String = ""
        Friend Const nll_Any As String = ""
        Friend Const typ_PropertyIni As String = ".ini"
        Friend Const typ_TextFile As String = ".txt"
        Friend Const typ_CsvFile As String = ".csv"
    End Class
End Namespace
