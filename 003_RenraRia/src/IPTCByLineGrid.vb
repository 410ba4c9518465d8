' A Windows Forms user control that edits IPTC by-line title (dataset 2:85) and by-line (2:80)
' pairs in a DataGridView, one pair per row. Row 0 is a frozen row of two favourite combo cells
' plus image button cells, rows from 1 up to the row before the grid's last row hold data, and the
' last row is left out of every loop. LoadFromIPTC fills the rows from the tags given through
' AddIPTCTag, ReadFromDialog copies complete rows into two parallel lists, and SaveToIPTC or
' SaveToIPTCByReference rewrites the tags from those lists after expanding %-variables through
' ReplaceTagVars. The Dirty property is the shared change flag: it sets bold styling and calls the
' DirtyAction callback, while _bInternWorks stops the control's own rebuilds from counting as
' edits. UI strings come from a shared table that an INI localization section can replace, with
' built-in German and English tables as defaults.
Imports RenraRia.Dialog
Imports RenraRia.Grid
Imports RenraRia.Types
Imports RenraRia.Picture

Partial Public Class IPTCByLineGrid
    Implements IPTCControlWorks, RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' The integer value of each member is its position in _Resources and in the arrays from
    ''' GetLocalResources, and its name is the key read from the localization section, so a new
    ''' member needs a new array entry at the same position in both built-in tables.
    ''' </summary>
    Public Enum ResourceIndex
        DefaultByLineTitle = 0
        DefaultByLineTitleFavorites
        IPTCByLineTitle
        IPTCByLine
        MessageJISNotSupported
    End Enum
    ''' <summary>
    ''' Used as the section name when a localization section is loaded; it is declared before
    ''' _Resources, so shared initialization has set it by the time LoadResources reads it.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "IPTCByLineGrid"
    ''' <summary>
    ''' Filled once by the shared initializer through LoadResources and replaced later only by
    ''' SetCultureData or SetCurrentCultureName; it is shared by every instance, and the constructor
    ''' copies values out of it at creation time.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()
#Region "Vars"
    ''' <summary>
    ''' The combo cell in row 0, column 2, whose items are the by-line favourites; Load and Save
    ''' persist them, and clicking column 3 of a data row adds that row's by-line.
    ''' </summary>
    Private WithEvents _FavoriteByLine As DataGridViewComboBoxCell
    ''' <summary>
    ''' The combo cell in row 0, column 0, with the title favourites; it starts from the comma list
    ''' in the resource table and grows when column 1 of a data row is clicked.
    ''' </summary>
    Private WithEvents _FavoriteTitle As DataGridViewComboBoxCell
    ''' <summary>
    ''' A copy of the grid's default style with a bold font, given to cells 0 and 2 of data rows
    ''' while the control is dirty and on values written by the Exif button.
    ''' </summary>
    Private _DirtyCellStyle As DataGridViewCellStyle
    ''' <summary>
    ''' The data row that favourite picks and the Exif button write to; CellEnter never sets it to
    ''' 0, and DeleteGrid resets it to -1, which the users of this field map to the grid's last row.
    ''' </summary>
    Private _ActualRow As Integer = -1
    ''' <summary>
    ''' The editing control of the cell being edited, stored by CollectActiveEditorControl; being
    ''' WithEvents, assigning it hooks SelectionChangeCommitted, and CellEndEdit sets it back to
    ''' Nothing.
    ''' </summary>
    Private WithEvents _EditComboBox As ComboBox

    ''' <summary>
    ''' The text editor of the current cell; assigning it hooks the KeyDown and KeyPress handlers
    ''' that drive autocompletion, and it is cleared again when editing ends.
    ''' </summary>
    Private WithEvents _EditTextBox As TextBox
    Private _DefaultByLineTitle As String

    ''' <summary>
    ''' True only after SetReplaceReferenz got a non-null section; it gates both the autocomplete
    ''' popups and the %-variable expansion in ReplaceTagVars.
    ''' </summary>
    Protected _ReplaceAction As Boolean = False
    Protected _ReplaceDelimiter As String = Chr(34)
    Protected _ReplaceINISection As INI.Section
    ''' <summary>
    ''' Holds "row;column" of the current text editor, for example "3;2", and AutoCompleteDirty
    ''' compares it with the autocomplete's own control name.
    ''' </summary>
    Protected _ControlName As String = ""
    Protected WithEvents _AutoComplete As AutoComplete = Nothing
    Protected WithEvents _AutoCompleteExif As AutoComplete = Nothing
    ''' <summary>
    ''' True while the control changes the grid itself, so that CellValueChanged and Grid_Sorted do
    ''' not mark those changes as user edits.
    ''' </summary>
    Protected _bInternWorks As Boolean = False
    Protected _Dirty As Boolean = False
    Protected _DirtySub As DirtyAction = Nothing
    Protected _KeySub As KeyAction = Nothing
    Protected mv_Name As String = ""
    ''' <summary>
    ''' Starts as an empty array with upper bound -1; AddIPTCTag grows it one element at a time and
    ''' LoadFromIPTC reads it in order.
    ''' </summary>
    Protected _IPTCTags As IPTCTag() = New IPTCTag(-1) {}
    Protected _IPTC As IPTC = Nothing
    Protected _Exif As Tiff = Nothing
    ''' <summary>
    ''' Record and dataset pair handed to the IPTCTag constructor for titles, matching the literals
    ''' 2 and 85 used when tags are read or deleted.
    ''' </summary>
    Protected _TagNrByLineTitle As Byte() = {2, 85}
    ''' <summary>
    ''' Record and dataset pair for by-lines, matching the literals 2 and 80 used elsewhere in this
    ''' class.
    ''' </summary>
    Protected _TagNrByLine As Byte() = {2, 80}
    Protected _CheckBox As System.Windows.Forms.CheckBox = Nothing
    Protected _ExifDefined As Boolean = False
    ''' <summary>
    ''' Together with _ExifTag this picks the Exif value the button inserts; both are set by
    ''' SetExifTagNr, which also sets _ExifDefined.
    ''' </summary>
    Protected _ExifPage As ListWorks_ExifPages = ListWorks_ExifPages.Page0
    Protected _ExifTag As ExifTag = ExifTag.VersionID
    ''' <summary>
    ''' Keeps the raw value of the last tag read by GetExifValue.
    ''' </summary>
    Protected _ExifValue As Object = Nothing
    ''' <summary>
    ''' Parallel to _DialogByLineTitleValues: ReadFromDialog adds to both lists together, so index i
    ''' in each belongs to the same grid row.
    ''' </summary>
    Protected _DialogByLineValues As New List(Of String)
    Protected _DialogByLineTitleValues As New List(Of String)
    ''' <summary>
    ''' Set by ReadFromDialog when a row has an empty title or by-line; the save methods then keep
    ''' the tags already stored and add the grid's pairs after them instead of replacing them.
    ''' </summary>
    Protected _bAppendValue As Boolean = False
#End Region

#Region "Sub &Function"
#Region "Localization"
    ''' <summary>
    ''' Assigned inside LoadResources during shared initialization; having no initializer of its
    ''' own, it keeps that value.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    Private Shared _CurrentCultureName As String
    ' Lokalisierungsroutine, um Sprachressourcen aus der ini-Datei und/oder der Programm-Assembly zu laden.
    Public Shared Function GetLocalResources(ByVal lang As String, ByRef actCultureName As String) As String()
        Dim ret As String()
        If Strings.Left(lang, 2) = "de" Then
            ret = { _
                 "Bildinhalt",
                 "Bildinhalt,Bildrechte", ' Favoriten BildRechte
                 "Creator",
                 "by-line",
                 "Texteingaben mit UNICODE werden von Ihrem Betriebssystem nicht unterstützt!"
            }
            actCultureName = "de"
        Else
            ' Defaultwerte wichtig, falls der Benutzer ini-Datei löscht!
            ret = { _
                 "Imagecontent",
                 "Imagecontent,Copyrights", ' Favorites Copyrights
                 "Creator",
                 "by-line",
                "Text-entries with UNICODE are not supported by your OS!"
            }
            actCultureName = ""
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Loads the section for the application culture when a language resource exists and fills any
    ''' missing names from the built-in table, recording the culture. Without a section it returns
    ''' the built-in table, passing _CurrentCultureName by reference so it ends up as "de" or "".
    ''' </summary>
    Private Shared Function LoadResources() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim Section As INI.Section
        Dim CultureName As String = My.Application.Culture.Name
        If (_LocalizationBase IsNot Nothing) Then
            Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If (Section IsNot Nothing) Then
                _CurrentCultureName = CultureName
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Resource keys in enum order, the same names LoadLocalizationFromSection uses.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' The two cultures with built-in tables: "de" and the neutral default "".
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"de", ""}
    End Function

    ''' <summary>
    ''' Prefers the culture recorded by the last load; before any load it is worked out from the
    ''' application culture the same way GetLocalResources chooses its table.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If (_CurrentCultureName IsNot Nothing) Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("de") Then Return "de"
        Return ""
    End Function

    ''' <summary>
    ''' Gives a copy of the live table so a caller cannot change it in place; with no table loaded
    ''' it falls back to the built-in one, and it always reports success.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef Names As String(), ByRef Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If (_Resources IsNot Nothing) Then
            Values = CType(_Resources.Clone(), String())
        Else
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in table for the culture and overwrites only entries whose name parses
    ''' as a ResourceIndex member, so unknown names are skipped and unnamed entries keep defaults.
    ''' Example: Names {"IPTCByLine"} with Values {"x"} replaces index 3 only. Values must have at
    ''' least as many entries as Names.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String, ByVal Names As String(), ByVal Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim NewResources As String() = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To Names.GetUpperBound(0)
            Dim Index As ResourceIndex
            If [Enum].TryParse(Of ResourceIndex)(Names(i), Index) Then NewResources(CInt(Index)) = Values(i)
        Next
        _CurrentCultureName = CultureName
        _Resources = NewResources
        Return True
    End Function

    ''' <summary>
    ''' Tries the INI section first and falls back to the built-in table. Instances already built
    ''' keep the default title and favourites copied in their constructor; only later reads of
    ''' _Resources see the change.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        Dim Section As INI.Section = Nothing
        If _LocalizationBase IsNot Nothing Then Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
        If Section IsNot Nothing Then
            _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            If _Resources IsNot Nothing Then
                _CurrentCultureName = CultureName
                Exit Sub
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub
#End Region

    ''' <summary>
    ''' Builds row 0 from the two favourite combo cells, each followed by an image button cell with
    ''' a control-coloured background, and freezes it. The grid's columns must already exist with
    ''' four columns: 0 title, 1 title button, 2 by-line, 3 by-line button. The default title is
    ''' copied from the resource table here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        _DefaultByLineTitle = _Resources(ResourceIndex.DefaultByLineTitle)

        Dim gridrow As New DataGridViewRow
        _FavoriteTitle = New DataGridViewComboBoxCell
        _FavoriteTitle.Items.AddRange(_Resources(ResourceIndex.DefaultByLineTitleFavorites).Split(","c))
        _FavoriteByLine = New DataGridViewComboBoxCell
        gridrow.Cells.Add(_FavoriteTitle)
        gridrow.Cells.Add(New ColorButtonCell With {.ValueType = GetType(System.Drawing.Image), .Value = My.Resources.write, .Style = New DataGridViewCellStyle With {.BackColor = System.Drawing.SystemColors.Control}})
        gridrow.Cells.Add(_FavoriteByLine)
        gridrow.Cells.Add(New ColorButtonCell With {.ValueType = GetType(System.Drawing.Image), .Value = My.Resources.write, .Style = New DataGridViewCellStyle With {.BackColor = System.Drawing.SystemColors.Control}})
        gridrow.Frozen = True
        gridrow.Tag = True
        Grid.Rows.Add(gridrow)

        ' The grid's last row gets the arrow image on both button cells.
        With Grid.Rows.Item(Grid.RowCount - 1)
            .Cells.Item(1).Value = My.Resources.ArrowGreenRight
            .Cells.Item(3).Value = My.Resources.ArrowGreenRight
        End With
        _DirtyCellStyle = Grid.DefaultCellStyle.Clone
        _DirtyCellStyle.Font = New System.Drawing.Font(_DirtyCellStyle.Font, System.Drawing.FontStyle.Bold)

        ' The button columns stay hidden until btnEdit is checked.
        Grid.Columns(1).Visible = False
        Grid.Columns(3).Visible = False
        ' Hooked by AddHandler rather than Handles, so a user sort of the rows reaches
        ' Grid_Sorted.
        AddHandler Grid.Sorted, AddressOf Grid_Sorted
    End Sub

    ' Die Reihenfolge der Zeilen ist die der Einträge im IPTC: eine neue Sortierung ist eine Änderung.
    Private Sub Grid_Sorted(ByVal sender As Object, ByVal e As EventArgs)
        ' Sorts made by the control itself do not count as edits.
        If Not _bInternWorks Then Dirty = True
    End Sub

    ''' <summary>
    ''' Runs whenever a cell shows its editor. Both fields are cleared first so only the current
    ''' kind of editor stays hooked. The combo's Tag keeps the column being edited, which the
    ''' selection handler later uses as target column in the data row.
    ''' </summary>
    Private Sub CollectActiveEditorControl(ByVal sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles Grid.EditingControlShowing
        _EditComboBox = Nothing
        _EditTextBox = Nothing
        Select Case True
            Case (TypeOf e.Control Is ComboBox)
                _EditComboBox = CType(e.Control, ComboBox)
                _EditComboBox.Tag = Grid.CurrentCell.ColumnIndex
            Case (TypeOf e.Control Is TextBox)
                _EditTextBox = CType(e.Control, TextBox)
                _EditTextBox.Name = Grid.CurrentCell.RowIndex.ToString & ";" & Grid.CurrentCell.ColumnIndex.ToString
                _ControlName = _EditTextBox.Name
        End Select
    End Sub

    ' Bearbeiten einer ComboBox für Titel und Textzeile
    Private Sub Grid_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Grid.CellClick
        If (e.RowIndex = -1) Then Exit Sub
        If (e.RowIndex = 0) Then
            If (e.ColumnIndex = -1) Then Exit Sub
            Select Case e.ColumnIndex
                Case 0, 2
                    ' Prüfen, ein ComboBoxCell ??
                    Dim CurrentCombo As DataGridViewComboBoxCell = TryCast(Grid.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewComboBoxCell)
                    ' Only a combo cell is edited here; any other cell type at these positions is
                    ' left alone.
                    If (CurrentCombo Is Nothing) Then Exit Sub
                    Grid.CurrentCell = Grid.Rows(0).Cells(e.ColumnIndex)
                    ' Entering edit mode and then setting DroppedDown opens the list on the first
                    ' click.
                    Grid.BeginEdit(False)

                    Dim o As ComboBox = CType(Grid.EditingControl, ComboBox)
                    o.DroppedDown = True
                    o = Nothing
                Case 1
                    ' Edit Favoriten für BylineTitle
                    Dim Cell As DataGridViewComboBoxCell = CType(Grid.Rows(0).Cells(0), DataGridViewComboBoxCell)
                    ' Sized from the item count, so an empty list gives an array with upper bound
                    ' -1 and the dialog gets no values.
                    Dim NewValues(Cell.Items.Count - 1) As String
                    Cell.Items.CopyTo(NewValues, 0)
                    ' The items are cleared before the dialog is shown and then replaced by
                    ' whatever list the dialog returns.
                    Cell.Items.Clear()
                    ' The title resource is passed as the dialog caption and the built-in title
                    ' favourites as default list; the by-line editor below gets an empty default
                    ' list.
                    Cell.Items.AddRange(EditDialog.EditList(Me.FindForm, NewValues, _Resources(ResourceIndex.IPTCByLineTitle), _Resources(ResourceIndex.DefaultByLineTitleFavorites).Split(","c), True, 32, True, False))
                    Cell = Nothing
                Case 3
                    ' Edit Favoriten für Byline
                    Dim Cell As DataGridViewComboBoxCell = CType(Grid.Rows(0).Cells(2), DataGridViewComboBoxCell)
                    Dim NewValues(Cell.Items.Count - 1) As String
                    Cell.Items.CopyTo(NewValues, 0)
                    Cell.Items.Clear()
                    Cell.Items.AddRange(EditDialog.EditList(Me.FindForm, NewValues, _Resources(ResourceIndex.IPTCByLine), New String() {}, True, 32, True, False))
                    Cell = Nothing
                Case Else
                    Exit Sub
            End Select
        Else
            Select Case e.ColumnIndex
                Case 1
                    ' Titel in die Favoriten übernehmen
                    Dim Title As String = CStr(Grid.Rows(e.RowIndex).Cells(0).Value)
                    If String.IsNullOrEmpty(Title) Then Exit Sub
                    ' Contains keeps duplicates out of the favourites; comparison is that of the
                    ' item collection.
                    If (Not _FavoriteTitle.Items.Contains(Title)) Then _FavoriteTitle.Items.Add(Title)
                Case 3
                    ' Textzeile in die Favoriten übernehmen
                    Dim Line As String = CStr(Grid.Rows(e.RowIndex).Cells(2).Value)
                    If String.IsNullOrEmpty(Line) Then Exit Sub
                    If (Not _FavoriteByLine.Items.Contains(Line)) Then _FavoriteByLine.Items.Add(Line)
            End Select
        End If
    End Sub

    Private Sub Grid_CellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Grid.CellEnter
        ' Entering row 0 keeps the remembered data row, so a favourite picked in row 0 still lands
        ' in the row the user came from.
        If (e.RowIndex = 0) Then Exit Sub
        _ActualRow = e.RowIndex
    End Sub

    Private Sub Grid_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellLeave
        If (e.RowIndex <> 0) Then _ActualRow = e.RowIndex
        ' Leaving any cell commits its pending edit.
        Grid.EndEdit()
    End Sub

    Private Sub Grid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        Select Case e.RowIndex
            Case 0
                Try
                    ' After a favourite edit in row 0, focus goes back to the same column of the
                    ' remembered data row; the Try swallows the failure when _ActualRow is -1 or
                    ' out of range.
                    Grid.CurrentCell = Grid.Rows(_ActualRow).Cells(e.ColumnIndex)
                Catch ex As Exception
                End Try
        End Select
        _EditComboBox = Nothing
        _EditTextBox = Nothing
    End Sub

    Private Sub Grid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellValueChanged
        ' Values written by the control itself are not edits.
        If (_bInternWorks) Then Exit Sub
        ' Only the first change runs the setter's callback and restyling; later changes return at
        ' once.
        If (_Dirty) Then Exit Sub
        Dirty = True
    End Sub

    ''' <summary>
    ''' Every row add, including those made by the user typing into the last row, gives the grid's
    ''' last row the arrow image on both button cells; e.RowIndex and e.RowCount are not used for
    ''' choosing the row.
    ''' </summary>
    Private Sub Grid_RowsAdded(ByVal sender As Object, ByVal e As DataGridViewRowsAddedEventArgs) Handles Grid.RowsAdded
        If (e.RowIndex = -1) Then Exit Sub
        With DirectCast(sender, System.Windows.Forms.DataGridView).Rows
            Dim actRow As DataGridViewRow = .Item(Grid.RowCount - 1)
            With DirectCast(actRow.Cells(1), ColorButtonCell)
                .Style.BackColor = System.Drawing.SystemColors.Control
                .ValueType = GetType(System.Drawing.Image)
                .Value = My.Resources.ArrowGreenRight
            End With
            With DirectCast(actRow.Cells(3), ColorButtonCell)
                .Style.BackColor = System.Drawing.SystemColors.Control
                .ValueType = GetType(System.Drawing.Image)
                .Value = My.Resources.ArrowGreenRight
            End With
            actRow = Nothing
        End With
    End Sub

    Private Sub Grid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Grid.KeyDown
        Dim KeyData As Keys = e.KeyData
        Select Case KeyData
            Case Keys.Delete
                ' Delete removes selected rows only when no cell is being edited, so inside an
                ' editor the key goes no further. Dirty is still set in both cases and the key
                ' press is consumed.
                If (Not Grid.IsCurrentCellInEditMode) Then DeleteSelected()
                Dirty = True
                e.Handled = True
                e.SuppressKeyPress = True
                Exit Sub
            ' KeyData holds the key plus modifier flags, so this matches only Ctrl+Up exactly;
            ' Ctrl+Shift+Up does not match.
            Case Keys.Up Or Keys.Control
                ' A pending edit is committed before the row moves, so the typed text moves with
                ' it.
                If (Grid.IsCurrentCellInEditMode) Then Grid.EndEdit()
                Routinen.DataGridView.MoveUp(Grid)
                Dirty = True
                e.Handled = True
                e.SuppressKeyPress = True
                Exit Sub
            Case Keys.Down Or Keys.Control
                If (Grid.IsCurrentCellInEditMode) Then Grid.EndEdit()
                Routinen.DataGridView.MoveDn(Grid)
                Dirty = True
                e.Handled = True
                e.SuppressKeyPress = True
                Exit Sub
        End Select
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' Unlike the Delete key, the button relies on DeleteSelected to set Dirty.
        DeleteSelected()
    End Sub

    Private Sub btnUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUp.Click
        Routinen.DataGridView.MoveUp(Grid)
        Dirty = True
    End Sub

    Private Sub btnDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDown.Click
        Routinen.DataGridView.MoveDn(Grid)
        Dirty = True
    End Sub

    Private Sub btnExif_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExif.Click
        ' Writes the configured Exif value, with the default title, into the remembered data row.
        Dim ExifValue As String = GetExifValue(_Exif)
        If (ExifValue Is Nothing) Then Exit Sub
        ' A target that is not a data row becomes the grid's last row. Example: row 0, two data
        ' rows and the last row give RowCount 4; _ActualRow -1 becomes 3.
        If (_ActualRow < 1) OrElse (_ActualRow >= Grid.RowCount - 1) Then _ActualRow = Grid.RowCount - 1
        Try
            Grid.SuspendLayout()
            Dim act As Integer = _ActualRow
            ' When the target is the new row, Rows.Add inserts a row before it at the same index,
            ' so in the example the value lands in the new row 3 and the new row moves to 4.
            If (Grid.Rows(_ActualRow).IsNewRow) Then
                With Grid.Rows(Grid.Rows.Add())
                    With .Cells(1)
                        .Style.BackColor = System.Drawing.SystemColors.Control
                        .ValueType = GetType(System.Drawing.Image)
                        .Value = My.Resources.ArrowGreenRight
                    End With
                    With .Cells(3)
                        .Style.BackColor = System.Drawing.SystemColors.Control
                        .ValueType = GetType(System.Drawing.Image)
                        .Value = My.Resources.ArrowGreenRight
                    End With
                End With
            End If
            ' The saved index is put back after the add.
            _ActualRow = act
            With Grid.Rows(_ActualRow)
                With .Cells(0)
                    .Value = _DefaultByLineTitle
                    .Style = _DirtyCellStyle
                End With
                With .Cells(2)
                    .Value = ExifValue
                    .Style = _DirtyCellStyle
                End With
                Grid.CurrentCell = .Cells(2)
            End With
        Finally
            Grid.ResumeLayout()
            ' The Finally ends the layout suspension and sets Dirty even if writing the cells
            ' failed.
            Dirty = True
        End Try
    End Sub

    Private Sub btnEdit_CheckedChanged(sender As Object, e As EventArgs) Handles btnEdit.CheckedChanged
        ' Toggling the edit button shows or hides both button columns together.
        If DirectCast(sender, ColorButton).Checked Then
            Grid.Columns(1).Visible = True
            Grid.Columns(3).Visible = True
        Else
            Grid.Columns(1).Visible = False
            Grid.Columns(3).Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Writes the picked favourite into the remembered data row, in the column kept in the combo's
    ''' Tag. A negative target becomes the grid's last row, and choosing no item does nothing.
    ''' </summary>
    Private Sub _EditComboBox_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles _EditComboBox.SelectionChangeCommitted
        If (_ActualRow < 0) Then _ActualRow = Grid.RowCount - 1
        Dim combo As ComboBox = CType(sender, ComboBox)
        If combo.SelectedIndex = -1 Then Exit Sub

        Dim Row As DataGridViewRow
        ' While the target is the new row, a row is added before it and the index is read again.
        ' Example: only row 0 and the new row (RowCount 2) with target 1: the added row takes
        ' index 1, the new row moves to 2, and the loop ends.
        Do
            Row = Grid.Rows(_ActualRow)
            If (Not Row.IsNewRow) Then Exit Do
            With Grid.Rows(Grid.Rows.Add())
                With .Cells(1)
                    .Style.BackColor = System.Drawing.SystemColors.Control
                    .ValueType = GetType(System.Drawing.Image)
                    .Value = My.Resources.ArrowGreenRight
                End With
                With .Cells(3)
                    .Style.BackColor = System.Drawing.SystemColors.Control
                    .ValueType = GetType(System.Drawing.Image)
                    .Value = My.Resources.ArrowGreenRight
                End With
            End With
        Loop

        With Row.Cells(CInt(_EditComboBox.Tag))
            .Value = _EditComboBox.SelectedItem
        End With
        Row = Nothing
        ' The editor's selection is cleared after the value has been copied.
        combo.SelectedIndex = -1
        ' Moving the current cell into the data row ends editing of the row-0 combo.
        Grid.CurrentCell = Grid.Rows(_ActualRow).Cells(CInt(_EditComboBox.Tag))
    End Sub
#End Region

#Region "Properties"
#Region "Overrides"
    Public Property GridBackColor As System.Drawing.Color
        Get
            ' Maps straight to the grid's background color.
            Return Grid.BackgroundColor
        End Get
        Set(value As System.Drawing.Color)
            Grid.BackgroundColor = value
        End Set
    End Property
#End Region
#End Region

#Region "Sub &Function"
    ' Reset Dirty rowbackColor
    Private Sub ResetGridCleanRowColor()
        With Grid
            Try
                .SuspendLayout()
                ' Rows 1 to RowCount-2 leave out row 0 and the last row; with only those two rows
                ' present the loop runs 1 To 0 and does nothing.
                For r As Integer = 1 To .RowCount - 2
                    With .Rows(r)
                        .Cells(0).Style = Grid.DefaultCellStyle
                        .Cells(2).Style = Grid.DefaultCellStyle
                    End With
                Next
            Finally
                .ResumeLayout()
            End Try
        End With
    End Sub

    Private Sub ResetGridDirtyRowColor()
        With Grid
            Try
                .SuspendLayout()
                For r As Integer = 1 To .RowCount - 2
                    With .Rows(r)
                        ' Same range as ResetGridCleanRowColor, with the bold style on the title
                        ' and by-line cells.
                        .Cells(0).Style = _DirtyCellStyle
                        .Cells(2).Style = _DirtyCellStyle
                    End With
                Next
            Finally
                .ResumeLayout()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Empties the grid but keeps row 0: the same row object is put back, so its combo cells and
    ''' favourite items stay. _bInternWorks is False when it ends whatever it was before, so callers
    ''' that need suppression afterwards set it again.
    ''' </summary>
    Private Sub DeleteGrid()
        ' Die Grid löschen
        ' Vorher Zeile 0 sichern
        Dim Row As DataGridViewRow = Grid.Rows(0)
        Try
            _bInternWorks = True
            Grid.SuspendLayout()
            Row.Frozen = True
            Grid.Rows.Clear()
            Grid.Rows.Add(Row)
            ' With no data rows left, the remembered target is reset.
            _ActualRow = -1
        Finally
            Grid.ResumeLayout()
            _bInternWorks = False
        End Try
    End Sub

    ' User has selected rows and pressed del-key
    Private Sub DeleteSelected()
        Dim SelectedList As New Generic.List(Of Integer)

        For Each Row As System.Windows.Forms.DataGridViewRow In Grid.SelectedRows
            ' Prüfung ob die Zeile 0 bzw. newRow selektiert wurde
            If Row.Index <= 0 Then Continue For
            If (Row.IsNewRow) Then Continue For
            SelectedList.Add(Row.Index)
        Next
        If (SelectedList.Count = 0) Then
            Exit Sub
        Else

            Dim SelectedArray As Integer() = SelectedList.ToArray
            ' Removing from the highest index down keeps the remaining indexes valid. Example:
            ' selection {5, 2, 3} is sorted to {2, 3, 5} and rows 5, 3 and 2 are removed in that
            ' order.
            Array.Sort(SelectedArray)
            With Grid.Rows
                For index As Integer = SelectedArray.GetUpperBound(0) To 0 Step -1
                    .RemoveAt(SelectedArray(index))
                Next
            End With
        End If
        ' Reached only when at least one row was removed; an empty selection returns above.
        Dirty = True
    End Sub

    ''' <summary>
    ''' Starts the Exif-variable popup on the box only when replacement is switched on.
    ''' </summary>
    Protected Sub SetExifAutoComplete(ByVal Box As TextBox, Optional ByVal bStart As Boolean = True)
        If (_ReplaceAction) Then
            _AutoCompleteExif.Start(Box.FindForm(), Box, bStart)
        End If
    End Sub

    ''' <summary>
    ''' Stops the Exif-variable popup only when replacement is switched on.
    ''' </summary>
    Protected Sub RemoveExifAutoComplete()
        If (_ReplaceAction) Then
            _AutoCompleteExif.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Starts the variable popup on the box only when replacement is switched on.
    ''' </summary>
    Protected Sub SetAutoComplete(ByVal Box As TextBox, Optional ByVal bStart As Boolean = True)
        If (_ReplaceAction) Then
            _AutoComplete.Start(Box.FindForm(), Box, bStart)
        End If
    End Sub

    ''' <summary>
    ''' Stops the variable popup only when replacement is switched on.
    ''' </summary>
    Protected Sub RemoveAutoComplete()
        If (_ReplaceAction) Then
            _AutoComplete.Stop()
        End If
    End Sub

    Private Sub AutoCompleteDirty() _
        Handles _AutoComplete.Dirty
        ' The autocomplete object reports changes by control name, so Dirty events for any editor
        ' other than this grid's current one are ignored.
        If (Not (_AutoComplete.ControlName = _ControlName)) Then Exit Sub
        Dirty = True
    End Sub

    ''' <summary>
    ''' Ctrl+Space asks for completion when no popup is open. Enter first closes a popup the user
    ''' opened and otherwise moves focus to the next control. Up and Down go to the KeyAction
    ''' callback unless a popup is open, so AddKeysEventSub must have been called before then.
    ''' </summary>
    Private Sub _AutoComplete_KeyActions(sender As Object, e As KeyEventArgs) Handles _EditTextBox.KeyDown
        Dim KeyData As Keys = e.KeyData
        Select Case KeyData
            Case Keys.Space Or Keys.Control
                If (_AutoComplete IsNot Nothing) Then
                    If (Not _AutoComplete.Active) AndAlso (Not _AutoCompleteExif.Active) Then
                        _AutoComplete.AutoText(_EditTextBox)
                    End If
                End If
                e.Handled = True
                e.SuppressKeyPress = True
                Exit Sub
            Case Keys.Enter
                ' Autocomplete mit Enter abstellen 
                If (_AutoComplete IsNot Nothing) Then
                    If (_AutoComplete.UserActive) Then
                        _AutoComplete.UserActive = False
                        Exit Sub
                    End If
                End If
                If (_AutoComplete IsNot Nothing) Then
                    If (_AutoCompleteExif.UserActive) Then
                        _AutoCompleteExif.UserActive = False
                        Exit Sub
                    End If
                End If
                e.Handled = True
                e.SuppressKeyPress = True
                ' The parent of the editor is used to move focus forward to the next tab stop
                ' without wrapping around.
                DirectCast(sender, Control).Parent.SelectNextControl(DirectCast(sender, Control), True, True, False, False)
                Exit Sub
            Case Keys.Up, Keys.Down
                If (_AutoComplete IsNot Nothing) Then
                    If (_AutoComplete.Active) Then Exit Sub
                End If
                If (_AutoComplete IsNot Nothing) Then
                    If (_AutoCompleteExif.Active) Then Exit Sub
                End If
                ' The callback gets the key data and this control.
                _KeySub.Invoke(e.KeyData, Me)
                DirectCast(sender, Control).Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Typing the replace delimiter (double quote unless SetReplaceReferenz set another) opens the
    ''' variable popup, and typing % opens the Exif-variable popup, unless a popup is already open.
    ''' Only the delimiter's first character is compared.
    ''' </summary>
    Private Sub _AutoComplete_KeyPressActions(sender As Object, e As KeyPressEventArgs) Handles _EditTextBox.KeyPress
        Dim Mychar As Integer = Asc(e.KeyChar)
        Select Case Mychar
            Case Asc(_ReplaceDelimiter)
                ' Systemvariable tag
                If (_AutoComplete IsNot Nothing) Then
                    If (_AutoComplete.Active) Then Exit Sub
                    If (_AutoCompleteExif.Active) Then Exit Sub
                    SetAutoComplete(_EditTextBox, True)
                End If
            Case Asc("%"c)
                ' Exif-Variable
                If (_AutoComplete IsNot Nothing) Then
                    If (_AutoComplete.Active) Then Exit Sub
                    If (_AutoCompleteExif.Active) Then Exit Sub
                    SetExifAutoComplete(_EditTextBox, True)
                End If
        End Select
    End Sub

    Public Sub AddDirtyEventSub(ByVal DirtySub As DirtyAction) Implements IPTCControlWorks.AddDirtyEventSub
        ' One callback only; each call replaces the previous one.
        _DirtySub = DirtySub
    End Sub

    Public Sub AddKeysEventSub(ByVal KeySub As KeyAction) Implements IPTCControlWorks.AddKeysEventSub
        ' One callback only; each call replaces the previous one.
        _KeySub = KeySub
    End Sub

    ' CheckBox <-> Autosave - Änderungsprüfung
    Public Property CheckBox As System.Windows.Forms.CheckBox
        Get
            Return _CheckBox
        End Get
        Set(value As System.Windows.Forms.CheckBox)
            _CheckBox = value
        End Set
    End Property

    ''' <summary>
    ''' A null section switches replacement off and resets the delimiter to a double quote;
    ''' otherwise replacement is on with the given delimiter and autocomplete object.
    ''' </summary>
    Public Sub SetReplaceReferenz(RepTitle As AutoComplete, INISection As INI.Section, delimiter As String) Implements IPTCControlWorks.SetReplaceReferenz
        If (INISection Is Nothing) Then
            _ReplaceAction = False
            _ReplaceDelimiter = Chr(34)
            _ReplaceINISection = Nothing
            _AutoComplete = Nothing
        Else
            _ReplaceAction = True
            _ReplaceDelimiter = delimiter
            _ReplaceINISection = INISection
            _AutoComplete = RepTitle
        End If
    End Sub

    ' Replace Routinen für Exif 
    ' - Benötigt, um Exif zur Auswahl bereitzustellen und einzubinden.
    Public Sub SetExifVarReferenz(REPExifVar As AutoComplete) Implements IPTCControlWorks.SetExifVarReferenz
        ' Used by the % key in the editor.
        _AutoCompleteExif = REPExifVar
    End Sub

    ' Verbindung herstellen, Referenz zum Datenpool aller Komponenten => Cache!!!
    Public Sub SetIPTCReferenz(ByVal ref As IPTC, ByVal exifref As Tiff)
        ' Keeps both references for loading, saving and variable expansion. The Exif button is
        ' enabled only when SetExifTagNr has already been called and GetExifValue returns a
        ' non-null value; otherwise it is disabled.
        _IPTC = ref
        _Exif = exifref
        If (_ExifDefined) AndAlso (_Exif IsNot Nothing) Then
            Dim ExifValue As String = GetExifValue(_Exif)
            If (ExifValue Is Nothing) Then
                btnExif.Enabled = False
            Else
                btnExif.Enabled = True
            End If
        ElseIf (btnExif.Enabled) Then
            btnExif.Enabled = False
        End If
    End Sub

    ' Verbindung herstellen, Referenz zum Datenpool aller Komponenten => Cache!!!
    Public Sub SetIPTCTagNr(ByVal iptcref As IPTCRecord, ByVal tagref As Byte) Implements IPTCControlWorks.SetIPTCTagNr
    End Sub

    ' Verbindung herstellen, Referenz zum Datenpool aller Komponenten => Cache!!!
    Public Sub SetIPTCTagNr(ByVal IPTCTagName As String) Implements IPTCControlWorks.SetIPTCTagNr
    End Sub

    ' Verbindung herstellen, Referenz zum Datenpool aller Komponenten => Cache!!!
    Public Sub SetExifTagNr(ByVal exifPageref As ListWorks_ExifPages, ByVal exiftagnr As ExifTag) Implements IPTCControlWorks.SetExifTagNr
        ' Marks the Exif source as configured; SetIPTCReferenz and GetExifValue check this flag.
        _ExifDefined = True
        _ExifPage = exifPageref
        _ExifTag = exiftagnr
    End Sub

    ''' <summary>
    ''' Grows the array by one and stores the tag at the end. Example: length 0 gives ReDim Preserve
    ''' to upper bound 0, one element, and the tag at index 0.
    ''' </summary>
    Public Sub AddIPTCTag(ByVal iptctagref As IPTCTag) Implements IPTCControlWorks.AddIPTCTag
        Dim Len As Integer = _IPTCTags.Length
        ReDim Preserve _IPTCTags(Len)
        _IPTCTags(Len) = iptctagref
    End Sub

    ''' <summary>
    ''' Drops the IPTC reference and tags and empties the grid with dirty marking held off; Dirty is
    ''' cleared only if set, which also resets the row styles.
    ''' </summary>
    Public Sub Clear() Implements IPTCControlWorks.Clear
        Try
            _bInternWorks = True
            _IPTC = Nothing
            ReDim _IPTCTags(-1)
            DeleteGrid()
            If (_Dirty) Then Dirty = False
        Finally
            _bInternWorks = False
        End Try
    End Sub

    ''' <summary>
    ''' Only the data references are dropped; grid rows and the dirty state stay.
    ''' </summary>
    Public Sub ClearData() Implements IPTCControlWorks.ClearData
        _IPTC = Nothing
        ReDim _IPTCTags(-1)
    End Sub

    Public Sub ClearSelection() Implements IPTCControlWorks.ClearSelection
        Grid.ClearSelection()
    End Sub

#Region "Speicherfunktionen"
    ''' <summary>
    ''' Setting the current value does nothing. Becoming dirty calls the DirtyAction callback with
    ''' True and bolds every data row; becoming clean only restores the default style and makes no
    ''' callback.
    ''' </summary>
    Public Property Dirty() As Boolean Implements IPTCControlWorks.Dirty
        Get
            Return _Dirty
        End Get
        Set(ByVal value As Boolean)
            If (_Dirty = value) Then Exit Property
            _Dirty = value
            If (_Dirty) Then
                If (_DirtySub IsNot Nothing) Then _DirtySub.Invoke(True, Me)
                ResetGridDirtyRowColor()
            Else
                ResetGridCleanRowColor()
            End If
        End Set
    End Property

    ''' <summary>
    ''' ReadFromDialog overwrites this value each time it runs.
    ''' </summary>
    Public Property Appendable As Boolean Implements IPTCControlWorks.Appendable
        Get
            Return _bAppendValue
        End Get
        Set(ByVal value As Boolean)
            _bAppendValue = value
        End Set
    End Property

    ''' <summary>
    ''' Keys are prefixed with MyBase.Name, the control's own name, not with the shadowing Name
    ''' property. Example: for a control named ByLine1, key ByLine1ByLineTitleFavorites with value
    ''' a:b gives the items a and b. A missing key keeps the current items.
    ''' </summary>
    Public Sub Load(ByVal section As INI.Section) Implements IPTCControlWorks.Load
        ' Diese Routine lädt die Vorbelegungen der Titelfavoriten
        If (section.KeyExists(MyBase.Name & "ByLineTitleFavorites")) Then
            _FavoriteTitle.Items.Clear()
            _FavoriteTitle.Items.AddRange(Split(CType(section.Key(MyBase.Name & "ByLineTitleFavorites"), INI.Key).Value, ":"))
        End If
        If (section.KeyExists(MyBase.Name & "ByLineFavorites")) Then
            _FavoriteByLine.Items.Clear()
            _FavoriteByLine.Items.AddRange(Split(CType(section.Key(MyBase.Name & "ByLineFavorites"), INI.Key).Value, ":"))
        End If
        ' KeyExt gets the current default title as fallback when the key is missing.
        _DefaultByLineTitle = section.KeyExt(MyBase.Name & "defaultByLineTitle", _DefaultByLineTitle)
    End Sub

    ''' <summary>
    ''' Writes both favourite lists colon-joined under the same prefixed keys Load reads, and an
    ''' empty string when a list has no items, plus the default title.
    ''' </summary>
    Public Sub Save(ByVal section As INI.Section) Implements IPTCControlWorks.Save
        ' - der Vorlagen
        Dim Values As String() = New String((_FavoriteTitle.Items.Count - 1)) {}
        For i = 0 To CInt(Values.GetUpperBound(0))
            Values(i) = CStr(_FavoriteTitle.Items(i))
        Next
        If (Values.Length > 0) Then
            section.Key(MyBase.Name & "ByLineTitleFavorites") = Join(Values, ":")
        Else
            section.Key(MyBase.Name & "ByLineTitleFavorites") = ""
        End If
        ' - der Vorlagen
        Values = New String((_FavoriteByLine.Items.Count - 1)) {}
        For i = 0 To CInt(Values.GetUpperBound(0))
            Values(i) = CStr(_FavoriteByLine.Items(i))
        Next
        If (Values.Length > 0) Then
            section.Key(MyBase.Name & "ByLineFavorites") = Join(Values, ":")
        Else
            section.Key(MyBase.Name & "ByLineFavorites") = ""
        End If
        Values = Nothing
        ' Letzte angezeigte Eigenschaft
        section.Key(MyBase.Name & "DefaultByLineTitle") = _DefaultByLineTitle
    End Sub

#End Region

    ' Laden und Speichern von Datensätzen => Dialoge
    Public Sub ReadFromDialog() Implements IPTCControlWorks.ReadFromDialog
        ' Rebuilds the two parallel lists from data rows 1 to RowCount-2 and sets _bAppendValue
        ' when any row is incomplete.
        _DialogByLineTitleValues.Clear()
        _DialogByLineTitleValues.Capacity = Grid.RowCount - 2
        _DialogByLineValues.Clear()
        _DialogByLineValues.Capacity = Grid.RowCount - 2
        _bAppendValue = False
        ' Empty cells hold Nothing and become "" before the test.
        For i = 1 To CInt(Grid.RowCount - 2)
            Dim Zeile = Grid.Rows.Item(i)
            Dim contTitle As String = CStr(Zeile.Cells(0).Value)
            If (contTitle Is Nothing) Then contTitle = ""
            Dim contText As String = CStr(Zeile.Cells(2).Value)
            If (contText Is Nothing) Then contText = ""
            Dim newvalue As Boolean = True
            ' Select Case on True picks the first Case whose expression is True. A row missing its
            ' title or its by-line is not saved and switches on append mode. Example: rows (T1, A)
            ' and (empty, B) give lists {T1} and {A}, with _bAppendValue True.
            Select Case newvalue
                Case (contTitle = "" OrElse contText = "")
                    _bAppendValue = True
                Case Else
                    _DialogByLineTitleValues.Add(contTitle)
                    _DialogByLineValues.Add(contText)
            End Select
            Zeile = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from _IPTCTags: the n-th title tag goes to column 0 of row n and the n-th
    ''' by-line tag to column 2 of row n, so pairs follow the order of each dataset. A hard load
    ''' (bSoftLoad False) is skipped while the control is dirty, so unsaved edits stay; the default
    ''' soft load always rebuilds.
    ''' </summary>
    Public Sub LoadFromIPTC(Optional bSoftLoad As Boolean = True) Implements IPTCControlWorks.LoadFromIPTC
        If (Not bSoftLoad And _Dirty) Then Exit Sub
        Dim RowCount As Integer = 0
        Dim RowCountAdd As Integer = 0
        Dim filedExists As Boolean = False
        Dim gridrow As DataGridViewRow
        DeleteGrid()
        Try
            Grid.SuspendLayout()
            ' Set after DeleteGrid because DeleteGrid leaves it False.
            _bInternWorks = True
            For Each iptctag As IPTCTag In _IPTCTags
                ' Daten importieren
                If (TypeOf iptctag Is IPTCImportTag) Then
                    filedExists = True
                Else
                    filedExists = False
                End If
                ' Only the dataset number is compared, so any record's tag with 85 or 80 is taken.
                Select Case iptctag.Tag
                    Case 85
                        RowCount += 1
                        ' RowCount-2 is the number of data rows. A row is added only when the
                        ' counter passes it. Example: tags 85 A, 80 X, 80 Y: A creates row 1, X
                        ' fills row 1, Y creates row 2 with an empty title.
                        If (RowCount > Grid.RowCount - 2) Then
                            gridrow = Grid.Rows(Grid.Rows.Add())
                            With gridrow.Cells(1)
                                .Style.BackColor = System.Drawing.SystemColors.Control
                                .ValueType = GetType(System.Drawing.Image)
                                .Value = My.Resources.ArrowGreenRight
                            End With
                            With gridrow.Cells(3)
                                .Style.BackColor = System.Drawing.SystemColors.Control
                                .ValueType = GetType(System.Drawing.Image)
                                .Value = My.Resources.ArrowGreenRight
                            End With
                            ' Tags of type IPTCImportTag colour the row they create in aquamarine.
                            If (filedExists) Then
                                With gridrow.Cells(0)
                                    .Style.BackColor = Color.MediumAquamarine
                                    .Style.SelectionBackColor = Color.DarkCyan
                                    .Style.SelectionForeColor = Color.White
                                End With
                                With gridrow.Cells(2)
                                    .Style.BackColor = Color.MediumAquamarine
                                    .Style.SelectionBackColor = Color.DarkCyan
                                    .Style.SelectionForeColor = Color.White
                                End With
                            End If
                            gridrow = Nothing
                        End If
                        ' The value must be a Binary; CType throws an InvalidCastException for any
                        ' other type.
                        Grid.Rows(RowCount).Cells(0).Value = CType(iptctag.Value, Binary).getASCIIZ(0, 0)
                    Case 80
                        RowCountAdd += 1
                        If (RowCountAdd > Grid.RowCount - 2) Then
                            Dim Row As DataGridViewRow = Grid.Rows(Grid.Rows.Add())
                            With Row.Cells(1)
                                .Style.BackColor = System.Drawing.SystemColors.Control
                                .ValueType = GetType(System.Drawing.Image)
                                .Value = My.Resources.ArrowGreenRight
                            End With
                            With Row.Cells(3)
                                .Style.BackColor = System.Drawing.SystemColors.Control
                                .ValueType = GetType(System.Drawing.Image)
                                .Value = My.Resources.ArrowGreenRight
                            End With
                            If (filedExists) Then
                                With Row.Cells(0)
                                    .Style.BackColor = Color.MediumAquamarine
                                    .Style.SelectionBackColor = Color.DarkCyan
                                    .Style.SelectionForeColor = Color.White
                                End With
                                With Row.Cells(2)
                                    .Style.BackColor = Color.MediumAquamarine
                                    .Style.SelectionBackColor = Color.DarkCyan
                                    .Style.SelectionForeColor = Color.White
                                End With
                            End If
                            Row = Nothing
                        End If
                        Grid.Rows(RowCountAdd).Cells(2).Value = CType(iptctag.Value, Binary).getASCIIZ(0, 0)
                    Case Else
                End Select
            Next
        Finally
            Grid.ResumeLayout()
            _bInternWorks = False
            ' Loaded values are not edits, so a dirty flag left from before the load is cleared.
            If (_Dirty) Then Dirty = False
        End Try
    End Sub

    Public Sub SaveToIPTC() Implements IPTCControlWorks.SaveToIPTC
        ' Reads the grid first, then removes the bold style without changing the Dirty flag.
        ReadFromDialog()
        ResetGridCleanRowColor()
        If (_IPTC IsNot Nothing) Then
            Dim count2 As Integer = _DialogByLineTitleValues.Count - 1
            ' BYLINETITLE byline
            Dim Temp As IPTCTag()
            Dim ByLinesTitle As New List(Of String)
            Dim ByLines As New List(Of String)
            ' In append mode the stored pairs are kept in front of the grid's pairs. The shorter
            ' list is padded with empty strings so pairs stay aligned. Example: two titles and one
            ' by-line stored give the by-line list a second, empty entry.
            If (_bAppendValue) Then
                ' Temporäre
                Temp = _IPTC.Tag(2, 85)
                ' CellValues => Liste
                For i As Integer = 0 To Temp.GetUpperBound(0)
                    ByLinesTitle.Add(CType(Temp(i).Value, Binary).getASCIIZ(0, 0))
                Next
                Temp = _IPTC.Tag(2, 80)
                ' CellValues => Liste
                For i As Integer = 0 To Temp.GetUpperBound(0)
                    ByLines.Add(CType(Temp(i).Value, Binary).getASCIIZ(0, 0))
                Next
                ' Listen auf gleiche Länge bringen
                Do While ByLinesTitle.Count < ByLines.Count
                    ByLinesTitle.Add("")
                Loop
                Do While ByLinesTitle.Count > ByLines.Count
                    ByLines.Add("")
                Loop
                Temp = Nothing
            End If
            ' Variables are expanded with null references, so ReplaceTagVars uses the _Exif and
            ' _IPTC set by SetIPTCReferenz; titles pass True so a variable for the stored IPTC
            ' value reads the title dataset.
            For i As Integer = 0 To count2
                ' Byline title
                ByLinesTitle.Add(ReplaceTagVars(_DialogByLineTitleValues(i), Nothing, Nothing, True))
                ' Byline
                ByLines.Add(ReplaceTagVars(_DialogByLineValues(i), Nothing, Nothing, False))
            Next
            ' Speichern
            _IPTC.TagDelete(IPTCRecord.Application, 85)
            _IPTC.TagDelete(IPTCRecord.Application, 80)
            ' Both lists have equal length here, and tags are added in turns, title then by-line.
            ' Example: two kept pairs and one grid row write three title and three by-line tags.
            For i As Integer = 0 To ByLines.Count - 1 Step 1
                ' Byline title
                _IPTC.TagAdd(New IPTCTag(_TagNrByLineTitle, ByLinesTitle(i), _IPTC.CodeSet, _IPTC.CodePageNumber))
                ' Byline
                _IPTC.TagAdd(New IPTCTag(_TagNrByLine, ByLines(i), _IPTC.CodeSet, _IPTC.CodePageNumber))
            Next
            ByLinesTitle.Clear()
            ByLines.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Writes to another IPTC object, using the lists from the last ReadFromDialog, which this
    ''' method does not call. A check box must be linked and checked; CheckBox.Checked is also True
    ''' in the Indeterminate state, so both branches below can run.
    ''' </summary>
    Public Sub SaveToIPTCByReference(iptcRef As IPTC, exifref As Tiff)
        If (_CheckBox Is Nothing) Then Exit Sub
        If (Not _CheckBox.Checked) Then Exit Sub
        Select Case _CheckBox.CheckState
            Case System.Windows.Forms.CheckState.Checked
                If (iptcRef Is Nothing) Then Exit Sub
                ' The checked branch also needs this control's own IPTC reference, though it
                ' writes to iptcRef.
                If (_IPTC Is Nothing) Then Exit Sub
                Dim count2 As Integer = _DialogByLineTitleValues.Count - 1
                ' BYLINETITLE byline
                Dim ByLines As New List(Of String)
                Dim ByLinesTitle As New List(Of String)
                ' Same padding as in SaveToIPTC, but the stored pairs come from iptcRef.
                If (_bAppendValue) Then
                    ' Temporäre
                    Dim TempTitle As IPTCTag() = iptcRef.Tag(2, 85)
                    Dim TempLine As IPTCTag() = iptcRef.Tag(2, 80)
                    ' CellValues => Liste
                    For i As Integer = 0 To TempTitle.GetUpperBound(0)
                        ByLinesTitle.Add(CType(TempTitle(i).Value, Binary).getASCIIZ(0, 0))
                    Next
                    ' CellValues => Liste
                    For i As Integer = 0 To TempLine.GetUpperBound(0)
                        ByLines.Add(CType(TempLine(i).Value, Binary).getASCIIZ(0, 0))
                    Next
                    ' Listen auf gleiche Länge bringen
                    Do While ByLinesTitle.Count < ByLines.Count
                        ByLinesTitle.Add("")
                    Loop
                    Do While ByLinesTitle.Count > ByLines.Count
                        ByLines.Add("")
                    Loop
                    TempLine = Nothing
                    TempTitle = Nothing
                End If
                ' Expansion reads from the passed references; a null exifref or iptcRef falls back
                ' to this control's own ones inside ReplaceTagVars.
                For i As Integer = 0 To count2
                    ' Byline title
                    ByLinesTitle.Add(ReplaceTagVars(_DialogByLineTitleValues(i), exifref, iptcRef, True))
                    ' Byline
                    ByLines.Add(ReplaceTagVars(_DialogByLineValues(i), exifref, iptcRef, False))
                Next
                ' Speichern 
                iptcRef.TagDelete(IPTCRecord.Application, 85)
                iptcRef.TagDelete(IPTCRecord.Application, 80)
                For i As Integer = 0 To ByLines.Count - 1 Step 1
                    ' Byline title
                    iptcRef.TagAdd(New IPTCTag(_TagNrByLineTitle, ByLinesTitle(i), iptcRef.CodeSet, iptcRef.CodePageNumber))
                    ' Byline
                    iptcRef.TagAdd(New IPTCTag(_TagNrByLine, ByLines(i), iptcRef.CodeSet, iptcRef.CodePageNumber))
                Next
                ByLinesTitle.Clear()
                ByLines.Clear()
            Case System.Windows.Forms.CheckState.Indeterminate
                ' Exif-Wert übernehmen
                If (iptcRef Is Nothing) Then Exit Sub
                ' Indeterminate means the configured Exif value replaces the pairs, unless append
                ' mode keeps the stored ones.
                If (Not _bAppendValue) Then
                    iptcRef.TagDelete(IPTCRecord.Application, 85)
                    iptcRef.TagDelete(IPTCRecord.Application, 80)
                End If
                Dim ExifValue As String = GetExifValue(exifref)
                ' With no Exif value the method returns here, after any deletion above.
                If String.IsNullOrEmpty(ExifValue) Then Exit Sub
                ' The Exif value is written as a by-line with an empty title, keeping the title
                ' and by-line tags paired.
                iptcRef.TagAdd(New IPTCTag(_TagNrByLineTitle, "", iptcRef.CodeSet, iptcRef.CodePageNumber))
                iptcRef.TagAdd(New IPTCTag(_TagNrByLine, ExifValue, iptcRef.CodeSet, iptcRef.CodePageNumber))
        End Select
    End Sub

#Region "Private Functions"
    Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer
        ' CaseInsensitiveComparer built this way compares with the current thread culture.
        Dim CIC As New System.Collections.CaseInsensitiveComparer
        Return (CIC.Compare(x, y))
    End Function
#End Region


#Region "Help Functions"

    ''' <summary>
    ''' With bonlyCheckedValues set and no checked box linked, it returns an empty array without
    ''' reading the grid. Otherwise it refreshes the lists and returns one "title&lt;by-line" string
    ''' for each complete row, for example "T1&lt;A"; SetValues reads this format back.
    ''' </summary>
    Public Function GetValues(Optional bonlyCheckedValues As Boolean = False) As String() Implements IPTCControlWorks.GetValues
        If Not (bonlyCheckedValues) OrElse ((_CheckBox IsNot Nothing) AndAlso (_CheckBox.Checked)) Then
            ReadFromDialog()
        Else
            Return New String() {}
        End If
        Dim Values As String() = New String((_DialogByLineTitleValues.Count - 1)) {}
        For i = 0 To CInt(Values.GetUpperBound(0))
            Values(i) = _DialogByLineTitleValues(i) & "<" & _DialogByLineValues(i)
        Next
        Return Values
    End Function


    ''' <summary>
    ''' Replaces all data rows with the given "title&lt;by-line" strings. With bOnlyChecked set a
    ''' check box must be linked, as its Checked is read directly.
    ''' </summary>
    Public Sub SetValues(ByVal ExifKeyValues As String(), Optional bOnlyChecked As Boolean = False) Implements IPTCControlWorks.SetValues
        If Not (bOnlyChecked) OrElse (_CheckBox.Checked) Then
            Try
                ' Set before the rebuild, so CellValueChanged returns early while the rows are
                ' filled.
                Dirty = True
                Grid.SuspendLayout()
                DeleteGrid()
                If ExifKeyValues Is Nothing Then Exit Sub
                If (ExifKeyValues.Length = 0) Then Exit Sub
                ' Rows.Add(count) inserts that many rows before the new row, so entry i goes to
                ' row i+1.
                Grid.Rows.Add(ExifKeyValues.Length)
                For i = 0 To CInt(ExifKeyValues.GetUpperBound(0))
                    Dim RowGrid As DataGridViewRow = Grid.Rows(i + 1)
                    ' An empty entry leaves its row blank.
                    If (ExifKeyValues(i).Length = 0) Then
                        Continue For
                    End If
                    ' The split stops at the first '<': "a<b<c" gives title "a" and by-line "b<c",
                    ' and an entry without '<' leaves the by-line empty.
                    Dim temp As String() = Split(ExifKeyValues(i), "<", 2)
                    RowGrid.Cells(0).Value = temp(0)
                    If temp.Length > 1 Then
                        RowGrid.Cells(2).Value = temp(1)
                    End If
                    RowGrid = Nothing
                Next
            Finally
                Grid.ResumeLayout()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Without a linked check box it reads as Unchecked and setting it does nothing.
    ''' </summary>
    Public Property CheckState As System.Windows.Forms.CheckState Implements IPTCControlWorks.CheckState
        Get
            If (_CheckBox IsNot Nothing) Then
                Return _CheckBox.CheckState
            End If
            Return System.Windows.Forms.CheckState.Unchecked
        End Get
        Set(value As System.Windows.Forms.CheckState)
            If (_CheckBox IsNot Nothing) Then
                _CheckBox.CheckState = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shadows the control's Name and returns mv_Name; Load and Save use MyBase.Name, the control's
    ''' own name, for their keys.
    ''' </summary>
    Public Shadows ReadOnly Property Name As String
        Get
            Return mv_Name
        End Get
    End Property

    Public Sub BeginUpdate() Implements IPTCControlWorks.BeginUpdate
    End Sub

    Public Sub EndUpdate() Implements IPTCControlWorks.EndUpdate
    End Sub

    ' Ersetzt die Variablen zwischen %-Zeichen durch Exif- bzw. IPTC-Werte
    Protected Function ReplaceTagVars(ByVal Source As String, Optional ByVal exifref As Tiff = Nothing, Optional ByVal iptcref As IPTC = Nothing, Optional ByVal bTitle As Boolean = False) As String
        Dim Parts As String()
        Dim bExif As Boolean = False
        If (Not _ReplaceAction) Then Return Source
        ' Null arguments fall back to the references from SetIPTCReferenz, and Exif branches run
        ' only when some Exif reference is left.
        If (exifref Is Nothing) Then exifref = _Exif
        If (exifref IsNot Nothing) Then bExif = True
        If (iptcref Is Nothing) Then iptcref = _IPTC
        If String.IsNullOrEmpty(Source) Then Return Source
        Dim ExifIFD As IFD
        Dim TagEntry As IFDTag
        Dim Tags As IPTCTag()
        Dim LensSpec As Bruch_UINT()
        Dim LensTag As IFDTag
        Dim LensText As String
        Dim FocalLength As Double
        Dim Camera As String
        Dim CropFactor As String
        ' Example: "by %x% now" splits into {"by ", "x", " now"}, and only index 1 is looked up.
        Parts = Source.Split("%"c)
        If (Parts.Length < 2) Then Return Source
        ExifIFD = Nothing
        ' The Exif sub-IFD is reached through the pointer tag on page 0; when it is absent,
        ' branches that need it leave the name text in place.
        If (bExif) Then
            Dim Page0 As IFD = exifref.Page(0)
            If (Page0.TagExists(ExifTag.ExifIFDPointer)) Then
                ExifIFD = CType(Page0.Tag(ExifTag.ExifIFDPointer).Value, IFD)
            End If
            Page0 = Nothing
        End If
        ' Step 2 visits only the odd indexes, the text between a pair of % signs; matching is
        ' case-insensitive through ToLower.
        For i As Integer = 1 To Parts.GetUpperBound(0) Step 2
            Select Case Parts(i).ToLower()
                Case ""
                    ' IPTC-Wert
                    If (bTitle) Then
                        ' The title flag picks dataset 85 or 80, and only the first stored tag is
                        ' used.
                        Tags = iptcref.Tag(2, 85)
                    Else
                        Tags = iptcref.Tag(2, 80)
                    End If
                    If (Tags.Length > 0) Then
                        If (TypeOf Tags(0).Value Is Binary) Then
                            Parts(i) = CType(Tags(0).Value, Binary).getASCIIZ(0, 0)
                        Else
                            Parts(i) = CStr(Tags(0).Value)
                        End If
                    Else
                        Parts(i) = ""
                    End If
                Case ""
                    ' Software
                    If (bExif) Then
                        ' This and the next few branches read page 0 directly and cut the text
                        ' with TextExtension.ASCIIZ.
                        TagEntry = exifref.Page(0).Tag(ExifTag.Software)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = TextExtension.ASCIIZ(CStr(TagEntry.Value))
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Künstler
                    If (bExif) Then
                        TagEntry = exifref.Page(0).Tag(ExifTag.Artist)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = TextExtension.ASCIIZ(CStr(TagEntry.Value))
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Aufnahmedatum und -zeit
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            ' Format of the current culture; a malformed date comes back from
                            ' ExifDateToDate as Date.MinValue and is formatted as that.
                            Parts(i) = FormatDateTime(ExifDateToDate(CStr(TagEntry.Value)), DateFormat.GeneralDate)
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Aufnahmedatum
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = FormatDateTime(ExifDateToDate(CStr(TagEntry.Value)), DateFormat.ShortDate)
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Aufnahmezeit
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = FormatDateTime(ExifDateToDate(CStr(TagEntry.Value)), DateFormat.ShortTime)
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Copyright (Fotograf)
                    If (bExif) Then
                        TagEntry = exifref.Page(0).Tag(ExifTag.Copyright)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = Split(CStr(TagEntry.Value), "")(0)
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Copyright (Editor)
                    If (bExif) Then
                        TagEntry = exifref.Page(0).Tag(ExifTag.Copyright)
                        If (TagEntry IsNot Nothing) Then
                            If (CStr(TagEntry.Value).Contains("")) Then
                                Parts(i) = CStr(TagEntry.Value).Split(ChrW(0))(1)
                            Else
                                Parts(i) = ""
                            End If
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Bildbeschreibung
                    If (bExif) Then
                        TagEntry = exifref.Page(0).Tag(ExifTag.ImageDescription)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = TextExtension.ASCIIZ(CStr(TagEntry.Value))
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Kamerabesitzer
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.CameraOwnerName)
                        If (TagEntry IsNot Nothing) Then
                            ' These sub-IFD text branches also trim surrounding spaces.
                            Parts(i) = TextExtension.ASCIIZ(CStr(TagEntry.Value)).Trim()
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Seriennummer der Kamera
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.BodySerialNumber)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = TextExtension.ASCIIZ(CStr(TagEntry.Value)).Trim()
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Objektivdaten
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        ' By the Exif standard, LensSpecification holds four rationals: shortest
                        ' and longest focal length, then the smallest F-number at each. Exactly
                        ' four are required. Each value is rounded to one decimal and printed in
                        ' the current culture. An equal pair, as with a fixed focal length, prints
                        ' once. Any exception gives "".
                        With ExifIFD
                            Try
                                LensTag = .Tag(ExifTag.LensSpecification)
                                If (LensTag IsNot Nothing) Then
                                    LensSpec = TryCast(LensTag.Value, Bruch_UINT())
                                    If (LensSpec IsNot Nothing) AndAlso (LensSpec.Length = 4) Then
                                        LensText = Nothing
                                        Select Case LensSpec(0).ToDouble() = LensSpec(1).ToDouble()
                                            Case True
                                                LensText = Math.Round(LensSpec(0).ToDouble(), 1).ToString() & ""
                                            Case False
                                                LensText = Math.Round(LensSpec(0).ToDouble(), 1).ToString() & "" & Math.Round(LensSpec(1).ToDouble(), 1).ToString() & ""
                                        End Select
                                        Select Case LensSpec(2).ToDouble() = LensSpec(3).ToDouble()
                                            Case True
                                                LensText = LensText & Math.Round(LensSpec(2).ToDouble(), 1).ToString()
                                            Case False
                                                LensText = LensText & Math.Round(LensSpec(2).ToDouble(), 1).ToString() & "" & Math.Round(LensSpec(3).ToDouble(), 1).ToString()
                                        End Select
                                        Parts(i) = LensText
                                    Else
                                        Parts(i) = ""
                                    End If
                                Else
                                    Parts(i) = ""
                                End If
                            Catch ex As NullReferenceException
                                Parts(i) = ""
                            Catch ex As Exception
                                Parts(i) = ""
                            End Try
                        End With
                    End If
                Case ""
                    ' Objektivhersteller
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.LensMake)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = TextExtension.ASCIIZ(CStr(TagEntry.Value)).Trim()
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Objektivmodell
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.LensModel)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = TextExtension.ASCIIZ(CStr(TagEntry.Value)).Trim()
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Seriennummer des Objektivs
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.LensSerialNumber)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = TextExtension.ASCIIZ(CStr(TagEntry.Value)).Trim()
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Brennweite (Kleinbild)
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        ' The 35 mm value is used as stored when present. Otherwise FocalLength is
                        ' multiplied by a crop factor looked up in the lens data section under the
                        ' camera's make and model text. Example: focal length 15 and factor "1.5"
                        ' give 22.5, which Math.Round rounds to even, giving "22". Val always
                        ' reads '.' as the decimal sign.
                        TagEntry = ExifIFD.Tag(ExifTag.FocalLengthIn35mmFilm)
                        If (TagEntry IsNot Nothing) Then
                            Parts(i) = TextExtension.ASCIIZ(CStr(TagEntry.Value)).Trim()
                        Else
                            TagEntry = ExifIFD.Tag(ExifTag.FocalLength)
                            If (TagEntry Is Nothing) Then
                                Parts(i) = ""
                            Else
                                FocalLength = CType(TagEntry.Value, Bruch).ToDouble()
                                Camera = ""
                                With exifref.Page(0)
                                    TagEntry = .Tag(ExifTag.Make)
                                    If (TagEntry IsNot Nothing) Then
                                        ' Make and model are cut at the first NUL before the key
                                        ' is built.
                                        Camera = CStr(TagEntry.Value).Replace("", "").Replace("", "").Split(ChrW(0))(0)
                                    End If
                                    TagEntry = .Tag(ExifTag.Model)
                                    If (TagEntry IsNot Nothing) Then
                                        Camera = Camera & "" & CStr(TagEntry.Value).Replace("", "").Replace("", "").Split(ChrW(0))(0)
                                    End If
                                End With
                                If String.IsNullOrEmpty(Camera) Then
                                    Parts(i) = ""
                                Else
                                    Dim LensData As INI.Section = RenraRia.Camera.LensDataSettings.LensData()
                                    CropFactor = LensData.KeyExt(Camera.Trim(), "")
                                    If String.IsNullOrEmpty(CropFactor) Then
                                        Parts(i) = ""
                                    Else
                                        Parts(i) = Math.Round(Val(CropFactor) * FocalLength, 0).ToString()
                                    End If
                                    LensData = Nothing
                                End If
                            End If
                        End If
                    End If
                Case ""
                    ' Jahr (vierstellig)
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        ' Exif dates have the form YYYY:MM:DD hh:mm:ss, so the year is characters
                        ' 0 to 3; text of four characters or fewer is used whole.
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Dim DateText As String = CStr(TagEntry.Value)
                            If (DateText.Length >= 5) Then
                                Parts(i) = DateText.Substring(0, 4)
                            Else
                                Parts(i) = DateText.ToString()
                            End If
                            DateText = Nothing
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Jahr (zweistellig)
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Dim DateText As String = CStr(TagEntry.Value)
                            If (DateText.Length >= 4) Then
                                ' The two-digit year is characters 2 and 3.
                                Parts(i) = DateText.Substring(2, 2)
                            Else
                                Parts(i) = ""
                            End If
                            DateText = Nothing
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Monat
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Dim DateText As String = CStr(TagEntry.Value)
                            If (DateText.Length >= 7) Then
                                ' The month is characters 5 and 6, and needs at least seven
                                ' characters.
                                Parts(i) = DateText.Substring(5, 2)
                            Else
                                Parts(i) = ""
                            End If
                            DateText = Nothing
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Tag
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Dim DateText As String = CStr(TagEntry.Value)
                            If (DateText.Length >= 10) Then
                                ' The day is characters 8 and 9, and needs at least ten
                                ' characters.
                                Parts(i) = DateText.Substring(8, 2)
                            Else
                                Parts(i) = ""
                            End If
                            DateText = Nothing
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Monatsname
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            ' Any exception while formatting gives an empty result.
                            Try
                                Parts(i) = Format(ExifDateToDate(CStr(TagEntry.Value)), "")
                            Catch ex As Exception
                                Parts(i) = ""
                            End Try
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Wochentag
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Try
                                Parts(i) = Format(ExifDateToDate(CStr(TagEntry.Value)), "")
                            Catch ex As Exception
                                Parts(i) = ""
                            End Try
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Kalenderwoche
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Try
                                ' Week 1 is the week containing January 1, and weeks start on
                                ' Sunday.
                                Parts(i) = DatePart(DateInterval.WeekOfYear, ExifDateToDate(CStr(TagEntry.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString()
                            Catch ex As Exception
                                Parts(i) = ""
                            End Try
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Jahr
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Try
                                Parts(i) = DatePart(DateInterval.Year, ExifDateToDate(CStr(TagEntry.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString()
                            Catch ex As Exception
                                Parts(i) = ""
                            End Try
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case ""
                    ' Quartal
                    If (bExif) AndAlso (ExifIFD IsNot Nothing) Then
                        TagEntry = ExifIFD.Tag(ExifTag.DateTimeOriginal)
                        If (TagEntry IsNot Nothing) Then
                            Try
                                ' DatePart gives the quarter as 1 to 4.
                                Parts(i) = DatePart(DateInterval.Quarter, ExifDateToDate(CStr(TagEntry.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString()
                            Catch ex As Exception
                                Parts(i) = ""
                            End Try
                        Else
                            Parts(i) = ""
                        End If
                    End If
                Case Else
                    ' A name at the last index had no closing %, since the split gave an even
                    ' number of parts. It gets only the leading literal back, while inner unknown
                    ' names get both the leading and the trailing literal.
                    If (i = Parts.GetUpperBound(0)) Then
                        Parts(i) = "" & Parts(i)
                    Else
                        Parts(i) = "" & Parts(i) & ""
                    End If
            End Select
        Next
        TagEntry = Nothing
        ExifIFD = Nothing
        Return String.Join("", Parts)
    End Function

    ' Liefert den Wert des eingestellten Exif-Tags als Text
    Protected Function GetExifValue(ByVal exifref As Tiff) As String
        If (exifref Is Nothing) Then Return ""
        If (Not _ExifDefined) Then Return ""
        Dim PageIFD As IFD
        Dim Length As Integer
        Dim Code As String
        Select Case _ExifPage
            Case Is >= ListWorks_ExifPages.Page0
                ' A numbered page must be below the page count.
                If (_ExifPage < exifref.Pages()) Then
                    PageIFD = exifref.Page(CUInt(_ExifPage))
                Else
                    Return ""
                End If
            Case ListWorks_ExifPages.Exif
                ' The Exif and GPS sub-IFDs are read through their pointer tags on page 0, and
                ' only when the Tiff reports they exist.
                If (exifref.ExifExists()) Then
                    PageIFD = CType(exifref.Page(0).Tag(ExifTag.ExifIFDPointer).Value, IFD)
                Else
                    Return ""
                End If
            Case ListWorks_ExifPages.GPS
                If (exifref.GPSExists()) Then
                    PageIFD = CType(exifref.Page(0).Tag(ExifTag.GPSInfoIFDPointer).Value, IFD)
                Else
                    Return ""
                End If
            Case ListWorks_ExifPages.IOP
                PageIFD = CType(exifref.Page(0).Tag(ExifTag.InteroperabilityIFDPointer).Value, IFD)
            Case Else
                Return ""
        End Select
        If (Not PageIFD.TagExists(_ExifTag)) Then
            PageIFD = Nothing
            Return ""
        End If
        ' The raw value is kept in _ExifValue before it is converted below.
        _ExifValue = PageIFD.Tag(_ExifTag).Value
        Select Case _ExifTag
            Case ExifTag.DateTimeOriginal, ExifTag.DateTime, ExifTag.DateTimeDigitized
                ' Date tags are turned into a Date and shown in the culture's general format.
                Return FormatDateTime(ExifDateToDate(CStr(PageIFD.Tag(_ExifTag).Value)), DateFormat.GeneralDate)
            Case ExifTag.UserComment
                ' By the Exif standard, UserComment starts with eight bytes naming its character
                ' code. The name is read with the default encoding, trailing NULs removed and
                ' upper-cased. The rest is decoded with the default encoding or as UTF-16
                ' little-endian, or the not-supported resource message is returned. Eight bytes or
                ' fewer give "".
                Length = CType(_ExifValue, Byte()).Length
                If (Length >= 8) Then
                    Code = System.Text.Encoding.Default.GetString(CType(_ExifValue, Byte()), 0, 8).TrimEnd(ChrW(0)).ToUpper()
                    If (Length > 8) Then
                        Select Case Code
                            Case ""
                                Return System.Text.Encoding.Default.GetString(CType(_ExifValue, Byte()), 8, Length - 8).Replace("", "")
                            Case ""
                                Return System.Text.Encoding.Unicode.GetString(CType(_ExifValue, Byte()), 8, Length - 8)
                            Case ""
                                Return _Resources(ResourceIndex.MessageJISNotSupported)
                        End Select
                    End If
                End If
                Return ""
            Case ExifTag.Copyright
                If (_ExifValue.ToString().Length = 0) Then Return ""
                Return TextExtension.ASCIIZ(CStr(_ExifValue))
            Case Else
                Return _ExifValue.ToString()
        End Select
    End Function

    ' Wandelt ein Exif-Datum (JJJJ:MM:TT hh:mm:ss) in ein Datum um
    Protected Function ExifDateToDate(ByVal ExifDate As String) As Date
        If (ExifDate.Length < 10) Then Return Date.MinValue
        Dim Result As Date
        Try
            Result = New Date(CInt(ExifDate.Substring(0, 4)), CInt(ExifDate.Substring(5, 2)), CInt(ExifDate.Substring(8, 2)), CInt(ExifDate.Substring(11, 2)), CInt(ExifDate.Substring(14, 2)), CInt(ExifDate.Substring(17, 2)))
        Catch ex As Exception
            Result = Date.MinValue
        End Try
        Return Result
    End Function

#End Region
#End Region
End Class
