Imports RenraRia.Types

Public Class SimpleTextWorks
    Inherits BaseWorks

    ' Dies ist die Klasse für alle Textbox-Dialog-Funktionen

#Region "Eigenschaften"
    Private WithEvents mv_TextBox As TextBox
    Private _WPDragTextBox As RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropTextBox
#End Region  ' Eigenschaften

#Region "Konstruktor"
    ' ****************************************************************
    ' Konstruktor
    ' Parameter: ByVal txtbox As TextBox  Die TextBox, die dann von der Klasse gesteuert wird
    '            ByVal chkbox as CheckBox Die neben dem Dialog
    ' ****************************************************************
    Public Sub New(ByVal txtbox As TextBox, ByVal chkbox As CheckBox)
        mv_TextBox = txtbox
        _WPDragTextBox = New RenraRia.Dialog.Routinen.DragDropBasics.WPDragDropTextBox(txtbox)
        mv_ControlName = mv_TextBox.Name
        mv_CheckBox = chkbox
        With mv_TextBox
            ' The bold font is copied once from the box's font at construction time.
            Me.mv_DirtyFont = New Font(.Font.Name, .Font.Size, FontStyle.Bold, .Font.Unit)
            Me.mv_Name = .Name
        End With
    End Sub
#End Region  ' Konstruktor

#Region "Ancestor-Überschreibungen"
    ' ****************************************************************
    ' Ancestor.LoadFromIPTC 
    ' ****************************************************************
    Public Overrides Sub LoadFromIPTC(Optional ByVal pv_bReadOrgValue As Boolean = True)

        ' When the caller does not ask for the stored values, an edited box keeps the user's text
        ' instead of being overwritten.
        If (Not pv_bReadOrgValue) And Me.mv_Dirty Then Return

        Dim sValues As String()
        Dim bFound As Boolean = False

        ' Neues sValues-Array dimensionieren, falls Anzahl TagNrs geändert ist
        ReDim sValues(mv_IPTCTags.GetUpperBound(0))

        ' Suche alle gewünschten Tags und übernimm sie in sValues
        For i As Integer = 0 To mv_IPTCTags.GetUpperBound(0)
            With mv_IPTCTags(i)
                ' Wenn Tag vorhanden, Wert auslesen
                If TypeOf mv_IPTCTags(i) Is IPTCImportTag Then bFound = True
                ' Value types not listed here leave their slot in sValues unset.
                Select Case mv_IPTCTags(i).ValueType
                    Case IPTCValueType.Binary
                        sValues(i) = CType(.Value, Binary).getASCIIZ
                    Case IPTCValueType.String, IPTCValueType.UShort, IPTCValueType.Byte
                        sValues(i) = CStr(.Value)
                    Case IPTCValueType.Date
                        sValues(i) = CType(.Value, Date).ToLongDateString
                    Case IPTCValueType.UTCDateTime
                        sValues(i) = CType(.Value, UTCDateTime).ToString
                End Select
            End With
        Next

        ' **********************************
        ' Textfeld beschriften.
        ' **********************************
        mv_bInternWorks = True
        ' mv_bInternWorks is set before writing Text, so the TextChanged this causes does not mark
        ' the box dirty.
        With mv_TextBox
            .Text = Join(sValues, mv_MultiTagDemiliter)
            ' Wenn mindestens ein Tag vorhanden, dann Box weiss, sonst Box azurblau.
            If bFound Then
                .BackColor = SystemColors.Window
            Else
                ' bedeutet, dass es keinen Urwert gibt...
                .BackColor = System.Drawing.Color.MediumAquamarine
            End If
        End With
        ' Jetzt arbeitet die Klasse wieder selbständig
        mv_bInternWorks = False
        ' Und bordert dirty-flag
        If mv_Dirty Then Me.Dirty = False
        Erase sValues
    End Sub

    ' ****************************************************************
    ' Überschreibt die BaseWorks-Methode ReadFromDialog() in dem das Value
    '   in den neuen Syntax umgewandelt wird als "[ ][a][b][c][ ]"
    ' Erstelldatum: 11.04.2008        Stand: 19.07.2023
    ' ****************************************************************
    Public Overrides Sub ReadFromDialog()
        ' Wert aus TextFeld aufnehmen, String in Array umwandeln
        ReDim mv_DialogValue(-1)
        With mv_TextBox
            ' Empty text leaves mv_DialogValue as an empty array.
            If .TextLength > 0 Then
                ' A single-entry tag keeps the whole text as one value without splitting. For
                ' types other than Binary and String the array stays empty.
                If IPTCTag.UnoEntry(mv_TagNr(0), mv_TagNr(1)) Then
                    Select Case IPTCTag.ValueType(mv_TagNr(0), mv_TagNr(1))
                        Case IPTCValueType.Binary, IPTCValueType.String
                            ReDim mv_DialogValue(0)
                            mv_DialogValue(0) = .Text
                        Case Else
                            ' else lasse das Array bei "leer" stehen
                    End Select
                Else
                    ' The text is split on the trimmed delimiter and each piece is trimmed
                    ' afterwards. With a delimiter of ", ", the text "a , b,c" gives "a", "b" and
                    ' "c". Empty pieces are kept, so "a,,b" gives three entries.
                    mv_DialogValue = .Text.Split(New String() {Me.mv_MultiTagDemiliter.Trim}, StringSplitOptions.None)
                    ' jetzt Trimmen!
                    For c As Integer = 0 To mv_DialogValue.GetUpperBound(0)
                        mv_DialogValue(c) = mv_DialogValue(c).Trim
                    Next
                End If
            End If
        End With

        MyBase.ReadFromDialog()

    End Sub

    ' ****************************************************************
    ' Überschreibt die BaseWorks-Methode SaveToIPTC() für die TextBoxen
    ' ****************************************************************
    Public Overrides Sub SaveToIPTC()
        ' Reads the box first so the save uses the current text.
        Me.ReadFromDialog()
        If mv_TextBox.BackColor = System.Drawing.Color.MediumAquamarine Then
            mv_TextBox.BackColor = SystemColors.Window
        End If
        ' After saving, the box goes back to the normal font and no longer shows the bold edit
        ' marker.
        mv_TextBox.Font = System.Windows.Forms.Control.DefaultFont
        MyBase.SaveToIPTC()
    End Sub

    ''' <summary>
    ''' Weist Werte ohne Effekt auf Dialog dem Dialog zu (z.B. Dirty-Case).
    ''' </summary>
    ''' <param name="pv_sValues"></param>
    ''' <param name="pv_bOutputAnyway"></param>
    Public Overrides Sub SetValues(ByVal pv_sValues() As String, Optional ByVal pv_bOutputAnyway As Boolean = False)
        ' Values are only applied when the checkbox next to the field is ticked or
        ' pv_bOutputAnyway is set.
        If Not (pv_bOutputAnyway OrElse mv_CheckBox.Checked) Then Exit Sub
        Try
            Dirty = True
            mv_TextBox.Text = String.Join(mv_MultiTagDemiliter, pv_sValues)
            mv_TextBox.SelectionLength = 0
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Löscht Dialog. Wird überschrieben, da Algorithmus komplexer als Mehrfachwerte leeren.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        mv_bInternWorks = True 'verhindert überflüssiges dirty-setzen
        mv_TextBox.Text = "" 'leeren
        ' After clearing, the box counts as unedited, which also resets its font.
        If mv_Dirty Then
            Me.Dirty = False
        End If
        If mv_TextBox.BackColor = System.Drawing.Color.MediumAquamarine Then
            mv_TextBox.BackColor = SystemColors.Window
        End If
        ' schliesslich alle Eventhandler reaktivieren
        mv_bInternWorks = False
    End Sub

    ''' <summary>
    ''' Textbox Selektionslänge löschen.
    ''' </summary>
    Public Overrides Sub ClearSelection()
        Me.mv_TextBox.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Überschreibung der Dirty property
    ''' </summary>
    ''' <value>True oder False</value>
    ''' <returns>derzeitigen Wert von mv_dirty</returns>
    ''' <remarks>Ändert auch die Font und den Backcolor
    ''' </remarks>
    Public Overrides Property Dirty() As Boolean
        Get
            Return mv_Dirty
        End Get
        Set(ByVal value As Boolean)
            MyBase.Dirty = value
            With mv_TextBox
                ' mv_Dirty is read after the base setter has stored the new value, so the font
                ' follows that value.
                If mv_Dirty Then
                    ' dirty geworden - fett setzen
                    .Font = mv_DirtyFont
                Else
                    ' clean geworden
                    If .BackColor = System.Drawing.Color.MediumAquamarine Then
                        ' Wenn er clean wird, den Azurblau entfernen.
                        .BackColor = SystemColors.Window
                    End If
                    .Font = System.Windows.Forms.Control.DefaultFont
                End If
            End With
        End Set
    End Property

#End Region

#Region "Dialog-Events"
    ' ****************************************************************
    ' Handlers
    ' ****************************************************************

#Region "Key-Handler"

    Private Sub mv_TextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mv_TextBox.KeyDown
        ' KeyData includes the modifier keys, so these cases only match the exact key combination,
        ' for example Enter without Shift.
        Select Case e.KeyData
            Case Keys.Control + Keys.Space
                If Not mv_AutoComplete Is Nothing Then
                    If Not mv_AutoComplete.Active Then
                        If Not mv_AutoCompleteExif.Active Then
                            mv_AutoComplete.AutoText(mv_TextBox) ' Hier nehmen wir sozusagen die Daten aus dem anderen 
                        End If
                    End If
                End If
                ' Ctrl+Space is always consumed, so no space is typed even when no autocompletion
                ' runs.
                e.Handled = True
                e.SuppressKeyPress = True
            Case Keys.Enter
                ' Enter first closes an open autocompletion list. Only when no list is open does
                ' it move to the next field.
                If Not mv_AutoComplete Is Nothing Then
                    If mv_AutoComplete.UserActive Then
                        mv_AutoComplete.UserActive = False
                        Exit Sub
                    End If
                End If
                If Not mv_AutoComplete Is Nothing Then
                    If mv_AutoCompleteExif.UserActive Then
                        mv_AutoCompleteExif.UserActive = False
                        Exit Sub
                    End If
                End If
                e.Handled = True
                e.SuppressKeyPress = True
                ' Moves forward among tab stops, including nested controls, and does not wrap
                ' around at the end.
                CType(sender, Control).Parent.SelectNextControl(CType(sender, Control), True, True, False, False)
            ' Up and Down belong to an open autocompletion list. Otherwise they go to mv_KeySub,
            ' and the focus then returns to this box.
            Case Keys.Up, Keys.Down
                If Not mv_AutoComplete Is Nothing Then
                    If mv_AutoComplete.Active Then Exit Sub
                End If
                If Not mv_AutoComplete Is Nothing Then
                    If mv_AutoCompleteExif.Active Then Exit Sub
                End If
                mv_KeySub(e.KeyData, Me)
                CType(sender, Control).Focus()
        End Select

    End Sub

    Private Sub mv_TextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mv_TextBox.KeyPress
        ' The delimiter key runs eoc and "%" runs eoe, but only while no autocompletion is active.
        ' The typed character itself is not suppressed.
        Select Case Asc(e.KeyChar)
            Case Asc(mv_ReplaceDelimiter)
                If Not mv_AutoComplete Is Nothing Then
                    If Not mv_AutoComplete.Active Then
                        If Not mv_AutoCompleteExif.Active Then
                            StartAutoComplete(Me.mv_TextBox, True)
                        End If
                    End If
                End If
            Case Asc("%")
                If Not mv_AutoComplete Is Nothing Then
                    If Not mv_AutoComplete.Active Then
                        If Not mv_AutoCompleteExif.Active Then
                            StartExifAutoComplete(mv_TextBox, True)
                        End If
                    End If
                End If
        End Select
    End Sub

#End Region ' Key-Handler

    Private Sub mv_TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mv_TextBox.TextChanged
        ' Only edits made by the user mark the box dirty.
        If Not mv_bInternWorks Then
            ' Setze dirty...
            Me.Dirty = True
        End If
    End Sub

#End Region  ' Dialog-Events

#Region "Hilfsfunktionen"
    ' ****************************************************************
    ' Hilfsfunktionen 
    ' ****************************************************************
    Public Overrides Sub BeginUpdate()
        ' Each BeginUpdate must be paired with an EndUpdate, otherwise layout stays suspended.
        mv_TextBox.SuspendLayout()
    End Sub
    Public Overrides Sub EndUpdate()
        mv_TextBox.ResumeLayout()
    End Sub
#End Region
End Class
