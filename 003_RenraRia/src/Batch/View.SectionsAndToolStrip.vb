Imports RenraRia.Localization
Imports RenraRia.MessageBox

Namespace Batch

    Partial Public Class View
        Implements IDisposable,
                   ILocalizationResource

        Public Sub Run()
            ' The array's upper bound is Count - 1, so an empty work list gives a zero-length
            ' array, and the processing dialog still opens as long as files are selected.
            Dim l_Work(mv_lstBatchWork.Items.Count - 1) As BatchListItem
            Dim l_Files() As RenraRia.File.FileInfo = mv_FileView.SelectedFiles

            ' With no selected files, Run returns before any frmProcess is created.
            If l_Files.Length = 0 Then Exit Sub

            ' Items are copied in list order, and the processing dialog receives them in that
            ' order.
            For i As Integer = 0 To l_Work.GetUpperBound(0)
                l_Work(i) = CType(mv_lstBatchWork.Items(i), BatchListItem)
            Next

            ' Me is passed as the fourth argument, whereas CreateProcessInstance passes Nothing
            ' there for the run without a work surface.
            Dim l_RUN As New frmProcess(l_Files, l_Work, _INIDefinition, Me, AppFunctions.IPTCCurrentEscape)
        End Sub

        ''' <summary>
        ''' Replaces the work list with the entries of the named section of mv_INI. It returns True
        ''' only when that section existed and every entry was added. Unsaved changes (_Dirty) are
        ''' handled first with a Yes/No/Cancel prompt.
        ''' </summary>
        Private Function LoadSectionPool(ByVal Section As String, Optional ByVal AskForSave As Boolean = True) As Boolean
            If _Dirty = True Then
                Select Case RenraRia.MessageBox.Message.Show(mv_Form, _Resources(196) & Environment.NewLine & _Resources(ResourceIndex.SaveBefore), _Resources(ResourceIndex.LoadBatchJobTitle), eIcon.Question, eButton.YesNoCancel, eButton.Yes, "")
                    Case eButton.Yes
                        ' With no current pool name, a name is proposed from the Unknown resource.
                        ' If that name is already in the section list, a suffix ")n(" is added,
                        ' using the smallest n from 2 that is free. For example, if "Unknown" and
                        ' "Unknown)2(" exist, the proposal is "Unknown)3(".
                        If String.IsNullOrEmpty(_PoolName) Then
                            Dim l_SectionNumber As String = _Resources(ResourceIndex.Unknown)

                            If mv_lstBatchSectionList.Items.Contains(l_SectionNumber) Then
                                Dim l_Number As Integer

                                l_Number = 2

                                Do While mv_lstBatchSectionList.Items.Contains(l_SectionNumber & ")" & l_Number.ToString & "(")
                                    l_Number += 1
                                Loop

                                l_SectionNumber = l_SectionNumber & ")" & l_Number.ToString & "("
                            End If

                            ' InputBox returns an empty string on Cancel, so both a cancelled
                            ' dialog and a cleared name abort the load with False.
                            l_SectionNumber = InputBox(_Resources(ResourceIndex.EnterValidPoolName), _Resources(ResourceIndex.SaveJobTitle), l_SectionNumber)

                            If String.IsNullOrEmpty(l_SectionNumber) Then
                                Return False
                            End If
                            _PoolName = l_SectionNumber
                        End If
                        ' SavePool fails on an invalid or empty name, on a refused overwrite, or
                        ' when the section cannot be added. Each of these cancels the load, so the
                        ' unsaved list is never replaced silently.
                        If Not SavePool(_PoolName, True) Then
                            RenraRia.MessageBox.Message.Show(mv_Form, _Resources(ResourceIndex.OperationCanceled), _Resources(ResourceIndex.LoadBatchJobTitle), eIcon.Information, eButton.Ok, eButton.None, "")

                            Return False
                        End If
                        SaveSection()
                    Case eButton.No
                        ' Answering No discards the changes: the dirty flag is cleared and the
                        ' section is then overwritten by the load.
                        SaveSection()
                    Case eButton.Cancel
                        Return False
                End Select
            End If

            If mv_INI.SectionExists(Section) Then

                Dim l_Section As INI.Section = mv_INI.Item(Section, True)

                With mv_lstBatchWork
                    Try
                        .BeginUpdate()
                        .SuspendLayout()

                        ' Keys are read as "0" to "Count-1", the same numbering SavePool writes.
                        ' Any exception returns False and leaves the list partly filled; the
                        ' Finally block still resumes drawing.
                        .Clear()

                        For i As Integer = 0 To l_Section.Count - 1
                            .Items.Add(CreateBatchListItem(CType(l_Section.Key(CStr(i)), INI.Key).Value))
                        Next
                    Catch
                        Return False
                    Finally
                        .ResumeLayout()
                        .EndUpdate()
                    End Try

                End With

                ' Clears the dirty flag after filling, so the loaded list counts as unchanged and
                ' the next load does not prompt.
                SaveSection()

                _PoolName = Section

                Return True

            ElseIf Not Section = "" Then

                RenraRia.MessageBox.Message.Show(mv_Form, String.Format(_Resources(ResourceIndex.SectionNotExists), Section), Nothing, eIcon.Exclamation, eButton.Ok, eButton.None, "")

            End If

            Return False
        End Function

        ''' <summary>
        ''' Writes every work list item into section Section of mv_INI, one key per item ("0", "1",
        ''' …) holding BatchListItem.Save. The INI file itself is not written here; callers save it
        ''' afterwards (the tool strip handler, or SaveSection).
        ''' </summary>
        Private Function SavePool(ByVal Section As String, Optional ByVal AskForOverWrite As Boolean = True) As Boolean
            ' An empty name fails TestSectionName too, but it gets the "name must be given"
            ' message instead of the list of invalid characters.
            If Not INI.FileBase.TestSectionName(Section) Then
                If Section.Length <> 0 Then
                    RenraRia.MessageBox.Message.Show(mv_Form, _Resources(ResourceIndex.InvalidCharacterInJobName) & INI.FileBase.SectionNameInvalidLiterals, Nothing, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                Else
                    RenraRia.MessageBox.Message.Show(mv_Form, _Resources(ResourceIndex.JobNameMustGiven), Nothing, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                End If

                Return False
            End If

            If Not mv_INI.SectionExists(Section) Then
                If Not mv_INI.SectionAdd(Section, True) Then
                    RenraRia.MessageBox.Message.Show(mv_Form, String.Format(_Resources(ResourceIndex.JobCannotSave), Section), Nothing, eIcon.Exclamation, eButton.Ok, eButton.None, "")

                    Return False
                End If
            Else
                If AskForOverWrite Then
                    If RenraRia.MessageBox.Message.Show(mv_Form, String.Format(_Resources(ResourceIndex.JobExists), Section) & Environment.NewLine & Environment.NewLine & _Resources(ResourceIndex.Overwrite), Nothing, eIcon.Question, eButton.YesNo, eButton.None, "") = eButton.No Then
                        Return False
                    End If
                End If

                ' An existing section is deleted and re-added so that no old keys survive. For
                ' example, if 5 items were stored and the list now has 3, keys "3" and "4" would
                ' otherwise remain and be loaded again.
                mv_INI.SectionDelete(Section)
                mv_INI.SectionAdd(Section, True)
            End If

            Dim l_Section As INI.Section = mv_INI.Item(Section, True)

            With mv_lstBatchWork
                Try
                    For i As Integer = 0 To .Items.Count - 1
                        l_Section.KeyAdd(CStr(i), DirectCast(.Items(i), BatchListItem).Save, "")
                    Next
                Catch
                    Return False
                End Try
            End With

            ' Remembering the name lets a later dirty-load prompt save under it without asking for
            ' a name.
            _PoolName = Section

            Return True
        End Function

        Private Sub mv_lstBatchSectionList_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_lstBatchSectionList.KeyDown
            With DirectCast(sender, ToolStripWPComboBox)
                Select Case e.KeyData
                    Case Keys.Enter
                        If .SelectedIndex > -1 Then
                            LoadSectionPool(.SelectedItem.ToString, True)
                        End If
                        ' Suppressing the key press keeps Enter from being processed further by
                        ' the combo box after the load.
                        e.SuppressKeyPress = True
                End Select
            End With
        End Sub

        Private Sub mv_lstBatchSectionList_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles mv_lstBatchSectionList.SelectionChangeCommitted
            With DirectCast(sender, ToolStripWPComboBox)
                ' SelectionChangeCommitted is raised only by user selection, so setting the
                ' selection from code does not trigger a load.
                If .SelectedIndex > -1 Then
                    LoadSectionPool(.SelectedItem.ToString, True)
                End If
            End With
        End Sub

        Private Sub mv_ToolStrip_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles mv_ToolStrip.ItemClicked
            ' Dispatches on the clicked item's name: save the list under the typed section name,
            ' delete that section, export the selected items to a file, or append a section from a
            ' file.
            Select Case e.ClickedItem.Name
                Case mv_cmdBatchSectionAdd.Name

                    With mv_lstBatchSectionList
                        ' The typed text becomes the section name. An overwrite needs
                        ' confirmation, and the name is added to the dropdown only when no exact
                        ' match exists there.
                        If SavePool(.Text, True) Then
                            Dim l_Index As Integer = .FindStringExact(.Text)

                            If l_Index = -1 Then
                                .Items.Add(.Text)
                            End If
                            mv_INI.IsChanged = True
                            mv_INI.Save(False)
                        End If
                    End With

                Case mv_cmdBatchSectionDel.Name
                    With mv_lstBatchSectionList
                        ' Only names present in the dropdown can be deleted. The INI is written
                        ' immediately, and a deleted current pool clears _PoolName so that the
                        ' next dirty load asks for a new name.
                        Dim l_Index As Integer = .FindStringExact(.Text)

                        If l_Index > -1 Then
                            If mv_INI.SectionExists(.Text) Then
                                mv_INI.SectionDelete(.Text)
                            End If
                            .Items.RemoveAt(l_Index)
                            mv_INI.IsChanged = True
                            mv_INI.Save(False)

                            If _PoolName IsNot Nothing AndAlso _PoolName.Equals(.Text) Then
                                _PoolName = Nothing
                            End If
                        Else
                            RenraRia.MessageBox.Message.Show(mv_Form, String.Format(_Resources(ResourceIndex.JobCantDelete), .Text), Nothing, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                        End If
                    End With

                Case mv_ToolStrip.Items(cIndexSaveSelection).Name
                    ' Export needs at least one selected item. OverwritePrompt is off because an
                    ' existing file is not replaced; the new section is added to it.
                    If mv_lstBatchWork.SelectedItems.Count = 0 Then Exit Sub

                    Using l_DLG As New SaveFileDialog
                        l_DLG.DefaultExt = _Resources(196)
                        l_DLG.Filter = _Resources(ResourceIndex.INIFiles) & "|*." & _Resources(196)
                        l_DLG.OverwritePrompt = False
                        l_DLG.FileName = ""
                        l_DLG.InitialDirectory = RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.Desktop)

                        If l_DLG.ShowDialog(mv_ToolStrip.FindForm) = Windows.Forms.DialogResult.OK Then
                            ' A missing file is created empty first, so that the FileBase below
                            ' can open it.
                            If Not System.IO.File.Exists(l_DLG.FileName) Then
                                With New INI.FileBase
                                    .Create(l_DLG.FileName)
                                End With
                            End If

                            Dim l_File As New INI.FileBase(l_DLG.FileName)
                            Dim l_SectionName As String = mv_lstBatchSectionList.Text.ToString

                            ' Repeats until the name is valid and unused, or the user decides. An
                            ' empty entry falls back to the ExportSection resource, and the export
                            ' stops only if that is empty too. On an existing name, Retry asks
                            ' again, Abort leaves, and Ignore clears that section and reuses it.
                            Do
                                l_SectionName = InputBox(_Resources(ResourceIndex.EnterUniqueSectionName), _Resources(ResourceIndex.ExportJobs), l_SectionName)
                                If String.IsNullOrEmpty(l_SectionName) Then l_SectionName = _Resources(ResourceIndex.ExportSection)

                                If l_SectionName.Length = 0 Then
                                    Exit Sub
                                End If

                                If Not INI.FileBase.TestSectionName(l_SectionName) Then
                                    RenraRia.MessageBox.Message.Show(mv_Form, _Resources(ResourceIndex.SectionNameInvalidCharacters) & Environment.NewLine & l_SectionName & _Resources(ResourceIndex.InvalidCharacters) & Environment.NewLine & INI.FileBase.SectionNameInvalidLiterals & Environment.NewLine & _Resources(ResourceIndex.SectionNotExists), _Resources(ResourceIndex.Export), eIcon.Exclamation, eButton.Ok, eButton.None, "")
                                ElseIf l_File.SectionExists(l_SectionName) Then
                                    Dim IPTCQuestion As eButton = RenraRia.MessageBox.Message.Show(mv_Form, String.Format(_Resources(ResourceIndex.SectionExists) & Environment.NewLine & _Resources(ResourceIndex.EnterDifferentSectionName), l_SectionName), _Resources(ResourceIndex.Export), eIcon.Exclamation, eButton.AbortRetryIgnore, eButton.None, "")

                                    Select Case IPTCQuestion
                                        Case eButton.Retry
                                        Case eButton.Abort
                                            Exit Sub
                                        Case eButton.Ignore
                                            l_File.Item(l_SectionName, True).Clear()
                                            Exit Do
                                    End Select
                                Else
                                    Exit Do
                                End If
                            Loop

                            l_File.SectionAdd(l_SectionName, True)

                            Dim l_Section As INI.Section = l_File.Item(l_SectionName, True)

                            With mv_lstBatchWork
                                ' Keys are numbered by position in the selection, starting at 0.
                                ' An item whose Save throws is skipped without a message.
                                For i As Integer = 0 To .SelectedItems.Count - 1
                                    Try
                                        l_Section.KeyAdd(CStr(i), DirectCast(.Items(.SelectedIndices(i)), BatchListItem).Save, "")
                                    Catch ex As Exception

                                    End Try
                                Next
                            End With

                            ' The export file is written only here, after all keys have been
                            ' added.
                            l_File.Save(False)
                        End If
                    End Using

                Case mv_ToolStrip.Items(cIndexLoadList).Name
                    Dim l_File As INI.FileBase = Nothing

                    Using l_DLG As New OpenFileDialog
                        l_DLG.DefaultExt = _Resources(196)
                        l_DLG.Filter = _Resources(ResourceIndex.INIFiles) & "|*." & _Resources(196)
                        l_DLG.CheckFileExists = True
                        l_DLG.FileName = "*." & _Resources(196)
                        l_DLG.InitialDirectory = RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.Desktop)

                        If l_DLG.ShowDialog(mv_ToolStrip.FindForm) = Windows.Forms.DialogResult.OK Then
                            l_File = New INI.FileBase(l_DLG.FileName)

                            ' Only files of CodeType Code1 are accepted; any other code type is
                            ' rejected with a message.
                            Select Case l_File.CodeType
                                Case INI.CodeType.Code1
                                Case Else
                                    RenraRia.MessageBox.Message.Show(mv_Form, _Resources(ResourceIndex.DontLoadSecureINIs), Nothing, eIcon.Information, eButton.Ok, eButton.None, "")

                                    Exit Sub
                            End Select
                        Else
                            Exit Sub
                        End If
                    End Using

                    ' The user picks one of the file's section names; Nothing means the choice was
                    ' cancelled.
                    Dim l_SectionName As String = RenraRia.Dialog.Listen.ListenAuswahl(mv_ToolStrip.FindForm, CType(l_File.Sections(VariantType.String Or VariantType.Array), String()), "", False, Nothing, Nothing)

                    If l_SectionName Is Nothing Then Exit Sub

                    ' The imported entries are appended to the current list, which is not cleared.
                    ' Entries that fail to parse are skipped one by one.
                    With mv_lstBatchWork
                        Dim l_Keys() As INI.Key = l_File.Item(l_SectionName, True).Keys

                        Try
                            .BeginUpdate()
                            .SuspendLayout()

                            For Each l_Key As INI.Key In l_Keys
                                Try
                                    .Items.Add(Batch.View.CreateBatchListItem(l_Key.Value))
                                Catch

                                End Try
                            Next
                        Finally
                            .ResumeLayout()
                            .EndUpdate()
                        End Try
                    End With

            End Select
        End Sub

        ''' <summary>
        ''' The getter records each selected item's list position in its Index. The setter restores
        ''' the selection from those positions, selecting an index only if it is in range and the
        ''' item there still shows the same text as value(i).ToString. For example, an item stored
        ''' with Index 4 is skipped once the list holds only 3 items.
        ''' </summary>
        Private Property BatchSelectedItems As List(Of BatchListItem)
            Get
                With mv_lstBatchWork
                    Dim l_Items As New List(Of BatchListItem)

                    For Each l_Idx As Integer In .SelectedIndices
                        Dim l_Item As BatchListItem = CType(.Items(l_Idx), BatchListItem)

                        l_Item.Index = l_Idx
                        l_Items.Add(l_Item)
                    Next

                    Return l_Items
                End With
            End Get
            Set(value As List(Of BatchListItem))
                ' A Nothing or empty value leaves the current selection untouched, because the
                ' exit comes before ClearSelected.
                If value Is Nothing Then
                    Exit Property
                End If
                If value.Count = 0 Then
                    Exit Property
                End If

                With mv_lstBatchWork
                    Try
                        .BeginUpdate()

                        .ClearSelected()

                        Dim l_Index As Integer = -1

                        For i As Integer = 0 To value.Count - 1
                            l_Index = -1
                            If value(i).Index < .Items.Count AndAlso .GetItemText(.Items(value(i).Index)).Equals(value(i).toString) Then
                                l_Index = value(i).Index
                            End If
                            If l_Index > -1 Then
                                .SelectedIndices.Add(l_Index)
                            End If
                        Next
                    Finally
                        .EndUpdate()
                    End Try
                End With
            End Set
        End Property

        ''' <summary>
        ''' Chooses the item type from the first character of the text: U is Transfer, W is
        ''' ValueSet, S is ValueReplace, Y is TransferXMP and B is Misc. The chosen type's Load
        ''' parses the whole text and its result is returned, so "W}…" becomes a ValueSet. An
        ''' unknown letter returns Nothing.
        ''' </summary>
        Public Shared Function CreateBatchListItem(ByVal Text As String) As BatchListItem
            Dim l_Texts() As String = Split(Text, "}")

            If l_Texts Is Nothing Or l_Texts.Length = 0 Then Return Nothing

            Select Case l_Texts(0).Substring(0, 1)
                Case "U"
                    Return New Transfer().Load(Text)
                Case "W"
                    Return New ValueSet().Load(Text)
                Case "S"
                    Return New ValueReplace().Load(Text)
                Case "Y"
                    Return New TransferXMP().Load(Text)
                Case "B"
                    Return New Misc().Load(Text)
            End Select

            Return Nothing
        End Function

        ''' <summary>
        ''' Nach dem Laden oder Verwerfen einer Arbeitsliste: die Liste gilt als unverändert, die Batch-INI wird
        ''' gesichert, wenn sie geändert wurde.
        ''' </summary>
        Private Sub SaveSection()
            ClearDirty()
            If mv_INI IsNot Nothing AndAlso mv_INI.IsChanged Then mv_INI.Save(False)
        End Sub

        ''' <summary>
        ''' Die Arbeitsliste wurde geändert (hinzugefügt, gelöscht, bearbeitet).
        ''' </summary>
        Private Sub Test()
            ' DataChanged, DataDeleted and DataEdited all route here. The resulting dirty flag is
            ' what makes LoadSectionPool prompt before replacing the list.
            Dirty()
        End Sub

        Private Sub mv_cmdBatchDel_Click(sender As Object, e As EventArgs) Handles mv_cmdBatchDel.Click
            With mv_lstBatchWork
                ' A SelectedIndex of -1 means no selection, so nothing is deleted and no event is
                ' raised.
                If .SelectedIndex <= -1 Then Exit Sub

                .SuspendLayout()
                .BeginUpdate()

                .SelectedItemsDelete()

                .EndUpdate()
                .ResumeLayout()
            End With
        End Sub

        Private Sub mv_lstBatchWork_DataChanged(control As Control) Handles mv_lstBatchWork.DataChanged
            Test()
        End Sub

        Private Sub mv_lstBatchWork_DataDeleted(control As Control, e As VelmeLix.VelmeLixEventArgs) Handles mv_lstBatchWork.DataDeleted
            Test()
        End Sub

        Private Sub mv_lstBatchWork_DataEdited(control As Control, e As VelmeLix.VelmeLixEventArgs) Handles mv_lstBatchWork.DataEdited
            Test()
        End Sub

        Private Sub View_EnterListBox(sender As Object, e As EventArgs) Handles mv_lstBatchWork.Enter
            ' True only while the work list has focus, between its Enter and Leave events.
            _EnterListBox = True
        End Sub

        Private Sub View_LeaveListBox(sender As Object, e As EventArgs) Handles mv_lstBatchWork.Leave
            _EnterListBox = False
        End Sub

    End Class

End Namespace
