Imports System.Text.RegularExpressions


Namespace INI
''' <summary>
''' This class records an INI section. Sections could include several keys.
''' </summary>
''' <remarks></remarks>
<System.Diagnostics.DebuggerDisplay("INI.Section({" & NameOf(Section.Name) & "}): Count = {" & NameOf(Section.Count) & "}")>
Partial Public Class Section
	Implements RenraRia.Localization.ILocalizationResource, ICloneable, IComparable, IComparable(Of Section)
	''' <summary>
	''' Instances of this delegate pass the event to the parent object (parent INI if there is one)
	''' </summary>
	Public Delegate Sub AutoLoadEventHandler(sender As Object, e As INI.INIEventArgs)
	''' <summary>
	''' Event is raised when the section is loaded using the <see cref="ISkipAutoKeyLoad"/> interface of the key
	''' </summary>
	Public Event AutoLoad As AutoLoadEventHandler
	''' <summary>
	''' Indicates any internal error
	''' </summary>
	Public [Error] As ErrorContainer
	''' <summary>
	''' The section name
	''' </summary>
	Private mv_sSection As String = ""
	''' <summary>
	''' Specifies whether this section accepts array keys (<c>Typ.FixFoto</c>)
	''' </summary>
	Private mv_lType As Typ = Typ.Standard
	''' <summary>
	''' The keys of this section
	''' </summary>
	Private _aKeys As New List(Of Key)
	''' <summary>
	''' Indicates whether the section has been modified
	''' </summary>
	Private mv_bDirty As Boolean = False
	''' <summary>
	''' Position when searching for keys in the linear list. A speed optimisation
	''' which starts search in relation to the previous search rather than at index 0.
	''' </summary>
	Private mv_lSearchPos As Integer = 0
	''' <summary>
	''' The structure that holds the current search
	''' </summary>
	Private mv_Search As New Search()
	''' <summary>
	''' Free for the class user
	''' </summary>
	''' <remarks></remarks>
	Public Tag As Object
	''' <summary>
	''' Interne Referenz auf das übergeordnete Objekt (wenn es vorhanden ist)
	''' </summary>
	''' <remarks></remarks>
	Private _Parent As INI.FileBase = Nothing
	''' <summary>
	''' Indicates whether a parent object is present (and the calls to these functions are used)
	''' </summary>
	''' <remarks></remarks>
	Private bParent As Boolean = False
	''' <summary>
	''' Sucht einen Abschnitt der das Suchkriterium erfüllt.
	''' </summary>
	''' <remarks></remarks>
	Friend Class Find
		''' <summary>
		''' Wert, nach dem gesucht werden soll
		''' </summary>
		''' <remarks></remarks>
		Private _Search As String = Nothing
		''' <summary>
		''' Initialisiert die Suchfunktion
		''' </summary>
		''' <param name="SearchName">Name des zu suchenden Abschnittes</param>
		''' <remarks></remarks>
		Public Sub New(ByVal SearchName As String)
			_Search = SearchName
		End Sub
		''' <summary>
		''' Überprüft ob der findbare Abschnitt den Suchkriterien entspricht.
		''' </summary>
		''' <param name="oSection">Abschnitt, der überprüft wird</param>
		''' <returns>Eine Rückgabe für die Find-Methode</returns>
		''' <remarks></remarks>
		Public Function ByName(ByVal oSection As Section) As Boolean
			' A null section matches only when the search name is also Nothing.
			If oSection Is Nothing Then
				Return CObj(oSection) Is CObj(_Search)
			End If
			' The comparison is ordinal and ignores case, so it does not depend on the current
			' culture.
			Return _Search.Equals(oSection.Name, StringComparison.OrdinalIgnoreCase)
		End Function
	End Class
	''' <summary>
	''' Richtlinien für die Suche
	''' </summary>
	Private Class Search
		''' <summary>
		''' Name des Abschnittes, nach dem gesucht wird
		''' </summary>
		Public Name As String
		''' <summary>
		''' Regulärer Ausdruck der verwendet wird um Treffer zu finden
		''' </summary>		
		Public RegExp As Regex
		''' <summary>
		''' Setzt den Standardwert
		''' </summary>
		Public Sub New()
			Name = ""
		End Sub
		''' <summary>
		''' Verwendung wenn: Du nach einem bestimmten Schlüssel suchst
		''' </summary>
		''' <param name="sName">Name des Schlüssels, dem das Suchobjekt entsprechen soll</param>
		Public Sub New(ByVal sName As String)
			Name = sName
		End Sub
		''' <summary>
		''' Gibt TRUE zurück wenn der übergebene Schlüsselname dem Suchhinweis entsprach
		''' </summary>
		''' <param name="oKey">Getesteter Key</param>
		Public Function TestKeyName(ByVal oKey As Key) As Boolean
			' StrComp with CompareMethod.Text compares ignoring case, by the current culture.
			Return StrComp(Name, oKey.Name, CompareMethod.Text) = 0
		End Function
		''' <summary>
		''' Gibt TRUE zurück wenn der übergebene Schlüsselname den Suchhinweis enthielt
		''' </summary>
		''' <param name="oKey">Getesteter Key</param>
		Public Function KeyFindNameSimple(ByVal oKey As Key) As Boolean
			' InStr returns 1 for an empty search string, so an empty Name matches every key.
			Return InStr(oKey.Name, Name, CompareMethod.Text) > 0
		End Function
		''' <summary>
		''' Gibt TRUE zurück wenn der übergebene Schlüsselname mit dem Suchhinweis beginnt.
		''' </summary>
		''' <param name="oKey">Getesteter Key</param>
		Public Function KeyStartWith(ByVal oKey As Key) As Boolean
			Return oKey.Name.StartsWith(Name, StringComparison.CurrentCultureIgnoreCase)
		End Function
		''' <summary>
		''' Gibt TRUE zurück wenn der übergebene Schlüsselname mit dem Suchhinweis endet.
		''' </summary>
		''' <param name="oKey">Getesteter Key</param>
		Public Function KeyEndsWith(ByVal oKey As Key) As Boolean
			Return oKey.Name.EndsWith(Name, StringComparison.CurrentCultureIgnoreCase)
		End Function
		''' <summary>
		''' Gibt TRUE zurück wenn der übergebene Schlüsselname dem regulärem Ausdruck entspricht.
		''' </summary>
		''' <param name="oKey">Getesteter Key</param>
		Public Function KeyFindNameByExp(ByVal oKey As Key) As Boolean
			' RegExp must be set before this is used. The default constructor leaves it Nothing.
			Return RegExp.IsMatch(oKey.Name)
		End Function
	End Class
#Region "Initialisierung"
	''' <summary>
	''' Instance initialization for compatibility
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		[Error] = New ErrorContainer
	End Sub
	''' <summary>
	''' Instance initialization for compatibility
	''' </summary>
	''' <remarks></remarks>
	Public Sub New(ByVal oErrContainer As ErrorContainer, ByVal oParent As INI.FileBase)
		' A missing container is replaced so that [Error].Raise never runs on Nothing.
		If oErrContainer Is Nothing Then
			[Error] = New ErrorContainer()
		Else
			[Error] = oErrContainer
		End If
		_Parent = oParent
		If _Parent Is Nothing Then
			bParent = False
		Else
			bParent = True
		End If
	End Sub
	''' <summary>
	''' Erstellt ein Duplikat dieses Abschnitts.
	''' </summary>
	''' <returns>Ein duplizierte Abschnitt</returns>
	''' <remarks>Diese Funktion kopiert nur die Daten und nicht das Parent-Objekt</remarks>
	Public Function Clone() As Object Implements ICloneable.Clone
		' The copy has a fresh ErrorContainer and no parent, so IsChanged = True below only sets
		' its own dirty flag.
		Dim NewSection As New Section()
		NewSection.INIType = mv_lType
		NewSection.Name = mv_sSection
		For i As Integer = 0 To _aKeys.Count - 1
			NewSection.KeyFill(CType(_aKeys.Item(i).Clone(), Key))
		Next
		' Key copies added through KeyFill raise no events, so the copy must be marked as changed
		' explicitly.
		NewSection.IsChanged = True
		Return NewSection
	End Function
	''' <summary>
	''' Raises the modification event. This function is called when the
	''' section receives an internal notification of a modification by
	''' another element (line or key).
	''' </summary>
	''' <param name="e">The <see cref="INI.INIEventArgs"/> object containing the
	''' event parameters.</param>
	''' <remarks><p>This function is used to call the event including all 
	''' parent elements when the data changes.</p>
	''' <p>Defined events are modified section, deleted lines, new lines etc.</p></remarks>
	Protected Friend Sub OnModified(ByVal e As INI.INIEventArgs)
		' The flag is set before forwarding, so it is already True when the parent handles the
		' event.
		mv_bDirty = True
		If bParent Then
			_Parent.OnModified(e)
		End If
	End Sub
	''' <summary>
	''' Raises the AutoLoad event. This function is called when the
	''' section receives an internal notification of an automatic full load based on
	''' a particular key.</summary>
	''' <param name="e">The <see cref="INI.INIEventArgs"/> object containing the
	''' event parameters.</param>
	Friend Sub OnAutoLoad(ByVal e As INI.INIEventArgs)
		' The sender is the parent, not this section, and it is Nothing when there is no parent.
		RaiseEvent AutoLoad(_Parent, e)
	End Sub
	''' <summary>
	''' Setzt das Parent-Objekt, ohne den Abschnitt im Parent zu importieren.
	''' </summary>
	''' <param name="oINI">Das neue Parent-Objekt</param>
	Friend Sub _SetParent(ByVal oINI As INI.FileBase)
		' Unlike the Parent property, this never calls SectionExists or SectionImport on the new
		' parent.
		_Parent = oINI
		If oINI Is Nothing Then
			bParent = False
		Else
			bParent = True
		End If
	End Sub
#End Region
#Region "Eigenschaften"
	''' <summary>
	''' Enthält eine Referenz auf das Parent-Objekt (normalerweise die INI-Instanz)
	''' </summary>
	''' <remarks><p>Beim Ändern eines Parents (oder Hinzufügen) wird der aktuelle Abschnitt
	''' in den neuen Parent importiert, falls er dort noch nicht existiert.</p></remarks>
	Public Property Parent As INI.FileBase
		Get
			Return _Parent
		End Get
		Set(ByVal value As INI.FileBase)
			_Parent = value
			If _Parent Is Nothing Then
				bParent = False
			Else
				bParent = True
				' Assigning a parent imports this section there if it is missing. The previous
				' parent is not told about the change.
				If Not _Parent.SectionExists(Me) Then
					_Parent.SectionImport(Me, Nothing)
				End If
			End If
		End Set
	End Property
	''' <summary>
	''' Setzt oder gibt den Kommentar des gesuchten Schlüssels zurück
	''' </summary>
	''' <param name="sName">Name des zu suchenden oder zu hinzuzufügenden Schlüssels</param>
	''' <value>Sind mehrere Schlüssel vorhanden, wird der Kommentar des ersten zurück-
	''' gegeben. Existiert der Schlüssel nicht, kann ein Kommentar
	''' gesetzt werden. Dadurch wird aber gleichzeitig ein neuer Schlüssel erzeugt, der vorher
	''' nicht vorhanden war.</value>
	''' <remarks><p>Es wird nur der Kommentar des existierenden Ersten getauscht, alle anderen
	''' bleiben auf dem alten Stand.</p></remarks>
	Public Overloads Property Comment(ByVal sName As String) As String
		Get
			Static Context As String = "Section::Comment"
			If mv_lType = Typ.Standard Then
				Dim SearchResult As Integer() = KeyPos(sName)
				If SearchResult.Length > 0 Then
					' With duplicate names only the first key found gives its comment.
					Return _aKeys(SearchResult(0)).Comment
				End If
				' A missing key raises the not-found error and returns an empty string.
				[Error].Raise(vbObjectError + 2, _Resources(ResourceIndex.ErrorKeyNotFound), Context, sName)
				Return ""
			Else
				' Reading comments by key name works only in Standard sections.
				[Error].Raise(vbObjectError + 3, _Resources(ResourceIndex.ErrorWrongFileType), Context, mv_lType)
				Return ""
			End If
		End Get
		Set(ByVal value As String)
			If mv_lType = Typ.Standard Then
				' A missing name is created with an empty value and the given comment. Only
				' Standard sections support this. Windows and FixFoto raise the wrong-file-type
				' error.
				Dim SearchResult As Integer() = KeyPos(sName)
				If SearchResult.Length > 0 Then
					' With duplicate names only the first key found gets the comment. The others
					' keep theirs.
					_aKeys.Item(SearchResult(0)).Comment = value
					OnModified(New INI.INIEventArgs(_aKeys.Item(SearchResult(0)), INIEventArgs.EventAction.Modified))
				Else
					Dim NewKey As New Key(sName, "", value)
					_aKeys.Add(NewKey)
					OnModified(New INI.INIEventArgs(NewKey, INI.INIEventArgs.EventAction.Add))
				End If
			Else
				' Only Standard sections accept comments by key name.
				[Error].Raise(vbObjectError + 3, _Resources(ResourceIndex.ErrorWrongFileType), "Section::Comment", mv_lType)
			End If
		End Set
	End Property
	''' <summary>
	''' Setzt oder gibt den Kommentar der Line am gesuchten Index zurück
	''' </summary>
	''' <param name="lKey">Index der Line die abgeändert werden soll</param>
	''' <value>Es wird immer nur der Kommentar ab- oder zugefragt, der dem angegebenen
	''' Lines-Index entspricht.</value>
	''' <remarks></remarks>
	Public Overloads Property Comment(ByVal lKey As Integer) As String
		Get
			Static Context As String = "Section::Comment"

			If mv_lType = Typ.Standard Then
				' An out-of-range index is caught and reported through [Error] instead of
				' throwing.
				Try
					Return _aKeys.Item(lKey).Comment
				Catch
					' The caught exception is replaced by the index-out-of-range error.
					[Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorKeyIndexOutOfRange), Context, lKey.ToString)
					Return ""
				End Try
			Else
				[Error].Raise(vbObjectError + 3, _Resources(ResourceIndex.ErrorWrongFileType), Context, mv_lType)
				Return ""
			End If
		End Get
		Set(ByVal value As String)
			Static Context As String = "Section::Comment"

			If mv_lType = Typ.Standard Then
				Try
					_aKeys.Item(lKey).Comment = value
				Catch
					' The caught exception is replaced by the index-out-of-range error.
					[Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorKeyIndexOutOfRange), Context, lKey.ToString)
				End Try
			Else
				[Error].Raise(vbObjectError + 3, _Resources(ResourceIndex.ErrorWrongFileType), Context, mv_lType)
			End If
		End Set
	End Property
	''' <summary>
	''' Returns number of keys present (including empty lines, comments etc..)
	''' </summary>
	''' <returns>The number of elements present. Zero indicates an empty section.</returns>
	Public Function Count() As Integer
		' The Nothing check guards Count only. Other members use _aKeys directly.
		Return If(_aKeys Is Nothing, 0, _aKeys.Count)
	End Function
	''' <summary>
	''' Überprüft die Anzahl der Schlüssel, die nicht leer sind (auch keine Funktion haben).
	''' </summary>
	''' <returns>Anzahl der vorhandenen Schlüssel</returns>
	Public Overridable Function RealEntryCount() As Integer
		If _aKeys Is Nothing Then
			Return 0
		End If

		Dim lResult As Integer = 0
		For i As Integer = 0 To _aKeys.Count - 1
			' Keys reporting IsEmpty are not counted, so this can be lower than Count.
			If Not _aKeys.Item(i).IsEmpty Then
				lResult += 1
			End If
		Next
		Return lResult
	End Function
	''' <summary>
	''' Entfernt alle Schlüssel, nicht nur die Werte, und setzt den Such-Offset zurück!
	''' </summary>
	Public Sub Clear()
		Try
			' Handlers are detached before clearing, so keys still held elsewhere stop marking
			' this section as changed.
			For Each oKey As INI.Key In _aKeys
				RemoveHandler oKey.Dirty, AddressOf KeyDirty
			Next
		Catch
		End Try
		_aKeys.Clear()
		' Every saved index is invalid after Clear, so the search restarts at 0.
		mv_lSearchPos = 0
		OnModified(New INIEventArgs(Me, INIEventArgs.EventAction.Modified))
	End Sub
	''' <summary>
	''' Bestimmt ob der Abschnitt ein Foto-Hinweis-Fach ist, wodurch Mehrfachschlüssel
	''' möglich sind.
	''' </summary>
	''' <value>Die Abschnittsart</value>
	''' <returns>Der aktuell eingestellte Abschnittsmodus</returns>
	''' <remarks><para>Es gibt drei Arten:
	''' 	<list type="table">
	''' 		<item><term><see cref="Typ.Standard"/>:</term><description> Keine Besonderheiten bei den Abschnitten. Typisch für die meisten INI-Files.</description></item>
	''' 		<item><term><see cref="Typ.FixFoto"/>:</term><description>Ein Schlüssel kann mehrfach vorkommen.</description></item>
	''' 		<item><term><see cref="Typ.Windows"/>:</term><description>Erzeugt typische Windows-INI Dateiformate.</description></item>
	''' 	</list>
	''' </para>
	''' <para>Bei einem ungültigen Wert wird ein Fehler im Fehlercontainer ausgelöst und der Typ bleibt unverändert.</para>
	''' </remarks>
	Public Property INIType() As Typ
		Get
			Return mv_lType
		End Get
		Set(ByVal value As Typ)
			Select Case value
				Case Typ.Standard, Typ.Windows, Typ.FixFoto
					' Only the three known types are accepted. Any other value raises an error and
					' keeps the current type.
					mv_lType = value
				Case Else
					[Error].Raise(vbObjectError + 3, _Resources(ResourceIndex.ErrorWrongFileType), "Section::INIType", value.ToString())
			End Select
		End Set
	End Property
	''' <summary>
	''' Gibt an ob der Abschnitt Änderungen enthält, die noch nicht
	''' gespeichert wurden.
	''' </summary>
	''' <value><list>
	''' 	<item>TRUE: Abschnitt wurde geändert.</item>
	'''	 	<item>FALSE: Der Abschnitt ist unverändert.</item>
	''' </list></value>
	''' <remarks>Wird der Wert auf TRUE gesetzt, wird die Änderung auch an
	''' das Parent-Objekt gemeldet.</remarks>
	Public Property IsChanged() As Boolean
		Get
			Return mv_bDirty
		End Get
		Set(ByVal value As Boolean)
			' Only True is passed on to the parent. Setting False clears the local flag alone.
			If value Then
				OnModified(New INIEventArgs(Me, INIEventArgs.EventAction.Modified))
			Else
				mv_bDirty = False
			End If
		End Set
	End Property
	''' <summary>
	''' With duplicate names only the first key found from the current search position is returned,
	''' even in FixFoto.
	''' </summary>
	Public Default Property Item(ByVal sName As String) As Key
		Get
			' Sucht den Schlüssel ausgehend von der Position des zuletzt gesuchten Wertes (mit Extremwertprüfung am Ende der Liste)
			Dim SearchResult As Integer() = KeyPos(sName)
			Select Case SearchResult.Length
				Case 0
					' Kein Wert gefunden
					Return Nothing
				Case 1
					' Ein Wert gefunden
					Return _aKeys.Item(SearchResult(0))
				Case Else
					' Mehr als ein Ergebnis
					Return _aKeys.Item(SearchResult(0))
			End Select
		End Get
		Set(ByVal oKey As Key)
			Dim SearchResult As Integer() = KeyPos(sName)
			' The lookup above already used sName. Renaming afterwards makes the stored key answer
			' to sName. A null oKey throws here.
			oKey.Name = sName		' Sicherheitserweiterung um sicherzustellen, dass der Namen mit dem Objekte funktioniert
			Select Case SearchResult.Length
				Case 0
					' Kein Wert funden: Wert wird zu das Ende der Liste angefügt
					KeyAdd(oKey)
				Case Else
					' Ein Wert funden: Wert wird ersetzt
					Try
						' The replaced key's Dirty handler is detached, so it no longer reports
						' into this section.
						RemoveHandler _aKeys.Item(SearchResult(0)).Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
					Catch ex As System.Exception
					End Try
					_aKeys.Item(SearchResult(0)) = oKey
					AddHandler oKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
					OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Modified))
			End Select
		End Set
	End Property
	''' <summary>
	''' An index out of range returns Nothing instead of throwing.
	''' </summary>
	Public Default Property Item(ByVal lPos As Integer) As Key
		Get
			If lPos < 0 OrElse lPos > _aKeys.Count - 1 Then
				Return Nothing
			Else
				Return _aKeys.Item(lPos)
			End If
		End Get
		Set(ByVal oKey As Key)
			Select Case lPos
				Case Is >= 0
					' An index outside the list is ignored without an error.
					If lPos > _aKeys.Count - 1 Then
						' Ausserhalb der Liste
						Return
					Else
						Try
							RemoveHandler _aKeys.Item(lPos).Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
						Catch ex As System.Exception
						End Try
						_aKeys.Item(lPos) = oKey
						AddHandler oKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
						OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Add))
					End If
				Case Else
					Return
			End Select
		End Set
	End Property
	Public Property KeyObjectStructuredData(ByVal sName As String, Optional ByVal InclusiveName As Boolean = True) As Key()
		Get
			Dim oResult As New List(Of Key)
			If String.IsNullOrEmpty(sName) Then Return oResult.ToArray()
			For Each oKey As Key In _aKeys
				If (InclusiveName AndAlso String.Equals(oKey.Name, sName, StringComparison.OrdinalIgnoreCase)) OrElse (oKey.Name IsNot Nothing AndAlso oKey.Name.StartsWith(sName & ".", StringComparison.OrdinalIgnoreCase)) Then
					oResult.Add(oKey)
				End If
			Next
			Return oResult.ToArray()
		End Get
		Set(ByVal oKeys As Key())
			' A null or empty name leaves the section unchanged.
			If String.IsNullOrEmpty(sName) Then Return
			Dim oHistoric As Key() = KeyObjectStructuredData(sName, InclusiveName)
			Dim lStartPos As Integer = _aKeys.Count
			If oHistoric.Length > 0 Then
				' The new block is inserted where the first old key stood, so it keeps its place.
				' When no old keys exist, lStartPos stays at Count and the block is appended.
				lStartPos = _aKeys.IndexOf(oHistoric(0))
				For Each HKey As Key In oHistoric
					Try
						RemoveHandler HKey.Dirty, AddressOf KeyDirty
						_aKeys.Remove(HKey)
						OnModified(New INIEventArgs(HKey, INIEventArgs.EventAction.Delete))
					Catch
					End Try
				Next
			End If
			' Null entries in oKeys are skipped, and every other key is renamed before it is
			' inserted.
			For Each NewKey As Key In oKeys
				' Select Case True takes the first matching case, so a key named exactly sName is
				' left alone before the dot rules are checked.
				Select Case True
					Case NewKey Is Nothing
						' Nothing to do
						Continue For
					Case String.IsNullOrEmpty(NewKey.Name)
						NewKey.Name = sName
					Case NewKey.Name = sName
						' Nothing to do
					Case Not NewKey.Name.Contains(".")
						NewKey.Name = sName
					' Only the part before the first dot is replaced. For sName "Pos", "Other.X"
					' and "Position.X" both become "Pos.X", while "Pos.X" stays as it is.
					Case Not NewKey.Name.StartsWith(sName & ".")
						Dim tmpName As String() = NewKey.Name.Split("."c)
						If Not tmpName(0).Equals(sName) Then
							tmpName(0) = sName
						End If
						NewKey.Name = String.Join(".", tmpName)
						tmpName = Nothing
				End Select
				AddHandler NewKey.Dirty, AddressOf KeyDirty
				_aKeys.Insert(lStartPos, NewKey)
				OnModified(New INIEventArgs(NewKey, INIEventArgs.EventAction.Add))
				' Advancing the position keeps the new keys in the order of oKeys.
				lStartPos += 1
			Next
		End Set
	End Property
	''' <summary>
	''' Liest den Wert des Schlüssels aus. Ist der Abschnitt
	''' ein Foto-Hinweis-Fach, wird bei mehreren Treffern ein Array aus Keys zurückgegeben
	''' </summary>
	''' <param name="sName">Name des Schlüssels</param>
	''' <value>Ein Schlüssel, ein Array aus Keys oder ein Wert (String, String(), Integer,
	''' Double, Decimal, Boolean). <c>Nothing</c> löscht den Schlüssel.</value>
	''' <returns>Wert des Schlüssels</returns>
	''' <remarks></remarks>
	Public Property Key(ByVal sName As String) As Object
		Get
			' Sucht den Schlüssel ausgehend von der Position des zuletzt gesuchten Wertes (mit Extremwertprüfung am Ende der Liste)
			Dim SearchResult As Integer() = KeyPos(sName)

			Select Case SearchResult.Length
				Case 0
					' Kein Wert gefunden
					Return Nothing
				Case 1
					' Ein Wert gefunden
					Return _aKeys.Item(SearchResult(0))
				' In FixFoto several matches come back as Key(), but a single match comes back as
				' a plain Key. Callers must handle both.
				Case Else
					' Mehr als ein Ergebnis
					Select Case mv_lType
						Case Typ.Standard, Typ.Windows
							Return _aKeys.Item(SearchResult(0))
						Case Typ.FixFoto
							Dim arrKey(SearchResult.GetUpperBound(0)) As Key
							For i As Integer = 0 To SearchResult.GetUpperBound(0)
								arrKey(i) = _aKeys.Item(SearchResult(i))
							Next
							Return arrKey
						Case Else
							Return Nothing
					End Select
			End Select
		End Get
		Set(ByVal oKey As Object)
			Static Context As String = "Section::Key"
			' Sucht den Schlüssel ausgehend von der Position des zuletzt gesuchten Wertes (mit Extremwertprüfung am Ende der Liste)
			Dim SearchResult As Integer() = KeyPos(sName)

			Select Case SearchResult.Length
				Case 0
					' Kein Wert gefunden
					Select Case True
						Case TypeOf oKey Is Key
							CType(oKey, Key).Name = sName
							KeyAdd(CType(oKey, Key))
						Case TypeOf oKey Is String
							KeyAdd(sName, CStr(oKey))
						Case TypeOf oKey Is String()
							Select Case mv_lType
								Case Typ.FixFoto
									KeyAdd(sName, CType(oKey, String()))
								Case Else
									If CType(oKey, String()).Length = 1 Then
										KeyAdd(sName, CType(oKey, String()))
									Else
										' Fehler bei keinem Arry bei keinem Fotohinweis Abschnitt. [1] INI-Section Formatfehler. [3] Kann keinen Wert eines fremden Typs zuweisen!
										[Error].Raise(vbObjectError + 3, _Resources(ResourceIndex.ErrorWrongFileType) & " " & _Resources(ResourceIndex.ErrorNoKeyArraysSupported), Context, sName)
									End If
							End Select
						Case TypeOf oKey Is Integer
							KeyAdd(sName, CStr(oKey))
						Case TypeOf oKey Is Double
							' Double and Decimal are written with en-US formatting, so the decimal
							' point is always ".". For example 1234.5 is stored as "1234.5"
							' whatever the UI culture is.
							KeyAdd(sName, DirectCast(oKey, Double).ToString(_USProvider))
						Case TypeOf oKey Is Decimal
							KeyAdd(sName, DirectCast(oKey, Decimal).ToString(_USProvider))
						Case TypeOf oKey Is Boolean
							' CInt(True) is -1, so True is stored as "-1" and False as "0".
							' KeyExt(Boolean) reads any non-zero integer as True.
							KeyAdd(sName, CInt(oKey).ToString())
						' A missing key set to Nothing is left missing, and no error is raised.
						Case oKey Is Nothing
							' Nothing to do

						Case Else
							' Fehlerhafte Typübergabe
							[Error].Raise(vbObjectError + 4, _Resources(ResourceIndex.ErrorWrongDataType), "Section(" & mv_sSection & ")::Key", _Resources(ResourceIndex.Value) & ": " & TypeName(oKey))
					End Select
				Case Else
					' Ein oder mehrere Werte gefunden
					Select Case True
						Case TypeOf oKey Is Key
							' Only the first key found is replaced. The new key takes sName as its
							' name, so later lookups find it.
							CType(oKey, Key).Name = sName
							Try
								' The old key's Dirty handler is removed, so later changes to the
								' replaced key no longer mark this section.
								RemoveHandler _aKeys.Item(SearchResult(0)).Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
							Catch
							End Try
							_aKeys.Item(SearchResult(0)) = CType(oKey, Key)
							AddHandler CType(oKey, Key).Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
							OnModified(New INIEventArgs(CType(oKey, Key), INIEventArgs.EventAction.Modified))
						Case TypeOf oKey Is String
							_aKeys.Item(SearchResult(0))._Value = CStr(oKey)
							OnModified(New INIEventArgs(_aKeys.Item(SearchResult(0)), INIEventArgs.EventAction.Modified))
						Case TypeOf oKey Is String()
							Select Case mv_lType
								Case Typ.FixFoto
									' Mehrere Keys auf einmal
									KeyDelete(sName)
									KeyAdd(sName, CType(oKey, String()))
								Case Else
									If CType(oKey, String()).Length = 1 Then
										_aKeys.Item(SearchResult(0))._Value = CType(oKey, String())(0)
										OnModified(New INIEventArgs(_aKeys.Item(SearchResult(0)), INIEventArgs.EventAction.Modified))
									Else
										' Fehler bei keinem Arry bei keinem Fotohinweis Abschnitt. [1] INI-Section Formatfehler. [3] Kann keinen Wert eines fremden Typs zuweisen!
										[Error].Raise(vbObjectError + 3, _Resources(ResourceIndex.ErrorWrongFileType) & " " & _Resources(ResourceIndex.ErrorNoKeyArraysSupported), Context, sName)
									End If
							End Select
						Case TypeOf oKey Is Integer
							_aKeys.Item(SearchResult(0))._Value = CStr(oKey)
							OnModified(New INIEventArgs(_aKeys.Item(SearchResult(0)), INIEventArgs.EventAction.Modified))
						Case TypeOf oKey Is Double
							_aKeys.Item(SearchResult(0))._Value = DirectCast(oKey, Double).ToString(_USProvider)
							OnModified(New INIEventArgs(_aKeys.Item(SearchResult(0)), INIEventArgs.EventAction.Modified))
						Case TypeOf oKey Is Decimal
							_aKeys.Item(SearchResult(0))._Value = DirectCast(oKey, Decimal).ToString(_USProvider)
							OnModified(New INIEventArgs(_aKeys.Item(SearchResult(0)), INIEventArgs.EventAction.Modified))
						Case TypeOf oKey Is Boolean
							_aKeys.Item(SearchResult(0))._Value = CInt(oKey).ToString()
							OnModified(New INIEventArgs(_aKeys.Item(SearchResult(0)), INIEventArgs.EventAction.Modified))

						' Nothing deletes every key with this name. Any type not listed here
						' leaves the existing key unchanged and raises no error in this branch.
						Case oKey Is Nothing
							' Schlüssel löschen
							KeyDelete(sName)
					End Select
			End Select
		End Set
	End Property
	''' <summary>
	''' Diese Sub bearbeitet den Wert des angegebenen schlüssels.
	''' </summary>
	''' <param name="lPos"></param>
	Public Property Key(ByVal lPos As Integer) As Key
		Get
			' An index out of range returns Nothing instead of throwing.
			If lPos < 0 OrElse lPos > _aKeys.Count - 1 Then
				Return Nothing
			Else
				Return _aKeys.Item(lPos)
			End If
		End Get
		Set(ByVal oKey As Key)
			Select Case lPos
				Case Is >= 0
					' An index outside the list is ignored without an error.
					If lPos > _aKeys.Count - 1 Then
						' Ausserhalb der Liste
						Return
					Else
						Try
							RemoveHandler _aKeys.Item(lPos).Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
						Catch
						End Try
						_aKeys.Item(lPos) = oKey
						AddHandler oKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
						OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Modified))
					End If
				Case Else
					Return
			End Select
		End Set
	End Property
	''' <summary>
	''' Löscht alle Schlüssel des angegebenen Namens.
	''' </summary>
	''' <param name="sKey">Name des zu löschenden Schlüssels</param>
	''' <returns>TRUE: Der Schlüssel wurde gelöscht.<br />
	''' FALSE: Schlüssel nicht gefunden und nicht gelöscht.</returns>
	''' <remarks></remarks>
	Public Function KeyDelete(ByVal sKey As String) As Boolean
		Dim sRes As Integer() = KeyPos(sKey)
		If sRes.Length > 0 Then
			Dim oKey As Key
			' Removes from the highest index down, so indices still waiting to be removed do not
			' shift.
			For i As Integer = sRes.GetUpperBound(0) To 0 Step -1
				oKey = _aKeys.Item(sRes(i))
				Try
					RemoveHandler oKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
				Catch
				End Try
				_aKeys.RemoveAt(sRes(i))
				OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Delete))
			Next
			Return True
		End If
		Return False
	End Function
	''' <summary>
	''' Löscht die gefundenen Schlüssel
	''' </summary>
	''' <param name="aValues">Array der Schlüsselnamen</param>
	''' <returns>TRUE: Mindestens ein Schlüssel wurde gelöscht.</returns>
	Public Function KeysDelete(ParamArray aValues As String()) As Boolean
		Dim bResult As Boolean = False
		If aValues.Length = 0 Then
			Return False
		End If
		Dim i As Integer = 0
		' i only advances when nothing was removed, because after RemoveAt(i) the next key moves
		' into slot i.
		While i < _aKeys.Count
			If Array.FindIndex(Of String)(aValues, Function(sValue As String) _aKeys(i).Name.Equals(sValue, StringComparison.OrdinalIgnoreCase)) > -1 Then
				Try
					RemoveHandler _aKeys(i).Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
					OnModified(New INIEventArgs(_aKeys(i), INIEventArgs.EventAction.Delete))
				Catch ex As System.Exception
				End Try
				_aKeys.RemoveAt(i)
				bResult = True
			Else
				i += 1
			End If
		End While
		' Shrinks the list capacity after removals.
		_aKeys.TrimExcess()
		Return bResult
	End Function
	''' <summary>
	''' Löscht die gefundenen Schlüssel
	''' </summary>
	''' <param name="aValues">Liste der zu löschenden Schlüssel</param>
	''' <returns>TRUE: Mindestens ein Schlüssel wurde verarbeitet.</returns>
	Public Function KeysDelete(aValues As IEnumerable(Of Key)) As Boolean
		Dim bResult As Boolean = False
		' Returns True whenever aValues holds any item, and raises Delete for each item, even for
		' keys that are not in this section.
		For Each oKey As INI.Key In aValues
			Try
				RemoveHandler oKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
				OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Delete))
			Catch ex As System.Exception
			End Try
			_aKeys.Remove(oKey)
			bResult = True
		Next
		_aKeys.TrimExcess()
		Return bResult
	End Function
	''' <summary>
	''' Sortiert alle Schlüssel nach Schlüsselnamen, wobei die Groß- 
	''' bzw. Kleinschreibung ignoriert wird.
	''' </summary>
	Public Overridable Sub KeySort()
		' List.Sort is not stable, so keys the comparer treats as equal may change their relative
		' order.
		_aKeys.Sort(New KeyNameComparer())
		Me.OnModified(New INIEventArgs(INIEventArgs.EventCreator.Section, INIEventArgs.EventAction.Sort, Nothing))
	End Sub
	''' <summary>
	''' Sortiert einen Teil der Abschnittsliste ab einer bestimmten Startzeile 
	''' auf einen bestimmten Index nach dem Schlüsselnamen, und zwar ohne Berücksichtigung 
	''' der Groß- und Kleinschreibung. 
	''' </summary>
	''' <param name="lStartIndex">Startzeile bei der die Sortierung einsetzen soll.</param>
	''' <param name="lEndIndex">Letzte Zeile die sortiert wird. Der Standardwert ist -1, wodurch das Ende
	''' als Index benutzt wird.</param>
	''' <remarks><p>Liegt der Startwert außerhalb der Liste, wird nichts sortiert.
	''' Ein Endwert außerhalb der Liste oder kleiner als 0 bedeutet das Ende der Liste.
	''' Ein Startwert kleiner als 0 wird als 0 behandelt.</p></remarks>
	Public Overridable Sub KeySort(ByVal lStartIndex As Integer, Optional ByVal lEndIndex As Integer = -1)
		If _aKeys.Count = 0 Then
			Return
		End If
		If lStartIndex >= _aKeys.Count Then
			Return
		End If
		If lStartIndex < 0 Then
			lStartIndex = 0
		End If
		' Out-of-range ends are clamped. With 10 keys, KeySort(3) sorts 3..9 (count 7) and
		' KeySort(-2, 20) sorts 0..9. A start past the end returns early.
		If lEndIndex < 0 OrElse lEndIndex >= _aKeys.Count Then
			lEndIndex = _aKeys.Count - 1
		End If
		Dim lCount As Integer = lEndIndex - lStartIndex + 1
		If lCount <= 0 Then
			Return
		End If
		' List.Sort is not stable, so keys the comparer treats as equal may swap places.
		_aKeys.Sort(lStartIndex, lCount, New KeyNameComparer())
		Me.OnModified(New INIEventArgs(INIEventArgs.EventCreator.Section, INIEventArgs.EventAction.Sort, Nothing))
	End Sub
	''' <summary>
	''' Sortiert einen Teil der Abschnittsliste ab einer bestimmten Startzeile 
	''' auf einen bestimmten Index nach den Vorgaben einer Comparer-Klasse. 
	''' </summary>
	''' <param name="lStartIndex">Startzeile bei der die Sortierung einsetzen soll.</param>
	''' <param name="lEndIndex">Letzte Zeile die sortiert wird. Ein Wert kleiner als 0 bedeutet das Ende
	''' der Liste.</param>
	''' <param name="oComparer">Instanz einer Comparer-Klasse, die Anweisungen enthält, um den Abschnitt zu sortieren.</param>
	Public Overridable Sub KeySort(ByVal lStartIndex As Integer, ByVal lEndIndex As Integer, ByVal oComparer As Comparer(Of Key))
		If _aKeys.Count = 0 Then
			Return
		End If
		If lStartIndex >= _aKeys.Count Then
			Return
		End If
		If lStartIndex < 0 Then
			lStartIndex = 0
		End If
		If lEndIndex < 0 OrElse lEndIndex >= _aKeys.Count Then
			lEndIndex = _aKeys.Count - 1
		End If
		Dim lCount As Integer = lEndIndex - lStartIndex + 1
		If lCount <= 0 Then
			Return
		End If
		_aKeys.Sort(lStartIndex, lCount, oComparer)
		Me.OnModified(New INIEventArgs(INIEventArgs.EventCreator.Section, INIEventArgs.EventAction.Sort, Nothing))
	End Sub
	''' <summary>
	''' Löscht den Schlüssel am angegebenen Index und lässt daher
	''' die gesamte Zeile komplett verschwinden.
	''' </summary>
	''' <param name="lKey"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function KeyDelete(ByVal lKey As Integer) As Boolean
		' A negative or too large index returns False without an error.
		If lKey < 0 Or lKey >= _aKeys.Count Then
			' Or evaluates both sides, which is harmless here because neither side has side
			' effects.
			Return False
		Else
			Dim oKey As INI.Key = _aKeys.Item(lKey)
			Try
				RemoveHandler oKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
			Catch
			End Try
			_aKeys.RemoveAt(lKey)
			OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Delete))
			Return True
		End If
	End Function
	''' <summary>
	''' Löscht den angegebenen Schlüssel
	''' </summary>
	''' <param name="oKey">Schlüssel, der entfernt werden soll.</param>
	''' <returns>TRUE: Der Schlüssel wurde gefunden und gelöscht</returns>
	Public Function KeyDelete(oKey As Key) As Boolean
		' Removal is by reference. Finally raises Delete after a successful removal, even though
		' Return True has already run.
		If _aKeys.Remove(oKey) Then
			Try
				RemoveHandler oKey.Dirty, AddressOf Me.KeyDirty
				Return True
			Catch
			Finally
				OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Delete))
			End Try

		End If
		Return False
	End Function
	''' <summary>
	''' Gibt an, ob der Schlüssel im Abschnitt existiert.
	''' </summary>
	''' <param name="sKey">Schlüsselname</param>
	''' <returns>TRUE: Der Schlüssel existiert, FALSE: Nicht existent</returns>
	''' <remarks>Diese Funktions prüft nur, ob es Schlüssel des angegebenen Namen
	''' gibt. Der Wert dahinter hat keinen Bezug.</remarks>
	Public Function KeyExists(ByVal sKey As String) As Boolean
		' Runs a full KeyPos search, so in Standard and Windows it moves the saved search
		' position.
		Dim sRes As Integer() = KeyPos(sKey)
		If sRes.Length > 0 Then
			Return True
		Else
			Return False
		End If
	End Function
	''' <summary>
	''' Überprüft, ob der angegebene Schlüsselindex innerhalb der Liste liegt.
	''' </summary>
	''' <param name="lKey">Schlüsselindex, der getestet werden soll.</param>
	''' <returns>Gibt TRUE zurück, wenn der Testschlüsselindex innerhalb der
	''' vorhandenen Liste ist.</returns>
	''' <remarks><p>Leerzeilen zählen auch zur Liste mit.</p></remarks>
	Public Function KeyExists(ByVal lKey As Integer) As Boolean
		' Empty lines count, so any index from 0 to Count - 1 exists.
		If lKey > -1 AndAlso lKey < _aKeys.Count Then
			Return True
		Else
			Return False
		End If
	End Function
	''' <summary>
	''' Liest den Schlüsselwert einfach aus. Diese Funktion ist nur zu Kompatibilitätszwecken drin.
	''' </summary>
	''' <param name="sKey">Datenschlüssel, der ausgelesen werden soll.</param>
	''' <param name="vNoMatch">Wert, der zurückgegeben wird wenn der Datenschlüssel nicht 
	''' vorhanden war.</param>
	''' <returns>Angeforderter oder Standard-Wert.</returns>
	Public Function KeyExt(ByVal sKey As String, Optional ByVal vNoMatch As String = "") As String
		' KeyExists runs KeyPos, and so does Key(sKey), so the name is searched twice.
		If KeyExists(sKey) Then
			Dim oStoreResult As Object = Key(sKey)
			Select Case True
				Case TypeOf oStoreResult Is Key
					Return CType(oStoreResult, Key)._Value
				Case TypeOf oStoreResult Is Key()
					If CType(oStoreResult, Key()).Length = 1 Then
						Return CType(oStoreResult, Key())(0)._Value
					End If
					' Several keys with one name cannot be read as one text. The error is raised
					' and vNoMatch is returned.
					[Error].Raise(vbObjectError + 5, _Resources(ResourceIndex.ErrorNoKeyArraysSupported), "Section::KeyExt", sKey)
			End Select
		End If
		Return vNoMatch
	End Function
	''' <summary>
	''' Liest den Schlüsselwert als Ganzzahl aus.
	''' </summary>
	''' <param name="sKey">Datenschlüssel, der ausgelesen werden soll</param>
	''' <param name="NoMatch">Wert, der zurückgegeben wird wenn der Datenschlüssel nicht 
	''' vorhanden war.</param>
	''' <returns>Angeforderter oder Standard-Wert.</returns>
	Public Function KeyExt(ByVal sKey As String, ByVal NoMatch As Integer) As Integer
		If KeyExists(sKey) Then
			Dim lResult As Integer
			Dim oStoreResult As Object = Key(sKey)
			Select Case True
				Case TypeOf oStoreResult Is Key
					' Integer.TryParse uses the current culture. Text that does not parse falls
					' through to NoMatch with no error.
					If Integer.TryParse(CType(oStoreResult, Key)._Value, lResult) Then
						Return lResult
					End If
				Case TypeOf oStoreResult Is Key()
					If CType(oStoreResult, Key()).Length = 1 Then
						If Integer.TryParse(CType(oStoreResult, Key())(0)._Value, lResult) Then
							Return lResult
						End If
					Else
						[Error].Raise(vbObjectError + 5, _Resources(ResourceIndex.ErrorNoKeyArraysSupported), "Section::KeyExt(Integer)", sKey)
						Return NoMatch
					End If
			End Select
		End If
		Return NoMatch
	End Function
	''' <summary>
	''' Liest den Schlüsselwert als Gleitkommazahl aus
	''' </summary>
	''' <param name="sKey">Datenschlüssel, der ausgelesen werden soll</param>
	''' <param name="NoMatch">Wert, der zurückgegeben wird wenn der Datenschlüssel nicht 
	''' vorhanden war.</param>
	''' <returns>Angeforderter oder Standard-Wert.</returns>
	Public Function KeyExt(ByVal sKey As String, ByVal NoMatch As Double) As Double
		If KeyExists(sKey) Then
			Dim lResult As Double
			Dim oStoreResult As Object = Key(sKey)
			Select Case True
				Case TypeOf oStoreResult Is Key
					' NumberStyles.Any with en-US accepts thousands separators and a currency
					' sign, so "1,234.5" reads as 1234.5.
					If Double.TryParse(CType(oStoreResult, Key)._Value, System.Globalization.NumberStyles.Any, _USProvider, lResult) Then
						Return lResult
					End If
				Case TypeOf oStoreResult Is Key()
					If CType(oStoreResult, Key()).Length = 1 Then
						If Double.TryParse(CType(oStoreResult, Key())(0)._Value, System.Globalization.NumberStyles.Any, _USProvider, lResult) Then
							Return lResult
						End If
					Else
						[Error].Raise(vbObjectError + 5, _Resources(ResourceIndex.ErrorNoKeyArraysSupported), "Section::KeyExt(Double)", sKey)
						Return NoMatch
					End If
			End Select
		End If
		Return NoMatch
	End Function
	''' <summary>
	''' Liest den Schlüsselwert als Dezimalzahl aus.
	''' </summary>
	''' <param name="sKey">Datenschlüssel, der ausgelesen werden soll.</param>
	''' <param name="NoMatch">Wert, der zurückgegeben wird wenn der Datenschlüssel nicht 
	''' vorhanden war.</param>
	''' <returns>Angeforderter oder Standard-Wert.</returns>
	Public Function KeyExt(ByVal sKey As String, ByVal NoMatch As Decimal) As Decimal
		If KeyExists(sKey) Then
			Dim lResult As Decimal
			Dim oStoreResult As Object = Key(sKey)
			Select Case True
				Case TypeOf oStoreResult Is Key
					If Decimal.TryParse(CType(oStoreResult, Key)._Value, System.Globalization.NumberStyles.Any, _USProvider, lResult) Then
						Return lResult
					End If
				Case TypeOf oStoreResult Is Key()
					If CType(oStoreResult, Key()).Length = 1 Then
						If Decimal.TryParse(CType(oStoreResult, Key())(0)._Value, System.Globalization.NumberStyles.Any, _USProvider, lResult) Then
							Return lResult
						End If
					Else
						[Error].Raise(vbObjectError + 5, _Resources(ResourceIndex.ErrorNoKeyArraysSupported), "Section::KeyExt(Decimal)", sKey)
						Return NoMatch
					End If
			End Select
		End If
		Return NoMatch
	End Function
	''' <summary>
	''' Liest den Schlüsselwert als Wahrheitswert aus.
	''' </summary>
	''' <param name="sKey">Datenschlüssel, der ausgelesen werden soll.</param>
	''' <param name="NoMatch">Wert, der zurückgegeben wird wenn der Datenschlüssel nicht 
	''' vorhanden war.</param>
	''' <returns>Angeforderter oder Standard-Wert.</returns>
	Public Function KeyExt(ByVal sKey As String, ByVal NoMatch As Boolean) As Boolean
		If KeyExists(sKey) Then
			Dim Test As Boolean
			' Holds the integer form, which is checked before the text forms "True" and "False".
			Dim NumberTest As Integer
			Dim OptionRaw As Object = Key(sKey)
			Select Case True
				Case TypeOf OptionRaw Is Key
					' The integer form is tried first, so "0" is False and "-1" or "1" is True.
					' Only after that are "True" or "false" accepted, ignoring case. Any other
					' text returns NoMatch.
					If Integer.TryParse(CType(OptionRaw, Key)._Value, NumberTest) Then
						Return If(NumberTest = 0, False, True)
					ElseIf Boolean.TryParse(CType(OptionRaw, Key)._Value, Test) Then
						Return Test
					End If
				Case TypeOf OptionRaw Is Key()
					If CType(OptionRaw, Key()).Length = 1 Then
						If Integer.TryParse(CType(OptionRaw, Key())(0)._Value, NumberTest) Then
							Return If(NumberTest = 0, False, True)
						ElseIf Boolean.TryParse(CType(OptionRaw, Key)._Value, Test) Then
							Return Test
						End If
					Else
						[Error].Raise(vbObjectError + 5, _Resources(ResourceIndex.ErrorNoKeyArraysSupported), "Section::KeyExt(Integer)", sKey)
						Return NoMatch
					End If
			End Select
		End If
		Return NoMatch
	End Function
	''' <summary>
	''' Fügt einen Schlüssel ohne Prüfung und ohne Änderungsmeldung an die Liste an.
	''' </summary>
	''' <param name="oKey">Zu hinzufügender Schlüssel.</param>
	Friend Sub KeyFill(ByVal oKey As Key)
		' No duplicate check and no OnModified. Clone relies on this and then sets IsChanged
		' itself.
		_aKeys.Add(oKey)
		AddHandler oKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
	End Sub
	''' <summary>
	''' Meldet die Änderung eines Schlüssels weiter
	''' </summary>
	''' <remarks></remarks>
	Private Sub KeyDirty(ByVal oKey As Key)
		OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Modified))
	End Sub
	''' <summary>
	''' Fügt einen neuen Schlüssel zur Liste hinzu.
	''' </summary>
	''' <param name="oKey">Schlüssel, der Anhängt werden soll.</param>
	''' <returns>TRUE: Der Datensatz wurde hinzugefügt. FALSE: Schlüssel ist bereits vorhanden und der Abschnitt erlaubt keine Mehrfachschlüssel.</returns>
	Public Function KeyAdd(ByVal oKey As Key) As Boolean
		' The Length check lets unnamed keys, such as blank or comment lines, repeat even where
		' names must be unique. A duplicate named key returns False and raises no error.
		If oKey.Name.Length > 0 AndAlso KeyExists(oKey.Name) AndAlso mv_lType <> Typ.FixFoto Then
			Return False
		End If
		' Added at the end of the list, so its position is Count - 1 afterwards.
		_aKeys.Add(oKey)
		' The handler is attached after adding, so only later changes are reported.
		AddHandler oKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
		OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Add))
		Return True
	End Function
	''' <summary>
	''' Fügt einen neuen Schlüssel in die Liste der Keys dieses Abschnitts hinzu.
	''' </summary>
	''' <param name="sName">Name des hinzufügenden Schlüssels.</param>
	''' <param name="sValue">String der den Wert enthält.</param>
	''' <param name="sComment">Kommentar der zu dem Schlüssel dazugefügt wird.</param>
	''' <returns>TRUE: Schlüssel erfolgreich eingetragen.</returns>
	''' <remarks>Diese Funktion schreibt ohne weitere Konvertierung den Text
	''' in den Schlüssel.</remarks>
	Public Function KeyAdd(ByVal sName As String, Optional ByVal sValue As String = "", Optional ByVal sComment As String = "") As Boolean
		If sName.Length > 0 AndAlso KeyExists(sName) AndAlso mv_lType <> Typ.FixFoto Then
			Return False
		End If

		Dim NewKey As New INI.Key(sName, sValue, sComment)
		' The handler is attached before adding, so the new key reports its changes from the
		' start.
		AddHandler NewKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
		_aKeys.Add(NewKey)
		' Adding by name reports Create, while adding a Key object reports Add.
		OnModified(New INIEventArgs(NewKey, INIEventArgs.EventAction.Create))
		Return True
	End Function
	''' <summary>
	''' Fügt einen neuen Schlüssel mit mehreren Werten in die Liste der Keys dieses Abschnitts hinzu.
	''' </summary>
	''' <param name="sName">Name des hinzufügenden Schlüssels.</param>
	''' <param name="aValue">Einzufügende Schlüsselwerte</param>
	''' <returns>TRUE: Schlüssel erfolgreich eingetragen.</returns>
	''' <remarks>Diese Funktion schreibt ohne weitere Konvertierung den Text
	''' in den Schlüssel.</remarks>
	Public Function KeyAdd(ByVal sName As String, ByVal aValue As String()) As Boolean
		If aValue Is Nothing Then
			Return False
		End If
		' A duplicate name is rejected before the array length is checked.
		If sName.Length > 0 AndAlso KeyExists(sName) AndAlso mv_lType <> Typ.FixFoto Then
			Return False
		End If
		' Outside FixFoto only a single value is allowed. An empty array adds nothing and returns
		' False.
		If mv_lType <> Typ.FixFoto AndAlso aValue.Length > 1 Then
			Return False
		End If
		Dim bResult As Boolean = False
		Dim nKey As INI.Key
		For i As Integer = 0 To aValue.GetUpperBound(0)
			nKey = New Key(sName, aValue(i), "")
			_aKeys.Add(nKey)
			' Each value becomes its own key with the same name and an empty comment.
			AddHandler nKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
			OnModified(New INIEventArgs(nKey, INIEventArgs.EventAction.Create))
			bResult = True
		Next
		Return bResult
	End Function
	''' <summary>
	''' Fügt einen Schlüssel an der angegebenen Stelle in die Liste ein.
	''' </summary>
	''' <param name="lIndex">Index an dem der Schlüssel hinzugefügt werden soll</param>
	''' <param name="oKey">Schlüssel der eingefügt werden soll</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function KeyInsert(ByVal lIndex As Integer, ByVal oKey As Key) As Boolean
		'Einfügen bei existierenden Namen prüfen
		If oKey.Name.Length > 0 AndAlso KeyExists(oKey.Name) AndAlso mv_lType <> Typ.FixFoto Then
			Return False
		End If
		' -1 means append. Any other negative index is passed on to List.Insert, which throws
		' ArgumentOutOfRangeException.
		If lIndex = -1 Then
			lIndex = _aKeys.Count
		End If
		' lIndex may equal Count, which appends. Anything larger returns False.
		If lIndex > _aKeys.Count Then
			Return False
		End If
		_aKeys.Insert(lIndex, oKey)
		AddHandler oKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
		OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Add))
		Return True
	End Function
	''' <summary>
	''' Fügt einen Schlüssel an der angegebenen Stelle in die Liste ein.
	''' </summary>
	''' <param name="lIndex">Index an dem der Schlüssel hinzugefügt werden soll</param>
	''' <param name="sName">Name des hinzufügenden Schlüssels.</param>
	''' <param name="sValue">Wert des einzufügenden Schlüssels.</param>
	''' <param name="sComment">Kommentar des einzufügenden Schlüssels.</param>
	''' <returns>TRUE: Schlüssel wurde korrekt hinzugefügt.<br/>
	''' FALSE: Eingabeparameter sind ungültig oder Name bereits vorhanden.</returns>
	Public Function KeyInsert(ByVal lIndex As Integer, ByVal sName As String, Optional ByVal sValue As String = "", Optional ByVal sComment As String = "") As Boolean
		'Einfügen bei existierenden Namen prüfen
		If sName.Length > 0 AndAlso KeyExists(sName) AndAlso mv_lType <> Typ.FixFoto Then
			Return False
		End If
		If lIndex = -1 Then
			lIndex = _aKeys.Count
		End If
		' lIndex may equal Count, which appends. Anything larger returns False.
		If lIndex > _aKeys.Count Then
			Return False
		End If
		Dim NewKey As New INI.Key(sName, sValue, sComment)
		AddHandler NewKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
		' Inserting shifts every later key up by one.
		_aKeys.Insert(lIndex, NewKey)
		OnModified(New INIEventArgs(NewKey, INIEventArgs.EventAction.Create))
		Return True
	End Function
	''' <summary>
	''' Fügt einen Schlüssel an der angegebenen Stelle in die Liste ein.
	''' </summary>
	''' <param name="lIndex">Index an dem der Schlüssel hinzugefügt werden soll</param>
	''' <param name="sName">Name des hinzufügenden Schlüssels.</param>
	''' <param name="aValue">Einzufügende Schlüsselwerte.</param>
	Public Function KeyInsert(ByVal lIndex As Integer, ByVal sName As String, ByVal aValue As String()) As Boolean
		If aValue Is Nothing Then
			Return False
		End If
		'Einfügen bei existierenden Namen prüfen
		If sName.Length > 0 AndAlso KeyExists(sName) AndAlso mv_lType <> Typ.FixFoto Then
			' A duplicate name is rejected before the index is checked, so nothing is inserted.
			Return False
		End If
		If mv_lType <> Typ.FixFoto AndAlso aValue.Length > 1 Then
			Return False
		End If
		If lIndex = -1 Then
			lIndex = _aKeys.Count
		End If
		' lIndex may equal Count, which appends. Anything larger returns False.
		If lIndex > _aKeys.Count Then
			Return False
		End If
		Dim bResult As Boolean = False
		Dim NewKey As INI.Key
		For i As Integer = 0 To aValue.GetUpperBound(0)
			NewKey = New Key(sName, aValue(i), "")
			' Each value becomes its own key with the same name and an empty comment.
			_aKeys.Insert(lIndex, NewKey)
			AddHandler NewKey.Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
			OnModified(New INIEventArgs(NewKey, INIEventArgs.EventAction.Create))
			bResult = True
			' Advancing the index keeps the values in array order: inserting {"a","b"} at 3 puts
			' "a" at 3 and "b" at 4.
			lIndex += 1
		Next
		Return bResult
	End Function
	''' <summary>
	''' Gibt die Positionen der Schlüssel mit dem angegebenen Namen
	''' in der Abschnittsliste zurück
	''' </summary>
	''' <param name="sValue">Name des Schlüssels (bei Mehrfacheinträgen geben alle diesen
	''' 	Wert zurück)</param>
	''' <returns></returns>
	Public Overloads Function KeyPos(ByVal sValue As String) As Integer()
		' Throws when sValue is Nothing, so every lookup by name needs a non-null name.
		Dim iValueHashCode As Integer = sValue.ToLower().GetHashCode()
#Region "Initialisierung: Search von 0 beginnen, wenn Suchposition zu weit ist"
		' Deletes can leave the saved position past the end. This check is the only place that
		' brings it back into range.
		If mv_lSearchPos > _aKeys.Count - 1 Then
			mv_lSearchPos = 0
		End If
#End Region
		Select Case mv_lType
			' Standard and Windows return at most one index: the first match at or after
			' mv_lSearchPos, wrapping round to the start. With 10 keys, mv_lSearchPos = 7 and
			' duplicates at 2 and 8, the result is 8. So which duplicate counts as "first" depends
			' on the searches made before.
			Case Typ.Standard, Typ.Windows
				' Suche alles ab der letzten Suchposition bis zum Ende
				For lIndex As Integer = mv_lSearchPos To _aKeys.Count - 1
					' A key matches only when its GetHashCode equals the hash of the lower-cased
					' search name and the names are equal ignoring case. A Key whose GetHashCode
					' does not follow that lower-cased hash is never found, even when the names
					' are the same.
					If _aKeys(lIndex).GetHashCode() = iValueHashCode AndAlso StrComp(sValue, _aKeys(lIndex).Name, CompareMethod.Text) = 0 Then
						mv_lSearchPos = lIndex
						Return New Integer(0) {lIndex}
					End If
				Next
				' Suche nun alles am Anfang bis zum letzten Durchlauf
				For lIndex As Integer = 0 To mv_lSearchPos - 1
					If _aKeys(lIndex).GetHashCode() = iValueHashCode AndAlso StrComp(sValue, _aKeys(lIndex).Name, CompareMethod.Text) = 0 Then
						mv_lSearchPos = lIndex
						Return New Integer(0) {lIndex}
					End If
				Next
				' Wert wurde nicht gefunden: bei Namen ohne Punkt wird die Suchposition zurückgesetzt
				If Not sValue.Contains(".") Then
					mv_lSearchPos = 0
				End If
			' FixFoto scans the whole list and returns every match in ascending order. It never
			' reads or moves mv_lSearchPos.
			Case Typ.FixFoto
				Dim nSearchResult As New List(Of Integer)
				For lIndex As Integer = 0 To _aKeys.Count - 1
					If _aKeys.Item(lIndex).GetHashCode() = iValueHashCode AndAlso StrComp(sValue, _aKeys.Item(lIndex).Name, CompareMethod.Text) = 0 Then
						nSearchResult.Add(lIndex)
					End If
				Next
				Try
					Return nSearchResult.ToArray()
				Finally
					nSearchResult.Clear()
				End Try
			' Any other section type finds nothing and gets an empty array.
			Case Else
		End Select
		Return New Integer() {}
	End Function
	''' <summary>
	''' Gibt die Position eines angegebenen Schlüssels in der Abschnittsliste zurück
	''' </summary>
	''' <param name="oKey">Schlüssel, dessen Position gesucht wird</param>
	''' <returns>Die Position des angegebenen Schlüssels in der Abschnittsliste.
	''' <c>-1</c> wird zurückgegeben, wenn die angegeben Schlüsselinstanz nicht 
	''' vorhanden war.</returns>
	Public Overloads Function IndexOf(ByVal oKey As Key) As Integer
		' Finds this exact instance, not a key with an equal name.
		Return _aKeys.IndexOf(oKey)
	End Function
	''' <summary>
	''' Diese Funktion gibt ein Array aller Schlüssel des Abschnitts zurück
	''' </summary>
	''' <returns></returns>
	Public Overloads Function Keys() As Key()
		' Returns a copy of the list, so changing the array does not change the section.
		Return _aKeys.ToArray()
	End Function
	''' <summary>
	''' Diese Funktion verschiebt einen Schlüssel an die Postion in der Liste an der vorher
	''' ein anderes Element stand.
	''' </summary>
	''' <param name="lIndex">Position an die der Schlüssel geschoben werden soll.<br />
	''' Ist der Index negativ, wird der Schlüssel ans Ende der Liste geschoben.</param>
	''' <param name="sKey">Schlüsselname</param>
	''' <returns>TRUE, wenn der Schlüssel verschoben wurde. FALSE, wenn ein Fehler aufgetreten ist: Falscher 
	''' Schlüsselname oder Index außerhalb des erlaubten Bereichs der Liste.</returns>
	Public Overridable Function KeyMove(ByVal lIndex As Integer, ByVal sKey As String) As Boolean
		Dim bResult As Boolean = True
		If String.IsNullOrEmpty(sKey) Then
			Return False
		End If
		' Item(sKey) goes through KeyPos, so with duplicate names the key that moves is the first
		' one found from the current search position.
		Dim oRes As INI.Key = Me.Item(sKey)
		If oRes Is Nothing Then
			' Kein Schlüssel am aktuellen Namen zu finden
			Return False
		End If
		Select Case lIndex
			Case Is >= 0
				' lIndex = Count is allowed and means the end. A negative index also means the
				' end.
				If lIndex > _aKeys.Count Then
					' Index außerhalb der Liste
					[Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorKeyIndexOutOfRange), "Section.KeyMove", lIndex.ToString() & ", " & sKey)
					Return False
				End If
			Case Else
				lIndex = _aKeys.Count
		End Select
		Dim lKeyIndex As Integer = _aKeys.IndexOf(oRes)
		' The key is already at the target index, so nothing changes and no event is raised.
		If lKeyIndex = lIndex Then Return True
		' Removes first, then inserts at lIndex of the shortened list, so the key ends at lIndex
		' of the final list. With A,B,C,D, moving A to 2 gives B,C,A,D. An index equal to the old
		' Count is past the shortened list and appends.
		_aKeys.Remove(oRes)
		If lIndex > _aKeys.Count Then
			_aKeys.Add(oRes)
		Else
			_aKeys.Insert(lIndex, oRes)
		End If
		OnModified(New INIEventArgs(oRes, INIEventArgs.EventAction.Move))
		Return True
	End Function
	''' <summary>
	''' Diese Funktion verschiebt einen Schlüssel an die Postion in der Liste an der vorher
	''' ein anderes Element stand.
	''' </summary>
	''' <param name="lIndex">Position an die der Schlüssel geschoben werden soll.<br />
	''' Ist der Index negativ, wird der Schlüssel ans Ende der Liste geschoben.</param>
	''' <param name="oKey">Schlüssel, der verschoben werden soll.</param>
	''' <returns>TRUE, wenn der Schlüssel verschoben wurde. FALSE, wenn ein Fehler aufgetreten ist: Falscher 
	''' Schlüssel oder Index außerhalb des erlaubten Bereichs der Liste.</returns>
	Public Overridable Function KeyMove(ByVal lIndex As Integer, ByVal oKey As Key) As Boolean
		Dim lCurrentIndex As Integer
		Static Context As String = "Section.KeyMove"
		' A null key returns False and raises no error.
		If oKey Is Nothing Then Return False
		lCurrentIndex = _aKeys.IndexOf(oKey)
		' A key that is not in this section raises an error and is not added.
		If lCurrentIndex = -1 Then
			[Error].Raise(vbObjectError + 2, _Resources(ResourceIndex.ErrorKeyNotFound), Context, lIndex.ToString & ", " & oKey.Name)
			Return False
		End If
		Select Case lIndex
			Case Is >= 0
				If lIndex > _aKeys.Count Then
					' Index außerhalb der Liste
					[Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorKeyIndexOutOfRange), Context, lIndex.ToString & ", " & oKey.Name)
					Return False
				End If
			Case Else
				lIndex = _aKeys.Count
		End Select
		' The key is already at the target index, so nothing changes and no event is raised.
		If lCurrentIndex = lIndex Then Return True
		' Same remove-then-insert order as the name overload, so the key lands at lIndex of the
		' final list.
		_aKeys.Remove(oKey)
		If lIndex > _aKeys.Count Then
			_aKeys.Add(oKey)
		Else
			_aKeys.Insert(lIndex, oKey)
		End If
		OnModified(New INIEventArgs(oKey, INIEventArgs.EventAction.Move))
		Return True
	End Function
	''' <summary>
	''' Ruft einzeln alle Schlüsselnamen in der Reihenfolge ihrer Anordnung und ohne 
	''' Komprimierung in einem Array ab.
	''' </summary>
	''' <returns>Array der Schlüsselnamen</returns>
	Public Function KeyNames() As String()
		' An empty section gives lCount = -1, and Dim sResult(-1) is a zero-length array, not
		' Nothing.
		Dim lCount As Integer = _aKeys.Count - 1
		Dim sResult(lCount) As String
		' Array beinhaltet von 0 bis lCount die Daten
		For i As Integer = 0 To lCount
			' Names are returned in list order, including empty names.
			sResult(i) = _aKeys.Item(i).Name
		Next
		Return sResult
	End Function
	''' <summary>
	''' Name des Abschnittes (ohne []).
	''' </summary>
	''' <returns>Name des Abschnitts OHNE weitere Steuersymbole.</returns>
	Public Property Name() As String
		Get
			Return mv_sSection
		End Get
		Set(ByVal value As String)
			mv_sSection = value
			' IsChanged = True already forwards to the parent through OnModified, and the next
			' line forwards again, so the parent receives two Modified events.
			IsChanged = True
			' This event is raised after the one from IsChanged above.
			If bParent Then _Parent.OnModified(New INIEventArgs(Me, INIEventArgs.EventAction.Modified))
		End Set
	End Property
	''' <summary>
	''' Friend access limits this setter to code inside the library.
	''' </summary>
	Protected Friend WriteOnly Property _Name() As String
		Set(value As String)
			' Sets the name without marking the section or notifying the parent.
			Me.mv_sSection = value
		End Set
	End Property
	''' <summary>
	''' Löscht alle Schlüssel am Anfang des Abschnitts, deren Name einem der angegebenen Werte entspricht.
	''' </summary>
	''' <param name="aValues">Liste der Namen, bei der als OR verknüpft wird: ein Wert reicht um
	'''	den Schlüssel zu löschen. Ohne Angabe werden Schlüssel ohne Namen gelöscht.</param>
	''' <returns>TRUE: Mindestens ein Schlüssel wurde gelöscht.<br />
	''' FALSE: Kein Schlüssel wurde gefunden.</returns>
	Public Function KeyTrimStart(ParamArray aValues() As String) As Boolean
		Dim bResult As Boolean = False
		' With no names given, the empty key name is used, so leading unnamed keys are removed.
		If aValues.Length = 0 Then
			ReDim aValues(0)
			' Wert definens welcher immer am Anfang ist: Keyname = ""
			aValues(0) = ""
		End If
		' Only the first key is checked each pass, so removal stops at the first key whose name is
		' not listed.
		Do While _aKeys.Count > 0 AndAlso Array.FindIndex(aValues, Function(sValue As String) _aKeys(0).Name.Equals(sValue, StringComparison.OrdinalIgnoreCase)) > -1
			' Name im ersten Schlüssel gefunden
			Try
				RemoveHandler _aKeys(0).Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
				OnModified(New INIEventArgs(_aKeys(0), INIEventArgs.EventAction.Delete))
			Catch ex As System.Exception
			End Try
			_aKeys.RemoveAt(0)
			' The loop ends when the list is empty or its first key is not listed.
			bResult = True
		Loop
		Return bResult
	End Function
	''' <summary>
	''' Löscht alle Schlüssel am Ende des Abschnitts, deren Name einem der angegebenen Werte entspricht.
	''' </summary>
	''' <param name="aValues">Liste der Namen, bei der als OR verknüpft wird: ein Wert reicht um
	'''	den Schlüssel zu löschen.</param>
	''' <returns>TRUE: Mindestens ein Schlüssel wurde gelöscht.</returns>
	Public Function KeyTrimEnd(ParamArray aValues() As String) As Boolean
		' With no names given, FindIndex always returns -1 and nothing is removed.
		Dim bResult As Boolean = False
		Do While _aKeys.Count > 0 AndAlso Array.FindIndex(aValues, Function(sValue As String) _aKeys(_aKeys.Count - 1).Name.Equals(sValue, StringComparison.OrdinalIgnoreCase)) > -1
			Try
				RemoveHandler _aKeys(_aKeys.Count - 1).Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
				OnModified(New INIEventArgs(_aKeys(_aKeys.Count - 1), INIEventArgs.EventAction.Delete))
			Catch ex As System.Exception
			End Try
			_aKeys.RemoveAt(_aKeys.Count - 1)
			' The loop ends when the list is empty or its last key is not listed.
			bResult = True
		Loop
		Return bResult
	End Function
	''' <summary>
	''' Löscht die passenden Schlüssel am Anfang und am Ende des Abschnitts.
	''' </summary>
	''' <param name="aValues">zu löschende Schlüsselnamen, bei mehreren muss EINER übereinstimmen.</param>
	''' <returns>TRUE: Daten wurden bearbeitet.</returns>
	Public Function KeyTrim(ParamArray aValues() As String) As Boolean
		' Uses Or rather than OrElse, so the end is trimmed even when the start already removed
		' something.
		Return KeyTrimStart(aValues) Or KeyTrimEnd(aValues)
	End Function
	''' <summary>
	''' Eliminiert zu große Leerbereiche: von mehreren aufeinanderfolgenden Leerzeilen
	''' bleibt nur eine erhalten.
	''' </summary>
	Public Sub TrimLargeEmptyAreas()
		Dim i As Integer = 0
		Dim bEmptyFound As Boolean = False
		While i < _aKeys.Count
			If _aKeys(i).IsEmpty Then
				' Aktuelle Zeile ist leer
				If bEmptyFound Then
					' Vorherige Zeile ist leer: lösche die Zeile
					Try
						RemoveHandler _aKeys(i).Dirty, New Key.DirtyEventHandler(AddressOf Me.KeyDirty)
						OnModified(New INIEventArgs(_aKeys(i), INIEventArgs.EventAction.Delete))
					Catch ex As System.Exception
					End Try
					_aKeys.RemoveAt(i)
					' Skips the increment so the key that moved into slot i is checked next.
					' bEmptyFound stays True, so empty, empty, empty, key leaves a single empty
					' line before the key.
					Continue While
				Else
					' Keine vorherige Leerzeile, markiere diese
					bEmptyFound = True
				End If
			Else
				' Aktuelle Zeile ist nicht leer, setze Markierung zurück
				bEmptyFound = False
			End If
			' Reached only when nothing was removed, so the next key is checked.
			i += 1
		End While
	End Sub
	''' <summary>
	''' Diese Funktion gibt ein Array der Schlüsselwerte zurück.
	''' </summary>
	''' <returns></returns>
	Public Function Values() As String()
		' An empty section gives lCount = -1, which yields a zero-length array.
		Dim lCount As Integer = _aKeys.Count - 1
		Dim sResult(lCount) As String
		' Array beinhaltet von 0 bis lCount die Daten
		For i As Integer = 0 To lCount
			' Values are returned in list order, matching KeyNames.
			sResult(i) = _aKeys.Item(i)._Value
		Next
		Return sResult
	End Function
	''' <summary>
	''' Vergleicht die Section für Sortierfunktionen mit einem anderen Objekt
	''' </summary>
	''' <param name="obj">Das andere Objekt, mit dem das gesuchte Verglichen werden soll</param>
	''' <returns>Gibt <c>0</c> zurück, wenn beide Sections übereinstimmen; einen positiven Wert,
	''' wenn diese Section größer als das Objekt ist, oder einen negativen Wert, wenn sie kleiner ist.</returns>
	''' <remarks></remarks>
	Public Function CompareToObj(ByVal obj As Object) As Integer Implements IComparable.CompareTo
		' The same instance always compares as equal.
		If Me Is obj Then Return 0
		Dim other As Section = TryCast(obj, INI.Section)
		' Nothing and objects that are not a Section sort before this section.
		Return If(other IsNot Nothing, CompareTo(other), 1)
	End Function
	''' <summary>
	''' Vergleicht die Section für Sortierfunktionen mit einer anderen Section
	''' </summary>
	''' <param name="other">Die andere Section, mit der verglichen werden soll</param>
	''' <returns>Gibt <c>0</c> zurück, wenn beide Sections übereinstimmen; einen positiven Wert,
	''' wenn diese Section größer ist, oder einen negativen Wert, wenn sie kleiner ist.</returns>
	''' <remarks></remarks>
	Public Overloads Function CompareTo(ByVal other As Section) As Integer Implements IComparable(Of Section).CompareTo
		' The same instance always compares as equal.
		If Me Is other Then Return 0
		' String.Compare with True is culture-sensitive and ignores case.
		Return If(other IsNot Nothing, String.Compare(mv_sSection, other.Name, True), 1)
	End Function
	''' <summary>
	''' Vergleicht zwei Sections
	''' </summary>
	''' <param name="x">Erste Vergleichsoperand</param>
	''' <param name="y">Zweite Vergleichsoperand</param>
	''' <returns>Ergebnis des Vergleichs</returns>
	''' <remarks></remarks>
	Public Overloads Shared Function Compare(ByVal x As Section, ByVal y As Section) As Integer
		' Two Nothing values compare as equal.
		If x Is y Then Return 0
		' Nothing sorts before any section.
		If y Is Nothing Then Return 1
		If x Is Nothing Then Return -1
		' Names are compared ignoring case, by the current culture.
		Return String.Compare(x.Name, y.Name, True)
	End Function
	Public ReadOnly Property Self As Section
		Get
			' Returns this same instance.
			Return Me
		End Get
	End Property
#End Region
#Region "Resourcen"
	''' <summary>Specifies the USProvider to use with the class</summary>
	Private Shared _USProvider As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
	Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
	Private Shared ReadOnly _ResourceClassName As String = "INI.Section"
	''' <summary>String-Resources, die in der aktuellen Sprache dieser Session-Instanz angewendet werden.</summary>
	Private Shared _Resources As String() = InitResources()
	''' <summary>
	''' This field has no initializer, so the value InitResources writes while _Resources is being
	''' initialized is kept. Adding an initializer here would overwrite it.
	''' </summary>
	Private Shared _CurrentCultureName As String
	Private Shared Function InitResources() As String()
		_LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
		' The culture comes from My.Application.Culture, not from the thread culture.
		Dim aCurrentCulture As String = My.Application.Culture.Name
		' Without a localization base or a stored section, the built-in strings are used, and the
		' culture name becomes "de" or "".
		If _LocalizationBase Is Nothing Then Return GetLocalResources(aCurrentCulture, _CurrentCultureName)

		' The resource section is looked up under the class name "INI.Section".
		Dim aResource As Section = _LocalizationBase.LoadResourceDataSection(aCurrentCulture, _ResourceClassName)
		If aResource Is Nothing Then Return GetLocalResources(aCurrentCulture, _CurrentCultureName)

		_CurrentCultureName = aCurrentCulture
		' The built-in strings for the culture are the fallback for any name missing from the
		' stored section.
		Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(aResource, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(aCurrentCulture, Nothing))
	End Function
	''' <summary>
	''' The names follow ResourceIndex order, which is also the order of the string array.
	''' </summary>
	Public Shared Function ResourceNames() As String()
		Return [Enum].GetNames(GetType(ResourceIndex))
	End Function
	''' <summary>
	''' Gets ALL local resources an array of strings, for the given culture (empty string for default)
	''' </summary>
	''' <param name="CultureName">The name of the culture to retrieve</param>
	''' <returns>An array of strings containing the resources for the given culture</returns>
	Public Shared Function GetLocalResources(CultureName As String, ByRef ResultCultureName As String) As String()
		' Only the two-letter prefix is checked, so "de-AT" gets German. Anything else, including
		' "", gets English with the culture name "".
		Select Case Left(CultureName, 2)
			Case "de"
				' The array order must match ResourceIndex, because _Resources is indexed by that
				' enum.
				Dim aResources(5) As String
				aResources(0) = "Schlüssel nicht gefunden!"
				aResources(1) = "Falscher Dateityp!"
				aResources(2) = "Schlüsselindex außerhalb gültigem Bereich!"
				aResources(3) = "Keine Schlüsselfelder zugelassen!"
				aResources(4) = "Falscher Datentyp!"
				aResources(5) = "Wert"
				ResultCultureName = "de"
				' Six strings, one for each ResourceIndex value.
				Return aResources
			Case Else
				Dim aResources(5) As String
				aResources(0) = "Key not found!"
				aResources(1) = "Wrong file type!"
				aResources(2) = "Key index out of range!"
				aResources(3) = "No key arrays supported!"
				aResources(4) = "Wrong data type!"
				aResources(5) = "Value"
				ResultCultureName = ""
				' Six strings, one for each ResourceIndex value.
				Return aResources
		End Select

	End Function
	''' <summary>An enumerated type where its value also describes it's index in the resources string-array.</summary>
	Public Enum ResourceIndex As Integer
		ErrorKeyNotFound = 0
		ErrorWrongFileType = 1
		ErrorKeyIndexOutOfRange = 2
		ErrorNoKeyArraysSupported = 3
		ErrorWrongDataType = 4
		''' <summary>
		''' The last index, so the arrays hold six entries.
		''' </summary>
		Value = 5
	End Enum
	''' <summary>
	''' Returns the class name for the <see cref="RenraRia.Localization.LanguageResourceBase" />
	''' </summary>
	Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
		' This name must match _ResourceClassName used in InitResources.
		Return _ResourceClassName
	End Function

	''' <summary>
	''' Gets all local cultures to be imported
	''' </summary>
	''' <returns>An array of strings with the names of the cultures to process</returns>
	Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
		' "" stands for the default English strings.
		Return New String() {"de", ""}
	End Function

	''' <summary>
	''' Gets the culture name of the currently loaded language resources
	''' </summary>
	''' <returns>An empty string on default, a culture name string if another set of language resources has been loaded</returns>
	''' <remarks></remarks>
	Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
		' A name stored by an earlier load takes precedence over the application culture.
		If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
		Dim cultureName As String = My.Application.Culture.Name
		' "de-CH" reports "de"; every other culture reports "".
		Return If(cultureName.StartsWith("de"), "de", "")
	End Function

	''' <summary>
	''' Gets the currently loaded language resources and stores them into two arrays
	''' </summary>
	''' <param name="Enums">An array of strings to store the enum names of the LanguageItems</param>
	''' <param name="Values">An array of strings to store the language string for that item</param>
	''' <returns>Boolean True on success</returns>
	Private Function GetCultureData(CultureName As String, ByRef Enums() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
		' The enum names are always returned in ResourceIndex order.
		Enums = [Enum].GetNames(GetType(ResourceIndex))
		If _Resources Is Nothing Then
			' Passing Nothing for the ByRef argument discards the culture name it returns.
			Values = GetLocalResources(GetCurrentCultureName(), Nothing)
		Else
			' A copy is handed out, so the caller cannot change _Resources through Values.
			Values = CType(_Resources.Clone(), String())
		End If
		Return True
	End Function

	''' <summary>
	''' Sets this class to contain a new or modified language resource belonging to a culture
	''' </summary>
	''' <param name="CultureName">The culture name of the language resources to make current</param>
	''' <param name="Enums">An array of strings containing the enum names of the LanguageItems</param>
	''' <param name="Values">An array of strings containing the language strings to use for that item</param>
	Private Function SetCultureData(CultureName As String, Enums() As String, Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
		Dim aEnumsNames As String() = [Enum].GetNames(GetType(ResourceIndex))
		' Starts from the built-in strings, so names missing from Enums keep their built-in text,
		' and names that are not in ResourceIndex are skipped. Values must be at least as long as
		' Enums.
		Dim aStringArray As String() = GetLocalResources(CultureName, Nothing)
		Dim lEnumValue As ResourceIndex

		' Enums and Values are walked in step, by index.
		For i As Integer = 0 To Enums.GetUpperBound(0)
			' TryParse on an unknown name fails, so that entry is skipped.
			If [Enum].TryParse(Enums(i), lEnumValue) Then
				aStringArray(lEnumValue) = Values(i)
			End If
		Next
		' The culture name is stored even when no names matched.
		_CurrentCultureName = CultureName
		' The new strings apply to every Section, because _Resources is shared.
		_Resources = aStringArray
		Return True
	End Function

	''' <summary>
	''' Sets the language resource to the given culture name. If no loaded resource exists for that culture, the local resources are used.
	''' </summary>
	''' <param name="CultureName">The name of the culture to modify this class to contain.</param>
	''' <remarks>Allows one to use a culture other than the current culture.</remarks>
	Private Sub SetCurrentCultureName(CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
		' With no localization base the built-in strings are used below.
		If _LocalizationBase Is Nothing Then
		Else
			' The section is loaded under the name from GetResourceClassName.
			Dim aResource As Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
			If aResource IsNot Nothing Then
				' The stored section is merged over the default built-in strings, not those of
				' CultureName.
				_Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(aResource, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
				If _Resources IsNot Nothing Then
					' The culture name is stored only after the strings have loaded.
					_CurrentCultureName = CultureName
					Return
				End If
			End If
		End If
		' This is reached when no localization base exists or the culture has no stored section,
		' and it falls back to the built-in strings.
		_Resources = GetLocalResources(CultureName, _CurrentCultureName)
	End Sub
#End Region
End Class
End Namespace
