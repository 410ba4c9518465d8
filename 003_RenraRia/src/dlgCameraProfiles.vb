' Edits camera profiles, each a named set of make, model and up to two pattern/value match rules,
' kept as sections of an Index.ini file in the Camera folder under the data path. The constructor
' opens or creates that file, OnLoad fills the grid from its sections, and each focus change in
' the thumbnail view loads the picture, fills the editor from its metadata and selects the first
' grid row that matches it. btnProfileEdit adds or updates grid rows and sets _Dirty, and OK then
' rewrites the whole file from the grid, while Cancel leaves it untouched. ReplaceTagVars expands
' $name$ variables from the picture's Exif data, and the shared localization members supply the
' two message texts in German or English.
Imports RenraRia.Picture
Imports RenraRia.MessageBox
Imports RenraRia.Localization
Imports RenraRia.Types

Public Class dlgCameraProfiles
	Implements ILocalizationResource

	''' <summary>
	''' Indexes into _Resources. The order of the members must match the order of the strings in
	''' each array that GetLocalResources returns, and the member names are the keys used when texts
	''' are loaded from or stored into a localization section.
	''' </summary>
	Public Enum ResourceIndex

		''' <summary>
		''' Index 0, shown when a new profile is added with an empty name box.
		''' </summary>
		MsgBoxProfileNameMustAssigned

		''' <summary>
		''' Index 1, shown when a new profile's name equals the name in column 0 of an existing row.
		''' </summary>
		MsgBoxProfileNameAlreadyExists

	End Enum

	''' <summary>
	''' Section name under which this dialog's texts are looked up. It must be declared above
	''' _Resources, because shared field initializers run in order and GetLocalResources reads this
	''' value while _Resources is being initialized.
	''' </summary>
	Private Shared _ResourceClassName As String = "Camera.Profiles"

	''' <summary>
	''' Filled once when the class is first used. SetCultureData and SetCurrentCultureName replace
	''' it later, and btnProfileEdit_Click reads it by ResourceIndex.
	''' </summary>
	Private Shared _Resources() As String = GetLocalResources()

	''' <summary>
	''' Source of the NoFocus and FileFocused events that drive the preview. WithEvents wires the
	''' handlers declared below whenever the field is assigned.
	''' </summary>
	Private WithEvents _FileView As Thumbnail.View

	''' <summary>
	''' Picture currently previewed. btnID1/btnID2 need it to open the variable dialog, and the JPEG
	''' helpers read its source class.
	''' </summary>
	Private WithEvents _Picture As Picture = Nothing
	''' <summary>
	''' Exif object taken from _Picture and handed to ReplaceTagVars when patterns are evaluated.
	''' </summary>
	Private _Tiff As Tiff = Nothing

	''' <summary>
	''' Built from the definition file and used by ReplaceTagVars for the dotted
	''' makr/tagt/tage/tagi/tagg lookups. Those lookups are skipped when it is Nothing.
	''' </summary>
	Private _ExifTranslate As ExifTranslateTags

   ''' <summary>
   ''' Open profile index. Each section after index 0 is one profile, with the keys Make, Model,
   ''' Specific1, Specific-Value1, Specific2 and Specific-Value2.
   ''' </summary>
   Private _CameraINI As INI.FileBase

	''' <summary>
	''' Set by every add or update in btnProfileEdit_Click. Only when it is True does OK rewrite the
	''' index file.
	''' </summary>
	Private _Dirty As Boolean = False

	''' <summary>
	''' Needs the thumbnail view whose focused file is previewed. The index file is opened here, so
	''' OnLoad can read its sections right away.
	''' </summary>
	Public Sub New(ByVal fileView As Thumbnail.View)

      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

		HelpProvider.HelpNamespace = AppFunctions.HelpProvider

		_FileView = fileView

		Dim magicFile As INI.File = AppFunctions.DefinitionFile()

		_ExifTranslate = New ExifTranslateTags(magicFile)

		' The path is DataPath + separator + "Camera" + separator + "Index.ini". The directory is
		' created before the file, because a missing folder would make Create fail.
		Dim CameraIndexFile As String = AppFunctions.DataPath & IO.Path.DirectorySeparatorChar & "Camera" & IO.Path.DirectorySeparatorChar & "Index.ini"

		If Not IO.File.Exists(CameraIndexFile) Then

         IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(CameraIndexFile))
         _CameraINI = New INI.FileBase

			If Not _CameraINI.Create(CameraIndexFile) Then

				_CameraINI = Nothing

			End If

		End If

      ' Whether or not the file was just created, the index is loaded again from the path here.
      ' This replaces the object that was used only for creation.
      _CameraINI = New INI.FileBase(CameraIndexFile)

	End Sub

	''' <summary>
	''' Language source read by the shared GetLocalResources and by SetCurrentCultureName. When it
	''' is Nothing, only the built-in texts are used.
	''' </summary>
	Private Shared WithEvents _LocalizationBase As LanguageResourceBase

	''' <summary>
	''' Built-in texts keyed by the first two letters of the culture name. "de-AT" gives the German
	''' array and tagCultureName "de". Any other name, including Nothing, which Left turns into "",
	''' gives English and "". Callers that pass CStr(Nothing) hand over a temporary, so the culture
	''' name they get back is thrown away.
	''' </summary>
	Public Shared Function GetLocalResources(ByVal cultureName As String, ByRef tagCultureName As String) As String()

		Select Case Microsoft.VisualBasic.Strings.Left(cultureName, 2)

			Case "de"

				tagCultureName = "de"

				Return {"Bitte geben Sie die Übereinstimmungsdefinitionen ein.",
						  "Die angegebene Bezeichnung eines Profils ist bereits vorhanden."}

			Case Else

				tagCultureName = ""

				Return {"Please type the match definitions.",
						  "The specified name of a profile already exists."}

		End Select

	End Function

	''' <summary>
	''' Returns the ResourceIndex names in declaration order. These are the keys expected in a
	''' localization section.
	''' </summary>
	Public Shared Function ResourceNames() As String()

		Return [Enum].GetNames(GetType(ResourceIndex))

	End Function

	''' <summary>
	''' Runs once, from the _Resources initializer. It prefers the section for the application's
	''' culture and this class's name. If that section is missing, or there is no language source,
	''' it falls back to the built-in array and stores "de" or "" in _CurrentCultureName through the
	''' ByRef argument.
	''' </summary>
	Private Shared Function GetLocalResources() As String()

		_LocalizationBase = LocalizationBase.LanguageResource

		Dim cultureName As String = My.Application.Culture.Name

		If _LocalizationBase IsNot Nothing Then

			Dim primarySection As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)

			If primarySection IsNot Nothing Then

				_CurrentCultureName = cultureName

				' The built-in array for the same culture is passed as the defaults, so any name
				' missing from the section keeps its built-in text.
				Return LanguageResourceBase.LoadLocalizationFromSection(primarySection, [Enum].GetNames(GetType(ResourceIndex)), dlgCameraProfiles.GetLocalResources(cultureName, CStr(Nothing)))

			End If

		End If

		Return dlgCameraProfiles.GetLocalResources(cultureName, _CurrentCultureName)

	End Function

	Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName

		Return _ResourceClassName

	End Function

	Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames

		Return {"de", ""}

	End Function

	Private Shared _CurrentCultureName As String

	Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName

		' A culture name chosen by a load or a Set call wins. Before that, the application culture
		' decides: a name starting with "de" maps to "de", and any other maps to "".
		If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName

		Return If(My.Application.Culture.Name.StartsWith("de"), "de", "")

	End Function

	''' <summary>
	''' Always reports success. It returns a copy of the live texts, so a caller that edits the
	''' returned array does not change _Resources. When _Resources has not been set, it falls back
	''' to the built-in texts for the current culture.
	''' </summary>
	Private Function GetCultureData(ByVal cultureName As String, ByRef resourceNames() As String, ByRef resourceValues() As String) As Boolean Implements ILocalizationResource.GetCultureData

		resourceNames = [Enum].GetNames(GetType(ResourceIndex))

		If _Resources Is Nothing Then

			resourceValues = GetLocalResources(GetCurrentCultureName, CStr(Nothing))

		Else

			resourceValues = DirectCast(_Resources.Clone, String())

		End If

		Return True

	End Function

	''' <summary>
	''' Starts from the built-in texts for cultureName and overlays each value whose name parses as
	''' a ResourceIndex. Names that do not parse are skipped. resourceValues must have at least as
	''' many entries as resourceNames, because both are read with the same index.
	''' </summary>
	Private Function SetCultureData(ByVal cultureName As String, ByVal resourceNames() As String, ByVal resourceValues() As String) As Boolean Implements ILocalizationResource.SetCultureData

		Dim r() As String = [Enum].GetNames(GetType(ResourceIndex))
		Dim n As Integer
		Dim id As ResourceIndex
		Dim v() As String = GetLocalResources(cultureName, Nothing)

		For n = 0 To resourceNames.GetUpperBound(0)

			' Enum.TryParse also accepts a number written as text, so the name "1" writes index 1
			' just as "MsgBoxProfileNameAlreadyExists" does.
			If [Enum].TryParse(resourceNames(n), id) Then v(CInt(id)) = resourceValues(n)

		Next n

		' The new texts and culture take effect at once for every instance, because both fields
		' are Shared.
		_CurrentCultureName = cultureName
		_Resources = v

		Return True

	End Function

	''' <summary>
	''' Loads texts for a culture from the language source when its section exists. Otherwise it
	''' falls back to the built-in texts, and the ByRef argument sets _CurrentCultureName to "de" or
	''' "".
	''' </summary>
	Private Sub SetCurrentCultureName(ByVal cultureName As String) Implements ILocalizationResource.SetCurrentCultureName

		If _LocalizationBase IsNot Nothing Then

			Dim primarySection As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, Me.GetResourceClassName)

			If primarySection IsNot Nothing Then

				' Passing Nothing as the culture gives the English built-in array as defaults for
				' names missing from the section.
				_Resources = LanguageResourceBase.LoadLocalizationFromSection(primarySection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Nothing, CStr(Nothing)))

				If _Resources IsNot Nothing Then

					_CurrentCultureName = cultureName

					Exit Sub

				End If

			End If

		End If

		_Resources = GetLocalResources(cultureName, _CurrentCultureName)

	End Sub

	''' <summary>
	''' The base handler runs first. Clearing the WithEvents field then detaches the focus handlers,
	''' so the closed dialog no longer reacts to the thumbnail view.
	''' </summary>
	Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)

		MyBase.OnFormClosing(e)

		_FileView = Nothing

	End Sub

	''' <summary>
	''' Saves only when something changed. In every case the dialog then closes with OK.
	''' </summary>
	Private Sub OK_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

		If _Dirty Then

         Dim caption As INI.Section
         ' tmpFile2 is the backup path made by ChangeExtension from the index path. The old index
         ' is moved there while the new one is written.
         Dim tmpFile As String = _CameraINI.FileName, tmpFile2 As String = IO.Path.ChangeExtension(tmpFile, "*.albsmh~")

         Try

            ' The open index object is dropped before its file is moved away.
            _CameraINI = Nothing

            IO.File.Move(tmpFile, tmpFile2)

            ' Polls every 100 ms, letting the UI process messages, until the moved file shows up
            ' at the backup path.
            Do While True

               Application.DoEvents()
               Threading.Thread.Sleep(100)

               If IO.File.Exists(tmpFile2) Then Exit Do

            Loop

            ' A fresh, empty file is created at the original path and then opened for writing.
            ' From here on, the grid is the only source of profile data.
            _CameraINI = New INI.FileBase

            _CameraINI.Create(tmpFile)

            _CameraINI = Nothing
            _CameraINI = New INI.FileBase(tmpFile)

            ' One section per grid row, named by column 0. Columns 1 to 6 map in order to Make,
            ' Model, Specific1, Specific-Value1, Specific2 and Specific-Value2, the same layout
            ' OnLoad reads back.
            For n As Integer = 0 To dgvProfiles.RowCount - 1

               With dgvProfiles.Rows(n)

                  With .Cells(0)

                     _CameraINI.SectionAdd(CStr(.Value), True)

                     caption = _CameraINI.Item(CStr(.Value), True)

                  End With

                  caption.Key("Make") = .Cells(1).Value
                  caption.Key("Model") = .Cells(2).Value
                  caption.Key("Specific1") = .Cells(3).Value
                  caption.Key("Specific-Value1") = .Cells(4).Value
                  caption.Key("Specific2") = .Cells(5).Value
                  caption.Key("Specific-Value2") = .Cells(6).Value

               End With

            Next

         Catch ex As Exception

            ' On any failure, the partly written file is deleted (errors ignored) and the backup
            ' is moved back to the original path.
            Try

               IO.File.Delete(tmpFile)

            Catch exinner As Exception

            End Try

            IO.File.Move(tmpFile2, tmpFile)

         Finally

            ' The object open at this point is saved, and the backup is deleted. Errors in either
            ' step are ignored.
            Try

               _CameraINI.Save(False)

               IO.File.Delete(IO.Path.ChangeExtension(tmpFile, "*.albsmh~"))

            Catch exinner As Exception

            End Try

         End Try

		End If

      Me.DialogResult = Windows.Forms.DialogResult.OK

      Me.Close()

   End Sub

   ''' <summary>
   ''' Nothing is written here. Grid changes made since the dialog opened exist only in memory and
   ''' are lost.
   ''' </summary>
   Private Sub Cancel_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

      Me.DialogResult = Windows.Forms.DialogResult.Cancel
      Me.Close()

	End Sub

	''' <summary>
	''' Runs when the view has no focused file. It empties the preview fields and releases the
	''' picture. _Tiff is cleared first because it was taken from _Picture.
	''' </summary>
	Private Sub _FileView_NoFocus() Handles _FileView.NoFocus

      txtFile.Clear()
      txtMake.Clear()
      txtModel.Clear()

      txtID1Value.Clear()
      txtID2Value.Clear()

		imgThumbnail.Image = Nothing

		If _Picture IsNot Nothing Then

			_Tiff = Nothing

			_Picture.Dispose()

			_Picture = Nothing

		End If

	End Sub

	''' <summary>
	''' Previews the focused file and looks for a profile matching it. A Nothing argument clears the
	''' preview through _FileView_NoFocus instead.
	''' </summary>
	Private Sub _FileView_FileFocused(ByVal pictureInfo As Thumbnail.PictureInfo) Handles _FileView.FileFocused

		If pictureInfo IsNot Nothing Then

			_Picture = New Picture(pictureInfo.FileInfo, False, False)

			_Tiff = _Picture.ExifObject

			' Passes the picture's Exif data to the translator, which ReplaceTagVars uses for its
			' dotted lookups.
			If _ExifTranslate IsNot Nothing Then _ExifTranslate.MakeSet(_Tiff)

			' The name box is cleared and the button shows the Add image, so the editor starts in
			' new-profile mode until a matching row is selected.
			txtProfile.Clear()

         txtFile.Data = pictureInfo.FileInfo.FullName

         ' Character code 1 in the stored make and model is shown as "±". The matching loop below
         ' compares grid cells against these displayed texts.
         txtMake.Data = pictureInfo.DBThumb.ExifMake.Replace(Chr(1), "±")
         txtModel.Data = pictureInfo.DBThumb.ExifModel.Replace(Chr(1), "±")

         ' The current ID patterns are evaluated against the newly focused picture, so the value
         ' boxes show what this file would give. Empty patterns leave their value box as it was.
         If Not String.IsNullOrEmpty(txtID1.Text) Then txtID1Value.Data = ReplaceTagVars(txtID1.Text, _Tiff, Nothing, pictureInfo.FileInfo.FullName)
         If Not String.IsNullOrEmpty(txtID2.Text) Then txtID2Value.Data = ReplaceTagVars(txtID2.Text, _Tiff, Nothing, pictureInfo.FileInfo.FullName)

         ToolTip.SetToolTip(txtID1, txtID1.Text)
         ToolTip.SetToolTip(txtID1Value, txtID1Value.Text)
         ToolTip.SetToolTip(txtID2, txtID2.Text)
         ToolTip.SetToolTip(txtID2Value, txtID2Value.Text)

			imgThumbnail.Image = pictureInfo.DBThumb.Image

			btnProfileEdit.Image = My.Resources.Add

         ' SelRow holds the row that was current before the search, so it can be repainted after
         ' the selection changes.
         Dim row As DataGridViewRow, sel As Boolean, SelRow As Integer = dgvProfiles.CurrentCellAddress.Y, profile As String

         For n As Integer = 0 To dgvProfiles.RowCount - 1

            row = dgvProfiles.Rows(n)

            ' A row matches when its make equals the shown make, its model is non-empty and equals
            ' the shown model, and at least one of its two ID checks passes. An ID check passes
            ' when its pattern is empty or when the pattern, evaluated on this picture, gives the
            ' stored value. A row with an empty model never matches.
            If CStr(row.Cells(1).Value) = txtMake.Text Then

               profile = CStr(row.Cells(2).Value)

               If Not String.IsNullOrEmpty(profile) AndAlso profile = txtModel.Text Then

                  profile = CStr(row.Cells(3).Value)

                  ' Example: a row with make "A", model "B" and an empty Specific1 matches any
                  ' picture showing make "A" and model "B", whatever its Specific2 holds.
                  If String.IsNullOrEmpty(profile) OrElse CStr(row.Cells(4).Value) = ReplaceTagVars(profile, _Tiff, Nothing, pictureInfo.FileInfo.FullName) Then sel = True

                  profile = CStr(row.Cells(5).Value)

                  If String.IsNullOrEmpty(profile) OrElse CStr(row.Cells(6).Value) = ReplaceTagVars(profile, _Tiff, Nothing, pictureInfo.FileInfo.FullName) Then sel = True

                  If sel Then

                     btnProfileEdit.Image = My.Resources.write

                     ' Setting CurrentCell raises RowEnter, which fills the editor from this row
                     ' and switches the button to the write image. The search stops at the first
                     ' matching row.
                     dgvProfiles.CurrentCell = dgvProfiles.Rows(n).Cells(0)

                     If SelRow > -1 Then dgvProfiles.InvalidateRow(SelRow)

                     Exit For

                  End If

               End If

            End If

            row = Nothing

         Next

         ' With no match, the selection is cleared, so a later click on the edit button adds a new
         ' profile instead of overwriting one.
         If Not sel Then

            dgvProfiles.CurrentCell = Nothing

            If SelRow > -1 Then dgvProfiles.InvalidateRow(SelRow)

         End If

      Else

         _FileView_NoFocus()

      End If

   End Sub

	''' <summary>
	''' Fills the grid after the base load, loads the first row into the editor, then previews
	''' whatever file the view has in focus.
	''' </summary>
	Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

		MyBase.OnLoad(e)

		Dim ExifFileInfo As Thumbnail.PictureInfo = Nothing

		Try

			dgvProfiles.SuspendLayout()

         Dim caption As INI.Section, keys() As INI.Key

         ' Starts at section index 1, so the section at index 0 is never shown as a profile.
         ' Missing keys come back as "".
         For index As Integer = 1 To _CameraINI.Count - 1

            caption = _CameraINI.Item(index)

            keys = caption.Keys

            dgvProfiles.Rows.Add(caption.Name, caption.KeyExt("Make", ""), caption.KeyExt("Model", ""), caption.KeyExt("Specific1", ""), caption.KeyExt("Specific-Value1", ""),
                                     caption.KeyExt("Specific2", ""), caption.KeyExt("Specific-Value2", ""))

         Next

		Finally

			' Runs in Finally, so layout is resumed even if reading a section throws.
			dgvProfiles.ResumeLayout()

		End Try

      If dgvProfiles.RowCount > 0 Then

         ' Calls the RowEnter handler directly for row 0, so the editor shows the first profile
         ' before any file preview changes it.
         dgvProfiles_RowEnter(dgvProfiles, New DataGridViewCellEventArgs(0, 0))

      End If

		' The focused file comes back through the argument. When there is one, it is handled
		' exactly as a FileFocused event would be.
		_FileView.GetFileFocus(ExifFileInfo)

		If ExifFileInfo IsNot Nothing Then

			_FileView_FileFocused(ExifFileInfo)

		End If

		ExifFileInfo = Nothing

	End Sub

   ''' <summary>
   ''' Adds a profile when no grid cell is current and updates the current row otherwise. Either way
   ''' only the grid changes; the file is written on OK.
   ''' </summary>
   Private Sub btnProfileEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProfileEdit.Click

      Dim curCell As DataGridViewCell = dgvProfiles.CurrentCell

      If curCell Is Nothing Then

         ' A new profile needs a name, and that name must differ from column 0 of every existing
         ' row. Either failure shows the localized message and adds nothing.
         If String.IsNullOrEmpty(txtProfile.Text) Then

            Message.Show(_Resources(ResourceIndex.MsgBoxProfileNameMustAssigned), Application.ProductName, eIcon.Information, eButton.Ok, eButton.None, "")

            Exit Sub

         End If

         Dim row As DataGridViewRow, profile As String = txtProfile.Text

         For Each row In dgvProfiles.Rows

            If CStr(row.Cells(0).Value) = profile Then

               Message.Show(_Resources(ResourceIndex.MsgBoxProfileNameAlreadyExists), Application.ProductName, eIcon.Exclamation, eButton.Ok, eButton.None, "")

               Exit Sub

            End If

         Next

         ' The make is always stored. Model and each ID pattern/value pair are stored only when
         ' their box is checked and are blank otherwise. In the match loop of
         ' _FileView_FileFocused, a blank pattern counts as an ID check that always passes.
         Dim maker As String = txtMake.Text, model, id1, id1v, id2, id2v As String

         If chkModel.Checked Then model = txtModel.Text Else model = ""

         If chkID1.Checked Then id1 = txtID1.Text Else id1 = ""

         If Not chkID1.Checked Then id1v = "" Else id1v = txtID1Value.Text

         If chkID2.Checked Then id2 = txtID2.Text Else id2 = ""

         If Not chkID2.Checked Then id2v = "" Else id2v = txtID2Value.Text

         dgvProfiles.Rows.Add(profile, maker, model, id1, id1v, id2, id2v)

         ToolTip.SetToolTip(txtID1, txtID1.Text)
         ToolTip.SetToolTip(txtID1Value, txtID1Value.Text)
         ToolTip.SetToolTip(txtID2, txtID2.Text)
         ToolTip.SetToolTip(txtID2Value, txtID2Value.Text)

         _Dirty = True

      Else

         ' Overwrites all seven cells of the current row in the same column order used by OnLoad
         ' and OK, with unchecked parts blanked.
         With dgvProfiles.Rows(dgvProfiles.CurrentCellAddress.Y)

            .SetValues(txtProfile.Text, txtMake.Text, If(chkModel.Checked, txtModel.Text, ""),
                       If(chkID1.Checked, txtID1.Text, ""), If(chkID1.Checked, txtID1Value.Text, ""),
                       If(chkID2.Checked, txtID2.Text, ""), If(chkID2.Checked, txtID2Value.Text, ""))

         End With

         ToolTip.SetToolTip(txtID1, txtID1.Text)
         ToolTip.SetToolTip(txtID1Value, txtID1Value.Text)
         ToolTip.SetToolTip(txtID2, txtID2.Text)
         ToolTip.SetToolTip(txtID2Value, txtID2Value.Text)

         _Dirty = True

      End If

   End Sub

   ''' <summary>
   ''' Opens the Exif variable picker for the first ID. The picker returns its choice through
   ''' SetVariable into txtID1 and txtID1Value. Nothing happens without a previewed picture.
   ''' </summary>
   Private Sub btnID1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnID1.Click

      If _Picture Is Nothing Then Exit Sub

      Using exifDialog As New dlgExifVariable(_Picture.ExifObject)

         Try

            ' The handler is attached and the target boxes are set before ShowDialog, because the
            ' picker can raise TransferVariable while it is open.
            AddHandler exifDialog.TransferVariable, AddressOf SetVariable

            _VarControl = txtID1
            _VarControlValue = txtID1Value

            exifDialog.ShowDialog()

         Finally

            ' Runs in Finally, so the handler is removed and the targets are cleared even if the
            ' dialog throws. This keeps SetVariable from writing into the wrong boxes later.
            RemoveHandler exifDialog.TransferVariable, AddressOf SetVariable

            _VarControl = Nothing
            _VarControlValue = Nothing

         End Try

      End Using

   End Sub

   ''' <summary>
   ''' Same as btnID1_Click, but the picker fills txtID2 and txtID2Value.
   ''' </summary>
   Private Sub btnID2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnID2.Click

      If _Picture Is Nothing Then Exit Sub

      Using exifDialog As New dlgExifVariable(_Picture.ExifObject)

         Try

            AddHandler exifDialog.TransferVariable, AddressOf SetVariable

            _VarControl = txtID2
            _VarControlValue = txtID2Value

            exifDialog.ShowDialog()

         Finally

            RemoveHandler exifDialog.TransferVariable, AddressOf SetVariable

            _VarControl = Nothing
            _VarControlValue = Nothing

         End Try

      End Using

   End Sub

   ''' <summary>
   ''' Targets for SetVariable. They are set only while a picker dialog is open.
   ''' </summary>
   Private _VarControl As WPTextBox = Nothing
   Private _VarControlValue As WPTextBox = Nothing

   ''' <summary>
   ''' Writes the chosen key as a pattern, e.g. key "tagyear" gives "$tagyear$". It then shows that
   ''' pattern evaluated against the current picture in the paired value box.
   ''' </summary>
   Private Sub SetVariable(ByVal key As String, ByVal value As String)

      _VarControl.Text = "$" & key & "$"
      _VarControlValue.Text = ReplaceTagVars("$" & key & "$", _Picture.ExifObject, Nothing, Nothing)

   End Sub

   ''' <summary>
   ''' Expands $name$ variables. The text is split on "$": even entries are literal and odd entries
   ''' are variable names, each replaced by a value from the Tiff, the IPTC data or the file name.
   ''' The result is joined with the "$" signs removed. Unknown names and names whose data is
   ''' missing become "". Example: "A $tagcommentsname$ B" with filename "C:\x\p.jpg" gives "A p.jpg
   ''' B".
   ''' </summary>
   Public Function ReplaceTagVars(ByVal text As String, Optional ByVal tag As Tiff = Nothing, Optional ByVal iptcData As IPTC = Nothing, Optional ByVal filename As String = "") As String

      Dim data As String(), haveTag As Boolean = False, haveIPTC As Boolean = False

      If tag IsNot Nothing Then haveTag = True

      If iptcData IsNot Nothing Then haveIPTC = True

      ' A Nothing text gives "", and a text with no "$" comes back unchanged. A lone trailing "$"
      ' still splits the text in two, so in "a$b" the part "b" is treated as a variable name.
      If text Is Nothing Then Return ""

      data = Split(text, "$")

      If data.Length < 2 Then Return text

      Dim exif As IFD = Nothing, ifdData As IFD, url As IFDTag

      ' The Exif sub-IFD is looked up once on page 0 and reused by every case below. Cases that
      ' need it give "" when the Tiff has no such IFD.
      If haveTag Then

         Dim mainIFD As IFD = tag.Page(0)

         If mainIFD.TagExists(ExifTag.ExifIFD) Then

            exif = TryCast(mainIFD.Tag(ExifTag.ExifIFD).Value, IFD)

         End If

         mainIFD = Nothing

      End If

      For n As Integer = 1 To data.GetUpperBound(0) Step 2

         ' Names are lowered before matching, so "$TagYear$" and "$tagyear$" select the same case.
         Select Case data(n).ToLower

            Case "tagtitle"

               If haveTag Then

                  ' Software tag of page 0, passed through ASCIIZ.
                  url = tag.Page(0).Tag(ExifTag.Software)

                  If url IsNot Nothing Then

                     data(n) = ASCIIZ(CStr(url.Value))

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagcaption"

               If haveTag Then

                  ' Artist tag of page 0, passed through ASCIIZ.
                  url = tag.Page(0).Tag(ExifTag.Artist)

                  If url IsNot Nothing Then

                     data(n) = ASCIIZ(CStr(url.Value))

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            ' The next three cases convert DateTimeOriginal into a Date and format it as general
            ' date, short date or short time. A value that fails to convert gives "" instead of
            ' throwing.
            Case "tagdatecreated"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     Try

                        data(n) = FormatDateTime(Picture.ConvertExifDateTimeToDate(CStr(url.Value)), DateFormat.GeneralDate)

                     Catch

                        data(n) = ""

                     End Try

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagtimecreated"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     Try

                        data(n) = FormatDateTime(Picture.ConvertExifDateTimeToDate(CStr(url.Value)), DateFormat.ShortDate)

                     Catch

                        data(n) = ""

                     End Try

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagtimetoday"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     Try

                        data(n) = FormatDateTime(Picture.ConvertExifDateTimeToDate(CStr(url.Value)), DateFormat.ShortTime)

                     Catch

                        data(n) = ""

                     End Try

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagauthor"

               If haveTag Then

                  url = tag.Page(0).Tag(ExifTag.Copyright)

                  If url IsNot Nothing Then

                     data(n) = Split(CStr(url.Value), Chr(1))(0)

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "taginstructions"

               If haveTag Then

                  url = tag.Page(0).Tag(ExifTag.Copyright)

                  If url IsNot Nothing Then

                     If InStr(CStr(url.Value), Chr(1)) > 0 Then

                        data(n) = Split(CStr(url.Value), Chr(1))(1)

                     Else

                        data(n) = ""

                     End If

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagauthorstitle"

               If haveTag Then

                  ' ImageDescription tag of page 0, passed through ASCIIZ.
                  url = tag.Page(0).Tag(ExifTag.ImageDescription)

                  If url IsNot Nothing Then

                     data(n) = ASCIIZ(CStr(url.Value))

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagauthorslocation"

               If haveTag AndAlso exif IsNot Nothing Then

                  ' This case and the next one read CameraOwnerName and BodySerialNumber from the
                  ' Exif sub-IFD and trim them after ASCIIZ.
                  url = exif.Tag(ExifTag.CameraOwnerName)

                  If url IsNot Nothing Then

                     data(n) = ASCIIZ(CStr(url.Value)).Trim

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagdescriptionwriter"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.BodySerialNumber)

                  If url IsNot Nothing Then

                     data(n) = ASCIIZ(CStr(url.Value)).Trim

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            ' Formats LensSpecification as focal part, then the Chr(169) character, then aperture
            ' part. Each part is one value rounded to one decimal when its two entries are equal,
            ' and both joined by "," otherwise. Example: 18, 55, 3.5, 5.6 gives "18,55" + Chr(169)
            ' + "3.5,5.6".
            Case "tagglobal"

               If haveTag AndAlso exif IsNot Nothing Then

                  ifdData = CType(tag.Page(0).Tag(ExifTag.ExifIFD).Value, IFD)

                  Try

                     url = ifdData.Tag(ExifTag.LensSpecification)

                     If url Is Nothing Then

                        data(n) = ""

                        Continue For

                     End If

                     Dim lensSpec As Bruch_UINT() = TryCast(url.Value, Bruch_UINT())

                     ' When the value is not an array of at least four rationals, the whole
                     ' function returns Nothing at once instead of a joined string.
                     If lensSpec Is Nothing OrElse lensSpec.Length < 4 Then

                        Exit Function

                     End If

                     Dim list As String = Nothing

                     Select Case lensSpec(0).ToDouble = lensSpec(1).ToDouble
                        Case True

                           list = Math.Round(lensSpec(0).ToDouble, 1).ToString & Chr(169)

                        Case Else

                           list = Math.Round(lensSpec(0).ToDouble, 1).ToString & "," & Math.Round(lensSpec(1).ToDouble, 1).ToString & Chr(169)

                     End Select

                     Select Case lensSpec(2).ToDouble = lensSpec(3).ToDouble
                        Case True

                           data(n) = list & Math.Round(lensSpec(2).ToDouble, 1).ToString

                        Case Else

                           data(n) = list & Math.Round(lensSpec(2).ToDouble, 1).ToString & "," & Math.Round(lensSpec(3).ToDouble, 1).ToString

                     End Select

                  Catch ex As NullReferenceException

                     data(n) = ""

                  Catch ex As Exception

                     data(n) = ""

                  End Try

                  ifdData = Nothing

               Else

                  data(n) = ""

               End If

            Case "tagcopy"

               If haveTag AndAlso exif IsNot Nothing Then

                  ' This case and the next two read LensMake, LensModel and LensSerialNumber from
                  ' the Exif sub-IFD, each trimmed after ASCIIZ.
                  url = exif.Tag(ExifTag.LensMake)

                  If url IsNot Nothing Then

                     data(n) = ASCIIZ(CStr(url.Value)).Trim

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagsource"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.LensModel)

                  If url IsNot Nothing Then

                     data(n) = ASCIIZ(CStr(url.Value)).Trim

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagscene"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.LensSerialNumber)

                  If url IsNot Nothing Then

                     data(n) = ASCIIZ(CStr(url.Value)).Trim

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagyear"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     ' The first four characters of the raw DateTimeOriginal text.
                     data(n) = Strings.Left(CStr(url.Value), 4)

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagmonth"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     ' This case and the next two take two raw characters of DateTimeOriginal,
                     ' starting at positions 3, 6 and 9 (counted from 1).
                     data(n) = Mid(CStr(url.Value), 3, 2)

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagday"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     data(n) = Mid(CStr(url.Value), 6, 2)

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagdaynumber"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     data(n) = Mid(CStr(url.Value), 9, 2)

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagtimelong"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     Try

                        ' Converts DateTimeOriginal and formats it with the fixed pattern given. A
                        ' failed conversion gives "".
                        data(n) = Format(Picture.ConvertExifDateTimeToDate(CStr(url.Value)), "yyyy-MM-dd HH:nn:ss")

                     Catch

                        data(n) = ""

                     End Try

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagtimeshort"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     Try

                        data(n) = Format(Picture.ConvertExifDateTimeToDate(CStr(url.Value)), "d. MMM yyyy")

                     Catch

                        data(n) = ""

                     End Try

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "tagweek"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     Try

                        ' Week of the year with Sunday as the first day and the week holding
                        ' January 1 as week 1. A failed conversion gives "".
                        data(n) = DatePart(DateInterval.WeekOfYear, Picture.ConvertExifDateTimeToDate(CStr(url.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString

                     Catch

                        data(n) = ""

                     End Try

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            ' "x" gives the year and "p" the quarter (1 to 4) of DateTimeOriginal, each through
            ' DatePart.
            Case "x"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     Try

                        data(n) = DatePart(DateInterval.Year, Picture.ConvertExifDateTimeToDate(CStr(url.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString

                     Catch

                        data(n) = ""

                     End Try

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            Case "p"

               If haveTag AndAlso exif IsNot Nothing Then

                  url = exif.Tag(ExifTag.DateTimeOriginal)

                  If url IsNot Nothing Then

                     Try

                        data(n) = DatePart(DateInterval.Quarter, Picture.ConvertExifDateTimeToDate(CStr(url.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString

                     Catch

                        data(n) = ""

                     End Try

                  Else

                     data(n) = ""

                  End If

               Else

                  data(n) = ""

               End If

            ' File name only, e.g. "C:\x\p.jpg" gives "p.jpg". tagcommentsfull gives the path
            ' unchanged. Both give "" when no file name was passed.
            Case "tagcommentsname"

               If Not String.IsNullOrEmpty(filename) Then

                  data(n) = IO.Path.GetFileName(filename)

               Else

                  data(n) = ""

               End If

            Case "tagcommentsfull"

               If Not String.IsNullOrEmpty(filename) Then

                  data(n) = filename

               Else

                  data(n) = ""

               End If

            Case "tagcommentstoday"

               ' Gives the product name, independent of the picture.
               data(n) = Application.ProductName

            Case "tagcomment"

               If haveTag AndAlso exif IsNot Nothing Then

                  ' The UserComment tag is converted by Picture.ConvertUserCommentTagToString with
                  ' "" as its second argument.
                  data(n) = Picture.ConvertUserCommentTagToString(exif.Tag(ExifTag.UserComment), "")

               Else

                  data(n) = ""

               End If

            ' JPEG text comments of the previewed picture, joined by JPEGComment.
            Case "commentjpeg"

               data(n) = JPEGComment()

            Case "codectechnicalinfo#JFIFVersion"

               data(n) = JFIFVersion()

            Case "codectechnicalinfo#SubSampling"

               data(n) = JPEGSubSampling()

            Case "codectechnicalinfo#Coding"

               data(n) = JPEGCoding()

            Case "codectechnicalinfo#SoftwareVersion"

               data(n) = Application.ProductVersion

            Case "exifmaker#LensModel"

               If haveTag AndAlso exif IsNot Nothing Then

                  ' Uses the FocalLengthIn35mmFilm value when present. Otherwise it multiplies
                  ' FocalLength by a factor from the lens data, looked up under "make/model".
                  url = exif.Tag(ExifTag.FocalLengthIn35mmFilm)

                  If url IsNot Nothing Then

                     Try

                        data(n) = CStr(url.Value)

                     Catch

                        data(n) = ""

                     End Try

                  Else

                     url = exif.Tag(ExifTag.FocalLength)

                     If url IsNot Nothing Then

                        Dim focalLength As Double = CType(url.Value, Bruch).ToDouble, lens As String = ""

                        ifdData = tag.Page(0)

                        url = ifdData.Tag(ExifTag.Make)

                        If url IsNot Nothing Then

                           ' Control characters 12 and 11 are replaced by "!", and the text is cut
                           ' at the first character code 0 before it becomes part of the lookup
                           ' key.
                           lens = CStr(url.Value).Replace(Chr(12), "!").Replace(Chr(11), "!").Split(Chr(0))(0)

                        End If

                        url = ifdData.Tag(ExifTag.Model)

                        If url IsNot Nothing Then

                           lens = lens & "/" & CStr(url.Value).Replace(Chr(12), "!").Replace(Chr(11), "!").Split(Chr(0))(0)

                        End If

                        ifdData = Nothing

                        If String.IsNullOrEmpty(lens) Then

                           ' "?" means neither Make nor Model is present, while "" means the key
                           ' has no factor in the lens data.
                           data(n) = "?"

                        Else

                           Dim lensData As INI.Section = RenraRia.Camera.LensDataSettings.LensData(), lensInfo As String = lensData.KeyExt(lens.Trim, "")

                           If String.IsNullOrEmpty(lensInfo) Then

                              data(n) = ""

                           Else

                              ' Example: factor "1.5" and focal length 35 give 52.5, which
                              ' Math.Round rounds to even, giving "52".
                              data(n) = Math.Round(Val(lensInfo) * focalLength, 0).ToString

                           End If

                           lensData = Nothing

                        End If

                     Else

                        data(n) = ""

                     End If

                  End If

               Else

                  data(n) = ""

               End If

            Case Else

               ' Dotted lookups run only for names containing "/" and only when a translator
               ' exists. The name is split on ".": part 0 selects the group and the other parts
               ' give the index, the tag name, an optional modifier and a fallback. Any other name
               ' becomes "".
               If _ExifTranslate IsNot Nothing AndAlso data(n).Contains("/") Then

                  Dim tagStr() As String = data(n).Split("."c)

                  If haveTag Then

                     Select Case tagStr(0).ToLower

                        ' Layout makr.make.model.index.name[.modifier[.fallback]], with at least
                        ' five parts and a numeric index. The make part must equal the Make tag
                        ' with "/" removed, and a model part of "+" matches any model. A fallback
                        ' of "+" means "".
                        Case "makr"

                           If tagStr.Length >= 5 AndAlso IsNumeric(tagStr(3)) Then

                              Dim ifdMaker As IFD = tag.Page(0)

                              url = ifdMaker.Tag(ExifTag.Make)

                              If url IsNot Nothing Then

                                 ' A make or model mismatch gives the fallback from part 6 when
                                 ' present, and "" otherwise.
                                 If url.Value.ToString.Replace("/", "") = tagStr(1) Then

                                    If exif Is Nothing Then

                                       data(n) = ""

                                    Else

                                       url = ifdMaker.Tag(ExifTag.Model)

                                       If url Is Nothing Then

                                          data(n) = ""

                                       ElseIf tagStr(2) = "+" OrElse url.Value.ToString.Replace("/", "") = tagStr(2) Then

                                          data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.MakerNotes, tagStr(4), CInt(tagStr(3)), True)

                                          If data(n) Is Nothing Then

                                             If tagStr.Length > 6 Then

                                                If String.IsNullOrEmpty(data(n)) Then data(n) = If(tagStr(6) = "+", "", tagStr(6))

                                             Else

                                                data(n) = ""

                                             End If

                                          ElseIf tagStr.Length > 5 Then

                                             ' Modifiers: trim removes spaces at both ends, left
                                             ' cuts at the first character code 0, normalize
                                             ' removes trailing spaces and normstart leading
                                             ' spaces. Any other modifier leaves the value
                                             ' unchanged.
                                             Select Case tagStr(5).ToLower

                                                Case "trim"

                                                   data(n) = data(n).Trim

                                                Case "left"

                                                   data(n) = data(n).Split(Chr(0))(0) ' -> In C++ wurde der Stringtest bis zum ersten Auftreten von Chr(0) vorgenommen.

                                                Case "normalize"

                                                   data(n) = data(n).TrimEnd(" "c)

                                                Case "normstart"

                                                   data(n) = data(n).TrimStart(" "c)

                                             End Select

                                          End If

                                       Else

                                          If tagStr.Length > 6 Then

                                             data(n) = If(tagStr(6) = "+", "", tagStr(6))

                                          Else

                                             data(n) = ""

                                          End If

                                       End If

                                    End If

                                 Else

                                    If tagStr.Length > 6 Then

                                       data(n) = If(tagStr(6) = "+", "", tagStr(6))

                                    Else

                                       data(n) = ""

                                    End If

                                 End If

                                 ifdMaker = Nothing

                                 Continue For

                              End If

                           End If

                           ' Reached when the name is malformed or the Make tag is missing.
                           data(n) = ""

                           Continue For

                        ' Layouts for tagt (IFD group): tagt.name uses index 0, tagt.index.name,
                        ' tagt.index.name.modifier, and tagt.index.name.modifier.fallback.
                        ' Example: "tagt.2.Name.trim.n/a" looks up Name at index 2, trims the
                        ' result, and gives "n/a" when the lookup returns Nothing. A non-numeric
                        ' index or any other part count gives "".
                        Case "tagt"

                           Select Case tagStr.Length

                              Case 2

                                 data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, tagStr(1), 0, True)

                                 If data(n) Is Nothing Then data(n) = ""

                              Case 3

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then data(n) = ""

                                 Else

                                    data(n) = ""

                                 End If

                              Case 4

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then

                                       data(n) = ""

                                       Continue For

                                    End If

                                    Select Case tagStr(3).ToLower

                                       Case "trim"

                                          data(n) = data(n).Trim

                                       Case "left"

                                          data(n) = data(n).Split(Chr(0))(0) ' -> In C++ wurde der Stringtest bis zum ersten Auftreten von Chr(0) vorgenommen.

                                       Case "normalize"

                                          data(n) = data(n).TrimEnd(" "c)

                                       Case "normstart"

                                          data(n) = data(n).TrimStart(" "c)

                                    End Select

                                 Else

                                    data(n) = ""

                                 End If

                              Case 5

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then

                                       data(n) = If(tagStr(4) = "+", "", tagStr(4))

                                       Continue For

                                    End If

                                    Select Case tagStr(3).ToLower

                                       Case "trim"

                                          data(n) = data(n).Trim

                                       Case "left"

                                          data(n) = data(n).Split(Chr(0))(0) ' -> In C++ wurde der Stringtest bis zum ersten Auftreten von Chr(0) vorgenommen.

                                       Case "normalize"

                                          data(n) = data(n).TrimEnd(" "c)

                                       Case "normstart"

                                          data(n) = data(n).TrimStart(" "c)

                                    End Select

                                 Else

                                    data(n) = ""

                                 End If

                              Case Else

                                 data(n) = ""

                           End Select

                           Continue For

                        ' Same layouts as tagt, but looked up in the Exif definitions.
                        Case "tage"

                           Select Case tagStr.Length

                              Case 2

                                 data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, tagStr(1), 0, True)

                                 If data(n) Is Nothing Then data(n) = ""

                              Case 3

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then data(n) = ""

                                 Else

                                    data(n) = ""

                                 End If

                              Case 4

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then

                                       data(n) = ""

                                       Continue For

                                    End If

                                    Select Case tagStr(3).ToLower

                                       Case "trim"

                                          data(n) = data(n).Trim

                                       Case "left"

                                          data(n) = data(n).Split(Chr(0))(0) ' -> In C++ wurde der Stringtest bis zum ersten Auftreten von Chr(0) vorgenommen.

                                       Case "normalize"

                                          data(n) = data(n).TrimEnd(" "c)

                                       Case "normstart"

                                          data(n) = data(n).TrimStart(" "c)

                                    End Select

                                 Else

                                    data(n) = ""

                                 End If

                              Case 5

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then

                                       data(n) = If(tagStr(4) = "+", "", tagStr(4))

                                       Continue For

                                    End If

                                    Select Case tagStr(3).ToLower

                                       Case "trim"

                                          data(n) = data(n).Trim

                                       Case "left"

                                          data(n) = data(n).Split(Chr(0))(0) ' -> In C++ wurde der Stringtest bis zum ersten Auftreten von Chr(0) vorgenommen.

                                       Case "normalize"

                                          data(n) = data(n).TrimEnd(" "c)

                                       Case "normstart"

                                          data(n) = data(n).TrimStart(" "c)

                                    End Select

                                 Else

                                    data(n) = ""

                                 End If

                              Case Else

                                 data(n) = ""

                           End Select

                           If data(n) Is Nothing Then data(n) = ""

                           Continue For

                        ' Same layouts in the IOP definitions. With four parts, a Nothing lookup
                        ' gives "". With five parts, it gives the fallback, where "+" means "".
                        Case "tagi"

                           Select Case tagStr.Length

                              Case 2

                                 data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, tagStr(1), 0, True)

                                 If data(n) Is Nothing Then data(n) = ""

                              Case 3

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then data(n) = ""

                                 Else

                                    data(n) = ""

                                 End If

                              Case 4, 5

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then

                                       If Not tagStr.Length = 5 Then

                                          data(n) = ""

                                       Else

                                          data(n) = If(tagStr(4) = "+", "", tagStr(4))

                                       End If

                                    Else

                                       Select Case tagStr(3).ToLower

                                          Case "trim"

                                             data(n) = data(n).Trim

                                          Case "left"

                                             data(n) = data(n).Split(Chr(0))(0) ' -> In C++ wurde der Stringtest bis zum ersten Auftreten von Chr(0) vorgenommen.

                                          Case "normalize"

                                             data(n) = data(n).TrimEnd(" "c)

                                          Case "normstart"

                                             data(n) = data(n).TrimStart(" "c)

                                       End Select

                                    End If

                                 Else

                                    data(n) = ""

                                 End If

                              Case Else

                                 data(n) = ""

                           End Select

                           If data(n) Is Nothing Then data(n) = ""

                           Continue For

                        ' Same layouts and fallback rules as tagi, looked up in the GPS
                        ' definitions.
                        Case "tagg"

                           Select Case tagStr.Length

                              Case 2

                                 data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, tagStr(1), 0, True)

                                 If data(n) Is Nothing Then data(n) = ""

                              Case 3

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then data(n) = ""

                                 Else

                                    data(n) = ""

                                 End If

                              Case 4, 5

                                 If IsNumeric(tagStr(1)) Then

                                    data(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, tagStr(2), CInt(tagStr(1)), True)

                                    If data(n) Is Nothing Then

                                       If Not tagStr.Length = 5 Then

                                          data(n) = ""

                                       Else

                                          data(n) = If(tagStr(4) = "+", "", tagStr(4))

                                       End If

                                    Else

                                       Select Case tagStr(3).ToLower

                                          Case "trim"

                                             data(n) = data(n).Trim

                                          Case "left"

                                             data(n) = data(n).Split(Chr(0))(0) ' -> In C++ wurde der Stringtest bis zum ersten Auftreten von Chr(0) vorgenommen.

                                          Case "normalize"

                                             data(n) = data(n).TrimEnd(" "c)

                                          Case "normstart"

                                             data(n) = data(n).TrimStart(" "c)

                                       End Select

                                    End If

                                 Else

                                    data(n) = ""

                                 End If

                              Case Else

                                 data(n) = ""

                           End Select

                           If data(n) Is Nothing Then data(n) = ""

                           Continue For

                     End Select

                     ' IPTC lookups are tried only for names that matched no prefix above, and
                     ' only when both a Tiff and IPTC data were passed. Part 1 is the IPTC tag
                     ' name.
                     If haveIPTC Then

                        Select Case tagStr(0).ToLower

                           Case "iptc"

                              If iptcData Is Nothing Then

                                 data(n) = ""

                                 Continue For

                              End If

                              Dim iptcTagTyp() As IPTCTag = iptcData.Tag(tagStr(1)), strStore() As String

                              If iptcTagTyp.GetUpperBound(0) = -1 Then

                                 data(n) = ""

                                 Continue For

                              End If

                              ReDim strStore(iptcTagTyp.GetUpperBound(0))

                              ' The first entry's value type decides how every entry is turned
                              ' into text. All entries are then joined with ", ", e.g. two values
                              ' "a" and "b" give "a, b".
                              Select Case iptcTagTyp(0).ValueType

                                 Case IPTCValueType.String

                                    For n2 As Integer = 0 To iptcTagTyp.GetUpperBound(0)

                                       strStore(n2) = CStr(iptcTagTyp(n2).Value)

                                    Next

                                 Case IPTCValueType.Binary

                                    For n2 As Integer = 0 To iptcTagTyp.GetUpperBound(0)

                                       strStore(n2) = CType(iptcTagTyp(n2).Value, Binary).getASCIIZ(0, 0)

                                    Next

                                 Case IPTCValueType.Date

                                    For n2 As Integer = 0 To iptcTagTyp.GetUpperBound(0)

                                       strStore(n2) = CDate(iptcTagTyp(n2).Value).ToString("yyyy-MM-dd HH:nn:ss")

                                    Next

                                 Case IPTCValueType.Integer

                                    For n2 As Integer = 0 To iptcTagTyp.GetUpperBound(0)

                                       strStore(n2) = CStr(iptcTagTyp(n2).Value)

                                    Next

                                 Case IPTCValueType.Byte

                                    For n2 As Integer = 0 To iptcTagTyp.GetUpperBound(0)

                                       strStore(n2) = CStr(iptcTagTyp(n2).Value)

                                    Next

                                 Case IPTCValueType.UShort

                                    For n2 As Integer = 0 To iptcTagTyp.GetUpperBound(0)

                                       strStore(n2) = CStr(iptcTagTyp(n2).Value)

                                    Next

                                 Case IPTCValueType.UTCDateTime

                                    For n2 As Integer = 0 To iptcTagTyp.GetUpperBound(0)

                                       strStore(n2) = CType(iptcTagTyp(n2).Value, UTCDateTime).ToString

                                    Next

                                 Case IPTCValueType.Nothing

                                    data(n) = ""

                                    Continue For

                              End Select

                              data(n) = String.Join(", ", strStore)

                        End Select

                     End If

                     Continue For

                  End If

               End If

               data(n) = ""

         End Select

      Next

      ' The expanded parts are joined with no separator, so the "$" signs that split the text do
      ' not appear in the result.
      url = Nothing
      exif = Nothing

      Return String.Join("", data)

   End Function

   ''' <summary>
   ''' Returns "" unless the previewed picture's source is a JPEG with at least one COM marker.
   ''' </summary>
   Public Function JPEGComment() As String

      If _Picture Is Nothing OrElse TryCast(_Picture.SourceClass, JPEG) Is Nothing Then Return ""

      Dim comes As JPEGMarker(), comm As String, sourceJPEG As JPEG = CType(_Picture.SourceClass, JPEG)

      If Not sourceJPEG.MarkerExists(JPEG_Marker.COM) Then Return ""

      comes = sourceJPEG.Markers(JPEG_Marker.COM)

      comm = ""

      For n As Integer = 0 To comes.GetUpperBound(0)

         ' Each comment's ASCIIZ text is prefixed with CRLF, and Mid(comm, 3) then drops the first
         ' CRLF. Example: comments "a" and "b" give "a" CRLF "b".
         comm += vbCrLf + comes(n).Data.getASCIIZ(0, 0)

      Next

      Return Mid(comm, 3)

   End Function

   Public Function JFIFVersion() As String

      If _Picture Is Nothing OrElse TryCast(_Picture.SourceClass, JPEG) Is Nothing Then Return ""

      ' Gives major and minor version joined by "/", e.g. 1 and 2 give "1/2". It gives "" when the
      ' APP0 data cannot be read.
      Dim app0Data As App0 = CType(_Picture.SourceClass(), JPEG).App0Read

      Return If(app0Data Is Nothing, "", CStr(app0Data.VersionMajor) & "/" & CStr(app0Data.VersionMinor))

   End Function

   Public Function JPEGCoding() As String

      If _Picture Is Nothing OrElse TryCast(_Picture.SourceClass, JPEG) Is Nothing Then Return ""

      ' Coding type enum name with every "^" replaced by "!". It gives "" when the source is not a
      ' JPEG.
      Return CType(_Picture.SourceClass, JPEG).CodeType.ToString.Replace("^", "!")

   End Function

   Public Function JPEGSubSampling() As String

      If _Picture Is Nothing OrElse TryCast(_Picture.SourceClass, JPEG) Is Nothing Then Return ""

      With CType(_Picture.SourceClass, JPEG).SubSampling

         ' Takes the five characters that start at index 9 of the subsampling enum name and
         ' replaces "^" with "/".
         Return .ToString.Substring(9, 5).Replace("^", "/")

      End With

   End Function

   ''' <summary>
   ''' Loads the entered row into the editor. Model and each ID box are checked exactly when the
   ''' stored text is non-empty, and an ID value is loaded only when its pattern is set. It also
   ''' runs when OnLoad calls it and when FileFocused sets CurrentCell.
   ''' </summary>
   Private Sub dgvProfiles_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvProfiles.RowEnter

      Dim dgv As DataGridView = CType(sender, DataGridView), row As DataGridViewRow = CType(dgv.Rows(e.RowIndex), DataGridViewRow)

      txtProfile.Data = CStr(row.Cells(0).Value)

      txtMake.Data = CStr(row.Cells(1).Value)

      Dim pattern As String = CStr(row.Cells(2).Value)

      If String.IsNullOrEmpty(pattern) Then

         chkModel.Checked = False

         txtModel.Clear()

      Else

         chkModel.Checked = True

         txtModel.Data = CStr(row.Cells(2).Value)

      End If

      pattern = CStr(row.Cells(3).Value)

      If String.IsNullOrEmpty(pattern) Then

         txtID1.Clear()

         chkID1.Checked = False

         txtID1Value.Clear()

      Else

         txtID1.Data = pattern

         chkID1.Checked = True

         txtID1Value.Data = CStr(row.Cells(4).Value)

      End If

      pattern = CStr(row.Cells(5).Value)

      If String.IsNullOrEmpty(pattern) Then

         txtID2.Clear()

         chkID2.Checked = False

         txtID2Value.Clear()

      Else

         txtID2.Data = pattern

         chkID2.Checked = True

         txtID2Value.Data = CStr(row.Cells(6).Value)

      End If

      row = Nothing

      dgv = Nothing

		' The write image marks edit mode: the next edit click overwrites this row instead of
		' adding one.
		btnProfileEdit.Image = My.Resources.write

	End Sub

End Class
