Imports RenraRia
Imports RenraRia.Dialog.Routinen.Controls
Imports RenraRia.Dialog.Routinen.Controls.Cursor

Partial Public Class POI
    Inherits System.Windows.Forms.Form

#Region " Implement ILocalizationResource "

#End Region

#Region " Properties "

    ''' <summary>
    ''' Tracks unsaved edits. MarkDirty sets it after each change, a successful save in
    ''' btnSave_Click clears it, and OnClosing asks the user to save while it is True.
    ''' </summary>
    Public Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change updates the backing field and the Apply button, so assigning the
            ' same value again does nothing.
            If _Dirty <> value Then
                _Dirty = value

                ' The Apply button's availability mirrors the dirty state.
                btnApply.Enabled = value
            End If
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Reads a POI text file into grdPOIList. Lines like "[Name|ForeColor|BackColor]" start a
    ''' section, the tab-separated lines after them become its rows, and blank lines are skipped.
    ''' Rows read here do not mark the form dirty.
    ''' </summary>
    Public Sub LoadPOIFromFile(ByVal FileName As String)
        Dim c As New WaitCursor(Me)
        Try
            c.On()
            Dim DoReplace As Boolean = False

            ' A null, empty or missing file name leaves silently; the outer Finally still turns
            ' the wait cursor off.
            If (String.IsNullOrEmpty(FileName) = True) OrElse (IO.File.Exists(FileName) = False) Then Exit Sub
            Try
                ' Held True for the whole load and reset in the inner Finally, even when parsing
                ' throws.
                Me._LoadingData = True
                grdPOIList.SuspendLayout()
                Dim Data() As String

                ' Section and readSection carry the current target section from a header line to
                ' the data lines that follow it.
                Dim Section As Grid.Section = Nothing
                Dim readSection As Boolean = False
                Using sr As IO.StreamReader = IO.File.OpenText(FileName)
                    Try
                        Do While sr.EndOfStream = False
                            Dim Line As String = sr.ReadLine
                            Dim Value() As String
                            Dim ForeColor, BackColor As Color
                            Dim ex As Exception

                            If String.IsNullOrEmpty(Line) = True Then
                                Continue Do
                            ElseIf (Line.StartsWith("["c)) AndAlso (Line.EndsWith("]"c)) Then
                                ' Example: "[Hotels|Red|White]" splits into Hotels, Red and White.
                                ' "[Hotels]" yields one part and keeps the default black-on-white
                                ' header.
                                Value = Line.TrimStart("["c).TrimEnd("]"c).Split("|"c)
                                ForeColor = Color.Black
                                BackColor = Color.White
                                If Value.Length = 3 Then
                                    Try
                                        ForeColor = Color.FromName(Value(1))
                                        BackColor = Color.FromName(Value(2))
                                    Catch ex
                                    End Try
                                End If
                                Line = Value(0)
                                ' Once the user chose All, the question is skipped and existing
                                ' sections of the same name are reused silently through the lookup
                                ' below.
                                If DoReplace = False Then
                                    If grdPOIList.Sections.Contains(Line, StringComparison.OrdinalIgnoreCase) = True Then
                                        ' Yes merges the file's rows into the existing section,
                                        ' and No asks for another name. All merges this and every
                                        ' later duplicate without asking. Cancel stops the load
                                        ' and keeps the rows already added.
                                        Select Case MessageBox.Message.Show(Me, String.Format(_Resources(48), Environment.NewLine, Line), _Resources(47), MessageBox.eIcon.Question, MessageBox.eButton.YesNoAllCancel, MessageBox.eButton.All, String.Empty)
                                            Case MessageBox.eButton.Yes
case_Yes:
                                                Section = grdPOIList.Sections(Line)
                                                readSection = True
                                                Continue Do
                                            Case MessageBox.eButton.No
                                                ' The counter is 2 after its first increment, so for
                                                ' "Hotels" the first free name among "Hotels)2(",
                                                ' "Hotels)3(" and so on is proposed.
                                                Dim i As Integer = 1
                                                Dim sNewLine As String
                                                Do
                                                    i += 1
                                                    sNewLine = String.Concat(Line, ")"c, i.ToString, "("c)
                                                    If grdPOIList.Sections.Contains(sNewLine, StringComparison.OrdinalIgnoreCase) = False Then
                                                        Exit Do
                                                    End If
                                                Loop
                                                ' ListenAuswahl receives the existing section names
                                                ' and the suggested name; the string it returns
                                                ' becomes the section name.
                                                Line = RenraRia.Dialog.Listen.ListenAuswahl(Me, grdPOIList.Sections.Names, _Resources(49), True, sNewLine, Nothing)
                                                ' This check is case-sensitive, so a name that
                                                ' matches an existing section only when case is
                                                ' ignored goes to case_No and is added as a new
                                                ' section.
                                                If grdPOIList.Sections.Contains(Line, StringComparison.Ordinal) = True Then
                                                    GoTo case_Yes
                                                Else
                                                    GoTo case_No
                                                End If
                                            Case MessageBox.eButton.All
                                                DoReplace = True
                                                GoTo case_Yes
                                            Case MessageBox.eButton.Cancel
                                                Exit Sub
                                        End Select
                                        Continue Do
                                    End If
                                End If
                                ' Reached when no duplicate question was asked. If the lookup
                                ' gives Nothing, control falls through to creating the section.
                                Section = grdPOIList.Sections(Line)
                                readSection = True
                                If Section IsNot Nothing Then Continue Do
case_No:
                                ' New sections start collapsed and in virtual mode, with the
                                ' header colours read from the bracket line.
                                Section = grdPOIList.Sections.Add(Line, Line)
                                Section.UseVirtualMode = True
                                Section.Collapse(True)
                                With Section.HeaderRow
                                    .ForeColor = ForeColor
                                    .BackColor = BackColor
                                End With
                                readSection = True
                                Continue Do
                            End If

                            ' Data lines before the first header line have no target section and
                            ' are ignored.
                            If readSection = False Then Continue Do
                            ' Example: "Home<TAB>52.5<TAB>13.4<TAB>34<TAB>0.01<TAB>3" gives six
                            ' fields (upper bound 5), so priority 3 is added. A five-field line is
                            ' added without a priority.
                            Data = Line.Split(ControlChars.Tab)
                            If Data.GetUpperBound(0) = 5 Then
                                ' Val reads a period as the decimal separator regardless of the
                                ' current culture, which matches the en-US format SavePOIToFile
                                ' writes; text Val cannot read becomes 0.
                                Section.Rows.Add(Data(0), New Types.Latitude(Val(Data(1))), New Types.Longitude(Val(Data(2))), Val(Data(3)), Val(Data(4)), CInt(Val(Data(5))))
                            Else
                                Section.Rows.Add(Data(0), New Types.Latitude(Val(Data(1))), New Types.Longitude(Val(Data(2))), Val(Data(3)), Val(Data(4)))
                            End If
                        Loop
                    Finally
                        sr.Close()
                    End Try
                End Using
            Finally
                ' Restores grid layout and cursor state whatever happened while reading.
                grdPOIList.ResumeLayout()
                grdPOIList.UseWaitCursor = False
                Me._LoadingData = False
            End Try
        Finally
            c.Off()
        End Try
    End Sub

    ''' <summary>
    ''' Writes each section as a bracket header line followed by one tab-separated line per row, the
    ''' format LoadPOIFromFile reads. Returns False after showing a message if the folder cannot be
    ''' created or writing fails, and True otherwise.
    ''' </summary>
    Public Function SavePOIToFile(ByVal FileName As String) As Boolean
        Try
            ' The target folder is created on demand, so a first save to a new location works.
            If IO.Directory.Exists(IO.Path.GetDirectoryName(FileName)) = False Then
                Try
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileName))
                Catch ex As Exception
                    MessageBox.Message.Show(String.Concat(_Resources(50), Environment.NewLine, ex.Message), String.Empty, MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, String.Empty)

                    Return False
                End Try
            End If
            Using SW As IO.StreamWriter = IO.File.CreateText(FileName)
                Try
                    ' en-US formatting forces a period as the decimal separator, so the file reads
                    ' back with Val on any system culture.
                    Dim cultureEng As IFormatProvider = Globalization.CultureInfo.CreateSpecificCulture("en-US")

                    For iSection As Integer = 0 To grdPOIList.Sections.Count - 1
                        Dim Section As Grid.Section = grdPOIList.Sections(iSection)
                        ' Colour Name values are written so that LoadPOIFromFile can turn them
                        ' back into colours with Color.FromName.
                        SW.WriteLine("["c & Section.Name & "|"c & Section.HeaderRow.ForeColor.Name & "|"c & Section.HeaderRow.BackColor.Name & "]"c)
                        For Each CurrentRow As DataGridViewRow In Section.Rows.List
                            ' Column order is name, latitude, longitude, altitude, radius,
                            ' priority; latitude and longitude are stored as plain doubles.
                            SW.WriteLine(CStr(CurrentRow.Cells(0).Value) & ControlChars.Tab & DirectCast(CurrentRow.Cells(1).Value, Types.Latitude).toDouble.ToString(cultureEng) & ControlChars.Tab & DirectCast(CurrentRow.Cells(2).Value, Types.Longitude).toDouble.ToString(cultureEng) & ControlChars.Tab & CDbl(CurrentRow.Cells(3).Value).ToString(cultureEng) & ControlChars.Tab & CDbl(CurrentRow.Cells(4).Value).ToString(cultureEng) & ControlChars.Tab & CInt(CurrentRow.Cells(5).Value).ToString)
                        Next
                    Next
                Finally
                    SW.Close()
                End Try
            End Using
        Catch ex As Exception
            MessageBox.Message.Show(String.Concat(_Resources(50), Environment.NewLine, ex.Message), String.Empty, MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, String.Empty)

            Return False
        End Try

        Return True
    End Function

#End Region

#Region " Events "

    Protected Sub MarkDirty()
        ' Assigns only when not yet dirty, leaving it to the property setter to enable Apply once.
        If _Dirty = False Then Dirty = True
    End Sub

    Private Sub FileView_FileDeFocused(ByVal Info As RenraRia.File.FileInfo) Handles _FileView.FileDeFocused
        ' Read GPS is enabled when a file gains focus in the file view and disabled when it loses
        ' focus.
        btnReadGPS.Enabled = False
    End Sub

    Private Sub FileView_FileFocused(ByVal Info As Thumbnail.PictureInfo) Handles _FileView.FileFocused
        btnReadGPS.Enabled = True
    End Sub

    Private Sub DisableReadGPS()
        btnReadGPS.Enabled = False
    End Sub

    Private Sub UpdateAddButton(ByVal Sender As Object, ByVal e As EventArgs) Handles txtPOI.TextChanged

        ' Adding requires a name plus non-empty latitude and longitude values.
        btnPOIAdd.Enabled = (txtPOI.TextLength > 0) AndAlso _
            (geoLatitude.Value IsNot Nothing) AndAlso (geoLatitude.Value.IsEmpty = False) AndAlso _
            (geoLongitude.Value IsNot Nothing) AndAlso (geoLongitude.Value.IsEmpty = False)
    End Sub

    ''' <summary>
    ''' Adds the edited point either as the first row of a newly requested section or directly after
    ''' the current row in its section, then resets the inputs.
    ''' </summary>
    Private Sub btnPOIAdd_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles btnPOIAdd.Click
        ' Cleared on each path that leaves without adding, so the Finally block keeps the user's
        ' input in those cases.
        Dim AllRows As Boolean = True
        Try
            ' With no section yet, the point is built first and a section is requested from the
            ' user through the section dialog.
            If grdPOIList.Sections.Count = 0 Then
                Dim wp As New Types.WayPointEx
                wp.Name = txtPOI.Text
                wp.GPS = New Types.GPSCoordinate(CType(geoLatitude.Value, Types.Latitude), CType(geoLongitude.Value, Types.Longitude), System.Convert.ToDouble(numHeight.Value))
                wp.Radius = System.Convert.ToDouble(numRadius.Value)
                ' Priority comes from the selected combo item, else from numeric text typed into
                ' the combo box, else it keeps its default.
                If cmbPriority.SelectedIndex >= 0 Then
                    wp.Priority = DirectCast(cmbPriority.SelectedItem, ComboboxItem).Value
                ElseIf IsNumeric(cmbPriority.Text) = True Then
                    wp.Priority = CInt(cmbPriority.Text)
                End If

                ' Opens the section header dialog modally. A section is added only if the dialog
                ' raises Result, which SectionHeaderEdit_Result handles.
                Me.btnSectionAdd.PerformClick()
                ' If there is still no section, nothing is added and the inputs stay.
                If grdPOIList.Sections.Count = 0 Then
                    AllRows = False

                    Exit Sub
                End If
                grdPOIList.Sections(0).Rows.Add(wp.Name, wp.GPS.Latitude, wp.GPS.Longitude, wp.GPS.Altitude, wp.Radius, wp.Priority)
                MarkDirty()

                Exit Sub
            End If

            ' The current row decides the target section; header rows and rows outside any section
            ' are rejected with a message.
            Dim cr As DataGridViewRow = grdPOIList.CurrentRow
            Dim crs As Grid.Section = grdPOIList.GetSectionOfRow(cr)
            If crs Is Nothing Then
                MessageBox.Message.Show(_Resources(51), String.Empty, MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, String.Empty)

                AllRows = False
                Exit Sub
            End If
            Dim prio As Integer
            If cmbPriority.SelectedIndex >= 0 Then
                prio = DirectCast(cmbPriority.SelectedItem, ComboboxItem).Value
            ElseIf IsNumeric(cmbPriority.Text) = True Then
                prio = CInt(cmbPriority.Text)
            End If
            ' Inserting at Index + 1 places the new point directly below the current row. If that
            ' row is not in the section's row list, the point is appended at the end.
            Dim Index As Integer = crs.Rows.IndexOf(cr)
            If Index = -1 Then
                crs.Rows.Add(txtPOI.Text, geoLatitude.Value, geoLongitude.Value, System.Convert.ToDouble(numHeight.Value), System.Convert.ToDouble(numRadius.Value), prio)
            Else
                crs.Rows.Insert(Index + 1, txtPOI.Text, geoLatitude.Value, geoLongitude.Value, System.Convert.ToDouble(numHeight.Value), System.Convert.ToDouble(numRadius.Value), prio)
            End If
            MarkDirty()
        Finally
            ' Also runs after the Exit Sub statements above. It resets the inputs to empty
            ' coordinates and the 0.01 default radius.
            If AllRows = True Then
                txtPOI.Clear()
                geoLatitude.Value = New Types.Latitude
                geoLongitude.Value = New Types.Longitude
                numHeight.Value = 0
                numRadius.Value = 0.01D
                cmbPriority.Text = String.Empty
                btnPOIAdd.Enabled = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the current row with the editor values and marks the form dirty.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApply.Click
        Dim Cell As Point = grdPOIList.CurrentCellAddress
        ' Y is -1 when the grid has no current cell.
        If Cell.Y = -1 Then Exit Sub
        Dim csr As DataGridViewRow = grdPOIList.Rows.Item(Cell.Y)
        Dim sr As Grid.SectionRow = TryCast(csr, Grid.SectionRow)
        ' Section header rows are not changed by Apply.
        If sr IsNot Nothing Then Exit Sub
        ' Never cleared in this method, so the inputs are always reset afterwards.
        Dim AllRows As Boolean = True
        Try
            csr.Cells(0).Value = txtPOI.Text
            csr.Cells(1).Value = geoLatitude.Value
            csr.Cells(2).Value = geoLongitude.Value
            csr.Cells(3).Value = System.Convert.ToDouble(numHeight.Value)
            csr.Cells(4).Value = System.Convert.ToDouble(numRadius.Value)
            If cmbPriority.SelectedIndex >= 0 Then
                csr.Cells(5).Value = DirectCast(cmbPriority.SelectedItem, ComboboxItem).Value
            ElseIf IsNumeric(cmbPriority.Text) = True Then
                csr.Cells(5).Value = CInt(cmbPriority.Text)
            End If

            MarkDirty()
        Finally
            If AllRows = True Then
                txtPOI.Clear()
                geoLatitude.Value = New Types.Latitude
                geoLongitude.Value = New Types.Longitude
                numHeight.Value = 0
                numRadius.Value = 0.01D
                cmbPriority.Text = String.Empty
                btnPOIAdd.Enabled = False
            End If
        End Try
    End Sub

    Private Sub btnSectionAdd_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles btnSectionAdd.Click
        ' Opened without a row to restore and with black and white as starting colours, so its
        ' result creates a new section.
        Using Dlg As New DlgGridSectionHeaderEdit(grdPOIList, Nothing, String.Empty, Color.Black, Color.White)
            Try
                ' The handler is attached only while the dialog is shown and is removed in
                ' Finally, even if ShowDialog throws.
                AddHandler Dlg.Result, AddressOf SectionHeaderEdit_Result
                Dlg.ShowDialog(Me)
            Finally
                RemoveHandler Dlg.Result, AddressOf SectionHeaderEdit_Result
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A Nothing row means a new section titled SectionTitle; otherwise the colours of the section
    ''' containing that row are changed.
    ''' </summary>
    Private Sub SectionHeaderEdit_Result(ByVal Sender As DataGridView, ByVal RestoreSelectedRow As DataGridViewRow, ByVal SectionTitle As String, ByVal foreColor As Color, ByVal backColor As Color)
        Dim grd As WPSectionGrid = CType(Sender, WPSectionGrid)
        Try
            grd.SuspendLayout()

            Dim Section As Grid.Section
            If RestoreSelectedRow Is Nothing Then
                Section = grd.Sections.Add(SectionTitle)
                Section.UseVirtualMode = True
            Else
                Section = grd.GetSectionOfRow(RestoreSelectedRow)
            End If
            With Section
                .HeaderRow.ForeColor = foreColor
                .HeaderRow.BackColor = backColor
            End With

            MarkDirty()
        Finally
            grd.ResumeLayout()
        End Try
    End Sub

    Private Sub btnDeletePOI_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPoiDelete.Click
        ' Count minus one gives the array's upper bound; -1 means nothing is selected.
        Dim MaxCount As Integer = grdPOIList.SelectedRows.Count - 1
        If MaxCount = -1 Then Exit Sub
        Dim sRows(MaxCount) As DataGridViewRow
        ' Selected rows are copied first because removing rows changes the SelectedRows collection
        ' during the loop.
        grdPOIList.SelectedRows.CopyTo(sRows, 0)

        For i As Integer = 0 To MaxCount
            Dim SectionRow As Grid.SectionRow = TryCast(sRows(i), Grid.SectionRow)
            If SectionRow IsNot Nothing Then
                ' A selected header row asks about its whole section. Yes removes the section, No
                ' skips it, and Cancel stops processing the remaining rows and leaves before
                ' MarkDirty.
                Select Case MessageBox.Message.Show(String.Format(_Resources(52), SectionRow.Section.Name), String.Empty, MessageBox.eIcon.Question, MessageBox.eButton.YesNoCancel, MessageBox.eButton.None, String.Empty)
                    Case MessageBox.eButton.Yes
                        grdPOIList.Sections.Remove(SectionRow.Section)
                    Case MessageBox.eButton.No
                    Case MessageBox.eButton.Cancel
                        Exit Sub
                End Select

                Continue For
            End If
            ' Point rows inside a section are removed through that section; rows not in any
            ' section are removed from the grid directly if still present.
            Dim Section As Grid.Section = grdPOIList.GetSectionOfRow(sRows(i))
            If Section IsNot Nothing Then
                Section.Rows.Remove(sRows(i))

                Continue For
            End If
            Dim RowIndex As Integer = grdPOIList.Rows.IndexOf(sRows(i))
            If RowIndex > -1 Then
                grdPOIList.Rows.Remove(sRows(i))
            End If
        Next

        MarkDirty()
    End Sub

    ''' <summary>
    ''' Without pending changes, the dialog closes with OK straight away.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If _Dirty = False Then GoTo L_OK
        ' The target file name is kept in the MyPOI section of the property file.
        Dim m As INI.FileBase = AppFunctions.PropertyFile()
        m.SectionAddIfNotExist(Category_MyPOI_Name, True)
        Dim ms As INI.Section = m.Item(Category_MyPOI_Name, True)
        Dim FileName As String = ms.KeyExt(Key_MyPOI_FileName, String.Empty)
        If String.IsNullOrEmpty(FileName) = True Then
            ' Without a stored name, a default path under the document folder is built and
            ' remembered in the property file.
            FileName = String.Concat(AppFunctions.DocumentPath(), IO.Path.DirectorySeparatorChar, File_PointOfInterest_Folder, IO.Path.DirectorySeparatorChar, Category_MyPOI_Name, IO.Path.DirectorySeparatorChar, Key_TrackPoints_DefaultName)
            Try
                ' Only the document root is created here; SavePOIToFile creates the remaining
                ' folders of the file path.
                If IO.Directory.Exists(AppFunctions.DocumentPath()) = False Then IO.Directory.CreateDirectory(AppFunctions.DocumentPath())
            Catch ex As Exception
                MessageBox.Message.Show(String.Concat(String.Format(_Resources(53), AppFunctions.DocumentPath()), Environment.NewLine, Environment.NewLine, ex.Message), String.Empty, MessageBox.eIcon.Error, MessageBox.eButton.Ok, MessageBox.eButton.None, String.Empty)

                Exit Sub
            End Try
            ms.Key(Key_MyPOI_FileName) = FileName
        End If

        ' A failed save keeps the form open with its changes still pending.
        If SavePOIToFile(FileName) = True Then
            Dirty = False
        Else
            Exit Sub
        End If

L_OK:
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing still runs OnClosing, which asks about unsaved changes while the form is dirty.
    ''' </summary>
    Private Sub btnClose_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#End Region

End Class
