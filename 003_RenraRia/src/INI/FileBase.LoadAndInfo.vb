Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports RenraRia.Tools

Namespace INI
Partial Public Class FileBase
	Implements RenraRia.Localization.ILocalizationResource

#Region "Variables"

#Region "WatcherSuspend"
	''' <summary>
	''' Loads INI content from disk or memory, reloads it when the file changes, and reports counts,
	''' registry-based paths and metadata. The FileName setter reads the file bytes with retries,
	''' can make a .Bak copy, decodes the bytes and hands the text to LoadFromMemory, which splits
	''' it into Section objects filled with SplitLine keys. ReLoad and the watcher callback
	''' ReloadCheck both load a second instance through _InternLoad and move its sections into this
	''' one. They then rebind the active section, clear the dirty flag, and raise per-section and
	''' global autoload events. Setting WatcherSuspend toggles the watcher's events without
	''' releasing it, and the backing value changes even when no watcher exists.
	''' </summary>
	Protected Property WatcherSuspend As Boolean
		Get
			Return _WatcherSuspend
		End Get

		Set
			If Value = _WatcherSuspend Then Exit Property
			If _IOWatcher IsNot Nothing Then
				Try
					_IOWatcher.BeginInit()
					_IOWatcher.EnableRaisingEvents = Not Value
				Catch ex As Exception 'Caution: IO.FileSystemWatcher always throws an distant exeption of the type SystemException
				Finally
					_IOWatcher.EndInit()
				End Try
			End If
			_WatcherSuspend = Value
		End Set
	End Property
#End Region
#End Region

#Region "Initial/Terminate"
	Protected Overridable Function _InternLoad() As FileBase
		' Loading into a separate instance means a failed read leaves this object's sections
		' untouched, and callers check LoadSuccess before swapping content in.
		Return New FileBase(mv_sFile)
	End Function

	Public ReadOnly Property LoadSuccess As Boolean
		Get
			Return _LoadSuccess
		End Get
	End Property

	''' <summary>
	''' Points the active section at its counterpart in the current section list.
	''' </summary>
	Private Sub RebindActiveSection()
		If _ActiveSection Is Nothing Then Exit Sub
		' This is needed after the section list is replaced, because _ActiveSection still refers
		' to an object from the old list. The unnamed section is the leading block that
		' LoadFromMemory always puts at index 0, so it rebinds to _aSections(0).
		If String.IsNullOrEmpty(_ActiveSection.Name) Then
			_ActiveSection = If(_aSections.Count > 0, _aSections(0), Nothing)
		Else
			_ActiveSection = Me.Item(_ActiveSection.Name, False)
		End If
	End Sub

	Protected Sub ReloadCheck(sender As Object, e As IO.FileSystemEventArgs)
		' This is the FileSystemWatcher Changed handler. The lock serialises overlapping
		' notifications, and the timestamp test ignores events for writes that are not newer than
		' the content already held.
		SyncLock _LoadByEventSync
			Dim fTime As New FileInfo(e.FullPath)
			If _FileTime >= fTime.LastWriteTime Then Exit Sub
			Dim LoadFailure As Integer = 0
			Dim NewContent As FileBase
			' Up to five load attempts, 50 ms apart, cover a writer that still holds the file.
			' After the fifth failure the event is ignored and the current content is kept.
			Do
				NewContent = _InternLoad()
				If NewContent.LoadSuccess Then Exit Do
				NewContent = Nothing
				LoadFailure += 1
				If LoadFailure = 5 Then Exit Sub
				Threading.Thread.Sleep(50)
			Loop
			Dim OldSection As List(Of Section)
			OldSection = New List(Of Section)
			OldSection.AddRange(Me._aSections)
			Me._aSections.Clear()
			Dim aSect As Section() = CType(NewContent.Sections(VariantType.Array Or VariantType.Object), Section())
			For Idx As Integer = 0 To aSect.GetUpperBound(0)
				' Each new section is reparented before it is added, so its Parent points at this
				' object rather than at the temporary instance.
				aSect(Idx).Parent = Me
			Next
			Me._aSections.AddRange(aSect)
			RebindActiveSection()
			Me._FileTime = NewContent.SaveTime
			NewContent = Nothing
			' Clearing the dirty flag means unsaved local changes are replaced by the file's
			' contents, not merged with them.
			mv_bDirty = False
			Dim aSectIdx As Integer
			Dim aCurrSect As Section
			For aSectIdx = 0 To OldSection.Count - 1
				' Each old section is notified together with whatever section is now registered
				' under its name.
				aCurrSect = Me.Item(OldSection(aSectIdx).Name, True)
				OldSection(aSectIdx).OnAutoload(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad, OldSection(aSectIdx), aCurrSect))
			Next
			OldSection.Clear()
			RaiseEvent AutoLoaded(Me, New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad, Nothing))
		End SyncLock
	End Sub

	''' <summary>
	''' Unlike ReloadCheck, this method performs no timestamp test and no retry: the file is read
	''' once, and a failed load leaves everything unchanged. When a new name is given, the current
	''' content is first saved to the old file and then mv_sFile is switched.
	''' </summary>
	Public Sub ReLoad(Optional ByVal StrFileName As String = Nothing)
		If Not String.IsNullOrEmpty(StrFileName) Then
			Me.Save(False)
			mv_sFile = StrFileName
		End If
		Dim ReloadINI As FileBase = Me._InternLoad()
		If Not ReloadINI.LoadSuccess Then Exit Sub
		Dim OldSection As New List(Of Section)
		OldSection.AddRange(_aSections)
		_aSections.Clear()
		Dim NewSections As Section() = CType(ReloadINI.Sections(VariantType.Array Or VariantType.Object), Section())
		Dim aSectIdx As Integer
		For aSectIdx = 0 To NewSections.GetUpperBound(0)
			NewSections(aSectIdx).Parent = Me
		Next
		_aSections.AddRange(NewSections)
		RebindActiveSection()
		_FileTime = ReloadINI.SaveTime
		ReloadINI = Nothing
		mv_bDirty = False
		Dim CurrSect As Section
		For aSectIdx = 0 To OldSection.Count - 1
			CurrSect = Me.Item(OldSection(aSectIdx).Name, True)
			OldSection(aSectIdx).OnAutoload(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad, OldSection(aSectIdx), CurrSect))
		Next
		OldSection.Clear()
		RaiseEvent AutoLoaded(Me, New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad, Nothing))
	End Sub

#Region "Comment-Property"
	''' <summary>
	''' Returns comments.
	''' </summary>
	''' <value>
	''' Strings that start with the comment identifier ";"/"/"/"#" and are being used to comment other elements of the INI.
	''' </value>
	''' <returns>
	''' Returns the comment next to the identifier.
	''' </returns>
	Public ReadOnly Property Comment(ByVal Identifier As String) As String
		Get
			' Reads through the active section's default indexer. Without an active section it
			' raises the ErrorSectionNotSelected text (_Resources(2)) and returns an empty string.
			If _ActiveSection IsNot Nothing Then Return Me._ActiveSection(Identifier)
			[Error].Raise(-2147221497, _Resources(2), "", Identifier)
			Return ""
		End Get
	End Property
#End Region

#Region "CommentTabulator-Property"
	Public Property CommentTabulator() As Integer
		Get
			Return mv_lCommentTabulator
		End Get
		Set(ByVal Value As Integer)
			mv_lCommentTabulator = Value
		End Set
	End Property
#End Region

#Region "Count"
	''' <summary>
	''' Number of sections in current file instance.
	''' </summary>
	''' <returns>Number of sections in current file instance as integer.</returns>
	Public Function Count() As Integer
		Return (_aSections.Count)
	End Function
#End Region

#Region "KeyCount"
	''' <summary>
	''' Total keys number of all sections. Counts only keys but no comments and empty lines.
	''' </summary>
	''' <returns>Total keys number of all sections as integer.</returns>
	Public Function KeyCount() As Integer
		' Returning Nothing from an Integer function yields 0. Otherwise the Section.Count of
		' every section is summed.
		If _aSections Is Nothing Then Return Nothing
		Dim tmpReturn As Integer = 0
		Dim aSectionIdx As Integer
		For aSectionIdx = 0 To _aSections.Count - 1
			tmpReturn += _aSections.Item(aSectionIdx).Count
		Next
		Return tmpReturn
	End Function
#End Region

#Region "KeyCountEx"
	''' <summary>
	''' Total count of all entries of all sections.
	''' </summary>
	''' <param name="AllLines">Count of lines that are neither empty nor comment only.</param>
	''' <param name="Empty">Total empty lines count.</param>
	''' <param name="OnlyComments">Total lines count which contain comments only.</param>
	''' <returns>Total lines count as integer.</returns>
	Public Function KeyCountEx(ByRef AllLines As Integer, Optional ByRef Empty As Integer = 0, Optional ByRef OnlyComments As Integer = 0) As Integer
		' The ByRef outputs are reset first, so they never accumulate across calls. The return
		' value counts every entry of each Keys() array.
		If _aSections Is Nothing Then Return Nothing
		Dim tmpReturn As Integer = 0
		AllLines = 0
		Empty = 0
		OnlyComments = 0
		Dim CurrSectIdX As Integer
		Dim KeysOfSect() As Key
		Dim bIsCommentOnly As Boolean
		Dim bIsEmpty As Boolean
		Dim CurrKeyIdx As Integer
		For CurrSectIdX = 0 To _aSections.Count - 1
			KeysOfSect = _aSections(CurrSectIdX).Keys()
			If KeysOfSect Is Nothing OrElse KeysOfSect.Length = 0 Then Continue For
			tmpReturn += KeysOfSect.Length
			For CurrKeyIdx = 0 To KeysOfSect.GetUpperBound(0)
				With KeysOfSect(CurrKeyIdx)
					bIsCommentOnly = .IsCommentOnly
					bIsEmpty = .IsEmpty
					' CInt(True) is -1 in Visual Basic, so subtracting it adds one for each
					' matching key. A key that is both comment-only and empty counts in both
					' outputs. For example, three keys, one comment-only and one empty, give a
					' return of 3 and AllLines of 1.
					OnlyComments -= CInt(bIsCommentOnly)
					Empty -= CInt(bIsEmpty)
					If bIsCommentOnly Or bIsEmpty Then Continue For
					AllLines += 1
				End With
			Next
		Next
		Return tmpReturn
	End Function
#End Region

#Region "CopyRight"
	Public Function CopyRight() As String
		Return Me.mv_Copyright
	End Function
#End Region

#Region "Create"
	Public Function Create(ByVal NewFile As String) As Boolean
		' This only acts while no file is attached (mv_sFile is empty); otherwise it returns its
		' default False without raising. A missing file is first written with a short header, and
		' then the FileName setter loads it. Success is judged by whether [Error].Count grew, so
		' any error raised during the load, such as the read-only warning, makes it return False.
		Dim errCount As Integer = [Error].Count()
		Create = False
		If String.IsNullOrEmpty(mv_sFile) Then
			If Not IO.File.Exists(NewFile) Then
				Try
					' The header is ':' plus the file name and a line feed, then fixed characters
					' and the current year, ending in CR LF, written with Encoding.Default.
					Dim strContent As String = ":" & Path.GetFileName(NewFile) & Chr(&HA) & Chr(169) & ChrW(&H529) & ChrW(&H31A) & ChrW(&H471) & "1995-" & Year(Now) & Chr(&HD) & Chr(&HA)
					IO.File.WriteAllText(NewFile, strContent, Encoding.Default)
				Catch ex As Exception
					[Error].Raise(-2147221496, ex.Message, "", NewFile)
					Return False
				End Try
			End If
			Me.FileName = NewFile
			If [Error].Count() = errCount Then OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Create, Nothing)) : Return True
			Return False
		End If
	End Function

	''' <summary>
	''' Creates a INI file if possible
	''' </summary>
	''' <param name="NewFile">Filename to create</param>
	''' <returns>Returns true if creation was successful, otherwise false</returns>
	Public Shared Function CreateINI(ByVal NewFile As String) As Boolean
		' This Shared variant refuses an empty path or an existing file, writes the same header,
		' and reports failure only through its return value, without raising or loading.
		If String.IsNullOrEmpty(NewFile) OrElse IO.File.Exists(NewFile) Then Return False

		Try
			Dim strContent As String = ":" & Path.GetFileName(NewFile) & Chr(&HA) & Chr(169) & ChrW(&H529) & ChrW(&H31A) & ChrW(&H471) & "1995-" & Year(Now) & Chr(&HD) & Chr(&HA)
			IO.File.WriteAllText(NewFile, strContent, Encoding.Default)
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
#End Region

#Region "Creation"
	Public Property CreationDate() As Date
		Get
			Return Me.mv_CreationDate
		End Get
		Set(ByVal Value As Date)
			' Only assigning a date sets mv_bCreationDateUse; reading the property leaves the flag
			' alone.
			Me.mv_CreationDate = Value
			Me.mv_bCreationDateUse = True
		End Set
	End Property
#End Region

#Region "FFPath"
	Public Function FFPath() As String
		' Returns the first non-empty path found in a fixed series of registry values. A Static
		' local in an instance method is kept per instance, and the cache only short-circuits once
		' a non-empty path has been found, so failed lookups repeat on every call.
		Static CachedPath As String = Nothing
		If Not String.IsNullOrEmpty(CachedPath) Then Return CachedPath

		' The lookup order is the 32-bit registry view under HKLM, then the native HKLM key, then
		' HKCU.
		CachedPath = RegFF("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Team Fruitfly", "PathName", Nothing)
		If Not String.IsNullOrEmpty(CachedPath) Then Return CachedPath
		CachedPath = RegFF("HKEY_LOCAL_MACHINE\SOFTWARE\Team Fruitfly", "PathName", Nothing)
		If Not String.IsNullOrEmpty(CachedPath) Then Return CachedPath
		CachedPath = RegFF("HKEY_CURRENT_USER\Software\Team Fruitfly", "PathName", Nothing)
		If Not String.IsNullOrEmpty(CachedPath) Then Return CachedPath
		CachedPath = RegFF("", "PathSoftware", Nothing)
		If Not String.IsNullOrEmpty(CachedPath) Then Return CachedPath
		CachedPath = RegFF("", "PathSoftware", Nothing)
		If String.IsNullOrEmpty(CachedPath) Then GoTo 1
		Try
			' The PathSoftware value is cut before a fixed marker text and the separator just
			' before it. If the marker is absent, IndexOf gives -1, Substring gets a length of -2
			' and throws, and the lookup continues with the next fallback.
			CachedPath = CachedPath.Substring(0, CachedPath.IndexOf("Fruitfly", StringComparison.Ordinal) - 1)
		Catch
			GoTo 1
		End Try
		Return CachedPath
1:		CachedPath = RegFF("", "PathName", Nothing)
		If Not String.IsNullOrEmpty(CachedPath) Then Return CachedPath
		' The last fallback is a data-file path from HKCU, trimmed to the part before its Ini
		' subfolder suffix (matched case-insensitively). An empty value is returned as it is, and
		' a value without the suffix makes the Substring throw, yielding Nothing.
		CachedPath = RegFF("HKEY_CURRENT_USER\Software\ALRITRA Software\Free Fillet", "FilePath", vbNullString)
		If String.IsNullOrEmpty(CachedPath) Then Return CachedPath
		Try
			CachedPath = CachedPath.Substring(0, CachedPath.IndexOf("\Ini\FreeFile", StringComparison.OrdinalIgnoreCase))
		Catch
			CachedPath = Nothing
		End Try
		Return CachedPath
	End Function

	Public Function FFDataPath() As String
		' Prefers the data-file path value from HKCU and falls back to FFPath.
		Dim DataPath As String = RegFF("HKEY_CURRENT_USER\Software\ALRITRA Software\Free Fillet", "FilePath", vbNullString)
		If String.IsNullOrEmpty(DataPath) Then DataPath = Me.FFPath
		Return DataPath
	End Function

	Protected Function RegFF(ByVal Klasse As String, ByVal Name As String, ByVal Fallback As String) As String
		Dim varRet As String
		Try
			' Registry.GetValue returns Nothing for a missing key and Fallback for a missing value
			' under an existing key. A non-string value becomes Nothing through TryCast, and any
			' exception, such as one from a malformed key name, also yields Nothing.
			varRet = TryCast(My.Computer.Registry.GetValue(Klasse, Name, Fallback), String)
		Catch exNull As NullReferenceException
			Return Nothing
		Catch ex As Exception
			Return Nothing
		End Try
		Return varRet
	End Function
#End Region

#Region "Filename"
	''' <summary>
	''' Load the INI file.
	''' </summary>
	''' <value>File to be loaded as String.</value>
	''' <returns>Loaded file name as String (Variant).</returns>
	Public Overridable Property FileName As String
		Get
			Return Me.mv_sFile
		End Get

		Set(ByVal Value As String)
			Static StrCommentId As String = ""
			' A FileBase loads a file only once; when mv_sFile is already set, ErrorOneInstance
			' (_Resources(8)) is raised and nothing changes. _LoadSuccess is reset first and set
			' True only at the very end, so every early Return leaves it False.
			If String.IsNullOrEmpty(mv_sFile) Then
				_LoadSuccess = False
				If IO.File.Exists(Value) Then
					Me.mv_sFile = Value
					Dim fiFile As New FileInfo(Value)
					' The last write time is taken before reading, and ReloadCheck later compares
					' change notifications against it.
					Me._FileTime = fiFile.LastWriteTime

					If Me.mv_bReadOnly = False Then
						Try
							' Unless the file was opened read-only, a read-only file or a full
							' drive raises ErrorNoWriteMode (_Resources(3)), as does any failure
							' of this check. Loading still continues afterwards.
							If fiFile.IsReadOnly OrElse My.Computer.FileSystem.GetDriveInfo(Value).TotalFreeSpace = 0 Then [Error].Raise(-2147221495, _Resources(3), StrCommentId, Value)
						Catch ex As Exception
							[Error].Raise(-2147221495, _Resources(3), StrCommentId, Value)
						End Try
					End If

					Dim ReadTryCounter As Integer = 0
					Dim strContent() As Byte
					Dim Blocks As Integer
					Dim Remaining As Integer
					Dim BufferCounter As Integer
					Do
						Try
							' FileShare.Read admits other readers but fails with an IOException
							' while another process holds write access; that case is retried
							' below.
							Using oStr As New FileStream(Value, FileMode.Open, FileAccess.Read, FileShare.Read, 4096)
								Dim Length As Integer = CInt(oStr.Length)
								ReDim strContent(Length - 1)
								Dim bufferindex As Integer = 0
								' Reads in 4096-byte blocks: a 10000-byte file gives Blocks =
								' 10000 >> 12 = 2 and Remaining = 10000 Mod 4096 = 1808, and 2 *
								' 4096 + 1808 = 10000.
								Blocks = Length >> 12
								Remaining = Length Mod &H1000
								Try
									For BufferCounter = 0 To Blocks - 1
										oStr.Read(strContent, bufferindex, &H1000)
										bufferindex += &H1000
									Next
									If Remaining > 0 Then oStr.Read(strContent, bufferindex, Remaining)
									' Exit Do leaves the retry loop after a complete read, and the
									' Finally block and Using still close the stream.
									Exit Do
								Catch ex As Exception
									' A failure while reading raises ErrorFileWriting
									' (_Resources(4)) with the exception text and abandons the
									' load.
									[Error].Raise(-2147221496, _Resources(4) & vbNewLine & ex.Message, StrCommentId, mv_sFile)
									Return
								Finally
									oStr.Close()
								End Try
							End Using
						Catch myex As IO.IOException
							' An IOException is retried up to 15 times, 10 ms apart, before
							' ErrorFileCantOpen (_Resources(5)) is raised. Any other exception
							' raises that error at once.
							ReadTryCounter += 1
							If ReadTryCounter = 15 Then [Error].Raise(-2147221496, _Resources(5) & vbNewLine & myex.Message, StrCommentId, Value) : Return
							System.Threading.Thread.Sleep(10)
						Catch ex As Exception
							[Error].Raise(-2147221496, _Resources(5) & vbNewLine & ex.Message, StrCommentId, Value)
							Return
						End Try
					Loop
					If Me.mv_bBackup Then
						Try
							' The backup keeps the file name, replaces the extension with Bak and
							' overwrites any older copy. A failed copy raises
							' ErrorBackupNotCreated (_Resources(6)), but loading proceeds.
							My.Computer.FileSystem.CopyFile(Value, Path.ChangeExtension(Value, "Bak"), True)
						Catch ex As Exception
							[Error].Raise(-2147221496, _Resources(6), StrCommentId, Value)
						End Try
					End If
					' Decode turns the bytes into text, and the load is marked successful only
					' after parsing.
					LoadFromMemory(Decode(strContent))
					_LoadSuccess = True
				Else
					' A missing file raises ErrorFileNotExist (_Resources(7)) and leaves mv_sFile
					' empty, so another name can still be tried.
					[Error].Raise(-2147221494, _Resources(7), StrCommentId, Value)
				End If
			Else
				[Error].Raise(-2147221493, _Resources(8), StrCommentId, Value)
			End If
		End Set
	End Property

	Public Overridable Sub LoadFromMemory(ByVal Source As String)
		' Replaces all sections with those parsed from Source. The text is split at every line
		' break followed by '[', so each chunk begins with a section header, and the prepended
		' newline lets a header on the very first line split too. The first chunk is the text
		' before any header and becomes an unnamed section, so the list always has at least one
		' entry.
		Dim Content As String = vbNewLine & Source
		Dim aLines As String()
		Dim aElems As String()
		Dim SectIdx As Integer
		' Example: 'a=1' CRLF '[S]' CRLF 'k=v' becomes the chunks {CRLF 'a=1', 'S]' CRLF 'k=v'}.
		' The first yields an unnamed section with key a=1, and the second a section S with key
		' k=v.
		aLines = Content.Split(New String() {vbNewLine & "["}, StringSplitOptions.None)
		For SectIdx = 0 To _aSections.Count - 1
			Dim oldParent As FileBase = _aSections.Item(SectIdx).Parent
			' Old sections are detached only if they still point to this object, which leaves
			' sections that another FileBase has taken over alone.
			If oldParent Is Me Then _aSections.Item(SectIdx).Parent = Nothing
		Next
		_aSections.Clear()
		Dim CurrSect As Section
		_aSections.Capacity = aLines.Length
		For SectIdx = 0 To aLines.GetUpperBound(0)
			CurrSect = New Section([Error], Me)
			_aSections.Add(CurrSect)
			With CurrSect
				.INIType = mv_lType
				aElems = aLines(SectIdx).Split(New String() {vbNewLine}, StringSplitOptions.None)
				If aElems Is Nothing OrElse aElems.Length <= 0 Then Continue For
				' Element 0 of each chunk is the rest of the header line, and the name is the text
				' before ']'; anything after ']' on that line is ignored. Without ']', the name is
				' not set.
				Dim BraceIdx As Integer = aElems(0).IndexOf("]"c)
				If BraceIdx > -1 Then ._Name = aElems(0).Substring(0, BraceIdx)
				Dim LoopIdx As Integer
				' Every following line, blank ones included, becomes a key in order, so empty
				' lines and comment lines are kept.
				For LoopIdx = 1 To aElems.GetUpperBound(0)
					.AddKeyInternal(SplitLine(aElems(LoopIdx)))
				Next
			End With
		Next
		_aSections.TrimExcess()
		If _aSections.Count <= 0 Then
			_ActiveSection = Nothing
		Else
			' The leading block at index 0 becomes the active section.
			_ActiveSection = _aSections.Item(0)
		End If
	End Sub

	Public Overridable Sub LoadFromMemory(ByVal Source As Byte())
		' Byte input goes through the same Decode that file loading uses.
		LoadFromMemory(Decode(Source))
	End Sub
#End Region
#End Region

#Region "ResourceRefs"

#End Region
End Class
End Namespace
