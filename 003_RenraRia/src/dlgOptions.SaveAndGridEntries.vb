Imports INI
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.MessageBox

Partial Public Class dlgOptions
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Konstanten / Variablen"

#End Region

#Region "Methoden"

    ''' <summary>
    ''' Writes every tab back into the INI objects, then saves and closes the dialog. The order is
    ''' Misc grid, favorites, history, servers, code sets, IPTC/XMP/address data, programs, and then
    ''' the file saves. CheckCodeSets therefore runs before the code set rows are filtered and
    ''' written.
    ''' </summary>
    Private Sub SaveChanges(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        ' Section "Misc" in Variable speichern
        Dim oSection As Section = Nothing
        ' nRow walks the dgvCodeSet rows; as an Integer local it starts at 0.
        Dim nRow As Integer
        ' nIndex numbers the saved program entries. It starts at 0 and grows only for rows that
        ' are actually written.
        Dim nIndex As Integer

        ' Each settings row keeps its INI binding in the Tag of its value cell (column 1). The
        ' Create...Entry builders below put a single Key, a Key array, or Nothing there.
        For i As Integer = 0 To DataMisc.Sections.Count - 1
            Dim SectionGrid As RenraRia.Dialog.Routinen.Controls.Grid.Section = DataMisc.Sections(i)
            For j As Integer = 0 To SectionGrid.Rows.Count - 1
                With SectionGrid.Rows(j).Cells(1)
                    ' Rows with no Tag are skipped, so no key is created for them. These include
                    ' sub headers and path rows whose key did not exist.
                    If .Tag Is Nothing Then
                    ElseIf TypeOf .Tag Is Key Then
                        ' GetValue turns the cell value into text; a checked Boolean becomes "-1"
                        ' and an unchecked one "0".
                        DirectCast(.Tag, Key).Value = GetValue(.Value)
                    ElseIf TypeOf .Tag Is Key() Then
                        ' A Key array comes from a prefix search in the builders, so every matched
                        ' key receives the same cell value.
                        For Each oKey As Key In DirectCast(.Tag, Key())
                            oKey.Value = GetValue(.Value)
                        Next
                    End If
                End With
            Next
        Next

        ' Section "Favorites" speichern
        oSection = _oINI.Item(Nothing, True)
        Try
            ' The whole section is emptied and rebuilt, so removed favorites disappear. The
            ' remaining ones get consecutive indexes 0, 1, 2 ... by list position.
            oSection.Clear()
            For i As Integer = 0 To lstFavorite.Items.Count - 1
                oSection.Key("UťɷͪЩ" & i.ToString & "(") = lstFavorite.Items(i).ToString
            Next
        Finally
            oSection = Nothing
        End Try

        ' Section "History" speichern
        oSection = _oINI.Item(Nothing, True)
        Try
            ' Unlike favorites, only the keys matching the search prefix are deleted, which leaves
            ' other keys of the section in place. The history list is then written back by
            ' position.
            Dim oFound() As Key = oSection.KeyFind("UťɷͪЩ", False)
            For i As Integer = 0 To oFound.GetUpperBound(0)
                oSection.KeyDelete(oFound(i))
            Next
            For i As Integer = 0 To lstHistory.Items.Count - 1
                oSection.Key("UťɷͪЩ" & i.ToString & "(") = lstHistory.Items(i).ToString
            Next
        Finally
            oSection = Nothing
        End Try

        ' Section "Server" speichern
        oSection = _oINI.Item(Nothing, True)
        Try
            Dim oKeys() As Key = oSection.Keys()
            For Each oKey As Key In oKeys
                ' Old server keys are recognised by a ")" in their name, and empty keys are
                ' removed as well.
                If oKey.Name.Contains(")") OrElse oKey.IsEmpty() Then oSection.KeyDelete(oKey)
            Next
            oKeys = Nothing
            ' nCount runs across all domains, so server keys are numbered 0 to n-1 in tree order,
            ' whichever domain they belong to.
            Dim nCount As Integer = 0
            Dim sHeader As String
            For Teil As Integer = 0 To treeServer.Nodes.Count - 1
                sHeader = treeServer.Nodes(Teil).Name
                ' A domain node with an empty name is stored with ">" as its header.
                If String.IsNullOrEmpty(sHeader) Then sHeader = ">"
                For Each Eintrag As TreeNode In treeServer.Nodes(Teil).Nodes
                    ' Server nodes without a name are skipped and do not use up a counter value.
                    If String.IsNullOrEmpty(Eintrag.Name) Then Continue For
                    ' Each server adds two entries under the same bracketed counter name. The
                    ' first passes the server name, the second the domain header. For example,
                    ' server A under domain D followed by server B under an unnamed domain gives
                    ' counter 0 with A and D, then counter 1 with B and ">".
                    oSection.KeyAdd(TheKey._OpenKlammer & nCount.ToString & TheKey._CloseKlammer, Eintrag.Name, "")
                    oSection.KeyAdd(TheKey._OpenKlammer & nCount.ToString & TheKey._CloseKlammer, sHeader, "")
                    nCount += 1
                Next
            Next
        Catch ex As Exception
            ' A failure while rebuilding the server keys is shown to the user but does not stop
            ' the save; the later sections are still written.
            Message.Show(Me, ex.Message, _Resources(40), eIcon.Error, eButton.Ok, eButton.None, "")
        Finally
            oSection = Nothing
        End Try

        CheckCodeSets()

        ' Section "CodeSets" speichern
        Try
            oSection = _oINI.Item("", True)
            oSection.Clear()
            ' Rows with an error text are removed from the grid itself. After RemoveAt the index
            ' steps back, so the row that moved into that position is checked next. For example,
            ' after removing row 2 of 5, the former row 3 is checked as the new row 2.
            Do While nRow < dgvCodeSet.RowCount
                If dgvCodeSet.Rows(nRow).ErrorText.Length > 0 Then
                    dgvCodeSet.Rows.RemoveAt(nRow)
                    nRow -= 1
                End If
                nRow += 1
            Loop
            ' Keys are named from the position of each surviving row, and cells that are Nothing
            ' or empty write no key.
            For i As Integer = 0 To dgvCodeSet.RowCount - 1
                With dgvCodeSet.Rows(i)
                    If Not .IsNewRow Then
                        If .Cells(2).Value IsNot Nothing AndAlso .Cells(2).Value.ToString.Length > 0 Then
                            oSection.Key("FūɧͧЩ" & i.ToString & "") = .Cells(2).Value.ToString
                        End If
                        If .Cells(1).Value IsNot Nothing AndAlso .Cells(1).Value.ToString.Length > 0 Then
                            oSection.Key("FūɧͧЩ" & i.ToString & "") = .Cells(1).Value.ToString
                        End If
                        If .Cells(0).Value IsNot Nothing AndAlso .Cells(0).Value.ToString.Length > 0 Then
                            oSection.Key("FūɧͧЩ" & i.ToString & "") = .Cells(0).Value.ToString
                        End If
                        If .Cells(3).Value IsNot Nothing AndAlso .Cells(3).Value.ToString.Length > 0 Then
                            oSection.Key("FūɧͧЩ" & i.ToString & "") = .Cells(3).Value.ToString
                        End If
                    End If
                End With
            Next
        Finally
            oSection = Nothing
        End Try

        SaveIPTCData()
        SaveXMPData()
        SaveAddressData()

        ' Section "Programs" speichern
        Try
            oSection = _oINI.Item("", True)
            oSection.Clear()
            Dim sPrefix As String
            For i As Integer = 0 To dgvPrograms.RowCount - 1
                With dgvPrograms.Rows(i)
                    If Not .IsNewRow Then
                        sPrefix = "" & CStr(nIndex) & "+į"
                        ' A program row with an empty path cell (column 2) is skipped before
                        ' nIndex moves, so saved programs are numbered without gaps. For example,
                        ' rows with path, blank, path are saved as indexes 0 and 1.
                        If GetValue(.Cells(2).Value).Length = 0 Then Continue For
                        oSection.Key(sPrefix & "JŢɯͤ") = GetValue(.Cells(0).Value)
                        oSection.Key(sPrefix & "") = GetValue(.Cells(1).Value)
                        oSection.Key(sPrefix & "TŢɶͩ") = GetValue(.Cells(2).Value)
                        oSection.Key(sPrefix & "UťɱͣѬ") = GetValue(.Cells(4).Value)
                        oSection.Key(sPrefix & "") = GetValue(.Cells(5).Value)
                        oSection.Key(sPrefix & "") = GetValue(.Cells(6).Value)
                        ' Columns 7 and 8 go through GetPath with IsFile False. A checkbox value
                        ' becomes "-1" or "0", and an empty or non-numeric cell becomes "0".
                        oSection.Key(sPrefix & "") = GetPath(.Cells(7).Value, False)
                        oSection.Key(sPrefix & "SŢɫ͵") = GetPath(.Cells(8).Value, False)
                        nIndex += 1
                    End If
                End With
            Next
        Finally
            oSection = Nothing
        End Try

        ' Variablen speichern
        _oIPTCReplace.Save(False)
        ' _oSection is flagged as changed before the INI file is saved, and _oWinInit is reloaded
        ' only after that save.
        _oSection.IsChanged = True
        _oINI.Save(False)
        _oWinInit.Load()

        ' Ergebnis setzen
        Me.DialogResult = Windows.Forms.DialogResult.OK

        ' Nachfragen, ob die Änderungen sofort wirken sollen und ggf. den Neustart des Programms
        ' vorbereiten
        Dim msg As eButton
        ' SelectINIPath sets _NewStart; in that case the user is asked whether to restart now.
        If _NewStart Then
            msg = Message.Show(String.Format(_Resources(39), System.Environment.NewLine), _Resources(40), eIcon.Question, eButton.YesNoCancel, eButton.Yes, "")
            Select Case msg
                ' On Yes the dialog closes first, then the main form frmWPIPTC gets NewStart and
                ' is closed. No and Cancel both only close the dialog; the settings are already
                ' saved either way.
                Case eButton.Yes
                    With My.Forms.frmWPIPTC
                        Me.Close()
                        .NewStart = True
                        .Close()
                    End With
                Case Else
                    Me.Close()
            End Select
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Turns a cell value into the text of an integer; IsFile only supplies the fallback, with
    ''' CInt(False) giving "0" and CInt(True) "-1". Examples: Nothing with IsFile False gives "0",
    ''' and Boolean True gives "-1". The string "2.5" gives "2" because CInt rounds halves to even,
    ''' and "abc" gives the fallback.
    ''' </summary>
    Private Function GetPath(ByVal Expression As Object, ByVal IsFile As Boolean) As String
        If Expression Is Nothing Then Return CStr(CInt(IsFile))
        If TypeOf Expression Is Boolean Then Return CStr(CInt(Expression))
        If TypeOf Expression Is String Then
            If IsNumeric(Expression) Then Return CStr(CInt(Expression))
            Return CStr(CInt(IsFile))
        End If
        ' Non-string values such as Integer or Decimal reach this point. A number too large for
        ' Integer makes CInt throw, and the Catch then returns the fallback.
        Try
            If IsNumeric(Expression) Then
                Return CStr(CInt(Expression))
            Else
                Return CStr(CInt(IsFile))
            End If
        Catch
            Return CStr(CInt(IsFile))
        End Try
    End Function

    ''' <summary>
    ''' Nothing becomes an empty string and Booleans become "-1" or "0", as in GetPath. Any other
    ''' value keeps its ToString text.
    ''' </summary>
    Private Function GetValue(ByVal Expression As Object) As String
        If Expression Is Nothing Then Return String.Empty
        If TypeOf Expression Is Boolean Then Return CStr(CInt(Expression))
        If TypeOf Expression Is String Then Return CStr(Expression)
        Return Expression.ToString
    End Function

    ''' <summary>
    ''' Cancel closes without touching the INI objects, because every write happens in SaveChanges.
    ''' </summary>
    Private Sub DialogAbort(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#Region "Methoden [Grid]"

    ''' <summary>
    ''' Builds a read-only header row of three cells. The first cell's Tag holds True, and the
    ''' selection colors equal the normal colors, so a selected header looks unchanged.
    ''' </summary>
    Public Function CreateSubHeader(ByVal Value As String, ByVal ForeColor As Color, ByVal BackColor As Color) As DataGridViewRow
        Dim Row As New DataGridViewRow
        Dim cell As New DataGridViewTextBoxCell

        cell.ToolTipText = Value
        cell.Value = Value
        cell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        cell.Tag = True
        cell.Style.WrapMode = DataGridViewTriState.True

        ' This replaces the tooltip set from Value above, so the header shows the resource 75
        ' text.
        cell.ToolTipText = _Resources(75)

        Row.Cells.Add(cell)
        Row.Cells.Add(New DataGridViewTextBoxCell)
        Row.Cells.Add(New DataGridViewTextBoxCell)

        For i As Integer = 0 To Row.Cells.Count - 1
            With Row.Cells(i)
                With .Style
                    .BackColor = BackColor
                    .ForeColor = ForeColor
                    .SelectionBackColor = BackColor
                    .SelectionForeColor = ForeColor
                End With
                .ReadOnly = True
            End With
        Next

        Return Row
    End Function

    ''' <summary>
    ''' Builds a description cell, a combo box of numbers and a reset button. The numbers run from
    ''' lstBegin to lstEnd in steps of lstIntervals; for example 0, 100, 25 gives "0", "25", "50",
    ''' "75", "100". lstIntervals must not be 0, or the fill loop never ends.
    ''' </summary>
    Public Function CreateNumEntry(ByVal Description As String, ByVal Sec As Section, ByVal Key As String, _
                                   ByVal lstBegin As Integer, ByVal lstEnd As Integer, ByVal lstIntervals As Integer, ByVal Value As Integer) As DataGridViewRow
        Dim Row As New DataGridViewRow
        Dim cell As New DataGridViewTextBoxCell
        cell.ToolTipText = Description
        cell.Value = Description
        ' The description cell's Tag keeps the default number.
        cell.Tag = Value

        Row.Cells.Add(cell)

        cell.ValueType = GetType(DateTime)

        Dim c As New DataGridViewComboBoxCell
        For i As Integer = lstBegin To lstEnd Step lstIntervals
            c.Items.Add(i.ToString)
        Next
        ' A key starting with "(į" is treated as a search. The text after its first character goes
        ' to KeyFind, and the resulting Key array becomes the Tag; the first match supplies the
        ' shown value, or the default when nothing is found.
        If Key.StartsWith("(į") Then
            With c
                .Tag = Sec.KeyFind(Key.Substring(1), False)
                If .Tag IsNot Nothing AndAlso DirectCast(c.Tag, INI.Key()).Length > 0 Then
                    .Value = DirectCast(c.Tag, INI.Key())(0).Value
                Else
                    .Value = Value.ToString
                End If
            End With
        Else
            With c
                .Tag = Sec.Key(Key)
                If .Tag IsNot Nothing Then
                    .Value = DirectCast(c.Tag, INI.Key).Value
                Else
                    ' A missing plain key is created with the default value. Unlike path and color
                    ' rows, a number row therefore always carries a Key that SaveChanges will
                    ' write.
                    .Value = Value.ToString
                    Sec.Key(Key) = Value
                    .Tag = Sec.Key(Key)
                End If
            End With
        End If
        c.Style.Alignment = DataGridViewContentAlignment.MiddleRight
        Row.Cells.Add(c)

        Dim ResBtn As New RenraRia.Grid.ColorButtonCell
        ResBtn.ToolTipText = _Resources(73)
        ResBtn.ValueType = GetType(Image)
        ResBtn.Value = My.Resources.Reset12
        Row.Cells.Add(ResBtn)

        Return Row
    End Function

    ''' <summary>
    ''' Path row: a description cell whose Tag holds the default, a text cell bound to the INI key,
    ''' and a file button.
    ''' </summary>
    Public Function CreatePathEntry(ByVal Description As String, ByVal Sec As Section, ByVal Key As String, ByVal [Default] As String) As DataGridViewRow
        Dim Row As New DataGridViewRow
        Dim cell As New DataGridViewTextBoxCell

        cell.ToolTipText = Description
        cell.Value = Description
        cell.Tag = [Default]
        Row.Cells.Add(cell)

        cell.ValueType = GetType(String)

        cell = New DataGridViewTextBoxCell
        cell.Tag = Sec.Key(Key)
        ' When the key is absent, the cell shows the default but its Tag stays Nothing, so
        ' SaveChanges writes nothing for it.
        If cell.Tag IsNot Nothing Then
            cell.Value = DirectCast(cell.Tag, INI.Key).Value
        Else
            cell.Value = [Default]
        End If
        cell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        Row.Cells.Add(cell)

        Dim btn As New RenraRia.Grid.ColorButtonCell
        btn.ToolTipText = _Resources(74)
        btn.ValueType = GetType(Image)
        btn.Value = My.Resources.OpenFile12
        btn.Tag = "kųɧͯ"
        Row.Cells.Add(btn)

        Return Row
    End Function

    ''' <summary>
    ''' Color row whose combo box lists, by name, every property of Color and SystemColors that is
    ''' typed as Color, so both named and system colors can be picked.
    ''' </summary>
    Public Function CreateColorEntry(ByVal Description As String, ByVal Sec As Section, ByVal Key As String, ByVal Color As System.Drawing.Color) As DataGridViewRow
        Dim Row As New DataGridViewRow

        ' Definition Beschreibung-Cell
        Dim dgcDescription As New DataGridViewTextBoxCell
        dgcDescription.ToolTipText = Description
        dgcDescription.Value = Description
        dgcDescription.Tag = Color

        Row.Cells.Add(dgcDescription)

        ' Definition Preview-Cell
        Dim dgcPreview As New DataGridViewComboBoxCell
        dgcPreview.ValueType = GetType(String)
        For Each pi As System.Reflection.PropertyInfo In GetType(System.Drawing.Color).GetProperties
            If pi.PropertyType Is GetType(System.Drawing.Color) Then dgcPreview.Items.Add(pi.Name)
        Next
        For Each pi As System.Reflection.PropertyInfo In GetType(System.Drawing.SystemColors).GetProperties
            If pi.PropertyType Is GetType(System.Drawing.Color) Then dgcPreview.Items.Add(pi.Name)
        Next
        ' Same key lookup as CreateNumEntry, except that a missing plain key is not created; the
        ' color's Name is only shown.
        If Key.StartsWith("(į") Then
            With dgcPreview
                .Tag = Sec.KeyFind(Key.Substring(1), False)
                If .Tag IsNot Nothing AndAlso DirectCast(dgcPreview.Tag, INI.Key()).Length > 0 Then
                    .Value = DirectCast(dgcPreview.Tag, INI.Key())(0).Value
                Else
                    .Value = Color.Name
                End If
            End With
        Else
            With dgcPreview
                .Tag = Sec.Key(Key)
                If .Tag IsNot Nothing Then
                    .Value = DirectCast(dgcPreview.Tag, INI.Key).Value
                Else
                    .Value = Color.Name
                End If
            End With
        End If
        dgcPreview.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

        Row.Cells.Add(dgcPreview)

        ' Definition Reset-Button
        Dim ResBtn As New RenraRia.Grid.ColorButtonCell
        ResBtn.ToolTipText = _Resources(73)
        ResBtn.ValueType = GetType(Image)
        ResBtn.Value = My.Resources.Reset12
        Row.Cells.Add(ResBtn)

        Return Row
    End Function

#End Region

#End Region

End Class
