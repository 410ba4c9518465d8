Option Compare Binary
Option Explicit On
Option Strict On
Option Infer Off

Imports RenraRia.Localization

Namespace Batch
    Partial Public Class View
        Implements IDisposable
        Implements ILocalizationResource

        ''' <summary>
        ''' The ErrorContainer is created when the field is initialised, before the constructor body
        ''' runs, so it already exists when it is handed to the batch INI file at 612 and that
        ''' file's errors reach this object.
        ''' </summary>
        Public WithEvents [Error] As ErrorContainer = New ErrorContainer("")

        ''' <summary>
        ''' The constructor creates no controls. It picks existing ones out of the tab page and tool
        ''' strip by fixed cIndex positions, so the designer layout (control order inside each
        ''' container) must match those constants; any mismatch makes a CType throw
        ''' InvalidCastException. It then fills the pick lists, finds or creates the batch INI file
        ''' and loads the start section.
        ''' </summary>
        Public Sub New(ByVal ThumbnailView As Thumbnail.View, ByVal BatchTabPage As TabPage, ByVal BatchToolStrip As ToolStrip, ByVal ProgressBar As ToolStripProgressBar, _
                       ByVal StatusLabel As ToolStripStatusLabel)
            Me.mv_FileView = ThumbnailView
            Me.mv_ToolStrip = BatchToolStrip
            Me.mv_ProgressBar = ProgressBar
            Me.mv_Status = StatusLabel
            ' This runs before the list boxes below are filled from _aIPTCVariables,
            ' _aExifVariables, _aXMPVariables and _aMiscVariables, so it must stay ahead of those
            ' AddRange calls.
            Call Me.GenerateVarLists()
            Me._INIDefinition = AppFunctions.DefinitionFile

            ' FindForm gives Nothing when the page is not yet on a form; TypeOf Nothing is False,
            ' so mv_Form then stays unset, and the message boxes that pass mv_Form as owner get no
            ' owner window.
            Dim HostForm As Form = BatchTabPage.FindForm
            If TypeOf HostForm Is frmWPIPTC Then
                Me.mv_Form = CType(HostForm, frmWPIPTC)
            End If

            ' In VB one As clause covers every name in the list, so all three are
            ' TableLayoutPanel.
            Dim tabview1, tabview2, tabview3 As TableLayoutPanel
            With BatchTabPage
                ' The same index constant is used twice: once for the ToolStripContainer on the
                ' page and once for the split container inside its content panel, so both must sit
                ' at that position in their own Controls collection.
                With CType(CType(.Controls(cIndexContainer), ToolStripContainer).ContentPanel.Controls(cIndexContainer), WPSplitContainer)
                    Me.mv_BatchTabView = CType(.Panel1.Controls(cIndexBatchTabView), TabControl)
                    With CType(.Panel2.Controls(cIndexWorkTable), TableLayoutPanel)
                        ' The dirty marker is kept as a plain Control with no cast, so any control
                        ' type may sit at that position.
                        Me._DirtyControl = .Controls(cIndexDirtyControl)
                        Me.mv_lstBatchWork = CType(.Controls(cIndexLstBatchWork), VelmeLix)
                        Me.mv_cmdBatchDel = CType(.Controls(cIndexCmdBatchDel), Button)
                        Me.mv_cmdBatchUp = CType(.Controls(cIndexCmdBatchUp), Button)
                        Me.mv_cmdBatchDown = CType(.Controls(cIndexCmdBatchDown), Button)
                    End With
                End With

                With Me.mv_BatchTabView.TabPages(cIndexTransferPage)
                    tabview1 = CType(.Controls(cIndexTransferTable), TableLayoutPanel)
                    Me.mv_lstTransferBatchIPTC = CType(tabview1.Controls(cIndexLstTransferBatchIPTC), ListBox)
                    ' Clearing first drops any items the designer put there, so the list holds
                    ' exactly the variable items. The value-set and replace variable lists are
                    ' later copied from these lists.
                    Me.mv_lstTransferBatchIPTC.Items.Clear()
                    Me.mv_lstTransferBatchIPTC.Items.AddRange(_aIPTCVariables)
                    Me.mv_lstTransferBatchExif = CType(tabview1.Controls(cIndexLstTransferBatchExif), ListBox)
                    Me.mv_lstTransferBatchExif.Items.Clear()
                    Me.mv_lstTransferBatchExif.Items.AddRange(_aExifVariables)
                    Me.mv_numIPTCArrayPos = CType(tabview1.Controls(cIndexNumIPTCArrayPos), NumericUpDown)
                    Me.mv_numEXIFArrayPos = CType(tabview1.Controls(cIndexNumEXIFArrayPos), NumericUpDown)
                    Me.mv_cmbTransferBatchDirection = CType(tabview1.Controls(cIndexCmbTransferBatchDirection), ComboBox)
                    ' Assigning the index raises mv_cmbTransferBatchDirection_SelectedIndexChanged
                    ' when the value changes. With index 0 that handler enables the IPTC array
                    ' position and disables the Exif one.
                    Me.mv_cmbTransferBatchDirection.SelectedIndex = 0
                    Me.mv_cmdTransferBatchAdd = CType(tabview1.Controls(cIndexCmdTransferBatchAdd), Button)
                End With

                With Me.mv_BatchTabView.TabPages(cIndexValueSetPage)
                    tabview2 = CType(.Controls(cIndexValueSetTable), TableLayoutPanel)
                    Me.mv_lstValueSetBatchMetaType = CType(tabview2.Controls(cIndexLstValueSetBatchMetaType), ListBox)
                    Me.mv_lstValueSetBatchVariable = CType(tabview2.Controls(cIndexLstValueSetBatchVariable), ListBox)
                    Me.mv_txtValueSetBatchValue = CType(tabview2.Controls(cIndexTxtValueSetBatchValue), TextBox)
                    Me.mv_cmdValueSetBatchAdd = CType(tabview2.Controls(cIndexCmdValueSetBatchAdd), Button)
                    Me.mv_cmdValueSetBatchEdit = CType(tabview2.Controls(cIndexCmdValueSetBatchEdit), Button)
                    Me.mv_cmdValueSetVariable = CType(tabview2.Controls(cIndexCmdValueSetVariable), Button)
                    Me.mv_btnBatchValueSetValueCopyright = CType(tabview2.Controls(cIndexBtnBatchValueSetValueCopyright), Button)
                End With

                With Me.mv_BatchTabView.TabPages(cIndexReplacePage)
                    tabview3 = CType(.Controls(cIndexReplaceTable), TableLayoutPanel)
                    Me.mv_lstBatchReplaceMetaType = CType(tabview3.Controls(cIndexLstBatchReplaceMetaType), ListBox)
                    Me.mv_lstBatchReplaceVariable = CType(tabview3.Controls(cIndexLstBatchReplaceVariable), ListBox)
                    Me.mv_txtBatchReplaceSearchValue = CType(tabview3.Controls(cIndexTxtBatchReplaceSearchValue), TextBox)
                    Me.mv_lstBatchReplaceSearchValue = CType(tabview3.Controls(cIndexLstBatchReplaceSearchValue), ListBox)
                    Me.mv_cmdBatchReplaceSearchValueDel = CType(tabview3.Controls(cIndexCmdBatchReplaceSearchValueDel), Button)
                    Me.mv_cmdBatchReplaceSearchValueAdd = CType(tabview3.Controls(cIndexCmdBatchReplaceSearchValueAdd), Button)
                    Me.mv_txtBatchReplaceNewValue = CType(tabview3.Controls(cIndexTxtBatchReplaceNewValue), TextBox)
                    Me.mv_cmdBatchReplaceEdit = CType(tabview3.Controls(cIndexCmdBatchReplaceEdit), Button)
                    Me.mv_cmdBatchReplaceAdd = CType(tabview3.Controls(cIndexCmdBatchReplaceAdd), Button)
                    Me.mv_cmdBatchReplaceVariable = CType(tabview3.Controls(cIndexCmdBatchReplaceVariable), Button)
                    Me.mv_btnBatchReplaceValueCopyright = CType(tabview3.Controls(cIndexBtnBatchReplaceValueCopyright), Button)
                    Me.mv_btnBatchReplaceSearchCopyright = CType(tabview3.Controls(cIndexBtnBatchReplaceSearchCopyright), Button)
                End With

                With Me.mv_BatchTabView.TabPages(cIndexXMPPage)
                    With CType(.Controls(cIndexXMPTable), TableLayoutPanel)
                        Me.mv_lstBatchXMPActionVariable = CType(.Controls(cIndexLstBatchXMPActionVariable), VelmeLix)
                        With Me.mv_lstBatchXMPActionVariable
                            Try
                                ' BeginUpdate and EndUpdate sit in Try/Finally, so drawing resumes
                                ' even if AddRange throws.
                                .BeginUpdate()
                                .Items.AddRange(_aXMPVariables)
                            Finally
                                .EndUpdate()
                            End Try
                        End With
                        Me.mv_lstBatchXMPActionType = CType(.Controls(cIndexLstBatchXMPActionType), VelmeLix)
                        With Me.mv_lstBatchXMPActionType
                            Try
                                .BeginUpdate()
                                ' The order of these four entries is the XMPAction numbering.
                                ' XMPItemFromControls casts the selected index to XMPAction, and
                                ' the work-list handler writes Action straight back as the index,
                                ' so inserting or reordering an entry would shift every stored
                                ' action.
                                Call .Items.Add(_Resources(ResourceIndex.NoAction))
                                Call .Items.Add(_Resources(ResourceIndex.ExportToXMP))
                                Call .Items.Add(_Resources(ResourceIndex.ImportFromXMP))
                                Call .Items.Add(_Resources(ResourceIndex.Delete))
                            Finally
                                .EndUpdate()
                            End Try
                        End With
                        Me.mv_cmdBatchXMPActionAdd = CType(.Controls(cIndexCmdBatchXMPActionAdd), Button)
                        Me.mv_cmdBatchXMPActionEdit = CType(.Controls(cIndexCmdBatchXMPActionEdit), Button)
                    End With
                End With

                With Me.mv_BatchTabView.TabPages(cIndexMiscPage)
                    With CType(.Controls(cIndexMiscTable), TableLayoutPanel)
                        Me.mv_lstBatchMiscAction = CType(.Controls(cIndexLstBatchMiscAction), VelmeLix)
                        With Me.mv_lstBatchMiscAction
                            Try
                                .BeginUpdate()
                                ' Every item here must be a ListTranslateItem whose Name is a
                                ' MiscAction member name, because MiscItemFromControls parses that
                                ' Name with Enum.Parse.
                                .Items.AddRange(_aMiscVariables)
                            Finally
                                .EndUpdate()
                            End Try
                        End With
                        Me.mv_txtBatchMiscValue = CType(.Controls(cIndexTxtBatchMiscValue), TextBox)
                        Me.mv_btnBatchMiscAdd = CType(.Controls(cIndexBtnBatchMiscAdd), Button)
                        Me.mv_btnBatchMiscEdit = CType(.Controls(cIndexBtnBatchMiscEdit), Button)
                    End With
                End With
            End With

            ' The tool strip items are also taken by index, so their order in the strip must match
            ' the cIndex constants.
            With Me.mv_ToolStrip
                Me.mv_cmdAction = CType(.Items(cIndexCmdAction), ToolStripButton)
                Me.mv_cmdBatchSectionAdd = CType(.Items(cIndexCmdBatchSectionAdd), ToolStripButton)
                Me.mv_cmdBatchSectionDel = CType(.Items(cIndexCmdBatchSectionDel), ToolStripButton)
                Me.mv_lstBatchSectionList = CType(.Items(cIndexLstBatchSectionList), ToolStripWPComboBox)
            End With

            ' Resolve the INI file, following a shortcut if there is one, and create it if missing.
            Dim strINIPath, strININame, strINIFilePath, strLinkName As String
            ' ShellLink is disposed in the Finally below only when it implements IDisposable.
            Dim sl As ShellLink

            ' The path and the names are joined by plain concatenation, so the name constants must
            ' start with their own separator. That is why 590 puts cPathSeparator in front of the
            ' target's file name.
            strINIPath = AppFunctions.PropertyPath
            strININame = cBatchININame
            strLinkName = cBatchLinkName
' If a link file exists and its target's folder exists, the search restarts in that folder with
' the target's file name, but still looks for the same link name there, so links can be followed
' in a chain. If the target folder is missing, the original folder and INI name are used. The
' Finally still disposes the link when GoTo leaves the Try.
ExistCheck:
            If System.IO.File.Exists(strINIPath & strLinkName) Then
                sl = New ShellLink(strINIPath & strLinkName)
                Try
                    If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(sl.Target)) Then
                        strININame = cPathSeparator & System.IO.Path.GetFileName(sl.Target)
                        strINIPath = System.IO.Path.GetDirectoryName(sl.Target)
                        GoTo ExistCheck
                    End If
                    strINIFilePath = strINIPath & strININame
                Finally
                    If TypeOf sl Is IDisposable Then
                        CType(sl, IDisposable).Dispose()
                    End If
                End Try
            ElseIf Not System.IO.File.Exists(strINIPath & strININame) Then
                ' Both remaining branches give the same path; a file that does not exist yet is
                ' created just below.
                strINIFilePath = strINIPath & strININame
            Else
                strINIFilePath = strINIPath & strININame
            End If

            If Not System.IO.File.Exists(strINIFilePath) Then
                ' A temporary FileBase writes an empty INI at the chosen path, so the file exists
                ' before it is opened with the error container at 612.
                With New INI.FileBase
                    Call .Create(strINIFilePath)
                    .Save(False)
                End With
            End If
            ' The INI reports its problems through Me.Error instead of throwing them to this
            ' constructor.
            Me.mv_INI = New INI.FileBase(strINIFilePath, Me.Error)
            ' The current AutoLoad, AutoSave and SaveInterval values are copied once here; later
            ' changes reach mv_INI through the _PropertyFile handlers at the end of the control
            ' handlers.
            Me._PropertyFile = AppFunctions.PropertyFile
            With Me._PropertyFile
                Me.mv_INI.AutoLoad = .AutoLoad
                Me.mv_INI.AutoSave = .AutoSave
                Me.mv_INI.SaveInterval = .SaveInterval
            End With

            With Me.mv_lstBatchSectionList
                ' Sections returns an Object that is cast to a String array, and its first entry
                ' is removed before display. mv_INI_AutoLoaded does the same, so the combo box
                ' never shows that first entry.
                .Items.AddRange(CType(Me.mv_INI.Sections(VariantType.Array Or VariantType.String), String()))
                .Items.RemoveAt(0)
            End With
            ' The section list is filled before this call, so loading the start section works
            ' against a populated combo box.
            Call Me.LoadSectionPool(cStartSection, False)

            ' The auto-complete helper is created last, and every key and button handler tests it
            ' for Nothing, so input that arrives before this point does nothing.
            Me.mv_AutoCompleteExifVars = New AutoComplete
            Call Me.mv_AutoCompleteExifVars.InitExif()
        End Sub

    End Class
End Namespace
