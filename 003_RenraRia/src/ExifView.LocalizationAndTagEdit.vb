Imports RenraRia.Picture

Partial Public Class ExifView
    Implements RenraRia.Localization.ILocalizationResource

#Region "Classes"

#End Region

#Region "Enums"

#End Region

#Region "Variables and Arrays"

    '*** Events

    '*** Arrays and Collections

    '*** Toolbar and Toolbar Buttons

    '*** Sizeable Dialogs

    '*** Dialog Controls

    '*** Other Variables


#Region "Localization"

    ''' <summary>
    ''' Shared loader for the localized strings. Both Do While loops run at most once: each either
    ''' returns or exits, so they act as If blocks. When a language section exists for the
    ''' application culture, its entries are read by ResourceIndex name, with the local resources
    ''' passed as the third argument. Otherwise the local resources alone are returned.
    ''' _CurrentCultureName is set only in the section case.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        Dim LanguageSection As INI.Section = Nothing

        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim CultureName As String = My.Application.Culture.Name
        Do While (_LocalizationBase IsNot Nothing)

            '** Try current culture
            LanguageSection = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            Do While (LanguageSection IsNot Nothing)

                '* Initialize
                _CurrentCultureName = CultureName

                '* Return Localization
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(
                    LanguageSection,
                    System.Enum.GetNames(GetType(ResourceIndex)),
                    GetLocalResources(CultureName, Nothing))
            Loop

            Exit Do
        Loop

        '* Return Localization
        Return GetLocalResources(CultureName, Nothing)
    End Function

    ''' <summary>
    ''' Names come from the ResourceIndex enum in declaration order and serve as the keys in
    ''' language sections.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        ResourceNames = System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' The two local culture names this class offers without a language file.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return {"En-US", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        Dim tmpCultureName As String = _CurrentCultureName
        If (tmpCultureName IsNot Nothing) Then Return _CurrentCultureName

        If (My.Application.Culture.Name.StartsWith("")) Then Return ""

        Return "En-US"
    End Function

    ''' <summary>
    ''' CultureName is not consulted. The current strings are returned as a clone, so callers cannot
    ''' alter _Resources through the array. The method always reports success.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef ResourceNames() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData

        ResourceNames = System.Enum.GetNames(GetType(ResourceIndex))
        If (_Resources IsNot Nothing) Then
            Values = _Resources.Clone
        Else
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Starts from the local resources for CultureName and overlays each value whose name parses as
    ''' a ResourceIndex. Unknown names are skipped. Values is read at the same positions as
    ''' ResourceNames, so it must be at least as long. Enum.TryParse also accepts numeric text, so
    ''' "3" addresses the fourth-declared index. The result replaces _Resources wholesale.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String,
                                    ByVal ResourceNames() As String,
                                    ByVal Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData

        '* Capture Resources
        Dim rev As String() = System.Enum.GetNames(GetType(ResourceIndex))
        Dim res As String() = GetLocalResources(CultureName, Nothing)
        Dim ResIndex As ResourceIndex
        For i As Integer = 0 To ResourceNames.GetUpperBound(0)
            If System.Enum.TryParse(ResourceNames(i), ResIndex) Then
                res(ResIndex) = Values(i)
            End If
        Next

        '* Set Resources
        _CurrentCultureName = CultureName
        _Resources = res

        Return True
    End Function

    ''' <summary>
    ''' The loops act as If blocks. A non-null localization from the section sets both the strings
    ''' and _CurrentCultureName. Otherwise only _Resources falls back to the local resources, and
    ''' the stored culture name is left as it was.
    ''' </summary>
    Private Sub SetCurrentCultureName(CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName

        Do While (_LocalizationBase IsNot Nothing)

            '** Load PreCulture Localization
            Dim LanguageSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            Do While (LanguageSection IsNot Nothing)

                '* Load Localization
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(
                                        LanguageSection,
                                        System.Enum.GetNames(GetType(ResourceIndex)),
                                        GetLocalResources("", Nothing))

                '* Initialize
                If (_Resources Is Nothing) Then Exit Do

                _CurrentCultureName = CultureName
                Return
            Loop

            Exit Do
        Loop

        _Resources = GetLocalResources(CultureName, Nothing)
    End Sub

#End Region


#End Region

#Region "Methods"

    ''' <summary>
    ''' Opens panel 1 of the tree container and hosts a fresh EditTiffTags filling it. The panel is
    ''' expanded before the guards, so it opens even when an editor or another control is already
    ''' there. The hosting form is expected to be a frmWPIPTC so its tooltip and help provider can
    ''' be shared. Layout resumes in Finally even if setup throws.
    ''' </summary>
    Public Sub CreateEditTiffTags()
        Dim tmpSplitContainer As WPSplitContainer
        Dim tmpForm As frmWPIPTC

        tmpSplitContainer = mv_TreeContainer
        If (tmpSplitContainer Is Nothing) Then Exit Sub

        With tmpSplitContainer
            .Panel1Collapsed = False

            '* Exit Procedure If Control Already Exists
            If (_ExifTagEdit IsNot Nothing) Then Exit Sub

            '* Exit Procedure If Control Already Exists
            If (.Panel1.Controls.Count > 0) Then Exit Sub


            '* Create Control
            _ExifTagEdit = New EditTiffTags

            '* Add Control To Panel 1
            Try
                _ExifTagEdit.SuspendLayout()
                .Panel1.SuspendLayout()

                '** Get Rendering Form
                tmpForm = tmpSplitContainer.FindForm()

                '** Add Control
                .Panel1.Controls.Add(_ExifTagEdit)
                With _ExifTagEdit
                    .Dock = DockStyle.Fill
                    .Tooltip = tmpForm.ToolTip
                    .HelpProvider = tmpForm.HelpProvider
                    .HelpKeyword = "Interfce.ExifTagEdit"
                    .Visible = True
                End With
            Finally
                '* Reset Layout
                _ExifTagEdit.ResumeLayout(True)
                .Panel1.ResumeLayout(True)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Collapses the panel and removes and disposes the editor. Errors are swallowed, and the field
    ''' is always cleared, so CreateEditTiffTags can build a new one afterwards.
    ''' </summary>
    Public Sub DestroyEditTiffTags()
        Dim tmpSplitContainer As WPSplitContainer

        If (_ExifTagEdit Is Nothing) Then Exit Sub

        tmpSplitContainer = mv_TreeContainer
        With tmpSplitContainer
            Try
                .Panel1Collapsed = True
                .Panel1.SuspendLayout()
                .Panel1.Controls.Remove(_ExifTagEdit)
                _ExifTagEdit.Dispose()
            Catch ex As Exception
            Finally
                _ExifTagEdit = Nothing
                .Panel1.ResumeLayout()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' CANCEL just closes the editor. OK marks the view dirty, closes the editor and forces a tree
    ''' rebuild by clearing mv_bDrawedTree before CreateTreeView. APPLY marks the view dirty and
    ''' leaves the editor open.
    ''' </summary>
    Private Sub _ExifTagEdit_Action(sender As Object, e As EditTiffTags.ActionEventArgs) Handles _ExifTagEdit.Action
        Select Case e.Action
            Case EditTiffTags.ActionEventArgs.eAction.CANCEL
                Call DestroyEditTiffTags()

            Case EditTiffTags.ActionEventArgs.eAction.OK
                Me.Dirty = True
                Call DestroyEditTiffTags()
                mv_bDrawedTree = False
                CreateTreeView()

            Case EditTiffTags.ActionEventArgs.eAction.APPLY
                Me.Dirty = True

        End Select
    End Sub

    ''' <summary>
    ''' Assigns only when not already dirty, so repeated grid changes raise IsDirty once.
    ''' </summary>
    Private Sub _DetailGrid_IsDirty(sender As Object, e As EventArgs)
        If (mv_Dirty = False) Then Me.Dirty = True
    End Sub

    Private WithEvents _MenuExifView As ToolStripMenuItem

    ''' <summary>
    ''' Finds "mnuEdit" on the form's main menu, first at top level and otherwise by recursive
    ''' search. The view menu is inserted just after the first separator following it, or at the end
    ''' when there is none. For example, mnuEdit at 2 with a separator at 5 inserts at 6; with no
    ''' separator and 8 items, it inserts at 8.
    ''' </summary>
    Protected Sub FindExifMenu()
        Dim tmpMenuStrip As System.Windows.Forms.MenuStrip
        Dim tmpItem As ToolStripItem

        tmpMenuStrip = mv_TreeView.FindForm.MainMenuStrip
        If (tmpMenuStrip Is Nothing) Then Exit Sub


        tmpItem = Nothing
        If (tmpMenuStrip.Items.ContainsKey("mnuEdit")) Then
            tmpItem = tmpMenuStrip.Items("mnuEdit")
        Else

            '* Find Menu Container
            For Each tmpItem In tmpMenuStrip.Items
                tmpItem = FindExifMenu(tmpItem, "mnuEdit")
                If (tmpItem IsNot Nothing) Then Exit For
            Next

        End If

        '* Add Menu If Found
        If (tmpItem IsNot Nothing) Then

            '* Get Parent Item
            Dim tmpNewParent As ToolStrip = tmpItem.GetCurrentParent()

            '* Find Existing Menu
            Dim Index As Integer = tmpNewParent.Items.IndexOf(tmpItem)

            Dim MenuInsert As Integer = -1
            Dim IndexCnt As Integer
            For IndexCnt = Index + 1 To tmpNewParent.Items.Count - 1
                If (TypeOf (tmpNewParent.Items(IndexCnt)) Is ToolStripSeparator) Then
                    MenuInsert = IndexCnt
                    Exit For
                End If
            Next

            '* Check End Of Menu Items
            If (MenuInsert = -1) Then
                MenuInsert = tmpNewParent.Items.Count - 1
            End If

            '* Add Remove Menu Item
            tmpItem.Visible = True
            tmpNewParent.Items.Insert(MenuInsert + 1, _MenuExifView)

            Dim tmpDropDown As ToolStripItemCollection = _MenuExifView.DropDownItems
            ' The order is fixed: 0 to 2 are the view commands, 3 is a separator, 4 and 5 remove,
            ' 6 is a separator, and 7 to 9 are export and import. _MenuExifView_DropDownOpening
            ' addresses items by these positions.
            With tmpDropDown
                .Add(New ToolStripMenuItem With {
                         .Name = "mnuExifMainView",
                         .Text = _Resources(ResourceIndex.CmdExifMainView),
                         .Image = mv_cmdExifMainView.Image
                     })
                .Add(New ToolStripMenuItem With {
                         .Name = "mnuExifDetailView",
                         .Text = _Resources(ResourceIndex.CmdExifDetailView),
                         .Image = mv_cmdExifDetailView.Image
                     })
                .Add(New ToolStripMenuItem With {
                         .Name = "mnuExifTreeView",
                         .Text = _Resources(ResourceIndex.CmdExifTreeView),
                         .Image = mv_cmdExifTreeView.Image
                     })

                .Add(New ToolStripSeparator)

                .Add(New ToolStripMenuItem With {
                         .Name = "mnuExifRemove",
                         .Text = _Resources(ResourceIndex.MnuExifRemove),
                         .Image = mv_ToolStrip.Items("cmdExifRemove").Image
                     })
                .Add(New ToolStripMenuItem With {
                         .Name = "mnuExifRemoveAll",
                         .Text = _Resources(ResourceIndex.MnuExifRemoveAll),
                         .Image = mv_ToolStrip.Items("cmdExifRemoveAll").Image
                     })

                .Add(New ToolStripSeparator)

                .Add(New ToolStripMenuItem With {
                         .Name = "mnuExifExport",
                         .Text = mv_ToolStrip.Items("cmdExifExport").Text,
                         .Image = mv_ToolStrip.Items("cmdExifExport").Image
                     })

                .Add(New ToolStripMenuItem With {
                         .Name = "mnuExifExportAll",
                         .Text = mv_ToolStrip.Items("cmdExifExportAll").Text,
                         .Image = mv_ToolStrip.Items("cmdExifExportAll").Image
                     })

                .Add(New ToolStripMenuItem With {
                         .Name = "mnuExifImport",
                         .Text = mv_ToolStrip.Items("cmdExifImport").Text,
                         .Image = mv_ToolStrip.Items("cmdExifImport").Image
                     })
            End With
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search by name. It returns the item itself on a match and checks direct children
    ''' by key before recursing. Non-menu items and menus without children yield Nothing.
    ''' </summary>
    Private Function FindExifMenu(ByVal item As ToolStripItem, ByVal Key As String) As ToolStripItem
        If (item.Name = Key) Then

            Return item

        ElseIf (TypeOf (item) Is ToolStripMenuItem) Then
            With CType(item, ToolStripMenuItem)
                If (.HasDropDownItems = False) Then Return Nothing

                If (.DropDownItems.ContainsKey(Key)) Then Return .DropDownItems(Key)

                Dim tmpItem As ToolStripItem
                For Each tmpDropDown As ToolStripItem In .DropDownItems
                    tmpItem = FindExifMenu(tmpDropDown, Key)
                    If (tmpItem IsNot Nothing) Then Return tmpItem
                Next
            End With
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors each toolbar button's visibility and checked state onto the menu just before it
    ''' opens. Index 3 is the separator and is skipped.
    ''' </summary>
    Private Sub _MenuExifView_DropDownOpening(sender As Object, e As EventArgs) Handles _MenuExifView.DropDownOpening
        With CType(sender, ToolStripMenuItem).DropDownItems
            Dim tmpMainMenu As ToolStripMenuItem = .Item(0)
            With tmpMainMenu
                .Enabled = mv_cmdExifMainView.Visible
                .Checked = mv_cmdExifMainView.Checked
            End With
            With CType(.Item(1), ToolStripMenuItem)
                .Enabled = mv_cmdExifDetailView.Visible
                .Checked = mv_cmdExifDetailView.Checked
            End With
            With CType(.Item(2), ToolStripMenuItem)
                .Enabled = mv_cmdExifTreeView.Visible
                .Checked = mv_cmdExifTreeView.Checked
            End With

            .Item(4).Enabled = mv_ToolStrip.Items("cmdExifRemove").Visible
            .Item(5).Enabled = mv_ToolStrip.Items("cmdExifRemoveAll").Visible
        End With
    End Sub

    ''' <summary>
    ''' Forwards each menu click to the matching toolbar button, so the menu and toolbar share the
    ''' same click handlers.
    ''' </summary>
    Private Sub _MenuExifView_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _MenuExifView.DropDownItemClicked
        Select Case e.ClickedItem.Name
            Case "mnuExifMainView"
                Me.mv_cmdExifMainView.PerformClick()

            Case "mnuExifDetailView"
                Me.mv_cmdExifDetailView.PerformClick()

            Case "mnuExifTreeView"
                Me.mv_cmdExifTreeView.PerformClick()

            Case "mnuExifRemove"
                Me.mv_ToolStrip.Items("cmdExifRemove").PerformClick()

            Case "mnuExifRemoveAll"
                Me.mv_ToolStrip.Items("cmdExifRemoveAll").PerformClick()

            Case "mnuExifExport"
                Me.mv_ToolStrip.Items("cmdExifExport").PerformClick()

            Case "mnuExifExportAll"
                Me.mv_ToolStrip.Items("cmdExifExportAll").PerformClick()

            Case "mnuExifImport"
                Me.mv_ToolStrip.Items("cmdExifImport").PerformClick()
        End Select
    End Sub


    ''' <summary>
    ''' Every assignment raises an event, even when the value does not change. Setting False also
    ''' clears the tag editor's flag and closes it.
    ''' </summary>
    Public Property Dirty() As Boolean
        Get
            Return mv_Dirty
        End Get
        Set(ByVal value As Boolean)
            mv_Dirty = value

            If (value = True) Then
                RaiseEvent IsDirty()

            Else
                RaiseEvent ClearDirty()

                '* Set Tag Control Dirty flag
                If (_ExifTagEdit IsNot Nothing) Then
                    _ExifTagEdit.Dirty = False
                    Call DestroyEditTiffTags()
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes the detail-view toggle and the detail grid's settings into a section named after the
    ''' hosting form, then saves the property file. A missing file or empty form name ends without
    ''' saving, and grid errors are ignored.
    ''' </summary>
    Public Sub SaveAll()
        Dim xData As INI.FileBase

        xData = AppFunctions.PropertyFile()
        If (xData Is Nothing) Then Return

        Dim xSectionName As String = mv_TreeView.FindForm.Name
        If (String.IsNullOrEmpty(xSectionName)) Then xSectionName = mv_Grid.FindForm.Name
        If (String.IsNullOrEmpty(xSectionName)) Then Return
        If (xData.SectionExists(xSectionName) = False) Then
            xData.SectionAdd(xSectionName, True)
        End If

        Dim xSection As INI.Section = xData(mv_TreeView.FindForm.Name, True)
        With xSection
            .Key("") = CType(mv_ToolStrip.Items("cmdExifDetailView"), System.Windows.Forms.ToolStripButton).Checked
        End With

        Try
            mv_DetailGrid.SaveProperties(xSection)
        Catch
        End Try

        xData.Save(False)
    End Sub

    ''' <summary>
    ''' Counterpart of SaveAll: the detail grid reads its settings back from the given section.
    ''' </summary>
    Sub LoadProperties(ByVal xSection As INI.Section)
        mv_DetailGrid.LoadProperties(xSection)
    End Sub

    ''' <summary>
    ''' With full XMP import enabled, the XMP data is rebuilt from the current TIFF while events are
    ''' suspended: old entries are deleted, the TIFF is reimported and the document is attached to
    ''' the picture. The tree is then marked undrawn, and ListChange runs through Invoke on the tree
    ''' view's thread, so this can be called from another thread.
    ''' </summary>
    Private Sub Tiff_ScanData()
        If (_XMPFullImport = True AndAlso _XMP IsNot Nothing) Then

            _XMP.SuspendEvents()

            Dim tmpConvert As RenraRia.Picture.XMP.ConvertFromTiff =
                    New RenraRia.Picture.XMP.ConvertFromTiff(_CurrentTiffObject, _XMP.DataBase)
            tmpConvert.Delete(True)
            tmpConvert.Import(False, True, False)
            _Picture.XMPDocument = _XMP

            _XMP.Refresh()
            _XMP.ResumeEvents()
        End If

        mv_bDrawedTree = False
        mv_TreeView.Invoke(New Action(Sub() ListChange()))
    End Sub

#End Region

End Class
