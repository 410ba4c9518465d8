' EditWorks ties a text box to the values of one or more IPTC tags, and ties a combo box of
' favorites to an INI section named after that combo box. LoadFromIPTC turns each tag into text
' and joins the values with the multi-tag delimiter. ReadFromDialog splits the text back into
' mv_DialogValue, and SaveToIPTC hands that array to the base class. A favorite is stored under
' the combo text as a copy of the text box contents, and choosing it later inserts or replaces
' that text, depending on the persisted InsertValue setting. The mv_bInternWorks flag is set
' around programmatic text changes so they neither mark the field dirty nor re-apply a favorite.
Imports INI
Imports RenraRia.Dialog.Routinen.DragDropBasics

Public Class EditWorks
  Inherits BaseWorks
#Region "Matafiles"
  Private WithEvents mv_TextBox As TextBox
  Private WithEvents mv_Edit As Button
  Private WithEvents mv_Combo As ComboBox
  Private WithEvents mv_Add As Button
  Private WithEvents mv_Del As Button
#End Region

  Private mv_INI As FileBase
  Private mv_Section As Section
  Private WithEvents mv_DlgEdit As dlgComboWorks = Nothing
  Private mv_bInsertValue As Boolean = False
  Private _WPDragTextBox As WPDragDropTextBox

  ' Trenner der Favoritenliste in den Einstellungen, Zeichen, die in einem Favoritennamen nicht stehen
  ' dürfen, und der leere Text
  Private Const cs_ProtokolDelemiter As String = ";"
  Private Const cs_dot As String = ".."
  Private Const cs_Null As String = ""
  ' Beschriftung des Feldes: "lab" statt "txt" vor dem Feldnamen; Zugriffstaste und Doppelpunkt fallen weg
  Private Const lb_tb As String = "lab"
  Private Const cb_e As String = "txt"
  Private Const cs_InChar2 As String = "&"
  Private Const cs_EndChar As String = ":"
  ' Abschnitt und Schlüssel der Einstellung "Favorit einfügen statt ersetzen"
  Private Const cv As String = "EditWorks"
  Private Const cs_InsertValue As String = "InsertValue"
  Private Const cs_yes As String = "1"

  Public Sub New(textbox As TextBox, checkbox As CheckBox, editbutton As Button, combo As ComboBox, add As Button, del As Button, ini As FileBase)

    mv_TextBox = textbox
    _WPDragTextBox = New WPDragDropTextBox(textbox)
    mv_ControlName = mv_TextBox.Name
    mv_CheckBox = checkbox
    mv_Edit = editbutton
    mv_Combo = combo
    mv_Add = add
    mv_Del = del
    mv_INI = ini

    ' The favorites section carries the combo box's name, and mv_Section holds it for every
    ' favorite read, write and delete below.
    mv_INI.SectionAdd(mv_Combo.Name, True)
    mv_Section = mv_INI(mv_Combo.Name, True)

    mv_INI.SectionAddIfNotExist(cv, False)
    ' KeyExt is passed "1" as the default, and CBool("1") is True. The dialog handler later writes
    ' "-1" or "0", which CBool reads back as True or False.
    mv_bInsertValue = CBool(mv_INI(cv, True).KeyExt(cs_InsertValue, cs_yes))

    With mv_TextBox
      ' A bold copy of the text box font is made here, and the Dirty setter swaps it in while
      ' there are unsaved edits.
      mv_DirtyFont = New Font(.Font.Name, .Font.Size, FontStyle.Bold, .Font.Unit)
      mv_Name = .Name
    End With
  End Sub

  Public Overrides Sub LoadFromIPTC(Optional reset As Boolean = True)
    ' When reset is False, pending user edits are kept instead of being overwritten from the tags.
    If Not reset And mv_Dirty Then Exit Sub

    Dim multiValues(mv_IPTCTags.GetUpperBound(0)) As String
    Dim foundmultitags As Boolean = False
    For i As Integer = 0 To mv_IPTCTags.GetUpperBound(0)
      ' An IPTCImportTag anywhere in the list marks the field as multi-tag, and this shows as an
      ' aquamarine background.
      Dim importtag As IPTCImportTag = TryCast(mv_IPTCTags(i), IPTCImportTag)
      If importtag IsNot Nothing Then foundmultitags = True
      Dim tag As IPTCTag = mv_IPTCTags(i)

      Select Case mv_IPTCTags(i).ValueType()
        Case IPTCValueType.Binary
          multiValues(i) = DirectCast(tag.Value, Binary).getASCIIZ(0, 0)
        Case IPTCValueType.Byte, IPTCValueType.String, IPTCValueType.UShort
          multiValues(i) = CStr(tag.Value)
        Case IPTCValueType.Date
          multiValues(i) = (DirectCast(tag.Value, Date)).ToLongDateString
        Case IPTCValueType.UTCDateTime
          multiValues(i) = (DirectCast(tag.Value, RenraRia.Types.UTCDateTime)).ToString
        Case IPTCValueType.Integer
          multiValues(i) = CStr(tag.Value)
      End Select

      tag = Nothing
    Next

    For i As Integer = 0 To multiValues.Length - 1
      ' Line breaks are normalized: CRLF pairs are protected with a Chr(1) placeholder, lone CR or
      ' LF become null characters, and the placeholder is turned back into CRLF, so "a" CRLF "b"
      ' LF "c" becomes "a" CRLF "b" NUL "c".
      multiValues(i) = multiValues(i).Replace(vbCrLf, Chr(1)).Replace(ControlChars.Cr, ControlChars.NullChar).Replace(ControlChars.Lf, ControlChars.NullChar).Replace(Chr(1), vbCrLf)
    Next

    ' Assigning Text raises TextChanged, and the flag keeps that from setting Dirty.
    mv_bInternWorks = True
    mv_TextBox.Text = Join(multiValues, mv_MultiTagDemiliter)
    If foundmultitags Then
      mv_TextBox.BackColor = Color.MediumAquamarine
    Else
      mv_TextBox.BackColor = SystemColors.Window
    End If
    If mv_Dirty Then Dirty = False
    mv_bInternWorks = False
    multiValues = Nothing
  End Sub

  Public Overrides Sub ReadFromDialog()
    ' An empty text box leaves this empty array, because the loop below does not run.
    mv_DialogValue = New String() {}

    With mv_TextBox
      Dim length As Integer = .Text.Length
      Dim index As Integer = 0
      ' The loop body always ends in Exit While, so it acts as a single check that the text is not
      ' empty.
      While length > index
        ' A single-entry tag keeps the whole text as one value, but only for Binary or String
        ' types. Any other type leaves the empty array.
        If IPTCTag.UnoEntry(CType(mv_TagNr(0), IPTCRecord), mv_TagNr(1)) Then

          Select Case IPTCTag.ValueType(CType(mv_TagNr(0), IPTCRecord), mv_TagNr(1))
            Case IPTCValueType.Binary, IPTCValueType.String
              ReDim mv_DialogValue(0)
              mv_DialogValue(0) = .Text
            Case Else
          End Select
          Exit While
        Else
          ' A repeatable tag is split on the trimmed delimiter, and each part is trimmed. If the
          ' delimiter were "; ", the text "a; b" would split on ";" into "a" and " b", and then
          ' become "a" and "b".
          Dim sign As String = mv_MultiTagDemiliter.Trim()
          mv_DialogValue = Split(.Text, sign)
          For idx As Integer = 0 To mv_DialogValue.GetUpperBound(0)
            mv_DialogValue(idx) = mv_DialogValue(idx).Trim()
          Next
        End If

        Exit While
      End While
    End With

    MyBase.ReadFromDialog()
  End Sub

  Public Overrides Sub SaveToIPTC()
    ' The text must be parsed into mv_DialogValue before the base class writes the tags.
    ReadFromDialog()
    mv_TextBox.Font = Control.DefaultFont

    ' Wenn multivalue enthalten
    If mv_TextBox.BackColor = Color.MediumAquamarine Then
      ' Hintergrundfarbe zurück setzen
      mv_TextBox.BackColor = SystemColors.Window
    End If

    MyBase.SaveToIPTC()
  End Sub

  Public Overrides Sub SetValues(values As String(), Optional overwrite As Boolean = False)
    ' Without overwrite the values are always applied. With overwrite they are applied only while
    ' the field's check box is checked.
    If Not overwrite OrElse mv_CheckBox.Checked Then
      Try
        ' Dirty is set before the text is assigned, and any exception from the assignment is
        ' swallowed.
        Dirty = True
        mv_TextBox.Text = String.Join(mv_MultiTagDemiliter, values)
        mv_TextBox.SelectionLength = 0
      Catch
      End Try
    End If
  End Sub

  Public Overrides Sub Clear()
    ' The text is cleared under the internal flag so the field ends up not dirty and with its
    ' normal background.
    MyBase.Clear()

    mv_bInternWorks = True
    mv_TextBox.Text = ""

    If mv_TextBox.BackColor = Color.MediumAquamarine Then mv_TextBox.BackColor = SystemColors.Window
    If mv_Dirty Then Dirty = False
    mv_bInternWorks = False
  End Sub

  Public Overrides Sub ClearSelection()
    mv_TextBox.SelectionLength = 0
  End Sub

  Public Overrides Property Dirty() As Boolean
    Get
      Return mv_Dirty
    End Get
    Set(value As Boolean)
      ' The base class stores the flag. The font and the multi-tag background then follow it, and
      ' both are reset when the field becomes clean.
      MyBase.Dirty = value
      If mv_Dirty Then
        mv_TextBox.Font = mv_DirtyFont
      Else
        mv_TextBox.Font = Control.DefaultFont
        If mv_TextBox.BackColor = Color.MediumAquamarine Then
          mv_TextBox.BackColor = SystemColors.Window
        End If
      End If
    End Set
  End Property

  Public Overrides Sub Load(section As Section)
    ' The favorites list is a semicolon-separated value under the combo's name in the given
    ' section. Names with no stored favorite in mv_Section are skipped.
    If Not section.KeyExists(mv_Combo.Name) Then Exit Sub

    Try
      Dim lProtocolItems As String() = section.KeyExt(mv_Combo.Name, "").Split(New Char() {";"c})
      mv_Combo.BeginUpdate()
      mv_Combo.Items.Clear()
      For Each it As String In lProtocolItems
        ' Element muss vorhanden sein, sonst leeren Datensatz in mv_Combo.Items anfügen
        If mv_Section.KeyExists(it) Then mv_Combo.Items.Add(it)
      Next
    Catch
    Finally
      ' EndUpdate sits in Finally so the combo redraws again even when reading fails and the error
      ' is swallowed.
      mv_Combo.EndUpdate()
    End Try
  End Sub

  Public Overrides Sub Save(section As Section)
    With mv_Combo
      ' Kontrolle ob die ComboBox vorhanden ist
      If mv_Combo Is Nothing Then
        Exit Sub
      End If

      ' Wenn in ListBox Feld vorhanden, in Sectionliste anfügen
      Dim lProtocolItems(mv_Combo.Items.Count - 1) As String
      For i As Integer = 0 To lProtocolItems.GetUpperBound(0)
        lProtocolItems(i) = CStr(mv_Combo.Items(i))
      Next

      ' Protokolliste in Datei einfügen
      If lProtocolItems.Length > 0 Then
        section(mv_Combo.Name) = (Join(lProtocolItems, cs_ProtokolDelemiter))
      Else ' remove empty section
        section.KeyDelete(mv_Combo.Name)
      End If
    End With
  End Sub

  Private Sub AddItem()
    With mv_Combo
      ' An empty favorite name is ignored.
      If String.IsNullOrEmpty(.Text) Then Exit Sub

      ' A name containing ".." is refused with a message, and nothing is stored.
      Dim ldotdot As Boolean = .Text.Contains(cs_dot)

      ' Schauen ob der Inhalt des Fensters eine entsprechende Dateinamen- Mustervorlage ist.
      If ldotdot Then
        RenraRia.MessageBox.Message.Show(_Resources(7), _Resources(6), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
      Else
        ' Abfrage was getan werden soll wenn Eingabe bereits vorhanden, Frage ob Eintrag überschrieben werden soll
        If mv_Section.KeyExists(.Text) Then
          ' For an existing name the user is asked whether to overwrite it. No aborts, and Yes
          ' continues without adding a duplicate list item.
          Select Case RenraRia.MessageBox.Message.Show(_Resources(8) & Environment.NewLine & Environment.NewLine & _Resources(9), _Resources(6), RenraRia.MessageBox.eIcon.Question, _
                                     RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "")
            Case RenraRia.MessageBox.eButton.No ' Bei Nein nichts überschreiben
              Exit Sub
          End Select
        Else ' Wenn nicht vorhanden, anfügen
          .Items.Add(.Text)
        End If

        ' Auch wenn der Dateiname schon vorhanden ist, diesen noch einmal explizit schreiben
        mv_Section(.Text) = Replace(mv_TextBox.Text, mv_ReplaceDelimiter, Chr(255) & Chr(254))
        ' The INI file is written at once so the favorite persists.
        mv_INI.Save(False)
      End If
    End With
  End Sub

  Private Sub DelItem()
    With mv_Combo
      Dim lindex As Integer = .SelectedIndex
      If lindex > -1 Then
        ' The list item is removed only if the key deletion reports success. The file is saved and
        ' the combo text cleared either way.
        If mv_Section.KeyDelete(.SelectedItem.ToString) Then .Items.RemoveAt(.SelectedIndex)
        mv_INI.Save(False)
        .Text = ""
      End If
    End With
  End Sub

  Private Sub Combo_Leave()
    ' Combo changes made under the internal flag do not apply a favorite.
    If mv_bInternWorks Then Exit Sub

    With mv_Combo
      ' In insert mode the favorite replaces the current selection, or goes in at the caret.
      ' Otherwise it replaces the whole text. A name that is not stored yields the empty default,
      ' and a disabled text box is left untouched.
      If mv_bInsertValue Then
        If mv_TextBox.Enabled Then mv_TextBox.SelectedText = mv_Section.KeyExt(.Text, cs_Null).Replace(Chr(255) & Chr(254), cs_Null)
      Else
        If mv_TextBox.Enabled Then
          Dim value As String = mv_Section.KeyExt(.Text, cs_Null)
          Dim prefix As Integer = 255
          mv_TextBox.Text = value.Replace(Chr(prefix) & Chr(254), cs_Null)
        End If
      End If
    End With
  End Sub

  Private Sub mv_Add_Click(sender As Object, e As EventArgs) Handles mv_Add.Click
    AddItem()
  End Sub
  Private Sub mv_Del_Click(sender As Object, e As EventArgs) Handles mv_Del.Click
    DelItem()
  End Sub
  Private Sub mv_Combo_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_Combo.KeyDown
    ' Enter applies the chosen favorite, and the key press is suppressed so it goes no further.
    ' Ctrl+Enter stores the current text as a favorite.
    Select Case e.KeyData
      Case Keys.Enter
        Combo_Leave()
        e.Handled = True
        e.SuppressKeyPress = True
      Case Keys.Control + Keys.Enter
        AddItem()
      Case Else
    End Select
  End Sub

  ''' <summary>
  ''' Picking an entry from the list applies it at once.
  ''' </summary>
  Private Sub mv_Combo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles mv_Combo.SelectedIndexChanged
    Combo_Leave()
  End Sub
  Private Sub mv_TextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_TextBox.KeyDown
    Select Case e.KeyData
      ' Ctrl+Space opens word completion only when neither completion popup is already active.
      Case Keys.Control + Keys.Space
        If Not mv_AutoComplete Is Nothing AndAlso Not mv_AutoComplete.Active AndAlso Not mv_AutoCompleteExif.Active Then mv_AutoComplete.AutoText(mv_TextBox)

        e.Handled = True
      Case Else
    End Select
  End Sub
  Private Sub mv_TextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mv_TextBox.KeyPress
    ' Key character 1 is what Ctrl+A produces in a text box, so it is mapped to select all.
    Select Case Asc(e.KeyChar)
      Case 1 ' Control + A
        mv_TextBox.SelectAll()
        e.Handled = True
      ' Typing the replace delimiter starts word completion, and typing % starts Exif completion.
      ' In both cases the character itself still reaches the text box.
      Case Asc(mv_ReplaceDelimiter)
        If Not mv_AutoComplete Is Nothing AndAlso Not mv_AutoComplete.Active AndAlso Not mv_AutoCompleteExif.Active Then StartAutoComplete(mv_TextBox, True)
      Case 37 ' ASCII %
        If Not mv_AutoComplete Is Nothing AndAlso Not mv_AutoComplete.Active AndAlso Not mv_AutoCompleteExif.Active Then StartExifAutoComplete(mv_TextBox, True)
      Case Else
    End Select
  End Sub

  Private Sub mv_TextBox_TextChanged(sender As Object, e As EventArgs) Handles mv_TextBox.TextChanged
    If Not mv_bInternWorks Then Dirty = True
  End Sub

  Public Overrides Sub BeginUpdate()
    mv_TextBox.SuspendLayout()
  End Sub

  Public Overrides Sub EndUpdate()
    mv_TextBox.ResumeLayout()
  End Sub


  Private Sub _mv_Edit_Click(sender As Object, e As EventArgs) Handles mv_Edit.Click
    ' The dialog works on the same combo, text box and section, and it reports changes back
    ' through the event handlers below.
    mv_DlgEdit = New dlgComboWorks(mv_Combo, mv_TextBox, mv_Section, mv_bInsertValue)
    ' The dialog title gets the field label: for a text box "txtCity" the label "labCity" is
    ' looked up, and its text "&City:" becomes "City".
    mv_DlgEdit.Text &= CType(mv_TextBox.Parent.Controls(lb_tb & mv_TextBox.Name.Replace(cb_e, cs_Null)), Label).Text.Replace(cs_InChar2, cs_Null).Replace(cs_EndChar, cs_Null)

    mv_DlgEdit.ShowDialog()
    ' After the dialog closes, the file is saved and the list is rebuilt from the section's key
    ' names, so the list order follows the section.
    mv_INI.Save(False)
    mv_DlgEdit.Dispose()
    mv_DlgEdit = Nothing

    With mv_Combo
      Try
        .BeginUpdate()
        .Items.Clear()
        .Items.AddRange(mv_Section.KeyNames)
      Finally
        .EndUpdate()
      End Try
    End With
  End Sub

  Private Sub _mv_DlgEdit_AppendText(strText As String) Handles mv_DlgEdit.AppendText
    mv_TextBox.SelectedText = strText
  End Sub
  Private Sub _mv_DlgEdit_ChangeInsert(val As Boolean) Handles mv_DlgEdit.ChangeInsert
    mv_bInsertValue = val
    ' CInt(True) is -1, so the setting is stored as "-1" or "0".
    mv_INI(cv, True)(cs_InsertValue) = CStr(CInt(mv_bInsertValue))
  End Sub
  Private Sub _mv_DlgEdit_ReplaceText(strText As String) Handles mv_DlgEdit.ReplaceText
    mv_TextBox.Text = strText
  End Sub
  Private Sub _mv_DlgEdit_SetCombobox_Text(strText As String) Handles mv_DlgEdit.SetCombobox_Text
    ' The internal flag is raised while the combo text is set, so a resulting selection change
    ' does not re-apply a favorite. If the flag is already raised, it is left raised.
    If Not mv_bInternWorks Then
      mv_bInternWorks = True
      mv_Combo.Text = strText : mv_bInternWorks = False
    Else
      mv_Combo.Text = strText
    End If
  End Sub
End Class
