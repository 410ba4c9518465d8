Imports System.Data.SqlTypes
Imports System.Drawing.Drawing2D
Imports System.Management
Imports System.Math
Imports System.Runtime.CompilerServices
Imports ExifLibrary
Imports Ini.Net
Imports Thumbnail.Metadata
Imports Thumbnail.ThumbView
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.String
Imports RenraRia.Windows

Namespace Thumbnail
Partial Public Class View
    Implements IDisposable
    Implements Initable
    Implements ILocalizationResource

#Region "Properties"

    ' Sonstige Variablen:

    ' Menustrupp zum Thumbviewmenu:
    'Menustrupp zum ThumbView, wird einmal geladen:

#End Region 'Properties

#Region "Shared Methods"

#Region "Resources"

    ''' <summary>
    ''' Indexes into _Resources for the texts and tooltips that FillMenus puts into the main file
    ''' menu; each _TTIP index follows its text index, and the six entries from 58 to 63 have no
    ''' tooltip.
    ''' </summary>
    Const ID_DDVF_SORT_NAME As Int32 = 42
    Const ID_DDVF_SORT_NAME_TTIP As Int32 = 43
    Const ID_DDVF_SORT_DIMENSION As Int32 = 44
    Const ID_DDVF_SORT_DIMENSION_TTIP As Int32 = 45
    Const ID_DDVF_SORT_FILESIZE As Int32 = 46
    Const ID_DDVF_SORT_FILESIZE_TTIP As Int32 = 47
    Const ID_DDVF_CLIPBOARD As Int32 = 48
    Const ID_DDVF_CLIPBOARD_TTIP As Int32 = 49
    Const ID_DDVF_DELETE As Int32 = 50
    Const ID_DDVF_DELETE_TTIP As Int32 = 51
    Const ID_DDVF_RENAME As Int32 = 52
    Const ID_DDVF_RENAME_TTIP As Int32 = 53
    Const ID_DDVF_RENAMESLOW As Int32 = 54
    Const ID_DDVF_RENAMESLOW_TTIP As Int32 = 55
    Const ID_DDVF_MAIL As Int32 = 56
    Const ID_DDVF_MAIL_TTIP As Int32 = 57
    ''' <summary>
    ''' These four constants also serve as item names below; assigning an Int32 to Name stores its
    ''' decimal text, so the hidden-attribute item is found under the key "58".
    ''' </summary>
    Const ID_DDVF_HIDDEN As Int32 = 58
    Const ID_DDVF_SYSTEM As Int32 = 59
    Const ID_DDVF_READONLY As Int32 = 60
    Const ID_DDVF_ARCHIVED As Int32 = 61
    Const ID_DDVF_SEARCH As Int32 = 62
    Const ID_DDVF_VIEW As Int32 = 63
    Const ID_DDVF_VIEW_FN As Int32 = 64
    Const ID_DDVF_VIEW_FN_TTIP As Int32 = 65

#End Region

#End Region

#Region "Methods"

    ''' <summary>
    ''' Extends the host form's main menu with the view's commands. It puts file commands after an
    ''' existing delete entry, copies the context-menu metadata items into a new submenu, and fills
    ''' the detail-icon entry's dropdown with copies of the context-menu view items. IniMenu must
    ''' have run first, since mv_MetadatenMenu and mv_ViewMenu are read here. Copies are made
    ''' because a ToolStripItem has only one owner, and adding the context-menu instances would move
    ''' them out of the context menu.
    ''' </summary>
    Private Sub FillMenus()
        Dim i As Int32
        ' FindForm yields the form hosting the list; MainMenuStrip is Nothing when that form has
        ' none, and then nothing is added.
        Dim aMenuStrip As MenuStrip = mv_FileView.FindForm.MainMenuStrip

        If aMenuStrip Is Nothing Then Exit Sub

        ' Das Datei-Menu wird soweit wie moeglich initialisiert, da das View-Menu stark mit ThumbView gekoppelt ist.
        For Each aMenuItem As ToolStripMenuItem In aMenuStrip.Items
            ' The first top-level menu whose dropdown holds an item keyed ID_DELETE_SELECTION
            ' becomes the file menu; if none matches, i keeps the value from the last check.
            i = aMenuItem.DropDownItems.IndexOfKey(ID_DELETE_SELECTION)
            If i > -1 Then
                mv_MenuFile = aMenuItem
                Exit For
            End If
        Next

        If i > -1 Then
            With mv_MenuFile.DropDownItems
                ' The existing anchor entry is made visible unless it is the first one; at index 0
                ' its visibility is left unchanged.
                If i > 0 Then .Item(i).Visible = True
                ' Each insert goes at the index after the previous one, so the twenty new entries
                ' follow the anchor in the order written; with the anchor at index 2 they fill 3
                ' to 22, and the icon-count entry ends at 22.
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_SORT_NAME),
                    .Name = ID_SORT_NAME_FILE,
                    .ToolTipText = _Resources(ID_DDVF_SORT_NAME_TTIP),
                    .Image = My.Resources.Copy
                })
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_SORT_DIMENSION),
                    .Name = ID_SORT_DIM_IMAGES,
                    .ToolTipText = _Resources(ID_DDVF_SORT_DIMENSION_TTIP)
                })
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_SORT_FILESIZE),
                    .Name = ID_SORT_FILESIZE,
                    .ToolTipText = _Resources(ID_DDVF_SORT_FILESIZE_TTIP)
                })
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_CLIPBOARD),
                    .Name = ID_MOVE_TO_CLIPBOARD,
                    .ToolTipText = _Resources(ID_DDVF_CLIPBOARD_TTIP),
                    .Image = My.Resources.Clipboard
                })
                i = i + 1
                ' This entry gets the same key as the anchor; key lookups such as IndexOfKey
                ' return the first match, which stays the anchor because it precedes the inserted
                ' block.
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_DELETE),
                    .Name = ID_DELETE_SELECTION,
                    .ToolTipText = _Resources(ID_DDVF_DELETE_TTIP),
                    .Image = My.Resources.Delete
                })
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_RENAME),
                    .Name = ID_RENAME_SELECTION,
                    .ToolTipText = _Resources(ID_DDVF_RENAME_TTIP),
                    .Image = My.Resources.Rename16
                })
                i = i + 1
                ' Hidden from the start, like the mass-rename entry in the context menu.
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_RENAMESLOW),
                    .Name = ID_RENAME_SELECTION_SLOWER,
                    .ToolTipText = _Resources(ID_DDVF_RENAMESLOW_TTIP),
                    .Image = My.Resources.Rename16,
                    .Visible = False
                })
                i = i + 1
                .Insert(i, New ToolStripSeparator)
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_MAIL),
                    .Name = ID_MAIL,
                    .ToolTipText = _Resources(ID_DDVF_MAIL_TTIP),
                    .Image = My.Resources.eMail16
                })
                i = i + 1
                .Insert(i, New ToolStripSeparator)
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_HIDDEN),
                    .Name = ID_DDVF_HIDDEN
                })
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_SYSTEM),
                    .Name = ID_DDVF_SYSTEM
                })
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_READONLY),
                    .Name = ID_DDVF_READONLY
                })
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_ARCHIVED),
                    .Name = ID_DDVF_ARCHIVED
                })
                i = i + 1
                .Insert(i, New ToolStripSeparator)
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_SEARCH),
                    .Name = ID_SEARCH_SUBDIRS
                })
                i = i + 1
                .Insert(i, New ToolStripSeparator)
                i = i + 1
                ' This entry has an empty name, so it cannot be found by key.
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_VIEW),
                    .Name = ""
                })
                i = i + 1
                .Insert(i, New ToolStripSeparator)
                i = i + 1
                .Insert(i, New ToolStripMenuItem With {
                    .Text = _Resources(ID_DDVF_VIEW_FN).Replace(FIELD_DELIMITER, String.Empty),
                    .Name = ID_MAX_ICON_COUNT,
                    .ToolTipText = _Resources(ID_DDVF_VIEW_FN_TTIP)
                })

                ' i still points at the entry just inserted, so this cast returns the icon-count
                ' entry, which receives copies of the context-menu metadata items as its submenu.
                Dim aSubMenu As ToolStripMenuItem = DirectCast(.Item(i), ToolStripMenuItem)
                Dim aSubMenuItems = aSubMenu.DropDownItems
                Dim MenuItem As ToolStripItem
                Dim NewSeparator As ToolStripSeparator

                ' Only text, name, image and tooltip are copied; tags, enabled state and handlers
                ' of the originals are not carried over, and separators keep just their name.
                ' Items of any other type are skipped.
                For Each MenuItem In mv_MetadatenMenu.DropDownItems
                    If TypeOf MenuItem Is ToolStripMenuItem Then
                        aSubMenuItems.Add(New ToolStripMenuItem With {
                            .Text = MenuItem.Text,
                            .Name = MenuItem.Name,
                            .Image = MenuItem.Image,
                            .ToolTipText = MenuItem.ToolTipText
                        })
                    ElseIf TypeOf MenuItem Is ToolStripSeparator Then
                        NewSeparator = New ToolStripSeparator
                        NewSeparator.Name = MenuItem.Name
                        aSubMenuItems.Add(NewSeparator)
                    End If
                Next

                ' Das ApplyTemplate-SubMenu handeln
                Dim aHeader As ToolStripMenuItem = DirectCast(mv_MenuFile.DropDownItems(ID_METADATA_MANAGER_Write), ToolStripMenuItem)
                AddHandler aHeader.DropDownOpening, AddressOf MetadataMenu_DropDownOpening
                AddHandler aHeader.DropDownItemClicked, AddressOf MetadataMenu_DropDownItemClicked
            End With
        End If

        ' Jetzt kommt das Ansicht-Menu.
        For Each aMenuItem As ToolStripMenuItem In aMenuStrip.Items
            ' Unlike the file menu, mv_MenuView is the detail-icon child entry itself, not the
            ' top-level menu that holds it.
            i = aMenuItem.DropDownItems.IndexOfKey(ID_DETAIL_ICON)
            If i > -1 Then
                mv_MenuView = DirectCast(aMenuItem.DropDownItems(ID_DETAIL_ICON), ToolStripMenuItem)
                Exit For
            End If
        Next

        If i > -1 Then
            With mv_MenuView.DropDownItems
                ' Copies two levels of mv_ViewMenu, top entries and their direct sub-items, this
                ' time with Enabled and Tag, so the size entries keep their Tag of pixel size plus
                ' 6 (48 px gives 54). Deeper levels are not copied.
                For Each aMenuItem1 As ToolStripItem In mv_ViewMenu.DropDownItems
                    Dim aMenuItem As ToolStripItem = aMenuItem1
                    If TypeOf aMenuItem Is ToolStripMenuItem Then
                        ' Add returns the new index, which is used just below to fetch the copy.
                        i = .Add(New ToolStripMenuItem With {
                            .Text = aMenuItem.Text,
                            .Name = aMenuItem.Name,
                            .Image = aMenuItem.Image,
                            .ToolTipText = aMenuItem.ToolTipText,
                            .Enabled = aMenuItem.Enabled,
                            .Tag = aMenuItem.Tag
                        })

                        If DirectCast(aMenuItem, ToolStripMenuItem).DropDownItems.Count > 0 Then
                            Dim aMenu As ToolStripMenuItem = DirectCast(.Item(i), ToolStripMenuItem)

                            With aMenu.DropDownItems
                                For Each MenuItem As ToolStripItem In DirectCast(aMenuItem, ToolStripMenuItem).DropDownItems
                                    If TypeOf MenuItem Is ToolStripMenuItem Then
                                        .Add(New ToolStripMenuItem With {
                                            .Text = MenuItem.Text,
                                            .Name = MenuItem.Name,
                                            .Image = MenuItem.Image,
                                            .ToolTipText = MenuItem.ToolTipText,
                                            .Enabled = MenuItem.Enabled,
                                            .Tag = MenuItem.Tag
                                        })
                                    ElseIf TypeOf MenuItem Is ToolStripSeparator Then
                                        Dim NewSeparator As New ToolStripSeparator With {
                                            .Name = MenuItem.Name
                                        }
                                        .Add(NewSeparator)
                                    End If
                                Next
                            End With

                            ' Handlers are chosen by the copy's name, which equals the original's;
                            ' a submenu matching neither constant gets none but is still recorded.
                            Select Case aMenu.Name
                                Case ID_DETAIL_ICON
                                    AddHandler aMenu.DropDownOpening, AddressOf mv_DetailAnzeige_DropDownOpening
                                    AddHandler aMenu.DropDownItemClicked, AddressOf mv_DetailAnzeige_DropDownItemClicked
                                Case ID_DETAIL_NAME
                                    AddHandler aMenu.DropDownOpening, AddressOf mv_ViewMenu_DropDownOpening
                                    AddHandler aMenu.DropDownItemClicked, AddressOf mv_ViewMenu_DropDownItemClicked
                            End Select

                            ' Every copied entry with sub-items is recorded here, whether or not
                            ' handlers were attached.
                            mv_DetailMenusWithHandles.Add(aMenu)
                        End If

                    ElseIf TypeOf aMenuItem Is ToolStripSeparator Then
                        Dim NewSeparator As New ToolStripSeparator With {
                            .Name = aMenuItem.Name
                        }
                        .Add(NewSeparator)
                    End If
                Next
            End With
        End If

    End Sub

    ''' <summary>
    ''' Die Prozedur wird aufgerufen, bevor das Form das erstemal angezeigt wird. Sie kann mehrmals während des Lebens eines Views aufgerufen werden.
    ''' </summary>
    Public Sub Shown()

        ' mv_Shown is set in the Finally below, so only the first call does the work, even when
        ' that call ends in a NullReferenceException.
        If mv_Shown Then Exit Sub

        With mv_FileView.Columns
            ' Only a NullReferenceException is swallowed here; any other exception propagates
            ' after the Finally has set mv_Shown.
            Try
                ' The designer columns are captured once as new headers built from each column's
                ' text and width; this has to happen before Clear empties the source.
                If mv_aColumn.Count = 0 Then
                    For Each aColumn As ColumnHeader In mv_FileView.Columns
                        mv_aColumn.Add(CreateColumnHeader(aColumn.Text, aColumn.Width))
                    Next
                End If

                .Clear()

                mv_FileView.SuspendLayout()
                Try
                    ' A failing AddRange is swallowed; the Finally still rebuilds the items and
                    ' resumes layout, so SuspendLayout is always paired with ResumeLayout.
                    .AddRange(mv_aColumn.ToArray())
                Catch ex As Exception
                Finally
                    Dim i As Int32
                    ' Each cached item is rebuilt from the PictureInfo in its Tag so its sub-items
                    ' match the current columns; an item whose rebuild throws stays as it was.
                    For i = 0 To _ListViewItems.Count - 1
                        Try
                            _ListViewItems(i) = CreateListViewItem(CType(_ListViewItems(i).Tag, PictureInfo))
                        Catch
                        End Try
                    Next
                    mv_FileView.ResumeLayout()
                End Try

                ' A sort name stored before the view was shown is applied now; the field is
                ' emptied before the call, so InstallSortRoutine gets the name only through its
                ' argument.
                If mv_SortName IsNot Nothing AndAlso mv_SortName.Length > 0 Then
                    Dim sSortName As String = mv_SortName
                    mv_SortName = ""
                    InstallSortRoutine(sSortName, -1, False)
                End If
            Catch ex As NullReferenceException
            Finally
                mv_Shown = True
            End Try
        End With

        ' The directory tree's status colour changes only in directory-list mode and when Init
        ' found a status line on the DirView.
        If mv_Mode = ViewMode.DirectoryList Then
            If _bDirStatusLine Then mv_DirView.StatusColor(Color.Blue)
        End If

    End Sub

    Public Function Form() As Form
        ' Nothing when the list is not placed on a form.
        Return mv_FileView.FindForm
    End Function

    Public Function DirView() As DirView
        Return mv_DirView
    End Function

#End Region 'Methods

End Class ' View
End Namespace
