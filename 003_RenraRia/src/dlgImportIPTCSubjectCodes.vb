' Dialog for maintaining the subject-code sections of an INI file. The section combo lists only
' sections whose section-type key marks them as subject sections. Choosing one fills the symbol,
' prefix and language fields and rebuilds the tree of its codes. Field edits, the symbol picker,
' tree deletions and edits, and the two importers (an XML code list, or one section of another INI
' file) all write straight into the INI.Section held by the selected SectionListItem, so the INI
' object given to the constructor is changed in place. Localized texts come from the shared
' _Resources array, indexed by ResourceIndex, and the tree commands act on the node tracked in
' _ClickedNode.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Xml
Imports RenraRia
Imports RenraRia.Dialog
Imports RenraRia.Localization

Partial Public Class dlgImportIPTCSubjectCodes
    Inherits Form
    Implements ILocalizationResource

    ' Constructors ###################################################################################################

#Region " Constructors "

    ''' <summary>
    ''' Leaves _INI unset and the section list empty; only the constructor that takes an INI file
    ''' loads sections.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider
    End Sub

    Public Sub New(ByVal INIFile As INI.FileBase)
        InitializeComponent()
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider
        ' Keep the reference, because every edit made in this dialog is applied to this same
        ' object.
        Me._INI = INIFile

        Dim ctlSection As INI.Section
        ' Walks the sections from index 1 upward, so the section at index 0 is not offered. Of the
        ' rest, only sections whose section-type key equals the subject value are listed; a
        ' missing key yields the empty default and the section is skipped.
        For i As Integer = 1 To Me._INI.Count - 1
            ctlSection = Me._INI.Item(i)
            If ctlSection.KeyExt(AppStr.AppINIKeySection, "").Equals(AppStr.AppINIKeySectionValueSubject) = False Then Continue For

            Dim lstItem As New SectionListItem
            lstItem.Section = ctlSection
            lstItem.Value = ctlSection.Name
            ' The image key holds a path that is resolved through NormPath and shrunk to a 12x12
            ' combo icon. Any load or cast failure is swallowed, so the section is still listed,
            ' just without an icon.
            If ctlSection.KeyExists(AppStr.AppINIKeyImage) Then
                Try
                    lstItem.Image = Picture.Picture.FastResize(DirectCast(Image.FromFile(Me._INI.NormPath(ctlSection.Item(AppStr.AppINIKeyImage).Value)), Bitmap),
                                                               New Size(12, 12))
                Catch
                End Try
            End If
            cmbSectionList.Items.Add(lstItem)
        Next

        ' Selecting the first entry raises SelectedIndexChanged, which fills the detail fields and
        ' builds the tree; with no subject sections the controls keep their designer state.
        If cmbSectionList.Items.Count > 0 Then
            cmbSectionList.SelectedIndex = 0
        End If
    End Sub

#End Region

    ' Variables / Constants / Events #################################################################################

#Region " Variables / Constants / Properties / Events / Delegates "

    ''' <summary>
    ''' Combo entry that carries the INI.Section it stands for, so the handlers reach the section
    ''' through the selected item instead of looking it up by name.
    ''' </summary>
    Protected Class SectionListItem
        Inherits RenraRia.Dialog.Routinen.ListBasics.WPListItem

        Public Property Section As INI.Section
    End Class

    ''' <summary>
    ''' Tree node that remembers the INI.Key it shows; deleting such a node deletes that key, while
    ''' the plain TreeNode used for the root carries no key.
    ''' </summary>
    Private Class KeyTreeNode
        Inherits TreeNode

        Public Property INIKey As INI.Key = Nothing
    End Class

    Private _INI As INI.FileBase
    ''' <summary>
    ''' Shared across all dialog instances, like _CurrentCultureName and _Resources, so a culture
    ''' change made through one instance affects every open one.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Node that the next edit or delete acts on; set by mouse-down, focus and selection, cleared
    ''' before a selection change, and reset whenever the tree is rebuilt.
    ''' </summary>
    Private _ClickedNode As TreeNode

    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Filled once when the type is first used, by calling LoadResources; ResourceIndex values are
    ''' positions in this array.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

#End Region

    ' Localization ###################################################################################################

#Region " Localization "

    ''' <summary>
    ''' Returns the built-in text table for a culture. Both branches must hold exactly one entry per
    ''' ResourceIndex member (38 now) in enum order, because callers index the result by the enum.
    ''' LocalCultureName is set to the name that belongs to the chosen branch.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef LocalCultureName As String) As String()
        Dim vntResources As String()
        If Microsoft.VisualBasic.Strings.Left(CultureName, 2) = "" Then
            vntResources = New String() {"", "", "", "", "", "", "", "", "", "",
                                         "", "", "", "", "", "", "", "", "", "",
                                         "", "", "", "", "", "", "", "", "", "",
                                         "", "", "", "", "", "", "", ""}
            LocalCultureName = ""
        Else
            vntResources = New String() {"", "", "", "", "", "", "", "", "", "",
                                         "", "", "", "", "", "", "", "", "", "",
                                         "", "", "", "", "", "", "", "", "", "",
                                         "", "", "", "", "", "", "", ""}
            LocalCultureName = ""
        End If
        Return vntResources
    End Function

    ''' <summary>
    ''' If the application has a localization base with a resource section for the current culture,
    ''' that section's entries are matched by ResourceIndex name over the built-in table as
    ''' fallback, and the culture name is recorded. Otherwise the built-in table is returned and
    ''' GetLocalResources sets _CurrentCultureName through the ByRef argument.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim ctlSection As INI.Section
        Dim strCulture As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            ctlSection = _LocalizationBase.LoadResourceDataSection(strCulture, _ResourceClassName)
            If ctlSection IsNot Nothing Then
                _CurrentCultureName = strCulture
                Return LanguageResourceBase.LoadLocalizationFromSection(ctlSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(strCulture, Nothing))
            End If
        End If
        Return GetLocalResources(strCulture, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Names in enum order; these are the key names a localization section has to use.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"", ""}
    End Function

    ''' <summary>
    ''' Falls back to a built-in name while no culture has been recorded by LoadResources,
    ''' SetCultureData or SetCurrentCultureName.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith("") Then
                Return ""
            End If
            Return ""
        End If
        Return _CurrentCultureName
    End Function

    ''' <summary>
    ''' Hands out a copy of the active table, so an editor can change Values without touching
    ''' _Resources. Names come in the same enum order, so Names(i) labels Values(i). Always reports
    ''' success.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef Names As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = DirectCast(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in table of the target culture and overwrites only the entries whose
    ''' name parses to a ResourceIndex member. Unknown names are ignored and missing ones keep the
    ''' built-in text; for example, Names {"Version","Foo"} changes only the Version entry. Values
    ''' needs at least as many items as Names.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String, ByVal Names As String(), ByVal Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        Dim inxResource As ResourceIndex
        Dim vntResources As String() = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To Names.GetUpperBound(0)
            If [Enum].TryParse(Of ResourceIndex)(Names(i), inxResource) Then
                vntResources(inxResource) = Values(i)
            End If
        Next
        _CurrentCultureName = CultureName
        _Resources = vntResources
        Return True
    End Function

    ''' <summary>
    ''' Loads the culture's section from the localization base over the neutral built-in table. With
    ''' no base, no section or no result, the built-in table for CultureName is used, and
    ''' GetLocalResources sets _CurrentCultureName.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim ctlSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If ctlSection IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(ctlSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Return
                End If
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

#End Region

    ' Methoden #######################################################################################################

#Region " Local Methods "

    ''' <summary>
    ''' Keeps the detail fields in step with the combo. With no selection they are emptied and
    ''' disabled; otherwise they are enabled, loaded from the selected section, and the tree is
    ''' rebuilt from its keys.
    ''' </summary>
    Private Sub cmbSectionList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSectionList.SelectedIndexChanged

        If cmbSectionList.SelectedIndex = -1 Then
            Me.txtSymbolPath.Clear()
            Me.txtPrefix.Clear()
            Me.cmbLanguage.SelectedIndex = -1

            Try
                ' Layout is suspended around the Enabled changes so the form lays out once, and
                ' Finally resumes it even if a setter throws.
                Me.SuspendLayout()

                Me.txtSymbolPath.Enabled = False
                Me.btnSymbolOpen.Enabled = False
                Me.txtPrefix.Enabled = False
                Me.cmbLanguage.Enabled = False
                Me.txtImportFile.Enabled = False
                Me.btnOpenImportFile.Enabled = False

            Finally
                Me.ResumeLayout()
            End Try

        Else

            Try
                Me.SuspendLayout()

                Me.txtSymbolPath.Enabled = True
                Me.btnSymbolOpen.Enabled = True
                Me.txtPrefix.Enabled = True
                Me.cmbLanguage.Enabled = True
                Me.txtImportFile.Enabled = True
                Me.btnOpenImportFile.Enabled = True

            Finally
                Me.ResumeLayout()
            End Try

            Dim ctlSection As INI.Section = DirectCast(cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem).Section
            Me.txtSymbolPath.Text = ctlSection.KeyExt(AppStr.AppINIKeyImage, "")
            ' The prefix falls back to the section name when the prefix key is absent, which
            ' matches what btnSectionAdd writes for new sections.
            Me.txtPrefix.Text = ctlSection.KeyExt(AppStr.AppINIKeySectionPrefix, ctlSection.Name)
            Me.cmbLanguage.Text = ctlSection.KeyExt(AppStr.AppINIKeyLanguage, "")
            Me.CreateTreeView(ctlSection)
        End If

    End Sub

    ''' <summary>
    ''' Creates a new subject section from the text typed into the combo after three checks: the
    ''' name is not empty, INI.FileBase.TestSectionName accepts its characters, and the section does
    ''' not exist yet. Each failed check shows a message and adds nothing.
    ''' </summary>
    Private Sub btnSectionAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSectionAdd.Click
        Dim strSectionName As String = cmbSectionList.Text
        If cmbSectionList.TextLength = 0 Then
            MessageBox.Message.Show(Me, _Resources(ResourceIndex.SectionNameEmpty), Application.ProductName, MessageBox.eIcon.Exclamation,
                                    MessageBox.eButton.Ok, MessageBox.eButton.None, "")
            Return
        End If

        If INI.FileBase.TestSectionName(strSectionName) = False Then
            MessageBox.Message.Show(Me, _Resources(ResourceIndex.SectionNameInvalidLiterals) & INI.FileBase.SectionNameInvalidLiterals.ToString, Application.ProductName,
                                    MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
            Return
        End If

        If _INI.SectionExists(cmbSectionList.Text) Then
            MessageBox.Message.Show(Me, String.Format(_Resources(ResourceIndex.SectionNameAlreadyExists), strSectionName, Environment.NewLine), Application.ProductName,
                                    MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
            Return
        End If

        ' SectionAdd runs before Item(name, True) fetches the section, so the list item refers to
        ' the section stored in the file.
        Me._INI.SectionAdd(strSectionName, True)

        Dim lstItem As New SectionListItem
        lstItem.Value = strSectionName
        lstItem.Section = Me._INI.Item(strSectionName, True)
        With lstItem.Section
            ' Marking the section as subject type is what lets the constructor and the INI
            ' importer recognise it again later.
            .Key(AppStr.AppINIKeySection) = AppStr.AppINIKeySectionValueSubject
            .Key(AppStr.AppINIKeySectionPrefix) = strSectionName
        End With
        lstItem.Image = Nothing
        lstItem.Value = strSectionName
        ' Items.Add returns the new index; selecting it raises SelectedIndexChanged, which fills
        ' the fields and builds the still empty tree.
        Me.cmbSectionList.SelectedIndex = cmbSectionList.Items.Add(lstItem)
    End Sub

    ''' <summary>
    ''' Removes the selected section from both the combo and the INI file after a Yes/No
    ''' confirmation.
    ''' </summary>
    Private Sub btnSectionDel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSectionDel.Click
        Dim inxCurrent As Integer = Me.cmbSectionList.SelectedIndex
        If inxCurrent = -1 Then Return

        Dim ctlSection As INI.Section = DirectCast(cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem).Section
        Dim dlgResult As MessageBox.eButton = MessageBox.Message.Show(Me, String.Format(_Resources(ResourceIndex.SectionRemove), ctlSection.Name), Application.ProductName,
                                                                      MessageBox.eIcon.Question, MessageBox.eButton.YesNo, MessageBox.eButton.None, "")
        If dlgResult = MessageBox.eButton.No Then Return

        Dim inxSelect As Integer = Me.cmbSectionList.SelectedIndex
        Me.cmbSectionList.Items.RemoveAt(inxSelect)
        Me._INI.SectionDelete(ctlSection)

        ' Keeps the selection at the same position or moves it to the new last item. Example: with
        ' three items, removing index 2 leaves two, so 2 is clamped to 1. Removing the only item
        ' gives -1, which clears and disables the fields.
        If inxSelect > Me.cmbSectionList.Items.Count - 1 Then inxSelect = Me.cmbSectionList.Items.Count - 1

        Me.cmbSectionList.SelectedIndex = inxSelect
    End Sub

    ''' <summary>
    ''' Resetting Modified on entry makes Leave write only what was typed during this visit.
    ''' </summary>
    Private Sub txtPrefix_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtPrefix.Enter

        If Me.txtPrefix.Modified = True Then Me.txtPrefix.Modified = False

    End Sub

    ''' <summary>
    ''' Writes the prefix to the selected section when it was edited; an empty box deletes the
    ''' prefix key, so the section name becomes the effective prefix again. Leave fires before
    ''' Validating, so this write happens even when validation then keeps the focus in the box.
    ''' </summary>
    Private Sub txtPrefix_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtPrefix.Leave

        If Me.txtPrefix.Modified = True Then
            If Me.cmbSectionList.SelectedIndex > -1 Then
                Dim lstItem As SectionListItem = DirectCast(cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem)
                Dim ctlSection As INI.Section = lstItem.Section
                If Me.txtPrefix.TextLength = 0 Then
                    ctlSection.KeyDelete(AppStr.AppINIKeySectionPrefix)
                Else
                    ctlSection.Key(AppStr.AppINIKeySectionPrefix) = Me.txtPrefix.Text
                End If
                ctlSection = Nothing
                lstItem = Nothing
            End If
        End If

    End Sub

    Private Sub txtPrefix_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPrefix.Validating
        ' Prefix dosen't be null or empty
        If Me.cmbSectionList.SelectedIndex >= 0 AndAlso Me.txtPrefix.TextLength = 0 Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Lets the user pick a symbol image for the selected section. Images outside the INI file's
    ''' folder are copied into it and reduced to 16x16 if larger. Only the file name is stored in
    ''' the image key, and the constructor resolves it again through NormPath.
    ''' </summary>
    Private Sub btnSymbolOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSymbolOpen.Click

        If Me.cmbSectionList.SelectedIndex = -1 Then Return

        Dim strAppPath As String = IO.Path.GetDirectoryName(Me._INI.FileName)
        Dim strSymbolPath As String
        Using dlgOpen As New OpenFileDialog
            With dlgOpen
                ' Starts in the folder of the current symbol, resolved against the INI folder;
                ' without a symbol it starts in the user's pictures folder.
                If Me.txtSymbolPath.TextLength > 0 Then
                    strSymbolPath = Me._INI.NormPath(Me.txtSymbolPath.Text)
                    .InitialDirectory = IO.Path.GetDirectoryName(strSymbolPath)
                    .FileName = IO.Path.GetFileName(strSymbolPath)
                Else
                    .InitialDirectory = Path.GetSpecialFolderPath(Path.SpecialFolderNames.MyPictures)
                End If
                .Filter = _Resources(ResourceIndex.Images) & AppStr.AppDialogOpenSaveFilterSeparator & _Resources(ResourceIndex.AllFiles) & AppStr.AppDialogOpenSaveFilterSeparatorAll
                .FilterIndex = 1
                .CheckFileExists = True
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = AppStr.AppDefsBmp
                .DereferenceLinks = True
                .Multiselect = False
                .RestoreDirectory = True
                .SupportMultiDottedExtensions = True
                .Title = _Resources(ResourceIndex.TitleLoadImageForSection)

                ' Only OK continues; Cancel and every other result leave the section unchanged.
                Select Case dlgOpen.ShowDialog(Me)
                    Case DialogResult.OK
                    Case DialogResult.Cancel
                        Return
                    Case Else
                        Return
                End Select

                Dim imgIcon As Image = Nothing
                Dim strSymbolFile As String
                ' The folder comparison ignores case, and a picture already in the INI folder is
                ' used in place without copying or resizing.
                If IO.Path.GetDirectoryName(.FileName).Equals(strAppPath, StringComparison.OrdinalIgnoreCase) = False Then
                    strSymbolFile = IO.Path.Combine(strAppPath, IO.Path.GetFileName(.FileName))

                    ' Avoids overwriting a same-named file in the INI folder by adding a counter
                    ' that starts at 2 and grows until the name is unused. Example: with photo.png
                    ' taken, the target becomes photo + ")" + "2" + "(" + ".png", or uses 3 if
                    ' that name exists too.
                    If IO.File.Exists(strSymbolFile) Then
                        Dim strTarget As String = IO.Path.Combine(IO.Path.GetDirectoryName(strSymbolFile),
                                                                  IO.Path.GetFileNameWithoutExtension(strSymbolFile))
                        Dim strExtension As String = IO.Path.GetExtension(strSymbolFile)

                        Dim inxImage As Integer = 2
                        Do While IO.File.Exists(strTarget & ")" & inxImage.ToString & "(" & strExtension)
                            inxImage += 1
                        Loop
                        strSymbolFile = strTarget & ")" & inxImage.ToString & "(" & strExtension
                    End If

                    IO.File.Copy(.FileName, strSymbolFile)

                    ' An icon larger than 16 pixels in either direction is replaced by a 16x16
                    ' copy written over the copied file, and the loaded original is disposed
                    ' first. Any failure here returns before the text box, icon and image key are
                    ' changed, while the copied file remains.
                    Try
                        imgIcon = Image.FromFile(strSymbolFile)
                        If imgIcon.Width > 16 OrElse imgIcon.Height > 16 Then
                            Dim imgResize As Image = Picture.Picture.FastResize(DirectCast(imgIcon, Bitmap), New Size(16, 16))
                            imgIcon.Dispose()
                            imgIcon = imgResize
                            imgIcon.Save(strSymbolFile)
                        End If

                    Catch
                        Return
                    End Try
                Else
                    strSymbolFile = .FileName
                    imgIcon = Image.FromFile(strSymbolFile)
                End If

                ' Only the file name is kept, since the file now lies in the INI folder.
                txtSymbolPath.Text = IO.Path.GetFileName(strSymbolFile)

                If cmbSectionList.SelectedIndex >= 0 Then
                    Dim lstItem As SectionListItem = DirectCast(cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem)
                    Try
                        ' BeginUpdate and EndUpdate make the combo repaint once so the new icon
                        ' shows; the image key receives the same relative name.
                        cmbSectionList.BeginUpdate()
                        lstItem.Image = imgIcon
                        lstItem.Section.Key(AppStr.AppINIKeyImage) = txtSymbolPath.Text
                    Finally
                        cmbSectionList.EndUpdate()
                    End Try
                    lstItem = Nothing
                End If
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Delete or Backspace clears the whole symbol entry at once: the text, the image key and the
    ''' list icon. The old icon is detached from the item before Dispose, so the item no longer
    ''' refers to it when it is disposed.
    ''' </summary>
    Private Sub txtSymbolPath_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtSymbolPath.KeyDown
        If Me.cmbSectionList.SelectedIndex = -1 Then Return

        Select Case e.KeyData
            Case Keys.Delete, Keys.Back
                txtSymbolPath.Clear()

                Try
                    cmbSectionList.BeginUpdate()
                    Dim lstItem As SectionListItem = DirectCast(cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem)
                    lstItem.Section.KeyDelete(AppStr.AppINIKeyImage)
                    Dim imgIcon As Image = lstItem.Image
                    lstItem.Image = Nothing
                    If imgIcon IsNot Nothing Then imgIcon.Dispose()
                    lstItem = Nothing
                Finally
                    cmbSectionList.EndUpdate()
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only on a user choice, not on the Text assignment in
    ''' SelectedIndexChanged, so loading a section does not rewrite its language key. No selection
    ''' removes the key; otherwise it is set to the chosen item's text.
    ''' </summary>
    Private Sub cmbLanguage_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbLanguage.SelectionChangeCommitted
        If Me.cmbSectionList.SelectedIndex <> -1 Then
            Dim lstItem As SectionListItem = DirectCast(cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem)
            If cmbLanguage.SelectedIndex = -1 Then
                lstItem.Section.KeyDelete(AppStr.AppINIKeyLanguage)
            Else
                lstItem.Section.Key(AppStr.AppINIKeyLanguage) = DirectCast(cmbLanguage.Items(cmbLanguage.SelectedIndex), String)
            End If
            lstItem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Delete or Backspace removes the language key. Clearing the selection afterwards in code does
    ''' not raise SelectionChangeCommitted.
    ''' </summary>
    Private Sub cmbLanguage_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cmbLanguage.KeyDown
        If Me.cmbSectionList.SelectedIndex = -1 Then Return

        Select Case e.KeyData
            Case Keys.Delete, Keys.Back
                Dim lstItem As SectionListItem = DirectCast(cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem)
                lstItem.Section.KeyDelete(AppStr.AppINIKeyLanguage)
                lstItem = Nothing

                cmbLanguage.SelectedIndex = -1
        End Select
    End Sub

    ''' <summary>
    ''' Picks an import file and routes it by the filter the user chose in the dialog, not by the
    ''' file's extension: filter 1 runs the XML import and filter 2 the INI definition import.
    ''' </summary>
    Private Sub btnOpenImportFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpenImportFile.Click
        Using dlgOpen As New OpenFileDialog

            With dlgOpen
                .Filter = _Resources(ResourceIndex.XMLDefinition) & " (*.xml)|*.xml|" & _Resources(ResourceIndex.IxteRioDefinitionFile) & "|*.ini"
                .InitialDirectory = Path.GetSpecialFolderPath(Path.SpecialFolderNames.DesktopDirectory)

                ' A previous INI import preselects filter 2 and reopens its folder; any other
                ' previous path only prefills the file name.
                If txtImportFile.TextLength > 0 Then
                    If IO.Path.GetExtension(txtImportFile.Text).Equals(AppStr.AppDefsIni, StringComparison.OrdinalIgnoreCase) = True Then
                        .FilterIndex = 2
                        .InitialDirectory = IO.Path.GetDirectoryName(txtImportFile.Text)
                    End If

                    .FileName = txtImportFile.Text
                Else
                    .FilterIndex = 1
                End If

                .Title = _Resources(ResourceIndex.TitleDefImport)
                .CheckFileExists = True
                .CheckPathExists = True
                .Multiselect = False
                .SupportMultiDottedExtensions = True

                Select Case .ShowDialog(Me)
                    Case DialogResult.OK
                        ' A failed or cancelled import returns here, so the key reordering below
                        ' and remembering the path happen only after success.
                        Select Case .FilterIndex
                            Case 1
                                If Me.ImportXmlDefinitionFile(.FileName) = False Then Return
                            Case 2
                                If Me.ImportDefinitionFile(.FileName) = False Then Return
                        End Select
                    Case DialogResult.Cancel
                        Return
                End Select

                ' Normalises the target section after an import. The keys are sorted, the
                ' section-type key is inserted at the top, and the header keys are moved to index
                ' 0 one after another. Each move pushes the earlier ones down, so the final order
                ' is section type, language, prefix, image, then the sorted codes.
                If Me.cmbSectionList.SelectedIndex >= 0 Then
                    With DirectCast(cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem).Section
                        .KeysDelete("")
                        .KeySort()
                        .KeyInsert(0, AppStr.AppINIKeySection, AppStr.AppINIKeySectionValueSubject, "")
                        If .KeyExists(AppStr.AppINIKeyImage) Then .KeyMove(0, AppStr.AppINIKeyImage)
                        If .KeyExists(AppStr.AppINIKeySectionPrefix) Then .KeyMove(0, AppStr.AppINIKeySectionPrefix)
                        If .KeyExists(AppStr.AppINIKeyLanguage) Then .KeyMove(0, AppStr.AppINIKeyLanguage)
                        If .KeyExists(AppStr.AppINIKeySection) Then .KeyMove(0, AppStr.AppINIKeySection)
                    End With
                    ' Sections of the whole file are sorted as well, so the INI keeps a stable
                    ' order after every import.
                    Me._INI.SectionSort()
                End If

                Me.txtImportFile.Text = .FileName
            End With
        End Using
    End Sub

#Region " Local Methods - Import of IxteRio Definition File "

    ''' <summary>
    ''' Import of IxteRio Definition File
    ''' </summary>
    ''' <param name="ImportPath">filename with path for import</param>
    ''' <returns>True is import sucessful, False if error occurs</returns>
    ''' <remarks></remarks>
    Private Function ImportDefinitionFile(ByVal ImportPath As String) As Boolean
        Dim objTarget As INI.FileBase
        ' The outer Try only releases the reference. The inner Try turns any failure, including
        ' the ApplicationException thrown when no target section is selected, into a message and a
        ' False result.
        Try
            Try
                objTarget = New INI.FileBase(ImportPath)
                Dim lstSections As New List(Of String)
                lstSections.AddRange(CType(objTarget.Sections(VariantType.Array Or VariantType.String), String()))

                ' Walks backwards so that RemoveAt leaves the indices not yet visited unchanged.
                ' Only sections whose section-type key equals the subject value, ignoring case,
                ' remain for the user's choice.
                For inxSection As Integer = lstSections.Count - 1 To 0 Step -1
                    Dim objSource As INI.Section = objTarget.Item(lstSections(inxSection), True)
                    If objSource.KeyExt(AppStr.AppINIKeySection, "").Equals(AppStr.AppINIKeySectionValueSubject, StringComparison.OrdinalIgnoreCase) = False Then
                        lstSections.RemoveAt(inxSection)
                    End If
                    objSource = Nothing
                Next

                Dim strSource As String = RenraRia.Dialog.Listen.ListenAuswahl(Me, lstSections.ToArray, _Resources(ResourceIndex.TitleSelectImportSection), False, Nothing, Nothing)
                ' An empty or missing choice means the user cancelled, and nothing is imported.
                If String.IsNullOrEmpty(strSource) = True Then Return False

                If Me.cmbSectionList.SelectedIndex = -1 Then Throw New ApplicationException(_Resources(ResourceIndex.ExceptionNoTargetSection))
                Dim objDestination As INI.Section = DirectCast(Me.cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem).Section
                Dim objSection As INI.Section = objTarget.Item(strSource, True)

                ' section name is ok, test now the language
                Try
                    ' Languages are compared case-sensitively, and a missing key counts as empty
                    ' on either side; only Yes continues past the warning.
                    If objDestination.KeyExt(AppStr.AppINIKeyLanguage, "").Equals(objSection.KeyExt(AppStr.AppINIKeyLanguage, "")) = False Then
                        Select Case MessageBox.Message.Show(Me,
                                                            _Resources(ResourceIndex.LanguageDifferentBetweenTargetAndImport) & Environment.NewLine & Environment.NewLine &
                                                            _Resources(ResourceIndex.ImportContinue),
                                                            String.Format(_Resources(ResourceIndex.TitleImportLanguageDiff), ImportPath, objSection.Name),
                                                            MessageBox.eIcon.Question,
                                                            MessageBox.eButton.YesNoCancel,
                                                            MessageBox.eButton.None,
                                                            "")
                            Case MessageBox.eButton.Yes

                            Case MessageBox.eButton.No, MessageBox.eButton.Cancel
                                Return False
                        End Select
                    End If

                    ' import now sections and keys
                    Dim vntKeys As INI.Key() = objSection.KeyFind("*", True)
                    ' Merge rule per key: if the key is absent in the target, a clone is added; if
                    ' value and comment are equal, nothing happens; otherwise KeyCompare lets the
                    ' user decide. Abort stops the import and leaves the keys merged so far in
                    ' place.
                    For inxKey As Integer = 0 To vntKeys.GetUpperBound(0)
                        Dim objSourceKey As INI.Key = vntKeys(inxKey)
                        Dim objTargetKey As INI.Key = TryCast(objDestination.Key(objSourceKey.Name), INI.Key)
                        If objTargetKey Is Nothing Then
                            objDestination.KeyAdd(DirectCast(vntKeys(inxKey).Clone, INI.Key))
                        ElseIf objTargetKey.Value.Equals(objSourceKey.Value) = False OrElse
                            objTargetKey.Comment.Equals(objSourceKey.Comment) = False Then
                            Select Case INIForms.KeyCompare(objTargetKey, vntKeys(inxKey), _Resources(ResourceIndex.ApplyCodes), Me, -1, -1, Nothing)
                                Case Windows.Forms.DialogResult.Abort
                                    Return False
                            End Select
                        End If
                        objSourceKey = Nothing
                    Next
                    ' Reached after every key has been handled, whatever the user chose in each
                    ' comparison other than Abort.
                    Return True
                Finally
                    objDestination = Nothing
                    objSection = Nothing
                End Try

            Catch ex As Exception
                MessageBox.Message.Show(Me, _Resources(ResourceIndex.ErrorLoadingImport) & Environment.NewLine & ex.Message,
                                        ImportPath, MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
            End Try
        Finally
            objTarget = Nothing
        End Try
        Return False
    End Function

#End Region

#Region " Local Methods - Import of XML Definition File "

    ''' <summary>
    ''' Import of XML Definition File
    ''' </summary>
    ''' <param name="strImportPath">filename with path for import</param>
    ''' <returns>True is import sucessful, False if error occurs</returns>
    ''' <remarks></remarks>
    Private Function ImportXmlDefinitionFile(ByVal strImportPath As String) As Boolean
        ' XmlResolver is set to Nothing so the document loads without resolving external resources
        ' such as DTDs.
        Dim objXML As New XmlDocument()
        objXML.XmlResolver = Nothing
        Dim strLanguage As String = ""

        Try
            Try
                ' Checked before the file is read, since every imported key goes into the selected
                ' section.
                If Me.cmbSectionList.SelectedIndex = -1 Then
                    Throw New ApplicationException(_Resources(ResourceIndex.ExceptionNoTargetSection))
                End If

                Dim strXML As String = IO.File.ReadAllText(strImportPath)
                objXML.LoadXml(strXML)
                strXML = Nothing

                ' The file must contain at least one element with the IPTC root name; otherwise
                ' the user is told and nothing is imported.
                Dim nodes As XmlNodeList = objXML.GetElementsByTagName(AppStr.AppIPTCNameNODE)

                Select Case nodes.Count
                    Case 0
                        MessageBox.Message.Show(Me,
                                                _Resources(ResourceIndex.XMLFileNoDefFileForSubjectCodes) & Environment.NewLine & _Resources(ResourceIndex.ImportIsFinished),
                                                strImportPath, MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                        Return False
                End Select

                '<SubjectReferenceSystem tag="IPRCode" version="M01" creationdate="20071205" formatversion="1.0">
                Dim msg As New System.Text.StringBuilder
                ' The summary for the confirmation dialog starts with the first root element's
                ' format and version attributes; a missing attribute throws and ends in the error
                ' message.
                With nodes(0)
                    msg.AppendLine(_Resources(ResourceIndex.Format) & Environment.NewLine & .Attributes(AppStr.AppIPTCNameIDATTRIBUTE).Value)
                    msg.AppendLine(_Resources(ResourceIndex.Version) & Environment.NewLine & .Attributes(AppStr.AppIPTCNameVERSIONATTRIBUTE).Value)
                End With

                ' Tag and Date
                '<ItemSet activationdate="20071206" creationdate="20080512">
                '  <Item id="00000001" type="subject">
                '    <Set format="tag">
                '      <PrefixTagName>subj</PrefixTagName>
                '      <IanaLanguageTag>x-default</IanaLanguageTag>
                '    </Set>
                nodes = objXML.GetElementsByTagName(AppStr.AppIPTCNameITEMSETNODE)
                ' Only the first item set feeds the summary. Its set child supplies strLanguage,
                ' which later becomes the section's language.
                If nodes.Count > 0 Then
                    With nodes(0)
                        Dim ctlNode As XmlNode
                        Dim lowercase As String

                        For Each ctlNode In .ChildNodes
                            lowercase = ctlNode.Name
                            Select Case lowercase
                                Case AppStr.AppIPTCNameSETNODE
                                    Try
                                        ' When the type attribute is missing, reading Value on
                                        ' Nothing throws, and the catch falls back to the text of
                                        ' a nested child that has the set name.
                                        strLanguage = ctlNode.Attributes(AppStr.AppIPTCNameTYPEATTRIBUTE).Value
                                        msg.AppendLine(_Resources(ResourceIndex.ProviderPrefix) & Environment.NewLine & strLanguage)
                                    Catch
                                        For Each ctlChild As XmlNode In ctlNode.ChildNodes
                                            Select Case ctlChild.Name.ToLower
                                                Case AppStr.AppIPTCNameSETNODE
                                                    strLanguage = ctlChild.InnerText
                                                    msg.AppendLine(_Resources(ResourceIndex.ProviderPrefix) & Environment.NewLine & strLanguage)
                                            End Select
                                        Next
                                    End Try
                                Case AppStr.AppIPTCNameCREATIONDATEATTRIBUTE
                                    ' The creation date is parsed with Date.Parse under the
                                    ' current culture; an unparsable value throws and ends the
                                    ' import with the error message.
                                    msg.AppendLine(_Resources(ResourceIndex.Created) & Environment.NewLine & Date.Parse(ctlNode.FirstChild.Value).ToString)
                            End Select
                        Next
                    End With
                End If

                '<Copyright copyrightnotice="Copyright © 2008 International Press Telecommunications Council...
                nodes = objXML.GetElementsByTagName(AppStr.AppIPTCNameCOPYRIGHTNODE)
                If nodes.Count > 0 Then
                    With nodes(0)
                        Dim ctlNode As XmlNode
                        Dim lowercase As String

                        For Each ctlNode In .ChildNodes
                            lowercase = ctlNode.Name
                            Select Case lowercase
                                Case AppStr.AppIPTCNameCOPYRIGHTSTATEMENTSNODE
                                    For Each ctlStatement As XmlNode In ctlNode.ChildNodes
                                        lowercase = ctlStatement.Name
                                        Select Case lowercase
                                            Case AppStr.AppIPTCNameSTATEMENTNODE
                                                msg.AppendLine()
                                                msg.AppendLine(_Resources(ResourceIndex.Copyright))
                                                msg.AppendLine(ctlStatement.FirstChild.Value.Replace("...", Environment.NewLine))
                                        End Select
                                    Next
                                Case AppStr.AppIPTCNameCOPYRIGHTNOTICENODE
                                    msg.AppendLine()
                                    msg.AppendLine(ctlNode.FirstChild.Value)
                            End Select
                        Next
                    End With
                End If

                ' Only Yes imports; No and Cancel return False without any change.
                Select Case MessageBox.Message.Show(Me, _Resources(ResourceIndex.AskContinueWithData) & Environment.NewLine & Environment.NewLine & msg.ToString, Application.ProductName,
                                                    MessageBox.eIcon.Question, MessageBox.eButton.YesNoCancel, MessageBox.eButton.None, "")
                    Case MessageBox.eButton.Yes
                        ' check ident.prefix of import is done
                        Dim objSection As INI.Section = DirectCast(cmbSectionList.Items(cmbSectionList.SelectedIndex), SectionListItem).Section
                        ' When the section already has a different language, Yes adopts the
                        ' imported one, No keeps the old one after a warning, and Cancel aborts.
                        ' An empty section language is simply overwritten.
                        If String.IsNullOrEmpty(strLanguage) = False Then
                            Dim strPrefix As String = objSection.KeyExt(AppStr.AppINIKeyLanguage, "")
                            If String.IsNullOrEmpty(strPrefix) = False AndAlso strPrefix.Equals(strLanguage) = False Then
                                Select Case MessageBox.Message.Show(Me, String.Format(_Resources(ResourceIndex.AskChangePrefix), strLanguage, strPrefix),
                                                                    Application.ProductName, MessageBox.eIcon.Exclamation, MessageBox.eButton.YesNoCancel,
                                                                    MessageBox.eButton.None, "")
                                    Case MessageBox.eButton.Yes

                                    Case MessageBox.eButton.No
                                        strLanguage = strPrefix
                                        MessageBox.Message.Show(Me, _Resources(ResourceIndex.InfoImportDataMayBeInvalidWithOldPrefix),
                                                                Application.ProductName, MessageBox.eIcon.Information, MessageBox.eButton.Ok,
                                                                MessageBox.eButton.None, "")

                                    Case Else
                                        Return False
                                End Select
                            End If
                            objSection.Key(AppStr.AppINIKeyLanguage) = strLanguage
                        End If

                        ' When the section has a prefix, each item's set type and description
                        ' language are compared with the prefix's leading characters of the same
                        ' length, and a mismatch sends the item through KeyCompare.
                        Dim prefix As String = objSection.KeyExt(AppStr.AppINIKeySectionPrefix, "")
                        Dim blnCheckPrefix As Boolean = String.IsNullOrEmpty(prefix) = False
                        nodes = objXML.GetElementsByTagName(AppStr.AppIPTCNameITEMNODE)
                        ' Assigning Nothing to an Integer gives 0, so all counters start at zero.
                        Dim inxSuccessed As Integer = Nothing
                        Dim inxInserted As Integer = Nothing
                        Dim inxUpdated As Integer = Nothing
                        Dim inxDeleted As Integer = Nothing
                        Dim inxSkipped As Integer = Nothing
                        Dim inxSelectedLine As Integer = Nothing
                        Dim inxSelectedKey As Integer = -1
                        If nodes.Count > 0 Then
                            Dim blnCheck As Boolean = False
                            ' Each item element becomes one candidate key: the item id gives the
                            ' name, the set text the value, and the description the comment.
                            ' inxSuccessed counts every item and serves as the record number shown
                            ' in KeyCompare.
                            For Each ctlItem As XmlNode In nodes
                                Dim blnUseWithPrefix As Boolean = False
                                blnCheck = False
                                Dim objNew As New INI.Key
                                inxSuccessed += 1

                                For Each ctlNode As XmlNode In ctlItem.ChildNodes
                                    Select Case ctlNode.Name
                                        Case AppStr.AppIPTCNameSETNODE
                                            If blnCheckPrefix = True Then
                                                Dim strNew As String = ctlNode.Attributes(AppStr.AppIPTCNameTYPEATTRIBUTE).Value
                                                If strNew.Equals(prefix.Substring(0, strNew.Length)) = False Then
                                                    blnUseWithPrefix = True
                                                End If
                                            End If
                                            Try
                                                objNew.Value = ctlNode.FirstChild.Value
                                                ' A value ending in either INI separator marks the
                                                ' item for deletion, as do a type attribute on a
                                                ' nested item and a deletion flag.
                                                If objNew.Value.EndsWith(AppStr.AppINIKeyValueSeparator, StringComparison.OrdinalIgnoreCase) OrElse
                                                   objNew.Value.EndsWith(AppStr.AppINISubValueSeparator, StringComparison.OrdinalIgnoreCase) Then
                                                    blnCheck = True
                                                End If
                                            Catch ex As NullReferenceException
                                                objNew.Value = ""
                                            End Try

                                        Case AppStr.AppIPTCNameITEMNODE
                                            ' The key name is the part of the id after the first
                                            ' colon, so an id such as a:123 gives 123.
                                            objNew.Name = ctlNode.Attributes(AppStr.AppIPTCNameIDATTRIBUTE).Value.Split(":"c)(1)
                                            If ctlNode.Attributes(AppStr.AppIPTCNameTYPEATTRIBUTE) IsNot Nothing Then
                                                blnCheck = True
                                            End If

                                        Case AppStr.AppIPTCNameDESCRIPTIONNODE
                                            If blnCheckPrefix = True Then
                                                Dim strNew As String = ctlNode.Attributes(AppStr.AppIPTCNameXMLLANGATTRIBUTE).Value
                                                If strNew.Equals(prefix.Substring(0, strNew.Length)) = False Then
                                                    blnUseWithPrefix = True
                                                End If
                                            End If
                                            Try
                                                ' Apostrophe and slash characters in the description
                                                ' are replaced before it is used as the comment, and
                                                ' a comment equal to AppIPTCMeaningLessComment is
                                                ' dropped.
                                                objNew.Comment = ctlNode.FirstChild.Value.Replace(AppStr.AppIPTCNameBADAPOSTROPHENODE, AppStr.AppIPTCNameAPOSTROPHENODE).Replace(AppStr.AppIPTCNameSLASHNODE, AppStr.AppIPTCNameBACKSLASHNODE)
                                                If objNew.Comment.Equals(AppStr.AppIPTCMeaningLessComment) Then
                                                    objNew.Comment = ""
                                                End If
                                            Catch ex As NullReferenceException
                                                objNew.Comment = ""
                                            End Try

                                        Case AppStr.AppIPTCNameDELETIONNODE
                                            Try
                                                ' The deletion text is lowercased and searched for
                                                ' the true and zero markers.
                                                Dim strDeletion As String = ctlNode.FirstChild.Value.ToLower
                                                If strDeletion.Contains(AppStr.AppIPTCNameTRUENODE) OrElse
                                                   strDeletion.Contains(AppStr.AppIPTCNameZERONODE) Then
                                                    blnCheck = True
                                                End If
                                            Catch ex As NullReferenceException
                                            End Try

                                    End Select
                                Next

                                ' An item marked for deletion only removes an existing key of that
                                ' name and is not added. The deletion is counted only when such a
                                ' key was actually there.
                                If blnCheck AndAlso
                                   String.IsNullOrEmpty(objNew.Name) = False Then
                                    If objSection.KeyExists(objNew.Name) Then
                                        objSection.KeyDelete(objNew.Name)
                                        inxDeleted += 1
                                    End If
                                    Continue For
                                End If

                                ' A new name is added as a clone of the candidate and counted as
                                ' inserted; an existing key whose value or comment differs forces
                                ' the comparison.
                                Dim objKey As INI.Key = TryCast(objSection.Key(objNew.Name), INI.Key)
                                If objKey Is Nothing Then
                                    objKey = DirectCast(objNew.Clone, INI.Key)
                                    objSection.KeyAdd(objKey)
                                    inxInserted += 1

                                Else
                                    If objKey.Value.Equals(objNew.Value) = False OrElse
                                       objKey.Comment.Equals(objNew.Comment) = False Then
                                        blnUseWithPrefix = True
                                    End If
                                End If

                                ' KeyCompare results: OK counts as updated, Cancel as skipped, and
                                ' Abort stops the whole import with False while keeping the keys
                                ' already written.
                                If blnUseWithPrefix = True Then
                                    Select Case INIForms.KeyCompare(objKey, objNew, String.Format(_Resources(ResourceIndex.ImportCodeRecord), inxSuccessed),
                                                                    Me, inxSelectedLine, inxSelectedKey, "")
                                        Case Windows.Forms.DialogResult.OK
                                            inxUpdated += 1

                                        Case Windows.Forms.DialogResult.Cancel
                                            inxSkipped += 1
                                        Case Windows.Forms.DialogResult.Abort
                                            Return False
                                    End Select
                                End If
                            Next
                        End If

                        ' Format arguments: 0 is a line break, 1 a tab, 2 the item count, 3
                        ' inserted, 4 updated, 5 skipped and 6 deleted.
                        MessageBox.Message.Show(Me,
                                           String.Format(_Resources(ResourceIndex.ImportSuccessed), Environment.NewLine, Microsoft.VisualBasic.ControlChars.Tab, nodes.Count, inxInserted,
                                                         inxUpdated, inxSkipped, inxDeleted),
                                           Application.ProductName, MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                        Return True

                    Case MessageBox.eButton.Cancel, MessageBox.eButton.No
                        Return False
                End Select

            Catch ex As Exception
                MessageBox.Message.Show(Me, _Resources(ResourceIndex.ErrorLoadingImport) & Environment.NewLine & Environment.NewLine & ex.Message,
                                        strImportPath, MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
            End Try
        Finally
            objXML = Nothing
        End Try

        Return False
    End Function

#End Region

    ''' <summary>
    ''' Context-menu edit and delete share their code with the F2 and Delete keys of the tree.
    ''' </summary>
    Private Sub mnuWorkItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuWorkItem.Click
        SelectedItemEdit()
    End Sub

    Private Sub mnsTreeData_DeleteItem(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDelItem.Click
        SelectedItemRemove()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from the section's keys, grouped by the digits in the key names. Only keys
    ''' of at least eight characters whose first two characters parse as a number are shown, and
    ''' that number picks the top-level node. Example: 01002003 goes to group 1 and, unless it ends
    ''' with the main or subline suffix, under the subline numbered by characters 2 to 4, here 2.
    ''' </summary>
    Private Sub CreateTreeView(ctlSection As INI.Section)
        Try
            _ClickedNode = Nothing

            treeData.SuspendLayout()
            treeData.BeginUpdate()
            treeData.Nodes.Clear()
            treeData.Tag = Nothing
            ' With no section or a non-subject one the tree stays empty and Tag stays Nothing,
            ' which makes deletions report failure.
            If ctlSection Is Nothing Then Return
            If ctlSection.KeyExt(AppStr.AppINIKeySection, "").Equals(AppStr.AppINIKeySectionValueSubject, StringComparison.OrdinalIgnoreCase) = False Then Return
            treeData.Tag = ctlSection

            '<setz:ItemSet activationdate="20071206" creationdate="20080512">
            '<setz:Item id="00000001" type="subject">
            '</setz:item>
            '</setz:itemset>

            Dim prefix As String = ctlSection.KeyExt(AppStr.AppINIKeySectionPrefix, ctlSection.Name) & AppStr.AppINIKeyValueSeparator
            ' If only one character results, the stored prefix was empty and just the separator
            ' remains, so the section name is used instead.
            If prefix.Length = 1 Then prefix = ctlSection.Name & AppStr.AppINIKeyValueSeparator
            Dim nodeRoot As New TreeNode(ctlSection.Name & AppStr.AppIPTCNavigationTextSubject & prefix.TrimEnd(":"c))
            nodeRoot.ToolTipText = _Resources(ResourceIndex.Language) & ctlSection.KeyExt(AppStr.AppINIKeyLanguage, _Resources(ResourceIndex.Indeterminate))

            Dim vntIPTC As INI.Key() = ctlSection.Keys
            Dim lstIPTC As New List(Of KeyTreeNode)
            lstIPTC.Capacity = 17
            For Each keyData As INI.Key In vntIPTC
                If keyData.IsEmpty Then Continue For    ' key is empty
                If keyData.Name.Length < 8 Then Continue For
                Dim iR As Integer
                If Integer.TryParse(keyData.Name.Substring(0, 2), iR) = False Then Continue For

                ' Pads the group list up to index iR with placeholder nodes, so a key in group 5
                ' also creates groups 0 to 4 if they are missing. Placeholders carry an
                ' unknown-section tooltip and the key that caused them.
                Do While iR >= lstIPTC.Count
                    Dim tvNode As New KeyTreeNode
                    tvNode.Text = lstIPTC.Count.ToString(AppStr.AppIPTCNavigationFormatLine1) & AppStr.AppIPTCNavigationTextMainLine1
                    tvNode.Name = prefix & tvNode.Text
                    tvNode.ToolTipText = _Resources(ResourceIndex.UnKnownSection)
                    tvNode.INIKey = keyData
                    tvNode.ContextMenuStrip = mnsTreeData
                    lstIPTC.Add(tvNode)
                Loop

                ' Select Case True takes the first suffix that matches. A main entry replaces its
                ' group placeholder's text and key, a subline entry is added under its group
                ' tagged with its subline number, and any other entry goes under the subline with
                ' the same number.
                Select Case True
                    Case keyData.Name.EndsWith(AppStr.AppIPTCNavigationTextIPTC)
                        ' main
                        With lstIPTC.Item(iR)
                            .Name = prefix & keyData.Name
                            .Text = keyData.Name & AppStr.AppINITreeViewTextConcatIPTCTopDelim & keyData.Value
                            .ToolTipText = keyData.Comment
                            .INIKey = keyData
                            .ContextMenuStrip = mnsTreeData
                        End With

                    Case keyData.Name.EndsWith(AppStr.AppIPTCNavigationTextLine2)
                        ' Untereintrag der Subline
                        With lstIPTC.Item(iR)
                            Dim tvSublineNode As New KeyTreeNode
                            tvSublineNode.Name = prefix & keyData.Name
                            tvSublineNode.Text = keyData.Name & AppStr.AppINITreeViewTextConcatIPTCTopDelim & keyData.Value
                            tvSublineNode.INIKey = keyData
                            tvSublineNode.ContextMenuStrip = mnsTreeData
                            tvSublineNode.ToolTipText = keyData.Comment
                            Dim [iS] As Integer
                            ' Tag holds the subline number, or -1 when characters 2 to 4 are not
                            ' numeric; Case Else finds the parent node by this tag.
                            If Integer.TryParse(keyData.Name.Substring(2, 3), [iS]) = True Then
                                tvSublineNode.Tag = [iS]
                            Else : tvSublineNode.Tag = -1
                            End If

                            lstIPTC.Item(iR).Nodes.Add(tvSublineNode)
                        End With

                    Case Else
                        Dim tvSublineNode As TreeNode = Nothing
                        Dim [iS] As Integer
                        ' An entry whose subline part is not numeric is not shown at all.
                        If Integer.TryParse(keyData.Name.Substring(2, 3), [iS]) = True Then
                            With lstIPTC.Item(iR)
                                For Each tvNode As TreeNode In .Nodes
                                    If CInt(tvNode.Tag) <> [iS] Then Continue For
                                    tvSublineNode = tvNode
                                    Exit For
                                Next

                                ' When no subline entry exists yet, a General node with that
                                ' number is created so the item has a parent. Its INIKey stays
                                ' Nothing, so deleting it removes only nodes and the keys of its
                                ' children.
                                If tvSublineNode Is Nothing Then
                                    tvSublineNode = New KeyTreeNode
                                    With tvSublineNode
                                        .Name = prefix & iR.ToString(AppStr.AppIPTCNavigationFormatLine1) & [iS].ToString(AppStr.AppIPTCNavigationFormatLine2) & AppStr.AppIPTCNavigationFormatLine2
                                        .Text = _Resources(ResourceIndex.General)
                                        .Tag = [iS]
                                        .ContextMenuStrip = mnsTreeData
                                    End With
                                    .Nodes.Add(tvSublineNode)
                                End If

                                Dim tvItemNode As New KeyTreeNode
                                With tvItemNode
                                    .Name = prefix & keyData.Name
                                    .Text = keyData.Name & AppStr.AppINITreeViewTextConcatIPTCTopDelim & keyData.Value
                                    .INIKey = keyData
                                    .ContextMenuStrip = mnsTreeData
                                    .ToolTipText = keyData.Comment
                                End With
                                tvSublineNode.Nodes.Add(tvItemNode)
                            End With
                        End If
                End Select
            Next

            ' Groups are attached in one AddRange and then sorted ascending by text; Finally ends
            ' the update even on the early returns above.
            nodeRoot.Nodes.AddRange(lstIPTC.ToArray)
            Routinen.TreeView.Basic.SortByText(nodeRoot, True, RenraRia.Enums.SortDirection.Asc)
            nodeRoot.Expand()
            treeData.Nodes.Add(nodeRoot)
        Finally
            treeData.EndUpdate()
            treeData.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the node the user last pointed at, or else the selected one, after confirmation.
    ''' Nodes that are not KeyTreeNode, such as the root, are ignored. A node with children gets the
    ''' stronger question because all of its children go too.
    ''' </summary>
    Private Sub SelectedItemRemove()
        Dim ctlNode As KeyTreeNode = TryCast(_ClickedNode, KeyTreeNode)
        If ctlNode Is Nothing Then ctlNode = TryCast(treeData.SelectedNode, KeyTreeNode)
        If ctlNode Is Nothing Then Return
        Dim strMessage As String = _Resources(ResourceIndex.AskDeleteEntry)
        If ctlNode.Nodes.Count > 0 Then strMessage = _Resources(ResourceIndex.AskDeleteEntryAndAllSubEntries)
        Dim dlgResult As MessageBox.eButton = MessageBox.Message.Show(Me, strMessage, _Resources(ResourceIndex.DeleteEntry) & ctlNode.Text, MessageBox.eIcon.Question,
                                                                      MessageBox.eButton.YesNoCancel, MessageBox.eButton.None, "")
        Select Case dlgResult
            Case MessageBox.eButton.Yes
                Try
                    treeData.SuspendLayout()
                    treeData.BeginUpdate()
                    If deleteTreeNodeInKeyDelete(ctlNode) = False Then
                        MessageBox.Message.Show(Me, _Resources(ResourceIndex.EntryNotDeleted), Application.ProductName, MessageBox.eIcon.Information,
                                                MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                    End If
                Finally
                    treeData.EndUpdate()
                    treeData.ResumeLayout()
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Works depth-first: children are removed from the last index down, so removing one does not
    ''' shift those still to visit. Each KeyTreeNode with a key deletes that key from the section
    ''' kept in treeData.Tag, then the node itself is removed. Returns False when the tree has no
    ''' section, and also for a node that is not a KeyTreeNode once its children are handled.
    ''' </summary>
    Private Function deleteTreeNodeInKeyDelete(tnDelete As TreeNode) As Boolean
        If treeData.Tag Is Nothing Then Return False

        If tnDelete.Nodes.Count > 0 Then
            For n As Integer = tnDelete.Nodes.Count - 1 To 0 Step -1
                deleteTreeNodeInKeyDelete(tnDelete.Nodes.Item(n))
            Next
        End If

        Dim ctlNode As KeyTreeNode = TryCast(tnDelete, KeyTreeNode)
        If ctlNode Is Nothing Then Return False
        Dim objMainKey As INI.Key = ctlNode.INIKey

        If objMainKey IsNot Nothing Then
            CType(treeData.Tag, INI.Section).KeyDelete(objMainKey)
        End If

        tnDelete.Remove()
        Return True
    End Function

    ''' <summary>
    ''' Opens KeyCompare with the same key on both sides. After OK the node shows the key's current
    ''' name, value and comment and turns red to mark it as edited.
    ''' </summary>
    Private Sub SelectedItemEdit()
        ' Edit Key
        Dim ctlNode As KeyTreeNode = TryCast(_ClickedNode, KeyTreeNode)
        If ctlNode Is Nothing Then ctlNode = TryCast(treeData.SelectedNode, KeyTreeNode)
        If ctlNode Is Nothing Then Return
        Dim keyCheck As INI.Key = ctlNode.INIKey
        Select Case INIForms.KeyCompare(keyCheck, keyCheck, _Resources(ResourceIndex.ApplyCodes), Me, -1, -1, Nothing)
            Case DialogResult.OK
                Try
                    treeData.SuspendLayout()
                    treeData.BeginUpdate()
                    ctlNode.Text = keyCheck.Name & AppStr.AppINITreeViewTextConcatIPTCTopDelim & keyCheck.Value
                    ctlNode.ToolTipText = keyCheck.Comment
                    ctlNode.ForeColor = Color.Red
                Finally
                    treeData.EndUpdate()
                    treeData.ResumeLayout()
                End Try
        End Select
    End Sub

    Private Sub treeData_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treeData.AfterSelect
        _ClickedNode = DirectCast(sender, TreeView).SelectedNode
    End Sub

    ''' <summary>
    ''' Cleared first; if the change is cancelled, AfterSelect does not run, and the edit and delete
    ''' commands fall back to SelectedNode.
    ''' </summary>
    Private Sub treeData_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles treeData.BeforeSelect
        _ClickedNode = Nothing
    End Sub

    Private Sub treeData_Enter(sender As Object, e As EventArgs) Handles treeData.Enter
        _ClickedNode = DirectCast(sender, TreeView).SelectedNode
    End Sub

    ''' <summary>
    ''' Delete and F2 run the same commands as the context menu.
    ''' </summary>
    Private Sub treeData_KeyDown(sender As Object, e As KeyEventArgs) Handles treeData.KeyDown
        Select Case e.KeyData
            Case Keys.Delete
                SelectedItemRemove()
            Case Keys.F2
                SelectedItemEdit()
        End Select
    End Sub

    ''' <summary>
    ''' A right-click does not select a node by default, so this field lets the context-menu
    ''' commands act on the node under the pointer. Clicking empty space sets it to Nothing, and the
    ''' commands then fall back to SelectedNode.
    ''' </summary>
    Private Sub treeData_MouseDown(sender As Object, e As MouseEventArgs) Handles treeData.MouseDown
        ' selects the node under the mouse pointer.
        _ClickedNode = DirectCast(sender, TreeView).GetNodeAt(e.Location)
    End Sub

    ''' <summary>
    ''' The dialog writes no file itself; the INI object already holds every change, and the caller
    ''' decides by DialogResult what to keep.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Positions in _Resources and in both GetLocalResources tables. The names are also the key
    ''' names of localization sections, so adding, renaming or reordering members needs matching
    ''' changes in both tables.
    ''' </summary>
    Public Enum ResourceIndex
        SectionNameEmpty
        SectionNameInvalidLiterals
        SectionNameAlreadyExists
        SectionRemove
        Images
        AllFiles
        TitleLoadImageForSection
        XMLDefinition
        IxteRioDefinitionFile
        TitleDefImport
        TitleSelectImportSection
        ExceptionNoTargetSection
        LanguageDifferentBetweenTargetAndImport
        ImportContinue
        TitleImportLanguageDiff
        ApplyCodes
        ErrorLoadingImport
        XMLFileNoDefFileForSubjectCodes
        ImportIsFinished
        Format
        Version
        ProviderPrefix
        Created
        Copyright
        AskContinueWithData
        AskChangePrefix
        InfoImportDataMayBeInvalidWithOldPrefix
        ImportCodeRecord
        ImportSuccessed
        ImportFailed
        Language
        Indeterminate
        UnKnownSection
        General
        AskDeleteEntry
        AskDeleteEntryAndAllSubEntries
        DeleteEntry
        EntryNotDeleted
    End Enum


#End Region

End Class
