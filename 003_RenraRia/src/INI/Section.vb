' Holds one INI section as an ordered list of Key objects and offers lookup, typed reading and
' writing, insertion, moving, sorting, trimming and deletion of those keys. Lookups run through
' KeyPos, which for Standard and Windows sections returns at most one position and for FixFoto
' sections returns every position of a repeated name, so many members behave differently per
' section type. Each member that adds or replaces a key subscribes KeyDirty to its Dirty event,
' removals unsubscribe it, and edits report through OnChange, which sets the dirty flag and
' forwards to the parent file when one is attached. Error texts come from a shared string table
' indexed by ResourceIndex, filled once when the type is initialized and replaceable through the
' ILocalizationResource members.
Option Explicit On
Option Strict On
Option Infer Off

Imports RenraRia.Localization
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace INI
''' <summary>
''' Represents a INI Section and his Keys
''' </summary>
<System.Diagnostics.DebuggerDisplay("INI.Section({Name}): Count = {Count}")>
Partial Public Class Section
	Implements ICloneable, IComparable, IComparable(Of Section), ILocalizationResource

	''' <summary>
	''' Raised by OnAutoload with the parent file, not this section, as the sender.
	''' </summary>
	Public Event AutoLoad(ByVal sender As Object, ByVal e As INIEventArgs)
	''' <summary>
	''' Pointer to the errorstructure
	''' </summary>
	Public [Error] As ErrorContainer ' ErrorContainer
	Dim mv_sSection As String = "" ' Section Name
	Dim mv_lType As INI.Typ = INI.Typ.Standard ' INI Type
	''' <summary>
	''' Keys in file order; the list position is what the index-based members, KeyPos, KeyMove and
	''' the sort ranges refer to.
	''' </summary>
	Dim _aKeys As New List(Of Key) ' Keys
	''' <summary>
	''' Set by every OnChange call and cleared only by assigning IsChanged = False.
	''' </summary>
	Dim mv_bDirty As Boolean = False ' Has Changed
	''' <summary>
	''' Start index for the next KeyPos scan in Standard and Windows sections; it keeps the index of
	''' the last hit so a lookup of the same or a later key stops early.
	''' </summary>
	Dim mv_lSearchPos As Integer = 0
	''' <summary>
	''' One instance is reused by every KeyFind call, which overwrites its Name and RegExp before
	''' building the predicate.
	''' </summary>
	Dim mv_Search As New KeySearch ' Holds the searchterms (Find)
	''' <summary>
	''' Use this as storage for your own use.
	''' Not used by this class and only used as storage place.
	''' </summary>
	Public Tag As Object = Nothing ' Tag for other use
	Dim _Parent As FileBase = Nothing
	''' <summary>
	''' Kept in step with _Parent by the constructor, setParent and the Parent setter; OnChange and
	''' the Name setter test it before calling the parent.
	''' </summary>
	Private bParent As Boolean = False

	''' <summary>
	''' Numbers are written and parsed with en-US formatting, so 1.5 is stored as "1.5" whatever the
	''' machine culture is, and KeyExt reads it back the same way.
	''' </summary>
	Private Shared _USProvider As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")

#Region "Localization"

	''' <summary>
	''' Passed to the language resource lookup as the class name under which this class's strings
	''' are stored.
	''' </summary>
	Private Shared ReadOnly _ResourceClassName As String = ""

	''' <summary>
	''' The numeric values index the resource string arrays and the names serve as resource keys;
	''' GetLocalResources must return one string per member in this order.
	''' </summary>
	Public Enum ResourceIndex
		ErrorKeyNotFound = 0
		ErrorWrongFileType = 1
		ErrorKeyIndexOutOfRange = 2
		ErrorNoKeyArraysSupported = 3
		ErrorWrongDataType = 4
		Value = 5
	End Enum

	''' <summary>
	''' Application-wide resource source; while it is Nothing only the built-in strings are used.
	''' </summary>
	Private Shared WithEvents _LocalizationBase As LanguageResourceBase = LocalizationBase.LanguageResource

	''' <summary>
	''' Gets the built-in resource strings of the class for the given culture.
	''' This method supports "Minimal Localization", and does not involve the main language files.
	''' </summary>
	''' <param name="CultureName"></param>
	''' <returns>Resource strings</returns>
	''' <remarks></remarks>
	Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef FoundCulture As String) As String()
		' Left returns the whole string when it is shorter than two characters, so "de-AT" selects
		' German while "" or "d" fall through to English.
		Select Case Left(CultureName, 2)
			Case "de"
				FoundCulture = "de"
				Return New String() {"Fehler! Variable %1 nicht in Section %2 vorhanden.", "Fehler! INI Dateityp in Konflikt: [%1]", "Fehler! Variablen Index %1 ist außerhalb des Indexbereiches in Section %2", "Key-Arrays sind für diesen Dateityp nicht unterstützt.", "Keine Untertützter Datentype.", "Wert"}
			Case Else
				' ReDim on the function's own return variable creates the six-element array that
				' is returned implicitly at End Function.
				ReDim Preserve GetLocalResources(5) ' Default  Count = 6
				Dim aRes As String() = GetLocalResources
				aRes(0) = "Error! Key %1 not found in section %2"
				aRes(1) = "Error! Wrong INI File Type: [%1]"
				aRes(2) = "Error! Key index %1 is out of range in section %2"
				aRes(3) = "Keys arraies are not supported for this file type."
				aRes(4) = "No supported Data Type: [%1]"
				aRes(5) = "Value"
				' An empty culture name marks the built-in English default.
				FoundCulture = ""
		End Select
	End Function

	''' <summary>
	''' Runs once from the _Resources initializer; it prefers a section from the application's
	''' resource file for the current culture and otherwise uses the built-in strings.
	''' </summary>
	Private Shared Function LoadLanguageResources() As String()
		Dim myData As Section

		Dim CultureName As String = My.Application.Culture.Name
		Dim CultureFile As LanguageResourceBase = _LocalizationBase ' Use the class specific resource class

		' Has the application it own language resource file.
		If CultureFile IsNot Nothing Then
			myData = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
			If myData IsNot Nothing Then
				' The culture is recorded only when the resource file yielded a section for it.
				_CurrentCultureName = CultureName

				Return LanguageResourceBase.LoadLocalizationFromSection(myData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
			End If
		End If

		' FoundCulture is ByRef, so the built-in culture found ("de" or "") is written into
		' _CurrentCultureName here.
		Return GetLocalResources(CultureName, _CurrentCultureName)
	End Function

	Public Shared Function ResourceNames() As String()
		Return [Enum].GetNames(GetType(ResourceIndex))
	End Function


	Private Shared _CurrentCultureName As String
	''' <summary>
	''' Shared initializers run in textual order, so _ResourceClassName and _LocalizationBase,
	''' declared above, are already set when LoadLanguageResources reads them; moving this line
	''' above them would make that call see Nothing.
	''' </summary>
	Private Shared _Resources As String() = LoadLanguageResources()

	Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
		Return _ResourceClassName
	End Function

	Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
		Return New String() {"de", ""}
	End Function

	Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
		' When no culture has been recorded yet, the name is derived from the application culture
		' with the same "de" prefix rule as GetLocalResources.
		If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName

		Return If(My.Application.Culture.Name.StartsWith("de"), "de", "")
	End Function

	Private Function GetCultureData(ByVal CultureName As String, ByRef ResourceNames As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
		ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
		If _Resources Is Nothing Then
			Values = GetLocalResources(GetCurrentCultureName(), Nothing)
		Else
			' A copy is handed out so the caller's edits cannot change the live table.
			Values = DirectCast(_Resources.Clone(), String())
		End If

		Return True
	End Function

	Private Function SetCultureData(ByVal CultureName As String, ByVal ResourceNames As String(), ByVal Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
		Dim MasterName As String() = [Enum].GetNames(GetType(ResourceIndex))
		' Starts from the built-in strings for the culture, so entries not named in ResourceNames
		' keep their default text.
		Dim LangResources As String() = GetLocalResources(CultureName, Nothing)
		Dim pos As ResourceIndex

		For n As Integer = 0 To ResourceNames.GetUpperBound(0)
			' Names that are not ResourceIndex members are skipped; Values must hold at least as
			' many entries as ResourceNames, e.g. ResourceNames {"Value"} with Values {"X"}
			' replaces only index 5.
			If [Enum].TryParse(Of ResourceIndex)(ResourceNames(n), pos) Then LangResources(CInt(pos)) = Values(n)
		Next

		_CurrentCultureName = CultureName
		_Resources = LangResources
		Return True
	End Function

	Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
		Dim CultureFile As LanguageResourceBase = _LocalizationBase
		Dim myData As Section

		' Has the application it own language resource file.
		If CultureFile IsNot Nothing Then
			myData = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
			If myData IsNot Nothing Then
				' The English built-in strings are passed alongside the loaded section and the
				' resource names.
				_Resources = LanguageResourceBase.LoadLocalizationFromSection(myData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))

				If _Resources IsNot Nothing Then
					_CurrentCultureName = CultureName

					Return
				End If
			End If
		End If

		' Fallback when no resource file or section is available: built-in strings for the
		' culture, with the culture found written back through the ByRef argument.
		_Resources = GetLocalResources(CultureName, _CurrentCultureName)
	End Sub
#End Region

	Sub New()
		' A section created without a parent owns its own error container.
		[Error] = New ErrorContainer
	End Sub

	Sub New(ByVal parError As ErrorContainer, ByVal parent As FileBase)
		If parError Is Nothing Then
			[Error] = New ErrorContainer
		Else
			[Error] = parError
		End If
		_Parent = parent
		' bParent mirrors whether a parent was given so later notifications can skip the parent
		' check.
		bParent = If(_Parent IsNot Nothing, True, False)
	End Sub

	''' <summary>
	''' Clones the Section
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function Clone() As Object Implements ICloneable.Clone
		' The copy has no parent and its own ErrorContainer; every key is cloned through Key.Clone
		' and added with AddKeyInternal, so no per-key notifications fire.
		Dim setRet As New Section
		Dim Count As Integer

		setRet.INIType = mv_lType
		setRet.Name = mv_sSection
		For Count = 0 To _aKeys.Count - 1
			setRet.AddKeyInternal(CType(_aKeys(Count).Clone, Key))
		Next
		' Marks the copy as changed; having no parent, only its own dirty flag is set.
		setRet.IsChanged = True

		Return setRet
	End Function

	''' <summary>
	''' Raise the Notification for the file, that something has been changed in the section.
	''' </summary>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Protected Friend Sub OnChange(ByVal e As INIEventArgs) 'vbhide
		' Every change path funnels through here, so the section is dirty even when no parent is
		' attached.
		mv_bDirty = True
		If bParent Then
			_Parent.OnModified(e)
		End If
	End Sub

	''' <summary>
	''' Raise the AutoLoad event for the parent
	''' </summary>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Friend Sub OnAutoload(ByVal e As INIEventArgs)
		' The parent file is passed as sender, so handlers see the file rather than this section.
		RaiseEvent AutoLoad(_Parent, e)
	End Sub

	''' <summary>
	''' Internaly sets the parent
	''' </summary>
	''' <param name="NewParent"></param>
	''' <remarks></remarks>
	Friend Sub setParent(ByVal NewParent As FileBase)
		' Unlike the Parent property, this only links the section and never imports it into the
		' new parent.
		_Parent = NewParent
		bParent = If(_Parent Is Nothing, False, True)
	End Sub

	''' <summary>
	''' Gets or sets the Parent for the Section
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Parent() As FileBase
		Get
			Return (_Parent)
		End Get
		Set(ByVal Value As FileBase)
			_Parent = Value
			bParent = If(_Parent Is Nothing, False, True)
			'Load values into the Section.
			If (bParent) AndAlso (Not _Parent.SectionExists(Me)) Then
				_Parent.SectionImport(Me, Nothing)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or Sets a comment of a key
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Default Public Property Comment(ByVal sKey As String) As String
		Get
			Dim alPos() As Integer
			Static sSec As String = ""

			' Comments by name are supported only for Standard sections; other types raise the
			' wrong-type error and yield "".
			If mv_lType <> Typ.Standard Then
				[Error].Raise(-2147221501, _Resources(1), sSec, mv_lType)
				Return ""
			End If

			alPos = KeyPos(sKey)

			If alPos.Length > 0 Then
				Return _aKeys(alPos(0)).Comment
			Else
				[Error].Raise(-2147221502, _Resources(0), sSec, sKey)
				Return ""
			End If
		End Get
		Set(ByVal Value As String)
			Select Case mv_lType
				Case Typ.Standard
					Dim mb As Integer()
					mb = KeyPos(sKey)
					If mb.Length > 0 Then
						_aKeys(mb(0)).Comment = Value
						OnChange(New INIEventArgs(_aKeys(mb(0)), INIEventArgs.EventAction.Modified))
					Else
						' A missing key is created with an empty value and the given comment and
						' appended at the end, bypassing KeyAdd's duplicate check.
						Dim kv As Key = New Key(sKey, "", Value)

						_aKeys.Add(kv)
						OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Add))
					End If
					Exit Property
			End Select

			' Reached only when the section is not Standard, because the Standard branch leaves
			' with Exit Property.
			[Error].Raise(-2147221501, _Resources(1), "", mv_lType)
		End Set
	End Property

	Default Public Property Comment(ByVal index As Integer) As String
		Get
			Static sSec As String = ""

			If mv_lType <> Typ.Standard Then
				[Error].Raise(-2147221501, _Resources(1), sSec, mv_lType)
				Return ""
			Else
				' An index outside the list throws from the List indexer; it is caught and
				' reported as an out-of-range error with "" as result.
				Try
					Return _aKeys(index).Comment
				Catch ex As Exception
					[Error].Raise(-2147221503, _Resources(2), sSec, index.ToString)
					Return ""
				End Try
			End If
		End Get
		Set(ByVal Value As String)
			Static sSec As String = ""

			If mv_lType <> Typ.Standard Then
				[Error].Raise(-2147221501, _Resources(1), sSec, mv_lType)
				Exit Property
			End If

			Try
				_aKeys(index).Comment = Value
			Catch ex As Exception
				[Error].Raise(-2147221503, _Resources(2), sSec, index.ToString)
				Exit Property
			End Try
		End Set
	End Property

	''' <summary>
	''' Counts the keys in the section
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Function Count() As Integer
		If _aKeys Is Nothing Then Return 0
		Return _aKeys.Count
	End Function

	''' <summary>
	''' Gets the number of keys that really has a value
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Overridable Function RealEntryCount() As Integer
		Dim i As Integer
		Dim count As Integer

		If _aKeys Is Nothing Then Return 0

		For i = 0 To _aKeys.Count - 1
			' Counts only keys whose IsEmpty is False, so blank keys are excluded from the total
			' that Count reports.
			If Not _aKeys.Item(i).IsEmpty Then count += 1
		Next

		Return count
	End Function

	''' <summary>
	''' Clears the keys in a section
	''' </summary>
	''' <remarks></remarks>
	Public Sub Clear()
		Try
			' Handlers are detached before the list is cleared so the removed keys no longer
			' report changes into this section.
			For Each kv As Key In _aKeys
				RemoveHandler kv.Dirty, AddressOf KeyDirty
			Next
		Catch
		End Try
		_aKeys.Clear()
		' The list is empty now, so the KeyPos start index must go back to 0.
		mv_lSearchPos = 0

		OnChange(New INIEventArgs(Me, INIEventArgs.EventAction.Modified))
	End Sub

	''' <summary>
	''' Gets or Sets the INIType for the section
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property INIType() As INI.Typ
		Get
			Return mv_lType
		End Get
		Set(ByVal Value As INI.Typ)
			' Only the three known types are accepted; any other value raises the error and leaves
			' the current type unchanged.
			Select Case Value
				Case Typ.Standard, Typ.Windows, Typ.FixFoto
					mv_lType = Value
					Exit Property
			End Select
			[Error].Raise(-2147221501, _Resources(1), "", Value.ToString)
		End Set
	End Property

	''' <summary>
	''' Gets or Sets if the Section was changed or deleted
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property IsChanged() As Boolean
		Get
			Return mv_bDirty
		End Get
		Set(ByVal Value As Boolean)
			' True notifies like any edit, parent included; False clears only the local flag and
			' tells nobody.
			If Value = True Then
				OnChange(New INIEventArgs(Me, INIEventArgs.EventAction.Modified))
			Else
				mv_bDirty = False
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or Sets a named Key Object
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Item(ByVal sKey As String) As Key
		Get
			Dim alPos() As Integer = KeyPos(sKey)
			If alPos.Length = 0 Then Return Nothing
			Return _aKeys(alPos(0))
		End Get
		Set(ByVal kv As Key)
			Dim alPos() As Integer

			alPos = KeyPos(sKey)
			' The key is renamed to sKey before it is stored, so the indexer name always wins over
			' the key's own name.
			kv.Name = sKey

			If alPos.Length = 0 Then
				' A missing name is appended through KeyAdd, which subscribes the handler and
				' raises the Add notification.
				KeyAdd(kv)
				Exit Property
			End If
			Try
				' The handler moves from the replaced key to the new one so only keys in the list
				' report changes.
				RemoveHandler _aKeys(alPos(0)).Dirty, AddressOf KeyDirty
			Catch
			End Try
			_aKeys.Item(alPos(0)) = kv
			AddHandler kv.Dirty, AddressOf KeyDirty

			OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Modified))
		End Set
	End Property

	''' <summary>
	''' Gets or sets a Object by index
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Item(ByVal Index As Integer) As Key
		Get
			Select Case Index
				' Indexes outside 0 to Count - 1 return Nothing instead of throwing.
				Case 0 To _aKeys.Count - 1
					Return _aKeys(Index)
			End Select

			Return Nothing
		End Get
		Set(ByVal k As Key)
			Select Case Index
				' Out-of-range indexes are ignored without error; a replacement is reported with
				' the Add action.
				Case 0 To _aKeys.Count - 1
					Try
						RemoveHandler _aKeys(Index).Dirty, AddressOf KeyDirty
					Catch
					End Try
					_aKeys(Index) = k
					AddHandler k.Dirty, AddressOf KeyDirty
					OnChange(New INIEventArgs(k, INIEventArgs.EventAction.Add))
			End Select
		End Set
	End Property

	''' <summary>
	''' Gets or sets a key together with its structured sub keys
	''' </summary>
	''' <remarks></remarks>
	Public Property KeyObjectStructuredData(ByVal sKey As String, Optional ByVal IncludeSubKeys As Boolean = True) As Key()
		Get
			Dim lst As New List(Of Key)
			For Each kv As Key In _aKeys
				' Matches the key itself and any sub key named "sKey/…", ignoring case; for sKey
				' "Pos" this takes "Pos" and "pos/X" but not "Position".
				If String.Compare(kv.Name, sKey, True) = 0 OrElse (IncludeSubKeys AndAlso kv.Name.StartsWith(sKey & "/", StringComparison.OrdinalIgnoreCase)) Then
					lst.Add(kv)
				End If
			Next
			Return lst.ToArray()
		End Get
		Set(ByVal Value As Key())
			Dim aParts As String()

			If String.IsNullOrEmpty(sKey) Then Exit Property

			Dim aOld As Key() = KeyObjectStructuredData(sKey, IncludeSubKeys)
			' Insertion point: the position of the first old key, or the end when none existed.
			Dim iPos As Integer = _aKeys.Count

			If aOld.Length > 0 Then
				' The old keys come in list order and all lie at or after this position, so
				' removing them leaves iPos the right place for the new keys.
				iPos = _aKeys.IndexOf(aOld(0))
				For Each kv As Key In aOld
					Try
						RemoveHandler kv.Dirty, AddressOf KeyDirty
						_aKeys.Remove(kv)
						OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Delete))
					Catch
					End Try
				Next
			End If

			For Each kv As Key In Value
				If kv IsNot Nothing Then
					' Names are forced under sKey: an empty or slash-free name becomes sKey, and
					' with sKey "Pos" a name "Size/Width" becomes "Pos/Width".
					If String.IsNullOrEmpty(kv.Name) Then
						kv.Name = sKey
					ElseIf kv.Name = sKey Then
					ElseIf Not kv.Name.Contains("/") Then
						kv.Name = sKey
					ElseIf Not kv.Name.StartsWith(sKey & "/") Then
						aParts = kv.Name.Split("/"c)
						If Not aParts(0).Equals(sKey) Then
							aParts(0) = sKey
						End If
						kv.Name = String.Join("/", aParts)
						aParts = Nothing
					End If

					AddHandler kv.Dirty, AddressOf KeyDirty
					_aKeys.Insert(iPos, kv)
					OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Add))
					' Advancing the position keeps the new keys in the order of Value.
					iPos += 1
				End If
			Next
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of a named key
	''' </summary>
	''' <remarks></remarks>
	Public Property Key(ByVal sKey As String) As Object
		Get
			Dim alPos() As Integer = KeyPos(sKey)

			' Result is a Key, a Key array for a repeated FixFoto name, or Nothing when the name
			' is missing.
			Select Case alPos.Length
				Case 0
					Return Nothing
				Case 1
					Return _aKeys(alPos(0))
			End Select

			' Reached only with several positions, which KeyPos returns only for FixFoto sections.
			Select Case mv_lType
				Case Typ.Standard, Typ.Windows
					Return _aKeys(alPos(0))
				Case Typ.FixFoto
					Dim aFound(alPos.GetUpperBound(0)) As Key
					For i As Integer = 0 To alPos.GetUpperBound(0)
						aFound(i) = _aKeys(alPos(i))
					Next
					Return aFound
			End Select

			Return Nothing
		End Get
		Set(ByVal Value As Object)
			Dim alPos() As Integer
			Static sSec As String = ""

			alPos = KeyPos(sKey)

			' Missing name: a new key is created according to the runtime type of Value.
			If alPos.Length = 0 Then
				Select Case True
					Case TypeOf Value Is Key
						DirectCast(Value, Key).Name = sKey
						KeyAdd(DirectCast(Value, Key))
					Case TypeOf Value Is String
						KeyAdd(sKey, CStr(Value), "")
					Case TypeOf Value Is String()
						' Outside FixFoto sections an array is accepted only with one element,
						' since those types hold one key per name.
						If mv_lType = Typ.FixFoto Then
							KeyAdd(sKey, DirectCast(Value, String()))
						ElseIf DirectCast(Value, String()).Length = 1 Then
							KeyAdd(sKey, DirectCast(Value, String()))
						Else
							[Error].Raise(-2147221501, _Resources(1) & "!" & _Resources(3), sSec, sKey)
						End If
					Case TypeOf Value Is Integer
						KeyAdd(sKey, CStr(Value), "")
					Case TypeOf Value Is Double
						' Double and Decimal are formatted with en-US so the decimal separator is
						' always a period.
						KeyAdd(sKey, DirectCast(Value, Double).ToString(_USProvider), "")
					Case TypeOf Value Is Decimal
						KeyAdd(sKey, DirectCast(Value, Decimal).ToString(_USProvider), "")
					Case TypeOf Value Is Boolean
						' CInt(True) is -1 in Visual Basic, so True is stored as "-1" and False as
						' "0"; KeyExt(Boolean) reads any non-zero integer back as True.
						KeyAdd(sKey, CInt(Value).ToString, "")
					' Assigning Nothing to a missing name does nothing.
					Case Value Is Nothing
					Case Else
						[Error].Raise(-2147221500, _Resources(4), "" & mv_sSection & "", _Resources(5) & "8ġ" & TypeName(Value))
				End Select
				Exit Property
			End If

			' Existing name: the first matching key is updated in place and reported as Modified.
			Select Case True
				Case TypeOf Value Is Key
					DirectCast(Value, Key).Name = sKey
					Try
						RemoveHandler _aKeys(alPos(0)).Dirty, AddressOf KeyDirty
					Catch
					End Try
					_aKeys(alPos(0)) = DirectCast(Value, Key)
					AddHandler DirectCast(Value, Key).Dirty, AddressOf KeyDirty
					OnChange(New INIEventArgs(DirectCast(Value, Key), INIEventArgs.EventAction.Modified))
				Case TypeOf Value Is String
					' The value field is written directly; the change is reported by the OnChange
					' call that follows.
					_aKeys(alPos(0))._Value = CStr(Value)
					OnChange(New INIEventArgs(_aKeys(alPos(0)), INIEventArgs.EventAction.Modified))
				Case TypeOf Value Is String()
					If mv_lType = Typ.FixFoto Then
						' A FixFoto array replaces every key of that name: all are deleted and the
						' new ones appended at the end of the section, so their former position is
						' lost.
						KeyDelete(sKey)
						KeyAdd(sKey, DirectCast(Value, String()))
					ElseIf DirectCast(Value, String()).Length = 1 Then
						_aKeys(alPos(0))._Value = DirectCast(Value, String())(0)
						OnChange(New INIEventArgs(_aKeys(alPos(0)), INIEventArgs.EventAction.Modified))
					Else
						[Error].Raise(-2147221501, _Resources(1) & "!" & _Resources(3), sSec, sKey)
					End If
				Case TypeOf Value Is Integer
					_aKeys(alPos(0))._Value = CStr(Value)
					OnChange(New INIEventArgs(_aKeys(alPos(0)), INIEventArgs.EventAction.Modified))
				Case TypeOf Value Is Double
					_aKeys(alPos(0))._Value = DirectCast(Value, Double).ToString(_USProvider)
					OnChange(New INIEventArgs(_aKeys(alPos(0)), INIEventArgs.EventAction.Modified))
				Case TypeOf Value Is Decimal
					_aKeys(alPos(0))._Value = DirectCast(Value, Decimal).ToString(_USProvider)
					OnChange(New INIEventArgs(_aKeys(alPos(0)), INIEventArgs.EventAction.Modified))
				Case TypeOf Value Is Boolean
					_aKeys(alPos(0))._Value = CInt(Value).ToString
					OnChange(New INIEventArgs(_aKeys(alPos(0)), INIEventArgs.EventAction.Modified))
				Case Value Is Nothing
					' Nothing deletes every key with that name.
					KeyDelete(sKey)
			End Select
		End Set
	End Property

	''' <summary>
	''' Gets or sets a key by index
	''' </summary>
	''' <remarks></remarks>
	Public Property Key(ByVal Index As Integer) As Key
		Get
			Select Case Index
				Case 0 To _aKeys.Count - 1
					Return _aKeys(Index)
			End Select

			Return Nothing
		End Get
		Set(ByVal k As Key)
			Select Case Index
				' Out-of-range indexes are ignored without error; a replacement is reported as
				' Modified.
				Case 0 To _aKeys.Count - 1
					Try
						RemoveHandler _aKeys(Index).Dirty, AddressOf KeyDirty
					Catch
					End Try
					_aKeys(Index) = k
					AddHandler k.Dirty, AddressOf KeyDirty
					OnChange(New INIEventArgs(k, INIEventArgs.EventAction.Modified))
			End Select
		End Set
	End Property

	''' <summary>
	''' Deletes all keys with the given name
	''' </summary>
	Public Function KeyDelete(ByVal sKey As String) As Boolean
		Dim alPos() As Integer = KeyPos(sKey)

		If alPos.Length > 0 Then
			Dim kv As Key
			' Positions are removed from last to first so each RemoveAt leaves the lower positions
			' still valid; for positions {1, 4}, index 4 goes before index 1.
			For i As Integer = alPos.GetUpperBound(0) To 0 Step -1
				kv = _aKeys(alPos(i))
				Try
					RemoveHandler kv.Dirty, AddressOf KeyDirty
				Catch
				End Try
				_aKeys.RemoveAt(alPos(i))
				OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Delete))
			Next
			Return True
		End If

		Return False
	End Function

	''' <summary>
	''' Deletes all keys whose names are in the list
	''' </summary>
	Public Function KeysDelete(ByVal ParamArray Names() As String) As Boolean
		Dim i As Integer
		Dim bRet As Boolean = False

		' An empty name list removes nothing and returns False.
		If Names.Length = 0 Then Return False

		i = 0
		' i advances only when the key is kept, because RemoveAt shifts the next key into slot i.
		Do While i < _aKeys.Count
			If Array.FindIndex(Names, Function(s As String) _aKeys(i).Name.Equals(s, StringComparison.OrdinalIgnoreCase)) > -1 Then
				Try
					RemoveHandler _aKeys(i).Dirty, AddressOf KeyDirty
					' The Delete notification is raised while the key is still in the list.
					OnChange(New INIEventArgs(_aKeys(i), INIEventArgs.EventAction.Delete))
				Catch ex As Exception
				End Try
				_aKeys.RemoveAt(i)
				bRet = True
			Else
				i += 1
			End If
		Loop

		' TrimExcess releases the spare capacity left after removals.
		_aKeys.TrimExcess()
		Return bRet
	End Function

	''' <summary>
	''' Deletes the given keys
	''' </summary>
	Public Function KeysDelete(ByVal Keys As IEnumerable(Of Key)) As Boolean
		Dim bRet As Boolean = False

		' Returns True for any non-empty sequence, and raises Delete for each item whether or not
		' it was in this section.
		For Each kv As Key In Keys
			Try
				RemoveHandler kv.Dirty, AddressOf KeyDirty
				OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Delete))
			Catch ex As Exception
			End Try
			_aKeys.Remove(kv)
			bRet = True
		Next

		_aKeys.TrimExcess()
		Return bRet
	End Function

	''' <summary>
	''' Sorts the keys by name
	''' </summary>
	Public Overridable Sub KeySort()
		Dim comparer As New KeyNameComparer
		' List.Sort is not stable, so keys with equal names may change their relative order.
		_aKeys.Sort(comparer)
		OnChange(New INIEventArgs(INIEventArgs.EventCreator.Section, INIEventArgs.EventAction.Sort, Nothing))
	End Sub

	''' <summary>
	''' Sorts a range of keys by name
	''' </summary>
	Public Overridable Sub KeySort(ByVal StartIndex As Integer, Optional ByVal EndIndex As Integer = -1)
		If _aKeys.Count = 0 Then Return
		If StartIndex >= _aKeys.Count Then Return
		If StartIndex < 0 Then StartIndex = 0
		' A negative or too large EndIndex means the last key; with 5 keys, StartIndex 2 and
		' EndIndex -1 the range is 2 to 4, three keys.
		If EndIndex < 0 OrElse EndIndex >= _aKeys.Count Then EndIndex = _aKeys.Count - 1

		Dim iCount As Integer = EndIndex - StartIndex + 1
		' Guards against EndIndex lying before StartIndex.
		If iCount <= 0 Then Return

		Dim comparer As New KeyNameComparer
		_aKeys.Sort(StartIndex, iCount, comparer)
		OnChange(New INIEventArgs(INIEventArgs.EventCreator.Section, INIEventArgs.EventAction.Sort, Nothing))
	End Sub

	''' <summary>
	''' Sorts a range of keys with the given comparer
	''' </summary>
	Public Overridable Sub KeySort(ByVal StartIndex As Integer, ByVal EndIndex As Integer, ByVal Comparer As Comparer(Of Key))
		If _aKeys.Count = 0 Then Return
		If StartIndex >= _aKeys.Count Then Return
		If StartIndex < 0 Then StartIndex = 0
		If EndIndex < 0 OrElse EndIndex >= _aKeys.Count Then EndIndex = _aKeys.Count - 1

		Dim iCount As Integer = EndIndex - StartIndex + 1
		If iCount <= 0 Then Return

		' Same range clamping as the overload above, but ordered by the caller's comparer.
		_aKeys.Sort(StartIndex, iCount, Comparer)
		OnChange(New INIEventArgs(INIEventArgs.EventCreator.Section, INIEventArgs.EventAction.Sort, Nothing))
	End Sub

	''' <summary>
	''' Deletes a key by index
	''' </summary>
	Public Function KeyDelete(ByVal Index As Integer) As Boolean
		' Or evaluates both tests, which is harmless here since both only compare numbers.
		If Index < 0 Or Index >= _aKeys.Count Then Return False

		Dim kv As Key = _aKeys(Index)
		Try
			RemoveHandler kv.Dirty, AddressOf KeyDirty
		Catch
		End Try
		_aKeys.RemoveAt(Index)
		OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Delete))
		Return True
	End Function

	''' <summary>
	''' Deletes the given key
	''' </summary>
	Public Function KeyDelete(ByVal kv As Key) As Boolean
		If _aKeys.Remove(kv) Then
			Try
				RemoveHandler kv.Dirty, AddressOf KeyDirty
				Return True
			Catch ex As Exception
			Finally
				' Finally makes the Delete notification fire after a successful removal even when
				' detaching the handler throws.
				OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Delete))
			End Try
		End If

		Return False
	End Function

	''' <summary>
	''' Checks if a key with the given name exists
	''' </summary>
	Public Function KeyExists(ByVal sKey As String) As Boolean
		Dim alPos() As Integer = KeyPos(sKey)
		If alPos.Length > 0 Then Return True
		Return False
	End Function

	''' <summary>
	''' Checks if the index is valid
	''' </summary>
	Public Function KeyExists(ByVal Index As Integer) As Boolean
		' True only for indexes 0 to Count - 1.
		If Index > -1 AndAlso Index < _aKeys.Count Then Return True
		Return False
	End Function

	''' <summary>
	''' Gets the value of a key or the default value
	''' </summary>
	Public Function KeyExt(ByVal sKey As String, Optional ByVal DefaultValue As String = "") As String
		If KeyExists(sKey) Then
			' The single match returns a Key; only a repeated FixFoto name returns an array.
			Dim obj As Object = Me.Key(sKey)
			If TypeOf obj Is Key Then
				Return DirectCast(obj, Key)._Value
			ElseIf TypeOf obj Is Key() Then
				If DirectCast(obj, Key()).Length = 1 Then
					Return DirectCast(obj, Key())(0)._Value
				End If
				' Several values for one name cannot be read as one string: the error is raised
				' and DefaultValue returned.
				[Error].Raise(-2147221499, _Resources(3), "", sKey)
				Return DefaultValue
			End If
		End If

		Return DefaultValue
	End Function

	''' <summary>
	''' Reads an integer; a value that does not parse returns DefaultValue without raising an error.
	''' </summary>
	Public Function KeyExt(ByVal sKey As String, ByVal DefaultValue As Integer) As Integer
		If KeyExists(sKey) Then
			Dim iRet As Integer
			Dim obj As Object = Me.Key(sKey)
			If TypeOf obj Is Key Then
				' Integer.TryParse without a culture uses the current culture's integer rules.
				If Integer.TryParse(DirectCast(obj, Key)._Value, iRet) Then Return iRet
			ElseIf TypeOf obj Is Key() Then
				If DirectCast(obj, Key()).Length = 1 Then
					If Integer.TryParse(DirectCast(obj, Key())(0)._Value, iRet) Then Return iRet
				Else
					[Error].Raise(-2147221499, _Resources(3), "", sKey)
					Return DefaultValue
				End If
			End If
		End If

		Return DefaultValue
	End Function

	''' <summary>
	''' Reads a double with en-US rules and NumberStyles.Any, so "1,234.5" gives 1234.5 and "1.5"
	''' gives 1.5 on any machine.
	''' </summary>
	Public Function KeyExt(ByVal sKey As String, ByVal DefaultValue As Double) As Double
		If KeyExists(sKey) Then
			Dim dRet As Double
			Dim obj As Object = Me.Key(sKey)
			If TypeOf obj Is Key Then
				If Double.TryParse(DirectCast(obj, Key)._Value, NumberStyles.Any, _USProvider, dRet) Then Return dRet
			ElseIf TypeOf obj Is Key() Then
				If DirectCast(obj, Key()).Length = 1 Then
					If Double.TryParse(DirectCast(obj, Key())(0)._Value, NumberStyles.Any, _USProvider, dRet) Then Return dRet
				Else
					[Error].Raise(-2147221499, _Resources(3), "", sKey)
					Return DefaultValue
				End If
			End If
		End If

		Return DefaultValue
	End Function

	''' <summary>
	''' Same rules as the Double overload, yielding a Decimal.
	''' </summary>
	Public Function KeyExt(ByVal sKey As String, ByVal DefaultValue As Decimal) As Decimal
		If KeyExists(sKey) Then
			Dim decRet As Decimal
			Dim obj As Object = Me.Key(sKey)
			If TypeOf obj Is Key Then
				If Decimal.TryParse(DirectCast(obj, Key)._Value, NumberStyles.Any, _USProvider, decRet) Then Return decRet
			ElseIf TypeOf obj Is Key() Then
				If DirectCast(obj, Key()).Length = 1 Then
					If Decimal.TryParse(DirectCast(obj, Key())(0)._Value, NumberStyles.Any, _USProvider, decRet) Then Return decRet
				Else
					[Error].Raise(-2147221499, _Resources(3), "", sKey)
					Return DefaultValue
				End If
			End If
		End If

		Return DefaultValue
	End Function

	''' <summary>
	''' Integer form is tried first ("-1" or "1" give True, "0" gives False), then the words True or
	''' False in any case; anything else returns DefaultValue.
	''' </summary>
	Public Function KeyExt(ByVal sKey As String, ByVal DefaultValue As Boolean) As Boolean
		If KeyExists(sKey) Then
			Dim bRet As Boolean
			Dim iVal As Integer
			Dim obj As Object = Me.Key(sKey)
			If TypeOf obj Is Key Then
				If Integer.TryParse(DirectCast(obj, Key)._Value, iVal) Then Return iVal <> 0
				If Boolean.TryParse(DirectCast(obj, Key)._Value, bRet) Then Return bRet
			ElseIf TypeOf obj Is Key() Then
				If DirectCast(obj, Key()).Length = 1 Then
					If Integer.TryParse(DirectCast(obj, Key())(0)._Value, iVal) Then Return iVal <> 0
					If Boolean.TryParse(DirectCast(obj, Key)._Value, bRet) Then Return bRet
				Else
					[Error].Raise(-2147221499, _Resources(3), "", sKey)
					Return DefaultValue
				End If
			End If
		End If

		Return DefaultValue
	End Function

	''' <summary>
	''' Finds all keys whose name fits the search term.
	''' </summary>
	''' <param name="sStr">Search term: with bMatch a name with the wildcard * at its start and/or end, otherwise a regular expression.</param>
	''' <param name="bMatch">True: simple match (name, name*, *name, *name*, *); False: regular expression.</param>
	''' <returns>The found keys (empty array if none).</returns>
	Public Function KeyFind(ByVal sStr As String, ByVal bMatch As Boolean) As Key()
		' A Nothing term is treated as empty.
		If sStr Is Nothing Then sStr = ""
		Dim Test As Predicate(Of Key)

		If bMatch Then
			' Leading and trailing asterisks choose the test: "*pos*" contains, "pos*" starts
			' with, "*pos" ends with, "pos" equals, all ignoring case.
			Dim bStart As Boolean = sStr.StartsWith("*"), bEnd As Boolean = sStr.EndsWith("*")
			mv_Search.Name = sStr.Trim("*"c)
			If bStart AndAlso bEnd Then
				' A lone "*" leaves an empty name, which InStr finds at position 1 in any
				' non-empty key name.
				Test = AddressOf mv_Search.KeyFindNameSimple
			ElseIf bEnd Then
				Test = AddressOf mv_Search.KeyStartWith
			ElseIf bStart Then
				Test = AddressOf mv_Search.KeyEndsWith
			Else
				Test = AddressOf mv_Search.TestKeyName
			End If
		Else
			mv_Search.Name = sStr
			' The term is used as a case-insensitive regular expression; an invalid pattern throws
			' ArgumentException from the Regex constructor.
			mv_Search.RegExp = New Regex(sStr, RegexOptions.IgnoreCase)
			Test = AddressOf mv_Search.KeyFindNameByExp
		End If

		' FindAll keeps list order and returns an empty array when nothing matches.
		Return _aKeys.FindAll(Test).ToArray()
	End Function

	''' <summary>
	''' Adds a key without notification (used while cloning)
	''' </summary>
	Friend Sub AddKeyInternal(ByVal kv As Key)
		' Appends without a duplicate check and without notification, so building a copy such as
		' in Clone does not mark anything dirty per key.
		_aKeys.Add(kv)
		AddHandler kv.Dirty, AddressOf KeyDirty
	End Sub

	Private Sub KeyDirty(ByVal kv As Key)
		' Relays a key's own Dirty event as a Modified change of this section.
		OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Modified))
	End Sub

	''' <summary>
	''' Adds a key object
	''' </summary>
	Public Function KeyAdd(ByVal kv As Key) As Boolean
		' A duplicate name is refused except in FixFoto sections; keys with an empty name skip the
		' check, so several nameless keys can coexist.
		If kv.Name.Length > 0 AndAlso KeyExists(kv.Name) AndAlso mv_lType <> Typ.FixFoto Then Return False

		_aKeys.Add(kv)
		AddHandler kv.Dirty, AddressOf KeyDirty
		OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Add))
		Return True
	End Function

	''' <summary>
	''' Adds a new key
	''' </summary>
	Public Function KeyAdd(ByVal sKey As String, Optional ByVal sValue As String = "", Optional ByVal sComment As String = "") As Boolean
		' Same duplicate rule as above; the new key is reported with the Create action rather than
		' Add.
		If sKey.Length > 0 AndAlso KeyExists(sKey) AndAlso mv_lType <> Typ.FixFoto Then Return False

		Dim kv As Key = New Key(sKey, sValue, sComment)
		AddHandler kv.Dirty, AddressOf KeyDirty
		_aKeys.Add(kv)
		OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Create))
		Return True
	End Function

	''' <summary>
	''' Adds a key for each value
	''' </summary>
	Public Function KeyAdd(ByVal sKey As String, ByVal sValues() As String) As Boolean
		If sValues Is Nothing Then Return False
		If sKey.Length > 0 AndAlso Me.KeyExists(sKey) AndAlso mv_lType <> Typ.FixFoto Then Return False
		' Outside FixFoto sections at most one value is allowed; an empty array adds nothing and
		' returns False.
		If mv_lType <> Typ.FixFoto AndAlso sValues.Length > 1 Then Return False

		Dim bRet As Boolean = False
		Dim kv As Key
		For i As Integer = 0 To sValues.GetUpperBound(0)
			kv = New Key(sKey, sValues(i), "")
			_aKeys.Add(kv)
			AddHandler kv.Dirty, AddressOf KeyDirty
			OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Create))
			bRet = True
		Next

		Return bRet
	End Function

	''' <summary>
	''' Inserts a key object at the given position
	''' </summary>
	Public Function KeyInsert(ByVal Index As Integer, ByVal kv As Key) As Boolean
		If kv.Name.Length > 0 AndAlso KeyExists(kv.Name) AndAlso mv_lType <> Typ.FixFoto Then Return False
		' -1 means append and an index past Count is refused; any other negative index makes
		' List.Insert throw ArgumentOutOfRangeException.
		If Index = -1 Then Index = _aKeys.Count
		If Index > _aKeys.Count Then Return False

		_aKeys.Insert(Index, kv)
		AddHandler kv.Dirty, AddressOf KeyDirty
		OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Add))
		Return True
	End Function

	''' <summary>
	''' Inserts a new key at the given position
	''' </summary>
	Public Function KeyInsert(ByVal Index As Integer, ByVal sKey As String, Optional ByVal sValue As String = "", Optional ByVal sComment As String = "") As Boolean
		If sKey.Length > 0 AndAlso KeyExists(sKey) AndAlso mv_lType <> Typ.FixFoto Then Return False
		If Index = -1 Then Index = _aKeys.Count
		If Index > _aKeys.Count Then Return False

		Dim kv As Key = New Key(sKey, sValue, sComment)
		AddHandler kv.Dirty, AddressOf KeyDirty
		_aKeys.Insert(Index, kv)
		OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Create))
		Return True
	End Function

	''' <summary>
	''' Inserts a key for each value at the given position
	''' </summary>
	Public Function KeyInsert(ByVal Index As Integer, ByVal sKey As String, ByVal sValues() As String) As Boolean
		If sValues Is Nothing Then Return False
		If sKey.Length > 0 AndAlso Me.KeyExists(sKey) AndAlso mv_lType <> Typ.FixFoto Then Return False
		If mv_lType <> Typ.FixFoto AndAlso sValues.Length > 1 Then Return False
		If Index = -1 Then Index = _aKeys.Count
		If Index > _aKeys.Count Then Return False

		Dim bRet As Boolean = False
		Dim kv As Key
		For i As Integer = 0 To sValues.GetUpperBound(0)
			kv = New Key(sKey, sValues(i), "")
			_aKeys.Insert(Index, kv)
			AddHandler kv.Dirty, AddressOf KeyDirty
			OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Create))
			bRet = True
			' The index advances so the values keep their given order.
			Index += 1
		Next

		Return bRet
	End Function

	''' <summary>
	''' Gets the positions of the keys with the given name
	''' </summary>
	Public Function KeyPos(ByVal sKey As String) As Integer()
		' Returns an empty array for Nothing or no match, one position for Standard and Windows,
		' and all positions for FixFoto.
		If sKey Is Nothing Then Return New Integer() {}

		' A key matches only when its GetHashCode equals the hash of the lowercased search name
		' and a text comparison confirms it, so key hashes must follow the lowercased name for
		' lookups to find anything.
		Dim iHash As Integer = sKey.ToLower().GetHashCode()
		' The cached start index may be stale after removals, so it is reset when it lies past the
		' end.
		If mv_lSearchPos > _aKeys.Count - 1 Then mv_lSearchPos = 0

		Dim i As Integer
		Dim aRet As Integer()
		Dim lst As List(Of Integer)

		Select Case mv_lType
			Case Typ.Standard, Typ.Windows
				' Wrap-around scan: from the last hit to the end, then from 0 up to it; with keys
				' [A, B, C], start 2 and search "a", the second loop finds A and the start becomes
				' 0.
				For i = mv_lSearchPos To _aKeys.Count - 1
					If _aKeys(i).GetHashCode() = iHash AndAlso StrComp(sKey, _aKeys(i).Name, CompareMethod.Text) = 0 Then
						mv_lSearchPos = i
						Return New Integer() {i}
					End If
				Next
				For i = 0 To mv_lSearchPos - 1
					If _aKeys(i).GetHashCode() = iHash AndAlso StrComp(sKey, _aKeys(i).Name, CompareMethod.Text) = 0 Then
						mv_lSearchPos = i
						Return New Integer() {i}
					End If
				Next
				' After a miss the scan starts from 0 next time, except for names containing "/",
				' which keep the current start.
				If Not sKey.Contains("/") Then mv_lSearchPos = 0
			Case Typ.FixFoto
				' FixFoto sections always scan the whole list and collect every match in list
				' order.
				lst = New List(Of Integer)
				For i = 0 To _aKeys.Count - 1
					If _aKeys(i).GetHashCode() = iHash AndAlso StrComp(sKey, _aKeys(i).Name, CompareMethod.Text) = 0 Then
						lst.Add(i)
					End If
				Next
				Try
					aRet = lst.ToArray()
				Finally
					lst.Clear()
				End Try
				Return aRet
		End Select

		Return New Integer() {}
	End Function

	Public Function IndexOf(ByVal kv As Key) As Integer
		Return _aKeys.IndexOf(kv)
	End Function

	Public Function Keys() As Key()
		' Returns a new array, but its elements are the section's own Key objects, so editing them
		' edits the section.
		Return _aKeys.ToArray()
	End Function

	''' <summary>
	''' Moves a named key to the given position
	''' </summary>
	Public Overridable Function KeyMove(ByVal Index As Integer, ByVal sKey As String) As Boolean
		' Index is taken relative to the list after the key is removed; moving the first of [A, B,
		' C] to 2 gives [B, C, A].
		If String.IsNullOrEmpty(sKey) Then Return False

		Dim iPos As Integer
		Dim kv As Key = Item(sKey)
		If kv Is Nothing Then Return False

		Select Case Index
			' A negative index means the end of the list.
			Case Is < 0
				Index = _aKeys.Count
			Case Is > _aKeys.Count
				[Error].Raise(-2147221503, _Resources(2), "", Index.ToString & ".ġ" & sKey)
				Return False
		End Select

		iPos = _aKeys.IndexOf(kv)
		If iPos = Index Then Return True

		_aKeys.Remove(kv)
		' An index equal to the old Count exceeds the shortened list by one, so the key is
		' appended instead.
		If Index <= _aKeys.Count Then
			_aKeys.Insert(Index, kv)
		Else
			_aKeys.Add(kv)
		End If

		OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Move))
		Return True
	End Function

	''' <summary>
	''' Moves a key to the given position
	''' </summary>
	Public Overridable Function KeyMove(ByVal Index As Integer, ByVal kv As Key) As Boolean
		Dim iPos As Integer
		Static sSec As String = ""

		If kv Is Nothing Then Return False

		' Unlike the name overload, a key not in this section is reported as not found.
		iPos = _aKeys.IndexOf(kv)
		If iPos = -1 Then
			[Error].Raise(-2147221502, _Resources(0), sSec, Index.ToString & ".ġ" & kv.Name)
			Return False
		End If

		Select Case Index
			Case Is < 0
				Index = _aKeys.Count
			Case Is > _aKeys.Count
				[Error].Raise(-2147221503, _Resources(2), sSec, Index.ToString & ".ġ" & kv.Name)
				Return False
		End Select

		If iPos = Index Then Return True

		_aKeys.Remove(kv)
		If Index <= _aKeys.Count Then
			_aKeys.Insert(Index, kv)
		Else
			_aKeys.Add(kv)
		End If

		OnChange(New INIEventArgs(kv, INIEventArgs.EventAction.Move))
		Return True
	End Function

	''' <summary>
	''' Gets the names of all keys
	''' </summary>
	Public Function KeyNames() As String()
		Dim aRet() As String
		Dim iMax As Integer = _aKeys.Count - 1
		' For an empty section iMax is -1 and ReDim creates a zero-length array.
		ReDim aRet(iMax)

		For i As Integer = 0 To iMax
			aRet(i) = _aKeys(i).Name
		Next

		Return aRet
	End Function

	''' <summary>
	''' Gets or sets the name of the section
	''' </summary>
	Public Property Name() As String
		Get
			Return mv_sSection
		End Get
		Set(ByVal Value As String)
			mv_sSection = Value
			' IsChanged = True already notifies the parent with Modified, so the parent receives
			' both that and the Rename below.
			IsChanged = True
			If bParent Then
				_Parent.OnModified(New INIEventArgs(Me, INIEventArgs.EventAction.Rename))
			End If
		End Set
	End Property

	Protected Friend WriteOnly Property _Name() As String
		Set(ByVal Value As String)
			' Renames without notification and without marking the section dirty.
			mv_sSection = Value
		End Set
	End Property

	''' <summary>
	''' Removes the leading keys whose names are in the list
	''' </summary>
	Public Function KeyTrimStart(ByVal ParamArray Names() As String) As Boolean
		Dim bRet As Boolean = False

		' With no names given, leading keys with an empty name are removed.
		If Names.Length = 0 Then Names = New String() {""}

		Do While _aKeys.Count > 0 AndAlso Array.FindIndex(Names, Function(s As String) _aKeys(0).Name.Equals(s, StringComparison.OrdinalIgnoreCase)) > -1
			Try
				RemoveHandler _aKeys(0).Dirty, AddressOf KeyDirty
				OnChange(New INIEventArgs(_aKeys(0), INIEventArgs.EventAction.Delete))
			Catch ex As Exception
			End Try
			_aKeys.RemoveAt(0)
			bRet = True
		Loop

		Return bRet
	End Function

	''' <summary>
	''' Removes the trailing keys whose names are in the list
	''' </summary>
	Public Function KeyTrimEnd(ByVal ParamArray Names() As String) As Boolean
		Dim bRet As Boolean = False

		' Unlike KeyTrimStart, an empty name list removes nothing here.
		Do While _aKeys.Count > 0 AndAlso Array.FindIndex(Names, Function(s As String) _aKeys(_aKeys.Count - 1).Name.Equals(s, StringComparison.OrdinalIgnoreCase)) > -1
			Try
				RemoveHandler _aKeys(_aKeys.Count - 1).Dirty, AddressOf KeyDirty
				OnChange(New INIEventArgs(_aKeys(_aKeys.Count - 1), INIEventArgs.EventAction.Delete))
			Catch ex As Exception
			End Try
			_aKeys.RemoveAt(_aKeys.Count - 1)
			bRet = True
		Loop

		Return bRet
	End Function

	''' <summary>
	''' Removes the leading and trailing keys whose names are in the list
	''' </summary>
	Public Function KeyTrim(ByVal ParamArray Names() As String) As Boolean
		' Or rather than OrElse, so the trailing keys are trimmed even when leading keys were
		' removed.
		Return Me.KeyTrimStart(Names) Or KeyTrimEnd(Names)
	End Function

	''' <summary>
	''' Reduces consecutive empty keys to a single one
	''' </summary>
	Public Sub TrimLargeEmptyAreas()
		Dim bEmpty As Boolean
		Dim i As Integer = 0
		bEmpty = False

		' Runs of empty keys shrink to one; [E, E, E, X, E] becomes [E, X, E].
		Do While i < _aKeys.Count
			If _aKeys(i).IsEmpty Then
				If bEmpty Then
					Try
						RemoveHandler _aKeys(i).Dirty, AddressOf KeyDirty
						OnChange(New INIEventArgs(_aKeys(i), INIEventArgs.EventAction.Delete))
					Catch ex As Exception
					End Try
					_aKeys.RemoveAt(i)
					' i is not advanced because the next key has moved into slot i.
					Continue Do
				Else
					bEmpty = True
				End If
			Else
				bEmpty = False
			End If
			i += 1
		Loop
	End Sub

	''' <summary>
	''' Gets the values of all keys
	''' </summary>
	Public Function Values() As String()
		Dim aRet() As String
		Dim iMax As Integer = _aKeys.Count - 1
		ReDim aRet(iMax)

		For i As Integer = 0 To iMax
			' Values line up with KeyNames, one entry per key in list order.
			aRet(i) = _aKeys(i)._Value
		Next

		Return aRet
	End Function

	''' <summary>
	''' Gets or sets all values of a key as array.
	''' FixFoto files hold one key per value, the other types one key with the values joined by <see cref="ListSeparators.KeyValues"/>.
	''' </summary>
	Public Property KeyArray(ByVal sKey As String) As String()
		Get
			Dim aValues() As String = Values(sKey)
			' FixFoto sections and names with zero or several keys return the values as found;
			' only a single key's value is split.
			If mv_lType = Typ.FixFoto OrElse aValues.Length <> 1 Then Return aValues
			' An empty value gives an empty array rather than one empty element.
			If aValues(0).Length = 0 Then Return New String() {}
			Return aValues(0).Split(ChrW(ListSeparators.KeyValues))
		End Get
		Set(ByVal Value As String())
			If mv_lType = Typ.FixFoto OrElse Value Is Nothing Then
				' Nothing deletes the key, and FixFoto arrays become one key per value through the
				' Key property.
				Key(sKey) = Value
			Else
				' Other types store all elements joined into one value, e.g. three parts become
				' one value with two separators.
				Key(sKey) = String.Join(ChrW(ListSeparators.KeyValues), Value)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets the values of all keys with the given name
	''' </summary>
	Public Function Values(ByVal sKey As String) As String()
		Dim lst As List(Of String)
		' sKey must not be Nothing, since ToLower is called on it.
		Dim iHash As Integer = sKey.ToLower().GetHashCode()
		lst = New List(Of String)
		Dim aRet() As String

		For i As Integer = 0 To _aKeys.Count - 1
			Dim kv As Key = _aKeys(i)
			' Uses the same hash-then-compare matching as KeyPos but always collects every match,
			' whatever the section type.
			If kv.GetHashCode() = iHash AndAlso String.Compare(sKey, kv.Name, True) = 0 Then
				lst.Add(kv.Value)
			End If
			kv = Nothing
		Next

		Try
			aRet = lst.ToArray()
		Finally
			lst.Clear()
		End Try

		Return aRet
	End Function

	Public Function CompareToObj(ByVal obj As Object) As Integer Implements IComparable.CompareTo
		If Me Is obj Then Return 0
		If TypeOf obj Is Section Then
			' Sections order by name, ignoring case.
			Return String.Compare(mv_sSection, DirectCast(obj, Section).Name, True)
		End If
		' Any object that is not a Section, Nothing included, compares as smaller than this
		' section.
		Return 1
	End Function

	Public Function CompareTo(ByVal other As Section) As Integer Implements IComparable(Of Section).CompareTo
		If Me Is other Then Return 0
		If other Is Nothing Then Return 1
		Return String.Compare(mv_sSection, other.Name, True)
	End Function

	Public Shared Function Compare(ByVal x As Section, ByVal y As Section) As Integer
		If x Is y Then Return 0
		If y Is Nothing Then Return 1
		' Nothing sorts before any section.
		If x Is Nothing Then Return -1
		Return String.Compare(x.Name, y.Name, True)
	End Function

	Public ReadOnly Property Self() As Section
		Get
			' Returns this same instance, not a copy.
			Return Me
		End Get
	End Property

	Friend Class SectionSearch
		Private _Search As String = Nothing

		Public Sub New(ByVal sSearch As String)
			_Search = sSearch
		End Sub

		''' <summary>
		''' Predicate for finding a section by name, ignoring case; a Nothing section matches only a
		''' Nothing search term.
		''' </summary>
		Public Function ByName(ByVal sec As Section) As Boolean
			If sec Is Nothing Then
				Return _Search Is Nothing
			End If
			Return _Search.Equals(sec.Name, StringComparison.OrdinalIgnoreCase)
		End Function
	End Class

	''' <summary>
	''' Holds the term for KeyFind and exposes one predicate per match mode.
	''' </summary>
	Private Class KeySearch
		Public Name As String
		Public RegExp As Regex

		Public Sub New()
			Name = ""
		End Sub

		Public Sub New(ByVal sName As String)
			Name = sName
		End Sub

		Public Function TestKeyName(ByVal kv As Key) As Boolean
			' Equality ignoring case under the current text comparison rules.
			Return StrComp(Name, kv.Name, CompareMethod.Text) = 0
		End Function

		Public Function KeyFindNameSimple(ByVal kv As Key) As Boolean
			' True when Name occurs anywhere in the key name, ignoring case.
			Return InStr(kv.Name, Name, CompareMethod.Text) > 0
		End Function

		Public Function KeyStartWith(ByVal kv As Key) As Boolean
			Return kv.Name.StartsWith(Name, StringComparison.CurrentCultureIgnoreCase)
		End Function

		Public Function KeyEndsWith(ByVal kv As Key) As Boolean
			Return kv.Name.EndsWith(Name, StringComparison.CurrentCultureIgnoreCase)
		End Function

		Public Function KeyFindNameByExp(ByVal kv As Key) As Boolean
			' Requires RegExp to have been set by KeyFind before use.
			Return RegExp.IsMatch(kv.Name)
		End Function
	End Class

End Class
End Namespace
