' Builds an edit context menu for TextBox and ComboBox controls, with undo, clipboard, selection
' and word wrap entries, and supplies its captions through the ILocalizationResource interface.
' The captions live in one shared string array whose slots follow the ResourceIndex order. That
' array is filled when the type is first used, either from an INI section of the language resource
' base or from built-in German or English strings. The constructor names each menu item, and those
' names are the keys the Opening and ItemClicked handlers use to find and dispatch items. Opening
' enables or hides items according to the source control's state. ItemClicked calls TextBox
' methods directly, with a length check guarding some actions, and drives a ComboBox by sending
' keystrokes.
Imports RenraRia.Localization

Namespace RenraRia.ContextMenu
''' <summary>
''' Each instance wraps one ContextMenuStrip, but the localized strings and the current culture name
''' are shared by all instances.
''' </summary>
Public Class EditContextMenu
    Implements Localization.ILocalizationResource

    ''' <summary>
    ''' Each member's value is the slot of its string in the resource arrays, and its name is the
    ''' key used for the INI section and accepted by SetCultureData; adding or reordering members
    ''' means changing every 13-entry array in GetLocalResources to match.
    ''' </summary>
    Enum ResourceIndex
        UnDo = 0
        Cut
        Copy
        Paste
        Delete
        SelectAll
        DeSelect
        WordWrap
        TextlengthToLarge
        BadEffects
        AskContinue
        TurnOffTextWrapping
        TurnOnTextWrapping
    End Enum

    ' Menu object
    Private WithEvents mv_Menu As ContextMenuStrip

    ' Initialize this new instance of the CMenu class
    Sub New(Optional Menu As ContextMenuStrip = Nothing)
        ' Get a reference to the ContextMenuStrip object
        If Menu Is Nothing Then Menu = New ContextMenuStrip

        ' A caller-supplied strip keeps any items it already has, and the edit entries are
        ' appended after them.
        mv_Menu = Menu

        ' Create local Resources Menu
        With mv_Menu.Items
            ' Captions are read from the shared array once, here; a later culture change replaces
            ' the array but does not retitle these items, except the word wrap item, whose text
            ' Opening rewrites each time. The Name values are the keys both handlers look up.
            .Add(New ToolStripMenuItem(_Resources(ResourceIndex.UnDo)) With {.Name = "UnDo"})
            .Add(New ToolStripSeparator)
            .Add(New ToolStripMenuItem(_Resources(ResourceIndex.Cut)) With {.Name = "Cut", .Image = Global.RenraRia.Resources.Resources.ResImage.Cut()})
            .Add(New ToolStripMenuItem(_Resources(ResourceIndex.Copy)) With {.Name = "Copy", .Image = Global.RenraRia.Resources.Resources.ResImage.Copy()})
            .Add(New ToolStripMenuItem(_Resources(ResourceIndex.Paste)) With {.Name = "Paste", .Image = Global.RenraRia.Resources.Resources.ResImage.Paste()})
            .Add(New ToolStripMenuItem(_Resources(ResourceIndex.Delete)) With {.Name = "Delete", .Image = Global.RenraRia.Resources.Resources.ResImage.Delete()})
            .Add(New ToolStripSeparator)
            .Add(New ToolStripMenuItem(_Resources(ResourceIndex.SelectAll)) With {.Name = "SelectAll"})
            .Add(New ToolStripMenuItem(_Resources(ResourceIndex.DeSelect)) With {.Name = "DeSelect"})
            ' This separator must stay directly before the WordWrap item, because Opening shows or
            ' hides the item at WordWrap's index minus one together with it.
            .Add(New ToolStripSeparator)
            .Add(New ToolStripMenuItem(_Resources(ResourceIndex.WordWrap)) With {.Name = "WordWrap"})
        End With
    End Sub

#Region "Localization"

    ''' <summary>
    ''' Set by LoadResources; while it is Nothing, no INI lookup is tried and only the built-in
    ''' strings are used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    ''' <summary>
    ''' Stays Nothing until an INI section is loaded or SetCultureData runs; GetCurrentCultureName
    ''' substitutes a value while it is Nothing.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    ' Class Name used for the resource data
    Private Shared ReadOnly _ResourceClassName As String = New String(ChrW(&H46) & ChrW(&H6F) & ChrW(&H72) & ChrW(&H2E) & ChrW(&H45) &
                                                                      ChrW(&H64) & ChrW(&H69) & ChrW(&H74) & ChrW(&H43) &
                                                                      ChrW(&H6F) & ChrW(&H6E) & ChrW(&H74) & ChrW(&H65) &
                                                                      ChrW(&H78) & ChrW(&H74) & ChrW(&H4D) & ChrW(&H65) &
                                                                      ChrW(&H6E) & ChrW(&H75))

    ''' <summary>
    ''' Shared fields initialize in declaration order, so this call runs after _ResourceClassName
    ''' has its value; moving this line above that field would make LoadResources query with Nothing
    ''' as the class name.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

    ''' <summary>
    ''' Prefers INI data for the application culture, passing the key names and that culture's
    ''' built-in strings along with the section. It records the culture name only when a section was
    ''' found.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        ' Get a reference to the LanguageResourceBase object
        _LocalizationBase = LocalizationBase.LanguageResource
        If _LocalizationBase IsNot Nothing Then

            ' Get data from the ini file
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(My.Application.Culture.Name, _ResourceClassName)

            If section IsNot Nothing Then
                ' Track current culture name
                _CurrentCultureName = My.Application.Culture.Name

                ' Load resource data from section object
                Return LanguageResourceBase.LoadLocalizationFromSection(section, System.Enum.GetNames(GetType(ResourceIndex)), EditContextMenu.GetLocalResources(_CurrentCultureName, Nothing))
            End If
        End If

        ' Get built-in default resource data 
        Return EditContextMenu.GetLocalResources(My.Application.Culture.Name, Nothing)
    End Function

    ' Get localized resource data
    Public Shared Function GetLocalResources(cul As String, ByRef culname As String) As String()
        ' Only the two-letter prefix is compared, so "de-DE" and "de-AT" both give German, and any
        ' other name, including an empty one, gives English. Each call builds a new array, so
        ' callers may change the result freely.
        Select Case Strings.Left(cul, 2)
            Case "de"
                Dim deData(12) As String
                deData(0) = "Rückgängig"
                deData(1) = "Ausschneiden"
                deData(2) = "Kopieren"
                deData(3) = "Einfügen"
                deData(4) = "Löschen"
                deData(5) = "Alles markieren"
                deData(6) = "Nichts markieren"
                deData(7) = "Textumbruch"
                deData(8) = "Die maximal erlaubte Textlänge wurde erreicht. Der eingegebene Text ist zu groß!"
                deData(9) = "Die weitere Verarbeitung des Textes könnte zu schlechten Effekten führen!"
                deData(10) = "Sind Sie sicher, dass Sie die Bearbeitung schließen möchten?"
                deData(11) = "Textumbruch auschalten"
                deData(12) = "Textumbruch einschalten"

                ' culname reports the language name to the caller; every caller in this class
                ' passes Nothing and ignores it.
                culname = "Deutsch"
                Return deData

            Case Else

                Dim enData(12) As String
                enData(0) = "Undo"
                enData(1) = "Cut"
                enData(2) = "Copy"
                enData(3) = "Paste"
                enData(4) = "Delete"
                enData(5) = "Select All"
                enData(6) = "Deselect All"
                enData(7) = "Word wrap"
                enData(8) = "The maximum allowed number of characters in the edit have been reached! The entered text is too big."
                enData(9) = "Thus nothing saved and be restored to the previous state."
                enData(10) = "Are You sure to continue?"
                enData(11) = "Disable word wrap"
                enData(12) = "Enable word wrap"

                culname = "English"
                Return enData
        End Select
    End Function

    ' Returns an array of the resource names in the entryassembly set
    Public Shared Function ResourceNames() As String()
        ' The names come back in declaration order, which matches the array slots.
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    ' Returns the current culture name set
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' While no culture has been recorded, it answers with the application culture name, or
        ' with a fixed name when that culture name starts with a particular prefix.
        If _CurrentCultureName Is Nothing Then
            Dim useen As Boolean = My.Application.Culture.Name.StartsWith(New String(ChrW(&H65) & ChrW(&H6E) & ChrW(&H2D)))
            Return If(useen, New String(ChrW(&H65) & ChrW(&H6E) & ChrW(&H2D) &
                  ChrW(&H55) & ChrW(&H53)), New String(My.Application.Culture.Name))
        End If

        Return _CurrentCultureName
    End Function

    ' Returns an array of the support culture names in this resource
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"", ""}
    End Function

    ' Returns the Class Name used for the resource data
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ' Returns all resource data for the specific culture name
    Private Function GetCultureData(cultureName As String, ByRef Keys As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        ' cultureName is not used; the values always reflect whatever strings are currently
        ' loaded.
        Keys = System.Enum.GetNames(GetType(ResourceIndex))

        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' A copy is handed out so the caller cannot change the shared array the menu reads
            ' from.
            Values = CType(_Resources.Clone, String())
        End If

        Return True
    End Function

    ' Set the resource values for the specified culture name at runtime
    Private Function SetCultureData(cultureName As String, Keys As String(), Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        ' Must be a valid culture name
        Dim keyArr As String() = System.Enum.GetNames(GetType(ResourceIndex))
        ' Starts from the built-in strings for the given culture, so any key that is not supplied
        ' keeps its default text.
        Dim res As String() = GetLocalResources(cultureName, Nothing)

        Dim k As ResourceIndex
        For i = 0 To Keys.GetUpperBound(0)
            ' Keys that are not a ResourceIndex name are skipped, and the match is case-sensitive.
            ' For Keys {"Cut","Foo"} and Values {"Schneiden","x"}, slot 1 becomes "Schneiden" and
            ' "Foo" is ignored.
            If Not System.Enum.TryParse(Keys(i), k) Then Continue For

            res(k) = Values(i)
        Next

        ' The culture name and the strings are replaced together, and the call always reports
        ' success.
        _CurrentCultureName = cultureName

        _Resources = res

        Return True
    End Function

    ' Set the current culture name for this component
    Private Sub SetCurrentCultureName(cultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        ' Must be a valid culture name
        If _LocalizationBase IsNot Nothing Then
            ' The INI section is looked up by the same class name used at startup.
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If section IsNot Nothing Then
                ' Unlike LoadResources, this passes the built-in strings of one fixed culture
                ' rather than those of cultureName.
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(section, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(ChrW(&H65) & ChrW(&H6E) & ChrW(&H2D) & ChrW(&H55) & ChrW(&H53), Nothing))
                ' Track set culture name
                If _Resources IsNot Nothing Then
                    ' The culture is recorded only when the section produced strings.
                    _CurrentCultureName = cultureName
                    Exit Sub
                End If
            End If
        End If

        ' This fallback swaps in the built-in German or English strings for cultureName but keeps
        ' the previous _CurrentCultureName.
        _Resources = GetLocalResources(cultureName, Nothing)

    End Sub

#End Region

    ' Get a reference to the ContextMenuStrip object
    Public ReadOnly Property ContextMenuStrip As ContextMenuStrip
        Get
            ' Callers assign this strip to a control; its SourceControl then tells the handlers
            ' which control opened it.
            Return mv_Menu
        End Get
    End Property

    ' Menu Item Click
    ' Handles the item clicking. Does the actual work.
    Private Sub mv_Menu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) _
        Handles mv_Menu.ItemClicked
        ' Get a reference to the object clicked
        Dim item As ContextMenuStrip = CType(sender, ContextMenuStrip)

        ' Select Case True picks the first Case whose type test holds; controls of any other type
        ' are only logged.
        Select Case True
            Case TypeOf item.SourceControl Is TextBox
                Select Case e.ClickedItem.Name
                    Case "UnDo"
                        ' Undo, Cut, Copy and Paste run only after TextMaxLength allows them,
                        ' which may ask the user when the text is over its limit.
                        If TextMaxLength(CType(item.SourceControl, TextBox)) Then
                            CType(item.SourceControl, TextBox).Undo()
                        End If

                    Case "Cut"
                        If TextMaxLength(CType(item.SourceControl, TextBox)) Then
                            CType(item.SourceControl, TextBox).Cut()

                        End If

                    Case "Copy"
                        If TextMaxLength(CType(item.SourceControl, TextBox)) Then
                            CType(item.SourceControl, TextBox).Copy()
                        End If

                    Case "Paste"
                        If TextMaxLength(CType(item.SourceControl, TextBox)) Then
                            CType(item.SourceControl, TextBox).Paste()
                        End If

                    Case "Delete"
                        item.Close()
                        My.Computer.Keyboard.SendKeys("")

                    Case "SelectAll"
                        ' Selection and word-wrap actions run without the length check.
                        CType(item.SourceControl, TextBox).SelectAll()
                    Case "DeSelect"
                        CType(item.SourceControl, TextBox).DeselectAll()
                    Case "WordWrap"
                        With CType(item.SourceControl, TextBox)
                            ' The caption reflects this toggle the next time the menu opens.
                            .WordWrap = Not .WordWrap
                        End With
                End Select

            Case TypeOf item.SourceControl Is ComboBox
                ' The menu is closed before keystrokes are sent, so that they go to the focused
                ' control rather than to the open strip.
                item.Close()
                Select Case e.ClickedItem.Name
                    Case "UnDo"
                        ' In SendKeys notation ^ stands for Ctrl, so these are the standard edit
                        ' shortcuts.
                        My.Computer.Keyboard.SendKeys("^z")
                    Case "Cut"
                        My.Computer.Keyboard.SendKeys("^x")
                    Case "Copy"
                        My.Computer.Keyboard.SendKeys("^c")
                    Case "Paste"
                        My.Computer.Keyboard.SendKeys("^v")
                    Case "Delete"
                        My.Computer.Keyboard.SendKeys("{DEL}")
                    Case "SelectAll"
                        My.Computer.Keyboard.SendKeys(New String(ChrW(&H5B) & ChrW(&H43) & ChrW(&H54) & ChrW(&H52) & ChrW(&H4C) & ChrW(&H5D) &
                                                                 ChrW(&H2B) & ChrW(&H5B) & ChrW(&H41) & ChrW(&H44) & ChrW(&H4C) & ChrW(&H5D)))
                    Case "DeSelect"
                        My.Computer.Keyboard.SendKeys(New String(ChrW(&H5B) & ChrW(&H43) & ChrW(&H54) & ChrW(&H52) & ChrW(&H4C) & ChrW(&H5D) &
                                                                 ChrW(&H2B) & ChrW(&H5B) & ChrW(&H53) & ChrW(&H48) & ChrW(&H46) & ChrW(&H4C) &
                                                                 ChrW(&H5D) & ChrW(&H2B) & ChrW(&H5B) & ChrW(&H41) & ChrW(&H44) & ChrW(&H4C) & ChrW(&H5D)))
                End Select

            Case Else
                ' Other control types only get an entry in the application log, made of a fixed
                ' prefix, the control's name and its type text.
                AppFunctions.ProtokollAppendText(New String(ChrW(&H4E) & ChrW(&H6F) & ChrW(&H20) &
                                               ChrW(&H54) & ChrW(&H65) & ChrW(&H78) & ChrW(&H74) & ChrW(&H20) & ChrW(&H43) &
                                               ChrW(&H6F) & ChrW(&H6E) & ChrW(&H74) & ChrW(&H72) & ChrW(&H6F) & ChrW(&H6C)) +
                                    item.SourceControl.Name + CStr(ChrW(&H20)) + item.SourceControl.ToString)
        End Select

        item = Nothing
    End Sub

    ''' <summary>
    ''' Returns False only when the text is longer than MaxLength and the user answers No; in every
    ''' other case, including text exactly at the limit, it returns True. With MaxLength 100 and 120
    ''' characters the warning is shown; with 100 characters it is not.
    ''' </summary>
    Private Function TextMaxLength(Conrol As TextBox) As Boolean
        Dim edit = Conrol
        Dim textLength = edit.TextLength
        Dim maxLength = edit.MaxLength

        If textLength > maxLength Then
            ' The three localized warning strings from _Resources are joined into one message, so
            ' the prompt follows the current culture.
            If MessageBox.Message.Show(Conrol, _Resources(ResourceIndex.TextlengthToLarge) & "" &
                                                 _Resources(ResourceIndex.BadEffects) & "" &
                                                 _Resources(ResourceIndex.AskContinue),
                                       Application.ProductName, MessageBox.eIcon.Warning, MessageBox.eButton.YesNo,
                                       MessageBox.eButton.No, ChrW(&H45) & ChrW(&H63) & ChrW(&H69) & ChrW(&H74)) = MessageBox.eButton.No Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs before each display so that enabled and visible states match the control that opened
    ''' the menu, since one strip may serve several controls.
    ''' </summary>
    Private Sub mv_Menu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles mv_Menu.Opening
        Dim index As Integer
        ' Get a reference to the object clicked
        Dim item As ContextMenuStrip = CType(sender, ContextMenuStrip)

        Select Case True
            Case TypeOf item.SourceControl Is TextBox
                With CType(item.SourceControl, TextBox)
                    If .CanUndo Then
                        mv_Menu.Items("UnDo").Enabled = True
                    Else
                        mv_Menu.Items("UnDo").Enabled = False
                    End If

                    ' Paste depends only on whether the clipboard holds text, not on the control.
                    If My.Computer.Clipboard.ContainsText = True Then
                        mv_Menu.Items.Item("Paste").Enabled = True
                    Else
                        mv_Menu.Items("Paste").Enabled = False
                    End If

                    If .SelectedText.Length > 0 Then
                        mv_Menu.Items("Cut").Enabled = True
                        mv_Menu.Items("Copy").Enabled = True
                        mv_Menu.Items("Delete").Enabled = True
                    Else
                        mv_Menu.Items("Cut").Enabled = False
                        mv_Menu.Items("Copy").Enabled = False
                        mv_Menu.Items("Delete").Enabled = False
                    End If

                    ' With empty text both lengths are 0, so Select All is disabled; with 10
                    ' characters of which 4 are selected, it stays enabled.
                    If .SelectionLength = .TextLength Then
                        mv_Menu.Items("SelectAll").Enabled = False
                    Else
                        mv_Menu.Items("SelectAll").Enabled = True
                    End If

                    If .SelectionLength > 0 Then
                        mv_Menu.Items("DeSelect").Enabled = True
                    Else
                        mv_Menu.Items("DeSelect").Enabled = False
                    End If
                End With

                ' Looked up by key, so the position stays correct even if the strip held items
                ' before the constructor added its own.
                index = mv_Menu.Items.IndexOfKey("WordWrap")
                ' MultiLine
                If CType(item.SourceControl, TextBox).Multiline Then
                    ' Index minus one is the separator added just before WordWrap in the
                    ' constructor.
                    mv_Menu.Items.Item(index - 1).Visible = True
                    mv_Menu.Items.Item(index).Visible = True

                    ' WordWrap
                    Select Case CType(item.SourceControl, TextBox).WordWrap
                        Case True
                            ' The caption names what a click will do: turn wrapping off when it is
                            ' on, and on when it is off.
                            mv_Menu.Items(index).Text = _Resources(ResourceIndex.TurnOffTextWrapping)
                        Case False
                            mv_Menu.Items(index).Text = _Resources(ResourceIndex.TurnOnTextWrapping)
                    End Select
                Else
                    ' SingleLine
                    mv_Menu.Items.Item(index - 1).Visible = False
                    mv_Menu.Items.Item(index).Visible = False
                End If

            ' Combo boxes follow the same clipboard and selection rules as text boxes.
            Case TypeOf item.SourceControl Is ComboBox
                mv_Menu.Items(ChrW(&H55) & ChrW(&H6E) & ChrW(&H44) & ChrW(&H6F)).Enabled = True
                Select Case My.Computer.Clipboard.ContainsText
                    Case True
                        mv_Menu.Items("Paste").Enabled = True
                    Case False
                        mv_Menu.Items("Paste").Enabled = False
                End Select

                With CType(item.SourceControl, ComboBox)
                    ' A zero-length selection disables the items that act on selected text.
                    Select Case .SelectedText.Length
                        Case 0
                            mv_Menu.Items(ChrW(&H43) & ChrW(&H75) & ChrW(&H74)).Enabled = False
                            mv_Menu.Items(ChrW(&H43) & ChrW(&H6F) & ChrW(&H70) & ChrW(&H79)).Enabled = False
                            mv_Menu.Items("Delete").Enabled = False

                        Case Else
                            mv_Menu.Items(ChrW(&H43) & ChrW(&H75) & ChrW(&H74)).Enabled = True
                            mv_Menu.Items(ChrW(&H43) & ChrW(&H6F) & ChrW(&H70) & ChrW(&H79)).Enabled = True
                            mv_Menu.Items("Delete").Enabled = True
                    End Select

                    ' SelectAll
                    Select Case .SelectionLength = .Text.Length
                        Case True
                            mv_Menu.Items("SelectAll").Enabled = False

                        Case Else
                            mv_Menu.Items("SelectAll").Enabled = True
                    End Select

                    ' DeSelect
                    If .SelectionLength > 0 Then
                        mv_Menu.Items("DeSelect").Enabled = True
                    Else
                        mv_Menu.Items("DeSelect").Enabled = False
                    End If
                End With
                ' Word wrap has no meaning for a combo box, so the item is hidden.
                mv_Menu.Items("WordWrap").Visible = False
        End Select

        item = Nothing
    End Sub
End Class
End Namespace
