' Runs the XMP tab of a picture editing form. It finds a text box, an XMP grid and a tree view
' inside the tab page's split containers and binds all three to one XMP document, which comes from
' the current picture or from its sidecar file and is written back on Save. Toolbar clicks, a menu
' it adds to the form's main menu and the text box key handlers all work on the shared fields
' _Picture, _XMP and _SideCarFileName. Layout, optimization and import settings are read from and
' written to an INI section named after the form. Save and the commands that load, write or import
' XMP return early until the Picture setter has been given a picture.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Forms
Imports IxteRio.AppFunctions
Imports RenraRia.Dialog.Routinen.TreeView
Imports RenraRia.MessageBox.Message

Imports RenraRia.Localization

Imports RenraRia.Picture
Imports RenraRia.Picture.XMP
Imports RenraRia.Picture.Tiff.IPTC

Partial Public Class XMPView
    Implements ILocalizationResource

    ''' <summary>
    ''' Key under which this class's strings are looked up in the language resource data. It is
    ''' shared so the static resource initializer can use it before any instance exists.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = NameOf(XMPView)

    Private _TabPage As TabPage

    ''' <summary>
    ''' Settings store passed to the constructor. InitAll returns when it is Nothing, but SaveAll
    ''' needs it to be set.
    ''' </summary>
    Private WithEvents _INI As INI.FileBase

    ''' <summary>
    ''' Document shown in all three views. It is Nothing when the picture has neither embedded XMP
    ''' nor a readable sidecar and no import switch is on. Its Changed event marks the view dirty.
    ''' </summary>
    Private WithEvents _XMP As XMP.Document
    Private WithEvents _Picture As Picture
    ''' <summary>
    ''' Sidecar path taken from the picture in the Picture setter. Both sidecar buttons use it, and
    ''' so does Save for picture types that are not in its embedded list.
    ''' </summary>
    Private WithEvents _SideCarFileName As String

    Private _XMPTreeView As TreeView
    Private _TreeViewExtension As WPTreeViewExtensions

    Private WithEvents _XMPGrid As XMPGrid
    Private WithEvents _XMPTextBox As TextBox

    Private WithEvents _SplitMaster As WPSplitContainer, _SplitSub As WPSplitContainer

    Private WithEvents _ToolStrip As ToolStrip, _TextPanel As SplitterPanel
    Private WithEvents _XMPStyle As ToolStripWPComboBox, _XMPOptimize As ToolStripWPComboBox
    Private _XMPExport As ToolStripButton, _XMPImport As ToolStripButton
    ''' <summary>
    ''' _Dirty records edits to the document. _ImportDirty is true while any of the three import
    ''' switches is on, so Dirty reports true and Save runs the imports even when nothing was edited
    ''' by hand.
    ''' </summary>
    Private _Dirty As Boolean = False, _ImportDirty As Boolean = False
    Private WithEvents _btnExifImport As ToolStripButton
    Private WithEvents _btnIPTCImport As ToolStripButton
    Private WithEvents _btnAddressImport As ToolStripButton
    Private _btnXMPDelete As ToolStripButton

    ''' <summary>
    ''' Escape sequences handed to every IPTC reader built in this class, so Save and the IPTC
    ''' toolbar import decode text the same way.
    ''' </summary>
    Private _IPTCEscapeSequences() As EscapeSequence = IPTCEscapeSequences()

    ''' <summary>
    ''' Raised only when the Dirty setter changes _Dirty from False to True, not on every change.
    ''' </summary>
    Public Event IsDirty()

    ''' <summary>
    ''' Expects a fixed control layout. The tab page's first control must be a ToolStripContainer
    ''' whose content panel holds a split container: its first panel holds the text box and its
    ''' second holds a second split container with the grid first and the tree view second. The form
    ''' must be frmWPIPTC, because its ToolStripXMPView is used. Any other layout fails with a cast
    ''' or index error.
    ''' </summary>
    Public Sub New(ByVal TabPage As TabPage, ByVal INI As INI.FileBase)
        _TabPage = TabPage
        _INI = INI
        With CType(TabPage.Controls(0), ToolStripContainer).ContentPanel
            _SplitMaster = CType(.Controls(0), WPSplitContainer)
            With _SplitMaster
                _XMPTextBox = CType(.Panel1.Controls(0), TextBox)
                _SplitSub = CType(.Panel2.Controls(0), WPSplitContainer)
                With _SplitSub
                    _XMPGrid = CType(.Panel1.Controls(0), XMPGrid)
                    _XMPTreeView = CType(.Panel2.Controls(0), TreeView)
                    _TreeViewExtension = New WPTreeViewExtensions(_XMPTreeView)
                End With
            End With
        End With
        ' The toolbar belongs to the form, not to the tab page, so every button is looked up by
        ' Name on it. A name that is not present gives Nothing here, and the first member access
        ' on it throws.
        _ToolStrip = CType(_TabPage.FindForm, frmWPIPTC).ToolStripXMPView
        _XMPStyle = CType(_ToolStrip.Items("btnXMPStyle"), ToolStripWPComboBox)
        _XMPOptimize = CType(_ToolStrip.Items("btnXMPOptimize"), ToolStripWPComboBox)
        _XMPExport = CType(_ToolStrip.Items("btnSaveXMPSidecar"), ToolStripButton)
        _XMPImport = CType(_ToolStrip.Items("btnReadSideCar"), ToolStripButton)
        ' Export and read stay disabled until the Picture setter finds XMP data or an existing
        ' sidecar file.
        _XMPExport.Enabled = False
        _XMPImport.Enabled = False
        _btnExifImport = CType(_ToolStrip.Items("btnImportExif"), ToolStripButton)
        _btnIPTCImport = CType(_ToolStrip.Items("btnImportIPTC"), ToolStripButton)
        _btnAddressImport = CType(_ToolStrip.Items("btnImportAddress"), ToolStripButton)
        _btnXMPDelete = CType(_ToolStrip.Items("btnXMPDelete"), ToolStripButton)
        ' Settings are applied only after the buttons are found, because InitAll sets their
        ' Checked state. The menu is built last because it copies images from toolbar items.
        InitAll()
        ProcessLanuageResourcesToMenu()
    End Sub

    ''' <summary>
    ''' Writes the view's settings to the INI section named after the form and creates that section
    ''' first if it is missing. The export layout is first read back from its key, with the current
    ''' value as default, and then stored again. An existing stored layout therefore stays as it is
    ''' and also becomes the current layout again.
    ''' </summary>
    Public Sub SaveAll()
        Dim defName As String = _TabPage.FindForm.Name
        If Not _INI.SectionExists(defName) Then _INI.SectionAdd(defName, True)
        With _INI.Item(defName, True)
            XMP.ConvertData.ExportLayout = CType(.KeyExt("XMPView_ExportLayout", CInt(XMP.ConvertData.ExportLayout)), XMP.ConvertData.Layout)
            .Key("XMPView_ExportLayout") = CInt(XMP.ConvertData.ExportLayout)
            .Key("XMPView_Optimize") = CInt(XMP.Control.Optimize)
            .Key("XMPView_ImportExif") = _btnExifImport.Checked
            .Key("XMPView_ImportIPTC") = _btnIPTCImport.Checked
            .Key("XMPView_ImportAddress") = _btnAddressImport.Checked
            ' Each import list is stored as the string its converter builds, and InitAll passes
            ' that string back to LoadConvertListFromString.
            .Key("XMPView_ImportList_Exif") = XMP.ConvertData.Exif.SaveConvertListToString
            .Key("XMPView_ImportList_GPS") = XMP.ConvertData.GPS.SaveConvertListToString
            .Key("XMPView_ImportList_IPTC") = XMP.ConvertData.IPTC.SaveConvertListToString
        End With
    End Sub

    ''' <summary>
    ''' Liest die Einstellungen, die SaveAll schreibt: Aufbau und Optimierung der Ausgabe, die
    ''' Import-Schalter und die Listen der übernommenen Exif-, GPS- und IPTC-Felder.
    ''' </summary>
    Public Sub InitAll()
        Dim defName As String = _TabPage.FindForm.Name
        ' Without a store or a saved section, every setting keeps its current value.
        If _INI Is Nothing OrElse Not _INI.SectionExists(defName) Then Return
        With _INI.Item(defName, True)
            ' Each KeyExt call passes the current value as its default, so a missing key leaves
            ' that setting unchanged.
            XMP.ConvertData.ExportLayout = CType(.KeyExt("XMPView_ExportLayout", CInt(XMP.ConvertData.ExportLayout)), XMP.ConvertData.Layout)
            XMP.Control.Optimize = CType(.KeyExt("XMPView_Optimize", CInt(XMP.Control.Optimize)), XMP.Optimize)
            ' When the stored value differs from the current one, setting Checked raises the
            ' button's change handler. Unless Ctrl is held, that handler copies the value into
            ' ConvertData through the Import properties.
            _btnExifImport.Checked = CBool(.KeyExt("XMPView_ImportExif", _btnExifImport.Checked))
            _btnIPTCImport.Checked = CBool(.KeyExt("XMPView_ImportIPTC", _btnIPTCImport.Checked))
            _btnAddressImport.Checked = CBool(.KeyExt("XMPView_ImportAddress", _btnAddressImport.Checked))
            XMP.ConvertData.Exif.LoadConvertListFromString(CStr(.KeyExt("XMPView_ImportList_Exif", XMP.ConvertData.Exif.SaveConvertListToString)))
            XMP.ConvertData.GPS.LoadConvertListFromString(CStr(.KeyExt("XMPView_ImportList_GPS", XMP.ConvertData.GPS.SaveConvertListToString)))
            XMP.ConvertData.IPTC.LoadConvertListFromString(CStr(.KeyExt("XMPView_ImportList_IPTC", XMP.ConvertData.IPTC.SaveConvertListToString)))
        End With
    End Sub

#Region " Localization "
    ''' <summary>
    ''' Shared source of edited translations. When it is Nothing, only the built-in strings are
    ''' used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Returns the 22 built-in strings in ResourceIndex order: German when the culture name starts
    ''' with "de", English otherwise. The inner Select on CurrentCultureName has only Case Else, so
    ''' it does not change the result. For either language, CurrentCultureName comes back as "en",
    ''' and that is what callers passing the shared field get.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef CurrentCultureName As String) As String()
        Dim Resources() As String = Nothing
        Select Case Microsoft.VisualBasic.Strings.Left(CultureName, 2)
            Case "de"
                Select Case CurrentCultureName
                    Case Else
                        ReDim Preserve Resources(21)
                        Resources(0) = "&Source:"
                        Resources(1) = "&Information anzeigen"
                        Resources(2) = "Information als &Tree ansehen"
                        Resources(3) = "Alle einklappen"
                        Resources(4) = "Alle aufklappen"
                        Resources(5) = "Speichern XMP-Sidecar"
                        Resources(6) = "Fehler beim Speichern der Datei:"
                        Resources(7) = "Suche in "
                        Resources(8) = "Bitte Suchtext eingeben:"
                        Resources(9) = "Der gesuchte Text wurde nicht bis zum Ende des Dokuments gefunden."
                        Resources(10) = "XMP-Sidecar auslesen"
                        Resources(11) = "Fehler beim Auslesen der Datei:" & vbNewLine & "%s"
                        Resources(12) = "Fehler"
                        Resources(13) = "Fehler beim Auslesen der XMP-Informationen:"
                        Resources(14) = "XMP-Fragment öffnen"
                        Resources(15) = "Alle Dateien"
                        Resources(16) = "XMP-Sidecar Dateien"
                        Resources(17) = "XML-Dateien"
                        Resources(18) = "Textdateien"
                        Resources(19) = "Fehler beim Lesen der Datei: %s"
                        Resources(20) = "Fehler beim Erstellen neuer Einträge. Wurde das Dokument verändert?"
                        Resources(21) = "Fehler beim Importieren:"
                End Select
            Case Else
                ReDim Preserve Resources(21)
                Resources(0) = "&Source:"
                Resources(1) = "Show information"
                Resources(2) = "View information as &Tree"
                Resources(3) = "Collapse all"
                Resources(4) = "Expand all"
                Resources(5) = "Export XMP-Sidecar"
                Resources(6) = "Error on export file:"
                Resources(7) = "Search in"
                Resources(8) = "Please enter the search text:"
                Resources(9) = "Search text not found up to the end of the document."
                Resources(10) = "Read XMP-Sidecar"
                Resources(11) = "Errormessage on read file:" & vbNewLine & "%s"
                Resources(12) = "Error"
                Resources(13) = "The XMP informations can't read or found."
                Resources(14) = "Open XMP Fragment"
                Resources(15) = "All files"
                Resources(16) = "XMP-sidecar files"
                Resources(17) = "XML-files"
                Resources(18) = "Text files"
                Resources(19) = "Error on read file: %s"
                Resources(20) = "Error on create new entrys. Does the document changed?"
                Resources(21) = "Error on import:"
        End Select
        CurrentCultureName = "en"
        Return Resources
    End Function
    ''' <summary>
    ''' These names index _Resources and are the keys matched in a translation section, so their
    ''' order must follow both arrays in GetLocalResources. A new string needs a name here and an
    ''' entry in both arrays.
    ''' </summary>
    Public Enum ResourceIndex
        mnuSource
        mnuShowInfo
        mnuShowTreeInfo
        mnuCollapseAllInfo
        mnuExpandAllInfo
        MessageStoreTitle
        MessageErrorWriteSideCarFile
        InputSearchTitle
        InputEnterSearch
        MessageSearchTextNotFound
        MessageStoreSideCarTitle
        MessageErrorStoreSideCarFailed
        MessageLoadSideCarTitle
        MessageErrorImportFailed
        OFDXMPFragmentTitle
        AllFiles
        XMPSidecarFiles
        XMLFiles
        TextFiles
        ErrorFileCantLoad
        ErrorOnCreationEmptyEntry
        ErrorOnImport
    End Enum
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Filled once when the class is first used, so all instances share one string table.
    ''' SetCultureData and SetCurrentCultureName replace it for every instance at once.
    ''' </summary>
    Private Shared _Resources() As String = InitLocalizationResources()
    ''' <summary>
    ''' Prefers a translation section for the application culture and fills any names it lacks from
    ''' that culture's built-in strings. Only on that path does _CurrentCultureName take the culture
    ''' name. Otherwise GetLocalResources sets it.
    ''' </summary>
    Private Shared Function InitLocalizationResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim tmpName As String = My.Application.Culture.Name, tmpSection As INI.Section
        If Not _LocalizationBase Is Nothing Then
            tmpSection = _LocalizationBase.LoadResourceDataSection(tmpName, _ResourceClassName)
            If Not tmpSection Is Nothing Then
                _CurrentCultureName = tmpName
                Return LanguageResourceBase.LoadLocalizationFromSection(tmpSection, [Enum].GetNames(GetType(XMPView.ResourceIndex)), XMPView.GetLocalResources(tmpName, Nothing))
            End If
        End If
        Return GetLocalResources(tmpName, _CurrentCultureName)
    End Function
    ''' <summary>
    ''' Resource keys in index order, the same list that is passed to LoadLocalizationFromSection.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(XMPView.ResourceIndex))
    End Function
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function
    ''' <summary>
    ''' Lists the built-in languages. GetLocalResources returns German for any culture whose name
    ''' starts with "de".
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"en", "de"}
    End Function
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Until a culture has been recorded, this falls back to the application culture, reduced
        ' to "de" or "en".
        Return If(Not _CurrentCultureName Is Nothing, _CurrentCultureName, If(My.Application.Culture.Name.StartsWith("de"), "de", "en"))
    End Function
    ''' <summary>
    ''' Always reports success. Values is a copy of the active table, so a caller can change it
    ''' without touching the strings in use. When no table is loaded, the built-in strings are
    ''' returned instead.
    ''' </summary>
    Private Function GetCultureData(CultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(XMPView.ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = CType(_Resources.Clone(), String())
        End If
        Return True
    End Function
    ''' <summary>
    ''' Starts from the built-in strings of CultureName and overwrites only the entries whose name
    ''' parses as a ResourceIndex member. Unknown names are skipped, and names that are not given
    ''' keep their built-in text. Example: Names {"AllFiles","Foo"} with Values {"Alle","x"} sets
    ''' index 15 and ignores "Foo". A numeric name also parses under Enum.TryParse.
    ''' </summary>
    Private Function SetCultureData(CultureName As String, Names() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim tmpNames() As String = [Enum].GetNames(GetType(XMPView.ResourceIndex)), tmpCultureName As String = CultureName, _
            tmpValues() As String = GetLocalResources(tmpCultureName, Nothing), tmpEnum As XMPView.ResourceIndex, tmpI As Integer
        For tmpI = 0 To Names.GetUpperBound(0)
            If Not [Enum].TryParse(Names(tmpI), tmpEnum) Then Continue For
            ' The enum value serves directly as the array index, which relies on ResourceIndex
            ' starting at 0 with no gaps.
            tmpValues(tmpEnum) = Values(tmpI)
        Next
        _CurrentCultureName = CultureName
        _Resources = tmpValues
        Return True
    End Function
    ''' <summary>
    ''' Loads the translation section for CultureName when one exists. If that gives no table, the
    ''' built-in strings are used and GetLocalResources sets _CurrentCultureName to "en".
    ''' </summary>
    Private Sub SetCurrentCultureName(CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        Dim tmpSection As INI.Section
        If Not _LocalizationBase Is Nothing Then
            tmpSection = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If Not tmpSection Is Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(tmpSection, [Enum].GetNames(GetType(XMPView.ResourceIndex)), XMPView.GetLocalResources(CultureName, Nothing))
                ' In a single-line If the colon joins both statements to the condition, so Return
                ' runs only when a table was loaded.
                If Not _Resources Is Nothing Then _CurrentCultureName = CultureName : Return
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub
#End Region

    ''' <summary>
    ''' One menu per instance, inserted into the form's main menu by ProcessLanuageResourcesToMenu.
    ''' Its drop-down forwards to toolbar buttons.
    ''' </summary>
    Private WithEvents _MenuXMPView As New ToolStripMenuItem() With {.Name = "MenuXMPView", .Text = "XMPView"}
    ''' <summary>
    ''' Finds the item named "MenuShowXMP" anywhere in the main menu and makes it visible. The new
    ''' menu goes right after the first separator that follows that item in the same parent, or at
    ''' the end if no separator follows. Example: for items A, MenuShowXMP, B, separator, C, it goes
    ''' between the separator and C. Nothing happens if the form has no main menu or the item is not
    ''' found.
    ''' </summary>
    Protected Sub ProcessLanuageResourcesToMenu()
        Dim tmpMenu As MenuStrip = _TabPage.FindForm.MainMenuStrip, tmpMenuItem As ToolStripItem = Nothing, tmpSubMenu As ToolStripItem
        Dim tmpMenuString As String = "MenuShowXMP", tmpPos As Integer, tmpLast As Integer
        If tmpMenu Is Nothing Then Exit Sub
        ' The colon keeps the GoTo under the If, so a top-level match skips the recursive search.
        If tmpMenu.Items.ContainsKey(tmpMenuString) Then tmpMenuItem = tmpMenu.Items.Item(tmpMenuString) : GoTo Jump
        For Each tmpSubMenu In tmpMenu.Items
            tmpMenuItem = MatchMenuItem(tmpSubMenu, tmpMenuString)
            If Not tmpMenuItem Is Nothing Then Exit For
        Next
Jump:
        If tmpMenuItem Is Nothing Then Exit Sub
        ' GetCurrentParent gives the strip or drop-down that holds the found item, so insertion
        ' happens at that level, which need not be the top menu.
        Dim Parent As ToolStrip = tmpMenuItem.GetCurrentParent
        tmpPos = Parent.Items.IndexOf(tmpMenuItem)
        tmpLast = -1
        For tmpI As Integer = tmpPos + 1 To Parent.Items.Count - 1
            If TryCast(Parent.Items(tmpI), ToolStripSeparator) Is Nothing Then Continue For
            tmpLast = tmpI
            Exit For
        Next
        If tmpLast = -1 Then tmpLast = Parent.Items.Count - 1
        tmpMenuItem.Visible = True
        Parent.Items.Insert(tmpLast + 1, _MenuXMPView)
        With _MenuXMPView.DropDownItems
            ' The DropDownOpening handler reaches these six entries by position and the click
            ' handler by Name, so both handlers depend on this order and these names.
            .Add(New ToolStripMenuItem() With {.Name = "XMPShowInfo", .Text = _Resources(0), .Image = _ToolStrip.Items("btnShowPanelXMP").Image})
            .Add(New ToolStripMenuItem() With {.Name = "XMPShowInfoAsTree", .Text = _Resources(1), _
                 .Image = _ToolStrip.Items("btnShowPanelXMPTreeView").Image})
            .Add(New ToolStripMenuItem() With {.Name = "XMPCollapseAll", .Text = _Resources(2), _
                 .Image = _ToolStrip.Items("btnXMPCollapseAll").Image})
            .Add(New ToolStripSeparator)
            .Add(New ToolStripMenuItem() With {.Name = "XMPExpandAll", .Text = _Resources(3), _
                 .Image = _ToolStrip.Items("btnXMPExpandAll").Image})
            .Add(New ToolStripMenuItem() With {.Name = "XMPSideCarSave", .Text = _Resources(4), _
                 .Image = _ToolStrip.Items("btnSaveXMPSidecar").Image})
        End With
    End Sub

    ''' <summary>
    ''' Depth-first search for an item with the given Name. It checks MenuItem itself first and then
    ''' descends only through the drop-down items of menu items. It returns the first match, or
    ''' Nothing.
    ''' </summary>
    Private Function MatchMenuItem(ByVal MenuItem As ToolStripItem, ByVal Name As String) As ToolStripItem
        If MenuItem.Name = Name Then Return MenuItem
        Dim tmpDD As ToolStripMenuItem = TryCast(MenuItem, ToolStripMenuItem), tmpM As ToolStripItem, tmpL As ToolStripItem
        If tmpDD Is Nothing Then Return Nothing
        With tmpDD
            If Not .HasDropDownItems Then Return Nothing
            If .DropDownItems.ContainsKey(Name) Then Return .DropDownItems(Name)
            For Each tmpM In .DropDownItems
                tmpL = MatchMenuItem(tmpM, Name)
                If tmpL Is Nothing Then Continue For
                Return tmpL
            Next
        End With
        Return Nothing
    End Function
    ''' <summary>
    ''' Just before the menu opens, each entry's Enabled follows the Visible flag of a toolbar
    ''' button, and the first three entries also copy Checked, so menu and toolbar agree. Position 3
    ''' is skipped because it holds the separator.
    ''' </summary>
    Private Sub _MenuXMPView_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles _MenuXMPView.DropDownOpening
        Dim tmpButton As ToolStripButton
        With CType(sender, ToolStripMenuItem).DropDownItems
            tmpButton = CType(_ToolStrip.Items("btnShowPanelXMP"), ToolStripButton)
            With CType(.Item(0), ToolStripMenuItem)
                .Enabled = tmpButton.Visible
                .Checked = tmpButton.Checked
            End With
            tmpButton = CType(_ToolStrip.Items("btnShowPanelXMPTreeView"), ToolStripButton)
            With CType(.Item(1), ToolStripMenuItem)
                .Enabled = tmpButton.Visible
                .Checked = tmpButton.Checked
            End With
            tmpButton = CType(_ToolStrip.Items("btnXMPCollapseAll"), ToolStripButton)
            With CType(.Item(2), ToolStripMenuItem)
                .Enabled = tmpButton.Visible
                .Checked = tmpButton.Checked
            End With
            tmpButton = CType(_ToolStrip.Items("btnXMPDelete"), ToolStripButton)
            With CType(.Item(4), ToolStripMenuItem)
                .Enabled = tmpButton.Visible
            End With
            tmpButton = CType(_ToolStrip.Items("btnReadSideCar"), ToolStripButton)
            With CType(.Item(5), ToolStripMenuItem)
                .Enabled = tmpButton.Visible
            End With
        End With
    End Sub
    ''' <summary>
    ''' Forwards a menu click to a toolbar button through PerformClick, so the work itself is done
    ''' only in _ToolStrip_ItemClicked.
    ''' </summary>
    Private Sub _MenuXMPView_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles _MenuXMPView.DropDownItemClicked
        Select Case e.ClickedItem.Name
            Case "XMPShowInfo" : CType(_ToolStrip.Items("btnShowPanelXMP"), ToolStripButton).PerformClick()
            Case "XMPShowInfoAsTree" : CType(_ToolStrip.Items("btnShowPanelXMPTreeView"), ToolStripButton).PerformClick()
            Case "XMPCollapseAll" : CType(_ToolStrip.Items("btnShowPanelXMPTreeView"), ToolStripButton).PerformClick()
            Case "XMPExpandAll" : CType(_ToolStrip.Items("btnXMPExpandAll"), ToolStripButton).PerformClick()
            Case "XMPSideCarSave" : CType(_ToolStrip.Items("btnSaveXMPSidecar"), ToolStripButton).PerformClick()
        End Select
    End Sub

    ''' <summary>
    ''' Setting a picture clears _Dirty and rebuilds all three views. Embedded XMP takes priority,
    ''' and the sidecar is parsed only when there is none. If neither exists, or the sidecar cannot
    ''' be read, an empty document is created only while an import switch is on. Finally, the read
    ''' button is enabled only if the sidecar file exists.
    ''' </summary>
    Public Property Picture() As Picture
        Get
            Return _Picture
        End Get
        Set(ByVal Value As Picture)
            Dim tmpBinary As Binary, tmpS As String
            _Dirty = False
            _Picture = Value
            ' Nothing clears every view and disables the export, read and delete buttons.
            If _Picture Is Nothing Then
                _XMPGrid.XMPData = Nothing
                _XMPTreeView.SuspendLayout()
                _XMPTreeView.Nodes.Clear()
                _XMPTreeView.ResumeLayout()
                _XMP = Nothing
                _XMPTextBox.Clear()
                _SideCarFileName = ""
                _XMPExport.Enabled = False
                _XMPImport.Enabled = False
                _btnXMPDelete.Enabled = False
                Exit Property
            End If
            ' Select Case True takes the first case whose condition holds, so the order of the
            ' cases sets the priority.
            Select Case True
                Case _Picture.HasXMP
                    _XMPExport.Enabled = True
                    tmpBinary = _Picture.XMPDataEx
                    ' When the raw packet is not available, the text box shows the sidecar's text
                    ' if the picture has a sidecar.
                    If tmpBinary Is Nothing Then
                        If _Picture.HasXMPSideCar Then
                            _XMPTextBox.Text = _Picture.ReadSideCar.getString
                        End If
                    Else
                        ' The binary is read with the default code page, and _ClearTextXMP then
                        ' reinterprets the bytes between the packet markers as UTF-8 to give
                        ' readable text. Afterwards the binary's charset is set to UTF-8.
                        tmpBinary.CharSet = BinaryCharSet.Default
                        _XMPTextBox.Text = _ClearTextXMP(tmpBinary.getString)
                        tmpBinary.CharSet = BinaryCharSet.UTF8
                    End If
                    _XMP = _Picture.XMPDocument
                    ' hasXMPHeader stays True while the document is shown. It is switched off only
                    ' while BuildXMP builds text for a sidecar file.
                    _XMP.hasXMPHeader = True
                    _XMP.TreeView = _XMPTreeView
                    _XMPGrid.XMPData = _XMP
                    _btnXMPDelete.Enabled = True
                Case _Picture.HasXMPSideCar
                    Try
                        tmpS = IO.File.ReadAllText(_Picture.XMPSideCarFileName)
                        _XMPExport.Enabled = True
                        _XMP = New XMP.Document(tmpS)
                        _XMP.hasXMPHeader = True
                        _XMPTextBox.Text = tmpS
                        _XMP.TreeView = _XMPTreeView
                        _XMPGrid.XMPData = _XMP
                        _btnXMPDelete.Enabled = True
                    Catch
                        GoTo NoXMP
                    End Try
                Case Else
NoXMP:
                    ' With an import switch on, an empty document is prepared so that Save has a
                    ' target for the imported data.
                    If _ImportDirty Then
                        _XMP = New XMP.Document
                        _XMP.hasXMPHeader = True
                        _XMP.TreeView = _XMPTreeView
                        _XMPGrid.XMPData = _XMP
                        _btnXMPDelete.Enabled = True
                    Else
                        _XMP = Nothing
                        _XMPGrid.XMPData = Nothing
                        _btnXMPDelete.Enabled = False
                    End If
                    _XMPTextBox.Clear()
                    _XMPTreeView.SuspendLayout()
                    _XMPTreeView.Nodes.Clear()
                    _XMPTreeView.ResumeLayout()
                    _XMPExport.Enabled = False
                    _XMPExport.Enabled = False
                    _XMPImport.Enabled = False
            End Select
            ' If the file name lookup throws, the assignment does not happen and the previous path
            ' is kept.
            Try
                _SideCarFileName = _Picture.XMPSideCarFileName
            Catch
            End Try
            If IO.File.Exists(_SideCarFileName) Then
                _XMPImport.Enabled = True
            Else
                _XMPImport.Enabled = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Runs only with a picture and only while Dirty is true. If a document exists, the enabled
    ''' imports run into its database first, in the order IPTC, address, Exif, and then the modify
    ''' time and creator tool are stamped. Picture types in the list below receive the document, or
    ''' Nothing, directly. Any other type gets the document written to the sidecar file, and a write
    ''' error is shown in a message box. _Dirty is cleared only on the first path and only when
    ''' ClearDirtyFlags is true.
    ''' </summary>
    Public Sub Save(Optional ByVal ClearDirtyFlags As Boolean = True)
        If _Picture Is Nothing OrElse Not Dirty Then Exit Sub
        If Not _XMP Is Nothing Then
            Try
                ' Suspending events keeps the import writes from raising Changed one by one, and
                ' Finally resumes them even when an import throws.
                _XMP.SuspendEvents()
                Dim tmpIPTC As IPTC = Nothing, tmpImport As ConvertFrom = Nothing, tmpImportAvailable As Boolean = False
                If XMP.ConvertData.ImportIPTC Then
                    tmpIPTC = New IPTC(_Picture.IPTCObject, _IPTCEscapeSequences)
                    tmpImport = New ConvertFromIPTC(tmpIPTC, _XMP.DataBase)
                    tmpImport.Import(False, False)
                    tmpImportAvailable = True
                End If
                If XMP.ConvertData.ImportAddress Then
                    ' The address import uses the default contact from ConvertData unless three
                    ' things hold: the picture has IPTC data, the IPTC import has not already
                    ' built a reader, and the first value of record 2, dataset 80 names a contact
                    ' in the address container. When the IPTC import is also on, tmpIPTC is
                    ' already set, so the default contact is used.
                    Dim tmpContact As RenraRia.Data.Address.Contact, tmpRecords() As IPTCTag, hasIPTC As Boolean = _Picture.HasIPTC
                    tmpContact = ConvertData.Address
                    If hasIPTC AndAlso (tmpIPTC Is Nothing) Then
                        tmpIPTC = New IPTC(_Picture.IPTCObject, _IPTCEscapeSequences)
                        tmpRecords = tmpIPTC.Tag(CType(2, IPTCRecord), 80)
                        If tmpRecords.Length > 0 Then
                            ' The value is read as a zero-terminated ASCII string and then used as
                            ' the contact key.
                            Dim tmpS As String = CType(tmpRecords(0).Value, Binary).getASCIIZ
                            If ConvertData.AddressContainer.HasContact(tmpS) Then
                                tmpContact = ConvertData.AddressContainer.GetContact(tmpS)
                            End If
                        End If
                        tmpRecords = Nothing
                    End If
                    tmpImport = New ConvertFromAddress(tmpContact, _XMP.DataBase)
                    tmpImport.Import(True, False)
                    tmpImportAvailable = True
                End If
                tmpIPTC = Nothing
                If XMP.ConvertData.ImportExif Then
                    tmpImport = New ConvertFromTiff(_Picture.ExifObject, _XMP.DataBase)
                    tmpImport.Import(False, False)
                    tmpImportAvailable = True
                End If
                ' With no import enabled, a ConvertFromTiff without an Exif source is created only
                ' to reach SetModifyTime and SetCreatorTool, so every save with a document stamps
                ' these values. When several imports ran, the converter created last does the
                ' stamping.
                If Not tmpImportAvailable Then tmpImport = New ConvertFromTiff(Nothing, _XMP.DataBase)
                tmpImport.SetModifyTime(Now)
                tmpImport.SetCreatorTool()
                tmpImport = Nothing
            Finally
                _XMP.ResumeEvents()
            End Try
        End If
        ' For these types the document is handed to the picture and no sidecar file is written.
        Select Case _Picture.ImageType
            Case RenraRia.Picture.Type.PNG, RenraRia.Picture.Type.JPEG, RenraRia.Picture.Type.TIFF, RenraRia.Picture.Type.PNS, _
                 RenraRia.Picture.Type.JPS, RenraRia.Picture.Type.MPO, RenraRia.Picture.Type.SSI, RenraRia.Picture.Type.WEBP, _
                 RenraRia.Picture.Type.JPEGXR
                If _XMP Is Nothing Then
                    _Picture.XMPDocument = Nothing
                Else
                    _Picture.XMPDocument = _XMP
                End If
                If ClearDirtyFlags Then _Dirty = False
                Exit Sub
        End Select
        ' Other types are saved to the sidecar path. Without a document nothing is written, so an
        ' existing sidecar file stays in place.
        Try
            If Not _XMP Is Nothing Then
                ' BuildXMP runs with hasXMPHeader set to False for the file text, and the flag is
                ' set back to True after a successful write.
                _XMP.hasXMPHeader = False
                IO.File.WriteAllText(_SideCarFileName, _XMP.BuildXMP())
                _XMP.hasXMPHeader = True
            End If
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(_TabPage, _
                _Resources(ResourceIndex.MessageErrorWriteSideCarFile) & Environment.NewLine & _SideCarFileName & Environment.NewLine & ex.Message, _
                _Resources(ResourceIndex.MessageStoreTitle), _
                RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok)
        End Try
    End Sub

    ''' <summary>
    ''' Always False without a picture. Otherwise it is True while there are manual edits or while
    ''' any import switch is on. The setter changes only _Dirty and raises IsDirty on a change from
    ''' False to True, so _ImportDirty is cleared only by turning all three import switches off.
    ''' </summary>
    Public Property Dirty() As Boolean
        Get
            If _Picture Is Nothing Then Return False
            Return _Dirty Or _ImportDirty
        End Get
        Set(ByVal Value As Boolean)
            If _Dirty <> Value Then
                _Dirty = Value
                If Value Then RaiseEvent IsDirty()
            End If
        End Set
    End Property

#Region " SplitMaster, SplitSub "
    ''' <summary>
    ''' Both split containers share this handler, so the toolbar check marks follow a collapse in
    ''' either one.
    ''' </summary>
    Private Sub _SplitMaster_CollapseStateChanged(ByVal sender As WPSplitContainer, ByVal e As WPSplitContainer.WPSplitContainerCollapseEventArgs) Handles _SplitMaster.CollapseStateChanged, _SplitSub.CollapseStateChanged
        UpdatePanelButtons()
    End Sub

    ''' <summary>
    ''' The text button is checked while the master container's first panel is visible. The TreeView
    ''' button follows the sub container's first panel and the Grid button its second. When the
    ''' master's second panel is collapsed, both of those are unchecked and the text button is
    ''' forced on.
    ''' </summary>
    Private Sub UpdatePanelButtons()
        Dim tmpSub1Button As ToolStripButton, tmpTextButton As ToolStripButton, tmpSub2Button As ToolStripButton
        With _SplitMaster
            tmpTextButton = CType(_ToolStrip.Items("btnShowPanelXMP"), ToolStripButton)
            tmpSub1Button = CType(_ToolStrip.Items("btnShowPanelXMPTreeView"), ToolStripButton)
            tmpSub2Button = CType(_ToolStrip.Items("btnShowPanelXMPGrid"), ToolStripButton)
            If .Panel1Collapsed Then
                tmpTextButton.Checked = False
            Else
                tmpTextButton.Checked = True
            End If
            If .Panel2Collapsed Then
                tmpTextButton.Checked = True
                tmpSub1Button.Checked = False
                tmpSub2Button.Checked = False
            Else
                With _SplitSub
                    If .Panel1Collapsed Then
                        tmpSub1Button.Checked = False
                    Else
                        tmpSub1Button.Checked = True
                    End If
                    If .Panel2Collapsed Then
                        tmpSub2Button.Checked = False
                    Else
                        tmpSub2Button.Checked = True
                    End If
                End With
            End If
        End With
    End Sub
#End Region

#Region " ToolStrip "
    ''' <summary>
    ''' Handles every toolbar button of the XMP tab by Name. Menu entries reach the same code
    ''' through PerformClick.
    ''' </summary>
    Private Sub _ToolStrip_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles _ToolStrip.ItemClicked
        Select Case e.ClickedItem.Name
            Case "btnShowPanelXMP"   'Toggle XMP Text Panel
                ' Xor True inverts the collapsed state.
                _SplitMaster.Panel1Collapsed = _SplitMaster.Panel1Collapsed Xor True
            ' There are three cases. If the lower area is hidden, it is shown with only the sub
            ' container's first panel. If that first panel is already the only one showing, the
            ' whole lower area is hidden. Otherwise the first panel is toggled. Example: with both
            ' sub panels visible, a click collapses the first one.
            Case "btnShowPanelXMPTreeView"
                If _SplitMaster.Panel2Collapsed Then
                    _SplitMaster.Panel2Collapsed = False
                    _SplitSub.Panel2Collapsed = True
                ElseIf Not _SplitSub.Panel1Collapsed AndAlso _SplitSub.Panel2Collapsed Then
                    _SplitMaster.Panel2Collapsed = True
                Else
                    _SplitSub.Panel1Collapsed = _SplitSub.Panel1Collapsed Xor True
                End If
            ' The same three cases, mirrored for the sub container's second panel.
            Case "btnShowPanelXMPGrid"
                If _SplitMaster.Panel2Collapsed Then
                    _SplitMaster.Panel2Collapsed = False
                    _SplitSub.Panel1Collapsed = True
                ElseIf Not _SplitSub.Panel2Collapsed AndAlso _SplitSub.Panel1Collapsed Then
                    _SplitMaster.Panel2Collapsed = True
                Else
                    _SplitSub.Panel2Collapsed = _SplitSub.Panel2Collapsed Xor True
                End If
            ' Writes the document to the sidecar path in the system default encoding with the
            ' header flag off. After a successful write the read button is enabled, because the
            ' file now exists.
            Case "btnSaveXMPSidecar"
                If _Picture Is Nothing Then Exit Sub
                If _XMP Is Nothing Then Exit Sub
                _XMP.hasXMPHeader = False
                Try
                    IO.File.WriteAllText(_SideCarFileName, _XMP.BuildXMP, Text.Encoding.Default)
                    _XMPImport.Enabled = True
                Catch ex As Exception
                    RenraRia.MessageBox.Message.Show(_TabPage, String.Format(_Resources(ResourceIndex.MessageErrorStoreSideCarFailed), _SideCarFileName) & Environment.NewLine & ex.Message, _
                                            _Resources(ResourceIndex.MessageStoreSideCarTitle), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok)
                End Try
                _XMP.hasXMPHeader = True
            ' Replaces the current document with one parsed from the sidecar file. The views are
            ' cleared first, so after a parse error they stay empty and _XMP stays Nothing. Only
            ' on success is the view marked dirty.
            Case "btnReadSideCar"
                If _Picture Is Nothing Then Exit Sub
                If IO.File.Exists(_SideCarFileName) Then
                    _XMP = Nothing
                    _XMPGrid.XMPData = Nothing
                    _XMPTextBox.Clear()
                    With _XMPTreeView
                        Try
                            .SuspendLayout()
                            .Nodes.Clear()
                        Finally
                            .ResumeLayout()
                        End Try
                    End With
                    Try
                        _XMP = New XMP.Document(IO.File.ReadAllText(_SideCarFileName))
                        _XMP.hasXMPHeader = True
                        _XMP.TreeView = _XMPTreeView
                        _XMPGrid.XMPData = _XMP
                        ' The text box shows the document rebuilt by BuildXMP, not the raw file
                        ' text.
                        _XMPTextBox.Text = _ClearTextXMP(_XMP.BuildXMP())
                        _XMPExport.Enabled = True
                        Me.Dirty = True
                    Catch ex As Exception
                        RenraRia.MessageBox.Message.Show(_TabPage, _Resources(ResourceIndex.MessageErrorImportFailed) & Environment.NewLine & ex.Message, _
                                                _Resources(ResourceIndex.MessageLoadSideCarTitle), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok)
                    End Try
                End If
            ' Merges an XMP fragment chosen by the user into the current document and creates an
            ' empty document first if none exists. The folder and filter are kept in Static
            ' locals, so each instance remembers them between clicks.
            Case "tsbXMPImportFragment"
                Dim tmpFileName As String
                Static tmpLastFileDir As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments, _
                       tmpLastFilterIndex As Integer = 2
                If _Picture Is Nothing Then Exit Sub
                Using tmpOFD As New OpenFileDialog
                    With tmpOFD
                        .Title = _Resources(ResourceIndex.OFDXMPFragmentTitle)
                        .Filter = _Resources(ResourceIndex.AllFiles) & "|*.*|" _
                            & _Resources(ResourceIndex.XMPSidecarFiles) & "|*.xmp|" & _Resources(ResourceIndex.XMLFiles) & "|*.xml|" _
                            & _Resources(ResourceIndex.TextFiles) & "|*.txt"
                        ' FilterIndex counts from 1, so the initial value 2 selects the
                        ' XMP-sidecar filter.
                        .FilterIndex = tmpLastFilterIndex
                        .CheckFileExists = True
                        .AddExtension = True
                        .AutoUpgradeEnabled = True
                        .CheckPathExists = True
                        .DefaultExt = "xml"
                        .DereferenceLinks = True
                        .InitialDirectory = tmpLastFileDir
                        Select Case .ShowDialog(_TabPage.FindForm)
                            Case Windows.Forms.DialogResult.OK
                                tmpFileName = .FileName
                                tmpLastFileDir = IO.Path.GetDirectoryName(.FileName)
                                tmpLastFilterIndex = .FilterIndex
                            Case Else
                                Exit Sub
                        End Select
                    End With
                End Using
                ' The file is parsed into a separate document before the current one is touched,
                ' so an unreadable file leaves the view as it was.
                Dim tmpXMP As XMP.Document
                Try
                    tmpXMP = New XMP.Document(IO.File.ReadAllText(tmpFileName))
                Catch ex As Exception
                    RenraRia.MessageBox.Message.Show(_TabPage, String.Format(_Resources(ResourceIndex.ErrorFileCantLoad), tmpFileName) & Environment.NewLine & _
                                           Environment.NewLine & ex.Message, _Resources(ResourceIndex.OFDXMPFragmentTitle), _
                                           RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok)
                    Exit Sub
                End Try
                ' From here on, the grid and the text are cleared and then filled again from _XMP,
                ' even when the merge below reports an error.
                _XMPGrid.XMPData = Nothing
                _XMPTextBox.Clear()
                If _XMP Is Nothing Then
                    Try
                        _XMP = New XMP.Document
                        _XMP.hasXMPHeader = True
                    Catch ex As Exception
                        RenraRia.MessageBox.Message.Show(_TabPage, _
                            _Resources(ResourceIndex.ErrorOnCreationEmptyEntry) & Environment.NewLine & Environment.NewLine & ex.Message, _
                            _Resources(ResourceIndex.OFDXMPFragmentTitle), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok)
                    End Try
                End If
                Try
                    _XMP.ImportXMP(tmpXMP)
                Catch ex As Exception
                    RenraRia.MessageBox.Message.Show(_TabPage, _
                        _Resources(ResourceIndex.ErrorOnImport) & Environment.NewLine & Environment.NewLine & ex.Message, _
                        _Resources(ResourceIndex.OFDXMPFragmentTitle), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok)
                End Try
                With _XMPTreeView
                    Try
                        .SuspendLayout()
                        .Nodes.Clear()
                    Finally
                        .ResumeLayout()
                    End Try
                End With
                Try
                    _XMPGrid.XMPData = _XMP
                    _XMP.TreeView = _XMPTreeView
                    _XMPTextBox.Text = _ClearTextXMP(_XMP.BuildXMP())
                    _XMPExport.Enabled = True
                    Me.Dirty = True
                Catch ex As Exception
                    RenraRia.MessageBox.Message.Show(_TabPage, _
                        _Resources(ResourceIndex.ErrorOnImport) & Environment.NewLine & Environment.NewLine & ex.Message, _
                        _Resources(ResourceIndex.OFDXMPFragmentTitle), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok)
                End Try
                _XMP.Refresh()
            ' Grid and tree collapse together, with the tree's layout suspended while it
            ' collapses.
            Case "btnXMPCollapseAll"
                _XMPGrid.CollapseAll()
                _XMPTreeView.SuspendLayout()
                _XMPTreeView.CollapseAll()
                _XMPTreeView.ResumeLayout()
            Case "btnXMPExpandAll"
                _XMPGrid.ExpandAll()
                _XMPTreeView.SuspendLayout()
                _XMPTreeView.ExpandAll()
                _XMPTreeView.ResumeLayout()
            ' Removes the XMP from the picture right away and marks the view dirty. The next Save
            ' then has no document: embedded types receive Nothing, and sidecar types skip the
            ' write.
            Case "btnXMPDelete" 'Reset XMP Document
                _XMP = Nothing
                _Picture.XMPDocument = Nothing
                With _XMPTreeView
                    Try
                        .SuspendLayout()
                        .Nodes.Clear()
                    Finally
                        .ResumeLayout()
                    End Try
                    _XMPGrid.XMPData = Nothing
                    _XMPTextBox.Clear()
                End With
                _XMPExport.Enabled = False
                Me.Dirty = True
            Case "btnImportExif"
                ' These buttons are the switches for importing on Save. Only a Ctrl+click runs the
                ' import now. A plain click returns here and is handled by the check-state
                ' handlers at the end of this class.
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = 0 Then Exit Sub
                If _Picture Is Nothing Then Exit Sub
                ' An empty document is created on demand so the import has a database to write
                ' into.
                If _XMP Is Nothing Then
                    _XMP = New XMP.Document
                    _XMP.hasXMPHeader = True
                    _XMP.TreeView = _XMPTreeView
                    _XMPGrid.XMPData = _XMP
                    _btnXMPDelete.Enabled = True
                End If
                ' Exif data is converted into the document's database with events suspended, then
                ' Refresh is called once and the text box is rebuilt.
                Dim tmpImport As New ConvertFromTiff(_Picture.ExifObject, _XMP.DataBase)
                _XMP.SuspendEvents()
                tmpImport.Import(False, False)
                _XMP.ResumeEvents()
                _XMP.Refresh()
                tmpImport = Nothing
                _XMPTextBox.Text = _ClearTextXMP(_XMP.BuildXMP())
                _btnXMPDelete.Enabled = True
                _ToolStrip.Items("btnImportExif").Enabled = True
                Me.Dirty = True
            Case "btnImportIPTC"
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = 0 Then Exit Sub
                If _Picture Is Nothing Then Exit Sub
                If _XMP Is Nothing Then
                    _XMP = New XMP.Document
                    _XMP.hasXMPHeader = True
                    _XMP.TreeView = _XMPTreeView
                    _XMPGrid.XMPData = _XMP
                    _btnXMPDelete.Enabled = True
                End If
                ' Follows the same steps as the Exif import, reading IPTC with the shared escape
                ' sequences, and assigns the grid again before Refresh.
                Dim tmpImport As New ConvertFromIPTC(New IPTC(_Picture.IPTCObject, _IPTCEscapeSequences), _XMP.DataBase)
                _XMP.SuspendEvents()
                tmpImport.Import(False, False)
                _XMP.ResumeEvents()
                _XMPGrid.XMPData = _XMP
                _XMP.Refresh()
                tmpImport = Nothing
                _XMPTextBox.Text = _ClearTextXMP(_XMP.BuildXMP())
                _btnXMPDelete.Enabled = True
                _ToolStrip.Items("btnImportIPTC").Enabled = True
                Me.Dirty = True
            Case "btnImportAddress"
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = 0 Then Exit Sub
                If _Picture Is Nothing Then Exit Sub
                If _XMP Is Nothing Then
                    _XMP = New XMP.Document
                    _XMP.hasXMPHeader = True
                    _XMP.TreeView = _XMPTreeView
                    _XMPGrid.XMPData = _XMP
                    _btnXMPDelete.Enabled = True
                End If
                ' Imports the default contact from ConvertData. Unlike Save, it does not look up a
                ' contact named in the picture's IPTC data.
                Dim tmpImport As New ConvertFromAddress(XMP.ConvertData.Address, _XMP.DataBase)
                _XMP.SuspendEvents()
                tmpImport.Import(False, False)
                _XMP.ResumeEvents()
                _XMPGrid.XMPData = _XMP
                _XMP.Refresh()
                tmpImport = Nothing
                _XMPTextBox.Text = _ClearTextXMP(_XMP.BuildXMP())
                _btnXMPDelete.Enabled = True
                _ToolStrip.Items("btnImportAddress").Enabled = True
                Me.Dirty = True
        End Select
    End Sub

    ''' <summary>
    ''' Rewrites the body between the xpacket begin and end markers: its characters are encoded with
    ''' the default code page and those bytes are decoded as UTF-8, which turns UTF-8 bytes read as
    ''' single-byte text back into characters. Empty or whitespace input gives "". Input that does
    ''' not end with the end='w' marker is returned unchanged.
    ''' </summary>
    Public Shared Function _ClearTextXMP(ByVal XMP As String) As String
        If String.IsNullOrWhiteSpace(XMP) Then Return ""
        Dim tmpS As Integer = -1, tmpE As Integer = -1
        If XMP.StartsWith("<?xpacket begin=") Then tmpS = XMP.IndexOf("?>")
        If XMP.EndsWith("<?xpacket end='w'?>") Then tmpE = XMP.LastIndexOf("<?xpacket end=")
        If tmpS = -1 AndAlso tmpE = -1 Then Return XMP
        If tmpS > tmpE Then Return XMP
        ' Moves past "?>" so the begin marker stays in the unchanged prefix. Example: for
        ' "<?xpacket begin='x'?>BODY<?xpacket end='w'?>", tmpS is 19 and becomes 21, tmpE is 25,
        ' and only the four characters of BODY are converted.
        tmpS += 2
        Return XMP.Substring(0, tmpS) & Text.Encoding.UTF8.GetString(Text.Encoding.Default.GetBytes(XMP.Substring(tmpS, tmpE - tmpS))) & XMP.Substring(tmpE)
    End Function
#End Region

#Region " TextBox "
    ''' <summary>
    ''' Last search text, kept between Ctrl+F and F3 so that F3 repeats the search.
    ''' </summary>
    Private _txtResultSearchText As String

    ''' <summary>
    ''' Double-clicking renders the text box again from the current document.
    ''' </summary>
    Private Sub _XMPTextBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _XMPTextBox.DoubleClick
        If _XMP Is Nothing Then Exit Sub
        _XMPTextBox.Text = _ClearTextXMP(_XMP.BuildXMP())
    End Sub

    ''' <summary>
    ''' Marking Ctrl+C and Ctrl+A as input keys lets them reach the text box's KeyDown. Ctrl+B is
    ''' matched but does nothing.
    ''' </summary>
    Private Sub _XMPTextBox_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _XMPTextBox.PreviewKeyDown
        With CType(sender, TextBox)
            Select Case e.KeyData
                Case (Keys.Control Or Keys.C), (Keys.Control Or Keys.A)
                    e.IsInputKey = True
                Case (Keys.Control Or Keys.B)
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Ctrl+A selects all. Ctrl+F asks for a search text and then searches the same way as F3. F3
    ''' finds the next match after the current selection.
    ''' </summary>
    Private Sub _XMPTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _XMPTextBox.KeyDown
        With CType(sender, TextBox)
            Select Case e.KeyData
                Case (Keys.Control Or Keys.A)
                    .SelectAll()
                    e.SuppressKeyPress = True
                Case (Keys.Control Or Keys.F)
                    e.SuppressKeyPress = True
                    Dim tmpPos As Point = .PointToScreen(.Location)
                    If _txtResultSearchText Is Nothing Then _txtResultSearchText = ""
                    ' A cancelled input box returns an empty string, which clears the remembered
                    ' text and stops the search below.
                    _txtResultSearchText = InputBox(_Resources(ResourceIndex.InputEnterSearch), _
                        _Resources(ResourceIndex.InputSearchTitle), _txtResultSearchText, tmpPos.X, tmpPos.Y)
                    GoTo Search
                Case Keys.F3
Search:
                    e.SuppressKeyPress = True
                    If String.IsNullOrEmpty(_txtResultSearchText) Then Exit Sub
                    ' The search starts after the current selection, so repeated F3 presses step
                    ' through the matches, and a start at or past the end wraps to 0. A second
                    ' search from the beginning is tried only when the first one did not start at
                    ' 0. Example: text "abcab", search "ab", selection 0 to 2 gives a start of 2
                    ' and a match at 3. The next F3 starts at 5, wraps, and finds 0.
                    Dim tmpStart As Integer = .SelectionStart + .SelectionLength, tmpS As Boolean = False
                    If tmpStart > 0 Then tmpS = True
                    If tmpStart >= .TextLength Then tmpStart = 0
                    tmpStart = .Text.IndexOf(_txtResultSearchText, tmpStart, StringComparison.CurrentCultureIgnoreCase)
                    If tmpS AndAlso tmpStart = -1 Then
                        'Not found behind the cursor, search again from the beginning
                        tmpStart = .Text.IndexOf(_txtResultSearchText, StringComparison.CurrentCultureIgnoreCase)
                    End If
                    If tmpStart > -1 Then
                        'Found it
                        .SelectionStart = tmpStart
                        .SelectionLength = _txtResultSearchText.Length
                        .ScrollToCaret()
                    Else
                        RenraRia.MessageBox.Message.Show(_TabPage, _Resources(ResourceIndex.MessageSearchTextNotFound) & Environment.NewLine & _txtResultSearchText, _
                            _Resources(ResourceIndex.InputSearchTitle), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok)
                    End If
            End Select
        End With
    End Sub
#End Region

#Region " Comboboxes "
    ''' <summary>
    ''' Index 0, or no selection, gives the classic layout and index 1 the modern one. The text box
    ''' is then rendered again in that layout.
    ''' </summary>
    Private Sub _XMPStyle_SelectionChangeCommitted(sender As Object, e As System.EventArgs) Handles _XMPStyle.SelectionChangeCommitted
        Select Case _XMPStyle.SelectedIndex
            Case 0, -1
                ConvertData.ExportLayout = XMP.ConvertData.Layout.Classic
            Case 1
                ConvertData.ExportLayout = XMP.ConvertData.Layout.Modern
        End Select
        If _XMP IsNot Nothing Then
            _XMPTextBox.Text = _ClearTextXMP(_XMP.BuildXMP)
        End If
    End Sub

    ''' <summary>
    ''' The combo index is cast directly to Optimize, so the item order must match the enum values.
    ''' Clearing the selection resets to Default and skips the re-render. The preview always passes
    ''' Optimize.Default to BuildXMP.
    ''' </summary>
    Private Sub _XMPOptimize_SelectionChangeCommitted(sender As Object, e As System.EventArgs) Handles _XMPOptimize.SelectionChangeCommitted
        Select Case _XMPOptimize.SelectedIndex
            Case -1
                XMP.Control.Optimize = Optimize.Default
                Exit Sub
            Case Else
                XMP.Control.Optimize = CType(_XMPOptimize.SelectedIndex, Optimize)
        End Select
        If _XMP Is Nothing Then Exit Sub
        _XMPTextBox.Text = _ClearTextXMP(_XMP.BuildXMP(Optimize.Default))
    End Sub
#End Region

#Region " XMP Change "
    ''' <summary>
    ''' Any document change marks the view dirty. The imports suspend these events while they run.
    ''' </summary>
    Private Sub XMP_Changed() Handles _XMP.Changed
        Me.Dirty = True
    End Sub

    ''' <summary>
    ''' Each import switch writes its ConvertData flag, recomputes _ImportDirty from all three flags
    ''' and, if any flag is on, makes sure an empty document exists for Save to fill. Turning a
    ''' switch off never removes the document.
    ''' </summary>
    Public Property ImportExif() As Boolean
        Get
            Return ConvertData.ImportExif
        End Get
        Set(ByVal value As Boolean)
            ConvertData.ImportExif = value
            _ImportDirty = ConvertData.ImportExif Or ConvertData.ImportIPTC Or ConvertData.ImportAddress
            Select Case _ImportDirty
                Case True
                    If _XMP Is Nothing Then
                        _XMP = New XMP.Document
                        _XMP.hasXMPHeader = True
                        _XMP.TreeView = _XMPTreeView
                        _XMPGrid.XMPData = _XMP
                        _btnXMPDelete.Enabled = True
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as ImportExif, for the IPTC flag.
    ''' </summary>
    Public Property ImportIPTC() As Boolean
        Get
            Return ConvertData.ImportIPTC
        End Get
        Set(ByVal value As Boolean)
            ConvertData.ImportIPTC = value
            _ImportDirty = ConvertData.ImportExif Or ConvertData.ImportIPTC Or ConvertData.ImportAddress
            Select Case _ImportDirty
                Case True
                    If _XMP Is Nothing Then
                        _XMP = New XMP.Document
                        _XMP.hasXMPHeader = True
                        _XMP.TreeView = _XMPTreeView
                        _XMPGrid.XMPData = _XMP
                        _btnXMPDelete.Enabled = True
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as ImportExif, for the address flag.
    ''' </summary>
    Public Property ImportAddress() As Boolean
        Get
            Return ConvertData.ImportAddress
        End Get
        Set(ByVal value As Boolean)
            ConvertData.ImportAddress = value
            _ImportDirty = ConvertData.ImportExif Or ConvertData.ImportIPTC Or ConvertData.ImportAddress
            Select Case _ImportDirty
                Case True
                    If _XMP Is Nothing Then
                        _XMP = New XMP.Document
                        _XMP.hasXMPHeader = True
                        _XMP.TreeView = _XMPTreeView
                        _XMPGrid.XMPData = _XMP
                        _btnXMPDelete.Enabled = True
                    End If
            End Select
        End Set
    End Property

#End Region

#Region " ToolStrip Button: Import "
    ''' <summary>
    ''' A held Ctrl key marks a click meant for the immediate import in the toolbar handler, so the
    ''' check state is set back to the current switch value. Otherwise the new check state becomes
    ''' the switch. Setting Checked back raises this event once more, and with Ctrl still held it
    ''' assigns the same value, which ends the chain.
    ''' </summary>
    Private Sub _btnImportExif_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _btnExifImport.CheckStateChanged
        If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then
            _btnExifImport.Checked = Me.ImportExif
        Else
            Me.ImportExif = _btnExifImport.Checked
        End If
    End Sub

    ''' <summary>
    ''' Applies the same Ctrl rule to the IPTC switch.
    ''' </summary>
    Private Sub _btnIPTCImport_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _btnIPTCImport.CheckedChanged
        If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then
            _btnIPTCImport.Checked = Me.ImportIPTC
        Else
            Me.ImportIPTC = _btnIPTCImport.Checked
        End If
    End Sub

    ''' <summary>
    ''' Applies the same Ctrl rule to the address switch.
    ''' </summary>
    Private Sub _btnAddressImport_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _btnAddressImport.CheckedChanged
        If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 Then
            _btnAddressImport.Checked = Me.ImportAddress
        Else
            Me.ImportAddress = _btnAddressImport.Checked
        End If
    End Sub

#End Region

End Class
