' Provides a user control that combines a favorites tree, built from an INI file, with an entries
' list and an edit control, and carries its own English and German texts. The texts are an array
' ordered by ResourceIndex. LoadResources and SetCurrentCultureName first try a language section
' obtained through the central LocalizationBase and fall back to GetLocalResources; the
' ILocalizationResource members let the central localization read or replace the array held in
' _Resources together with _CurrentCultureName. Setting FavoriteINI rebuilds the tree, with one
' category per INI section and numeric key names giving nesting depth. Items and SetItems reload
' the list, and DisposeIntern saves changed favorites before dropping the references.
Option Explicit On

Imports System.ComponentModel
Imports System.Globalization
Imports RenraRia.Dialog.Routinen.ArrayBasics
Imports RenraRia.Dialog.Routinen.FileBasics
Imports RenraRia.Dialog.Routinen.DragDropBasics
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.Dialog.Routinen.DatenannahmeFeste
Imports RenraRia.Localization
Imports WPLanguageID = RenraRia.Localization.LanguageID




    Partial Public Class VelmeLixWithCategorizedFavorites
        Inherits UserControl
        Implements ILocalizationResource

#Region " Resourcen"

        '*** Resourcen-Klasse

        '*** Aktuell geladene Sprach-Ressource

        '*** Aktuell geladene Sprach-Kultur

        '*** Zentrale Sprach-Ressourcen

#End Region

#Region " Steuerelemente"


#End Region

#Region " Variablen"

        '*** Drag&Drop

        '*** Flag für Replace Action

        '*** Verwaltung der Favoriten

        '*** Kontextmenü mit Eingabebefehlen

        '*** AutoComplete-Objekte

#End Region

#Region " Sprach-Ressourcen"

        '*** Laden aller statischen Ressourcen einer Sprache
        Public Shared Function GetLocalResources(ByVal Culture As String, ByRef _CurrentCultureName As String) As String()

            '*** Kultur-Namen vereinheitlichen
            Select Case Strings.Left(Culture, 2)
                '*** Englische Sprachen
                Case LanguageID.Englisch
                    ' Only the first two letters of the culture are compared, so every culture
                    ' sharing the LanguageID.Englisch prefix gets these texts and the single
                    ' normalized name WPCultureInfo.English through the ByRef argument.
                    _CurrentCultureName = WPCultureInfo.English
                    ' The order of these strings must follow the ResourceIndex enum, because
                    ' callers index this array with ResourceIndex values and pair it with the enum
                    ' names; the trailing empty string keeps the last slot filled.
                    Return {"Favorites",
                        "Discard all changes on the favorites",
                        "Enter information which should be inserted into the script at the text field.",
                        "Entries (Click right mouse button for further actions)",
                        "Remove",
                        "Remove empty entries",
                        "Sort Favorites A-Z",
                        "Click left mouse button and select a name to drag it",
                        "If you enable the 'replace' setting, the selected entry will replace the complete line on 'double mouse click' or 'drop operations'.",
                        "Complete line by dragging a name from the entries above and placing it here",
                        "Replace",
                        "Empty favorites list based on INI file" & FILTER_INI,
                        "Favorites besides Settings",
                        "Empty the text box",
                        "Error on open INI file: ",
                        "Confirmation required",
                        "Remove empty entries from all favorites?",
                        "Category level is deeper then out of sync with item data",
                        "Sort all favorites A-Z?",
                        ""}

                ' Every culture that is not English, a French one for example, lands here and gets
                ' the German texts, so this method never returns Nothing.
                Case Else
                    '*** Deutsche Sprache
                    _CurrentCultureName = WPCultureInfo.German
                    ' This array must keep the same length and order as the English one, since
                    ' both are addressed by the same ResourceIndex positions.
                    Return {"Favoriten",
                        "Alle Änderungen an den Favoriten rückgängig machen",
                        "Einzufügende Information per Drag&Drop in den Text ziehen und an der gewünschten Position ablegen.",
                        "Einträge (Rechte Maustaste aufzeichnen für weitere Aktionen)",
                        "Entfernen",
                        "Leere Einträge entfernen",
                        "Favoriten alphabetisch sortieren",
                        "Zum Verschieben mit linker Maustaste einen Eintrag anklicken und festhalten",
                        "Sind die Ersetzen-Funktionen aktiv und wird statt 'einfügen' hier 'ersetzen' eingestellt (oder per Doppelklick ein Eintrag angesteuert), ersetzt der Eintrag die gesamte Zeile.",
                        "Zeile komplett durch Zuweisung ersetzen und dafür eine Information hierhin ziehen",
                        "Ersetzen",
                        "Favoritenliste aufgrund der INI-Datei" & FILTER_INI & " löschen",
                        "Favoriten-Einstellungen",
                        "Textfeld leeren",
                        "Fehler beim Öffnen der INI-Datei: ",
                        "Bestätigung erforderlich",
                        "Leere Listeneinträge aus allen Favoriten entfernen?",
                        "Die Kategorien-Ebene ist tiefer als die Einträge",
                        "Alle Hauptfavoriten von A bis Z sortieren?",
                        ""}
            End Select
        End Function

        ''' <summary>
        ''' Also stores the central language resource in _LocalizationBase, which
        ''' SetCurrentCultureName relies on later, so this should run before any language switch.
        ''' </summary>
        Private Shared Function LoadResources() As String()
            '*** Definitionen der lokalen Resourcen in die zentrale Klasse laden
            _LocalizationBase = LocalizationBase.LanguageResource

            '*** Ressource aus INI-Datei laden
            Dim CultureName As String = My.Application.Culture.Name
            ' Stays Nothing when no central resource exists, which leads to the static fallback at
            ' the end.
            Dim IniSection As INI.Section
            ' Without a central language resource there is no INI file to read, so the static
            ' texts below are used.
            If _LocalizationBase IsNot Nothing Then
                '*** Den Namen der Kultur in der INI-Datei auflösen
                IniSection = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)

                '*** Wenn die daraus resultierende INI-Section gelesen werden konnte und Daten enthält ... 
                If IniSection IsNot Nothing Then
                    '*** ... die Einträge auflösen und mögliche lokal definierte Texte verwenden. 
                    _CurrentCultureName = CultureName
                    ' The local texts act as defaults for names the section lacks. Passing Nothing
                    ' for the ByRef culture name means the full culture name set just above is
                    ' kept, rather than the normalized two-language name.
                    Return LanguageResourceBase.LoadLocalizationFromSection(IniSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
                End If
            End If

            '*** Im Fehlerfall oder bei Nicht-Existenz der Ini-Datei die Statischen Ressourcen verwenden. 
            Return GetLocalResources(CultureName, _CurrentCultureName)
        End Function


        '*** Return a string array with all resource names from ResourceIndex.
        Public Shared Function ResourceNames() As String()
            ' Gives the resource names in enum order, which matches the positions of the arrays
            ' returned by GetLocalResources.
            Return [Enum].GetNames(GetType(ResourceIndex))
        End Function

#Region " Implementation of ILocalizationResource"
        '*** Consumer methods. 

        '*** Get the Resource class name
        Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
            ' The central localization uses this name to find this control's section in the
            ' language INI file.
            Return _ResourceClassName
        End Function

        '*** Get the local "hard coded" culture name(s) (sorted by priority "best is first entry", don't return Nothing)
        Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
            ' English is listed first, so it is the preferred built-in culture.
            Return {WPCultureInfo.English,
                    WPCultureInfo.German}
        End Function

        '*** Ask for the culture name of the current internal resources.
        Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
            ' Before any culture has been set, the name is derived from the application culture: a
            ' prefix equal to LanguageID.Deutsch gives German, and anything else gives English.
            Return If(_CurrentCultureName, If(My.Application.Culture.Name.StartsWith(LanguageID.Deutsch),
                                              WPCultureInfo.German,
                                              WPCultureInfo.English))
        End Function

        '*** Get the CultureInfo data (names of Resources and values) of current (if CultureName is empty) or given (don't return Nothing).
        Private Function GetCultureData(CultureName As String, ByRef [Resource] As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
            ' Names and values line up by position because both follow ResourceIndex order.
            Resource = [Enum].GetNames(GetType(ResourceIndex))
            ' If no resources have been loaded into the instance yet, the built-in texts of the
            ' current culture are reported instead.
            If _Resources Is Nothing Then
                Values = GetLocalResources(GetCurrentCultureName(), Nothing)
            Else
                ' The caller receives a separate array, so changes to Values do not alter
                ' _Resources.
                Values = CType(_Resources.Clone, String())
            End If

            ' Both branches always fill Values, so success is always reported.
            Return True
        End Function

        '*** Set the CultureInfo data (names of Resources and values) to given Culture, return False if failed.
        Private Function SetCultureData(CultureName As String, Resource As String(), Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
            '*** Save actual language settings
            Dim ResNames As String() = [Enum].GetNames(GetType(ResourceIndex))
            ' Receives the parsed enum value, which then serves directly as the array position.
            Dim Res As ResourceIndex
            ' Starting from the built-in texts means every resource the caller does not supply
            ' keeps its local default.
            Dim Dest() As String = GetLocalResources(CultureName, Nothing)

            '*** Import resource into storage
            For i As Integer = 0 To Resource.GetUpperBound(0)
                ' Names that are not ResourceIndex members are skipped rather than causing a
                ' failure.
                If [Enum].TryParse(Resource(i), Res) Then
                    ' The value at position i in Values belongs to the name at position i in
                    ' Resource.
                    Dest(Res) = Values(i)
                End If
            Next

            '*** Finish Import
            _CurrentCultureName = CultureName
            ' Replaces the whole stored array at once, so the control never holds a partly
            ' imported set.
            _Resources = Dest
            ' Returns True in every case that completes the loop.
            Return True
        End Function

        '*** Set the current internal resource to the given specific or derive language (which is parsed by an consumer special routine) if Culture is Nothing.
        Private Sub SetCurrentCultureName(CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
            '*** Get and spread the language data from ini to internal resource
            If _LocalizationBase IsNot Nothing Then
                '*** Den Namen der Kultur in der INI-Datei auflösen
                Dim LangData As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())

                '*** Wenn die daraus resultierende INI-Section gelesen werden konnte und Daten enthält ... 
                If LangData IsNot Nothing Then
                    '*** ... die Einträge zuweisen und mögliche lokal definierte Texte verwenden. 
                    _Resources = LanguageResourceBase.LoadLocalizationFromSection(LangData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
                    ' The culture name is only taken over when merging produced an array, so a
                    ' failed merge does not leave a culture name that has no matching texts.
                    If _Resources IsNot Nothing Then
                        _CurrentCultureName = CultureName
                        ' Returning here skips the static fallback below.
                        Return
                    End If
                End If
            End If

            '*** In any other failure case use the local 'hard coded' resources
            _Resources = GetLocalResources(CultureName, _CurrentCultureName)
        End Sub

#End Region

#End Region

#Region " Aufräumen"

        '*** Geänderte Favoriten speichern und Verweise freigeben
        Public Sub DisposeIntern(ByVal Disposing As Boolean)
            ' Work is done only while the control is still alive, during explicit disposal, and
            ' when favorites are loaded and changed; otherwise the references stay as they are.
            If Not Me.IsDisposed AndAlso Disposing AndAlso _INIFavorite IsNot Nothing AndAlso _INIFavorite.IsChanged Then
                ' Drops the drag text box reference before the favorites are written.
                Me._DragTextBox = Nothing
                ' Saving must come before the reference is cleared, because afterwards the INI
                ' object can no longer be reached from here.
                _INIFavorite.Save(False)
                ' Clearing the reference also makes a repeated call fail the Nothing check above
                ' and do nothing.
                _INIFavorite = Nothing
                _EditMenu = Nothing
            End If
        End Sub

#End Region

#Region " Eigenschaften"

        ''' <summary>
        ''' Hidden from the designer's property grid because the value only reflects runtime state
        ''' of the list.
        ''' </summary>
        <Browsable(False)>
        Public Property Dirty As Boolean
            Get
                ' The flag is held by the Entries list; this property only forwards it.
                Return Entries.Dirty
            End Get
            Set(value As Boolean)
                Entries.Dirty = value
                ' Only clearing the flag resets highlighting; setting it to True leaves bold items
                ' as they are.
                If Not value Then
                    '*** Hervorhebung aller Einträge zurücksetzen
                    For Each ListItem As Object In Entries.Items
                        ' Items of other types carry no Bold state and are skipped.
                        If TypeOf ListItem Is ExtendedListItem Then
                            CType(ListItem, ExtendedListItem).Bold = False
                        End If
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' With a default of Nothing, the designer writes this property only when an object has
        ''' been assigned.
        ''' </summary>
        <DefaultValue(GetType(AutoComplete), "Nothing")>
        <Category("Data")>
        <Description("AutoComplete-Objekt: Ergänzen von Kürzeln zu vollständigem Text")>
        Public Property AutoComplete As AutoComplete
            Get
                ' Just returns the stored field; nothing is created on demand.
                Return _AutoComplete
            End Get
            Set(value As AutoComplete)
                _AutoComplete = value
            End Set
        End Property

        ''' <summary>
        ''' A second, independent AutoComplete object kept alongside the one above.
        ''' </summary>
        <Description("AutoComplete-Objekt: Ergänzen von Exif-Kürzeln zu vollständigem Text")>
        <Category("Data")>
        <DefaultValue(GetType(AutoComplete), "Nothing")>
        Public Property AutoCompleteExif As AutoComplete
            Get
                Return _AutoCompleteExif
            End Get
            Set(value As AutoComplete)
                _AutoCompleteExif = value
            End Set
        End Property

        ''' <summary>
        ''' The designer default is False, matching the uninitialized field.
        ''' </summary>
        <Category("Data")>
        <Description("AutoComplete ein-/ausschalten")>
        <DefaultValue(GetType(Boolean), "False")>
        Public Property ReplaceAction As Boolean
            Get
                ' Returns the field only; the setter below has no side effects on the lists.
                Return _ReplaceAction
            End Get
            Set(value As Boolean)
                _ReplaceAction = value
            End Set
        End Property

        ''' <summary>
        ''' The designer default of True describes the list's sorting state, which is kept by
        ''' Entries itself.
        ''' </summary>
        <Category("Data")>
        <Description("Einträge automatisch sortieren")>
        <DefaultValue(GetType(Boolean), "True")>
        Public Property Sorted As Boolean
            Get
                ' Reads the sorting state directly from the Entries list.
                Return Entries.Sorted
            End Get
            Set(value As Boolean)
                ' Changing the value changes the sorting behavior of the Entries list itself.
                Entries.Sorted = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning a file rebuilds the whole favorites tree; assigning Nothing leaves only the
        ''' empty root category.
        ''' </summary>
        <Category("Data")>
        <DefaultValue(GetType(INI.FileBase), "Nothing")>
        <Description("Favoriten-Speicherort")>
        Public Property FavoriteINI As INI.FileBase
            Get
                Return _INIFavorite
            End Get
            Set(value As INI.FileBase)
                ' The field is set before the tree is rebuilt, so FavoriteINI returns the new file
                ' even if loading stops early.
                _INIFavorite = value
                ' The Finally block ensures EndUpdate also runs on the early Return and on
                ' exceptions, so the tree never stays frozen.
                Try
                    Favorites.BeginUpdate()
                    Favorites.Nodes.Clear()
                    ' The empty category is always added first, so it holds position 0 in the tree
                    ' whether or not a file is assigned.
                    Favorites.Nodes.Add(New WPTreeNodeCategory(""))
                    ' With no file there is nothing more to load; Finally still ends the update.
                    If _INIFavorite Is Nothing Then Return

                    '*** Favoriten aus der INI-Datei in den Baum übernehmen
                    _INIFavorite.INIType = INI.Typ.FixFoto
                    ' The section list is requested as an array of INI.Section objects so it can
                    ' be walked by index.
                    Dim IniSections As INI.Section() = CType(_INIFavorite.Sections(VariantType.Array Or VariantType.Object), INI.Section())
                    Dim IniSection As INI.Section
                    Dim IniKeys As INI.Key()
                    ' TryParse overwrites this for every key, so the starting value of 1 has no
                    ' effect on the levels used.
                    Dim Level As Integer
                    Dim Node As WPTreeNodeFavorit
                    Dim ParentNode As TreeNode
                    Dim Category As WPTreeNodeCategory
                    ' Starts at index 1, so the first element of the returned array does not
                    ' become a category.
                    For i As Integer = 1 To IniSections.GetUpperBound(0)
                        IniSection = IniSections(i)
                        ' Each category keeps its section so the tree node can be traced back to
                        ' its place in the INI file.
                        Category = New WPTreeNodeCategory(IniSection.Name) With {.INISection = IniSection}
                        IniKeys = IniSection.Keys()
                        ' Each section starts nesting again from its own category, which has Level
                        ' 0 because it has no parent yet.
                        ParentNode = Category
                        Level = 1
                        For Each IniKey As INI.Key In IniKeys
                            ' Blank keys and lines holding only a comment produce no node.
                            If IniKey.IsEmpty() OrElse IniKey.IsCommentOnly() Then Continue For

                            ' A key with an empty comment uses its value as the tooltip instead.
                            Node = New WPTreeNodeFavorit With {
                                .Name = IniKey.Value,
                                .Text = IniKey.Value,
                                .ToolTipText = CStr(IIf(IniKey.Comment.Length = 0, IniKey.Value, IniKey.Comment)),
                                .DisplayType = WPCheckTreeView.eDisplayType.CheckBox,
                                .INIKey = IniKey}

                            '*** Der Schlüsselname gibt die Ebene des Eintrags an
                            If Integer.TryParse(IniKey.Name, Level) Then
                                ' A key exactly one level below the current parent needs no move.
                                ' Example: with ParentNode being the category (Level 0), key "1"
                                ' is added directly under the category.
                                If Level = ParentNode.Level + 1 Then
                                    '*** Unterhalb des aktuellen Knotens einfügen
                                ElseIf Level = ParentNode.Level Then
                                    ' One level is climbed so the new node becomes a sibling of
                                    ' the current parent. At the category itself Parent is
                                    ' Nothing, so a key of "0" also lands under the category.
                                    If TypeOf ParentNode.Parent Is TreeNode Then
                                        ParentNode = ParentNode.Parent
                                    Else
                                        ParentNode = Category
                                    End If
                                ElseIf Level > ParentNode.Level Then
                                    ParentNode = ParentNode.LastNode
                                    ' An empty category has no last node, so a too deep first key
                                    ' such as "3" falls back to the category.
                                    If ParentNode Is Nothing Then ParentNode = Category
                                Else
                                    ' Climbs until the parent sits one level above the key.
                                    ' Example: from a parent at Level 2, key "1" climbs twice to
                                    ' the category at Level 0 and stops there.
                                    Do While ParentNode.Level + 1 <> Level
                                        If TypeOf ParentNode.Parent Is TreeNode Then
                                            ParentNode = ParentNode.Parent
                                        Else
                                            ' Reaching the category stops the climb, so a key of
                                            ' zero or a negative key ends up under the category
                                            ' instead of looping forever.
                                            ParentNode = Category
                                            Exit Do
                                        End If
                                    Loop
                                End If
                                ' ParentNode keeps its value after this, and the next key's level
                                ' is measured from it.
                                ParentNode.Nodes.Add(Node)
                            Else
                                ' A key name that is not a number always goes directly under the
                                ' category and leaves ParentNode unchanged.
                                Category.Nodes.Add(Node)
                            End If
                        Next
                        ' The category enters the tree only after all its nodes were built, while
                        ' updating is still suspended.
                        Favorites.Nodes.Add(Category)
                    Next
                Finally
                    ' Paired with BeginUpdate above, so the tree repaints once after all
                    ' categories are added.
                    Favorites.EndUpdate()
                End Try
            End Set
        End Property

        <Category("Data")>
        <Description("Einträge setzen/lesen")>
        <DefaultValue(GetType(String()), "")>
        Public Property Items As String()
            Get
                ' Reads the list contents back as strings through the list's StringData.
                Return Entries.StringData
            End Get
            Set(value As String())
                ' Layout and painting are suspended during the reload and resumed in Finally, even
                ' if setting the data fails.
                With Entries
                    Try
                        .SuspendLayout()
                        .BeginUpdate()
                        .Items.Clear()
                        ' Both the item collection and the list itself are cleared before new data
                        ' arrives, and the edit control is emptied too.
                        Entries.Clear()
                        Me.Edit.Clear()
                        Entries.StringData = value
                        ' Called only after the new strings are in place, so it works on the
                        ' freshly loaded entries.
                        MarkAllFavorites(True)
                    Finally
                        .EndUpdate()
                        .ResumeLayout()
                    End Try
                End With
            End Set
        End Property

        '*** Einträge als Listenelemente setzen
        Public Sub SetItems(ByVal ListItems As WPListItem())
            ' Follows the same steps as the Items setter, but takes prepared list items through
            ' Data instead of plain strings.
            With Entries
                Try
                    .SuspendLayout()
                    .BeginUpdate()
                    .Items.Clear()
                    Entries.Clear()
                    Me.Edit.Clear()
                    ' The new items replace the list contents only after everything was cleared
                    ' above.
                    Entries.Data = ListItems
                    ' Runs after the new items are loaded, in the same order as the Items setter.
                    MarkAllFavorites(True)
                Finally
                    .EndUpdate()
                    .ResumeLayout()
                End Try
            End With
        End Sub

#End Region

    End Class
