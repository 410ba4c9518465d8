Option Compare Binary
Option Explicit On
Option Strict On
Option Infer Off

Imports RenraRia.Localization

Namespace Batch
    Partial Public Class View
        Implements IDisposable
        Implements ILocalizationResource

        Public WithEvents [Error] As ErrorContainer = New ErrorContainer("")

        Public Sub New(ByVal ThumbnailView As Thumbnail.View, ByVal BatchTabPage As TabPage, ByVal BatchToolStrip As ToolStrip, ByVal ProgressBar As ToolStripProgressBar, _
                       ByVal StatusLabel As ToolStripStatusLabel)
            Me.mv_FileView = ThumbnailView
            Me.mv_ToolStrip = BatchToolStrip
            Me.mv_ProgressBar = ProgressBar
            Me.mv_Status = StatusLabel
            Call Me.GenerateVarLists()
            Me._INIDefinition = AppFunctions.DefinitionFile

            Dim HostForm As Form = BatchTabPage.FindForm
            If TypeOf HostForm Is frmWPIPTC Then
                Me.mv_Form = CType(HostForm, frmWPIPTC)
            End If

            Dim tabview1, tabview2, tabview3 As TableLayoutPanel
            With BatchTabPage
                With CType(CType(.Controls(cTooltab2), ToolStripContainer).ContentPanel.Controls(cTooltab2), WPSplitContainer)
                    Me.mv_BatchTabView = CType(.Panel1.Controls(cTooltab3), TabControl)
                    With CType(.Panel2.Controls(cTooltab4), TableLayoutPanel)
                        Me._DirtyControl = .Controls(cTooltab5)
                        Me.mv_lstBatchWork = CType(.Controls(cTooltab6), VelmeLix)
                        Me.mv_cmdBatchDel = CType(.Controls(cTooltab7), Button)
                        Me.mv_cmdBatchUp = CType(.Controls(cTooltab8), Button)
                        Me.mv_cmdBatchDown = CType(.Controls(cTooltab9), Button)
                    End With
                End With

                With Me.mv_BatchTabView.TabPages(cTooltab10)
                    tabview1 = CType(.Controls(cTooltab11), TableLayoutPanel)
                    Me.mv_lstTransferBatchIPTC = CType(tabview1.Controls(cTooltab12), ListBox)
                    Me.mv_lstTransferBatchIPTC.Items.Clear()
                    Me.mv_lstTransferBatchIPTC.Items.AddRange(_aIPTCVariables)
                    Me.mv_lstTransferBatchExif = CType(tabview1.Controls(cTooltab13), ListBox)
                    Me.mv_lstTransferBatchExif.Items.Clear()
                    Me.mv_lstTransferBatchExif.Items.AddRange(_aExifVariables)
                    Me.mv_numIPTCArrayPos = CType(tabview1.Controls(cTooltab14), NumericUpDown)
                    Me.mv_numEXIFArrayPos = CType(tabview1.Controls(cTooltab15), NumericUpDown)
                    Me.mv_cmbTransferBatchDirection = CType(tabview1.Controls(cTooltab16), ComboBox)
                    Me.mv_cmbTransferBatchDirection.SelectedIndex = 0
                    Me.mv_cmdTransferBatchAdd = CType(tabview1.Controls(cTooltab17), Button)
                End With

                With Me.mv_BatchTabView.TabPages(cTooltab18)
                    tabview2 = CType(.Controls(cTooltab19), TableLayoutPanel)
                    Me.mv_lstValueSetBatchMetaType = CType(tabview2.Controls(cTooltab20), ListBox)
                    Me.mv_lstValueSetBatchVariable = CType(tabview2.Controls(cTooltab21), ListBox)
                    Me.mv_txtValueSetBatchValue = CType(tabview2.Controls(cTooltab22), TextBox)
                    Me.mv_cmdValueSetBatchAdd = CType(tabview2.Controls(cTooltab23), Button)
                    Me.mv_cmdValueSetBatchEdit = CType(tabview2.Controls(cTooltab24), Button)
                    Me.mv_cmdValueSetVariable = CType(tabview2.Controls(cTooltab25), Button)
                    Me.mv_btnBatchValueSetValueCopyright = CType(tabview2.Controls(cTooltab101), Button)
                End With

                With Me.mv_BatchTabView.TabPages(cTooltab26)
                    tabview3 = CType(.Controls(cTooltab27), TableLayoutPanel)
                    Me.mv_lstBatchReplaceMetaType = CType(tabview3.Controls(cTooltab28), ListBox)
                    Me.mv_lstBatchReplaceVariable = CType(tabview3.Controls(cTooltab29), ListBox)
                    Me.mv_txtBatchReplaceSearchValue = CType(tabview3.Controls(cTooltab30), TextBox)
                    Me.mv_lstBatchReplaceSearchValue = CType(tabview3.Controls(cTooltab31), ListBox)
                    Me.mv_cmdBatchReplaceSearchValueDel = CType(tabview3.Controls(cTooltab32), Button)
                    Me.mv_cmdBatchReplaceSearchValueAdd = CType(tabview3.Controls(cTooltab33), Button)
                    Me.mv_txtBatchReplaceNewValue = CType(tabview3.Controls(cTooltab34), TextBox)
                    Me.mv_cmdBatchReplaceEdit = CType(tabview3.Controls(cTooltab35), Button)
                    Me.mv_cmdBatchReplaceAdd = CType(tabview3.Controls(cTooltab36), Button)
                    Me.mv_cmdBatchReplaceVariable = CType(tabview3.Controls(cTooltab37), Button)
                    Me.mv_btnBatchReplaceValueCopyright = CType(tabview3.Controls(cTooltab81), Button)
                    Me.mv_btnBatchReplaceSearchCopyright = CType(tabview3.Controls(cTooltab106), Button)
                End With

                With Me.mv_BatchTabView.TabPages(cTooltab38)
                    With CType(.Controls(cTooltab39), TableLayoutPanel)
                        Me.mv_lstBatchXMPActionVariable = CType(.Controls(cTooltab40), VelmeLix)
                        With Me.mv_lstBatchXMPActionVariable
                            Try
                                .BeginUpdate()
                                .Items.AddRange(_aXMPVariables)
                            Finally
                                .EndUpdate()
                            End Try
                        End With
                        Me.mv_lstBatchXMPActionType = CType(.Controls(cTooltab41), VelmeLix)
                        With Me.mv_lstBatchXMPActionType
                            Try
                                .BeginUpdate()
                                Call .Items.Add(_Resources(ResourceIndex.NoAction))
                                Call .Items.Add(_Resources(ResourceIndex.ExportToXMP))
                                Call .Items.Add(_Resources(ResourceIndex.ImportFromXMP))
                                Call .Items.Add(_Resources(ResourceIndex.Delete))
                            Finally
                                .EndUpdate()
                            End Try
                        End With
                        Me.mv_cmdBatchXMPActionAdd = CType(.Controls(cTooltab42), Button)
                        Me.mv_cmdBatchXMPActionEdit = CType(.Controls(cTooltab43), Button)
                    End With
                End With

                With Me.mv_BatchTabView.TabPages(cTooltab82)
                    With CType(.Controls(cTooltab83), TableLayoutPanel)
                        Me.mv_lstBatchMiscAction = CType(.Controls(cTooltab84), VelmeLix)
                        With Me.mv_lstBatchMiscAction
                            Try
                                .BeginUpdate()
                                .Items.AddRange(_aMiscVariables)
                            Finally
                                .EndUpdate()
                            End Try
                        End With
                        Me.mv_txtBatchMiscValue = CType(.Controls(cTooltab85), TextBox)
                        Me.mv_btnBatchMiscAdd = CType(.Controls(cTooltab86), Button)
                        Me.mv_btnBatchMiscEdit = CType(.Controls(cTooltab87), Button)
                    End With
                End With
            End With

            With Me.mv_ToolStrip
                Me.mv_cmdAction = CType(.Items(cTooltab52), ToolStripButton)
                Me.mv_cmdBatchSectionAdd = CType(.Items(cTooltab47), ToolStripButton)
                Me.mv_cmdBatchSectionDel = CType(.Items(cTooltab48), ToolStripButton)
                Me.mv_lstBatchSectionList = CType(.Items(cTooltab49), ToolStripWPComboBox)
            End With

            ' Resolve the INI file, following a shortcut if there is one, and create it if missing.
            Dim strINIPath, strININame, strINIFilePath, strLinkName As String
            Dim sl As ShellLink

            strINIPath = AppFunctions.PropertyPath
            strININame = cTooltab50
            strLinkName = cTooltab51
ExistCheck:
            If System.IO.File.Exists(strINIPath & strLinkName) Then
                sl = New ShellLink(strINIPath & strLinkName)
                Try
                    If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(sl.Target)) Then
                        strININame = cTooltab54 & System.IO.Path.GetFileName(sl.Target)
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
                strINIFilePath = strINIPath & strININame
            Else
                strINIFilePath = strINIPath & strININame
            End If

            If Not System.IO.File.Exists(strINIFilePath) Then
                With New INI.FileBase
                    Call .Create(strINIFilePath)
                    .Save(False)
                End With
            End If
            Me.mv_INI = New INI.FileBase(strINIFilePath, Me.Error)
            Me._PropertyFile = AppFunctions.PropertyFile
            With Me._PropertyFile
                Me.mv_INI.AutoLoad = .AutoLoad
                Me.mv_INI.AutoSave = .AutoSave
                Me.mv_INI.SaveInterval = .SaveInterval
            End With

            With Me.mv_lstBatchSectionList
                .Items.AddRange(CType(Me.mv_INI.Sections(VariantType.Array Or VariantType.String), String()))
                .Items.RemoveAt(0)
            End With
            Call Me.LoadSectionPool(cTooltab53, False)

            Me.mv_AutoCompleteExifVars = New AutoComplete
            Call Me.mv_AutoCompleteExifVars.InitExif()
        End Sub

    End Class
End Namespace
