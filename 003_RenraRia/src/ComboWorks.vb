' Binds a Windows Forms ComboBox to a set of IPTC tags. LoadFromIPTC turns the tag values into the
' box's text or its selected index, and ReadFromDialog and SaveToIPTC turn the text back into an
' array of values for the base class. The Dirty property switches the box between a bold font and
' the default font, and the mv_bInternWorks flag keeps text set by code from marking the box as
' edited. The key handlers add and delete list items, move focus on Enter, start the auto-complete
' helpers, and complete typed text from the existing items between KeyPress and KeyUp. Load and
' Save keep the item list in an INI section, and BeginUpdate and EndUpdate pair SuspendLayout with
' ResumeLayout.
#Region "Imports"

Imports System.Windows.Forms
Imports RenraRia.Dialog.Routinen
Imports System.Drawing
Imports RenraRia.Dialog.Routinen.DragDropBasics

#End Region ' Imports

''' <summary>
''' Implements Control Logic for ComboBox
''' </summary>
Public Class ComboWorks
    Inherits BaseWorks


    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach the key and text handlers to this combo.
    ''' </summary>
    Private WithEvents mv_Combo As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Either button may be Nothing when the constructor gets no button; then its Click handler
    ''' simply never runs.
    ''' </summary>
    Private WithEvents mv_DelButton As Button
    Private WithEvents mv_AddButton As Button
    ''' <summary>
    ''' Read by TextChanged. Normal means typed text is never rewritten.
    ''' </summary>
    Private mv_Casing As CharacterCasing = CharacterCasing.Normal
    ''' <summary>
    ''' When False, Load and Save return without touching the INI section.
    ''' </summary>
    Private mv_bSaveAble As Boolean = True
    ''' <summary>
    ''' Set by SetSpecialControl. AddItem uses its text as the code of new ISOCountry items, and the
    ''' Dirty setter gives it the same font as the combo.
    ''' </summary>
    Private mv_SpecialControl As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Only SetSpecialControl sets this. While it is True, AddItem stores ISOCountry entries
    ''' instead of plain strings.
    ''' </summary>
    Private mv_ISOCountry As Boolean = False
    ''' <summary>
    ''' Length of the combo text recorded in KeyDown, before the key takes effect. KeyUp uses it to
    ''' cut back a fully selected suggestion.
    ''' </summary>
    Private mv_WorkText As Integer = 0

    ''' <summary>
    ''' Set True by the constructor only when the combo's name equals gd(0).
    ''' </summary>
    Private mv_bCountry As Boolean = False
    ''' <summary>
    ''' True while a SuspendLayout from BeginUpdate is still open, so repeated BeginUpdate calls
    ''' suspend only once and EndUpdate resumes only once.
    ''' </summary>
    Private mv_DrawUpdate As Boolean = False
    ''' <summary>
    ''' Set by KeyPress for printable characters and cleared by KeyUp. Completion therefore runs
    ''' only after a typed character, not after navigation keys or mouse actions.
    ''' </summary>
    Private mv_bKeyPress As Boolean = False

    Protected _DragTextBox As WPDragDropComboBox ' Add the Drap & Drop logic

    ' Eintrag der Länderliste: der Name des Landes mit seinem ISO-Kürzel
    Private Class ISOCountry
        Public ReadOnly Name As String
        Public ReadOnly Code As String

        Public Sub New(ByVal Name As String, ByVal Code As String)
            Me.Name = Name
            Me.Code = Code
        End Sub

        ''' <summary>
        ''' The combo shows items through this text, so an ISOCountry appears as its name and
        ''' FindString and GetItemText match on the name while the code stays attached.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class


    ''' <summary>
    ''' The combo is forced to Sorted, so added items are placed in sort order and SelectedIndex
    ''' values refer to the sorted position.
    ''' </summary>
    Public Sub New( _
        ByVal p_Combo As System.Windows.Forms.ComboBox, _
        ByVal p_CheckBox As CheckBox, _
Optional ByVal p_RemoveButton As Button = Nothing, _
Optional ByVal p_DelButton As Button = Nothing)

        mv_Combo = p_Combo
        _DragTextBox = New WPDragDropComboBox(p_Combo)

        mv_ControlName = mv_Combo.Name
        mv_CheckBox = p_CheckBox
        mv_Combo.Sorted = True

        mv_AddButton = p_RemoveButton
        mv_DelButton = p_DelButton

        With mv_Combo
            ' The dirty font copies the name, size and unit of the combo's current font and
            ' changes only the style to bold.
            mv_DirtyFont = New Font(.Font.Name, _
                                    .Font.Size, _
                                    FontStyle.Bold, _
                                    .Font.Unit)
        End With

        mv_Name = mv_Combo.Name

        If Not mv_Name = gd(0) Then Exit Sub

        mv_bCountry = True

    End Sub ' New

    ''' <summary>
    ''' With p_bOverwrite False, a box the user has already edited keeps its input.
    ''' </summary>
    Public Overrides Sub LoadFromIPTC(Optional ByVal p_bOverwrite As Boolean = True)

        ' Wenn der Wert bereits durch die aufrufende Funktion geprüft wurde, braucht das hier nicht mehr zu passieren
        If p_bOverwrite = False AndAlso mv_Dirty = True Then Exit Sub

        ' There is one slot per tag, so slot i always belongs to mv_IPTCTags(i).
        Dim mcpl_Text As String() = New String(mv_IPTCTags.GetUpperBound(0)) {}
        Dim mbl_IsHint As Boolean = False

        For i As Integer = 0 To mv_IPTCTags.GetUpperBound(0)

            ' A single IPTCImportTag among the tags is enough to colour the whole box as a hint
            ' further down.
            If TypeOf CObj(mv_IPTCTags(i)) Is IPTCImportTag Then mbl_IsHint = True

            Dim icItem As IPTCTag = mv_IPTCTags(i)

            ' Werte testen
            Select Case mv_IPTCTags(i).ValueType
                Case IPTCValueType.Binary 'Kann Arrays aufnehmen
                    mcpl_Text(i) = DirectCast(icItem.Value, Binary).getASCIIZ(0, 0)
                Case IPTCValueType.String, _
                     IPTCValueType.UShort, IPTCValueType.Byte
                    mcpl_Text(i) = CStr(icItem.Value)
                ' An Integer tag is treated as a list position. It selects that item and leaves
                ' the method at once, ignoring any remaining tags. The Finally block still runs
                ' EndUpdate on that exit. If the index is out of range, the exception is
                ' swallowed, the slot stays Nothing and the loop goes on.
                Case IPTCValueType.Integer
                    ' Haben wir hier einen Listeneintrag
                    Try
                        BeginUpdate()
                        mv_Combo.SelectedIndex = CInt(icItem.Value)
                        mcpl_Text = Nothing
                        If mv_Dirty Then Dirty = False
                        mv_bInternWorks = False
                        Exit Sub
                    Catch mco_Ex As Exception
                    Finally
                        EndUpdate()
                    End Try
                Case IPTCValueType.Date
                    mcpl_Text(i) = DirectCast(icItem.Value, DateTime).ToLongDateString
                Case IPTCValueType.UTCDateTime
                    mcpl_Text(i) = DirectCast(icItem.Value, RenraRia.Types.UTCDateTime).ToString
            End Select

        Next i

        ' Set before the text is assigned, so the resulting TextChanged returns early and a load
        ' does not mark the box as edited.
        mv_bInternWorks = True

        mv_Combo.SuspendLayout()
        Try
            ' Tags holding A and B become A, then mv_MultiTagDemiliter, then B.
            mv_Combo.Text = Join(mcpl_Text, mv_MultiTagDemiliter)
            ' Clears the highlight that assigning the text can leave behind.
            mv_Combo.SelectionLength = 0
            If mbl_IsHint Then
                mv_Combo.BackColor = Color.MediumAquamarine
            Else
                mv_Combo.BackColor = SystemColors.Window
            End If
        Catch
        Finally
            mv_Combo.ResumeLayout()
        End Try

        ' A finished load counts as the unchanged state, so the bold font and hint handling are
        ' reset.
        If mv_Dirty Then Dirty = False
        mv_bInternWorks = False
        mcpl_Text = Nothing

    End Sub ' LoadFromIPTC

    ''' <summary>
    ''' Lädt die Werte aus den Dialogelementen
    ''' </summary>
    Public Overrides Sub ReadFromDialog()

        ' Starts from an empty array, so an empty box, or a value type not handled below, passes
        ' no values to the base class.
        mv_DialogValue = New String() {}

        ' Wurden wirklich Zeichen eingegeben ?
        If mv_Combo.Text.Length > 0 Then

            ' When UnoEntry is True for the tag numbers, the text is one value; otherwise it is
            ' split into several.
            If IPTCTag.UnoEntry(mv_TagNr(0), mv_TagNr(1)) Then

                Select Case IPTCTag.ValueType(mv_TagNr(0), mv_TagNr(1))
                    ' Werte für die IPTC-Datei aufbereiten

                    Case IPTCValueType.Integer
                        ' Haben wir hier einen Listeneintrag
                        With mv_Combo
                            ' Only an index above 0 produces a value, so index 0 and -1 (nothing
                            ' selected) leave the array empty. For example, index 3 is stored as
                            ' "3".
                            If .SelectedIndex > 0 Then
                                ReDim mv_DialogValue(0)
                                mv_DialogValue(0) = CStr(Val(.SelectedIndex))
                            End If
                        End With

                    Case IPTCValueType.Binary, _
                         IPTCValueType.String
                        ' Anderer Eintrag, alle anderen Felder ;)
                        ReDim mv_DialogValue(0)
                        mv_DialogValue(0) = mv_Combo.Text

                End Select

            Else ' Die gesplitteten Einträge

                ' Splitting on the trimmed delimiter and then trimming each part gives the same
                ' values whether or not spaces surround the delimiter.
                mv_DialogValue = Split(mv_Combo.Text, mv_MultiTagDemiliter.Trim)
                ' Die Leerzeichen entfernen
                For iCount As Integer = 0 To mv_DialogValue.GetUpperBound(0)
                    mv_DialogValue(iCount) = mv_DialogValue(iCount).Trim
                Next iCount

            End If

        End If

        ' The base call comes last because it works on mv_DialogValue, which must be filled first.
        MyBase.ReadFromDialog()

    End Sub ' ReadFromDialog

    Public Overrides Sub SaveToIPTC()

        ' The current text is read before the base save so it is what gets written. The font and
        ' hint colour are then reset directly, without going through the Dirty setter.
        ReadFromDialog()
        ' Die Hinweise wieder zurücksetzen
        mv_Combo.Font = Control.DefaultFont

        If mv_Combo.BackColor = Color.MediumAquamarine Then mv_Combo.BackColor = SystemColors.Window

        MyBase.SaveToIPTC()

    End Sub ' SaveToIPTC

    ''' <summary>
    ''' Setzt die Werte eines Tag in die Dialogelemente
    ''' </summary>
    Public Overrides Sub SetValues(ByVal p_Wert() As String, Optional ByVal p_bForce As Boolean = False)

        ' Unless p_bForce is set, an unchecked checkbox blocks the update.
        If p_bForce = False Then
            If mv_CheckBox.Checked = False Then Exit Sub
        End If

        'Leerzeichen überflüssig
        Try
            ' Dirty is set before the text so the new value counts as an edit. Exceptions from
            ' assigning the text are swallowed.
            Dirty = True
            mv_Combo.Text = String.Join(mv_MultiTagDemiliter, p_Wert)
            mv_Combo.SelectionLength = 0
        Catch
        End Try

    End Sub ' SetValues

    Public Overrides Sub Clear()

        ' Raised before the base Clear so every text change caused by clearing skips the dirty
        ' marking in TextChanged.
        mv_bInternWorks = True
        MyBase.Clear()

        Try
            With mv_Combo
                If .BackColor = Color.MediumAquamarine Then .BackColor = SystemColors.Window
                ' Zuerst den ComboBoxValue auf Unselected setzen
                Try
                    ' The selection is removed before the text is replaced. The two argument
                    ' exceptions from this step are caught and ignored.
                    .SelectedIndex = -1
                Catch ex1 As ArgumentOutOfRangeException
                    ' Issue 13183, so catch the system error.
                Catch ex2 As ArgumentNullException
                    ' Issue 13183, so catch the system error.
                End Try
                ' Dann den Anzeigekasten leeren
                .Text = gd(1)
            End With

            ' A cleared box counts as unchanged. Any other failure in the block is swallowed.
            If mv_Dirty Then Dirty = False
            mv_bInternWorks = False
        Catch
        End Try

    End Sub ' Clear

    Public Overrides Sub ClearSelection()

        Try
            With mv_Combo
                ' Puts the caret at the start with nothing selected.
                .Select(0, 0)
            End With
        Catch ex As Exception
        End Try

    End Sub ' ClearSelection

    ''' <summary>
    ''' Switches AddItem to ISOCountry entries whose code is read from the given text box.
    ''' </summary>
    Public Sub SetSpecialControl(ByVal p_SpecialControl As System.Windows.Forms.TextBox)

        mv_SpecialControl = p_SpecialControl
        mv_ISOCountry = True

    End Sub ' SetSpecialControl

    Public Overrides Property Dirty() As Boolean
        Get
            Return mv_Dirty
        End Get
        Set(ByVal value As Boolean)

            ' Returning early when the value does not change means the font and selection work
            ' below runs only on a real change.
            If mv_Dirty = value Then Exit Property

            MyBase.Dirty = value

            ' Ist das Kontrollfeld verändert worden
            If mv_Dirty Then
                ' The selection is captured before the font change and restored after it.
                Dim selStart As Integer = mv_Combo.SelectionStart
                Dim selLength As Integer = mv_Combo.SelectionLength
                mv_Combo.Font = mv_DirtyFont
                If Not mv_SpecialControl Is Nothing Then mv_SpecialControl.Font = mv_DirtyFont

                ' Die Markierung muss auch wieder auf den richtigen Wert gesetzt werden.
                Try
                    With mv_Combo
                        ' The selection is restored only in DropDown style, where the text is
                        ' editable. A saved start or length beyond the text falls back to 0. For
                        ' text "abc", a start of 5 becomes 0 and a length of 4 becomes 0.
                        If .DropDownStyle = ComboBoxStyle.DropDown Then
                            If selStart > .Text.Length Then
                                .SelectionStart = 0
                            Else
                                .SelectionStart = selStart
                            End If
                            If selLength > .Text.Length Then selLength = 0
                            .SelectionLength = selLength
                        End If
                    End With
                Catch
                End Try

            Else
                ' Back to the clean state: the default font, the default background if the hint
                ' colour was set, and the default font for the special control.
                mv_Combo.Font = Control.DefaultFont
                If mv_Combo.BackColor = Color.MediumAquamarine Then mv_Combo.BackColor = Control.DefaultBackColor
                If Not mv_SpecialControl Is Nothing Then mv_SpecialControl.Font = Control.DefaultFont
            End If
        End Set
    End Property ' Dirty

    Public Property CharacterCasing() As CharacterCasing
        Get
            Return mv_Casing
        End Get
        Set(ByVal value As CharacterCasing)
            mv_Casing = value
        End Set
    End Property ' CharacterCasing

    ''' <summary>
    ''' Setting the text through this property raises the internal flag, so TextChanged does not
    ''' mark the box dirty.
    ''' </summary>
    Public Property InternText() As String
        Get
            Return mv_Combo.Text
        End Get
        Set(ByVal value As String)
            mv_bInternWorks = True
            mv_Combo.Text = value
            mv_bInternWorks = False
        End Set
    End Property ' InternText

    Public Property SaveAble() As Boolean
        Get
            Return mv_bSaveAble
        End Get
        Set(ByVal value As Boolean)
            mv_bSaveAble = value
        End Set
    End Property ' SaveAble

    ''' <summary>
    ''' The list is read from the key named after the combo, split on ";", and replaces all existing
    ''' items. Errors are swallowed, and Finally still ends the layout suspension.
    ''' </summary>
    Public Overrides Sub Load(ByVal p_Section As INI.Section)

        If mv_bSaveAble = False Then Exit Sub

        If p_Section.KeyExists(mv_Combo.Name) Then
            With mv_Combo
                Try
                    BeginUpdate()
                    .Items.Clear()
                    .Items.AddRange(CType(p_Section.Key(mv_Combo.Name), INI.Key).Value.Split(CChar(";")))
                Catch
                Finally
                    EndUpdate()
                End Try
            End With
        End If

    End Sub ' Load

    Public Overrides Sub Save(ByVal p_Section As INI.Section)

        If mv_bSaveAble = False Then Exit Sub

        With mv_Combo
            Dim stbItems() As String
            ' An empty list gives ReDim with upper bound -1, which is a zero-length array, so
            ' itmAnz is 0 and the else branch writes gd(1).
            ReDim stbItems(CInt(.Items.Count - 1))

            For iCount As Integer = 0 To stbItems.GetUpperBound(0)
                stbItems(iCount) = CStr(mv_Combo.Items(iCount))
            Next

            Dim itmAnz As Integer = stbItems.Length

            If itmAnz > 0 Then
                With p_Section
                    ' Items are joined with gd(2) under the key named after the combo.
                    .Key(mv_Combo.Name) = String.Join(gd(2), stbItems)
                End With
            Else
                p_Section.Key(mv_Combo.Name) = gd(1)
            End If
        End With

    End Sub ' Save

#Region "Buttonlogik"

    Private Sub mv_AddButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mv_AddButton.Click

        AddItem()

    End Sub ' mv_AddButton_Click

    Private Sub mv_DelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mv_DelButton.Click

        DelItem()

    End Sub ' mv_DelButton_Click

#End Region ' Buttonlogik


#Region "TextBox"

    ''' <summary>
    ''' EndUpdate first releases any layout suspension still open, for example from KeyUp.
    ''' mv_WorkText is then recorded before the key changes the text.
    ''' </summary>
    Private Sub mv_Combo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mv_Combo.KeyDown

        ' HINWEIS: Diese Sub muss benutzt werden, da nur hier alle Combos alle Tasteneingaben bekommen

        EndUpdate()

        mv_WorkText = mv_Combo.Text.Length


        Try

            Select Case e.KeyData

                ' Ctrl+Enter adds the current text to the list and keeps the key from reaching the
                ' box.
                Case Keys.Control + Keys.Enter
                    ' Eintrag in die Liste übernehmen
                    e.Handled = True
                    e.SuppressKeyPress = True
                    AddItem()
                    Exit Sub

                ' If an auto-complete helper is in user mode, Enter only ends that mode and passes
                ' through. Otherwise, with the list closed, focus moves to the next tab-stop
                ' control without wrapping around.
                Case Keys.Enter
                    ' Neue Zeile, erster Hinweisblock

                    If Not mv_AutoComplete Is Nothing Then

                        If mv_AutoComplete.UserActive Then
                            mv_AutoComplete.UserActive = False
                            Exit Sub
                        End If

                        If mv_AutoCompleteExif.UserActive Then
                            mv_AutoCompleteExif.UserActive = False
                            Exit Sub
                        End If
                    End If

                    If Not mv_Combo.DroppedDown Then
                        e.Handled = True
                        e.SuppressKeyPress = True

                        CType(sender, Control).Parent.SelectNextControl(CType(sender, Control), True, True, False, False)

                    End If

                ' Ctrl+Space starts AutoText only when neither helper is active. The key is
                ' swallowed in every case.
                Case Keys.Control + Keys.Space
                    ' Die Autoübernahme aufrufen
                    If Not mv_AutoComplete Is Nothing AndAlso _
                        mv_AutoComplete.Active = False AndAlso _
                        mv_AutoCompleteExif.Active = False Then mv_AutoComplete.AutoText(mv_Combo)

                    e.Handled = True
                    e.SuppressKeyPress = True

                ' Ctrl+S is swallowed so the box never receives it.
                Case Keys.Control + Keys.S
                    e.Handled = True
                    e.SuppressKeyPress = True

                Case Else
                    ' Nicht abfangen

            End Select

        Catch mco_Exception As Exception
            ' Any exception in the handler is reported in a message box titled with _Resources(0).
            RenraRia.MessageBox.Message.Show(mv_Combo, mco_Exception.Message, _Resources(0) & "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        End Try

    End Sub ' mv_Combo_KeyDown

    Private Sub mv_Combo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles mv_Combo.KeyPress

        Try

            ' Select Case takes the first matching case, so if mv_ReplaceDelimiter falls in the
            ' printable range it is caught before the plain-input case.
            Select Case Asc(e.KeyChar)

                ' Escape moves the caret to the end of the selection and clears it. A start of 2
                ' with length 3 becomes a start of 5 with length 0.
                Case 27
                    ' Markierung aufheben
                    With mv_Combo
                        .SelectionStart += .SelectionLength
                        .SelectionLength = 0
                    End With
                    e.Handled = True
                    Exit Sub

                Case Asc(mv_ReplaceDelimiter)

                    If mv_AutoComplete Is Nothing Then Exit Sub
                    If mv_AutoComplete.Active Then Exit Sub
                    If mv_AutoCompleteExif.Active Then Exit Sub
                    ' Ersetzzeichen
                    StartAutoComplete(mv_Combo, True)

                ' Character 37 is '%'. It starts the Exif auto-complete, but only when no
                ' auto-complete is running.
                Case 37

                    If mv_AutoComplete Is Nothing Then Exit Sub
                    If mv_AutoComplete.Active Then Exit Sub
                    If mv_AutoCompleteExif.Active Then Exit Sub
                    ' %-Zeichen behandeln
                    StartExifAutoComplete(mv_Combo, True)

                ' Character code 4 deletes the current item and is swallowed.
                Case 4 ' Alt + 'D'
                    DelItem()
                    e.Handled = True

                ' Printable input arms the completion in KeyUp, unless an auto-complete is already
                ' running.
                Case Asc(" ") To 255 ' Normale Eingabe
                    If Not mv_AutoComplete Is Nothing Then
                        If mv_AutoComplete.Active Then Exit Sub ' oder eine Autobehandlung läuft
                        If mv_AutoCompleteExif.Active Then Exit Sub ' oder eine Autobehandlung läuft
                    End If
                    mv_bKeyPress = True

                Case Else
                    Exit Select
            End Select

            ' Hier muss risikolos abgefangen werden.
        Catch
        End Try

    End Sub ' mv_Combo_KeyPress

    Private Sub mv_Combo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mv_Combo.KeyUp

        ' #13309 Suchfunktion lässt sich nur schwer abstellen
        If mv_bKeyPress = False Then Exit Sub  ' Not doing always because of Mouse-Operator Problems

        mv_bKeyPress = False

        Dim p As Integer
        Dim selItem As Object
        Dim sToCheck As String
        Dim sResult As String

        Dim CBO As System.Windows.Forms.ComboBox = DirectCast(sender, System.Windows.Forms.ComboBox)

        Try
            BeginUpdate()
            ' The text still selected from an earlier suggestion is replaced by gd(1) before
            ' matching.
            mv_Combo.SelectedText = gd(1)

            ' if more chars than typed are in the box
            If CBO.Text.Length > mv_WorkText + 1 Then
                If CBO.SelectionStart = 0 Then
                    If CBO.SelectionLength = CBO.Text.Length Then
                        CBO.Text = Strings.Left(CBO.Text, mv_WorkText + 1)
                    End If
                End If
            End If

            ' Leaving here still runs EndUpdate in the Finally block.
            If CBO.Text.Length < 1 Then Exit Sub


            ' search for the item by it's intial characters in the string (ie Algiers)
            sToCheck = CBO.Text
            ' FindString returns the first item that begins with the text, ignoring case, or -1 if
            ' none does.
            p = CBO.FindString(sToCheck)

            ' if a match was made
            If p >= 0 Then

                ' set the variables
                selItem = CBO.Items(p)
                sResult = CBO.GetItemText(selItem)
                ' The typed characters keep their own casing and only the remainder comes from the
                ' item. Typing "alg" with the item "Algiers" gives "algiers", with the selection
                ' starting at 3 and covering 4 characters.
                Dim sAppend As String = sResult.Substring(sToCheck.Length)
                CBO.Text = sToCheck + sAppend
                ' get the number of appended characters
                ' set the selection start to the end of the first originally entered characters
                CBO.SelectionStart = sToCheck.Length
                ' but select to the end of the string, ready for the next entered characters
                CBO.SelectionLength = sAppend.Length ' Nur den angefügten Bereich markieren, damit der im DropDown vorgeschlagene Eintrag dem angefügten entspricht.
            End If
        Finally
            EndUpdate()
        End Try

        CBO = Nothing

    End Sub ' mv_Combo_KeyUp

    Private Sub mv_Combo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles mv_Combo.Leave

    End Sub ' mv_Combo_Leave

    Private Sub mv_Combo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mv_Combo.TextChanged

        ' Der Erkennungstext?
        If Not mv_AutoComplete Is Nothing AndAlso mv_AutoComplete.Active Then Exit Sub
        ' Text set during auto-complete or by internal updates neither marks the box dirty nor
        ' gets recased.
        If mv_bInternWorks Then Exit Sub

        Static lngSelLength As Integer
        Static lngSelStart As Integer
        ' The guard keeps TextChanged from running again when cbs.Text is set below, since that
        ' assignment raises TextChanged once more.
        Static blInCall As Boolean = False

        If blInCall Then Exit Sub
        Try

            Dirty = True
            ' Any user edit marks the box dirty. Recasing happens only for Lower or Upper.
            If mv_Casing = CharacterCasing.Normal Then Exit Sub

            Dim cbs As System.Windows.Forms.ComboBox = CType(sender, System.Windows.Forms.ComboBox)
            lngSelStart = cbs.SelectionStart
            lngSelLength = cbs.SelectionLength

            blInCall = True

            ' ggf. eine Autokorrektur vornehmen
            Select Case mv_Casing
                Case CharacterCasing.Lower
                    cbs.Text = cbs.Text.ToLower()
                Case CharacterCasing.Upper
                    cbs.Text = cbs.Text.ToUpper()
            End Select
            blInCall = False
            ' The selection saved before recasing is restored. With Upper, text "abc" and the
            ' caret at 3 becomes "ABC" with the caret at 3.
            cbs.Select(lngSelStart, lngSelLength)
            cbs = Nothing
        Catch ex As AccessViolationException
            ' Fehler ignorieren, ist weniger schlimm.
        Catch ' ggf. Speicherprobleme ignorieren wir!!
        End Try

    End Sub ' mv_Combo_TextChanged

#End Region ' TextBox

#Region "Hilfsfunktionen"


    Private Sub AddItem()

        With mv_Combo
            ' Empty text, or text already in the list, adds nothing.
            If Not .Items.Contains(.Text) AndAlso .Text.Length > 0 Then

                ' Erst testen, ob es ein ISO-Land ist
                If mv_ISOCountry Then
                    .Items.Add(New ISOCountry(.Text, mv_SpecialControl.Text))
                Else
                    .Items.Add(.Text)
                End If
            End If
        End With
    End Sub ' AddItem

    Private Sub DelItem()

        Dim itmIndex As Integer

        With mv_Combo
            ' Seltsamerweise funktioniert das folgende nur nicht mit dem gleichen Eintrag, wenn man nur die
            ' Textfunktionen programmiert, unter, über einander das gleiche aber geht ??

            If .SelectedIndex > -1 Then
                .Items.RemoveAt(.SelectedIndex)
                .Text = gd(1)
            Else
                itmIndex = .FindStringExact(.Text)
                If itmIndex > -1 Then
                    .Items.RemoveAt(itmIndex)
                    .Text = gd(1)
                End If
            End If
        End With

    End Sub ' DelItem

    Public Overrides Sub BeginUpdate()

        ' Only the first call suspends layout. Later calls do nothing until EndUpdate runs.
        If mv_DrawUpdate = False Then
            With mv_Combo
                .SuspendLayout()
            End With
            mv_DrawUpdate = True
        End If

    End Sub ' BeginUpdate

    Public Overrides Sub EndUpdate()

        ' Resumes layout only if BeginUpdate suspended it, so extra EndUpdate calls, such as the
        ' one at the start of every KeyDown, are harmless.
        If mv_DrawUpdate Then
            mv_Combo.ResumeLayout()
            mv_DrawUpdate = False
        End If

    End Sub ' EndUpdate

#End Region ' Hilfsfunktionen


End Class
