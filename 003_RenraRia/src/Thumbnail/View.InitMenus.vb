Imports System.Threading
Imports System.IO
Imports System.Management
Imports Thumbnail.AppFunctions
Imports System.ComponentModel
Imports IxteRio.Language.Strings
Imports RenraRia.Initialization
Imports Microsoft.WindowsAPICodePack
Imports RenraRia.Localization

Namespace Thumbnail
  Partial Public Class View : Implements IDisposable, Initable, ILocalizationResource

#Region "init"

    ''' <summary>
    ''' FillMenus sets this to the main menu's detail-icon entry, whose dropdown receives copies of
    ''' the view menu.
    ''' </summary>
    Private WithEvents mv_MenuView As ToolStripMenuItem

    '------------------------------------------------------------
    ' Name       : Init
    ' Description: Initialisiert das Fensterobjekt durch Verbindung
    '              und Initialisierung von Objekten
    ' Returns    : -
    '------------------------------------------------------------
    Private Sub Init()

      ' Each step writes a log line, so the log shows how far initialisation got.
      ProtokollAppendText(NameOf(View) & ": " & NameOf(Init) & " - " & "Entered")

      ProtokollAppendText(NameOf(View) & ": " & NameOf(Init) & " - " & "checked")

      ' Manager Dinge
      mv_ThumbManager = New Manager(Application.ProductName, PropertyPath)
      ' Defaults are loaded right after creation; settings passed to LoadProperties only reach the
      ' manager later, on the next folder read.
      mv_ThumbManager.InitDefaults()

      ProtokollAppendText(NameOf(View) & ": " & NameOf(Init) & " - " & "manager object created")

      ' Dirview Objekte
      If mv_DirView IsNot Nothing AndAlso mv_DirView.Status IsNot Nothing Then
        ' Shown uses this flag to colour the directory status; it is set only when both the
        ' DirView and its status exist.
        _bDirStatusLine = True
      End If
      ProtokollAppendText(NameOf(View) & ": " & NameOf(Init) & " - " & "DirView done")

      ' Brushes initialisieren
      InitDefaultColorMapping(mv_Brushes)
      ProtokollAppendText(NameOf(View) & ": " & NameOf(Init) & " - " & "Brushes created")

      ' IO Watcher initialisieren
      mv_IOWatcher = New IO.FileSystemWatcher
      ' BeginInit and EndInit bracket the settings, and the synchronizing object makes the watcher
      ' raise its events on the list's UI thread. No path is set and raising events is not enabled
      ' here.
      mv_IOWatcher.BeginInit()
      mv_IOWatcher.SynchronizingObject = mv_FileView
      mv_IOWatcher.IncludeSubdirectories = False
      mv_IOWatcher.EndInit()


      ProtokollAppendText(NameOf(View) & ": " & NameOf(Init) & " - " & "IOWatcher created")

      ' Manager Objekt
      AddHandler mv_ThumbManager.PictureInfoError, AddressOf ThumbnailAppliedError
      AddHandler mv_ThumbManager.PictureInfoReady, AddressOf ThumbnailAppliedSuccess
      AddHandler mv_ThumbManager.PictureInfoTemporaryReady, AddressOf ThumbnailAppliedNotExist

      ProtokollAppendText(NameOf(View) & ": " & NameOf(Init) & " - " & "manager handler added")

      ' Manager default setzen
      SyncLock _InitThreadObject
        ' A sort index stored before the manager existed is applied once; the flag is cleared
        ' first, so a failing SortIndex is swallowed and not retried.
        Try
          If _InitSort Then
            _InitSort = False
            mv_ThumbManager.SortIndex = _InitSortIndex
          End If
        Catch
        End Try
        ' _InitReady is set inside the same lock as the sort check, so code that locks
        ' _InitThreadObject sees either a pending sort still to be applied or a ready view, never
        ' a state in between.
        ProtokollAppendText(NameOf(View) & ": " & NameOf(Init) & " - " & "sort set")

        ' alles beendet, flag richtig setzen
        _InitReady = True
      End SyncLock

      ProtokollAppendText(NameOf(View) & ": " & NameOf(Init) & " - " & "done")
    End Sub

    '------------------------------------------------------------
    ' Name       : IniMenu
    ' Description: Initialisiert das ContextMenu der FileView
    ' Returns    : -
    '------------------------------------------------------------
    Private Sub IniMenu()

#Region "Definitionen"
      ' Create a new ContextMenuStrip control.
      mv_ContextMenu = New ContextMenuStrip()

      ' Items.Add with a text creates a ToolStripMenuItem, which the DirectCast relies on; a text
      ' of "-" would create a separator instead.
      mv_ViewMenu = DirectCast(mv_ContextMenu.Items.Add(_Resources(0)), ToolStripMenuItem)

      Dim sm As ToolStripMenuItem
      With mv_ViewMenu
        ' Names are NameOf strings of View members, such as "mv_ViewMenu"; FillMenus copies these
        ' names, so the main-menu copies answer to the same keys.
        .Name = NameOf(mv_ViewMenu)
        .Image = My.Resources.Monitor
        mv_DetailAnzeige = DirectCast(.DropDownItems.Add(_Resources(1)), ToolStripMenuItem)

        'Detailansicht
        With mv_DetailAnzeige
          .Name = NameOf(mv_DetailAnzeige)
          With .DropDownItems
            ' Detail entries carry their name as Tag as well, and FillMenus copies Tag for the
            ' view menu, so handlers can use either. The no-details entry starts disabled.
            .Add(New ToolStripMenuItem With {.Text = _Resources(2), .Name = NameOf(View.mv_NoDetails), .Tag = NameOf(View.mv_NoDetails), .ToolTipText = _Resources(3), .Enabled = False})
            .Add(New ToolStripSeparator())
            .Add(New ToolStripMenuItem With {.Text = _Resources(4), .Name = NameOf(View.mv_MoreDetails), .Tag = NameOf(View.mv_MoreDetails), .ToolTipText = _Resources(5)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(6), .Name = NameOf(View.mv_ANSIHexView), .Tag = NameOf(View.mv_ANSIHexView), .ToolTipText = _Resources(7)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(8), .Name = NameOf(View.mv_USCIHexView), .Tag = NameOf(View.mv_USCIHexView), .ToolTipText = _Resources(9)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(10), .Name = NameOf(View.mv_Wordsearch), .Tag = NameOf(View.mv_Wordsearch), .ToolTipText = _Resources(11)})
          End With
          .DropDownItems.Add(New ToolStripSeparator())
          With .DropDownItems
            .Add(New ToolStripMenuItem With {.Text = _Resources(12), .Name = NameOf(View.mv_HashMD5), .Tag = NameOf(View.mv_HashMD5), .ToolTipText = _Resources(13)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(14), .Name = NameOf(View.mv_Hash256), .Tag = NameOf(View.mv_Hash256), .ToolTipText = _Resources(15)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(16), .Name = NameOf(View.mv_HashSHA512), .Tag = NameOf(View.mv_HashSHA512), .ToolTipText = _Resources(17)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(18), .Name = NameOf(View.mv_HashSHA1257), .Tag = NameOf(View.mv_HashSHA1257), .ToolTipText = _Resources(19)})
          End With
          .DropDownItems.Add(New ToolStripSeparator())
          With .DropDownItems
            .Add(New ToolStripMenuItem With {.Text = _Resources(20), .Name = NameOf(View.mv_Itunes), .Tag = NameOf(View.mv_Itunes), .ToolTipText = _Resources(21)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(22), .Name = NameOf(View.mv_Type), .Tag = NameOf(View.mv_Type), .ToolTipText = _Resources(23)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(24), .Name = NameOf(View.mv_Exif), .Tag = NameOf(View.mv_Exif), .ToolTipText = _Resources(25)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(26), .Name = NameOf(View.mv_KnownExtensions), .Tag = NameOf(View.mv_KnownExtensions), .ToolTipText = _Resources(27)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(28), .Name = NameOf(View.mv_WordsAll), .Tag = NameOf(View.mv_WordsAll), .ToolTipText = _Resources(29)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(30), .Name = NameOf(View.mv_Preview), .Tag = NameOf(View.mv_Preview), .ToolTipText = _Resources(31)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(32), .Name = NameOf(View.mv_Advanced), .Tag = NameOf(View.mv_Advanced), .ToolTipText = _Resources(33)})
            .Add(New ToolStripMenuItem With {.Text = _Resources(34), .Name = NameOf(View.mv_FreeSpace), .Tag = NameOf(View.mv_FreeSpace), .ToolTipText = _Resources(35)})
          End With
        End With

        ' Resource 76 sits out of sequence; the other view entries here use 36 to 39.
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(76), .Name = NameOf(View.mv_ThumbView)})
        .DropDownItems.Add(New ToolStripSeparator())
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(36), .Name = NameOf(View.mv_TypeView)})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(37), .Name = NameOf(View.mv_SmallIcons)})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(38), .Name = NameOf(View.mv_List)})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(39), .Name = NameOf(View.mv_Tiles)})
        .DropDownItems.Add(New ToolStripSeparator())

      End With

      ' The size menu is added to the view menu after its last separator, so FillMenus copies it
      ' together with its sub-items.
      mv_SizeMenu = DirectCast(mv_ViewMenu.DropDownItems.Add(_Resources(40)), ToolStripMenuItem)
      With mv_SizeMenu
        .Name = NameOf(mv_SizeMenu)

        ' Each size yields an entry with the size plus the Pixel resource as text, mv_SizeMenu
        ' plus the size as name, and the size plus 6 as Tag: 48 gives "mv_SizeMenu48" with Tag 54.
        Dim Groesse() As Integer = {16, 32, 48, 64, 74, 80, 100, 120, 160}
        For i As Integer = 0 To Groesse.GetUpperBound(0)
          sm = DirectCast(.DropDownItems.Add(Groesse(i).ToString & My.Resources.Pixel), ToolStripMenuItem)
          sm.Tag = Groesse(i) + 6
          sm.Name = NameOf(mv_SizeMenu) & Groesse(i).ToString
        Next
      End With

      ' Selection commands take their names from NameOf of View members, but none of them gets a
      ' Tag.
      mv_SelectionMenu = DirectCast(mv_ContextMenu.Items.Add(_Resources(41)), ToolStripMenuItem)
      With mv_SelectionMenu
        .Name = NameOf(mv_SelectionMenu)
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(42), .Name = NameOf(View.mv_Copy), .ToolTipText = _Resources(43), .Image = My.Resources.Copy})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(44), .Name = NameOf(View.mv_Cut), .ToolTipText = _Resources(45)})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(46), .Name = NameOf(View.mv_Paste), .ToolTipText = _Resources(47)})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(48), .Name = NameOf(View.mv_PasteClipboard), .ToolTipText = _Resources(49), .Image = My.Resources.Clipboard})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(50), .Name = NameOf(View.mv_Delete), .ToolTipText = _Resources(51), .Image = My.Resources.Delete})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(52), .Name = NameOf(View.mv_Rename), .ToolTipText = _Resources(53), .Image = My.Resources.Rename16})
        ' Starts hidden, as does the slower-rename entry in the main file menu.
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(54), .Name = NameOf(View.mv_MassRename), .ToolTipText = _Resources(55), .Image = My.Resources.Rename16, .Visible = False})
        .DropDownItems.Add(New ToolStripSeparator())
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(56), .Name = NameOf(View.mv_Email), .ToolTipText = _Resources(57), .Image = My.Resources.eMail16})
        .DropDownItems.Add(New ToolStripSeparator())
        With .DropDownItems

          .Add(New ToolStripMenuItem With {.Text = _Resources(58), .Name = NameOf(View.mv_SelectAll)})
          .Add(New ToolStripMenuItem With {.Text = _Resources(59), .Name = NameOf(View.mv_UnselectAll)})
          .Add(New ToolStripMenuItem With {.Text = _Resources(60), .Name = NameOf(View.mv_InvertSelection)})
          .Add(New ToolStripMenuItem With {.Text = _Resources(61), .Name = NameOf(View.mv_SelectByWildcard)})
          .Add(New ToolStripSeparator())
          .Add(New ToolStripMenuItem With {.Text = _Resources(62), .Name = NameOf(View.mv_ExportFileInfo)})
          .Add(New ToolStripSeparator())
          .Add(New ToolStripMenuItem With {.Text = _Resources(63), .Name = NameOf(View.mv_CreateCustomParts)})

        End With
      End With

      ' FillMenus copies these metadata entries into a submenu of the main file menu, keeping
      ' text, name, image and tooltip.
      mv_MetadatenMenu = DirectCast(mv_ContextMenu.Items.Add(_Resources(64)), ToolStripMenuItem)

      With mv_MetadatenMenu
        .Name = NameOf(mv_MetadatenMenu)
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(66), .Name = NameOf(View.mv_MetaOutput)})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(67), .Name = NameOf(View.mv_MetaCopy)})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(68), .Name = NameOf(View.mv_MetaMove)})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(69), .Name = NameOf(View.mv_MetaUnwanted)})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(70), .Name = NameOf(View.mv_MetaInitials)})
        .DropDownItems.Add(New ToolStripSeparator())
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(71), .Name = NameOf(View.mv_MetaExportDB), .Image = My.Resources.Copy})
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(72), .Name = NameOf(View.mv_MetaExportClipboard), .Image = My.Resources.Clipboard})
        .DropDownItems.Add(New ToolStripSeparator())
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(73), .Name = NameOf(View.mv_MetaReset)})
        .DropDownItems.Add(New ToolStripSeparator())
        .DropDownItems.Add(New ToolStripMenuItem With {.Text = _Resources(74), .Name = NameOf(View.mv_MetaWrite)})
      End With

      ' Separator
      mv_ContextMenu.Items.Add(New ToolStripSeparator())

      ' The properties entry sits directly on the context menu, after the separator.
      mv_ContextMenu.Items.Add(New ToolStripMenuItem With {.Text = _Resources(75), .Name = NameOf(View.mv_Properties), .Image = My.Resources.Properties})

      ' mv_FileView must already be set, which the constructor does before calling IniMenu.
      mv_FileView.ContextMenuStrip = mv_ContextMenu
#End Region
    End Sub

#End Region

  End Class
End Namespace
