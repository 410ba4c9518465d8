' Builds the rows of the options dialog's settings grids and handles the clicks, focus changes and
' painting on those grids. Each Create…Entry function returns a three-cell row: a description cell
' whose Tag holds the default value, a value cell whose Tag holds the matching INI key (or
' Nothing), and a button cell. OnCellClick later reads those Tags to restore a default, edit a
' separated list, pick a file, or open a combo box. The enter, leave and mouse handlers keep the
' shared _CurrentRow and _SelectedGrid fields in step and force repaints. OnPostPaint draws a top
' border line on the first visible row.
Imports System.IO
Imports RenraRia.Win32.Registry
Imports RenraRia.Localization

Partial Public Class dlgOptions
  Inherits Form
  Implements ILocalizationResource

#Region "Protected Member"
#End Region

#Region "Private Member"
#End Region

#Region "Functions"
  ''' <summary>
  ''' Builds a checkbox row for a Boolean INI setting. The value cell is read from the section, and
  ''' the last cell is a reset button that OnCellClick handles by restoring the default stored in
  ''' the first cell's Tag.
  ''' </summary>
  Public Function CreateBoolEntry(ByVal Description As String, ByVal _Section As INI.Section, ByVal Key As String, ByVal DefaultValue As Boolean) As DataGridViewRow
    Dim _Check As DataGridViewCheckBoxCell
    Dim _Button As RenraRia.Grid.ColorButtonCell
    Dim _Text As DataGridViewTextBoxCell
    Dim _Row As New DataGridViewRow
    '
    _Text = New DataGridViewTextBoxCell
    _Text.ToolTipText = Description
    _Text.Value = Description
    ' CInt turns True into -1 and False into 0. On reset the value cell's ValueType is Boolean, so
    ' OnCellClick applies CBool and -1 becomes True again.
    _Text.Tag = CInt(DefaultValue)
    _Row.Cells.Add(_Text)
    '-----------------------------------------------------------------
    _Check = New DataGridViewCheckBoxCell
    _Check.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
    _Check.ValueType = GetType(Boolean)
    ' A key starting with the FixText marker drops its first character and is looked up with
    ' KeyFind. That returns an array of matching keys, and only the first one's value is used.
    If Key.StartsWith(FixText("(į")) Then
      _Check.Tag = _Section.KeyFind(Key.Substring(1), False)
      ' If there is no match or the array is empty, the default is shown, and nothing is written
      ' back to the section on this branch.
      If _Check.Tag IsNot Nothing AndAlso DirectCast(_Check.Tag, INI.Key()).Length > 0 Then
        ' Any nonzero stored number counts as checked, so "1" and "-1" both give True.
        _Check.Value = CInt(DirectCast(_Check.Tag, INI.Key())(0).Value) <> 0
      Else
        _Check.Value = DefaultValue
      End If
    Else
      _Check.Tag = _Section.Key(Key)
      If _Check.Tag IsNot Nothing Then
        _Check.Value = CInt(DirectCast(_Check.Tag, INI.Key).Value) <> 0
      Else
        ' If a plain key is missing, the default is written into the section and the key is read
        ' back, so the Tag refers to a real key from then on.
        _Check.Value = DefaultValue
        _Section.Key(Key) = DefaultValue
        _Check.Tag = _Section.Key(Key)
      End If
    End If
    _Check.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
    _Row.Cells.Add(_Check)
    '-----------------------------------------------------------------
    _Button = New RenraRia.Grid.ColorButtonCell
    ' The ColorButtonCell gets no Tag. OnCellClick therefore takes its Nothing branch, which
    ' resets the value.
    _Button.ToolTipText = _Resources(73)
    _Button.ValueType = GetType(Image)
    _Button.Value = My.Resources.Reset12
    _Row.Cells.Add(_Button)
    '-----------------------------------------------------------------
    Return _Row
  End Function

  ''' <summary>
  ''' Builds a row for a setting holding a list of values joined by Seperator. Arguments serves as
  ''' both the default and the reset value. Values is the choice list offered when the list is
  ''' edited.
  ''' </summary>
  Public Function CreateCSLEntry(ByVal Description As String, ByVal _Section As INI.Section, ByVal Key As String, ByVal Seperator As Char, ByVal Arguments As String, ByVal Values As String()) As DataGridViewRow
    Dim _Row As New DataGridViewRow
    Dim _Button As DataGridViewButtonCell
    Dim _CellValue As DataGridViewTextBoxCell
    '
    _CellValue = New DataGridViewTextBoxCell
    _CellValue.ToolTipText = Description
    _CellValue.Value = Description
    _CellValue.Tag = Arguments
    _Row.Cells.Add(_CellValue)
    _CellValue = New DataGridViewTextBoxCell
    ' Add cell value
    _CellValue.Tag = _Section.Key(Key)
    If (_CellValue.Tag IsNot Nothing) Then
      _CellValue.Value = DirectCast(_CellValue.Tag, INI.Key).Value
    Else : _CellValue.Value = Arguments
    End If
    _CellValue.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
    _Row.Cells.Add(_CellValue)
    ' Add cell button
    _CellValue.ReadOnly = True
    _Button = New DataGridViewButtonCell
    _Button.ToolTipText = _Resources(72)
    ' This text is the same FixText value that OnCellClick matches to open the list editor.
    ' Changing one without the other breaks the click handling.
    _Button.Value = FixText("-Ĭȯ")
    ' The separator and choice list travel with the button in its Tag, for use when the list is
    ' edited.
    Dim _Entry As New CSLEntry With {.Seperator = Seperator, .Values = Values}
    _Button.Tag = _Entry
    _Row.Cells.Add(_Button)
    '-----------------------------------------------------------------
    Return _Row
  End Function

  ''' <summary>
  ''' Builds a combo-box row for a setting chosen from Values. DefaultValue is used when the key is
  ''' missing, and the reset button restores it.
  ''' </summary>
  Public Function CreateComboEntry(ByVal Description As String, ByVal _Section As INI.Section, ByVal Key As String, ByVal DefaultValue As String, ByVal Values As String()) As DataGridViewRow
    Dim _Row As New DataGridViewRow
    Dim _Button As RenraRia.Grid.ColorButtonCell
    Dim _Text As DataGridViewTextBoxCell
    Dim _Combo As DataGridViewComboBoxCell
    '
    _Text = New DataGridViewTextBoxCell
    With _Text
      .ToolTipText = Description
      .Value = Description
      .Tag = DefaultValue
    End With : _Row.Cells.Add(_Text)
    '-----------------------------------------------------------------
    _Combo = New DataGridViewComboBoxCell
    ' An empty Values array gives an upper bound of -1, so no items are added. Values itself must
    ' not be Nothing.
    For i As Integer = 0 To Values.GetUpperBound(0)
      _Combo.Items.Add(Values(i))
    Next
    With _Combo
      ' The combo's Tag holds the INI key, or Nothing. When it holds a key, that key's stored
      ' value is shown.
      .Tag = _Section.Key(Key)
      If .Tag IsNot Nothing Then
        .Value = DirectCast(.Tag, INI.Key).Value
      Else
        .Value = DefaultValue
      End If
      .Style.Alignment = DataGridViewContentAlignment.MiddleLeft
    End With
    _Row.Cells.Add(_Combo)
    '-----------------------------------------------------------------
    _Button = New RenraRia.Grid.ColorButtonCell
    _Button.ToolTipText = _Resources(73)
    _Button.ValueType = GetType(Image)
    _Button.Value = My.Resources.Reset12
    _Row.Cells.Add(_Button)
    '-----------------------------------------------------------------
    Return _Row
  End Function
#End Region

#Region "DataGridView"
  ''' <summary>
  ''' Handles clicks on the settings grids. Which kind of cell was clicked, and then the button's
  ''' text or Tag, decides the action.
  ''' </summary>
  Private Sub OnCellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataMisc.CellClick, dgvIPTCReplace.CellClick
    ' Header clicks give RowIndex -1 and are ignored.
    If e.RowIndex = -1 Then Return
    Dim _Grid As DataGridView = DirectCast(sender, DataGridView)
    '
    Select Case True
      Case TypeOf _Grid.Rows(e.RowIndex).Cells(e.ColumnIndex) Is DataGridViewButtonCell
        ' Plain button cells are told apart by their display text, as set when the row was built.
        Select Case CStr(DirectCast(_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewButtonCell).Value)
          Case FixText("1")
            With _Grid.Rows(e.RowIndex)
              Try
                ' The case order matters. An Integer value cell is tested first, then a Color
                ' default, then String and Boolean. For example, a Boolean row's Tag of -1 reaches
                ' the Boolean case and becomes True. Anything else falls back to the default's
                ' ToString.
                Select Case True
                  Case .Cells(1).ValueType Is GetType(Integer) : .Cells(1).Value = CInt(.Cells(0).Tag)
                  Case TypeOf .Cells(0).Tag Is Color : .Cells(1).Value = DirectCast(.Cells(0).Tag, Color).Name
                  Case .Cells(1).ValueType Is GetType(String) : .Cells(1).Value = CStr(.Cells(0).Tag)
                  Case .Cells(1).ValueType Is GetType(Boolean) : .Cells(1).Value = CBool(.Cells(0).Tag)
                  Case Else : .Cells(1).Value = .Cells(0).Tag.ToString
                End Select
              Catch ex As Exception : RenraRia.MessageBox.Message.Show(Me, ex.Message, String.Empty, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
              End Try
            End With
          Case FixText("-Ĭȯ")
            With _Grid.Rows(e.RowIndex)
              If TypeOf DirectCast(_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewButtonCell).Tag Is CSLEntry Then
                Dim _Entry As CSLEntry = DirectCast(DirectCast(_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewButtonCell).Tag, CSLEntry)
                ' The current text is split on the entry's separator, edited in the list dialog,
                ' and joined back. For example, "a;b" with ';' becomes {"a","b"} before editing.
                .Cells(1).Value = String.Join(_Entry.Seperator, RenraRia.Dialog.EditDialog.EditList(Me, CStr(_Grid.Rows(e.RowIndex).Cells(1).Value).Split(_Entry.Seperator), _Resources(65), _Entry.Values, False, -1, True, False))
              End If
            End With
          Case Else
        End Select
      Case TypeOf _Grid.Rows(e.RowIndex).Cells(e.ColumnIndex) Is RenraRia.Grid.ColorButtonCell
        With _Grid.Rows(e.RowIndex)
          ' A Tag that is not a String gives Nothing here, and such a cell is treated as a reset
          ' button.
          Dim _Tag As String = TryCast(.Cells(e.ColumnIndex).Tag, String)
          Select Case _Tag
            Case Nothing
              Try
                Select Case True
                  Case .Cells(1).ValueType Is GetType(Integer) : .Cells(1).Value = CInt(.Cells(0).Tag)
                  Case TypeOf .Cells(0).Tag Is Color : .Cells(1).Value = DirectCast(.Cells(0).Tag, Color).Name
                  Case .Cells(1).ValueType Is GetType(String) : .Cells(1).Value = CStr(.Cells(0).Tag)
                  Case .Cells(1).ValueType Is GetType(Boolean) : .Cells(1).Value = CBool(.Cells(0).Tag)
                  Case Else : .Cells(1).Value = .Cells(0).Tag.ToString
                End Select
              Catch ex As Exception : RenraRia.MessageBox.Message.Show(Me, ex.Message, String.Empty, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
              End Try
            ' Runs a file picker for a path setting, with the current path in the value cell as
            ' the starting point.
            Case FixText("kųɧͯ")
              '
              Try
                Using _Dialog As New OpenFileDialog
                  With _Dialog
                    .FileName = DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(1).Value
                    ' The dialog opens in the folder of the current path.
                    .InitialDirectory = IO.Path.GetDirectoryName(.FileName)
                    .Title = DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(0).Value
                    .DefaultExt = FixText("jŬɨ")
                    .Filter = _Resources(66) + FixText("") + _Resources(67) + FixText("xĩȬ̫")
                    .AddExtension = True
                    .AutoUpgradeEnabled = True
                    ' CheckFileExists is off so a new file name can be typed. The branch below
                    ' then decides what happens to a file that does not exist.
                    .CheckFileExists = False
                    .CheckPathExists = True
                    .DereferenceLinks = True
                    .FilterIndex = 1
                    .Multiselect = False
                    .RestoreDirectory = True
                    .ValidateNames = True
                    '
                    Select Case .ShowDialog(Me)
                      Case Windows.Forms.DialogResult.OK
                      Case Windows.Forms.DialogResult.Cancel : Exit Sub
                      Case Else : Exit Sub
                    End Select
                    '
                    If Not IO.File.Exists(.FileName) Then
                      Dim _MB As RenraRia.MessageBox.eButton = RenraRia.MessageBox.Message.Show(Me, _Resources(68) + Environment.NewLine + String.Format(_Resources(69), CStr(DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(1).Value)), _Resources(70), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.None, String.Empty)
                      Select Case _MB
                        Case RenraRia.MessageBox.eButton.Yes
                          Try
                            ' Copies from the path still in the value cell to the chosen name. A
                            ' failure, such as a missing source file, is reported and aborts the
                            ' change.
                            System.IO.File.Copy(CStr(DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(1).Value), .FileName)
                          Catch ex As Exception
                            RenraRia.MessageBox.Message.Show(Me, _Resources(71) + Environment.NewLine + ex.Message, _Resources(70), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                            Exit Sub
                          End Try
                        ' No or Cancel shows a notice and keeps the old path.
                        Case Else
                          RenraRia.MessageBox.Message.Show(Me, _Resources(71), _Resources(70), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                          Exit Sub
                      End Select
                    End If
                    '
                    DirectCast(sender, DataGridView).Rows(e.RowIndex).Cells(1).Value = .FileName
                  End With
                End Using
              Catch ex As Exception
              End Try
          End Select
        End With
      ' Clicking a combo cell makes it current, starts editing, and drops the list down at once,
      ' so one click is enough to choose.
      Case TypeOf _Grid.Rows(e.RowIndex).Cells(e.ColumnIndex) Is DataGridViewComboBoxCell
        ' Show drowpdown menu immediately
        _Grid.CurrentCell = DirectCast(_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewComboBoxCell)
        _Grid.BeginEdit(False)
        ' EditingControl can be Nothing if editing did not start, for example when the cell is
        ' read-only.
        If _Grid.EditingControl IsNot Nothing Then
          With DirectCast(_Grid.EditingControl, ComboBox)
            .DroppedDown = True
          End With
        End If
    End Select
  End Sub

  ''' <summary>
  ''' Records the entered row in _CurrentRow. Invalidating the row and calling Update repaints it at
  ''' once rather than at the next idle paint.
  ''' </summary>
  Private Sub OnCellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvIPTCReplace.CellEnter, dgvPrograms.CellEnter, dgvCodeSet.CellEnter
    Select Case e.RowIndex > -1
      Case True
        _CurrentRow = e.RowIndex
        With DirectCast(sender, DataGridView)
          .InvalidateRow(e.RowIndex)
          .Update()
        End With
    End Select
  End Sub

  ''' <summary>
  ''' Clears _CurrentRow to -1 when the cell is left and repaints the row it left.
  ''' </summary>
  Private Sub OnCellLeave(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvIPTCReplace.CellLeave, dgvPrograms.CellLeave, dgvCodeSet.CellLeave
    Select Case e.RowIndex > -1
      Case True
        _CurrentRow = -1
        With DirectCast(sender, DataGridView)
          .InvalidateRow(e.RowIndex)
          .Update()
        End With
    End Select
  End Sub

  ''' <summary>
  ''' Repaints the pressed cell at once. Header positions with index -1 are skipped.
  ''' </summary>
  Private Sub OnCellMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvPrograms.CellMouseDown, dgvCodeSet.CellMouseDown
    Select Case e.RowIndex > -1
      Case True
        Select Case e.ColumnIndex > -1
          Case True
            With DirectCast(sender, DataGridView)
              .InvalidateCell(.Rows(e.RowIndex).Cells(e.ColumnIndex))
              .Update()
            End With
        End Select
    End Select
  End Sub

  ''' <summary>
  ''' Repaints the cell again when the mouse button is released, pairing with OnCellMouseDown.
  ''' </summary>
  Private Sub OnCellMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvPrograms.CellMouseUp, dgvCodeSet.CellMouseUp
    Select Case e.RowIndex > -1
      Case True
        Select Case e.ColumnIndex > -1
          Case True
            With DirectCast(sender, DataGridView)
              .InvalidateCell(.Rows(e.RowIndex).Cells(e.ColumnIndex))
              .Update()
            End With
        End Select
    End Select
  End Sub


  ''' <summary>
  ''' When a grid loses focus, _SelectedGrid is cleared. If a current cell exists, _CurrentRow is
  ''' reset and that row repainted.
  ''' </summary>
  Private Sub OnControlLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvIPTCReplace.Leave, dgvPrograms.Leave, dgvCodeSet.Leave
    With DirectCast(sender, DataGridView)
      _SelectedGrid = Nothing
      Select Case .CurrentCellAddress.Y > -1
        Case True
          _CurrentRow = -1
          .InvalidateRow(.CurrentCellAddress.Y)
          .Update()
      End Select
    End With
  End Sub

  ''' <summary>
  ''' When a grid gains focus, it becomes _SelectedGrid and its current row is restored into
  ''' _CurrentRow. This mirrors OnControlLeave.
  ''' </summary>
  Private Sub OnControlEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvIPTCReplace.Enter, dgvCodeSet.Enter, dgvPrograms.Enter
    With DirectCast(sender, DataGridView)
      _SelectedGrid = DirectCast(sender, DataGridView)
      Select Case .CurrentCellAddress.Y > -1
        Case True
          Me._CurrentRow = .CurrentCellAddress.Y
          .InvalidateRow(.CurrentCellAddress.Y)
          .Update()
      End Select
    End With
  End Sub

  ''' <summary>
  ''' Repaints a row as the mouse leaves it.
  ''' </summary>
  Private Sub OnCellMouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPrograms.CellMouseLeave, dgvIPTCReplace.CellMouseLeave, dgvCodeSet.CellMouseLeave
    Select Case e.RowIndex > -1
      Case True
        DirectCast(sender, DataGridView).InvalidateRow(e.RowIndex)
        DirectCast(sender, DataGridView).Update()
    End Select
  End Sub

  ''' <summary>
  ''' Repaints a row as the mouse enters it.
  ''' </summary>
  Private Sub OnCellMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPrograms.CellMouseEnter, dgvIPTCReplace.CellMouseEnter, dgvCodeSet.CellMouseEnter
    Select Case e.RowIndex > -1
      Case True
        DirectCast(sender, DataGridView).InvalidateRow(e.RowIndex)
        DirectCast(sender, DataGridView).Update()
    End Select
  End Sub

  ''' <summary>
  ''' Draws a line along the top edge of the first displayed row. Its colour follows the grid's
  ''' CellBorderStyle.
  ''' </summary>
  Private Sub OnPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dgvPrograms.RowPostPaint, dgvIPTCReplace.RowPostPaint, dgvCodeSet.RowPostPaint
    If e.IsFirstDisplayedRow Then
      With DirectCast(sender, DataGridView)
        Dim rect As Drawing.Rectangle = e.RowBounds
        ' With column headers shown, the line moves up one pixel onto the boundary below the
        ' header.
        If .ColumnHeadersVisible Then rect.Y -= 1
        Select Case .CellBorderStyle
          Case DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.SingleHorizontal
            Using p As New Drawing.Pen(.GridColor)
              e.Graphics.DrawLine(p, rect.Location, New Point(rect.Right - 1, rect.Y))
            End Using
          ' With no cell borders, the line is drawn in the background colour.
          Case DataGridViewCellBorderStyle.None
            Using p As New Drawing.Pen(.BackgroundColor)
              e.Graphics.DrawLine(p, rect.Location, New Point(rect.Right - 1, rect.Y))
            End Using
          Case DataGridViewCellBorderStyle.Raised, DataGridViewCellBorderStyle.RaisedHorizontal
            Dim _Highlight As Color, _Shadow As Color
            ' GetContrastedColors fills _Shadow and _Highlight from the default back colour.
            ' Raised styles use the highlight.
            RenraRia.Dialog.Routinen.DataGridView.GetContrastedColors(.DefaultCellStyle.BackColor, _Shadow, _Highlight)
            Using p As New Drawing.Pen(_Highlight)
              e.Graphics.DrawLine(p, rect.Location, New Point(rect.Right - 1, rect.Y))
            End Using
          Case DataGridViewCellBorderStyle.Sunken, DataGridViewCellBorderStyle.SunkenHorizontal
            Dim _Highlight As Color, _Shadow As Color
            ' Sunken styles draw the same line in the shadow colour instead.
            RenraRia.Dialog.Routinen.DataGridView.GetContrastedColors(.DefaultCellStyle.BackColor, _Shadow, _Highlight)
            Using p As New Drawing.Pen(_Shadow)
              e.Graphics.DrawLine(p, rect.Location, New Point(rect.Right - 1, rect.Y))
            End Using
        End Select
      End With
    End If
  End Sub
#End Region


End Class
