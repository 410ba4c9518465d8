Option Explicit On
Option Strict On
Option Compare Binary

Imports IO = System.IO
Imports Text = System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports TP = System.Threading.Thread
Imports Microsoft.VisualBasic.CompilerServices

Imports RenraRia.Localization

Namespace INI
Partial Public Class FileBase
	Implements ILocalizationResource

#Region " ILocalizationResource "

	''' <summary>
	''' Supplies the localized message table of FileBase and the machinery that saves and reloads
	''' the file automatically. GetLocalResources returns a built-in array with one entry per
	''' ResourceIndex member. LoadResources and SetCurrentCultureName prefer a section from the
	''' shared language resource and fall back to that built-in array, while the
	''' ILocalizationResource members read or replace _Resources, which is indexed by ResourceIndex.
	''' OnModified marks the object dirty and restarts a System.Timers.Timer whose Elapsed handler
	''' saves and then removes the timer; AutoLoad attaches a FileSystemWatcher whose Changed events
	''' run ReloadCheck. Text and bytes are converted through code page 1252.
	''' </summary>
	Public Shared Function GetLocalResources(Culture As String, ByRef CurrentCultureName As String) As String()

		Select Case Left(Culture, 2)
			Case ""
				CurrentCultureName = ""
				Return New String() {
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	""}
			Case Else
				CurrentCultureName = ""
				Return New String() {
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	"",
	""}
		End Select
	End Function

	Private Shared Function LoadResources() As String()

		Dim DS As Section
		Dim CultureName As String

		_LocalizationBase = LocalizationBase.LanguageResource
		' The culture comes from the application's culture setting.
		CultureName = My.Application.Culture.Name

		If _LocalizationBase IsNot Nothing Then
			DS = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
		Else
			DS = Nothing
		End If

		If DS IsNot Nothing Then
			_CurrentCultureName = CultureName
			' A language resource section for this class is read using the enum names, with the
			' built-in table passed along for the same culture.
			Return LanguageResourceBase.LoadLocalizationFromSection(DS, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
		Else
			' Without such a section the built-in table is used, and the culture name it reports
			' is written to _CurrentCultureName through the ByRef parameter.
			Return GetLocalResources(CultureName, _CurrentCultureName)
		End If

	End Function

	Public Shared Function ResourceNames() As String()
		' The names come in declaration order, which matches each entry's index in _Resources.
		Return System.Enum.GetNames(GetType(ResourceIndex))
	End Function

	Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
		Return _ResourceClassName

	End Function

	Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
		Return New String() {"", ""}

	End Function

	Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
		If _CurrentCultureName IsNot Nothing Then
			Return _CurrentCultureName
		Else
			If System.Globalization.CultureInfo.CurrentCulture.Name.StartsWith("") Then
				Return ""
			Else
				Return ""
			End If
		End If
	End Function

	Private Function GetCultureData(Culture As String, ByRef CodeName() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData

		CodeName = System.Enum.GetNames(GetType(ResourceIndex))
		If _Resources Is Nothing Then
			Values = GetLocalResources(GetCurrentCultureName(), Nothing)
		Else
			' Clone hands out a copy, so callers cannot change the live table through Values.
			Values = CType(_Resources.Clone, String())
		End If

		Return True
	End Function

	Private Function SetCultureData(Culture As String, CodeName() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData

		Dim EnumNames() As String = System.Enum.GetNames(GetType(ResourceIndex))
		Dim LocalResources() As String = GetLocalResources(Culture, Nothing)
		Dim Result As ResourceIndex

		' Starts from the built-in table for the culture and overwrites only the entries whose
		' code name parses as a ResourceIndex member; unknown names are skipped. Values must have
		' at least as many entries as CodeName.
		For Index As Integer = 0 To CodeName.GetUpperBound(0)
			If System.Enum.TryParse(CodeName(Index), Result) Then
				LocalResources(CInt(Result)) = Values(Index)
			End If
		Next

		_CurrentCultureName = Culture
		_Resources = LocalResources

		Return True
	End Function

	Private Sub SetCurrentCultureName(Culture As String) Implements ILocalizationResource.SetCurrentCultureName

		Dim DS As Section

		If _LocalizationBase IsNot Nothing Then
			DS = _LocalizationBase.LoadResourceDataSection(Culture, GetResourceClassName())
		Else
			DS = Nothing
		End If

		If DS IsNot Nothing Then
			' A section found for the culture supplies the whole table; otherwise the built-in
			' table is used.
			_Resources = LanguageResourceBase.LoadLocalizationFromSection(DS, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(System.String.Empty, Nothing))
			If _Resources IsNot Nothing Then
				_CurrentCultureName = Culture
				Return
			End If
		End If

		_Resources = GetLocalResources(Culture, _CurrentCultureName)
	End Sub

#End Region


#Region " Mitteilungen "

#Region " Events "

#End Region

	Protected Friend Sub OnModified(e As INIEventArgs)

		' The dirty flag is set before the timer is started and Modified is raised, so the timer
		' and the handlers already see the change. While AutoSave is on, each call restarts the
		' save countdown.
		mv_bDirty = True
		EnableSaveTimer()
		RaiseEvent Modified(Me, e)
	End Sub

	Protected Friend Sub OnSectionNotFound(e As INIEventArgs)
		RaiseEvent SectionNotFound(Me, e)
	End Sub

	Overridable Sub About()

		System.
		Windows.Forms.MessageBox.Show(_Resources(0) & "
	" & mv_Copyright & System.Environment.NewLine & _Resources(1) & "
	" & Version().ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Information)

	End Sub

#Region " Backup "

	Public Property Backup As Boolean
		Get
			Return mv_bBackup
		End Get
		Set(ByVal value As Boolean)
			mv_bBackup = value
		End Set
	End Property

#End Region
#Region " Decode "

	Protected Overridable Function XEncode(ByVal Data As String) As Byte()

		' XEncode and Encode both map text to Windows-1252 bytes, while XDecode returns its input
		' unchanged.
		Return Text.Encoding.GetEncoding(1252).GetBytes(Data)
	End Function

	Protected Overridable Function XDecode(ByVal Data() As Byte) As Byte()

		Return Data
	End Function

	Protected Overridable Function Decode(ByVal Data() As Byte) As String

		' Every decode resets the CodeType field to UnCoded directly, without going through the
		' property, so IsChanged is not touched. Windows-1252 is single-byte, so each byte becomes
		' one character.
		mv_CodeType = INI.CodeType.UnCoded
		Return Text.Encoding.GetEncoding(1252).GetString(Data)
	End Function

	Protected Overridable Function Encode(ByVal Data As String, ByVal CodeMode As CodeType) As Byte()

		' CodeMode is not used here, but overrides receive it.
		Return Text.Encoding.GetEncoding(1252).GetBytes(Data)
	End Function

#End Region
#Region " Code "

	Public Property CodeType As CodeType
		Get
			Return mv_CodeType
		End Get
		Set(ByVal value As CodeType)
			' Values outside the four listed members are ignored silently, and only an actual
			' change sets IsChanged.
			Select Case value
				Case INI.CodeType.UnCoded, INI.CodeType.Code1, INI.CodeType.Code2, INI.CodeType.Code3
					If Not mv_CodeType = value Then
						mv_CodeType = value
						IsChanged = True
					End If
			End Select
		End Set
	End Property

#End Region
#Region " Sender "

#End Region

#Region " Local Constants "

#End Region

#Region " Local Resources "

#End Region

#End Region
#Region " Save Timer "

	Property SaveInterval As Integer
		Get
			' The interval is stored in milliseconds and exposed in seconds: setting 30 stores
			' 30000, and reading gives 30 back.
			Return CInt(_SaveInterval / 1000)
		End Get
		Set(ByVal value As Integer)

			' The multiplication is outside the Try, so values above 2147483 seconds overflow
			' Integer and throw OverflowException.
			_SaveInterval = (value * 1000)

			Try
				If _Timer IsNot Nothing Then
					' A zero or negative interval makes Timer.Interval throw; the empty Catch
					' swallows that and also skips the AutoSaveIntervalModified event.
					_Timer.Interval = _SaveInterval
				End If

				RaiseEvent AutoSaveIntervalModified(Me, New INIEventArgs(INIEventArgs.EventCreator.INIFile, INIEventArgs.EventAction.SaveIntervalModified, Nothing))
			Catch
			End Try
		End Set
	End Property

	Property AutoSave As Boolean
		Get
			Return _AutoSave
		End Get
		Set(ByVal value As Boolean)

			If value <> _AutoSave Then
				_AutoSave = value
				' Turning AutoSave on with unsaved changes saves at once and starts the timer.
				' Turning it on with nothing dirty, or turning it off, removes the timer.
				If value = True AndAlso mv_bDirty Then
					SaveIfDirty()
					EnableSaveTimer()
				Else
					DisableSaveTimer()
				End If

				RaiseEvent AutoSaveModified(Me, New INIEventArgs(INIEventArgs.EventCreator.INIFile, INIEventArgs.EventAction.AutoSaveModified, Nothing))
			End If
		End Set
	End Property

	''' <summary>
	''' This is the timer callback, and it runs on a thread-pool thread. The timer is removed only
	''' when there are no sections or after a successful Save; while saving is skipped or fails, the
	''' auto-resetting timer fires again every interval.
	''' </summary>
	Protected Sub SaveIfDirty(ByVal Sender As Object, ByVal e As Timers.ElapsedEventArgs)

		Dim c As Integer = _aSections.Count,
			I As Integer = 0

		If c = I Then
			DisableSaveTimer()
			Exit Sub
		End If

		If Not _AutoSave Then
			' Save Flag not set!
			Exit Sub
		End If

		If Not IsChanged Then
			' Nothing to save!
			Exit Sub
		End If

		If String.IsNullOrEmpty(mv_sFile) Then
			' File has no name!
			Exit Sub
		End If

		If Not Save(False) Then
			Exit Sub
		End If

		DisableSaveTimer()
	End Sub

	Protected Sub SaveIfDirty()

		' Performs the same checks as the timer callback but leaves the timer as it is; the
		' AutoSave setter calls this and then starts the timer itself.
		Dim c As Integer = _aSections.Count,
			I As Integer = 0

		If c = I Then
			DisableSaveTimer()
			Exit Sub
		End If

		If Not _AutoSave Then
			' Save Flag not set!
			Exit Sub
		End If

		If Not IsChanged Then
			' Nothing to save!
			Exit Sub
		End If

		If String.IsNullOrEmpty(mv_sFile) Then
			' File has no name!
			Exit Sub
		End If

		Save(False)
	End Sub

	Protected Sub EnableSaveTimer()

		If Not _AutoSave Then
			Exit Sub
		End If

		SyncLock _TimerDeInstall
			If _Timer IsNot Nothing Then
				' Stopping and restarting an existing timer restarts its countdown, so saving
				' waits until edits pause. With a 5 s interval, edits at 0 s and 3 s produce one
				' save near 8 s.
				_Timer.Stop()
				_Timer.AutoReset = True
			Else
				' A new timer uses the current _SaveInterval, and System.Timers.Timer auto-resets
				' by default.
				_Timer = New System.Timers.Timer(_SaveInterval)
				AddHandler _Timer.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf SaveIfDirty)
			End If
			_Timer.Start()
		End SyncLock
	End Sub

	Protected Sub DisableSaveTimer()

		SyncLock _TimerDeInstall
			If _Timer IsNot Nothing Then
				_Timer.Stop()
				' RemoveHandler with a fresh delegate works because delegates compare equal when
				' their target and method match.
				RemoveHandler _Timer.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf SaveIfDirty)
				_Timer.Close()
				_Timer.Dispose()
				' Setting the field to Nothing makes the next EnableSaveTimer build a new timer.
				_Timer = Nothing
			End If
		End SyncLock
	End Sub

#End Region
#Region " Save Time "

	ReadOnly Property SaveTime As Date
		Get
			' Holds the file's last write time taken at load or reload, which ReloadCheck uses to
			' skip notifications that are not newer.
			Return _FileTime
		End Get
	End Property

#End Region
#Region " File Watcher "

	Property AutoLoad As Boolean
		Get
			Return _AutoLoad
		End Get
		Set(ByVal value As Boolean)

			' Only a real change creates or releases the watcher and raises AutoLoadModified.
			If value <> _AutoLoad Then
				_AutoLoad = value
				Select Case value
					Case True
						CreateFileWatcher()
					Case False
						ReleaseFileWatcher()
				End Select
			Else
				Exit Property
			End If

			RaiseEvent AutoLoadModified(Me, New INIEventArgs(INIEventArgs.EventCreator.INIFile, INIEventArgs.EventAction.AutoLoadModified, Nothing))
		End Set
	End Property

	Protected Sub CreateFileWatcher()

		' Without a file name nothing is watched, and _AutoLoad keeps the value already set.
		If String.IsNullOrEmpty(mv_sFile) Then
			Exit Sub
		End If

		SyncLock _SyncIOWatcher
			' An existing watcher is reused, so the ReloadCheck handler is attached only once.
			If _IOWatcher Is Nothing Then
				_IOWatcher = New System.IO.FileSystemWatcher
				AddHandler _IOWatcher.Changed, New System.IO.FileSystemEventHandler(AddressOf ReloadCheck)
			End If

			Try
				_IOWatcher.BeginInit()
				' The watcher covers the file's folder, filtered to its file name, and
				' BeginInit/EndInit apply these settings together.
				_IOWatcher.Path = System.IO.Path.GetDirectoryName(mv_sFile)
				_IOWatcher.Filter = System.IO.Path.GetFileName(mv_sFile)
				_IOWatcher.EnableRaisingEvents = True
			Finally
				_IOWatcher.EndInit()
			End Try
		End SyncLock
	End Sub

	Protected Sub ReleaseFileWatcher()

		If _IOWatcher Is Nothing Then
			Exit Sub
		End If

		SyncLock _SyncIOWatcher
			Try
				_IOWatcher.BeginInit()
				_IOWatcher.EnableRaisingEvents = False
				' Detaching the handler while events are disabled stops further ReloadCheck calls
				' from this watcher.
				RemoveHandler _IOWatcher.Changed, New System.IO.FileSystemEventHandler(AddressOf ReloadCheck)
			Finally
				_IOWatcher.EndInit()
			End Try

			_IOWatcher.Dispose()
			' Dropping the disposed watcher makes CreateFileWatcher build a new one next time.
			_IOWatcher = Nothing
		End SyncLock
	End Sub

#End Region

End Class
End Namespace
