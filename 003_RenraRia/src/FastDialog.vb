Imports RenraRia
Imports RenraRia.Initialization
Imports RenraRia.Picture
Imports RenraRia.File

Public Class FastDialog
	Implements Localization.ILocalizationResource

	''' <summary>The list of files to browse.</summary>
	Private _aFiles As New List(Of FileInfo)
	Private _Picture As RenraRia.Picture.Picture
	Private _CurrentIndex As Integer = -1
	Private _WinInit As InitClasses = New RenraRia.Initialization.InitClasses(Me, AppFunctions.PropertyFile(), "FastDialog", Nothing)
	Private _Dirty As Boolean
	Private _CloseAction As eWhat = eWhat.None


#Region "Initialising"
	Public Sub New(ByVal aFilesIn() As FileSystemInfo)
		' This call is required by the designer.
		InitializeComponent()

		Dim oMyFile As FileInfo = Nothing
		For Each oFile As FileSystemInfo In aFilesIn
			oMyFile = TryCast(oFile, FileInfo)
			If oMyFile IsNot Nothing Then
				If RenraRia.Picture.Picture.TestFileType(oFile.FullName) Then
					Select Case oFile.AccessType
						Case AccessType.Local
							If Not System.IO.File.Exists(oFile.FullName) Then
								Continue For
							End If
						Case Else
					End Select
					_aFiles.Add(CType(oFile, FileInfo))
				End If
			Else
				Dim oFolder As DirectoryInfo = TryCast(oFile, DirectoryInfo)
				If oFolder Is Nothing Then
					Continue For
				End If
				For Each oFileInfo As FileInfo In oFolder.GetFiles()
					If RenraRia.Picture.Picture.TestFileType(oFileInfo.FullName) Then
						_aFiles.Add(oFileInfo)
					End If
				Next
			End If
		Next
		_WinInit.Add(PictureInfo)
		_WinInit.Load()

		If _aFiles.Count = 0 Then
			Throw New ApplicationException(_Resources(0))
		End If

		ShowFile(0)
	End Sub


	''' <summary>Create local resources using default language.</summary>
	Public Shared Function GetLocalResources(ByVal sCulture As String, ByRef sFoundCulture As String) As String()
		Dim asResources() As String
		Select Case Strings.Left(sCulture, 2)
			Case "de"
				ReDim asResources(6)
				asResources(ResourceIndex.ExceptionNoImages) = "Die in der Kommandozeile aufgeführten Fotodateien sind ungültig"
				asResources(ResourceIndex.InfoImageChanged) = "Die Fotodatei {0} wurde geändert" ' {0} == current file
				asResources(ResourceIndex.AskSave) = "Wollen Sie die Aktualisierungen speichern?"
				asResources(ResourceIndex.SaveFailed) = "Speichern der Fotodatei fehlgeschlagen"
				asResources(ResourceIndex.LoadFailed) = "Laden der Fotodatei {0} fehlgeschlagen: {1}"
				asResources(ResourceIndex.State) = "{0} von {1}"
				asResources(ResourceIndex.NoMatch) = "Keinen passenden Dateinamen gefunden"

				sFoundCulture = "de"
			Case Else
				ReDim asResources(6)
				asResources(ResourceIndex.ExceptionNoImages) = "The picture files listed on the command line are invalid"
				asResources(ResourceIndex.InfoImageChanged) = "The photo file {0} has been changed" ' {0} == current file
				asResources(ResourceIndex.AskSave) = "Do you want to save the changes?"
				asResources(ResourceIndex.SaveFailed) = "Saving the picture file failed"
				asResources(ResourceIndex.LoadFailed) = "Loading of the photo file {0} failed: {1}"
				asResources(ResourceIndex.State) = "{0} of {1}"
				asResources(ResourceIndex.NoMatch) = "No matching file name found"

				sFoundCulture = ""
		End Select
		Return asResources
	End Function


	Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase = Localization.LocalizationBase.LanguageResource
	''' <summary>Localisable application strings without controls.</summary>
	Private Shared ReadOnly _ResourceClassName As String = "FastDialog"

	Public Enum ResourceIndex
		ExceptionNoImages
		InfoImageChanged
		AskSave
		SaveFailed
		LoadFailed
		State
		NoMatch
	End Enum
	Private Shared _CurrentCultureName As String	' Current UI culture name our values use.
	''' <summary>Texts that can be localised.</summary>
	Private Shared _Resources() As String = LoadCurrentCulture()

	''' <summary>Loads the current culture.</summary>
	''' <returns>The array with the initial or loaded strings.</returns>
	Private Shared Function LoadCurrentCulture() As String()
		Dim sCultureName As String = My.Application.Culture.Name
		If _LocalizationBase IsNot Nothing Then
			' Get the localisation for the current UI culture without a forced change.
			Dim oLocalSection As INI.Section = _LocalizationBase.LoadResourceDataSection(sCultureName, _ResourceClassName)
			If oLocalSection IsNot Nothing Then
				_CurrentCultureName = sCultureName
				Return Localization.LanguageResourceBase.LoadLocalizationFromSection(oLocalSection, ResourceNames(), GetLocalResources(sCultureName, Nothing))
			End If
		End If
		' Either no resource manager available, or no section found, populate our resources with defaults.
		Return GetLocalResources(sCultureName, _CurrentCultureName)
	End Function

	''' <summary>Returns a list of resource names that can be localized within the ini file.</summary>
	''' <returns>The list of ini file localisable resources</returns>
	Public Shared Function ResourceNames() As String()
		Return System.Enum.GetNames(GetType(ResourceIndex))
	End Function

	''' <summary>Returns the section name that contains the resource strings of this class and form.</summary>
	''' <returns>The parameter' section name</returns>
	Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
		Return _ResourceClassName
	End Function
	''' <summary>Gets the cultures that are supported.</summary>
	Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
		Return New String() {"de", ""}
	End Function
	''' <summary>Gets the culture that's actually used for all the resources.</summary>
	Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
		If _CurrentCultureName Is Nothing Then
			' Values were never provided.
			If My.Application.Culture.Name.StartsWith("de") Then
				Return "de"
			End If
			Return "en"
		End If
		Return _CurrentCultureName
	End Function
	''' <summary>Gets the current cultures' values into the strings parameters.</summary>
	''' <param name="sCultureName">Translates only cultures that match this string. If null, checks always true.</param>
	''' <param name="ResourceNames">Translated resource names.</param>
	''' <param name="Values">Values translated on exit. When null the current values will be used.</param>
	''' <returns>True if sCultureName matched and the transfer was successful.</returns>
	Function GetCultureData(ByVal sCultureName As String, ByRef ResourceNames() As String, ByRef Values() As String) As Boolean Implements Localization.ILocalizationResource.GetCultureData
		ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
		If _Resources Is Nothing Then
			' Class not yet initialised.
			Values = LoadCurrentCulture()
		Else
			Values = CType(_Resources.Clone(), String())
		End If

		Return True	' If more than one language is provided, only return true if the requested culture was matched.
	End Function
	''' <summary>Sets the current cultures' values from the strings parameters.</summary>
	''' <param name="sCultureName">Translates only cultures that match this string.</param>
	''' <param name="ResourceNames">Translated resource names.</param>
	''' <param name="Values">Values to translate.</param>
	''' <returns>True if sCultureName matched and the transfer was successful.</returns>
	Function SetCultureData(ByVal sCultureName As String, ByVal ResourceNames() As String, ByVal Values() As String) As Boolean Implements Localization.ILocalizationResource.SetCultureData
		Dim sMyResourceNames() As String = [Enum].GetNames(GetType(ResourceIndex))
		Dim NewResources() As String = GetLocalResources(sCultureName, Nothing)
		For i As Int32 = 0 To ResourceNames.GetUpperBound(0)
			Dim iIndex As ResourceIndex
			If [Enum].TryParse(ResourceNames(i), iIndex) Then
				NewResources(iIndex) = Values(i)
			End If
		Next i

		_Resources = NewResources
		_CurrentCultureName = sCultureName

		Return True
	End Function
	''' <summary>Sets the current culture.</summary>
	''' <param name="sCultureName">The culture name to set to.</param>
	Sub SetCurrentCultureName(ByVal sCultureName As String) Implements Localization.ILocalizationResource.SetCurrentCultureName
		If _LocalizationBase IsNot Nothing Then
			' Get the localisation for the same class in an assembly with _ReStart, without a forced change.
			Dim oLocalSection As INI.Section = _LocalizationBase.LoadResourceDataSection(sCultureName, GetResourceClassName())
			If oLocalSection IsNot Nothing Then
				_Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(oLocalSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("en", Nothing))

				If _Resources IsNot Nothing Then
					_CurrentCultureName = sCultureName
					Return
				End If
			End If
		End If
		' Either no resource manager available, or no section found, populate our resources with defaults.
		_Resources = GetLocalResources(sCultureName, _CurrentCultureName)
	End Sub

#End Region

	Public Property Dirty As Boolean
		Get
			Return _Dirty
		End Get
		Set(ByVal value As Boolean)
			Select Case value
				Case False
					staDirty.Text = ""
				Case True
					staDirty.Text = "●"
			End Select
			_Dirty = value
		End Set
	End Property

	Private Function IsDirty() As Boolean
		If Not _Dirty Then
			Return True
		End If
		Dim bTop As Boolean = MyClass.TopMost
		Try
			MyClass.TopMost = False
			Dim s As String = String.Format(_Resources(1), _aFiles(_CurrentIndex))
			Select Case RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(1), _aFiles(_CurrentIndex).FullName) & " " & _Resources(2), "", RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.None, "")
				Case RenraRia.MessageBox.eButton.Yes
					If _Picture IsNot Nothing AndAlso Not _Picture.Save("") Then
						RenraRia.MessageBox.Message.Show(Me, _Resources(3), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
						Return False
					End If
					Dirty = False
					staDirty.Text = ""
					Return True
				Case RenraRia.MessageBox.eButton.No
					Dirty = False
					Return True
				Case Else
					' handle Cancel and when the user pressed Esc or closed the dialogue with the close button.
			End Select
			Return False
		Finally
			MyClass.TopMost = bTop
		End Try
	End Function


#Region "Close"

	Private Enum eWhat
		None
		ButtonIxteRio
		ButtonClose
	End Enum

	Private Sub btnIxteRio_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnIxteRio.Click
		_CloseAction = eWhat.None
		If Not IsDirty() Then
			Exit Sub
		End If
		' OK but only if successfully saved!
		_CloseAction = eWhat.ButtonIxteRio
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
	End Sub

	Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
		Select Case _CloseAction
			Case eWhat.None
				If Not IsDirty() Then
					e.Cancel = True
				Else
					' Must leave with Save because of successfully editing otherwise it's Cancel
					Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
				End If
			Case eWhat.ButtonIxteRio
			Case eWhat.ButtonClose
		End Select
	End Sub

	Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
		_CloseAction = eWhat.None
		If Not IsDirty() Then
			Exit Sub
		End If
		_CloseAction = eWhat.ButtonClose
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub
#End Region

	Private Sub ShowFile(ByVal iIndex As Integer)

		If Not IsDirty() Then
			Exit Sub
		Else
			Dirty = False
			' show nothing in case opening of picture fails
			PictureInfo.Picture = Nothing
			If _Picture IsNot Nothing Then
				_Picture.Dispose()
				_Picture = Nothing
			End If
			Try
				_Picture = New RenraRia.Picture.Picture(_aFiles(iIndex), False, False)
			Catch ex As Exception
				RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(4), _aFiles(iIndex).FullName) & " " & ex.Message, "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
			End Try
			PictureInfo.Picture = _Picture

			Status.Text = String.Format(_Resources(5), iIndex + 1, _aFiles.Count)
			_CurrentIndex = iIndex
			If iIndex = 0 Then
				btnFirst.Enabled = False
				btnFastLeft.Enabled = False
				btnLeft.Enabled = False
			ElseIf Not _aFiles.Count > 1 Then
				btnFirst.Enabled = False
				btnFastLeft.Enabled = False
				btnLeft.Enabled = False
			Else
				btnFirst.Enabled = True
				btnFastLeft.Enabled = True
				btnLeft.Enabled = True
			End If
			If iIndex = _aFiles.Count - 1 Then
				btnLast.Enabled = False
				btnFastRight.Enabled = False
				btnRight.Enabled = False
			ElseIf Not _aFiles.Count > 1 Then
				btnLast.Enabled = False
				btnFastRight.Enabled = False
				btnRight.Enabled = False
			Else
				btnLast.Enabled = True
				btnFastRight.Enabled = True
				btnRight.Enabled = True
			End If
		End If
	End Sub


	Private Sub Me_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
		Try
			PictureInfo.Picture = Nothing
		Catch
		End Try
		If _Picture IsNot Nothing Then
			_Picture.Dispose()
		End If
		_WinInit.Save()
	End Sub

	Private Sub btnFirst_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFirst.Click
		ShowFile(0)
	End Sub

	Private Sub btnLast_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLast.Click
		ShowFile(_aFiles.Count - 1)
	End Sub

	Private Sub btnFastLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFastLeft.Click
		Dim iIndex As Integer = _CurrentIndex - 10
		If iIndex < 0 Then iIndex = 0

		ShowFile(iIndex)
	End Sub

	Private Sub btnFastRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFastRight.Click
		Dim iIndex As Integer = _CurrentIndex + 10
		If iIndex >= _aFiles.Count Then iIndex = _aFiles.Count - 1

		ShowFile(iIndex)
	End Sub

	Private Sub btnLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLeft.Click
		Dim iIndex As Integer = _CurrentIndex - 1
		If iIndex < 0 Then iIndex = 0

		ShowFile(iIndex)
	End Sub

	Private Sub btnRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRight.Click
		Dim iIndex As Integer = _CurrentIndex + 1
		If iIndex >= _aFiles.Count Then iIndex = _aFiles.Count - 1

		ShowFile(iIndex)
	End Sub

	Private Sub btnGoTo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGoTo.Click
		If Not IsDirty() Then
			Exit Sub
		End If
		If String.IsNullOrEmpty(Status.Text) Then
			Exit Sub
		End If
		If IsNumeric(Status.Text) Then
			Dim iItem As Int32 = CInt(Status.Text) - 1
			If Not (iItem < 0 OrElse iItem >= _aFiles.Count) Then
				ShowFile(iItem)
				Exit Sub
			End If
			RenraRia.MessageBox.Message.Show(Me, _Resources(6), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
		Else
			Dim sSearch As String = Status.Text.Trim(""""c)
			For iItem As Int32 = _CurrentIndex + 1 To _aFiles.Count - 1
				If InStr(_aFiles(iItem).FullName, sSearch, CompareMethod.Text) > 0 Then
					ShowFile(iItem)
					Exit Sub
				End If
			Next iItem
			For iItem As Int32 = 0 To _CurrentIndex
				If InStr(_aFiles(iItem).FullName, sSearch, CompareMethod.Text) > 0 Then
					ShowFile(iItem)
					Exit Sub
				End If
			Next iItem
		End If
	End Sub

	Private Sub PictureInfo_IsChanged() Handles PictureInfo.IsDirty
		Dirty = True
	End Sub

	Private Sub FastDialog_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
		Select Case e.KeyData
			Case Keys.Escape
				Me.btnClose.Focus()
				Me.btnClose.PerformClick()
				e.SuppressKeyPress = True
				e.Handled = True
		End Select
	End Sub
End Class
